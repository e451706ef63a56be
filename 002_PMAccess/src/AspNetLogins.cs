/*
 * Records a user's use of a company's software licence on one machine: when it last ran, the
 * machine's name, MAC, IP address and OS, and whether it signed out.
 */
namespace PMAccess
{
    using System;
    
    public class AspNetLogins
    {
        public int Id { get; set; }
        public string UserId { get; set; }
        /// <summary>
        /// Points at an AspNetCompaniesSoftwares row, the company's licence, not at the software
        /// product directly.
        /// </summary>
        public int CompanySoftwareId { get; set; }
        public System.DateTime LastRun { get; set; }
        public string MAC { get; set; }
        public string SystemName { get; set; }
        public string IPAddress { get; set; }
        public string OS { get; set; }
        public bool SignedOut { get; set; }
        public Nullable<System.DateTime> SignedOutDate { get; set; }
    
        public virtual AspNetCompaniesSoftwares AspNetCompaniesSoftwares { get; set; }
        public virtual AspNetUsers AspNetUsers { get; set; }
    }
}
