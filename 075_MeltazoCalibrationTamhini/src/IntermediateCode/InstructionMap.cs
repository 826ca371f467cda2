namespace Meltazo.Calibration.Tamhini.IntermediateCode
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Instruction map.
    /// </summary>
    public class InstructionMap
    {
        /// <summary>
        /// Gets or sets the instruction.
        /// </summary>
        /// <value>The instruction.</value>
        public string Instruction { get; set; }

        /// <summary>
        /// Gets the map to.
        /// </summary>
        /// <value>The map to.</value>
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists"), SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public List<string> MapTo { get; set; }
    }
}
