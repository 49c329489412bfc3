/*
 * Event payload that carries a RefundSearchOptions set; Options starts null.
 */
using System;

namespace RefundCheckUI
{
    public class RefundFilterEventArgs: EventArgs
    {
        public RefundSearchOptions Options { get; set; }
        public RefundFilterEventArgs()
        {
        }
    }
}
