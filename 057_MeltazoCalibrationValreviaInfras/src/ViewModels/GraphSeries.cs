/*
 * Wraps an OxyPlot LineSeries so its styling can be bound and changed through a view model, and
 * builds new LonsbroughLineSeries objects styled from the shared BrushPalette. Each styling
 * property reads from the wrapped series and writes straight to it, then raises a change
 * notification through an expression on Series. The static factories pick a palette colour by
 * index and clamp the index to the palette's end. They then apply default line and marker
 * settings, and restyle the markers when the approach direction is Reverse. Visibility is held in
 * its own field and copied to the series only when it changes.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    using System;
    using System.Linq;
    using Microsoft.Practices.Prism.Mvvm;
    using OxyPlot;
    using OxyPlot.Series;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
    using Meltazo.Calibration.Valrevia.Infrastructure.Constants;

    using Meltazo.Calibration.Valrevia.Model.Constants;

    public class GraphSeries : BindableBase
    {
        private bool m_visible;
        /// <summary>
        /// The wrapped series; every styling property and Visible dereferences it, so it must be
        /// set before any of them is used.
        /// </summary>
        private LineSeries m_actualSeries;

        public OxyColor Color
        {
            get
            {
                return m_actualSeries.Color;
            }
            set
            {
                m_actualSeries.Color = value;
                OnPropertyChanged(() => Series.Color);
            }
        }

        public LineStyle LineStyle
        {
            get
            {
                return m_actualSeries.LineStyle;
            }
            set
            {
                m_actualSeries.LineStyle = value;
                OnPropertyChanged(() => Series.LineStyle);
            }
        }

        public OxyColor MarkerFill
        {
            get
            {
                return m_actualSeries.MarkerFill;
            }
            set
            {
                m_actualSeries.MarkerFill = value;
                OnPropertyChanged(() => Series.MarkerFill);
            }
        }

        public double MarkerSize
        {
            get
            {
                return m_actualSeries.MarkerSize;
            }
            set
            {
                m_actualSeries.MarkerSize = value;
                OnPropertyChanged(() => Series.MarkerSize);
            }
        }

        public OxyColor MarkerStroke
        {
            get
            {
                return m_actualSeries.MarkerStroke;
            }
            set
            {
                m_actualSeries.MarkerStroke = value;
                OnPropertyChanged(() => Series.MarkerStroke);
            }
        }

        public double MarkerStrokeThickness
        {
            get
            {
                return m_actualSeries.MarkerStrokeThickness;
            }
            set
            {
                m_actualSeries.MarkerStrokeThickness = value;
                OnPropertyChanged(() => Series.MarkerStrokeThickness);
            }
        }

        public MarkerType MarkerType
        {
            get
            {
                return m_actualSeries.MarkerType;
            }
            set
            {
                m_actualSeries.MarkerType = value;
                OnPropertyChanged(() => Series.MarkerType);
            }
        }

        public double StrokeThickness
        {
            get
            {
                return m_actualSeries.StrokeThickness;
            }
            set
            {
                m_actualSeries.StrokeThickness = value;
                OnPropertyChanged(() => Series.StrokeThickness);
            }
        }

        public string TrackerFormatString
        {
            get;
            set;
        }

        public GraphDirectionSense Direction
        {
            get;
            set;
        }

        public string Name
        {
            get;
            set;
        }

        public LineSeries Series
        {
            get
            {
                return m_actualSeries;
            }
            set
            {
                m_actualSeries = value;
                OnPropertyChanged(() => Series);
            }
        }

        /// <summary>
        /// Size is an integer view of StrokeThickness. Reading truncates, so a thickness of 1.7
        /// reads as 1, and writing goes through the StrokeThickness setter so its notification is
        /// still raised.
        /// </summary>
        public int Size
        {
            get
            {
                return (int)StrokeThickness;
            }
            set
            {
                StrokeThickness = value;
            }
        }

        public GraphTypes Type
        {
            get;
            set;
        }

        public bool Visible
        {
            get
            {
                return m_visible;
            }
            set
            {
                // Nothing happens when the value is unchanged; otherwise the flag and the series'
                // IsVisible are updated together, and notifications are raised both by the name
                // "Visible" and through the Series.IsVisible expression.
                if (m_visible != value)
                {
                    m_visible = value;
                    m_actualSeries.IsVisible = value;
                    OnPropertyChanged("Visible");
                    OnPropertyChanged(() => Series.IsVisible);
                }
            }
        }

        public OxyColor Color2
        {
            get;
            set;
        }

        /// <summary>
        /// The series is used as given; m_visible starts true without writing IsVisible, so the
        /// series keeps its own initial visibility until Visible is first changed.
        /// </summary>
        public GraphSeries(LineSeries series)
        {
            m_actualSeries = series;
            m_visible = true;
            this.Type = GraphTypes.Line;
            this.Direction = GraphDirectionSense.Forward;
        }

        /// <summary>
        /// Builds a series tied to specs, coloured from the palette entry at index. Only the upper
        /// bound is clamped: with a palette of 8 colours, index 10 becomes 7, so every index past
        /// the end shares the last colour, while a negative index reaches ColourList unchanged.
        /// </summary>
        public static LonsbroughLineSeries GetLineSeries(string name, GraphUnitSpecs specs, int index = 0, ApproachDirectionKind dir = ApproachDirectionKind.Forward, string xAxisKey = "", string yAxisKey = "")
        {
            int i = index;

            if (i >= (BrushPalette.ColourList.Count))
            {
                i = BrushPalette.ColourList.Count - 1;
            }

            LonsbroughLineSeries lineSeries = new LonsbroughLineSeries(name, specs);
            // The colour is rebuilt from R, G and B alone, so the line and the marker fill are
            // fully opaque whatever alpha the palette entry has.
            lineSeries.Color = OxyColor.FromRgb(BrushPalette.ColourList[i].R, BrushPalette.ColourList[i].G, BrushPalette.ColourList[i].B);
            lineSeries.MarkerType = MarkerType.Circle;
            lineSeries.MarkerStrokeThickness = 1.0;            
            lineSeries.MarkerFill = OxyColor.FromRgb(BrushPalette.ColourList[i].R, BrushPalette.ColourList[i].G, BrushPalette.ColourList[i].B);
            lineSeries.MarkerSize = 2.0;
            lineSeries.StrokeThickness = 1.0;            
            // Both the X and Y axis keys are applied.
            lineSeries.XAxisKey = xAxisKey;
            lineSeries.YAxisKey = yAxisKey;
            
            // Runs last so the reverse styling overrides the marker defaults set above, and it
            // receives the clamped index so it uses the same palette entry.
            ChangeForReverseDirection(dir, i, lineSeries);

            return lineSeries;
        }


        /// <summary>
        /// Works like the overload above but without specs; the axis keys are set at different
        /// points, which does not change the resulting series.
        /// </summary>
        public static LonsbroughLineSeries GetLineSeries(string name, int index = 0, ApproachDirectionKind dir = ApproachDirectionKind.Forward, string xAxisKey = "", string yAxisKey = "")
        {
            int i = index;
            
            if (i >= (BrushPalette.ColourList.Count))
            {
                i = BrushPalette.ColourList.Count - 1;
            }

            LonsbroughLineSeries lineSeries = new LonsbroughLineSeries(name);
            lineSeries.XAxisKey = xAxisKey;
            lineSeries.Color = OxyColor.FromRgb(BrushPalette.ColourList[i].R, BrushPalette.ColourList[i].G, BrushPalette.ColourList[i].B);
            lineSeries.MarkerType = MarkerType.Circle;
            lineSeries.MarkerStrokeThickness = 1.0;            
            lineSeries.MarkerFill = OxyColor.FromRgb(BrushPalette.ColourList[i].R, BrushPalette.ColourList[i].G, BrushPalette.ColourList[i].B);
            lineSeries.MarkerSize = 2.0;
            lineSeries.StrokeThickness = 1.0;            
            lineSeries.YAxisKey = yAxisKey;

            ChangeForReverseDirection(dir, i, lineSeries);

            return lineSeries;
        }

        /// <summary>
        /// For Reverse only, the markers keep the palette hue but get a fill with alpha 100 out of
        /// 255 and an opaque outline, and grow from size 2 to 3. Reverse points therefore show as
        /// larger translucent circles beside forward ones. Any other direction leaves the series as
        /// it is.
        /// </summary>
        private static void ChangeForReverseDirection(ApproachDirectionKind dir, int i, LonsbroughLineSeries lineSeries)
        {
            //Reverse series settings
            if (dir == ApproachDirectionKind.Reverse)
            {
                OxyColor color = OxyColor.FromRgb(BrushPalette.ColourList[i].R, BrushPalette.ColourList[i].G, BrushPalette.ColourList[i].B);
                lineSeries.MarkerType = MarkerType.Circle;
                lineSeries.MarkerFill = OxyColor.FromAColor(100, color);
                lineSeries.MarkerStroke = OxyColor.FromAColor(255, color);
                lineSeries.MarkerStrokeThickness = 1.0;
                lineSeries.MarkerSize = 3;
            }
        }
    }
}
