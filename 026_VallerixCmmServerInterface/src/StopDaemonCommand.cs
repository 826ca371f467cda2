/*
 * Refers to a daemon by an event tag and writes a StopDaemon command naming that tag. The tag
 * number and type live in a Tag object created with the command. The second constructor sets both
 * together, and the two setters set them separately.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    /*******************
     * class: StopDaemonCommand
     * ******************/
    public class StopDaemonCommand : Command
    {
        /// <summary>
        /// Created with the command, so the setters and getters always have a Tag object to work
        /// on.
        /// </summary>
        private Tag daemonTag = new Tag();

        public StopDaemonCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.StopDaemon)
        {
        }

        public StopDaemonCommand(Int32 tgNum, Int32 inDaemonTagNumber) :
            base(tgNum, tagIdType.CommandTag, commandNameType.StopDaemon)
        {
            daemonTag.setTagNumber(inDaemonTagNumber);
            daemonTag.setTagType(tagIdType.EventTag);
        }

        ~StopDaemonCommand()
        {
        }

        public void setDaemonTagNumber(Int32 inDaemonTagNumber)
        {
            daemonTag.setTagNumber(inDaemonTagNumber);
        }

        /// <summary>
        /// Takes no argument, because the type it sets is always the event tag type.
        /// </summary>
        public void setDaemonTagType()
        {
            daemonTag.setTagType(tagIdType.EventTag);
        }

        public Int32 getDaemonTagNumber()
        {
            return daemonTag.getTagNumber();
        }

        public tagIdType getDaemonTagType()
        {
            return daemonTag.getTagType();
        }

        /// <summary>
        /// Returns null when the tag gives no tag string. Otherwise the tag string is placed inside
        /// the parentheses after StopDaemon.
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            String daemonTagString = daemonTag.getTagString();

            if (daemonTagString != null)
            {
                NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
                String retVal = "{0} StopDaemon({1})";

                retVal = String.Format(format, retVal, tagString, daemonTagString);
                return retVal;
            }
            return (null);
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            if (argCount != 1)
            {
                return (Error.ERROR_SCANPATH_WRONG_NUM_ARGUMENTS);
            }
            else if (argTypes[0] != argItemType.ARGETAG)
            {
                // Only checks that the single argument is an event tag and stores nothing from it.
                // The daemon tag has to be set through the constructor or setDaemonTagNumber.
                return (Error.ERROR_COMMAND_ARGUMENT_NOT_A_VIRTUAL_TAG);
            }
            return (Error.ERROR_SUCCESS);
        }
    }
}
