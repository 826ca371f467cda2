/*
 * Defines one icon as five paths: for each path the constructor appends geometry text, opacity,
 * fill key and name to four parallel lists, then hands them once to the base AddPathsToCanvas.
 * That method turns each entry into a Path. Names containing "Compact" go to the 16 by 16 canvas
 * and the rest go to the 32 by 32 canvas.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
  public class About: IconPresenter
  {
    /// <summary>
    /// Entry i of each list describes the same path, so every Add below touches all four in step. A
    /// shorter list would make AddPathsToCanvas index past its end.
    /// </summary>
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public About()
    {
      // This is a full 32 by 32 square at opacity 0, so it covers the default canvas without
      // showing. The geometry is parsed and written back as invariant-culture text, which
      // AddPathsToCanvas parses again.
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default0");
      
      m_pathData.Add(Geometry.Parse("M16,8.7C16,7.8 16.8,7 17.7,7 18.6,7 19.4,7.8 19.4,8.7 19.4,9.6 18.6,10.4 17.7,10.4 16.8,10.4 16,9.6 16,8.7z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default1");
      
      m_pathData.Add(Geometry.Parse("M19.2,21C19.2,24.1,13.1,25,13.4,22.8L15.6,13.1C14.5,12.9 12.9,15 12.6,15.4 12.7,11.9 19,11 18.4,12.8L16.1,23C17.3,22.9,18.9,21.8,19.2,21z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default2");
      
      // This is the compact counterpart of the first square, spanning 48..64 by 8..24, the source
      // area that AddPathsToCanvas shifts onto the compact canvas.
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact0");
      
      m_pathData.Add(Geometry.Parse("M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M57,16L57,21 55,21 55,14.7 54,14 55,14 57,14 57,16z M57,13L55,13 55,11 57,11 57,13z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesBlue");
      m_pathName.Add("Compact1");
      
      // This runs after the implicit base constructor has already made the default canvas the
      // Child.
      AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
    }
  }
}
