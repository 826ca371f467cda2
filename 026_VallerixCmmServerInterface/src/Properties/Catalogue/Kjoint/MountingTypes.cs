/*
 * Mounting kinds for catalogue joints, numbered 0 to 12 in order; NONE is 0 and MAGNETIC_CLAMP is
 * 12.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint
{
    #region MountingTypes enum

    public enum MountingTypes
    {
        NONE = 0,
        FIX = 1,
        SHANK = 2,
        QUILL = 3,
        RAM = 4,
        TKJ = 5,
        HDKJ = 6,
        AUTOJOINT = 7,
        M8 = 8,
        M4 = 9,
        M3 = 10,
        M2 = 11,
        MAGNETIC_CLAMP = 12
    }

    #endregion
}
