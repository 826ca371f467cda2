namespace Meltazo.IO.Usb {
  using System;

  /// <summary>
  /// System limitation constants
  /// </summary>
  public struct UsbIOLimits {

    #region Fields

    /// <summary>
    /// Maximum configuration's interface number
    /// </summary>
    public static Int32 MaxInterfaces;

    /// <summary>
    /// Maximum configuration's pipe number
    /// </summary>
    public static Int32 MaxPipes;
    #endregion

    /// <summary>
    /// Static constructor
    /// </summary>
    static UsbIOLimits() {
      // These must equal the SizeConst of 32 on the ByValArray fields in UsbIOConfigurationInfo;
      // changing one without the other breaks the marshalled layout.
      MaxPipes = 32;
      MaxInterfaces = 32;

    }

  }


}
