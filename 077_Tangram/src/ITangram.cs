using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Tangram
{
/// <summary>
/// Dispatch interface ITangramEvents
/// </summary>
[ComImport]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
[Guid("5E8F5A68-8C8A-4BB9-A459-67562B5BAC17")]
public interface ITangramEvents
{
	/// <remarks>[DispId(201)]</remarks>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(201)]
    void OnActualPosition([MarshalAs(UnmanagedType.Interface), In] OleCoordinate coordinate);

	/// <remarks>[DispId(202)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(202)]
    void OnStatusChanged(
        [In] TangramStatus Status);

	/// <remarks>[DispId(203)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(203)]
    void OnEndOfProgram(
		[In] bool OkStatus,
        [MarshalAs(UnmanagedType.BStr), In] string DBPath,
        [In] int inspectionID,
        [In] int errCode);

	/// <remarks>[DispId(204)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(204)]
    void OnExecutionStarted([MarshalAs(UnmanagedType.BStr), In] string DBPath);

	/// <remarks>[DispId(205)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(205)]
    void OnMessage(
        [MarshalAs(UnmanagedType.BStr), In] string messageID,
        [MarshalAs(UnmanagedType.BStr), In] string prompt,
        [MarshalAs(UnmanagedType.BStr), In] string title,
        [In] MessageButtons buttons,
        [In] MessageIcons icon,
        out MessageAnswer retValue,
        out bool handled);

	/// <remarks>[DispId(206)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(206)]
    void OnInputChanged(
		[In] int armID,
        [ComAliasName("Tangram.BitIndex"), In] int maskIndex,
        [In] int previousMask,
        [In] int bitMask);

	/// <remarks>[DispId(207)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(207)]
    void OnConnected();

	/// <remarks>[DispId(208)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(208)]
    void OnDisconnecting();

	/// <remarks>[DispId(209)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(209)]
    void OnExecutionProgress(
        [In] int Index,
        [In] int Step,
        [In] int StepCount);
}

/// <summary>
/// Interface ITangram
/// Dual Interface
/// </summary>
[ComImport]
[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
[Guid("25EA6556-BDD1-442A-9FA8-672A5C055852")]
public interface ITangram
{
    /// <remarks>[DispId(201)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(201)]
    bool Connect();

    /// <remarks>[DispId(202)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(202)]
    bool Disconnect();

    /// <remarks>[DispId(203)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(203)]
    bool Home();

    /// <remarks>[DispId(206)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(206)]
    Array ListProject();

    /// <remarks>[DispId(208)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(208)]
    Array ListPartProgram([MarshalAs(UnmanagedType.BStr), In] string projectName);

    /// <remarks>[DispId(204)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(204)]
    bool LoadProject([MarshalAs(UnmanagedType.BStr), In] string name);

    /// <remarks>[DispId(205)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(205)]
    bool LoadPartProgram([MarshalAs(UnmanagedType.BStr), In] string name);

    /// <remarks>[DispId(209)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(209)]
    bool RunPartProgram([In] int mode);

    /// <remarks>[DispId(210)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(210)]
    void StopPartProgram();

    /// <remarks>[DispId(219)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(219)]
    void Close();

    /// <remarks>[DispId(220)]</remarks>
    [SpecialName]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(220)]
    [return: MarshalAs(UnmanagedType.Interface)]
    OleTools get_Tools([MarshalAs(UnmanagedType.Struct), In] object armID);

    /// <remarks>[DispId(222)]</remarks>
    [SpecialName]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(222)]
    [return: MarshalAs(UnmanagedType.Interface)]
    OleProject get_Projects(
        [MarshalAs(UnmanagedType.Struct), In] object Index);

    /// <remarks>[DispId(223)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(223)]
    Array ListTools([In] int armID);

    /// <remarks>[DispId(224)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(224)]
    bool Save();

    /// <remarks>[DispId(225)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(225)]
    Array ListElements([MarshalAs(UnmanagedType.BStr), In] string projectName);

    /// <remarks>[DispId(221)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(221)]
    void ActualsToNominals(
        [MarshalAs(UnmanagedType.Struct), In] object projectName,
        [MarshalAs(UnmanagedType.Struct), In] object ElementName,
        [In] int FieldID);

    /// <remarks>[DispId(226)]</remarks>
    [SpecialName]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(226)]
    [return: MarshalAs(UnmanagedType.Interface)]
    OleTemperatures get_Temperatures([In] int armID);

    /// <remarks>[DispId(227)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(227)]
    bool ImportDMISFile([MarshalAs(UnmanagedType.BStr), In] string filePath);

    /// <remarks>[DispId(228)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(228)]
    bool ImportDMISContent(
        [MarshalAs(UnmanagedType.Interface), In] OleTangramStrings source);

    /// <remarks>[DispId(230)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(230)]
    void CloseProject([In] bool AskToSave);

    /// <remarks>[DispId(231)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(231)]
    bool AppendDMISFile(
        [MarshalAs(UnmanagedType.BStr), In] string filePath,
        [MarshalAs(UnmanagedType.BStr), In] string progName);

    /// <remarks>[DispId(232)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(232)]
    bool AppendDMISContent(
        [MarshalAs(UnmanagedType.Interface), In] OleTangramStrings source,
        [MarshalAs(UnmanagedType.BStr), In] string progName);

    /// <remarks>[DispId(233)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(233)]
    bool GetRefSysMat(
        [MarshalAs(UnmanagedType.BStr), In] string refsysName,
        [MarshalAs(UnmanagedType.Interface)] out OleDirection X,
        [MarshalAs(UnmanagedType.Interface)] out OleDirection Y,
        [MarshalAs(UnmanagedType.Interface)] out OleDirection Z,
        [MarshalAs(UnmanagedType.Interface)] out OleCoordinate T);

    /// <remarks>[DispId(234)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(234)]
    bool GetElementActual(
        [MarshalAs(UnmanagedType.BStr), In] string ElementName,
        [In] int fieldEnum,
        [MarshalAs(UnmanagedType.BStr), In] string refsysName,
        out double Value);

    /// <remarks>[DispId(235)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(235)]
    bool CreateNewProject([MarshalAs(UnmanagedType.BStr), In] string projName);

    /// <remarks>[DispId(236)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(236)]
    bool CreateNewProgram([MarshalAs(UnmanagedType.BStr), In] string programName);

    /// <remarks>[DispId(237)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(237)]
    bool GetMeasuredPoints(
        [MarshalAs(UnmanagedType.BStr), In] string meaElName,
        [In] bool compensated,
        [MarshalAs(UnmanagedType.BStr), In] string refsysName,
        [MarshalAs(UnmanagedType.Interface)] out OleMeasuredPoints points);

    /// <remarks>[DispId(238)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(238)]
    bool SetRefSysMat(
        [MarshalAs(UnmanagedType.BStr), In] string setRefName,
        [MarshalAs(UnmanagedType.Interface), In] OleDirection X,
        [MarshalAs(UnmanagedType.Interface), In] OleDirection Y,
        [MarshalAs(UnmanagedType.Interface), In] OleDirection Z,
        [MarshalAs(UnmanagedType.Interface), In] OleCoordinate T);

    /// <remarks>[DispId(239)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(239)]
    bool PausePartProgram();

    /// <remarks>[DispId(240)]</remarks>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(240)]
    bool ContinuePartProgram();
}
}
