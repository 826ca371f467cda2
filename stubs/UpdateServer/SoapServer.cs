// Stand-in for the software-update web service: answers the SOAP 1.1 calls of the SlmService client
// (namespace http://www.meltazo.com/SLM/) on http://127.0.0.1:port/.
using System;
using System.Net;
using System.Text;
using System.Threading;
using System.Linq;
using System.Xml.Linq;

namespace UpdateServer
{
    /// <summary>
    /// Listens on a background thread and hands each request to the thread pool. The first element
    /// of the SOAP Body is dispatched by its local name: Ping, or an update check against the
    /// Releases. Any failure, including an unknown operation or a malformed body, is answered as a
    /// SOAP Fault with status 500. Dispose closes the listener, which makes GetContext throw and
    /// ends the serving loop.
    /// </summary>
    public class SoapServer : IDisposable
    {
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace Slm = "http://www.meltazo.com/SLM/";
        private readonly Releases m_releases;
        private readonly HttpListener m_listener = new HttpListener();

        public SoapServer(Releases releases)
        {
            m_releases = releases;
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
                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        private void Answer(HttpListenerContext context)
        {
            string reply;
            try
            {
                var request = XDocument.Load(context.Request.InputStream).Root.Element(Soap + "Body").Elements().First();
                reply = Envelope(Dispatch(request));
                context.Response.StatusCode = 200;
            }
            catch (Exception ex)
            {
                reply = Envelope(new XElement(Soap + "Fault", new XElement("faultcode", "s:Client"), new XElement("faultstring", ex.Message)));
                context.Response.StatusCode = 500;
            }
            var bytes = Encoding.UTF8.GetBytes(reply);
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private XElement Dispatch(XElement request)
        {
            switch (request.Name.LocalName)
            {
                case "Ping":
                    return new XElement(Slm + "PingResponse", new XElement(Slm + "PingResult", true));
                case "CheckUpdates":
                case "CheckForUpdates":
                    var product = new Guid(request.Element(Slm + "applicationId").Value);
                    var version = new Version((int)request.Element(Slm + "major"), (int)request.Element(Slm + "minor"), (int)request.Element(Slm + "build"), (int)request.Element(Slm + "revision"));
                    var result = m_releases.Check(product, version);
                    var item = new XElement(Slm + (request.Name.LocalName + "Result"), new XElement(Slm + "UpdateAvailable", result.available));
                    if (result.description != null)
                        item.Add(new XElement(Slm + "Description", result.description));
                    if (result.url != null)
                        item.Add(new XElement(Slm + "Url", result.url));
                    item.Add(new XElement(Slm + "Required", result.required));
                    return new XElement(Slm + (request.Name.LocalName + "Response"), item);
                default:
                    throw new InvalidOperationException("Unknown operation " + request.Name);
            }
        }

        private static string Envelope(XElement body)
        {
            return new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "s", Soap), new XElement(Soap + "Body", body)).ToString(SaveOptions.DisableFormatting);
        }

        public void Dispose()
        {
            m_listener.Close();
        }
    }
}
