/*
 * Base tool assembled from named catalogue modules. The constructor looks up each name, clones the
 * module under this tool's ID and keeps the clones as sub-objects. Calculate chains every joint of
 * every module into a Math.Kinematics.Model and computes it. It then takes alignment and offset
 * from the last joint and position from the model. The implicit conversion to tTool turns the
 * module type string back into a CMM_PROBE_TYPE and copies whatever offset and alignment Calculate
 * last stored. Derived tool classes start from this conversion and add their own fields.
 */
using Vallerix.Cmm.Server.Devices.Interface;
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base
{
    public class Tool : Kbase.Base, IKtool
    {
        #region Conversion

        /// <summary>
        /// Converts Tool object to tool description for wpc calls
        /// </summary>
        /// <returns>tool description for wpc calls</returns>
        public static implicit operator tTool(Tool tool)
        {
            tTool t = new tTool();
            // Enum.Parse throws if moduletype is not a CMM_PROBE_TYPE name. The constructor sets
            // it to TACTILE_TOUCH.
            t.ModuleType = (CMM_PROBE_TYPE)System.Enum.Parse(typeof(CMM_PROBE_TYPE), tool.ModuleType);
            // Offset and each alignment vector are read as arrays of at least three values: index
            // 0 goes to I, 1 to J and 2 to K.
            t.Offset.I = tool.Offset[0];
            t.Offset.J = tool.Offset[1];
            t.Offset.K = tool.Offset[2];
            t.PrimaryDirection.I = tool.Alignment.Primary[0];
            t.PrimaryDirection.J = tool.Alignment.Primary[1];
            t.PrimaryDirection.K = tool.Alignment.Primary[2];
            t.SecondaryDirection.I = tool.Alignment.Secondary[0];
            t.SecondaryDirection.J = tool.Alignment.Secondary[1];
            t.SecondaryDirection.K = tool.Alignment.Secondary[2];
            t.TertiaryDirection.I = tool.Alignment.Tertiary[0];
            t.TertiaryDirection.J = tool.Alignment.Tertiary[1];
            t.TertiaryDirection.K = tool.Alignment.Tertiary[2];
            return t;
        }

        #endregion

        public Tool() : this(null, null)
        {

        }

        /// <summary>
        /// Both types are kept as enum names in strings. Derived classes overwrite tooltype, as
        /// Meas.Tool and Scan.Tool do with TOOL_TACTILE, while UnDef and No keep TOOL_UNKNOWN.
        /// </summary>
        protected string tooltype = System.Enum.GetName(typeof(ToolTypes), ToolTypes.TOOL_UNKNOWN);
        protected string moduletype = System.Enum.GetName(typeof(CMM_PROBE_TYPE), CMM_PROBE_TYPE.TACTILE_TOUCH);


        /// <summary>
        /// Tool type
        /// </summary>
        /// <param name="name"></param>
        /// <param name="parent"></param> 
        /// <param name="modules"></param>
        public Tool(string name, string parent, params string[] modules) :base(name, parent)
        {
            moduletype = System.Enum.GetName(typeof(CMM_PROBE_TYPE), CMM_PROBE_TYPE.TACTILE_TOUCH);
            // A null modules array gives a tool with no modules.
            if (modules != null)
            {
                foreach (string modname in modules)
                {
                    // Lookup is by name with a null parent. Each match is cloned with this tool's
                    // ID as parent, so the tool holds its own copy of the module.
                    IKbase tmp = Kbase.Base.Find(modname, null);
                    if (tmp != null)
                    {
                        Kmodule.Module m = tmp as Kmodule.Module;
                        if (m != null)
                        {
                            IKbase copy = m.Clone(modname, ID);
                            sub_objects.Add(copy);
                        }
                        else
                            throw new System.Exception("Tool " + Name + ": module with name " + modname +
                                " is not defined as a module, could not set property Modules");
                    }
                    else
                        throw new System.Exception("Tool " + Name + ": module with name " + modname +
                            " does not exist, could not set property Modules");
                }
            }
        }

        #region other calculation methods

        /// <summary>
        /// returns WPC compatible tool (tTool)
        /// </summary>
        /// <returns>WPC (WSM) tool</returns>
        public virtual tTool getWpcTool()
        {
            // Runs the implicit conversion above. Each derived class overrides this to use its own
            // conversion.
            return this;
        }

        #endregion

        #region properties

        /// <summary>
        /// Returns tools type stored as a string
        /// </summary>
        /// <returns>tools type as string</returns>
        public string ToolType
        {
            get { return tooltype; }
        }

        /// <summary>
        /// Returns modules type stored as a string
        /// </summary>
        /// <returns>modules type as string</returns>
        public string ModuleType
        {
            get { return moduletype; }
        }

        /// <summary>
        /// Gets ListSerializable of modules as IKmodule elements
        /// </summary>
        public ListSerializable<Kmodule.Module> Module
        {
            get
            {
                // A new list is built on each read, so adding to the returned list does not change
                // the tool. Sub-objects that are not modules appear as null entries.
                ListSerializable<Kmodule.Module> tmp = new ListSerializable<Kmodule.Module>();
                foreach (IKbase el in sub_objects)
                {
                    tmp.Add(el as Kmodule.Module);
                }
                return tmp;
            }
            protected set
            {
                // The setter copies the modules into a fresh IKbase list, replacing all previous
                // sub-objects. It then asks each module to UpdateJoints.
                ListSerializable<IKbase> tmp = new ListSerializable<IKbase>();
                foreach (IKbase el in value)
                {
                    tmp.Add(el);
                }
                sub_objects = tmp;
                foreach (IKbase el in sub_objects)
                {
                    Kmodule.Module m = el as Kmodule.Module;
                    if (m != null)
                        m.UpdateJoints();
                }
            }
        }

        /// <summary>
        /// Returns the first module that is a head, or null
        /// </summary>
        /// <returns>head module</returns>
        public Kmodule.Module getHead()
        {
            // Returns null when no module implements IKhead. When several do, the first in list
            // order wins.
            IKhead head = null;
            foreach (Kmodule.Module mod in Module)
            {
                head = mod as IKhead;
                if (head != null)
                    break;
            }
            return head as Kmodule.Module;
        }

        #endregion
        #region calculation

        /// <summary>
        /// compute the kinematic model from the given tool class
        /// </summary>
        /// <returns>kinematic model</returns>
        protected Math.Kinematics.Model Compute()
        {
            // Joints are added in module order and, within a module, in its Joint order, so the
            // chain runs from the first module's first joint to the last module's last joint.
            Math.Kinematics.Model tmp = new Math.Kinematics.Model();
            foreach (Kmodule.Module mod in Module)
            {
                foreach (Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint.Joint jnt in mod.Joint)
                {
                    tmp.Joints.Add(jnt.getJoint());
                }
            }
            tmp.Compute();
            return tmp;
        }

        /// <summary>
        /// Calculate offset and alignment and position
        /// </summary>
        public override void Calculate()
        {
            //create a tmp Math.Kinematics.model
            Math.Kinematics.Model tmp = Compute();

            //alignment
            if(tmp.Joints.Count > 0)
            {
                Math.Vector3 X = tmp.Joints[tmp.Joints.Count - 1].X;
                Math.Vector3 Y = tmp.Joints[tmp.Joints.Count - 1].Y;
                Math.Vector3 Z = tmp.Joints[tmp.Joints.Count - 1].Z;
                alignment.Primary = Z.ToArray();
                // Secondary is the negated Y axis here, whereas Kjoint.Joint.Calculate copies Y
                // unchanged.
                alignment.Secondary = (-Y).ToArray();
                alignment.Tertiary = X.ToArray();

                //offset
                Math.Vector3 O = tmp.Joints[tmp.Joints.Count - 1].Position;
                offset = O.ToArray();
            }

            //position
            position = tmp.Position.ToArray();

        }

        #endregion
    }
}
