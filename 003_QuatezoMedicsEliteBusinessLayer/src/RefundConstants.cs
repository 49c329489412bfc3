namespace Quatezo.MedicsElite.BusinessLayer
{
    /// <summary>
    /// Values shared by the refund check screens and the refund manager.
    /// </summary>
    public static class RefundConstants
    {
        /// <summary>
        /// The refund code a record has until one is chosen; a record with it is not printed.
        /// </summary>
        public static readonly string RefundCodeDefault = string.Empty;
    }
}
