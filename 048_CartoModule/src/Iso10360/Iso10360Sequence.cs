namespace CartoModule.Iso10360
{
    using System.Runtime;
    using System.Runtime.Remoting.Messaging;
    using CartoModule.WarningText;
    using CartoModule.Xm60;


    [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.TextTemplating", "14.0.0.0")]
    public class Iso10360Sequence : Iso10360SequenceBase
    {
#line hidden
        /// <summary>
        /// Create the template output
        /// </summary>
        public virtual string TransformText()
        {
            
            var s = this.TemplateModel.Method;

            this.Write(" \r\n#Intermediate language v1.0\r\nstart\r\nset_part_program_id(");
            
            #line 30 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.PartProgramId));
            
            #line default
            #line hidden
            this.Write(")\r\n");
            
            #line 31 "Iso10360Sequence.tt"

    if (s.IncludeWarningText) { 
            
            #line default
            #line hidden
            
            #line 32 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(WarningTextWriter.TransformText()));
            
            #line default
            #line hidden
            
            #line 33 "Iso10360Sequence.tt"
 } 
            
            #line default
            #line hidden
            this.Write("set_motion_type_linear\r\n");
            
            #line 35 "Iso10360Sequence.tt"
if(this.TemplateModel.IsTargetUnitInMM) { 
            
            #line default
            #line hidden
            this.Write("set_units_to_mm\r\n");
            
            #line 36 "Iso10360Sequence.tt"
} else { 
            
            #line default
            #line hidden
            this.Write("set_units_to_inches\r\n");
            
            #line 37 "Iso10360Sequence.tt"
} 
            
            #line default
            #line hidden
            this.Write("set_feedrate_units_per_minute\r\nset_movement_type_absolute\r\nset_feedrate(");
            
            #line 39 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.Feedrate));
            
            #line default
            #line hidden
            this.Write(")\r\n");
            
            #line 40 "Iso10360Sequence.tt"

    double pos1        = s.TargetPositions[0];
    double stepInWait  = s.Dwell;
    double stepInWait2 = s.Dwell/2;
    double overrun = s.Overrun * this.TemplateModel.ComputeSign();
            
            #line default
            #line hidden
            this.Write("move_linear(");
            
            #line 43 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.AxisUnderTest));
            
            #line default
            #line hidden
            this.Write(", ");
            
            #line 43 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(pos1));
            
            #line default
            #line hidden
            this.Write(")\r\ndwell_s(");
            
            #line 44 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(stepInWait2));
            
            #line default
            #line hidden
            this.Write(")\r\nmachine_stop\r\n");
            
            #line 45 "Iso10360Sequence.tt"

    if(s.IncludeAutomaticSignDetection)
    {
        
            
            #line default
            #line hidden
            
            #line 48 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(AutomaticSignDetector.TransformText()));
            
            #line default
            #line hidden
            
            #line 49 "Iso10360Sequence.tt"

    }

    int runs = s.NumberOfRuns;
    if(runs > 1)
    {
            
            #line default
            #line hidden
            this.Write("assign(index, 0)\r\nassign(runs, ");
            
            #line 54 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.NumberOfRuns));
            
            #line default
            #line hidden
            this.Write(")\r\ncreate_label(loop1, start multiple run loop) \r\n");
            
            #line 55 "Iso10360Sequence.tt"

    }

    for (int i = 1; i < s.TargetPositions.Count; i++) 
    {
            
            #line default
            #line hidden
            this.Write("move_linear(");
            
            #line 58 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.AxisUnderTest));
            
            #line default
            #line hidden
            this.Write(", ");
            
            #line 58 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture((pos1 - overrun)));
            
            #line default
            #line hidden
            this.Write(")\r\ndwell_s(");
            
            #line 59 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(stepInWait2));
            
            #line default
            #line hidden
            this.Write(")\r\nmove_linear(");
            
            #line 60 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.AxisUnderTest));
            
            #line default
            #line hidden
            this.Write(", ");
            
            #line 60 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(pos1));
            
            #line default
            #line hidden
            this.Write(")\r\ndwell_s(");
            
            #line 61 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(stepInWait));
            
            #line default
            #line hidden
            this.Write(")\r\nmove_linear(");
            
            #line 62 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.AxisUnderTest));
            
            #line default
            #line hidden
            this.Write(", ");
            
            #line 62 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(s.TargetPositions[i]));
            
            #line default
            #line hidden
            this.Write(")\r\ndwell_s(");
            
            #line 63 "Iso10360Sequence.tt"
            this.Write(this.ToStringHelper.ToStringWithCulture(stepInWait));
            
            #line default
            #line hidden
            this.Write(")\r\n");
            
            #line 64 "Iso10360Sequence.tt"

    }
    if(runs > 1)
    {
            
            #line default
            #line hidden
            this.Write("        increment_variable(index, 1)\r\n        jump_if_less(index, runs, loop1)\r\n");
            
            #line 67 "Iso10360Sequence.tt"

    }

            
            #line default
            #line hidden
            this.Write("set_end_program\r\nstop\r\n");
            return this.GenerationEnvironment.ToString();
        }
        
        #line default
        #line hidden
        #region Property(s)

        private CartoModule.TemplateModel _TemplateModelField;
        /// <summary>
        /// Session parameter TemplateModel
        /// </summary>
        private CartoModule.TemplateModel TemplateModel
        {
            get
            {
                return this._TemplateModelField;
            }
        }

        private CartoModule.Xm60.AutomaticSignDetector _AutomaticSignDetectorField;
        /// <summary>
        /// Session parameter AutomaticSignDetector
        /// </summary>
        private CartoModule.Xm60.AutomaticSignDetector AutomaticSignDetector
        {
            get
            {
                return this._AutomaticSignDetectorField;
            }
        }

        private CartoModule.WarningText.IncludeWarningText _WarningTextWriterField;
        /// <summary>
        /// Session parameter WarningTextWriter
        /// </summary>
        private CartoModule.WarningText.IncludeWarningText WarningTextWriter
        {
            get
            {
                return this._WarningTextWriterField;
            }
        }
        #endregion
        #region Method(s)
        /// <summary>
        /// Method that runs when template is first invoked.
        /// It is intended for setting up context.
        /// </summary>
        public virtual void Initialize()
        {
            if ((this.Errors.HasErrors == false))
            {
                bool TemplateModelValueAcquired = false;
                if (this.Session.ContainsKey("TemplateModel"))
                {
                    this._TemplateModelField = ((CartoModule.TemplateModel)(this.Session["TemplateModel"]));
                    TemplateModelValueAcquired = true;
                }
                if ((TemplateModelValueAcquired == false))
                {
                    object data = CallContext.LogicalGetData("TemplateModel");
                    if ((data != null))
                    {
                        this._TemplateModelField = ((CartoModule.TemplateModel)(data));
                    }
                }
                bool AutomaticSignDetectorValueAcquired = false;
                if (this.Session.ContainsKey("AutomaticSignDetector"))
                {
                    this._AutomaticSignDetectorField = ((CartoModule.Xm60.AutomaticSignDetector)(this.Session["AutomaticSignDetector"]));
                    AutomaticSignDetectorValueAcquired = true;
                }
                if ((AutomaticSignDetectorValueAcquired == false))
                {
                    object data = CallContext.LogicalGetData("AutomaticSignDetector");
                    if ((data != null))
                    {
                        this._AutomaticSignDetectorField = ((CartoModule.Xm60.AutomaticSignDetector)(data));
                    }
                }
                bool WarningTextWriterValueAcquired = false;
                if (this.Session.ContainsKey("WarningTextWriter"))
                {
                    this._WarningTextWriterField = ((CartoModule.WarningText.IncludeWarningText)(this.Session["WarningTextWriter"]));
                    WarningTextWriterValueAcquired = true;
                }
                if ((WarningTextWriterValueAcquired == false))
                {
                    object data = CallContext.LogicalGetData("WarningTextWriter");
                    if ((data != null))
                    {
                        this._WarningTextWriterField = ((CartoModule.WarningText.IncludeWarningText)(data));
                    }
                }
            }
        }
        #endregion
    }
}
