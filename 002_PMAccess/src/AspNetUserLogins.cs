namespace PMAccess
{
    /// <summary>
    /// An external login linked to a user. Only its key is mapped.
    /// </summary>
    public class AspNetUserLogins
    {
        public int Id { get; set; }
    }
}
