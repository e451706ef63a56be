/*
 * Holds one company and the records tied to it: notifications, settings, locations, user-location
 * links, software licences and users. The constructor starts each collection as an empty HashSet,
 * so code adding to a new company's collections needs no null check, though the setters still
 * allow replacing them.
 */
namespace PMAccess
{
    using System;
    using System.Collections.Generic;
    
    public class AspNetCompanies
    {
        public AspNetCompanies()
        {
            this.AspNetCompaniesNotifications = new HashSet<AspNetCompaniesNotifications>();
            this.AspNetCompanySettings = new HashSet<AspNetCompanySettings>();
            this.AspNetLocations = new HashSet<AspNetLocations>();
            this.AspNetUserLocations = new HashSet<AspNetUserLocations>();
            this.AspNetCompaniesSoftwares = new HashSet<AspNetCompaniesSoftwares>();
            this.AspNetUsers = new HashSet<AspNetUsers>();
        }
    
        public int Id { get; set; }
        public string Name { get; set; }
        public Nullable<int> OldId { get; set; }
        public byte[] Photo { get; set; }
    
        public virtual ICollection<AspNetCompaniesNotifications> AspNetCompaniesNotifications { get; set; }
        public virtual ICollection<AspNetCompanySettings> AspNetCompanySettings { get; set; }
        public virtual ICollection<AspNetLocations> AspNetLocations { get; set; }
        public virtual ICollection<AspNetUserLocations> AspNetUserLocations { get; set; }
        public virtual ICollection<AspNetCompaniesSoftwares> AspNetCompaniesSoftwares { get; set; }
        /// <summary>
        /// Users are held here as a collection and each user holds a collection of companies, so
        /// the link runs both ways with no link class between them.
        /// </summary>
        public virtual ICollection<AspNetUsers> AspNetUsers { get; set; }
    }
}
