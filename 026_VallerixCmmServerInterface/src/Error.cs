namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Severity of an I++ error as the error table gives it.
    /// </summary>
    public enum severityLevel
    {
        None = 0,
        Warning = 1,
        Minor = 2,
        Severe = 3,
        Fatal = 9
    }

    /// <summary>
    /// Indexes of the I, J and K parts of a vector.
    /// </summary>
    public enum vectorIJKType
    {
        I = 0,
        J = 1,
        K = 2
    }

    /// <summary>
    /// Results of a command's argument check. The parser reads a result as its own error number,
    /// so each one is the number of the parser error that it stands for.
    /// </summary>
    public static class Error
    {
        public const int ERROR_SUCCESS = (int)parserCmdErrorId.OK;
        public const int ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE = (int)parserCmdErrorId.BAD_ARGUMENTS;
        public const int ERROR_ARGUMENT_INCOMPATIBLE_ARGUMENT_TYPE = (int)parserCmdErrorId.BAD_COMMAND_ARGUMENTS;
        public const int ERROR_CALIBRATE_FIRST_ARGUMENT_SHOULD_BE_FEATURE_TYPE = (int)parserCmdErrorId.BAD_FIRST_ARGUMENT;
        public const int ERROR_CALIBRATE_MULTIPLE_SETTINGS = (int)parserCmdErrorId.ARGUMENT_USED_TWICE;
        public const int ERROR_CALIBRATE_SECOND_ARGUMENT_SHOULD_BE_OTHER_TYPE = (int)parserCmdErrorId.ARGUMENT_SECOND_PART_BAD;
        public const int ERROR_COMMAND_ARGUMENT_NOT_A_VIRTUAL_TAG = (int)parserCmdErrorId.ARGUMENT_MUST_BE_EVENT_TAG;
        public const int ERROR_MEAS_PATH_TOOL_WRONG_CHECK_ARGUMENTS = (int)parserCmdErrorId.BAD_COMMAND_ARGUMENTS;
        public const int ERROR_NAMED_COORD_SYSTEM_INVALID_THETA = (int)parserCmdErrorId.THETA_OUT_OF_RANGE;
        public const int ERROR_SCANPATH_WRONG_NUM_ARGUMENTS = (int)parserCmdErrorId.TOO_FEW_ARGUMENTS;
    }
}
