/*
 * Builds an XML request for each automatic licence action, posts it to the server on a
 * BackgroundWorker and turns the reply into a CMMixedException that is handed to
 * OnActionCompleteResult. The product and publisher in each request come from static fields that
 * the CMLicenseInitMgr constructor sets, so a manager should be created before any action runs, or
 * both go out as empty strings. Listeners see OnWorkerMethodStart first, then the result, then
 * OnWorkerMethodComplete. Manual entry points of automatic types and automatic entry points of
 * manual types throw.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace MixedLib
{
    // The wrappers' members that sat in the native half. An automatic action sends its request to the
    // licence server the caller names and reports the answer through OnActionCompleteResult. A grant
    // would have to be checked and stored in trusted storage by the vendor's native library, which is
    // not part of this build, so no action ends in success here: a refusal reports
    // eActionDeniedByServer, any other answer eActivationLibraryNotLoaded. Manual and file-based
    // actions need that library too and report eActivationLibraryNotLoaded.

    public abstract partial class CMActionbase
    {
        /// <summary>
        /// Runs one request to the licence server on m_pBackgroundObject, between
        /// OnWorkerMethodStart and OnWorkerMethodComplete.
        /// </summary>
        protected void RunAutomaticAction(string action, List<string> sIDs, string cServer, Dictionary<string, string> attributes)
        {
            // A new worker is made on each call and replaces the one held in m_pBackgroundObject.
            m_pBackgroundObject = new BackgroundWorker();
            // The exchange runs off the calling thread; its return value travels to the completion
            // handler in e.Result.
            m_pBackgroundObject.DoWork += (s, e) => e.Result = Exchange(action, sIDs, cServer, attributes);
            m_pBackgroundObject.RunWorkerCompleted += (s, e) =>
            {
                // The error is checked first because reading e.Result after DoWork threw raises an
                // exception; an escaped exception is reported as eUnknownError with its message.
                // The first argument is always false here.
                raise_OnActionCompleteResult(false, e.Error != null ? new CMMixedException(EMExceptionReason.eUnknownError, 0, e.Error.Message) : (CMMixedException)e.Result);
                raise_OnWorkerMethodComplete();
            };
            // Raised before RunWorkerAsync so that the start event always comes before the
            // completion events; if this runs on a UI thread, the completion handler runs back on
            // that thread.
            raise_OnWorkerMethodStart();
            m_pBackgroundObject.RunWorkerAsync();
        }

        private static CMMixedException Exchange(string action, List<string> sIDs, string cServer, Dictionary<string, string> attributes)
        {
            // XAttribute rejects null values, hence the empty-string fallbacks. An activation with
            // one ID and one attribute gives activationRequest(action, product, publisher) with
            // one id child and one attribute child holding name and value.
            var request = new XElement("activationRequest", new XAttribute("action", action),
                new XAttribute("product", CMLicenseInitMgr.ProductName ?? string.Empty), new XAttribute("publisher", CMLicenseInitMgr.Publisher ?? string.Empty));
            // Every ID goes into the request in list order, not only the first one that the
            // callers keep.
            foreach (string id in sIDs)
                request.Add(new XElement("id", id));
            // Repair and return pass null here, so their requests carry IDs only.
            if (attributes != null)
                foreach (var attribute in attributes)
                    request.Add(new XElement("attribute", new XAttribute("name", attribute.Key), attribute.Value));

            string reply;
            try
            {
                using (var client = new WebClient())
                {
                    client.Headers[HttpRequestHeader.ContentType] = "text/xml; charset=utf-8";
                    reply = client.UploadString(cServer.Contains("://") ? cServer : "http://" + cServer + "/", request.ToString());
                }
            }
            catch (WebException ex) when (ex.Response != null)
            {
                // An error status that still carries a response body is read as UTF-8 and parsed
                // like a normal reply, so a refusal sent with an HTTP error is still recognised.
                using (var reader = new StreamReader(ex.Response.GetResponseStream(), Encoding.UTF8))
                    reply = reader.ReadToEnd();
            }
            catch (Exception ex)
            {
                // Failures without any response, such as a refused connection or a timeout, are
                // reported as a connection error.
                return new CMMixedException(EMExceptionReason.eFlxActTranConnectToServerError, 0, ex.Message);
            }

            try
            {
                // An empty or non-XML reply makes Parse throw XmlException, which becomes the
                // invalid-response reason below.
                var response = XElement.Parse(reply);
                // Only result="denied" is checked. A missing code attribute gives 0 and a missing
                // reason the default text; a code that is not an integer throws FormatException,
                // which escapes to the worker and is reported as eUnknownError.
                if ((string)response.Attribute("result") == "denied")
                    return new CMMixedException(EMExceptionReason.eActionDeniedByServer, (int?)response.Attribute("code") ?? 0, (string)response.Attribute("reason") ?? "Denied by the licence server");
            }
            catch (System.Xml.XmlException ex)
            {
                return new CMMixedException(EMExceptionReason.eFlxActTranResponseXMLNotValidError, 0, ex.Message);
            }
            // Every well-formed reply that is not a denial ends here, whatever it says.
            return new CMMixedException(EMExceptionReason.eActivationLibraryNotLoaded, 0, "The native activation library that processes the server's response is not available");
        }

        /// <summary>
        /// These helpers only build the exception; callers throw it.
        /// </summary>
        internal static CMMixedException NeedsNativeLibrary()
        {
            return new CMMixedException(EMExceptionReason.eActivationLibraryNotLoaded, 0, "The native activation library is not available");
        }

        internal static CMMixedException InvalidOperation()
        {
            return new CMMixedException(EMExceptionReason.eInvalidOperation, 0, "Not an operation of this action");
        }
    }

    public partial class CMLicenseInitMgr
    {
        /// <summary>
        /// Static, so every action reads the values from the most recently constructed manager.
        /// </summary>
        internal static string ProductName;
        internal static string Publisher;

        /// <summary>
        /// Names the product and publisher that the actions that follow are for.
        /// </summary>
        public CMLicenseInitMgr(string sProductName, string sPublisher)
        {
            ProductName = sProductName;
            Publisher = sPublisher;
        }

        /// <summary>
        /// After this, later requests send empty product and publisher attributes.
        /// </summary>
        void iDispose()
        {
            ProductName = null;
            Publisher = null;
        }
    }

    public partial class CMCustomAttributes
    {
        public void SetAttributes(Dictionary<string, string> dictCustAttributes)
        {
            // Keeps the caller's dictionary object itself, so later changes the caller makes to it
            // are seen through this field.
            m_DictCustomAttributes = dictCustAttributes;
        }
    }

    public partial class CMAutomaticActivation
    {
        public CMAutomaticActivation(Dictionary<string, string> dictCustomAttributes)
        {
            // This dictionary is sent as the attribute elements of every activation request this
            // instance makes.
            m_dictCustomAttributes = dictCustomAttributes;
        }

        public override void AutomaticAction(List<string> sIDs, string cServer)
        {
            m_sServer = cServer;
            // Only the first ID is remembered as the entitlement ID, null when the list is empty;
            // all IDs are still sent.
            m_sEntitlementID = sIDs.Count > 0 ? sIDs[0] : null;
            RunAutomaticAction("activate", sIDs, cServer, m_dictCustomAttributes);
        }

        /// <summary>
        /// Automatic types refuse the manual calls with eInvalidOperation.
        /// </summary>
        public override bool PreManualAction(List<string> sIDs, string cServer, string pFilePath) { throw InvalidOperation(); }

        public override void ProcessManualAction(string FilePath) { throw InvalidOperation(); }

        void iDispose() { }
    }

    public partial class CMAutomaticRepair
    {
        public override void AutomaticAction(List<string> sIDs, string cServer)
        {
            m_sServer = cServer;
            // As with activation, the first ID is kept as the fulfillment ID and the whole list is
            // sent.
            m_sFulfillmentID = sIDs.Count > 0 ? sIDs[0] : null;
            RunAutomaticAction("repair", sIDs, cServer, null);
        }

        public override bool PreManualAction(List<string> sIDs, string cServer, string pFilePath) { throw InvalidOperation(); }

        public override void ProcessManualAction(string FilePath) { throw InvalidOperation(); }

        void iDispose() { }
    }

    public partial class CMAutomaticReturn
    {
        public override void AutomaticAction(List<string> sIDs, string cServer)
        {
            m_sServer = cServer;
            // A return remembers only the server; its IDs go into the request without being
            // stored.
            RunAutomaticAction("return", sIDs, cServer, null);
        }

        public override bool PreManualAction(List<string> sIDs, string cServer, string pFilePath) { throw InvalidOperation(); }

        public override void ProcessManualAction(string FilePath) { throw InvalidOperation(); }

        void iDispose() { }
    }

    public partial class CMManualRepair
    {
        /// <summary>
        /// Manual types refuse the automatic call as invalid and fail the manual calls with
        /// eActivationLibraryNotLoaded.
        /// </summary>
        public override void AutomaticAction(List<string> sIDs, string cServer) { throw InvalidOperation(); }

        public override bool PreManualAction(List<string> sIDs, string cServer, string pFilePath) { throw NeedsNativeLibrary(); }

        public override void ProcessManualAction(string FilePath) { throw NeedsNativeLibrary(); }

        void iDispose() { }
    }

    public partial class CMManualReturn
    {
        public override void AutomaticAction(List<string> sIDs, string cServer) { throw InvalidOperation(); }

        public override bool PreManualAction(List<string> sIDs, string cServer, string pFilePath) { throw NeedsNativeLibrary(); }

        public override void ProcessManualAction(string FilePath) { throw NeedsNativeLibrary(); }

        void iDispose() { }
    }

    public partial class CMProcessManualActivation
    {
        public override void AutomaticAction(List<string> sIDs, string cServer) { throw InvalidOperation(); }

        public override bool PreManualAction(List<string> sIDs, string cServer, string pFilePath) { throw NeedsNativeLibrary(); }

        public override void ProcessManualAction(string FilePath) { throw NeedsNativeLibrary(); }

        void iDispose() { }
    }

    // No native objects are ever made, so these have nothing to release.
    public partial class CMCommLicSpcLibrary
    {
        void iDispose() { }
    }

    public partial class CMLocalActivation
    {
        void iDispose() { }
    }

    public partial class CMShortCode
    {
        void iDispose() { }
    }
}
