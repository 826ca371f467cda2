/*
 * Builds an icon from four parallel lists that are filled one path at a time and then passed to
 * the inherited AddPathsToCanvas. The Default variant has four entries and the Compact variant has
 * five. Both variants draw rings and a centre shape around one point: 16,16 for Default and 56,16
 * for Compact. In each variant, the middle ring is given opacity 0.7 while the other visible paths
 * use 1.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class Target : IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public Target()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      // Opacity 0.7 makes this ring lighter than the dot and the outer ring. Its two figures are
      // circles about 16,16 with radii 6 and 4, so the inner edge runs from 12 to 20.
      m_pathData.Add(Geometry.Parse("M16,10C12.7,10 10,12.7 10,16 10,19.3 12.7,22 16,22 19.3,22 22,19.3 22,16 22,12.7 19.3,10 16,10z M16,20C13.8,20 12,18.2 12,16 12,13.8 13.8,12 16,12 18.2,12 20,13.8 20,16 20,18.2 18.2,20 16,20z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0.7); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
      // This disc of radius 2 around 16,16 sits inside the 0.7 ring's inner edge, which has radius
      // 4.
      m_pathData.Add(Geometry.Parse("M18,16C18,17.1 17.1,18 16,18 14.9,18 14,17.1 14,16 14,14.9 14.9,14 16,14 17.1,14 18,14.9 18,16z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
      // This outer ring has radii 10 and 8 around 16,16, leaving a gap of 2 outside the 0.7 ring's
      // outer radius of 6.
      m_pathData.Add(Geometry.Parse("M16,6C10.5,6 6,10.5 6,16 6,21.5 10.5,26 16,26 21.5,26 26,21.5 26,16 26,10.5 21.5,6 16,6z M16,24C11.6,24 8,20.4 8,16 8,11.6 11.6,8 16,8 20.4,8 24,11.6 24,16 24,20.4 20.4,24 16,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default3");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      // The Compact list puts the centre dot first, a circle of radius 1 around 56,16, while the
      // Default list adds its dot after the 0.7 ring.
      m_pathData.Add(Geometry.Parse("M57,16C57,16.6 56.6,17 56,17 55.4,17 55,16.6 55,16 55,15.4 55.4,15 56,15 56.6,15 57,15.4 57,16z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
      // This outer Compact ring has radii 7 and 5.5 around 56,16, reaching the 49 to 63 span
      // inside the 48 to 64 square.
      m_pathData.Add(Geometry.Parse("M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M56,21.5C53,21.5 50.5,19 50.5,16 50.5,13 53,10.5 56,10.5 59,10.5 61.5,13 61.5,16 61.5,19 59,21.5 56,21.5z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact2");
      // This middle ring has radii 4 and 2.5 around 56,16 and uses the same 0.7 opacity as
      // Default1.
      m_pathData.Add(Geometry.Parse("M56,12C53.8,12 52,13.8 52,16 52,18.2 53.8,20 56,20 58.2,20 60,18.2 60,16 60,13.8 58.2,12 56,12z M56,18.5C54.6,18.5 53.5,17.4 53.5,16 53.5,14.6 54.6,13.5 56,13.5 57.4,13.5 58.5,14.6 58.5,16 58.5,17.4 57.4,18.5 56,18.5z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0.7); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact3");
      // This 2 by 2 square from 55,15 to 57,17 covers the same box as the round dot in Compact1
      // and is listed last.
      m_pathData.Add(Geometry.Parse("M57,17L55,17 55,15 57,15 57,17z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact4");
 
      // The lists now hold nine entries each, four Default and five Compact, in the order they
      // were added.
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
