/*
 * Receives the caption bar's COM events and turns each one into a .NET event on the owning
 * AxCalendarCaptionBar, with that control as sender. For the two BeforeItemClick events, the
 * by-reference cancel value is wrapped in an args object, passed to subscribers, and copied back
 * so the COM caller sees any change.
 */
namespace AxXtremeCalendarControl
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using XtremeCalendarControl;

    /// <summary>
    /// With no class interface generated, COM sees only the implemented event interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxCalendarCaptionBarEventMulticaster : _DCalendarCaptionBarEvents
    {
        private AxCalendarCaptionBar parent;

        public AxCalendarCaptionBarEventMulticaster(AxCalendarCaptionBar parent)
        {
            this.parent = parent;
        }

        /// <summary>
        /// Example: the control passes false, and a handler sets e.bCancelOperation to true. The
        /// ref parameter then returns true to the control.
        /// </summary>
        public virtual void BeforeItemClick(CalendarCaptionBarThemeObject objectID, ref bool bCancelOperation)
        {
            _DCalendarCaptionBarEvents_BeforeItemClickEvent e = new _DCalendarCaptionBarEvents_BeforeItemClickEvent(objectID, bCancelOperation);
            this.parent.RaiseOnBeforeItemClick(this.parent, e);
            bCancelOperation = e.bCancelOperation;
        }

        public virtual void BeforeItemClickV(CalendarCaptionBarThemeObject objectID, ref object cancelOperation)
        {
            _DCalendarCaptionBarEvents_BeforeItemClickVEvent e = new _DCalendarCaptionBarEvents_BeforeItemClickVEvent(objectID, cancelOperation);
            this.parent.RaiseOnBeforeItemClickV(this.parent, e);
            cancelOperation = e.cancelOperation;
        }

        public virtual void ExpandButtonClick()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnExpandButtonClick(this.parent, e);
        }

        public virtual void ReCreated()
        {
            EventArgs e = new EventArgs();
            this.parent.RaiseOnReCreated(this.parent, e);
        }
    }
}
