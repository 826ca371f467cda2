/*
 * Builds the server from twelve internal components and connects them in the constructor through
 * events and query hooks. Commands from the host enter through i_Execute and the lifecycle
 * methods, which are all passed to cmdm. cmdm fans them out as events that travel through tool,
 * mover and wpcm toward the driver. Requests bound for the driver leave wpcm as o_Wpc* events and
 * are re-raised by this class's own o_Wpc* events; driver notifications come back through the
 * i_Wpc* methods into wpcm. Replies, errors and positions return to the host through o_EnqE,
 * o_Error and o_ActualPosition, so events raised before the host subscribes are dropped.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using System;
using System.Linq;
using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
  /// <summary>
  /// Main component of server to map external commands to internal messages
  /// Implements IServer
  /// </summary>
  public class Server : IServer
  {
    /// <summary>
    /// Entry point for every command: the host's load, start, stop and execute calls are passed
    /// only to cmdm, which rebroadcasts them as events to the other components.
    /// </summary>
    private ICommandManager cmdm;
    /// <summary>
    /// Answers the IsInSession query for errm, evtm, tool, mover and tchg, and passes session start
    /// and end on to wpcm, csym, tchg and ctlg.
    /// </summary>
    private ISessionManager sssm;
    /// <summary>
    /// The only component wired to the driver side: its o_Wpc* requests are relayed outward by this
    /// class, each i_Wpc* call from the driver is handed to it, and it answers the IsHomed and
    /// IsUserEnabled queries.
    /// </summary>
    private IWPCServerManager wpcm;
    /// <summary>
    /// Collects o_Error from each of the other eleven components, supplies the
    /// IsClearAllErrorsNeeded answer to tool, mover and tchg, and is the only source of this
    /// class's o_Error.
    /// </summary>
    private IErrorsManager errm;
    private IDaemonManger daem;
    /// <summary>
    /// Keeps the coordinate-system state: it reads tool offsets and direction through its get*
    /// hooks and publishes actual positions to this class and to daem.
    /// </summary>
    private ICoordSystemManager csym;
    private ITool tool;
    /// <summary>
    /// Sits between tool and wpcm on the move, measure, home, calibrate and qualify paths, and is
    /// given the session, user-enabled, homed and clear-errors hooks.
    /// </summary>
    private IMover mover;
    private IToolChanger tchg;
    private IEventsManager evtm;
    private IPropertiesManager propm;
    private ICatalogue ctlg;

    /// <summary>
    /// Default constructor
    /// </summary>
    public Server()
    {
      // create
      cmdm = new CommandManager();
      sssm = new SessionManager();
      wpcm = new WPCServerManager();
      errm = new ErrorsManager();
      daem = new DaemonManager();
      csym = new CoordSystemManager();
      tool = new Tool();
      mover = new Mover();
      tchg = new ToolChanger();
      evtm = new EventsManager();
      propm = new PropertiesManager();
      ctlg = new Catalogue();

      // two way connect
      cmdm.o_Execute += cm_o_Execute;
      // Unload handshake: each of the eight components subscribed to o_Unload reports back to
      // cmdm.i_Unloaded, and cmdm's own o_Unloaded reaches i_Unloaded below, which tells the host.
      cmdm.o_Unloaded += i_Unloaded;
      cmdm.o_Load += sssm.i_Load;
      cmdm.o_Load += wpcm.i_Load;
      cmdm.o_Load += errm.i_Load;
      cmdm.o_Load += tool.i_Load;
      cmdm.o_Load += mover.i_Load;
      cmdm.o_Load += tchg.i_Load;
      cmdm.o_Load += propm.i_Load;
      cmdm.o_Load += ctlg.i_Load;
      cmdm.o_Unload += sssm.i_Unload;
      cmdm.o_Unload += wpcm.i_Unload;
      cmdm.o_Unload += errm.i_Unload;
      cmdm.o_Unload += tool.i_Unload;
      cmdm.o_Unload += mover.i_Unload;
      cmdm.o_Unload += tchg.i_Unload;
      cmdm.o_Unload += propm.i_Unload;
      cmdm.o_Unload += ctlg.i_Unload;
      sssm.o_Unloaded += cmdm.i_Unloaded;
      wpcm.o_Unloaded += cmdm.i_Unloaded;
      errm.o_Unloaded += cmdm.i_Unloaded;
      tool.o_Unloaded += cmdm.i_Unloaded;
      mover.o_Unloaded += cmdm.i_Unloaded;
      tchg.o_Unloaded += cmdm.i_Unloaded;
      propm.o_Unloaded += cmdm.i_Unloaded;
      ctlg.o_Unloaded += cmdm.i_Unloaded;
      // Start and Stop reach all eleven non-command components, including daem, csym and evtm,
      // which get no Load or Unload event.
      cmdm.o_Start += sssm.i_Start;
      cmdm.o_Start += wpcm.i_Start;
      cmdm.o_Start += errm.i_Start;
      cmdm.o_Start += daem.i_Start;
      cmdm.o_Start += csym.i_Start;
      cmdm.o_Start += tool.i_Start;
      cmdm.o_Start += mover.i_Start;
      cmdm.o_Start += tchg.i_Start;
      cmdm.o_Start += evtm.i_Start;
      cmdm.o_Start += propm.i_Start;
      cmdm.o_Start += ctlg.i_Start;
      cmdm.o_Stop += sssm.i_Stop;
      cmdm.o_Stop += wpcm.i_Stop;
      cmdm.o_Stop += errm.i_Stop;
      cmdm.o_Stop += daem.i_Stop;
      cmdm.o_Stop += csym.i_Stop;
      cmdm.o_Stop += tool.i_Stop;
      cmdm.o_Stop += mover.i_Stop;
      cmdm.o_Stop += tchg.i_Stop;
      cmdm.o_Stop += evtm.i_Stop;
      cmdm.o_Stop += propm.i_Stop;
      cmdm.o_Stop += ctlg.i_Stop;
      cmdm.o_Error += errm.i_Error;
      sssm.o_Error += errm.i_Error;
      wpcm.o_Error += errm.i_Error;
      daem.o_Error += errm.i_Error;
      csym.o_Error += errm.i_Error;
      tool.o_Error += errm.i_Error;
      mover.o_Error += errm.i_Error;
      tchg.o_Error += errm.i_Error;
      evtm.o_Error += errm.i_Error;
      propm.o_Error += errm.i_Error;
      ctlg.o_Error += errm.i_Error;
      // The single route for errors to the host: errm re-raises what it collected, and em_o_Error
      // forwards it to o_Error.
      errm.o_Error += em_o_Error;
      cmdm.o_Status += errm.i_Status ;

      // startsession
      cmdm.o_StartSession += sssm.i_StartSession;
      cmdm.o_EndSession += sssm.i_EndSession;
      cmdm.o_GetMachineClass += sssm.i_GetMachineClass;
      cmdm.o_GetDMEVersion += sssm.i_GetDMEVersion;
      // Session start and end first pass through sssm, which then notifies wpcm, csym, tchg and
      // ctlg; tchg and ctlg take them on their generic i_Command handler.
      sssm.o_StartSession += wpcm.i_StartSession;
      sssm.o_EndSession += wpcm.i_EndSession;
      sssm.o_ClearAllErrors += errm.i_ClearAllErrors;
      sssm.o_StopAllDaemons += daem.i_StopAllDaemons;
      sssm.o_OnPtMeasReport += evtm.i_OnPtMeasReport;
      // Scan-report settings from sssm are delivered to the same evtm handler as point-measurement
      // reports.
      sssm.o_OnScanReport += evtm.i_OnPtMeasReport;
      sssm.o_StartSession += csym.i_StartSession;
      sssm.o_EndSession += csym.i_EndSession;
      sssm.o_StartSession += tchg.i_Command;
      sssm.o_EndSession += tchg.i_Command;
      sssm.o_StartSession += ctlg.i_Command;
      sssm.o_EndSession += ctlg.i_Command;
      // Completion path of a move or measurement: wpcm raises it, mover passes it to tool, tool to
      // evtm, and evtm enqueues the reply that leaves through o_EnqE.
      wpcm.o_GoTo += mover.i_GoToEvt;
      wpcm.o_PtMeas += mover.i_PtMeasEvt;
      wpcm.o_KeyPressed += evtm.i_KeyPressed;
      wpcm.o_Status += errm.i_Status;

      // handle unsolicited errors
      errm.o_UnsolicitedError += evtm.i_UnsolicitedError;

      // independent CMM events
      mover.o_GoToEvt += tool.i_GoToEvt;
      mover.o_PtMeasEvt += tool.i_PtMeasEvt;

      // select CMM events
      tool.o_GoToEvt += evtm.i_GoTo;
      tool.o_PtMeasEvt += evtm.i_PtMeas;

      // stuff from eventsmanager to LabView
      evtm.o_EnqE += evtm_o_EnqE;
      // Lets evtm ask sssm whether a session is open when it decides what to enqueue.
      evtm.IsInSession += sssm.ro_IsInSession;

      // inform CsysManager of actual position events
      wpcm.o_ActualPosition += csym.i_ActualPositionEvt;

      // save the actual position
      csym.o_ActualPosition += csym_o_ActualPosition;
      // trigger daemon event
      csym.o_ActualPosition += daem.i_ActualPositionEvt;

      // daemons and report formats
      cmdm.o_StopDaemon += daem.i_StopDaemon;
      // Move reports are handled by daem, which also receives each actual-position event from
      // csym; point-measurement reports go to evtm.
      cmdm.o_OnMoveReport += daem.i_OnMoveReport;
      cmdm.o_OnPtMeasReport += evtm.i_OnPtMeasReport;

      // abort clears all errors
      cmdm.o_Abort += errm.i_Abort;
      // Abort runs cmdm to errm to wpcm, so errm handles the abort before the controller side sees
      // it.
      errm.o_Abort += wpcm.i_Abort;

      // clear all errors
      cmdm.o_ClearAllErrors += errm.i_ClearAllErrors;

      // get errors
      cmdm.o_GetErrorInfo += errm.i_GetErrorInfo;
      cmdm.o_GetErrStatus += errm.i_GetErrStatus;
      cmdm.o_GetXtdErrStatus += errm.i_GetXtdErrStatus;

      // call in
      errm.IsHomed += wpcm.ro_IsHomed;
      errm.IsInSession += sssm.ro_IsInSession;
      errm.IsUserEnabled += wpcm.ro_IsUserEnabled;

      // prop
      cmdm.o_Prop += propm.i_Prop;

      // property manager figures out what to do with acquire
      propm.o_ToolProp += tool.i_Prop;

      // property manager figures out what to do with foundtool
      propm.o_FoundToolProp += tchg.i_Command;

      // property manager figures out what to do with config get/set
      propm.o_ConfigurationProp += wpcm.i_Prop;

      // property manager figures out what to do with catalogue
      propm.o_CatalogueProp += ctlg.i_Command;

      // Home first, rule applied, else pass to
      // wpcm.i_Home
      cmdm.o_Home += mover.i_Home;
      cmdm.o_IsHomed += mover.i_IsHomed;

      // Home path: cmdm to mover, which applies its rule and can consult wpcm's homed state
      // through IsHomed before passing the request to wpcm.
      mover.o_Home += wpcm.i_Home;

      mover.IsHomed += wpcm.ro_IsHomed;

      // relay disableuser enableuser isuserenabled to mover
      cmdm.o_DisableUser += mover.i_DisableUser;
      cmdm.o_EnableUser += mover.i_EnableUser;
      cmdm.o_IsUserEnabled += mover.i_IsUserEnabled;
      
      // setup goto path
      cmdm.o_GoTo += tool.i_GoTo;
      cmdm.o_PtMeas += tool.i_PtMeas;
      tool.IsClearAllErrorsNeeded += errm.ro_IsClearAllErrorsNeeded;
      tool.IsInSession += sssm.ro_IsInSession;
      // Request path for a move: cmdm to tool, tool to mover, mover to wpcm, and wpcm raises
      // o_WpcGoTo, which wpcm_o_WpcGoTo relays to the host.
      tool.o_GoTo += mover.i_GoTo;

      // ulgl
      mover.o_Get += csym.i_Get;

      // for moving the baselevel of coordinated system after a qualifytool
      mover.o_CsyTransform += csym.i_CsyTransform;

      // cmds -> mover
      // internal events
      mover.o_GoTo += wpcm.i_GoTo;
      mover.o_DisableUser += wpcm.i_DisableUser;
      mover.o_EnableUser += wpcm.i_EnableUser;
      mover.IsClearAllErrorsNeeded += errm.ro_IsClearAllErrorsNeeded;
      mover.IsInSession += sssm.ro_IsInSession;
      mover.IsUserEnabled += wpcm.ro_IsUserEnabled;
      // coordsys manager queries
      csym.getOffsetX += tool.ro_OffsetX;
      // csym pulls the current tool offset, direction and ER from tool through these hooks instead
      // of receiving them as events.
      csym.getOffsetY += tool.ro_OffsetY;
      csym.getOffsetZ += tool.ro_OffsetZ;
      csym.getI += tool.ro_DirI;
      csym.getJ += tool.ro_DirJ;
      csym.getK += tool.ro_DirK;
      csym.getER += tool.ro_ER;
      // passthrough set offsets automatically
      cmdm.o_Get += tool.i_Get;
      cmdm.o_Calibrate += tool.i_Calibrate;
      cmdm.o_Qualify += tool.i_Qualify;
      cmdm.o_IsAlignable += tool.i_IsAlignable;
      // Get requests go from cmdm to tool and then to csym.
      tool.o_Get += csym.i_Get;
      tool.o_Calibrate += mover.i_Calibrate;
      tool.o_Qualify += mover.i_Qualify;
      mover.o_Calibrate += wpcm.i_Calibrate;
      mover.o_Qualify += wpcm.i_Qualify;
      // data collect
      cmdm.o_DataAcquire += tool.i_DataAcquire;
      cmdm.o_DeleteAcquisition += tool.i_DeleteAcquisition;
      cmdm.o_DeleteAllAcquisitions += tool.i_DeleteAllAcquisitions;
      cmdm.o_DelRawDataFile += tool.i_DelRawDataFile;
      cmdm.o_GetRawDataFile += tool.i_GetRawDataFile;
      // Measurement requests follow the same chain as moves: tool to mover to wpcm.
      tool.o_PtMeas += mover.i_PtMeas;
      mover.o_PtMeas += wpcm.i_PtMeas;

      // toolchanger stuff
      cmdm.o_SetTool += tchg.i_Command;
      cmdm.o_ChangeTool += tchg.i_Command;
      cmdm.o_FindTool += tchg.i_Command;
      cmdm.o_GetChangeToolAction += tchg.i_Command;
      tchg.o_SetTool += tool.i_SetTool;
      tchg.o_AlignTool += wpcm.i_AlignTool;
      // Align-tool requests reach wpcm both from tchg and straight from cmdm.
      cmdm.o_AlignTool += wpcm.i_AlignTool;
      tchg.IsInSession += sssm.ro_IsInSession;
      tchg.IsClearAllErrorsNeeded += errm.ro_IsClearAllErrorsNeeded;
      tchg.o_GetTool += ctlg.i_Command;

      // passthough setting the tool directly in the wpcmanager and csysmanager
      // -> it works for go to etc but setting the offsets directly is not
      // possible like this
      tool.o_SetTool += wpcm.i_SetTool;
      tool.o_CsyTransform += csym.i_CsyTransform;
      // Property changes raised by tool are applied in wpcm, next to the tool set through
      // o_SetTool and the transform sent to csym.
      tool.o_Prop += wpcm.i_Prop;

      // catalogue
      cmdm.o_EnumJoints += ctlg.i_Command;
      cmdm.o_EnumModules += ctlg.i_Command;
      cmdm.o_EnumTools += ctlg.i_Command;
      cmdm.o_SelectJoint += ctlg.i_Command;
      cmdm.o_SelectModule += ctlg.i_Command;
      cmdm.o_SelectTool += ctlg.i_Command;
      cmdm.o_CreateJoint += ctlg.i_Command;
      cmdm.o_CreateModule += ctlg.i_Command;
      cmdm.o_CreateTool += ctlg.i_Command;
      cmdm.o_DeleteJoint += ctlg.i_Command;
      cmdm.o_DeleteModule += ctlg.i_Command;
      cmdm.o_DeleteTool += ctlg.i_Command;
      cmdm.o_CalculateJoint += ctlg.i_Command;
      cmdm.o_CalculateModule += ctlg.i_Command;
      cmdm.o_CalculateTool += ctlg.i_Command;

      // as a service to application apps send controller send to
      // the wpcmanager
      cmdm.o_ControllerSend += wpcm.i_ControllerSend;

      // structure driver->server:
      // server->wpcm->ctlm->drvm->driver
      // so for convenience and later code streamlining this part
      // is remapped back to wppcm
      wpcm.o_WpcStart += wpcm_o_WpcStart;
      // Each wpcm request is bound to a private relay that re-raises it on the public event of the
      // same name.
      wpcm.o_WpcStop += wpcm_o_WpcStop;
      wpcm.o_WpcStartSession += wpcm_o_WpcStartSession;
      wpcm.o_WpcEndSession += wpcm_o_WpcEndSession;
      wpcm.o_WpcAbort += wpcm_o_WpcAbort;
      wpcm.o_WpcSetMode += wpcm_o_WpcSetMode;
      wpcm.o_WpcHome += wpcm_o_WpcHome;
      wpcm.o_WpcGoTo += wpcm_o_WpcGoTo;
      wpcm.o_WpcPtMeas += wpcm_o_WpcPtMeas;
      wpcm.o_WpcCalibrate += wpcm_o_WpcCalibrate;
      wpcm.o_WpcQualify += wpcm_o_WpcQualify;
      wpcm.o_WpcAlignTool += wpcm_o_WpcAlignTool;
      wpcm.o_WpcSetTool += wpcm_o_WpcSetTool;
      wpcm.o_WpcGetProp += wpcm_o_WpcGetProp;
      wpcm.o_WpcEnumAllProp += wpcm_o_WpcEnumAllProp;
      wpcm.o_WpcEnumProp += wpcm_o_WpcEnumProp;
      wpcm.o_WpcSetProp += wpcm_o_WpcSetProp;
      wpcm.o_WpcControllerSend += wpcm_o_WpcControllerSend;
    }    

    /// <summary>
    /// Converts a position response from csym into three plain coordinates for the host.
    /// </summary>
    private void csym_o_ActualPosition(Response r)
    {
      // An axis the response does not carry is reported as 0; for example, a response with X 10
      // and Y 20 but no Z raises (10, 20, 0).
      double actx = 0, acty = 0, actz = 0;
      // A response that is not a PtMeasEResponse raises nothing.
      PtMeasEResponse mer = r as PtMeasEResponse;
      if (mer != null)
      {
        // Get actual x from last actual position event
        if (mer.getHasX())
        {
          actx = mer.getX();
        }

        // Get actual y
        if (mer.getHasY())
        {
          acty = mer.getY();
        }

        // Get actual z
        if (mer.getHasZ())
        {
          actz = mer.getZ();
        }

        // o_ActualPosition
        if (o_ActualPosition != null)
        {
          o_ActualPosition(actx, acty, actz);
        }
      }
    }

    /// <summary>
    /// Hands each reply queued by evtm to the host unchanged.
    /// </summary>
    private void evtm_o_EnqE(Response r)
    {
      if (o_EnqE != null)
      {
        o_EnqE(r);
      }      
    }

    private void em_o_Error(string err)
    {
      if (o_Error != null)
      {
        o_Error(err);
      }
    }

    /// <summary>
    /// Raised when cmdm has a transaction ready for the host; with no subscriber the transaction is
    /// dropped.
    /// </summary>
    private void cm_o_Execute(Transaction t)
    {
      if (o_Execute != null)
      {
        o_Execute(t);
      }
    }


    /// <summary>
    /// Load and the other lifecycle calls reach the components only through cmdm's broadcast, so
    /// they run in the order the handlers were subscribed in the constructor.
    /// </summary>
    public void i_Load(string context)
    {
      cmdm.i_Load(context);
    }

    public void i_Unload()
    {
      cmdm.i_Unload();
    }

    /// <summary>
    /// Called through cmdm's o_Unloaded and public so the host receives the unload report with its
    /// name and context.
    /// </summary>
    public void i_Unloaded(string name, string context)
    {

      if (o_Unloaded != null)
      {
        o_Unloaded(name, context);
      }
    }

    public void i_Start()
    {
      cmdm.i_Start();
    }

    public void i_Stop()
    {
      cmdm.i_Stop();
    }

    public event Action<Response> o_EnqE;

    /// <summary>
    /// Hands the transaction to cmdm, which dispatches it to the o_* event of the matching command.
    /// </summary>
    public void i_Execute(Transaction t)
    {
      cmdm.i_Execute(t);
    }

    public event Action<string, string> o_Unloaded;

    public event Action<Transaction> o_Execute;
    public event Action<string> o_Error;
    /// <summary>
    /// Carries X, Y and Z from csym_o_ActualPosition, with missing axes set to 0.
    /// </summary>
    public event Action<double, double, double> o_ActualPosition;
    public event Action o_WpcStart;
    public event Action o_WpcStop;
    /// <summary>
    /// Unlike the other requests this one returns a bool, which defaults to false when no handler
    /// is attached.
    /// </summary>
    public event Func<bool> o_WpcStartSession;
    public event Func<RETURN_CODE> o_WpcEndSession;
    public event Func<RETURN_CODE> o_WpcHome;
    public event Func<CMM_MODES, RETURN_CODE> o_WpcSetMode;
    public event Func<RETURN_CODE> o_WpcAbort;
    public event Func<int, tCmcPosition, RETURN_CODE> o_WpcGoTo;
    public event Func<int, tCmcPosition, RETURN_CODE> o_WpcPtMeas;
    public event Func<string, string, RETURN_CODE> o_WpcSetProp;
    /// <summary>
    /// Handlers take a name and a ref string and return a RETURN_CODE, so the driver writes the
    /// property value into the caller's string.
    /// </summary>
    public event FuncRefStr o_WpcGetProp;
    public event FuncRefProp o_WpcEnumProp;
    public event FuncRefProp o_WpcEnumAllProp;
    public event Func<tTool, RETURN_CODE> o_WpcSetTool;
    public event Func<tCalibrationConfig, RETURN_CODE> o_WpcCalibrate;
    public event Func<tCalibrationConfig, RETURN_CODE> o_WpcQualify;
    public event Func<tAlignment, RETURN_CODE> o_WpcAlignTool;
    public event FuncRefStr o_WpcControllerSend;

    private void wpcm_o_WpcStart()
    {
      if (o_WpcStart != null)
      {
        o_WpcStart();
      }
    }

    private void wpcm_o_WpcStop()
    {
      if (o_WpcStop != null)
      {
        o_WpcStop();
      }
    }

    /// <summary>
    /// Each relay returns rcUnspecified when no host handler is attached; if several are attached,
    /// a multicast delegate returns the last handler's result.
    /// </summary>
    private RETURN_CODE wpcm_o_WpcQualify(tCalibrationConfig config)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcQualify != null)
      {
        res = o_WpcQualify(config);
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcCalibrate(tCalibrationConfig config)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcCalibrate != null)
      {
        res = o_WpcCalibrate(config);
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcPtMeas(int tag, tCmcPosition pt)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcPtMeas != null)
      {
        res = o_WpcPtMeas(tag, pt);
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcGoTo(int tag, tCmcPosition pt)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcGoTo != null)
      {
        res = o_WpcGoTo(tag, pt);
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcHome()
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcHome != null)
      {
        res = o_WpcHome();
      }
      return res;
    }

    

    private RETURN_CODE wpcm_o_WpcSetMode(CMM_MODES modeID)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcSetMode != null)
      {
        res = o_WpcSetMode(modeID) ;
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcAbort()
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcAbort != null)
      {
        res = o_WpcAbort();
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcEndSession()
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcEndSession != null)
      {
        res = o_WpcEndSession();
      }
      return res;
    }

    /// <summary>
    /// With no host handler, session start reports false to wpcm.
    /// </summary>
    private bool wpcm_o_WpcStartSession()
    {
      bool res = false;
      if (o_WpcStartSession != null)
      {
        res = o_WpcStartSession();
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcAlignTool(tAlignment alignment)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcAlignTool != null)
      {
        res =  o_WpcAlignTool(alignment);
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcSetTool(tTool tool)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcSetTool != null)
      {
        res = o_WpcSetTool(tool);
      }
      return res;
    }

    /// <summary>
    /// The ref parameter passes through the host handler, so a value it writes reaches the original
    /// caller in wpcm.
    /// </summary>
    private RETURN_CODE wpcm_o_WpcGetProp(string name, ref string value)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcGetProp != null)
      {
        res = o_WpcGetProp(name, ref value);
      }
      return res;
    }

    /// <summary>
    /// The host may replace or fill the props array through the ref parameter; the result is
    /// visible to wpcm after the call.
    /// </summary>
    private RETURN_CODE wpcm_o_WpcEnumAllProp(string name, ref tProperty[] props)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcEnumAllProp != null)
      {
        res = o_WpcEnumAllProp(name, ref props);
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcEnumProp(string name, ref tProperty[] props)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcEnumProp != null)
      {
        res = o_WpcEnumProp(name, ref props);
      }
      return res;
    }

    private RETURN_CODE wpcm_o_WpcSetProp(string name, string value)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcSetProp != null)
      {
        res = o_WpcSetProp(name, value);
      }
      return res;
    }

    /// <summary>
    /// The controller's reply is written back through the ref response to the caller in wpcm,
    /// together with the return code.
    /// </summary>
    private RETURN_CODE wpcm_o_WpcControllerSend(string request, ref string response)
    {
      RETURN_CODE res = RETURN_CODE.rcUnspecified;
      if (o_WpcControllerSend != null)
      {
        res = o_WpcControllerSend(request, ref response);
      }
      return res;
    }

    // to wpc manager
    public void i_WpcModeChanged(CMM_MODES mode)
    {
      // Every driver notification below is passed straight to wpcm, which turns it into internal
      // events such as the actual position for csym.
      wpcm.i_WpcModeChanged(mode);
    }

    public void i_WpcActualPosition(tCmcPosition position)
    {
      wpcm.i_WpcActualPosition(position);
    }

    public void i_WpcError(CMM_ERROR error)
    {
      wpcm.i_WpcError(error);
    }

    public void i_WpcKeyPressed(string key)
    {
      wpcm.i_WpcKeyPressed(key);
    }

    public void i_WpcHomeStatus(CMM_HOME_STATUS status)
    {
      wpcm.i_WpcHomeStatus(status);
    }

    public void i_WpcGoTo(int tag, EOM_STATUS status, tCmcPosition point)
    {
      wpcm.i_WpcGoTo(tag, status, point);
    }

    /// <summary>
    /// Measured probe points go to wpcm, which starts the completion path through mover, tool and
    /// evtm.
    /// </summary>
    public void i_WpcPtMeas(int tag, MEAS_STATUS status, tProbePoint[] points)
    {
      wpcm.i_WpcPtMeas(tag, status, points);
    }

    public void i_WpcUnexpectedError(string err)
    {
      wpcm.i_WpcUnexpectedError(err);
    }

    public void i_WpcCalibrated(CALIB_RETURN_CODE status, tCalibrationResult result)
    {
      wpcm.i_WpcCalibrated(status, result);
    }

    public void i_WpcQualified(CALIB_RETURN_CODE status, tCalibrationResult result)
    {
      wpcm.i_WpcQualified(status, result);
    }

    public void i_WpcToolAligned(CMM_ALIGN_STATUS status)
    {
      wpcm.i_WpcToolAligned(status);
    }

    /// <summary>
    /// Abort completion is reported to wpcm like the other driver replies.
    /// </summary>
    public void i_WpcAborted(CMM_ABORT_STATUS status)
    {
      wpcm.i_WpcAborted(status);
    }
  }
}
