/*
 * Defines an icon with two visible default paths and two visible compact paths, each set preceded
 * by a transparent square that spans its whole drawing area. All four lists are filled in step and
 * passed once to AddPathsToCanvas, which creates the Path objects and places them by name.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
  public class AmbientLight: IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public AmbientLight()
    {
      // This transparent square is still a Path, so each visual state recolours it along with the
      // rest. Its own opacity of 0 keeps it unseen in every state.
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture)); 
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default0");
      
      m_pathData.Add(Geometry.Parse("M20,25L20,26C20,26.5,19.5,27,19,27L18.9,27C18.9,27.2 19,27.3 19,27.5 19,28.3 18.5,29 18,29L14,29C13.5,29 13,28.4 13,27.6 13,27.4 13,27.2 13.1,27L13,27C12.5,27,12,26.5,12,26L12,25C12,24.5,12.5,24,13,24L19,24C19.5,24,20,24.5,20,25z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default1");
      
      // The second figure lies inside the first. Parsed geometry uses the even-odd fill rule by
      // default, so the overlap stays unfilled and the result is an outline.
      m_pathData.Add(Geometry.Parse("M16.1,3.4C11.2,3.4 7.2,7.4 7.2,12.3 7.2,15.5 8.3,18 11,19.6L11,22C11,22.6,11.4,23,12,23L20,23C20.6,23,21,22.6,21,22L21,19.6C23.7,18 25,15.5 25,12.3 25,7.4 21,3.4 16.1,3.4z M19.6,18.1C19.2,18.2,19,18.6,19,19L19,21 13,21 13,19C13,18.6 12.8,18.3 12.4,18.1 10,16.9 9.1,14.9 9.1,12.3 9.1,8.5 12.2,5.4 16,5.4 19.8,5.4 23,8.5 23,12.3 23,14.9 21.9,16.9 19.6,18.1z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default2");
      
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact0");
      
      // As in the default shape, the inner figure cuts a hole through the outer one under the
      // even-odd rule.
      m_pathData.Add(Geometry.Parse("M58.5,19L53.6,19C53.3,19,53.1,18.8,53.1,18.5L53.1,17C51.6,16.1 51.1,14.7 51.1,13 51.1,10.3 53.5,8 56.1,8 58.7,8 61.1,10.3 61.1,13 61.1,14.7 60.6,16.1 59.1,17L59.1,18.5C59,18.8,58.8,19,58.5,19z M54,18L58,18 58,17C58,16.8 58.1,16.6 58.3,16.5 59.6,15.9 60,14.4 60,13 60,10.9 58.1,9 56,9 53.9,9 52,10.9 52,13 52,14.4 52.4,15.9 53.7,16.5 53.9,16.6 54,16.8 54,17L54,18z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact1");
      
      // This path's extent of 53..59 by 20..23 lands at 5..11 by 12..15 on the compact canvas
      // after the (-48, -8) shift.
      m_pathData.Add(Geometry.Parse("M59,21C59,21.6,58.6,22,58,22L58,22C58,22.6,57.6,23,57,23L55,23C54.4,23 54,22.6 54,22 53.4,22 53,21.6 53,21 53,20.4 53.4,20 54,20L58,20C58.6,20,59,20.4,59,21z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact2");
      
      AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
    }
  }
}
