using System;
using System.Runtime.InteropServices;

namespace Tangram
{
/// <remarks>FullName: Tangram.ITangramEvents_OnActualPositionEventHandler</remarks>
///<param name="coordinate">[In, MarshalAs(UnmanagedType.Interface)] Tangram.OleCoordinate coordinate</param>
[ComVisible(false)]
public delegate void ITangramEvents_OnActualPositionEventHandler([MarshalAs(UnmanagedType.Interface), In] OleCoordinate coordinate);

/// <remarks>FullName: Tangram.ITangramEvents_OnStatusChangedEventHandler</remarks>
///<param name="Status">[In] Tangram.TangramStatus Status</param>
[ComVisible(false)]
public delegate void ITangramEvents_OnStatusChangedEventHandler([In] TangramStatus Status);

/// <remarks>FullName: Tangram.ITangramEvents_OnEndOfProgramEventHandler</remarks>
///<param name="OkStatus">[In] System.Boolean OkStatus</param>
///<param name="DBPath">[In, MarshalAs(UnmanagedType.BStr)] System.String DBPath</param>
///<param name="inspectionID">[In] System.Int32 inspectionID</param>
///<param name="errCode">[In] System.Int32 errCode</param>
[ComVisible(false)]
public delegate void ITangramEvents_OnEndOfProgramEventHandler([In] bool OkStatus, [MarshalAs(UnmanagedType.BStr), In] string DBPath, [In] int inspectionID, [In] int errCode);

/// <remarks>FullName: Tangram.ITangramEvents_OnExecutionStartedEventHandler</remarks>
///<param name="DBPath">[In, MarshalAs(UnmanagedType.BStr)] System.String DBPath</param>
[ComVisible(false)]
public delegate void ITangramEvents_OnExecutionStartedEventHandler([MarshalAs(UnmanagedType.BStr), In] string DBPath);

/// <remarks>FullName: Tangram.ITangramEvents_OnMessageEventHandler</remarks>
///<param name="messageID">[In, MarshalAs(UnmanagedType.BStr)] System.String messageID</param>
///<param name="prompt">[In, MarshalAs(UnmanagedType.BStr)] System.String prompt</param>
///<param name="title">[In, MarshalAs(UnmanagedType.BStr)] System.String title</param>
///<param name="buttons">[In] Tangram.MessageButtons buttons</param>
///<param name="icon">[In] Tangram.MessageIcons icon</param>
///<param name="retValue">[Out] Tangram.MessageAnswer retValue</param>
///<param name="handled">[Out] System.Boolean handled</param>
[ComVisible(false)]
public delegate void ITangramEvents_OnMessageEventHandler([MarshalAs(UnmanagedType.BStr), In] string messageID, [MarshalAs(UnmanagedType.BStr), In] string prompt, [MarshalAs(UnmanagedType.BStr), In] string title, [In] MessageButtons buttons, [In] MessageIcons icon, out MessageAnswer retValue, out bool handled);

/// <remarks>FullName: Tangram.ITangramEvents_OnInputChangedEventHandler</remarks>
///<param name="armID">[In] System.Int32 armID</param>
///<param name="maskIndex">[In, ComAliasName("Tangram.BitIndex")] System.Int32 maskIndex</param>
///<param name="previousMask">[In] System.Int32 previousMask</param>
///<param name="bitMask">[In] System.Int32 bitMask</param>
[ComVisible(false)]
public delegate void ITangramEvents_OnInputChangedEventHandler([In] int armID, [ComAliasName("Tangram.BitIndex"), In] int maskIndex, [In] int previousMask, [In] int bitMask);

/// <remarks>FullName: Tangram.ITangramEvents_OnConnectedEventHandler</remarks>
[ComVisible(false)]
public delegate void ITangramEvents_OnConnectedEventHandler();

/// <remarks>FullName: Tangram.ITangramEvents_OnDisconnectingEventHandler</remarks>
[ComVisible(false)]
public delegate void ITangramEvents_OnDisconnectingEventHandler();

/// <remarks>FullName: Tangram.ITangramEvents_OnExecutionProgressEventHandler</remarks>
///<param name="Index">[In] System.Int32 Index</param>
///<param name="Step">[In] System.Int32 Step</param>
///<param name="StepCount">[In] System.Int32 StepCount</param>
[ComVisible(false)]
public delegate void ITangramEvents_OnExecutionProgressEventHandler([In] int Index, [In] int Step, [In] int StepCount);
}
