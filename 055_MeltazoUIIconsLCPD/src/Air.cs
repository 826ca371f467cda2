/*
 * Defines an icon whose default drawing is one path made of three figures, while its compact
 * drawing is split into three separate paths. The entries go into four parallel lists, default
 * entries first. One AddPathsToCanvas call splits them between the canvases by name. Their order
 * therefore decides only the drawing order within each canvas, not where a path is placed.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
  public class Air: IconPresenter
  {
    /// <summary>
    /// Each entry comes from Geometry.Parse here, so a malformed string would throw in this
    /// constructor. It would never reach the message-box handling inside AddPathsToCanvas.
    /// </summary>
    private List<string> m_pathData = new List<string>();
    /// <summary>
    /// This is the opacity of each Path, from 0.0 (hidden) to 1.0. It is separate from the
    /// whole-control opacity set by the visual states.
    /// </summary>
    private List<double> m_pathOpacity = new List<double>();
    /// <summary>
    /// AddPathsToCanvas assigns each name to Path.Name and sends a path to the compact canvas only
    /// when the name contains "Compact" with that exact case.
    /// </summary>
    private List<string> m_pathName = new List<string>();
    /// <summary>
    /// A value here without "UI." would be looked up as a hex colour, and would fall back to
    /// UI.BrushesDefault if it matched nothing.
    /// </summary>
    private List<string> m_pathFill = new List<string>();
    
    public Air()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default0");
      
      // The three figures in one geometry become a single Path, so they share one Tag, one opacity
      // and one name.
      m_pathData.Add(Geometry.Parse("M16,13L5,13C4.4,13 4,12.6 4,12 4,11.4 4.4,11 5,11L16,11C16.7,11 17.2,10.9 17.5,10.6 17.8,10.3 18,9.9 18,9.4 18,8.6 17.5,7.4 16,7.4 15.6,7.4 15.2,7.6 15.1,7.8 15,7.9 15,8.1 15.1,8.2 15.2,8.3 15.4,8.4 15.9,8.4 16.4,8.3 16.9,8.7 17,9.3 17.1,9.9 16.7,10.3 16.1,10.4 14.9,10.5 14,10.2 13.4,9.4 12.9,8.7 12.9,7.8 13.3,6.9 13.8,6 14.8,5.4 16,5.4 18.6,5.4 20,7.5 20,9.5 20,10.5 19.6,11.3 19,12 18.5,12.5 17.6,13 16,13z M27,16C27.6,15.3 28,14.6 28,13.5 28,11.5 26.6,9.4 24,9.4 22.8,9.4 21.8,10 21.3,10.9 21,11.8 21,12.7 21.5,13.4 22,14.2 23,14.5 24.2,14.4 24.7,14.3 25.1,13.8 25.1,13.3 25,12.8 24.5,12.4 24,12.4 23.5,12.5 23.3,12.4 23.2,12.2 23.1,12.1 23.1,11.9 23.2,11.8 23.3,11.5 23.7,11.3 24.1,11.3 25.6,11.3 26.1,12.5 26.1,13.3 26.1,13.8 25.9,14.2 25.6,14.5 25.2,15 24.7,15 24,15L5,15C4.4,15 4,15.4 4,16 4,16.6 4.4,17 5,17L24,17C25.6,17,26.5,16.5,27,16z M20,22.9C20,21.9 19.6,20.9 19,20.2 18.5,19.7 17.6,19 16,19L5,19C4.4,19 4,19.4 4,20 4,20.6 4.4,21 5,21L16,21C16.7,21 17.2,21.2 17.5,21.6 17.8,21.9 18,22.4 18,22.9 18,23.7 17.5,25 16,25 15.6,25 15.2,24.8 15.1,24.6 15,24.5 15,24.3 15.1,24.2 15.2,24.1 15.4,24 15.9,24.1 16.4,24.2 16.9,23.8 17,23.2 17.1,22.7 16.7,22.2 16.1,22.1 14.9,22 14,22.3 13.4,23.1 12.9,23.8 12.9,24.7 13.3,25.6 13.8,26.5 14.8,27.1 16,27.1 18.6,27 20,24.9 20,22.9z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default1");
      
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact0");
      
      // Compact1 to Compact3 keep their own coordinates inside 48..64 by 8..24. Every compact path
      // gets the same (-48, -8) shift, so their positions relative to each other are preserved.
      m_pathData.Add(Geometry.Parse("M56.6,24C56.2,24 55.7,23.9 55.4,23.6 54.9,23.3 54.6,22.8 54.5,22.2 54.4,21.8 54.7,21.4 55.1,21.3 55.5,21.2 55.9,21.5 56,21.9 56,22.1 56.1,22.2 56.3,22.3 56.4,22.4 56.6,22.4 56.8,22.4 57.1,22.4 57.3,22.2 57.5,22 57.7,21.8 57.7,21.5 57.7,21.2 57.5,19.9 55.8,20 55.8,20L49.4,20C49,20 48.7,19.7 48.7,19.2 48.7,18.8 49,18.5 49.5,18.5L49.5,18.5 55.8,18.5C56.7,18.5 57.3,18.6 58,19 58.7,19.5 59.1,20.1 59.2,20.9 59.3,21.6 59.2,22.2 58.8,22.8 58.4,23.4 57.8,23.7 57.2,23.8 56.8,24 56.7,24 56.6,24z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact1");
      
      m_pathData.Add(Geometry.Parse("M52.8,14.6L49.3,14.6C48.9,14.6 48.6,14.3 48.6,13.8 48.6,13.3 48.9,13.1 49.3,13.1L52.9,13.1C53.8,13.1 54.5,12.6 54.6,11.8 54.8,11.3 54.4,10.7 53.8,10.6 53.5,10.5 53.1,10.8 53,11.2 53,11.6 52.6,11.8 52.2,11.8 51.8,11.7 51.5,11.3 51.6,10.9 51.8,9.7 52.9,8.9 54.1,9.1 55.5,9.4 56.3,10.7 56.1,12.1 55.8,14.6 52.9,14.6 52.8,14.6z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact2");
      
      // This path ends a curve at x 64.1, so after the shift it extends about 0.1 past the right
      // edge of the 16-wide compact canvas.
      m_pathData.Add(Geometry.Parse("M60.6,17.4L49.3,17.4C48.9,17.4 48.6,17 48.6,16.6 48.6,16.2 48.9,15.9 49.3,15.9L60.8,15.9C61.9,15.8 62.4,15.4 62.5,14.6 62.5,14.3 62.5,14.1 62.3,13.8 62.1,13.6 61.9,13.4 61.6,13.4 61.4,13.4 61.2,13.4 61.1,13.5 61,13.6 60.9,13.8 60.8,13.9 60.7,14.3 60.3,14.6 59.9,14.5 59.5,14.4 59.2,14 59.3,13.6 59.5,13.1 59.8,12.6 60.3,12.2 60.8,11.9 61.4,11.7 61.9,11.8 62.6,11.9 63.1,12.3 63.5,12.8 63.9,13.4 64.1,14 63.9,14.7 63.5,17.5 60.8,17.4 60.6,17.4z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact3");
      
      AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
    }
  }
}
