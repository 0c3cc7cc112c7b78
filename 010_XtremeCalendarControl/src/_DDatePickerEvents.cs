/*
 * Declares the date picker's outgoing dispatch interface, which a sink implements so the control
 * can call it on selection, day-metrics, month, mouse-move, key-down and re-creation events. Calls
 * arrive by DispId, so the numbers must stay as declared.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComImport]
  [TypeLibType(4096)]
  [InterfaceType(2)]
  [Guid("C0DE1850-896D-4B48-AB33-0DDE41815A1B")]
  public interface _DDatePickerEvents
  {
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(1)]
    void SelectionChanged();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(2)]
    void DayMetrics(DateTime Day, [MarshalAs(UnmanagedType.Interface)] DatePickerDayMetrics Metrics);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(3)]
    void MonthChanged();

    /// <summary>
    /// -606 is the standard mouse-move DispId, and the coordinates are pixel values.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(-606)]
    void MouseMove(short Button, short Shift, [ComAliasName("stdole.OLE_XPOS_PIXELS")] int x, [ComAliasName("stdole.OLE_YPOS_PIXELS")] int y);

    /// <summary>
    /// -602 is the standard key-down DispId, and KeyCode is by reference so a sink can hand a
    /// changed value back.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(-602)]
    void KeyDown(ref short KeyCode, short Shift);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(10001000)]
    void ReCreated();
  }
}
