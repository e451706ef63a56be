namespace PMAccess
{
    /// <summary>
    /// A role that users can be given. Only its key is mapped.
    /// </summary>
    public class AspNetRoles
    {
        public int Id { get; set; }
    }
}
