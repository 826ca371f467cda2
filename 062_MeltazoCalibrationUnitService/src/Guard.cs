/*
 * Static argument checks that throw ArgumentNullException or ArgumentException with a localized
 * message when a precondition fails, and return silently otherwise.
 */
using System;
using System.Globalization;
using System.Resources;
using Meltazo.Calibration.UnitService.Properties;

namespace Meltazo.Calibration.UnitService
{
    internal static class Guard
    {
        public static void ArgumentNotNullOrEmptyString(string argumentValue, string argumentName)
        {
            // The null check runs first so the Length read below cannot fail; a string of only
            // whitespace passes.
            Guard.ArgumentNotNull(argumentValue, argumentName);
            if (argumentValue.Length == 0)
            {
                throw new ArgumentException(string.Format(System.Globalization.CultureInfo.CurrentCulture, Resources.StringCannotBeEmpty, argumentName));
            }
        }

        public static void ArgumentNotNull(object argumentValue, string argumentName)
        {
            if (argumentValue == null)
            {
                throw new ArgumentNullException(argumentName);
            }
        }

        /// <summary>
        /// Enum.IsDefined matches only named values, so a combination of flag values that has no
        /// name of its own is rejected.
        /// </summary>
        public static void EnumValueIsDefined(Type enumType, object value, string argumentName)
        {
            if (!Enum.IsDefined(enumType, value))
            {
                throw new ArgumentException(string.Format(System.Globalization.CultureInfo.CurrentCulture, Resources.InvalidEnumValue, argumentName, enumType.ToString()));
            }
        }

        public static void TypeIsAssignableFromType(Type assignee, Type providedType, string argumentName)
        {
            // Passes when assignee equals, derives from or implements providedType, for example
            // LinearUnitConverter checked against IUnitConverter.
            if (!providedType.IsAssignableFrom(assignee))
            {
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Resources.TypeNotCompatible, assignee, providedType), argumentName);
            }
        }
    }
}
