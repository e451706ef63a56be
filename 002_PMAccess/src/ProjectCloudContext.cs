/*
 * Database-first Entity Framework context that exposes the application's tables as DbSets and
 * builds its model from embedded LoginModel metadata rather than from code. The constructor picks
 * the connection string at run time: a config entry named ProjectCloudContext wins, otherwise the
 * inline metadata and provider string is used. Callers create a context per unit of work and
 * dispose it, as ProjectSquirrel does.
 */
namespace PMAccess
{
    using System.Data.Entity;
    using System.Data.Entity.Infrastructure;
    using System.Configuration;
    
    public class ProjectCloudContext : DbContext
    {
        /// <summary>
        /// The connection string holds the model metadata resources as well as the SQL Server
        /// provider string, so the context fails to start if the LoginModel resources are not
        /// embedded. A connection string named ProjectCloudContext in the program's config file
        /// takes its place.
        /// </summary>
        public ProjectCloudContext()
            : base(ConfigurationManager.ConnectionStrings["ProjectCloudContext"] != null ? "name=ProjectCloudContext" : "metadata=res://*/LoginModel.csdl|res://*/LoginModel.ssdl|res://*/LoginModel.msl;provider=System.Data.SqlClient;provider connection string='data source=db.example,60294;initial catalog=pmaccess;persist security info=True;user id=YOUR_DB_USER;password=YOUR_DB_PASSWORD;MultipleActiveResultSets=True;App=EntityFramework'")
        {
        }
    
        /// <summary>
        /// EF calls this only when it has to build the model from code, which happens when the
        /// connection string carries no csdl/ssdl/msl metadata; reaching the throw therefore means
        /// the configured ProjectCloudContext entry is a plain provider string.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            throw new UnintentionalCodeFirstException();
        }
    
        /// <summary>
        /// Each DbSet maps to one entity set of the LoginModel model, and LINQ queries on it run
        /// against that table; virtual lets tests or proxies override them.
        /// </summary>
        public virtual DbSet<AspNetCompanies> AspNetCompanies { get; set; }
        public virtual DbSet<AspNetCompaniesNotifications> AspNetCompaniesNotifications { get; set; }
        public virtual DbSet<AspNetCompaniesSoftwares> AspNetCompaniesSoftwares { get; set; }
        public virtual DbSet<AspNetCompanySettings> AspNetCompanySettings { get; set; }
        public virtual DbSet<AspNetLocations> AspNetLocations { get; set; }
        public virtual DbSet<AspNetLogins> AspNetLogins { get; set; }
        public virtual DbSet<AspNetNotifications> AspNetNotifications { get; set; }
        public virtual DbSet<AspNetRoles> AspNetRoles { get; set; }
        public virtual DbSet<AspNetSoftwares> AspNetSoftwares { get; set; }
        public virtual DbSet<AspNetSoftwaresFiles> AspNetSoftwaresFiles { get; set; }
        public virtual DbSet<AspNetSoftwaresNotifications> AspNetSoftwaresNotifications { get; set; }
        public virtual DbSet<AspNetUserClaims> AspNetUserClaims { get; set; }
        public virtual DbSet<AspNetUserLocations> AspNetUserLocations { get; set; }
        public virtual DbSet<AspNetUserLogins> AspNetUserLogins { get; set; }
        public virtual DbSet<AspNetUsers> AspNetUsers { get; set; }
        public virtual DbSet<AspNetUserServerSettings> AspNetUserServerSettings { get; set; }
        public virtual DbSet<AspNetUserSettings> AspNetUserSettings { get; set; }
        public virtual DbSet<AspNetUserSoftwares> AspNetUserSoftwares { get; set; }
        /// <summary>
        /// The migrations history table is mapped like any other entity, so it can be queried
        /// through the context.
        /// </summary>
        public virtual DbSet<C__MigrationHistory> C__MigrationHistory { get; set; }
        public virtual DbSet<AspNetErrors> AspNetErrors { get; set; }
        public virtual DbSet<AspNetUserTests> AspNetUserTests { get; set; }
        public virtual DbSet<DataChangeRequests> DataChangeRequests { get; set; }
        public virtual DbSet<Help_FAQs> Help_FAQs { get; set; }
        public virtual DbSet<Help_FAQsTags> Help_FAQsTags { get; set; }
        public virtual DbSet<Help_Tags> Help_Tags { get; set; }
    }
}
