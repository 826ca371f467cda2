/*
 * Gives a tree of objects access by dotted path strings such as "Machine.Axis[2].Pos", plus XML
 * persistence. The reads, writes and listings all start with FindProp. It walks the path one
 * segment at a time, goes down into child Property objects and into 1-based elements of Property
 * lists, and returns the matched PropertyInfo with the object to act on. GetProp and SetProp
 * convert between member values and invariant-culture text. EnumProp and EnumAllProp list members
 * with a category name and sort the list. Failures come back as a tResponse with RC_ERROR, the
 * method name and a text, not as exceptions. WriteInnerElements writes one element per public
 * property, and ReadInnerElements reads that same layout back into existing objects.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Reflection;
using System.Collections;
using System.Collections.Generic;
using Vallerix.Diagnostics;
using System.Globalization;
using Vallerix.Cmm.Driver.Interface.v400;


namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// This is an abstract class inherited from all objects which are part of the interface.
    /// </summary>
    public abstract class Property : IProperty, IXmlSerializable
    {
        /// <summary>
        /// Reads the value of a property.
        /// </summary>
        /// <param name="root">the root object where the property is located, pass null if the property is not under a root object</param>
        /// <param name="name">the name of the property, dots for subproperties, and square brakets for array indexer</param>
        /// <param name="value">the value parsed to string</param>
        public tResponse GetProp(string root, string name, ref string value)
        {
            // Turns the boxed value from the object overload of GetProp into invariant text, so a
            // caller that works in strings gets the same text on any machine culture. The
            // supported types are the ones the object overload lets through. Any other type, a
            // null value, or a failure while formatting gives an error response whose text holds
            // the joined path.
            tResponse rsp = new tResponse();
            object val = null;
            string prop;
            // The path used in messages joins root and name with a dot when both are given, so
            // root "Machine" and name "Axis.Pos" give "Machine.Axis.Pos". Here it only feeds error
            // texts; the lookup gets root and name separately. The other public methods build the
            // same joined path.
            if (name == null)
            {
                prop = root;
            }
            else if (root == null)
            {
                prop = name;
            }
            else
            {
                prop = String.Concat(root, ".", name);
            }

            // Errors from the lookup are passed back unchanged. Past this point rsp holds the
            // lookup's result and is only overwritten when formatting fails.
            rsp = GetProp(root, name, ref val);
            if (rsp.Code == RETURN_CODES.RC_ERROR) return rsp;
            if (val != null)
            {
                try
                {
                    if (val.GetType() == typeof(double))
                    {
                        // Six fixed decimals with the invariant dot, so 1.5 becomes "1.500000" and
                        // 0.0000004 becomes "0.000000".
                        value = string.Format(NumberFormatInfo.InvariantInfo, "{0:f6}", (double)val);
                    }
                    else if (val.GetType() == typeof(int))
                    {
                        value = string.Format(NumberFormatInfo.InvariantInfo, "{0:d}", (int)val);
                    }
                    else if (val.GetType() == typeof(double[]))
                    {
                        // Items are joined with ", ", and the separator goes before every item
                        // except the first. So {1.5, 2} becomes "1.500000, 2.000000", which
                        // SetProp can split back on the comma.
                        bool first = false;
                        foreach (double num in (double[])val)
                        {
                            if (first) value += ", ";
                            value += string.Format(NumberFormatInfo.InvariantInfo, "{0:f6}", num);
                            first = true;
                        }
                    }
                    else if (val.GetType() == typeof(int[]))
                    {
                        bool first = false;
                        foreach (int num in (int[])val)
                        {
                            if (first) value += ", ";
                            value += string.Format(NumberFormatInfo.InvariantInfo, "{0:d}", num);
                            first = true;
                        }
                    }
                    else if (val.GetType() == typeof(string))
                    {
                        value = (string)val;
                        if (value == null) value = "";
                    }
                    else if (val.GetType() == typeof(string[]))
                    {
                        bool first = false;
                        foreach (string str in (string[])val)
                        {
                            if (first) value += ", ";
                            // Null items are written as empty text. The "s" format item has no
                            // effect on a string argument, because string is not IFormattable.
                            value += string.Format(NumberFormatInfo.InvariantInfo, "{0:s}", str == null ? "" : str);
                            first = true;
                        }
                    }
                    else if (val.GetType() == typeof(bool))
                    {
                        // bool.ToString gives "True" or "False", which bool.TryParse in SetProp
                        // reads back.
                        value = val.ToString();
                    }
                    else if (val.GetType().IsEnum)
                    {
                        try
                        {
                            // Enums are written as the member name, the same form SetProp accepts
                            // through a case-insensitive Enum.Parse.
                            value = Enum.GetName(val.GetType(), val);
                        }
                        catch
                        {
                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                            rsp.ErrorResponse.Text = "Property " + prop + ": could not convert value " + value.ToString() + " into property type " + val.GetType().Name;
                        }
                    }
                    else
                    {
                        rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                        rsp.ErrorResponse.Text = "Property " + prop + ": property type " + val.GetType().Name + "  is not supported";
                    }
                }
                catch (Exception exc)
                {
                    rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                    string errmsg = null;
                    if (exc.InnerException != null)
                        errmsg = exc.InnerException.Message;
                    else
                        errmsg = exc.Message;
                    rsp.ErrorResponse.Text = "Property " + prop + ": exception parsing value to a string, " + errmsg; ;
                }
            }
            else
            {
                // A getter that returns null, such as an unset string or array, ends here as an
                // error and not as empty text.
                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                rsp.ErrorResponse.Text = "Property " + prop + ": getting property succeeded but returned value is null, it can not be parsed to a string";
            }
            return rsp;
        }

        /// <summary>
        /// Sets the value of a property.
        /// </summary>
        /// <param name="root">the root object where the property is located, pass null if the property is not under a root object</param>
        /// <param name="name">the name of the property, dots for subproperties, and square brakets for array indexer</param>
        /// <param name="value">the value passed as a string</param>
        public tResponse SetProp(string root, string name, string value)
        {
            return SetProp(root, name, (object)value);
        }
        /// <summary>
        /// Reads the value of a property.
        /// </summary>
        /// <param name="root">the root object where the property is located, pass null if the property is not under a root object</param>
        /// <param name="name">the name of the property, dots for subproperties, and square brakets for array indexer</param>
        /// <param name="value">the value</param>
        public tResponse GetProp(string root, string name, ref object value)
        {
            // Reads a member as a boxed object once FindProp has resolved the path to a
            // PropertyInfo and an object. Only double, int, string, bool, the double, int and
            // string arrays, and enums are returned. Any other declared type is refused before its
            // getter runs.
            tResponse rsp = new tResponse();

            PropertyInfo prop = null;
            Property obj = null;
            string prp;
            if (name == null)
            {
                prp = root;
            }
            else if (root == null)
            {
                prp = name;
            }
            else
            {
                prp = String.Concat(root, ".", name);
            }

            rsp = FindProp(root, name, ref prop, ref obj);
            if (rsp.Code == RETURN_CODES.RC_ERROR) return rsp;
            if (prop != null)
            {
                // A member that is itself a Property object is not read directly; its Act member
                // is read in its place. The path gains ".Act", so "Machine.Temp" becomes
                // "Machine.Temp.Act". FindProp checks each child against the segment it receives,
                // so this resolves only when the child's type name equals the member name "Temp".
                if (prop.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                {
                    rsp = GetProp(root, name + ".Act", ref value);
                }
                else if (prop.CanRead)
                {
                    try
                    {
                        if (prop.PropertyType == typeof(double)
                            || prop.PropertyType == typeof(int)
                            || prop.PropertyType == typeof(double[])
                            || prop.PropertyType == typeof(int[])
                            || prop.PropertyType == typeof(string)
                            || prop.PropertyType == typeof(string[])
                            || prop.PropertyType == typeof(bool)
                            || prop.PropertyType.IsEnum
                           )
                        {
                            // Passing obj matters: for a list element or a Property child ending
                            // the path, FindProp returns the element or child as obj, not the
                            // object that declares prop.
                            value = prop.GetValue(obj, null);
                        }
                        else
                        {
                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                            rsp.ErrorResponse.Text = "Property " + prp + ": property type " + prop.PropertyType.Name + "  is not supported";
                        }
                    }
                    catch (Exception exc)
                    {
                        rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                        string errmsg = null;
                        // The inner exception is taken first, because PropertyInfo.GetValue wraps
                        // an exception thrown by the getter in a TargetInvocationException whose
                        // own message says little.
                        if (exc.InnerException != null)
                            errmsg = exc.InnerException.Message;
                        else
                            errmsg = exc.Message;
                        rsp.ErrorResponse.Text = "Property " + prp + ": exception: " + errmsg;
                    }
                }
                else
                {
                    rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                    rsp.ErrorResponse.Text = "Property " + prp + ": can not read property, no read access";
                }
            }
            else
            {
                // Reached when FindProp succeeded without setting prop. This happens when the path
                // goes on past a plain member, as in "Machine.Count.X" with Count an int.
                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "GetProp";
                rsp.ErrorResponse.Text = "Property " + prp + ": property search succeeded but returned prop is null";
            }
            return rsp;
        }

        /// <summary>
        /// Sets the property
        /// If root property name contains [new] substring, a new subproperty will be searched for setting
        /// an instance creator must be added to the readinnerelements method
        /// </summary>
        /// <param name="root">the root object where the property is located, pass null if the property is not under a root object</param>
        /// <param name="name">the name of the property, dots for subproperties, and square brakets for array indexer</param>
        /// <param name="value">the value</param>
        public tResponse SetProp(string root, string name, object value)
        {
            // Writes a member from either a typed value or text. Text becomes a number with the
            // invariant culture and an enum by its name. The lookup and the Act redirection work
            // as in GetProp, and each failure is reported in the response instead of thrown.
            tResponse rsp = new tResponse();

            PropertyInfo prop = null;
            Property obj = null;
            string prp;
            bool create = false;
            // A "[new]" marker anywhere in root is removed and turns on create mode, which lets a
            // member without a public setter be written through a non-public backing field. Root
            // "Machine[new]" becomes "Machine", and a root of only "[new]" becomes null.
            if (root != null && root.Contains("[new]"))
            {
                create = true;
                root = root.Replace("[new]", "");
                if (root == "") root = null;
            }
            if (name == null)
            {
                prp = root;
            }
            else if (root == null)
            {
                prp = name;
            }
            else
            {
                prp = String.Concat(root, ".", name);
            }

            rsp = FindProp(root, name, ref prop, ref obj);
            if (rsp.Code == RETURN_CODES.RC_ERROR) return rsp;
            if (prop != null)
            {
                if (prop.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                {
                    // A Property-typed member is written through its Act member, as in GetProp.
                    // Create mode does not carry into this call, because root has already lost its
                    // "[new]" marker.
                    rsp = SetProp(root, name + ".Act", value);
                }
                else
                {
                    FieldInfo field = null;
                    // Write access needs a setter that exists and is public. A private or
                    // protected setter counts as no access here unless create mode is on.
                    bool writeAccess = prop.CanWrite && prop.GetSetMethod() != null ? prop.GetSetMethod().IsPublic : false;
                    if (writeAccess || create)
                    {
                        if (!prop.CanWrite)
                        {
                            bool founded = false;
                            // The search covers non-public instance fields of the declaring type
                            // whose name, ignoring case, equals the member name or the member name
                            // with a leading underscore. Member "Count" matches "count" or
                            // "_Count", and the first match wins.
                            foreach (FieldInfo fld in prop.DeclaringType.GetFields(BindingFlags.Instance | BindingFlags.NonPublic))
                            {
                                if (fld.Name.ToLower() == prop.Name.ToLower())
                                {
                                    founded = true;
                                }
                                else if (fld.Name.ToLower() == "_" + prop.Name.ToLower())
                                {
                                    founded = true;
                                }
                                if (founded)
                                {
                                    field = fld;
                                    break;
                                }
                            }

                            if (!founded)
                            {
                                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                rsp.ErrorResponse.Text = "Property " + prp + ": can not write property or non public members, no write access";
                            }
                        }
                        // From here each branch stores into field when a backing field was found,
                        // and through the property setter otherwise.
                        if (rsp.Code != RETURN_CODES.RC_ERROR)
                        {
                            try
                            {
                                if (prop.PropertyType == typeof(double))
                                {
                                    // Text is parsed with NumberStyles.Any under the invariant
                                    // culture, so "1,234.5" reads as 1234.5. A value that is
                                    // already a double passes through. A value of another type
                                    // goes to the setter as is, and its failure lands in the catch
                                    // at the end as an error response.
                                    if (value.GetType() == typeof(string))
                                    {
                                        double dval;
                                        if (double.TryParse((string)value, NumberStyles.Any, CultureInfo.InvariantCulture, out dval))
                                        {
                                            value = dval;
                                        }
                                        else
                                        {
                                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                            rsp.ErrorResponse.Text = "Property " + prp + ": could not convert value " + value.ToString() + " into property type " + prop.PropertyType.Name;
                                        }
                                    }
                                    if (rsp.Code != RETURN_CODES.RC_ERROR)
                                    {
                                        if (field != null)
                                        {
                                            field.SetValue(obj, value);
                                        }
                                        else
                                        {
                                            prop.SetValue(obj, value, null);
                                        }
                                    }
                                }
                                else if (prop.PropertyType == typeof(int))
                                {
                                    // Same pattern as the double branch, parsing int with
                                    // NumberStyles.Any under the invariant culture. Text outside
                                    // the int range fails the parse and gives the conversion
                                    // error.
                                    if (value.GetType() == typeof(string))
                                    {
                                        int ival;
                                        if (int.TryParse((string)value, NumberStyles.Any, CultureInfo.InvariantCulture, out ival))
                                        {
                                            value = ival;
                                        }
                                        else
                                        {
                                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                            rsp.ErrorResponse.Text = "Property " + prp + ": could not convert value " + value.ToString() + " into property type " + prop.PropertyType.Name;
                                        }
                                    }
                                    if (rsp.Code != RETURN_CODES.RC_ERROR)
                                    {
                                        if (field != null)
                                        {
                                            field.SetValue(obj, value);
                                        }
                                        else
                                        {
                                            prop.SetValue(obj, value, null);
                                        }
                                    }
                                }
                                else if (prop.PropertyType == typeof(string))
                                {
                                    // Strings are stored without conversion, so a null value is
                                    // stored as null. The other branches call GetType on the
                                    // value, so there a null value ends in the catch as an error.
                                    if (field != null)
                                    {
                                        field.SetValue(obj, value);
                                    }
                                    else
                                    {
                                        prop.SetValue(obj, value, null);
                                    }
                                }
                                else if (prop.PropertyType == typeof(bool))
                                {
                                    if (value.GetType() == typeof(string))
                                    {
                                        bool bval;
                                        // bool.TryParse takes "True" or "False" in any letter case
                                        // and ignores surrounding spaces, but rejects "1" and "0".
                                        if (bool.TryParse((string)value, out bval))
                                        {
                                            value = bval;
                                        }
                                        else
                                        {
                                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                            rsp.ErrorResponse.Text = "Property " + prp + ": could not convert value " + value.ToString() + " into property type " + prop.PropertyType.Name;
                                        }
                                    }
                                    if (rsp.Code != RETURN_CODES.RC_ERROR)
                                    {
                                        if (field != null)
                                        {
                                            field.SetValue(obj, value);
                                        }
                                        else
                                        {
                                            prop.SetValue(obj, value, null);
                                        }
                                    }
                                }
                                else if (prop.PropertyType == typeof(double[]))
                                {
                                    if (value.GetType() == typeof(string))
                                    {
                                        List<double> vals = new List<double>();
                                        // RemoveEmptyEntries drops empty items, so "1.5,,2" gives
                                        // two values and "" gives an empty array. The first item
                                        // that fails to parse stops the loop, and nothing is
                                        // stored.
                                        string[] splited = ((string)value).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                                        foreach (string str in splited)
                                        {
                                            double val;
                                            // Like the scalar double branch above, this parse uses
                                            // the invariant culture that GetProp writes.
                                            if (double.TryParse(str, NumberStyles.Float, CultureInfo.InvariantCulture, out val))
                                            {
                                                vals.Add(val);
                                            }
                                            else
                                            {
                                                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                                rsp.ErrorResponse.Text = "Property " + prp + ": could not convert value " + str + " into property type " + typeof(double).Name;
                                                break;
                                            }
                                        }
                                        if (rsp.Code == RETURN_CODES.RC_OK)
                                        {
                                            value = vals.ToArray();
                                        }
                                    }
                                    else if (value.GetType() != typeof(double[]))
                                    {
                                        // Any other value is taken to be an object[] of boxed
                                        // doubles and unboxed one item at a time. A boxed int, or
                                        // a value that is not an object array, throws a cast
                                        // exception that the catch turns into an error response.
                                        double[] vals = new double[((object[])value).Length];
                                        for (int i = 0; i < vals.Length; i++)
                                        {
                                            vals[i] = (double)((object[])value)[i];
                                        }
                                        value = vals;
                                    }
                                    if (rsp.Code != RETURN_CODES.RC_ERROR)
                                    {
                                        if (field != null)
                                        {
                                            field.SetValue(obj, value);
                                        }
                                        else
                                        {
                                            prop.SetValue(obj, value, null);
                                        }
                                    }
                                }
                                else if (prop.PropertyType == typeof(int[]))
                                {
                                    if (value.GetType() == typeof(string))
                                    {
                                        List<int> vals = new List<int>();
                                        string[] splited = ((string)value).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                                        foreach (string str in splited)
                                        {
                                            double dval;
                                            // Each item is parsed as a double with the default
                                            // number style and the current culture, then cast to
                                            // int, which truncates toward zero: "2.9" gives 2 and
                                            // "-2.9" gives -2.
                                            if (double.TryParse(str, out dval))
                                            {
                                                int val = (int)dval;
                                                vals.Add(val);
                                            }
                                            else
                                            {
                                                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                                rsp.ErrorResponse.Text = "Property " + prp + ": could not convert value " + str + " into property type " + typeof(int).Name;
                                                break;
                                            }
                                        }
                                        if (rsp.Code == RETURN_CODES.RC_OK)
                                        {
                                            value = vals.ToArray();
                                        }
                                    }
                                    else if (value.GetType() != typeof(int[]))
                                    {
                                        // Same unboxing as the double array branch, applied to an
                                        // object[] of boxed ints.
                                        int[] vals = new int[((object[])value).Length];
                                        for (int i = 0; i < vals.Length; i++)
                                        {
                                            vals[i] = (int)((object[])value)[i];
                                        }
                                        value = vals;
                                    }
                                    if (rsp.Code != RETURN_CODES.RC_ERROR)
                                    {
                                        if (field != null)
                                        {
                                            field.SetValue(obj, value);
                                        }
                                        else
                                        {
                                            prop.SetValue(obj, value, null);
                                        }
                                    }
                                }
                                else if (prop.PropertyType == typeof(string[]))
                                {
                                    if (value.GetType() == typeof(string))
                                    {
                                        // Splitting is on the comma, and the spaces that GetProp
                                        // writes after each comma are trimmed.
                                        string[] vals = ((string)value).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                                        for (int i = 0; i < vals.Length; i++)
                                        {
                                            vals[i] = vals[i].Trim();
                                        }
                                        value = vals;
                                    }
                                    else
                                    {
                                        // A value that is not a string is read as object[] and
                                        // each item cast to string. A value that already is a
                                        // string[] also takes this path, because array covariance
                                        // lets it be viewed as object[], so it is copied into a
                                        // new array.
                                        string[] vals = new string[((object[])value).Length];
                                        for (int i = 0; i < vals.Length; i++)
                                        {
                                            vals[i] = (string)((object[])value)[i];
                                        }
                                        value = vals;
                                    }
                                    if (field != null)
                                    {
                                        field.SetValue(obj, value);
                                    }
                                    else
                                    {
                                        prop.SetValue(obj, value, null);
                                    }

                                }
                                else if (prop.PropertyType.IsEnum)
                                {
                                    object val = null;
                                    // Enum text is matched against member names ignoring case, so
                                    // "red" sets Red; Enum.Parse also takes numeric text. An enum
                                    // value of any enum type goes straight to the setter. A number
                                    // is taken only when Enum.IsDefined finds it among the
                                    // members.
                                    if (value.GetType() == typeof(string))
                                    {
                                        try
                                        {
                                            val = Enum.Parse(prop.PropertyType, (string)value, true);
                                        }
                                        catch
                                        {
                                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                            rsp.ErrorResponse.Text = "Property " + prp + ": could not convert value " + value + " into property type " + prop.PropertyType.Name;
                                        }
                                    }
                                    else if (value.GetType().IsEnum)
                                    {
                                        val = value;
                                    }
                                    else if (Enum.IsDefined(prop.PropertyType, value))
                                    {
                                        val = value;
                                    }
                                    else
                                    {
                                        rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                        rsp.ErrorResponse.Text = "Property " + prp + ": could not convert value " + value + " into property type " + prop.PropertyType.Name;
                                    }

                                    if (rsp.Code != RETURN_CODES.RC_ERROR)
                                    {
                                        if (field != null)
                                        {
                                            field.SetValue(obj, val);
                                        }
                                        else
                                        {
                                            prop.SetValue(obj, val, null);
                                        }
                                    }
                                }
                                else
                                {
                                    rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                    rsp.ErrorResponse.Text = "Property " + prp + ": property type " + prop.PropertyType.Name + "  is not supported";
                                }
                            }
                            catch (Exception exc)
                            {
                                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                                string errmsg = null;
                                if (exc.InnerException != null)
                                    errmsg = exc.InnerException.Message;
                                else
                                    errmsg = exc.Message;
                                rsp.ErrorResponse.Text = "Property " + prp + ": exception: " + errmsg;
                            }
                        }
                    }
                    else
                    {
                        // Reached when the member has no public setter and create mode is off.
                        rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                        rsp.ErrorResponse.Text = "Property " + prp + ": can not write property, no write access";
                    }
                }
            }
            else
            {
                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "SetProp";
                rsp.ErrorResponse.Text = "Property " + prp + ": property search succeeded but returned prop is null";
            }
            return rsp;
        }

        /// <summary>
        /// Enumerates all the properties and subproperties
        /// </summary>
        /// <param name="lprops">the list where the properties will be written</param>
        public tResponse EnumAllProp(string root, string name, List<tProperty> lprops)
        {
            // Lists every leaf below the given path, going into child Property objects and each
            // element of Property lists, then sorts with tPropertyComparer. Entries are appended
            // to lprops, so anything already in the list is kept and sorted together with the new
            // entries.
            tPropertyComparer comp = new tPropertyComparer();
            tResponse rsp = new tResponse();

            string prprp = null;
            if (name == null)
            {
                prprp = root;
            }
            else if (root == null)
            {
                prprp = name;
            }
            else
            {
                prprp = String.Concat(root, ".", name);
            }

            // With no path at all, listing starts at this object and uses its type name as prefix,
            // giving names such as "Machine.Pos".
            if (prprp == null)
            {
                name = this.GetType().Name;
                prprp = name;
            }
            // A path that names only this object lists its own members. With root "Machine" and a
            // null name the prefix is null, so the names come out bare, such as "Pos". Any other
            // path is resolved by FindProp.
            if (prprp == this.GetType().Name)
            {
                rsp = EnumPropChild(name, lprops, true);
            }
            else
            {
                PropertyInfo prop = null;
                Property obj = null;
                rsp = FindProp(root, name, ref prop, ref obj);
                if (rsp.Code >= 0)
                {
                    // obj is the object FindProp stopped at. For a Property child that ends the
                    // path it is the child, so the child's members are listed. For a plain member
                    // it is the owner, so the member and its siblings are listed. The prefix is
                    // the name argument, not the joined path.
                    rsp = obj.EnumPropChild(name, lprops, true);
                }
            }
            lprops.Sort(comp);
            return rsp;
        }

        /// <summary>
        /// Enumerates the properties
        /// </summary>
        /// <param name="lprops">the list where the properties will be written</param>
        public tResponse EnumProp(string root, string name, List<tProperty> lprops)
        {
            // Like EnumAllProp but one level deep: child Property objects and Property lists
            // appear as single entries and are not expanded. A null path is not replaced by this
            // object's type name here.
            tPropertyComparer comp = new tPropertyComparer();
            tResponse rsp = new tResponse();

            string prprp = null;
            if (name == null)
            {
                prprp = root;
            }
            else if (root == null)
            {
                prprp = name;
            }
            else
            {
                prprp = String.Concat(root, ".", name);
            }

            if (prprp == this.GetType().Name)
            {
                rsp = EnumPropChild(name, lprops, false);
            }
            else
            {
                PropertyInfo prop = null;
                Property obj = null;
                rsp = FindProp(root, name, ref prop, ref obj);
                if (rsp.Code >= 0)
                {
                    rsp = obj.EnumPropChild(name, lprops, false);
                }
            }
            lprops.Sort(comp);
            return rsp;
        }

        /// <summary>
        /// Resolves a dotted path to the PropertyInfo of its last member and the object callers
        /// should act on. The first segment must equal this object's type name, and the second is
        /// looked up among its public properties. Any further segments go to the child, which again
        /// checks its own type name against the segment it receives. Property lists take a 1-based
        /// [n] index. Results come back through prop and obj; the response carries only errors.
        /// </summary>
        public tResponse FindProp(string root, string name, ref PropertyInfo prop, ref Property obj)
        {
            tResponse rsp = new tResponse();

            bool found = false;
            string prp = null;
            if (name == null)
            {
                prp = root;
            }
            else if (root == null)
            {
                prp = name;
            }
            else
            {
                prp = String.Concat(root, ".", name);
            }

            // Only the first dot splits, so "Machine.Axis[2].Pos" gives "Machine" and
            // "Axis[2].Pos". An index on the type-name segment is cut off before the comparison.
            string[] names = prp.Split(new char[] { '.' }, 2);
            string strIndex = null;
            if (names[0].Contains("["))
            {
                strIndex = names[0].Substring(names[0].IndexOf("["));
                names[0] = names[0].Replace(strIndex, "");
            }
            if (names[0] != this.GetType().Name)
            {
                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                rsp.ErrorResponse.Text = "Property " + prp + ": property " + names[0] + " does not match with actual property object name " + this.GetType().Name;
            }
            else if (names.Length < 2)
            {
                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                rsp.ErrorResponse.Text = "Property " + prp + ": property names have less than two components";
            }
            else
            {
                // name now holds the path from the member segment on, "Axis[2].Pos" in the
                // example. This is what a child receives, so the child's type name must be "Axis"
                // for its own check to pass.
                name = names[1];
                names = name.Split(new char[] { '.' }, 2);
                if (names[0].Contains("["))
                {
                    strIndex = names[0].Substring(names[0].IndexOf("["));
                    names[0] = names[0].Replace(strIndex, "");
                }

                // Public properties of the runtime type, inherited ones included, are compared by
                // exact, case-sensitive name.
                PropertyInfo[] lprinfo = this.GetType().GetProperties();
                foreach (PropertyInfo pr in lprinfo)
                {
                    if (pr.Name == names[0])
                    {
                        List<IProperty> list = null;
                        IList iList = null;
                        try
                        {
                            // A list counts as a Property list only when its first item implements
                            // IProperty. In that case items that do not implement it are left out,
                            // so they take no index.
                            iList = pr.GetValue(this, null) as IList;
                            if (iList != null)
                            {
                                if (iList.Count > 0)
                                {
                                    IProperty val0 = iList[0] as IProperty;
                                    if (val0 != null)
                                    {
                                        list = new List<IProperty>();
                                        foreach (object objAux in iList)
                                        {
                                            val0 = objAux as IProperty;
                                            if (val0 != null)
                                            {
                                                list.Add(val0);
                                            }
                                        }
                                    }
                                }
                                else if (pr.PropertyType != typeof(double[])
                                    && pr.PropertyType != typeof(int[])
                                    && pr.PropertyType != typeof(string[]))
                                {
                                    // An empty list cannot be checked for its element type, so
                                    // even a valid index fails here, unless the member is a plain
                                    // double, int or string array.
                                    rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                                    rsp.ErrorResponse.Text = "Property " + prp + ": is an array but it is empty, can not determine the type of the array";
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                            string errmsg = null;
                            if (exc.InnerException != null)
                                errmsg = exc.InnerException.Message;
                            else
                                errmsg = exc.Message;
                            rsp.ErrorResponse.Text = "Property " + prp + ":Exception: " + errmsg;
                            // A failing getter ends the search with found still false. The error
                            // code already set stops the final check from replacing this message.
                            break;
                        }
                        if (list != null)
                        {
                            if (strIndex != null)
                            {
                                // The index is 1-based: "[1]" picks list[0], "[0]" or a number
                                // above Count is out of range, and text that is not an integer,
                                // such as "[x]", fails the parse.
                                string indexText = strIndex.Replace("[", "").Replace("]", "");
                                int index;
                                if (int.TryParse(indexText, out index))
                                {
                                    if (index >= 1 && index <= list.Count)
                                    {
                                        // When the path ends at the element, prop is this object's
                                        // list member and obj is the element itself. Otherwise the
                                        // element resolves the rest of the path.
                                        if (names.Length == 1)
                                        {
                                            prop = pr;
                                            obj = (Property)list[index - 1];
                                        }
                                        else
                                        {
                                            rsp = list[index - 1].FindProp(null, name, ref prop, ref obj);
                                        }
                                    }
                                    else
                                    {
                                        rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                                        rsp.ErrorResponse.Text = "Property " + prp + ": index " + index + " out of range for the sub property " + names[0] + ", set the index to an integer value not greater than the number of elements in the array";
                                    }
                                }
                                else
                                {
                                    rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                                    rsp.ErrorResponse.Text = "Property " + prp + ": could not parse index for the sub property " + names[0] + ", use square brakets [n] after the sub property name to set the index and set n to an integer value";
                                }
                            }
                            else
                            {
                                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                                rsp.ErrorResponse.Text = "Property " + prp + ": the sub property " + names[0] + " is an array but the sub property index was not set, use square brakets [n] after the sub property name to set the index and set n to an integer value";
                            }
                        }
                        else if (pr.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                        {
                            // object is a property
                            try
                            {
                                // A Property child that ends the path gives the member plus the
                                // child as obj, so callers act on the child. A longer path is
                                // handed to the child, and a null child is an error.
                                Property auxObj = (Property)pr.GetValue(this, null);
                                if (auxObj != null)
                                {
                                    if (names.Length == 1)
                                    {
                                        prop = pr;
                                        obj = auxObj;
                                    }
                                    else
                                    {
                                        rsp = auxObj.FindProp(null, name, ref prop, ref obj);
                                    }
                                }
                                else
                                {
                                    rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                                    rsp.ErrorResponse.Text = "Property " + prp + ": the object " + names[0] + " is not initialized";
                                }
                            }
                            catch (Exception exc)
                            {
                                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                                string errmsg = null;
                                if (exc.InnerException != null)
                                    errmsg = exc.InnerException.Message;
                                else
                                    errmsg = exc.Message;
                                rsp.ErrorResponse.Text = "Property " + prp + ": exception: " + errmsg;
                            }
                        }
                        else if (names.Length == 1)
                        {
                            prop = pr;
                            obj = this;
                        }
                        // found is set as soon as the name matched, whatever the branches above
                        // did, so a match that failed keeps its own error text.
                        found = true;
                        break;
                    }
                }
            }
            // The not-found error is set only when no other error was recorded.
            if (rsp.Code == RETURN_CODES.RC_OK && !found)
            {
                rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "FindProp";
                rsp.ErrorResponse.Text = "Property " + prp + ": was not found";
            }

            return rsp;
        }
        /// <summary>
        /// Appends one tProperty per public property of this object, named with the given prefix,
        /// and recurses into children when all is true. Type holds a category text: Number,
        /// NumberArray, String, StringArray, Property, PropertyArray, UnknownArray or Unknown.
        /// </summary>
        private tResponse EnumPropChild(string name, List<tProperty> lprops, bool all)
        {
            tResponse rsp = new tResponse();
            // tProperty is a value type, since its fields are assigned with no construction. Each
            // Add therefore stores a copy, and the same local can be reused for every member.
            tProperty element;
            PropertyInfo[] lprinfo = this.GetType().GetProperties();
            foreach (PropertyInfo pr in lprinfo)
            {
                string str = null;
                if (name == null)
                {
                    str = pr.Name;
                }
                else
                {
                    str = name + "." + pr.Name;
                }
                List<IProperty> list = null;
                IList iList = null;
                // Getter failures are ignored here, so such a member is then classified by its
                // declared type alone.
                try
                {
                    iList = pr.GetValue(this, null) as IList;
                    if (iList != null && iList.Count > 0)
                    {
                        IProperty val0 = iList[0] as IProperty;
                        if (val0 != null)
                        {
                            list = new List<IProperty>();
                            foreach (object objAux in iList)
                            {
                                val0 = objAux as IProperty;
                                if (val0 != null)
                                {
                                    list.Add(val0);
                                }
                            }
                        }
                    }
                }
                catch { }

                if (list != null)
                {
                    // the property is an array of items that can be in turn properties or not
                    if (all)
                    {
                        // Elements are numbered from 1, matching FindProp's [n] index, so the
                        // second element's members come out as "Machine.Axis[2].Pos".
                        int i = 0;
                        foreach (IProperty iProp in list)
                        {
                            i += 1;
                            rsp = ((Property)iProp).EnumPropChild(str + "[" + i + "]", lprops, all);
                            if (rsp.Code == RETURN_CODES.RC_ERROR) break;
                        }
                    }
                    else
                    {
                        // Without all, a Property list shows as one PropertyArray entry. An empty
                        // list never gets here, because list stays null for it, and it is
                        // classified further down by its declared type.
                        element.Name = str;
                        element.Type = "PropertyArray";
                        lprops.Add(element);
                    }
                }
                else if (pr.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                {
                    // the property is an object
                    if (all)
                    {
                        try
                        {
                            // With all, a child Property object is expanded under its member name.
                            // A null child makes this call throw, and the loop stops with an error
                            // response.
                            Property auxObj = (Property)pr.GetValue(this, null);
                            rsp = auxObj.EnumPropChild(str, lprops, all);
                            if (rsp.Code == RETURN_CODES.RC_ERROR) break;
                        }
                        catch (Exception exc)
                        {
                            rsp.Code = RETURN_CODES.RC_ERROR; rsp.ErrorResponse.Method = "EnumPropChild";
                            string errmsg = null;
                            if (exc.InnerException != null)
                                errmsg = exc.InnerException.Message;
                            else
                                errmsg = exc.Message;
                            rsp.ErrorResponse.Text = "Property " + str + ":Exception: " + errmsg;
                            break;
                        }
                    }
                    else
                    {
                        // One level deep, the child is first listed as a Property entry. When its
                        // Act member resolves, it is listed again under the same name with the
                        // category of Act's type.
                        element.Name = str;
                        element.Type = "Property";
                        lprops.Add(element);

                        // search for object value type
                        if (pr.Name != "Act")
                        {
                            PropertyInfo valInfo = null;
                            Property valObj = null;
                            Property auxObj = (Property)pr.GetValue(this, null);
                            // The lookup passes the member name as the first segment, so it
                            // resolves only when the child's type name equals the member name;
                            // otherwise only the Property entry stays. A member that is itself
                            // named Act is not probed.
                            if (auxObj.FindProp(null, pr.Name + ".Act", ref valInfo, ref valObj).Code != RETURN_CODES.RC_ERROR)
                            {
                                if (valInfo.PropertyType == typeof(int) ||
                                    valInfo.PropertyType == typeof(double))
                                {
                                    element.Type = "Number";
                                }
                                else if (valInfo.PropertyType == typeof(int[]) ||
                                    valInfo.PropertyType == typeof(double[]))
                                {
                                    element.Type = "NumberArray";
                                }
                                else if (valInfo.PropertyType == typeof(string) ||
                                    valInfo.PropertyType == typeof(bool) ||
                                    valInfo.PropertyType.IsEnum)
                                {
                                    element.Type = "String";
                                }
                                else if (valInfo.PropertyType == typeof(string[]))
                                {
                                    element.Type = "StringArray";
                                }
                                else if (iList != null)
                                {
                                    element.Type = "UnknownArray";
                                }
                                else
                                {
                                    element.Type = "Unknown";
                                }
                                element.Name = str;
                                lprops.Add(element);
                            }
                        }
                    }
                }
                else
                {
                    // simple property
                    {
                        // int and double are Number. bool and enums go under String, matching the
                        // word form GetProp writes for them.
                        if (pr.PropertyType == typeof(int) ||
                        pr.PropertyType == typeof(double))
                        {
                            element.Type = "Number";
                        }
                        else if (pr.PropertyType == typeof(int[]) ||
                           pr.PropertyType == typeof(double[]))
                        {
                            element.Type = "NumberArray";
                        }
                        else if (pr.PropertyType == typeof(string) ||
                            pr.PropertyType == typeof(bool) ||
                            pr.PropertyType.IsEnum)
                        {
                            element.Type = "String";
                        }
                        else if (pr.PropertyType == typeof(string[]))
                        {
                            element.Type = "StringArray";
                        }
                        else if (iList != null)
                        {
                            // UnknownArray is any other list value the getter returned, including
                            // a non-empty list whose first item is not a Property.
                            element.Type = "UnknownArray";
                        }
                        else
                        {
                            element.Type = "Unknown";
                        }
                        element.Name = str;
                        lprops.Add(element);
                    }
                }
            }
            return rsp;
        }
        #region IXmlSerializable
        /// <summary>
        /// No schema is supplied; WriteInnerElements and ReadInnerElements alone define the element
        /// layout.
        /// </summary>
        public XmlSchema GetSchema()
        {
            return null;
        }
        /// <summary>
        /// Reads this object's properties from XML written by WriteXml. At depth 0, or wherever the
        /// reader stands on an outer element rather than on the type-name element, the outer
        /// element is consumed here, and dp counts it so that it is closed again after the inner
        /// elements.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            int dp = 0;
            string name = GetType().Name;
            string ns = GetType().Namespace;

            // An empty element carries no members, so it is skipped and every member keeps its
            // current value.
            if (reader.IsEmptyElement)
            {
                reader.Read();
                return;
            }
            else
            {
                // The non-short-circuit | evaluates both tests. Either one makes the current
                // element an outer wrapper, which is consumed here and closed in the loop below.
                if (reader.Depth == 0 | reader.Name != name)
                {
                    reader.ReadStartElement();
                    dp += 1;
                }
                // The subtree reader keeps ReadInnerElements within the current element, so a
                // member that fails to load cannot make it read past the element's end.
                using (XmlReader accountXmlReader = reader.ReadSubtree())
                {
                    accountXmlReader.Read();
                    ReadInnerElements(accountXmlReader);
                }
                while (dp > 0)
                {
                    reader.ReadEndElement();
                    dp--;
                }
            }
        }
        /// <summary>
        /// Fills this object's members from child elements named after its public properties, in
        /// any order. If the reader stands on an element with this type's name, that element is
        /// consumed first and closed at the end. Property children are filled in place through
        /// their own ReadInnerElements, so they must already exist. Other members are rebuilt with
        /// XmlSerializer and stored through the setter or a backing field.
        /// </summary>
        public void ReadInnerElements(XmlReader reader)
        {
            int dp = 0;
            if (reader.IsEmptyElement)
            {
                reader.Read();
                return;
            }

            string name = GetType().Name;

            // reads start element
            if (reader.Name == name)
            {
                reader.ReadStartElement();
                dp += 1;
            }

            // Each matched member is removed from this list, so a second element with the same
            // name is treated as unknown and skipped.
            List<PropertyInfo> prinfo = new List<PropertyInfo>(this.GetType().GetProperties());
            // Reading stops at the first end tag, which closes this object's element or the
            // subtree, or at the end of input.
            while (reader.NodeType != XmlNodeType.EndElement && !reader.EOF)
            {
                {
                    bool founded = false;
                    PropertyInfo pr = null;
                    foreach (PropertyInfo prtemp in prinfo)
                    {
                        if (prtemp.Name == reader.Name)
                        {
                            founded = true;
                            pr = prtemp;
                            if (prtemp.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                            {
                                try
                                {
                                    using (XmlReader outerReader = reader.ReadSubtree())
                                    {
                                        outerReader.Read();
                                        // A null child is not created; its subtree is passed over
                                        // and the member stays null.
                                        Property obj = (Property)prtemp.GetValue(this, null);
                                        if (obj != null)
                                        {
                                            obj.ReadInnerElements(outerReader);
                                        }
                                    }

                                    // Disposing the subtree reader leaves the outer reader on the
                                    // member's end tag, which this call consumes.
                                    reader.ReadEndElement();
                                }
                                catch(Exception exc)
                                {
                                    // Errors are traced and not thrown, so one bad member does not
                                    // stop the others from loading.
                                    Vallerix.Diagnostics.Trace.TraceEvent(Property.source, Property.version, System.Diagnostics.TraceEventType.Error, Property.baseId, exc.ToString());
                                }
                            }
                            else
                            {
                                // The member's own tag is consumed, so the subtree starts at the
                                // element XmlSerializer wrote inside it, such as <double>.
                                reader.ReadStartElement();
                                try
                                {
                                    using (XmlReader outerReader = reader.ReadSubtree())
                                    {
                                        outerReader.Read();
                                        if (prtemp.CanWrite)
                                        {
                                            // The serializer is built for the member's declared
                                            // type, the same type WriteInnerElements serialized
                                            // with.
                                            XmlSerializer serial = new XmlSerializer(prtemp.PropertyType);
                                            prtemp.SetValue(this, serial.Deserialize(outerReader), null);
                                        }
                                        else
                                        {
                                            // Without a setter, the value goes to a non-public
                                            // field named like the member, or like it with a
                                            // leading underscore, ignoring case. If there is no
                                            // such field, the subtree is skipped and the member
                                            // keeps its value.
                                            founded = false;
                                            foreach (FieldInfo fld in GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic))
                                            {
                                                if (fld.Name.ToLower() == prtemp.Name.ToLower())
                                                {
                                                    founded = true;
                                                }
                                                else if (fld.Name.ToLower() == "_" + prtemp.Name.ToLower())
                                                {
                                                    founded = true;
                                                }
                                                if (founded)
                                                {
                                                    XmlSerializer serial = new XmlSerializer(prtemp.PropertyType);
                                                    fld.SetValue(this, serial.Deserialize(outerReader));
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                    // After the subtree is disposed, the reader stands on the
                                    // serializer element's end tag. This Read steps past it so
                                    // that ReadEndElement below closes the member's own tag.
                                    reader.Read();
                                }
                                catch(Exception exc)
                                {
                                    Vallerix.Diagnostics.Trace.TraceEvent(Property.source, Property.version, System.Diagnostics.TraceEventType.Error, Property.baseId, exc.ToString());
                                }
                                // Runs even after a traced error, so the reader still tries to
                                // leave the member element.
                                reader.ReadEndElement();
                            }
                            break;
                        }
                    }
                    if (founded)
                    {
                        prinfo.Remove(pr);
                    }
                    else
                    {
                        Vallerix.Diagnostics.Trace.TraceEvent(Property.source, Property.version, System.Diagnostics.TraceEventType.Error, Property.baseId, "Property not found deserializing object of type " + GetType().Name + ", at xml node " + reader.Name);
                        // An element with no matching member is traced and skipped: ReadInnerXml
                        // moves the reader past it.
                        reader.ReadInnerXml();
                    }
                }
            }
            // Closes the type-name element consumed at the start, if there was one.
            while (dp > 0)
            {
                reader.ReadEndElement();
                dp--;
            }
        }
        public void WriteXml(XmlWriter writer)
        {
            string name = GetType().Name;
            string ns = GetType().Namespace;

            // The wrapper takes the runtime type's name, the name ReadInnerElements checks before
            // consuming a wrapper.
            writer.WriteStartElement(name);
            WriteInnerElements(writer);
            writer.WriteEndElement();
        }
        public void WriteInnerElements(XmlWriter writer)
        {
            // Writes one element per public property, named after it, in reflection order. A
            // Property child writes its members straight inside that element with no type-name
            // wrapper, and a null child leaves the element empty. Any other member is written by
            // an XmlSerializer for its declared type, which adds its own root element, such as
            // <double>, inside the member element.
            PropertyInfo[] prinfo = this.GetType().GetProperties();
            foreach (PropertyInfo pr in prinfo)
            {
                writer.WriteStartElement(pr.Name);
                if (pr.PropertyType.GetInterface(typeof(IProperty).Name) != null)
                {
                    try
                    {
                        Property item = (Property)pr.GetValue(this, null);
                        if (item != null)
                        {
                            item.WriteInnerElements(writer);
                        }
                    }
                    catch(Exception exc)
                    {
                        // A failing getter is traced and leaves the member element empty.
                        Vallerix.Diagnostics.Trace.TraceEvent(Property.source, Property.version, System.Diagnostics.TraceEventType.Error, Property.baseId, exc.ToString());
                    }
                }
                else
                {
                    XmlSerializer serial = new XmlSerializer(pr.PropertyType);
                    // A member without a getter still gets its element, left empty.
                    if (pr.CanRead)
                    {
                        serial.Serialize(writer, pr.GetValue(this, null));
                    }
                }
                
                writer.WriteEndElement();
            }
        }
        #endregion IXmlSerializable
        /// <summary>
        /// The trace source name and version come from the assembly that contains this class, and
        /// baseId is the event id every trace call in this class uses.
        /// </summary>
        protected static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        protected static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        protected static int baseId = 101000;
    }
}
