/*
 * Checks a password once at construction and then lets the caller list the software catalog into a
 * DataTable or record a new version of an application. Every public method tests the flag set by
 * the constructor first and returns an empty table or false without touching the database when the
 * password did not match. Each method opens and disposes its own ProjectCloudContext, so no entity
 * outlives a call.
 */
using System;
using System.Data;
using System.Linq;
using System.IO;
using System.Windows.Forms;

namespace PMAccess
{
    public class ProjectSquirrel
    {
        /// <summary>
        /// Set only in the constructor, so an instance's access is fixed for its whole lifetime.
        /// </summary>
        private bool isAuth = false;

        /// <summary>
        /// You don't belong here.  You have to be authorized to authorize :)
        /// </summary>
        public ProjectSquirrel(string password)
        {
            string pass = "YOUR_ADMIN_PASSWORD";
            // Exact, case-sensitive comparison; a null or different password leaves isAuth false.
            if (password == pass)
            {
                isAuth = true;
            }
        }

        /// <summary>
        /// This method gets all software currently on the server.
        /// </summary>
        public DataTable GetSoftware()
        {
            DataTable appTable = new DataTable();
            appTable.Columns.Add("Id");
            appTable.Columns.Add("Name");
            // The columns are added before the access check, so unauthorized callers still get the
            // same schema with zero rows.
            appTable.Columns.Add("Photo", typeof(byte[]));

            if (!isAuth)
            {
                return appTable;
            }

            System.Collections.Generic.List<AspNetSoftwares> apps;
            using (ProjectCloudContext db = new ProjectCloudContext())
            {
                // ToList loads every row while the context is open; the loop below reads only
                // scalar properties, which stay available after disposal.
                apps = db.AspNetSoftwares.ToList();
            }

            foreach (AspNetSoftwares s in apps)
            {
                appTable.Rows.Add(s.Id, s.Name, s.Photo);
            }

            return appTable;
        }

        /// <summary>
        /// This method uploads a new version & updates the changelog.
        /// </summary>
        /// <param name="Id">The ID of the application that needs updating.</param>
        /// <param name="Version">The version number of the new software</param>
        public bool UpdateSoftware(int Id, string Version, string LocalFilePath, string RemoteFilePath, string Changelog)
        {
            if (!isAuth)
            {
                return false;
            }

            try
            {
                long fileSize = 0;
                // A missing local file returns false before any database work; only its length is
                // used.
                if (File.Exists(LocalFilePath))
                {
                    FileInfo fileInfo = new FileInfo(LocalFilePath);
                    fileSize = fileInfo.Length;
                }
                else
                {
                    return false;
                }

                using (ProjectCloudContext db = new ProjectCloudContext())
                {
                    // Find returns null for an unknown Id, and the next line's property access
                    // then throws into the catch, giving false.
                    AspNetSoftwares software = db.AspNetSoftwares.Find(Id);

                    // Only the first file flagged isApp counts as the application file; other
                    // files of this software are left as they are.
                    AspNetSoftwaresFiles appFile = software.AspNetSoftwaresFiles.Where(s => s.isApp).FirstOrDefault();
                    if (appFile == null)
                    {
                        // First version of an application: the record gets its flags, name and
                        // software link here, and these are not touched again by later updates.
                        appFile = new AspNetSoftwaresFiles();
                        appFile.FileSize = fileSize;
                        appFile.Version = Version;
                        appFile.Date = DateTime.UtcNow;
                        appFile.FilePath = RemoteFilePath;
                        appFile.Notes = Changelog;
                        appFile.isActive = true;
                        appFile.isApp = true;
                        appFile.isFile = true;
                        appFile.Name = software.Name;
                        appFile.SoftwareId = software.Id;
                        appFile.isDataRelated = false;
                        db.AspNetSoftwaresFiles.Add(appFile);
                    }
                    else
                    {
                        appFile.FileSize = fileSize;
                        appFile.Version = Version;
                        appFile.Date = DateTime.UtcNow;
                        appFile.FilePath = RemoteFilePath;
                        appFile.Notes = Changelog;
                    }

                    // This exact text stores the changelog as Notes but skips the notification;
                    // any other text, even empty, creates one.
                    if (Changelog != "No Changelog available")
                    {
                        AspNetSoftwaresNotifications notification = new AspNetSoftwaresNotifications();
                        notification.UserId = "484ac4dd-474b-4096-b4ab-5140d295f788"; //THIS IS THE ADMIN ID FROM PMPORTAL.
                        notification.Title = appFile.Name + " Updated";
                        notification.Message = Changelog;
                        notification.Date = DateTime.UtcNow;
                        notification.SoftwareId = appFile.SoftwareId;
                        db.AspNetSoftwaresNotifications.Add(notification);
                    }

                    // One SaveChanges writes the file record and the notification together, so a
                    // failure stores neither.
                    db.SaveChanges();
                }
            }
            catch (Exception ex)
            {
                // Every failure is shown in a message box and reduced to false, so callers see
                // only the boolean.
                MessageBox.Show(ex.Message);
                return false;
            }

            return true;
        }
    }
}
