namespace PMAccess
{
    /// <summary>
    /// A frequently asked question of the help pages. Only its key is mapped.
    /// </summary>
    public class Help_FAQs
    {
        public int Id { get; set; }
    }
}
