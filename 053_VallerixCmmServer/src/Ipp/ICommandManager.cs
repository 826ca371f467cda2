/*
 * Declares the hub that takes transactions in and exposes one event per command kind. Each of
 * these events is typed Action<Command, Action<Response>>, so a subscriber receives the command
 * together with the callback that carries its reply. Responses come back in through i_Response,
 * and status goes out on o_Status. Besides its own lifecycle calls, it raises manager events
 * (o_Start, o_Stop, o_Load, o_Unload). It takes i_Unloaded, whose two strings match those carried
 * by o_Unloaded, so it can hear when other components finish unloading.
 */
using System;
 
using Vallerix.Diagnostics;

using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface ICommandManager
    {
        void i_Load(string context);
        void i_Unload();
        // observers
        event Action<string, string> o_Unloaded;    

        // commands
        void i_Start();
        void i_Stop();
        // observers
        event Action< string > o_Error;
 
        /// <summary>
        /// i_Execute takes a Transaction, and o_Execute publishes a Transaction of the same type,
        /// so a subscriber can carry it on to the next stage.
        /// </summary>
        void i_Execute(Transaction t);
        event Action< Transaction > o_Execute;

        /// <summary>
        /// Takes a Response from elsewhere; it is the same type that each dispatch callback
        /// receives.
        /// </summary>
        void i_Response(Response r);

        // manager events
        event Action o_Start;
        event Action o_Stop;
        event Action< string > o_Load;
        event Action o_Unload;
        /// <summary>
        /// Takes the name and context of a component that finished unloading, matching the two
        /// string arguments that o_Unloaded carries.
        /// </summary>
        void i_Unloaded(string name, string context);
        event Action< Response > o_Status;  

        // runtime daemon mgt
        event Action< Command, Action<Response> > o_Abort;
        /// <summary>
        /// These events return void, so the paired Action&lt;Response&gt; callback is the only path
        /// shown for a handler's reply to travel back to the sender.
        /// </summary>
        event Action< Command, Action<Response> > o_StopDaemon;
        event Action< Command, Action<Response> > o_OnMoveReport;
        event Action< Command, Action<Response> > o_OnPtMeasReport;
        event Action< Command, Action<Response> > o_StartSession;
        event Action< Command, Action<Response> > o_EndSession;
        event Action< Command, Action<Response> > o_GetMachineClass;
        event Action< Command, Action<Response> > o_GetDMEVersion;
        event Action< Command, Action<Response> > o_ClearAllErrors;
        event Action< Command, Action<Response> > o_Get;
        event Action< Command, Action<Response> > o_GoTo;
        event Action< Command, Action<Response> > o_PtMeas;
        event Action< Command, Action<Response> > o_EnableUser;
        event Action< Command, Action<Response> > o_DisableUser;
        event Action< Command, Action<Response> > o_IsUserEnabled;
        event Action< Command, Action<Response> > o_DataAcquire;
        event Action< Command, Action<Response> > o_GetRawDataFile;
        event Action< Command, Action<Response> > o_DelRawDataFile;
        event Action< Command, Action<Response> > o_DeleteAcquisition;
        event Action< Command, Action<Response> > o_DeleteAllAcquisitions;
        event Action< Command, Action<Response> > o_Home;
        event Action< Command, Action<Response> > o_IsHomed;
        event Action< Command, Action<Response> > o_GetErrorInfo;
        event Action< Command, Action<Response> > o_GetErrStatus;
        event Action< Command, Action<Response> > o_GetXtdErrStatus;
        event Action< Command, Action<Response> > o_Calibrate;
        event Action< Command, Action<Response> > o_Qualify;
        event Action< Command, Action<Response> > o_IsAlignable;
        event Action< Command, Action<Response> > o_SetTool;
        event Action< Command, Action<Response> > o_ChangeTool;
        event Action< Command, Action<Response> > o_FindTool;
        event Action< Command, Action<Response> > o_GetChangeToolAction;
        event Action< Command, Action<Response> > o_AlignTool;
        event Action< Command, Action<Response> > o_EnumTools;
        event Action< Command, Action<Response> > o_Prop;
        event Action< Command, Action<Response> > o_EnumJoints;
        event Action< Command, Action<Response> > o_EnumModules;
        event Action< Command, Action<Response> > o_SelectJoint;
        event Action< Command, Action<Response> > o_SelectModule;
        event Action< Command, Action<Response> > o_SelectTool;
        event Action< Command, Action<Response> > o_CreateJoint;
        event Action< Command, Action<Response> > o_CreateModule;
        event Action< Command, Action<Response> > o_CreateTool;
        event Action< Command, Action<Response> > o_DeleteJoint;
        event Action< Command, Action<Response> > o_DeleteModule;
        event Action< Command, Action<Response> > o_DeleteTool;
        event Action< Command, Action<Response> > o_CalculateJoint;
        event Action< Command, Action<Response> > o_CalculateModule;
        event Action< Command, Action<Response> > o_CalculateTool;

        // ipp
        event Action< Command, Action<Response> > o_ControllerSend;
    }
}
