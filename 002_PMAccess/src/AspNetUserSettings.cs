/*
 * Stores a user's settings for one software product as an opaque byte array, with SoftwareId and
 * UserId naming the pair.
 */
namespace PMAccess
{
    public class AspNetUserSettings
    {
        public int Id { get; set; }
        public int SoftwareId { get; set; }
        public string UserId { get; set; }
        public byte[] Settings { get; set; }
    
        public virtual AspNetSoftwares AspNetSoftwares { get; set; }
        public virtual AspNetUsers AspNetUsers { get; set; }
    }
}
