/*
 * Builds a shared keyword table that maps each member name of the listed enum types to its integer
 * value and its enum type, the pair shape the commands read as argKeywords. FillKeywordDict must
 * run before any lookup in keyWords.
 */
using System;
using System.Collections.Generic;

namespace Vallerix.Cmm.Server.Interface
{
    public class EnumCollection
    {
        static System.Type[] enumTypes = { typeof(otherKeyType), typeof(lockAxesType), typeof(targetPosType), typeof(coordSysType), typeof(changeToolActionType), typeof(DataAcquireType), typeof(featureType), typeof(regionInclusionType), typeof(reportType) };
        public static void FillKeywordDict()
        {
            foreach (Type enumType in enumTypes)
            {
                if (enumType.IsEnum)
                {
                    // By name, so that a value with two names gives both keywords.
                    foreach (string name in enumType.GetEnumNames())
                    {
                        var enumValue = Enum.Parse(enumType, name);
                        try
                        {
                            // Dictionary.Add throws on a name already present. A name shared by
                            // two enums therefore keeps the entry from the type earlier in
                            // enumTypes, and the later one is only printed. A second call of
                            // FillKeywordDict reports every name this way.
                            keyWords.Add(name, Tuple.Create((int)enumValue, enumType));
                        }
                        catch (Exception e)
                        {
                            Console.WriteLine(enumValue.ToString());
                            Console.WriteLine(e.Message);
                        }
                    }
                }
            }
        }

        public static Dictionary<string, Tuple<int, Type>> keyWords = new Dictionary<string, Tuple<int, Type>>();
    }
}
