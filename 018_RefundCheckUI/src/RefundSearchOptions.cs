/*
 * Holds refund search criteria that start from fixed defaults and can be copied and compared. The
 * constructor runs Initialize, so a new instance has entity 1, a 100.00 limit, both dates at the
 * current time, IsByDos and IncludeNegChargeBal on, and the default option name. Clone starts from
 * such a default instance and copies the settings over, and Equals compares only some of them.
 */
using System;
using System.ComponentModel;

namespace RefundCheckUI
{
    [Bindable(true)]
    public class RefundSearchOptions : ICloneable, IEquatable<RefundSearchOptions> 
    {
        public string OptionName { get; set; }
        public int Entity { get; set; } 
        public string Accounts { get; set; }
        public DateTime DateFrom { get; set; }
        public DateTime DateTo { get; set; }
        public bool IncludeAcctBalance { get; set; }
        public decimal Limit { get; set; }
        public bool IsByDos { get; set; }
        public bool IncludeNegChargeBal { get; set; }
        private string defaultName = "default";
        
        public RefundSearchOptions()
        {
            Initialize();
        }

        private void Initialize()
        {
            Entity = 1;
            Limit = 100.00m;
            IncludeAcctBalance = false;
            // Both dates get the same DateTime.Now reading, so a fresh instance spans a single
            // moment.
            DateTo = DateFrom = DateTime.Now;
            IsByDos = true;
            OptionName = defaultName;
            IncludeNegChargeBal = true;
        }

        #region ICloneable Members

        /// <summary>
        /// Builds a new instance so the copy starts with defaults, then overwrites the fields.
        /// </summary>
        public object Clone()
        {
            RefundSearchOptions opt = new RefundSearchOptions();
            
            opt.Entity = Entity;
            opt.Limit = Limit;
            opt.DateFrom = DateFrom;
            opt.DateTo = DateTo;
            opt.IncludeAcctBalance = IncludeAcctBalance;
            opt.IsByDos = IsByDos;
            opt.IncludeNegChargeBal = IncludeNegChargeBal;
            // A null or empty Accounts is skipped, so the clone keeps null; an empty string
            // becomes null in the copy.
            if (!string.IsNullOrEmpty(Accounts)) {
                opt.Accounts = string.Copy(Accounts);
            }
            // A null or empty OptionName leaves the clone with the default name.
            if (!string.IsNullOrEmpty(OptionName))
            {
                opt.OptionName = string.Copy(OptionName);
            }

            return opt;
        }
        #endregion

        #region IEquatable<RefundSearchOptions> Members

        /// <summary>
        /// Only entity, both dates, limit, IncludeAcctBalance and IsByDos are compared; options
        /// that differ only in OptionName, Accounts or IncludeNegChargeBal count as equal.
        /// </summary>
        public bool Equals(RefundSearchOptions other)
        {
            if (this.Entity == other.Entity &&
                this.DateFrom.CompareTo(other.DateFrom) == 0 
                && this.DateTo.CompareTo(other.DateTo) == 0 
                && this.IncludeAcctBalance == other.IncludeAcctBalance 
                && this.IsByDos == other.IsByDos 
                && this.Limit == other.Limit)
            {
                return true;
            }
            return false;
        }
         
        #endregion
    }
   
}
