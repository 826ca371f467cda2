/*
 * Produces the intermediate-language block that jogs each sign-detection axis forward and back by
 * SignDetectionMovesAmount, for insertion into a larger program. Initialize must run after Session
 * holds a "TemplateModel" entry, or after the logical call context supplies one, because
 * TransformText reads all its inputs through that model.
 */
namespace CartoModule.Xm60 {
    using Meltazo.Calibration.Tamhini.Model;
    
    /// <summary>
    /// Class to produce the transformed text.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.TextTemplating", "14.0.0.0")]
    public class AutomaticSignDetector : AutomaticSignDetectorBase {
        
        /// <summary>
        /// Set only by Initialize; it stays null until then, and TransformText throws on it.
        /// </summary>
        private TemplateModel _TemplateModelField;
        
        /// <summary>
        /// Create the template output
        /// </summary>
        public virtual string TransformText() {
            
        PartProgramInput method = this.TemplateModel.Method;

        
            this.Write(" \r\n");
this.Write("\r\n// automatic sign detection moves start\r\n");

        // The closing pause is Dwell divided by two, the same half-dwell the pendulum sequence
        // uses around its overrun moves.
        var dwell = method.Dwell / 2;

        
// Each axis gets a plus move and then a minus move of the same size, each followed by
// dwell_s(0.5), so the net displacement is zero. For example, axes X and Y with amount 2 emit X
// +2, X -2, Y +2, Y -2. An empty SignDetectionAxes emits only the comment lines, the absolute-mode
// line and the final dwell.
foreach(var axis in method.SignDetectionAxes) {
            this.Write("// move ");
            this.Write(this.ToStringHelper.ToStringWithCulture(axis));
            this.Write(" axis \r\nmove_linear_incremental(");
            this.Write(this.ToStringHelper.ToStringWithCulture(axis));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(method.SignDetectionMovesAmount));
            this.Write(")\r\ndwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(0.5));
            this.Write(")\r\nmove_linear_incremental(");
            this.Write(this.ToStringHelper.ToStringWithCulture(axis));
            this.Write(", ");
            this.Write(this.ToStringHelper.ToStringWithCulture(-1 * method.SignDetectionMovesAmount));
            this.Write(")\r\ndwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(0.5));
            this.Write(")\r\n    ");
 } 
            // Absolute mode is written after the incremental jogs so that any move_linear
            // following in the caller's text is read as an absolute position.
            this.Write("set_movement_type_absolute\r\ndwell_s(");
            this.Write(this.ToStringHelper.ToStringWithCulture(dwell));
            this.Write(")\r\n// automatic sign detection moves end\r\n");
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
        /// Works like the pendulum sequence's lookup: the Session entry comes first, the logical
        /// call context is used only when the key is absent, and nothing is set if Errors already
        /// has errors.
        /// </summary>
        public virtual void Initialize() {
            if ((this.Errors.HasErrors == false)) {
                bool _TemplateModelValueAcquired = false;
                if (this.Session.ContainsKey("TemplateModel")) {
                    this._TemplateModelField = ((TemplateModel)(this.Session["TemplateModel"]));
                    _TemplateModelValueAcquired = true;
                }
                if ((_TemplateModelValueAcquired == false)) {
                    object data = global::System.Runtime.Remoting.Messaging.CallContext.LogicalGetData("TemplateModel");
                    if ((data != null)) {
                        this._TemplateModelField = ((TemplateModel)(data));
                    }
                }
            }
        }
    }
}
