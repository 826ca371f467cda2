/*
 * Represents a jump target tied to the instruction it marks, and takes its line number from that
 * instruction. Convert renders the label for an instruction set. When LabelFormat holds a
 * {{Property}} placeholder naming one of this object's public properties, that property's value is
 * substituted into the format. Otherwise the line number is returned as an int.
 */
using System.Globalization;
using System.Reflection;
using System.Text.RegularExpressions;
using Meltazo.Calibration.Tamhini.IntermediateCode.Instructions;
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Constructs
{
    public class Label : IProgramIdentifier
    {
        public Label(string name, int id)
        {
            Name = name;
            Id = id;
        }

        public Label(string name, int id, Instruction attachedInstruction)
        {
            Name = name;
            AttachedInstruction = attachedInstruction;
            Id = id;
        }

        public Instruction AttachedInstruction { get; set; }

        public int Id { get; private set; }

        /// <summary>
        /// AttachedInstruction must be set before this is read.
        /// </summary>
        public int LineNumber
        {
            get
            {
                return AttachedInstruction.LineNumber;
            }
        }

        public string Name { get; private set; }

        public object Convert(InstructionSet instructionSet)
        {
            Validation.NotNull(instructionSet, "instructionSet");

            var labelFormat = instructionSet.LabelFormat;

            if (!string.IsNullOrWhiteSpace(labelFormat))
            {
                // Only the first {{...}} match is used. For example, LabelFormat N{{Id}} with Id 4
                // gives N4, while an unknown key such as {{Foo}}, or a format with no placeholder,
                // falls through to the line number.
                var regex = @"\{{(.*?)\}}";

                var matcher = Regex.Match(labelFormat, regex, RegexOptions.Singleline);

                var key = matcher.Value.Replace("{", "").Replace("}", "");

                foreach (var propertyInfo in GetType().GetProperties())
                {
                    if (propertyInfo.Name.Equals(key))
                    {
                        return labelFormat.Replace(matcher.Value, propertyInfo.GetValue(this).ToString());
                    }
                }
            }

            return LineNumber;
        }

        public override string ToString()
        {
            return LineNumber.ToString(CultureInfo.InvariantCulture);
        }
    }
}
