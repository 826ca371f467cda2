/*
 * Draws a disc icon at two sizes. Each size has a transparent frame, a small hub circle and a
 * large disc with a cut-out, collected in index-matched lists and handed to AddPathsToCanvas.
 * Parsing and then calling ToString(InvariantCulture) keeps fractional coordinates such as 17.7
 * written with '.'.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD

{
    public class CD : IconPresenter
	{
		List<string> m_pathData = new List<string>();
		List<double> m_pathOpacity = new List<double>();
		List<string> m_pathName = new List<string>();
		List<string> m_pathFill = new List<string>();
		public CD()
		{
m_pathData.Add( Geometry.Parse( "M32,32L0,32 0,0 32,0 32,32z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default0");

// The hub is a loop of Bezier segments around (16,16), spanning roughly 13.7 to 18.3 in x.
m_pathData.Add( Geometry.Parse( "M17.7,15C18.3,16 17.9,17.2 17,17.7 16,18.3 14.8,17.9 14.3,17 13.7,16 14.1,14.8 15,14.3 16,13.7 17.2,14 17.7,15z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default1");

// The disc has radius 12 around (16,16), running x 4..28. Under the default EvenOdd rule, its
// second subpath is cut out: a band around the centre with two wedges that reach the rim at the
// upper left and lower right.
m_pathData.Add( Geometry.Parse( "M16,4C9.4,4 4,9.4 4,16 4,22.6 9.4,28 16,28 22.6,28 28,22.6 28,16 28,9.4 22.6,4 16,4z M17,19.8C15.3,20.3 13.4,19.6 12.5,18 11.6,16.4 11.9,14.4 13.1,13.2L8.9,8.9C10.1,7.7,11.7,6.8,13.4,6.3L15,12.1C16.7,11.6 18.6,12.3 19.5,13.9 20.4,15.5 20.1,17.5 18.9,18.7L23.2,23C22,24.2,20.4,25.1,18.7,25.6L17,19.8z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default2");

m_pathData.Add( Geometry.Parse( "M64,24L48,24 48,8 64,8 64,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact0");

// The Compact hub is the same shape at about half size, centred near (56,16).
m_pathData.Add( Geometry.Parse( "M57,15.4C57.3,16 57.1,16.7 56.6,17 56,17.3 55.3,17.1 55,16.6 54.7,16.1 54.9,15.3 55.4,15 56,14.7 56.7,14.9 57,15.4z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact1");

// The Compact disc has radius 7 around (56,16), running x 49..63, with the same band-and-wedge
// cut-out.
m_pathData.Add( Geometry.Parse( "M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M56.6,18.2C55.6,18.5 54.5,18.1 54,17.1 53.5,16.2 53.7,15 54.4,14.3L51.9,11.8C52.6,11.1,53.5,10.6,54.5,10.3L55.4,13.7C56.4,13.4 57.5,13.8 58,14.8 58.5,15.7 58.3,16.9 57.6,17.6L60.1,20.1C59.4,20.8,58.5,21.3,57.5,21.6L56.6,18.2z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact2");


AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
