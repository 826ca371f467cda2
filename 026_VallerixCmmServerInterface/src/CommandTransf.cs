/*
 * Commands that save, load, delete, list, read and store named coordinate systems. Most carry only
 * a coordinate-system name: CheckArguments takes it from a single string argument, and
 * getCommandStringT quotes it into the command text. The last class also carries an origin and
 * three angles. For the name-only commands getCommandStringT returns null while no name is set, so
 * a caller has to check the result before using it. All text is built with the invariant culture,
 * so numbers always use a dot as decimal separator.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;
    using Vallerix.Cmm.Driver.Interface;

    /*******************
    * class: SaveActiveCoordSystemCommand 
    *******************/

    public class SaveActiveCoordSystemCommand : Command
    {
        /// <summary>
        /// Null until it is set by the named constructor, setCoordName or a successful
        /// CheckArguments.
        /// </summary>
        private String CoordName; // name under which the current coord. system can be stored

        public SaveActiveCoordSystemCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.SaveActiveCoordSystem)
        {
            // Null marks that no name is set yet, which makes getCommandStringT return null.
            CoordName = null;
        }

        public SaveActiveCoordSystemCommand(Int32 tgNum, String inCoordName) :
            base(tgNum, tagIdType.CommandTag, commandNameType.SaveActiveCoordSystem)
        {
            CoordName = inCoordName;
        }
        ~SaveActiveCoordSystemCommand()
        {
        }

        public void setCoordName(String inCoordName)
        {
            CoordName = inCoordName;
        }

        public String getCoordName()
        {
            return CoordName;
        }

        /// <summary>
        /// Inserts the name as it is between quote characters. For example, name Base and tag T
        /// give T SaveActiveCoordSystem("Base").
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            if (CoordName != null)
            {
                NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
                String retVal = "{0} SaveActiveCoordSystem(\"{1}\")";

                retVal = String.Format(format, retVal, tagString, CoordName);
                return retVal;
            }
            // Null signals that no command text can be built without a name.
            return null;
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // Exactly one argument is accepted. Zero or several return the wrong-number error, a
            // non-string returns the incompatible-type error, and in both cases CoordName is
            // unchanged.
            if (argCount != 1)
            {
                return (Error.ERROR_SCANPATH_WRONG_NUM_ARGUMENTS);
            }
            else if (argTypes[0] != argItemType.ARGSTRING)
            {
                return (Error.ERROR_ARGUMENT_INCOMPATIBLE_ARGUMENT_TYPE);
            }
            // Stored only after both checks have passed.
            CoordName = argStrings[0];
            return (Error.ERROR_SUCCESS);
        }
    }

    /************************
     * class: LoadCoordSystemCommand
     * *********************/
    public class LoadCoordSystemCommand : Command
    {
        /// <summary>
        /// Name of the stored system to load. While it is null, getCommandStringT returns null.
        /// </summary>
        private String CoordName;

        public LoadCoordSystemCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.LoadCoordSystem)
        {
            CoordName = null;
        }

        public LoadCoordSystemCommand(Int32 tgNum, String inCoordName) :
            base(tgNum, tagIdType.CommandTag, commandNameType.LoadCoordSystem)
        {
            CoordName = inCoordName;
        }

        ~LoadCoordSystemCommand()
        {
        }

        public void setCoordName(String inCoordName)
        {
            CoordName = inCoordName;
        }

        public String getCoordName()
        {
            return CoordName;
        }

        /// <summary>
        /// Same form as the save command: name Base and tag T give T LoadCoordSystem("Base"), and
        /// there is no text without a name.
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            if (CoordName != null)
            {
                NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
                String retVal = "{0} LoadCoordSystem(\"{1}\")";

                retVal = String.Format(format, retVal, tagString, CoordName);
                return retVal;
            }
            return null;
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // One string argument is required. Any other count or type returns an error before
            // CoordName is touched.
            if (argCount != 1)
            {
                return (Error.ERROR_SCANPATH_WRONG_NUM_ARGUMENTS);
            }
            else if (argTypes[0] != argItemType.ARGSTRING)
            {
                return (Error.ERROR_ARGUMENT_INCOMPATIBLE_ARGUMENT_TYPE);
            }
            CoordName = argStrings[0];
            return (Error.ERROR_SUCCESS);
        }
    }

    /********************
     * class: DeleteCoordSystemCommand
     * *******************/
    public class DeleteCoordSystemCommand : Command
    {
        /// <summary>
        /// Name of the stored system to delete. It is null until set, and getCommandStringT depends
        /// on it.
        /// </summary>
        private String CoordName;

        public DeleteCoordSystemCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.DeleteCoordSystem)
        {
            CoordName = null;
        }

        public DeleteCoordSystemCommand(Int32 tgNum, String inCoordName) :
            base(tgNum, tagIdType.CommandTag, commandNameType.DeleteCoordSystem)
        {
            CoordName = inCoordName;
        }

        ~DeleteCoordSystemCommand()
        {
        }

        public void setCoordName(String inCoordName)
        {
            CoordName = inCoordName;
        }

        public String getCoordName()
        {
            return CoordName;
        }

        /// <summary>
        /// Returns null while CoordName is null. Otherwise, name Base and tag T give T
        /// DeleteCoordSystem("Base").
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            if (CoordName != null)
            {
                NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
                String retVal = "{0} DeleteCoordSystem(\"{1}\")";

                retVal = String.Format(format, retVal, tagString, CoordName);
                return retVal;
            }
            return null;
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // The count is checked first, so argTypes[0] is read only when exactly one item
            // exists.
            if (argCount != 1)
            {
                return (Error.ERROR_SCANPATH_WRONG_NUM_ARGUMENTS);
            }
            else if (argTypes[0] != argItemType.ARGSTRING)
            {
                return (Error.ERROR_ARGUMENT_INCOMPATIBLE_ARGUMENT_TYPE);
            }
            CoordName = argStrings[0];
            return (Error.ERROR_SUCCESS);
        }
    }

    /************************
     * class: EnumCoordSystemsCommand 
     * ***********************/
    public class EnumCoordSystemsCommand : Command
    {
        /// <summary>
        /// Carries no parameters, so its text is always the tag followed by EnumCoordSystems().
        /// </summary>
        public EnumCoordSystemsCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.EnumCoordSystems)
        {
        }

        ~EnumCoordSystemsCommand()
        {
        }

        public String getCommandStringT(String tagString)
        {
            NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
            String retVal = "{0} EnumCoordSystems()";

            retVal = String.Format(format, retVal, tagString);
            return retVal;
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize,
            string[] argStrings, argItemType[] argTypes)
        {
            // Any argument at all is rejected. An empty list succeeds without changing anything.
            if (argCount != 0)
            {
                return (Error.ERROR_MEAS_PATH_TOOL_WRONG_CHECK_ARGUMENTS);
            }
            return (Error.ERROR_SUCCESS);
        }
    }

    /******************************
     * class: GetNamedCsyTransformationCommand
     * *****************************/
    public class GetNamedCsyTransformationCommand : Command
    {
        private String CoordName; // Reads a (stored) named coordinate system

        public GetNamedCsyTransformationCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.GetNamedCsyTransformation)
        {
            CoordName = null;
        }

        public GetNamedCsyTransformationCommand(Int32 tgNum, String inCoordName) :
            base(tgNum, tagIdType.CommandTag, commandNameType.GetNamedCsyTransformation)
        {
            CoordName = inCoordName;
        }

        ~GetNamedCsyTransformationCommand()
        {
        }

        public void setCoordName(String inCoordName)
        {
            CoordName = inCoordName;
        }

        public String getCoordName()
        {
            return CoordName;
        }

        /// <summary>
        /// Returns null while no name is set. Otherwise tag T and name Base give T
        /// GetNamedCsyTransformation("Base").
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            if (CoordName != null)
            {
                NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
                String retVal = "{0} GetNamedCsyTransformation(\"{1}\")";

                retVal = String.Format(format, retVal, tagString, CoordName);
                return retVal;
            }
            return null;
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // A single string argument is required, and it replaces CoordName only on success.
            if (argCount != 1)
            {
                return (Error.ERROR_SCANPATH_WRONG_NUM_ARGUMENTS);
            }
            else if (argTypes[0] != argItemType.ARGSTRING)
            {
                return (Error.ERROR_ARGUMENT_INCOMPATIBLE_ARGUMENT_TYPE);
            }
            CoordName = argStrings[0];
            return (Error.ERROR_SUCCESS);
        }
    }

    /********************
     * class: SaveNamedCsyTransformationCommand
     * *******************/
    public class SaveNamedCsyTransformationCommand : Command
    {
        // name and position + orientation information of a coordinate system
        private String CoordName;
        /// <summary>
        /// Origin coordinates, taken from argDoubles 2, 4 and 6 and written with six decimals.
        /// </summary>
        private Double x0;
        private Double y0;
        private Double z0;
        /// <summary>
        /// Angles taken from argDoubles 8, 10 and 12 and written with two decimals. Only theta has
        /// a range check.
        /// </summary>
        private Double theta;
        private Double psi;
        private Double phi;

        /// <summary>
        /// Leaves CoordName null and every number 0. getCommandStringT still builds text in that
        /// state, and String.Format renders the null name as empty quotes.
        /// </summary>
        public SaveNamedCsyTransformationCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.SaveNamedCsyTransformation)
        {
        }

        public SaveNamedCsyTransformationCommand(
            Int32 tgNum, String inCoordName, Double inX0, Double inY0, Double inZ0, 
            Double inTheta, Double inPsi, Double inPhi) :
            base(tgNum, tagIdType.CommandTag, commandNameType.SaveNamedCsyTransformation)
        {
            CoordName = inCoordName;
            x0 = inX0;
            y0 = inY0;
            z0 = inZ0;
            theta = inTheta;
            psi = inPsi;
            phi = inPhi;
        }

        ~SaveNamedCsyTransformationCommand()
        {
        }

        public void setCoordName(String inCoordName)
        {
            CoordName = inCoordName;
        }

        public void setX0(Double inX0)
        {
            x0 = inX0;
        }

        public void setY0(Double inY0)
        {
            y0 = inY0;
        }

        public void setZ0(Double inZ0)
        {
            z0 = inZ0;
        }

        public void setTheta(Double inTheta)
        {
            theta = inTheta;
        }

        public void setPsi(Double inPsi)
        {
            psi = inPsi;
        }

        public void setPhi(Double inPhi)
        {
            phi = inPhi;
        }

        public String getCoordName()
        {
            return CoordName;
        }

        public Double getX0()
        {
            return x0;
        }

        public Double getY0()
        {
            return y0;
        }

        public Double getZ0()
        {
            return z0;
        }

        public Double getTheta()
        {
            return theta;
        }

        public Double getPsi()
        {
            return psi;
        }

        public Double getPhi()
        {
            return phi;
        }

        /// <summary>
        /// Unlike the name-only commands this never returns null. Name Base, origin 1, 2, 3 and
        /// angles 0, 90, 45 give T
        /// SaveNamedCsyTransformation("Base",1.000000,2.000000,3.000000,0.00,90.00,45.00), with no
        /// spaces after the commas.
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
            String format1 = "{0} SaveNamedCsyTransformation(\"{1}\"," +
                            "{2:f6},{3:f6},{4:f6},{5:f2},{6:f2},{7:f2})";

            return String.Format(
                format, format1, tagString, 
                CoordName, x0, y0, z0, theta, psi, phi);
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // One string and six numbers separated by dollars make 13 items. Other counts return
            // code 43.
            if (argCount != 13)
            {
                return (43);
            }
            else if ((argTypes[0] != argItemType.ARGSTRING) || (argTypes[1] != argItemType.ARGDOLLAR) || 
                 (argTypes[2] != argItemType.ARGDOUBLE) || (argTypes[3] != argItemType.ARGDOLLAR) || 
                 (argTypes[4] != argItemType.ARGDOUBLE) || (argTypes[5] != argItemType.ARGDOLLAR) || 
                 (argTypes[6] != argItemType.ARGDOUBLE) || (argTypes[7] != argItemType.ARGDOLLAR) || 
                 (argTypes[8] != argItemType.ARGDOUBLE) || (argTypes[9] != argItemType.ARGDOLLAR) || 
                 (argTypes[10] != argItemType.ARGDOUBLE) || (argTypes[11] != argItemType.ARGDOLLAR) || 
                 (argTypes[12] != argItemType.ARGDOUBLE))
            {
                return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
            }

            // Theta is the number at index 8. The value 180 passes, while 180.5 or -1 fail, and
            // the failure comes before any field is assigned.
            if ((argDoubles[8] < 0.0) || (argDoubles[8] > 180.0))
            {
                return (Error.ERROR_NAMED_COORD_SYSTEM_INVALID_THETA);
            }

            // The name comes from argStrings and the numbers from the even indexes, because the
            // odd indexes hold dollar separators.
            CoordName = argStrings[0];
            x0 = argDoubles[2];
            y0 = argDoubles[4];
            z0 = argDoubles[6];
            theta = argDoubles[8];
            psi = argDoubles[10];
            phi = argDoubles[12];
            return (Error.ERROR_SUCCESS);
        }
    }
}
