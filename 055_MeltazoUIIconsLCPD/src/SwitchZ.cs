/*
 * Builds a two-variant icon from four parallel lists, each receiving one value per path before the
 * inherited AddPathsToCanvas is called. The Default variant has four entries, and the Compact
 * variant has three. In each variant, one UI.BrushesBlue path sits beside default-filled ones,
 * after a transparent rectangle that spans the variant's square.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class SwitchZ : IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public SwitchZ()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      // These outlines match SwitchX's Default2 and Default1 moved 0.1 to the right, so their
      // points run from x 19.1 to 32.1.
      m_pathData.Add(Geometry.Parse("M25.1,20L32.1,20 32.1,22 25.1,22 25.1,25 19.1,21 25.1,17 25.1,20z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
      m_pathData.Add(Geometry.Parse("M26.1,29L19.1,29 19.1,27 26.1,27 26.1,24 32.1,28 26.1,32 26.1,29z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
      // This blue path spans x 5 to 17 and y 6 to 20, to the left of the two default-filled paths.
      m_pathData.Add(Geometry.Parse("M8,18L8,18 10.7,18.1 11,18.3 11,18 17,18 17,20 13.6,20 11,20 5,20 5,18.6 14.2,8 6,8 6,6 17,6 17,7.3 8,18z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesBlue"); m_pathName.Add("Default3");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      // This has the same markup as Compact1 of SwitchX, spanning x 54 to 64 and y 18 to 24.
      m_pathData.Add(Geometry.Parse("M59,24L54,21 59,18 59,20 64,20 64,22 59,22 59,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
      // This blue Compact path spans x 49 to 56 and y 9 to 17, above the default-filled Compact1.
      m_pathData.Add(Geometry.Parse("M56,11L52,15 56,15 56,17 49,17 49,15 49,15 53,11 49,11 49,9 56,9 56,11 56,11z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesBlue"); m_pathName.Add("Compact2");
 
      // The lists reach this call already filled, seven entries each, with entry i of every list
      // describing the same path.
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
