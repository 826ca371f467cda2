/*
 * Exposes a registered COM application object to .NET. ComImport with the Guid means that
 * constructing this class creates that coclass. Every method is extern InternalCall with no
 * managed body, so the runtime forwards each call to the COM object through the interfaces the
 * class lists. Strings cross as BSTRs, object parameters as VARIANTs, and Array results as
 * SAFEARRAYs surfaced as System.Array. ComSourceInterfaces wires the ITangramEvents outgoing
 * interface, so handlers attach through ITangramEvents_Event. ClassInterfaceType.None means no
 * class interface is generated.
 */
using Tangram;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Tangram
{
    /// <summary>
    /// Class OleTangramClass
    /// </summary>
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [ComSourceInterfacesAttribute("Tangram.ITangramEvents\0\0")]
    [GuidAttribute("783B8CC6-1836-4B19-916C-5D8AF7868283")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId)]
    [ComImport]
    public class OleTangramClass : ITangram, OleTangram, ITangramEvents_Event
    {
        // Methods

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xc9)]
        public virtual extern bool Connect();
        /// <summary>
        /// The DispId values identify each member to late-bound IDispatch callers, so changing one
        /// would make those callers reach a different member or none.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xca)]
        public virtual extern bool Disconnect();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xcb)]
        public virtual extern bool Home();
        /// <summary>
        /// The returned SAFEARRAY's element type and rank come from the COM side and are not fixed
        /// by this signature, so callers must check them before casting.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xce)]
        public virtual extern Array ListProject();
        /// <summary>
        /// projectName is converted by the marshaler from a .NET string to a BSTR for the duration
        /// of the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xd0)]
        public virtual extern Array ListPartProgram([In, MarshalAs(UnmanagedType.BStr)] string projectName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xcc)]
        public virtual extern bool LoadProject([In, MarshalAs(UnmanagedType.BStr)] string name);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xcd)]
        public virtual extern bool LoadPartProgram([In, MarshalAs(UnmanagedType.BStr)] string name);
        /// <summary>
        /// mode is passed through as a plain 32-bit integer, with no marshaling conversion.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xd1)]
        public virtual extern bool RunPartProgram([In] int mode);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(210)]
        public virtual extern void StopPartProgram();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xdb)]
        public virtual extern void Close();
        /// <summary>
        /// SpecialName plus the get_ prefix make this the getter of an indexed property. armID is
        /// sent as a VARIANT, so a boxed int arrives as a four-byte integer variant, and the
        /// returned interface pointer comes back wrapped in a runtime callable wrapper.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(220)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern OleTools get_Tools([MarshalAs(UnmanagedType.Struct), In] object armID);
        /// <summary>
        /// Index is likewise sent as a VARIANT, so the COM side receives whatever variant type the
        /// boxed argument maps to.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0xde)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern OleProject get_Projects([MarshalAs(UnmanagedType.Struct), In] object Index);
        /// <summary>
        /// Here armID is a plain int, unlike get_Tools, which takes the same-named argument as a
        /// VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xdf)]
        public virtual extern Array ListTools([In] int armID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe0)]
        public virtual extern bool Save();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe1)]
        public virtual extern Array ListElements([In, MarshalAs(UnmanagedType.BStr)] string projectName);
        /// <summary>
        /// The project and element names travel as VARIANTs rather than BSTRs, while FieldID is a
        /// plain int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xdd)]
        public virtual extern void ActualsToNominals([In, MarshalAs(UnmanagedType.Struct)] object projectName, [In, MarshalAs(UnmanagedType.Struct)] object ElementName, [In] int FieldID);
        /// <summary>
        /// This indexed getter takes armID as a plain int, not as a VARIANT like get_Tools.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0xe2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern OleTemperatures get_Temperatures([In] int armID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe3)]
        public virtual extern bool ImportDMISFile([In, MarshalAs(UnmanagedType.BStr)] string filePath);
        /// <summary>
        /// Unlike ImportDMISFile, the content arrives as an OleTangramStrings interface pointer
        /// rather than a file path.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe4)]
        public virtual extern bool ImportDMISContent([In, MarshalAs(UnmanagedType.Interface)] OleTangramStrings source);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(230)]
        public virtual extern void CloseProject([In] bool AskToSave);
        /// <summary>
        /// progName is a second BSTR passed after the file path.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe7)]
        public virtual extern bool AppendDMISFile([In, MarshalAs(UnmanagedType.BStr)] string filePath, [In, MarshalAs(UnmanagedType.BStr)] string progName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe8)]
        public virtual extern bool AppendDMISContent([In, MarshalAs(UnmanagedType.Interface)] OleTangramStrings source, [In, MarshalAs(UnmanagedType.BStr)] string progName);
        /// <summary>
        /// The four out interfaces are assigned by the marshaler from the pointers the COM call
        /// writes, so they are only usable after the call returns. SetRefSysMat takes the same four
        /// as inputs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe9)]
        public virtual extern bool GetRefSysMat([In, MarshalAs(UnmanagedType.BStr)] string refsysName, [MarshalAs(UnmanagedType.Interface), Out] out OleDirection X, [MarshalAs(UnmanagedType.Interface), Out] out OleDirection Y, [MarshalAs(UnmanagedType.Interface), Out] out OleDirection Z, [MarshalAs(UnmanagedType.Interface), Out] out OleCoordinate T);
        /// <summary>
        /// Value is filled from the COM out parameter as a double.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xea)]
        public virtual extern bool GetElementActual([In, MarshalAs(UnmanagedType.BStr)] string ElementName, [In] int fieldEnum, [In, MarshalAs(UnmanagedType.BStr)] string refsysName, out double Value);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xeb)]
        public virtual extern bool CreateNewProject([In, MarshalAs(UnmanagedType.BStr)] string projName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xec)]
        public virtual extern bool CreateNewProgram([In, MarshalAs(UnmanagedType.BStr)] string programName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xed)]
        public virtual extern bool GetMeasuredPoints([In, MarshalAs(UnmanagedType.BStr)] string meaElName, [In] bool compensated, [In, MarshalAs(UnmanagedType.BStr)] string refsysName, [MarshalAs(UnmanagedType.Interface), Out] out OleMeasuredPoints points);
        /// <summary>
        /// Mirrors GetRefSysMat, passing three OleDirection interfaces and one OleCoordinate in by
        /// reference to COM objects.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xee)]
        public virtual extern bool SetRefSysMat([In, MarshalAs(UnmanagedType.BStr)] string setRefName, [MarshalAs(UnmanagedType.Interface), In] OleDirection X, [In, MarshalAs(UnmanagedType.Interface)] OleDirection Y, [MarshalAs(UnmanagedType.Interface), In] OleDirection Z, [MarshalAs(UnmanagedType.Interface), In] OleCoordinate T);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xef)]
        public virtual extern bool PausePartProgram();
        /// <summary>
        /// Pairs with PausePartProgram, returning the COM method's bool result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(240)]
        public virtual extern bool ContinuePartProgram();
    }
}
