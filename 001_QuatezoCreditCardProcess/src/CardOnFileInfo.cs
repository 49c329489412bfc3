using System;

namespace Quatezo.CreditCardProcess
{
	/// <summary>
	/// Holds the data of a card on file.
	/// </summary>
	public class CardOnFileInfo
	{
		public bool Inactive = false;
		
		/// <summary>
		/// Fields start as empty strings, so none is null on a new instance.
		/// </summary>
		public string RefID = String.Empty;

		public string ID = String.Empty;
		public string Last4Digits = String.Empty;
		public string CardNumber = String.Empty;
		public string NameOnAccount = String.Empty;
		public string BillingAddress = String.Empty;
		public string ExpirationDate = String.Empty;
		public string ZipCode = String.Empty;
		/// <summary>
		/// ProfileType defaults to "1", which the comment marks as a new profile.
		/// </summary>
		public string ProfileType = "1"; //default new
		/// <summary>
		/// Default constructor
		/// </summary>
		public CardOnFileInfo()
		{
		}
	}
}
