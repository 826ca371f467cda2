/*
 * Represents a program variable that maps to a controller register: Convert returns
 * VariableRegisterStartIndex plus Id as an invariant-culture string, so a start index of 100 with
 * Id 3 yields "103".
 */
using System;
using System.Globalization;
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Constructs
{
    public class Variable : IProgramIdentifier
    {
        public Variable(int id, string name)
        {
            Id = id;

            Name = name;

            // A null or empty name becomes var followed by the id, so id 3 gives var3.
            if (String.IsNullOrEmpty(name))
            {
                Name = "var" + id;
            }
        }

        public int Id { get; set; }

        public string Name { get; set; }

        public object Convert(InstructionSet instructionSet)
        {
            Validation.NotNull(instructionSet, "instructionSet");

            return (instructionSet.VariableRegisterStartIndex + Id).ToString(CultureInfo.InvariantCulture);
        }

        public override string ToString()
        {
            return Id.ToString(CultureInfo.InvariantCulture);
        }
    }
}
