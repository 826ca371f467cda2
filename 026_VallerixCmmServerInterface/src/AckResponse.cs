/*
 * An acknowledgement reply whose tag number and tag type both come from the caller.
 */
namespace Vallerix.Cmm.Server.Interface
{
    public class AckResponse : Response 
    {
        public AckResponse(int inTagNumber, tagIdType inTagType): base(inTagNumber, inTagType,  responseNameType.Ack)
        {
        }

        ~AckResponse()
        {
        }
    }
}
