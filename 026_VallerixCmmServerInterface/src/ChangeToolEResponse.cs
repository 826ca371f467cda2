/*
 * An event reply announcing a tool change, carrying only the tool name, with the tag number fixed
 * at 0.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class ChangeToolEResponse : Response
    {
        private string toolName;

        public ChangeToolEResponse() :
            base(0, tagIdType.EventTag, responseNameType.DataChangeToolE)
        {
        }

        public ChangeToolEResponse(string inToolName):
            base(0, tagIdType.EventTag, responseNameType.DataChangeToolE)
        {
            this.toolName = inToolName;
        }

        ~ChangeToolEResponse()
        {
        }

        public void setToolName(string inToolName)
        {
            this.toolName = inToolName;
        }

        public string getToolName()
        {
            return this.toolName;
        }

        /// <summary>
        /// Ignores tagString and always writes the fixed prefix E0000. The name goes between double
        /// quotes, so a name T1 gives E0000 # ChangeTool("T1") and a null name gives
        /// ChangeTool("").
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "E0000 # ChangeTool({0}{1}{2})", new object[] { '"', this.toolName, '"' });
        }
    }
}
