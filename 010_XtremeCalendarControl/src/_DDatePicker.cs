/*
 * Declares the date picker's COM dispatch interface. Its methods have no managed body: the runtime
 * forwards each call through IDispatch and picks the target by its DispId, not by name or
 * declaration order. The methods cover bringing dates into view, setting ranges and selections,
 * showing the picker modally, hit testing, attaching to a CalendarControl, and reading or
 * replacing day and month names.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  /// <summary>
  /// InterfaceType 2 is InterfaceIsIDispatch, so no vtable layout applies, and the Guid must match
  /// the control's registered interface or casting the COM object to this type fails.
  /// </summary>
  [ComImport]
  [TypeLibType(4112)]
  [InterfaceType(2)]
  [Guid("C0DE1850-23F2-4A5C-ACB7-FF7058B52F63")]
  public interface _DDatePicker
  {
    /// <summary>
    /// DispIds do not follow declaration order, and renumbering any of them would route calls to a
    /// different method on the control.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(15)]
    void EnsureVisible(DateTime Date);

    [DispId(36)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void EnsureVisibleSelection();

    [DispId(37)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void EnsureVisibleFocus();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(17)]
    void SetRange(DateTime MinRange, DateTime MaxRange);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(18)]
    void RedrawControl();

    /// <summary>
    /// Width and Height are passed by reference so the control's values come back in them, while
    /// Row and Column are plain inputs.
    /// </summary>
    [DispId(21)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void GetMinReqRect(ref int Width, ref int Height, int Row, int Column);

    /// <summary>
    /// Hidden form (TypeLibFunc 64) of GetMinReqRect that returns the sizes as out objects
    /// marshaled as VARIANTs instead of ref ints, so the caller must unbox them.
    /// </summary>
    [TypeLibFunc(64)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(71)]
    void GetMinReqRectV([MarshalAs(UnmanagedType.Struct)] out object Width, [MarshalAs(UnmanagedType.Struct)] out object Height, int Row, int Column);

    /// <summary>
    /// The calendar is passed as a COM interface, and DetachFromCalendar takes no argument.
    /// </summary>
    [DispId(22)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void AttachToCalendar([MarshalAs(UnmanagedType.Interface)] CalendarControl Calendar);

    [DispId(23)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void DetachFromCalendar();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(24)]
    bool ShowModal(int nRows, int nCols);

    /// <summary>
    /// Position and size are in pixels, and the parent window handle travels as an int through the
    /// OLE_HANDLE alias.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(25)]
    bool ShowModalEx([ComAliasName("stdole.OLE_XPOS_PIXELS")] int x, [ComAliasName("stdole.OLE_YPOS_PIXELS")] int y, [ComAliasName("stdole.OLE_XSIZE_PIXELS")] int nWidth, [ComAliasName("stdole.OLE_YSIZE_PIXELS")] int nHeight, [ComAliasName("stdole.OLE_HANDLE")] int hWndParent);

    /// <summary>
    /// HitTest takes no coordinates, unlike HitTestEx, which takes pixel x and y.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(29)]
    DateTime HitTest();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(30)]
    DateTime HitTestEx([ComAliasName("stdole.OLE_XPOS_PIXELS")] int x, [ComAliasName("stdole.OLE_YPOS_PIXELS")] int y);

    [DispId(16)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SelectRange(DateTime DateMin, DateTime DateMax);

    [DispId(31)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void Select(DateTime SelDay);

    [DispId(32)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void Deselect(DateTime SelDay);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(33)]
    void ClearSelection();

    [DispId(40)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void DesiredVisibleAndFullRange(DateTime FirstVisibleDay, DateTime LastVisibleDay, DateTime FirstDay, DateTime LastDay);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(41)]
    void ResyncCalendar();

    /// <summary>
    /// -552 is the standard DISPID_ABOUTBOX identifier.
    /// </summary>
    [DispId(-552)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void AboutBox();

    /// <summary>
    /// Day and month names cross the boundary as BSTR strings, both when read and when set.
    /// </summary>
    [DispId(42)]
    [return: MarshalAs(UnmanagedType.BStr)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    string GetDayName(int nDay);

    [DispId(43)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetDayName(int nDay, [MarshalAs(UnmanagedType.BStr)] string sDayName);

    [DispId(44)]
    [return: MarshalAs(UnmanagedType.BStr)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    string GetMonthName(int nMonth);

    [DispId(45)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetMonthName(int nMonth, [MarshalAs(UnmanagedType.BStr)] string sMonthName);
  }
}
