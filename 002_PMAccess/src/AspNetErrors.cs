/*
 * Records one reported error for a user and software product; ErrorReport.SendReport fills UserId,
 * Type, Message, Date, Additonal and SoftwareId and leaves the review fields at their defaults.
 */
namespace PMAccess
{
    using System;
    
    public class AspNetErrors
    {
        public int Id { get; set; }
        public string UserId { get; set; }
        public System.DateTime Date { get; set; }
        public string Type { get; set; }
        public string Message { get; set; }
        public bool Reviewed { get; set; }
        public Nullable<System.DateTime> ReviewedDate { get; set; }
        public string Solution { get; set; }
        public string Additonal { get; set; }
        public int SoftwareId { get; set; }
    
        public virtual AspNetSoftwares AspNetSoftwares { get; set; }
        public virtual AspNetUsers AspNetUsers { get; set; }
    }
}
