/*
 * Joint kinds for catalogue joints: revolute is 0 and prismatic is 1.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint
{
    #region JointTypes enum

    public enum JointTypes
    {
        JOINT_REVOLUTE = 0,
        JOINT_PRISMATIC = 1
    }

    #endregion
}
