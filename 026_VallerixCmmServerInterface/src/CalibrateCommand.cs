/*
 * Holds the optional sphere size for a Calibrate command. The size is filled by the constructors,
 * the setters, or by validating a parsed argument list in CheckArguments, and getCommandStringT
 * writes it back as command text. The parsed list arrives as parallel arrays indexed by position:
 * argTypes says what each item is, and argKeywords and argDoubles hold the keyword and the number
 * at the same index. CheckArguments and the setters share hasSphereDiameter, so a size set before
 * CheckArguments runs makes any sphere group in the arguments fail with the multiple-settings
 * error.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    /*******************************
     * class: CalibrateCommand
     * *****************************/
    public class CalibrateCommand : Command
    {
        /// <summary>
        /// Decides whether getCommandStringT writes the Sphere.Diameter clause. CheckArguments also
        /// reads it to reject a second setting.
        /// </summary>
        private Boolean hasSphereDiameter;
        private Double sphereDiameter;

        // optional parameters (If not given, use default values)
        public CalibrateCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.Calibrate)
        {
        }

        /// <summary>
        /// Chains to the tag-only constructor so the tag and command name are set first, then
        /// stores the optional sphere values.
        /// </summary>
        public CalibrateCommand(Int32 tgNum, Boolean inHasSphereDiameter, Double inSphereDiameter) :
            this(tgNum)
        {
            hasSphereDiameter = inHasSphereDiameter;
            sphereDiameter = inSphereDiameter;
        }

        ~CalibrateCommand()
        {
        }

        public void setHasSphereDiameter(Boolean inHasSphereDiameter)
        {
            hasSphereDiameter = inHasSphereDiameter;
        }

        public void setSphereDiameter(Double inSphereDiameter)
        {
            sphereDiameter = inSphereDiameter;
        }

        public Boolean getHasSphereDiameter()
        {
            return hasSphereDiameter;
        }

        public Double getSphereDiameter()
        {
            return sphereDiameter;
        }

        /// <summary>
        /// Builds the text with the invariant culture, so the decimal separator is always a dot.
        /// For tag T and diameter 25 it gives T Calibrate(Sphere.Diameter(25.000000)), and with
        /// hasSphereDiameter false it gives T Calibrate().
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            // Tracks whether a clause has already been written, so that a later clause would get a
            // leading comma.
            Boolean first = false;
            NumberFormatInfo format1 = NumberFormatInfo.InvariantInfo;
            String format2 = "{0} Calibrate(";
            String retVal = String.Format(format1, format2, tagString);

            // Optional parameters
            if (hasSphereDiameter)
            {
                if (first)
                {
                    retVal += ", ";
                    first = false;
                }
				NumberFormatInfo format3 = NumberFormatInfo.InvariantInfo;
				String format4 = "Sphere.Diameter({0:f6})";
				retVal += String.Format(format3, format4, sphereDiameter);
                first = true;
            }

            return retVal + ")";
        }

        /// <summary>
        /// Reads the arguments in groups of six: feature-type keyword, dot, sphere keyword, open
        /// parenthesis, number, close parenthesis. Groups are separated by dollar items. It returns
        /// an error code at the first mismatch and ERROR_SUCCESS when the whole list fits.
        /// </summary>
        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
                // An empty argument list is rejected, because calibrate needs at least one sphere
                // group here.
                if (argCount <= 0)
                {
                    return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
                }

                for (int i = 0; i < argCount; i++)
                {
                    // At least six items must remain from i before any of them is indexed. For
                    // example, argCount 5 fails here on the first pass.
                    if (argCount < i + 6)
                    {
                        return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
                    }

                    // First argument always feature type
                    if ((argTypes[i] != argItemType.ARGKEYWORD) || 
                        (argKeywords[i].Item1 != (int)otherKeyType.FeatureType) ||
                        (argKeywords[i].Item2 != typeof(featureType)))
                    {
                        return (Error.ERROR_CALIBRATE_FIRST_ARGUMENT_SHOULD_BE_FEATURE_TYPE);
                    }

                    // The item between the two keywords must be a dot, otherwise code 19 is
                    // returned.
                    if (argTypes[i + 1] != argItemType.ARGDOT)
                    {
                        return (19);
                    }

                    // Second argument must be an other type
                    // For now other types are:
                    //		Sphere.Diameter(<diameter>)
                    //		Sphere.Radius(<Radius>)
                    if (argTypes[i + 2] != argItemType.ARGKEYWORD)
                    {
                        return (Error.ERROR_CALIBRATE_SECOND_ARGUMENT_SHOULD_BE_OTHER_TYPE);
                    }

                    // Index i is already known to be the feature-type keyword, so this requires
                    // the third item to be the sphere-diameter or sphere-radius keyword of type
                    // otherKeyType.
                    if (
                        ((argKeywords[i].Item1 == (int)otherKeyType.FeatureType) && (
                            (argKeywords[i + 2].Item1 != (int)otherKeyType.GeometryElementTypeSphereDiameter) && 
                            (argKeywords[i + 2].Item1 != (int)otherKeyType.GeometryElementTypeSphereRadius)
                        )) || 
                        (argKeywords[i + 2].Item2 != typeof(otherKeyType))
                    )
                    {
                        return (Error.ERROR_CALIBRATE_SECOND_ARGUMENT_SHOULD_BE_OTHER_TYPE);
                    }

                    // Because && binds tighter than ||, the open parenthesis, number and close
                    // parenthesis at i+3 to i+5 are checked whatever keyword sits at i+2.
                    if ((argKeywords[i + 2].Item1 == (int)otherKeyType.GeometryElementTypeSphereDiameter) && 
					    (argTypes[i + 3] != argItemType.ARGPARENOPN) || 
					    (argTypes[i + 4] != argItemType.ARGDOUBLE) || 
                        (argTypes[i + 5] != argItemType.ARGPARENCLS))
					{
						return (10);
					}

                    if ((argKeywords[i + 2].Item1 == (int)otherKeyType.GeometryElementTypeSphereRadius) && 
					    (argTypes[i + 3] != argItemType.ARGPARENOPN) || 
					    (argTypes[i + 4] != argItemType.ARGDOUBLE) || 
                        (argTypes[i + 5] != argItemType.ARGPARENCLS))
					{
						return (10);
					}

                    // A sphere value that is already present rejects the group. The value may come
                    // from a constructor, a setter or an earlier group in this list.
                    if ((argKeywords[i].Item1 == (int)otherKeyType.FeatureType) && 
                        (argKeywords[i + 2].Item1 == (int)otherKeyType.GeometryElementTypeSphereDiameter) && 
					    hasSphereDiameter)
					{
						return (Error.ERROR_CALIBRATE_MULTIPLE_SETTINGS);
					}
                    
                    if ((argKeywords[i].Item1 == (int)otherKeyType.FeatureType) && 
                        (argKeywords[i + 2].Item1 == (int)otherKeyType.GeometryElementTypeSphereRadius) && 
					    hasSphereDiameter)
					{
						return (Error.ERROR_CALIBRATE_MULTIPLE_SETTINGS);
					}

                    // Set diameter
                    if ((argKeywords[i].Item1 == (int)otherKeyType.FeatureType) && 
                        (argKeywords[i + 2].Item1 == (int)otherKeyType.GeometryElementTypeSphereDiameter))
                    {
						// For the diameter keyword the number at i+4 is stored doubled. For
						// example, Sphere.Diameter(12.5) leaves sphereDiameter at 25.0, while the
						// radius branch below stores its number unchanged.
						hasSphereDiameter = true;
						sphereDiameter = argDoubles[i + 4] * 2.0;

						// Moves i to the item after the close parenthesis. The loop's own i++ then
						// steps past the dollar separator that is checked below.
						i += 6;
                    }
                    else if ((argKeywords[i].Item1 == (int)otherKeyType.FeatureType) && 
                        (argKeywords[i + 2].Item1 == (int)otherKeyType.GeometryElementTypeSphereRadius))
					{
						hasSphereDiameter = true;
						sphereDiameter = argDoubles[i + 4];

						i += 6;
					}

                    // After a group the list must either end or continue with a dollar separator
                    // before the next group.
                    if ((i != argCount) && (argTypes[i] != argItemType.ARGDOLLAR))
                    {
                        return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
                    }
                }
                return (Error.ERROR_SUCCESS);
        }
    }
}
