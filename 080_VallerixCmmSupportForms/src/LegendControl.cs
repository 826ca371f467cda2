/*
 * Draws a chart legend box with GDI+. The box has a rounded title row, then one row per series
 * with a sample line, an optional tick marker and the series name, then a rounded bottom row.
 * AddSeries, ClearSeries and RemoveSeries forward to an owned Legend and then recompute the
 * longest label, so the next Draw sizes the box to fit. On each call, Draw reads the plot origin
 * and extent from the parent chart and places the box at the chosen LegendPosition. It treats the
 * origin as bottom-left and the extent as top-right in screen coordinates.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Vallerix.BrileLin.Driver;

namespace Vallerix.Cmm.Support.Forms
{
    public class LegendControl
    {
        /// <summary>
        /// Supplies GraphOrigin and GraphExtent, which are read on every Draw, so the legend
        /// follows the plot area when the plot area changes.
        /// </summary>
        IChartControl parent;
        Legend legend;

        // Optional control tool
        private bool visible = true;
        /// <summary>
        /// Without any setting, the legend sits in the lower-left corner of the plot area.
        /// </summary>
        private LegendPosition position = LegendPosition.SW;
        private float sizeX = 75;
        /// <summary>
        /// Holds whichever is longest of "Legend" and all series names, counted in characters. Draw
        /// measures this string to get the box width, so the title always fits.
        /// </summary>
        private String sizeXLongestName = "Legend";
        /// <summary>
        /// Applied only to the background fills; the text, the outline and the series samples are
        /// always drawn opaque.
        /// </summary>
        private byte alpha = 120;
        private Color backgroundColor = SystemColors.Control;
        private Color foregroundColor = Color.Black;

        public LegendControl(IChartControl parent)
        {
            this.parent = parent;
            this.legend = new Legend();
        }

        public bool Visible
        {
            get
            {
                return visible;
            }
            set
            {
                visible = value;
            }
        }

        [Category("LineChart Properties")]
        [Description("Tells the Linechart where you want the Legend to be drawn. (Only if DrawLegend = true)")]        
        public LegendPosition Position
        {
            get
            {
                return position;
            }
            set
            {
                position = value;
            }
        }

        [Category("LineChart Properties")]
        [Description("Size of the legend in pixels. (X-Direction only.  Y-Direction size is determined by the number of Series.)")]        
        public float SizeX
        {
            get
            {
                return sizeX;
            }
            set
            {
                sizeX = value;
            }
        }

        [Category("LineChart Properties")]
        [Description("The Alpha component(0-255) of the ARGB Color used to draw the legend.  0=transparent.  255=opaque.")]
        public byte Alpha
        {
            set
            {
                alpha = value;
            }
            get
            {
                return alpha;
            }
        }

        [Category("LineChart Properties")]
        [Description("Background Color for the Legend")]
        public Color BackgroundColor
        {
            get
            {
                return backgroundColor;
            }
            set
            {
                backgroundColor = value;
            }
        }

        [Category("LineChart Properties")]
        [Description("Foreground Color for the Legend")]
        public Color ForegroundColor
        {
            get
            {
                return foregroundColor;
            }
            set
            {
                foregroundColor = value;
            }
        }

        public void AddSeries(IDataItem s)
        {
            legend.AddSeries(s);
            // The width label is rebuilt after every change so the next Draw can resize the box.
            SetSizeXLongestName();
        }

        public void ClearSeries()
        {
            legend.ClearSeries();
            SetSizeXLongestName();
        }

        public bool RemoveSeries(String name)
        {
            bool reply = legend.RemoveSeries(name);
            if (reply)
            {
                // The label is rebuilt only when something was actually removed.
                SetSizeXLongestName();
            }

            return reply;
        }


        /// <summary>
        /// Resets the label to "Legend", then takes each name that is strictly longer than the
        /// current one, so on a tie the earlier name wins. For example, with "Temp" and "Pressure",
        /// "Pressure" (8 characters) replaces "Legend" (6), and "Temp" does not.
        /// </summary>
        private void SetSizeXLongestName()
        {
            int length;

            sizeXLongestName = "Legend";
            foreach (IDataItem ds in legend.Series)
            {
                length = sizeXLongestName.Length;
                if (ds.Name.Length > length)
                {
                    sizeXLongestName = ds.Name;
                }
            }
        }

        public void Draw(Graphics g)
        {
            // Draws nothing while hidden; the position and size are worked out afresh on each
            // visible call.
            if (visible)
            {
                PointF origin = parent.GraphOrigin;
                PointF extent = parent.GraphExtent;
                // Forces the foreground to full alpha, so only the background brush carries the
                // Alpha setting.
                SolidBrush blackBrushSemi = new SolidBrush(Color.FromArgb(255, (int)foregroundColor.R, (int)foregroundColor.G, (int)foregroundColor.B));
                SolidBrush backBrushSemi = new SolidBrush(Color.FromArgb((int)alpha, (int)backgroundColor.R, (int)backgroundColor.G, (int)backgroundColor.B));
                SolidBrush seriesBrush;
                Pen blackPen = new Pen(blackBrushSemi);
                StringFormat format1 = new StringFormat(StringFormatFlags.NoWrap);
                format1.Alignment = StringAlignment.Center;
                format1.Trimming = StringTrimming.EllipsisCharacter;
                format1.LineAlignment = StringAlignment.Center;
                StringFormat format2 = new StringFormat(StringFormatFlags.NoWrap);
                format2.Alignment = StringAlignment.Center;
                format2.Trimming = StringTrimming.EllipsisCharacter;
                format2.LineAlignment = StringAlignment.Center;
                // Figure out what the size is based on the size of the text I will place in it, and the number of series
                //
                float height;
                float width;
                float textSize = 10f;
                float valueHeight;
                RectangleF legendRect = RectangleF.Empty;
                RectangleF legendRectL;
                RectangleF legendRectR;
                RectangleF legendRectM;
                RectangleF legendRectV;
                int seriesCount;
                // The fonts use pixel units, so the text size does not follow the device's page
                // unit. The bold title font is 9.25 px against 10 px for the names.
                Font textFont = new Font(FontFamily.GenericSansSerif.Name, textSize, FontStyle.Regular, GraphicsUnit.Pixel);
                Font boldFont = new Font(FontFamily.GenericSansSerif.Name, textSize - .75f, FontStyle.Bold, GraphicsUnit.Pixel);
                SizeF measureSize = g.MeasureString(sizeXLongestName, textFont);

                // The width is the measured label plus 30 px, which covers the two 12 px corner
                // columns and a little padding. For example, a 60 px label gives width 90 and a
                // middle column of 66. The fallback of 75 applies when the measured width is zero.
                if (measureSize.Width == 0)
                    width = 75;
                else
                    width = 30 + measureSize.Width;

                // Allows one 12 px row for the title and one for each series; for example, 3
                // series give 48. This row count places the box; the bottom row hangs below it.
                height = 12 * (legend.Series.Count + 1);

                // North and South centre the box between origin.X and extent.X. The South
                // positions put its top 17.5 px plus the row height above origin.Y, and the North
                // positions put it 5 px below extent.Y. For example, with origin (50,400), extent
                // (550,20), width 90 and 3 series, South gives X = (550−50−90)/2+50 = 255 and Y =
                // 400−48−17.5 = 334.5.
                switch (Position)
                {
                    case LegendPosition.South:
                        legendRect.X = (extent.X - origin.X - width) / 2 + origin.X;
                        legendRect.Y = origin.Y - height - 17.5f;
                        break;
                    case LegendPosition.NE:
                        legendRect.X = (extent.X - width - 5);
                        legendRect.Y = extent.Y + 5;
                        break;
                    case LegendPosition.NW:
                        legendRect.X = origin.X + 5;
                        legendRect.Y = extent.Y + 5;
                        break;
                    case LegendPosition.West:
                        legendRect.X = origin.X + 5;
                        legendRect.Y = extent.Y + (origin.Y - extent.Y) / 2 - height / 2;
                        break;
                    case LegendPosition.East:
                        legendRect.X = extent.X - 5 - width;
                        legendRect.Y = extent.Y + (origin.Y - extent.Y) / 2 - height / 2;
                        break;
                    case LegendPosition.SW:
                        legendRect.X = origin.X + 5;
                        legendRect.Y = origin.Y - height - 17.5f;
                        break;
                    case LegendPosition.SE:
                        legendRect.X = extent.X - 5 - width;
                        legendRect.Y = origin.Y - height - 17.5f;
                        break;
                    // North and any other value not listed land here: centred horizontally, 5 px
                    // below the top of the plot.
                    default: // North is default
                        legendRect.X = (extent.X - origin.X - width) / 2 + origin.X;
                        legendRect.Y = extent.Y + 5;
                        break;
                }

                legendRect.Width = width;
                legendRect.Height = height;

                seriesCount = legend.Series.Count;
                valueHeight = 12;
                // 12·(n+2) always exceeds the 12·(n+1) set above, so the height grows to include
                // the bottom row; 3 series give 60.
                if (12 * (seriesCount + 2) > legendRect.Height)
                    legendRect.Height = 12 * (seriesCount + 2);

                // Splits the title row into a 12 px left corner cell, a middle cell and a 12 px
                // right corner cell. The later rows reuse the same columns.
                legendRectL = new RectangleF(legendRect.Left, legendRect.Top, 12, valueHeight);
                legendRectM = new RectangleF(legendRect.Left + 12, legendRect.Top, legendRect.Width - 24, valueHeight);
                legendRectR = new RectangleF(legendRect.Right - 12, legendRect.Top, 12, valueHeight);
                // Draw the Legend title line
                if (backgroundColor.R > 20 && backgroundColor.G > 20 && backgroundColor.B > 20)
                {
                    SolidBrush titleBrush = new SolidBrush(Color.FromArgb((int)alpha, backgroundColor.R - 20, backgroundColor.G - 20, backgroundColor.B - 20));
                    // A pie of diameter 23.8 swept from 180° to 270° fills a rounded top-left
                    // quarter of radius about 12. The 0.1 px insets keep the fill just inside the
                    // 24 px outline arcs drawn afterwards.
                    g.FillPie(titleBrush, legendRectL.Left + .1f, legendRectL.Top + .1f, 23.8f, 23.8f, 180, 90);
                    // The middle fill is widened 1 px each side and 1 px down so that it overlaps
                    // the corner fills and the next row.
                    g.FillRectangle(titleBrush, legendRectM.Left - 1, legendRectM.Top, legendRectM.Width + 2, legendRectM.Height + 1);
                    // Shifting left by 11.9 puts the circle's right edge on the box's right edge,
                    // and the 270°–360° sweep gives the rounded top-right corner.
                    g.FillPie(titleBrush, legendRectR.Left - 11.9f, legendRectR.Top + .1f, 23.8f, 23.8f, 270, 90);
                    titleBrush.Dispose();
                }
                else
                {
                    g.FillPie(backBrushSemi, legendRectL.Left + .1f, legendRectL.Top + .1f, 23.8f, 23.8f, 180, 90);
                    g.FillRectangle(backBrushSemi, legendRectM.Left - 1, legendRectM.Top, legendRectM.Width + 2, legendRectM.Height + 1);
                    g.FillPie(backBrushSemi, legendRectR.Left - 11.9f, legendRectR.Top + .1f, 23.8f, 23.8f, 270, 90);
                }
                // The title is drawn in bold and centred in the middle cell, between the two
                // rounded corners.
                g.DrawString("Legend", boldFont, blackBrushSemi, legendRectM, format2);
                g.DrawArc(blackPen, legendRectL.Left, legendRectL.Top, 24, 24, 180, 90);
                // The top edge runs from the middle cell's top-left to the right cell's top-left,
                // joining the two corner arcs.
                g.DrawLine(blackPen, legendRectM.Location, legendRectR.Location);
                // A divider runs the full width under the title row.
                g.DrawLine(blackPen, legendRect.Left, legendRectM.Bottom, legendRect.Right, legendRectM.Bottom);
                g.DrawArc(blackPen, legendRectR.Left - 12, legendRectR.Top, 24, 24, 270, 90);

                // Draw the series information
                for (int i = 0; i < seriesCount; i++)
                {
                    // Make sure that the series color is a non transparent
                    legendRectL = new RectangleF(legendRect.Left, legendRect.Top + ((i + 1) * valueHeight), 12, valueHeight);
                    legendRectR = new RectangleF(legendRect.Right - 12, legendRectL.Top, 12, valueHeight);
                    legendRectV = new RectangleF(legendRect.Left + 12, (float)legendRect.Top + (i + 1) * valueHeight, legendRect.Width - 24, valueHeight);
                    // The series colour is forced opaque so the sample stays visible whatever its
                    // own alpha is.
                    seriesBrush = new SolidBrush(Color.FromArgb(255, (int)legend.Series[i].Color.R, (int)legend.Series[i].Color.G, (int)legend.Series[i].Color.B));

                    // Each cell is filled 1 px taller so that it overlaps the next row, and the
                    // row fills join up.
                    g.FillRectangle(backBrushSemi, legendRectL.Left, legendRectL.Top, legendRectL.Width, legendRectL.Height + 1);
                    g.FillRectangle(backBrushSemi, legendRectV.Left - 1, legendRectV.Top, legendRectV.Width + 2, legendRectV.Height + 1);
                    g.FillRectangle(backBrushSemi, legendRectR.Left, legendRectR.Top, legendRectR.Width, legendRectR.Height + 1);

                    // Left differentiation line
                    g.DrawLine(blackPen, legendRectL.Left, legendRectL.Top, legendRectL.Left, legendRectL.Bottom);
                    // Right differentiation line
                    g.DrawLine(blackPen, legendRectR.Right, legendRectR.Top, legendRectR.Right, legendRectR.Bottom);

                    // Draw the series
                    float xc = legendRectL.Left + (legendRectL.Width / 2);
                    float yc = legendRectL.Top + (legendRectL.Height / 2);
                    Pen seriesPen = new Pen(seriesBrush, 1.65f);

                    g.DrawLine(seriesPen, (xc - 4.5f), yc, (xc + 4.5f), yc);
                    IDataItem cds = legend.Series[i];
                    // The marker is drawn on top of the sample line only when the item asks for
                    // ticks.
                    if (cds.DrawTicks)
                    {
                        PointF[] pts3 = new PointF[3];
                        PointF[] pts4 = new PointF[4];
                        float tickSize = 0;

                        switch (cds.Tick)
                        {
                            case TickMark.Square:
                                // The Square case and the default case both fill a 5 px circle.
                                g.FillEllipse(seriesBrush, xc - 2.5f, yc - 2.5f, 5, 5);
                                break;
                            case TickMark.Plus:
                                g.DrawLine(seriesPen, xc, yc - 3, xc, yc + 3);
                                g.DrawLine(seriesPen, xc - 3, yc, xc + 3, yc);
                                break;
                            case TickMark.X:
                                g.DrawLine(seriesPen, xc - 3, yc - 3, xc + 3, yc + 3);
                                g.DrawLine(seriesPen, xc + 3, yc - 3, xc - 3, yc + 3);
                                break;
                            case TickMark.UpTriangle:
                                // The triangle has its point up, with vertices 3.5 px from the
                                // centre.
                                tickSize = 3.5f;
                                PointF t0 = new PointF(xc, yc - tickSize);
                                PointF t1 = new PointF(xc - tickSize, yc + tickSize);
                                PointF t2 = new PointF(xc + tickSize, yc + tickSize);
                                pts3[0] = t0;
                                pts3[1] = t1;
                                pts3[2] = t2;
                                g.FillPolygon(seriesBrush, pts3, FillMode.Winding);
                                break;
                            case TickMark.FilledSquare:
                                g.FillRectangle(seriesBrush, xc - 2.25f, yc - 2.25f, 4.5f, 4.5f);
                                break;
                            case TickMark.Star:
                                // Draws two strokes from the upper corners that meet at the
                                // centre.
                                g.DrawLine(seriesPen, xc - 3, yc - 3, xc, yc);
                                g.DrawLine(seriesPen, xc, yc, xc + 3, yc - 3);
                                break;
                            case TickMark.FilledDiamond:
                                tickSize = 4;
                                PointF f0 = new PointF(xc, yc - tickSize);
                                PointF f1 = new PointF(xc - tickSize, yc);
                                PointF f2 = new PointF(xc + tickSize, yc);
                                PointF f3 = new PointF(xc, yc + tickSize);
                                pts4[0] = f0;
                                pts4[1] = f1;
                                pts4[2] = f2;
                                pts4[3] = f3;
                                g.FillPolygon(seriesBrush, pts4, FillMode.Winding);
                                break;
                            case TickMark.FilledStar:
                                // The four points lie 4 px from the centre, in the order top,
                                // left, bottom and right.
                                tickSize = 4;
                                PointF S0 = new PointF(xc, yc - tickSize);
                                PointF S1 = new PointF(xc - tickSize, yc);
                                PointF S2 = new PointF(xc, yc + tickSize);
                                PointF S3 = new PointF(xc + tickSize, yc);
                                pts4[0] = S0;
                                pts4[1] = S1;
                                pts4[2] = S2;
                                pts4[3] = S3;
                                g.FillPolygon(seriesBrush, pts4, FillMode.Winding);
                                break;
                            default:
                                g.FillEllipse(seriesBrush, xc - 2.5f, yc - 2.5f, 5, 5);
                                break;
                        }
                    }
                    // Draw the Series.Name String
                    g.DrawString(legend.Series[i].Name, textFont, blackBrushSemi, legendRectV, format1);
                    // The pen and brush are created per row and released per row.
                    seriesPen.Dispose();
                    seriesBrush.Dispose();
                }

                // Draw the Legend Bottom line
                legendRectL = new RectangleF(legendRect.Left, legendRect.Top + ((seriesCount + 1) * valueHeight), 12, valueHeight);
                legendRectR = new RectangleF(legendRect.Right - 12, legendRectL.Top, 12, valueHeight);
                legendRectV = new RectangleF(legendRect.Left + 12, (float)legendRect.Top + ((seriesCount + 1) * valueHeight), legendRect.Width - 24, valueHeight);
                // The pies are centred 11.9 px above the row's top, and the 90°–180° and 0°–90°
                // sweeps give the rounded bottom-left and bottom-right corners.
                g.FillPie(backBrushSemi, legendRectL.Left + .1f, (float)legendRectL.Top - 11.9f, 23.8f, 23.8f, 90, 90);
                g.FillRectangle(backBrushSemi, legendRectV.Left - 1, legendRectV.Top, legendRectV.Width + 2, legendRectV.Height);
                g.FillPie(backBrushSemi, legendRectR.Left - 11.9f, (float)legendRectL.Top - 11.9f, 23.8f, 23.8f, 0, 90);

                // Draw the corner accents
                g.DrawArc(blackPen, legendRectL.Left, legendRectL.Top - 12, 24, 24, 90, 90);
                g.DrawArc(blackPen, legendRectR.Left - 12, legendRectR.Top - 12, 24, 24, 0, 90);
                // The bottom edge joins the two lower arcs, running from the left cell's
                // bottom-right to the right cell's bottom-left.
                g.DrawLine(blackPen, legendRectL.Right, legendRectL.Bottom, legendRectR.Left, legendRectR.Bottom);

                // Releases every GDI+ object created for this pass before returning.
                blackPen.Dispose();
                blackBrushSemi.Dispose();
                backBrushSemi.Dispose();
                format1.Dispose();
                format2.Dispose();
                textFont.Dispose();
                boldFont.Dispose();
            }
        }
    }
}
