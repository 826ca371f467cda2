/*
 * Builds a page-and-badge icon at 32-unit Default and 16-unit Compact sizes. Each size has a
 * transparent frame, a half-opaque UI.BrushesRed disc, a UI.BrushesDefault page and a
 * UI.BrushesRed badge. Each badge has a hole matching its disc, so the disc fills that hole, and
 * the page outline is notched where the badge overlaps it. One AddPathsToCanvas call consumes the
 * index-matched lists.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD

{
    public class Certificate : IconPresenter
	{
		List<string> m_pathData = new List<string>();
		List<double> m_pathOpacity = new List<double>();
		List<string> m_pathName = new List<string>();
		List<string> m_pathFill = new List<string>();
		public Certificate()
		{
m_pathData.Add( Geometry.Parse( "M32,32L0,32 0,0 32,0 32,32z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default0");

// This disc has radius 3 around (26,22) at opacity 0.5. It is the same circle as the hole in
// Default3.
m_pathData.Add( Geometry.Parse( "M29,22C29,23.7 27.7,25 26,25 24.3,25 23,23.7 23,22 23,20.3 24.3,19 26,19 27.7,19 29,20.3 29,22z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.500000  );
m_pathFill.Add( "UI.BrushesRed");
m_pathName.Add( "Default1");

// The page spans x 7..25 and y 5..27. Its lower right follows a bumpy line from (25,14.2) to
// (19.9,27) that keeps clear of the badge. Under EvenOdd, the small triangle subpath at 19..24 by
// 6..11 is cut out as a fold mark.
m_pathData.Add( Geometry.Parse( "M20,24.5C19.1,24.1 18,23.4 18,22 18,20.6 19.1,19.9 20,19.5 19.7,18.6 19.4,17.4 20.4,16.4 20.8,16 21.5,15.7 22.1,15.7 22.6,15.7 23.1,15.8 23.5,16 23.8,15.4 24.2,14.6 25,14.2L25,10 20,5 7,5 7,27 19.9,27C19.5,26.1,19.7,25.2,20,24.5z M19,7.4L19,6 24,11 22.6,11 19,11 19,7.4z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default2");

// The badge is a scalloped ring around (26,22) with two tabs running down to y 32. It touches the
// right and bottom edges of the Default box.
m_pathData.Add( Geometry.Parse( "M32,22C32,21.3 29.9,21.1 29.7,20.5 29.4,19.9 30.7,18.2 30.2,17.8 29.7,17.3 28.1,18.6 27.5,18.3 26.9,18.1 26.7,16 26,16 25.3,16 25.1,18.1 24.5,18.3 23.9,18.6 22.2,17.3 21.8,17.8 21.3,18.3 22.6,19.9 22.3,20.5 22.1,21.1 20,21.3 20,22 20,22.7 22.1,22.9 22.3,23.5 22.6,24.1 21.3,25.8 21.8,26.2 22.2,26.6 23.3,25.8 24,25.7L24,32 26,30 28,32 28,25.7C28.7,25.9 29.9,26.6 30.2,26.2 30.7,25.7 29.4,24.1 29.7,23.5 29.9,22.9 32,22.7 32,22z M26,25C24.3,25 23,23.7 23,22 23,20.3 24.3,19 26,19 27.7,19 29,20.3 29,22 29,23.7 27.7,25 26,25z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesRed");
m_pathName.Add( "Default3");

m_pathData.Add( Geometry.Parse( "M64,24L48,24 48,8 64,8 64,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact0");

// The Compact disc has radius 2 around (60.5,17.5), again at opacity 0.5.
m_pathData.Add( Geometry.Parse( "M60.5,19.5C59.4,19.5 58.5,18.6 58.5,17.5 58.5,16.4 59.4,15.5 60.5,15.5 61.6,15.5 62.5,16.4 62.5,17.5 62.5,18.6 61.6,19.5 60.5,19.5z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.500000  );
m_pathFill.Add( "UI.BrushesRed");
m_pathName.Add( "Compact1");

// The Compact page runs x 50..62 and y 9..23, with its lower right curving in around the badge.
m_pathData.Add( Geometry.Parse( "M58,23L50,23 50,9 58,9 62,13 62,13.3C61.5,13.1 61,13 60.5,13 60.3,13 60.2,13 60,13L57,10 57,14 57.7,14C56.7,14.8 56,16.1 56,17.5 56,19 56.8,20.4 58,21.2L58,23z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact2");

// The Compact badge reaches x 64 and y 24, the right and bottom edges of the Compact box.
m_pathData.Add( Geometry.Parse( "M64,17.5C64,15.6 62.4,14 60.5,14 58.6,14 57,15.6 57,17.5 57,18.9 57.8,20.1 59,20.7L59,24 60,24 60,22.7 61,22.7 61,24 62,24 62,20.7C63.2,20.1,64,18.9,64,17.5z M60.5,19.5C59.4,19.5 58.5,18.6 58.5,17.5 58.5,16.4 59.4,15.5 60.5,15.5 61.6,15.5 62.5,16.4 62.5,17.5 62.5,18.6 61.6,19.5 60.5,19.5z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesRed");
m_pathName.Add( "Compact3");


AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
