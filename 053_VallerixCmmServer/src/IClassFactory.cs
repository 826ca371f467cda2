/*
 * Declares the COM class-factory interface by its fixed IID. PreserveSig makes both methods return
 * the raw HRESULT instead of throwing on failure.
 */
using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Server
{
        [ComImport(), Guid("00000001-0000-0000-C000-000000000046"),
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisible(false)]
    internal interface IClassFactory
    {
        [PreserveSig]
        int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject);
        [PreserveSig]
        int LockServer(bool fLock);
    }
    
}
