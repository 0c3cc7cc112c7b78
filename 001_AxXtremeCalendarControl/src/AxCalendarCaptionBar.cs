/*
 * Wraps a COM calendar caption bar control as a Windows Forms control through AxHost. After AxHost
 * creates the COM object, AttachInterfaces stores its typed interface in ocx. Every public method
 * and property below forwards to ocx, and throws InvalidActiveXStateException while ocx is null.
 * CreateSink connects an AxCalendarCaptionBarEventMulticaster to the control's event interface.
 * The multicaster calls the internal Raise methods, which invoke the delegates gathered through
 * the four public events. Colors cross the COM boundary as OLE color values and are converted with
 * AxHost's static helpers.
 */
namespace AxXtremeCalendarControl
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.Versioning;
    using System.Windows.Forms;
    using XtremeCalendarControl;

    /// <summary>
    /// DefaultEvent makes ExpandButtonClick the event the designer wires up by default. The Clsid
    /// value names the COM class to host and matches the string passed to the base constructor, so
    /// the two must change together.
    /// </summary>
    [DefaultEvent("ExpandButtonClick"), DesignTimeVisible(true), AxHost.Clsid("{c0de1850-e602-42fe-941f-ff71a7f0853a}")]
    public class AxCalendarCaptionBar : AxHost
    {
        /// <summary>
        /// Typed interface to the hosted COM object. It stays null until AttachInterfaces succeeds,
        /// and each method and property checks it before forwarding.
        /// </summary>
        private _DCalendarCaptionBar ocx;
        /// <summary>
        /// Event sink built in CreateSink. It forwards each COM event back to this instance's Raise
        /// methods.
        /// </summary>
        private AxCalendarCaptionBarEventMulticaster eventMulticaster;
        /// <summary>
        /// Connection made in CreateSink and broken in DetachSink. It stays unset if the connection
        /// attempt threw.
        /// </summary>
        private ConnectionPointCookie cookie;
        /// <summary>
        /// Backing delegates for the four public events. The synchronized add and remove accessors
        /// change them, and the Raise methods read them.
        /// </summary>
        private EventHandler ExpandButtonClickEvent;
        private _DCalendarCaptionBarEvents_BeforeItemClickEventHandler BeforeItemClickEvent;
        private _DCalendarCaptionBarEvents_BeforeItemClickVEventHandler BeforeItemClickVEvent;
        private EventHandler ReCreatedEvent;

        /// <summary>
        /// Passes the class id to AxHost, which creates the COM object from it. Also registers
        /// AboutBox as the delegate AxHost uses to show the control's about box.
        /// </summary>
        public AxCalendarCaptionBar() : base("c0de1850-e602-42fe-941f-ff71a7f0853a")
        {
            base.SetAboutBoxDelegate(new AboutBoxDelegate(this.AboutBox));
        }

        /// <summary>
        /// Forwards to the control's own about box and throws if no interface has been attached
        /// yet.
        /// </summary>
        public virtual void AboutBox()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("AboutBox", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }

        /// <summary>
        /// Hands the calendar to the COM control unchanged, with no null check on the argument
        /// here.
        /// </summary>
        public virtual void AttachToCalendar(CalendarControl calendar)
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("AttachToCalendar", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AttachToCalendar(calendar);
        }

        /// <summary>
        /// Forwards the button number and title unchanged. No range check on iNumber is made on
        /// this side.
        /// </summary>
        public virtual void ButtonTitle(int iNumber, string sTitle)
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("ButtonTitle", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.ButtonTitle(iNumber, sTitle);
        }

        /// <summary>
        /// AxHost calls this to hook up events. It builds the multicaster around this instance and
        /// connects it through ConnectionPointCookie. Any exception, including one caused by a null
        /// ocx, is swallowed. In that case the control keeps working, but its events do not reach
        /// subscribers through this sink.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                this.eventMulticaster = new AxCalendarCaptionBarEventMulticaster(this);
                // The type argument picks which event interface on ocx the sink attaches to; the
                // multicaster implements exactly that interface.
                this.cookie = new ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(_DCalendarCaptionBarEvents));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Forwards to the control with no arguments, under the same null check as the other
        /// methods.
        /// </summary>
        public virtual void DetachFromCalendar()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("DetachFromCalendar", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.DetachFromCalendar();
        }

        /// <summary>
        /// AxHost calls this when events are unhooked, and it disconnects the connection point. If
        /// CreateSink never produced a cookie, the exception from calling Disconnect is swallowed
        /// as well.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                this.cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// AxHost calls this once the COM object exists, and it casts that object to
        /// _DCalendarCaptionBar. If the cast throws, ocx keeps its previous value. While that value
        /// is null, every method and property throws InvalidActiveXStateException instead of
        /// reaching the control.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                this.ocx = (_DCalendarCaptionBar) base.GetOcx();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Invoked by the multicaster with this control as sender. Nothing happens when no handler
        /// is subscribed.
        /// </summary>
        internal void RaiseOnExpandButtonClick(object sender, EventArgs e)
        {
            if (this.ExpandButtonClickEvent != null)
            {
                this.ExpandButtonClickEvent(sender, e);
            }
        }

        /// <summary>
        /// One args object goes to every handler in subscription order. A later handler therefore
        /// sees bCancelOperation as an earlier one left it, and the multicaster reads the final
        /// value back afterwards.
        /// </summary>
        internal void RaiseOnBeforeItemClick(object sender, _DCalendarCaptionBarEvents_BeforeItemClickEvent e)
        {
            if (this.BeforeItemClickEvent != null)
            {
                this.BeforeItemClickEvent(sender, e);
            }
        }

        /// <summary>
        /// Works like RaiseOnBeforeItemClick, but carries the cancel value as an object. Whatever
        /// the last handler leaves in cancelOperation is what the multicaster hands back.
        /// </summary>
        internal void RaiseOnBeforeItemClickV(object sender, _DCalendarCaptionBarEvents_BeforeItemClickVEvent e)
        {
            if (this.BeforeItemClickVEvent != null)
            {
                this.BeforeItemClickVEvent(sender, e);
            }
        }

        /// <summary>
        /// Called when the COM control reports ReCreated. It does nothing without subscribers.
        /// </summary>
        internal void RaiseOnReCreated(object sender, EventArgs e)
        {
            if (this.ReCreatedEvent != null)
            {
                this.ReCreatedEvent(sender, e);
            }
        }

        /// <summary>
        /// Every property follows one pattern. When ocx is null it throws
        /// InvalidActiveXStateException, naming the property and whether a get or a set failed;
        /// otherwise it reads or writes the control's property of the same name. DispId matches the
        /// control's dispatch member, and Hidden keeps the designer from writing the value into
        /// generated code.
        /// </summary>
        [DispId(1), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool ShowSwitchViewButtons
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowSwitchViewButtons", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowSwitchViewButtons;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowSwitchViewButtons", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowSwitchViewButtons = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(2)]
        public virtual bool ShowScrollDateButtons
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowScrollDateButtons", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowScrollDateButtons;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowScrollDateButtons", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowScrollDateButtons = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(3)]
        public virtual bool ShowDateLabel
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowDateLabel", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowDateLabel;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowDateLabel", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowDateLabel = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(4)]
        public virtual bool ShowExpandButton
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowExpandButton", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowExpandButton;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowExpandButton", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowExpandButton = value;
            }
        }

        /// <summary>
        /// The control stores colors as unsigned OLE color values, as ComAliasName records. The
        /// getter converts with GetColorFromOleColor and the setter converts back with
        /// GetOleColorFromColor, so callers only ever see System.Drawing.Color.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("System.UInt32"), DispId(5)]
        public virtual Color BackgroundColor
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BackgroundColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return GetColorFromOleColor(this.ocx.BackgroundColor);
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BackgroundColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BackgroundColor = GetOleColorFromColor(value);
            }
        }

        /// <summary>
        /// Uses the same OLE color conversion as BackgroundColor in both directions.
        /// </summary>
        [ComAliasName("System.UInt32"), DispId(6), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Color BorderColor
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return GetColorFromOleColor(this.ocx.BorderColor);
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderColor = GetOleColorFromColor(value);
            }
        }

        /// <summary>
        /// Widths pass through as plain ints with no range check here. The same holds for the top,
        /// right and bottom widths below.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(7)]
        public virtual int BorderWidthLeft
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthLeft", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BorderWidthLeft;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthLeft", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderWidthLeft = value;
            }
        }

        [DispId(8), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int BorderWidthTop
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthTop", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BorderWidthTop;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthTop", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderWidthTop = value;
            }
        }

        [DispId(9), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int BorderWidthRight
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthRight", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BorderWidthRight;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthRight", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderWidthRight = value;
            }
        }

        [DispId(10), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int BorderWidthBottom
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthBottom", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BorderWidthBottom;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderWidthBottom", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderWidthBottom = value;
            }
        }

        [DispId(11), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool ExpandButtonChecked
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ExpandButtonChecked", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ExpandButtonChecked;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ExpandButtonChecked", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ExpandButtonChecked = value;
            }
        }

        [DispId(13), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool ShowTimelineButton
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowTimelineButton", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowTimelineButton;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowTimelineButton", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowTimelineButton = value;
            }
        }

        /// <summary>
        /// The CalendarTheme value passes through unchanged in both directions.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(12)]
        public virtual CalendarTheme VisualTheme
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VisualTheme", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.VisualTheme;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VisualTheme", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.VisualTheme = value;
            }
        }

        [DispId(14), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool ShowMultiColumnsButton
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowMultiColumnsButton", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowMultiColumnsButton;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ShowMultiColumnsButton", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowMultiColumnsButton = value;
            }
        }

        [DispId(15), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool OneLineCaptionBar
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("OneLineCaptionBar", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.OneLineCaptionBar;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("OneLineCaptionBar", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.OneLineCaptionBar = value;
            }
        }

        /// <summary>
        /// Browsable(false) hides this from the property grid. The setter hands the object to the
        /// control as given.
        /// </summary>
        [Browsable(false), DispId(49), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual CalendarControl Calendar
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Calendar", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Calendar;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Calendar", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Calendar = value;
            }
        }

        /// <summary>
        /// Forwards a flag to the control, under the same null check as the other properties.
        /// </summary>
        [DispId(10002000), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool ReCreateReparented
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ReCreateReparented", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ReCreateReparented;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ReCreateReparented", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ReCreateReparented = value;
            }
        }

        /// <summary>
        /// Read-only: the control reports the value and there is no setter.
        /// </summary>
        [DispId(0x34), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int MinWidth
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MinWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MinWidth;
            }
        }

        /// <summary>
        /// Read-only like MinWidth; the value comes straight from the control.
        /// </summary>
        [DispId(0x35), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int MinHeight
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MinHeight", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MinHeight;
            }
        }

        /// <summary>
        /// Synchronized add and remove lock on this instance, so concurrent subscriptions do not
        /// lose handlers. The Raise methods read the field without taking that lock.
        /// </summary>
        public event EventHandler ExpandButtonClick
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.ExpandButtonClickEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.ExpandButtonClickEvent -= value;
            }
        }

        /// <summary>
        /// Handlers get an args object whose bCancelOperation they may change. The final value is
        /// returned to the control once all handlers have run.
        /// </summary>
        public event _DCalendarCaptionBarEvents_BeforeItemClickEventHandler BeforeItemClick
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.BeforeItemClickEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.BeforeItemClickEvent -= value;
            }
        }

        /// <summary>
        /// Works like BeforeItemClick, except that the cancel value is an object rather than a
        /// bool.
        /// </summary>
        public event _DCalendarCaptionBarEvents_BeforeItemClickVEventHandler BeforeItemClickV
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.BeforeItemClickVEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.BeforeItemClickVEvent -= value;
            }
        }

        /// <summary>
        /// Uses plain EventArgs, so subscribers learn only that the event happened, with this
        /// control as sender.
        /// </summary>
        public event EventHandler ReCreated
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.ReCreatedEvent += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.ReCreatedEvent -= value;
            }
        }
    }
}
