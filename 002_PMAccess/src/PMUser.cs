using System;

namespace PMAccess
{
    /// <summary>
    /// The signed-in user as stored under user in the licence file. An Id of "-1" marks an offline
    /// licence.
    /// </summary>
    public class PMUser
    {
        public String Id { get; set; }
        public String SS { get; set; }
        public String Username { get; set; }
        public Int32 CompanyId { get; set; }
        public String CompanyName { get; set; }
        public String FirstName { get; set; }
        public String LastName { get; set; }
        /// <summary>
        /// The enterprises whose catalogs the user tests.
        /// </summary>
        public String[] CatalogTesting { get; set; }

        public PMUser()
        {

        }
    }
}
