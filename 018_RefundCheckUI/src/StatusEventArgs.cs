/*
 * Event data with one bool Status, which is false unless set.
 */
using System;

namespace RefundCheckUI
{
    public class StatusEventArgs: EventArgs
    {
        public bool Status { get; set; }

        public StatusEventArgs()
        {
        }
        public StatusEventArgs(bool value)
        {
            Status = value;
        }
    }
}
