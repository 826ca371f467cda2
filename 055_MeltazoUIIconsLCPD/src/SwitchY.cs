/*
 * Builds a two-variant icon from four index-aligned lists that are filled entry by entry and
 * passed to the inherited AddPathsToCanvas. The Default variant has four entries, and the Compact
 * variant has three. In each variant, a green path sits beside default-filled ones, and a
 * transparent rectangle marks the variant's square.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class SwitchY : IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public SwitchY()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      // This green path spans x 6 to 18.7 and y 6 to 20.2, which keeps it clear of the two
      // default-filled paths that follow, since they occupy x 19 to 32.
      m_pathData.Add(Geometry.Parse("M11.1,20.2L11.1,14.3 6,6 8.4,6 10.7,9.5C11.3,10.7,11.8,11.7,12.3,12.8L12.3,12.8C12.8,11.7,13.3,10.7,13.9,9.5L16.3,6 18.7,6 13.3,14.3 13.3,20.2 11.1,20.2z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesGreen"); m_pathName.Add("Default1");
      // These two paths carry the same markup as Default2 and Default1 of SwitchX, added here in
      // the opposite order.
      m_pathData.Add(Geometry.Parse("M25,20L32,20 32,22 25,22 25,25 19,21 25,17 25,20z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
      m_pathData.Add(Geometry.Parse("M26,29L19,29 19,27 26,27 26,24 32,28 26,32 26,29z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default3");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      // This has the same markup as Compact1 of SwitchX, spanning x 54 to 64 and y 18 to 24 at the
      // bottom of the Compact square.
      m_pathData.Add(Geometry.Parse("M59,24L54,21 59,18 59,20 64,20 64,22 59,22 59,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
      // Green like Default1, this path spans x 49 to 57.8 and y 9 to 17.4 inside the 48 to 64 by 8
      // to 24 square.
      m_pathData.Add(Geometry.Parse("M57.8,10.4L54.4,13.6 54.4,17.4 52.4,17.4 52.4,13.6 49,10.4 50.4,9 53.4,11.8 56.4,9 57.8,10.4z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesGreen"); m_pathName.Add("Compact2");
 
      // Each list holds seven entries here, four Default and three Compact, in matching order.
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
