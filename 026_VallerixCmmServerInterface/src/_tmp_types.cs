namespace Vallerix.Types
{
}
