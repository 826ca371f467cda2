using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Diagnostics.Reporting
{
    /// <summary>
    /// Results of a command's argument check. The parser reads a result as its own error number,
    /// so each one is the number of the parser error that it stands for.
    /// </summary>
    public static class ReportNode
    {
        public const int NO_ERROR = (int)parserCmdErrorId.OK;
        public const int ERR_COMMAND_COULD_NOT_BE_PARSED = (int)parserCmdErrorId.BAD_COMMAND_ARGUMENTS;
        public const int ERR_COMMAND_WRONG_ARGUMENT = (int)parserCmdErrorId.BAD_ARGUMENTS;
        public const int ERR_COMMAND_WRONG_NUMBER_OF_ARGUMENTS = (int)parserCmdErrorId.TOO_FEW_ARGUMENTS;
        public const int ERR_INPLANE_DIAMETER_NOT_POSITIVE = (int)parserCmdErrorId.DIAMETER_MUST_BE_POSITIVE;
        public const int ERR_INPLANE_NUMBER_NOT_INTEGER = (int)parserCmdErrorId.NUMBER_THROUGH_MUST_BE_INTEGER;
        public const int ERR_INPLANE_NUMBER_TO_SMALL = (int)parserCmdErrorId.NUMBER_THROUGH_MUST_BE_POSITIVE;
        public const int ERR_SAMPLE_RADIUS_NONPOSITIVE = (int)parserCmdErrorId.ARGUMENT_MUST_BE_POSITIVE;
        public const int ERR_SET_CSY_THETA_OUT_OF_RANGE = (int)parserCmdErrorId.THETA_OUT_OF_RANGE;
        public const int ERR_SET_CSY_WRONG_COORDINATE_TYPE = (int)parserCmdErrorId.BAD_FIRST_ARGUMENT;
        public const int ERR_STEP_WIDTH_VALUE_OUT_OF_RANGE = (int)parserCmdErrorId.STEPW_MUST_BE_POSITIVE;
    }
}
