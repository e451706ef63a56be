using System.Configuration;
using System.Data.Entity;
using Microsoft.AspNet.Identity.EntityFramework;

namespace PMAccess
{
    /// <summary>
    /// Entity Framework context over the ASP.NET Identity tables, keyed to ApplicationUser.
    /// </summary>
    public class ApplicationDbContext : IdentityDbContext<ApplicationUser>
    {
        /// <summary>
        /// The connection string is fixed here, so every instance talks to the same shared identity
        /// database, unless the program's config file has a connection string named
        /// ApplicationDbContext.
        /// </summary>
        public ApplicationDbContext()
            : base(ConfigurationManager.ConnectionStrings["ApplicationDbContext"] != null ? "name=ApplicationDbContext" : "Data Source=db.example,60294;" +
                   "Initial Catalog=pmaccess;" +
                   "Persist Security Info=True;" +
                   "User ID=YOUR_DB_USER;" +
                   "Password=YOUR_DB_PASSWORD")
        {
        }
    }
}
