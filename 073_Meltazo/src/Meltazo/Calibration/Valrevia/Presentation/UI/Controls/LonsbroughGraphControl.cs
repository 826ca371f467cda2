/*
 * Hosts an OxyPlot graph and exports it. Print writes the plot to a PNG in the temp folder. The
 * copy handler applies a light style with black text and undefined backgrounds, copies the plot,
 * then applies the on-screen style again. The size of the model's DefaultColors picks the style
 * pair: more than three entries selects the colour pair, otherwise the black-and-white pair. Every
 * style method edits graphPlot.Model directly.
 */
using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using IView = Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView;
using System.Windows.Input;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using OxyPlot;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Controls
{
    /// <summary>
    /// Interaction logic for LonsbroughGraphControl.xaml
    /// </summary>
    public partial class LonsbroughGraphControl : UserControl, IView
    {
        public LonsbroughGraphControl()
        {
            InitializeComponent();
        }

		public void Print()
		{
			// GetTempPath ends with a directory separator, so plain concatenation gives a valid
			// path; each call overwrites the same 800 by 600 image.
			graphPlot.SaveBitmap(System.IO.Path.GetTempPath() + "Analysis.png", 800, 600, null);
		}

		private void cmdCopy_Click(object sender, RoutedEventArgs e)
		{
			if (graphPlot.Model.DefaultColors.Count > 3)
			{
				this.ConvertGraphToDefaultStyle();

			}
			else
			{
				this.ConvertGraphToBWmode();
			}
			// Copy runs while the light style is applied, so the copied image has black text and
			// borders rather than the on-screen colours.
			ApplicationCommands.Copy.Execute(null, graphPlot);
			// This reads DefaultColors after the first conversion; in the colour branch that list
			// was just replaced by a copy of BrushPalette.OxyColourPalette, so the palette's size
			// decides the restore path.
			if (graphPlot.Model.DefaultColors.Count > 3)
			{
				this.ConvertGraphToOnyxStyle();
			}
			else
			{
				this.ConvertGraphToOnyxBWmode();
			}
		}

		private void ConvertGraphToOnyxBWmode()
		{
			// Text and border colours come from GraphStyle's DefaultColour, with white tick lines;
			// backgrounds are not touched, so after a copy they stay Undefined.
			graphPlot.Model.PlotAreaBorderColor = this.ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
			graphPlot.Model.Legend().LegendTextColor = this.ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
			graphPlot.Model.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
			graphPlot.Model.TextColor = this.ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);

			for (int i = 0; i < graphPlot.Model.Axes.Count; i++)
			{
				graphPlot.Model.Axes[i].TicklineColor = OxyColors.White;
			}

		}

		private void ConvertGraphToBWmode()
		{
			graphPlot.Model.PlotAreaBackground = OxyColors.Undefined;
			graphPlot.Model.Background = OxyColors.Undefined;
			graphPlot.Model.Legend().LegendBackground = OxyColors.Undefined;
			graphPlot.Model.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
			graphPlot.Model.TextColor = OxyColors.Black;
			graphPlot.Model.Legend().LegendTextColor = OxyColors.Black;
			graphPlot.Model.PlotAreaBorderColor = OxyColors.Black;

			for (int i = 0; i < graphPlot.Model.Axes.Count; i++)
			{
				graphPlot.Model.Axes[i].TicklineColor = OxyColors.Black;
			}
		}

		private void ConvertGraphToOnyxStyle()
		{
			// A new list is built, so later edits to the model's colour list leave the shared
			// palette unchanged.
			graphPlot.Model.DefaultColors = new List<OxyPlot.OxyColor>(BrushPalette.OxyColourPalette);
			graphPlot.Model.PlotAreaBorderColor = this.ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
			graphPlot.Model.Legend().LegendTextColor = this.ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour); ;
			graphPlot.Model.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
			graphPlot.Model.TextColor = this.ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour); ;

			for (int i = 0; i < graphPlot.Model.Axes.Count; i++)
			{
				graphPlot.Model.Axes[i].TicklineColor = OxyColors.White;
			}

		}

		private OxyPlot.OxyColor ConvertToDefault(System.Windows.Media.Color color)
		{
			// Each channel is copied unchanged, so a WPF colour with A=255, R=30, G=30, B=30
			// becomes the OxyColor with the same four values.
			return OxyPlot.OxyColor.FromArgb(color.A, color.R, color.G, color.B);

		}

		private void ConvertGraphToDefaultStyle()
		{
			graphPlot.Model.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
			graphPlot.Model.PlotAreaBackground = OxyColors.Undefined;
			graphPlot.Model.Background = OxyColors.Undefined;
			graphPlot.Model.Legend().LegendBackground = OxyColors.Undefined;
			graphPlot.Model.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
			graphPlot.Model.TextColor = OxyColors.Black;
			graphPlot.Model.Legend().LegendTextColor = OxyColors.Black;
			graphPlot.Model.PlotAreaBorderColor = OxyColors.Black;

			for (int i = 0; i < graphPlot.Model.Axes.Count; i++)
			{
				graphPlot.Model.Axes[i].TicklineColor = OxyColors.Black;
			}
		}
	}
}
