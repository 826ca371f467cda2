// Stand-in for the activation (licence) server: reads each activation, repair or return request
// and refuses it. It never grants anything.
using System;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace LicenceServer
{
    public class RefusingServer : IDisposable
    {
        private readonly HttpListener m_listener = new HttpListener();

        public static void Main(string[] args)
        {
            var port = args.Length > 0 ? int.Parse(args[0]) : 8734;
            new RefusingServer().Start(port);
            Console.WriteLine("LicenceServer (refuses every request) listening on http://127.0.0.1:" + port + "/");
            Thread.Sleep(Timeout.Infinite);
        }

        public void Start(int port)
        {
            m_listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            m_listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            while (m_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = m_listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                string action = "request", ids = string.Empty;
                try
                {
                    var request = XDocument.Load(context.Request.InputStream).Root;
                    action = (string)request.Attribute("action") ?? action;
                    ids = string.Join(", ", request.Elements("id").Select(e => e.Value));
                }
                catch (Exception)
                {
                }
                var reply = new XElement("activationResponse", new XAttribute("result", "denied"), new XAttribute("code", 403),
                    new XAttribute("reason", "The licence server refuses the " + action + " of " + (ids.Length > 0 ? ids : "no entitlement"))).ToString();
                var bytes = Encoding.UTF8.GetBytes(reply);
                context.Response.StatusCode = 403;
                context.Response.ContentType = "text/xml; charset=utf-8";
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            m_listener.Close();
        }
    }
}
