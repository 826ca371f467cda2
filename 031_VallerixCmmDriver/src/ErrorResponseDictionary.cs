using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Driver
{
  /// <summary>
  /// Fehlerklassen der Fehler die im ERP zurückgegeben werden
  /// </summary>
  [Guid( "CD0EFA55-EDF1-4413-BA5E-D24B65DA8646" )]
  public enum ERROR_RESPONSE_SEVERITY
  {
    /// <summary>
    /// Severity classes sent back with an error response; 9 is the highest.
    /// </summary>
    ERS_0_INFO = 0x00,
    ERS_1_WARNING = 0x01,
    ERS_2_ERROR = 0x02,
    ERS_3_ERROR = 0x03,
    ERS_9_FATAL_ERROR = 0x09
  }

  /// <summary>
  /// Fehlercodes die im ERP zurückgegeben werden.
  /// Eigentlich wird die Schlüsselliste im ERP verwendet, wir verwenden aber im
  /// Programm die Liste die im Benutzerhandbuch steht. Diese Liste ist im Programm
  /// sofort einsetzbar.
  /// </summary>
  [Guid( "E3A2678E-B049-4310-ABFD-6CF9E3DEE2C1" )]
  public enum ERROR_RESPONSE_NUMBERS
  {
    /// <summary>
    /// Codes 0 to 8 concern the transport and message format rather than machine state.
    /// </summary>
    ERN_0000_BUFFERFULL = 0,
    ERN_0001_ILLEGALTAG = 1,
    ERN_0002_NOSPACEATPOS6 = 2,
    ERN_0003_RESERVED3 = 3,
    ERN_0004_RESERVED4 = 4,
    ERN_0005_RESERVED5 = 5,
    ERN_0006_TRANSACTIONABORTED = 6,
    ERN_0007_ILLEGALCHARACTER = 7,
    ERN_0008_PROTOCOLERROR = 8,

    /// <summary>
    /// The 500 block covers command, argument, property and daemon handling.
    /// </summary>
    ERN_0500_EMERGENCYSTOP = 500,
    ERN_0501_UNSUPPORTEDCOMMAND = 501,
    ERN_0502_INCORRECTARGUMENTS = 502,
    ERN_0503_CONTROLLERCOMMFAILURE = 503,
    ERN_0504_ARGUMENTOUTOFRANGE = 504,
    ERN_0505_ARGUMENTNOTRECOGNIZED = 505,
    ERN_0506_ARGUMENTNOTSUPPORTED = 506,
    ERN_0507_ILLEGALCOMMAND = 507,
    ERN_0508_BADCONTEXT = 508,
    ERN_0509_BADARGUMENT = 509,
    ERN_0510_BADPROPERTY = 510,
    ERN_0511_ERRORPROCESSINGMETHOD = 511,
    ERN_0512_NODAEMONSAREACTIVE = 512,
    ERN_0513_DAEMONDOESNOTEXIST = 513,
    ERN_0514_USECLEARALLERRORSTOCONT = 514,
    ERN_0515_DAEMONALREADYEXISTS = 515,

    /// <summary>
    /// The 1000 block covers motion and machine state, such as touches, homing and moving outside
    /// the machine volume.
    /// </summary>
    ERN_1000_MACHINEINERRORSTATE = 1000,
    ERN_1001_ILLEGALTOUCH = 1001,
    ERN_1002_AXISDOESNOTEXIST = 1002,
    ERN_1003_NOTOUCH = 1003,
    ERN_1004_NUMANGLNOTSUPONCURRDEV = 1004,
    ERN_1005_ERRORDURINGHOME = 1005,
    ERN_1006_SURFACENOTFOUND = 1006,
    ERN_1007_THETAOUTOFRANGE = 1007,
    ERN_1008_TARGETPOSOUTOFMACHVOL = 1008,
    ERN_1009_AIRPRESSUREOUTOFRANGE = 1009,
    ERN_1010_VECTORHASNONORM = 1010,
    ERN_1011_UNABLETOMOVE = 1011,
    ERN_1012_BADLOCKCOMBINATIONS = 1012,
    ERN_1013_COORDINATESYSTEMNOTFOUND = 1013,

    /// <summary>
    /// The 1500 block covers probe heads, tools and point collections.
    /// </summary>
    ERN_1500_FAILEDTORESEATHEAD = 1500,
    ERN_1501_PROBENOTARMED = 1501,
    ERN_1502_TOOLNOTFOUND = 1502, //!< die Werkzeugdefinition mit der aufgerufenen ID ist im Rechner nicht vorhanden
    ERN_1503_TOOLNOTDEFINED = 1503, //!< dem Taststift mit aufgerufener ID ist noch kein Standard zugeordnet worden
    ERN_1504_COLLECTIONNOTFOUND = 1504, //!< die Messpunkt-Sammlung mit der aufgerufenen ID ist im Rechner nicht vorhanden
    ERN_1505_TOOLNOTALIGNABLE = 1505,
    ERN_1506_TOOLPROPERTYNOTAPPLICABLE = 1506, //!< currently the method V400.TOOLS.SCNNERPAR.QUALITYFILTERTYPE is only supported by the SCANNER probes
    ERN_1507_TOOLNOTALIGTOGIVORIENT = 1507, //!< die gewählte Bezugs-Adressierung kann für den aufgerufenen Tastkopf nicht durchgeführt werden

    /// <summary>
    /// The 2000 block covers calibration and what a probe type allows.
    /// </summary>
    ERN_2000_TOOLNOTCALIBRATED = 2000, //!< die im LP gemessenen Punkte können NICHT auf den Werkzeugstandard bezogen werden, da es im Rechner KEINE gültigen Kalibrierungsdaten gibt.
    ERN_2001_HEADERROREXCESSIVEFORCE = 2001,
    ERN_2002_TYPEPROBEDOESNOTALLOWOPER = 2002,

    /// <summary>
    /// The 2500 block covers axes, scales, collisions and part alignment.
    /// </summary>
    ERN_2500_MACHINELIMITENCOUNTERED = 2500,
    ERN_2501_AXISNOTACTIVE = 2501,
    ERN_2502_AXISPOSITIONERROR = 2502,
    ERN_2503_SCALEREADHEADFAILURE = 2503,
    ERN_2504_COLLISION = 2504,
    ERN_2505_SPECIFIEDANGLEOUTOFRANGE = 2505,
    ERN_2506_PARTNOTALIGNED = 2506,

    /// <summary>
    /// The 8000 block holds driver-side codes for generic, configuration and internal failures.
    /// </summary>
    ERN_8000_GENERIC = 8000,
    ERN_8001_DRIVER = 8001,
    ERN_8002_CONFIGFILE = 8002,
    ERN_8003_BADCONDITION = 8003, // for internal errors, such as calculation errors NAN etc.
    ERN_8004_CONFIGURATION = 8004,

    /// <summary>
    /// Returned for methods the driver declares but does not carry out.
    /// </summary>
    ERN_8100_METHODNOTIMPLEMENTED = 8100,
  }
}
