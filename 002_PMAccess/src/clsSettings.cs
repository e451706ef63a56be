/*
 * Keeps an XML record of the signed-in user, their company, their catalog entries and their
 * licensed apps with expiry dates. The record is held in memory as an XmlDocument and written back
 * to a file under the application data folder. The constructor picks the folder, creates a default
 * file if none exists and loads it through Open. Getters read the in-memory document, and most
 * setters call Save at once. Outside debug mode the file holds Base64 text protected with Windows
 * DPAPI, scoped to the current user for clients and to the local machine for server or setup
 * instances.
 */
using System;
using System.Xml;
using System.IO;
using System.Security;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;
using System.Runtime.InteropServices;

namespace PMAccess
{
    public class clsSettings
    {
        /// <summary>
        /// These fields are static, and the constructor overwrites appdata and xmlfolder for server
        /// or setup instances, so every later instance in the process sees the changed folder;
        /// xmlpath is per instance and is built from xmlfolder when each object is created.
        /// </summary>
        private static string appdata = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        private static string xmlfolder = appdata + "\\LanleVel";
        internal string xmlpath = xmlfolder + "\\License";

        /// <summary>
        /// Extra entropy passed to both Protect and Unprotect, so a file protected with other
        /// entropy cannot be read back.
        /// </summary>
        private static byte[] entropy = Encoding.Unicode.GetBytes("Have you met Barry");
        /// <summary>
        /// In-memory copy of the license XML; all getters and setters work on it, and only Save and
        /// CreateXML write the file.
        /// </summary>
        private XmlDocument doc = new XmlDocument();

        /// <summary>
        /// When true, the file is plain XML on both read and write, with no encryption.
        /// </summary>
        private bool isDebug;
        private bool isSetup = false;
        private bool isServer = false;

        /// <summary>
        /// Order matters: the folder must exist before CreateXML writes the default file, and the
        /// file must exist before Open reads it.
        /// </summary>
        public clsSettings(Boolean _isDebug=false, Boolean _isServer=false, Boolean _isSetup=false)
        {
            isDebug = _isDebug;
            isServer = _isServer;
            isSetup = _isSetup;

            // Server and setup instances share one machine-wide file, named ServerLicense, under
            // the common application data folder.
            if (isServer || isSetup)
            {
                appdata = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                xmlfolder = appdata + "\\LanleVel";
                xmlpath = xmlfolder + "\\ServerLicense";
            }

            if (!Directory.Exists(xmlfolder))
            {
                Directory.CreateDirectory(xmlfolder);
            }

            if (!File.Exists(xmlpath))
            {
                CreateXML();
            }

            Open();
        }

        /// <summary>
        /// Writes a default document with these contents: a user root, empty identity fields,
        /// company_id 0, last_check at DateTime.MinValue, and empty software and catalog_testing
        /// lists. If anything throws, it reports the error and returns false.
        /// </summary>
        private Boolean CreateXML()
        {
            try
            {
                XmlWriterSettings xs = new XmlWriterSettings
                {
                    NewLineOnAttributes = true,
                    Indent = true,
                    Encoding = Encoding.UTF8
                };

                //Create/Save file
                String DocXml;
                using (var ms = new MemoryStream())
                {
                    using (XmlWriter xw = XmlWriter.Create(ms, xs))
                    {
                        xw.WriteStartElement("user");
                            xw.WriteElementString("last_run", DateTime.Now.ToString());
                            xw.WriteElementString("last_check", DateTime.MinValue.ToString());
                            xw.WriteElementString("user_id", "");
                            xw.WriteElementString("user_ss", "");
                            xw.WriteElementString("user_name", "");
                            xw.WriteElementString("first_name", "");
                            xw.WriteElementString("last_name", "");
                            xw.WriteElementString("company_id", "0");
                            xw.WriteElementString("company_name", "");
                            xw.WriteStartElement("software");
                            xw.WriteEndElement();
                            xw.WriteStartElement("catalog_testing");
                            xw.WriteEndElement();
                        xw.WriteEndElement();
                        xw.Flush();
                    }

                    using (var sr = new StreamReader(ms))
                    {
                        // The writer has filled the stream, so the position goes back to 0 for
                        // ReadToEnd to return the whole document as text.
                        ms.Position = 0;
                        DocXml = sr.ReadToEnd();
                        sr.Close();
                    }
                }

                String doc = "";
                if (isDebug)
                {
                    doc = DocXml;
                }
                else
                {
                    // The XML is wrapped in a SecureString only to pass through EncryptString,
                    // which turns it back into a string before protecting it.
                    doc = EncryptString(ToSecureString(DocXml));
                }
                File.WriteAllText(xmlpath, doc);
            }
            catch (Exception error)
            {
                Message(error.ToString(), true);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Replaces the in-memory document with the file's content. If reading, decrypting or
        /// parsing fails, the error is shown and the file is deleted, so the next constructor
        /// creates a fresh default; doc may then stay empty and GetUser returns null.
        /// </summary>
        public void Open()
        {
            try
            {
                using (FileStream fs = new FileStream(xmlpath, FileMode.Open, FileAccess.Read))
                {
                    using (StreamReader sr = new StreamReader(fs))
                    {
                        String txtFile = sr.ReadToEnd();
                        if (isDebug)
                        {
                            doc.LoadXml(txtFile);
                        }
                        else
                        {
                            // A failed decrypt yields an empty SecureString, so LoadXml gets an
                            // empty string and throws, which lands in the catch below.
                            String str = ToInsecureString(DecryptString(txtFile));
                            doc.LoadXml(str);
                        }
                    }
                }
            }
            catch (Exception error)
            {
                Message("Error reading license file. - " + error.ToString(),true);
                DeleteLicenseFile();
            }
        }

        /// <summary>
        /// Writes the whole in-memory document over the file; in debug mode XmlDocument.Save writes
        /// it as plain XML.
        /// </summary>
        public void Save()
        {
            if(isDebug)
            {
                doc.Save(xmlpath);
            }
            else
            {
                String docStr = EncryptString(ToSecureString(doc.OuterXml));
                File.WriteAllText(xmlpath, docStr);
            }
        }

        /// <summary>
        /// Returns null when there is no user root, as after a failed Open. Each fixed field must
        /// exist or InnerText is read on null and throws, and company_id must parse as an integer.
        /// </summary>
        public PMUser GetUser()
        {
            XmlNode node = doc.SelectSingleNode("user");
            if (node == null)
            {
                return null;
            }

            PMUser user = new PMUser();
            user.Id = node.SelectSingleNode("user_id").InnerText;
            user.SS = node.SelectSingleNode("user_ss").InnerText;
            user.Username = node.SelectSingleNode("user_name").InnerText;
            user.CompanyName = node.SelectSingleNode("company_name").InnerText;
            user.CompanyId = Convert.ToInt32(node.SelectSingleNode("company_id").InnerText);
            user.FirstName = node.SelectSingleNode("first_name").InnerText;
            user.LastName = node.SelectSingleNode("last_name").InnerText;
            // Without a catalog_testing element, CatalogTesting is left unset; with one, the text
            // of every child is collected whatever the child's element name.
            if(node.SelectSingleNode("catalog_testing") != null)
            {
                System.Collections.ArrayList arr = new System.Collections.ArrayList();
                foreach(XmlNode cat in node.SelectSingleNode("catalog_testing").ChildNodes)
                {
                    arr.Add(cat.InnerText);
                }
                user.CatalogTesting = arr.ToArray(typeof(string)) as string[];
            }

            return user;
        }

        /// <summary>
        /// Expects the user root to exist. Missing fields are added first so each assignment below
        /// finds its element, which lets a file lacking catalog_testing gain it on the first call.
        /// </summary>
        public void SetUser(PMUser _user)
        {
            XmlNode node = doc.SelectSingleNode("user");

            String[] fields = { "user_id", "user_ss", "user_name", "company_id", "company_name", "first_name", "last_name", "catalog_testing" };
            foreach(String field in fields)
            {
                if (node.SelectSingleNode(field) == null)
                {
                    XmlElement element = doc.CreateElement(field);
                    node.AppendChild(element);
                }
            }

            node.SelectSingleNode("user_id").InnerText = _user.Id;
            node.SelectSingleNode("user_ss").InnerText = _user.SS;
            node.SelectSingleNode("user_name").InnerText = _user.Username;
            node.SelectSingleNode("company_id").InnerText = _user.CompanyId.ToString();
            node.SelectSingleNode("company_name").InnerText = _user.CompanyName;
            node.SelectSingleNode("first_name").InnerText = _user.FirstName;
            node.SelectSingleNode("last_name").InnerText = _user.LastName;

            XmlNode arr = node.SelectSingleNode("catalog_testing");
            // RemoveAll clears the old entries so the list matches _user.CatalogTesting exactly;
            // each entry is written as an enterprise element.
            arr.RemoveAll();
            foreach (String str in _user.CatalogTesting)
            {
                XmlElement element = doc.CreateElement("enterprise");
                element.InnerText = str;
                arr.AppendChild(element);
            }

            Save();
        }

        /// <summary>
        /// Upserts by app_id. An existing entry gets its name and expiry date replaced, and its
        /// reminder date only when setremindme is true. A new entry starts with its reminder at
        /// DateTime.MinValue, which GetApp reads as no reminder.
        /// </summary>
        public void AddApp(PMApp _app, Boolean setremindme=false)
        {
            XmlNode node = doc.SelectSingleNode("user/software/app[@app_id='" + _app.Id + "']");
            if (node != null)
            {
                node.SelectSingleNode("app_name").InnerText = _app.Name;
                node.SelectSingleNode("expire_date").InnerText = _app.ExpireDate.ToString();
                XmlNode remindme = node.SelectSingleNode("expire_remind_me");
                if (setremindme)
                {
                    remindme.InnerText = _app.ExpireRemindMe.ToString();
                }
                else {
                    remindme.InnerText = node.SelectSingleNode("expire_remind_me").InnerText;
                }
            }
            else
            {
                XmlElement app = doc.CreateElement("app");
                app.SetAttribute("app_id", _app.Id.ToString());

                    XmlElement app_name = doc.CreateElement("app_name");
                    app_name.InnerText = _app.Name;
                    app.AppendChild(app_name);

                    XmlElement expire_date = doc.CreateElement("expire_date");
                    expire_date.InnerText = _app.ExpireDate.ToString();
                    app.AppendChild(expire_date);

                    XmlElement expire_remind_me = doc.CreateElement("expire_remind_me");
                    expire_remind_me.InnerText = DateTime.MinValue.ToString();
                    app.AppendChild(expire_remind_me);

                // Assumes the software element exists, as CreateXML writes it.
                doc.SelectSingleNode("user/software").AppendChild(app);
            }
            Save();
        }

        /// <summary>
        /// Removes the entry from memory only; the change reaches the file on the next call that
        /// saves.
        /// </summary>
        public void ClearApp(int softwareId)
        {
            XmlNode node = doc.SelectSingleNode("user/software/app[@app_id='" + softwareId + "']");
            if(node != null)
            {
                node.ParentNode.RemoveChild(node);
            }
        }

        /// <summary>
        /// The software element stays, now empty, and nothing is saved here either.
        /// </summary>
        public void ClearApps()
        {
            doc.SelectSingleNode("user/software").RemoveAll();
        }

        /// <summary>
        /// Stamps the current local time and saves at once.
        /// </summary>
        public void SetLastRun()
        {
            XmlNode node = doc.SelectSingleNode("user/last_run");
            node.InnerText = DateTime.Now.ToString();
            Save();
        }

        public String GetLastRun()
        {
            XmlNode node = doc.SelectSingleNode("user/last_run");
            return node.InnerText;
        }

        /// <summary>
        /// The text is stored as given, with no date check.
        /// </summary>
        public void SetLastCheck(String last_check)
        {
            XmlNode node = doc.SelectSingleNode("user/last_check");
            node.InnerText = last_check;
            Save();
        }

        public String GetLastCheck()
        {
            XmlNode node = doc.SelectSingleNode("user/last_check");
            return node.InnerText;
        }

        /// <summary>
        /// Throws if no app has this id, since node is then null.
        /// </summary>
        public void SetExpireRemindMe(int softwareId, String expire_remind_me)
        {
            XmlNode node = doc.SelectSingleNode("user/software/app[@app_id='" + softwareId + "']");
            node.SelectSingleNode("expire_remind_me").InnerText = expire_remind_me;
            Save();
        }

        /// <summary>
        /// Returns null when the id is not found. An app whose expire_remind_me equals
        /// DateTime.MinValue.ToString() comes back with ExpireRemindMe left at its default,
        /// DateTime.MinValue; any other text must parse as a date.
        /// </summary>
        public PMApp GetApp(int softwareId)
        {
            XmlNode node = doc.SelectSingleNode("user/software/app[@app_id='" + softwareId + "']");
            if (node == null)
            {
                return null;
            }

            PMApp app = new PMApp();
            app.Id = Convert.ToInt32(node.Attributes["app_id"].InnerText);
            app.Name = node.SelectSingleNode("app_name").InnerText;
            app.ExpireDate = DateTime.Parse(node.SelectSingleNode("expire_date").InnerText);
            String strRemind = node.SelectSingleNode("expire_remind_me").InnerText;
            if (strRemind != DateTime.MinValue.ToString())
            {
                app.ExpireRemindMe = DateTime.Parse(strRemind);
            }

            return app;
        }

        /// <summary>
        /// Protects the UTF-16 bytes of the text with DPAPI and returns them as Base64. The scope
        /// must match DecryptString's: a CurrentUser file can be read back only by the same Windows
        /// user, and a LocalMachine file by users on that machine.
        /// </summary>
        private string EncryptString(SecureString input)
        {
            DataProtectionScope scope = DataProtectionScope.CurrentUser;
            if (isServer || isSetup) {
                scope = DataProtectionScope.LocalMachine;
            }

            string encryptedData = Convert.ToBase64String(
                ProtectedData.Protect(
                    Encoding.Unicode.GetBytes(ToInsecureString(input)),
                    entropy,
                    scope));
            return encryptedData;
        }

        /// <summary>
        /// Reverses EncryptString; any failure, such as bad Base64 or data protected under another
        /// user, machine or scope, returns an empty SecureString instead of throwing.
        /// </summary>
        private SecureString DecryptString(string encryptedData)
        {
            try
            {
                DataProtectionScope scope = DataProtectionScope.CurrentUser;
                if (isServer || isSetup)
                {
                    scope = DataProtectionScope.LocalMachine;
                }

                byte[] decryptedData = ProtectedData.Unprotect(
                    Convert.FromBase64String(encryptedData),
                    entropy,
                    scope);
                return ToSecureString(Encoding.Unicode.GetString(decryptedData));
            }
            catch
            {
                return new SecureString();
            }
        }

        private static SecureString ToSecureString(string input)
        {
            SecureString secure = new SecureString();
            foreach (char c in input)
            {
                secure.AppendChar(c);
            }
            // Made read-only so the returned value can no longer be changed.
            secure.MakeReadOnly();
            return secure;
        }

        /// <summary>
        /// Copies the secret into an unmanaged BSTR to read it, and the finally block zeroes and
        /// frees that copy even if reading throws.
        /// </summary>
        private static string ToInsecureString(SecureString input)
        {
            string returnValue = string.Empty;
            IntPtr ptr = Marshal.SecureStringToBSTR(input);
            try
            {
                returnValue = Marshal.PtrToStringBSTR(ptr);
            }
            finally
            {
                Marshal.ZeroFreeBSTR(ptr);
            }
            return returnValue;
        }

        /// <summary>
        /// A missing file counts as success; a failed delete is reported and returns false.
        /// </summary>
        public Boolean DeleteLicenseFile()
        {
            try
            {
                if (File.Exists(xmlpath))
                {
                    File.Delete(xmlpath);
                }
            }
            catch (Exception err)
            {
                Message(err.ToString(), true);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Appends a timestamped line to PMAccess.log in the same folder as the license file. A
        /// message box appears only for non-server instances and only when ShowMessage is true.
        /// </summary>
        public void Message(String mymessage, Boolean ShowMessage=false)
        {
            string PathApp = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\LanleVel";
            if (isServer || isSetup)
            {
                PathApp = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\LanleVel";
            }
            using (StreamWriter sw = File.AppendText(PathApp + "\\PMAccess.log"))
            {
                sw.WriteLine("{0} ---- {1}", DateTime.Now.ToString(), mymessage);
            }
            if (!isServer)
            {
                if (ShowMessage)
                {
                    System.Windows.Forms.MessageBox.Show(mymessage, "PMAccess");
                }
            }
        }
    }
}
