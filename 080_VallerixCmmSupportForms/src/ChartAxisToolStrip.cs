/*
 * Lets the user switch a set of chart axes between automatic scaling and a typed maximum and
 * minimum. AddAxis registers an axis and gives it the strip's current mode. The Automatic button's
 * click handler then either returns scaling to the axes or applies the typed limits, or the
 * combined range of all axes, to every registered axis. The text boxes colour their text to show
 * state: red when the text does not parse, gray after an edit, and normal once the value is
 * validated or set through Maximum or Minimum. Two shared flags control this: axesScalesInternal
 * marks text set by code, and modified means limits were set explicitly, so leaving automatic mode
 * reuses them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

using Vallerix.Cmm.Driver.Interface;
using Vallerix.Cmm.Support.Forms;

namespace Vallerix.Cmm.Support.Forms
{
    public class ChartAxisToolStrip : ToolStrip
    {
        private ToolStripButton tsbAutoScale;
        private ToolStripSeparator tss2;
        private ToolStripLabel tss1;
        private ToolStripTextBox tstbMax;
        private ToolStripTextBox tstbMin;
        /// <summary>
        /// Set once a limit is entered or assigned; it makes leaving automatic mode apply the typed
        /// text instead of recomputing extrema.
        /// </summary>
        private bool modified = false;
        private List<ChartAxis> axes;
        private bool mInverted;

        /// <summary>
        /// The text boxes start disabled because Automatic starts checked; the strip itself starts
        /// hidden.
        /// </summary>
        private void InitializeComponent()
        {
            this.tsbAutoScale = new System.Windows.Forms.ToolStripButton();
            this.tss2 = new System.Windows.Forms.ToolStripSeparator();
            this.tss1 = new System.Windows.Forms.ToolStripLabel();
            this.tstbMax = new System.Windows.Forms.ToolStripTextBox();
            this.tstbMin = new System.Windows.Forms.ToolStripTextBox();
            this.SuspendLayout();
            // 
            // tsbAutoScale
            // 
            this.tsbAutoScale.Checked = true;
            this.tsbAutoScale.CheckOnClick = true;
            this.tsbAutoScale.CheckState = System.Windows.Forms.CheckState.Checked;
            this.tsbAutoScale.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbAutoScale.Name = "tsbAutoScale";
            this.tsbAutoScale.Size = new System.Drawing.Size(67, 19);
            this.tsbAutoScale.Text = "Automatic";
            this.tsbAutoScale.Click += new System.EventHandler(this.tsbAutoScale_Click);
            // 
            // tss2
            // 
            this.tss2.Name = "tss2";
            this.tss2.Size = new System.Drawing.Size(60, 6);
            // 
            // tss1
            // 
            this.tss1.Name = "tss1";
            this.tss1.Size = new System.Drawing.Size(53, 15);
            this.tss1.Text = "max,min";
            // 
            // tstbMax
            // 
            this.tstbMax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tstbMax.Enabled = false;
            this.tstbMax.Name = "tstbMax";
            this.tstbMax.Size = new System.Drawing.Size(58, 23);
            // 
            // tstbMin
            // 
            this.tstbMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tstbMin.Enabled = false;
            this.tstbMin.Name = "tstbMin";
            this.tstbMin.Size = new System.Drawing.Size(58, 23);
            // 
            // ChartAxisToolStrip
            // 
            this.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
                                                                              this.tsbAutoScale,
                                                                              this.tss2,
                                                                              this.tss1,
                                                                              this.tstbMax,
                                                                              this.tstbMin});
            this.Location = new System.Drawing.Point(270, 0);
            this.Name = "tsAxesScales";
            this.Size = new System.Drawing.Size(77, 266);
            this.Visible = false;
            this.ResumeLayout(false);

        }

        public ChartAxisToolStrip()
        {
            InitializeComponent();
            // The handlers are attached after InitializeComponent because the text boxes are
            // created there.
            this.tstbMax.Validating += new CancelEventHandler(tstbMax_Validating);
            this.tstbMax.TextChanged += new EventHandler(tstbMax_TextChanged);
            this.tstbMin.Validating += new CancelEventHandler(tstbMin_Validating);
            this.tstbMin.TextChanged += new EventHandler(tstbMin_TextChanged);
            axes = new List<ChartAxis>();
        }

        internal void AddAxis(ChartAxis axis)
        {
            if (axis != null)
            {
                // A re-added axis is removed first, so the list holds it once and its ScaleChanged
                // handler is attached only once.
                if (axes.Contains(axis)) RemoveAxis(axis);
                axis.AutoScale = this.tsbAutoScale.Checked;
                float f;
                // In automatic mode the boxes show this axis's range; in manual mode the axis
                // takes the typed limits, and any limit whose text does not parse stays unchanged.
                if (axis.AutoScale)
                {
                    tstbMax.Text = axis.Max.ToString();
                    tstbMin.Text = axis.Min.ToString();
                }
                else
                {
                    if (float.TryParse(tstbMax.Text, out f)) axis.Max = f;
                    if (float.TryParse(tstbMin.Text, out f)) axis.Min = f;
                }
                axis.ScaleChanged += new EventHandler(axis_ScaleChanged);
                axes.Add(axis);
            }
        }

        internal void RemoveAxis(ChartAxis axis)
        {
            if (axis != null && axes.Contains(axis))
            {
                axis.ScaleChanged -= new EventHandler(axis_ScaleChanged);
                axes.Remove(axis);
            }
        }

        public bool SlidingWindow
        {
            get { return _SlidingWindow; }
            set { _SlidingWindow = value; }
        }
        public double SlidingWindowSize
        {
            get { return _SlidingWindowSize; }
            set { _SlidingWindowSize = value; }
        }
        internal bool MinMaxInverted
        {
            get { return this.mInverted; }
            set
            {
                // Both boxes are the last items, so removing them and adding them back in the
                // other order swaps their positions; the label text is swapped to match.
                if (this.mInverted != value)
                {
                    this.mInverted = value;
                    if (this.mInverted)
                    {
                        this.Items.Remove(tstbMax);
                        this.Items.Remove(tstbMin);
                        this.tss1.Text = "min,max";
                        this.Items.Add(tstbMin);
                        this.Items.Add(tstbMax);
                    }
                    else
                    {
                        this.Items.Remove(tstbMax);
                        this.Items.Remove(tstbMin);
                        this.tss1.Text = "max,min";
                        this.Items.Add(tstbMax);
                        this.Items.Add(tstbMin);
                    }
                }
            }
        }
        /// <summary>
        /// Default sliding window settings, stored and returned by the properties above.
        /// </summary>
        private bool _SlidingWindow = true;
        private double _SlidingWindowSize = 10000;


        internal bool HasDataAxis
        {
            get
            {
                // Returns true when any registered axis has a Count above zero, and false when
                // there are no axes.
                foreach (ChartAxis axis in axes)
                {
                    if (axis.Count > 0) return true;
                }
                return false;
            }
        }


        private void axis_ScaleChanged(object sender, EventArgs e)
        {
        }

        internal void FindExtrema(ref float max, ref float min)
        {
            // The ref inputs are overwritten, not merged. Example: axes with ranges [0,5] and
            // [-2,3] give min -2 and max 5. With no axes both are 0, and the final check then
            // makes max 1.
            if (axes.Count > 0)
            {
                min = float.MaxValue;
                max = float.MinValue;
            }
            else
            {
                min = 0.0f;
                max = 0.0f;
            }
            foreach (ChartAxis axis in axes)
            {
                if (axis.Min < min) min = axis.Min;
                if (axis.Max > max) max = axis.Max;
            }
            // Keeps the range non-empty: an axis with Min and Max both 4 gives min 4 and max 5.
            if (min>=max) max = min+1;
        }

        public bool AutoScale
        {
            get { return this.tsbAutoScale.Checked; }
            set 
            {
                // With CheckOnClick, PerformClick toggles Checked and then raises Click. When the
                // value already matches, the handler is called directly so the current mode is
                // still reapplied to all axes.
                if (value != this.tsbAutoScale.Checked)
                {
                    this.tsbAutoScale.PerformClick();
                }
                else 
                    this.tsbAutoScale_Click(this, new EventArgs());
            }
        }

        private void tsbAutoScale_Click(object sender, EventArgs e)
        {
            // The boxes can be edited only in manual mode, which is when Checked is false after
            // the toggle.
            tstbMax.Enabled = !this.tsbAutoScale.Checked;
            tstbMin.Enabled = !this.tsbAutoScale.Checked;
            foreach (ChartAxis axis in axes)
            {
                axis.AutoScale = this.tsbAutoScale.Checked;
            }
            if (!this.tsbAutoScale.Checked)
            {
                float f;
                if (modified)
                {
                    foreach (ChartAxis axis in axes)
                    {
                        if (float.TryParse(tstbMax.Text, out f)) axis.Max = f;
                        if (float.TryParse(tstbMin.Text, out f)) axis.Min = f;
                    }
                }
                else
                {
                    // With no explicit limits yet, every axis gets the combined range of all axes,
                    // and the boxes show that range.
                    float min = 0.0f;
                    float max = 0.0f;
                    FindExtrema(ref max, ref min);
                    tstbMax.Text = max.ToString();
                    tstbMin.Text = min.ToString();
                    foreach (ChartAxis axis in axes)
                    {
                        axis.Min = min;
                        axis.Max = max;
                    }
                }
            }
        }

        public float Minimum
        {
            get
            {
                float f;
                // Returns 0 when the box text does not parse.
                if (float.TryParse(this.tstbMin.Text, out f)) return f;
                else return 0.0f;
            }
            set
            {
                this.modified = true;
                foreach (ChartAxis axis in axes)
                {
                    axis.Min = value;
                }
                // Set before the text is written, so the TextChanged handler shows the
                // programmatic value in the normal colour instead of gray.
                axesScalesInternal = true;
                tstbMin.Text = value.ToString();
            }
        }
        public float Maximum
        {
            get
            {
                float f;
                if (float.TryParse(this.tstbMax.Text, out f)) return f;
                else return 0.0f;
            }
            set
            {
                this.modified = true;
                foreach (ChartAxis axis in axes)
                {
                    axis.Max = value;
                }
                axesScalesInternal = true;
                tstbMax.Text = value.ToString();
            }
        }


        /// <summary>
        /// One flag shared by both boxes; the next TextChanged with parsable text clears it.
        /// </summary>
        private bool axesScalesInternal = false;
        private void tstbMax_Validating(object sender, CancelEventArgs e)
        {
            float f;
            if (float.TryParse(this.tstbMax.Text, out f))
            {
                this.tstbMax.ForeColor = System.Drawing.SystemColors.WindowText;
                // Goes through the Maximum setter, which updates all axes and the box text.
                Maximum = f;
                return;
            }
            this.tstbMax.ForeColor = Color.Red;
        }

        private void tstbMax_TextChanged(object sender, EventArgs e)
        {
            float f;
            if (float.TryParse(this.tstbMax.Text, out f))
            {
                // Text set by code gets the normal colour; user typing turns gray until validation
                // applies it.
                if (axesScalesInternal)
                {
                    this.tstbMax.ForeColor = System.Drawing.SystemColors.WindowText;
                    axesScalesInternal = false;
                    return;
                }
                this.tstbMax.ForeColor = Color.Gray;
                return;
            }
            this.tstbMax.ForeColor = Color.Red;
        }

        private void tstbMin_Validating(object sender, CancelEventArgs e)
        {
            float f;
            if (float.TryParse(this.tstbMin.Text, out f))
            {
                this.tstbMin.ForeColor = System.Drawing.SystemColors.WindowText;
                // Unlike the max box, this applies the value to the axes directly and does not set
                // axesScalesInternal or rewrite the text.
                this.modified = true;
                foreach (ChartAxis axis in axes)
                {
                    axis.Min = f;
                }
                return;
            }
            this.tstbMin.ForeColor = Color.Red;
        }

        private void tstbMin_TextChanged(object sender, EventArgs e)
        {
            float f;
            if (float.TryParse(this.tstbMin.Text, out f))
            {
                if (axesScalesInternal)
                {
                    this.tstbMin.ForeColor = System.Drawing.SystemColors.WindowText;
                    axesScalesInternal = false;
                    return;
                }
                this.tstbMin.ForeColor = Color.Gray;
                return;
            }
            this.tstbMin.ForeColor = Color.Red;
        }
    }
}
