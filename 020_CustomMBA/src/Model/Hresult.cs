/*
 * Treats a status code as success when it is non-negative, so 0 and 1 pass while -1 fails.
 */
namespace CustomMBA.Model
{
    class Hresult
    {
        public static bool Succeeded(int status)
        {
            return (status >= 0);
        }
    }
}
