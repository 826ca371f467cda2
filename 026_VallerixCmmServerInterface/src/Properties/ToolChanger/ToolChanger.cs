/*
 * Holds two tool names for the tool changer, the active one and a found one. Both are null until
 * set, and nothing here keeps them in step.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.ToolChanger
{
    public class ToolChanger : Property
    {
        private string activeTool;
        public string ActiveTool
        {
            get { return activeTool; }
            set { activeTool = value; }
        }
        private string foundTool;
        public string FoundTool
        {
            get { return foundTool; }
            set { foundTool = value; }
        }
    }
}
