// Stand-in for the e-mail service that ErrorReport posts to: it takes POST Errors/SendEmail with
// the JSON {Password, Message}, delivers the mail by writing it to an outbox folder and printing
// it, and answers 200; any other body gets 400, and a Password other than the one given gets 401.
// Usage: EmailService <loopback prefix, e.g. http://127.0.0.1:5080/> [outbox folder] [password]
using System;
using System.IO;
using System.Net;
using Newtonsoft.Json.Linq;

namespace EmailService
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string outbox = args.Length > 1 ? args[1] : "outbox";
            string password = args.Length > 2 ? args[2] : null;
            Directory.CreateDirectory(outbox);
            var listener = new HttpListener();
            listener.Prefixes.Add(args[0]);
            listener.Start();
            Console.WriteLine("E-mail service stand-in listening on " + args[0]);
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                context.Response.StatusCode = Deliver(context.Request, outbox, password);
                context.Response.Close();
            }
        }

        private static int Deliver(HttpListenerRequest request, string outbox, string password)
        {
            if (request.HttpMethod != "POST" || !request.Url.AbsolutePath.EndsWith("/Errors/SendEmail"))
                return 404;
            string message;
            try
            {
                string body = new StreamReader(request.InputStream, request.ContentEncoding).ReadToEnd();
                JObject json = JObject.Parse(body);
                if (json["Password"] == null || json["Message"] == null)
                    return 400;
                if (password != null && (string)json["Password"] != password)
                    return 401;
                message = (string)json["Message"];
            }
            catch (Exception)
            {
                return 400;
            }
            string file = Path.Combine(outbox, DateTime.UtcNow.ToString("yyyyMMddHHmmssfffffff") + ".html");
            File.WriteAllText(file, message);
            Console.WriteLine("Mail delivered to " + file + ":" + Environment.NewLine + message);
            return 200;
        }
    }
}
