namespace Quatezo.MedicsElite.BusinessLayer
{
    /// <summary>
    /// Whom a refund check is payable to.
    /// </summary>
    public class PayToInfo
    {
        public string Code { get; set; }
        public string Name { get; set; }
    }
}
