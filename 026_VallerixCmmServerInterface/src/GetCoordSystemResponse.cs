/*
 * A command-tagged reply naming a coordinate system. The coordSysType value is turned into its
 * keyword by Response.getKeyString and wrapped in CoordSystem(...) after the tag.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class GetCoordSystemResponse : Response
    {
        private coordSysType coordSys;

        /// <summary>
        /// Leaves coordSys at the enum's default value until setCoordSys is called.
        /// </summary>
        public GetCoordSystemResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetCoordSystem)
        {
        }

        public GetCoordSystemResponse(int inTagNumber, coordSysType inCoordSys) :
            base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetCoordSystem)
        {
            this.coordSys = inCoordSys;
        }

        ~GetCoordSystemResponse()
        {
        }

        public void setCoordSys(coordSysType inCoordSys)
        {
            this.coordSys = inCoordSys;
        }

        private coordSysType getCoordSys()
        {
            return this.coordSys;
        }

        /// <summary>
        /// Writes only the keyword, so the reply reads tag # CoordSystem(keyword) with nothing
        /// else.
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # CoordSystem({1})", new object[] { tagString, Response.getKeyString(this.coordSys) });
        }
    }
}
