namespace PMAccess
{
    /// <summary>
    /// A location within a company. Only its key is mapped.
    /// </summary>
    public class AspNetLocations
    {
        public int Id { get; set; }
    }
}
