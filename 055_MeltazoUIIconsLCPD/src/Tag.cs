/*
 * Builds a two-variant icon by filling four index-aligned lists with one transparent rectangle and
 * one default-filled path per variant, then handing them to the inherited AddPathsToCanvas.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class Tag : IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public Tag()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      // The second figure, after z M, lies within the first: its points span x 19.8 to 24.2,
      // inside the outer outline's 6 to 26.
      m_pathData.Add(Geometry.Parse("M25.3,6.7L17,6 6,17 15,26 26,15 25.3,6.7z M23.4,11.4C22.6,12.2 21.4,12.2 20.6,11.4 19.8,10.6 19.8,9.4 20.6,8.6 21.4,7.8 22.6,7.8 23.4,8.6 24.2,9.4 24.2,10.6 23.4,11.4z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      // The square from 59,11 to 61,13 lies inside the outer figure from x 49 to 63, in the same
      // markup string.
      m_pathData.Add(Geometry.Parse("M63,9L56.7,9 49,16.7 55.3,23 62.9,15.4 63,9z M61,13L59,13 59,11 61,11 61,13z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
 
      // This call needs all four lists to be the same length, here four entries each.
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
