using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Server.Devices.Interface
{
    #region Public Values
    #region CMC.dll Enums

    #region Error Code Enum

    /// <summary>
    /// Provides a list of controller errors that can be encountered
    /// </summary>
    public enum WPC_ERROR
	{
		/// <summary>
		/// Minus one lies outside the controller's range of codes, which start at zero, so it
		/// cannot be mistaken for a real code.
		/// </summary>
		WPCERR_UNKNOWN = -1,

		/// <summary>
		/// No controller error encountered
		/// </summary>
		WPCERR_NO_ERROR = 0,
		/// <summary>
		/// The operator issued an E-STOP command
		/// </summary>
		WPCERR_OPERATOR_STOP = 1,
		/// <summary>
		/// A "Probe Collision" error has occurred
		/// </summary>
		WPCERR_PROBE_COLLISION = 2,
		/// <summary>
		/// A "No Probe Hit" error has occurred
		/// </summary>
		WPCERR_NO_PROBE_HIT = 3,
		/// <summary>
		/// The controller has detected a hardware failure of the mushroom head switch
		/// </summary>
		WPERR_MUSHROOM = 4,
		/// <summary>
		/// An external E-stop signal has been detected
		/// </summary>
		WPCERR_EME_LIMIT_SWITCH = 5,
		/// <summary>
		/// An internal software error was encountered
		/// </summary>
		WPCERR_INTERNAL_ERROR = 6,
		/// <summary>
		/// Several codes below carry no description; codes are matched by number, so keep every
		/// value fixed even where the name is only a number.
		/// </summary>
		WPCERR_POSITION = 7,
		/// <summary>
		/// A hardware limit switch has been tripped
		/// </summary>
		WPCERR_HW_LIMIT_SWITCH = 8,
		/// <summary>
		/// There are multiple hardware limits that have simultaneously been tripped
		/// </summary>
		WPCERR_LIMIT_SWITCHES = 9,
		/// <summary>
		/// There is an open wire detected with a probe
		/// </summary>
		WPCERR_PROBE_OPEN = 10,
		/// <summary>
		/// The name is kept as it stands; only the number 11 matters when matching controller
		/// codes.
		/// </summary>
		WPCERR_BESETZ_ALT = 11,
		/// <summary>
		/// A serial input/output card error has occurred
		/// </summary>
		WPCERR_COUNTER = 12,
		/// <summary>
		/// No power to the motors
		/// </summary>
		WPCERR_POWER = 13,
		/// <summary>
		/// An amplifier servo fault has been detected
		/// </summary>
		WPCERR_SERVO = 14,
		/// <summary>
		/// A PICS error has occurred
		/// </summary>
		WPCERR_PICS = 15,
		/// <summary>
		/// There is no regulated air pressure
		/// </summary>
		WPCERR_AIR = 16,
		WPCERR_Z_MOVE = 17,
		/// <summary>
		/// There has been a probe head system (PHS) homing error
		/// </summary>
		WPCERR_PHS_HOME = 18,
		/// <summary>
		/// A PHS system error has occurred
		/// </summary>
		WPCERR_PHS_ERROR = 19,
		/// <summary>
		/// The PHS target is out of range
		/// </summary>
		WPCERR_PHS_TARGET = 20,
        /// <summary>
        /// Probe over deflection...force too high
        /// </summary>
        WPCERR_PROBE_OVERDEFLECTION = 21,
		/// <summary>
		/// The PHS has passed it's software limits
		/// </summary>
		WPCERR_PHS_SW_LIMIT = 22,
		/// <summary>
		/// Numbered placeholders keep the range unbroken; do not renumber or remove them, because
		/// any code received must still map to a member.
		/// </summary>
		WPCERR_23 = 23,
		/// <summary>
		/// There was no ISO 10360 hit detected
		/// </summary>
		WPCERR_MEAS_POINT_DETECTION = 24,	//	ISO 10360 Fehler: a no point detected
        /// <summary>
        /// No scan touch detected
        /// </summary>
        WPCERR_SCAN_TOUCH_LOST = 25,		//dsp-cmd	:	ISO 10360 Fehler: Beruehrung verloren
		/// <summary>
		/// An ISO 10360 initialization error
		/// </summary>
		WPCERR_MEAS_SENSOR_INIT = 26,		//dsp-cmd	:	ISO 10360 Fehler: b Sensor nicht neu initialisiert
		/// <summary>
		/// One or more ISO 10360 sensor values are incorrect
		/// </summary>
		WPCERR_MEAS_SENSOR_OFFSET = 27,	    //dsp-cmd	:	ISO 10360 Fehler: c Sensor Offset falsch
		/// <summary>
		/// Placeholder kept so the numeric sequence stays intact.
		/// </summary>
		WPCERR_28 = 28,
		/// <summary>
		/// The PHS is not configured
		/// </summary>
		WPCERR_PHS_NOT_ENABLED = 29,
        /// <summary>
        /// Something has gone wrong within the controller's real time operating system
        /// </summary>
        WPCERR_RUNTIME = 30,
		/// <summary>
		/// A runtime software error has been encountered
		/// </summary>
		WPCERR_RT_ERROR = 31,
		/// <summary>
		/// A start up assertion error has occurred
		/// </summary>
		WPCERR_STARTUP = 32,		//dsp-cmd	:	Start up Assertion Error
		/// <summary>
		/// An invalid parameter was sent to to the controller
		/// </summary>
		WPCERR_PARAMETER = 33,		//ppar		:	not a Parameter
		/// <summary>
		/// An invalid command was sent to the controller
		/// </summary>
		WPCERR_COMMAND = 34,		//dsp-cmd	:	Invalid Command
		/// <summary>
		/// There is no SP600 signal present
		/// </summary>
		WPCERR_NO_SP600 = 35,
		/// <summary>
		/// An error occurred within a controller macro
		/// </summary>
		WPCERR_MACRO = 36,
		/// <summary>
		/// An error occurred with the controller data aquisition
		/// </summary>
		WPCERR_DAQ = 37,
		/// <summary>
		/// The joystick was deflected to the maximum extent
		/// </summary>
		WPCERR_JOYSTICK_DEFLECTION = 38,
		/// <summary>
		/// Placeholder kept so the numeric sequence stays intact.
		/// </summary>
		WPCERR_39 = 39,
		/// <summary>
		/// There is no output from the probe switch
		/// </summary>
		WPCERR_PROBE_SWITCH = 40,
		/// <summary>
		/// A basic limit has been exceeded
		/// </summary>
		WPCERR_LIMITS_BASIC = 41,
		/// <summary>
		/// Placeholders from 42 to 44 keep the numbering unbroken.
		/// </summary>
		WPCERR_42 = 42,
		WPCERR_43 = 43,
		WPCERR_44 = 44,
		/// <summary>
		/// There is a joystick calibration error
		/// </summary>
		WPCERR_JOYSTICK_OFFSETS = 45,
		/// <summary>
		/// There is no Controller
		/// </summary>
		WPCERR_NO_CNC = 46,
		/// <summary>
		/// The Controller has been changed
		/// </summary>
		WPCERR_CNC_CHANGE = 47,
		/// <summary>
		/// Placeholder kept so the numeric sequence stays intact.
		/// </summary>
		WPCERR_48 = 48,
		/// <summary>
		/// The joystick code has changed
		/// </summary>
		WPCERR_JOYSTICK_CHANGE = 49,
		/// <summary>
		/// Placeholders from 50 to 54 keep the numbering unbroken; the entries around them with
		/// descriptions still have numeric names.
		/// </summary>
		WPCERR_50 = 50,
		WPCERR_51 = 51,
		WPCERR_52 = 52,
		WPCERR_53 = 53,
		WPCERR_54 = 54,
		/// <summary>
		/// The command passed to the controller is out of range
		/// </summary>
		WPCERR_55 = 55,
		/// <summary>
		/// The port selection is out of range
		/// </summary>
		WPCERR_56 = 56,
		/// <summary>
		/// Placeholder kept so the numeric sequence stays intact.
		/// </summary>
		WPCERR_57 = 57,
		/// <summary>
		/// The controller indicates that it is busy doing some task
		/// </summary>
		WPCERR_58 = 58,
		/// <summary>
		/// There was an error trying to close the port
		/// </summary>
		WPCERR_59 = 59,
		/// <summary>
		/// There was an error trying to open the port
		/// </summary>
		WPCERR_60 = 60,
		/// <summary>
		/// Placeholders from 61 to 66 keep the numbering unbroken.
		/// </summary>
		WPCERR_61 = 61,
		WPCERR_62 = 62,
		WPCERR_63 = 63,
		WPCERR_64 = 64,
		WPCERR_65 = 65,
		WPCERR_66 = 66,
		/// <summary>
		/// The number of bytes approached the EOL sequence before receiving an EOL from the controller
		/// </summary>
		WPCERR_67 = 67,
		/// <summary>
		/// Same as a WPCERR_EME_LIMIT_SWITCH
		/// </summary>
		WPCERR_EXTERNAL_EME = 68,
		/// <summary>
		/// Placeholders from 69 to 78 keep the numbering unbroken.
		/// </summary>
		WPCERR_69 = 69,
		WPCERR_70 = 70,
		WPCERR_71 = 71,
		WPCERR_72 = 72,
		WPCERR_73 = 73,
		WPCERR_74 = 74,
		WPCERR_75 = 75,
		WPCERR_76 = 76,
		WPCERR_77 = 77,
		WPCERR_78 = 78,
		/// <summary>
		/// A table buffer underrun has occurred
		/// </summary>
		WPCERR_79 = 79,
		/// <summary>
		/// The DSP has detected that the host overran the table buffer/fifo, and wrote more data
		///  in the buffer than what the DSP expected
		/// </summary>
		WPCERR_80 = 80,
		/// <summary>
		/// Placeholders from 81 to 107 keep the numbering unbroken up to the defined code at 108.
		/// </summary>
		WPCERR_81 = 81,
		WPCERR_82 = 82,
		WPCERR_83 = 83,
		WPCERR_84 = 84,
		WPCERR_85 = 85,
		WPCERR_86 = 86,
		WPCERR_87 = 87,
		WPCERR_88 = 88,
		WPCERR_89 = 89,
		WPCERR_90 = 90,
		WPCERR_91 = 91,
		WPCERR_92 = 92,
		WPCERR_93 = 93,
		WPCERR_94 = 94,
		WPCERR_95 = 95,
		WPCERR_96 = 96,
		WPCERR_97 = 97,
		WPCERR_98 = 98,
		WPCERR_99 = 99,
		WPCERR_100 = 100,
		WPCERR_101 = 101,
		WPCERR_102 = 102,
		WPCERR_103 = 103,
		WPCERR_104 = 104,
		WPCERR_105 = 105,
		WPCERR_106 = 106,
		WPCERR_107 = 107,
		/// <summary>
		/// The zero deflection point is undefined
		/// </summary>
		WPCERR_MISSING_ZERO_DEFL = 108,
		/// <summary>
		/// Placeholders continue to 150, the highest member; casting a code above 150 still
		/// compiles but yields an unnamed value, so ToString returns just the number.
		/// </summary>
		WPCERR_109 = 109,
		WPCERR_110 = 110,
		WPCERR_111 = 111,
		WPCERR_112 = 112,
		WPCERR_113 = 113,
		WPCERR_114 = 114,
		WPCERR_115 = 115,
		WPCERR_116 = 116,
		WPCERR_117 = 117,
		WPCERR_118 = 118,
		WPCERR_119 = 119,
		WPCERR_120 = 120,
		WPCERR_121 = 121,
		WPCERR_122 = 122,
		WPCERR_123 = 123,
		WPCERR_124 = 124,
		WPCERR_125 = 125,
		WPCERR_126 = 126,
		WPCERR_127 = 127,
		WPCERR_128 = 128,
		WPCERR_129 = 129,
		WPCERR_130 = 130,
		WPCERR_131 = 131,
		WPCERR_132 = 132,
		WPCERR_133 = 133,
		WPCERR_134 = 134,
		WPCERR_135 = 135,
		WPCERR_136 = 136,
		WPCERR_137 = 137,
		WPCERR_138 = 138,
		WPCERR_139 = 139,
		WPCERR_140 = 140,
		WPCERR_141 = 141,
		WPCERR_142 = 142,
		WPCERR_143 = 143,
		WPCERR_144 = 144,
		WPCERR_145 = 145,
		WPCERR_146 = 146,
		WPCERR_147 = 147,
		WPCERR_148 = 148,
		WPCERR_149 = 149,
		WPCERR_150 = 150
		,
		// Names that the device server uses for these codes.
		NO_ERROR = WPCERR_NO_ERROR, EB_NO_ERROR = WPCERR_NO_ERROR, WPC_ERROR_NONE = WPCERR_NO_ERROR,
		WPC_ERROR_NULL = WPCERR_NO_ERROR, WPC_ERROR_NR_NULL = WPCERR_NO_ERROR,
		EB_STOP_REQUEST = WPCERR_OPERATOR_STOP,
		COLLISION = WPCERR_PROBE_COLLISION,
		EB_HARD_STOP = WPCERR_EME_LIMIT_SWITCH,
		ERROR_MACHINE = WPCERR_INTERNAL_ERROR,
		EB_AXIS_LIMIT = WPCERR_HW_LIMIT_SWITCH,
		EB_MCC_COMMS = WPCERR_COUNTER,
		EB_CHANGE_OF_AIR_ERROR = WPCERR_AIR,
		EB_PH3_TORQUE = WPCERR_PHS_ERROR,
		EB_CONFIG_ERROR = WPCERR_PARAMETER,
		// Conditions that have no code of their own in the list above.
		OUT_OF_TOL = 201, OUT_OF_TOL2, TIMEOUT, BAD_OBJECT, OBJECT_UNREF, CALIB_ARROW, BAD_PROBEGEOM, BAD_CALIB,
		NC_ERROR, NC_NOT_INIT, BAD_MATERIAL, EB_EXTENSOMETER_BREAK, EB_WPC_PF_ERROR, EB_TUBE_BREAK, EB_TUBE_SHORTED,
		EB_TUBE_CYCLING, EB_LETHAL, EB_RESET_REQUIRED, EB_LASER_MOVE_WITHOUT_POINT_CANCELLED, EB_LASER_TIMEOUT_CANCELLED,
		EB_TRIP, EB_PLATFORM_UNAVAILABLE, EB_TRIP_UNAVAIL, EB_STANDBY, EW_ONE_OR_MORE_PROBES_NOT_READY, EB_PROBE_LOCKED,
		EB_FABRICATION_TEMP_UNAVAILABLE, EB_SAFE_CUSTOMER_INTERFACE
	};

    #endregion

    #region Property Paths Settings

    /// <summary>
    /// Dotted paths name property keys; the strings are matched exactly, so changing case or
    /// spelling breaks the lookup.
    /// </summary>
    public static class WPC_PROP
    {
        // Speed 
        public const string MOVE_SPEED_MAX = "Tool.GoToPar.Speed.Max";
        /// <summary>
        /// Each group follows Max then Act; Max is the limit and Act the value currently set.
        /// </summary>
        public const string MOVE_SPEED_ACT = "Tool.GoToPar.Speed.Act";
        public const string MOVE_ACCEL_MAX = "Tool.GoToPar.Accel.Max";
        public const string MOVE_ACCEL_ACT = "Tool.GoToPar.Accel.Act";

        /// <summary>
        /// The same Speed and Accel pattern repeats under PtMeasPar for probing moves.
        /// </summary>
        public const string MEAS_SPEED_MAX = "Tool.PtMeasPar.Speed.Max";
        public const string MEAS_SPEED_ACT = "Tool.PtMeasPar.Speed.Act";
        public const string MEAS_ACCEL_MAX = "Tool.PtMeasPar.Accel.Max";
        public const string MEAS_ACCEL_ACT = "Tool.PtMeasPar.Accel.Act";

        /// <summary>
        /// The same pattern repeats under ScanPar, which adds a point rate key.
        /// </summary>
        public const string SCAN_SPEED_MAX = "Tool.ScanPar.Speed.Max";
        public const string SCAN_SPEED_ACT = "Tool.ScanPar.Speed.Act";
        public const string SCAN_ACCEL_MAX = "Tool.ScanPar.Accel.Max";
        public const string SCAN_ACCEL_ACT = "Tool.ScanPar.Accel.Act";
        /// <summary>
        /// Gives the rate in points per second, so 100 here means one point every 10 ms.
        /// </summary>
        public const string SCAN_POINT_RATE_ACT = "Tool.ScanPar.ProbePointsPerSecond.Act";

        // Probe Response Scan parameters
        public const string SCAN_PROBERESPONSESCAN_POINTS_ON_OUTMOVE = "Tool.ScanPar.ProbeResponseScan.ProbePointsOnOutMove";
        /// <summary>
        /// The four limits share the ProbeResponseScan prefix; outer limits are split by direction
        /// into inward and outward.
        /// </summary>
        public const string SCAN_PROBERESPONSESCAN_MOVE_INNER_LIMIT = "Tool.ScanPar.ProbeResponseScan.MoveInnerLimit";
        public const string SCAN_PROBERESPONSESCAN_MOVE_STOP_LIMIT = "Tool.ScanPar.ProbeResponseScan.MoveStopLimit";
        public const string SCAN_PROBERESPONSESCAN_MOVE_OUTER_LIMIT_INWARD = "Tool.ScanPar.ProbeResponseScan.MoveOuterLimitInward";
        public const string SCAN_PROBERESPONSESCAN_MOVE_OUTER_LIMIT_OUTWARD = "Tool.ScanPar.ProbeResponseScan.MoveOuterLimitOutward";


        // Parameters common to all controllers are defined in the MCC.dll as these are the standard
        // properties defined for the Cmc_GetProp and Cmc_EnumProp commands.
        public const string CONF_COM_WPC_CONTYPE = "Configuration.Devices.Controller.Connection.Type";
        /// <summary>
        /// Only the key that matches the chosen connection type applies: an Rs232 port, or an
        /// Ethernet IP and port.
        /// </summary>
        public const string CONF_COM_WPC_CONTYPE_RS232_PORT = "Configuration.Devices.Controller.Connection.Rs232.Port";
        public const string CONF_COM_WPC_CONTYPE_ETHER_IP = "Configuration.Devices.Controller.Connection.Ethernet.IP";
        public const string CONF_COM_WPC_CONTYPE_ETHER_PORT = "Configuration.Devices.Controller.Connection.Ethernet.Port";

        /// <summary>
        /// Read IsConfigured first; when it is false, the probe head connection keys that follow
        /// have nothing to describe.
        /// </summary>
        public const string CONF_COM_PH_EXISTS = "Configuration.Devices.ProbeHead.IsConfigured";
        /// <summary>
        /// The probe head serial settings add Baud, Handshake and LineFeed, which the controller
        /// group does not have.
        /// </summary>
        public const string CONF_COM_PH_CONTYPE = "Configuration.Devices.ProbeHead.Connection.Type";
        public const string CONF_COM_PH_CONTYPE_RS232_PORT = "Configuration.Devices.ProbeHead.Connection.Rs232.Port";
        public const string CONF_COM_PH_CONTYPE_RS232_BAUD = "Configuration.Devices.ProbeHead.Connection.Rs232.Baud";
        public const string CONF_COM_PH_CONTYPE_RS232_HANDSHAKE = "Configuration.Devices.ProbeHead.Connection.Rs232.Handshake";
        public const string CONF_COM_PH_CONTYPE_RS232_LINEFEED = "Configuration.Devices.ProbeHead.Connection.Rs232.LineFeed";
        public const string CONF_COM_PH_CONTYPE_ETHER_IP = "Configuration.Devices.ProbeHead.Connection.Ethernet.IP";
        public const string CONF_COM_PH_CONTYPE_ETHER_PORT = "Configuration.Devices.ProbeHead.Connection.Ethernet.Port";

        /// <summary>
        /// Scanner keys cover only the IsConfigured flag and an Ethernet IP, with no port or serial
        /// option.
        /// </summary>
        public const string CONF_COM_SCANNER_EXISTS = "Configuration.Devices.LineScanController.IsConfigured";
        public const string CONF_COM_SCANNER_CONTYPE_ETHER_IP = "Configuration.Devices.LineScanController.Connection.Ethernet.IP";
        /// <summary>
        /// Lives under Tool rather than Configuration, unlike the other keys in this group.
        /// </summary>
        public const string CONF_COM_SCANNER_QUALITYFILTERTYPE = "Tool.Optical.Zeiss.QualityFilterType";
    }

    #endregion

    #endregion

    #region Interface Enums

    #region Public Enums

    /// <summary>
    /// Provides the type of probes that can be used with the PHS/PICS
    /// </summary>
    public enum CMM_PROBE_TYPE
	{
		/// <summary>
		/// Meltazo (TP2/TP6/TP20)
		/// </summary>
		CMM_PROBE_TYPE_EXTERNAL_INTERFACE,
		/// <summary>
		/// Meltazo PHSRF
		/// </summary>
		CMM_PROBE_TYPE_EXTERNAL_INTERFACE_RADIO,
		/// <summary>
		/// In House (PICS, SP600, PHS)
		/// </summary>
		CMM_PROBE_TYPE_INTERNAL_INTERFACE,
		/// <summary>
		/// HP (S1/S4)
		/// </summary>
		CMM_PROBE_TYPE_SIEMENS_S1S4_INTERFACE,
		/// <summary>
		/// No COntroller
		/// </summary>
		CMM_PROBE_TYPE_NO_INTERFACE,
		/// <summary>
		/// Standard Touch 2 mode in the Error Panel
		/// </summary>
		CMM_PROBE_TYPE_TOUCH_TOUCH2,
		/// <summary>
		/// Scanning Mode in the Error Panel
		/// </summary>
		CMM_PROBE_TYPE_TOUCH_SCAN,
		// Names used by the tool catalogue, the calibration server and the calibration tool; one
		// probe carries the names that each of them gives it.
		TTP, TACTILE_TOUCH = TTP, TIP_VIRTUAL = TTP, PROBE_TYPE_EAGLE_TOUCH = TTP,
		optical, OPTICL = optical, NORMAL = optical, CPT_LASER = optical,
		TIP_E3, CPT25_1 = TIP_E3, TIP60 = TIP_E3, PROBE_TYPE_SP25_SH25_1 = TIP_E3,
		TIP_ES4, CPT25_2 = TIP_ES4, TIP80 = TIP_ES4, PROBE_TYPE_SP25_SH25_2 = TIP_ES4,
		TIP_CS3, CPT25_3 = TIP_CS3, TIP80_LONG = TIP_CS3, PROBE_TYPE_SP25_SH25_3 = TIP_CS3,
		TIP_CS4, CPT25_4 = TIP_CS4, TLC = TIP_CS4, PROBE_TYPE_SP25_SH25_4 = TIP_CS4,
		TIP_CP3, CPT40 = TIP_CP3, PROBE_TYPE_SP600 = TIP_CP3,
		TIP_CP6, CPT80 = TIP_CP6, PROBE_TYPE_SP80 = TIP_CP6,
		TIP_LP1_V, CPTTLSPX1 = TIP_LP1_V, PROBE_TYPE_EAGLE_SCAN = TIP_LP1_V,
		none, calibsphere, rigid, scanning, videoprobe, watchprobe, Unknown,
		Ball, Disk, Scanning, Star, Touch, TreeTip, Cylinder,
	}

    /// <summary>
    /// ALL comes first and so has the value 0, which is also the default of a new
    /// tValidationConfig.Type; each axis then has a positive and a negative direction.
    /// </summary>
    public enum CMM_VALIDATION_TYPE
    {
        /// <summary>
        /// Because this is member zero, an uninitialised config selects every direction.
        /// </summary>
        CMM_VALIDATION_ALL,

        /// <summary>
        /// Pairs run positive then negative for X, then Y, then Z.
        /// </summary>
        CMM_VALIDATION_X_POS,
        CMM_VALIDATION_X_NEG,

        CMM_VALIDATION_Y_POS,
        CMM_VALIDATION_Y_NEG,

        CMM_VALIDATION_Z_POS,
        CMM_VALIDATION_Z_NEG,
        CMM_VALIDATION_LSP,
        CMM_VALIDATION_SCANNING,
        CMM_VALIDATION_SPHERE
    };

    /// <summary>
    /// Resulting code of CMC ZRZ test
    /// </summary>
    [ComVisibleAttribute(true), Guid("C712273C-8615-4C69-A08B-C62D537BE83B")]
    public enum ZRZ_RETURN_CODE
    {
        /// <summary>
        /// Test finished correctly.
        /// </summary>
        NO_ERROR = 0,		//	ZRZ ready successfully 

        /// <summary>
        /// Unknown test errors.
        /// </summary>
        GENERIC_ERROR = 1,		//	ZRZ error during operation 
        /// <summary>
        /// No test has been performed 
        /// </summary>
        ERROR_INITIALIZATION_PROBLEM = 2,		//	ZRZ..Error :Bad start conditions 
        /// <summary>
        /// No test has been performed 
        /// </summary>
        ERROR_IN_EVENT_SETUP = 3,		//	ZRZ..Error : during event setup 
        /// <summary>
        /// No test has been performed
        /// </summary>
        ERROR_FAILED_TO_SET_TOOL = 4,		//	ZRZ..Error : set tool failed 
        /// <summary>
        /// Test was aborted
        /// </summary>
        ABORTED = 5,		//	ZRZ ready aborted by user 
        /// <summary>
        /// Unknown Test
        /// </summary>
        ZRZTEST_UNDEFINED = 6,		//	ZRZ undefined: no test ever 
        /// <summary>
        /// Some parameters of the Test aren't set up correctly 
        /// </summary>
        ZRZTEST_INVALID_CONFIG_PARAMETER = 7,		//	ZRZ invalid input parameter 
        /// <summary>
        /// Indicates that the test is being executed 
        /// </summary>
        ZRZTEST_IN_PROGRESS = 8,		//	ZRZ in progress 
        /// <summary>
        /// Indicates that the test is finished 
        /// </summary>
        ZRZTEST_COMPLETED = 9,		//	ZRZ finished 
        /// <summary>
        /// Error in the movement processing
        /// </summary>
        ERROR_IN_MOVE_PROCESSING = 10,		//	ZRZ error in the move processing
        /// <summary>
        /// A probing error occurred
        /// </summary>
        ERROR_BAD_MEASUREMENT = 11,		//	ZRZ..Error : Bad ZRZ Measurement 
        /// <summary>
        /// Unknown number of points per movement
        /// </summary>
        ERROR_INSUFFICIENT_DATA_FOR_ZRZ = 12,		//	ZRZ..Error : Insufficient data for ZRZ computation 
        /// <summary>
        /// The number of measured points isn't correct
        /// </summary>
        ERROR_INCORRECT_NUMBER_OF_POINTS = 13,		//	ZRZ..Error : Incorrect number of points 
        /// <summary>
        /// Not enough points defined to check all the axis
        /// </summary>
        ERROR_NOT_ENOUGH_MEASUREMENT_POSITIONS = 14,		//	ZRZ..Error : Not enough measurement positions 
        /// <summary>
        /// CMC has not enabled the user
        /// </summary>
        ERROR_ENABLING_USER = 15,		//	ZRZ..Error : during user enabling
        // Names used by the test server.
        RC_NO_ERROR = NO_ERROR, EXECUTED = ZRZTEST_COMPLETED, USER_CANCELLED = ABORTED,
        ZRZ_TEST_INTERNAL_ERROR = GENERIC_ERROR, ZRZ_COMP_NOT_AVAILABLE = ERROR_INITIALIZATION_PROBLEM,
        ZRZ_TEST_EVENT_SETUP_ERROR = ERROR_IN_EVENT_SETUP, ZRZ_TEST_ALREADY_IN_PROGRESS = ZRZTEST_IN_PROGRESS,
        REPETITION_COUNT_IS_ZERO = ZRZTEST_INVALID_CONFIG_PARAMETER, NO_POINT_PROBED = ERROR_BAD_MEASUREMENT,
        INVALID_POINTS_VOLUNTEERED = ERROR_INCORRECT_NUMBER_OF_POINTS, NOT_READY_TO_PROBE = ERROR_ENABLING_USER,
    };

    /// <summary>
    /// Status of the CMC ZRZ test
    /// </summary>
    [ComVisibleAttribute(true), Guid("B9C3FF2F-67B6-400A-B219-85868ED88BE2")]
    public enum ZRZ_STATUS
    {
        /// <summary>
        /// Test was aborted
        /// </summary>
        ABORTED,
        /// <summary>
        /// Test completed aaccording to the parameters settings
        /// </summary>
        COMPLETED,
        /// <summary>
        /// Test is running well and is at this momment measuring some point
        /// </summary>
        IN_PROGRESS,
        /// <summary>
        /// Unknown test status
        /// </summary>
        UNDEFINED,
        CALIBRATING,
        IDLE = UNDEFINED, EXECUTING = IN_PROGRESS, DATAVALID = COMPLETED,
    }

    #endregion

    #region ISO 10360 States

    /// <summary>
    /// FIVE_TIMES is 0 and so is the default TestType of a fresh tISO10360Config.
    /// </summary>
    public enum ISOTEST_TYPE
    {
        /// <summary>
        /// The order fixes the numeric values passed through interop, so do not reorder.
        /// </summary>
        FIVE_TIMES,
        THREE_TIMES,
        ISOTEST_NONE,
        ISOTEST_10360_2 = FIVE_TIMES,
    };

    #region Structure Definitions
    /// <summary>
    /// Contains the configuration settings for performing an ISO 10360 test
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), ComVisibleAttribute(true), Guid("2934919A-3E20-4D4C-9B06-F45EEB0D6597")]
    public struct tISO10360Config
    {
        /// <summary>
        /// Consisting of :
        /// ISO_TEST_FIVE_TIMES Procedure for carrying out the five orientation test
        /// ISO_TEST_THREE_TIMES Procedure for carrying out the three place test
        /// </summary>
        public ISOTEST_TYPE TestType;
        /// <summary>
        /// Of possible step gauge lengths, indicates which one to use
        /// </summary>
        public int Steps;
        /// <summary>
        /// The number of times to repeat each test
        /// </summary>
        public int RepetitionCount;
        /// <summary>
        /// Bi-directional or uni-directional test
        /// </summary>
        public bool Bidirectional;
        /// <summary>
        /// Defines the depth to touch a block gauge
        /// </summary>
        public double TouchDepth;
        /// <summary>
        /// Defines the parameters of the step gauge to use
        /// </summary>
        public tStepGauge StepGauge;
    }

    /// <summary>
    /// Contains the results of an ISO 10360 test
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), ComVisibleAttribute(true), Guid("F6A117D0-C2BE-467F-AA93-E9055C8F6503")]
    public struct tISO10360Result
    {
        /// <summary>
        /// Total number of block gauge positions attempted in the test
        /// </summary>
        public int nMeasurementSteps;
        /// <summary>
        /// Block gauge lengths (bi-directional)
        /// </summary>
        public double[] BiDirTargetLengths;
        /// <summary>
        /// Averages for block gauge lengths (bi-directional)
        /// </summary>
        public double[] BiDirMeasurementsAverage;
        /// <summary>
        /// Maximum block gauge lengths measured (bi-directional)
        /// </summary>
        public double[] BiDirMeasurementsMaximum;
        /// <summary>
        /// Minimum block gauge lengths measured (bi-directional)
        /// </summary>
        public double[] BiDirMeasurementsMinimum;

        /// <summary>
        /// Block gauge lengths
        /// </summary>
        public double[] TargetLengths;
        /// <summary>
        /// Block gauge measured lengths
        /// </summary>
        public double[] MeasuredLengths;
        /// <summary>
        /// Measured Points on the gauge
        /// </summary>
        public tVector[] MeasuredPoints;

        /// <summary>
        /// Gauge Parameters used in the test execution
        /// </summary>
        public tStepGauge StepGauge;
    };

    #endregion
    #endregion

    #region ZRZ Test States

    #region Structure Definitions
    /// <summary>
    /// Marshalled as a flat block inside both the ISO config and result structs; field order must
    /// match on both sides.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), ComVisibleAttribute(true), Guid("CE8DC466-50F5-4340-9A6E-FA4638E45B5C")]
    public struct tStepGauge
    {
        /// <summary>
        /// Four dimensions come before the safe distance and thermal fields; with Pack = 1 they sit
        /// back to back.
        /// </summary>
        public double BlockLength;
        public double BlockWidth;
        public double GaugeLength;
        public double BlockDistance;

        /// <summary>
        /// Temperature and TempCoef travel together, so a length can be corrected for thermal
        /// expansion.
        /// </summary>
        public double SafeDistance;
        public double Temperature;
        public double TempCoef;

        // For block gauge operational environment
        public tVector SafeDirection;
        /// <summary>
        /// An origin plus X and Y locations place the gauge in machine space.
        /// </summary>
        public tVector LocationOrigin;
        public tVector LocationX;
        public tVector LocationY;
    };

    /// <summary>
    /// Defines the configuration for performing a Z axis length bar test
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), ComVisibleAttribute(true), Guid("8CC85FBB-2F2D-4192-B0C4-B1DA9934AC37")]
    public struct tZRZConfig
    {
        /// <summary>
        /// The number of times to repeat each test
        /// </summary>
        public int RepetitionCount;
        /// <summary>
        /// Bi-directional (true) or uni-directional (false) test
        /// </summary>
        public bool Bidirectional;
        //	test positions
        /// <summary>
        /// Locations in the machine work space to perform block gauge measurements
        /// </summary>
        public double[] Coordinates;

        /// <summary>
        /// Container for block gauge specification, including the lengths of references and distance to allow gauge to be moved safely
        /// </summary>
        public tBlockGauge BlockGauge;
    };

    /// <summary>
    /// Holds the block gauge specification, including the length of the block gauge and 
    /// safe distance to move during test procedure
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), ComVisibleAttribute(true), Guid("DD66A409-4C5F-4263-922B-CCCEDF5CCEDF")]
    public struct tBlockGauge
    {
        /// <summary>
        /// Same thermal and placement fields as tStepGauge, but Height stands where tStepGauge has
        /// GaugeLength and BlockDistance.
        /// </summary>
        public double Length;
        public double Width;
        public double Height;
        /// <summary>
        /// SafeDistance goes with SafeDirection below to give the retreat move used during the
        /// test.
        /// </summary>
        public double SafeDistance;
        public double Temperature;
        public double TempCoef;

        // For block gauge operational environment
        public tVector SafeDirection;
        /// <summary>
        /// An origin plus X and Y locations place the gauge in machine space.
        /// </summary>
        public tVector LocationOrigin;
        public tVector LocationX;
        public tVector LocationY;
    };

    /// <summary>
    /// Contain the results of  a Z axis length bar test
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), ComVisibleAttribute(true), Guid("E68E2B23-ABE4-46A5-A246-9AEBF8313D12")]
    public struct tZRZResult
    {
        /// <summary>
        /// Number of target points measured
        /// </summary>
        public int nMeasurementSteps;

        /// <summary>
        /// Target positions measured for a bi-directional test
        /// </summary>
        public double[] BiDirTargetLengths;
        /// <summary>
        /// Averages for block gauge positions measured for a bi-directional test
        /// </summary>
        public double[] BiDirMeasurementsAverage;
        /// <summary>
        /// Maximum block gauge lengths measured for a bi-directional test
        /// </summary>
        public double[] BiDirMeasurementsMaximum;
        /// <summary>
        /// Minimum block gauge lengths measured for a bi-directional test
        /// </summary>
        public double[] BiDirMeasurementsMinimum;

        /// <summary>
        /// Target block gauge lengths
        /// </summary>
        public double[] TargetLengths;
        /// <summary>
        /// Block gauge lengths measured
        /// </summary>
        public double[] MeasuredLengths;
        /// <summary>
        /// Points measured on the block gauge
        /// </summary>
        public tVector[] MeasuredPoints;

        /// <summary>
        /// Gauge parameters used during the test execution
        /// </summary>
        public tBlockGauge BlockGauge;
    };

    #region Validation Structures
    /// <summary>
    /// Combines calibration sphere info and calibration result, just for Validation usage. 
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), ComVisibleAttribute(true), Guid("253A906A-2F7E-4F94-B614-A9E8D957F02B")]
    public struct tValidationConfig
    {
        /// <summary>
        /// Pairs the sphere with a validation direction; with Type left at its default, the config
        /// means every direction.
        /// </summary>
        public int CalibID;
        public tSphere Sphere;
        /// <summary>
        /// Enum is stored as its numeric value, so it depends on the member order of
        /// CMM_VALIDATION_TYPE.
        /// </summary>
        public CMM_VALIDATION_TYPE Type;
    }
    #endregion
    #endregion
    #endregion

    #endregion

    #endregion
}
