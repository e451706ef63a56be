// Stand-in for Microsoft.AspNet.Identity.EntityFramework's IdentityUser: only the members called.
namespace Microsoft.AspNet.Identity.EntityFramework
{
    /// <summary>
    /// A user row of the AspNetUsers table, keyed by its string Id.
    /// </summary>
    public class IdentityUser
    {
        public string Id { get; set; }
        public string UserName { get; set; }
        public string Email { get; set; }
    }
}
