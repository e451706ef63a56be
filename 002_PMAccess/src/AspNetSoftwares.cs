/*
 * Holds one software product and everything keyed to it: company licences, files, notifications,
 * per-user settings, error reports and data change requests. The constructor starts each
 * collection as an empty HashSet, so a new product can take entries right away.
 */
namespace PMAccess
{
    using System.Collections.Generic;
    
    public class AspNetSoftwares
    {
        public AspNetSoftwares()
        {
            this.AspNetCompaniesSoftwares = new HashSet<AspNetCompaniesSoftwares>();
            this.AspNetSoftwaresFiles = new HashSet<AspNetSoftwaresFiles>();
            this.AspNetSoftwaresNotifications = new HashSet<AspNetSoftwaresNotifications>();
            this.AspNetUserSettings = new HashSet<AspNetUserSettings>();
            this.AspNetErrors = new HashSet<AspNetErrors>();
            this.DataChangeRequests = new HashSet<DataChangeRequests>();
        }
    
        public int Id { get; set; }
        public string Name { get; set; }
        public byte[] Photo { get; set; }
    
        /// <summary>
        /// Companies reach a product through these licence rows, each with its own expiry and
        /// licence count, rather than through a direct link.
        /// </summary>
        public virtual ICollection<AspNetCompaniesSoftwares> AspNetCompaniesSoftwares { get; set; }
        public virtual ICollection<AspNetSoftwaresFiles> AspNetSoftwaresFiles { get; set; }
        public virtual ICollection<AspNetSoftwaresNotifications> AspNetSoftwaresNotifications { get; set; }
        public virtual ICollection<AspNetUserSettings> AspNetUserSettings { get; set; }
        public virtual ICollection<AspNetErrors> AspNetErrors { get; set; }
        public virtual ICollection<DataChangeRequests> DataChangeRequests { get; set; }
    }
}
