/*
 * Keeps one user's own server address, port, data path, print templates and active-catalog bytes;
 * it has no Id, and AspNetUsers holds it as a single reference.
 */
namespace PMAccess
{
    public class AspNetUserServerSettings
    {
        public string UserId { get; set; }
        public byte[] ActiveCatalogs { get; set; }
        public string ServerAddress { get; set; }
        public int ServerPort { get; set; }
        public string DataPath { get; set; }
        public string PrintTemplates { get; set; }
    
        public virtual AspNetUsers AspNetUsers { get; set; }
    }
}
