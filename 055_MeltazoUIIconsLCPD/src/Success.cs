/*
 * Assembles one icon by appending one entry per path to four parallel lists and passing them to
 * the inherited AddPathsToCanvas as the constructor's last step. Default entries lie in a 32 by 32
 * square at the origin, and Compact entries lie in a 16 by 16 square spanning x 48 to 64 and y 8
 * to 24.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  public class Success : IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public Success()
    {
      // Opacity 0 keeps this rectangle invisible while its corners at 0,0 and 32,32 still match
      // the square that the visible Default path is drawn in.
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
      m_pathData.Add(Geometry.Parse("M16,5C9.9,5 5,9.9 5,16 5,22.1 9.9,27 16,27 22.1,27 27,22.1 27,16 27,9.9 22.1,5 16,5z M13.6,20.9L12.9,20.2 12.9,20.2 10,17.4 11.4,16 13.5,18.1 20.6,11 22,12.4 13.6,20.9z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesGreen"); m_pathName.Add("Default1");
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(0); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
      m_pathData.Add(Geometry.Parse("M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M54.9,19.5L51.6,16.2 53,14.8 54.8,16.6 59,12.4 60.4,13.8 54.9,19.5z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(1); m_pathFill.Add("UI.BrushesGreen"); m_pathName.Add("Compact1");
 
      AddPathsToCanvas(m_pathName,m_pathData,m_pathFill,m_pathOpacity);
    }
  }
}
