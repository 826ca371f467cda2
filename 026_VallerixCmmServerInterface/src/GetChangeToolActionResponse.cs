/*
 * A command-tagged reply describing the action taken on a tool change: an action kind plus an X,
 * Y, Z position. The kind is stored as a changeToolActionType and is turned into text by
 * Response.getKeyString when the reply is rendered.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class GetChangeToolActionResponse : Response
    {
        private changeToolActionType changeType;
        private double x;
        private double y;
        private double z;

        /// <summary>
        /// Leaves the action at the enum's default value and the three coordinates at 0.0 until the
        /// setters are called.
        /// </summary>
        public GetChangeToolActionResponse(int inTagNumber):base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetChangeToolAction)
        {
        }

        public GetChangeToolActionResponse(int inTagNumber, changeToolActionType inChangeType, double inX, double inY, double inZ) :
            base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetChangeToolAction)
        {
            this.changeType = inChangeType;
            this.x = inX;
            this.y = inY;
            this.z = inZ;
        }

        ~GetChangeToolActionResponse()
        {
        }

        public void setChangeType(changeToolActionType inChangeType)
        {
            this.changeType = inChangeType;
        }

        public void setX(double inX)
        {
            this.x = inX;
        }

        public void setY(double inY)
        {
            this.y = inY;
        }

        public void setZ(double inZ)
        {
            this.z = inZ;
        }

        /// <summary>
        /// Returns the enum as its underlying int rather than as a changeToolActionType, so callers
        /// compare it against numbers.
        /// </summary>
        public int getChangeType()
        {
            return (int)this.changeType;
        }

        public double getX()
        {
            return this.x;
        }

        public double getY()
        {
            return this.y;
        }

        public double getZ()
        {
            return this.z;
        }

        /// <summary>
        /// Writes each coordinate with six decimals and the invariant '.', each wrapped in its own
        /// letter. For example, x=12.5 renders as X(12.500000) after the action keyword.
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # ChangeToolAction({1}, X({2:f6}), Y({3:f6}), Z({4:f6}))", new object[] { tagString, Response.getKeyString(this.changeType), this.x, this.y, this.z });
        }
    }
}
