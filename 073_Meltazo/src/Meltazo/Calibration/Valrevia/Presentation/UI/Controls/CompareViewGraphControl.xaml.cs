/*
 * Switches an OxyPlot chart between its on-screen look and a copy-friendly look around a clipboard
 * copy, and can save the chart as an image in the temp folder. A copy first sets black axes, an
 * outside legend and legend titles grouped by tracker key. It then runs the Copy command on the
 * plot and restores the styled axes and the original series titles. The original titles pass
 * through LegendCount, so the two style conversions must run as a pair, in that order.
 */
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using OxyPlot;
using OxyPlot.Wpf;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Controls {
  /// <summary>
  /// Interaction logic for CompareViewGraphControl.xaml
  /// </summary>
  public partial class CompareViewGraphControl : UserControl {
    /// <summary>
    /// Original series titles in series order, filled by CreateLegendTitle and written back by
    /// index, then emptied, in ConvertGraphToOnyxStyle.
    /// </summary>
    private List<string> LegendCount;
    
    public CompareViewGraphControl() {
      InitializeComponent();
      LegendCount = new List<string>();
    }

    public void Print() {
      // Writes an 800 by 600 PNG named Analysis.png into the user's temp folder.
      graphPlot.SaveBitmap(Path.GetTempPath() + "Analysis.png", 800, 600, null);
    }

    private void cmdCopy_Click(object sender, RoutedEventArgs e) {
      ConvertGraphToDefaultStyle();
      ApplicationCommands.Copy.Execute(null, graphPlot);
      ConvertGraphToOnyxStyle();
    }

    private void ConvertGraphToDefaultStyle() {
      graphPlot.Model.IsLegendVisible = true;
      graphPlot.Model.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
      for (int i = 0; i < graphPlot.Model.Axes.Count; i++) {
        graphPlot.Model.Axes[i].TextColor = OxyColors.Black;
        graphPlot.Model.Axes[i].TitleColor = OxyColors.Black;
        graphPlot.Model.Axes[i].TicklineColor = OxyColors.Black;
        graphPlot.Model.Axes[i].AxislineColor = OxyColors.Black;
      }
      CreateLegendTitle();     
   }

    private void ConvertGraphToOnyxStyle() {
      graphPlot.Model.IsLegendVisible = false;
      for (int i = 0; i < graphPlot.Model.Axes.Count; i++) {
        // Each axis part takes the shared GraphStyle default colour, converted from a WPF colour.
        graphPlot.Model.Axes[i].TextColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
        graphPlot.Model.Axes[i].TitleColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
        graphPlot.Model.Axes[i].TicklineColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
        graphPlot.Model.Axes[i].AxislineColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
      }
      // Titles are restored by index, so the series must be the same, in the same order, as when
      // CreateLegendTitle saved them.
      for (int j = 0; j < graphPlot.Model.Series.Count; j++) {
        graphPlot.Model.Series[j].Title = LegendCount[j];
      }      
      LegendCount.Clear();
    }
    
    private OxyColor ConvertToDefault(System.Windows.Media.Color color) {
      return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
    }

    private void CreateLegendTitle() {
      string trackKey = string.Empty;
      string temp = string.Empty;
      // The first series of each run of consecutive equal TrackerKeys gets that key as its title
      // and the rest get null, so the legend shows one entry per run; keys A, A, B, A give titles
      // A, null, B, A.
      for (int i = 0; i < graphPlot.Model.Series.Count; i++) {
        LegendCount.Add(graphPlot.Model.Series[i].Title);
        trackKey = graphPlot.Model.Series[i].TrackerKey;
        if (temp == trackKey) {
          graphPlot.Model.Series[i].Title = null;
        }
        else {
          temp = trackKey;
          graphPlot.Model.Series[i].Title = graphPlot.Model.Series[i].TrackerKey;
        }         
      }      
    }
  }
}
