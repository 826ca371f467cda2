/*
 * Defines the base Command type and two argument-bearing subclasses that turn a command's stored
 * arguments into a tagged text line, and fill those arguments back from parsed tokens. A Command
 * pairs a commandNameType with a Tag, and equality, hashing and disposal all go through that tag.
 * getCommandString reads the tag's string, then either prints a no-argument form itself or casts
 * this to the subclass matching commandName and calls that subclass's getCommandStringT, so the
 * runtime type and commandName must agree. Parsing runs the other way: the virtual CheckArguments
 * receives token arrays, and the overrides check the token layout, overwrite their fields and
 * return 0 on success.
 */
using System;
using System.Globalization;
using System.Xml.Serialization;

namespace Vallerix
{
    namespace Cmm
    {
        namespace Server
        {
            namespace Interface
            {
                /// <summary>
                /// XmlInclude registers these subclasses with XmlSerializer, so an object of one of
                /// them can be written and read back through a Command-typed member. Serializable
                /// marks the type for the runtime's formatter-based serialization.
                /// </summary>
                [Serializable]
                [XmlInclude(typeof(EnumAllPropCommand))]
                [XmlInclude(typeof(GoToCommand))]
                [XmlInclude(typeof(ControllerSendCommand))]
                [XmlInclude(typeof(ControllerSendQueryCommand))]
                [XmlInclude(typeof(ControllerSendAssignmentCommand))]
                public class Command : IDisposable
                {
                    #region Static stuff
                    /// <summary>
                    /// Equality is by value: two commands match when their tags compare equal under
                    /// Tag's == and their command names are the same, so a new object with the same
                    /// tag and name equals a stored one. ReferenceEquals first handles the
                    /// both-null and same-instance cases, and the casts to object in the next check
                    /// keep it from recursing into this operator.
                    /// </summary>
                    static public bool operator ==(Command a, Command b)
                    {
                        // If both are null, or both are same instance, return true.
                        if (System.Object.ReferenceEquals(a, b))
                        {
                            return true;
                        }
                        // If one is null, but not both, return false.
                        if (((object)a == null) || ((object)b == null))
                        {
                            return false;
                        }
                        return (a.getTag() == b.getTag() && a.getCommandName() == b.getCommandName());
                    }
                    /// <summary>
                    /// Defined as the negation of ==, so the two operators can never disagree.
                    /// </summary>
                    static public bool operator !=(Command a, Command b)
                    {
                        return !(a == b);
                    }
                    /// <summary>
                    /// Applies the same rule as ==, reached for any object; any argument that is
                    /// not a Command returns false, whatever fields it has.
                    /// </summary>
                    public override bool Equals(object obj)
                    {
                        // If parameter is null return false.
                        if (obj == null)
                        {
                            return false;
                        }
                        // If parameter cannot be cast to Command return false.
                        Command p = obj as Command;
                        if ((object)p == null)
                        {
                            return false;
                        }
                        // Return true if the fields match:
                        return (this.getTag() == p.getTag() && this.getCommandName() == p.getCommandName());
                    }
                    /// <summary>
                    /// Typed overload that skips the cast and gives the same answer as
                    /// Equals(object) for any Command argument.
                    /// </summary>
                    public bool Equals(Command b)
                    {
                        // If parameter is null return false:
                        if ((object)b == null)
                        {
                            return false;
                        }
                        // Return true if the fields match:
                        return (this.getTag() == (b).getTag() && this.getCommandName() == (b).getCommandName());
                    }
                    /// <summary>
                    /// Only the tag feeds the hash, so commands that differ only in name share a
                    /// bucket. tag must be non-null here, because GetHashCode is called on it
                    /// directly.
                    /// </summary>
                    public override int GetHashCode()
                    {
                        return this.tag.GetHashCode();
                    }
                    #endregion
                    /// <summary>
                    /// Coordinate systems that a command may name.
                    /// </summary>
                    public enum coordSysType
                    {
                        /// <summary>
                        /// getKeyString returns these member names unchanged, for example
                        /// cdStageCsy, so renaming a member changes the text sent.
                        /// </summary>
                        cdMachineCsy, cdStageCsy, cdWorkpieceCsy, cdSheetCsy, cdBasisCsy,
                        cdWorkpieceCsyTmp, cdSheetCsyTmp, cdBasisCsyTmp
                    }
                    public const int TAGSTRINGSIZE = 6;
                    public const int IPPSIZE = 65536;
                    /// <summary>
                    /// commandName drives both text output in getCommandString and the decision in
                    /// getCommandCanBeQueued; the CommandName property, setCommandName and the
                    /// constructors all write this one field.
                    /// </summary>
                    private commandNameType commandName;
                    /// <summary>
                    /// The property and the get/set methods share the same field, so a change made
                    /// through either path affects equality and text output.
                    /// </summary>
                    public commandNameType CommandName
                    {
                        get { return commandName; }
                        set { commandName = value; }
                    }
                    /// <summary>
                    /// Starts as a default Tag, so a Command built with the parameterless
                    /// constructor still has a tag to compare, hash and dispose; the other
                    /// constructors replace it.
                    /// </summary>
                    protected Tag tag = new Tag();
                    public Tag Tag
                    {
                        get { return tag; }
                        set { tag = value; }
                    }
                    /// <summary>
                    /// Leaves commandName at the enum's default value and keeps the default Tag;
                    /// XmlSerializer needs a public parameterless constructor like this one to
                    /// rebuild the type.
                    /// </summary>
                    public Command()
                    {
                    }
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
                    public Command(int inTagNumber, commandNameType inCommandName)
                    {
                        commandName = inCommandName;
                        tag = new Tag(inTagNumber, inCommandName);
                    }
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
                    public Command(int inTagNumber, tagIdType inTagType, commandNameType inCommandName)
                    {
                        commandName = inCommandName;
                        tag = new Tag(inTagNumber, inTagType);
                    }
                    ~Command()
                    {
                        tag = null;
                    }
                    /// <summary>
                    /// Base hook for argument checking, which accepts any tokens and returns 0. The
                    /// overrides read argTypes as the kind of each token and argDoubles by the same
                    /// index, so a double at token position 4 comes from argDoubles[4]. They return
                    /// 0 after storing the values, or a nonzero code when the count or the layout
                    /// is wrong.
                    /// </summary>
                    public virtual int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
                    {
                        return (0);
                    }
                    /// <summary>
                    /// Checks that tokens start through end form a parenthesised list whose items
                    /// alternate with commas. start must be an open parenthesis and end a close
                    /// parenthesis; inside, each index with the same parity as start must be a
                    /// comma and each other index must be something else. For start 2 and end 8,
                    /// indices 3, 5 and 7 hold values and 4 and 6 hold commas, matching ( v , v , v
                    /// ). When end equals start + 1 the loop never runs, so an empty pair of
                    /// parentheses passes.
                    /// </summary>
                    public bool CheckSimplePattern(argItemType[] argTypes, int start, int end, bool isLast)
                    {
                        // An argTypes array shorter than end + 1 throws IndexOutOfRangeException,
                        // because no bounds check is made first.
                        if (argTypes[start] != argItemType.ARGPARENOPN || argTypes[end] != argItemType.ARGPARENCLS)
                        {
                            return false;
                        }
                        // When isLast is set, the token right after the close parenthesis must be
                        // a comma, so end + 1 must also be inside argTypes, or the indexer throws.
                        if (isLast && argTypes[end + 1] != argItemType.ARGCOMMA)
                        {
                            return false;
                        }
                        // Parity test: the slot right after start and every second slot after it
                        // are values, and the comma slots fall between them. Two commas in a row
                        // fail, because one of them lands on a value slot.
                        for (int i = start + 1; i < end; i++)
                        {
                            if ((i % 2) == (start % 2))
                            {
                                if (argTypes[i] != argItemType.ARGCOMMA)
                                {
                                    return false;
                                }
                            }
                            else
                            {
                                // Any kind other than a comma passes as a value here, a
                                // parenthesis included.
                                if (argTypes[i] == argItemType.ARGCOMMA)
                                {
                                    return false;
                                }
                            }
                        }
                        return true;
                    }
                    /// <summary>
                    /// Stricter twin of the overload above, with the same bracket, isLast and
                    /// parity checks, except that each value slot must be exactly valType. A list
                    /// meant for doubles therefore rejects any other kind of token.
                    /// </summary>
                    public bool CheckSimplePattern(argItemType[] argTypes, int start, int end, bool isLast, argItemType valType)
                    {
                        if (argTypes[start] != argItemType.ARGPARENOPN || argTypes[end] != argItemType.ARGPARENCLS)
                        {
                            return false;
                        }
                        if (isLast && argTypes[end + 1] != argItemType.ARGCOMMA)
                        {
                            return false;
                        }
                        for (int i = start + 1; i < end; i++)
                        {
                            if ((i % 2) == (start % 2))
                            {
                                if (argTypes[i] != argItemType.ARGCOMMA)
                                {
                                    return false;
                                }
                            }
                            else
                            {
                                if (argTypes[i] != valType)
                                {
                                    return false;
                                }
                            }
                        }
                        return true;
                    }
                    /// <summary>
                    /// Changes only commandName; the tag built in the constructor stays as it was.
                    /// </summary>
                    public void setCommandName(commandNameType inCommandName)
                    {
                        this.commandName = inCommandName;
                    }
                    public commandNameType getCommandName()
                    {
                        return commandName;
                    }
                    /// <summary>
                    /// Returns the Tag object held in the field, so a change made through it shows
                    /// up in this command's equality and text.
                    /// </summary>
                    public Tag getTag()
                    {
                        return tag;
                    }
                    /// <summary>
                    /// Enum.GetName returns the member's declared name, for example Home for
                    /// commandNameType.Home, and null for a value the enum does not define;
                    /// getCommandString prints this name for commands that take no arguments.
                    /// </summary>
                    public static string getCommandNameString(commandNameType commandName)
                    {
                        return (Enum.GetName(typeof(commandNameType), commandName));
                    }
                    public string getCommandNameString()
                    {
                        return (getCommandNameString(commandName));
                    }
                    /// <summary>
                    /// Key names for output come straight from the enum member names, so renaming a
                    /// member changes the text this produces.
                    /// </summary>
                    public static string getKeyString(otherKeyType key)
                    {
                        return Enum.GetName(typeof(otherKeyType), key);
                    }
                    public static string getKeyString(coordSysType key)
                    {
                        return Enum.GetName(typeof(coordSysType), key);
                    }
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
                    public string getCommandString()
                    {
                        string result = null;
                        // Fetched once and handed to the subclass, so the tag is formatted the
                        // same way for every command name.
                        string tagString = tag.getTagString();

                        if (tagString != null)
                        {
                            // The switch ties each name to one concrete type. A name with its own
                            // case is cast to its subclass, so an object of a different runtime
                            // type, such as a plain Command given the name AlignPart, throws
                            // InvalidCastException instead of returning text.
                            switch (commandName)
                            {
                                // These names carry no arguments, so the line is just the tag
                                // string, a space, the name and empty parentheses: with tag string
                                // T and name Home the result is T Home().
                                case commandNameType.AbortE:
                                case commandNameType.ClearAllErrors:
                                case commandNameType.DisableUser:
                                case commandNameType.EnableUser:
                                case commandNameType.EndSession:
                                case commandNameType.EnumTools:
                                case commandNameType.GetCoordSystem:
                                case commandNameType.GetDMEVersion:
                                case commandNameType.GetErrStatusE:
                                case commandNameType.GetMachineClass:
                                case commandNameType.GetXtdErrStatus:
                                case commandNameType.Home:
                                case commandNameType.IsHomed:
                                case commandNameType.IsUserEnabled:
                                case commandNameType.ReQualify:
                                case commandNameType.StartSession:
                                case commandNameType.StopAllDaemons:
                                case commandNameType.EnumJoints:
                                case commandNameType.EnumModules:
                                case commandNameType.CalculateJoint:
                                case commandNameType.CalculateModule:
                                case commandNameType.CalculateTool:
                                    {
                                        var nfi = NumberFormatInfo.InvariantInfo;
                                        result = string.Format(nfi, "{0} {1}()", tagString, getCommandNameString());
                                        break;
                                    }
                                case commandNameType.AlignPart:
                                    {
                                        // The cast through Object compiles for any target class;
                                        // the subclass then writes the whole line, tag included,
                                        // from its own fields.
                                        result = ((AlignPartCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.AlignTool:
                                    {
                                        result = ((AlignToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.CenterPart:
                                    {
                                        result = ((CenterPartCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ChangeTool:
                                    {
                                        result = ((ChangeToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.EnumAllProp:
                                    {
										result = ((EnumAllPropCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.EnumProp:
                                    {
										result = ((EnumPropCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.FindTool:
                                    {
                                        result = ((FindToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.Get:
                                    {
                                        result = ((GetCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.GetChangeToolAction:
                                    {
                                        result = ((GetChangeToolActionCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.GetCsyTransformation:
                                    {
                                        result = ((GetCsyTransformationCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.GetErrorInfo:
                                    {
                                        result = ((GetErrorInfoCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.GetProp:
                                    {
										result = ((GetPropCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.GetPropE:
                                    {
                                        result = ((GetPropECommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.GoTo:
                                    {
                                        // GoTo text comes from GoToCommand, the same type that
                                        // getCommandCanBeQueued inspects for tool axes.
                                        result = ((GoToCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.LockAxis:
                                    {
                                        result = ((LockAxisCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.OnMoveReportE:
                                    {
                                        result = ((OnMoveReportECommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.OnPtMeasReport:
                                    {
                                        result = ((OnPtMeasReportCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.OnScanReport:
                                    {
                                        result = ((OnScanReportCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.PtMeas:
                                    {
                                        result = ((PtMeasCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanInCylEndIsPlane:
                                    {
                                        result = ((ScanInCylEndIsPlaneCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanInCylEndIsSphere:
                                    {
                                        result = ((ScanInCylEndIsSphereCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanInPlaneEndIsCyl:
                                    {
                                        result = ((ScanInPlaneEndIsCylCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanInPlaneEndIsPlane:
                                    {
                                        result = ((ScanInPlaneEndIsPlaneCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanInPlaneEndIsSphere:
                                    {
                                        result = ((ScanInPlaneEndIsSphereCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanOnCircle:
                                    {
                                        result = ((ScanOnCircleCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanOnCircleHint:
                                    {
                                        result = ((ScanOnCircleHintCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanOnLine:
                                    {
                                        result = ((ScanOnLineCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanOnLineHint:
                                    {
                                        result = ((ScanOnLineHintCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ScanUnknownHint:
                                    {
                                        result = ((ScanUnknownHintCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.SetCoordSystem:
                                    {
                                        result = ((SetCoordSystemCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.SetCsyTransformation:
                                    {
                                        result = ((SetCsyTransformationCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.SetProp:
                                    {
										result = ((SetPropCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.SetTool:
                                    {
                                        result = ((SetToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.StopDaemon:
                                    {
                                        result = ((StopDaemonCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.TiltCenterPart:
                                    {
                                        result = ((TiltCenterPartCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.TiltPart:
                                    {
                                        result = ((TiltPartCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.SelectJoint:
                                    {
                                        result = ((SelectJointCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.CreateJoint:
                                    {
                                        result = ((CreateJointCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.DeleteJoint: 
                                    {
                                        result = ((DeleteJointCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.SelectModule:
                                    {
                                        result = ((SelectModuleCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.CreateModule:
                                    {
                                        result = ((CreateModuleCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.DeleteModule:
                                    {
                                        result = ((DeleteModuleCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.SelectTool:
                                    {
                                        result = ((SelectToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.CreateTool:
                                    {
                                        result = ((CreateToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.DeleteTool:
                                    {
                                        result = ((DeleteToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.GetTool:
                                    {
                                        result = ((GetToolCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                // The three controller commands each have their own subclass, and
                                // all three are registered with XmlInclude on this class.
                                case commandNameType.ControllerSend:
                                    {
                                        result = ((ControllerSendCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ControllerSendQuery: 
                                    {
                                        result = ((ControllerSendQueryCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }
                                case commandNameType.ControllerSendAssignment:
                                    {
                                        result = ((ControllerSendAssignmentCommand)(Object)this).getCommandStringT(tagString);
                                        break;
                                    }

                                // Names without a case, and enum values that are not defined,
                                // leave result null.
                                default:
                                    {
                                        result = null;
                                        break;
                                    }
                            }
                        }
                        return result;
                    }
                    /// <summary>
                    /// Builds a comma-separated list of query items for the flags that are set,
                    /// always in the order R, X, Y, Z, Tool.A, Tool.B, Tool.C, and then closes it
                    /// with a parenthesis. The caller supplies the text up to and including the
                    /// opening parenthesis.
                    /// </summary>
                    protected string printLikeGet(bool R, bool X, bool Y, bool Z, bool A, bool B, bool C)
                    {
                        // result starts as null, so the first item gets no leading separator, and
                        // each later item sees a non-null result and adds a comma and a space
                        // first. With only X and Z set, the output is X(), Z()).
                        string result = null;
                        if (R)
                        {
                            if (result != null)
                            {
                                result += ", ";
                            }
                            // Formatting a literal with no placeholders returns it unchanged, so
                            // the invariant culture has no effect on these items.
                            result += string.Format(NumberFormatInfo.InvariantInfo, "R()");
                        }
                        if (X)
                        {
                            if (result != null)
                            {
                                result += ", ";
                            }
                            result += string.Format(NumberFormatInfo.InvariantInfo, "X()");
                        }
                        if (Y)
                        {
                            if (result != null)
                            {
                                result += ", ";
                            }
                            result += string.Format(NumberFormatInfo.InvariantInfo, "Y()");
                        }
                        if (Z)
                        {
                            if (result != null)
                            {
                                result += ", ";
                            }
                            result += string.Format(NumberFormatInfo.InvariantInfo, "Z()");
                        }
                        if (A)
                        {
                            if (result != null)
                            {
                                result += ", ";
                            }
                            result += string.Format(NumberFormatInfo.InvariantInfo, "Tool.A()");
                        }
                        if (B)
                        {
                            if (result != null)
                            {
                                result += ", ";
                            }
                            result += string.Format(NumberFormatInfo.InvariantInfo, "Tool.B()");
                        }
                        if (C)
                        {
                            if (result != null)
                            {
                                result += ", ";
                            }
                            result += string.Format(NumberFormatInfo.InvariantInfo, "Tool.C()");
                        }
                        // Concatenating onto null gives the plain string, so with every flag false
                        // the method returns just ).
                        result += ")";
                        return result;
                    }
                    /// <summary>
                    /// Returns true only for PtMeas, for DataAcquire, and for a GoTo without tool
                    /// axes; every other name gives false.
                    /// </summary>
                    public bool getCommandCanBeQueued()
                    {
                        switch (commandName)
                        {
                            case commandNameType.GoTo:
                                {
                                    // A GoTo name on an object that is not a GoToCommand gives
                                    // false rather than throwing, because as returns null instead
                                    // of failing the cast.
                                    GoToCommand gotoCmd = this as GoToCommand;
                                    if (gotoCmd == null)
                                    {
                                        return false;
                                    }
                                    // Any of the tool axes A, B or C in the move makes the result
                                    // false; a GoTo that sets none of the three returns true.
                                    if (gotoCmd.getHasToolA() || gotoCmd.getHasToolB() || gotoCmd.getHasToolC())
                                    {
                                        return false;
                                    }
                                    return true;
                                }
                            case commandNameType.PtMeas:
                                {
                                    return true;
                                }
                            case commandNameType.DataAcquire:
                                {
                                    return true;
                                }
                            default:
                                {
                                    return false;
                                }
                        }
                    }
                    /// <summary>
                    /// Disposes the owned tag if there is one; the field is not cleared, so calling
                    /// Dispose twice calls tag.Dispose twice.
                    /// </summary>
                    public void Dispose()
                    {
                        if (tag != null)
                        {
                            tag.Dispose();
                        }
                    }
                }

                /// <summary>
                /// Holds the arguments of an AlignPart command: one part vector and one machine
                /// vector with an alpha value or, when has2 is set, a second pair of vectors plus a
                /// beta value. Its fields are filled by the constructor, the setters or
                /// CheckArguments, and getCommandStringT prints them back in the same order that
                /// CheckArguments reads them.
                /// </summary>
                public class AlignPartCommand : Command
                {
                    private double alpha;
                    private double beta;
                    /// <summary>
                    /// has2 picks between the one-pair and two-pair forms; when it is false,
                    /// partVector2, machineVector2 and beta are not printed, and a 13-token parse
                    /// resets them to zero.
                    /// </summary>
                    private bool has2;
                    /// <summary>
                    /// All four vectors start as default TargetVector objects, so setters and
                    /// getters work before any values arrive; CheckArguments replaces these objects
                    /// instead of updating them.
                    /// </summary>
                    private TargetVector machineVector1 = new TargetVector();
                    private TargetVector machineVector2 = new TargetVector();
                    private TargetVector partVector1 = new TargetVector();
                    private TargetVector partVector2 = new TargetVector();
                    /// <summary>
                    /// Leaves every value at its default, with has2 false, until setters or
                    /// CheckArguments supply them.
                    /// </summary>
                    public AlignPartCommand(int tgNum)
                        : base(tgNum, tagIdType.CommandTag, commandNameType.AlignPart)
                    {
                    }
                    /// <summary>
                    /// Parameters arrive grouped by vector, part before machine, and the body
                    /// stores each triple in i, j, k order. inHas2 is stored as given, so passing
                    /// false keeps the second pair and beta out of the text even though they are
                    /// stored.
                    /// </summary>
                    public AlignPartCommand(int tgNum,
                                            bool inHas2,
                                            double inPv1i,
                                            double inPv1j,
                                            double inPv1k,
                                            double inMv1i,
                                            double inMv1j,
                                            double inMv1k,
                                            double inPv2i,
                                            double inPv2j,
                                            double inPv2k,
                                            double inMv2i,
                                            double inMv2j,
                                            double inMv2k,
                                            double inAlpha,
                                            double inBeta)
                        : base(tgNum, tagIdType.CommandTag, commandNameType.AlignPart)
                    {
                        has2 = inHas2;
                        partVector1.setValues(inPv1i, inPv1j, inPv1k);
                        machineVector1.setValues(inMv1i, inMv1j, inMv1k);
                        partVector2.setValues(inPv2i, inPv2j, inPv2k);
                        machineVector2.setValues(inMv2i, inMv2j, inMv2k);
                        // alpha and beta are both stored even in the one-pair form; only
                        // getCommandStringT leaves beta out in that case.
                        alpha = inAlpha;
                        beta = inBeta;
                    }
                    ~AlignPartCommand()
                    {
                    }
                    /// <summary>
                    /// Returns the value just stored, as do setAlpha and setBeta, so a caller can
                    /// set and test in one expression.
                    /// </summary>
                    public bool setHas2(bool inHas2)
                    {
                        has2 = inHas2;
                        return has2;
                    }
                    /// <summary>
                    /// The vector setters update the existing TargetVector in place through
                    /// setValues, unlike CheckArguments, which swaps in new objects.
                    /// </summary>
                    public void setPartVector1(double inI, double inJ, double inK)
                    {
                        partVector1.setValues(inI, inJ, inK);
                    }
                    public void setMachineVector1(double inI, double inJ, double inK)
                    {
                        machineVector1.setValues(inI, inJ, inK);
                    }
                    public void setPartVector2(double inI, double inJ, double inK)
                    {
                        partVector2.setValues(inI, inJ, inK);
                    }
                    public void setMachineVector2(double inI, double inJ, double inK)
                    {
                        machineVector2.setValues(inI, inJ, inK);
                    }
                    public double setAlpha(double inAlpha)
                    {
                        alpha = inAlpha;
                        return alpha;
                    }
                    public double setBeta(double inBeta)
                    {
                        beta = inBeta;
                        return beta;
                    }
                    public bool getHas2()
                    {
                        return has2;
                    }
                    /// <summary>
                    /// The component getters read one value at a time from the stored vectors; part
                    /// vector 1 is read through getI, getJ and getK.
                    /// </summary>
                    public double getPartVector1i()
                    {
                        return partVector1.getI();
                    }
                    public double getPartVector1j()
                    {
                        return partVector1.getJ();
                    }
                    public double getPartVector1k()
                    {
                        return partVector1.getK();
                    }
                    public double getMachineVector1i()
                    {
                        return machineVector1.getI();
                    }
                    public double getMachineVector1j()
                    {
                        return machineVector1.getJ();
                    }
                    public double getMachineVector1k()
                    {
                        return machineVector1.getK();
                    }
                    public double getPartVector2i()
                    {
                        return partVector2.getI();
                    }
                    public double getPartVector2j()
                    {
                        return partVector2.getJ();
                    }
                    public double getPartVector2k()
                    {
                        return partVector2.getK();
                    }
                    public double getMachineVector2i()
                    {
                        return machineVector2.getI();
                    }
                    public double getMachineVector2j()
                    {
                        return machineVector2.getJ();
                    }
                    public double getMachineVector2k()
                    {
                        return machineVector2.getK();
                    }
                    public double getAlpha()
                    {
                        return alpha;
                    }
                    public double getBeta()
                    {
                        return beta;
                    }
                    /// <summary>
                    /// Prints the command line from the stored fields. Both vector strings of the
                    /// first pair must be non-null, and with has2 so must those of the second pair;
                    /// any null vector string makes the whole result null. With has2 false, vector
                    /// strings P and M, tag T and alpha 0.5, the output is T
                    /// AlignPart(P,M,0.500000).
                    /// </summary>
                    public string getCommandStringT(string tagString)
                    {
                        string result = null;
                        string vectorStr = partVector1.getVectorString();
                        string machineStr = machineVector1.getVectorString();
                        if (vectorStr != null && machineStr != null)
                        {
                            // Appending to a null string yields just the formatted text, so this
                            // first += acts as an assignment; the line is left open with a
                            // trailing comma for the rest.
                            result += string.Format(NumberFormatInfo.InvariantInfo, "{0} AlignPart({1},{2},", tagString, vectorStr, machineStr);
                            if (has2)
                            {
                                vectorStr = partVector2.getVectorString();
                                machineStr = machineVector2.getVectorString();
                                if (vectorStr != null && machineStr != null)
                                {
                                    // The two-pair form appends the second part and machine
                                    // vectors, then alpha and beta with six decimals each: alpha 1
                                    // and beta 2 add P2,M2,1.000000,2.000000) after the first
                                    // part.
                                    result += string.Format(NumberFormatInfo.InvariantInfo, "{0},{1},{2:f6},{3:f6})", vectorStr, machineStr, alpha, beta);
                                }
								else
								{
									// A second pair without a string discards the partial text, so
									// no half-built line is returned.
									result = null;
								}
                            }
                            else
                            {
                                // The one-pair form closes the line with alpha alone at six
                                // decimals: alpha -0.25 gives -0.250000).
                                result += string.Format(NumberFormatInfo.InvariantInfo, "{0:f6})", alpha);
                            }
                        }
						else
						{
							result = null;
						}
                        return result;
                    }
                    /// <summary>
                    /// Accepts 13 or 27 tokens of doubles alternating with commas, which carry 7
                    /// doubles and 14 doubles respectively. Any other count returns 44, and a token
                    /// of the wrong kind in either layout returns 14; in both failure cases the
                    /// fields stay unchanged, because all assignments come after the checks.
                    /// </summary>
                    public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
                    {
                        switch (argCount)
                        {
                            case 13:
                            case 27:
                                {
                                    // Even positions 0 to 12 must be doubles and odd positions 1
                                    // to 11 commas; both layouts share this prefix.
                                    if (argTypes[0] != argItemType.ARGDOUBLE || argTypes[ 1] != argItemType.ARGCOMMA ||
                                        argTypes[ 2] != argItemType.ARGDOUBLE || argTypes[ 3] != argItemType.ARGCOMMA ||
                                        argTypes[ 4] != argItemType.ARGDOUBLE || argTypes[ 5] != argItemType.ARGCOMMA ||
                                        argTypes[ 6] != argItemType.ARGDOUBLE || argTypes[ 7] != argItemType.ARGCOMMA ||
                                        argTypes[ 8] != argItemType.ARGDOUBLE || argTypes[ 9] != argItemType.ARGCOMMA ||
                                        argTypes[10] != argItemType.ARGDOUBLE || argTypes[11] != argItemType.ARGCOMMA ||
                                        argTypes[12] != argItemType.ARGDOUBLE)
                                    {
                                        return 14;
                                    }
                                    if (argCount == 27)
                                    {
                                        // The long layout continues the same alternation, with a
                                        // comma at 13 and then doubles at the even positions 14 to
                                        // 26 with commas between them.
                                        if (argTypes[13] != argItemType.ARGCOMMA ||
                                            argTypes[14] != argItemType.ARGDOUBLE || argTypes[15] != argItemType.ARGCOMMA ||
                                            argTypes[16] != argItemType.ARGDOUBLE || argTypes[17] != argItemType.ARGCOMMA ||
                                            argTypes[18] != argItemType.ARGDOUBLE || argTypes[19] != argItemType.ARGCOMMA ||
                                            argTypes[20] != argItemType.ARGDOUBLE || argTypes[21] != argItemType.ARGCOMMA ||
                                            argTypes[22] != argItemType.ARGDOUBLE || argTypes[23] != argItemType.ARGCOMMA ||
                                            argTypes[24] != argItemType.ARGDOUBLE || argTypes[25] != argItemType.ARGCOMMA ||
                                            argTypes[26] != argItemType.ARGDOUBLE)
                                        {
                                            return 14;
                                        }
                                    }
                                    // Short layout: part vector at 0, 2, 4, machine vector at 6,
                                    // 8, 10 and alpha at 12. The second pair and beta are reset to
                                    // zero and has2 is cleared, so a reused object drops any
                                    // earlier second pair. The doubles 1, 0, 0, 0, 0, 1 and 0.5
                                    // give part (1,0,0), machine (0,0,1) and alpha 0.5.
                                    if (argCount == 13)
                                    {
                                        this.partVector1 = new TargetVector(argDoubles[0], argDoubles[2], argDoubles[4]);
                                        this.partVector2 = new TargetVector(0.0, 0.0, 0.0);
                                        this.machineVector1 = new TargetVector(argDoubles[6], argDoubles[8], argDoubles[10]);
                                        this.machineVector2 = new TargetVector(0.0, 0.0, 0.0);
                                        this.alpha = argDoubles[12];
                                        this.beta = 0.0;
                                        this.has2 = false;
                                    }
                                    else
                                    {
                                        // Long layout: first part vector at 0, 2, 4, first machine
                                        // vector at 6, 8, 10, second part vector at 12, 14, 16,
                                        // second machine vector at 18, 20, 22, alpha at 24 and
                                        // beta at 26.
                                        this.partVector1 = new TargetVector(argDoubles[0], argDoubles[2], argDoubles[4]);
                                        this.partVector2 = new TargetVector(argDoubles[12], argDoubles[14], argDoubles[16]);
                                        this.machineVector1 = new TargetVector(argDoubles[6], argDoubles[8], argDoubles[10]);
                                        this.machineVector2 = new TargetVector(argDoubles[18], argDoubles[20], argDoubles[22]);
                                        this.alpha = argDoubles[24];
                                        this.beta = argDoubles[26];
                                        this.has2 = true;
                                    }
                                    return 0;
                                }
                            default:
                                {
                                    return 44;
                                }
                        }
                    }
                }
                /// <summary>
                /// Holds the arguments of an AlignTool command: one vector with alpha or, when has2
                /// is set, two vectors with alpha and beta. getCommandStringT prints them, and
                /// CheckArguments reads them from tokens in the same order.
                /// </summary>
                public class AlignToolCommand : Command
                {
                    /// <summary>
                    /// has2 selects the one-vector or two-vector form in both printing and parsing.
                    /// </summary>
                    private bool has2;
                    private double alpha;
                    private double beta;
                    private double gamma;
                    private TargetVector vector1 = new TargetVector();
                    private TargetVector vector2 = new TargetVector();
                    public AlignToolCommand(int tgNum)
                        : base(tgNum, tagIdType.CommandTag, commandNameType.AlignTool)
                    {
                    }
                    /// <summary>
                    /// Stores the first triple as vector1 and the second as vector2 whatever inHas2
                    /// says; only the text output skips vector2 and beta when inHas2 is false.
                    /// </summary>
                    public AlignToolCommand(int tgNum,
                                            bool inHas2,
                                            double i1,
                                            double j1,
                                            double k1,
                                            double i2,
                                            double j2,
                                            double k2,
                                            double inAlpha,
                                            double inBeta)
                        : base(tgNum, tagIdType.CommandTag, commandNameType.AlignTool)
                    {
                        has2 = inHas2;
                        vector1.setValues(i1, j1, k1);
                        vector2.setValues(i2, j2, k2);
                        alpha = inAlpha;
                        beta = inBeta;
                    }
                    ~AlignToolCommand()
                    {
                    }
                    public void setHas2(bool inHas2)
                    {
                        has2 = inHas2;
                    }
                    /// <summary>
                    /// The vector setters write into the existing TargetVector objects in place,
                    /// whereas CheckArguments replaces them with new ones.
                    /// </summary>
                    public void setVector1(double i, double j, double k)
                    {
                        vector1.setValues(i, j, k);
                    }
                    public void setVector2(double i, double j, double k)
                    {
                        vector2.setValues(i, j, k);
                    }
                    public void setAlpha(double inAlpha)
                    {
                        alpha = inAlpha;
                    }
                    public void setBeta(double inBeta)
                    {
                        beta = inBeta;
                    }
                    public void setGamma(double inGamma)
                    {
                        gamma = inGamma;
                    }
                    public bool getHas2()
                    {
                        return has2;
                    }
                    public double getVector1i()
                    {
                        return vector1.getI();
                    }
                    public double getVector1j()
                    {
                        return vector1.getJ();
                    }
                    public double getVector1k()
                    {
                        return vector1.getK();
                    }
                    public double getVector2i()
                    {
                        return vector2.getI();
                    }
                    public double getVector2j()
                    {
                        return vector2.getJ();
                    }
                    public double getVector2k()
                    {
                        return vector2.getK();
                    }
                    public double getAlpha()
                    {
                        return alpha;
                    }
                    public double getBeta()
                    {
                        return beta;
                    }
                    public double getGamma()
                    {
                        return gamma;
                    }
                    /// <summary>
                    /// Needs a non-null string from vector1, and also from vector2 when has2 is
                    /// set; otherwise the result is null. With tag T, vector string V and alpha
                    /// 1.25, the one-vector form gives T AlignTool(V,1.250000), and the two-vector
                    /// form with V2 and beta 0 gives T AlignTool(V,V2,1.250000,0.000000).
                    /// </summary>
                    public string getCommandStringT(string tagString)
                    {
                        string result = null;
                        string vectorStr = vector1.getVectorString();
                        if (vectorStr != null)
                        {
                            // Unlike in AlignPart, the first segment is assigned rather than
                            // appended, and it ends with a trailing comma for the rest of the
                            // line.
                            result = string.Format(NumberFormatInfo.InvariantInfo, "{0} AlignTool({1},", tagString, vectorStr);
                            if (has2)
                            {
                                vectorStr = vector2.getVectorString();
                                if (vectorStr != null)
                                {
                                    result += string.Format(NumberFormatInfo.InvariantInfo, "{0},{1:f6},{2:f6})", vectorStr, alpha, beta);
                                }
								else
								{
									// Drops the partial line when the second vector yields no
									// string.
									result = null;
								}
                            }
                            else
                            {
                                result += string.Format(NumberFormatInfo.InvariantInfo, "{0:f6})", alpha);
                            }
                        }
						else
						{
							result = null;
						}
                        return result;
                    }
                    /// <summary>
                    /// Accepts 7 tokens holding 4 doubles, or 15 tokens holding 8 doubles, with
                    /// doubles alternating with commas. Any other count returns 42 and a wrong
                    /// token kind returns 14, and the fields stay unchanged on either failure.
                    /// </summary>
                    public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
                    {
                        switch (argCount)
                        {
                            case 7:
                            case 15:
                                {
                                    // Positions 0 to 6 form the shared prefix, with doubles at
                                    // even indices and commas at odd ones.
                                    if (argTypes[0] != argItemType.ARGDOUBLE || argTypes[ 1] != argItemType.ARGCOMMA ||
                                        argTypes[ 2] != argItemType.ARGDOUBLE || argTypes[ 3] != argItemType.ARGCOMMA ||
                                        argTypes[ 4] != argItemType.ARGDOUBLE || argTypes[ 5] != argItemType.ARGCOMMA ||
                                        argTypes[ 6] != argItemType.ARGDOUBLE)
                                    {
                                        return 14;
                                    }
                                    if (argCount == 15)
                                    {
                                        // The longer form continues from a comma at 7 to a double
                                        // at 14, keeping the same alternation.
                                        if (argTypes[7] != argItemType.ARGCOMMA ||
                                            argTypes[8] != argItemType.ARGDOUBLE || argTypes[9] != argItemType.ARGCOMMA ||
                                            argTypes[10] != argItemType.ARGDOUBLE || argTypes[11] != argItemType.ARGCOMMA ||
                                            argTypes[12] != argItemType.ARGDOUBLE || argTypes[13] != argItemType.ARGCOMMA ||
                                            argTypes[14] != argItemType.ARGDOUBLE)
                                        {
                                            return 14;
                                        }
                                    }
                                    // One-vector layout: vector1 at 0, 2, 4; alpha at 6.
                                    // Two-vector layout: vector1 at 0, 2, 4; vector2 at 6, 8,
                                    // 10; alpha at 12; beta at 14.
                                    if (argCount == 7)
                                    {
                                        // The one-vector form also zeroes vector2 and beta and
                                        // clears has2, so a reused object prints no leftover
                                        // second vector; the doubles 0, 0, 1 and 2.5 give vector1
                                        // (0,0,1) and alpha 2.5.
                                        this.vector1 = new TargetVector(argDoubles[0], argDoubles[2], argDoubles[4]);
                                        this.vector2 = new TargetVector(0.0, 0.0, 0.0);
                                        this.alpha = argDoubles[6];
                                        this.beta = 0.0;
                                        this.has2 = false;
                                    }
                                    else
                                    {
                                        // The two-vector form sets has2, so getCommandStringT
                                        // prints vector2, alpha and beta.
                                        this.vector1 = new TargetVector(argDoubles[0], argDoubles[2], argDoubles[4]);
                                        this.vector2 = new TargetVector(argDoubles[6], argDoubles[8], argDoubles[10]);
                                        this.alpha = argDoubles[12];
                                        this.beta = argDoubles[14];
                                        this.has2 = true;
                                    }
                                    return 0;
                                }
                            default:
                                {
                                    return 42;
                                }
                        }
                    }
                }
            }
        }
    }
}
