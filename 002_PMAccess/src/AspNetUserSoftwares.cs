/*
 * Assigns a user to a company's software licence through CompanySoftwareId, not to the product
 * itself.
 */
namespace PMAccess
{
    public class AspNetUserSoftwares
    {
        public int Id { get; set; }
        public string UserId { get; set; }
        public int CompanySoftwareId { get; set; }
    
        public virtual AspNetCompaniesSoftwares AspNetCompaniesSoftwares { get; set; }
        public virtual AspNetUsers AspNetUsers { get; set; }
    }
}
