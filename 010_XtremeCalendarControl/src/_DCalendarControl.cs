/*
 * Declares the automation interface of a calendar ActiveX control so that managed code can drive
 * it through COM late binding. Each call goes through IDispatch::Invoke using its DispId, not its
 * vtable slot, so the DispIds must match the control's type library while declaration order does
 * not matter. The methods drive the control directly: populating, redrawing, printing, tooltips,
 * reminders and the today override. The read-only properties return COM interface objects for the
 * views, data provider, resources and print options, which callers then use separately.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl;

/// <summary>
/// ComImport with this Guid means the runtime never supplies an implementation; a wrapped COM
/// object is cast to this interface and every call crosses into the control.
/// </summary>
[ComImport]
[Guid("C0DE1850-AD0A-47AC-95EB-B54A218A7B9C")]
[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable)]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
public interface _DCalendarControl
{
    /// <summary>
    /// -552 is the standard automation DispId for an About box, so containers can invoke it without
    /// knowing this interface.
    /// </summary>
    [DispId(-552)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void AboutBox();

    [DispId(7)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void Populate();

    [DispId(11)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    bool IsToolTipVisible();

    [DispId(12)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void HideToolTip();

    [DispId(14)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    bool IsRemindersEnabled();

    [DispId(17)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void PrintCalendar([ComAliasName("stdole.OLE_HANDLE")] int lHDC);

    /// <summary>
    /// The bool chooses whether the print dialog is shown before printing.
    /// </summary>
    [DispId(27)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void PrintCalendar2(bool ShowPrintDialog);

    [DispId(28)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void PrintPreview(bool ShowPrintDialog);

    [DispId(18)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    bool ShowPrintPageSetup();

    [DispId(21)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetMultipleResources([MarshalAs(UnmanagedType.Interface)] CalendarResources MultipleResources);

    [DispId(22)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetMultipleResourcesEx(
        [MarshalAs(UnmanagedType.Interface)] CalendarResources MultipleResources,
        [MarshalAs(UnmanagedType.Interface)] CalendarDataProvider OptionsDataProvider);

    [DispId(24)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetTheme([MarshalAs(UnmanagedType.IDispatch)] object Theme);

    [DispId(140)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetScrollBars([ComAliasName("stdole.OLE_HANDLE")] int hScrollBar, [ComAliasName("stdole.OLE_HANDLE")] int vScrollBar);

    [DispId(150)]
    [return: MarshalAs(UnmanagedType.IUnknown)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    object CreatePrintView();

    [DispId(170)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetLongDayHeaderFormat([MarshalAs(UnmanagedType.BStr)] string s);

    [DispId(180)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SelectEventByID(int dw);

    [DispId(200)]
    [return: MarshalAs(UnmanagedType.IDispatch)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    object GetDispatch();

    [DispId(210)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void PrintPreviewExt(bool ShowPrintDialog, int xLeft, int yTop, int xRight, int yBottom);

    [DispId(250)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void CaptionButtonTitle(int iNumber, [MarshalAs(UnmanagedType.BStr)] string sTitle);

    [DispId(251)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void RefreshCaptionBar();

    [DispId(252)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SelectViewEventByIdAndGroup(int Group, int dw);

    [DispId(305)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetTodayDateOverride(int Year, int Month, int Day);

    [DispId(306)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void ResetTodayDateOverride();

    [DispId(8)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void SetDataProvider([MarshalAs(UnmanagedType.BStr)] string ConnectionString);

    [DispId(9)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void RedrawControl();

    [DispId(13)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void EnableToolTips(bool Enable);

    [DispId(15)]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    void EnableReminders(bool Enable);

    /// <summary>
    /// The control's views, data and print settings.
    /// </summary>
    [DispId(1)]
    CalendarViewType ViewType { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }

    [DispId(2)]
    CalendarDayView DayView { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [DispId(3)]
    CalendarMonthView MonthView { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [DispId(4)]
    CalendarView ActiveView { [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [DispId(5)]
    CalendarDataProvider DataProvider { [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [DispId(6)]
    CalendarResources MultipleResources { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [DispId(10)]
    CalendarPrintOptions PrintOptions { [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
}
