/*
 * Hosts the date picker COM control in Windows Forms and turns its COM events into .NET events.
 * AttachInterfaces stores the control's interface in ocx. CreateSink then uses ocx to connect an
 * AxDatePickerEventMulticaster to the control's _DDatePickerEvents connection point and keeps the
 * resulting cookie, which DetachSink uses to disconnect. The multicaster is handed this instance
 * and calls the internal RaiseOn methods. Each of those invokes the handlers stored in one private
 * delegate field, and the public event accessors fill and empty those fields.
 */
namespace AxXtremeCalendarControl
{
    using System;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using XtremeCalendarControl;

    /// <summary>
    /// Windows Forms wrapper of the date picker control, as AxCalendarCaptionBar wraps the caption
    /// bar: AxHost creates the control from the CLSID, and AxDatePickerEventMulticaster receives its
    /// events and raises them here. MouseMoveEvent and KeyDownEvent carry those names because
    /// Control already has MouseMove and KeyDown.
    /// </summary>
    [DefaultEvent("SelectionChanged"), DesignTimeVisible(true), AxHost.Clsid("{c0de1850-5809-4d82-9289-9a31fbf71134}")]
    public class AxDatePicker : AxHost
    {
        /// <summary>
        /// The control's interface as returned by GetOcx; it stays null if the cast in
        /// AttachInterfaces throws.
        /// </summary>
        private _DDatePicker ocx;
        private AxDatePickerEventMulticaster eventMulticaster;
        /// <summary>
        /// The connection made in CreateSink; DetachSink needs it to disconnect the multicaster.
        /// </summary>
        private ConnectionPointCookie cookie;
        /// <summary>
        /// Backing delegates of the public events below; each is null until a handler is added, and
        /// becomes null again when its last handler is removed.
        /// </summary>
        private EventHandler SelectionChangedEvent;
        private _DDatePickerEvents_DayMetricsEventHandler DayMetricsEvent;
        private EventHandler MonthChangedEvent;
        private _DDatePickerEvents_MouseMoveEventHandler MouseMoveEventEvent;
        private _DDatePickerEvents_KeyDownEventHandler KeyDownEventEvent;
        private EventHandler ReCreatedEvent;

        /// <summary>
        /// Passes the same CLSID as the class attribute to AxHost, which creates the COM control
        /// from it.
        /// </summary>
        public AxDatePicker() : base("c0de1850-5809-4d82-9289-9a31fbf71134")
        {
        }

        protected override void CreateSink()
        {
            // Any exception while connecting is swallowed, so no connection is made and cookie may
            // stay null.
            try
            {
                this.eventMulticaster = new AxDatePickerEventMulticaster(this);
                // Reads ocx, so AttachInterfaces must already have set it; if ocx is still null
                // the catch above absorbs the failure.
                this.cookie = new ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(_DDatePickerEvents));
            }
            catch (Exception)
            {
            }
        }

        protected override void DetachSink()
        {
            // Exceptions here are swallowed too, including the NullReferenceException raised when
            // CreateSink never set cookie.
            try
            {
                this.cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        protected override void AttachInterfaces()
        {
            try
            {
                // The cast throws if the object is not a _DDatePicker; the catch then leaves ocx
                // null.
                this.ocx = (_DDatePicker) base.GetOcx();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Each RaiseOn method forwards sender and args unchanged to its event's handlers and does
        /// nothing when no handler is attached.
        /// </summary>
        internal void RaiseOnSelectionChanged(object sender, EventArgs e)
        {
            if (this.SelectionChangedEvent != null)
            {
                this.SelectionChangedEvent(sender, e);
            }
        }

        internal void RaiseOnDayMetrics(object sender, _DDatePickerEvents_DayMetricsEvent e)
        {
            if (this.DayMetricsEvent != null)
            {
                this.DayMetricsEvent(sender, e);
            }
        }

        internal void RaiseOnMonthChanged(object sender, EventArgs e)
        {
            if (this.MonthChangedEvent != null)
            {
                this.MonthChangedEvent(sender, e);
            }
        }

        internal void RaiseOnMouseMoveEvent(object sender, _DDatePickerEvents_MouseMoveEvent e)
        {
            if (this.MouseMoveEventEvent != null)
            {
                this.MouseMoveEventEvent(sender, e);
            }
        }

        internal void RaiseOnKeyDownEvent(object sender, _DDatePickerEvents_KeyDownEvent e)
        {
            if (this.KeyDownEventEvent != null)
            {
                this.KeyDownEventEvent(sender, e);
            }
        }

        internal void RaiseOnReCreated(object sender, EventArgs e)
        {
            if (this.ReCreatedEvent != null)
            {
                this.ReCreatedEvent(sender, e);
            }
        }

        public event EventHandler SelectionChanged
        {
            // Synchronized locks on this instance for every add and remove, so concurrent
            // subscriptions are applied one at a time to the delegate field.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.SelectionChangedEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.SelectionChangedEvent -= value; }
        }

        public event _DDatePickerEvents_DayMetricsEventHandler DayMetrics
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.DayMetricsEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.DayMetricsEvent -= value; }
        }

        public event EventHandler MonthChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.MonthChangedEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.MonthChangedEvent -= value; }
        }

        public event _DDatePickerEvents_MouseMoveEventHandler MouseMoveEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.MouseMoveEventEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.MouseMoveEventEvent -= value; }
        }

        public event _DDatePickerEvents_KeyDownEventHandler KeyDownEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.KeyDownEventEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.KeyDownEventEvent -= value; }
        }

        public event EventHandler ReCreated
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { this.ReCreatedEvent += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { this.ReCreatedEvent -= value; }
        }
    }
}
