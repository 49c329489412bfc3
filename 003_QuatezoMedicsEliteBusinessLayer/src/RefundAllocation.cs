namespace Quatezo.MedicsElite.BusinessLayer
{
    /// <summary>
    /// The part of a refund taken against one charge, the charge's transaction id being ChargeLink.
    /// </summary>
    public class RefundAllocation
    {
        public int ChargeLink { get; set; }
        public decimal Amount { get; set; }
    }
}
