/*
 * Keeps a named catalogue of joints, modules and tools for a CMM server and answers catalogue
 * commands from a client. An XML string fills the catalogue in OnLoad, and OnUnload turns it back
 * into XML and then empties it. i_Command routes each command to a handler. Every handler checks
 * the session, the clear-all-errors state and the shared execution queue first, then reports
 * through the rd callback, usually one error at most and then a Complete. Select commands store
 * active joint, module and tool names, which the property and calculate handlers later resolve.
 * The predefined tools are added on demand whenever one of them is found missing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.No;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Ref;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.UnDef;
using Kbase = Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase;
using Kjoint = Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint;
using Kmodule = Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;
using Ktool = Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool;

namespace Vallerix.Cmm.Server.Ipp
{
	/// <summary>
	/// Command handler for the catalogue, built on the shared BaseManager plumbing (execQ,
	/// canBeQueued, load and unload hooks). It holds one catalogue object and the three active
	/// names as its only mutable state, so every handler reads and changes the same instance.
	/// Handlers run the checks before the work, and the Complete they emit is the only
	/// end-of-command signal a client sees for these commands.
	/// </summary>
	public class Catalogue : BaseManager , ICatalogue
	{
		#region Members
		/// <summary>
		/// Name of the executing assembly, read once when the type is initialised and shared by all
		/// instances.
		/// </summary>
		private static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
		/// <summary>
		/// Assembly version in its four-part text form, read once when the type is initialised.
		/// </summary>
		private static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

		private static int baseId = 3000;
		/// <summary>
		/// Name stored by SelectJoint. It is not checked against the catalogue when set; the
		/// property and calculate handlers look it up each time and report an error if it is null
		/// or absent.
		/// </summary>
		private string activeJoint = null;
		/// <summary>
		/// Name stored by SelectModule and resolved the same lazy way as the active joint, against
		/// config.Modules.
		/// </summary>
		private string activeModule = null;
		/// <summary>
		/// Name stored by SelectTool. It is resolved against config.Tools by the property and
		/// calculate handlers, and selecting a predefined tool name also makes sure the predefined
		/// tools exist.
		/// </summary>
		private string activeTool = null;

		/// <summary>
		/// The whole catalogue, holding the Joints, Modules and Tools collections keyed by name.
		/// OnLoad replaces this reference with a freshly deserialised object, so no other code
		/// should keep its own copy of it or of its collections across a load.
		/// </summary>
		private Vallerix.Cmm.Server.Interface.Properties.Catalogue.Catalogue config = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Catalogue();
        #endregion

		#region Constructors/Destructors
		public Catalogue()
		{
		}

		~Catalogue()
		{
		}
		#endregion

		#region IManager: Events
		public event Action<string> o_Error;
		#endregion

		#region BaseManager: Plugin managing, files, Transactions&CommandQueue
		/// <summary>
		/// Loads the catalogue from a xml string
		/// </summary>
		/// <param name="context"></param>
        protected override void OnLoad(string context)
        {
			// The same root name is used to check the incoming document, to deserialise it and, in
			// OnUnload, to write it back, so loaded and unloaded XML share one shape.
			string rootElementName = "tools";

			// A null context leaves the current catalogue untouched, and no error is reported.
			if (context != null)
			{
				// First pass only checks the root element name. It reads from its own StringReader
				// because the deserialiser below needs to start again at the beginning of the
				// string.
				using (StringReader reader = new StringReader(context))
				{
					try
					{
						XmlDocument doc = new XmlDocument();
						// With no resolver, external DTDs or entities referenced by the document
						// are not fetched while it is parsed.
						doc.XmlResolver = null;
						doc.Load(reader);
						XmlElement root = doc.DocumentElement;
						// A well-formed document with any other root, for example <catalogue>,
						// ends the load here before anything is cleared, so the previous catalogue
						// content stays in place.
						if (root.Name != rootElementName)
							return;
					}
					catch
					{}
				}
				// Second pass. It is reached when the root matched and also when the first pass
				// threw, because that exception is swallowed and does not return.
				using (StringReader reader = new StringReader(context))
				{
					// The root attribute overrides whatever root name the catalogue type declares,
					// so the serializer expects <tools> as the document element.
					XmlSerializer xmlSerializer = new XmlSerializer(config.GetType(),new XmlRootAttribute(rootElementName));
					try
					{
						// The existing collections are emptied before deserialising. If
						// Deserialize then throws, config keeps this same, now empty object
						// instead of the earlier content.
						if(config != null)
						{
							if(config.Tools != null)
								config.Tools.Clear();
							if(config.Modules != null)
								config.Modules.Clear();
							if(config.Joints != null)
								config.Joints.Clear();
						}
						// On success the reference is swapped for the new object, so the active
						// names may now point to entries that no longer exist; later commands
						// report that case.
						config = (Vallerix.Cmm.Server.Interface.Properties.Catalogue.Catalogue)xmlSerializer.Deserialize(reader);
					}
					catch
					{}
				}
			}
		}

		/// <summary>
		/// Returns the catalogue as a xml string
		/// </summary>
		/// <param name="name"></param>
		/// <param name="context"></param>
        protected override void OnUnload(ref string name, ref string context)
        {
			// The unload name is always set to the root element name, even when config is null or
			// serialisation fails.
			name = "tools";
	        if (config != null)
	        {
		        try
		        {
			        using (StringWriter writer = new StringWriter())
			        {
				        // Serialises with the same explicit <tools> root that OnLoad expects, so
				        // the output can be fed back into OnLoad.
				        XmlSerializer xmlSerializer = new XmlSerializer(config.GetType(),new XmlRootAttribute(name));
				        try 
				        {
					        xmlSerializer.Serialize(writer,config); 
					        // context is assigned only after Serialize succeeds; on any exception
					        // it keeps the value the caller passed in.
					        context = writer.ToString();
				        }
				        catch                     
				        {}
			        }
		        }
		        catch                     
		        {}
	        }
			// The collections are emptied after serialising, whether or not serialisation
			// succeeded, so an unloaded manager holds no catalogue entries.
			if(config != null)
			{
				if(config.Tools != null)
					config.Tools.Clear();
				if(config.Modules != null)
					config.Modules.Clear();
				if(config.Joints != null)
					config.Joints.Clear();
			}
		}
		#endregion

		#region ICatalogue: Events
		/// <summary>
		/// Asked by every handler except the StartSession/EndSession branch. With no subscriber the
		/// check is skipped and the command goes ahead; with several, C# multicast returns only the
		/// last subscriber's result.
		/// </summary>
		public event Func<bool> IsInSession;
		/// <summary>
		/// When a subscriber reports true, each handler answers UseClearAllErrorsToCont plus
		/// Complete and does nothing else. With no subscriber the check is skipped.
		/// </summary>
		public event Func<bool> IsClearAllErrorsNeeded;
		#endregion

		#region ICatalogue: Commands
		/// <summary>
		/// Top-level command dispatcher.
		/// Routes each incoming command to the appropriate handler method.
		/// Signals command rejection for unknown command types.
		/// </summary>
		/// <param name="cmd">incoming command</param>
		/// <param name="rd">callback to inform the plugin client about the system state</param>
		public void i_Command(Command cmd, Action<Response> rd)
		{
			// The command name alone chooses the handler; each handler then casts cmd to the
			// concrete command class it needs and reports UnsupportedCommand if the cast fails.
			commandNameType eCmdName = cmd.getCommandName();

			// StartSession and EndSession reach the catalogue from the session manager; it has no session
			// state to change, so they are only completed.
			if ((eCmdName == commandNameType.StartSession) ||
				(eCmdName == commandNameType.EndSession))
			{
				if (rd != null)
					rd(new Response(cmd.getTag(), responseNameType.Complete));        
				return;
			}
			else if ((eCmdName == commandNameType.EnumJoints) ||
				(eCmdName == commandNameType.EnumModules) ||
				(eCmdName == commandNameType.EnumTools))
			{
				// The handlers below each send their own Complete, so the dispatcher returns
				// straight away without adding a response.
				i_Enum(cmd, rd);
				return;
			}
			else if ((eCmdName == commandNameType.EnumAllProp) ||
				(eCmdName == commandNameType.EnumProp) ||
				(eCmdName == commandNameType.GetProp) ||
				(eCmdName == commandNameType.SetProp))
			{
				i_Prop(cmd, rd);
				return;
			}
			else if ((eCmdName == commandNameType.SelectJoint) ||
				(eCmdName == commandNameType.SelectModule) ||
				(eCmdName == commandNameType.SelectTool))
			{
				i_Select(cmd, rd);
				return;
			}
			else if ((eCmdName == commandNameType.CreateJoint) ||
				(eCmdName == commandNameType.CreateModule) ||
				(eCmdName == commandNameType.CreateTool))
			{
				i_Create(cmd, rd);
				return;
			}
			else if ((eCmdName == commandNameType.DeleteJoint) ||
				(eCmdName == commandNameType.DeleteModule) ||
				(eCmdName == commandNameType.DeleteTool))
			{
				i_Delete(cmd, rd);
				return;
			}
			else if ((eCmdName == commandNameType.CalculateJoint) ||
				(eCmdName == commandNameType.CalculateModule) ||
				(eCmdName == commandNameType.CalculateTool))
			{
				i_Calculate(cmd, rd);
				return;
			}
			else if ((eCmdName == commandNameType.GetTool))
			{
				i_GetTool(cmd, rd);
				return;
			}
			else
			{
				// An unrecognised command still gets a Complete after the error, so the client
				// never waits on an unanswered tag.
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.Command"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}

		/// <summary>
		/// Handles the enumeration commands: enumJoint, enumModule, enumTool
		/// Returns the list of all names in the catalogue
		/// </summary>
		/// <param name="cmd">incoming command</param>
		/// <param name="rd">callback to inform the plugin client about the system state</param>
		private void i_Enum(Command cmd, Action<Response> rd)
		{
			// Session gate: outside a session the command is rejected with CustErrBadConditions
			// and Complete, and nothing is listed.
			if (IsInSession != null)
			{
				if (!IsInSession())
				{
					if (rd != null)
					{
						rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.Enum"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			// Error gate, checked after the session gate, so a client outside a session sees the
			// session error even when errors are pending.
			if (IsClearAllErrorsNeeded != null) {
				if (IsClearAllErrorsNeeded()) {
					if (rd != null) {
						rd (new ErrorResponse (cmd.getTag (), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Catalogue.Enum"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			// Queue gate shared by all handlers: run when the inherited execQ is empty, or when
			// both the previous accepted command and this one may be queued. For example, with one
			// entry in execQ, a queueable command following a queueable one runs, while a
			// non-queueable one is rejected.
			if ((this.execQ.Count == 0) || (this.canBeQueued && cmd.getCommandCanBeQueued()))
			{
				// Records this command's queueability so the next command's gate compares against
				// it.
				this.canBeQueued = cmd.getCommandCanBeQueued();
				switch (cmd.getCommandName())
				{
					case commandNameType.EnumJoints:
						if (rd != null)
						{
							if (this.config != null)
							{
								if (this.config.Joints != null)
								{
									foreach (IKbase joint in this.config.Joints.Values)
									{
										// One StringResponse per joint, built from the numeric
										// tag; the order is whatever order the Values collection
										// yields.
										rd(new StringResponse(cmd.getTag().getTagNumber(), joint.Name));
									}
								}
							}
							// Complete follows the names, so an empty or null collection produces
							// only Complete.
							rd(new Response(cmd.getTag(), responseNameType.Complete));
						}
						break;
					case commandNameType.EnumModules:
						if (rd != null)
						{
							if (this.config != null)
							{
								if (this.config.Modules != null)
								{
									foreach (IKbase tool in this.config.Modules.Values)
									{
										rd(new StringResponse(cmd.getTag().getTagNumber(), tool.Name));
									}
								}
							}
							rd(new Response(cmd.getTag(), responseNameType.Complete));
						}
						break;
					case commandNameType.EnumTools:
						if (rd != null)
						{
							if (this.config != null)
							{
								if (this.config.Tools != null)
								{
									// The non-short-circuit | evaluates all four lookups, and any
									// one missing name triggers LoadPredefinedTools, which adds
									// only the missing ones.
									if (!this.config.Tools.ContainsKey("UnDefTool") | !this.config.Tools.ContainsKey("BaseTool") | !this.config.Tools.ContainsKey("NoTool") | !this.config.Tools.ContainsKey("RefTool"))
									{
										this.LoadPredefinedTools();
									}

									foreach (IKbase tool in this.config.Tools.Values)
									{
										// BaseTool and UnDefTool stay in the collection but are
										// not listed; NoTool and RefTool are listed with the user
										// tools.
										if ((tool.Name != "BaseTool") && (tool.Name != "UnDefTool"))
										{
											rd(new StringResponse(cmd.getTag().getTagNumber(), tool.Name));
										}
									}
								}
							}
							rd(new Response(cmd.getTag(), responseNameType.Complete));
						}
						break;
					default:
						if (rd != null)
						{
							rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.Enum"));
							rd(new Response(cmd.getTag(), responseNameType.Complete));
						}
						break;
				}
			}
			else
			{
				// Gate rejection: the queue is busy and queuing is not allowed, so the command is
				// refused instead of being run out of order.
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.Enum"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}

		/// <summary>
		/// Handles the select commands: selectJoint, selectModule, selectTool
		/// Sets the active catalogue objects
		/// </summary>
		/// <param name="cmd">incoming command</param>
		/// <param name="rd">callback to inform the plugin client about the system state</param>
		private void i_Select(Command cmd, Action<Response> rd)
		{
			if (IsInSession != null)
			{
				if (!IsInSession())
				{
					if (rd != null)
					{
						rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.Set"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if (IsClearAllErrorsNeeded != null) {
				if (IsClearAllErrorsNeeded()) {
					if (rd != null) {
						rd (new ErrorResponse (cmd.getTag (), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Catalogue.Set"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if ((this.execQ.Count == 0) || (this.canBeQueued && cmd.getCommandCanBeQueued()))
			{
				this.canBeQueued = cmd.getCommandCanBeQueued();
				int id = cmd.getTag().getTagNumber();
				switch (cmd.getCommandName())
				{
					case commandNameType.SelectJoint:
						SelectJointCommand sjCmd = cmd as SelectJointCommand;
						if(sjCmd == null)
						{
							if (rd != null) 
								rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.SelectJoint"));
						}
						else
						{
							// Only the name is stored; whether a joint of that name exists is
							// checked when a property or calculate command uses it.
							this.activeJoint = sjCmd.getName();
						}
						break;
					case commandNameType.SelectModule:
						SelectModuleCommand smCmd = cmd as SelectModuleCommand;
						if (smCmd == null)
						{
							if (rd != null)
								rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.SelectModule"));
						}
						else
						{
							this.activeModule = smCmd.getName();
						}
						break;
					case commandNameType.SelectTool:
						SelectToolCommand stCmd = cmd as SelectToolCommand;
						if (stCmd == null)
						{
							if (rd != null)
								rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.SelectTool"));
						}
						else
						{
							this.activeTool = stCmd.getName();
							// In C# | binds tighter than &&, so this reads as (any of the four
							// predefined names) && (not yet in Tools), and only then are the
							// predefined tools loaded. Other names are stored without any lookup.
							if (this.activeTool == "UnDefTool" | this.activeTool == "BaseTool" | this.activeTool == "NoTool" | this.activeTool == "RefTool" 
							    && !this.config.Tools.ContainsKey(this.activeTool))
							{
								this.LoadPredefinedTools();
							}
						}
						break;
					default:
						if (rd != null)
						{
							rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.Set"));
						}
						break;
				}
				// Complete is sent after the select branch whatever its outcome, following any
				// UnsupportedCommand error sent above.
				rd(new Response(cmd.getTag(), responseNameType.Complete));
			}
			else
			{
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions,"ServerIpp.Server.Catalogue.Set"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}

		/// <summary>
		/// Builds one joint, module or tool from the command's property list and registers it under
		/// its Name. Type and Name (and Joints or Modules for modules and tools) drive the factory,
		/// and every remaining property is applied to the new object with SetProp. The first
		/// failure stops the process and is reported; the object is added to the catalogue only
		/// when every step succeeded.
		/// </summary>
		private void i_Create(Command cmd, Action<Response> rd)
		{
			if (IsInSession != null)
			{
				if (!IsInSession())
				{
					if (rd != null)
					{
						rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.Create"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if (IsClearAllErrorsNeeded != null) {
				if (IsClearAllErrorsNeeded()) {
					if (rd != null) {
						rd (new ErrorResponse (cmd.getTag (), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Catalogue.Create"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if ((this.execQ.Count == 0) || (this.canBeQueued && cmd.getCommandCanBeQueued()))
			{
				this.canBeQueued = cmd.getCommandCanBeQueued();
				// At most one error is kept; whichever step fails first sets it, and later steps
				// check it before doing more work.
				ErrorResponse er = null;
				switch (cmd.getCommandName())
				{
					case commandNameType.CreateJoint:
						CreateJointCommand cjCmd = cmd as CreateJointCommand;
						if (cjCmd == null)
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.CreateJoint");
						}
						else
						{
							IKbase jointObj = null;
							try
							{
								string name = null;
								string type = null;
								List<OneProperty> itemsToRemove = new List<OneProperty>();
								// First scan: pull out the construction values. A Type or Name
								// carrying other than exactly one value is not taken and stays in
								// the list, so the SetProp pass below receives it like any other
								// property.
								foreach (OneProperty prop_i in cjCmd.Props)
								{
									if (prop_i.KeysToString() == "Type")
									{
										if (prop_i.Data.Count == 1)
										{
											type = (string)prop_i.Data[0];
											itemsToRemove.Add(prop_i);
										}
									}
									else if (prop_i.KeysToString() == "Name")
									{
										if (prop_i.Data.Count == 1)
										{
											name = (string)prop_i.Data[0];
											itemsToRemove.Add(prop_i);
										}
									}
								}
								// The factory type name is the namespace of IKbase, a dot, and the
								// Type value; Type "X" becomes "<IKbase namespace>.X". A null type
								// or name is passed on as is, and any exception from the factory
								// is caught below.
								jointObj = Kbase.Base.Factory(typeof(IKbase).Namespace + "." + type, name, null, new string[0]);

								// The consumed entries are removed after the scan rather than
								// during it, because removing from a standard collection while a
								// foreach enumerates it invalidates the enumerator. This changes
								// the command's own property list.
								foreach (OneProperty item in itemsToRemove)
								{
									cjCmd.Props.Remove(item);
								}
							}
							catch (Exception ex)
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateJoint", "exception occurred while creating joint (" + ex.Message + ")");
							}
							if (er == null)
							{
								try
								{
									// Second pass: every property left after removing the
									// construction values is applied to the new object in list
									// order.
									foreach (OneProperty prop_i in cjCmd.Props)
									{
										object data = null;
										// A single value is passed as is and several values as an
										// object array; for example, Data [1.0, 2.0] becomes
										// object[] {1.0, 2.0}. A property with no values is an
										// error.
										if (prop_i.Data.Count == 1)
										{
											data = prop_i.Data[0];
										}
										else if (prop_i.Data.Count > 1)
										{
											data = ((List<object>)prop_i.Data).ToArray();
										}
										else
										{
											er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateJoint", "property " + prop_i.KeysToString() + " has no values");
										}
										if (er == null) 
										{
											if (jointObj != null)
											{
												// The first argument is "[new]" followed by the
												// runtime class name, for example "[new]Joint" for a
												// class named Joint. The key path comes from the
												// property's keys.
												Vallerix.Cmm.Driver.Interface.v400.tResponse res = jointObj.SetProp("[new]" + jointObj.GetType().Name, prop_i.KeysToString(), data);
												if (res.Code == RETURN_CODES.RC_ERROR) {
													er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateJoint.SetProp return("+res.Code+", "+res.ErrorResponse.Text+")");
												}
											}
											else
											{
												er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateJoint", "error occurred while creating joint");
											}
										}
										// Stops at the first failed property; the half-configured
										// joint is then dropped, because it is added only when er
										// is still null.
										if (er != null) break;
									}
								}
								catch (Exception ex)
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateJoint", "exception occurred while creating joint (" + ex.Message + ")");
								}
							}
							if (er == null)
							{
								// The joint is registered under the Name it holds after all
								// SetProp calls, so a Name property applied there also counts.
								if (jointObj.Name != null)
								{
									// The cast requires the factory result to be a Kjoint.Joint;
									// any other IKbase type throws here.
									config.Joints.Add(jointObj.Name, (Kjoint.Joint)jointObj);
								}
								else
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateJoint", "joint property name is empty");
								}
							}
						}
						break;
					case commandNameType.CreateModule:
						CreateModuleCommand cmCmd = cmd as CreateModuleCommand;
						if (cmCmd == null)
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.CreateModule");
						}
						else
						{
							IKbase moduleObj = null;
							try
							{
								string name = null;
								string type = null;
								// Names of the joints the module is built from; null when the
								// command carries no Joints property.
								string[] joints = null;
								List<OneProperty> itemsToRemove = new List<OneProperty>();
								foreach (OneProperty prop_i in cmCmd.Props)
								{
									if (prop_i.KeysToString() == "Type")
									{
										if (prop_i.Data.Count == 1)
										{
											type = (string)prop_i.Data[0];
											itemsToRemove.Add(prop_i);
										}
									}
									else if (prop_i.KeysToString() == "Name")
									{
										if (prop_i.Data.Count == 1)
										{
											name = (string)prop_i.Data[0];
											itemsToRemove.Add(prop_i);
										}
									}
									else if (prop_i.KeysToString() == "Joints")
									{
										int count = 0;
										// Every value of the Joints property is cast to string,
										// whatever the count, so a non-string value throws and is
										// caught as a creation error.
										object[] j = ((List<object>)prop_i.Data).ToArray();
										joints = new string[j.Length];
										foreach (object o in j)
										{
											joints[count] = (string)o;
											count++;
										}
										itemsToRemove.Add(prop_i);
									}
								}
								// Same factory as for joints, but the fourth argument carries the
								// joint names.
								moduleObj = Kbase.Base.Factory(typeof(IKbase).Namespace + "." + type, name, null, joints);

								foreach (OneProperty item in itemsToRemove)
								{
									cmCmd.Props.Remove(item);
								}
							}
							catch (Exception ex)
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateModule", "exception occurred while creating module (" + ex.Message + ")");
							}

							if (er == null)
							{
								try
								{
									foreach (OneProperty prop_i in cmCmd.Props)
									{
										object data = null;
										if (prop_i.Data.Count == 1)
										{
											data = prop_i.Data[0];
										}
										else if (prop_i.Data.Count > 1)
										{
											data = ((List<object>)prop_i.Data).ToArray();
										}
										else
										{
											er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateModule", "property " + prop_i.KeysToString() + " has no values");
										}
										if (er == null) 
										{
											if (moduleObj != null)
											{
												Vallerix.Cmm.Driver.Interface.v400.tResponse res = moduleObj.SetProp("[new]" + moduleObj.GetType().Name, prop_i.KeysToString(), data);
												if (res.Code == RETURN_CODES.RC_ERROR) {
													er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateModule.SetProp return("+res.Code+", "+res.ErrorResponse.Text+")");
												}
											}
											else
											{
												er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateModule", "error occurred while creating module");
											}
										}
										if (er != null) break;
									}
								}
								catch (Exception ex)
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateModule", "exception occurred while creating module (" + ex.Message + ")");
								}
							}
							if (er == null)
							{
								// Unlike the joint and tool branches, a null factory result is
								// checked here before its Name is read.
								if (moduleObj != null)
								{
									if (moduleObj.Name != null)
									{
										// Registered only after every property was applied, under
										// the module's own Name, and cast to Kmodule.Module.
										config.Modules.Add(moduleObj.Name, (Kmodule.Module)moduleObj);
									}
									else
									{
										er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateModule", "module property name is empty");
									}
								}
								else
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateModule", "module object could not be created");
								}
							}
						}
						break;
					case commandNameType.CreateTool:
						CreateToolCommand ctCmd = cmd as CreateToolCommand;
						if (ctCmd == null)
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.CreateTool");
						}
						else
						{
							IKbase toolObj = null;
							try
							{
								string name = null;
								string type = null;
								// Names of the modules the tool is built from, collected from a
								// Modules property the same way joints are for a module.
								string[] modules = null;
								List<OneProperty> itemsToRemove = new List<OneProperty>();
								foreach (OneProperty prop_i in ctCmd.Props)
								{
									if (prop_i.KeysToString() == "Type")
									{
										if (prop_i.Data.Count == 1)
										{
											type = (string)prop_i.Data[0];
											itemsToRemove.Add(prop_i);
										}
									}
									else if (prop_i.KeysToString() == "Name")
									{
										if (prop_i.Data.Count == 1)
										{
											name = (string)prop_i.Data[0];
											itemsToRemove.Add(prop_i);
										}
									}
									else if (prop_i.KeysToString() == "Modules")
									{
										int count = 0;
										object[] j = ((List<object>)prop_i.Data).ToArray();
										modules = new string[j.Length];
										foreach (object o in j)
										{
											modules[count] = (string)o;
											count++;
										}
										itemsToRemove.Add(prop_i);
									}
								}
								// Tools are built through the same factory, with the module names
								// as the fourth argument.
								toolObj = Kbase.Base.Factory(typeof(IKbase).Namespace + "." + type, name, null, modules);

								foreach (OneProperty item in itemsToRemove)
								{
									ctCmd.Props.Remove(item);
								}
							}
							catch (Exception ex)
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateTool", "exception occurred while creating tool (" + ex.Message + ")");
							}
							if (er == null)
							{
								try
								{
									foreach (OneProperty prop_i in ctCmd.Props)
									{
										object data = null;
										if (prop_i.Data.Count == 1)
										{
											data = prop_i.Data[0];
										}
										else if (prop_i.Data.Count > 1)
										{
											data = ((List<object>)prop_i.Data).ToArray();
										}
										else
										{
											er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateTool", "property " + prop_i.KeysToString() + " has no values");
										}
										if (er == null) 
										{
											if (toolObj != null)
											{
												Vallerix.Cmm.Driver.Interface.v400.tResponse res = toolObj.SetProp("[new]" + toolObj.GetType().Name, prop_i.KeysToString(), data);
												if (res.Code == RETURN_CODES.RC_ERROR) {
													er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateTool.SetProp return("+res.Code+", "+res.ErrorResponse.Text+")");
												}
											}
											else
											{
												er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateTool", "error occurred while creating tool");
											}
										}
										if (er != null) break;
									}
								}
								catch (Exception ex)
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateTool", "exception occurred while creating tool (" + ex.Message + ")");
								}
							}
							if (er == null)
							{
								if (toolObj.Name != null)
								{
									// Tools of every kind are stored as the base Ktool.Base.Tool
									// type, so the factory result must derive from it.
									config.Tools.Add(toolObj.Name, (Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base.Tool)toolObj);
								}
								else
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CreateTool", "tool property name is empty");
								}
							}
						}
						break;
					default:
						er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.Create");
						break;
				}
				// Response order for create: the single error if one was set, then Complete in
				// every case.
				if (rd != null)
				{
					if (er != null)
					{
						rd(er);
					}
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
			else
			{
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions,"ServerIpp.Server.Catalogue.Create"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}

		/// <summary>
		/// Removes one joint, module or tool by name. A null name or a name not in the collection
		/// gives an error and leaves the catalogue unchanged. The active names are not cleared, so
		/// removing the selected entry makes later property or calculate commands report that it is
		/// not in the collection anymore.
		/// </summary>
		private void i_Delete(Command cmd, Action<Response> rd)
		{
			if (IsInSession != null)
			{
				if (!IsInSession())
				{
					if (rd != null)
					{
						rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.Delete"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if (IsClearAllErrorsNeeded != null) {
				if (IsClearAllErrorsNeeded()) {
					if (rd != null) {
						rd (new ErrorResponse (cmd.getTag (), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Catalogue.Delete"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if ((this.execQ.Count == 0) || (this.canBeQueued && cmd.getCommandCanBeQueued()))
			{
				this.canBeQueued = cmd.getCommandCanBeQueued();
				ErrorResponse er = null;
				string name = null;
				switch (cmd.getCommandName())
				{
					case commandNameType.DeleteJoint:
						DeleteJointCommand djCmd = cmd as DeleteJointCommand;
						if (djCmd == null)
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.DeleteJoint");
						}
						else
						{
							// Only null is treated as an empty name here; an empty string is
							// looked up like any other key.
							name = djCmd.getName();
							if (name != null)
							{
								if (config.Joints.ContainsKey(name))
								{
									config.Joints.Remove(name);
								}
								else
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.DeleteJoint", "joint does not exist in catalogue");
								}
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.DeleteJoint", "joint name is empty");
							}
						}
						break;
					case commandNameType.DeleteModule:
						DeleteModuleCommand dmCmd = cmd as DeleteModuleCommand;
						if (dmCmd == null)
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.DeleteModule");
						}
						else
						{
							name = dmCmd.getName();
							if (name != null)
							{
								if (config.Modules.ContainsKey(name))
								{
									config.Modules.Remove(name);
								}
								else
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.DeleteModule", "module does not exist in catalogue");
								}
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.DeleteModule", "module name is empty");
							}
						}
						break;
					case commandNameType.DeleteTool:
						DeleteToolCommand dtCmd = cmd as DeleteToolCommand;
						if (dtCmd == null)
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.DeleteTool");
						}
						else
						{
							name = dtCmd.getName();
							if (name != null)
							{
								// The predefined tools can be removed like any other; they are
								// added again the next time EnumTools, SelectTool or GetTool finds
								// one missing.
								if (config.Tools.ContainsKey(name))
								{
									config.Tools.Remove(name);
								}
								else
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.DeleteTool", "tool does not exist in catalogue");
								}
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.DeleteTool", "tool name is empty");
							}
						}
						break;
					default:
						er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.Delete");
						break;
				}
				// Same order as create: any error, then Complete.
				if (rd != null)
				{
					if (er != null)
					{
						rd(er);
					}
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
			else
			{
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions,"ServerIpp.Server.Catalogue.Delete"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}

		/// <summary>
		/// Handles all properties commands: getProp, setProp, enumProp, enumAllProp
		/// Performs the requested actions on the catalogue properties
		/// </summary>
		/// <param name="cmd">incoming command</param>
		/// <param name="rd">callback to inform the plugin client about the system state</param>
		private void i_Prop(Command cmd, Action<Response> rd)
		{
			// Runs GetProp, SetProp, EnumProp and EnumAllProp against the selected joint, module
			// or tool. The first key must be "Catalogue" and the second names the kind, which
			// picks the active object; the rest of the key path goes to that object. Each command
			// handles its properties in order and stops at the first error. A Complete is sent at
			// the end of every branch.
			if (IsInSession != null)
			{
				if (!IsInSession())
				{
					if (rd != null)
					{
						rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.Prop"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if (IsClearAllErrorsNeeded != null) {
				if (IsClearAllErrorsNeeded()) {
					if (rd != null) {
						rd (new ErrorResponse (cmd.getTag (), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Catalogue.Prop"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if ((this.execQ.Count == 0) || (this.canBeQueued && cmd.getCommandCanBeQueued()))
			{
				this.canBeQueued = cmd.getCommandCanBeQueued();
				// The numeric tag is used for the GetPropResponse and the EnumPropResponses built
				// below.
				int id = cmd.getTag().getTagNumber();
				Response er = null;
				switch (cmd.getCommandName())
				{
					case commandNameType.SetProp:
						SetPropCommand cmd500 = cmd as SetPropCommand;
						if (cmd500 == null)
						{
							if (rd != null)
								rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.SetProp"));
						}
						else
						{
							er = null;
							if (this.config != null)
							{
								foreach (OneProperty prop_i in cmd500.Props)
								{
									IKbase kbase = null;

									#region Base Props
									// Key routing, e.g. keys ["Catalogue", "Tool", ...]:
									// "Catalogue" is removed, "Tool" selects the object named by
									// activeTool, and the remaining keys, still starting with
									// "Tool", are passed to that object.
									if (prop_i.Keys.Count > 0)
									{
										switch (prop_i.Keys[0])
										{
											case "Catalogue":
												// This removes the key from the command's own
												// property, so the property is changed for any later
												// reader of the command.
												prop_i.Keys.RemoveAt(0);

												if (prop_i.Keys.Count > 0)
												{
													switch (prop_i.Keys[0])
													{
														case "Joint":
															if (this.config.Joints != null)
															{
																if (activeJoint != null)
																{
																	if (this.config.Joints.ContainsKey(activeJoint))
																	{
																		kbase = this.config.Joints[activeJoint];
																	}
																	else
																	{
																		er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the active joint is not in the collection anymore, use the SelectJoint() command");
																	}
																}
																else
																{
																	er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the active joint is not set, use the SelectJoint() command");
																}
															}
															else
															{
																er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the joints collection is empty, can not access properties");
															}
															break;
														case "Module":
															if (this.config.Modules != null)
															{
																if (activeModule != null)
																{
																	if (this.config.Modules.ContainsKey(activeModule))
																	{
																		kbase = this.config.Modules[activeModule];
																	}
																	else
																	{
																		er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the active module is not in the collection anymore, use the SelectModule() command");
																	}
																}
																else
																{
																	er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the active module is not set, use the SelectModule() command");
																}
															}
															else
															{
																er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the modules collection is empty, can not access properties");
															}
															break;
														case "Tool":
															if (this.config.Tools != null)
															{
																if (activeTool != null)
																{
																	if (this.config.Tools.ContainsKey(activeTool))
																	{
																		kbase = this.config.Tools[activeTool];
																	}
																	else
																	{
																		er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the active tool is not in the collection anymore, use the SelectTool() command");
																	}
																}
																else
																{
																	er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the active tool is not set, use the SelectTool() command");
																}
															}
															else
															{
																er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp", "the tools collection is empty, can not access properties");
															}
															break;
														default:
															// A second key other than Joint, Module or Tool is
															// reported without detail.
															er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp");
															break;
													}
												}
												else
												{
													er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp");
												}
												break;

											default:
												er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp");
												break;
										}
									}
									else
									{
										er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp");
									}
									#endregion

									// kbase is set only when routing succeeded, so no SetProp runs
									// for a property that produced a routing error.
									if (kbase != null)
									{
										object data = null;
										if (prop_i.Data.Count == 1)
										{
											data = prop_i.Data[0];
										}
										else if (prop_i.Data.Count > 1)
										{
											data = ((List<object>)prop_i.Data).ToArray();
										}
										else
										{
											er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp");
										}
										if (er == null) 
										{
											// Existing objects get null as the first argument,
											// where creation passes the "[new]" prefix.
											Vallerix.Cmm.Driver.Interface.v400.tResponse res = kbase.SetProp(null, prop_i.KeysToString(), data);
											if (res.Code == RETURN_CODES.RC_ERROR) 
											{
												er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.SetProp","return("+res.Code+", "+res.ErrorResponse.Text+")");
											}
										}
									}
									// The loop stops at the first failure, and properties applied
									// before it stay set; there is no rollback.
									if (er != null) break;
								}
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the catalogue is empty, can not access properties");
							}
							// A successful SetProp sends no data, only the Complete sent after the
							// switch.
							if (er != null)
							{
								if (rd != null)
									rd(er);
							}
						}
						break;
					case commandNameType.GetProp:
						GetPropCommand cmd600 = cmd as GetPropCommand;
						if (cmd600 == null)
						{
							if (rd != null)
								rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.GetProp"));
						}
						else
						{
							// Collects one output property per requested property and is sent only
							// if every property succeeded.
							GetPropResponse gpr = new GetPropResponse(id, tagIdType.CommandTag);
							er = null;
							if (this.config != null)
							{
								foreach (OneProperty prop_i in cmd600.Props)
								{
									IKbase kbase = null;

									#region Base Props
									if (prop_i.Keys.Count > 0)
									{
										switch (prop_i.Keys[0])
										{
											case "Catalogue":
												prop_i.Keys.RemoveAt(0);

												if (prop_i.Keys.Count > 0)
												{
													switch (prop_i.Keys[0])
													{
														case "Joint":
															if (this.config.Joints != null)
															{
																if (activeJoint != null)
																{
																	if (this.config.Joints.ContainsKey(activeJoint))
																	{
																		kbase = this.config.Joints[activeJoint];
																	}
																	else
																	{
																		er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the active joint is not in the collection anymore, use the SelectJoint() command");
																	}
																}
																else
																{
																	er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the active joint is not set, use the SelectJoint() command");
																}
															}
															else
															{
																er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the joints collection is empty, can not access properties");
															}
															break;
														case "Module":
															if (this.config.Modules != null)
															{
																if (activeModule != null)
																{
																	if (this.config.Modules.ContainsKey(activeModule))
																	{
																		kbase = this.config.Modules[activeModule];
																	}
																	else
																	{
																		er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the active module is not in the collection anymore, use the SelectModule() command");
																	}
																}
																else
																{
																	er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the active module is not set, use the SelectModule() command");
																}
															}
															else
															{
																er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the modules collection is empty, can not access properties");
															}
															break;
														case "Tool":
															if (this.config.Tools != null)
															{
																if (activeTool != null)
																{
																	if (this.config.Tools.ContainsKey(activeTool))
																	{
																		kbase = this.config.Tools[activeTool];
																	}
																	else
																	{
																		er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the active tool is not in the collection anymore, use the SelectTool() command");
																	}
																}
																else
																{
																	er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the active tool is not set, use the SelectTool() command");
																}
															}
															else
															{
																er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the tools collection is empty, can not access properties");
															}
															break;
														default:
															er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp");
															break;
													}
												}
												else
												{
													er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp");
												}
												break;
											default:
												er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp");
												break;
										}
									}
									else
									{
										er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp");
									}
									#endregion

									if (kbase != null)
									{
										object data = null;
										// The object fills data through the ref argument; its
										// runtime type then decides how it is flattened into the
										// reply.
										Vallerix.Cmm.Driver.Interface.v400.tResponse res = kbase.GetProp(null, prop_i.KeysToString(), ref data);
										if (res.Code == RETURN_CODES.RC_ERROR)
										{
											er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "return(" + res.Code + ", " + res.ErrorResponse.Text + ")");
										}
										else
										{
											List<object> lo = new List<object>();
											// Dispatch is by runtime type name. Scalars become a
											// one-item list, and numeric arrays are copied element
											// by element; for example, double[] {1.5, 2.5} becomes
											// a list of two boxed doubles. Any other type sets an
											// error.
											switch (data.GetType().Name)
											{
												case "String":
												case "Double":
												case "Int32":
												case "Boolean":
													lo.Add(data);
													break;
												case "Double[]":
													double[] dvalues = (double[])data;
													for (int i = 0; i < dvalues.Length; i++)
													{
														double o = dvalues[i];
														lo.Add(o);
													}
													break;
												case "Int32[]":
													int[] ivalues = (int[])data;
													for (int i = 0; i < ivalues.Length; i++)
													{
														int o = ivalues[i];
														lo.Add(o);
													}
													break;
												case "String[]":
												case "Box[]":
													// These arrays are cast to object[] through array
													// covariance, which works for arrays of reference
													// types.
													lo.AddRange((object[])data);
													break;
												default:
													er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "type not supported " + data.GetType().Name);
													break;
											}

											// Puts back the "Catalogue" key removed during
											// routing, so each returned property carries the same
											// key path the client sent.
											prop_i.Keys.Insert(0,"Catalogue");
											OneProperty prop_o = new OneProperty(prop_i.Keys,lo);
											gpr.Props.Add(prop_o);
										}
									}
									if (er != null) break;
								}
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the catalogue is empty, can not access properties");
							}
							// Either the error or the full response is sent, never both; values
							// gathered before a failing property are discarded.
							if (rd != null)
							{
								if (er != null)
								{
									rd(er);
								}
								else
								{
									rd(gpr);
								}
							}
						}
						break;
					case commandNameType.EnumProp:
						EnumPropCommand cmd700 = cmd as EnumPropCommand;
						if (cmd700 == null)
						{
							if (rd != null)
								rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.EnumProp"));
						}
						else
						{
							Response resp = null;
							if (this.config != null)
							{
								foreach (OneProperty prop_i in cmd700.Props)
								{
									IKbase kbase = null;

									#region Base Props
									if (prop_i.Keys.Count > 0)
									{
										switch (prop_i.Keys[0])
										{
											case "Catalogue":
												prop_i.Keys.RemoveAt(0);

												if (prop_i.Keys.Count > 0)
												{
													switch (prop_i.Keys[0])
													{
														case "Joint":
															if (this.config.Joints != null)
															{
																if (activeJoint != null)
																{
																	if (this.config.Joints.ContainsKey(activeJoint))
																	{
																		kbase = this.config.Joints[activeJoint];
																	}
																	else
																	{
																		resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the active joint is not in the collection anymore, use the SelectJoint() command");
																	}
																}
																else
																{
																	resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the active joint is not set, use the SelectJoint() command");
																}
															}
															else
															{
																resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the joints collection is empty, can not access properties");
															}
															break;
														case "Module":
															if (this.config.Modules != null)
															{
																if (activeModule != null)
																{
																	if (this.config.Modules.ContainsKey(activeModule))
																	{
																		kbase = this.config.Modules[activeModule];
																	}
																	else
																	{
																		resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the active module is not in the collection anymore, use the SelectModule() command");
																	}
																}
																else
																{
																	resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the active module is not set, use the SelectModule() command");
																}
															}
															else
															{
																resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the modules collection is empty, can not access properties");
															}
															break;
														case "Tool":
															if (this.config.Tools != null)
															{
																if (activeTool != null)
																{
																	if (this.config.Tools.ContainsKey(activeTool))
																	{
																		kbase = this.config.Tools[activeTool];
																	}
																	else
																	{
																		resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the active tool is not in the collection anymore, use the SelectTool() command");
																	}
																}
																else
																{
																	resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the active tool is not set, use the SelectTool() command");
																}
															}
															else
															{
																resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp", "the tools collection is empty, can not access properties");
															}
															break;
														default:
															resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp");
															break;
													}
												}
												else
												{
													resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp");
												}
												break;
											default:
												resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp");
												break;
										}
									}
									else
									{
										resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp");
									}
									#endregion

									if (kbase != null)
									{
										List<tProperty> externalProps = new List<tProperty>();
										// The object adds one tProperty per enumerable property
										// under the given keys; a failure is reported in place of
										// the list.
										tResponse tr = kbase.EnumProp(null, prop_i.KeysToString(), externalProps);
										if (tr.Code == RETURN_CODES.RC_ERROR)
										{
											resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumProp return(" + tr.Code + ", " + tr.ErrorResponse.Text + ")");
										}
										else
										{
											foreach (tProperty prop in externalProps)
											{
												// Each entry is sent at once, with "Catalogue."
												// before the object's property name; for example, a
												// name "X" is sent as "Catalogue.X".
												if (rd != null)
													rd(new EnumPropResponse(id,"Catalogue."+prop.Name,prop.Type));
											}
										}
									}
									// Stops at the first error. Unlike GetProp, the
									// EnumPropResponses already sent for earlier properties stay
									// sent, and the error follows them.
									if (resp != null)
									{
										break;
									}
								}
							}
							else
							{
								resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the catalogue is empty, can not access properties");
							}
							if (rd != null && resp != null)
							{
								rd(resp);
							}
						}
						break;
					case commandNameType.EnumAllProp:
						EnumAllPropCommand cmd800 = cmd as EnumAllPropCommand;
						if(cmd800 == null)
						{
							if (rd != null)
								rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.EnumAllProp"));
						}
						else
						{
							Response resp = null;
							if (this.config != null)
							{
								foreach (OneProperty prop_i in cmd800.Props)
								{
									IKbase kbase = null;

									#region Base Props
									if (prop_i.Keys.Count > 0)
									{
										switch (prop_i.Keys[0])
										{
											case "Catalogue":
												prop_i.Keys.RemoveAt(0);

												if (prop_i.Keys.Count > 0)
												{
													switch (prop_i.Keys[0])
													{
														case "Joint":
															if (this.config.Joints != null)
															{
																if (activeJoint != null)
																{
																	if (this.config.Joints.ContainsKey(activeJoint))
																	{
																		kbase = this.config.Joints[activeJoint];
																	}
																	else
																	{
																		resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the active joint is not in the collection anymore, use the SelectJoint() command");
																	}
																}
																else
																{
																	resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the active joint is not set, use the SelectJoint() command");
																}
															}
															else
															{
																resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the joints collection is empty, can not access properties");
															}
															break;
														case "Module":
															if (this.config.Modules != null)
															{
																if (activeModule != null)
																{
																	if (this.config.Modules.ContainsKey(activeModule))
																	{
																		kbase = this.config.Modules[activeModule];
																	}
																	else
																	{
																		resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the active module is not in the collection anymore, use the SelectModule() command");
																	}
																}
																else
																{
																	resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the active module is not set, use the SelectModule() command");
																}
															}
															else
															{
																resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the modules collection is empty, can not access properties");
															}
															break;
														case "Tool":
															if (this.config.Tools != null)
															{
																if (activeTool != null)
																{
																	if (this.config.Tools.ContainsKey(activeTool))
																	{
																		kbase = this.config.Tools[activeTool];
																	}
																	else
																	{
																		resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the active tool is not in the collection anymore, use the SelectTool() command");
																	}
																}
																else
																{
																	resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the active tool is not set, use the SelectTool() command");
																}
															}
															else
															{
																resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp", "the tools collection is empty, can not access properties");
															}
															break;
														default:
															resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp");
															break;
													}
												}
												else
												{
													resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp");
												}
												break;
											default:
												resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp");
												break;
										}
									}
									else
									{
										resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp");
									}
									#endregion

									if (kbase != null)
									{
										List<tProperty> externalProps = new List<tProperty>();
										// Same flow as EnumProp, but asks the object for all of
										// its properties under the keys.
										tResponse tr = kbase.EnumAllProp(null, prop_i.KeysToString(), externalProps);
										if (tr.Code == RETURN_CODES.RC_ERROR)
										{
											resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.EnumAllProp return(" + tr.Code + ", " + tr.ErrorResponse.Text + ")");
										}
										else
										{
											foreach (tProperty prop in externalProps)
											{
												if (rd != null)
													rd(new EnumPropResponse(id,"Catalogue."+prop.Name,prop.Type));
											}
										}
									}
									if (resp != null)
									{
										break;
									}
								}
							}
							else
							{
								resp = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetProp", "the catalogue is empty, can not access properties");
							}
							if (rd != null && resp != null)
							{
								rd(resp);
							}
						}
						break;
					default:
						if (rd != null)
						{
							rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.Prop"));
						}
						break;
				}
				// Complete closes every property command, after any data or error responses sent
				// in the branches above.
				if (rd != null)
					rd(new Response(cmd.getTag(), responseNameType.Complete));				
			}
			else
			{
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions,"ServerIpp.Server.Catalogue.Prop"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}

		/// <summary>
		/// Handles the calculate commands: calcJoint, calcModule, calcTool
		/// </summary>
		/// <param name="cmd">incoming command</param>
		/// <param name="rd">callback to inform the plugin client about the system state</param>
		private void i_Calculate(Command cmd, Action<Response> rd)
		{
			if (IsInSession != null)
			{
				if (!IsInSession())
				{
					if (rd != null)
					{
						rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.Calculate"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if (IsClearAllErrorsNeeded != null) {
				if (IsClearAllErrorsNeeded()) {
					if (rd != null) {
						rd (new ErrorResponse (cmd.getTag (), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Catalogue.Calculate"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			// Calculate runs only on the selected entry, so SelectJoint, SelectModule or
			// SelectTool must come first, and the selected name must still be in its collection.
			if ((this.execQ.Count == 0) || (this.canBeQueued && cmd.getCommandCanBeQueued()))
			{
				this.canBeQueued = cmd.getCommandCanBeQueued();
				ErrorResponse er = null;
				switch (cmd.getCommandName())
				{
					case commandNameType.CalculateJoint:
						if (this.activeJoint != null)
						{
							if (this.config.Joints.ContainsKey(this.activeJoint))
							{
								// Calculate is called directly and its result is not inspected;
								// only a missing selection or a missing entry produces an error
								// here.
								this.config.Joints[this.activeJoint].Calculate();
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CalculateJoint", "active joint does not exist in catalogue");
							}
						}
						else
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CalculateJoint", "active joint name is empty");
						}
						break;
					case commandNameType.CalculateModule:
						if (this.activeModule != null)
						{
							if (this.config.Modules.ContainsKey(this.activeModule))
							{
								this.config.Modules[this.activeModule].Calculate();
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CalculateModule", "active module does not exist in catalogue");
							}
						}
						else
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CalculateModule", "active module name is empty");
						}
						break;
					case commandNameType.CalculateTool:
						if (this.activeTool != null)
						{
							if (this.config.Tools.ContainsKey(this.activeTool))
							{
								this.config.Tools[this.activeTool].Calculate();
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CalculateTool", "active tool does not exist in catalogue");
							}
						}
						else
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.CalculateTool", "active tool name is empty");
						}
						break;
					default:
						er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.Calculate");
						break;
				}
				// Response order: any error, then Complete.
				if (rd != null)
				{
					if (er != null)
					{
						rd(er);
					}
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
			else
			{
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions,"ServerIpp.Server.Catalogue.Calculate"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}

		/// <summary>
		/// Returns the catalogue information of a given tool
		/// </summary>
		/// <param name="cmd">incoming command</param>
		/// <param name="rd">callback to inform the plugin client about the system state</param>
		private void i_GetTool(Command cmd, Action<Response> rd)
		{
			if (IsInSession != null)
			{
				if (!IsInSession())
				{
					if (rd != null)
					{
						rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.Catalogue.GetTool"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}			

			if (IsClearAllErrorsNeeded != null) {
				if (IsClearAllErrorsNeeded()) {
					if (rd != null) {
						rd (new ErrorResponse (cmd.getTag (), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Catalogue.GetTool"));
						rd(new Response(cmd.getTag(), responseNameType.Complete));
					}
					return;
				}
			}

			if ((this.execQ.Count == 0) || (this.canBeQueued && cmd.getCommandCanBeQueued()))
			{
				this.canBeQueued = cmd.getCommandCanBeQueued();
				ErrorResponse er = null;
				// Set only when the tool was found; with er also null it stays null only for the
				// unsupported-command path, which sets er.
				ToolResponse tr = null;
				string name = null;
				switch (cmd.getCommandName())
				{
					case commandNameType.GetTool:
						GetToolCommand gtCmd = cmd as GetToolCommand;
						if (gtCmd == null)
						{
							er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Catalogue.GetTool");
						}
						else
						{
							name = gtCmd.getToolName();
							if (name != null)
							{
								// A stored tool is answered at once. A predefined name that is
								// missing is loaded first and looked up again, and any other
								// unknown name is an error.
								if (this.config.Tools.ContainsKey(name))
								{
									tr = new ToolResponse(cmd.getTag().getTagNumber(), this.config.Tools[name]);
								}
								else if (name == "UnDefTool" | name == "BaseTool" | name == "NoTool" | name == "RefTool")
								{
									// Adds all four predefined tools that are missing, not only
									// the one asked for, so later EnumTools and SelectTool calls
									// find them too.
									this.LoadPredefinedTools();
									if (this.config.Tools.ContainsKey(name))
									{
										tr = new ToolResponse(cmd.getTag().getTagNumber(), this.config.Tools[name]);
									}
									else
									{
										er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetTool", "tool does not exist in catalogue");
									}
								}
								else
								{
									er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetTool", "tool does not exist in catalogue");
								}
							}
							else
							{
								er = new ErrorResponse(cmd.getTag(), errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Catalogue.GetTool", "tool name is empty");
							}
						}
						break;
					default:
						er = new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand,"ServerIpp.Server.Catalogue.GetTool");
						break;
				}
				// Either the error or the tool response goes out, then Complete.
				if (rd != null)
				{
					if (er != null)
					{
						rd(er);
					}
					else if (tr != null)
					{
						rd(tr);
					}
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
			else
			{
				if (rd != null)
				{
					rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions,"ServerIpp.Server.Catalogue.GetTool"));
					rd(new Response(cmd.getTag(), responseNameType.Complete));
				}
			}
		}
		#endregion

		#region Internal plugin logic
		/// <summary>
		/// executed by transaction in sync with cmm
		/// </summary>
		/// <param name="ti"></param>
		/// <param name="t"></param>
		protected override void Execute(TransactionInternal ti, Transaction t)
		{
		}

		/// <summary>
		/// Catalogue transactions acquire nothing from the machine; null is returned to the base
		/// manager.
		/// </summary>
		protected override Response Acquire(TransactionInternal ti, Transaction t, Response r)
		{
			return null;
		}

		/// <summary>
		/// Adds UnDefTool, BaseTool, NoTool and RefTool if they are missing and never replaces an
		/// existing entry, so a stored tool under one of these names keeps its own settings.
		/// Callers call it lazily whenever they find one of the four missing.
		/// </summary>
		private void LoadPredefinedTools()
		{
			if (!this.config.Tools.ContainsKey("UnDefTool"))
			{
				// Each predefined tool is built with a null third argument and an empty array
				// where created tools receive their module names.
				Ktool.UnDef.Tool un = new Ktool.UnDef.Tool("UnDefTool", null, new string[0]);
				this.config.Tools.Add(un.Name, un);
			}
			if (!this.config.Tools.ContainsKey("BaseTool"))
			{
				Ktool.Base.Tool b = new Ktool.Base.Tool("BaseTool", null, new string[0]);
				this.config.Tools.Add(b.Name, b);
			}
			if (!this.config.Tools.ContainsKey("NoTool"))
			{
				Ktool.No.Tool t = new Ktool.No.Tool("NoTool", null, new string[0]);
				this.config.Tools.Add(t.Name, t);
				// NoTool gets its GoToPar speed and acceleration limits and active values after it
				// is added to the collection.
				t.GoToPar.Speed.Max = 500;
				t.GoToPar.Speed.Act = 300;
				t.GoToPar.Accel.Max = 200;
				t.GoToPar.Accel.Act = 100;
			}
			if (!this.config.Tools.ContainsKey("RefTool"))
			{
				Ktool.Ref.Tool rt = new Ktool.Ref.Tool("RefTool", null, new string[0]);
				this.config.Tools.Add(rt.Name, rt);
				// RefTool gets the same GoToPar values as NoTool, plus PtMeasPar speed and
				// acceleration values for point measurement.
				rt.GoToPar.Speed.Max = 500;
				rt.GoToPar.Speed.Act = 300;
				rt.GoToPar.Accel.Max = 200;
				rt.GoToPar.Accel.Act = 100;
				rt.PtMeasPar.Speed.Max = 100;
				rt.PtMeasPar.Speed.Act = 100;
				rt.PtMeasPar.Accel.Max = 100;
				rt.PtMeasPar.Accel.Act = 50;
			}
        }
		#endregion
	}
}
