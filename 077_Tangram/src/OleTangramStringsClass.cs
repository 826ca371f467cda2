/*
 * Wraps a creatable COM string list whose bodies the runtime supplies. A caller can Clear it, Add
 * lines one at a time or LoadFromFile, and then hand it as OleTangramStrings to ImportDMISContent
 * or AppendDMISContent.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("041C7FD5-36C4-46D9-ACF5-E7E3D8D87777")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class OleTangramStringsClass : ITangramStrings, OleTangramStrings {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(203)]
        public virtual extern void Clear();

        /// <summary>
        /// Item is marshaled as a BSTR, and the int result comes from the COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(204)]
        public virtual extern int Add([In] [MarshalAs(UnmanagedType.BStr)] string Item);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(205)]
        public virtual extern void LoadFromFile([In] [MarshalAs(UnmanagedType.BStr)] string path);
    }
}
