/*
 * Receives date picker callbacks through the _DDatePickerEvents interface and forwards each one to
 * the parent AxDatePicker's Raise method, with the parent as sender. Calls that carry data pack it
 * into small classes with public fields. Calls without data pass a fresh EventArgs. KeyDown copies
 * keyCode back so a handler's change reaches the caller.
 */
using System;

namespace AxXtremeCalendarControl {
    

    /// <summary>
    /// Fields are public and filled only by the constructor. Handlers read them directly.
    /// </summary>
    public class _DDatePickerEvents_DayMetricsEvent {
        public DateTime day;
        public XtremeCalendarControl.DatePickerDayMetrics metrics;

        public _DDatePickerEvents_DayMetricsEvent(System.DateTime day, XtremeCalendarControl.DatePickerDayMetrics metrics) {
            this.day = day;
            this.metrics = metrics;
        }
    }

    public class _DDatePickerEvents_MouseMoveEvent {
        public short button;
        public short shift;
        public int x;
        public int y;

        public _DDatePickerEvents_MouseMoveEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    public class _DDatePickerEvents_KeyDownEvent {
        public short keyCode;
        public short shift;

        public _DDatePickerEvents_KeyDownEvent(short keyCode, short shift) {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }

    /// <summary>
    /// ClassInterfaceType.None exposes no generated class interface to COM, only the implemented
    /// event interface.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxDatePickerEventMulticaster : XtremeCalendarControl._DDatePickerEvents {

        /// <summary>
        /// Set once in the constructor and used as both target and sender. A null parent throws on
        /// the first callback.
        /// </summary>
        private AxDatePicker parent;

        public AxDatePickerEventMulticaster(AxDatePicker parent) {
            this.parent = parent;
        }

        /// <summary>
        /// A new EventArgs is allocated on each call, and it carries no data.
        /// </summary>
        public virtual void SelectionChanged() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnSelectionChanged(parent, e);
        }

        public virtual void DayMetrics(System.DateTime day, XtremeCalendarControl.DatePickerDayMetrics metrics) {
            _DDatePickerEvents_DayMetricsEvent e = new _DDatePickerEvents_DayMetricsEvent(day, metrics);
            parent.RaiseOnDayMetrics(parent, e);
        }

        public virtual void MonthChanged() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnMonthChanged(parent, e);
        }

        public virtual void MouseMove(short button, short shift, int x, int y) {
            _DDatePickerEvents_MouseMoveEvent e = new _DDatePickerEvents_MouseMoveEvent(button, shift, x, y);
            parent.RaiseOnMouseMoveEvent(parent, e);
        }

        /// <summary>
        /// Handlers may overwrite e.keyCode. For example, if a handler sets it to 0, the caller
        /// sees 0 after the call returns.
        /// </summary>
        public virtual void KeyDown(ref short keyCode, short shift) {
            _DDatePickerEvents_KeyDownEvent e = new _DDatePickerEvents_KeyDownEvent(keyCode, shift);
            parent.RaiseOnKeyDownEvent(parent, e);
            // Without this copy, a handler's edit to keyCode would be lost. Changes to shift are
            // not copied back.
            keyCode = e.keyCode;
        }

        public virtual void ReCreated() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnReCreated(parent, e);
        }
    }

    

    /// <summary>
    /// These delegate types match the argument classes above that the multicaster passes to the
    /// parent.
    /// </summary>
    public delegate void _DDatePickerEvents_DayMetricsEventHandler(object sender, _DDatePickerEvents_DayMetricsEvent e);

    public delegate void _DDatePickerEvents_MouseMoveEventHandler(object sender, _DDatePickerEvents_MouseMoveEvent e);

    public delegate void _DDatePickerEvents_KeyDownEventHandler(object sender, _DDatePickerEvents_KeyDownEvent e);

}
