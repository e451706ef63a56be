/*
 * Lets the user report an error: a dialog shows the message and collects extra notes, then the
 * report is saved as an AspNetErrors row and a summary is posted to an email web service.
 * SendEmailAsync is not awaited, so SendReport returns before the post ends. For a user id of "-1"
 * a notice is shown instead, and nothing is stored or sent.
 */
using System;
using System.Configuration;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Windows.Forms;
using Newtonsoft.Json;

namespace PMAccess
{
    public class ErrorReport
    {
        /// <summary>
        /// Shows frmErrorReport with the error in textBox2 and sends only when the dialog returns
        /// OK, using textBox1's text as the notes; the timestamp is taken after the dialog closes.
        /// </summary>
        public void Report(string error, string error_type, int softwareid)
        {
            var error_report = new frmErrorReport();
            error_report.textBox2.Text = error;
            if (error_report.ShowDialog() == DialogResult.OK)
            {
                SendReport(error, DateTime.Now, error_type, error_report.textBox1.Text, softwareid);
            }
        }

        private void SendReport(string error_msg, DateTime error_date, string error_type, string error_additional,
            int softwareid)
        {
            var settings = new clsSettings(false, false, false);
            var user = settings.GetUser();

            var app = settings.GetApp(softwareid);

            if (user.Id == "-1")
                MessageBox.Show("You have an offline license. Cannot send error.");
            else
            {
                using (var db = new ProjectCloudContext())
                {
                    var error = new AspNetErrors();
                    error.UserId = user.Id;
                    error.Type = error_type;
                    error.Message = error_msg;
                    error.Date = error_date;
                    error.Additonal = error_additional;
                    error.SoftwareId = softwareid;

                    // The row is saved before the email is built; if SaveChanges throws, nothing
                    // is emailed and the exception leaves Report uncaught.
                    db.AspNetErrors.Add(error);
                    db.SaveChanges();


                    // Placeholders follow argument position, not their order in the text: {5} is
                    // the username, {6} the company, {7} and {8} the first and last names, then
                    // {0} date, {1} type, {2} software name, {3} message, {4} notes, joined by
                    // HTML line breaks.
                    var message = string.Format(
                        "Username: {5}<br />Company: {6}<br />Name: {7} {8}<br />Date: {0}<br />Type: {1}<br />Software: {2}<br />Error: {3}<br />Additional: {4}",
                        error_date, error_type, app.Name, error_msg, error_additional, user.Username, user.CompanyName,
                        user.FirstName, user.LastName);
                    var emailTemplate = new EmailMsg
                    {
                        // The service's password comes from the program's config file, not the code.
                        Password = ConfigurationManager.AppSettings["EmailServicePassword"],
                        Message = message
                    };

                    // Not awaited: the post runs on after this method returns, and its failures
                    // are shown by SendEmailAsync itself.
                    SendEmailAsync(emailTemplate);
                }
            }
        }

        /// <summary>
        /// Posts the message as JSON to Errors/SendEmail, at the service address that the
        /// program's config file names under EmailServiceAddress, if it does. A non-success status
        /// throws and is shown to the user.
        /// </summary>
        private static async void SendEmailAsync(EmailMsg msg)
        {
            HttpResponseMessage response = new HttpResponseMessage();
            try
            {
                var client = new HttpClient();
                // PostAsync resolves "Errors/SendEmail" against this base, so a configured address
                // with a path needs a trailing slash, or its last path segment is replaced.
                client.BaseAddress = new Uri(ConfigurationManager.AppSettings["EmailServiceAddress"] ?? "https://login.vendor.example");
                client.DefaultRequestHeaders.Accept.Clear();
                client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
                using (client)
                {
                    var json = JsonConvert.SerializeObject(msg);
                    var httpContent = new StringContent(json, Encoding.UTF8, "application/json");
                    response = await client.PostAsync("Errors/SendEmail", httpContent);

                    response.EnsureSuccessStatusCode(); // Throws if not a success
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.ToString());
            }
        }
    }

    /// <summary>
    /// The JSON body sent by SendEmailAsync; Newtonsoft writes the two properties under their own
    /// names.
    /// </summary>
    public class EmailMsg
    {
        public string Password { get; set; }
        public string Message { get; set; }
    }
}
