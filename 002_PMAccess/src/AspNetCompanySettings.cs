/*
 * Stores one named set of server, data-path and print-template settings for a company, whose key
 * is CompanyId.
 */
namespace PMAccess
{
    public class AspNetCompanySettings
    {
        public int Id { get; set; }
        public int CompanyId { get; set; }
        public string ServerAddress { get; set; }
        public int ServerPort { get; set; }
        public string DataPath { get; set; }
        public string PrintTemplates { get; set; }
        public string Name { get; set; }
    
        public virtual AspNetCompanies AspNetCompanies { get; set; }
    }
}
