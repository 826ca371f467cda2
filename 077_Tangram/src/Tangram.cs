using System;
using System.Runtime.InteropServices;

namespace Tangram
{
    /// <summary>
    /// Defines the possible automation modalities.
    /// </summary>
    [Guid("3BA45653-EEFB-402D-8BFB-755991086433")]
    public enum TemperatureModality
    {
        /// <summary>
        /// The lamp is switched off.
        /// </summary>
        Off,
        /// <summary>
        /// The temperature is set manually by the user.
        /// </summary>
        Manual,
        /// <summary>
        /// The temperature is set by the system to follow the progressive warm up curves.
        /// </summary>
        Automatic
    }

    /// <summary>
    /// Defines the possible statuses of Tangram machine.
    /// </summary>
    [Guid("E5EF6428-66D3-4E65-8BA3-D679585EEC51")]
    public enum TangramStatus
    {
        /// <summary>
        /// Waiting for new commands
        /// </summary>
        Idle,
        /// <summary>
        /// Working
        /// </summary>
        Running,
        /// <summary>
        /// An error was occurred.
        /// </summary>
        Error,
        /// <summary>
        /// Busy...
        /// </summary>
        Busy
    }

    /// <summary>
    /// Defines the type of outpot (or outputs).
    /// </summary>
    [Guid("F7C22DA0-E39E-4D30-87FF-B5C80D1C136C")]
    public enum TOutputChannel
    {
        /// <summary>
        /// Video, available only at run time.
        /// </summary>
        ChannelVideo = 0x1,
        /// <summary>
        /// The first file.
        /// </summary>
        ChannelFile1 = 0x2,
        /// <summary>
        /// The second file.
        /// </summary>
        ChannelFile2 = 0x4,
        /// <summary>
        /// The first EXCEL sheet.
        /// </summary>
        ChannelExcel1 = 0x8,
        /// <summary>
        /// The second EXCEL sheet.
        /// </summary>
        ChannelExcel2 = 0x10,
        /// <summary>
        /// The default printer.
        /// </summary>
        ChannelPrinter = 0x20,
        /// <summary>
        /// The history DB.
        /// </summary>
        ChannelHDB = 0x40,
        /// <summary>
        /// Cad coordinates file.
        /// </summary>
        ChannelCad = 0x80
    }

    /// <summary>
    /// Defines the type of a value.
    /// </summary>
    [Guid("241EBC6A-416B-4852-930E-BEA4E2F6E3BF")]
    public enum VariableType
    {
        /// <summary>
        /// The type of the current value does not match the expected type.
        /// </summary>
        vtUndefined,
        /// <summary>
        /// An integer value.
        /// </summary>
        vtInteger = 1,
        /// <summary>
        /// A boolean value.
        /// </summary>
        vtBoolean,
        /// <summary>
        /// A double precision floating point value.
        /// </summary>
        vtDouble,
        /// <summary>
        /// A date value.
        /// </summary>
        vtDate,
        /// <summary>
        /// A string value.
        /// </summary>
        vtString,
        /// <summary>
        /// An object (array of binary data).
        /// </summary>
        vtObject
    }

    /// <summary>
    /// Defines the state of the Thermo-Controller device.
    /// </summary>
    [Guid("B0A7C2B3-6769-40B9-97AD-8D2E6B82E0FF")]
    public enum TemperatureState
    {
        /// <summary>
        /// Just all is ok...
        /// </summary>
        Good,
        /// <summary>
        /// The temperature is out of the valid range.
        /// </summary>
        OutOfRange,
        /// <summary>
        /// The device exhibit a fault.
        /// </summary>
        Fault
    }

    /// <summary>
    /// Defines the orientation of the report.
    /// </summary>
    [Guid("77388BF7-A1AC-48E7-A892-90A8981FC276")]
    public enum TReportOrientation_M
    {
        /// <summary>
        /// Vertical.
        /// </summary>
        roVertical_M,
        /// <summary>
        /// Horizontal.
        /// </summary>
        roOrizontal_M
    }

    //	//	SEZIONE D-E DELLE TEST-OPZIONI
    //	DISPLAY E STAMPANTE
    /// <summary>
    /// Associates data with an output channel. 
    /// </summary>
    /// <remarks>
    /// <para>
    /// For all the channel defined on test execution (for an "X" into "Output Section of the test")
    /// it is possible to define also the specific sizes and the height parameters.
    /// </para>
    /// <para>
    /// For each parameter there is also the specific enum type to use for manage the specific parameter.
    /// </para>
    /// </remarks>
    [StructLayout(LayoutKind.Sequential, Pack=4), Guid("53F338C5-2A57-4077-BC07-5E459D8FFD88")]
    public struct TOutputDevices_M
    {
        /// <summary>
        /// Video (display) data.
        /// </summary>
        public TDisplay_M Display;
        /// <summary>
        /// File 1 and File 2 data.
        /// </summary>
        public TFiles_M Files;
        /// <summary>
        /// Excel 1 and Excel 2 data.
        /// </summary>
        public TExcelSheets_M Excels;
        /// <summary>
        /// History DB data.
        /// </summary>
        public THistoryDB_M HistoryDB;
        /// <summary>
        /// Report data.
        /// </summary>
        public TReportSetting_M Report;
        /// <summary>
        /// Printer data.
        /// </summary>
        public TConfigurePrinter_M Printer;
    }

    /// <summary>
    /// Associates a file output name with an enabled status and an output format.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4), Guid("D1C4D65C-7A8E-483F-BF0C-00841D61F5CD")]
    public struct TFile_M
    {
        /// <summary>
        /// Enabled status.
        /// </summary>
        public short Enabled;
        /// <summary>
        /// Format of the file.
        /// </summary>
        public int Format;
        /// <summary>
        /// File name.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string FileName;
        /// <summary>
        /// Template name.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string TemplateName;
        /// <summary>
        /// Directory.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string Directory;
    }

    /// <summary>
    /// Associates the settings of the File1 and File2 channels of the output.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4), Guid("0517DD35-B5FE-43CC-8086-F730653BDDD3")]
    public struct TFiles_M
    {
        /// <summary>
        /// The FILE setting.
        /// </summary>
        public TFile_M File1;
        /// <summary>
        /// The FILE 2 setting.
        /// </summary>
        public TFile_M File2;
    }

    /// <summary>
    /// Associates the settigs of the history DB output channel.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4), Guid("E1229469-68BE-4794-8A53-12E5818BAF64")]
    public struct THistoryDB_M
    {
        /// <summary>
        /// Enabled.
        /// </summary>
        public short Enabled;
        /// <summary>
        /// Path of the output file.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string path;
        /// <summary>
        /// Default "Programma".
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string programName;
        /// <summary>
        /// The name of the project (default "Nome Test")
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string projectName;
    }

    /// <summary>
    /// Associates a report settings of the output. 
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4), Guid("FED15547-87EB-416F-B1E0-A05C7731FBD7")]
    public struct TReportSetting_M
    {
        /// <summary>
        /// Enabled.
        /// </summary>
        public short Enabled;
        /// <summary>
        /// File name.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string FileName;
        /// <summary>
        /// Path.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)] public string path;
        /// <summary>
        /// This field has no description of its own. Because the struct uses sequential layout with
        /// 4-byte packing and is exchanged over COM, its position after the two BStr fields is part
        /// of the layout the other side reads. Adding, removing or reordering fields here, or
        /// changing this int to another width, shifts every later offset. Any such change must be
        /// matched on the consuming side. The same holds for the copies of this struct embedded in
        /// TOutputDevices_M.
        /// </summary>
        public int Chans;
    }
}
