using System;
using System.Data;
using System.Threading;
using System.Windows.Forms;
using PMAccess;

namespace PMAccessExample
{
    /// <summary>
    /// Does the host's part: signs a user in through the licence file, lists the cloud database's
    /// software and reports an error. Usage: PMAccessExample [admin password]
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            var settings = new clsSettings();
            settings.SetUser(new PMUser { Id = "u1", Username = "bob", CompanyId = 1, CompanyName = "Acme", FirstName = "Bob", LastName = "Stone", CatalogTesting = new string[0] });
            settings.AddApp(new PMApp { Id = 1, Name = "Designer", ExpireDate = DateTime.Today.AddYears(1) });
            Console.WriteLine("Signed in as " + settings.GetUser().Username + ", licensed for " + settings.GetApp(1).Name);

            DataTable software = new ProjectSquirrel(args.Length > 0 ? args[0] : "").GetSoftware();
            Console.WriteLine(software.Rows.Count + " software in the cloud database");
            foreach (DataRow row in software.Rows)
                Console.WriteLine("  " + row["Id"] + ": " + row["Name"]);

            new ErrorReport().Report("Example error from the PMAccess example", "ExampleException", 1);

            // The mail is posted in the background; the message loop keeps running until it is sent.
            for (int i = 0; i < 30; i++)
            {
                Application.DoEvents();
                Thread.Sleep(100);
            }
        }
    }
}
