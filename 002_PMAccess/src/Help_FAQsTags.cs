namespace PMAccess
{
    /// <summary>
    /// Links a help question to a tag. Only its key is mapped.
    /// </summary>
    public class Help_FAQsTags
    {
        public int Id { get; set; }
    }
}
