using System;

namespace Meltazo.Calibration.Tamhini
{
    /// <summary>
    /// Static validation class to validate preconditions
    /// </summary>
    public static class Validation
    {
        /// <summary>
        /// Validates that the string is not null or empty
        /// </summary>
        /// <param name="input">The string input</param>
        /// <param name="name">The name of the variable</param>
        /// <exception cref="System.ArgumentException">A required argument was either null or empty</exception>
        public static void StringNotEmptyOrNull(string input, string name)
        {
            // Null and empty both fail here; a string of only whitespace passes.
            if (string.IsNullOrEmpty(input))
            {
                // The exception message is just the argument name, so callers see which argument
                // was empty.
                throw new ArgumentException(name);
            }
        }

        /// <summary>
        /// Validates that the object is not null
        /// </summary>
        /// <param name="input">Variable input</param>
        /// <param name="name">variable name that is being passed in as an input</param>
        public static void NotNull(object input, string name)
        {
            // Only a null reference fails; any other value, including an empty collection, passes.
            if (input == null)
            {
                throw new ArgumentNullException(name);
            }
        }
    }
}
