/*
 * Head joint parameter B, bound to a joint under the given parent.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead
{
    public class B : ParamNumberJoint
    {
        public B(string parent) :base(parent)
        {
        }
    }
}
