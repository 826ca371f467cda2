/*
 * Holds a SetCsyTransformation command: a target coordinate system, three offsets x0, y0, z0 and
 * three angles theta, psi and phi. CheckArguments reads a keyword followed by six numbers from the
 * parser's arrays. It checks that the system is one of seven allowed values and that theta lies in
 * 0..180, and only then copies all fields. getCommandStringT writes the fields back out as command
 * text after a caller-supplied tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
    public class SetCsyTransformationCommand : Command
    {
        #region Internal data (members)
        /// <summary>
        /// Keeps the enum's default value until the constructor, setCoordSys or CheckArguments sets
        /// it.
        /// </summary>
        private coordSysType coordSys;
        private double x0;
        private double y0;
        private double z0;
        private double theta;
        private double psi;
        private double phi;
        #endregion

        #region public members
        #region Constructor(s)
        public SetCsyTransformationCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.SetCsyTransformation)
        {
        }
        /// <summary>
        /// Parameter order matches the command text: inX0 through inPhi map to argument indices 2,
        /// 4, 6, 8, 10 and 12.
        /// </summary>
        public SetCsyTransformationCommand(int tgNum, Command.coordSysType inCoordSys, double inX0, double inY0, double inZ0, double inTheta, double inPsi, double inPhi)
            : base(tgNum, tagIdType.CommandTag, commandNameType.SetCsyTransformation)
        {
            coordSys = inCoordSys;
            x0 = inX0;
            y0 = inY0;
            z0 = inZ0;
            theta = inTheta;
            psi = inPsi;
            phi = inPhi;
        }
        #endregion

        #region Destructor(s)
        ~SetCsyTransformationCommand() { }
        #endregion

        public void setCoordSys(Command.coordSysType inCoordSys)
        {
            coordSys = inCoordSys;
        }
        public void setX0(double inX0)
        {
            x0 = inX0;
        }
        public void setY0(double inY0)
        {
            y0 = inY0;
        }
        public void setZ0(double inZ0)
        {
            z0 = inZ0;
        }
        public void setTheta(double inTheta)
        {
            theta = inTheta;
        }
        public void setPsi(double inPsi)
        {
            psi = inPsi;
        }
        public void setPhi(double inPhi)
        {
            phi = inPhi;
        }
        public Command.coordSysType getCoordSys()
        {
            return coordSys;
        }
        public double getX0()
        {
            return x0;
        }
        public double getY0()
        {
            return y0;
        }
        public double getZ0()
        {
            return z0;
        }
        public double getTheta()
        {
            return theta;
        }
        public double getPsi()
        {
            return psi;
        }
        public double getPhi()
        {
            return phi;
        }
        #region Base class overrides
        /// <summary>
        /// Offsets get six decimals and the angles two, so theta 45.678 prints as 45.68. Text
        /// produced here therefore carries less angle precision than the stored fields.
        /// </summary>
        public string getCommandStringT(string tagString)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            return String.Format(nfi,
                "{0} SetCsyTransformation({1},{2:f6},{3:f6},{4:f6},{5:f2},{6:f2},{7:f2})",
                tagString, Command.getKeyString(coordSys), x0, y0, z0, theta, psi, phi);
        }
        #endregion

        /**
        SetCsyTransformation(enumerateType, double, double, double, double, double, double)
        */
        #region Check for correctness of arguments
        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            // 13 entries means one keyword and then six numbers, each preceded by a separator. A
            // wrong count returns 43 directly instead of a named ReportNode constant.
            if (argCount != 13)
                return 43;
            // Here separators must be keyword entries rather than simply non-numbers. Indices 1,
            // 3, 5, 7, 9 and 11 must be ARGKEYWORD and 2, 4, 6, 8, 10 and 12 must be ARGDOUBLE, so
            // x0 is at index 2 and phi at index 12.
            if (
                argTypes[0] != argItemType.ARGKEYWORD || argTypes[1] != argItemType.ARGKEYWORD ||
                argTypes[2] != argItemType.ARGDOUBLE || argTypes[3] != argItemType.ARGKEYWORD ||
                argTypes[4] != argItemType.ARGDOUBLE || argTypes[5] != argItemType.ARGKEYWORD ||
                argTypes[6] != argItemType.ARGDOUBLE || argTypes[7] != argItemType.ARGKEYWORD ||
                argTypes[8] != argItemType.ARGDOUBLE || argTypes[9] != argItemType.ARGKEYWORD ||
                argTypes[10] != argItemType.ARGDOUBLE || argTypes[11] != argItemType.ARGKEYWORD ||
                argTypes[12] != argItemType.ARGDOUBLE)
            {
                return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
            }
            // Accepts seven systems, including the temporary workpiece, basis and sheet variants
            // and the machine system. Any other keyword value gets a dedicated wrong-type code
            // instead of the parse error.
            if (argKeywords[0].Item1 != (int)Command.coordSysType.cdWorkpieceCsyTmp &&
                argKeywords[0].Item1 != (int)Command.coordSysType.cdWorkpieceCsy &&
                argKeywords[0].Item1 != (int)Command.coordSysType.cdBasisCsyTmp &&
                argKeywords[0].Item1 != (int)Command.coordSysType.cdSheetCsyTmp &&
                argKeywords[0].Item1 != (int)Command.coordSysType.cdBasisCsy &&
                argKeywords[0].Item1 != (int)Command.coordSysType.cdSheetCsy &&
                argKeywords[0].Item1 != (int)Command.coordSysType.cdMachineCsy)
            {
                return ReportNode.ERR_SET_CSY_WRONG_COORDINATE_TYPE;
            }
            // Only theta, at index 8, is range-checked. The bounds are inclusive, so 0 and 180
            // pass while -1 or 180.5 return the theta error; psi and phi are taken as given.
            if (argDoubles[8] < 0.0 || argDoubles[8] > 180.0)
            {
                return ReportNode.ERR_SET_CSY_THETA_OUT_OF_RANGE;
            }

            // All fields are written only after every check has passed, so a rejected command
            // keeps its previous transformation.
            coordSys = (Command.coordSysType)argKeywords[0].Item1;
            x0 = argDoubles[2];
            y0 = argDoubles[4];
            z0 = argDoubles[6];
            theta = argDoubles[8];
            psi = argDoubles[10];
            phi = argDoubles[12];

            return ReportNode.NO_ERROR;
        }
        #endregion
        #endregion
    }
}
