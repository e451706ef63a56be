/*
 * Checks clsSettings, which keeps the user and the licensed products in a licence file, and
 * clsGenerator, which writes such files at a given path. Most tests delete the user licence first
 * so the constructor makes a new one, then write through one instance and read through a fresh
 * one, which proves the data reached the file. Files are encrypted unless the debug flag is
 * passed, in which case the XML is read directly. Server and setup modes share a licence in the
 * machine-wide folder, and unreadable files are logged, shown and removed.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml;
using Xunit;

namespace PMAccess.Tests
{
    public class LicenceTests
    {
        /// <summary>
        /// The per-user and machine-wide folders where clsSettings keeps its licences and its
        /// PMAccess.log.
        /// </summary>
        static readonly string UserFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "/LanleVel";
        static readonly string UserLicence = UserFolder + "/License";
        static readonly string MachineFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "/LanleVel";

        static PMUser Bob()
        {
            // Every field is set, with two enterprises, so a round trip shows that each one
            // survives.
            return new PMUser { Id = "u1", SS = "ss", Username = "bob", CompanyId = 7, CompanyName = "Acme", FirstName = "Bob", LastName = "Stone", CatalogTesting = new[] { "ent1", "ent2" } };
        }

        static PMApp App(int id, string name)
        {
            // ExpireRemindMe differs from ExpireDate so the tests can see whether AddApp kept or
            // replaced a reminder.
            return new PMApp { Id = id, Name = name, ExpireDate = new DateTime(2030, 1, 2), ExpireRemindMe = new DateTime(2029, 12, 1) };
        }

        [Fact]
        public void UserLicenceIsMadeEncryptedAndKeepsUserAppsAndDates()
        {
            File.Delete(UserLicence);
            var settings = new clsSettings();
            // A new clsSettings writes a licence without a user element, yet GetUser returns a
            // user with default fields rather than null.
            Assert.DoesNotContain("<user", File.ReadAllText(UserLicence));
            Assert.Equal(0, settings.GetUser().CompanyId);

            settings.SetUser(Bob());
            settings.AddApp(App(3, "Designer"));
            // The reminder is passed as DateTime.ToString text and parsed back, and it overrides
            // the one AddApp stored.
            settings.SetExpireRemindMe(3, new DateTime(2029, 6, 1).ToString());
            settings.SetLastCheck("checked");
            // SetLastRun stamps the current time, checked below to within a minute.
            settings.SetLastRun();

            var reread = new clsSettings();
            PMUser user = reread.GetUser();
            Assert.Equal(new object[] { "u1", "ss", "bob", 7, "Acme", "Bob", "Stone" }, new object[] { user.Id, user.SS, user.Username, user.CompanyId, user.CompanyName, user.FirstName, user.LastName });
            Assert.Equal(new[] { "ent1", "ent2" }, user.CatalogTesting);
            PMApp app = reread.GetApp(3);
            Assert.Equal("Designer", app.Name);
            Assert.Equal(new DateTime(2030, 1, 2), app.ExpireDate);
            Assert.Equal(new DateTime(2029, 6, 1), app.ExpireRemindMe);
            // A product absent from the file gives null.
            Assert.Null(reread.GetApp(4));
            Assert.Equal("checked", reread.GetLastCheck());
            Assert.True(DateTime.Now - DateTime.Parse(reread.GetLastRun()) < TimeSpan.FromMinutes(1));

            // DeleteLicenseFile returns true even when the file is already gone.
            Assert.True(reread.DeleteLicenseFile());
            Assert.False(File.Exists(UserLicence));
            Assert.True(reread.DeleteLicenseFile());
        }

        [Fact]
        public void AppReminderChangesOnlyWhenAskedAndStartsUnset()
        {
            File.Delete(UserLicence);
            var settings = new clsSettings();
            // With the flag set on a product not yet in the file, the reminder starts at
            // DateTime.MinValue instead of the app's 2029-12-01.
            settings.AddApp(App(3, "Designer"), true);
            Assert.Equal(DateTime.MinValue, settings.GetApp(3).ExpireRemindMe);

            settings.SetExpireRemindMe(3, new DateTime(2029, 6, 1).ToString());
            // Without the flag an existing product takes the new name but keeps the reminder set
            // by SetExpireRemindMe, 2029-06-01.
            settings.AddApp(App(3, "Designer 2"));
            Assert.Equal("Designer 2", settings.GetApp(3).Name);
            Assert.Equal(new DateTime(2029, 6, 1), settings.GetApp(3).ExpireRemindMe);
            // With the flag the stored reminder is replaced by the app's own, 2029-12-01.
            settings.AddApp(App(3, "Designer 2"), true);
            Assert.Equal(new DateTime(2029, 12, 1), settings.GetApp(3).ExpireRemindMe);

            settings.SetUser(new PMUser { Id = "u2", CatalogTesting = new string[0] });
            // An empty CatalogTesting reads back from the file as an empty array, not null.
            Assert.Empty(new clsSettings().GetUser().CatalogTesting);
        }

        [Fact]
        public void ClearedAppsAreKeptOnlyAfterSave()
        {
            File.Delete(UserLicence);
            var settings = new clsSettings();
            settings.AddApp(App(3, "Designer"));
            settings.AddApp(App(4, "Viewer"));

            // ClearApp removes the product from this instance only; a fresh instance still finds
            // it in the file until Save writes the change.
            settings.ClearApp(3);
            Assert.Null(settings.GetApp(3));
            Assert.NotNull(new clsSettings().GetApp(3));
            settings.Save();
            Assert.Null(new clsSettings().GetApp(3));

            // ClearApps removes every product, again reaching the file only through Save.
            settings.ClearApps();
            settings.Save();
            Assert.Null(new clsSettings().GetApp(4));
        }

        [Fact]
        public void UnreadableLicenceIsLoggedShownAndDeleted()
        {
            Directory.CreateDirectory(UserFolder);
            // Text that is not a licence cannot be read by the constructor.
            File.WriteAllText(UserLicence, "not a licence");
            string shown = null;

            // The read failure shows a message box, answered here; the instance is left without a
            // user, so GetUser returns null.
            using (User.Answer(User.ReadMessage(text => shown = text)))
            {
                var settings = new clsSettings();
                Assert.Null(settings.GetUser());
            }

            // The box text starts with the fixed message; the file is deleted and the same message
            // is logged, prefixed with "----", in the user folder's PMAccess.log.
            Assert.StartsWith("Error reading license file.", shown);
            Assert.False(File.Exists(UserLicence));
            Assert.Contains("---- Error reading license file.", File.ReadAllText(UserFolder + "/PMAccess.log"));
        }

        [Fact]
        public void DebugModeKeepsPlainXml()
        {
            File.Delete(UserLicence);
            // true is the debug flag, which leaves the licence as plain XML: a user root with
            // user_name and catalog_testing/enterprise children.
            var settings = new clsSettings(true);
            settings.SetUser(Bob());

            var doc = new XmlDocument();
            doc.Load(UserLicence);
            Assert.Equal("bob", doc.SelectSingleNode("user/user_name").InnerText);
            Assert.Equal("ent2", doc.SelectSingleNode("user/catalog_testing/enterprise[2]").InnerText);
            File.Delete(UserLicence);
        }

        [Fact]
        public void ServerAndSetupModesShareTheMachineLicence()
        {
            // The server branch of the constructor repoints static fields that every later
            // instance starts from; they are put back so the other tests keep the user licence.
            FieldInfo folder = typeof(clsSettings).GetField("xmlfolder", BindingFlags.NonPublic | BindingFlags.Static);
            object userFolder = folder.GetValue(null);
            try
            {
                File.Delete(MachineFolder + "/ServerLicense");
                // The second flag selects server mode, which creates ServerLicense in the machine
                // folder.
                var server = new clsSettings(false, true);
                Assert.True(File.Exists(MachineFolder + "/ServerLicense"));
                server.SetUser(Bob());
                // The third flag selects setup mode, which reads the same machine licence and so
                // sees the user the server instance wrote.
                Assert.Equal("bob", new clsSettings(false, false, true).GetUser().Username);

                string shown = null;
                // Only one box is answered and it carries the setup note, so in server mode
                // Message only writes the log, while setup mode also shows a box.
                using (User.Answer(User.ReadMessage(text => shown = text)))
                {
                    new clsSettings(false, false, true).Message("setup note", true);
                    server.Message("server note", true);
                }
                Assert.Equal("setup note", shown);
                // Both modes log into the machine folder's PMAccess.log.
                string log = File.ReadAllText(MachineFolder + "/PMAccess.log");
                Assert.Contains("---- setup note", log);
                Assert.Contains("---- server note", log);
            }
            finally
            {
                folder.SetValue(null, userFolder);
            }
        }

        [Fact]
        public void GeneratorWritesAFreshFileEachTime()
        {
            string path = Path.Combine(Path.GetTempPath(), "generated.lic");
            // The second argument is the debug flag, as in clsSettings, so the file stays plain
            // XML.
            var generator = new clsGenerator(path, true);
            generator.SetUser(Bob());
            generator.AddApp(App(3, "Designer"));
            // Adding product 3 again replaces its entry, and the generator keeps the app's own
            // reminder, written with DateTime.ToString.
            generator.AddApp(App(3, "Designer 2"));

            var doc = new XmlDocument();
            doc.Load(path);
            Assert.Equal("bob", doc.SelectSingleNode("user/user_name").InnerText);
            Assert.Equal("Designer 2", doc.SelectSingleNode("user/software/app[@app_id='3']/app_name").InnerText);
            Assert.Equal(new DateTime(2029, 12, 1).ToString(), doc.SelectSingleNode("user/software/app[@app_id='3']/expire_remind_me").InnerText);

            // A new generator over the same path rewrites the file, so the earlier user is gone
            // and user_name is empty.
            new clsGenerator(path, true);
            doc.Load(path);
            Assert.Equal("", doc.SelectSingleNode("user/user_name").InnerText);

            // Without the flag the file is encrypted, so the user name does not appear in its
            // text.
            var encrypted = new clsGenerator(path);
            encrypted.SetUser(Bob());
            Assert.DoesNotContain("bob", File.ReadAllText(path));
            encrypted.Open();
            Assert.True(encrypted.DeleteLicenseFile());
            Assert.False(File.Exists(path));

            string shown = null;
            // The generator logs into the user folder's PMAccess.log and also shows the note in a
            // box, which the answer reads.
            Directory.CreateDirectory(UserFolder);
            using (User.Answer(User.ReadMessage(text => shown = text)))
                encrypted.Message("generator note");
            Assert.Equal("generator note", shown);
            Assert.Contains("---- generator note", File.ReadAllText(UserFolder + "/PMAccess.log"));
        }
    }
}
