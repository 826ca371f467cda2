// The command files import this namespace; none of them uses a type from it in this build.
namespace Vallerix.Types
{
}
