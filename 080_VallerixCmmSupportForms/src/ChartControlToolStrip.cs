/*
 * Builds the main chart tool strip entirely in InitializeComponent: legend, grid, line and tick
 * drop-down, save, copy, delete, series, settings, axes scales, and zoom and pan buttons, grouped
 * by separators. The strip has no behaviour of its own. Its items are exposed as fields, so other
 * code handles their clicks and reads their checked state. Legend and Select start checked.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Forms
{
    public class ChartControlToolStrip : ToolStrip
    {
        private ToolStripSeparator tss1;
        private ToolStripSeparator tss2;
        private ToolStripSeparator tss3;
        internal ToolStripButton tsbLegend;
        internal ToolStripButton tsbDrawGrid;
        public ToolStripSplitButton tssbSeries;
        public ToolStripButton tsbSaveAs;
        public ToolStripButton tsbSaveWithCommentAs;
        internal ToolStripSplitButton tsbLineTick;
        internal ToolStripMenuItem tsbLine1Tick1;
        internal ToolStripMenuItem tsbLine1Tick0;
        internal ToolStripMenuItem tsbLine0Tick1;
        internal ToolStripButton tsbAxesScales;
        internal ToolStripButton tsbSeriesSettings;
        internal ToolStripButton tsbSelect;
        internal ToolStripButton tsbZoomRect;
        internal ToolStripButton tsbPan;
        internal ToolStripButton tsbZoomAll;
        public ToolStripButton tsbDelete;
        public ToolStripButton tsbCopy;

        public ChartControlToolStrip()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChartControlToolStrip));
            this.tsbLegend = new System.Windows.Forms.ToolStripButton();
            this.tsbDrawGrid = new System.Windows.Forms.ToolStripButton();
            this.tsbLineTick = new System.Windows.Forms.ToolStripSplitButton();
            this.tsbLine1Tick0 = new System.Windows.Forms.ToolStripMenuItem();
            this.tsbLine1Tick1 = new System.Windows.Forms.ToolStripMenuItem();
            this.tsbLine0Tick1 = new System.Windows.Forms.ToolStripMenuItem();
            this.tss2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbSaveAs = new System.Windows.Forms.ToolStripButton();
            this.tsbSaveWithCommentAs = new System.Windows.Forms.ToolStripButton();
            this.tsbCopy = new System.Windows.Forms.ToolStripButton();
            this.tss1 = new System.Windows.Forms.ToolStripSeparator();
            this.tssbSeries = new System.Windows.Forms.ToolStripSplitButton();
            this.tsbAxesScales = new System.Windows.Forms.ToolStripButton();
            this.tsbSeriesSettings = new System.Windows.Forms.ToolStripButton();
            this.tsbDelete = new System.Windows.Forms.ToolStripButton();
            this.tsbZoomAll = new System.Windows.Forms.ToolStripButton();
            this.tsbZoomRect = new System.Windows.Forms.ToolStripButton();
            this.tsbPan = new System.Windows.Forms.ToolStripButton();
            this.tsbSelect = new System.Windows.Forms.ToolStripButton();
            this.tss3 = new System.Windows.Forms.ToolStripSeparator();
            this.SuspendLayout();
            // 
            // tsbLegend
            // 
            this.tsbLegend.CheckOnClick = true;
            this.tsbLegend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbLegend.Image = Properties.Resources.Legend;
            this.tsbLegend.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbLegend.Name = "tsbLegend";
            this.tsbLegend.Size = new System.Drawing.Size(23, 22);
            this.tsbLegend.ToolTipText = "Legend";
            this.tsbLegend.Checked = true;
            // 
            // tsbDrawGrid
            // 
            this.tsbDrawGrid.CheckOnClick = true;
            this.tsbDrawGrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbDrawGrid.Image = Properties.Resources.Grid;
            this.tsbDrawGrid.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbDrawGrid.Name = "tsbDrawGrid";
            this.tsbDrawGrid.Size = new System.Drawing.Size(23, 22);
            this.tsbDrawGrid.ToolTipText = "Grid";
            // 
            // tsbLineTick
            // 
            this.tsbLineTick.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbLineTick.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbLine1Tick0,
            this.tsbLine1Tick1,
            this.tsbLine0Tick1});
            this.tsbLineTick.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbLineTick.Name = "tsbLineTick";
            this.tsbLineTick.Size = new System.Drawing.Size(16, 22);
            this.tsbLineTick.Text = "Series";
            this.tsbLineTick.ToolTipText = "shows/hides ticks and lines";
            // 
            // tsbLine1Tick0
            // 
            this.tsbLine1Tick0.Image = Properties.Resources.Line1Tick0;
            this.tsbLine1Tick0.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbLine1Tick0.Name = "tsbLine1Tick0";
            this.tsbLine1Tick0.Size = new System.Drawing.Size(134, 22);
            this.tsbLine1Tick0.Text = "only Lines";
            // 
            // tsbLine1Tick1
            // 
            this.tsbLine1Tick1.Image = Properties.Resources.Line1Tick1;
            this.tsbLine1Tick1.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbLine1Tick1.Name = "tsbLine1Tick1";
            this.tsbLine1Tick1.Size = new System.Drawing.Size(134, 22);
            this.tsbLine1Tick1.Text = "Ticks && Lines";
            // 
            // tsbLine0Tick1
            // 
            this.tsbLine0Tick1.Image = Properties.Resources.Line0Tick1;
            this.tsbLine0Tick1.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbLine0Tick1.Name = "tsbLine0Tick1";
            this.tsbLine0Tick1.Size = new System.Drawing.Size(134, 22);
            this.tsbLine0Tick1.Text = "only Ticks";
            // 
            // tss2
            // 
            this.tss2.Name = "tss2";
            this.tss2.Size = new System.Drawing.Size(6, 25);
            // 
            // tss3
            // 
            this.tss2.Name = "tss3";
            this.tss2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbSaveAs
            // 
            this.tsbSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbSaveAs.Image = Properties.Resources.Save;
            this.tsbSaveAs.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbSaveAs.Name = "tsbSaveAs";
            this.tsbSaveAs.Size = new System.Drawing.Size(23, 22);
            this.tsbSaveAs.ToolTipText = "Save as...";
            // 
            // tsbSaveWithCommentAs
            // 
            this.tsbSaveWithCommentAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbSaveWithCommentAs.Image = Properties.Resources.SaveWithComment;
            this.tsbSaveWithCommentAs.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbSaveWithCommentAs.Name = "tsbSaveWithCommentAs";
            this.tsbSaveWithCommentAs.Size = new System.Drawing.Size(23, 22);
            this.tsbSaveWithCommentAs.ToolTipText = "Add comment and Save as...";
            // 
            // tsbCopy
            // 
            this.tsbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCopy.Image = Properties.Resources.Copy;
            this.tsbCopy.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbCopy.Name = "tsbCopy";
            this.tsbCopy.Size = new System.Drawing.Size(23, 22);
            this.tsbCopy.ToolTipText = "Copy to clipboard";
            // 
            // tss1
            // 
            this.tss1.Name = "tss1";
            this.tss1.Size = new System.Drawing.Size(6, 25);
            // 
            // tssbSeries
            // 
            this.tssbSeries.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tssbSeries.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tssbSeries.Name = "tssbSeries";
            this.tssbSeries.Size = new System.Drawing.Size(52, 22);
            this.tssbSeries.Text = "Series";
            this.tssbSeries.ToolTipText = "shows/hides series";
            // 
            // tsbAxesScales
            // 
            this.tsbAxesScales.CheckOnClick = true;
            this.tsbAxesScales.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbAxesScales.Image = Properties.Resources.Zoom;
            this.tsbAxesScales.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbAxesScales.Name = "tsbAxesScales";
            this.tsbAxesScales.Size = new System.Drawing.Size(23, 22);
            this.tsbAxesScales.ToolTipText = "Axes scales";
            // 
            // tsbSeriesSettings
            // 
            this.tsbSeriesSettings.CheckOnClick = true;
            this.tsbSeriesSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbSeriesSettings.Image = Properties.Resources.ColorPalette;
            this.tsbSeriesSettings.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbSeriesSettings.Name = "tsbSeriesSettings";
            this.tsbSeriesSettings.Size = new System.Drawing.Size(23, 22);
            this.tsbSeriesSettings.ToolTipText = "Series color settings";
            // 
            // tsbSelect
            // 
            this.tsbSelect.CheckOnClick = false;
            this.tsbSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbSelect.Image = Properties.Resources.Select;
            this.tsbSelect.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbSelect.Name = "tsbSelect";
            this.tsbSelect.Size = new System.Drawing.Size(23, 22);
            this.tsbSelect.ToolTipText = "Select";
            this.tsbSelect.Checked = true;
            // 
            // tsbZoomAll
            // 
            this.tsbZoomAll.CheckOnClick = false;
            this.tsbZoomAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbZoomAll.Image = Properties.Resources.ZoomAll;
            this.tsbZoomAll.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbZoomAll.Name = "tsbZoomAll";
            this.tsbZoomAll.Size = new System.Drawing.Size(23, 22);
            this.tsbZoomAll.ToolTipText = "Zoom all";
            // 
            // tsbZoomRect
            // 
            this.tsbZoomRect.CheckOnClick = true;
            this.tsbZoomRect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbZoomRect.Image = Properties.Resources.ZoomRect;
            this.tsbZoomRect.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbZoomRect.Name = "tsbZoomRect";
            this.tsbZoomRect.Size = new System.Drawing.Size(23, 22);
            this.tsbZoomRect.ToolTipText = "Zoom rectangle";
            // 
            // tsbPan
            // 
            this.tsbPan.CheckOnClick = true;
            this.tsbPan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbPan.Image = Properties.Resources.Pan;
            this.tsbPan.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbPan.Name = "tsbPan";
            this.tsbPan.Size = new System.Drawing.Size(23, 22);
            this.tsbPan.ToolTipText = "Drag/Pan";
            // 
            // tsbDelete
            // 
            this.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbDelete.Image = Properties.Resources.Delete;
            this.tsbDelete.ImageTransparentColor = System.Drawing.Color.Silver;
            this.tsbDelete.Name = "tsbDelete";
            this.tsbDelete.Size = new System.Drawing.Size(23, 22);
            this.tsbDelete.ToolTipText = "Remove chart";
            // 
            // ToolStripMain
            // 
            this.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbLegend,
            this.tsbDrawGrid,
            this.tsbLineTick,
            this.tss2,
            this.tsbSaveAs,
            this.tsbSaveWithCommentAs,
            this.tsbCopy,
            this.tsbDelete,
            this.tss1,
            this.tssbSeries,
            this.tsbSeriesSettings,
            this.tsbAxesScales,
            this.tss3,
            this.tsbZoomAll,
            this.tsbSelect,
            this.tsbZoomRect,
            this.tsbPan});
            this.Location = new System.Drawing.Point(0, 0);
            this.Name = "ToolStripMain";
            this.Size = new System.Drawing.Size(347, 25);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
