namespace CartoModule.Pilgrim
{
    using System.Linq;
    using CartoModule.Xm60;
    using CartoModule.WarningText;
    using Meltazo.Calibration.Tamhini.Model;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.TextTemplating", "14.0.0.0")]
    public class PilgrimSequence : PilgrimSequenceBase
    {
        private TemplateModel _TemplateModelField;
        
        private AutomaticSignDetector _AutomaticSignDetectorField;
        
        private IncludeWarningText _WarningTextWriterField;

        public PartProgramInput Method { get; set; }

        private double ComputeSign()
        {
            if (Method.TargetPositions.Count > 1 && Method.TargetPositions.First() > Method.TargetPositions.Last())
            {
                return -1;
            }
            return 1;
        }

        private double PreviousTarget { get; set; }

        private double CurrentDwell { get; set; }

        private bool IsLastRunAppliedForUnidirections { get; set; }

        private bool RequireLoop
        {
            get
            {
                return this.Method.NumberOfRuns > 1;
            }
        }

        public virtual string TransformText()
        {

            PartProgramInput method = this.TemplateModel.Method;

            /* Start of template */

            this.Write(" \r\n#Intermediate language v1.0\r\nstart\r\nset_part_program_id(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.PartProgramId));
            
            this.Write(")\r\n");
            
            if (method.IncludeWarningText)
            {
                this.Write(this.WarningTextWriter.TransformText());
            }

            this.Write("set_motion_type_linear\r\n");
            
            if (this.TemplateModel.IsTargetUnitInMM)
            {
            
            this.Write("set_units_to_mm\r\n");
            
            }
            else
            {
            
            this.Write("set_units_to_inches\r\n");
            
            }
            
            this.Write("set_feedrate_units_per_minute\r\nset_movement_type_absolute\r\nset_feedrate(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Feedrate));
            
            this.Write(")\r\nmove_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[0]));
            
            this.Write(")\r\nmachine_stop\r\n");
            
            if (method.IncludeAutomaticSignDetection)
            {
                this.Write(this.AutomaticSignDetector.TransformText());
            }

            PreviousTarget = (method.TargetPositions[0] - (this.TemplateModel.ComputeSign() * method.Overrun));
            CurrentDwell = method.Dwell/2;

            if (this.TemplateModel.AreRunLoopsRequired)
            {
            
            this.Write("assign(runIndex, 0)\r\nassign(runs, ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.NumberOfRuns));
            
            this.Write(")\r\n");
            
            }
            if (this.TemplateModel.AreRunLoopsRequired)
            {
            
            this.Write("create_label(loop0, \"START RUN LOOP\")\r\n");
            
            }
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[0] - (this.TemplateModel.ComputeSign() * method.Overrun)));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell/2));
            
            this.Write(")\r\n        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[0]));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            
            this.Write(")\r\n");
            
            if (this.TemplateModel.AreRunLoopsRequired)
            {
            
            this.Write("        increment_variable(runIndex, 1)\r\n        jump_if_less(runIndex, runs, loop0" +
                    ")\r\n\t\t");
            
            if (method.TargetPositions.Count > 1)
            {
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[0] - (this.TemplateModel.ComputeSign() * method.Overrun)));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell/2));
            
            this.Write(")\r\n");
            
            }
            }
            for (int i = 1; i < method.TargetPositions.Count; i++)
            {
                if (method.NumberOfRuns == 1)
                {
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(PreviousTarget));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(CurrentDwell));
            
            this.Write(")\r\n");
            
                }
                if (method.IsBidirectional == false)
                {
                    PreviousTarget = method.TargetPositions[i - 1];
                }
                if (this.TemplateModel.AreRunLoopsRequired)
                {
            
            this.Write("assign(runIndex, 0)\r\ncreate_label(loop");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(i));
            
            this.Write(", \"START RUN LOOP\")\r\n");
            
                }
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            
            this.Write(")\r\n");
            
                if (method.NumberOfRuns > 1)
                {
            
            this.Write("       move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i - 1]));
            
            this.Write(")\r\n       dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            
            this.Write(")\r\n");
            
                }

                if (this.TemplateModel.AreRunLoopsRequired)
                {
            
            this.Write(" \r\n       increment_variable(runIndex, 1)\r\n\t   ");
            
                if (i == (method.TargetPositions.Count - 1) && method.IsBidirectional == false)
                {
            
            this.Write("\t\tassign(runs, ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.NumberOfRuns - 1));
            
            this.Write(")\r\n\t\t");
            
                }
            
            this.Write(" \r\n       jump_if_less(runIndex, runs , loop");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(i));
            
            this.Write(")\r\n\t");
            
                }

                PreviousTarget = method.TargetPositions[i - 1];
                CurrentDwell = method.Dwell;
            }

            if (method.IsBidirectional)
            {
                if (method.NumberOfRuns == 1)
                {
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(PreviousTarget));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(CurrentDwell));
            
            this.Write(")\r\n");
            
                }
                if (this.TemplateModel.AreRunLoopsRequired)
                {
            
            this.Write("\t\tassign(runIndex, 0)\r\n        create_label(loop");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions.Count));
            
            this.Write(", \"START RUN LOOP\")\r\n\t");
            
                }
            
            this.Write("\t\tmove_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[method.TargetPositions.Count - 1] + (this.TemplateModel.ComputeSign() * method.Overrun)));
            
            this.Write(")\r\n\t\tdwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell/2));
            
            this.Write(")\r\n\r\n\t\tmove_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[method.TargetPositions.Count - 1]));
            
            this.Write(")\r\n\t\tdwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            
            this.Write(")\r\n\r\n\t");
            
                if (this.TemplateModel.AreRunLoopsRequired)
                {
            
            this.Write("\t\tincrement_variable(runIndex, 1)\r\n\t\tjump_if_less(runIndex, runs , loop");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions.Count));
            
            this.Write(")\r\n\t");
            
                }
            }
            else if (method.NumberOfRuns > 1 && method.TargetPositions.Count > 1)
            {
            
            this.Write("\t\tmove_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[method.TargetPositions.Count - 1]));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            
            this.Write(")\r\n");
            
            }
            
            this.Write("set_end_program\r\nstop");
            
            /* End of template */

            return this.GenerationEnvironment.ToString();
        }

        #region Template Model
        private TemplateModel TemplateModel
        {
            get
            {
                return this._TemplateModelField;
            }
        }
        #endregion

        #region /AutomaticSignDetector
        private AutomaticSignDetector AutomaticSignDetector
        {
            get
            {
                return this._AutomaticSignDetectorField;
            }
        }
        #endregion

        #region /WarningText
        private IncludeWarningText WarningTextWriter
        {
            get
            {
                return this._WarningTextWriterField;
            }
        }
        #endregion

        public virtual void Initialize()
        {
            if ((this.Errors.HasErrors == false))
            {
                bool _TemplateModelValueAcquired = false;
                if (this.Session.ContainsKey("TemplateModel"))
                {
                    this._TemplateModelField = ((TemplateModel)(this.Session["TemplateModel"]));
                    _TemplateModelValueAcquired = true;
                }
                if ((_TemplateModelValueAcquired == false))
                {
                    object dataValue = System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("TemplateModel");
                    if ((dataValue != null))
                    {
                        this._TemplateModelField = ((TemplateModel)(dataValue));
                    }
                }
                bool _AutomaticSignDetectorValueAcquired = false;
                if (this.Session.ContainsKey("AutomaticSignDetector"))
                {
                    this._AutomaticSignDetectorField = ((AutomaticSignDetector)(this.Session["AutomaticSignDetector"]));
                    _AutomaticSignDetectorValueAcquired = true;
                }
                if ((_AutomaticSignDetectorValueAcquired == false))
                {
                    object dataValue = System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("AutomaticSignDetector");
                    if ((dataValue != null))
                    {
                        this._AutomaticSignDetectorField = ((AutomaticSignDetector)(dataValue));
                    }
                }
                bool _WarningTextWriterValueAcquired = false;
                if (this.Session.ContainsKey("WarningTextWriter"))
                {
                    this._WarningTextWriterField = ((IncludeWarningText)(this.Session["WarningTextWriter"]));
                    _WarningTextWriterValueAcquired = true;
                }
                if ((_WarningTextWriterValueAcquired == false))
                {
                    object dataValue = System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("WarningTextWriter");
                    if ((dataValue != null))
                    {
                        this._WarningTextWriterField = ((IncludeWarningText)(dataValue));
                    }
                }
            }
        }
    }
}
