namespace PMAccess
{
    /// <summary>
    /// A claim held by a user. Only its key is mapped.
    /// </summary>
    public class AspNetUserClaims
    {
        public int Id { get; set; }
    }
}
