namespace PMAccess
{
    /// <summary>
    /// A notification sent to a company's users. Only its key is mapped.
    /// </summary>
    public class AspNetCompaniesNotifications
    {
        public int Id { get; set; }
    }
}
