namespace PMAccess
{
    /// <summary>
    /// A tag that groups help questions. Only its key is mapped.
    /// </summary>
    public class Help_Tags
    {
        public int Id { get; set; }
    }
}
