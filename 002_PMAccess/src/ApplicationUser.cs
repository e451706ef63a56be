using Microsoft.AspNet.Identity.EntityFramework;

namespace PMAccess
{
    /// <summary>
    /// A user of the identity database, as ApplicationDbContext reads it.
    /// </summary>
    public class ApplicationUser : IdentityUser
    {
    }
}
