/*
 * Builds the low-charge battery, the same as BatteryFull except for the height of the level bar,
 * in 32-unit Default and 16-unit Compact sizes. Parallel lists collect each path's markup,
 * opacity, fill name and name before one AddPathsToCanvas call.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD

{
    public class BatteryLow : IconPresenter
	{
		List<string> m_pathData = new List<string>();
		List<double> m_pathOpacity = new List<double>();
		List<string> m_pathName = new List<string>();
		List<string> m_pathFill = new List<string>();
		public BatteryLow()
		{
// A transparent 32 by 32 square at the origin frames the Default paths.
m_pathData.Add( Geometry.Parse( "M32,32L0,32 0,0 32,0 32,32z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default0");

m_pathData.Add( Geometry.Parse( "M20,7L20,5 12,5 12,7 9,7 9,27 23,27 23,7 20,7z M21,25L11,25 11,9 21,9 21,25z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default1");

// The bar covers y 20..24, only 4 of the cavity's 16 units, against 14 in BatteryFull.
m_pathData.Add( Geometry.Parse( "M20,24L12,24 12,20 20,20 20,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Default2");

m_pathData.Add( Geometry.Parse( "M64,24L48,24 48,8 64,8 64,24z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 0.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact0");

m_pathData.Add( Geometry.Parse( "M58,11L58,9 54,9 54,11 51,11 51,23 61,23 61,11 58,11z M59,21L53,21 53,13 59,13 59,21z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact1");

// The Compact bar spans y 18..20, which is 2 of the 8-unit cavity between y 13 and 21.
m_pathData.Add( Geometry.Parse( "M58,20L54,20 54,18 58,18 58,20z" ).ToString(System.Globalization.CultureInfo.InvariantCulture));
m_pathOpacity.Add( 1.000000  );
m_pathFill.Add( "UI.BrushesDefault");
m_pathName.Add( "Compact2");


// Each list holds six entries here. A path added to one list but not the others would shift every
// later pairing.
AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
