using System;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// OK is zero and every error is negative, so a result below zero means failure.
    /// </summary>
    public enum CAADATA_RETURN
    {
        /// <summary>
        /// Any value other than OK is an error, ranging from -1 to -8.
        /// </summary>
        OK = 0,
    /**
     * Error No file was given to be read.
     */
    NO_FILE_GIVEN_ERROR = -1,
    /**
     * File does not exist.
     */
    FILE_DOES_NOT_EXIST_ERROR = -2,
    /**
     * File could not be read or got some bad values.
     */
    FILE_INCOMPREHENSIBLE_ERROR = -3,

    // XMath Settings
    /**
     * File could not be read due to a wrong axis count.
     */
    FILE_INCOMPREHENSIBLE_AXIS_COUNT_ERROR = -4,
    /**
     * The File does not contain any motor/axis definitions.
     */
    FILE_NO_MOTOR_DEFINITION_ERROR = -5,

    // Error Map
    /**
     * File could not be read due to an XAxis Range Issue
     */
    FILE_INCOMPREHENSIBLE_RANGE_ERROR = -6,
    /**
     * File could not be read due to an Axis Step-Size issue.
     */
    FILE_INCOMPREHENSIBLE_STEPSIZE_ERROR = -7,

    /**
     * File could not be read due to an Axis Resolution issue.
     */
    FILE_INCOMPREHENSIBLE_RESOLUTION_ERROR = -8,

    };
}
