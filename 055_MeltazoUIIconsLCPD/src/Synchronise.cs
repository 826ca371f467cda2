/*
 * Builds an icon with exactly two entries per variant: a transparent rectangle covering the
 * variant's square, then one visible default-filled path. The four lists are filled in step, so
 * that index i refers to one path, and are passed to the inherited AddPathsToCanvas at the end of
 * the constructor. The Default square runs from 0 to 32, and the Compact square runs from x 48 to
 * 64 and y 8 to 24.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class Synchronise : IconPresenter
  {
    /// <summary>
    /// Because the markup for each path is parsed in the constructor, this list holds
    /// invariant-culture text rather than the literals as written.
    /// </summary>
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public Synchronise()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      // This one markup string holds two figures, each closed by z before the next M begins. Both
      // figures therefore share a single opacity, fill and name entry instead of taking two list
      // slots.
      m_pathData.Add(Geometry.Parse("M20.9,21.9C19.6,22.8 18,23.3 16.4,23.3 12.2,23.3 8.7,19.9 8.7,15.6 8.7,15 8.8,14.5 8.9,13.9L9.7,16 10.6,13.9 9.2,10.3 5.6,11.7 4.7,13.8 7.1,12.9C6.8,13.8 6.7,14.7 6.7,15.7 6.7,21 11,25.4 16.4,25.4 18.4,25.4 20.4,24.8 22,23.6 22.4,23.3 22.5,22.7 22.2,22.2 22,21.7 21.3,21.6 20.9,21.9z M25.6,18.7C25.9,17.7 26.1,16.7 26.1,15.6 26.1,10.3 21.8,5.9 16.4,5.9 14.2,5.9 12.2,6.6 10.5,7.9 10.1,8.2 10,8.9 10.3,9.3 10.6,9.7 11.3,9.8 11.7,9.5 13.1,8.4 14.7,7.9 16.4,7.9 20.6,7.9 24.1,11.3 24.1,15.6 24.1,16.3 24,16.9 23.8,17.5L23.1,15.4 22.1,17.5 23.3,21.1 27,20 28,17.9 25.6,18.7z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      // This Compact counterpart of Default1 spans about x 49 to 63 and y 9.8 to 22.3, again as
      // two figures in one string.
      m_pathData.Add(Geometry.Parse("M59.1,20.2C58.2,20.8 57.2,21.1 56.2,21.1 53.4,21.1 51.2,18.8 51.2,16.1 51.2,15.7 51.2,15.4 51.3,15L52.4,15.7 51.5,12.6 49,13.5 50.1,14.2C49.9,14.8 49.8,15.4 49.8,16 49.8,19.5 52.6,22.3 56.1,22.3 57.4,22.3 58.7,21.9 59.8,21.1 60.1,20.9 60.2,20.5 59.9,20.2 59.8,20 59.3,20 59.1,20.2z M62.1,18.1C62.3,17.5 62.4,16.8 62.4,16.1 62.4,12.6 59.6,9.8 56.1,9.8 54.7,9.8 53.3,10.3 52.2,11.1 51.9,11.3 51.9,11.7 52.1,12 52.3,12.3 52.7,12.3 53,12.1 53.9,11.4 55,11 56.1,11 58.9,11 61.1,13.3 61.1,16 61.1,16.4 61,16.9 60.9,17.3L59.5,16.5 60.6,19.7 63,18.9 62.1,18.1z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
 
      // Each list holds four entries here: Default0, Default1, Compact0 and Compact1.
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
