namespace PMAccess
{
    /// <summary>
    /// A notification sent to one user. Only its key is mapped.
    /// </summary>
    public class AspNetNotifications
    {
        public int Id { get; set; }
    }
}
