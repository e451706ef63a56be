/*
 * Ties a user to one location within a company; it has no Id, and AspNetUsers holds it through a
 * single reference rather than a collection.
 */
namespace PMAccess
{
    public class AspNetUserLocations
    {
        public string UserId { get; set; }
        public int CompanyId { get; set; }
        public int LocationId { get; set; }
    
        public virtual AspNetCompanies AspNetCompanies { get; set; }
        public virtual AspNetLocations AspNetLocations { get; set; }
        public virtual AspNetUsers AspNetUsers { get; set; }
    }
}
