/*
 * Declares entry points into the native CAA library and one into the socket library, and wraps two
 * of them. CAAInitWithData takes the buffer lengths from the arrays and turns any managed
 * exception into -1. ErrToString reads the native error text into a fixed ASCII buffer. The other
 * CAA imports are public and have no wrappers.
 */
namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
  using System;
  using System.Text;
  using System.Runtime.InteropServices;

  

  internal class CAALibrary
  {
    private const int ID_OK = 0;
    private const int ID_ERROROPENFILE = 1;

    /// <summary>
    /// Every CAA import here uses Cdecl, while the socket import below uses the default platform
    /// calling convention.
    /// </summary>
    [DllImport("Vallerix.Cmm.CAA.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern int EagleCAAInitWithPath(string path, int wpcserial);

    [DllImport("Vallerix.Cmm.CAA.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern int EagleCAAInitWithData(
        int wpcserial,
        byte[] config,
        int config_len,
        byte[] data,
        int data_len);

    [DllImport("Vallerix.Cmm.CAA.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern int EagleCAASetXpanCoeffs(
        int wpcserial,
        double[] xp_in);

    [DllImport("Vallerix.Cmm.CAA.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern int EagleCAAWriteFile(
        int caa_version,
        string file,
        int controller_id,
        int customer_key,
        string s_customer_id,
        int machine_type,
        int primary_axis,
        int axes,
        double[] home_offset,
        double[] origin,
        double[] end,
        double[] step,
        double[] matrix,
        double[] offsets);

    /// <summary>
    /// The arrays are marked In, Out so that values the native side writes are copied back, which
    /// means callers must pass arrays they have already allocated.
    /// </summary>
    [DllImport("Vallerix.Cmm.CAA.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern int EagleCAAReadCurrent(
        int wpcserial,
        [In, Out] int[] machine_geom,
        [In, Out] double[] home_offset,
        [In, Out] double[] origin,
        [In, Out] double[] end,
        [In, Out] double[] step,
        [In, Out] double[] matrix);


    [DllImport("EagleSocket.dll")]
    private static extern int EagleSockErrToString(
        int errcode,
        [In, Out] byte[] errstr);

    public static int CAAInitWithData(
        int wpcserial,
        byte[] config,
        byte[] data)
    {
      int retVal = -1;
      
      try
      {
        // The lengths are read inside the try, so a null config or data array returns -1, as does
        // a missing DLL.
        retVal = EagleCAAInitWithData(wpcserial, config, config.Length, data, data.Length);
      }
      catch (Exception)
      {
          retVal = -1;
      }
      return retVal;
    }

    public static int ErrToString(
        int errcode,
        ref string errstr)
    {
      // errstr keeps its old value when the native call returns a negative code. Otherwise it
      // receives all 200 bytes decoded as ASCII.
      byte[] retstr = new byte[200];
      int retVal = EagleSockErrToString(errcode, retstr);
      if (retVal < 0)
      {
        return (retVal);
      }
      errstr = Encoding.ASCII.GetString(retstr);
      return (retVal);
    }
  }
}
