/*
 * Defines a fixed catalogue of error kinds as IppError subclasses. Each one overrides getType,
 * getSeverity and getText to return constants: an errorNameType member, a severityLevel member
 * cast to int, and an English message. The classes have no fields, constructors or inputs, so
 * every instance of a class reports the same three values and instances are interchangeable. None
 * of the three overrides returns the digits in a class name, and nothing here maps a number or a
 * type back to a class, so callers pick an error by choosing which subclass to create. Five
 * classes return Fatal: Error8001, Error0503, Error1002, Error1004 and Error2503.
 */
namespace Vallerix.Cmm.Server.Interface
{
	/// <summary>
	/// The 8000-series classes are the only ones here whose getType returns errorNameType members
	/// starting with Cust. Their severities vary within the group: Error8000, Error8003 and
	/// Error8004 return None, Error8005 returns Minor, Error8002 and Error8006 return Severe, and
	/// Error8001 returns Fatal. For example, getSeverity on any Error8002 yields the int value of
	/// severityLevel.Severe, wherever the error arose.
	/// </summary>
	public class Error8000 : IppError { public override errorNameType getType() { return errorNameType.CustErrGenericError; } public override int getSeverity() { return (int)severityLevel.None; } public override string getText() { return "Generic Error"; } }
	public class Error8001 : IppError { public override errorNameType getType() { return errorNameType.CustErrDriverError; } public override int getSeverity() { return (int)severityLevel.Fatal; } public override string getText() { return "Driver error"; } }
	public class Error8002 : IppError { public override errorNameType getType() { return errorNameType.CustErrConfigFileError; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Config file error"; } }
	public class Error8003 : IppError { public override errorNameType getType() { return errorNameType.CustErrBadConditions; } public override int getSeverity() { return (int)severityLevel.None; } public override string getText() { return "Bad condition"; } }
	public class Error8004 : IppError { public override errorNameType getType() { return errorNameType.CustErrConfigError; } public override int getSeverity() { return (int)severityLevel.None; } public override string getText() { return "Config error"; } }
	/// <summary>
	/// Error8005 is the only 8000-series class rated Minor. Its text is a fixed literal, so the
	/// name that already exists is not part of what getText returns.
	/// </summary>
	public class Error8005 : IppError { public override errorNameType getType() { return errorNameType.CustAcqNameAlreadyExist; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Acquisition name already exists"; } }
	public class Error8006 : IppError { public override errorNameType getType() { return errorNameType.CustErrorDuringCalibrate; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Error during calibration"; } }

	/// <summary>
	/// In this group Error0000 returns None, Error0001 through Error0006 return Minor, and
	/// Error0007 and Error0008 return Severe. The int from getSeverity is the underlying value of
	/// the severityLevel member, so the number a caller sees depends on how that enum is declared
	/// and not on anything in these classes.
	/// </summary>
	public class Error0000 : IppError { public override errorNameType getType() { return errorNameType.Unknown; } public override int getSeverity() { return (int)severityLevel.None; } public override string getText() { return "Buffer full"; } }
	public class Error0001 : IppError { public override errorNameType getType() { return errorNameType.OK; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Illegal tag"; } }
	public class Error0002 : IppError { public override errorNameType getType() { return errorNameType.NoSpaceAtPos6; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "No space at pos. 6"; } }
	/// <summary>
	/// Error0003, Error0004 and Error0005 share the text "Reserved" and the severity Minor, so only
	/// getType (Reserved3, Reserved4, Reserved5) tells them apart. Anything keyed on getText alone
	/// would treat all three as one error.
	/// </summary>
	public class Error0003 : IppError { public override errorNameType getType() { return errorNameType.Reserved3; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Reserved"; } }
	public class Error0004 : IppError { public override errorNameType getType() { return errorNameType.Reserved4; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Reserved"; } }
	public class Error0005 : IppError { public override errorNameType getType() { return errorNameType.Reserved5; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Reserved"; } }
	/// <summary>
	/// The message names ClearAllErrors, which Error0514 also names in both its type and its text.
	/// Reporting this class only returns the string; nothing here clears any error state.
	/// </summary>
	public class Error0006 : IppError { public override errorNameType getType() { return errorNameType.TransactionAborted; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Transaction aborted (Use ClearAllErrors to Continue)"; } }
	public class Error0007 : IppError { public override errorNameType getType() { return errorNameType.IllegalCharacter; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Illegal character"; } }
	public class Error0008 : IppError { public override errorNameType getType() { return errorNameType.ProtocolError; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Protocol error"; } }

	/// <summary>
	/// Most 0500-series classes return Severe (ten of sixteen). The exceptions are Error0503
	/// (Fatal), Error0504 and Error0512 (Warning), and Error0513, Error0514 and Error0515 (Minor).
	/// So two argument errors differ: getSeverity on Error0504 gives Warning, while on Error0502 it
	/// gives Severe.
	/// </summary>
	public class Error0500 : IppError { public override errorNameType getType() { return errorNameType.EmergencyStop; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Emergency stop"; } }
	public class Error0501 : IppError { public override errorNameType getType() { return errorNameType.UnsupportedCommand; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Unsupported command"; } }
	public class Error0502 : IppError { public override errorNameType getType() { return errorNameType.IncorrectArguments; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Incorrect arguments"; } }
	/// <summary>
	/// Error0503 is the only class in its group that returns Fatal, so it is rated above every
	/// other 0500-series error.
	/// </summary>
	public class Error0503 : IppError { public override errorNameType getType() { return errorNameType.ControllerCommFailure; } public override int getSeverity() { return (int)severityLevel.Fatal; } public override string getText() { return "Controller communications failure"; } }
	public class Error0504 : IppError { public override errorNameType getType() { return errorNameType.ArgumentOutOfRange; } public override int getSeverity() { return (int)severityLevel.Warning; } public override string getText() { return "Argument out of range"; } }
	public class Error0505 : IppError { public override errorNameType getType() { return errorNameType.ArgumentNotRecognized; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Argument not recognized"; } }
	public class Error0506 : IppError { public override errorNameType getType() { return errorNameType.ArgumentNotSupported; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Argument not supported"; } }
	public class Error0507 : IppError { public override errorNameType getType() { return errorNameType.IllegalCommand; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Illegal command"; } }
	public class Error0508 : IppError { public override errorNameType getType() { return errorNameType.BadContext; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Bad context"; } }
	public class Error0509 : IppError { public override errorNameType getType() { return errorNameType.BadArgument; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Bad argument"; } }
	public class Error0510 : IppError { public override errorNameType getType() { return errorNameType.BadProperty; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Bad property"; } }
	public class Error0511 : IppError { public override errorNameType getType() { return errorNameType.ErrorProcessingMethod; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Error processing method"; } }
	/// <summary>
	/// The three daemon errors differ in severity: Error0512 returns Warning, while Error0513 and
	/// Error0515 return Minor, even though they concern the same feature.
	/// </summary>
	public class Error0512 : IppError { public override errorNameType getType() { return errorNameType.NoDaemonsAreActive; } public override int getSeverity() { return (int)severityLevel.Warning; } public override string getText() { return "No daemons are active"; } }
	public class Error0513 : IppError { public override errorNameType getType() { return errorNameType.DaemonDoesNotExist; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Daemon does not exist"; } }
	public class Error0514 : IppError { public override errorNameType getType() { return errorNameType.UseClearAllErrorsToCont; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Use ClearAllErrors to continue"; } }
	public class Error0515 : IppError { public override errorNameType getType() { return errorNameType.DaemonAlreadyExists; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Daemon already exists"; } }

	/// <summary>
	/// In the 1000 series, Error1002 and Error1004 return Fatal, and Error1000, Error1005,
	/// Error1007, Error1008, Error1009 and Error1013 return Severe. The remaining six return Minor:
	/// Error1001, Error1003, Error1006, Error1010, Error1011 and Error1012.
	/// </summary>
	public class Error1000 : IppError { public override errorNameType getType() { return errorNameType.MachineInErrorState; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Machine in error state"; } }
	public class Error1001 : IppError { public override errorNameType getType() { return errorNameType.IllegalTouch; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Illegal touch"; } }
	public class Error1002 : IppError { public override errorNameType getType() { return errorNameType.AxisDoesNotExist; } public override int getSeverity() { return (int)severityLevel.Fatal; } public override string getText() { return "Axis does not exist"; } }
	/// <summary>
	/// Error1001 (IllegalTouch) and Error1003 (NoTouch) both return Minor, so getSeverity alone
	/// cannot separate them; getType and getText do.
	/// </summary>
	public class Error1003 : IppError { public override errorNameType getType() { return errorNameType.NoTouch; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "No touch"; } }
	/// <summary>
	/// The errorNameType member name is abbreviated while getText spells out the full message. Each
	/// override returns its own literal, so renaming one never changes the other.
	/// </summary>
	public class Error1004 : IppError { public override errorNameType getType() { return errorNameType.NumAnglNotSupOnCurrDev; } public override int getSeverity() { return (int)severityLevel.Fatal; } public override string getText() { return "Number of angles not supported on current device"; } }
	public class Error1005 : IppError { public override errorNameType getType() { return errorNameType.ErrorDuringHome; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Error during home"; } }
	public class Error1006 : IppError { public override errorNameType getType() { return errorNameType.SurfaceNotFound; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Surface not found"; } }
	public class Error1007 : IppError { public override errorNameType getType() { return errorNameType.ThetaOutOfRange; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Theta out of range"; } }
	public class Error1008 : IppError { public override errorNameType getType() { return errorNameType.TargetPosOutOfMachVol; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Target position out of machine volume"; } }
	public class Error1009 : IppError { public override errorNameType getType() { return errorNameType.AirPressureOutOfRange; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Air pressure out of range"; } }
	public class Error1010 : IppError { public override errorNameType getType() { return errorNameType.VectorHasNoNorm; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Vector has no norm"; } }
	public class Error1011 : IppError { public override errorNameType getType() { return errorNameType.UnableToMove; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Unable to move"; } }
	public class Error1012 : IppError { public override errorNameType getType() { return errorNameType.BadLockCombinations; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Bad lock combinations"; } }
	public class Error1013 : IppError { public override errorNameType getType() { return errorNameType.CoordinateSystemNotFound; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Coordinate system not found"; } }

	/// <summary>
	/// In the 1500 series, every class returns Severe except Error1505 (Minor) and Error1506
	/// (Warning). Error1505 and Error1507 share the ToolNotAlignable stem in their type names but
	/// differ in severity, Minor against Severe.
	/// </summary>
	public class Error1500 : IppError { public override errorNameType getType() { return errorNameType.FailedToReseatHead; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Failed to re-seat head"; } }
	public class Error1501 : IppError { public override errorNameType getType() { return errorNameType.ProbeNotArmed; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Probe not armed"; } }
	public class Error1502 : IppError { public override errorNameType getType() { return errorNameType.ToolNotFound; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Tool not found"; } }
	public class Error1503 : IppError { public override errorNameType getType() { return errorNameType.ToolNotDefined; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Tool not defined"; } }
	public class Error1504 : IppError { public override errorNameType getType() { return errorNameType.CollectionNotFound; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Collection not found"; } }
	public class Error1505 : IppError { public override errorNameType getType() { return errorNameType.ToolNotAlignable; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Tool not alignable"; } }
	/// <summary>
	/// Error1506 is the only 1500-series class returning Warning.
	/// </summary>
	public class Error1506 : IppError { public override errorNameType getType() { return errorNameType.ToolPropertyNotApplicable; } public override int getSeverity() { return (int)severityLevel.Warning; } public override string getText() { return "Tool property not applicable"; } }
	public class Error1507 : IppError { public override errorNameType getType() { return errorNameType.ToolNotAlignableToGivenOrientation; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Tool not alignable to given orientation"; } }

	/// <summary>
	/// Error2001 is the only 2000-series class returning Minor; the other four return Severe.
	/// </summary>
	public class Error2000 : IppError { public override errorNameType getType() { return errorNameType.ToolNotCalibrated; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Tool not calibrated"; } }
	public class Error2001 : IppError { public override errorNameType getType() { return errorNameType.HeadErrorExcessiveForce; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Head error excessive force"; } }
	public class Error2002 : IppError { public override errorNameType getType() { return errorNameType.TypeProbeDoesNotAllowOper; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Type of probe does not allow this operation"; } }
	public class Error2003 : IppError { public override errorNameType getType() { return errorNameType.RawDataAcquisitionNotAvailable; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Raw data of Acquisition not available"; } }
	public class Error2004 : IppError { public override errorNameType getType() { return errorNameType.NoSharedMemSpaceAvail; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "No shared memory space available"; } }

	/// <summary>
	/// Error2503 returns Fatal, Error2505 and Error2506 return Minor, and Error2500, Error2501,
	/// Error2502 and Error2504 return Severe. Error2500's getText includes the bracketed "[Move Out
	/// Of Limits]" as part of the same single string.
	/// </summary>
	public class Error2500 : IppError { public override errorNameType getType() { return errorNameType.MachineLimitEncountered; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Machine limit encountered [Move Out Of Limits]"; } }
	public class Error2501 : IppError { public override errorNameType getType() { return errorNameType.AxisNotActive; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Axis not active"; } }
	public class Error2502 : IppError { public override errorNameType getType() { return errorNameType.AxisPositionError; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Axis position error"; } }
	public class Error2503 : IppError { public override errorNameType getType() { return errorNameType.ScaleReadHeadFailure; } public override int getSeverity() { return (int)severityLevel.Fatal; } public override string getText() { return "Scale read head failure"; } }
	/// <summary>
	/// Collision returns Severe, not Fatal. Changing how severe it is means editing this literal,
	/// since nothing else in the class computes it.
	/// </summary>
	public class Error2504 : IppError { public override errorNameType getType() { return errorNameType.Collision; } public override int getSeverity() { return (int)severityLevel.Severe; } public override string getText() { return "Collision"; } }
	public class Error2505 : IppError { public override errorNameType getType() { return errorNameType.SpecifiedAngleOutOfRange; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Specified angle out of range"; } }
	public class Error2506 : IppError { public override errorNameType getType() { return errorNameType.PartNotAligned; } public override int getSeverity() { return (int)severityLevel.Minor; } public override string getText() { return "Part not aligned"; } }
}
