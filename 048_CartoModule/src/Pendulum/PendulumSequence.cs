/*
 * Renders the pendulum sequence as intermediate-language text. Initialize pulls the shared
 * TemplateModel, AutomaticSignDetector and IncludeWarningText out of Session, or out of the
 * logical call context. TransformText then writes a header, optional warning and sign-detection
 * blocks, and a block of moves and dwells for each entry of TargetPositions. Each target is
 * approached from one side, or from both when IsBidirectional is set, offset by Overrun in the
 * direction from TemplateModel.ComputeSign, and repeated in a labelled loop when more than one run
 * is asked for. Session must be assigned and Initialize called before TransformText.
 */
namespace CartoModule.Pendulum {
    using Meltazo.Calibration.Tamhini.Model;
    using CartoModule.Xm60;
    using CartoModule.WarningText;
    
    /// <summary>
    /// Class to produce the transformed text.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.TextTemplating", "14.0.0.0")]
    public class PendulumSequence : PendulumSequenceBase {
        
        /// <summary>
        /// Filled only by Initialize; TransformText dereferences it on its first line, so the
        /// render throws if Initialize was skipped or found no value.
        /// </summary>
        private TemplateModel _TemplateModelField;
        
        private AutomaticSignDetector _AutomaticSignDetectorField;
        
        private IncludeWarningText _WarningTextWriterField;
        
        /// <summary>
        /// Create the template output
        /// </summary>
        public virtual string TransformText() {
            
        // Every number written below comes from this input; TargetPositions must hold at least one
        // entry because index 0 is used for the opening move.
        PartProgramInput method = this.TemplateModel.Method;

        
            this.Write(" \r\n#Intermediate language v1.0\r\nstart\r\nset_part_program_id(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.PartProgramId));
            this.Write(")\r\n");
 // Whatever the warning writer returns is appended here, between the program id and the motion
 // setup.
 if (method.IncludeWarningText){ 
            this.Write(WarningTextWriter.TransformText());
 } 
            this.Write("set_motion_type_linear\r\n");
 // True only when PartProgramUnit is exactly "millimetres"; any other value, including null,
 // selects inches.
 if (this.TemplateModel.IsTargetUnitInMM) { 
            this.Write("set_units_to_mm\r\n");
 } else { 
            this.Write("set_units_to_inches\r\n");
 } 
            this.Write("set_feedrate_units_per_minute\r\nset_movement_type_absolute\r\nset_feedrate(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Feedrate));
            this.Write(")\r\nmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            // The first target is reached directly, then machine_stop is emitted before any
            // sign-detection or measurement moves.
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[0]));
            this.Write(")\r\nmachine_stop\r\n");
 // Sign detection comes after this first positioning move, so its incremental jogs start from
 // TargetPositions[0], and its closing set_movement_type_absolute restores absolute mode for the
 // moves that follow.
 if (method.IncludeAutomaticSignDetection) { 
            this.Write(AutomaticSignDetector.TransformText());
 } 
 // The runs variable is declared under the same NumberOfRuns > 1 test that AreRunLoopsRequired
 // uses, so every jump_if_less that reads runs comes after this assignment.
 if (method.NumberOfRuns > 1) { 
            this.Write("\t\tassign(runs, ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.NumberOfRuns));
            this.Write(")\t\r\n");
 } 
            this.Write("\r\n");
 // Bidirectional: the first target gets a lead-in from the near side, and every target gets a
 // return pass from the far side. With targets 0, 100, 200 and Overrun 5, ComputeSign gives 1, so
 // target 0 is reached at -5 then 0, and later at 5 then 0. With targets 200, 100, 0 it gives -1,
 // so target 200 is reached at 205 then 200, and later at 195 then 200.
 if (method.IsBidirectional){ 
		        for(var i = 0; i < method.TargetPositions.Count; i++) {
                    // Only the first target gets the overrun lead-in; later targets are reached
                    // directly from where the previous block ended.
                    if(i == 0) {
            this.Write("\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            // Subtracting ComputeSign() * Overrun places the axis on the side facing the start of
            // the list, so the next move reaches the target in the direction of travel; the pause
            // there is Dwell divided by two.
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i] - this.TemplateModel.ComputeSign() * method.Overrun));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell / 2));
            this.Write(")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            this.Write(")\r\n\t\t\t");
 
                    }   
                    else {
            this.Write("\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            this.Write(")\r\n\t\t\t");
 
                    } 
            this.Write("\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            // The double negative adds ComputeSign() * Overrun, going past the target so the
            // following move comes back to it from the opposite direction.
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i] - -1 * this.TemplateModel.ComputeSign() * method.Overrun));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell / 2));
            this.Write(")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            this.Write(")\r\n\t\t\t\r\n\t\t\t");
 if (this.TemplateModel.AreRunLoopsRequired) { 
            // The label suffix is the target index i, so each target's loop gets its own label
            // (loop0, loop1, ...) and a jump cannot land in another target's block.
            this.Write("\t\t\t\tassign(index, 1)\r\n\t\t\t\tcreate_label(loop");
            this.Write(this.ToStringHelper.ToStringWithCulture(i));
            this.Write(", \"LOOP START\")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i] - this.TemplateModel.ComputeSign() * method.Overrun));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell / 2));
            this.Write(")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            this.Write(")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i] - -1 * this.TemplateModel.ComputeSign() * method.Overrun));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell / 2));
            this.Write(")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            // index starts at 1 and is incremented before it is compared with runs. If
            // jump_if_less branches while index is below runs, the loop body runs NumberOfRuns - 1
            // times, and with the pass above that makes NumberOfRuns passes per target; 3 runs,
            // for example, gives the body twice.
            this.Write(")\r\n\r\n\t\t\t\tincrement_variable(index, 1)\r\n\t\t\t\tjump_if_less(index, runs, loop");
            this.Write(this.ToStringHelper.ToStringWithCulture(i));
            this.Write(")\r\n");
 } 
          } 
 } 
 else{ 
            // Unidirectional: the same layout without the return pass from beyond the target, so
            // each target is only approached from one direction, and the loop repeats just that
            // one-sided approach.
            for(var i = 0; i < method.TargetPositions.Count; i++) {
                    if(i == 0) {
            this.Write("\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i] - this.TemplateModel.ComputeSign() * method.Overrun));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell / 2));
            this.Write(")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            this.Write(")\r\n\t\t\t");
 
                    } 
                    else {
            this.Write("\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            this.Write(")\r\n\t\t\t");
  
                    } 
            this.Write("\t\t\t\r\n\t\t\t");
 // The loop body here repeats only the near-side lead-in and the target move, matching the single
 // pass written above it.
 if (this.TemplateModel.AreRunLoopsRequired){ 
            this.Write("\t\t\t\tassign(index, 1)\r\n                create_label(loop");
            this.Write(this.ToStringHelper.ToStringWithCulture(i));
            this.Write(", \"LOOP START\")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i] - this.TemplateModel.ComputeSign() * method.Overrun));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell / 2));
            this.Write(")\r\n\t\t\t\tmove_linear(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.AxisUnderTest));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.TargetPositions[i]));
            this.Write(")\r\n\t\t\t\tdwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.Dwell));
            this.Write(")\r\n\t\t\t\tincrement_variable(index, 1)\r\n\t\t\t\tjump_if_less(index, runs, loop");
            this.Write(this.ToStringHelper.ToStringWithCulture(i));
            this.Write(")\r\n");
 } 
             } 
 } 
            // The closing instructions follow all target blocks, and the text gathered in
            // GenerationEnvironment is returned as the whole program.
            this.Write("set_end_program\r\nstop");
            return this.GenerationEnvironment.ToString();
        }
        
        /// <summary>
        /// Access the _TemplateModel parameter using the TryGetValue and TryGetDefaultValue
        /// methods to gracefully deal with missing values.
        /// </summary>
        private TemplateModel TemplateModel {
            get {
                return this._TemplateModelField;
            }
        }
        
        /// <summary>
        /// Access the _AutomaticSignDetector parameter using the TryGetValue and TryGetDefaultValue
        /// methods to gracefully deal with missing values.
        /// </summary>
        private AutomaticSignDetector AutomaticSignDetector {
            get {
                return this._AutomaticSignDetectorField;
            }
        }
        
        /// <summary>
        /// Access the _WarningTextWriter parameter using the TryGetValue and TryGetDefaultValue
        /// methods to gracefully deal with missing values.
        /// </summary>
        private IncludeWarningText WarningTextWriter {
            get {
                return this._WarningTextWriterField;
            }
        }
        
        /// <summary>
        /// Does nothing if Errors already holds errors, which leaves all three fields null. For
        /// each key a Session entry wins, and the logical call context is read only when that key
        /// is absent; a value of the wrong type makes the cast throw InvalidCastException.
        /// </summary>
        public virtual void Initialize() {
            if ((this.Errors.HasErrors == false)) {
                bool _TemplateModelValueAcquired = false;
                // Session is read with no null check, so it must be assigned before this call, as
                // PendulumProgramGenerator does.
                if (this.Session.ContainsKey("TemplateModel")) {
                    this._TemplateModelField = ((TemplateModel)(this.Session["TemplateModel"]));
                    _TemplateModelValueAcquired = true;
                }
                if ((_TemplateModelValueAcquired == false)) {
                    // A null result leaves the field unset here, and the failure only shows later
                    // when TransformText uses the property.
                    object data = global::System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("TemplateModel");
                    if ((data != null)) {
                        this._TemplateModelField = ((TemplateModel)(data));
                    }
                }
                bool _AutomaticSignDetectorValueAcquired = false;
                if (this.Session.ContainsKey("AutomaticSignDetector")) {
                    this._AutomaticSignDetectorField = ((AutomaticSignDetector)(this.Session["AutomaticSignDetector"]));
                    _AutomaticSignDetectorValueAcquired = true;
                }
                if ((_AutomaticSignDetectorValueAcquired == false)) {
                    object data = global::System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("AutomaticSignDetector");
                    if ((data != null)) {
                        this._AutomaticSignDetectorField = ((AutomaticSignDetector)(data));
                    }
                }
                bool _WarningTextWriterValueAcquired = false;
                if (this.Session.ContainsKey("WarningTextWriter")) {
                    this._WarningTextWriterField = ((IncludeWarningText)(this.Session["WarningTextWriter"]));
                    _WarningTextWriterValueAcquired = true;
                }
                if ((_WarningTextWriterValueAcquired == false)) {
                    object data = global::System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("WarningTextWriter");
                    if ((data != null)) {
                        this._WarningTextWriterField = ((IncludeWarningText)(data));
                    }
                }
            }
        }
    }
}
