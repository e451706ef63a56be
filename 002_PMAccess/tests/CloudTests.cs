/*
 * Runs ProjectSquirrel and the two Entity Framework contexts against a database that CloudDb.Fresh
 * rebuilds from schema.sql at the start of each test, seeded with a few rows of SQL. Each test is
 * a DatabaseFact, so it is skipped off x64, and tests run one at a time because the database file
 * and the dialogs are shared by the process. Results are read back through ProjectCloudContext, so
 * both ProjectSquirrel's writes and the mapping of every set are checked.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Linq;
using Xunit;

namespace PMAccess.Tests
{
    public class CloudTests
    {
        /// <summary>
        /// ProjectSquirrel built with this value is expected by the tests to be authorised, while
        /// "wrong" is expected to be refused.
        /// </summary>
        const string Admin = "YOUR_ADMIN_PASSWORD";

        /// <summary>
        /// Writes the 12 characters of "twelve bytes" so the uploaded file has a known length,
        /// which UpdateSoftware stores as FileSize. Every call overwrites the same temp file.
        /// </summary>
        static string LocalFile()
        {
            string path = Path.Combine(Path.GetTempPath(), "Designer-2.0.zip");
            File.WriteAllText(path, "twelve bytes");
            return path;
        }

        [DatabaseFact]
        public void SoftwareListNeedsTheAdminPassword()
        {
            // Photo is the two-byte blob 01 02 for Id 3 and NULL for Id 4, so both a filled and an
            // empty blob are read.
            CloudDb.Fresh("INSERT INTO AspNetSoftwares (Id, Name, Photo) VALUES (3, 'Designer', x'0102'), (4, 'Viewer', NULL);");

            DataTable list = new ProjectSquirrel(Admin).GetSoftware();
            // Id comes back as the string "3" and Photo as a byte array, so callers must not cast
            // Id to int.
            Assert.Equal(new[] { "Id", "Name", "Photo" }, list.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            Assert.Equal(new object[] { "3", "Designer", new byte[] { 1, 2 } }, list.Rows[0].ItemArray);
            Assert.Equal("Viewer", list.Rows[1]["Name"]);

            // A refused password still yields a table with the same three columns and no rows, so
            // callers can bind it without a null check.
            DataTable denied = new ProjectSquirrel("wrong").GetSoftware();
            Assert.Empty(denied.Rows);
            Assert.Equal(new[] { "Id", "Name", "Photo" }, denied.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
        }

        [DatabaseFact]
        public void PublishingAVersionAddsThenUpdatesTheAppFileAndNotifies()
        {
            CloudDb.Fresh("INSERT INTO AspNetSoftwares (Id, Name) VALUES (3, 'Designer');");
            var squirrel = new ProjectSquirrel(Admin);

            // Two publishes of one product: the second updates the single isApp row in place, so
            // Single() below finds one file holding version 2.1, its path and its notes.
            Assert.True(squirrel.UpdateSoftware(3, "2.0", LocalFile(), "files/Designer-2.0.zip", "Faster saving"));
            Assert.True(squirrel.UpdateSoftware(3, "2.1", LocalFile(), "files/Designer-2.1.zip", "No Changelog available"));

            using (var db = new ProjectCloudContext())
            {
                AspNetSoftwaresFiles file = db.AspNetSoftwaresFiles.Single();
                Assert.Equal(new object[] { 3, "Designer", "2.1", "files/Designer-2.1.zip", 12L, "No Changelog available", true, true, true, false },
                    new object[] { file.SoftwareId, file.Name, file.Version, file.FilePath, file.FileSize, file.Notes, file.isActive, file.isApp, file.isFile, file.isDataRelated });
                // Only one notice exists, titled with the product name plus " Updated" and
                // carrying the first publish's notes; the second publish, noted "No Changelog
                // available", adds none.
                AspNetSoftwaresNotifications notice = db.AspNetSoftwaresNotifications.Single();
                Assert.Equal(new object[] { "Designer Updated", "Faster saving", 3 }, new object[] { notice.Title, notice.Message, notice.SoftwareId });
            }
        }

        [DatabaseFact]
        public void PublishingFailsWithoutAuthorisationFileOrProduct()
        {
            CloudDb.Fresh("INSERT INTO AspNetSoftwares (Id, Name) VALUES (3, 'Designer');");
            // Three refusals: a wrong password, a local file that does not exist, and product 99,
            // which is not in AspNetSoftwares.
            Assert.False(new ProjectSquirrel("wrong").UpdateSoftware(3, "2.0", LocalFile(), "r", "c"));
            Assert.False(new ProjectSquirrel(Admin).UpdateSoftware(3, "2.0", "/no/such/file.zip", "r", "c"));

            string shown = null;
            // The unknown product is reported in a message box, which the answer reads and closes
            // so the modal box does not block the test.
            using (User.Answer(User.ReadMessage(text => shown = text)))
                Assert.False(new ProjectSquirrel(Admin).UpdateSoftware(99, "2.0", LocalFile(), "r", "c"));
            Assert.NotNull(shown);

            // None of the failed calls may leave a file row behind.
            using (var db = new ProjectCloudContext())
                Assert.Empty(db.AspNetSoftwaresFiles);
        }

        [DatabaseFact]
        public void EverySetOfTheCloudContextReadsItsTable()
        {
            CloudDb.Fresh("INSERT INTO Help_Tags (Id) VALUES (5); INSERT INTO AspNetUserServerSettings (UserId, ServerAddress, ServerPort) VALUES ('u1', 'catalog', 3306);");
            using (var db = new ProjectCloudContext())
            {
                // Finds the DbSet<T> properties by reflection; the count of 25 must change
                // whenever a set is added or removed.
                var sets = typeof(ProjectCloudContext).GetProperties().Where(p => p.PropertyType.Name == "DbSet`1").ToList();
                Assert.Equal(25, sets.Count);
                // Enumerating each set runs one query per table, which fails if a mapping names a
                // table or column the schema lacks.
                foreach (var set in sets)
                    ((IEnumerable)set.GetValue(db)).Cast<object>().ToList();
                Assert.Equal(5, db.Help_Tags.Single().Id);
                // Find with the string "u1" works because AspNetUserServerSettings is keyed by
                // UserId.
                Assert.Equal(3306, db.AspNetUserServerSettings.Find("u1").ServerPort);
            }
        }

        [DatabaseFact]
        public void IdentityContextReadsTheUsers()
        {
            // ApplicationDbContext reads through ASP.NET Identity's user mapping, so the row fills
            // its flag and count columns; only Id, UserName and Email are checked.
            CloudDb.Fresh("INSERT INTO AspNetUsers (Id, UserName, Email, EmailConfirmed, PhoneNumberConfirmed, TwoFactorEnabled, LockoutEnabled, AccessFailedCount, SignedOut) VALUES ('u1', 'bob', 'bob@example.com', 1, 0, 0, 0, 0, 0);");
            using (var db = new ApplicationDbContext())
            {
                ApplicationUser user = db.Users.Single();
                Assert.Equal(new[] { "u1", "bob", "bob@example.com" }, new[] { user.Id, user.UserName, user.Email });
            }
        }
    }
}
