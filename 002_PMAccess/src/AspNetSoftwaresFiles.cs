namespace PMAccess
{
    using System;
    
    /// <summary>
    /// A published file of a software product. ProjectSquirrel.UpdateSoftware keeps the row flagged
    /// isApp up to date.
    /// </summary>
    public class AspNetSoftwaresFiles
    {
        public int Id { get; set; }
        public int SoftwareId { get; set; }
        public string Name { get; set; }
        public string Version { get; set; }
        public System.DateTime Date { get; set; }
        public string FilePath { get; set; }
        public long FileSize { get; set; }
        public string Notes { get; set; }
        public bool isActive { get; set; }
        public bool isApp { get; set; }
        public bool isFile { get; set; }
        public bool isDataRelated { get; set; }
    }
}
