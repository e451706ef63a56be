namespace PMAccess
{
    /// <summary>
    /// A row of the migration history table. Only its key is mapped.
    /// </summary>
    public class C__MigrationHistory
    {
        public string MigrationId { get; set; }
    }
}
