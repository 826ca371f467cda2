/*
 * Builds an icon of stacked horizontal lines with a round badge at the lower right, in Default and
 * Compact variants. Each path adds markup, opacity, fill key and name to four index-aligned lists.
 * The line paths use the default fill key and the badge uses the blue key. The constructor ends by
 * passing the lists to AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class Overview : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public Overview()
        {
            // Invisible 32x32 frame at opacity 0.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Top line at full length: 16 wide from x 8 to 24, and 2 high at y 10–12.
            m_pathData.Add(Geometry.Parse("M24,12L8,12 8,10 24,10 24,12z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Middle line at y 15–17. Its lower edge stops at x 20.9, and a curve up to (24,16.1)
            // keeps the line clear of the badge below.
            m_pathData.Add(Geometry.Parse("M20.9,17L8,17 8,15 24,15 24,16.1C22.9,16.2,21.8,16.5,20.9,17z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Bottom line, shortened to end between x 16.5 and 17.5. At this height the badge
            // circle already reaches left to about x 19.
            m_pathData.Add(Geometry.Parse("M16.5,22L8,22 8,20 17.5,20C17.1,20.6,16.8,21.3,16.5,22z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // Badge: a circle of radius 7 centred at (25,25), built from four C segments, plus a
            // 2x5 stem at y 24–29 and a 2x2 dot at y 21–23 in the same geometry. With no F1 prefix
            // the markup uses the even-odd fill rule, so the stem and dot overlap the disc as
            // unfilled areas.
            m_pathData.Add(Geometry.Parse("M25,18C21.1,18 18,21.1 18,25 18,28.9 21.1,32 25,32 28.9,32 32,28.9 32,25 32,21.1 28.9,18 25,18z M26,29L24,29 24,24 26,24 26,29z M26,23L24,23 24,21 26,21 26,23z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default4");

            // Invisible Compact frame from (48,8) to (64,24).
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact middle line at y 14–16, ending at x 54 with a curve up to (56.1,14) around
            // the badge.
            m_pathData.Add(Geometry.Parse("M54,16L50,16 50,14 56.1,14C55.2,14.5,54.5,15.2,54,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Compact top line, 10 wide at y 10–12. It is added after the middle line, so the name
            // numbers here do not follow vertical order.
            m_pathData.Add(Geometry.Parse("M60,12L50,12 50,10 60,10 60,12z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            // Compact bottom line, 3 wide at y 18–20, with its right end curving between (53.2,18)
            // and (53,19.5).
            m_pathData.Add(Geometry.Parse("M53,19.5C53,19,53.1,18.5,53.2,18L50,18 50,20 53,20C53,19.8,53,19.7,53,19.5z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            // Compact badge of radius 4.5 around (59.5,19.5), reaching the frame's right and
            // bottom edges at 64 and 24. It holds a 1x4 stem and a dot of radius 1 centred at
            // (59.5,17).
            m_pathData.Add(Geometry.Parse("M59.5,15C57,15 55,17 55,19.5 55,22 57,24 59.5,24 62,24 64,22 64,19.5 64,17 62,15 59.5,15z M60,23L59,23 59,19 60,19 60,23z M59.5,18C58.9,18 58.5,17.6 58.5,17 58.5,16.4 58.9,16 59.5,16 60.1,16 60.5,16.4 60.5,17 60.5,17.6 60.1,18 59.5,18z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact4");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
