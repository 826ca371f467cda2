using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// Protocol codes the raw data writers answer with.
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The raw data file request does not fit the file format.
        /// </summary>
        public const errorNameType ERROR_INVALID_XSD = errorNameType.BadArgument;

        public const responseNameType RESPONSE_TRANSACTION_COMPLETED = responseNameType.Complete;
    }
}
