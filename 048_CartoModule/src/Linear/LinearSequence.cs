namespace CartoModule.Linear {
    using System.Collections.Generic;
    using Meltazo.Calibration.Tamhini.Model;
    using CartoModule.Xm60;
    using CartoModule.WarningText;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.TextTemplating", "14.0.0.0")]
    public class LinearSequence : LinearSequenceBase {
        private TemplateModel _TemplateModelField;
        
        private AutomaticSignDetector _AutomaticSignDetectorField;
        
        private IncludeWarningText _WarningTextWriterField;
        
        public virtual string TransformText() {

            PartProgramInput method = this.TemplateModel.Method;
            double sign = this.TemplateModel.ComputeSign();
            List<double> targetPositions = method.TargetPositions;
            string axisUnderTest = method.AxisUnderTest;
            double overrun = method.Overrun;
            double dwell = method.Dwell;

            /* Start of template */
            this.Write("#Intermediate language v1.0\r\nstart\r\nset_part_program_id(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.PartProgramId));
            
            this.Write(")\r\n");
            

            if (method.IncludeWarningText) {
                this.Write(this.WarningTextWriter.TransformText());
            }

            this.Write("set_motion_type_linear\r\n");
            
            if (this.TemplateModel.IsTargetUnitInMM) {
            
            this.Write("set_units_to_mm\r\n");
            
            } else {
            
            this.Write("set_units_to_inches\r\n");
            
            }
            
            this.Write("set_feedrate_units_per_minute\r\nset_movement_type_absolute\r\nset_feedrate(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Feedrate));
            
            this.Write(")\r\nmove_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(axisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(targetPositions[0]));
            
            this.Write(")\r\nmachine_stop\r\n");
            
            if (method.IncludeAutomaticSignDetection){
                this.Write(this.AutomaticSignDetector.TransformText());
            }
            if (this.TemplateModel.AreRunLoopsRequired) {
            
            this.Write("assign(index, 0)\r\nassign(runs, ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(method.NumberOfRuns));
            
            this.Write(")\r\ncreate_label(loop1, \"start multiple run loop\") \r\n");
            
            }

            this.Write("        \r\n        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(axisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(targetPositions[0] - (sign * overrun)));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(dwell/2));
            
            this.Write(")\r\n");

            for (int currentRun = 0; currentRun < method.TargetPositions.Count; currentRun++) {
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(axisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(targetPositions[currentRun]));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(dwell));
            
            this.Write(")\r\n");
            
            }

            if (method.IsBidirectional) {
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(axisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(targetPositions[targetPositions.Count -1] + (sign * overrun)));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(dwell/2));
            
            this.Write(")\r\n");

                for (int currentRun = targetPositions.Count-1; currentRun >= 0; currentRun--) {
            
            this.Write("        move_linear(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(axisUnderTest));
            
            this.Write(", ");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(targetPositions[currentRun]));
            
            this.Write(")\r\n        dwell_s(");
            
            this.Write(this.ToStringHelper.ToStringWithCulture(dwell));
            
            this.Write(")\r\n");
            
                }
            }
            if (this.TemplateModel.AreRunLoopsRequired) {
            
            this.Write("        increment_variable(index, 1)\r\n        jump_if_less(index, runs, loop1)\r\n");
            
            }
            
            this.Write("set_end_program\r\nstop");
            
            /* End of template */
            return this.GenerationEnvironment.ToString();
        }

        #region Template Model
        private TemplateModel TemplateModel {
            get {
                return this._TemplateModelField;
            }
        }
        #endregion

        #region /AutomaticSignDetector
        private AutomaticSignDetector AutomaticSignDetector {
            get {
                return this._AutomaticSignDetectorField;
            }
        }
        #endregion

        #region /WarningText
        private IncludeWarningText WarningTextWriter {
            get {
                return this._WarningTextWriterField;
            }
        }
        #endregion

        public virtual void Initialize() {
            if ((this.Errors.HasErrors == false)) {
                bool _TemplateModelValueAcquired = false;
                if (this.Session.ContainsKey("TemplateModel")) {
                    this._TemplateModelField = ((TemplateModel)(this.Session["TemplateModel"]));
                    _TemplateModelValueAcquired = true;
                }
                if ((_TemplateModelValueAcquired == false)) {
                    object dataValue = System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("TemplateModel");
                    if ((dataValue != null)) {
                        this._TemplateModelField = ((TemplateModel)(dataValue));
                    }
                }
                bool _AutomaticSignDetectorValueAcquired = false;
                if (this.Session.ContainsKey("AutomaticSignDetector")) {
                    this._AutomaticSignDetectorField = ((AutomaticSignDetector)(this.Session["AutomaticSignDetector"]));
                    _AutomaticSignDetectorValueAcquired = true;
                }
                if ((_AutomaticSignDetectorValueAcquired == false)) {
                    object dataValue = System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("AutomaticSignDetector");
                    if ((dataValue != null)) {
                        this._AutomaticSignDetectorField = ((AutomaticSignDetector)(dataValue));
                    }
                }
                bool _WarningTextWriterValueAcquired = false;
                if (this.Session.ContainsKey("WarningTextWriter")) {
                    this._WarningTextWriterField = ((IncludeWarningText)(this.Session["WarningTextWriter"]));
                    _WarningTextWriterValueAcquired = true;
                }
                if ((_WarningTextWriterValueAcquired == false)) {
                    object dataValue = System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("WarningTextWriter");
                    if ((dataValue != null)) {
                        this._WarningTextWriterField = ((IncludeWarningText)(dataValue));
                    }
                }
            }
        }
    }
}
