/*
 * Builds a battery icon in a 32-unit Default size and a 16-unit Compact size as four index-matched
 * lists that are handed to AddPathsToCanvas. Each path is parsed and then re-serialized with the
 * invariant culture, so its decimals print with '.'.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD

{
    public class BatteryFull : IconPresenter
	{
		/// <summary>
		/// The four lists are paired by index: data, opacity, name and fill. Every block below adds
		/// exactly one item to each list.
		/// </summary>
		List<string> m_pathData = new List<string>();
		List<double> m_pathOpacity = new List<double>();
		List<string> m_pathName = new List<string>();
		List<string> m_pathFill = new List<string>();
		public BatteryFull()
		{
m_pathData.Add( Geometry.Parse( "M32,32L0,32 0,0 32,0 32,32z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default0");

// The default EvenOdd fill rule of path markup turns the inner rectangle, 11..21 by 9..25, into a
// hole, leaving a wall 2 units wide.
m_pathData.Add( Geometry.Parse( "M20,7L20,5 12,5 12,7 9,7 9,27 23,27 23,7 20,7z M21,25L11,25 11,9 21,9 21,25z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default1");

// The bar fills y 10..24, which is 14 of the cavity's 16 units.
m_pathData.Add( Geometry.Parse( "M20,24L12,24 12,10 20,10 20,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default2");

// Compact box: a transparent square at x 48..64, y 8..24.
m_pathData.Add( Geometry.Parse( "M64,24L48,24 48,8 64,8 64,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact0");

m_pathData.Add( Geometry.Parse( "M58,11L58,9 54,9 54,11 51,11 51,23 61,23 61,11 58,11z M59,21L53,21 53,13 59,13 59,21z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact1");

m_pathData.Add( Geometry.Parse( "M58,20L54,20 54,14 58,14 58,20z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact2");


// The argument order is name, data, fill, opacity, which differs from the order of the field
// declarations.
AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
