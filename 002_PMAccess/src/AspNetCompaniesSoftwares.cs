/*
 * Links one company to one software product with an expiry date and a licence count, and gathers
 * the logins and user assignments made under that licence.
 */
namespace PMAccess
{
    using System;
    using System.Collections.Generic;
    
    public class AspNetCompaniesSoftwares
    {
        public AspNetCompaniesSoftwares()
        {
            this.AspNetLogins = new HashSet<AspNetLogins>();
            this.AspNetUserSoftwares = new HashSet<AspNetUserSoftwares>();
        }
    
        public int Id { get; set; }
        /// <summary>
        /// CompanyId and SoftwareId are the keys behind the AspNetCompanies and AspNetSoftwares
        /// references below.
        /// </summary>
        public int CompanyId { get; set; }
        public int SoftwareId { get; set; }
        public System.DateTime Expires { get; set; }
        public int Licenses { get; set; }
    
        public virtual AspNetCompanies AspNetCompanies { get; set; }
        public virtual ICollection<AspNetLogins> AspNetLogins { get; set; }
        public virtual AspNetSoftwares AspNetSoftwares { get; set; }
        public virtual ICollection<AspNetUserSoftwares> AspNetUserSoftwares { get; set; }
    }
}
