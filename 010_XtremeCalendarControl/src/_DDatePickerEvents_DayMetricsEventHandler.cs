/*
 * Day-metrics handler delegate receiving a day and a DatePickerDayMetrics object passed as a COM
 * interface.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DDatePickerEvents_DayMetricsEventHandler(DateTime Day, [MarshalAs(UnmanagedType.Interface)] DatePickerDayMetrics Metrics);
}
