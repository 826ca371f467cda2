/*
 * Abstract head whose constructor ignores parent; subclasses implement RefreshJoints.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead
{
    public abstract class Head : Property
    {
        public Head(string parent)
        {
        }

        public abstract void RefreshJoints();
    }
}
