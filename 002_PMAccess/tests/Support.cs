using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Xunit;

// The licence files, the stand-in database and the dialogs are shared by the whole process.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PMAccess.Tests
{
    /// <summary>
    /// Answers the modal dialogs that open on this thread, in order, as a user would: from a
    /// Windows Forms timer that runs inside the dialog's own message loop.
    /// </summary>
    static class User
    {
        public static System.Windows.Forms.Timer Answer(params Action<Form>[] answers)
        {
            var answered = new List<Form>();
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible && !answered.Contains(f));
                if (dialog == null) return;
                answered.Add(dialog);
                if (answered.Count == answers.Length) timer.Stop();
                answers[answered.Count - 1](dialog);
            };
            timer.Start();
            return timer;
        }

        /// <summary>
        /// Reads a message box's text and presses its OK button.
        /// </summary>
        public static Action<Form> ReadMessage(Action<string> read)
        {
            return box =>
            {
                read((string)box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(box));
                box.AcceptButton.PerformClick();
            };
        }
    }

    /// <summary>
    /// A fact that needs the stand-in database, whose native SQLite library is had only for x64.
    /// </summary>
    class DatabaseFactAttribute : FactAttribute
    {
        public DatabaseFactAttribute()
        {
            if (RuntimeInformation.OSArchitecture != Architecture.X64)
                Skip = "The stand-in database needs SQLite.Interop, which is to be had only for x64.";
        }
    }

    static class CloudDb
    {
        /// <summary>
        /// Makes a fresh stand-in database from schema.sql and runs the given SQL in it.
        /// </summary>
        public static void Fresh(string sql = "")
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cloud.db");
            File.Delete(file);
            Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CloudDb", "schema.sql")) + sql);
        }

        public static void Execute(string sql)
        {
            using (var connection = new SQLiteConnection("data source=" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cloud.db")))
            {
                connection.Open();
                using (var command = new SQLiteCommand(sql, connection))
                    command.ExecuteNonQuery();
            }
        }
    }

    static class EmailStub
    {
        public static readonly string Outbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outbox");
        private static readonly Lazy<bool> started = new Lazy<bool>(() =>
        {
            var address = new Uri(ConfigurationManager.AppSettings["EmailServiceAddress"]);
            new Thread(() => EmailService.Program.Main(new[] { address.ToString(), Outbox, ConfigurationManager.AppSettings["EmailServicePassword"] })) { IsBackground = true }.Start();
            for (int i = 0; i < 50; i++)
            {
                try
                {
                    using (new System.Net.Sockets.TcpClient(address.Host, address.Port)) return true;
                }
                catch (System.Net.Sockets.SocketException)
                {
                    Thread.Sleep(100);
                }
            }
            return false;
        });

        public static void Start()
        {
            Assert.True(started.Value, "The e-mail service stand-in did not start.");
            if (Directory.Exists(Outbox))
                foreach (string mail in Directory.GetFiles(Outbox)) File.Delete(mail);
        }

        /// <summary>
        /// Waits for the mail the service delivers, keeping this thread's messages flowing.
        /// </summary>
        public static string WaitForMail()
        {
            for (int i = 0; i < 100; i++)
            {
                string mail = Directory.Exists(Outbox) ? Directory.GetFiles(Outbox).FirstOrDefault() : null;
                if (mail != null) return File.ReadAllText(mail);
                Application.DoEvents();
                Thread.Sleep(100);
            }
            return null;
        }
    }
}
