namespace Meltazo.Calibration.Tamhini.IntermediateCode
{
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using Newtonsoft.Json;

    /// <summary>
    /// Instruction set mapper. Enables loading the JSON map from a specific location.
    /// </summary>
    public class InstructionSetMapper
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionSetMapper"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public InstructionSetMapper()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionSetMapper"/> class.
        /// </summary>
        /// <param name="controllerName">Name of the controller.</param>
        public InstructionSetMapper(string controllerName)
        {
            JsonSerializer serializer = JsonSerializer.Create();
            // An unknown controller gives an empty path and leaves Current null.
            string definitionFile = ControllerSet.Instance.GetControllerDefinitionFile(controllerName);
            if (definitionFile.Length == 0)
            {
                return;
            }

            using (TextReader sr = new StreamReader(definitionFile))
            {
                // Current stays null if the file holds JSON null; MapInstructionSet then fails its
                // null check.
                Current = serializer.Deserialize<InstructionSet>(new JsonTextReader(sr));
            }
        }

        /// <summary>
        /// Gets or sets the current.
        /// </summary>
        /// <value>The current.</value>
        public InstructionSet Current { get; set; }
    }
}
