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
                    foreach (var enumValue in enumType.GetEnumValues())
                    {
                        try
                        {
                            keyWords.Add(enumValue.ToString(), Tuple.Create((int)enumValue, enumType));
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
