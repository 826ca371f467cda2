/*
 * Defines the abstract base for device property objects, which are reached through dotted paths
 * resolved by reflection over public properties. FindProp walks a path such as
 * "Device.Axis[2].Position", checking that the first part is the runtime class name and then
 * descending into sub-objects and 1-based list elements. GetProp and SetProp call FindProp to
 * locate the owning object and member, redirect members whose type implements IProperty to their
 * Act member, and convert between text and double, int, their arrays, string, string[], bool and
 * enums. EnumProp and EnumAllProp list members with a type category through EnumPropChild. The
 * IXmlSerializable methods write each public property as an element and read the elements back,
 * recursing into sub-objects. Most failures are caught and returned as an error code with text in
 * a tResponse, or traced during XML reading, instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Collections;
using System.Diagnostics;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Driver.Interface.v400;
using System.Globalization;
using Trace = Vallerix.Diagnostics.Trace;

namespace Vallerix.Cmm.Driver
{
    /// <summary>
    /// Device property class, the base class for any property. Supports polymorphism
    /// </summary>

    public abstract class Property : IProperty, IXmlSerializable
    {

        #region Methods

        /// <summary>
        /// Gets a device property as string
        /// </summary>
        /// <param name="root"></param>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <returns></returns>

        public tResponse GetProp(string root, string name, ref string value)
        {
            tResponse o_response = new tResponse();
            object getProp = null;
            String propFullName;

            // The full name is built only for error text. A null name gives the root alone, a null
            // root gives the name alone, and otherwise they are joined with a dot, so "Device" and
            // "Speed" give "Device.Speed".
            if (name == null)
            {
                propFullName = root;
            }
            else if (root == null)
            {
                propFullName = name;
            }
            else
            {
                propFullName = root + "." + name;
            }
            
            // Lookup, access checks and reading are left to the object overload, which the ref
            // object argument selects. An error from it is returned unchanged. On success its
            // response object is kept and reused for any formatting error below.
            o_response = GetProp(root, name, ref getProp);
            if (o_response.Code == RETURN_CODES.ERR_CODE )
                return o_response;

            // A readable member that holds null, such as a string property set to null, ends in
            // the error at the bottom and does not become empty text.
            if (getProp != null)
            {
                try
                {
                    // The checks compare the exact runtime type of the boxed value. A boxed enum
                    // reports its enum type, so enums reach the IsEnum test further down and are
                    // not treated as int.
                    if (getProp.GetType() == typeof(double))
                    {
                        // The f6 format always gives six decimals with the invariant dot. For
                        // example, 1.5 becomes "1.500000", and 0.0000001 becomes "0.000000", so
                        // any digits past the sixth decimal are lost in the text.
                        value = string.Format(NumberFormatInfo.InvariantInfo, "{0:f6}",
                            ((double)getProp));

                    }
                    else if (getProp.GetType() == typeof(int))
                    {
                        // The d format gives plain integer text with a leading minus when needed,
                        // so -42 becomes "-42".
                        value = string.Format(NumberFormatInfo.InvariantInfo, "{0:d}",
                            ((int)getProp));
                    }
                    else if (getProp.GetType() == typeof(double[]))
                    {
                        // Elements are appended to whatever text the caller passed in value.
                        // Appending to null gives just the new text. The separator flag puts ", "
                        // before every element except the first, so {1.5, 2} becomes "1.500000,
                        // 2.000000". An empty array leaves value as passed in.
                        bool separator = false;
                        foreach (double v in (double[])getProp)
                        {
                            if (separator)
                            {
                                value += ", ";
                            }
                            value += string.Format(NumberFormatInfo.InvariantInfo, "{0:f6}", v);
                            separator = true;
                        }
                    }
                    else if (getProp.GetType() == typeof(int[]))
                    {
                        // Uses the same joining as the double array, so {1, 2, 3} becomes "1, 2,
                        // 3".
                        bool separator = false;
                        foreach (int v in (int[])getProp)
                        {
                            if (separator)
                            {
                                value += ", ";
                            }
                            value += string.Format(NumberFormatInfo.InvariantInfo, "{0:d}", v);
                            separator = true;
                        }
                    }
                    else if (getProp.GetType() == typeof(string))
                    {
                        value = (string)getProp;
                        if (value == null) value = "";
                    }
                    else if (getProp.GetType() == typeof(string[]))
                    {
                        // Null elements are written as empty text, so {"a", null, "b"} becomes "a,
                        // , b". SetProp drops empty entries when it splits, so that middle element
                        // does not survive being written back.
                        bool separator = false;
                        foreach (string v in (string[])getProp)
                        {
                            if (separator)
                            {
                                value += ", ";
                            }
                            value += string.Format(NumberFormatInfo.InvariantInfo, "{0:s}", (v == null) ? "" : v);
                            separator = true;
                        }
                    }
                    else if (getProp.GetType() == typeof(bool))
                    {
                        // bool.ToString gives "True" or "False". Boolean.TryParse in SetProp
                        // accepts these in any letter case, so the text can be written back.
                        value = ((bool)getProp).ToString();
                    }
                    else if (getProp.GetType().IsEnum)
                    {
                        try
                        {
                            // Enum.GetName returns the member name for a defined value. A value
                            // with no named member, such as a combination of flags, gives null
                            // instead of a name.
                            value = Enum.GetName(getProp.GetType(), getProp);
                        }
                        catch
                        {
                            o_response.Code = RETURN_CODES.ERR_CODE;
                            o_response.ErrorResponse.Method = "GetProp";
                            o_response.ErrorResponse.Text = "Property " + propFullName + ": could not convert value " + value.ToString() + " into property type " + getProp.GetType().Name;
                            return o_response;
                        }
                    }
                    else
                    {
                        // Reached when the object overload returns a runtime type that is outside
                        // the list above.
                        o_response.Code = RETURN_CODES.ERR_CODE;
                        o_response.ErrorResponse.Method = "GetProp";
                        o_response.ErrorResponse.Text = "Property " + propFullName + ": property type " + getProp.GetType().Name + "  is not supported";
                    }
                }
                catch (Exception e)
                {
                    // Formatting exceptions are turned into an error response. The inner
                    // exception's message is preferred when there is one.
                    o_response.Code = RETURN_CODES.ERR_CODE;
                    o_response.ErrorResponse.Method = "GetProp";
                    string errorMessage = null;
                    if (e.InnerException != null)
                        errorMessage = e.InnerException.Message;
                    else
                        errorMessage = e.Message;
                    o_response.ErrorResponse.Text = "Property " + propFullName + ": exception parsing value to a string, " + errorMessage;
                }
            }
            else
            {
                o_response.Code = RETURN_CODES.ERR_CODE;
                o_response.ErrorResponse.Method = "GetProp";
                o_response.ErrorResponse.Text = "Property " + propFullName + ": getting property succeeded but returned value is null, it can not be parsed to a string";
            }
            return o_response;
        }

        /// <summary>
        /// Sets a device property as string
        /// </summary>
        /// <param name="root"></param>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        public tResponse SetProp(string root, string name, string value)
        {
            // The string is boxed and passed to the object overload, which converts it according
            // to the declared type of the target member.
            return this.SetProp(root, name, (object)value);
        }

        /// <summary>
        /// Gets a device property as object. The property is found searching first by root, 
        /// then by name.
        /// </summary>
        /// <param name="root">full name of the property object hierarchy,
        /// from which the search begins</param>
        /// <param name="name">relative name of the property, which can be a subproperty</param>
        /// <param name="value">output value to be filled</param>
        /// <returns></returns>

        public tResponse GetProp(string root, string name, ref object value)
        {
            // Gets a leaf value as a boxed object. FindProp supplies both the PropertyInfo and the
            // object that owns it, which may be this object, a nested sub-object or a list
            // element.
            tResponse o_response = new tResponse();
            PropertyInfo prop = null;
            Property propObj = null;
            String propFullName;

            // Same name joining as the string overload, used only in error texts.
            if (name == null)
            {
                propFullName = root;
            }
            else if (root == null)
            {
                propFullName = name ;
            }
            else
            {
                propFullName = root + "." + name;
            }

            /// searches the property

            o_response = this.FindProp(root, name, ref prop, ref propObj);
            // A failed lookup is returned as it is. FindProp has already filled in the method and
            // text.
            if (o_response.Code == RETURN_CODES.ERR_CODE)
                return o_response;

            if (prop != null)
            {
                // The interface is looked up by its simple name. A member whose type implements
                // IProperty is not read as an object. Instead its Act member is read by appending
                // ".Act" and resolving again from the same root, so "Device.Speed" is read as
                // "Device.Speed.Act".
                if (prop.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                {
                    o_response = this.GetProp(root, name + ".Act", ref value);
                }
                else if (prop.CanRead)
                {
                    try
                    {
                        // This list of types matches what the string overload can format. A member
                        // of any other type, such as a List, gives an unsupported-type error and
                        // is not read.
                        if (prop.PropertyType == typeof(double)
                            || prop.PropertyType == typeof(int)
                            || prop.PropertyType == typeof(double[])
                            || prop.PropertyType == typeof(int[])
                            || prop.PropertyType == typeof(string)
                            || prop.PropertyType == typeof(string[])
                            || prop.PropertyType == typeof(bool)
                            || prop.PropertyType.IsEnum)

                        {
                            // The value is read from propObj, the owner that FindProp found, and
                            // not from this object. For a nested path this is the object where the
                            // last path part lives.
                            value = prop.GetValue(propObj, null);
                        }
                        else
                        {
                            o_response.Code = RETURN_CODES.ERR_CODE;
                            o_response.ErrorResponse.Method = "GetProp";
                            o_response.ErrorResponse.Text = "Property " + propFullName 
                                + ": property type " + prop.PropertyType.Name + "  is not supported";
                        }
                    }
                    catch (Exception e)
                    {
                        // Reflection wraps an exception thrown inside a getter in a
                        // TargetInvocationException. That is why the inner message is used when it
                        // exists, since it holds the getter's own error.
                        o_response.Code = RETURN_CODES.ERR_CODE;
                        o_response.ErrorResponse.Method = "GetProp";
                        string errorMessage = null;
                        if (e.InnerException != null)
                        {
                            errorMessage = e.InnerException.Message;
                        }
                        else
                        {
                            errorMessage = e.Message;
                        }
                        o_response.ErrorResponse.Text = "Property " + propFullName 
                            + ": exception: " + errorMessage;
                    }
                }
                else
                {
                    // The member was found but has no getter.
                    o_response.Code = RETURN_CODES.ERR_CODE;
                    o_response.ErrorResponse.Method = "GetProp";
                    o_response.ErrorResponse.Text = "Property " + propFullName + ": can not read property, no read access";
                }
            }
            else
            {
                // FindProp can succeed without setting prop. This happens when a plain value
                // member is named but more path parts follow it, for example "Device.Count.X"
                // where Count is an int.
                o_response.Code = RETURN_CODES.ERR_CODE;
                o_response.ErrorResponse.Method = "GetProp";
                o_response.ErrorResponse.Text = "Property " + propFullName + ": property search succeeded but returned prop is null";
            }
            return o_response;
        }

        /// <summary>
        /// Sets a device property as object. The property is found searching first by name root, 
        /// then by name. The value is converted to the actual type of the property automatically.
        /// </summary>
        /// <param name="root">full name of the property object hierarchy, from which the search begins</param>
        /// <param name="name">relative name of the property, which can be a subproperty</param>
        /// <param name="value">value to be set</param>
        /// <returns></returns>

        public tResponse SetProp(string root, string name, object value)
        {

            tResponse o_response = new tResponse();
            PropertyInfo prop = null;
            Property propObj = null;
            String propFullName;
            bool isNew = false;

            // A "[new]" marker anywhere in root is removed and permits writing members that have
            // no public setter, through their backing field. "[new]Device" becomes "Device", and
            // "[new]" alone becomes null so that the name is used by itself.
            if (root != null && root.Contains("[new]"))
            {
                isNew = true;
                root = root.Replace("[new]", "");
                if (root == "")
                    root = null;
            }

            // Name joining is done after the marker is removed, so error texts show the path
            // without "[new]".
            if (name == null)
            {
                propFullName = root;
            }
            else if (root == null)
            {
                propFullName = name ;
            }
            else
            {
                propFullName = root + "." + name;
            }

            /// searches the property

            o_response = this.FindProp(root, name, ref prop, ref propObj);
            if (o_response.Code == RETURN_CODES.ERR_CODE)
                return o_response;

            if (prop != null)
            {
                // As in GetProp, a member whose type implements IProperty is written through its
                // Act member by appending ".Act" and resolving again.
                if (prop.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                {
                    /// sets the property value if it is IProperty type
                    o_response = this.SetProp(root, name + ".Act", value);
                }
                else
                {
                    /// gets the private field in case the indexer is readonly
                    FieldInfo field = null;
                    // Write access here means a public setter. A property that has only a private
                    // or protected setter counts as not writable unless the "[new]" marker was
                    // given.
                    bool hasSetAccessor = prop.CanWrite;
                    if (hasSetAccessor)
                    {
                        MethodInfo setMethod = prop.GetSetMethod();
                        if (setMethod != null)
                            hasSetAccessor = setMethod.IsPublic;
                        else
                            hasSetAccessor = false;
                    }

                    if (hasSetAccessor || isNew )
                    {
                        // The backing field is searched only when the property has no setter at
                        // all. With "[new]" and a non-public setter, field stays null and the
                        // value is written through prop.SetValue further down.
                        if (!prop.CanWrite)
                        {
                            bool found = false;
                            // The search covers the non-public instance fields of the type that
                            // declares the property and compares names without regard to case.
                            // Property "Serial" matches a field "serial" or "_serial", and the
                            // first match in GetFields order is used.
                            foreach (FieldInfo f in prop.DeclaringType.GetFields(
                                BindingFlags.Instance | BindingFlags.NonPublic))
                            {
                                if (f.Name.ToLower() == prop.Name.ToLower())
                                {
                                    found = true;
                                }
                                else if (f.Name.ToLower() == "_" + prop.Name.ToLower())
                                {
                                    found = true;
                                }

                                if (found)
                                {
                                    field = f;
                                    break;
                                }
                            }

                            // With no matching field, the code sets an error, and the check below
                            // then skips all conversion and writing.
                            if (!found)
                            {
                                o_response.Code = RETURN_CODES.ERR_CODE;
                                o_response.ErrorResponse.Method = "SetProp";
                                o_response.ErrorResponse.Text = "Property " + propFullName 
                                    + ": can not write property or non public members, no write access";
                            }
                        }
                        
                        
                        /// converts value if it is a string
                        if (o_response.Code != RETURN_CODES.ERR_CODE)
                        try
                        {

                            // There is one branch for each supported declared type. Each branch
                            // converts text input and then writes through the backing field when
                            // one was found, and through the property otherwise.
                            if (prop.PropertyType == typeof(double))
                            {
                                // Only string input is parsed. Values of any other type go to
                                // SetValue unchanged, and if reflection cannot assign a value it
                                // throws, which the catch at the end reports.
                                if (value.GetType() == typeof(string))
                                {
                                    double vDouble;
                                    // NumberStyles.Any with the invariant culture accepts the dot
                                    // as the decimal mark, comma group separators, exponents and
                                    // surrounding spaces, so "1,234.5" gives 1234.5 and "1e3"
                                    // gives 1000.
                                    if (Double.TryParse(
                                        (string)value,
                                        NumberStyles.Any,
                                        CultureInfo.InvariantCulture,
                                        out vDouble)
                                        )
                                    {
                                        value = vDouble;
                                    }
                                    else
                                    {
                                        o_response.Code = RETURN_CODES.ERR_CODE;
                                        o_response.ErrorResponse.Method = "SetProp";
                                        o_response.ErrorResponse.Text = "Property " + propFullName 
                                            + ": could not convert value " + value.ToString() 
                                            + " into property type " + prop.PropertyType.Name;
                                    }
                                }

                                if (o_response.Code != RETURN_CODES.ERR_CODE)
                                {
                                    if (field != null)
                                    {
                                        field.SetValue(propObj, value);
                                    }
                                    else
                                    {
                                        prop.SetValue(propObj, value, null);
                                    }
                                }
                            }
                            else
                            if (prop.PropertyType == typeof(int))
                            {
                                if (value.GetType() == typeof(string))
                                {
                                    int vInt;
                                    // Integer parsing with NumberStyles.Any accepts a decimal
                                    // point only when the fraction is zero, so "12.0" gives 12
                                    // while "12.5" fails and returns an error.
                                    if (Int32.TryParse(
                                        (string)value,
                                        NumberStyles.Any,
                                        CultureInfo.InvariantCulture,
                                        out vInt)
                                        )
                                    {
                                        value = vInt;
                                    }
                                    else
                                    {
                                        o_response.Code = RETURN_CODES.ERR_CODE;
                                        o_response.ErrorResponse.Method = "SetProp";
                                        o_response.ErrorResponse.Text = "Property " + propFullName 
                                            + ": could not convert value " + value.ToString() 
                                            + " into property type " + prop.PropertyType.Name;
                                    }
                                }

                                if (o_response.Code != RETURN_CODES.ERR_CODE)
                                {
                                    if (field != null)
                                    {
                                        field.SetValue(propObj, value);
                                    }
                                    else
                                    {
                                        prop.SetValue(propObj, value, null);
                                    }
                                }
                            }
                            else
                            if (prop.PropertyType == typeof(string))
                            {
                                // No conversion is needed for a string member. A value that is not
                                // a string is passed on as it is.
                                if (field != null)
                                {
                                    field.SetValue(propObj, value);
                                }
                                else
                                {
                                    prop.SetValue(propObj, value, null);
                                }
                            }
                            else
                            if (prop.PropertyType == typeof(bool))
                            {
                                // Boolean.TryParse accepts "true" or "false" in any letter case
                                // with surrounding spaces, which includes the "True" and "False"
                                // that GetProp writes. Numeric text such as "1" fails.
                                if (value.GetType() == typeof(string))
                                {
                                    bool vBool;
                                    if (Boolean.TryParse(
                                        (string)value,
                                        out vBool)
                                        )
                                    {
                                        value = vBool;
                                    }
                                    else
                                    {
                                        o_response.Code = RETURN_CODES.ERR_CODE;
                                        o_response.ErrorResponse.Method = "SetProp";
                                        o_response.ErrorResponse.Text = "Property " + propFullName 
                                            + ": could not convert value " + value.ToString() 
                                            + " into property type " + prop.PropertyType.Name;
                                    }
                                }

                                if (o_response.Code != RETURN_CODES.ERR_CODE)
                                {
                                    if (field != null)
                                    {
                                        field.SetValue(propObj, value);
                                    }
                                    else
                                    {
                                        prop.SetValue(propObj, value, null);
                                    }
                                }
                            }
                            else
                            if (prop.PropertyType == typeof(double[]))
                            {
                                if (value.GetType() == typeof(string))
                                {
                                    // The text is split on commas with empty entries dropped, so
                                    // "1.5, 2,,3" gives the parts "1.5", " 2" and "3".
                                    // NumberStyles.Float allows the leading space, and the result
                                    // is {1.5, 2, 3}.
                                    List<double> vDoubleArray = new List<double>();
                                    foreach (string st in 
                                        ((string)value).Split(new char[] { ',' }, StringSplitOptions.
                                        RemoveEmptyEntries))
                                    {
                                        double vDouble;
                                        // Like the scalar branch, this parse uses the invariant
                                        // culture, so the text produced by GetProp parses the
                                        // same way on any machine.
                                        if (Double.TryParse(
                                            st,
                                            NumberStyles.Float,
                                            CultureInfo.InvariantCulture,
                                            out vDouble)
                                            )
                                        {
                                            vDoubleArray.Add(vDouble);
                                        }
                                        else
                                        {
                                            o_response.Code = RETURN_CODES.ERR_CODE;
                                            o_response.ErrorResponse.Method = "SetProp";
                                            o_response.ErrorResponse.Text = "Property " + propFullName 
                                                + ": could not convert value " + st + " into property type " 
                                                + typeof(double).Name;
                                            // The first part that cannot be parsed stops the loop
                                            // and sets an error. Nothing is written to the member.
                                            break;
                                        }
                                    }
                                    if (o_response.Code == RETURN_CODES.NO_ERR)
                                    {
                                        // The parsed values replace value only if every part was
                                        // parsed. After a failure the member keeps its old value.
                                        value = vDoubleArray.ToArray();
                                    }
                                }
                                else if (value.GetType() != typeof(double[]))
                                {
                                    // Input that is neither a string nor a double[] is taken to be
                                    // an object[] of boxed doubles. Unboxing needs the exact type,
                                    // so a boxed int element, or a value that is not an object[]
                                    // at all, throws and is caught below.
                                    double[] vDoubleArray = new double[((object[])value).Length];
                                    for (int i = 0; i < vDoubleArray.Length; i++)
                                    {
                                        vDoubleArray[i] = (double)((object[])value)[i];
                                    }
                                    value = vDoubleArray;
                                }

                                if (o_response.Code != RETURN_CODES.ERR_CODE)
                                {
                                    if (field != null)
                                    {
                                        field.SetValue(propObj, value);
                                    }
                                    else
                                    {
                                        prop.SetValue(propObj, value, null);
                                    }
                                }

                            }
                            else
                             if (prop.PropertyType == typeof(int[]))
                            {
                                if (value.GetType() == typeof(string))
                                {
                                    List<int> vIntArray = new List<int>();
                                    foreach (string st in 
                                        ((string)value).Split(new char[] { ',' }, StringSplitOptions.
                                        RemoveEmptyEntries))
                                    {
                                        // Each part is parsed as a double and then cast to int,
                                        // which cuts off the fraction toward zero, so "2.9" gives
                                        // 2 and "-2.9" gives -2.
                                        double vDouble;
                                        if (Double.TryParse(
                                            st,
                                            out vDouble)
                                            )
                                        {
                                            int vInt = (int)vDouble;
                                            vIntArray.Add(vInt);
                                        }
                                        else
                                        {
                                            o_response.Code = RETURN_CODES.ERR_CODE;
                                            o_response.ErrorResponse.Method = "SetProp";
                                            o_response.ErrorResponse.Text = "Property " + propFullName 
                                                + ": could not convert value " + st + " into property type " 
                                                + typeof(int).Name;
                                            break;
                                        }
                                    }
                                    if (o_response.Code == RETURN_CODES.NO_ERR)
                                    {
                                        // The int array is written only when every part parsed.
                                        value = vIntArray.ToArray();
                                    }
                                }
                                else if (value.GetType() != typeof(int[]))
                                {
                                    // The same object[] rule applies as for doubles, and each
                                    // element must be a boxed int.
                                    int[] vIntArray = new int[((object[])value).Length];
                                    for (int i = 0; i < vIntArray.Length; i++)
                                    {
                                        vIntArray[i] = (int)((object[])value)[i];
                                    }
                                    value = vIntArray;
                                }

                                if (o_response.Code != RETURN_CODES.ERR_CODE)
                                {
                                    if (field != null)
                                    {
                                        field.SetValue(propObj, value);
                                    }
                                    else
                                    {
                                        prop.SetValue(propObj, value, null);
                                    }
                                }

                            }
                             else
                              if (prop.PropertyType == typeof(string[]))
                            {
                                if (value.GetType() == typeof(string))
                                {
                                    // Elements are trimmed, so "a, b" gives "a" and "b", matching
                                    // GetProp's ", " joining. Empty entries are dropped, so an
                                    // empty string element written by GetProp does not survive a
                                    // round trip.
                                    string[] vStringArray = ((string)value).Split(
                                        new char[] { ',' }, 
                                        StringSplitOptions.RemoveEmptyEntries);
                                    for (int i = 0; i < vStringArray.Length; i++)
                                    {
                                        vStringArray[i] = vStringArray[i].Trim();
                                    }

                                    value = vStringArray;
                                }
                                else 
                                {
                                    // Elements of a non-string input are cast to string one by
                                    // one, and an element of another type throws and is caught
                                    // below. A string[] input also passes this cast as an
                                    // object[].
                                    string[] vStringArray = new string[((object[])value).Length];
                                    for (int i = 0; i < vStringArray.Length; i++)
                                    {
                                        vStringArray[i] = (string)((object[])value)[i];
                                    }
                                    value = vStringArray;
                                }

                                // Building a string array has no parse step that can fail, so
                                // there is no check of the code before the write.
                                if (field != null)
                                {
                                    field.SetValue(propObj, value);
                                }
                                else
                                {
                                    prop.SetValue(propObj, value, null);
                                }

                            }
                            else
                            if (prop.PropertyType.IsEnum)
                            {
                                /// converts value
                                object v = null;
                                // Enum.Parse is called with ignoreCase set, so "auto" sets a
                                // member named "Auto". Numeric text is also accepted as the
                                // underlying number, and a name that is not defined throws and is
                                // reported as an error.
                                if (value.GetType() == typeof(string))
                                {
                                    try
                                    {
                                        v = Enum.Parse(prop.PropertyType, (string)value, true);
                                    }
                                    catch
                                    {
                                        o_response.Code = RETURN_CODES.ERR_CODE;
                                        o_response.ErrorResponse.Method = "SetProp";
                                        o_response.ErrorResponse.Text = "Property " + propFullName 
                                            + ": could not convert value "
                                            + value + " into property type " + prop.PropertyType.Name;
                                    }
                                }
                                else
                                if (value.GetType().IsEnum)
                                {
                                    // A value that is already an enum is assigned unchanged. If
                                    // reflection cannot assign it, the catch at the end reports
                                    // that.
                                    v = value;
                                }
                                else
                                if (Enum.IsDefined(prop.PropertyType, value))
                                {
                                    // A plain number is accepted only when it is a defined member,
                                    // so 2 is accepted only if some member has the value 2.
                                    // Enum.IsDefined throws when the number's type differs from
                                    // the enum's underlying type, and the catch below reports
                                    // that.
                                    v = value;
                                }
                                else
                                {
                                    o_response.Code = RETURN_CODES.ERR_CODE;
                                    o_response.ErrorResponse.Method = "SetProp";
                                    o_response.ErrorResponse.Text = "Property " + propFullName 
                                        + ": could not convert value " + value + " into property type "
                                        + prop.PropertyType.Name;
                                }

                                if (o_response.Code != RETURN_CODES.ERR_CODE)
                                {
                                    if (field != null)
                                    {
                                        // The converted v is written here, not the original value.
                                        field.SetValue(propObj, v);
                                    }
                                    else
                                    {
                                        prop.SetValue(propObj, v, null);
                                    }
                                }
                            }
                            else
                            {
                                // Members of any other declared type, such as a List, cannot be
                                // set through this method.
                                o_response.Code = RETURN_CODES.ERR_CODE;
                                o_response.ErrorResponse.Method = "SetProp";
                                o_response.ErrorResponse.Text = "Property " + propFullName 
                                    + ": property type " + prop.PropertyType.Name + "  is not supported";
                            }
                        }
                        catch (Exception e)
                        {
                            // SetValue reports exceptions from setters as a
                            // TargetInvocationException, so the inner message is used when there
                            // is one.
                            o_response.Code = RETURN_CODES.ERR_CODE;
                            o_response.ErrorResponse.Method = "SetProp";
                            string errorMessage = null;
                            if (e.InnerException != null)
                            {
                                errorMessage = e.InnerException.Message;
                            }
                            else
                            {
                                errorMessage = e.Message;
                            }
                            o_response.ErrorResponse.Text = "Property " + propFullName + ": exception: " + errorMessage;
                        }
                    }
                    else
                    {
                        // The member has no public setter and the "[new]" marker was not given.
                        o_response.Code = RETURN_CODES.ERR_CODE;
                        o_response.ErrorResponse.Method = "SetProp";
                        o_response.ErrorResponse.Text = "Property " + propFullName + ": can not write property, no write access";
                    }
                }
            }
            else
            {
                // As in GetProp, this is reached when the path goes on past a plain value member,
                // so FindProp leaves prop null.
                o_response.Code = RETURN_CODES.ERR_CODE;
                o_response.ErrorResponse.Method = "SetProp";
                o_response.ErrorResponse.Text = "Property " + propFullName + ": property search succeeded but returned prop is null";
            }
            return o_response;
        }

        /// <summary>
        /// Give the list of properties of the device
        /// </summary>
        /// <param name="root">full name of the property object hierarchy, from which the search begins</param>
        /// <param name="name">relative name of the property, which can be a subproperty</param>
        /// <param name="lprops">The liste of properties as output</param>
        /// <returns></returns>
        public tResponse EnumAllProp(string root, string name, List<tProperty> lprops)
        {
            // The comparer is used only to sort the finished list.
            tPropertyComparer comparer = new tPropertyComparer();
            tResponse o_response = new tResponse();
            String propFullName;

            if (name == null)
            {
                propFullName = root;
            }
            else if (root == null)
            {
                propFullName = name;
            }
            else
            {
                propFullName = root + "." + name;
            }

            // When both root and name are null, the class name is used as the name. The listing
            // then starts at this object, and every entry gets the class name as a prefix, for
            // example "Device.Speed".
            if (propFullName == null) {
                name = GetType().Name;
                propFullName = name; } 

            // When the path names this object itself, the listing starts here. Otherwise FindProp
            // locates the target, and the object it returns is listed, with the given name as the
            // prefix.
            if (propFullName == GetType().Name)
            {
                // The final true argument flattens the tree. Sub-objects and list elements are
                // entered, so only leaf members appear in the list.
                o_response = this.EnumPropChild(name, lprops, true);
            }
            else
            {
                PropertyInfo scProp = null;
                Property scPropObj = null;

                o_response = this.FindProp(root, name, ref scProp, ref scPropObj);

                if (o_response.Code >= RETURN_CODES.NO_ERR)
                    o_response = scPropObj.EnumPropChild(name, lprops, true);
            }

            // The whole list is sorted, including any entries the caller had already put in it, so
            // the order does not depend on the order in which reflection returned the members.
            lprops.Sort(comparer);

            return o_response;
        }

        /// <summary>
        /// Gives the list of properties of the device
        /// </summary>
        /// <param name="root">full name of the property object hierarchy, from which the search begins</param>
        /// <param name="name">relative name of the property, which can be a subproperty</param>
        /// <param name="lprops">output list of properties</param>
        /// <returns></returns>
        public tResponse EnumProp(string root, string name, List<tProperty> lprops)
        {
            // Lists only one level. Sub-objects and lists show up as single entries and are not
            // entered.
            tPropertyComparer comparer = new tPropertyComparer();
            tResponse o_response = new tResponse();
            String propFullName;

            if (name == null)
            {
                propFullName = root;
            }
            else if (root == null)
            {
                propFullName = name;
            }
            else
            {
                propFullName = root + "." + name;
            }

            // This method does not put the class name in place of a null root and name the way
            // EnumAllProp does.
            if (propFullName == GetType().Name)
            {
                // The final false argument keeps the listing to the direct members of the object.
                o_response = this.EnumPropChild(name, lprops, false);
            }
            else
            {
                PropertyInfo scProp = null;
                Property scPropObj = null;

                o_response = this.FindProp(root, name, ref scProp, ref scPropObj);

                if (o_response.Code >= RETURN_CODES.NO_ERR)
                    o_response = scPropObj.EnumPropChild(name, lprops, false);
            }

            lprops.Sort(comparer);

            return o_response;
        }

        /// <summary>
        /// Finds the sub-property with a request in the form Root1/SubRoot1..SubRootN/Leaf or Root1.SubRoot1...SubRootN.Leaf
        /// </summary>
        /// <param name="root">full name of the property object hierarchy, from which the search begins</param>
        /// <param name="name">relative name of the property, which can be a subproperty</param>
        /// <param name="prop">output prop</param>
        /// <param name="obj">output obj where the prop object was found</param>
        /// <returns></returns>
        public tResponse FindProp(string root, string name, ref PropertyInfo prop, ref Property obj)
        {
            // Resolves a path one part at a time. Each level checks its own class name against the
            // first part and then hands the rest to the matching sub-object or list element.
            tResponse o_response = new tResponse();
            PropertyInfo[] properties;
            Property subobj;
            string[] prRequest;
            string index = null;
            bool found = false;
            String propFullName;

            if (name == null)
            {
                propFullName = root;
            }
            else if (root == null)
            {
                propFullName = name;
            }
            else
            {
                propFullName = root + "." + name;
            }

            // The split produces at most two pieces, the head and the rest. For
            // "Device.Axis[2].Position" the head is "Device" and the rest is "Axis[2].Position".
            prRequest = propFullName.Split(new char[] { '.' }, 2);
            if (prRequest[0].Contains("["))
            {
                // Everything from the first "[" onward is treated as an index and removed from the
                // name, so "Axis[2]" becomes "Axis" with index "[2]".
                index = prRequest[0].Substring(prRequest[0].IndexOf("["));
                prRequest[0] = prRequest[0].Replace(index, "");
            }

            // The head must equal the runtime class name exactly, letter case included. A lookup
            // therefore has to start at the object whose class name begins the path.
            if (prRequest[0] != GetType().Name)
            {
                o_response.Code = RETURN_CODES.ERR_CODE;
                o_response.ErrorResponse.Method = "FindProp";
                o_response.ErrorResponse.Text = "Property " + propFullName + ": property " + prRequest[0] + " does not match with actual property object name " + GetType().Name;
            }
            else
            {
                // A path made of only the class name, such as "Device", names no member and is
                // rejected.
                if (prRequest.Length < 2)
                {
                    o_response.Code = RETURN_CODES.ERR_CODE;
                    o_response.ErrorResponse.Method = "FindProp";
                    o_response.ErrorResponse.Text = "Property " + propFullName + ": property names have less than two components";
                }
                else
                {
                    //this must be the property searched, processed below. 
                    //now the rest of the name is used to search within the property
                    name = prRequest[1];


                    //// Narrows the prop name

                    prRequest = name.Split(new char[] { '.' }, 2);
                    // The first part of the rest is split again, and any index on it is removed.
                    // For "Axis[2].Position" this gives the member name "Axis" and the index
                    // "[2]".
                    if (prRequest[0].Contains("["))
                    {
                        index = prRequest[0].Substring(prRequest[0].IndexOf("["));
                        prRequest[0] = prRequest[0].Replace(index, "");
                    }

                    //// searches the prop

                    properties = GetType().GetProperties();
                    // Only public properties are searched, and the name must match with letter
                    // case. The first member with that name ends the loop, and found is set even
                    // if resolving it fails, so "was not found" is reported only when no member
                    // has that name.
                    foreach (PropertyInfo pr in properties)
                    {
                        if (pr.Name == prRequest[0])
                        {

                            List<IProperty> properties1 = null;
                            IList values = null;
                            try
                            {
                                // The value is tested for IList, so arrays and lists give a
                                // non-null result and any other type gives null. An exception from
                                // a getter is caught below and ends the search.
                                values = pr.GetValue(this, null) as IList;
                                if (values != null)
                                {
                                    // An empty list is an error unless the member is a plain
                                    // double, int or string array, because otherwise its type is
                                    // judged from its first element.
                                    if (values.Count > 0)
                                    {
                                        /// test if the list has IProperty elements by checking only the first
                                        IProperty propertyTest = values[0] as IProperty;
                                        // Only the first element decides whether this is a list of
                                        // property objects. Elements after it that do not
                                        // implement IProperty are skipped, so indexes count only
                                        // the IProperty elements.
                                        if (propertyTest != null)
                                        {
                                            properties1 = new List<IProperty>();
                                            foreach (object value in values)
                                            {
                                                propertyTest = value as IProperty;
                                                if (propertyTest != null)
                                                {
                                                    properties1.Add(propertyTest);
                                                }
                                            }
                                        }
                                    }
                                    else if (pr.PropertyType != typeof(double[])
                                        && pr.PropertyType != typeof(int[])
                                        && pr.PropertyType != typeof(string[]))
                                    {
                                        o_response.Code = RETURN_CODES.ERR_CODE;
                                        o_response.ErrorResponse.Method = "FindProp";
                                        o_response.ErrorResponse.Text = "Property " + propFullName + ": is an array but it is empty, can not determine the type of the array";
                                    }
                                }
                            }
                            catch (Exception e)
                            {
                                o_response.Code = RETURN_CODES.ERR_CODE;
                                o_response.ErrorResponse.Method = "FindProp";
                                string errorMessage = null;
                                if (e.InnerException != null)
                                {
                                    errorMessage = e.InnerException.Message;
                                }
                                else
                                {
                                    errorMessage = e.Message;
                                }
                                o_response.ErrorResponse.Text = "Property " + propFullName + ":Exception: " + errorMessage;
                                break;
                            }

                            if (properties1 != null)
                            {
                                // A list of property objects has to be indexed. A path without
                                // "[n]" on that part is an error.
                                if (index != null)
                                {
                                    /// Parse the index of the array
                                    string sIndex = index.Replace("[", "").Replace("]", "");
                                    int i;
                                    if (Int32.TryParse(sIndex, out i))
                                    {
                                        // Indexes start at 1. "[1]" selects properties1[0], and
                                        // "[0]" or any value above Count is out of range.
                                        if (i > 0 && i <= properties1.Count)
                                        {
                                            // When the indexed part is the last part, the list
                                            // member and the chosen element are returned as prop
                                            // and obj.
                                            if (prRequest.Length == 1)
                                            {
                                                prop = pr;
                                                obj = (Property)properties1[i - 1];
                                            }
                                            else
                                            {
                                                // The recursive call gets a name that still begins
                                                // with "Axis[2]". Because the element checks that
                                                // part against its own class name, an element's
                                                // class name has to equal the list member's name.
                                                o_response = properties1[i - 1].FindProp(null, name,
                                                    ref prop, ref obj);
                                            }
                                        }
                                        else
                                        {
                                            o_response.Code = RETURN_CODES.ERR_CODE;
                                            o_response.ErrorResponse.Method = "FindProp";
                                            o_response.ErrorResponse.Text = "Property " + propFullName + ": index " + i + 
                                                " out of range for the sub property " + prRequest[0] + ", set the index to an integer value not greater than the number of elements in the array";
                                        }
                                    }
                                    else
                                    {
                                        o_response.Code = RETURN_CODES.ERR_CODE;
                                        o_response.ErrorResponse.Method = "FindProp";
                                        o_response.ErrorResponse.Text = "Property " + propFullName + ": could not parse index for the sub property " + prRequest[0] + ", use square brakets [n] after the sub property name to set the index and set n to an integer value";
                                    }
                                }
                                else
                                {
                                    o_response.Code = RETURN_CODES.ERR_CODE;
                                    o_response.ErrorResponse.Method = "FindProp";
                                    o_response.ErrorResponse.Text = "Property " + propFullName + ": the sub property " + 
                                        prRequest[0] + " is an array but the sub property index was not set, use square brakets [n] after the sub property name to set the index and set n to an integer value";
                                }
                            }
                            else if (pr.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                            {
                                try
                                {
                                    subobj = (Property)pr.GetValue(this, null);
                                    if (subobj != null)
                                    {
                                        if (prRequest.Length == 1)
                                        {
                                            // When this is the last part, prop is the member and
                                            // obj is the sub-object itself, not this object.
                                            prop = pr;
                                            obj = subobj;
                                        }
                                        else
                                        {
                                            // The rest of the path is resolved inside the
                                            // sub-object. As with list elements, its class name
                                            // must equal the member name for the first check there
                                            // to pass.
                                            o_response = subobj.FindProp(null, name, ref prop, ref obj);
                                        }
                                    }
                                    else
                                    {
                                        o_response.Code = RETURN_CODES.ERR_CODE;
                                        o_response.ErrorResponse.Method = "FindProp";
                                        o_response.ErrorResponse.Text = "Property " + propFullName + ": the object " + prRequest[0] + " is not initialized";
                                    }
                                }
                                catch (Exception e)
                                {
                                    o_response.Code = RETURN_CODES.ERR_CODE;
                                    o_response.ErrorResponse.Method = "FindProp";
                                    string errorMessage = null;
                                    if (e.InnerException != null)
                                    {
                                        errorMessage = e.InnerException.Message;
                                    }
                                    else
                                    {
                                        errorMessage = e.Message;
                                    }
                                    o_response.ErrorResponse.Text = "Property " + propFullName + ": exception: " + errorMessage;
                                }
                            }
                            else if (prRequest.Length == 1)
                            {
                                // A plain value member resolves only as the last part of the path.
                                // Its owner is this object.
                                prop = pr;
                                obj = this;
                            }
                            found = true;
                            break;
                        }
                    }
                }
            }

            /// no property found
            if ((o_response.Code == RETURN_CODES.NO_ERR) && !found)
            {
                // Reached only when no public property has the requested name and no other error
                // was set.
                o_response.Code = RETURN_CODES.ERR_CODE;
                o_response.ErrorResponse.Method = "FindProp";
                o_response.ErrorResponse.Text = "Property " + propFullName + ": was not found";
            }
            return o_response;
        }

        /// <summary>
        /// Appends one tProperty for each public member to lprops, with name prefixed by the given
        /// path. When all is true it goes down into sub-objects and list elements instead of
        /// listing them.
        /// </summary>
        private tResponse EnumPropChild(string name, List<tProperty> lprops, bool all )
        {
            tResponse o_response = new tResponse();

            PropertyInfo[] properties = GetType().GetProperties();

            /// Iterates the properties of the child of the current property
            foreach (PropertyInfo pr in properties)
            {
                String propName = null;

                /// Prepares the Prop
                if (name == null)
                {
                    propName = pr.Name;
                }
                else
                {
                    // The prefix chains the path, so entries come out as
                    // "Device.Axis[1].Position", in the form that FindProp accepts.
                    propName = name + "." + pr.Name;
                }

                List<IProperty> properties1 = null;
                IList values = null;
                // Exceptions from getters are ignored here. Such a member is then classified by
                // its declared type alone.
                try
                {
                    /// test if the pr is a list by explicit casting to IList
                    values = pr.GetValue(this, null) as IList;
                    if (values != null && values.Count > 0)
                    {
                        /// test if the list has IProperty elements by checking only the first
                        IProperty propertyTest = values[0] as IProperty;
                        // As in FindProp, only the first element decides whether the list holds
                        // property objects. An empty list goes to the leaf branch below as
                        // "UnknownArray".
                        if (propertyTest != null)
                        {
                            properties1 = new List<IProperty>();
                            foreach (object value in values)
                            {
                                propertyTest = value as IProperty;
                                if (propertyTest != null)
                                {
                                    properties1.Add(propertyTest);
                                }
                            }
                        }
                    }
                }
                catch { }

                /// process the prop according to its type
                if (properties1 != null )
                {
                    if (all)
                    {
                        // The counter starts at 1 so that the generated "[j]" names match the
                        // 1-based indexes of FindProp, for example "Device.Axis[1]" and
                        // "Device.Axis[2]".
                        int j = 0;
                        foreach (Property item in properties1)
                        {
                            j++;
                            o_response = item.EnumPropChild(propName + "[" + j + "]",
                                            lprops, all);
                            // An error in one element stops the listing of the remaining elements
                            // of that list.
                            if (o_response.Code == RETURN_CODES.ERR_CODE)
                                break;
                        }
                    }
                    else
                    {
                        tProperty propItem;
                        // tProperty is a value type that is filled in field by field, and a list
                        // of property objects is reported as a single entry without its elements.
                        propItem.Name = propName;
                        /// Fills the prop type as the type of the first element of
                        /// the property list
                        propItem.Type = "PropertyArray";
                        lprops.Add(propItem);
                    }
                }
                else if (pr.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                {
                    if (all == true)
                    {
                        try
                        {
                            // A null sub-object makes the cast-and-call throw. The catch turns
                            // this into an error and stops the listing of this object's remaining
                            // members.
                            Property subObj = (Property)pr.GetValue(this, null);
                            o_response = subObj.EnumPropChild(propName, lprops, all);
                            if (o_response.Code == RETURN_CODES.ERR_CODE)
                                break;
                        }
                        catch (Exception e)
                        {
                            o_response.Code = RETURN_CODES.ERR_CODE;
                            o_response.ErrorResponse.Method = "EnumPropChild";
                            string errorMessage = null;
                            if (e.InnerException != null)
                            {
                                errorMessage = e.InnerException.Message;
                            }
                            else
                            {
                                errorMessage = e.Message;
                            }
                            o_response.ErrorResponse.Text = "Property " + propName + ":Exception: " + errorMessage;
                            break;
                        }
                    }
                    else
                    {
                        tProperty propItem;

                        // The first entry marks the member as a property object. Because tProperty
                        // is a value type, Add stores a copy, so this entry is kept when propItem
                        // is changed below.
                        propItem.Name = propName;
                        propItem.Type = "Property";
                        lprops.Add(propItem);

                        /// Checks if Act property exists
                        if (pr.Name != "Act")
                        {
                            // If the sub-object has an Act member, a second entry with the same
                            // name is added, holding the category of Act's type. GetProp and
                            // SetProp read and write that Act value for this name.
                            PropertyInfo subProp = null;
                            Property subObj = null;
                            Property subobj = (Property)pr.GetValue(this, null);
                            // The lookup starts at the sub-object with pr.Name as the head, so it
                            // succeeds only when the sub-object's class name equals the member
                            // name. When it fails, only the "Property" entry is listed.
                            if (subobj.FindProp(null,
                                pr.Name + ".Act", ref subProp, ref subObj).Code != RETURN_CODES.ERR_CODE)
                            {
                                if (subProp.PropertyType == typeof(int)
                                    || subProp.PropertyType == typeof(double))
                                {
                                    propItem.Type = "Number";
                                }
                                else if (subProp.PropertyType == typeof(int[])
                                    || subProp.PropertyType == typeof(double[]))
                                {
                                    propItem.Type = "NumberArray";
                                }
                                else if (subProp.PropertyType == typeof(string)
                                    || subProp.PropertyType == typeof(bool)
                                    || subProp.PropertyType.IsEnum)
                                {
                                    propItem.Type = "String";
                                }
                                else if (subProp.PropertyType == typeof(string[]))
                                {
                                    propItem.Type = "StringArray";
                                }
                                else if (values != null )
                                {
                                    // Here values belongs to the outer member, not to Act.
                                    propItem.Type = "UnknownArray";
                                }
                                else
                                {
                                    propItem.Type = "Unknown";
                                }
                                propItem.Name = propName;
                                lprops.Add(propItem);
                            }
                        }
                    }
                }
                else
                {
                    // Leaf members are grouped into categories. int and double are Number, their
                    // arrays are NumberArray, string, bool and enums are String, and string[] is
                    // StringArray. Any other value that is an IList is UnknownArray, and
                    // everything else is Unknown.
                    tProperty propItem;
                    if (pr.PropertyType == typeof(int)
                        || pr.PropertyType == typeof(double))
                    {
                        propItem.Type = "Number";
                    }
                    else if (pr.PropertyType == typeof(int[])
                        || pr.PropertyType == typeof(double[]))
                    {
                        propItem.Type = "NumberArray";
                    }
                    else if (pr.PropertyType == typeof(string) 
                        || pr.PropertyType == typeof(bool)
                        || pr.PropertyType.IsEnum )
                    {
                        propItem.Type = "String";
                    }
                    else if (pr.PropertyType == typeof(string[]))
                    {
                        propItem.Type = "StringArray";
                    }
                    else if (values != null)
                    {
                        propItem.Type = "UnknownArray";
                    }
                    else
                    {
                        propItem.Type = "Unknown";
                    }
                    propItem.Name = propName;
                    lprops.Add(propItem);
                }
            }

            return o_response;
        }

   
        #endregion

        #region Serialization

        /// <summary>
        /// Needed for XML Serialization
        /// </summary>
        /// <returns></returns>
        public XmlSchema GetSchema()
        {
            // GetSchema returns no schema, and the element layout is set only by WriteXml and
            // ReadXml.
            return null;
        }

        /// <summary>
        /// Read for XML Serialization
        /// </summary>
        /// <param name="reader"></param>
        public void ReadXml(XmlReader reader)
        {
            // Counts the wrapper start elements read here, so that the same number of end elements
            // is read at the end.
            int startCount = 0;

            // An empty element carries no members. The reader moves past it and every member keeps
            // its current value.
            if (reader.IsEmptyElement)
            {
                reader.Read();
                return;
            }
           
            /// if the object is the root object, the Node that holds the object is read,
            /// so reading continues reading inner nodes from the root 
            /// Depth = 0 should be true for the hierarchical object root only, but in
            /// the current serialized version the we want to serialize starts a depth = 1
            /// since the depth = 0 is the LogicalID. To support this, the node is also read
            /// when it is not the <ClassName> node that WriteXml writes.
            if (reader.Depth == 0 || reader.Name != GetType().Name)
            {
                // At the top level, or whenever the reader is on some element other than
                // <ClassName>, that element is read as an outer wrapper. This includes the outer
                // element that XmlSerializer puts around the output of WriteXml.
                reader.ReadStartElement();
                startCount++;
            }
            else
            { 
                /// if the object is an inner object then the reader does not have to read
                /// the node that holds the object, it should read the inner nodes directly
                /// so the inner reading function is called
            }

            ///  Gets subtree containing only inner nodes
            using (XmlReader subtree = reader.ReadSubtree())
            {
                // The first Read moves the subtree reader onto its root element, which is the
                // <ClassName> node that ReadInnerElements expects to find.
                subtree.Read();
                /// Reads the properties
                ReadInnerElements(subtree);
            }

            /// reads end elements
            for (; startCount > 0; startCount--)
            {
                // After the subtree reader is disposed, the main reader is on the end of that
                // subtree. The wrappers counted above are then closed.
                reader.ReadEndElement();
            }
        }


        /// <summary>
        /// Reads the content of the node <ClassName>
        /// </summary>
        /// <param name="reader"></param>
        public void ReadInnerElements(XmlReader reader)
        {
            // The same counting of wrappers as in ReadXml.
            int startCount = 0;
            bool isEmpty;
            string classname;

            isEmpty = reader.IsEmptyElement;
            classname = GetType().Name;

            // An empty element leaves all members unchanged.
            if (isEmpty)
            {
                reader.Read();
                return;                
            }
           
            /// if the object is the root object, the Node that holds the object is read,
            /// otherwise, this node is not read BUT the depth is not determinant, so the
            /// property NODE must be determined by the class name
            if (reader.Name == classname)    
            {
                // For a nested sub-object the node is named after the parent's member, so it is
                // read as a wrapper only when that name equals this class name.
                reader.ReadStartElement();
                startCount++;
            }
            else
            { 
                /// if the object is an inner object then the reader does not have to read
                /// the node that holds the object, it should read the inner nodes directly
                /// so the inner reading function is called
            }

            /// Copies all the properties of the device

            List<PropertyInfo> proplist = new List<PropertyInfo>(GetType().GetProperties());
            
            // Each pass handles one child element and matches it to a public property by exact
            // name. The loop ends at the parent's end tag or at the end of input.
            while (reader.NodeType != XmlNodeType.EndElement && !reader.EOF)
            {
                bool found = false;
                ///  Search the property that is on xml node
                PropertyInfo sp = null;
                foreach (PropertyInfo pr in proplist)
                {
                    if (pr.Name == reader.Name)
                    {
                        found = true;
                        sp = pr;

                        /// Determine if the property is a prop object or a single element type
                        if (pr.PropertyType.GetInterface(typeof(IProperty).Name) != null)      /// is a prop object
                        {
                            // A sub-object reads its own children from a subtree bounded by this
                            // element, so it cannot read past the element's end.
                            try
                            {
                                ///  Gets subtree containing only inner nodes
                                using (XmlReader subtree = reader.ReadSubtree())
                                {
                                    subtree.Read();
                                    Property subobj = 
                                        (Property) pr.GetValue(this, null);
                                    // A null sub-object is skipped. Disposing the subtree moves
                                    // past its content.
                                    if (subobj != null)
                                        subobj.ReadInnerElements(subtree);
                                }
                                // Closes the member element after the subtree reader has been
                                // disposed.
                                reader.ReadEndElement();
                                break;
                            }
                            catch (Exception e)
                            {
                                // The error is traced and the element is left. The property still
                                // counts as found and is removed from the list.
                                Trace.TraceEvent(source, version,
                                    TraceEventType.Error, baseId, e.ToString());
                                break;
                            }
                        }
                        else
                        {
                            // Reads the <PropName> tag so that the reader is on the element
                            // written by XmlSerializer, such as <double>, which is then read as
                            // its own subtree.
                            reader.ReadStartElement();

                            /// Read content of the prop
                            try
                            {
                                ///  Gets subtree containing inner nodes
                                using (XmlReader subtree = reader.ReadSubtree())
                                {
                                    subtree.Read();
                                    // A fresh XmlSerializer is built for the declared type of the
                                    // property, which is the same type that WriteInnerElements
                                    // serialized with.
                                    if (pr.CanWrite)
                                    {
                                        XmlSerializer ser = new XmlSerializer(pr.PropertyType);
                                        pr.SetValue(this, ser.Deserialize(subtree), null);
                                    }
                                    else
                                    {
                                        found = false;
                                        // A property without a setter is filled through a
                                        // non-public field whose name matches the property name,
                                        // or the name with "_" in front, without regard to case.
                                        // The fields searched belong to the runtime type.
                                        foreach (FieldInfo f in GetType().GetFields(
                                            BindingFlags.Instance | BindingFlags.NonPublic))
                                        {
                                            if (f.Name.ToLower() == pr.Name.ToLower())
                                            {
                                                found = true;
                                            }
                                            else if (f.Name.ToLower() == "_" + pr.Name.ToLower())
                                            {
                                                found = true;
                                            }

                                            // If no field matches, found ends false and the
                                            // property stays in proplist. Disposing the subtree
                                            // still moves past the value.
                                            if (found)
                                            {
                                                XmlSerializer ser = new XmlSerializer(pr.PropertyType);
                                                f.SetValue(this, ser.Deserialize(subtree));
                                                break;
                                            }
                                        }
                                    }
                                } /// using gets disposed
                                // Moves past the end of the serialized value element so that the
                                // reader is on </PropName>.
                                reader.Read();
                            }
                            catch (Exception e)
                            {
                                Trace.TraceEvent(source, version,
                                    TraceEventType.Error, baseId, e.ToString());
                            }
                            // Closes </PropName> even after a traced exception.
                            reader.ReadEndElement();
                            break;
                        }
                    }
                }
                /// if the property was processed, remove it from the list, so it
                /// it is not used for processing another element
                if (found)
                {
                    // Each property is matched at most once. A second element with the same name
                    // finds no match and is skipped as unknown.
                    proplist.Remove(sp);
                }
                else if (sp == null)
                {
                    // An element with no matching property is traced, and ReadInnerXml moves past
                    // the whole element so that reading can go on with the next one.
                    Trace.TraceEvent(source, version, TraceEventType.Error, baseId, 
                        "Property not found deserializing object of type " + GetType().Name + ", at xml node " + reader.Name);
                    reader.ReadInnerXml();
                }
            }
            // Closes the wrapper start tag if this method read one.
            for (; startCount > 0; startCount--)
            {
                reader.ReadEndElement();
            }
        }

        /// <summary>
        /// Serializes the object prop values into a xml writer
        /// </summary>
        /// <param name="writer"></param>
        public void WriteXml(XmlWriter writer)
        {
            // The outer element is named after the runtime class. ReadInnerElements looks for this
            // name when it decides whether to read a wrapper.
            string objName = GetType().Name;
            string objNS = GetType().Namespace;

            // When XmlSerializer calls WriteXml it has already written an outer element, so this
            // adds one more level inside it. ReadXml consumes the outer element at Depth 0 and
            // wherever the reader is not already on this wrapper.
            writer.WriteStartElement(objName);
            // The inner elements must be written inside this class-name element. ReadXml and
            // ReadInnerElements count on this nesting when they decide which wrappers to read.
            WriteInnerElements(writer);
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the content of the node <ClassName>
        /// </summary>
        /// <param name="writer"></param>
        public void WriteInnerElements(XmlWriter writer)
        {
            PropertyInfo[] properties;
            Property subobj;

            // Each public property becomes one element in the order reflection returns them.
            // ReadInnerElements matches elements by name, so it does not depend on this order.
            properties = GetType().GetProperties();

            foreach (PropertyInfo prop in properties)
            {
                // Each member element is named after the property. A nested sub-object's fields
                // are written straight inside it, with no class-name wrapper.
                writer.WriteStartElement(prop.Name);

                /// Determine if the property is a prop object or a single element type
                if (prop.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                /// is a prop object
                {
                    try
                    {
                        /// writes the device prop if it is a IProperty
                        subobj = (Property)prop.GetValue(this, null);
                        // A null sub-object, or one whose getter throws, leaves an empty element
                        // for its member. The exception is traced and not raised.
                        if (subobj != null) 
                            subobj.WriteInnerElements(writer);
                    }
                    catch (Exception e)
                    {
                        Trace.TraceEvent(source, version,
                            TraceEventType.Error, baseId, e.ToString());
                    }
                }
                else
                {
                    /// is an element type
                    XmlSerializer ser = new XmlSerializer(prop.PropertyType);
                    // A property without a getter produces an empty element for its member.
                    if (prop.CanRead)
                    {
                        // XmlSerializer wraps the value in its own root element, such as
                        // <double>1.5</double>, which is the extra level that ReadInnerElements
                        // reads as a subtree.
                        ser.Serialize(writer, prop.GetValue(this, null));
                    }
                }
                writer.WriteEndElement();
            }
        }

        #endregion

        #region Attributes

        /// <summary>
        /// holds the name of the system assembly for tracing
        /// </summary>
        protected static string source = System.Reflection.Assembly.
            GetExecutingAssembly().GetName().Name;

        /// <summary>
        /// holds the version of the system assembly for tracing
        /// </summary>
        protected static string version = System.Reflection.Assembly.
            GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// holds the id base for the module
        /// </summary>
        protected static int baseId = 101000;

        #endregion
    }
}
