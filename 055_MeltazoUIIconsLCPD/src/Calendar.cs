/*
 * Builds an outlined box with a header strip in a 32-unit Default size and a 16-unit Compact size.
 * It fills index-matched lists that one AddPathsToCanvas call consumes.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD

{
    public class Calendar : IconPresenter
	{
		List<string> m_pathData = new List<string>();
		List<double> m_pathOpacity = new List<double>();
		List<string> m_pathName = new List<string>();
		List<string> m_pathFill = new List<string>();
		public Calendar()
		{
m_pathData.Add( Geometry.Parse( "M32,32L0,32 0,0 32,0 32,32z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default0");

// This band, x 8..24 and y 8..11 at opacity 0.7, exactly matches the header hole cut in the next
// path, so that hole shows partly filled.
m_pathData.Add( Geometry.Parse( "M24,11L8,11 8,8 24,8 24,11z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.700000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default1");

// This path has three subpaths. Under EvenOdd, the 8..24 by 8..11 header opening and the 9..23 by
// 13..24 body opening become holes.
m_pathData.Add( Geometry.Parse( "M26,6L6,6 6,13 7,13 7,26 25,26 25,13 26,13 26,6z M8,8L24,8 24,11 8,11 8,8z M23,24L9,24 9,13 23,13 23,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default2");

m_pathData.Add( Geometry.Parse( "M64,24L48,24 48,8 64,8 64,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact0");

// Compact has no separate band. Its header at y 10..14 stays solid, and only 52..60 by 14..20 is
// cut.
m_pathData.Add( Geometry.Parse( "M63,10L49,10 49,14 50,14 50,22 62,22 62,14 63,14 63,10z M60,20L52,20 52,14 60,14 60,20z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact1");


AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
