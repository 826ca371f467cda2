/*
 * Draws a green round badge with a check mark plus a small default-filled triangle at the
 * bottom-right corner, in a 0–32 Default set and a 48–64 Compact set. Three entries per set go
 * into four parallel lists, handed to AddPathsToCanvas in one call at the end.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;

    public class StartVerificationOnly : IconPresenter
    {
        List<string> m_pathData = new List<string>();
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();

        public StartVerificationOnly()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Two figures: a round outline cut away on its lower right between (21,17.4) and
            // (21,24.7), where the triangle of the next entry sits, and a check mark inside it;
            // under path markup's default even-odd fill rule their overlap stays unfilled.
            m_pathData.Add(Geometry.Parse("M21,17.4L25.2,19.9C25.7,18.7 26,17.3 26,15.9 26,10.4 21.5,5.9 16,5.9 10.5,5.9 6,10.5 6,16 6,21.5 10.5,26 16,26 17.8,26 19.5,25.5 21,24.7L21,17.4z M8.5,16.7L10.2,15 13.7,18.5 21.8,10.2 23.4,11.9 13.6,21.9 8.5,16.7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Default1");

            // Triangle (32,26.5), (23,32), (23,21) touches the right and bottom edges of the 32
            // box.
            m_pathData.Add(Geometry.Parse("M32,26.5L23,32 23,21 32,26.5z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M56,14.3L59.5,16.3C59.8,15.6 60,14.8 60,14 60,10.7 57.3,8 54,8 50.7,8 48,10.7 48,14 48,17.3 50.7,20 54,20 54.7,20 55.4,19.9 56,19.6L56,14.3z M53.3,16.8L51.9,15.4 50.5,14 51.9,12.6 53.3,14 56.1,11.2 57.5,12.6 54.7,15.4 53.3,16.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Compact1");

            // The compact tip (64,20) touches the compact box's right edge; its base is 8 units
            // tall against 11 in the Default set.
            m_pathData.Add(Geometry.Parse("M64,20L57,24 57,16 64,20z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
