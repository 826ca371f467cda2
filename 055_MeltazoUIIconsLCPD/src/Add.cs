/*
 * Defines a four-path icon, two paths per canvas, through the same parallel lists and one
 * AddPathsToCanvas call. The visible paths use the UI.BrushesGreen key, which VisualStateManage
 * restores from each path's Tag when the icon returns to its default state.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
  public class Add : IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public Add()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default0");
      
      // The outline spans 8..24 on both axes, so it is centred on the 32 by 32 canvas.
      m_pathData.Add(Geometry.Parse("M24,18L18,18 18,24 14,24 14,18 8,18 8,14 14,14 14,8 18,8 18,14 24,14 24,18z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesGreen");
      m_pathName.Add("Default1");
      
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact0");
      
      // This path spans 51..61 by 11..21. After the fixed shift of (-48, -8) it sits at 3..13 by
      // 3..13 on the 16 by 16 canvas, centred like its larger form.
      m_pathData.Add(Geometry.Parse("M61,17L57,17 57,21 55,21 55,17 51,17 51,15 55,15 55,11 57,11 57,15 61,15 61,17z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesGreen");
      m_pathName.Add("Compact1");
      
      AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
    }
  }
}
