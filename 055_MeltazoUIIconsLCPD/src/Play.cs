/*
 * Builds a play icon from two sets of WPF path geometries, a 32-unit default set and a smaller
 * compact set, and adds every path of both sets to the canvas through AddPathToCanvas.
 */
using System.Windows.Shapes;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
    public class Play : IconPresenter
    {
        public Play() : base()
        {
            // A fully transparent square from 0,0 to 32,32 draws nothing but still spans the
            // icon's full 32-unit area.
            m_defaultPaths.Add(new Path { Data = Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z"), Opacity = 0.000000, Tag = "UI.BrushesDefault", Name = "default" });
            // Right-pointing triangle with its tip at 24,16 and its base from 9,7 to 9,25.
            m_defaultPaths.Add(new Path { Data = Geometry.Parse("M24,16L9,25 9,7 24,16z"), Opacity = 1.000000, Tag = "UI.BrushesGreen", Name = "default" });

            foreach (Path pth in m_defaultPaths)
            {
                AddPathToCanvas(pth);
            }

            // The compact transparent square spans 48,8 to 64,24, a 16-unit box offset from the
            // default area.
            m_compactPaths.Add(new Path { Data = Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z"), Opacity = 0.000000, Tag = "UI.BrushesDefault", Name = "compact" });
            m_compactPaths.Add(new Path { Data = Geometry.Parse(""), Opacity = 1.000000, Tag = "UI.BrushesGreen", Name = "compact" });
            m_compactPaths.Add(new Path { Data = Geometry.Parse("M61,16L51,22 51,10 61,16z"), Opacity = 1.000000, Tag = "UI.BrushesGreen", Name = "compact" });

            foreach (Path pth in m_compactPaths)
            {
                AddPathToCanvas(pth);
            }
        }

        private List<Path> m_compactPaths = new List<Path>();
        private List<Path> m_defaultPaths = new List<Path>();
    }
}
