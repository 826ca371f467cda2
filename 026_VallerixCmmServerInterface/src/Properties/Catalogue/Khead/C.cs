/*
 * Head joint parameter C, bound to a joint under the given parent.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead
{
    public class C : ParamNumberJoint
    {
        public C(string parent) :base(parent)
        {
        }
    }
}
