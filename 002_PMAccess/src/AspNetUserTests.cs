/*
 * Links a user to an EnterpriseId; only the number is stored, with no enterprise reference.
 */
namespace PMAccess
{
    public class AspNetUserTests
    {
        public int Id { get; set; }
        public string UserId { get; set; }
        public int EnterpriseId { get; set; }
    
        public virtual AspNetUsers AspNetUsers { get; set; }
    }
}
