/*
 * Holds the intermediate-code instruction names and checks instructions against them. The
 * constants are the ExecutionCode strings. The constructor fills SupportedCommands with all twenty
 * constants and VariableManipulationInstructions with the two that change a variable.
 * ValidateInstruction rejects any instruction whose trimmed code is not in SupportedCommands. Each
 * instance builds its own lists.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    internal class KnownInstructions
    {
        /// <summary>
        /// These strings must match InstructionMaps entries exactly, since
        /// Instruction.ConvertInstruction finds template lines with an Equals comparison on
        /// ExecutionCode.
        /// </summary>
        public const string MoveLinear = "move_linear";
        public const string MoveLinearIncremental = "move_linear_incremental";
        public const string SetDwell = "dwell_s";
        public const string SetEndProgram = "set_end_program";
        public const string SetFeedrate = "set_feedrate";
        public const string SetFeedrateUnitsPerMinute = "set_feedrate_units_per_minute";
        public const string SetMachineStop = "machine_stop";
        public const string SetMotionTypeLinear = "set_motion_type_linear";
        public const string SetMovementTypeAbsolute = "set_movement_type_absolute";
        public const string SetMovementTypeIncremental = "set_movement_type_incremental";
        public const string SetPartProgramId = "set_part_program_id";
        public const string SetTargetUnitsAsInches = "set_units_to_inches";
        public const string SetTargetUnitsAsMillimetres = "set_units_to_mm";
        public const string Start = "start";
        public const string Stop = "stop";

        // Math Operations
        public const string Assign = "assign";
        public const string IncrementVariable = "increment_variable";

        //Looping
        public const string JumpIfLess = "jump_if_less";
        public const string CreateLabel = "create_label";

        // Comments
        public const string Comment = "//";

        public KnownInstructions()
        {
            // VariableManipulationInstructions holds only Assign and IncrementVariable, and both
            // also appear in SupportedCommands.
            VariableManipulationInstructions = new List<string>();
            VariableManipulationInstructions.Add(Assign);
            VariableManipulationInstructions.Add(IncrementVariable);

            SupportedCommands = new List<string>();
            SupportedCommands.Add(SetPartProgramId);
            SupportedCommands.Add(SetMotionTypeLinear);
            SupportedCommands.Add(Start);
            SupportedCommands.Add(Stop);
            SupportedCommands.Add(SetFeedrate);
            SupportedCommands.Add(SetMovementTypeAbsolute);
            SupportedCommands.Add(SetMovementTypeIncremental);
            SupportedCommands.Add(SetFeedrateUnitsPerMinute);
            SupportedCommands.Add(MoveLinear);
            SupportedCommands.Add(MoveLinearIncremental);
            SupportedCommands.Add(SetDwell);
            SupportedCommands.Add(SetMachineStop);
            SupportedCommands.Add(SetEndProgram);
            SupportedCommands.Add(Assign);
            SupportedCommands.Add(IncrementVariable);
            SupportedCommands.Add(JumpIfLess);
            SupportedCommands.Add(Comment);
            SupportedCommands.Add(CreateLabel);
            SupportedCommands.Add(SetTargetUnitsAsInches);
            SupportedCommands.Add(SetTargetUnitsAsMillimetres);
        }

        /// <summary>
        /// Both lists are exposed as IList, so callers can add or remove entries on an instance
        /// after construction and thereby change what ValidateInstruction accepts.
        /// </summary>
        public IList<string> SupportedCommands { get; private set; }

        public IList<string> VariableManipulationInstructions { get; private set; }

        public void ValidateInstruction(Instruction instruction)
        {
            Validation.NotNull(instruction, "instruction");

            // Surrounding whitespace is trimmed but the match is case-sensitive. " start " passes,
            // while "Start" throws a ParseException whose message includes the instruction's
            // ToString text.
            if (!SupportedCommands.Contains(instruction.ExecutionCode.Trim()))
            {
                throw new ParseException("Invalid instruction found. Instruction: " + instruction);
            }
        }
    }
}
