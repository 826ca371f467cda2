using System;
using System.Collections.Generic;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Controller Send Assignment Command
    /// </summary>
    public class ControllerSendAssignmentCommand : Command
    {
        #region Private Fields

        /// <summary>
        /// Outgoing properties, written in list order by getCommandStringT.
        /// </summary>
        private List<OneProperty> props;

        #endregion
        #region Public Properties

        public List<OneProperty> Props
        {
            get { return props; }
            set { props = value; }
        }
        #endregion
        #region Public Methods

        /// <summary>
        /// ControllerSendAssignment Command default constructor
        /// </summary>
        public ControllerSendAssignmentCommand()
        {
            // Leaves props null, so getCommandStringT needs Props set before it is called.
            return;
        }

        /// <summary>
        /// ControllerSendAssignment Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public ControllerSendAssignmentCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSendAssignment)
        {
            // Starts with an empty list, which builds "tag ControllerSendAssignment()".
            props = new List<OneProperty>();
        }

        /// <summary>
        /// ControllerSendAssignment Command constructor with properties
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        /// <param name="inProps">the properties to send</param>
        public ControllerSendAssignmentCommand(int tgNum, List<OneProperty> inProps)
            : base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSendAssignment)
        {
            // Keeps the caller's list itself rather than a copy, so later changes to that list
            // show up in the built string.
            props = inProps;
        }

        /// <summary>
        /// ControllerSendAssignment destructor
        /// </summary>
        ~ControllerSendAssignmentCommand()
        {
            props = null;
        }

        /// <summary>
        /// Build the command string
        /// </summary>
        /// <param name="tagString">the tag string</param>
        /// <returns>the command string</returns>
        public string getCommandStringT(string tagString)
        {
            bool needComma = false;
            // Invariant format keeps the tag text the same on any machine culture.
            string result = string.Format(NumberFormatInfo.InvariantInfo, "{0} ControllerSendAssignment(", tagString);
            foreach (OneProperty prop in props)
            {
                // Puts ", " only between items, never before the first. Two properties a and b
                // with tag T give "T ControllerSendAssignment(a, b)".
                if (needComma)
                    result += ", ";
                // Each item appears exactly as its ToString returns it.
                result += prop.ToString();
                needComma = true;
            }
            result += ")";
            return result;
        }

        /// <summary>
        /// Check the ControllerSendAssignment arguments
        /// </summary>
        /// <param name="argCount">the number os arguments</param>
        /// <param name="argDoubles">the array of doubles</param>
        /// <param name="argKeywords">the array of keywords</param>
        /// <param name="argSize">the array size</param>
        /// <param name="argStrings">the arrat of strings</param>
        /// <param name="argTypes">the array of types</param>
        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize,
                                           string[] argStrings, argItemType[] argTypes)
        {
            // Reads what getCommandStringT writes, "P100(5), P101(7)": Create*'s property form.
            return new CreateToolCommand(0, props).CheckArguments(argCount, argDoubles, argKeywords, argSize, argStrings, argTypes);
        }
        #endregion
    }
}
