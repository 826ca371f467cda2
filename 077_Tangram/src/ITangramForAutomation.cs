/*
 * Describes a COM automation interface, extending ITangram, through which .NET code connects to
 * and drives the application. It covers listing, loading, creating, saving and closing projects
 * and part programs, and running, pausing, continuing and stopping a program. It also imports or
 * appends DMIS input, reads and writes reference system matrices, and reads element actuals,
 * measured points, tools and temperatures. Every call goes through the runtime to the COM object;
 * most members return a bool, and lists come back as arrays.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID is the interface ID used when the runtime queries the COM object for this
    /// interface, so it must match the type library exactly. ComImport marks the interface as a
    /// description only, with no managed implementation.
    /// </summary>
    [Guid("D4503C40-73DF-4098-872C-341D3465240F"), ComImport, TypeLibType((short) 4160)]
    public interface ITangramForAutomation : ITangram
    {
        /// <summary>
        /// Every DispId must equal the dispatch ID the COM side publishes for its member, because
        /// late-bound calls are resolved by that number. In COM interop, bool results are
        /// marshalled as VARIANT_BOOL by default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)]
        bool Connect();
        [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall)]
        bool Disconnect();
        [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall)]
        bool Home();
        /// <summary>
        /// The SAFEARRAY result arrives as a System.Array whose element type is decided by the COM
        /// side, so callers must cast the items themselves.
        /// </summary>
        [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall)]
        Array ListProject();
        [DispId(0xd0), MethodImpl(MethodImplOptions.InternalCall)]
        Array ListPartProgram([MarshalAs(UnmanagedType.BStr), In] string projectName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)]
        bool LoadProject([In, MarshalAs(UnmanagedType.BStr)] string name);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)]
        bool LoadPartProgram([In, MarshalAs(UnmanagedType.BStr)] string name);
        [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall)]
        bool RunPartProgram([In] int mode);
        [DispId(210), MethodImpl(MethodImplOptions.InternalCall)]
        void StopPartProgram();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xdb)]
        void Close();
        /// <summary>
        /// SpecialName and the get_ prefix make this the getter of a COM property that takes an
        /// argument. C# cannot declare such a property, so it is written as a method, and armID is
        /// passed across as a VARIANT.
        /// </summary>
        [DispId(220), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        OleTools get_Tools([MarshalAs(UnmanagedType.Struct), In] object armID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xde), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        OleProject get_Projects([MarshalAs(UnmanagedType.Struct), In] object Index);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xdf)]
        Array ListTools([In] int armID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe0)]
        bool Save();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe1)]
        Array ListElements([In, MarshalAs(UnmanagedType.BStr)] string projectName);
        /// <summary>
        /// Here projectName and ElementName are objects marshalled as VARIANTs rather than BSTRs,
        /// so the COM type each one gets follows the runtime type of the boxed value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xdd)]
        void ActualsToNominals([MarshalAs(UnmanagedType.Struct), In] object projectName, [MarshalAs(UnmanagedType.Struct), In] object ElementName, [In] int FieldID);
        [DispId(0xe2), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        OleTemperatures get_Temperatures([In] int armID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe3)]
        bool ImportDMISFile([In, MarshalAs(UnmanagedType.BStr)] string filePath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe4)]
        bool ImportDMISContent([In, MarshalAs(UnmanagedType.Interface)] OleTangramStrings source);
        [DispId(230), MethodImpl(MethodImplOptions.InternalCall)]
        void CloseProject([In] bool AskToSave);
        [DispId(0xe7), MethodImpl(MethodImplOptions.InternalCall)]
        bool AppendDMISFile([In, MarshalAs(UnmanagedType.BStr)] string filePath, [In, MarshalAs(UnmanagedType.BStr)] string progName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe8)]
        bool AppendDMISContent([In, MarshalAs(UnmanagedType.Interface)] OleTangramStrings source, [MarshalAs(UnmanagedType.BStr), In] string progName);
        /// <summary>
        /// The four out parameters are set by the COM side. SetRefSysMat takes the same four types
        /// as inputs, so values read here can be passed back there.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe9)]
        bool GetRefSysMat([In, MarshalAs(UnmanagedType.BStr)] string refsysName, [MarshalAs(UnmanagedType.Interface)] out OleDirection X, [MarshalAs(UnmanagedType.Interface)] out OleDirection Y, [MarshalAs(UnmanagedType.Interface)] out OleDirection Z, [MarshalAs(UnmanagedType.Interface)] out OleCoordinate T);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xea)]
        bool GetElementActual([MarshalAs(UnmanagedType.BStr), In] string ElementName, [In] int fieldEnum, [In, MarshalAs(UnmanagedType.BStr)] string refsysName, out double Value);
        [DispId(0xeb), MethodImpl(MethodImplOptions.InternalCall)]
        bool CreateNewProject([In, MarshalAs(UnmanagedType.BStr)] string projName);
        [DispId(0xec), MethodImpl(MethodImplOptions.InternalCall)]
        bool CreateNewProgram([MarshalAs(UnmanagedType.BStr), In] string programName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xed)]
        bool GetMeasuredPoints([In, MarshalAs(UnmanagedType.BStr)] string meaElName, [In] bool compensated, [MarshalAs(UnmanagedType.BStr), In] string refsysName, [MarshalAs(UnmanagedType.Interface)] out OleMeasuredPoints points);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xee)]
        bool SetRefSysMat([MarshalAs(UnmanagedType.BStr), In] string setRefName, [MarshalAs(UnmanagedType.Interface), In] OleDirection X, [In, MarshalAs(UnmanagedType.Interface)] OleDirection Y, [MarshalAs(UnmanagedType.Interface), In] OleDirection Z, [MarshalAs(UnmanagedType.Interface), In] OleCoordinate T);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xef)]
        bool PausePartProgram();
        [DispId(240), MethodImpl(MethodImplOptions.InternalCall)]
        bool ContinuePartProgram();
    }
}
