/*
 * Defines a COM dispatch interface describing one calendar event. Read-only properties give its
 * identifiers, type, confirmation flag, duration, totals, customer and route text, and the Old
 * values. LoginUser is the only settable property. Save takes a new start, end and schedule ID.
 */
using System;

namespace GarnoLin
{
    [System.Runtime.InteropServices.GuidAttribute("4834FF06-FC96-4748-8095-1434B0A818A4")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface IEventData
    {
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string EventGuid { get; }
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        Enums.Event_Type EventType { get; }
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        bool Confirmed { get; }
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        int Duration { get; }
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        int CountsAs { get; }
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        double JobTotal { get; }
        /// <summary>
        /// OldScheduleId is an int, while Save takes the new schedule ID as a string, so code
        /// comparing the two must convert one side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        int OldScheduleId { get; }
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        DateTime OldDate { get; }
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        string CListID { get; }
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        DateTime OldStart { get; }
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        string CName { get; }
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        string RouteName { get; }
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        string RouteDisplay { get; }
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        string OtherGuid { get; }
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        bool IsEstimate { get; }
        /// <summary>
        /// Every property except LoginUser is get-only, so a client cannot set new times on the
        /// object; they reach it only as pStartTime, pEndTime and pNewSchedId passed to Save.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        void Save(DateTime pStartTime, DateTime pEndTime, string pNewSchedId);
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        bool CallAhead { get; }
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        int OldDuration { get; }
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        string LoginUser { get; set; }
    }
}
