namespace Quatezo.MedicsElite.BusinessLayer
{
    /// <summary>
    /// A credit code of the practice (type "R" for refunds).
    /// </summary>
    public class CreditCodeInfo
    {
        public string Code { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// The pay-to code a check with this credit code must be payable to; empty for any.
        /// </summary>
        public string PayToCode { get; set; }
        /// <summary>
        /// True for the code given to records that have none.
        /// </summary>
        public bool IsDefault { get; set; }
    }
}
