/*
 * Keeps a per-user licence file as XML. The constructor discards any file at the given path,
 * writes a fresh skeleton with a user root, empty profile fields and empty software and
 * catalog_testing lists, then loads it into the shared XmlDocument. SetUser and AddApp edit that
 * document and call Save, which rewrites the whole file. Outside debug mode the file holds the
 * XML's UTF-16 bytes protected with Windows DPAPI for the current user and a fixed entropy, then
 * base64 encoded; in debug mode it is plain XML.
 */
using System;
using System.Data.OleDb;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Security;
using System.Runtime.InteropServices;

namespace PMAccess
{
    public class clsGenerator
    {
        internal string xmlpath;
        /// <summary>
        /// The in-memory copy that Open fills and that SetUser, AddApp and Save work on; edits
        /// reach the file only when Save runs.
        /// </summary>
        private XmlDocument doc = new XmlDocument();
        /// <summary>
        /// True means plain XML files, false means protected base64 files; Open must run in the
        /// mode the file was written in, or loading fails.
        /// </summary>
        private bool debug;
        private static string appdata = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

        // Create a byte array for additional entropy when using Protect method.
        private static byte[] entropy = System.Text.Encoding.Unicode.GetBytes("ENTROPY_PLACEHOLDER");

        /// <summary>
        /// The order matters: CreateXML writes the file that Open reads. Because any existing file
        /// is deleted first, stored user and app data is lost on each construction, and callers
        /// must call SetUser and AddApp again. CreateXML's false result is ignored, so a failed
        /// write shows up as an exception from Open when the file is missing.
        /// </summary>
        public clsGenerator(string myxml,bool isDebug=false)
        {
            debug = isDebug;
            xmlpath = myxml;
            if (File.Exists(xmlpath))
            {
                File.Delete(xmlpath);
            }
            CreateXML();
            Open();
        }

        private bool CreateXML()
        {
            try
            {
                // Setup writer settings.
                XmlWriterSettings xee = new XmlWriterSettings();
                xee.NewLineOnAttributes = true;
                xee.Indent = true;
                xee.Encoding = Encoding.UTF8;

                using (MemoryStream output = new MemoryStream())
                {
                    using (XmlWriter writer = XmlWriter.Create(output, xee))
                    {
                        // Add Fields
                        writer.WriteStartElement("user");
                        // Dates are written with DateTime.ToString(), so their text follows the
                        // current culture and must be parsed back under the same culture;
                        // last_check starts at DateTime.MinValue.
                        writer.WriteElementString("last_run", DateTime.Now.ToString());
                        writer.WriteElementString("last_check", DateTime.MinValue.ToString());
                        writer.WriteElementString("user_id", "");
                        writer.WriteElementString("user_ss", "");
                        writer.WriteElementString("user_name", "");
                        writer.WriteElementString("first_name", "");
                        writer.WriteElementString("last_name", "");
                        writer.WriteElementString("company_id", "0");
                        writer.WriteElementString("company_name", "");
                        // Opened and closed at once so that empty software and catalog_testing
                        // elements exist for AddApp and SetUser to fill.
                        writer.WriteStartElement("software");
                        writer.WriteEndElement();
                        writer.WriteStartElement("catalog_testing");
                        writer.WriteEndElement();
                        writer.WriteEndElement();
                        writer.Flush();
                    }
                    string str;
                    using (StreamReader reader = new StreamReader(output))
                    {
                        // Reading after the writer's block works because
                        // XmlWriterSettings.CloseOutput defaults to false; the position must be
                        // rewound from the end, or ReadToEnd returns an empty string. StreamReader
                        // also decodes the UTF-8 bytes and drops the byte-order mark.
                        output.Position = 0;
                        str = reader.ReadToEnd();
                        reader.Close();
                    }

                    string strFinal = "";
                    if (debug)
                    {
                        strFinal= str;
                    }
                    else
                    {
                        strFinal= EncryptString(ToSecureString(str));
                    }
                    File.WriteAllText(xmlpath, strFinal);
                }
            }
            catch (Exception ex)
            {
                Message(ex.ToString());
                return false;
            }
            return true;
        }

        /// <summary>
        /// Throws if the file is missing; a file that cannot be decrypted becomes an empty string,
        /// which LoadXml rejects with an XmlException.
        /// </summary>
        public void Open()
        {
            using (FileStream fs = new FileStream(xmlpath, FileMode.Open, FileAccess.Read))
            {
                using (StreamReader sr = new StreamReader(fs))
                {
                    string str = sr.ReadToEnd();
                    if (debug)
                    {
                        doc.LoadXml(str);
                    }
                    else
                    {
                        SecureString output = DecryptString(str);
                        doc.LoadXml(ToInsecureString(output));
                    }
                }
            }
        }

        /// <summary>
        /// Rewrites the whole file from the document each time; outside debug mode OuterXml is
        /// protected and encoded the same way as CreateXML's output.
        /// </summary>
        public void Save()
        {
            if (debug)
            {
                doc.Save(xmlpath);
            }
            else
            {
                string strFinal = EncryptString(ToSecureString(doc.OuterXml));
                File.WriteAllText(xmlpath, strFinal);
            }
        }

        public void SetUser(PMUser _user)
        {
            // The root element; the loop adds any listed child that is missing, so the writes
            // after it find a node instead of null. The software element is not in the list.
            XmlNode user = doc.SelectSingleNode("user");

            //Check if elements exist
            foreach (string s in new[] { "user_id", "user_ss", "user_name", "company_id", "company_name", "first_name", "last_name", "catalog_testing" })
            {
                if (user.SelectSingleNode(s) == null)
                {
                    XmlElement el = doc.CreateElement(s);
                    user.AppendChild(el);
                }
            }

            user.SelectSingleNode("user_id").InnerText = _user.Id;
            user.SelectSingleNode("user_ss").InnerText = _user.SS;
            user.SelectSingleNode("user_name").InnerText = _user.Username;
            user.SelectSingleNode("company_id").InnerText = _user.CompanyId.ToString();
            user.SelectSingleNode("company_name").InnerText = _user.CompanyName;
            user.SelectSingleNode("first_name").InnerText = _user.FirstName;
            user.SelectSingleNode("last_name").InnerText = _user.LastName;
            XmlNode ex=user.SelectSingleNode("catalog_testing");
            // RemoveAll clears the old enterprise entries, so the list is replaced rather than
            // merged; each name becomes one enterprise element, duplicates included, and an empty
            // list leaves catalog_testing empty.
            ex.RemoveAll();
            foreach (string sEnterpriseName in _user.CatalogTesting)
            {
                XmlElement el = doc.CreateElement("enterprise");
                el.InnerText = sEnterpriseName;
                ex.AppendChild(el);
            }
            Save();
        }

        public void AddApp(PMApp _app)
        {
            // Looks the app up by its app_id attribute: for an app with Id 7 the path is
            // user/software/app[@app_id='7']. A match is updated in place, which needs its three
            // child elements to exist; otherwise a new app element is appended under software.
            XmlNode i = doc.SelectSingleNode("user/software/app[@app_id='" + _app.Id + "']");
            if (i != null)
            {
                i.SelectSingleNode("app_name").InnerText = _app.Name;
                i.SelectSingleNode("expire_date").InnerText = _app.ExpireDate.ToString();
                i.SelectSingleNode("expire_remind_me").InnerText = _app.ExpireRemindMe.ToString();
            }
            else
            {
                XmlElement el = doc.CreateElement("app");
                el.SetAttribute("app_id", _app.Id.ToString());
                XmlElement el1 = doc.CreateElement("app_name");
                el1.InnerText = _app.Name;
                el.AppendChild(el1);
                XmlElement el2 = doc.CreateElement("expire_date");
                el2.InnerText = _app.ExpireDate.ToString();
                el.AppendChild(el2);
                XmlElement el3 = doc.CreateElement("expire_remind_me");
                // A new entry's reminder starts at DateTime.MinValue; only the update branch above
                // writes ExpireRemindMe.
                el3.InnerText = DateTime.MinValue.ToString();
                el.AppendChild(el3);
                doc.SelectSingleNode("user/software").AppendChild(el);
            }
            Save();

        }

        /// <summary>
        /// Turns the text back into a plain string, encodes it as UTF-16 bytes, protects them for
        /// the current Windows user with the fixed entropy and returns base64, so only the same
        /// Windows user can decrypt the file.
        /// </summary>
        private static string EncryptString(SecureString input)
        {
            return Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(
                System.Text.Encoding.Unicode.GetBytes(ToInsecureString(input)),
                entropy,
                System.Security.Cryptography.DataProtectionScope.CurrentUser));
        }

        /// <summary>
        /// Mirrors EncryptString. Any failure, such as invalid base64, data protected for another
        /// user or altered bytes, is swallowed and returns an empty SecureString.
        /// </summary>
        private static SecureString DecryptString(string encryptedData)
        {
            try
            {
                byte[] decryptedData = System.Security.Cryptography.ProtectedData.Unprotect(
                    Convert.FromBase64String(encryptedData),
                    entropy,
                    System.Security.Cryptography.DataProtectionScope.CurrentUser);
                return ToSecureString(System.Text.Encoding.Unicode.GetString(decryptedData));
            }
            catch
            {
                return new SecureString();
            }
        }

        /// <summary>
        /// Copies the text into a SecureString one character at a time and seals it with
        /// MakeReadOnly; empty input gives an empty, read-only instance.
        /// </summary>
        private static SecureString ToSecureString(string input)
        {
            SecureString secure = new SecureString();
            foreach (char c in input)
            {
                secure.AppendChar(c);
            }
            secure.MakeReadOnly();
            return secure;
        }

        /// <summary>
        /// Copies the SecureString into an unmanaged BSTR, reads that into a managed string, and
        /// zeroes and frees the BSTR in finally even if the read throws.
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
        /// Returns true when the file is gone or was never there, and false after logging a
        /// failure. The in-memory document is kept, so a later Save writes the file again.
        /// </summary>
        public bool DeleteLicenseFile()
        {
            try
            {
                if (File.Exists(xmlpath))
                {
                    File.Delete(xmlpath);
                }
            }
            catch (Exception ex)
            {
                Message(ex.ToString());
                return false;
            }
            return true;
        }

        /// <summary>
        /// Appends a timestamped line to PMAccess.log in the LanleVel folder under roaming
        /// application data, then shows the text. AppendText does not create that folder, so it
        /// must already exist.
        /// </summary>
        public void Message(string mymessage)
        {
            using (StreamWriter w = File.AppendText(appdata + "\\LanleVel" + "\\PMAccess.log"))
            {
                w.WriteLine("{0} ---- {1}", DateTime.Now.ToString(), mymessage);
            }
            // Only the message box is guarded; a failure to append to the log escapes Message,
            // including from the catch blocks in CreateXML and DeleteLicenseFile.
            try
            {
                MessageBox.Show(mymessage);
            }
            catch { }
        }
    }
}
