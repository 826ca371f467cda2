/*
 * Head joint parameter A, bound to a joint under the given parent.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead
{
    public class A : ParamNumberJoint
    {
        public A(string parent) :base(parent)
        {
        }
    }
}
