/*
 * Builds a two-size icon of a filled wedge under an open arc. The wedge uses the UI.BrushesBlue
 * fill name and the arc uses UI.BrushesDefault. The geometry matches Carto path for path, and only
 * the wedge's fill name differs. Paths pass through index-matched lists into AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD

{
    public class Capture : IconPresenter
	{
		List<string> m_pathData = new List<string>();
		List<double> m_pathOpacity = new List<double>();
		List<string> m_pathName = new List<string>();
		List<string> m_pathFill = new List<string>();
		public Capture()
		{
m_pathData.Add( Geometry.Parse( "M32,32L0,32 0,0 32,0 32,32z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default0");

// The wedge has a curved top between (13.6,15.3) and (19.1,15.2) and narrows to a point at
// (16.3,28).
m_pathData.Add( Geometry.Parse( "M13.6,15.3C14.3,16 15.3,16.4 16.3,16.4 17.4,16.4 18.4,16 19.1,15.2L22,18.1 16.3,28 10.7,18.2 13.6,15.3z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesBlue");
m_pathName.Add( "Default1");

// The arc is a thick ring around about (16.2,12.5), with an outer radius near 7.7 and an inner
// radius near 3.9. It is open at the bottom, where its cut ends run parallel to the wedge's
// slanted sides.
m_pathData.Add( Geometry.Parse( "M9.6,16.5L9.4,16C8.9,14.9 8.5,13.7 8.5,12.5 8.5,8.2 12,4.8 16.2,4.8 20.5,4.8 23.9,8.3 23.9,12.5 23.9,13.8 23.6,15 23,16L22.8,16.4 20,13.5C20.1,13.2 20.1,12.9 20.1,12.5 20.1,10.4 18.4,8.6 16.2,8.6 14.1,8.6 12.3,10.3 12.3,12.5 12.3,12.9 12.4,13.2 12.4,13.6L9.6,16.5z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default2");

m_pathData.Add( Geometry.Parse( "M64,24L48,24 48,8 64,8 64,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact0");

// The Compact wedge has its tip at (56.4,23) and keeps the Blue fill name used in Default.
m_pathData.Add( Geometry.Parse( "M54.8,15.8C55.2,16.2 55.7,16.4 56.3,16.4 56.9,16.4 57.5,16.1 57.9,15.7L59.5,17.3 56.4,23 53.2,17.5 54.8,15.8z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesBlue");
m_pathName.Add( "Compact1");

// The Compact arc sits around about (56.4,14.3), with an outer radius near 4.4.
m_pathData.Add( Geometry.Parse( "M52.6,16.5L52.5,16.3C52.2,15.7 52,15 52,14.3 52,11.9 54,9.9 56.4,9.9 58.8,9.9 60.8,11.9 60.8,14.3 60.8,15 60.6,15.7 60.3,16.3L60.2,16.5 58.6,14.9C58.6,14.7 58.7,14.5 58.7,14.4 58.7,13.2 57.7,12.2 56.5,12.2 55.3,12.2 54.3,13.2 54.3,14.4 54.3,14.6 54.3,14.8 54.4,15L52.6,16.5z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact2");


AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
