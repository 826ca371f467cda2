namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    // Interop types of the measuring program's type library that the other files name but do not
    // hold. Only what the files use is declared: the coclass interfaces (Ole*) over their default
    // interfaces, the interfaces that the coclasses implement, with the members those classes
    // define, and the program's object types that appear only as parameters.

    public interface OleTangram : ITangram, ITangramEvents_Event
    {
    }

    public interface OleTangramForAutomation : ITangramForAutomation, ITangramEvents_Event
    {
    }

    /// <summary>
    /// Event view of ITangramEvents; nothing here subscribes through it (the event sink
    /// implements ITangramEvents itself).
    /// </summary>
    [ComVisible(false)]
    public interface ITangramEvents_Event
    {
    }

    public interface OleTangramStrings : ITangramStrings
    {
    }

    public interface OleTools : ITools
    {
    }

    public interface OleTemperatureProbe : ITemperatureProbe
    {
    }

    public interface OleTemperatureProbeList : ITemperatureProbeList
    {
    }

    public interface ICMM
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)]
        void LoadFromFile([MarshalAs(UnmanagedType.BStr), In] string FileName);
    }

    public interface OleCMM : ICMM
    {
    }

    public interface IHead
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)]
        void LoadFromFile([MarshalAs(UnmanagedType.BStr), In] string FileName);
    }

    public interface OleHead : IHead
    {
    }

    public interface IElement
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)]
        void ActualToNominal([In] int FieldID);
    }

    public interface OleElement : IElement
    {
    }

    public interface IMeasuredPoints
    {
        [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall)]
        void Clear();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)]
        int Add([MarshalAs(UnmanagedType.Interface), In] OleMeasuredPoint Item);
    }

    public interface OleMeasuredPoints : IMeasuredPoints
    {
    }

    public interface OleMeasuredPoint
    {
    }

    public interface OleCoordinate
    {
    }

    public interface OleDirection
    {
    }

    public interface OleProject
    {
    }

    public interface OleTemperatures
    {
    }
}
