using System;
using System.Collections.Generic;
using System.Linq;

namespace Quatezo.MedicsElite.BusinessLayer
{
    /// <summary>
    /// A refund check for an account: RefundNumber is 0 until the refund is posted, PrintedDate null
    /// until the check is printed.
    /// </summary>
    public class RefundRecord
    {
        public int RefundNumber { get; set; }
        public int Entity { get; set; }
        public int Account { get; set; }
        public string RefundCode { get; set; }
        public DateTime RefundDate { get; set; }
        public DateTime? PrintedDate { get; set; }
        public PayToInfo PayTo { get; set; }
        public ulong CheckNumber { get; set; }
        public bool IsSelectedToPrint { get; set; }
        public List<RefundAllocation> Allocation { get; set; }

        public RefundRecord()
        {
            RefundCode = RefundConstants.RefundCodeDefault;
            Allocation = new List<RefundAllocation>();
        }

        public string DisplayPayToCode
        {
            get { return PayTo == null ? string.Empty : PayTo.Code; }
        }

        /// <summary>
        /// The check's amount: the sum of its allocations.
        /// </summary>
        public decimal TotalRefundAmount
        {
            get { return Allocation == null ? 0m : Allocation.Sum(a => a.Amount); }
        }
    }
}
