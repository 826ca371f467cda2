/*
 * A command-tagged reply carrying a version string, which is wrapped in quotes inside
 * DMEVersion(...). The version can be given to the constructor or set later with setVersion.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class GetDMEVersionResponse : Response
    {
        private string version;

        /// <summary>
        /// version stays null; string.Format writes null as empty, giving DMEVersion("").
        /// </summary>
        public GetDMEVersionResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetDMEVersion)
        {
        }

        public GetDMEVersionResponse(int inTagNumber, string inVersion):
            base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetDMEVersion)
        {
            this.version = inVersion;
        }

        ~GetDMEVersionResponse()
        {
        }

        public void setVersion(string inVersion)
        {
            this.version = inVersion;
        }

        public string getVersion()
        {
            return this.version;
        }

        /// <summary>
        /// Inserts the string unchanged, so version 1.0 gives tag # DMEVersion("1.0").
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # DMEVersion(\"{1}\")", new object[] { tagString, this.version });
        }
    }
}
