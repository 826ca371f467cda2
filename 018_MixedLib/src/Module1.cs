/*
 * Lets managed code drive a native library. It declares unmanaged entry points for license items,
 * activation actions, product lists and runtime helpers, and it re-implements small string, vector
 * and error-code routines that work on raw native layouts at fixed byte offsets. Module start-up
 * keeps its failure message in a GCHandle, so any exception becomes b.ModuleLoadException carrying
 * that text, and every unload path decrements the mx counter. Exit callbacks live in encoded,
 * growable pointer lists guarded by a reference-counted Monitor lock, so InitializeLock must
 * succeed before _atexit_helper can append anything.
 */
#pragma warning disable CA2101

internal partial class Module1
{
    /// <summary>
    /// FixedAddressValueType keeps each of these statics at one address for the life of the domain,
    /// so native code can hold pointers to them. OnDomainUnload flips this flag from 0 to 1 with
    /// Interlocked.Exchange so its unload work runs only once, and ResetUninitialized sets it back
    /// to 0.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static int moduleUninitialized;
    /// <summary>
    /// This field, like perProcessState, nativeState and vtablesState below, is a b.Progress.State.
    /// In this file each one is written only by its Reset method, which stores NotStarted.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static b.Progress.State perAppDomainState;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static bool isDefaultDomain;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static b.Progress.State perProcessState;
    /// <summary>
    /// OnDomainUnload does nothing while this is 0. ResetInitialized sets it back to 0.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static int moduleInitialized;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static b.Progress.State nativeState;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static b.Progress.State vtablesState;
    /// <summary>
    /// Capacity of the domain exit list counted in entries, not bytes. _initatexit_app_domain sets
    /// it to 32 for its 128-byte block, and _atexit_helper raises it whenever the block grows.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static uint __exit_list_size_app_domain;
    /// <summary>
    /// Begin and end of the domain exit list. Both are held only in EncodePointer form, so every
    /// reader must pass them through DecodePointer first. An empty list has begin equal to end.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal unsafe static delegate*<void>* __onexitbegin_app_domain;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal unsafe static delegate*<void>* __onexitend_app_domain;
    /// <summary>
    /// GetLockHandle turns this into a GCHandle only when it is non-null. SetLockObject clears it
    /// before handing the new lock object to xt.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal unsafe static void* lockHandle;
    /// <summary>
    /// Counts InitializeLock calls that TerminateLock has not yet matched. AddLockReference resets
    /// it to 0 when it creates a new lock object, and ReleaseLockReference calls xv when it drops
    /// to 0. Changes are plain increments and decrements.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static int lockRefCount;

    /// <summary>
    /// Kernel32 pair that turns a pointer into an encoded value and back. The exit-list bounds are
    /// stored only in encoded form, so each read must go through DecodePointer and each write
    /// through EncodePointer.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Security.SecurityCritical]
    public extern unsafe static void* DecodePointer(void* Ptr);

    [System.Runtime.InteropServices.DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Security.SecurityCritical]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public extern unsafe static void* EncodePointer(void* Ptr);

    /// <summary>
    /// The declarations from here on bind native routines by calling convention. ThisCall passes
    /// the first pointer argument as the native object's this pointer, while Cdecl and StdCall pass
    /// all arguments on the stack. SetLastError makes the runtime save the native last-error value
    /// after each call.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void OrphanAll(std._Container_base0* container);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static std.locale.id* LocaleIdConstruct(std.locale.id* id, uint value);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void* @new(uint size);

    /// <summary>
    /// Each ...Construct declaration takes the storage for a native object as its ThisCall receiver
    /// and returns a pointer of the same type.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CAutomaticActivation* AutomaticActivationConstruct(NativeLib.CAutomaticActivation* self);

    /// <summary>
    /// The U1 return marshalling reads the native result as a single byte, so any non-zero byte
    /// becomes true. The other bool-returning entries below use the same rule.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal extern unsafe static bool ActionBasePerform(NativeLib.CActionBase* action);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void ActionBaseSetCustomAttributes(NativeLib.CActionBase* action, NativeLib.CCustomAttributes* attributes);

    /// <summary>
    /// Start of the native exception-support entries. They take and return only raw pointers and
    /// ints, so no managed object crosses into them.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static int __CxxQueryExceptionSize();

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static int __CxxDetectRethrow(void* exceptionPointers);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void _CxxThrowException(void* exceptionObject, _s__ThrowInfo* throwInfo);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void __CxxUnregisterExceptionObject(void* frameInfo, int rethrow);

    /// <summary>
    /// The single-argument delete receives native storage from CharAllocatorDeallocate,
    /// StringAllocatorDeallocate, ProductAllocatorDeallocate and both deleting destructors. The
    /// two-argument delete below is a different method with an empty body.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void delete(void* pointer);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static int __CxxExceptionFilter(void* exceptionPointers, void* type, int flags, void* copyFunction);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void NativeFree(void* pointer);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static int __CxxRegisterExceptionObject(void* exceptionPointers, void* frameInfo);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static Logger.ILoggerWrapper* GetLoggerWrapper();

    /// <summary>
    /// CharMove calls this only for a non-zero count. memmove allows the source and destination to
    /// overlap, and StringErase and StringReplace rely on that when they shift characters within
    /// one buffer.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void* memmove(void* destination, void* source, uint count);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void RaiseLengthError(sbyte* message);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void RaiseRangeError(sbyte* message);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void ExceptionDestroy(std.exception* exception);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static void ThrowBadAlloc();

    /// <summary>
    /// SystemDefaultErrorCondition only checks whether this returns null for an error value; it
    /// does not use the text.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* SysErrorMap(int errorValue);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* WinErrorMap(int errorValue);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CAutomaticRepair* AutomaticRepairConstruct(NativeLib.CAutomaticRepair* self);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CAutomaticReturn* AutomaticReturnConstruct(NativeLib.CAutomaticReturn* self);

    /// <summary>
    /// LicenseItemDeletingDestructor calls this before it decides whether to pass the item to
    /// delete.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void LicenseItemDestroy(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* LicenseItemGetFulfillmentId(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* LicenseItemGetEntitlementId(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* LicenseItemGetProductId(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* LicenseItemGetSuiteId(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* LicenseItemGetVersion(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* LicenseItemGetExpirationDate(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal extern unsafe static bool LicenseItemIsTrusted(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte** LicenseItemGetFeatureNames(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static int LicenseItemGetFeatureCount(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte** LicenseItemGetFeatureVersions(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static flxFulfillmentType LicenseItemGetFulfillmentType(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal extern unsafe static bool LicenseItemIsDisabled(NativeLib.CLicenseItem* item);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CCommLicSpcLibrary* CommLicSpcLibraryConstruct(NativeLib.CCommLicSpcLibrary* library);

    /// <summary>
    /// The items and count parameters point to caller storage, so the results come back through
    /// them. Both the bool argument and the bool result are marshalled as a single byte (U1).
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal extern unsafe static bool CommLicSpcGetLicenseItems(NativeLib.CCommLicSpcLibrary* library, NativeLib.CLicenseItem*** items, int* count, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)] bool all);

    /// <summary>
    /// The item comes back through the CLicenseItem** parameter, and the success flag is
    /// U1-marshalled.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal extern unsafe static bool CommLicSpcGetLicenseItem(NativeLib.CCommLicSpcLibrary* library, sbyte* id, NativeLib.CLicenseItem** item);

    /// <summary>
    /// Takes a std.bj, the same vector type that ProductVectorBegin, ProductVectorEnd and
    /// ProductVectorSize read as an array of 4-byte pointers.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal extern unsafe static bool CommLicSpcGetProducts(NativeLib.CCommLicSpcLibrary* library, std.bj* products);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal extern unsafe static bool CommLicSpcDeleteProduct(NativeLib.CCommLicSpcLibrary* library, sbyte* productId);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static int ProdLicSpcGetCount(NativeLib.CCommProdLicSpcLibrary* product, flxActCountType countType);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static sbyte* ProdLicSpcGetProductId(NativeLib.CCommProdLicSpcLibrary* product);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CCustomAttributes* CustomAttributesConstruct(NativeLib.CCustomAttributes* attributes, int* count);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void CustomAttributesSet(NativeLib.CCustomAttributes* attributes, sbyte** names, sbyte** values, int* count);

    /// <summary>
    /// The C runtime bounded copy: size is the capacity of destination in bytes, and a non-zero
    /// return means the copy failed.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static int strcpy_s(sbyte* destination, uint size, sbyte* source);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void* NewArray(uint size);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CLicenseInitMgr* CreateLicenseInitMgr(sbyte* name, sbyte* path);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static void DeleteLicenseInitMgr();

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CLicenseInitMgr* GetLicenseInitMgr();

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CTrialActivation* TrialActivationConstruct(NativeLib.CTrialActivation* self);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CEmergencyActivation* EmergencyActivationConstruct(NativeLib.CEmergencyActivation* self);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CManualRepair* ManualRepairConstruct(NativeLib.CManualRepair* self);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CManualReturn* ManualReturnConstruct(NativeLib.CManualReturn* self);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CManualActivation* ManualActivationConstruct(NativeLib.CManualActivation* self);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CShortCodeRepair* ShortCodeRepairConstruct(NativeLib.CShortCodeRepair* self, std.u* code);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CShortCodeReturn* ShortCodeReturnConstruct(NativeLib.CShortCodeReturn* self, std.u* code);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static NativeLib.CShortCodeActivation* ShortCodeActivationConstruct(NativeLib.CShortCodeActivation* self);

    /// <summary>
    /// There is no DllImport here, only MethodImplOptions.Unmanaged with PreserveSig, so the native
    /// body is bound through this module rather than a named DLL. __security_init_cookie below is
    /// declared the same way.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void* _getFiberPtrId();

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static void _amsg_exit(int code);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static void __security_init_cookie();

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static void Sleep(uint milliseconds);

    /// <summary>
    /// UninitializeDefaultDomain calls this only while na is set.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static void _cexit();

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern unsafe static int __FrameUnwindFilter(_EXCEPTION_POINTERS* exceptionPointers);

    [System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal extern static void terminate();

    /// <summary>
    /// Placement form. It returns _Where unchanged, ignores size and allocates nothing, so the
    /// caller keeps ownership of the storage.
    /// </summary>
    internal unsafe static void* @new(uint size, void* _Where)
    {
        void* _Ptr = _Where;
        return _Ptr;
    }
    internal unsafe static void delete(void* pointer, void* where)
    {
    }
    /// <summary>
    /// Counts the bytes before the first zero byte. For "abc" followed by a zero, _Next advances
    /// three times and the result is 3. _First must not be null because it is read at once.
    /// </summary>
    internal unsafe static uint CharLength(sbyte* _First)
    {
        sbyte* _Next;
        uint _Ans;
        // An empty string returns 0 at once and skips the loop.
        if (*_First == 0)
        {
            _Ans = 0;
        }
        else
        {
            _Next = _First;
            while ((*_Next) != 0)
            {
                _Next = _Next + 1;
            }
            // The pointer difference in bytes equals the character count because each sbyte is one
            // byte.
            _Ans = (uint)((nint)_Next - (nint)_First);
        }
        return _Ans;
    }
    /// <summary>
    /// Copies _Count bytes from _First2 to _First1 through memmove, so the ranges may overlap. It
    /// returns the destination.
    /// </summary>
    internal unsafe static sbyte* CharMove(sbyte* _First1, sbyte* _First2, uint _Count)
    {
        sbyte* result;
        // A zero count skips the native call but still returns the destination.
        if (_Count == 0)
        {
            result = _First1;
        }
        else
        {
            result = (sbyte*)memmove(_First1, _First2, _Count);
        }
        return result;
    }
    internal unsafe static void CharAssign(sbyte* _Left, sbyte* _Right)
    {
        *_Left = *_Right;
        return;
    }
    /// <summary>
    /// The body is empty, so the iterators built by VectorConstIteratorInit,
    /// StringConstIteratorInit and ProductConstIteratorInit record no link to their container.
    /// </summary>
    internal unsafe static void IteratorAdopt(std._Iterator_base0* _Left, void* parent)
    {
        return;
    }
    /// <summary>
    /// Two categories are equal only when they are the same object. The comparison is by address,
    /// not by content.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool CategoryEquals(std.error_category* _Left, std.error_category* _Right)
    {
        bool result;
        result = _Left == _Right;
        return result;
    }
    /// <summary>
    /// The error-code layout puts the int value at offset 0 and the category pointer at offset 4.
    /// ErrorCodeCategory and the error-condition helpers read the same layout.
    /// </summary>
    internal unsafe static int ErrorCodeValue(std.error_code* _Left)
    {
        int result;
        result = *(int*)_Left;
        return result;
    }
    internal unsafe static std.error_category* ErrorCodeCategory(std.error_code* _Left)
    {
        std.error_category* result;
        result = *(std.error_category**)((nint)_Left + 4);
        return result;
    }
    /// <summary>
    /// Writes the value at offset 0 and the category at offset 4, which is where
    /// ErrorConditionValue and ErrorConditionCategory read them. It returns _Left so calls can be
    /// chained.
    /// </summary>
    internal unsafe static std.error_condition* ErrorConditionInit(std.error_condition* _Left, int _Val, std.error_category* _Cat)
    {
        *(int*)_Left = _Val;
        *(int*)((nint)_Left + 4) = (int)_Cat;
        return _Left;
    }
    internal unsafe static int ErrorConditionValue(std.error_condition* _Left)
    {
        int result;
        result = *(int*)_Left;
        return result;
    }
    internal unsafe static std.error_category* ErrorConditionCategory(std.error_condition* _Left)
    {
        std.error_category* result;
        result = *(std.error_category**)((nint)_Left + 4);
        return result;
    }
    /// <summary>
    /// Both the category identity and the value must match, and the &amp;&amp; stops before the
    /// values are read when the categories differ. For example, value 2 in one category against
    /// value 2 in another gives false.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool ErrorConditionEquals(std.error_condition* _Left, std.error_condition* _Right)
    {
        bool result;
        result = CategoryEquals(ErrorConditionCategory(_Left), ErrorConditionCategory(_Right)) && (ErrorConditionValue(_Left) == ErrorConditionValue(_Right));
        return result;
    }
    /// <summary>
    /// Builds the condition in caller storage from _Errval and this same category object, then
    /// returns that storage.
    /// </summary>
    internal unsafe static std.error_condition* DefaultErrorCondition(std.error_category* _This, std.error_condition* condition, int _Errval)
    {
        std.error_condition* result;
        ErrorConditionInit(condition, _Errval, _This);
        result = condition;
        return result;
    }
    /// <summary>
    /// True only when _Code belongs to this exact category object and carries the value _Errval. A
    /// code holding 5 in another category does not match 5 here.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool CategoryEquivalent(std.error_category* _This, std.error_code* _Code, int _Errval)
    {
        bool result;
        result = CategoryEquals(_This, ErrorCodeCategory(_Code)) && (ErrorCodeValue(_Code) == _Errval);
        return result;
    }
    /// <summary>
    /// Passes the object on as a plain error_category to ns. IostreamCategoryInit and
    /// SystemCategoryInit both come down to this one call.
    /// </summary>
    internal unsafe static void GenericCategoryInit(std._Generic_error_category* _This)
    {
        ns((std.error_category*)_This);
    }
    internal unsafe static void IostreamCategoryInit(std._Iostream_error_category* _This)
    {
        GenericCategoryInit((std._Generic_error_category*)_This);
    }
    /// <summary>
    /// Chooses the category by whether SysErrorMap returns non-null for _Errval. A non-null result
    /// pairs the value with the category from ov(), and a null result pairs it with the one from
    /// ow(). The value is stored unchanged in both cases.
    /// </summary>
    internal unsafe static std.error_condition* SystemDefaultErrorCondition(std._System_error_category* _This, std.error_condition* condition, int _Errval)
    {
        std.error_condition* result;
        if (SysErrorMap(_Errval) != null)
        {
            ErrorConditionInit(condition, _Errval, ov());
        }
        else
        {
            ErrorConditionInit(condition, _Errval, ow());
        }
        result = condition;
        return result;
    }
    internal unsafe static void SystemCategoryInit(std._System_error_category* _This)
    {
        GenericCategoryInit((std._Generic_error_category*)_This);
    }
    /// <summary>
    /// Returns the address of the message text held inline at offset 4 of the native exception
    /// object, not a copy. The pointer stays valid only as long as that object does.
    /// </summary>
    internal unsafe static sbyte* ExceptionBaseMessage(NativeLib.CExceptionBase* _This)
    {
        sbyte* result;
        result = (sbyte*)((nint)_This + 4);
        return result;
    }
    /// <summary>
    /// Reads the reason enum at offset 2052, which is 2048 bytes after the start of the message
    /// text that ExceptionBaseMessage returns.
    /// </summary>
    internal unsafe static NativeLib.EExceptionReason ExceptionBaseReason(NativeLib.CExceptionBase* _This)
    {
        NativeLib.EExceptionReason result;
        result = *(NativeLib.EExceptionReason*)((nint)_This + 2052);
        return result;
    }
    /// <summary>
    /// Maps each native reason to the managed value of the same name, with one case per value. A
    /// value without a case, including a number outside the native enumeration, keeps the default
    /// eUnknownError. For example, eFileOpenError maps to EMExceptionReason.eFileOpenError, while
    /// an unlisted value comes back as eUnknownError.
    /// </summary>
    internal static MixedLib.EMExceptionReason ToManagedReason(NativeLib.EExceptionReason exp)
    {
        // This default stands in for a default branch, which the switch does not have.
        MixedLib.EMExceptionReason reason = MixedLib.EMExceptionReason.eUnknownError;
        switch (exp)
        {
            case NativeLib.EExceptionReason.eActivationServiceInstallFailed:
                reason = MixedLib.EMExceptionReason.eActivationServiceInstallFailed;
                break;
            case NativeLib.EExceptionReason.eActivationServiceUnInstallFailed:
                reason = MixedLib.EMExceptionReason.eActivationServiceUnInstallFailed;
                break;
            case NativeLib.EExceptionReason.eCommLibraryError:
                reason = MixedLib.EMExceptionReason.eCommLibraryError;
                break;
            case NativeLib.EExceptionReason.eActivationLibraryNotFound:
                reason = MixedLib.EMExceptionReason.eActivationLibraryNotFound;
                break;
            case NativeLib.EExceptionReason.eActivationLibraryNotLoaded:
                reason = MixedLib.EMExceptionReason.eActivationLibraryNotLoaded;
                break;
            case NativeLib.EExceptionReason.eInstalledProductNotSupportedOnPlatform:
                reason = MixedLib.EMExceptionReason.eInstalledProductNotSupportedOnPlatform;
                break;
            case NativeLib.EExceptionReason.eActivationLibraryInitializationFailed:
                reason = MixedLib.EMExceptionReason.eActivationLibraryInitializationFailed;
                break;
            case NativeLib.EExceptionReason.eUnableToAllocateResource:
                reason = MixedLib.EMExceptionReason.eUnableToAllocateResource;
                break;
            case NativeLib.EExceptionReason.eActivationServiceNotInstalled:
                reason = MixedLib.EMExceptionReason.eActivationServiceNotInstalled;
                break;
            case NativeLib.EExceptionReason.eNotEnoughRightsToTalkToLicenseService:
                reason = MixedLib.EMExceptionReason.eNotEnoughRightsToTalkToLicenseService;
                break;
            case NativeLib.EExceptionReason.eCommLibraryInitError:
                reason = MixedLib.EMExceptionReason.eCommLibraryInitError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleOpenError:
                reason = MixedLib.EMExceptionReason.eCommonHandleOpenError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleCloseError:
                reason = MixedLib.EMExceptionReason.eCommonHandleCloseError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleSetCommTypeError:
                reason = MixedLib.EMExceptionReason.eCommonHandleSetCommTypeError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleSetRemoteServerError:
                reason = MixedLib.EMExceptionReason.eCommonHandleSetRemoteServerError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleSetTimeoutError:
                reason = MixedLib.EMExceptionReason.eCommonHandleSetTimeoutError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleSetProxyDetailsError:
                reason = MixedLib.EMExceptionReason.eCommonHandleSetProxyDetailsError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleSetSSLDetailsError:
                reason = MixedLib.EMExceptionReason.eCommonHandleSetSSLDetailsError;
                break;
            case NativeLib.EExceptionReason.eCommonHandleSetStatusCallbackError:
                reason = MixedLib.EMExceptionReason.eCommonHandleSetStatusCallbackError;
                break;
            case NativeLib.EExceptionReason.eCommLicSpcLibraryError:
                reason = MixedLib.EMExceptionReason.eCommLicSpcLibraryError;
                break;
            case NativeLib.EExceptionReason.eCommLicSpcCreateError:
                reason = MixedLib.EMExceptionReason.eCommLicSpcCreateError;
                break;
            case NativeLib.EExceptionReason.eCommLicSpcPopulateFromTSError:
                reason = MixedLib.EMExceptionReason.eCommLicSpcPopulateFromTSError;
                break;
            case NativeLib.EExceptionReason.eCommLicSpcGetError:
                reason = MixedLib.EMExceptionReason.eCommLicSpcGetError;
                break;
            case NativeLib.EExceptionReason.eCommLicSpcPopulateAllFromTSError:
                reason = MixedLib.EMExceptionReason.eCommLicSpcPopulateAllFromTSError;
                break;
            case NativeLib.EExceptionReason.eFileStreamError:
                reason = MixedLib.EMExceptionReason.eFileStreamError;
                break;
            case NativeLib.EExceptionReason.eFileNotFoundError:
                reason = MixedLib.EMExceptionReason.eFileNotFoundError;
                break;
            case NativeLib.EExceptionReason.eFileOpenError:
                reason = MixedLib.EMExceptionReason.eFileOpenError;
                break;
            case NativeLib.EExceptionReason.eInvalidFileError:
                reason = MixedLib.EMExceptionReason.eInvalidFileError;
                break;
            case NativeLib.EExceptionReason.eLcInitializationError:
                reason = MixedLib.EMExceptionReason.eLcInitializationError;
                break;
            case NativeLib.EExceptionReason.eLcInitPropertyHandleCreateError:
                reason = MixedLib.EMExceptionReason.eLcInitPropertyHandleCreateError;
                break;
            case NativeLib.EExceptionReason.eLcInitPropertyHandleSetError:
                reason = MixedLib.EMExceptionReason.eLcInitPropertyHandleSetError;
                break;
            case NativeLib.EExceptionReason.eLcFlexInitError:
                reason = MixedLib.EMExceptionReason.eLcFlexInitError;
                break;
            case NativeLib.EExceptionReason.eLcFlexNewJobError:
                reason = MixedLib.EMExceptionReason.eLcFlexNewJobError;
                break;
            case NativeLib.EExceptionReason.eLcSetAttrError:
                reason = MixedLib.EMExceptionReason.eLcSetAttrError;
                break;
            case NativeLib.EExceptionReason.eLcCheckoutError:
                reason = MixedLib.EMExceptionReason.eLcCheckoutError;
                break;
            case NativeLib.EExceptionReason.eLicenseInitManagerError:
                reason = MixedLib.EMExceptionReason.eLicenseInitManagerError;
                break;
            case NativeLib.EExceptionReason.eLicenseInitManagerCreateError:
                reason = MixedLib.EMExceptionReason.eLicenseInitManagerCreateError;
                break;
            case NativeLib.EExceptionReason.eLicenseInitManagerDeleteError:
                reason = MixedLib.EMExceptionReason.eLicenseInitManagerDeleteError;
                break;
            case NativeLib.EExceptionReason.eActionBaseError:
                reason = MixedLib.EMExceptionReason.eActionBaseError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionCreateError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionCreateError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionCreateRequestError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionCreateRequestError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRequestAddActionError:
                reason = MixedLib.EMExceptionReason.eFlxActTranRequestAddActionError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRequestSetAttributeError:
                reason = MixedLib.EMExceptionReason.eFlxActTranRequestSetAttributeError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRequestGetActionCountError:
                reason = MixedLib.EMExceptionReason.eFlxActTranRequestGetActionCountError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranReqActionSetAttributeError:
                reason = MixedLib.EMExceptionReason.eFlxActTranReqActionSetAttributeError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranFRNotFoundError:
                reason = MixedLib.EMExceptionReason.eFlxActTranFRNotFoundError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranFRDisabledError:
                reason = MixedLib.EMExceptionReason.eFlxActTranFRDisabledError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranFRUnTrsutedError:
                reason = MixedLib.EMExceptionReason.eFlxActTranFRUnTrsutedError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranFRTrustedError:
                reason = MixedLib.EMExceptionReason.eFlxActTranFRTrustedError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionGetRequestError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionGetRequestError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionSetCommsAttributeError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionSetCommsAttributeError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionSendError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionSendError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseXMLHeaderError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseXMLHeaderError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseXMLMissingError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseXMLMissingError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseNotCompositeError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseNotCompositeError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseXMLVersionError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseXMLVersionError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseXMLOtherError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseXMLOtherError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseSignError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseSignError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseSignVersionError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseSignVersionError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseNoRequestError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseNoRequestError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseNoRequestPendingError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseNoRequestPendingError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseRequestUnTrustedError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseRequestUnTrustedError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseActionError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseActionError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseNotValidForThisMachineError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseNotValidForThisMachineError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseXMLNotValidError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseXMLNotValidError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionGetCommsAttributeError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionGetCommsAttributeError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseFromServerError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseFromServerError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranSendRequestToServerError:
                reason = MixedLib.EMExceptionReason.eFlxActTranSendRequestToServerError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranInitiaizeCommError:
                reason = MixedLib.EMExceptionReason.eFlxActTranInitiaizeCommError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranConnectToServerError:
                reason = MixedLib.EMExceptionReason.eFlxActTranConnectToServerError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionDeleteStoredRequestError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionDeleteStoredRequestError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionDestroyError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionDestroyError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRequestGetAttributeError:
                reason = MixedLib.EMExceptionReason.eFlxActTranRequestGetAttributeError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionGetStoredRequestCountError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionGetStoredRequestCountError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionLoadStoredRequestError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionLoadStoredRequestError;
                break;
            case NativeLib.EExceptionReason.eRecoverError:
                reason = MixedLib.EMExceptionReason.eRecoverError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRequestSaveError:
                reason = MixedLib.EMExceptionReason.eFlxActTranRequestSaveError;
                break;
            case NativeLib.EExceptionReason.eAutomaticActivationError:
                reason = MixedLib.EMExceptionReason.eAutomaticActivationError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRequestSetExistingFulfillmentDetails:
                reason = MixedLib.EMExceptionReason.eFlxActTranRequestSetExistingFulfillmentDetails;
                break;
            case NativeLib.EExceptionReason.eAutomaticRepairError:
                reason = MixedLib.EMExceptionReason.eAutomaticRepairError;
                break;
            case NativeLib.EExceptionReason.eManualActivationError:
                reason = MixedLib.EMExceptionReason.eManualActivationError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRequestGetXML:
                reason = MixedLib.EMExceptionReason.eFlxActTranRequestGetXML;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionGetResponseError:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionGetResponseError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseGetActionCountError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseGetActionCountError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranResponseGetActionError:
                reason = MixedLib.EMExceptionReason.eFlxActTranResponseGetActionError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActionGetResultError:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActionGetResultError;
                break;
            case NativeLib.EExceptionReason.eFlxActTransactionProcessResponse:
                reason = MixedLib.EMExceptionReason.eFlxActTransactionProcessResponse;
                break;
            case NativeLib.EExceptionReason.eManualRepair:
                reason = MixedLib.EMExceptionReason.eManualRepair;
                break;
            case NativeLib.EExceptionReason.eInvalidOperation:
                reason = MixedLib.EMExceptionReason.eInvalidOperation;
                break;
            // Listed explicitly, although falling through to the default would give the same
            // result.
            case NativeLib.EExceptionReason.eUnknownError:
                reason = MixedLib.EMExceptionReason.eUnknownError;
                break;
            case NativeLib.EExceptionReason.eActionDeniedByServer:
                reason = MixedLib.EMExceptionReason.eActionDeniedByServer;
                break;
            case NativeLib.EExceptionReason.eGenerateShortCodeError:
                reason = MixedLib.EMExceptionReason.eGenerateShortCodeError;
                break;
            case NativeLib.EExceptionReason.eResponseProcessShortCodeError:
                reason = MixedLib.EMExceptionReason.eResponseProcessShortCodeError;
                break;
            case NativeLib.EExceptionReason.ePendingShortCodeError:
                reason = MixedLib.EMExceptionReason.ePendingShortCodeError;
                break;
            case NativeLib.EExceptionReason.eLocalActivationError:
                reason = MixedLib.EMExceptionReason.eLocalActivationError;
                break;
            case NativeLib.EExceptionReason.eTrialActivationError:
                reason = MixedLib.EMExceptionReason.eTrialActivationError;
                break;
            case NativeLib.EExceptionReason.eEmergencyActivationError:
                reason = MixedLib.EMExceptionReason.eEmergencyActivationError;
                break;
            case NativeLib.EExceptionReason.eAddedASRError:
                reason = MixedLib.EMExceptionReason.eAddedASRError;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActionActivateDeny:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActionActivateDeny;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActionReturnDeny:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActionReturnDeny;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActionRepairDeny:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActionRepairDeny;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActErrFRExists:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActErrFRExists;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActErrNa:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActErrNa;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActErrSkip:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActErrSkip;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActErrConfig:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActErrConfig;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActErr3STS:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActErr3STS;
                break;
            case NativeLib.EExceptionReason.eFlxActTranRspActErrNoFR:
                reason = MixedLib.EMExceptionReason.eFlxActTranRspActErrNoFR;
                break;
            // Last mapped value. A native reason added after it needs its own case here, or it
            // will reach managed code as eUnknownError.
            case NativeLib.EExceptionReason.eFlxActCommonLicSpcProductDeleteErr:
                reason = MixedLib.EMExceptionReason.eFlxActCommonLicSpcProductDeleteErr;
                break;
        }
        return reason;
    }
    /// <summary>
    /// Calls pm with true and 0 on the object. StringDeletingDestructor runs this before deciding
    /// whether to delete the object's own storage.
    /// </summary>
    internal unsafe static void StringDestroy(std.u* _Left)
    {
        pm(_Left, true, 0);
        return;
    }
    /// <summary>
    /// Returns the same pointer StringConstPtr gives: either the object's inline bytes or the
    /// pointer stored at offset 0, chosen by the int at offset 20.
    /// </summary>
    internal unsafe static sbyte* StringCStr(std.u* _Left)
    {
        sbyte* result;
        result = StringConstPtr((std.ab*)_Left);
        return result;
    }
    /// <summary>
    /// Indexes by raw arithmetic. The element array starts at the pointer stored at offset 0 and
    /// each element is 24 bytes, so _Pos 2 gives begin + 48. _Pos is not checked against
    /// VectorSize, so the caller must keep it below the size.
    /// </summary>
    internal unsafe static std.u* StringVectorAt(std.v* _Left, uint _Pos)
    {
        std.u* result;
        result = (std.u*)(*(byte**)_Left + (_Pos * 24));
        return result;
    }
    /// <summary>
    /// Empties the vector. OrphanAll runs on the container, pt gets the begin and end element
    /// pointers, and end is then set equal to begin so that VectorSize becomes 0. The limit at
    /// offset 8 is left as it was.
    /// </summary>
    internal unsafe static void StringVectorClear(std.v* _Left)
    {
        OrphanAll((std._Container_base0*)_Left);
        pt(_Left, *(std.u**)_Left, *(std.u**)((nint)_Left + 4));
        *(int*)((nint)_Left + 4) = *(int*)_Left;
    }
    /// <summary>
    /// Whole-string copy: it starts at offset 0 and passes ey as the count. The four-argument
    /// overload then clamps the count to what _Right holds.
    /// </summary>
    internal unsafe static std.u* StringAssign(std.u* _Left, std.u* _Right)
    {
        std.u* result;
        result = StringAssign(_Left, _Right, 0, ey);
        return result;
    }
    /// <summary>
    /// Measures the zero-terminated _Ptr with CharLength and hands the pointer and the length to
    /// pk, so _Ptr must not be null.
    /// </summary>
    internal unsafe static std.u* StringAssign(std.u* _Left, sbyte* _Ptr)
    {
        std.u* result;
        result = pk(_Left, _Ptr, CharLength(_Ptr));
        return result;
    }
    /// <summary>
    /// The length is an int at offset 16. StringLength and the erase and replace code read this
    /// same field directly.
    /// </summary>
    internal unsafe static uint StringSize(std.u* _Left)
    {
        uint result;
        result = (uint)(*(int*)((nint)_Left + 16));
        return result;
    }
    /// <summary>
    /// Writes nothing and returns the address it was given.
    /// </summary>
    internal unsafe static std.w* CharAllocatorInit(std.w* allocator)
    {
        return allocator;
    }
    /// <summary>
    /// Ignores the allocator and zeroes the length and the offset-20 field through StringBaseInit.
    /// </summary>
    internal unsafe static std.x* StringValInit(std.x* _This, std.w* allocator)
    {
        StringBaseInit((std.ab*)_This);
        return _This;
    }
    /// <summary>
    /// The body is empty, so no storage is released here.
    /// </summary>
    internal unsafe static void StringValFree(std.x* value, std.y* allocator)
    {
    }
    /// <summary>
    /// Ignores _Al, initialises the caller-supplied allocator slot and returns that slot.
    /// </summary>
    internal unsafe static std.y* StringValGetAllocator(std.x* _Al, std.y* allocator)
    {
        std.y* result;
        CharAllocInit(allocator);
        result = allocator;
        return result;
    }
    /// <summary>
    /// Decides where the characters live. When the int at offset 20 is 16 or more, they sit behind
    /// the pointer stored at offset 0; otherwise they sit inside the object itself, starting at
    /// offset 0. A value of 15 there returns _This, and a value of 31 returns the stored pointer.
    /// </summary>
    internal unsafe static sbyte* StringConstPtr(std.ab* _This)
    {
        sbyte* result;
        if (16 <= *(uint*)((nint)_This + 20))
        {
            result = PassPointer(*(sbyte**)_This);
        }
        else
        {
            result = (sbyte*)_This;
        }
        return result;
    }
    internal unsafe static std.ac* StringAllocatorInit(std.ac* allocator)
    {
        return allocator;
    }
    /// <summary>
    /// Clears the three vector pointer fields through VectorBaseInit. The allocator argument is not
    /// used.
    /// </summary>
    internal unsafe static std.ad* VectorValInit(std.ad* _This, std.ac* allocator)
    {
        VectorBaseInit((std.ai*)_This);
        return _This;
    }
    /// <summary>
    /// Copies up to _Count characters of _Right, starting at _Roff, into _Left. A start past the
    /// end of _Right goes to px. Otherwise the copy length is the smaller of _Count and what
    /// remains: _Right of length 5 with _Roff 1 and _Count 3 copies 3 characters.
    /// </summary>
    internal unsafe static std.u* StringAssign(std.u* _Left, std.u* _Right, uint _Roff, uint _Count)
    {
        uint _Num;
        std.u* result;
        if (StringSize(_Right) < _Roff)
        {
            px(_Left);
        }
        // Clamp step: with length 5 and _Roff 1, _Num starts at 4 and drops to _Count when _Count
        // is smaller.
        _Num = StringSize(_Right) - _Roff;
        if (_Count < _Num)
        {
            _Num = _Count;
        }
        // Self-assignment keeps the wanted range by trimming in place. First everything from _Roff
        // + _Num onward is cut, then the first _Roff characters are erased. For example, "abcdef"
        // with _Roff 1 and _Num 3 becomes "bcd".
        if (_Left == _Right)
        {
            StringErase(_Left, _Roff + _Num);
            StringErase(_Left, 0, _Roff);
        }
        else if (StringGrow(_Left, _Num, false))
        {
            // StringGrow returns false for a zero length, so an empty source skips the copy.
            // Otherwise nl copies _Num characters into _Left's current buffer and pw records the
            // new length.
            nl(StringPtr((std.ab*)_Left), StringConstPtr((std.ab*)_Right) + _Roff, _Num);
            pw(_Left, _Num);
        }
        result = _Left;
        return result;
    }
    internal unsafe static std.y* CharAllocInit(std.y* _This)
    {
        CharAllocatorInit((std.w*)_This);
        return _This;
    }
    internal unsafe static void CharAllocDeallocate(std.y* _This, sbyte* _Ptr, uint _Count)
    {
        CharAllocatorDeallocate((std.w*)_This, _Ptr, _Count);
        return;
    }
    /// <summary>
    /// Zeroes the length at offset 16 and the int at offset 20. With the latter below 16, StringPtr
    /// and StringConstPtr then treat the object's own bytes as the character buffer.
    /// </summary>
    internal unsafe static std.ab* StringBaseInit(std.ab* _This)
    {
        *(int*)((nint)_This + 16) = 0;
        *(int*)((nint)_This + 20) = 0;
        return _This;
    }
    /// <summary>
    /// Builds an iterator at the element pointer stored at offset 0; VectorEnd does the same with
    /// the pointer at offset 4. Both pass the vector as the parent, which IteratorAdopt ignores.
    /// </summary>
    internal unsafe static std.ae* VectorBegin(std.v* _Pvector, std.ae* iterator)
    {
        std.ae* result;
        VectorIteratorInit(iterator, *(std.u**)_Pvector, (std._Container_base0*)_Pvector);
        result = iterator;
        return result;
    }
    internal unsafe static std.ae* VectorEnd(std.v* _Left, std.ae* iterator)
    {
        std.ae* result;
        VectorIteratorInit(iterator, *(std.u**)((nint)_Left + 4), (std._Container_base0*)_Left);
        result = iterator;
        return result;
    }
    /// <summary>
    /// Gets the element count from the byte distance between end (offset 4) and begin (offset 0),
    /// divided by the 24-byte element size. Pointers 72 bytes apart give 3.
    /// </summary>
    internal unsafe static uint VectorSize(std.v* _Left)
    {
        uint result;
        result = (uint)((*(int*)((nint)_Left + 4) - *(int*)_Left) / 24);
        return result;
    }
    /// <summary>
    /// Grows only when the free slots after end are fewer than _Count. If qr minus the current size
    /// is below _Count, qu is called first. Then qt receives the capacity that VectorGrowTo
    /// suggests for size + _Count elements.
    /// </summary>
    internal unsafe static void VectorReserve(std.v* _This, uint _Count)
    {
        if (VectorUnusedCapacity(_This) < _Count)
        {
            if ((qr(_This) - VectorSize(_This)) < _Count)
            {
                qu(_This);
            }
            qt(_This, VectorGrowTo(_This, VectorSize(_This) + _Count));
        }
        return;
    }
    internal unsafe static std.af* VectorGetAllocator(std.ad* _This, std.af* allocator)
    {
        std.af* result;
        StringAllocInit(allocator);
        result = allocator;
        return result;
    }
    /// <summary>
    /// Starts a vector empty: begin is null and end and limit are zero, so VectorSize,
    /// VectorCapacity and VectorUnusedCapacity all give 0.
    /// </summary>
    internal unsafe static std.ai* VectorBaseInit(std.ai* _This)
    {
        *(void**)_This = null;
        *(int*)((nint)_This + 4) = 0;
        *(int*)((nint)_This + 8) = 0;
        return _This;
    }
    /// <summary>
    /// Truncates to _Off characters. An _Off past the current length goes to px first, and an _Off
    /// equal to the length leaves the text as it was.
    /// </summary>
    internal unsafe static std.u* StringErase(std.u* _This, uint _Off)
    {
        if ((uint)(*(int*)((nint)_This + 16)) < _Off)
        {
            px(_This);
        }
        pw(_This, _Off);
        return _This;
    }
    /// <summary>
    /// Removes up to _Count characters starting at _Off. If the removal reaches the end, it just
    /// truncates to _Off; otherwise the tail is shifted left over the gap.
    /// </summary>
    internal unsafe static std.u* StringErase(std.u* _This, uint _Off, uint _Count)
    {
        sbyte* _Ptr;
        uint _Newsize;
        std.u* result;
        if ((uint)(*(int*)((nint)_This + 16)) < _Off)
        {
            px(_This);
        }
        if (((uint)(*(int*)((nint)_This + 16)) - _Off) <= _Count)
        {
            pw(_This, _Off);
        }
        else if (0 < _Count)
        {
            // Example: with length 10, _Off 2 and _Count 3, the characters from index 5 move to
            // index 2. That moves 10 - 3 - 2 = 5 characters, and the new length is 7. CharMove
            // uses memmove, so the overlapping ranges are allowed.
            _Ptr = StringPtr((std.ab*)_This) + _Off;
            _Newsize = (uint)(*(int*)((nint)_This + 16)) - _Count;
            CharMove(_Ptr, _Ptr + _Count, _Newsize - _Off);
            pw(_This, _Newsize);
        }
        result = _This;
        return result;
    }
    /// <summary>
    /// Makes room for _Newsize characters without copying any content in. qn runs when rc is below
    /// the request, and rd is called when the offset-20 field is below it. With _Trim set, a
    /// request under 16 calls pm with the smaller of the current length and _Newsize. A zero
    /// request with enough room just sets the length to 0.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool StringGrow(std.u* _This, uint _Newsize, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)] bool _Trim)
    {
        uint _Size;
        bool result;
        if (rc(_This) < _Newsize)
        {
            qn(_This);
        }
        if ((uint)(*(int*)((nint)_This + 20)) < _Newsize)
        {
            rd(_This, _Newsize, (uint)(*(int*)((nint)_This + 16)));
        }
        else if (_Trim && _Newsize < 16)
        {
            _Size = ((uint)(*(int*)((nint)_This + 16)) <= _Newsize) ? (uint)(*(int*)((nint)_This + 16)) : _Newsize;
            pm(_This, true, _Size);
        }
        else if (_Newsize == 0)
        {
            pw(_This, 0);
        }
        // The result says whether there is anything to copy: it is true for any _Newsize above 0,
        // which lets callers skip copying for an empty request.
        result = 0 < _Newsize;
        return result;
    }
    /// <summary>
    /// True only for a non-null _Ptr in [start, start + length) of the current buffer. With length
    /// 4, a pointer at start + 4 is outside.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool StringInside(std.u* _This, sbyte* _Ptr)
    {
        bool result;
        if ((_Ptr == null) || (_Ptr < StringPtr((std.ab*)_This)) || ((StringPtr((std.ab*)_This) + *(int*)((nint)_This + 16)) <= _Ptr))
        {
            result = false;
        }
        else
        {
            result = true;
        }
        return result;
    }
    /// <summary>
    /// Copy form of the allocator initialiser. It copies nothing and returns allocator; SpecialName
    /// marks it as a special member.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal unsafe static std.w* CharAllocatorInit(std.w* allocator, std.w* other)
    {
        return allocator;
    }
    /// <summary>
    /// Ignores the count and passes _Ptr to delete.
    /// </summary>
    internal unsafe static void CharAllocatorDeallocate(std.w* _Al, sbyte* _Ptr, uint count)
    {
        delete(_Ptr);
        return;
    }
    /// <summary>
    /// Writable twin of StringConstPtr, making the same choice from the offset-20 field. Callers
    /// that write through the result must first make room, for example with StringGrow.
    /// </summary>
    internal unsafe static sbyte* StringPtr(std.ab* _This)
    {
        sbyte* result;
        if (16 <= *(uint*)((nint)_This + 20))
        {
            result = PassPointer(*(sbyte**)_This);
        }
        else
        {
            result = (sbyte*)_This;
        }
        return result;
    }
    /// <summary>
    /// Free slots between end (offset 4) and limit (offset 8), counted in 24-byte elements.
    /// </summary>
    internal unsafe static uint VectorUnusedCapacity(std.v* _This)
    {
        uint result;
        result = (uint)((*(int*)((nint)_This + 8) - *(int*)((nint)_This + 4)) / 24);
        return result;
    }
    /// <summary>
    /// Suggests a new capacity. It is one and a half times the current capacity when qr leaves room
    /// for that, otherwise 0, and never less than _Count. Capacity 10 with _Count 12 and a large qr
    /// gives 15. Capacity 0 gives 0, so _Count itself is used.
    /// </summary>
    internal unsafe static uint VectorGrowTo(std.v* _Left, uint _Count)
    {
        uint _Masize = VectorCapacity(_Left);
        uint _Newsize = ((qr(_Left) - (_Masize / 2)) >= _Masize) ? (_Masize + (_Masize / 2)) : 0;
        if (_Newsize < _Count)
        {
            _Newsize = _Count;
        }
        return _Newsize;
    }
    internal unsafe static std.af* StringAllocInit(std.af* _This)
    {
        StringAllocatorInit((std.ac*)_This);
        return _This;
    }
    internal unsafe static void StringAllocDeallocate(std.af* _Al, std.u* _Ptr, uint _Count)
    {
        StringAllocatorDeallocate((std.ac*)_Al, _Ptr, _Count);
        return;
    }
    internal unsafe static std.ae* VectorIteratorInit(std.ae* _This, std.u* _Parg, std._Container_base0* _Pvector)
    {
        VectorConstIteratorInit((std.p*)_This, _Parg, _Pvector);
        return _This;
    }
    /// <summary>
    /// Moves by _Off elements, which is _Off * 24 bytes, through VectorConstIteratorAdvance. There
    /// is no range check.
    /// </summary>
    internal unsafe static std.ae* VectorIteratorAdvance(std.ae* _This, int _Off)
    {
        std.ae* result;
        VectorConstIteratorAdvance((std.p*)_This, _Off);
        result = _This;
        return result;
    }
    /// <summary>
    /// Compares only the stored element pointers. VectorIteratorCompat has an empty body, so
    /// iterators from different vectors are not rejected.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool VectorConstIteratorEquals(std.p* _Left, std.p* _Right)
    {
        bool result;
        VectorIteratorCompat(_Left, _Right);
        result = *(sbyte**)_Left == *(sbyte**)_Right;
        return result;
    }
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool VectorConstIteratorNotEquals(std.p* _Left, std.p* _Right)
    {
        bool result;
        result = !VectorConstIteratorEquals(_Left, _Right);
        return result;
    }
    /// <summary>
    /// Builds an iterator at start + length, one past the last character, taken from the current
    /// buffer.
    /// </summary>
    internal unsafe static std.s* StringEnd(std.u* _Pstr, std.s* iterator)
    {
        std.s* result;
        StringIteratorInit(iterator, StringPtr((std.ab*)_Pstr) + (*(int*)((nint)_Pstr + 16)), (std._Container_base0*)_Pstr);
        result = iterator;
        return result;
    }
    /// <summary>
    /// Total slots from begin (offset 0) to limit (offset 8), counted in 24-byte elements. 240
    /// bytes gives 10.
    /// </summary>
    internal unsafe static uint VectorCapacity(std.v* _This)
    {
        uint result;
        result = (uint)((*(int*)((nint)_This + 8) - *(int*)_This) / 24);
        return result;
    }
    internal unsafe static void StringAllocatorDeallocate(std.ac* allocator, std.u* _Ptr, uint count)
    {
        delete(_Ptr);
        return;
    }
    internal unsafe static std.u* StringAllocAllocate(std.af* _Al, uint _Count)
    {
        std.u* result;
        result = StringAllocatorAllocate((std.ac*)_Al, _Count);
        return result;
    }
    internal unsafe static uint StringAllocMaxSize(std.af* _Al)
    {
        uint result;
        result = StringAllocatorMaxSize((std.ac*)_Al);
        return result;
    }
    /// <summary>
    /// Stores the element pointer in the first field of the iterator; IteratorAdopt records nothing
    /// else.
    /// </summary>
    internal unsafe static std.p* VectorConstIteratorInit(std.p* _This, std.u* _Parg, std._Container_base0* _Pvector)
    {
        *(std.u**)_This = _Parg;
        IteratorAdopt((std._Iterator_base0*)_This, _Pvector);
        return _This;
    }
    /// <summary>
    /// _Off may be negative to step backward. -1 moves the pointer back 24 bytes.
    /// </summary>
    internal unsafe static std.p* VectorConstIteratorAdvance(std.p* _This, int _Off)
    {
        std.p* result;
        *(sbyte**)_This = *(sbyte**)_This + (_Off * 24);
        result = _This;
        return result;
    }
    internal unsafe static void VectorIteratorCompat(std.p* _Left, std.p* _Right)
    {
    }
    internal unsafe static std.s* StringBegin(std.u* _Pstr, std.s* iterator)
    {
        std.s* result;
        StringIteratorInit(iterator, StringPtr((std.ab*)_Pstr), (std._Container_base0*)_Pstr);
        result = iterator;
        return result;
    }
    internal unsafe static sbyte* CharAllocAllocate(std.y* _This, uint _Count)
    {
        sbyte* result;
        result = CharAllocatorAllocate((std.w*)_This, _Count);
        return result;
    }
    internal unsafe static uint CharAllocMaxSize(std.y* _This)
    {
        uint result;
        result = CharAllocatorMaxSize((std.w*)_This);
        return result;
    }
    /// <summary>
    /// Ignores the allocator object and gets raw storage for _Count 24-byte elements from
    /// AllocateStrings. The elements are not initialised.
    /// </summary>
    internal unsafe static std.u* StringAllocatorAllocate(std.ac* allocator, uint _Count)
    {
        std.u* result;
        result = AllocateStrings(_Count, null);
        return result;
    }
    internal unsafe static uint StringAllocatorMaxSize(std.ac* _Al)
    {
        uint result;
        result = StringAllocatorLimit(_Al);
        return result;
    }
    internal unsafe static std.s* StringIteratorInit(std.s* _This, sbyte* _Parg, std._Container_base0* _Pstring)
    {
        StringConstIteratorInit((std.q*)_This, _Parg, _Pstring);
        return _This;
    }
    internal unsafe static sbyte* CharAllocatorAllocate(std.w* allocator, uint _Count)
    {
        sbyte* result;
        result = AllocateChars(_Count, null);
        return result;
    }
    internal unsafe static uint CharAllocatorMaxSize(std.w* _Al)
    {
        uint result;
        result = CharAllocatorLimit(_Al);
        return result;
    }
    /// <summary>
    /// 178956970 is the largest count for which 24 * count, which is 4294967280, still fits in a
    /// uint. AllocateStrings checks the same bound before it multiplies.
    /// </summary>
    internal unsafe static uint StringAllocatorLimit(std.ac* allocator)
    {
        uint result;
        result = 178956970;
        return result;
    }
    /// <summary>
    /// Unlike the vector form, this adopts the parent before it stores the pointer. IteratorAdopt
    /// is empty, so the order makes no difference.
    /// </summary>
    internal unsafe static std.q* StringConstIteratorInit(std.q* _This, sbyte* _Parg, std._Container_base0* _Pstring)
    {
        IteratorAdopt((std._Iterator_base0*)_This, _Pstring);
        *(sbyte**)_This = _Parg;
        return _This;
    }
    /// <summary>
    /// Distance in characters between two iterators, left minus right, taken as a byte difference.
    /// End minus begin of a 7-character string gives 7.
    /// </summary>
    internal unsafe static int StringIteratorDifference(std.q* _Pright, std.q* _Right)
    {
        int result;
        StringIteratorCompat(_Pright, _Right);
        result = (int)((nint)(*(sbyte**)_Pright) - (nint)(*(sbyte**)_Right));
        return result;
    }
    /// <summary>
    /// Equals uint.MaxValue, the limit for character storage, since each character is one byte.
    /// </summary>
    internal unsafe static uint CharAllocatorLimit(std.w* allocator)
    {
        uint result;
        result = 4294967295;
        return result;
    }
    internal unsafe static void StringIteratorCompat(std.q* _Left, std.q* _Right)
    {
    }
    /// <summary>
    /// Returns its argument unchanged; ForwardCharPointer, MoveString and PassPointer work the same
    /// way.
    /// </summary>
    internal unsafe static std.u* ForwardString(std.u* _Arg)
    {
        std.u* result;
        result = _Arg;
        return result;
    }
    /// <summary>
    /// Negates what ss returns for the two allocators.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool CharAllocNotEquals(std.y* _Left, std.y* _Right)
    {
        bool result;
        result = !ss(_Left, _Right);
        return result;
    }
    /// <summary>
    /// Forwards to CharAllocatorConstruct, which hands the slot and the value pointer to tc.
    /// </summary>
    internal unsafe static void CharAllocConstruct(std.y* _This, sbyte** _Ptr, sbyte** _V0)
    {
        CharAllocatorConstruct((std.w*)_This, _Ptr, ForwardCharPointer(_V0));
        return;
    }
    internal unsafe static void CharAllocDestroy(std.y* _This, sbyte** _Ptr)
    {
        CharAllocatorDestroy((std.w*)_This, _Ptr);
        return;
    }
    internal unsafe static sbyte* PassPointer(sbyte* _Val)
    {
        sbyte* result;
        result = _Val;
        return result;
    }
    /// <summary>
    /// Fills _Count slots from _First through sz. The null value-type pointer and the default tag
    /// passed along are there only to select the overload.
    /// </summary>
    internal unsafe static void UninitializedDefaultFill(std.u* _First, uint _Count, std.af* _Al)
    {
        std._Nonscalar_ptr_iterator_tag category;
        category = StringPointerCategory(_First, _First);
        sz(_First, _Count, _Al, StringValueType(_First), category);
        return;
    }
    /// <summary>
    /// Destroys each 24-byte element in [_First, _Last) through the four-argument overload. The tag
    /// is a default value used only to choose the overload.
    /// </summary>
    internal unsafe static void DestroyStringRange(std.u* _First, std.u* _Last, std.af* _Al)
    {
        std._Nonscalar_ptr_iterator_tag category;
        category = StringPointerCategory(_First, _Last);
        DestroyStringRange(_First, _Last, _Al, category);
        return;
    }
    internal unsafe static std.u* MoveStrings(std.u* _First, std.u* _Last, std.u* _Dest)
    {
        std.u* result;
        std._Nonscalar_ptr_iterator_tag category;
        category = StringPointerCategory(_First, _Dest);
        result = MoveStrings(_First, _Last, _Dest, category);
        return result;
    }
    internal unsafe static std.u* AllocateStrings(uint _Count, std.u* type)
    {
        void* _Ptr = null;
        if (_Count != 0)
        {
            if ((178956970 < _Count) || ((_Ptr = @new(24 * _Count)) == null))
            {
                ThrowBadAlloc();
            }
        }
        return (std.u*)_Ptr;
    }
    internal unsafe static sbyte* AllocateChars(uint _Count, sbyte* type)
    {
        void* _Ptr = null;
        if (_Count != 0)
        {
            if ((4294967295 < _Count) || ((_Ptr = @new(_Count)) == null))
            {
                ThrowBadAlloc();
            }
        }
        return (sbyte*)_Ptr;
    }
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool CharAllocatorEquals(std.w* left, std.w* right)
    {
        bool result;
        result = true;
        return result;
    }
    internal unsafe static sbyte** ForwardCharPointer(sbyte** _Arg)
    {
        sbyte** result;
        result = _Arg;
        return result;
    }
    internal unsafe static void CharAllocatorConstruct(std.w* _Al, sbyte** _Ptr, sbyte** _V0)
    {
        tc(_Al, _Ptr, ForwardCharPointer(_V0));
        return;
    }
    /// <summary>
    /// Ends at CharPointerDestroy, whose body is empty, because a raw char pointer has nothing to
    /// tear down.
    /// </summary>
    internal unsafe static void CharAllocatorDestroy(std.w* _Al, sbyte** _Ptr)
    {
        CharPointerDestroy(_Al, _Ptr);
        return;
    }
    /// <summary>
    /// Returns null. Only its type matters, as a marker that selects the overload in
    /// UninitializedDefaultFill and UninitializedMoveStrings.
    /// </summary>
    internal unsafe static std.u* StringValueType(std.u* pointer)
    {
        std.u* result;
        result = null;
        return result;
    }
    /// <summary>
    /// Returns a default tag whatever the pointers are. The tag selects the element-by-element
    /// overloads of DestroyStringRange and MoveStrings.
    /// </summary>
    internal unsafe static std._Nonscalar_ptr_iterator_tag StringPointerCategory(std.u* first, std.u* second)
    {
        std._Nonscalar_ptr_iterator_tag category = default;
        return category;
    }
    /// <summary>
    /// Destroys elements one at a time from _First up to, but not including, _Last; an empty range
    /// does nothing. Each element goes through StringDeletingDestructor with flags 0, so the slots
    /// themselves are not deleted.
    /// </summary>
    internal unsafe static void DestroyStringRange(std.u* _First, std.u* _Last, std.af* _Al, std._Nonscalar_ptr_iterator_tag category)
    {
        while (_First != _Last)
        {
            StringAllocDestroyAt(_Al, _First);
            _First = _First + 1;
        }
        return;
    }
    /// <summary>
    /// Walks [_First, _Last), calling aba for each destination slot with the matching source
    /// element. It returns the position after the last slot written: three sources starting at
    /// _Dest return _Dest + 3.
    /// </summary>
    internal unsafe static std.u* MoveStrings(std.u* _First, std.u* _Last, std.u* _Dest, std._Nonscalar_ptr_iterator_tag category)
    {
        std.u* result;
        while (_First != _Last)
        {
            aba(_Dest, MoveString(_First));
            _Dest = _Dest + 1;
            _First = _First + 1;
        }
        result = _Dest;
        return result;
    }
    /// <summary>
    /// Hands the range, the destination and the allocator to tg together with the marker values,
    /// and returns what tg returns.
    /// </summary>
    internal unsafe static std.u* UninitializedMoveStrings(std.u* _First, std.u* _Last, std.u* _Dest, std.af* _Al)
    {
        std.u* result;
        std._Nonscalar_ptr_iterator_tag category;
        category = StringPointerCategory(_First, _Dest);
        result = tg(_First, _Last, _Dest, _Al, StringValueType(_First), category);
        return result;
    }
    internal unsafe static void StringAllocDestroy(std.af* _Al, std.u* _Ptr)
    {
        StringAllocatorDestroy((std.ac*)_Al, _Ptr);
        return;
    }
    internal unsafe static void CharPointerDestroy(std.w* allocator, sbyte** pointer)
    {
        return;
    }
    internal unsafe static void StringAllocDestroyAt(std.af* _Al, std.u* _Ptr)
    {
        StringAllocatorDestroyAt((std.ac*)_Al, _Ptr);
        return;
    }
    internal unsafe static std.u* MoveString(std.u* _Arg)
    {
        std.u* result;
        result = _Arg;
        return result;
    }
    internal unsafe static void StringAllocatorDestroy(std.ac* _Al, std.u* _Ptr)
    {
        tk(_Al, _Ptr);
        return;
    }
    /// <summary>
    /// Equal when both iterators hold the same character address. StringIteratorCompat is empty, so
    /// iterators from different strings are not detected.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool StringIteratorEquals(std.q* _Pright, std.q* _Right)
    {
        bool result;
        StringIteratorCompat(_Pright, _Right);
        result = *(sbyte**)_Pright == *(sbyte**)_Right;
        return result;
    }
    internal unsafe static sbyte* StringIteratorPointer(std.s* _Pstr)
    {
        sbyte* result;
        result = StringConstIteratorPointer((std.q*)_Pstr);
        return result;
    }
    /// <summary>
    /// Replaces _N0 characters at _Off in _This with up to _Count characters of _Right starting at
    /// _Roff. An offset past either length goes to px. _N0 and _Count are clamped to what is
    /// available, and qn runs when the resulting length would overflow a uint.
    /// </summary>
    internal unsafe static std.u* StringReplace(std.u* _This, uint _Off, uint _N0, std.u* _Right, uint _Roff, uint _Count)
    {
        uint _Num;
        uint _Newsize;
        std.u* result;
        if (((uint)(*(int*)((nint)_This + 16)) < _Off) || (StringSize(_Right) < _Roff))
        {
            px(_This);
        }
        if (((uint)(*(int*)((nint)_This + 16)) - _Off) < _N0)
        {
            _N0 = (uint)(*(int*)((nint)_This + 16)) - _Off;
        }
        _Num = StringSize(_Right) - _Roff;
        if (_Num < _Count)
        {
            _Count = _Num;
        }
        if ((4294967295 - _Count) <= ((uint)(*(int*)((nint)_This + 16)) - _N0))
        {
            qn(_This);
        }
        // _Num is now the length of the tail after the replaced section, and _Newsize is the final
        // length. Length 6 with _Off 1, _N0 2 and _Count 3 gives a tail of 3 and a new length of
        // 7.
        _Num = ((uint)(*(int*)((nint)_This + 16)) - _N0) - _Off;
        _Newsize = ((uint)(*(int*)((nint)_This + 16)) + _Count) - _N0;
        // Only growth needs StringGrow; a replace that shrinks or keeps the size works in the
        // current buffer.
        if ((uint)(*(int*)((nint)_This + 16)) < _Newsize)
        {
            StringGrow(_This, _Newsize, false);
        }
        // Different source: the tail moves first to open or close the gap, then the source text is
        // copied into it. With "abcdef", _Off 1, _N0 2 and source "XYZ", "def" moves to index 4
        // and the result is "aXYZdef".
        if (_This != _Right)
        {
            CharMove(StringPtr((std.ab*)_This) + _Off + _Count, StringPtr((std.ab*)_This) + _Off + _N0, _Num);
            nl(StringPtr((std.ab*)_This) + _Off, (StringConstPtr((std.ab*)_Right) + _Roff), _Count);
        }
        else if (_Count <= _N0)
        {
            // Same string, with a replacement no longer than the hole. The source is copied into
            // place before the tail moves left, because the tail move could overwrite the source.
            CharMove(StringPtr((std.ab*)_This) + _Off, StringPtr((std.ab*)_This) + _Roff, _Count);
            CharMove(StringPtr((std.ab*)_This) + _Off + _Count, StringPtr((std.ab*)_This) + _Off + _N0, _Num);
        }
        else if (_Roff <= _Off)
        {
            // Same string, with a longer replacement and a source starting at or before _Off. The
            // tail is shifted right first, then the source is read from _Roff.
            CharMove(StringPtr((std.ab*)_This) + _Off + _Count, StringPtr((std.ab*)_This) + _Off + _N0, _Num);
            CharMove(StringPtr((std.ab*)_This) + _Off, StringPtr((std.ab*)_This) + _Roff, _Count);
        }
        else if (_Off + _N0 <= _Roff)
        {
            // The source lies wholly after the hole. Moving the tail right by _Count - _N0 also
            // shifts the source, so it is read from _Roff + _Count - _N0.
            CharMove(StringPtr((std.ab*)_This) + _Off + _Count, StringPtr((std.ab*)_This) + _Off + _N0, _Num);
            CharMove(StringPtr((std.ab*)_This) + _Off, StringPtr((std.ab*)_This) + _Roff + _Count - _N0, _Count);
        }
        else
        {
            // The source straddles the hole. Its first _N0 characters are copied before the tail
            // moves. The rest has shifted by _Count - _N0 along with the tail, so it is read from
            // _Roff + _Count and written after those _N0 characters.
            CharMove(StringPtr((std.ab*)_This) + _Off, StringPtr((std.ab*)_This) + _Roff, _N0);
            CharMove(StringPtr((std.ab*)_This) + _Off + _Count, StringPtr((std.ab*)_This) + _Off + _N0, _Num);
            CharMove(StringPtr((std.ab*)_This) + _Off + _N0, StringPtr((std.ab*)_This) + _Roff + _Count, _Count - _N0);
        }
        // The length is set once, at the end, after all moves.
        pw(_This, _Newsize);
        result = _This;
        return result;
    }
    internal unsafe static sbyte* StringConstIteratorPointer(std.q* _This)
    {
        sbyte* result;
        result = *(sbyte**)_This;
        return result;
    }
    internal unsafe static void StringAllocatorDestroyAt(std.ac* _Al, std.u* _Ptr)
    {
        DestroyStringAt(_Al, _Ptr);
        return;
    }
    /// <summary>
    /// Builds the element at _Ptr from _V0 by passing both to tu through StringAllocatorConstruct.
    /// </summary>
    internal unsafe static void StringAllocConstruct(std.af* _Al, std.u* _Ptr, std.u* _V0)
    {
        StringAllocatorConstruct((std.ac*)_Al, _Ptr, ForwardString(_V0));
        return;
    }
    /// <summary>
    /// Passes flags 0, so StringDeletingDestructor tears down the contents but never deletes the
    /// element's storage.
    /// </summary>
    internal unsafe static void DestroyStringAt(std.ac* allocator, std.u* _Ptr)
    {
        StringDeletingDestructor(_Ptr, 0);
        return;
    }
    internal unsafe static void StringAllocatorConstruct(std.ac* _Al, std.u* _Ptr, std.u* _V0)
    {
        tu(_Al, _Ptr, ForwardString(_V0));
        return;
    }
    /// <summary>
    /// Runs StringDestroy, then passes the object to delete only when bit 0 of flags is set: flags
    /// 1 or 3 delete, 0 or 2 do not. It returns the same address either way.
    /// </summary>
    internal unsafe static void* StringDeletingDestructor(std.u* _This, uint flags)
    {
        void* result;
        StringDestroy(_This);
        if ((flags & 1) != 0)
        {
            delete(_This);
        }
        result = _This;
        return result;
    }
    /// <summary>
    /// Same flag rule for a native license item: LicenseItemDestroy always runs, and delete runs
    /// only when bit 0 is set.
    /// </summary>
    internal unsafe static void* LicenseItemDeletingDestructor(NativeLib.CLicenseItem* _This, uint flags)
    {
        void* result;
        LicenseItemDestroy(_This);
        if ((flags & 1) != 0)
        {
            delete(_This);
        }
        result = _This;
        return result;
    }
    internal unsafe static void ProductVectorDestroy(std.bj* _This)
    {
        uk(_This);
        return;
    }
    /// <summary>
    /// The product vector stores 4-byte pointers, with begin at offset 0 and end at offset 4.
    /// Iteration goes from ProductVectorBegin to ProductVectorEnd with ProductIteratorIncrement,
    /// and ProductIteratorDeref gives each slot's address.
    /// </summary>
    internal unsafe static std.bk* ProductVectorBegin(std.bj* _This, std.bk* iterator)
    {
        std.bk* result;
        ProductIteratorInit(iterator, *(NativeLib.CCommProdLicSpcLibrary***)_This, (std._Container_base0*)_This);
        result = iterator;
        return result;
    }
    internal unsafe static std.bk* ProductVectorEnd(std.bj* _This, std.bk* iterator)
    {
        std.bk* result;
        ProductIteratorInit(iterator, *(NativeLib.CCommProdLicSpcLibrary***)((nint)_This + 4), (std._Container_base0*)_This);
        result = iterator;
        return result;
    }
    /// <summary>
    /// The shift by 2 divides the byte span by 4, the pointer size this layout uses. Pointers 12
    /// bytes apart give 3.
    /// </summary>
    internal unsafe static uint ProductVectorSize(std.bj* _This)
    {
        uint result;
        result = (uint)((*(int*)((nint)_This + 4) - *(int*)_This) >> 2);
        return result;
    }
    /// <summary>
    /// Returns the address of the slot, not the product pointer stored in it; dereference once more
    /// to reach the product.
    /// </summary>
    internal unsafe static NativeLib.CCommProdLicSpcLibrary** ProductIteratorDeref(std.bk* _This)
    {
        NativeLib.CCommProdLicSpcLibrary** result;
        result = ProductConstIteratorDeref((std.bl*)_This);
        return result;
    }
    internal unsafe static std.bk* ProductIteratorIncrement(std.bk* _This)
    {
        std.bk* result;
        ProductConstIteratorIncrement((std.bl*)_This);
        result = _This;
        return result;
    }
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool ProductConstIteratorNotEquals(std.bl* _Left, std.bl* _Right)
    {
        bool result;
        result = !ProductConstIteratorEquals(_Left, _Right);
        return result;
    }
    internal unsafe static std.bm* ProductAllocatorInit(std.bm* allocator)
    {
        return allocator;
    }
    internal unsafe static std.bn* ProductVectorValInit(std.bn* _This, std.bm* allocator)
    {
        ProductVectorBaseInit((std.br*)_This);
        return _This;
    }
    internal unsafe static std.bk* ProductIteratorInit(std.bk* _This, NativeLib.CCommProdLicSpcLibrary** _Parg, std._Container_base0* _Pvector)
    {
        ProductConstIteratorInit((std.bl*)_This, _Parg, _Pvector);
        return _This;
    }
    internal unsafe static NativeLib.CCommProdLicSpcLibrary** ProductConstIteratorDeref(std.bl* _This)
    {
        NativeLib.CCommProdLicSpcLibrary** result;
        result = *(NativeLib.CCommProdLicSpcLibrary***)_This;
        return result;
    }
    /// <summary>
    /// Steps one slot, 4 bytes, with no check against the end.
    /// </summary>
    internal unsafe static std.bl* ProductConstIteratorIncrement(std.bl* _This)
    {
        std.bl* result;
        *(NativeLib.CCommProdLicSpcLibrary***)_This = *(NativeLib.CCommProdLicSpcLibrary***)_This + 1;
        result = _This;
        return result;
    }
    /// <summary>
    /// Compares the slot addresses only; ProductIteratorCompat is empty.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal unsafe static bool ProductConstIteratorEquals(std.bl* _Left, std.bl* _Right)
    {
        bool result;
        ProductIteratorCompat(_Left, _Right);
        result = *(NativeLib.CCommProdLicSpcLibrary***)_Left == *(NativeLib.CCommProdLicSpcLibrary***)_Right;
        return result;
    }
    internal unsafe static std.bo* ProductVectorGetAllocator(std.bn* _Al, std.bo* allocator)
    {
        std.bo* result;
        ProductAllocInit(allocator);
        result = allocator;
        return result;
    }
    internal unsafe static void ProductAllocDeallocate(std.bo* _This, NativeLib.CCommProdLicSpcLibrary** _Ptr, uint _Count)
    {
        ProductAllocatorDeallocate((std.bm*)_This, _Ptr, _Count);
        return;
    }
    /// <summary>
    /// Same empty state as VectorBaseInit: begin is null, and end and limit are zero.
    /// </summary>
    internal unsafe static std.br* ProductVectorBaseInit(std.br* _This)
    {
        *(void**)_This = null;
        *(int*)((nint)_This + 4) = 0;
        *(int*)((nint)_This + 8) = 0;
        return _This;
    }
    internal unsafe static std.bl* ProductConstIteratorInit(std.bl* _This, NativeLib.CCommProdLicSpcLibrary** _Parg, std._Container_base0* _Pvector)
    {
        *(NativeLib.CCommProdLicSpcLibrary***)_This = _Parg;
        IteratorAdopt((std._Iterator_base0*)_This, _Pvector);
        return _This;
    }
    internal unsafe static void ProductIteratorCompat(std.bl* _Left, std.bl* _Right)
    {
    }
    /// <summary>
    /// Ignores the count and passes the slot array to delete; the products pointed to are left
    /// alone.
    /// </summary>
    internal unsafe static void ProductAllocatorDeallocate(std.bm* allocator, NativeLib.CCommProdLicSpcLibrary** _Ptr, uint count)
    {
        delete(_Ptr);
        return;
    }
    internal unsafe static std.bo* ProductAllocInit(std.bo* _This)
    {
        std.bo* result;
        ProductAllocatorInit((std.bm*)_This);
        result = _This;
        return result;
    }
    /// <summary>
    /// Routes through the scalar-tag overload, whose body is empty. Pointer slots get no
    /// per-element teardown, and the products they point to are not destroyed here.
    /// </summary>
    internal unsafe static void DestroyProductRange(NativeLib.CCommProdLicSpcLibrary** _First, NativeLib.CCommProdLicSpcLibrary** _Last, std.bo* _Al)
    {
        std._Scalar_ptr_iterator_tag category;
        category = ProductPointerCategory(_First, _Last);
        DestroyProductRange(_First, _Last, _Al, category);
        return;
    }
    internal unsafe static std._Scalar_ptr_iterator_tag ProductPointerCategory(NativeLib.CCommProdLicSpcLibrary** first, NativeLib.CCommProdLicSpcLibrary** second)
    {
        std._Scalar_ptr_iterator_tag category = default;
        return category;
    }
    internal unsafe static void DestroyProductRange(NativeLib.CCommProdLicSpcLibrary** _First, NativeLib.CCommProdLicSpcLibrary** _Last, std.bo* _Al, std._Scalar_ptr_iterator_tag category)
    {
    }
    /// <summary>
    /// Reads the same offset-16 field as StringSize.
    /// </summary>
    internal unsafe static uint StringLength(std.u* _This)
    {
        uint result;
        result = (uint)(*(int*)((nint)_This + 16));
        return result;
    }
    internal unsafe static std.y* CharAllocInit(std.y* _This, std.w* _Right)
    {
        CharAllocatorInit((std.w*)_This, _Right);
        return _This;
    }
    /// <summary>
    /// Assignment written in reverse form: it calls CharAllocatorCopyTo with the source first,
    /// which runs the copy initialiser on _This. Nothing is copied.
    /// </summary>
    internal unsafe static std.w* CharAllocatorCopyFrom(std.w* _This, std.w* _Al)
    {
        std.w* result;
        CharAllocatorCopyTo(_Al, _This);
        result = _This;
        return result;
    }
    internal unsafe static std.w* CharAllocatorCopyTo(std.w* _This, std.w* target)
    {
        std.w* result;
        CharAllocatorInit(target, _This);
        result = target;
        return result;
    }
    internal unsafe static std._Ignore* IgnoreInit(std._Ignore* ignore)
    {
        return ignore;
    }
    /// <summary>
    /// Copies a zero-terminated native string into a new System.String. A null pointer gives null,
    /// not an empty string, so callers must expect null.
    /// </summary>
    internal unsafe static string ToManagedString(sbyte* pInputCharStr)
    {
        string _Result;
        if (pInputCharStr != null)
        {
            _Result = new string(pInputCharStr);
        }
        else
        {
            _Result = null;
        }
        return _Result;
    }
    /// <summary>
    /// True while __native_dllmain_reason holds uint.MaxValue. Otherwise it is true only when the
    /// reason is neither 1 nor 0.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool NativeDllMainSafe()
    {
        if (__native_dllmain_reason == uint.MaxValue)
        {
            return true;
        }
        return __native_dllmain_reason != 1 && __native_dllmain_reason != 0;
    }
    /// <summary>
    /// Never returns. It wraps the first failure, and the one raised while cleaning up after it,
    /// into b.ModuleLoadExceptionHandlerException. nestedException is null when the second failure
    /// was not a System.Exception.
    /// </summary>
    internal static void ThrowNestedModuleLoadException(System.Exception innerException, System.Exception nestedException)
    {
        throw new b.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }
    /// <summary>
    /// Never returns normally; both overloads throw b.ModuleLoadException with the given message.
    /// </summary>
    internal static void ThrowModuleLoadException(string errorMessage)
    {
        throw new b.ModuleLoadException(errorMessage);
    }
    internal static void ThrowModuleLoadException(string errorMessage, System.Exception innerException)
    {
        throw new b.ModuleLoadException(errorMessage, innerException);
    }
    internal static void RegisterModuleUninitializer(System.EventHandler handler)
    {
        b.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }
    /// <summary>
    /// Reads the native GUID field by field: a uint at offset 0, ushorts at offsets 4 and 6, then
    /// the eight bytes at offsets 8 to 15, in the order the System.Guid constructor expects. The
    /// first three fields are read in the machine's own byte order.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static System.Guid ToManagedGuid(_GUID* guid)
    {
        return new System.Guid(*(uint*)guid, *((ushort*)guid + 2), *((ushort*)guid + 3), *((byte*)guid + 8), *((byte*)guid + 9), *((byte*)guid + 10), *((byte*)guid + 11), *((byte*)guid + 12), *((byte*)guid + 13), *((byte*)guid + 14), *((byte*)guid + 15));
    }
    [System.Security.SecuritySafeCritical]
    internal unsafe static int DefaultDomainCallback(void* cookie)
    {
        System.GC.KeepAlive(2147483647);
        return 0;
    }
    /// <summary>
    /// &amp;&amp; binds tighter than ||, so this is (wl() &amp;&amp; !mu) || (wm() &amp;&amp; !mw
    /// &amp;&amp; native start-up state is __uninitialized). Either group alone is enough.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool NeedsInitialization()
    {
        return wl() && (!mu) || wm() && (!mw) && (__native_startup_state == __enative_startup_state.__uninitialized);
    }
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsNativeLoaded()
    {
        return mv;
    }
    /// <summary>
    /// This method and the Reset methods below each put one module start-up field back to its
    /// starting value. None of them touches the lock or the exit lists.
    /// </summary>
    internal static void ResetInitialized()
    {
        moduleInitialized = 0;
    }
    internal static void ResetUninitialized()
    {
        moduleUninitialized = 0;
    }
    internal static void ResetIsDefaultDomain()
    {
        isDefaultDomain = false;
    }
    internal static void ResetNativeState()
    {
        nativeState = b.Progress.State.NotStarted;
    }
    internal static void ResetPerProcessState()
    {
        perProcessState = b.Progress.State.NotStarted;
    }
    internal static void ResetVtablesState()
    {
        vtablesState = b.Progress.State.NotStarted;
    }
    internal static void ResetPerAppDomainState()
    {
        perAppDomainState = b.Progress.State.NotStarted;
    }
    /// <summary>
    /// Stores the failure text first. If wp then throws back to LanguageSupportInitialize, the load
    /// exception carries this message.
    /// </summary>
    [System.Security.SecurityCritical]
    internal unsafe static void InitializeDefaultDomain(b.LanguageSupport* pLanguageSupport)
    {
        HandleStringSet((cf*)pLanguageSupport, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        wp();
        return;
    }
    /// <summary>
    /// Same message-first pattern. It then hooks OnDomainUnload into domain unload through
    /// RegisterModuleUninitializer.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static void RegisterUnloadEvents(b.LanguageSupport* pLanguageSupport)
    {
        HandleStringSet((cf*)pLanguageSupport, "The C++ module failed to load during registration for the unload events.\n");
        RegisterModuleUninitializer(new System.EventHandler(OnDomainUnload));
        return;
    }
    /// <summary>
    /// OnDomainUnload and Cleanup call this on each unload or failed load to run
    /// _app_exit_callback.
    /// </summary>
    [System.Security.SecurityCritical]
    internal static void RunAppDomainExitCallbacks()
    {
        _app_exit_callback();
        return;
    }
    /// <summary>
    /// Runs _exit_callback and clears mu and mw. Only when na is set does it also call _cexit,
    /// reset the native start-up state to __uninitialized and clear na, so a repeated call skips
    /// that part. It always returns 0.
    /// </summary>
    [System.Security.SecurityCritical]
    internal unsafe static int UninitializeDefaultDomain(void* cookie)
    {
        _exit_callback();
        mu = false;
        if (na)
        {
            _cexit();
            __native_startup_state = __enative_startup_state.__uninitialized;
            na = false;
        }
        mw = false;
        return 0;
    }
    /// <summary>
    /// Does its work at most once. It needs moduleInitialized to be non-zero, and
    /// Interlocked.Exchange lets through only the first caller that turns moduleUninitialized from
    /// 0 to 1.
    /// </summary>
    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Security.SecurityCritical]
    [System.Runtime.ConstrainedExecution.PrePrepareMethod]
    internal static void OnDomainUnload(object source, System.EventArgs arguments)
    {
        if (moduleInitialized != 0 && System.Threading.Interlocked.Exchange(ref moduleUninitialized, 1) == 0)
        {
            // The counter that LanguageSupportInitialize raises is lowered here. Only the call
            // that takes it to 0 goes on to xg after the domain exit callbacks; with two domains
            // loaded, the first unload leaves 1 and skips xg.
            bool lastDomain = System.Threading.Interlocked.Decrement(ref mx) == 0;
            RunAppDomainExitCallbacks();
            if (lastDomain)
            {
                xg();
            }
        }
        return;
    }
    /// <summary>
    /// Undoes the counter increment after a failed load, runs the domain exit callbacks, and calls
    /// xg if this was the last count. Any failure here is rethrown as a nested load exception that
    /// keeps innerException, the original cause.
    /// </summary>
    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static void Cleanup(b.LanguageSupport* pLanguageSupport, System.Exception innerException)
    {
        try
        {
            bool lastDomain = System.Threading.Interlocked.Decrement(ref mx) == 0;
            RunAppDomainExitCallbacks();
            if (lastDomain)
            {
                xg();
            }
        }
        catch (System.Exception nestedException)
        {
            ThrowNestedModuleLoadException(innerException, nestedException);
        }
        catch
        {
            ThrowNestedModuleLoadException(innerException, null);
        }
        return;
    }
    /// <summary>
    /// Gives pLanguageSupport a new GCHandle slot for the failure message; LanguageSupportDestroy
    /// frees it.
    /// </summary>
    [System.Security.SecurityCritical]
    internal unsafe static b.LanguageSupport* LanguageSupportInit(b.LanguageSupport* _This)
    {
        b.LanguageSupport* result;
        HandleStringInit((cf*)_This);
        result = _This;
        return result;
    }
    [System.Security.SecurityCritical]
    internal unsafe static void LanguageSupportDestroy(b.LanguageSupport* pLanguageSupport)
    {
        HandleStringFree((cf*)pLanguageSupport);
        return;
    }
    /// <summary>
    /// Runs module start-up in xd under a default failure message. If anything is thrown, it first
    /// undoes the counter increment through Cleanup, when that increment happened. It then throws
    /// b.ModuleLoadException with the message the failing step last set.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Security.SecurityCritical]
    internal unsafe static void LanguageSupportInitialize(b.LanguageSupport* pLanguageSupport)
    {
        bool fIncrementedSemaphore = false;
        System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            HandleStringSet((cf*)pLanguageSupport, "The C++ module failed to load.\n");
            System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
            // The increment and the flag sit in the finally block of an empty try inside a
            // constrained region. A thread abort cannot interrupt a finally block, so
            // fIncrementedSemaphore is true exactly when mx was raised.
            try
            {
            }
            finally
            {
                System.Threading.Interlocked.Increment(ref mx);
                fIncrementedSemaphore = true;
            }
            xd(pLanguageSupport);
        }
        catch (System.Exception innerException)
        {
            if (fIncrementedSemaphore)
            {
                Cleanup(pLanguageSupport, innerException);
            }
            ThrowModuleLoadException(HandleStringGet((cf*)pLanguageSupport), innerException);
        }
        catch
        {
            // Exceptions that are not System.Exception arrive here. There is no exception object,
            // so null is passed on as the inner exception.
            if (fIncrementedSemaphore)
            {
                Cleanup(pLanguageSupport, null);
            }
            ThrowModuleLoadException(HandleStringGet((cf*)pLanguageSupport), ((System.Exception) null));
        }
    }
    /// <summary>
    /// Allocates a normal GCHandle with no target and stores its IntPtr form in the first pointer
    /// field of _This. HandleStringSet and HandleStringGet later turn that field back into the
    /// handle.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static cf* HandleStringInit(cf* _This)
    {
        cf* result;
        System.IntPtr handle = System.Runtime.InteropServices.GCHandle.ToIntPtr(System.Runtime.InteropServices.GCHandle.Alloc(null));
        *(void**)_This = handle.ToPointer();
        result = _This;
        return result;
    }
    /// <summary>
    /// Must be paired with one earlier HandleStringInit. The field is set to null afterwards and
    /// holds no handle until it is initialised again.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static void HandleStringFree(cf* pLanguageSupport)
    {
        System.IntPtr hp = new System.IntPtr(*(void**)pLanguageSupport);

        var gcHandle = (System.Runtime.InteropServices.GCHandle)hp;

        gcHandle.Free();
        *(void**)pLanguageSupport = null;
        return;
    }
    /// <summary>
    /// Replaces the handle's target with value, which keeps the string alive while the handle
    /// exists, and returns _This.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static cf* HandleStringSet(cf* _This, string value)
    {
        System.IntPtr hp = new System.IntPtr(*(void**)_This);

        var gcHandle = (System.Runtime.InteropServices.GCHandle)hp;
        gcHandle.Target = value;
        cf* result;
        result = _This;
        return result;
    }
    /// <summary>
    /// Casts the handle's target to string, so the result is null if no message was set.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static string HandleStringGet(cf* pLanguageSupport)
    {
        string result;
        System.IntPtr hp = new System.IntPtr(*(void**)pLanguageSupport);
        string _Result = (string)System.Runtime.InteropServices.GCHandle.FromIntPtr(hp).Target;
        result = _Result;
        return result;
    }
    /// <summary>
    /// Returns a boxed GCHandle built from lockHandle, or null when lockHandle is null. Callers
    /// must unbox it before use.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static System.ValueType GetLockHandle()
    {
        System.ValueType result;
        if (lockHandle != null)
        {
            System.IntPtr hp = new System.IntPtr(lockHandle);
            result = System.Runtime.InteropServices.GCHandle.FromIntPtr(hp);
            return result;
        }
        result = null;
        return result;
    }
    /// <summary>
    /// Clears lockHandle first, then passes value to xt.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static void SetLockObject(object value)
    {
        lockHandle = null;
        xt(value);
        return;
    }
    /// <summary>
    /// Decides only by whether xu returns non-null; lockHandle is not checked here.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecuritySafeCritical]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsLockInitialized()
    {
        return xu() != null;
    }
    /// <summary>
    /// Creates a new lock object the first time, or whenever IsLockInitialized reports false, and
    /// restarts the count at 0 before adding this reference. The first call leaves lockRefCount at
    /// 1 and a second call leaves it at 2.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static void AddLockReference()
    {
        if (!IsLockInitialized())
        {
            SetLockObject(new object());
            lockRefCount = 0;
        }
        lockRefCount = lockRefCount + 1;
        return;
    }
    /// <summary>
    /// Drops one reference, and the call that reaches 0 calls xv. Each call must match an earlier
    /// AddLockReference so that the count reaches 0 exactly when the last reference goes.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static void ReleaseLockReference()
    {
        lockRefCount = lockRefCount - 1;

        if (lockRefCount == 0)
        {
            xv();
        }
        return;
    }
    /// <summary>
    /// Calls Monitor.Enter on the object returned by xu. Every call must be paired with ExitLock on
    /// the same thread.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static void EnterLock()
    {
        System.Threading.Monitor.Enter(xu());
        return;
    }
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static void ExitLock()
    {
        System.Threading.Monitor.Exit(xu());

        return;
    }
    /// <summary>
    /// Enters only when a lock object exists and reports whether it did. The caller should exit
    /// only if this returned true.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool TryEnterLock()
    {
        bool fLockTaken = false;
        if (IsLockInitialized())
        {
            EnterLock();
            fLockTaken = true;
        }
        return fLockTaken;
    }
    /// <summary>
    /// Exits only when a lock object exists, so it must follow a successful TryEnterLock on the
    /// same thread.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        bool fLockTaken = false;
        if (IsLockInitialized())
        {
            ExitLock();
            fLockTaken = true;
        }
        return fLockTaken;
    }
    /// <summary>
    /// Adds a reference, creating the lock if needed, and reports whether a lock now exists. Each
    /// true result should later be matched by TerminateLock.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool InitializeLock()
    {
        AddLockReference();
        return IsLockInitialized();
    }
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static void TerminateLock()
    {
        ReleaseLockReference();
        return;
    }
    /// <summary>
    /// Appends func to an exit list kept as an encoded begin pointer, an encoded end pointer and a
    /// capacity in entries. It returns 0 once func is stored. It returns -1 for a null func, when
    /// no lock exists, or when no memory could be found even after the fallback.
    /// </summary>
    [System.Security.SecurityCritical]
    internal unsafe static int _atexit_helper(delegate*<void> func, uint* __pexit_list_size, delegate*<void>** __ponexitend_e, delegate*<void>** __ponexitbegin_e)
    {
        delegate*<void>* _Last;
        delegate*<void>* _First;
        int _Count;
        delegate*<void> _ExitHandler = null;
        if (func == null)
        {
            return -1;
        }
        if (TryEnterLock())
        {
            try
            {
                try
                {
                    // The bounds are stored encoded, so they are decoded here and encoded again
                    // only after the list has changed.
                    _First = (delegate*<void>*)DecodePointer(*__ponexitbegin_e);
                    _Last = (delegate*<void>*)DecodePointer(*__ponexitend_e);
                    // _Count is a byte distance, not an entry count; the shift by 2 below turns it
                    // into entries at 4 bytes each.
                    _Count = (int)((nint)_Last - (nint)_First);
                    // Grows only when the used entries reach the capacity. With capacity 32,
                    // growth happens once 32 entries are present, not at 31.
                    if ((*__pexit_list_size - 1) < (uint)(_Count >>> 2))
                    {
                        try
                        {
                            // The new size in bytes is the current size in bytes plus the smaller
                            // of that and 2048. Capacity 32 gives 128 + 128 = 256 bytes and a new
                            // capacity of 64; capacity 1024 gives 4096 + 2048 = 6144 bytes and
                            // 1536 entries.
                            uint _NewSize = *__pexit_list_size * 4;
                            uint _GrowBy = 2048;
                            if (_NewSize < _GrowBy)
                            {
                                _GrowBy = _NewSize;
                            }
                            System.IntPtr tmpptr = new System.IntPtr((int)(_NewSize + _GrowBy));
                            System.IntPtr tmpold = new System.IntPtr(_First);
                            System.IntPtr tmpret = System.Runtime.InteropServices.Marshal.ReAllocHGlobal(tmpold, tmpptr);
                            // ReAllocHGlobal may move the block, so both bounds are rebuilt from
                            // its return value. The end keeps the same byte distance from the
                            // start.
                            _Last = (delegate*<void>*)((byte*)tmpret.ToPointer() + _Count);
                            _First = (delegate*<void>*)tmpret.ToPointer();
                            uint _OldSize = *__pexit_list_size;
                            // The capacity grows by the smaller of 512 and the old capacity, which
                            // matches the bytes requested above at 4 bytes per entry.
                            uint _ExtraCount = 512;
                            if (_ExtraCount > _OldSize)
                            {
                                _ExtraCount = _OldSize;
                            }
                            *__pexit_list_size = _OldSize + _ExtraCount;
                        }
                        catch (System.OutOfMemoryException)
                        {
                            // Fallback when the large request fails: ask for room for only 4 more
                            // entries than the current capacity. From a capacity of 32 that is 36
                            // entries, or 144 bytes.
                            System.IntPtr tmpptr = new System.IntPtr((int)((*__pexit_list_size + 4) * 4));
                            System.IntPtr tmpold = new System.IntPtr(_First);
                            System.IntPtr tmpret = System.Runtime.InteropServices.Marshal.ReAllocHGlobal(tmpold, tmpptr);
                            // The end is rebuilt from the old distance between end and start,
                            // applied to the block's new address.
                            _Last = (delegate*<void>*)((byte*)tmpret.ToPointer() + ((byte*)_Last - (byte*)_First));
                            _First = (delegate*<void>*)tmpret.ToPointer();
                            *__pexit_list_size = *__pexit_list_size + 4;
                        }
                    }
                    *_Last = func;
                    // func has been written into the slot at the old end. The end moves past it,
                    // and _ExitHandler marks success for the return value below.
                    _Last = _Last + 1;
                    _ExitHandler = func;
                    *__ponexitbegin_e = (delegate*<void>*)EncodePointer(_First);
                    *__ponexitend_e = (delegate*<void>*)EncodePointer(_Last);
                }
                catch (System.OutOfMemoryException)
                {
                }
            }
            finally
            {
                // Runs even when an exception escapes, so the lock taken by TryEnterLock is always
                // released.
                TryExitLock();
            }
            // _ExitHandler is set only after the entry is stored. An OutOfMemoryException caught
            // above leaves it null, and the method falls through to -1.
            if (_ExitHandler != null)
            {
                return 0;
            }
        }
        return -1;
    }
    /// <summary>
    /// Sets up the module exit list when the lock can be initialised: a 128-byte block, begin and
    /// end both set to its encoded address so the list starts empty, and a capacity of 32 entries.
    /// It returns 1 on success and 0 when no lock exists, leaving the list fields unchanged.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static int _initatexit_m()
    {
        System.IntPtr handle;
        int _Ret = 0;
        if (InitializeLock())
        {
            handle = System.Runtime.InteropServices.Marshal.AllocHGlobal(128);
            nf = (delegate*<void>*)EncodePointer(handle.ToPointer());
            ng = nf;
            ne = 32;
            _Ret = 1;
        }
        return _Ret;
    }
    /// <summary>
    /// Same set-up for the domain exit list and its fields, except that it returns 1 even when
    /// InitializeLock fails and nothing was allocated.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static int _initatexit_app_domain()
    {
        if (InitializeLock())
        {
            System.IntPtr handle = System.Runtime.InteropServices.Marshal.AllocHGlobal((128));
            __onexitbegin_app_domain = (delegate*<void>*)EncodePointer(handle.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32;
        }
        return 1;
    }
    /// <summary>
    /// Gets the handle of the module that defines b.ThisModule; ResolveFunctionPointer resolves its
    /// tokens there.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    internal static System.ModuleHandle GetThisModuleHandle()
    {
        return typeof(b.ThisModule).Module.ModuleHandle;
    }
    /// <summary>
    /// Treats the pointer value as a metadata method token, resolves it in this module, and returns
    /// the method's native entry point as a function pointer. The value is cast to int, so only its
    /// low 32 bits are used as the token.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static delegate*<void*> ResolveFunctionPointer(delegate*<void*> methodToken)
    {
        System.IntPtr fp;
        delegate*<void*> result;
        System.RuntimeMethodHandle methodHandle;
        System.ModuleHandle moduleHandle = GetThisModuleHandle();
        methodHandle = moduleHandle.ResolveMethodHandle((int)(void*)methodToken);
        fp = methodHandle.GetFunctionPointer();
        result = (delegate*<void*>)fp.ToPointer();
        return result;
    }
}
#pragma warning restore CA2101
