// The native half of MixedLib as the managed wrappers see it. In the mixed-mode library these were C++
// classes (the vendor's activation library and its logger); C# can't hold them, so they stand here as
// opaque types that no wrapper ever points at (Module1.cs, the rest of that half, is out of the build:
// see README). With no native logger there is none to hand out.
namespace NativeLib
{
    public struct CActionBase { }

    internal struct CCommLicSpcLibrary { }

    internal struct CLicenseInitMgr { }

    internal struct CCustomAttributes { }

    internal struct CShortCodeBase { }
}

namespace MixedLib.Logger
{
    internal struct ILoggerWrapper { }
}

namespace MixedLib
{
    internal static class NativeGlobals
    {
        internal static unsafe Logger.ILoggerWrapper* GetLogger()
        {
            return null;
        }
    }
}
