/*
 * Builds an icon whose Default variant has four entries and whose Compact variant has three. Every
 * line appends to all four lists in the same order before the lists are handed to the inherited
 * AddPathsToCanvas. In each variant, the default-filled paths come first and one UI.BrushesRed
 * path comes last.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class SwitchX : IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public SwitchX()
    {
      // With opacity 0, this rectangle adds no visible ink, and its corners at 0,0 and 32,32 match
      // the square the other Default paths are drawn in.
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      // This path and the next both run from x 19 to 32, the square's right edge. This one spans y
      // 24 to 32, and the next spans y 17 to 25.
      m_pathData.Add(Geometry.Parse("M26,29L19,29 19,27 26,27 26,24 32,28 26,32 26,29z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
      m_pathData.Add(Geometry.Parse("M25,20L32,20 32,22 25,22 25,25 19,21 25,17 25,20z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
      // The red path stays within x 6 to 18.4 and y 6 to 20, left of the two default-filled paths.
      m_pathData.Add(Geometry.Parse("M18.4,20L16.2,20 16.1,20 16,20C16,20,12.2,14.3,12.2,14.2L12.2,14.2C11.6,15.2,8.4,20,8.4,20L6,20 10.9,12.8 6.2,6 8.6,6C8.6,6,11.8,10.5,12.2,11.4L12.3,11.4C12.8,10.4,16,6,16,6L18.4,6 13.5,12.7 18.4,20z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesRed"); m_pathName.Add("Default3");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      m_pathData.Add(Geometry.Parse("M59,24L54,21 59,18 59,20 64,20 64,22 59,22 59,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
      // The red Compact path spans x 49 to 57.5 and y 9 to 17.4, above Compact1, which spans y 18
      // to 24.
      m_pathData.Add(Geometry.Parse("M54.7,13.2L57.5,16 56.1,17.4 53.3,14.6 50.5,17.4 49,16 51.8,13.2 49,10.4 50.4,9 53.2,11.8 56.1,9 57.5,10.4 54.7,13.2z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesRed"); m_pathName.Add("Compact2");
 
      // The lists are passed on only here, so any entry added after this call would not reach the
      // canvas.
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
