namespace Meltazo.Calibration.Tamhini.IntermediateCode
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Instruction set.
    /// </summary>
    public class InstructionSet
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionSet"/> class.
        /// </summary>
        public InstructionSet()
        {
            // Starts empty so a definition file without instruction maps still gives a usable
            // list.
            this.InstructionMaps = new List<InstructionMap>();
        }

        /// <summary>
        /// Gets or sets the controller.
        /// </summary>
        /// <value>The controller.</value>
        public string Controller { get; set; }

        /// <summary>
        /// Gets or sets the end of line format.
        /// </summary>
        /// <value>The end of line format.</value>
        public string EndOfLineFormat { get; set; }

        /// <summary>
        /// Gets or sets the file extension.
        /// </summary>
        /// <value>The file extension.</value>
        public string FileExtension { get; set; }

        /// <summary>
        /// Gets or sets the instruction maps.
        /// </summary>
        /// <value>The instruction maps.</value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public List<InstructionMap> InstructionMaps { get; set; }

        /// <summary>
        /// Gets or sets the label format.
        /// </summary>
        /// <value>The label format.</value>
        public string LabelFormat { get; set; }

        /// <summary>
        /// Gets or sets the line number format.
        /// </summary>
        /// <value>The line number format.</value>
        public string LineNumberFormat { get; set; }

        /// <summary>
        /// Gets or sets the preferred encoding.
        /// </summary>
        /// <value>The preferred encoding.</value>
        public string PreferredEncoding { get; set; }

        /// <summary>
        /// Gets or sets the variable prefix.
        /// </summary>
        /// <value>The variable prefix.</value>
        public string VariablePrefix { get; set; }

        /// <summary>
        /// Gets or sets the variable register start index.
        /// </summary>
        /// <value>The variable register start index.</value>
        public int VariableRegisterStartIndex { get; set; }

        /// <summary>
        /// Gets or sets the version number.
        /// </summary>
        /// <value>The version number.</value>
        public string VersionNumber { get; set; }
    }
}
