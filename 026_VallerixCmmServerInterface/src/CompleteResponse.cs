/*
 * A completion reply for a given tag number and tag type; it adds no data of its own to the base
 * response.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using Vallerix.Cmm.Driver.Interface;

    public class CompleteResponse : Response
    {
        public CompleteResponse(int inTagNumber, tagIdType inTagType)
            : base(inTagNumber, inTagType, responseNameType.Complete)
        {
        }

        ~CompleteResponse()
        {
        }
    }
}
