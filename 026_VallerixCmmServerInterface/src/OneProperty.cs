using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Security.Cryptography;
using System.IO;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    public class OneProperty
    {
        // Holds the list of keys (e.g. HW.Name would be two keys "HW" and "Name" )
        protected List<String> keys;
        // ... Followed by one or zero or more pieces of data in the order of the key names given
        protected List<Object> data = new List<Object>();

        public OneProperty()
        {
        }

        public OneProperty(List<String> inKeys)
        {
            keys = inKeys;
        }

        public OneProperty(List<String> inKeys, List<Object> inData)
            : this(inKeys)
        {
            data = inData;
        }

        ~OneProperty()
        {
        }

        public List<String> Keys
        {
            get { return keys; }
            set { keys = value; }
        }

        public List<Object> Data
        {
            get { return data; }
            set { data = value; }
        }

        public static String getKeyString(otherKeyType key)
        {
            String keyName;

            // Returns the member's declared name, or null when the value has no named member.
            keyName = Enum.GetName(typeof(otherKeyType), key);

            return keyName;
        }

        /// <summary>
        /// Joins the keys with dots, e.g. ["HW", "Name"] gives "HW.Name". A null or empty key list
        /// gives "".
        /// </summary>
        public virtual String KeysToString()
        {
            String s = "";
            bool isSubsequentEntry = false;

            if (keys != null)
            {
                foreach (String keyString in keys)
                {
                    if (isSubsequentEntry)
                    {
                        s += ".";
                    }
                    s += String.Format(CultureInfo.InvariantCulture, "{0}", keyString);
                    isSubsequentEntry = true;
                }
            }

            return s;
        }

        /// <summary>
        /// Items are separated by ", ". Int32 is written plain, Double with six decimals in the
        /// invariant culture (2.5 gives "2.500000"), String and null are quoted (null gives ""),
        /// and any other type uses its own ToString. Dispatch is on the simple type name, so
        /// another type that shares one of these names takes the same branch.
        /// </summary>
        public String DataToString()
        {
            String s = "";
            bool isSubsequentNote = false;

            foreach (Object dataItem in data)
            {
                if (isSubsequentNote)
                {
                    s += ", ";
                }
                if (dataItem == null)
                {
                    s += String.Format(CultureInfo.InvariantCulture, "\"{0:s}\"", "");
                    isSubsequentNote = true;
                    continue;
                }
                switch (dataItem.GetType().Name)
                {
                    case "Int32":
                        s += String.Format(CultureInfo.InvariantCulture, "{0:d}", dataItem); 
                        break;
                    case "Double":
                        s += String.Format(CultureInfo.InvariantCulture, "{0:f6}", dataItem); 
                        break;
                    case "String":
                        s += String.Format(CultureInfo.InvariantCulture, "\"{0:s}\"", dataItem); 
                        break;
                    default:
                        s += dataItem.ToString(); 
                        break;
                }
                isSubsequentNote = true;
            }
            
            return s;
        }

        /// <summary>
        /// Parentheses are added only when there is at least one key, e.g. "HW.Name(\"abc\")"; with
        /// no keys just the data is returned. Null keys are treated like an empty key list.
        /// </summary>
        public override String ToString()
        {
            String s = "";

            s = KeysToString();
            
            if (keys != null && keys.Count > 0)
            {
                s += "(";
            }
            
            s += DataToString();

            if (keys != null && keys.Count > 0)
            {
                s += ")";
            }

            return s;
        }

        /// <summary>
        /// Keys and data are compared element by element. The data comparison is only reached when
        /// the keys already match.
        /// </summary>
        static public bool operator ==(OneProperty a, OneProperty b)
        {
            // Same instance or both null.
            if (Object.ReferenceEquals(a, b))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }

            // Now that we've established that they aren't null and aren't the same...
            bool areEqual = true;

            // First compare the keys.
            if (!EqualKeys(a.keys, b.keys))
            {
                areEqual = false;
            }
            else if (!EqualData(a.data, b.data))
            {
                areEqual = false;
            }

            return areEqual;
        }

        static private bool EqualKeys(List<String> a, List<String> b)
        {
            // Same instance or both null.
            if (Object.ReferenceEquals(a, b))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if ((a == null) || (b == null))
            {
                return false;
            }

            // Now that we've established that they aren't null and aren't the same...
            bool areEqual = true;

            if (a.Count == b.Count)
            {        
                 for (int i = 0; i < a.Count; i++)
                {
                    // String operands, so this compares contents rather than references.
                    if (a[i] != b[i])
                    {
                        areEqual = false;
                        break;
                    }
                }
            }
            else
            {
                areEqual = false;
            }

            return areEqual;
        }

        static private bool EqualData(List<Object> a, List<Object> b)
        {
            // Same instance or both null.
            if (Object.ReferenceEquals(a, b))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if ((a == null) || (b == null))
            {
                return false;
            }

            // Now that we've established that they aren't null and aren't the same...
            bool areEqual = true;

            if (a.Count == b.Count)
            {        
                 for (int i = 0; i < a.Count; i++)
                {
                    // A null item matches only another null item. An
                    // Int32 and a Double holding the same number count as different.
                    if (a[i] == null || b[i] == null)
                    {
                        if (a[i] != b[i])
                        {
                            areEqual = false;
                            break;
                        }
                        continue;
                    }
                    if (a[i].GetType() != b[i].GetType())
                    {
                        areEqual = false;
                        break;
                    }
                    switch (a[i].GetType().Name)
                    {
                        case "Int32":
                            if ((int)a[i] != (int)b[i]) { areEqual = false; }
                            break;
                        case "Double":
                            if ((double)a[i] != (double)b[i]) { areEqual = false; }
                            break;
                        case "String":
                            if ((string)a[i] != (string)b[i]) { areEqual = false; }
                            break;
                        default: 
                            // For types other than the three named ones, this compares references,
                            // so two equal-valued objects that are distinct instances do not
                            // match.
                            if (a[i] != b[i]) { areEqual = false; }
                            break;
                    }
                    if (!areEqual)
                    {
                        break;
                    }
                }
            }
            else
            {
                areEqual = false;
            }

            return areEqual;
        }

        static public bool operator !=(OneProperty a, OneProperty b)
        {
            return !(a == b);
        }

        public bool Equals(OneProperty b)
        {
            // Check for null.
            if ((object)b == null)
            {
                return false;
            }

            bool areEqual = true;

            // First compare the keys.
            if (!EqualKeys(keys, b.keys))
            {
                areEqual = false;
            }
            else if (!EqualData(data, b.data))
            {
                areEqual = false;
            }

            return areEqual;
        }

        public override bool Equals(object obj)
        {
             // Check for null.
            if (obj == null)
            {
                return false;
            }

            OneProperty b = obj as OneProperty;

            // Objects of another type are never equal.
            if ((object)b == null)
            {
                return false;
            }

            bool areEqual = true;

            // First compare the keys.
            if (!EqualKeys(keys, b.keys))
            {
                areEqual = false;
            }
            else if (!EqualData(data, b.data))
            {
                areEqual = false;
            }

            return areEqual;
        }

        /// <summary>
        /// The hash is derived from ToString, so two properties that are equal print the same text
        /// and get the same hash. The first four bytes of the MD5 digest become the int. Changing
        /// ToString, or overriding it in a subclass, changes the hash. Mutating keys or data while
        /// the property sits in a hashed collection makes it unreachable.
        /// </summary>
        public override int GetHashCode()
        {
            byte[] hash;
            using (MD5 md5 = System.Security.Cryptography.MD5.Create())
            {
                hash = md5.ComputeHash(UTF8Encoding.UTF8.GetBytes(ToString()));
            }
            return BitConverter.ToInt32(hash, 0);
        }

     }
}
