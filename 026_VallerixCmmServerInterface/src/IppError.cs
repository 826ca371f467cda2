/*
 * Builds protocol error records that pair an errorNameType with a numeric severity and a fixed
 * message. The static getError factory creates a new IppError on each call and fills its three
 * fields from a switch over the type, so a caller can change the returned object without affecting
 * any other error. Readers can use either the properties or the virtual get methods. getNumber
 * derives the error number from getType by casting the enum value to int.
 */
using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Marked serializable so an error can pass through .NET serialization with its type, severity
    /// and text.
    /// </summary>
    [Serializable()]
    public class IppError
    {
        /// <summary>
        /// Stays at the enum's default value until it is set through NameType or by getError, which
        /// sets it only for the types its switch lists.
        /// </summary>
        private errorNameType nameType;
        /// <summary>
        /// Starts at 4, a value that no case in getError assigns, so a severity of 4 marks an error
        /// from the bare constructor or from an unlisted type, unless a caller changed it
        /// afterwards.
        /// </summary>
        private int severity = 4;
        /// <summary>
        /// Default message, kept by errors whose type getError does not list.
        /// </summary>
        private String text = "Unknown Error";

        /// <summary>
        /// Plain property over the severity field. Writing it changes what getSeverity returns in
        /// this class, but a subclass that overrides getSeverity can report something else.
        /// </summary>
        public int Severity
        {
            get { return severity; }
            set { severity = value; }
        }

        public String Text
        {
            get { return text; }
            set { text = value; }
        }

        /// <summary>
        /// Reads and writes the same field that getType returns, so changing NameType also changes
        /// getNumber unless getType is overridden.
        /// </summary>
        public errorNameType NameType
        {
            get { return nameType; }
            set { nameType = value; }
        }

        /// <summary>
        /// Leaves the field defaults in place: the enum default type, severity 4 and "Unknown
        /// Error".
        /// </summary>
        public IppError()
        {

        }

        /// <summary>
        /// Goes through the virtual getType rather than the field, so a subclass that overrides
        /// getType also changes the number. The result is the enum member's underlying integer.
        /// </summary>
        public int getNumber()
        {
            return (int)getType();
        }

        /// <summary>
        /// Virtual accessors. getError writes through the properties, so an override here affects
        /// only readers that call these methods, not the stored fields.
        /// </summary>
        public virtual errorNameType getType()
        { 
            return nameType; 
        }

        public virtual int getSeverity() 
        { 
            return severity; 
        }

        public virtual String getText() 
        { 
            return text; 
        }

        /// <summary>
        /// Starts from a default-constructed error and overwrites type, severity and text in the
        /// one matching case. There is no default branch, so an unlisted type returns severity 4,
        /// "Unknown Error" and NameType at the enum default rather than the requested type. Every
        /// listed case assigns all three fields, so no default value leaks into a listed result.
        /// Example: getError(errorNameType.ArgumentOutOfRange) gives severity 1 and "Argument out
        /// of range", and getNumber then returns that member's integer value.
        /// </summary>
        public static IppError getError(errorNameType type)
        {
            IppError err = new IppError();

            switch (type)
            {
                // Of the Cust-prefixed types, only DriverError (9), ConfigFileError and
                // ErrorDuringCalibrate (3), and AcqNameAlreadyExist (2) get a severity above 0.
                case errorNameType.CustErrGenericError:
                    err.NameType = type;
                    err.Severity = 0;
                    err.Text = "Generic Error";
                    break;
                // Severity 9 is the largest value in this table. It is also given to
                // ControllerCommFailure, AxisDoesNotExist, NumAnglNotSupOnCurrDev and
                // ScaleReadHeadFailure.
                case errorNameType.CustErrDriverError:
                    err.NameType = type;
                    err.Severity = 9;
                    err.Text = "Driver error";
                    break;
                 case errorNameType.CustErrConfigFileError:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Config file error";
                    break;
               // BadConditions and ConfigError share GenericError's severity of 0, the lowest
               // value assigned here.
               case errorNameType.CustErrBadConditions:
                    err.NameType = type;
                    err.Severity = 0;
                    err.Text = "Bad condition";
                    break;
                case errorNameType.CustErrConfigError:
                    err.NameType = type;
                    err.Severity = 0;
                    err.Text = "Config error";
                    break;
                case errorNameType.CustAcqNameAlreadyExist:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Acquisition name already exists";
                    break;
                case errorNameType.CustErrorDuringCalibrate:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Error during calibration";
                    break;
                case errorNameType.Unknown:
                    err.NameType = type;
                    err.Severity = 0;
                    err.Text = "Buffer full";
                    break;
                case errorNameType.OK:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Illegal tag";
                    break;
                case errorNameType.NoSpaceAtPos6:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "No space at pos. 6";
                    break;
                // The three Reserved types share both text and severity, so only getNumber or
                // getType can tell their errors apart.
                case errorNameType.Reserved3:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Reserved";
                    break;
                case errorNameType.Reserved4:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Reserved";
                    break;
                case errorNameType.Reserved5:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Reserved";
                    break;
                // The message itself names ClearAllErrors, the same command that the
                // UseClearAllErrorsToCont message names. Both types carry severity 2.
                case errorNameType.TransactionAborted:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Transaction aborted (Use ClearAllErrors to Continue)";
                    break;
                case errorNameType.IllegalCharacter:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Illegal character";
                    break;
                case errorNameType.ProtocolError:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Protocol error";
                    break;
                case errorNameType.EmergencyStop:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Emergency stop";
                    break;
                case errorNameType.UnsupportedCommand:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Unsupported command";
                    break;
                case errorNameType.IncorrectArguments:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Incorrect arguments";
                    break;
                case errorNameType.ControllerCommFailure:
                    err.NameType = type;
                    err.Severity = 9;
                    err.Text = "Controller communications failure";
                    break;
                // One of three types at severity 1, together with NoDaemonsAreActive and
                // ToolPropertyNotApplicable.
                case errorNameType.ArgumentOutOfRange:
                    err.NameType = type;
                    err.Severity = 1;
                    err.Text = "Argument out of range";
                    break;
                case errorNameType.ArgumentNotRecognized:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Argument not recognized";
                    break;
                case errorNameType.ArgumentNotSupported:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Argument not supported";
                    break;
                case errorNameType.IllegalCommand:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Illegal command";
                    break;
                case errorNameType.BadContext:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Bad context";
                    break;
                case errorNameType.BadArgument:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Bad argument";
                    break;
                case errorNameType.BadProperty:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Bad property";
                    break;
                case errorNameType.ErrorProcessingMethod:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Error processing method";
                    break;
                case errorNameType.NoDaemonsAreActive:
                    err.NameType = type;
                    err.Severity = 1;
                    err.Text = "No daemons are active";
                    break;
                case errorNameType.DaemonDoesNotExist:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Daemon does not exist";
                    break;
                case errorNameType.UseClearAllErrorsToCont:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Use ClearAllErrors to continue";
                    break;
                case errorNameType.DaemonAlreadyExists:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Daemon already exists";
                    break;
                case errorNameType.MachineInErrorState:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Machine in error state";
                    break;
                // The touch results IllegalTouch and NoTouch take severity 2. The AxisDoesNotExist
                // case between them takes 9.
                case errorNameType.IllegalTouch:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Illegal touch";
                    break;
                case errorNameType.AxisDoesNotExist:
                    err.NameType = type;
                    err.Severity = 9;
                    err.Text = "Axis does not exist";
                    break;
                case errorNameType.NoTouch:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "No touch";
                    break;
                case errorNameType.NumAnglNotSupOnCurrDev:
                    err.NameType = type;
                    err.Severity = 9;
                    err.Text = "Number of angles not supported on current device";
                    break;
                case errorNameType.ErrorDuringHome:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Error during home";
                    break;
                case errorNameType.SurfaceNotFound:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Surface not found";
                    break;
                case errorNameType.ThetaOutOfRange:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Theta out of range";
                    break;
                case errorNameType.TargetPosOutOfMachVol:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Target position out of machine volume";
                    break;
                case errorNameType.AirPressureOutOfRange:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Air pressure out of range";
                    break;
                case errorNameType.VectorHasNoNorm:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Vector has no norm";
                    break;
                case errorNameType.UnableToMove:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Unable to move";
                    break;
                case errorNameType.BadLockCombinations:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Bad lock combinations";
                    break;
                // From here through ToolNotCalibrated, every type gets severity 3 except
                // ToolNotAlignable (2) and ToolPropertyNotApplicable (1).
                case errorNameType.CoordinateSystemNotFound:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Coordinate system not found";
                    break;
                case errorNameType.FailedToReseatHead:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Failed to re-seat head";
                    break;
                case errorNameType.ProbeNotArmed:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Probe not armed";
                    break;
                case errorNameType.ToolNotFound:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Tool not found";
                    break;
                case errorNameType.ToolNotDefined:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Tool not defined";
                    break;
                case errorNameType.CollectionNotFound:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Collection not found";
                    break;
                case errorNameType.ToolNotAlignable:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Tool not alignable";
                    break;
                case errorNameType.ToolPropertyNotApplicable:
                    err.NameType = type;
                    err.Severity = 1;
                    err.Text = "Tool property not applicable";
                    break;
                case errorNameType.ToolNotAlignableToGivenOrientation:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Tool not alignable to given orientation";
                    break;
                case errorNameType.ToolNotCalibrated:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Tool not calibrated";
                    break;
                case errorNameType.HeadErrorExcessiveForce:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Head error excessive force";
                    break;
                case errorNameType.TypeProbeDoesNotAllowOper:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Type of probe does not allow this operation";
                    break;
                case errorNameType.RawDataAcquisitionNotAvailable:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Raw data of Acquisition not available";
                    break;
                case errorNameType.NoSharedMemSpaceAvail:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "No shared memory space available";
                    break;
                // The text is stored verbatim, bracketed suffix included, so any code that matches
                // on getText must use the full string.
                case errorNameType.MachineLimitEncountered:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Machine limit encountered [Move Out Of Limits]";
                    break;
                case errorNameType.AxisNotActive:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Axis not active";
                    break;
                case errorNameType.AxisPositionError:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Axis position error";
                    break;
                case errorNameType.ScaleReadHeadFailure:
                    err.NameType = type;
                    err.Severity = 9;
                    err.Text = "Scale read head failure";
                    break;
                case errorNameType.Collision:
                    err.NameType = type;
                    err.Severity = 3;
                    err.Text = "Collision";
                    break;
                // The last two cases both use severity 2. A new errorNameType needs its own case
                // here, or getError falls back to the defaults.
                case errorNameType.SpecifiedAngleOutOfRange:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Specified angle out of range";
                    break;
                case errorNameType.PartNotAligned:
                    err.NameType = type;
                    err.Severity = 2;
                    err.Text = "Part not aligned";
                    break;
            }

            // Returned even when no case matched, so the result is never null.
            return err;
        }
    }    
}
