/*
 * Finds the types in an assembly that inherit from a given base class, and also matches generic
 * bases by their generic definition instead of exact type arguments. GetDerivedTypes scans every
 * type of the assembly and keeps those that IsSubclassOf accepts.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public static class VType
    {
        public static List<Type> GetDerivedTypes(Type baseType, Assembly assembly)
        {
            // GetTypes throws ReflectionTypeLoadException if any type of the assembly cannot be
            // loaded.
            Type[] types = assembly.GetTypes();
            List<Type> theList = new List<Type>();

            for (int i = 0, il = types.Length; i < il; i++)
            {
                Type type = types[i];
                if (IsSubclassOf(type, baseType))
                    theList.Add(type);
            }// for
            return theList;
        }

        public static bool IsSubclassOf(Type type, Type baseType)
        {
            // hitted at the root of the hierarchy
            if (type == null ||
                baseType == null ||
                type == baseType)
                return false;

            if (!baseType.IsGenericType)
            {
                if (!type.IsGenericType)
                    return type.IsSubclassOf(baseType);
            }
            else
                baseType = baseType.GetGenericTypeDefinition();

            // The walk starts at the parent, so a type never counts as its own subclass; it
            // follows only the class chain, so an interface as base never matches.
            type = type.BaseType;
            Type objectType = typeof(object);

            while (type != objectType &&
                   type != null)
            {
                Type curentType = type.IsGenericType ?
                    type.GetGenericTypeDefinition() : type;
                if (curentType == baseType)
                    return true;

                type = type.BaseType;
            }

            return false;
        }
    }
}
