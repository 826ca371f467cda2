/*
 * Provides the common base for catalogue objects, all of which live in one static registry keyed
 * by a generated GUID string. Each constructor call adds the new object to that registry. Parent
 * links hold the parent's ID string, so lookups by parent and recursive removal walk the registry
 * rather than the sub_objects list. Factory creates objects from a type name by reflection. Clone
 * builds on Factory to copy an object, its registered children and its enumerable properties onto
 * a fresh instance, and subclasses override Calculate to fill Position, Offset and Alignment.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase.Alignment;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase
{
    public abstract class Base : Property, IKbase
    {
        /// <summary>
        /// guid is both this object's ID and its key in objects. Changing the field directly,
        /// rather than through the ID setter, leaves the registry key stale.
        /// </summary>
        protected string guid;
        protected string name;
        protected string type;
        /// <summary>
        /// Holds the parent's ID, not its name. Null marks a top-level object, which is how Module
        /// finds joint definitions.
        /// </summary>
        protected string parent;

        private static Dictionary<string, IKbase> objects = new Dictionary<string, IKbase>();
        public static Dictionary<string, IKbase> Objects
        {
            get { return objects; }
        }

        /// <summary>
        /// Holds children added explicitly to this object. Find(parent), Remove() and Clone do not
        /// read it and use the registry's Parent links instead.
        /// </summary>
        protected ListSerializable<IKbase> sub_objects = new ListSerializable<IKbase>();

        /// <summary>
        /// Type.GetType searches only the calling assembly and the core library for a name without
        /// an assembly qualifier, and returns null on a miss. Sub-object names are passed as a
        /// third constructor argument only when at least one is given; with none, a (name, parent)
        /// constructor must exist. A created object that is not an IKbase also yields null.
        /// </summary>
        public static IKbase Factory(string type, string name, string parent, params string[] sub_objects)
        {
            Type obj = System.Type.GetType(type);
            if (obj != null)
            {
                if (sub_objects.Length != 0)
                {
                    return Activator.CreateInstance(obj, name, parent, sub_objects) as IKbase;
                }
                else
                {
                    return Activator.CreateInstance(obj, name, parent) as IKbase;
                }
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Scans the registry linearly and returns the first object whose name and parent both
        /// match, or null. When several objects match, only one of them is returned.
        /// </summary>
        public static IKbase Find(string name, string parent)
        {
            foreach (IKbase o in Objects.Values)
            {
                if (o.Name == name & o.Parent == parent)
                {
                    return o;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns a new array of every registered object whose Parent equals the given ID, or an
        /// empty array when there are none.
        /// </summary>
        public static IKbase[] Find(string parent)
        {
            List<IKbase> objects = new List<IKbase>();
            foreach (IKbase o in Objects.Values)
            {
                if (o.Parent == parent)
                {
                    objects.Add(o);
                }
            }
            return objects.ToArray();
        }

        public static void Remove(string id)
        {
            if (Objects.ContainsKey(id))
            {
                Objects.Remove(id);
            }
        }

        /// <summary>
        /// Removes each child, recursively, before removing this object, so the whole subtree
        /// leaves the registry.
        /// </summary>
        public void Remove()
        {
            IKbase[] sub_objects = Base.Find(this.guid);
            foreach (IKbase o in sub_objects)
            {
                o.Remove();
            }
            Base.Remove(this.guid);
        }

        protected double[] position = new double[] { 0, 0, 0 };
        protected double[] offset = new double[] { 0, 0, 0 };
        protected Alignment.Alignment alignment = new Alignment.Alignment() ;

        public Base(string name, string parent)
        {
            this.guid = Guid.NewGuid().ToString();
            Objects.Add(this.guid, this);
            this.name = name;
            this.parent = parent;
        }

        public void AddSubObject(IKbase k)
        {
            this.sub_objects.Add(k);
        }

        /// <summary>
        /// Clone passes Type, turned back into a full type name, to Factory without sub-object
        /// names, so the (name, parent) constructor runs and the clone registers itself under a new
        /// ID. Registry children are then cloned recursively under that ID, keeping their names,
        /// and attached with AddSubObject. Finally every property that EnumAllProp lists is read
        /// from this object and written to the clone.
        /// </summary>
        public IKbase Clone(string name, string parent)
        {
            // Example: if IKbase's namespace is N and this object is an N.Kmodule.Module, Type
            // yields "Kmodule.Module" and this line rebuilds "N.Kmodule.Module".
            string type = typeof(IKbase).Namespace + "." + this.Type;
            IKbase clone = Factory(type, name, parent);

            if (clone != null)
            {
                string id = clone.ID;

                IKbase[] sub_objects = Find(guid);
                foreach (IKbase default_sub_object in sub_objects)
                {
                    clone.AddSubObject(default_sub_object.Clone(default_sub_object.Name, id));
                }

                tResponse cmmResponse;

                List<tProperty> props_all = new List<tProperty>();
                // A property whose SetProp fails on the first pass is retried once after all the
                // others have been written. This gets a second try to a setter that failed only
                // because of the order of the writes, whereas any failed read throws at once.
                List<tProperty> props_failed = new List<tProperty>();
                cmmResponse = base.EnumAllProp(null, GetType().Name, props_all);
                if (cmmResponse.Code != RETURN_CODES.RC_OK)
                {
                    throw new Exception("error occurred while cloning part type " + this.Type + " with the name " + this.Name + " (" + cmmResponse.ErrorResponse.Text + ")");
                }
                if (props_all != null)
                {
                    foreach (tProperty prop in props_all)
                    {
                        object val = null;
                        cmmResponse = base.GetProp(null, prop.Name, ref val);
                        if (cmmResponse.Code == RETURN_CODES.RC_OK)
                        {
                            cmmResponse = clone.SetProp(null, prop.Name, val);
                            if (cmmResponse.Code != RETURN_CODES.RC_OK)
                            {
                                props_failed.Add(prop);
                            }
                        }
                        else
                        {
                            throw new Exception("error occurred while cloning part type " + this.Type + " with the name " + this.Name + " (" + cmmResponse.ErrorResponse.Text + ")");
                        }
                    }

                    string failProps = null;
                    foreach (tProperty prop in props_failed)
                    {
                        object val = null;
                        cmmResponse = base.GetProp(null, prop.Name, ref val);
                        if (cmmResponse.Code == RETURN_CODES.RC_OK)
                        {
                            cmmResponse = clone.SetProp(null, prop.Name, val);
                            if (cmmResponse.Code != RETURN_CODES.RC_OK)
                            {
                                failProps += prop.Name + "\r";
                            }
                        }
                        else
                        {
                            throw new Exception("error occurred while cloning part type " + this.Type + " with the name " + this.Name + " (" + cmmResponse.ErrorResponse.Text + ")");
                        }
                    }
                }
                else
                {
                    throw new Exception("error occurred while cloning part type " + this.Type + " with the name " + this.Name + " (" + cmmResponse.ErrorResponse.Text + ")");
                }
            }
            else
            {
                throw new Exception("error occurred while cloning part type " + this.Type + " with the name " + this.Name + " (could not create type " + type + " in factory)");
            }
            return clone;
        }

        /// <summary>
        /// The setter moves the registry entry: it drops the old key, assigns the new value and
        /// adds this object under that value. If another object already holds the new key, this
        /// object is left out of the registry.
        /// </summary>
        public string ID
        {
            get
            {
                return this.guid;
            }
            protected set
            {
                if (Objects.ContainsKey(this.guid))
                {
                    Objects.Remove(this.guid);
                }
                this.guid = value;
                if (!Objects.ContainsKey(this.guid))
                {
                    Objects.Add(this.guid, this);
                }
            }
        }

        public string Name
        {
            get
            {
                return this.name;
            }
            protected set
            {
                this.name = value;
            }
        }

        /// <summary>
        /// Recomputed on each read from the runtime type's full name with the IKbase namespace
        /// prefix removed. A value stored through the protected setter is therefore overwritten at
        /// the next read.
        /// </summary>
        public string Type
        {
            get
            {
                this.type = this.GetType().FullName;
                this.type = this.type.Replace(typeof(IKbase).Namespace + ".", "");
                return this.type;
            }
            protected set
            {
                this.type = value;
            }
        }

        public string Parent
        {
            get
            {
                return this.parent;
            }
            protected set
            {
                this.parent = value;
            }
        }

        public double[] Position
        {
            get
            {
                return this.position;
            }
            set
            {
                this.position = value;
            }
        }
        public double[] Offset
        {
            get
            {
                return this.offset;
            }
            set
            {
                this.offset = value;
            }
        }

        public Alignment.Alignment Alignment
        {
            get
            {
                return this.alignment;
            }
            set
            {
                this.alignment = value;
            }
        }

        /// <summary>
        /// Does nothing here. Module overrides it to derive Position, Offset and Alignment from its
        /// joint chain.
        /// </summary>
        public virtual void Calculate()
        {
            
        }
    }
}
