namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// A merchant record kept in the Cache database (PaymentGatewayInfo, PaymentGatewaySelection);
    /// callers cast to the record type they hold.
    /// </summary>
    public interface ICacheData
    {
    }

    /// <summary>
    /// A list of records with one selected item.
    /// </summary>
    public interface IGatewayRecord<T> where T : ICacheData
    {
    }
}
