/*
 * Declares the managed face of a COM automation class. No member has a managed body: the runtime
 * creates the object from the Guid and forwards every extern call to it. Each public virtual
 * member carries a DispId, which is the number late-bound callers match on. The explicit ITangram
 * members give most of the same calls a second entry point for code that holds an ITangram
 * reference. Strings travel as BSTRs, object parameters as VARIANTs, and list results as
 * SAFEARRAYs that arrive as untyped System.Array. Several members return interfaces, or fill out
 * parameters with them, instead of plain values.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// The TypeLibType flags include FCanCreate, and with ComImport a plain new on this class
    /// activates the COM class named by the Guid. ComSourceInterfaces names the outgoing event
    /// interface in a list ended by two null characters. The events themselves are reached through
    /// ITangramEvents_Event, which the class also implements.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId)]
    [Guid("AD47EFD6-F6AF-42F6-9362-B46B00EDCD07")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces("Tangram.ITangramEvents\0\0")]
    public class OleTangramForAutomationClass : ITangramForAutomation, OleTangramForAutomation, ITangramEvents_Event, ITangram {
        /// <summary>
        /// InternalCall with MethodCodeType.Runtime means the runtime supplies the body and passes
        /// the call to the COM object. DispId 201 is what late-bound callers dispatch on, so the
        /// number must stay the same even if the declaration moves.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(201)]
        public virtual extern bool Connect();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(202)]
        public virtual extern bool Disconnect();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(203)]
        public virtual extern bool Home();

        /// <summary>
        /// The SAFEARRAY result comes back as System.Array, and this signature does not fix the
        /// element type, so callers cast each item. DispIds do not follow declaration order
        /// (ListProject is 206, declared before LoadProject at 204), and only the numbers matter to
        /// dispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(206)]
        public virtual extern System.Array ListProject();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(208)]
        public virtual extern System.Array ListPartProgram([In] [MarshalAs(UnmanagedType.BStr)] string projectName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(204)]
        public virtual extern bool LoadProject([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(205)]
        public virtual extern bool LoadPartProgram([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(209)]
        public virtual extern bool RunPartProgram([In] int mode);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(210)]
        public virtual extern void StopPartProgram();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(219)]
        public virtual extern void Close();

        /// <summary>
        /// SpecialName marks this as the getter of a property that takes an argument. Here armID is
        /// a VARIANT, while ListTools and get_Temperatures take armID as a plain int. get_Tools,
        /// get_Projects and get_Temperatures are the only public members with no explicit ITangram
        /// counterpart below.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(220)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern OleTools get_Tools([In] [MarshalAs(UnmanagedType.Struct)] object armID);

        /// <summary>
        /// Index is marshaled as a VARIANT, so any boxed value the caller passes is converted to a
        /// VARIANT before the COM side reads it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(222)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern OleProject get_Projects([In] [MarshalAs(UnmanagedType.Struct)] object Index);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(223)]
        public virtual extern System.Array ListTools([In] int armID);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(224)]
        public virtual extern bool Save();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(225)]
        public virtual extern System.Array ListElements([In] [MarshalAs(UnmanagedType.BStr)] string projectName);

        /// <summary>
        /// projectName and ElementName are VARIANTs rather than the BSTRs used for names elsewhere,
        /// so callers pass them as boxed objects. FieldID stays a plain int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(221)]
        public virtual extern void ActualsToNominals([In] [MarshalAs(UnmanagedType.Struct)] object projectName, [In] [MarshalAs(UnmanagedType.Struct)] object ElementName, [In] int FieldID);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(226)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern OleTemperatures get_Temperatures([In] int armID);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(227)]
        public virtual extern bool ImportDMISFile([In] [MarshalAs(UnmanagedType.BStr)] string filePath);

        /// <summary>
        /// source is an OleTangramStrings interface, which OleTangramStringsClass implements. A
        /// caller can fill one through Add or LoadFromFile and pass it here. Being marshaled as an
        /// interface, it crosses as a pointer to that object, not as copied text.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(228)]
        public virtual extern bool ImportDMISContent([In] [MarshalAs(UnmanagedType.Interface)] OleTangramStrings source);

        /// <summary>
        /// AskToSave is a bool, which COM interop marshals by default as a VARIANT_BOOL in a COM
        /// method.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(230)]
        public virtual extern void CloseProject([In] bool AskToSave);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(231)]
        public virtual extern bool AppendDMISFile([In] [MarshalAs(UnmanagedType.BStr)] string filePath, [In] [MarshalAs(UnmanagedType.BStr)] string progName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(232)]
        public virtual extern bool AppendDMISContent([In] [MarshalAs(UnmanagedType.Interface)] OleTangramStrings source, [In] [MarshalAs(UnmanagedType.BStr)] string progName);

        /// <summary>
        /// The three OleDirection out parameters and the OleCoordinate T come back as interface
        /// pointers set by the COM side. SetRefSysMat (DispId 238) takes the same four types in the
        /// same order, so values read here can be passed straight back to it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(233)]
        public virtual extern bool GetRefSysMat([In] [MarshalAs(UnmanagedType.BStr)] string refsysName, [MarshalAs(UnmanagedType.Interface)] out OleDirection X, [MarshalAs(UnmanagedType.Interface)] out OleDirection Y, [MarshalAs(UnmanagedType.Interface)] out OleDirection Z, [MarshalAs(UnmanagedType.Interface)] out OleCoordinate T);

        /// <summary>
        /// The signature returns two results, the bool return value and the out double Value.
        /// fieldEnum is a plain int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(234)]
        public virtual extern bool GetElementActual([In] [MarshalAs(UnmanagedType.BStr)] string ElementName, [In] int fieldEnum, [In] [MarshalAs(UnmanagedType.BStr)] string refsysName, out double Value);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(235)]
        public virtual extern bool CreateNewProject([In] [MarshalAs(UnmanagedType.BStr)] string projName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(236)]
        public virtual extern bool CreateNewProgram([In] [MarshalAs(UnmanagedType.BStr)] string programName);

        /// <summary>
        /// compensated is passed through as a bool, and the points come back as an
        /// OleMeasuredPoints interface in the out parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(237)]
        public virtual extern bool GetMeasuredPoints([In] [MarshalAs(UnmanagedType.BStr)] string meaElName, [In] bool compensated, [In] [MarshalAs(UnmanagedType.BStr)] string refsysName, [MarshalAs(UnmanagedType.Interface)] out OleMeasuredPoints points);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(238)]
        public virtual extern bool SetRefSysMat([In] [MarshalAs(UnmanagedType.BStr)] string setRefName, [In] [MarshalAs(UnmanagedType.Interface)] OleDirection X, [In] [MarshalAs(UnmanagedType.Interface)] OleDirection Y, [In] [MarshalAs(UnmanagedType.Interface)] OleDirection Z, [In] [MarshalAs(UnmanagedType.Interface)] OleCoordinate T);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(239)]
        public virtual extern bool PausePartProgram();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(240)]
        public virtual extern bool ContinuePartProgram();

        /// <summary>
        /// The explicit implementations carry no DispId attribute and are reached only through an
        /// ITangram reference. The runtime sends them to the same COM object as the public members
        /// above.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.Connect();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.Disconnect();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.Home();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern System.Array ITangram.ListProject();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern System.Array ITangram.ListPartProgram([In] [MarshalAs(UnmanagedType.BStr)] string projectName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.LoadProject([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.LoadPartProgram([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.RunPartProgram([In] int mode);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern void ITangram.StopPartProgram();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern void ITangram.Close();

        /// <summary>
        /// The explicit ITangram set has 27 members: it keeps ListTools but none of the three
        /// property getters. Code typed as ITangram therefore cannot reach get_Tools, get_Projects
        /// or get_Temperatures without a cast to this class or its other interfaces.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern System.Array ITangram.ListTools([In] int armID);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.Save();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern System.Array ITangram.ListElements([In] [MarshalAs(UnmanagedType.BStr)] string projectName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern void ITangram.ActualsToNominals([In] [MarshalAs(UnmanagedType.Struct)] object projectName, [In] [MarshalAs(UnmanagedType.Struct)] object ElementName, [In] int FieldID);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.ImportDMISFile([In] [MarshalAs(UnmanagedType.BStr)] string filePath);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.ImportDMISContent([In] [MarshalAs(UnmanagedType.Interface)] OleTangramStrings source);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern void ITangram.CloseProject([In] bool AskToSave);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.AppendDMISFile([In] [MarshalAs(UnmanagedType.BStr)] string filePath, [In] [MarshalAs(UnmanagedType.BStr)] string progName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.AppendDMISContent([In] [MarshalAs(UnmanagedType.Interface)] OleTangramStrings source, [In] [MarshalAs(UnmanagedType.BStr)] string progName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.GetRefSysMat([In] [MarshalAs(UnmanagedType.BStr)] string refsysName, [MarshalAs(UnmanagedType.Interface)] out OleDirection X, [MarshalAs(UnmanagedType.Interface)] out OleDirection Y, [MarshalAs(UnmanagedType.Interface)] out OleDirection Z, [MarshalAs(UnmanagedType.Interface)] out OleCoordinate T);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.GetElementActual([In] [MarshalAs(UnmanagedType.BStr)] string ElementName, [In] int fieldEnum, [In] [MarshalAs(UnmanagedType.BStr)] string refsysName, out double Value);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.CreateNewProject([In] [MarshalAs(UnmanagedType.BStr)] string projName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.CreateNewProgram([In] [MarshalAs(UnmanagedType.BStr)] string programName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.GetMeasuredPoints([In] [MarshalAs(UnmanagedType.BStr)] string meaElName, [In] bool compensated, [In] [MarshalAs(UnmanagedType.BStr)] string refsysName, [MarshalAs(UnmanagedType.Interface)] out OleMeasuredPoints points);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.SetRefSysMat([In] [MarshalAs(UnmanagedType.BStr)] string setRefName, [In] [MarshalAs(UnmanagedType.Interface)] OleDirection X, [In] [MarshalAs(UnmanagedType.Interface)] OleDirection Y, [In] [MarshalAs(UnmanagedType.Interface)] OleDirection Z, [In] [MarshalAs(UnmanagedType.Interface)] OleCoordinate T);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.PausePartProgram();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        extern bool ITangram.ContinuePartProgram();
    }
}
