/*
 * Builds seven vector icons as subclasses of IconPresenter, each described entirely in its
 * constructor as rows of path data. Every row appends one entry to each of four parallel lists
 * (path markup, opacity, a fill key string and a path name), so index i in one list belongs with
 * index i in the others. Each path string goes through Geometry.Parse and back out through
 * ToString with the invariant culture before it is stored, so malformed markup throws during
 * construction. The inherited AddPathsToCanvas is called only after every row has been added, so
 * it receives the complete set. Rows come in two groups: names starting "Default" use coordinates
 * in a 32 by 32 frame, and names starting "Compact" use a 16 by 16 frame offset to x 48–64, y
 * 8–24.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Meltazo.UI.Icons;
using System.Windows.Resources;

namespace Meltazo.UI.Icons.LCPD
{
	/// <summary>
	/// Three Default rows and three Compact rows; in each size a green-filled lower shape sits
	/// under a default-filled ring.
	/// </summary>
	public class Explore : IconPresenter
	{
		/// <summary>
		/// Path markup, one string per row; the four list fields are instance fields whose
		/// initializers run before the constructor body, so they are empty and ready when the Add
		/// calls begin.
		/// </summary>
		List<String> m_pathData = new List<String>();	
		/// <summary>
		/// Opacity per row, index-matched with m_pathData: 0 for the bounding squares and 1 for
		/// drawn shapes here.
		/// </summary>
		List<double> m_pathOpacity = new List<double>();
		/// <summary>
		/// Row names; the prefix separates the Default and Compact groups and the digit counts from
		/// 0 within each group.
		/// </summary>
		List<String> m_pathName = new List<String>();
		/// <summary>
		/// Fill keys kept as plain strings such as "UI.BrushesGreen"; nothing here resolves them,
		/// they are only passed on to AddPathsToCanvas.
		/// </summary>
		List<String> m_pathFill = new List<String>();
				
		/// <summary>
		/// Adds rows in a fixed order, Default group first, then Compact, and each group begins
		/// with its bounding square at index 0.
		/// </summary>
		public Explore()
		{
			// Square from (0,0) to (32,32) at opacity 0, spanning the whole Default frame; the
			// visible shapes below stay between x 8.5 and 23.9, well inside it.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			// Green shape hanging under the ring: it starts at (13.6,15.3), curves to (19.1,15.2)
			// and narrows to a point at (16.3,28).
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M13.6,15.3C14.3,16 15.3,16.4 16.3,16.4 17.4,16.4 18.4,16 19.1,15.2L22,18.1 16.3,28 10.7,18.2 13.6,15.3z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesGreen"); m_pathName.Add("Default1");
			// Ring around roughly (16.2,12.5): outer edge about 7.7 from the center (16.2 − 8.5),
			// inner edge about 3.9 (16.2 − 12.3), opening at the bottom where the green shape
			// sits.
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M9.6,16.5L9.4,16C8.9,14.9 8.5,13.7 8.5,12.5 8.5,8.2 12,4.8 16.2,4.8 20.5,4.8 23.9,8.3 23.9,12.5 23.9,13.8 23.6,15 23,16L22.8,16.4 20,13.5C20.1,13.2 20.1,12.9 20.1,12.5 20.1,10.4 18.4,8.6 16.2,8.6 14.1,8.6 12.3,10.3 12.3,12.5 12.3,12.9 12.4,13.2 12.4,13.6L9.6,16.5z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
			// Compact bounding square, 64 − 48 = 16 wide and 24 − 8 = 16 tall, also at opacity 0;
			// Compact rows carry their own absolute coordinates in this offset box instead of
			// reusing the Default paths.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Smaller green point, ending at (56.4,23) on the bottom edge of the Compact box.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M54.8,15.8C55.2,16.2 55.7,16.4 56.3,16.4 56.9,16.4 57.5,16.1 57.9,15.7L59.5,17.3 56.4,23 53.2,17.5 54.8,15.8z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesGreen"); m_pathName.Add("Compact1");
			// Compact ring around roughly (56.4,14.3), outer edge about 4.4 from the center and
			// inner edge about 2.1.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M52.6,16.5L52.5,16.3C52.2,15.7 52,15 52,14.3 52,11.9 54,9.9 56.4,9.9 58.8,9.9 60.8,11.9 60.8,14.3 60.8,15 60.6,15.7 60.3,16.3L60.2,16.5 58.6,14.9C58.6,14.7 58.7,14.5 58.7,14.4 58.7,13.2 57.7,12.2 56.5,12.2 55.3,12.2 54.3,13.2 54.3,14.4 54.3,14.6 54.3,14.8 54.4,15L52.6,16.5z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact2");

			// Arguments go in name, data, fill, opacity order, not declaration order; name, data
			// and fill are all List<String>, so swapping any two of them still compiles but pairs
			// the wrong values.
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}

	/// <summary>
	/// Same row layout as Explore, with a blue circular overlay in the lower right and a
	/// default-filled shape of stacked elliptical bands.
	/// </summary>
	public class ExportDatabase : IconPresenter
	{
		List<String> m_pathData = new List<String>();	
		List<double> m_pathOpacity = new List<double>();
		List<String> m_pathName = new List<String>();
		List<String> m_pathFill = new List<String>();
				
		public ExportDatabase()
		{
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			// Blue circle of radius 6 centered at (26,26), spanning 20 to 32 on each axis, with an
			// arrow cut into it whose head is drawn at (29,24)–(29,29)–(24,29).
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M32,26C32,29.3 29.3,32 26,32 22.7,32 20,29.3 20,26 20,24.7 20.4,23.5 21.1,22.5L25.8,27.2 24,29 29,29 29,24 27.2,25.8 22.5,21.1C23.5,20.4 24.7,20 26,20 29.3,20 32,22.7 32,26z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesBlue"); m_pathName.Add("Default1");
			// Three subpaths: the outer body and two band strips at y 9.9–11.2 and 14–15.3; the
			// body's edge bends back around (18,26) to (25,18) so it stays clear of the blue
			// circle.
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M18,26L17,26 17,23C17.6,23 18.1,22.9 18.7,22.9 18.9,22.4 19.2,21.9 19.5,21.4L19.7,21.1 19.4,20.8 20.1,20.3C18.9,20.5 17.5,20.7 16,20.7 12.7,20.7 9.9,20.1 8.3,19.1L8.3,17.8C9.9,18.7 12.7,19.4 16,19.4 19.3,19.4 22.1,18.8 23.7,17.8L23.7,18.3C24.1,18.2,24.5,18.1,25,18L25,17.4 25,13.5 25,9.5 25,8.9 25,8.2 25,8.2C25,8.2 25,8.2 25,8.2 25,6.4 21,5 16,5 11,5 7,6.4 7,8.2 7,8.2 7,8.2 7,8.2L7,8.2 7,8.8 7,9.4 7,13.5 7,17.4 7,19.1 7,19.7C7,21.4,10.5,22.7,15,22.9L15,25.9 7,25.9 7,27.9 18.3,27.9C18.1,27.4,18,26.7,18,26z M8.3,9.9C9.9,10.8 12.7,11.5 16,11.5 19.3,11.5 22.1,10.9 23.7,9.9L23.7,11.2C22.1,12.1 19.3,12.8 16,12.8 12.7,12.8 9.9,12.2 8.3,11.2L8.3,9.9z M8.3,14C9.9,14.9 12.7,15.6 16,15.6 19.3,15.6 22.1,15 23.7,14L23.7,15.3C22.1,16.2 19.3,16.9 16,16.9 12.7,16.9 9.9,16.3 8.3,15.3L8.3,14z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Blue shape of radius 4 around (60,20) whose lower-right quarter is squared off at
			// (64,24); the second subpath draws the inner triangle.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M60,16C57.8,16 56,17.8 56,20 56,22.2 57.8,24 60,24L64,24 64,20C64,17.8,62.2,16,60,16z M63,23L58.9,23 63,19 63,23z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesBlue"); m_pathName.Add("Compact1");
			// Compact banded body, 12 wide (49 to 63); its right and lower edges curve back near
			// (54.8,23) and (63,14.9) to leave room for the blue shape.
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M54.1,21.1C52.4,20.9,50.9,20.5,50,20L50,19C50.9,19.5 52.3,19.9 54,20.1 54,20.1 54,20 54,20 54,19.3 54.1,18.7 54.3,18.1 52.5,18 50.9,17.5 50,17L50,16C51,16.6 52.7,17 54.7,17.2 55.2,16.3 55.9,15.6 56.7,15 56.5,15 56.2,15 56,15 53.4,15 51.2,14.5 50,13.8L50,12.8C51.2,13.5 53.5,14 56,14 58.5,14 60.8,13.5 62,12.8L62,13.8C61.8,13.9 61.5,14 61.3,14.2 61.9,14.3 62.5,14.6 63,14.9L63,12.6 63,12 63,11.5 63,11.5C63,11.5 63,11.5 63,11.5 63,10.1 59.9,9 56,9 52.1,9 49,10.1 49,11.5 49,11.5 49,11.5 49,11.5L49,11.5 49,12 49,12.5 49,15.7 49,18.7 49,20 49,20.5C49,21.7 51.5,22.8 54.8,23 54.5,22.4 54.2,21.8 54.1,21.1z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact2");

			// Sends the finished lists; the row count per group (three here) is whatever the Add
			// calls above produced.
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}

	/// <summary>
	/// Reuses ExportDatabase's blue circle geometry in both sizes, but in the Compact group the
	/// blue shape is the last row rather than index 1.
	/// </summary>
	public class ExportFile : IconPresenter
	{
		List<String> m_pathData = new List<String>();	
		List<double> m_pathOpacity = new List<double>();
		List<String> m_pathName = new List<String>();
		List<String> m_pathFill = new List<String>();
				
		public ExportFile()
		{
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M32,26C32,29.3 29.3,32 26,32 22.7,32 20,29.3 20,26 20,24.7 20.4,23.5 21.1,22.5L25.8,27.2 24,29 29,29 29,24 27.2,25.8 22.5,21.1C23.5,20.4 24.7,20 26,20 29.3,20 32,22.7 32,26z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesBlue"); m_pathName.Add("Default1");
			// Page outline from (7,5) to (25,27) with the folded corner cut between (20,5) and
			// (25,10); its lower-right edge curves in at (18,26) to (25,18.1) around the blue
			// circle.
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M18,26C18,21.9,21.1,18.6,25,18.1L25,10 20,5 7,5 7,27 18.1,27C18,26.7,18,26.3,18,26z M19,7.4L19,6 24,11 22.6,11 19,11 19,7.4z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Compact page from (48,8) to (60,22), folded corner 4 units deep (56,8 to 60,12),
			// curving in toward (54,20) around the blue shape.
			m_pathData.Add(System.Windows.Media.Geometry.Parse(@"M54,20C54,16.7,56.7,14,60,14L60,12 56,8 48,8 48,22 54.4,22C54.1,21.4,54,20.7,54,20z M55,9L59,13 55,13 55,9z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
			// Same blue geometry as ExportDatabase's Compact1, placed last in this group.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M60,16C57.8,16 56,17.8 56,20 56,22.2 57.8,24 60,24L64,24 64,20C64,17.8,62.2,16,60,16z M63,23L58.9,23 63,19 63,23z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesBlue"); m_pathName.Add("Compact2");

			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}

	/// <summary>
	/// Plainest icon here: each group holds only its bounding square and one page outline, with no
	/// colored row.
	/// </summary>
	public class FileAdd : IconPresenter
	{
		List<String> m_pathData = new List<String>();	
		List<double> m_pathOpacity = new List<double>();
		List<String> m_pathName = new List<String>();
		List<String> m_pathFill = new List<String>();
				
		public FileAdd()
		{
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			// Page 18 wide (7 to 25) and 22 tall (5 to 27); the second subpath draws the fold
			// triangle with its corner at (19,6).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M20,5L7,5 7,27 25,27 25,10 20,5z M22.6,11L19,11 19,7.4 19,6 24,11 22.6,11z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Compact page 12 wide (50 to 62) and 14 tall (9 to 23), with the fold triangle at
			// (57,10) to (61,14).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M58,9L50,9 50,23 62,23 62,13 58,9z M57,14L57,10 61,14 57,14z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");

			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}

	/// <summary>
	/// Two overlapping page outlines per group, both default-filled at full opacity.
	/// </summary>
	public class FileCopy : IconPresenter
	{
		List<String> m_pathData = new List<String>();	
		List<double> m_pathOpacity = new List<double>();
		List<String> m_pathName = new List<String>();
		List<String> m_pathFill = new List<String>();
				
		public FileCopy()
		{
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			// Back page from (14,4) to (28,21); its lower-left edge steps in through (14.9,9) and
			// (20,14) so it stops where the front page's folded corner sits.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M24.1,4L14,4 14,9 14.9,9 20,14 20,21 28,21 28,7.9 24.1,4z M23,9L23,5 27,9 23,9z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
			// Front page from (4,11) to (18,28), added after the back page with a fold triangle at
			// (13,12) to (17,16).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M14.1,11L4,11 4,28 18,28 18,14.9 14.1,11z M13,16L13,12 17,16 13,16z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Compact back page from (55,8) to (64,20), stepping in at (55,11.2) and (59,15.2)
			// around the front page.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M60,8L55,8 55,11.2 59,15.2 59,20 64,20 64,12 60,8z M59,13L59,9 63,13 59,13z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
			// Compact front page from (48,12) to (57,24).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M53,12L48,12 48,24 57,24 57,16 53,12z M52,17L52,13 56,17 52,17z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact2");

			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}

	/// <summary>
	/// The only icon here with 0.4 opacity rows and four rows per group: an opaque front panel, a
	/// translucent back panel and a full-opacity outline on that back panel.
	/// </summary>
	public class FileOpen : IconPresenter
	{
		List<String> m_pathData = new List<String>();	
		List<double> m_pathOpacity = new List<double>();
		List<String> m_pathName = new List<String>();
		List<String> m_pathFill = new List<String>();
				
		public FileOpen()
		{
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			// Opaque slanted panel: its top edge runs from (10,14) to (28,14), and its bottom edge
			// from (6,26) to (24,26) is shifted 4 units left.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M6,26L10,14 28,14 24,26 6,26z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
			// Back panel at opacity 0.4, from (5,7) up to the tab at (13,7)–(14,9) and across to x
			// 23, its lower edge sloping from (9,13) down to (5,25).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M5,25L5,7 13,7 14,9 23,9 23,13 9,13 5,25z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0.4)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default2");
			// Full-opacity strip along the back panel's left and top edges, 1 unit thick (x 5 to
			// 6, y 7 to 8), so that edge stays crisp over the translucent fill.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M12.4,8L13.4,10 22,10 22,13 23,13 23,9 14,9 13,7 13,7 5,7 5,25 6,22 6,8 12.4,8").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default3");
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Compact slanted panel from (52,15)–(63,15) down to (49,22)–(60,22).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M49,22L52,15 63,15 60,22 49,22z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
			// Compact back panel at 0.4 opacity, between x 49 and 60 with a tab at (53.8,11) to
			// (55,12).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M60,13.8L51.1,13.8 49,19 49,11 53.8,11 55,12 60,12 60,13.8z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0.4)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact2");
			// Compact full-opacity edge strip over the translucent panel, again 1 unit thick along
			// x 49–50 and y 11–12.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M59,13L54.5,13 53.5,12 50,12 50,16.5 49,19 49,11 54,11 55,12 60,12 60,13.8 59,13.8 59,13z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact3");

			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}

	/// <summary>
	/// Page outline plus a red-filled rectangle that overlaps the page's left edge in each size.
	/// </summary>
	public class FilePDF : IconPresenter
	{
		List<String> m_pathData = new List<String>();	
		List<double> m_pathOpacity = new List<double>();
		List<String> m_pathName = new List<String>();
		List<String> m_pathFill = new List<String>();
				
		public FilePDF()
		{
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			// Page from (7,5) to (25,27) with a notch cut out between y 7 and 15 reaching in to x
			// 17, which leaves room for the red rectangle.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M20,5L7,5 7,7 17,7 17,15 7,15 7,27 25,27 25,10 20,5z M24,11L22.6,11 19,11 19,7.4 19,6 19,6 24,11 24,11z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
			// Red rectangle 10 wide (5 to 15) and 4 tall (9 to 13), inside the notch and sticking
			// 2 units past the page edge at x 7.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M15,13L5,13 5,9 15,9 15,13z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesRed"); m_pathName.Add("Default2");
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Compact page from (50,9) to (62,23), notched from y 11 to 16 in to x 56.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M58,9L50,9 50,11 56,11 56,16 50,16 50,23 62,23 62,13 58,9z M57,14L57,10 61,14 57,14z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");
			// Compact red rectangle 6 by 3, from (49,12) to (55,15), inside that notch and 1 unit
			// past the page edge.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M55,15L49,15 49,12 55,12 55,15z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesRed"); m_pathName.Add("Compact2");

			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}

	/// <summary>
	/// One visible row per group; the magnifier is drawn as extra subpaths in the same string as
	/// the page rather than as a separate row.
	/// </summary>
	public class FilePreview : IconPresenter
	{
		List<String> m_pathData = new List<String>();	
		List<double> m_pathOpacity = new List<double>();
		List<String> m_pathName = new List<String>();
		List<String> m_pathFill = new List<String>();
				
		public FilePreview()
		{
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default0");
			// Four subpaths: the page, a lens about 4.5 in radius around (17.7,17.4) whose handle
			// runs down to (9.8,23.6)–(11.2,25), the fold triangle, and an inner circle of radius
			// 2.5 (20.2 − 17.7).
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M20,5L7,5 7,27 25,27 25,10 20,5z M17.7,22C16.7,22,15.8,21.7,15.1,21.2L11.2,25 9.8,23.6 13.8,19.6C13.4,19 13.2,18.2 13.2,17.4 13.2,14.9 15.2,12.9 17.7,12.9 20.2,12.9 22.2,14.9 22.2,17.4 22.2,19.9 20.2,22 17.7,22z M24,11L22.6,11 19,11 19,7.4 19,6 19,6 24,11 24,11z M20.2,17.5C20.2,18.9 19.1,20 17.7,20 16.3,20 15.2,18.9 15.2,17.5 15.2,16.1 16.3,15 17.7,15 19.1,15 20.2,16.1 20.2,17.5z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Default1");
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(0)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact0");
			// Compact page from (50,9) to (62,23) with a lens around (57.5,15.5) whose handle ends
			// at (50.9,20.7)–(52.3,22), plus its inner circle.
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M58,9L50,9 50,23 62,23 62,13 58,9z M60.1,17.9C58.9,19.1,57.2,19.2,55.9,18.5L52.3,22 50.9,20.7 54.5,17.1C53.8,15.7 54,14 55.1,12.9 56.4,11.5 58.6,11.5 60,12.9 61.3,14.3 61.3,16.5 60.1,17.9z M56.1,14C55.3,14.8 55.3,16 56.1,16.8 56.9,17.6 58.1,17.6 58.9,16.8 59.7,16 59.7,14.8 58.9,14 58.1,13.2 56.9,13.2 56.1,14z").ToString(System.Globalization.CultureInfo.InvariantCulture)); m_pathOpacity.Add(System.Convert.ToDouble(1)); m_pathFill.Add("UI.BrushesDefault"); m_pathName.Add("Compact1");

			// Hands over two rows per group, the bounding square and the combined page-and-lens
			// path.
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
