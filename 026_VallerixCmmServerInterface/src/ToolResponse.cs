/*
 * Wraps the answer to a tool query, holding either just a tool name or a tool object whose Name
 * becomes the name, and renders that name in quotes after the tag.
 */
using System.Xml;	// Need to add reference to Xml object
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class ToolResponse : Response
    {
        string toolName;
        bool hasTool;
        IKtool tool;

        public ToolResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataTool)
        { }

        /// <summary>
        /// This constructor leaves tool null and hasTool false, so getHasTool reports false even
        /// though a name is printed.
        /// </summary>
        public ToolResponse(int inTagNumber, string inToolName) : this(inTagNumber)
        {	// call constructor for setup
            toolName = inToolName;	
        }
        public ToolResponse(int inTagNumber, IKtool inTool)
            : this(inTagNumber)
        {	// call constructor for setup
            tool = inTool;
            // A null tool leaves hasTool false and toolName null, since the chained constructor
            // sets neither.
            if (tool != null)
            {
                hasTool = true;
                toolName = tool.Name;
            }
        }
        ~ToolResponse()
        {
        }

        public string getName() { return toolName; }

        public void setTool(IKtool inTool)
        {
            tool = inTool;
            if (tool != null)
            {
                hasTool = true;
                toolName = tool.Name;
            }
        }

        public bool getHasTool() { return hasTool; }

        public IKtool getTool() { return tool; }

        protected override string getResponseStringT(string tagString)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            // A null name prints as empty quotes, Tool(""), because string.Format writes null
            // arguments as empty text.
            return string.Format(nfi, "{0} # Tool(\"{1:s}\")", tagString, toolName);
        }
    }
}
