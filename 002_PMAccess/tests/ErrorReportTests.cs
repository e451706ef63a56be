/*
 * Drives ErrorReport.Report through its dialog, its database write and its mail, using the licence
 * file's user, the rebuilt cloud database and the e-mail service started by EmailStub. Each test
 * first calls SignIn to reset all three, then answers the modal dialogs with User.Answer in the
 * order they open.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace PMAccess.Tests
{
    public class ErrorReportTests
    {
        /// <summary>
        /// Deletes the user licence so clsSettings starts from a new one, then writes the user and
        /// product 3, which matches the seeded AspNetSoftwares row whose name the mail shows as
        /// Software. A userId of "-1" makes the licence offline.
        /// </summary>
        static void SignIn(string userId)
        {
            File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "/LanleVel/License");
            var settings = new clsSettings();
            settings.SetUser(new PMUser { Id = userId, Username = "bob", CompanyName = "Acme", FirstName = "Bob", LastName = "Stone", CatalogTesting = new string[0] });
            settings.AddApp(new PMApp { Id = 3, Name = "Designer", ExpireDate = new DateTime(2030, 1, 2) });
            CloudDb.Fresh("INSERT INTO AspNetSoftwares (Id, Name) VALUES (3, 'Designer');");
            EmailStub.Start();
        }

        /// <summary>
        /// Counts the reports Report has stored in AspNetErrors.
        /// </summary>
        static int StoredErrors()
        {
            using (var db = new ProjectCloudContext())
                return db.AspNetErrors.Count();
        }

        [DatabaseFact]
        public void SendStoresTheReportAndMailsIt()
        {
            SignIn("u1");
            string shown = null;

            // The answer reads the read-only error box (textBox2), types a note into textBox1 and
            // presses Send; Report stores the note as Additonal.
            using (User.Answer(dialog =>
            {
                var report = (frmErrorReport)dialog;
                shown = report.textBox2.Text;
                report.textBox1.Text = "I pressed Save";
                report.AcceptButton.PerformClick();
            }))
                new ErrorReport().Report("Object reference not set", "NullReferenceException", 3);

            Assert.Equal("Object reference not set", shown);
            using (var db = new ProjectCloudContext())
            {
                AspNetErrors error = db.AspNetErrors.Single();
                Assert.Equal(new object[] { "u1", "NullReferenceException", "Object reference not set", "I pressed Save", 3 },
                    new object[] { error.UserId, error.Type, error.Message, error.Additonal, error.SoftwareId });
                // Date is taken when the report is stored, so it lies within a minute of now.
                Assert.True(DateTime.Now - error.Date < TimeSpan.FromMinutes(1));
            }
            string mail, failure = null;
            // The mail is posted in the background, so WaitForMail keeps pumping messages; any
            // message box that opens meanwhile, such as a send failure, is read into failure,
            // which must stay null.
            using (User.Answer(User.ReadMessage(text => failure = text)))
                mail = EmailStub.WaitForMail();
            Assert.Null(failure);
            Assert.NotNull(mail);
            // Each line comes from the licence user, the report or the product name.
            foreach (string line in new[] { "Username: bob", "Company: Acme", "Name: Bob Stone", "Type: NullReferenceException", "Software: Designer", "Error: Object reference not set", "Additional: I pressed Save" })
                Assert.Contains(line, mail);
        }

        [DatabaseFact]
        public void CancelStoresNothing()
        {
            SignIn("u1");
            // Pressing Cancel ends Report before anything is stored.
            using (User.Answer(dialog => dialog.CancelButton.PerformClick()))
                new ErrorReport().Report("Disk full", "IOException", 3);
            Assert.Equal(0, StoredErrors());
        }

        [DatabaseFact]
        public void OfflineLicenceShowsItsMessageAndStoresNothing()
        {
            SignIn("-1");
            string shown = null;
            // With an offline licence the dialog is still sent, but Report then answers with a
            // message box and writes neither a row nor a mail.
            using (User.Answer(dialog => dialog.AcceptButton.PerformClick(), User.ReadMessage(text => shown = text)))
                new ErrorReport().Report("Disk full", "IOException", 3);
            Assert.Equal("You have an offline license. Cannot send error.", shown);
            Assert.Equal(0, StoredErrors());
            Assert.Empty(Directory.GetFiles(EmailStub.Outbox));
        }
    }
}
