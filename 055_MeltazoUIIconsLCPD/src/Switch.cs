/*
 * Builds a two-variant icon from index-aligned lists of markup, opacity, fill and name, which go
 * to the inherited AddPathsToCanvas once filled. Each variant has three entries: a transparent
 * square followed by two visible default-filled paths.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class Switch : IconPresenter
  {
    /// <summary>
    /// Entry i of this list belongs with entry i of the other three lists, and each Add group
    /// appends to all four so their counts stay equal.
    /// </summary>
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public Switch()
    {
      // Parsing and then serialising with the invariant culture gives markup text that does not
      // depend on the thread culture. A malformed string would throw here, during construction.
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      m_pathData.Add(Geometry.Parse("M21.1,22L7,22 7,20 21.1,20 21.1,17 27,21 21.1,25 21.1,22z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
      m_pathData.Add(Geometry.Parse("M11.9,10L25,10 25,12 11.9,12 11.9,15 6,11 11.9,7 11.9,10z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      m_pathData.Add(Geometry.Parse("M62,11L62,13 53,13 53,15 49,12 53,9 53,11 62,11z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
      // Compact2 spans y 17 to 23 and Compact1 spans y 9 to 15, so the two visible Compact paths
      // sit one above the other inside the 8 to 24 band.
      m_pathData.Add(Geometry.Parse("M59,19L59,17 63,20 59,23 59,21 50,21 50,19 59,19z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact2");
 
      // All twelve Add calls have run by this point, so each list holds six entries in matching
      // order.
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
