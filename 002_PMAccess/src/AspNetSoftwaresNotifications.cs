namespace PMAccess
{
    using System;
    
    /// <summary>
    /// A notice to users that a software product has changed.
    /// </summary>
    public class AspNetSoftwaresNotifications
    {
        public int Id { get; set; }
        public string UserId { get; set; }
        public string Title { get; set; }
        public string Message { get; set; }
        public System.DateTime Date { get; set; }
        public int SoftwareId { get; set; }
    }
}
