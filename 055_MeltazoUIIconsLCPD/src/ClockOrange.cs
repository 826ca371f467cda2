/*
 * Builds a ring with two hands in a 32-unit Default size and a 16-unit Compact size, with every
 * visible path using the UI.BrushesOrange fill name. Paths are collected in index-matched lists
 * and passed to AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD

{
    public class ClockOrange : IconPresenter
	{
		List<string> m_pathData = new List<string>();
		List<double> m_pathOpacity = new List<double>();
		List<string> m_pathName = new List<string>();
		List<string> m_pathFill = new List<string>();
		public ClockOrange()
		{
m_pathData.Add( Geometry.Parse( "M32,32L0,32 0,0 32,0 32,32z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default0");

// The ring has an outer radius of 11 and an inner radius of 9 around (16,16). EvenOdd cuts out the
// inner circle, leaving a band 2 units wide.
m_pathData.Add( Geometry.Parse( "M16,5C9.9,5 5,9.9 5,16 5,22.1 9.9,27 16,27 22.1,27 27,22.1 27,16 27,9.9 22.1,5 16,5z M16,25C11,25 7,21 7,16 7,11 11,7 16,7 21,7 25,11 25,16 25,21 21,25 16,25z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesOrange");
m_pathName.Add( "Default1");

// The hands are a vertical bar from the centre up to y 10 and a diagonal toward the lower left
// that ends near (12,20).
m_pathData.Add( Geometry.Parse( "M12.7,20.7L11.3,19.3 15,15.6 15,10 17,10 17,16.4 12.7,20.7z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesOrange");
m_pathName.Add( "Default2");

m_pathData.Add( Geometry.Parse( "M64,24L48,24 48,8 64,8 64,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact0");

// Compact lists the hands before the ring, the reverse of the Default order. The vertical hand
// rises from about y 16 to 12.
m_pathData.Add( Geometry.Parse( "M57,16.2L54.2,19 52.8,17.6 55,15.4 55,12 57,12 57,16.2z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesOrange");
m_pathName.Add( "Compact1");

// The Compact ring has an outer radius of 7 and an inner radius of 5.5 around (56,16), leaving a
// band 1.5 units wide.
m_pathData.Add( Geometry.Parse( "M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M56,21.5C53,21.5 50.5,19 50.5,16 50.5,13 53,10.5 56,10.5 59,10.5 61.5,13 61.5,16 61.5,19 59,21.5 56,21.5z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesOrange");
m_pathName.Add( "Compact2");


AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
