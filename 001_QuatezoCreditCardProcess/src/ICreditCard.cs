using System;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Saves, posts, voids and refunds a credit card transaction in the Medics Elite database.
    /// </summary>
    public interface ICreditCard : IDisposable
    {
        bool SaveCreditCardTransactionQueue(CreditTransactionInfo src);
        bool PostCreditTransaction(CreditTransactionInfo src);
        bool VoidCreditTransaction(CreditTransactionInfo src);
        bool RefundCreditTransaction(CreditTransactionInfo src);
    }
}
