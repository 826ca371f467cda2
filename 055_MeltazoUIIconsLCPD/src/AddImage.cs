/*
 * Defines an icon of five default paths and four compact paths, mixing the default fill with
 * UI.BrushesGreen. One compact path has opacity 0.8, so it stays partly see-through. All entries
 * pass through the four parallel lists into one AddPathsToCanvas call, which picks each path's
 * canvas from its name.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
  public class AddImage: IconPresenter
  {
    private List<string> m_pathData = new List<string>();
    private List<double> m_pathOpacity = new List<double>();
    private List<string> m_pathName = new List<string>();
    private List<string> m_pathFill = new List<string>();

    public AddImage()
    {
      m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default0");
      
      m_pathData.Add(Geometry.Parse("M12.9,11.1C12.9,12.1 12,13 11,13 10,13 9,12.1 9,11.1 9,10.1 9.9,9.2 10.9,9.2 11.9,9.2 12.9,10 12.9,11.1z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default1");
      
      // The trailing "M22.1,22.8" starts a figure with no segments, so it adds nothing to the
      // filled area.
      m_pathData.Add(Geometry.Parse("M23,23L9,23 11.8,18.1 14.5,13.4 17.2,18.1 18.6,20.5 20,18.1 23,23z M22.1,22.8").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default2");
      
      m_pathData.Add(Geometry.Parse("M32,28L28,28 28,32 26,32 26,28 22,28 22,26 26,26 26,22 28,22 28,26 32,26 32,28z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesGreen");
      m_pathName.Add("Default3");
      
      // Paths are appended to their canvas's Children in list order, so this path is drawn above
      // the ones added before it.
      m_pathData.Add(Geometry.Parse("M20,26L18,26 16,26 8.1,26 6,26 6,23.6 6,8.1 6,6 8.1,6 23.6,6 26,6 26,8.1 26,16 26,18 26,20 24,20 24,18 24,16 24,8 8,8 8,24 16,24 18,24 20,24 20,26z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Default4");
      
      m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(0.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact0");
      
      m_pathData.Add(Geometry.Parse("M55,22L48,22 48,8 62,8 62,15 60,15 60,10 50,10 50,20 55,20 55,22z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact1");
      
      // Green entries keep their own key in Tag. When a Selected or Disabled state ends,
      // VisualStateManage makes them green again rather than the default brush.
      m_pathData.Add(Geometry.Parse("M64,21L61,21 61,24 59,24 59,21 56,21 56,19 59,19 59,16 61,16 61,19 64,19 64,21z").ToString(CultureInfo.InvariantCulture));
      m_pathOpacity.Add(1.0);
      m_pathFill.Add("UI.BrushesGreen");
      m_pathName.Add("Compact2");
      
      m_pathData.Add(Geometry.Parse("M58,14.7L58,16 58,17 58,18 57,18 56,18 55,18 55,19 50.9,19 56,12 58,14.7z").ToString(CultureInfo.InvariantCulture));
      // This opacity belongs to the path itself and multiplies with the control's 0.35 when
      // disabled, so the path shows at about 0.28.
      m_pathOpacity.Add(0.8);
      m_pathFill.Add("UI.BrushesDefault");
      m_pathName.Add("Compact3");
      
      AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
    }
  }
}
