/*
 * Declares the delegate signatures used for debug output and for double-click, date, colour and
 * duration callbacks. It also declares a dual COM interface through which a date, a user id, two
 * Int16 values and three string ids are read and written.
 */
using System;
using System.Windows.Forms;

namespace GarnoLin
{
    public delegate void DebugOutputHandler(String msg);
    public delegate void EventDblClickHandler(String CListID);
    public delegate void CorrespondenceDblClickHandler(String CorrespondenceId, String CustomerId);
    public delegate void HistoryDblClickHandler(String HistoryId);
    public delegate void CalenderDateHandler(IDateBlock dates);
    public delegate void ColorChangeHandler(GarnoLin.Enums.ColorSchemeEnum ColorScheme);
    /// <summary>
    /// Passes two minute counts, the used minutes and the total minutes, as 32-bit integers.
    /// </summary>
    public delegate void DurationUpdatedHandler(Int32 UsedMinutes, Int32 TotalMinutes);

    /// <summary>
    /// The Guid fixes the interface's identity for COM clients, and InterfaceIsDual exposes it
    /// through both the vtable and IDispatch.
    /// </summary>
    [System.Runtime.InteropServices.Guid("B7672ACD-DE3F-4d49-8F23-E96FE46CC8A3")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
    public interface ICalendarReturn
    {
        /// <summary>
        /// Late-bound callers locate each property by its DispId, so the numbers 1 to 7 must stay
        /// unique and unchanged.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        System.DateTime SchedDate { get; set; } 

        [System.Runtime.InteropServices.DispId(2)]
        Int32 UserId { get; set; } 

        [System.Runtime.InteropServices.DispId(3)]
        Int16 StartTime { get; set; } 

        [System.Runtime.InteropServices.DispId(4)]
        Int16 EndTime { get; set; } 

        [System.Runtime.InteropServices.DispId(5)]
        string AssetId { get; set; } 

        [System.Runtime.InteropServices.DispId(6)]
        string CustomerId { get; set; } 

        [System.Runtime.InteropServices.DispId(7)]
        string HistoryId { get; set; } 
    }
}
