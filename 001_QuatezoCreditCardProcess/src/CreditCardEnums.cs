namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Result of a transaction: from the payment gateway, then from queueing and posting it.
    /// </summary>
    public enum ProcessStatus
    {
        NotAuthorized,
        Authorized,
        Failed,
        Success,
        QueueFailed,
        PostingFailed
    }

    public enum ProcessMode
    {
        Production,
        Test
    }

    /// <summary>
    /// Automatic queues and posts an authorized sale; Manual only queues it.
    /// </summary>
    public enum CardPostMethod
    {
        Automatic,
        Manual
    }

    public enum CreditCardTransType
    {
        CreditCardSale,
        CreditCardVoid,
        CreditCardCredit
    }

    public enum CreditCardType
    {
        Other,
        Amex,
        Visa,
        MasterCard,
        Discover
    }
}
