/*
 * Wraps the OleTools interface that OleTangramForAutomationClass.get_Tools returns. Its type
 * library flags omit FCanCreate, unlike every other class here, and its one call, Save, returns a
 * bool from the COM side.
 */
namespace Tangram {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    [TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FPreDeclId)]
    [Guid("2ED1A1AC-626F-4174-B9B4-BBE48CB93870")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class OleToolsClass : ITools, OleTools {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(203)]
        public virtual extern bool Save();
    }
}
