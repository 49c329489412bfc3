using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Serialization;

namespace Quatezo.CreditCardProcess
{
	/// <summary>
	/// This class holds the information for one credit card sale/charge transaction.
	/// </summary>
	[Serializable()]
	public class CreditCardInfo
	{
		private CreditCardTransType	_transType;
		private CreditCardType	_cardType;
		private string			_sCardNumber;
		private string			_sNameOnCard;
		private string			_address;
		private string			_zipCode;
		private string			_track1Data;
		private string			_cVV2CodeField;
		private string			_sExpiryInfo;
		private string			_sDisplayNumber;
		private bool			_useCardOnFile;
		private string			_cardOnFileID;
		private string			_cardOnFile4Digits;
		private bool			_saveThisCard;
		private string			_nsp = string.Empty;

		/// <summary>
		/// The NSP record number of the associated NSP record.
		/// </summary>
		public String NSP
		{
			get{ return _nsp; }
			set{ _nsp = value; }
		}

		/// <summary>
		/// If using a card on file, set this to 'true'
		/// </summary>
		public bool UseCardOnFile
		{
			get{ return _useCardOnFile; }
			set{ _useCardOnFile = value; }
		}

		/// <summary>
		/// If attempting to use a card "on file" (i.e. use the TokenID)
		/// then set this property to the ID of the record containing 
		/// the correct token data.
		/// </summary>
		public string CardOnFileID
		{
			get{ return _cardOnFileID; }
			set{ _cardOnFileID = value; }
		}

		/// <summary>
		/// Last four digits of card on file.
		/// </summary>
		public string CardOnFile4Digits
		{
			get{ return _cardOnFile4Digits; }
			set
			{
				_cardOnFile4Digits = value;
				// Only while UseCardOnFile is true does this also replace the display digits, so
				// set UseCardOnFile before this property.
				if(UseCardOnFile)
				{
					Last4DigitsCardNo = value;
				}
			}
		}

		/// <summary>
		/// If you want to save this card's tokenized info for
		/// future use, then set this property to 'true'
		/// </summary>
		public bool SaveThisCard
		{
			get{ return _saveThisCard; }
			set{ _saveThisCard = value; }
		}

		/// <summary>
		/// Type of card being used.
		/// </summary>
		public CreditCardType CardType
		{
			get{ return _cardType; }
			set{ _cardType = value; }
		}

		/// <summary>
		/// Get the card type based on the CC number.
		/// </summary>
		/// <param name="cnumber">The credit card number.</param>
		/// <returns></returns>
		public CreditCardType GetCardType (string cnumber)
		{
			/*
			 * MasterCard	54		16 
			 * Visa			4		16013 
			 * Amex			34 or 37 15 
			 * Discover		6011	16 
			*/

			if(cnumber.Length > 0)
			{
				//	get the type of card being used
				char c = cnumber[0];
				// Only the first digit and the length are checked: 15 digits starting with '3', or
				// 16 starting with '4', '5' or '6'; every other length or prefix gives Other.
				switch (cnumber.Length)
				{
					case 15: //Amex
						if(c == '3')
							return CreditCardType.Amex;
						break;

					case 16:
						if(c == '4') //Visa
							return CreditCardType.Visa;
						
						if(c == '5') //MasterCard
							return CreditCardType.MasterCard;

						if (c == '6') //Discover
							return CreditCardType.Discover;

						break;
				}

				//	I don't know what the person is using, so dump them in here.
				//	And find out later.
				return CreditCardType.Other;
			}
				
			return CreditCardType.Other;
		}

		/// <summary>
		/// Card number.
		/// </summary>
		[XmlIgnore]
		public string CardNumber
		{
			get { return _sCardNumber; }
			set	
				{
					_sCardNumber = value;

					// Setting CardNumber also sets CardType and the last-four display value, so
					// the three always change together.
					IdentifyCardType(value);
					Last4DigitsCardNo = value; 
				}
		}

		/// <summary>
		/// Last 4 digits of the card's number.
		/// </summary>
		public string Last4DigitsCardNo
		{
			get
			{
				return _sDisplayNumber;
			}
			set
			{
				// Keeps at most the last four characters; a shorter value is stored as given, and
				// DisplayCardNo then shows "<????>".
				if (value.Length >= 4)
				{
					string lastFour = value;
					if (value.Length > 4)
					{
						lastFour = value.Remove(0, value.Length - 4);
					}
					_sDisplayNumber = lastFour;
				}
				else
				{
					_sDisplayNumber = value;
				}
			}
		}

		/// <summary>
		/// Card number, displayed as ****1234
		/// </summary>
		[XmlIgnore]
		public string DisplayCardNo
		{
			get
			{
				if (_sDisplayNumber.Length >= 4)
				{
					StringBuilder sbMask = new StringBuilder();
					sbMask.AppendFormat("****{0}", _sDisplayNumber);
					return sbMask.ToString();
				}
				else
				{
					return "<????>";
				}
			}
		}

		/// <summary>
		/// The card holder's name.
		/// </summary>
		public string CardHolderName
		{
			get { return _sNameOnCard; }
			set { _sNameOnCard = value; }
		}

		/// <summary>
		/// The card's expiration date.  It is encrypted.
		/// </summary>
		public string ExpiryInfo
		{
			get { return _sExpiryInfo; }
			set { _sExpiryInfo = value; }
		}

		/// <summary>
		/// The card holder's street address.
		/// </summary>
		public string Address
		{
			get { return _address; }
			set { _address = value; }
		}

		/// <summary>
		/// The card holder's zip code.
		/// </summary>
		public string ZipCode
		{
			get { return _zipCode; }
			set { _zipCode = value; }
		}

		/// <summary>
		/// Track 1 data of the card -- when swiped.
		/// </summary>
		[XmlIgnore]
		public string Track1Data
		{
			get { return _track1Data; }
			set { _track1Data = value; }
		}

		/// <summary>
		/// Card's security code.
		/// </summary>
		[XmlIgnore]
		public string CVV2
		{
			get { return _cVV2CodeField; }
			set { _cVV2CodeField = value; }
		}

		/// <summary>
		/// Returns true if the card was swiped.
		/// </summary>
		[XmlIgnore]
		public bool IsSwiped
		{
			// Throws if Track1Data has been set to null; the constructor starts it as empty.
			get { return Track1Data.Length != 0; }
		}

		/// <summary>
		/// Returns a string representation of the card's type.
		/// </summary>
		[XmlIgnore]
		public string CardTypeString
		{
			get { return	_cardType.ToString();	}
		}

		/// <summary>
		/// Type of credit card sale transaction.
		/// </summary>
		public CreditCardTransType TypeOfTransaction
		{
			get
			{
				return	_transType;
			}
			set
			{
				_transType = value;
			}
		}

		/// <summary>
		/// Default constructor.
		/// It automatically calls the Initialize method.
		/// </summary>
		public CreditCardInfo ()
		{
			Initialize();
		}

		/// <summary>
		/// Clears all of the values associated with the credit card.
		/// </summary>
		private void Initialize()
		{
			// Assigning CardNumber runs its setter, which also resets CardType to Other and the
			// display number to empty.
			CardNumber       =
				CardHolderName=
				ExpiryInfo    =
				Address      =
				ZipCode      =
				Track1Data   = string.Empty;

			UseCardOnFile   = false;
			// UseCardOnFile is false at this point, so this does not touch the display number.
			CardOnFile4Digits = string.Empty;
			CardOnFileID      = string.Empty;
		}

		/// <summary>
		/// Throws an exception if the credit card information is not valid.
		/// </summary>
		public virtual void ValidateRecord()
		{
			// Only a sale is checked; any other transaction type passes without checks.
			if (TypeOfTransaction == CreditCardTransType.CreditCardSale)
			{
				if (UseCardOnFile)
				{
					if (CardOnFileID.Length == 0)
					{
						throw new InvalidRecordException("Card on file ID not found");
					}
				}
				else
				{
					// Each field check only fires on an empty string; a null value passes.
					if (CardHolderName !=null && CardHolderName.Length == 0)
					{
						throw new InvalidRecordException("Card holder number is required");
					}
					if (CardNumber != null && CardNumber.Length == 0)
					{
						throw new InvalidRecordException("Card number is required");
					}
					if (ExpiryInfo != null && ExpiryInfo.Length == 0)
					{
						throw new InvalidRecordException("Card expiration date is required");
					}
					// CardType comes from the number, so an unrecognised length or first digit is
					// reported here even when the number is present.
					if (CardType == CreditCardType.Other)
					{
						throw new InvalidRecordException("Invalid card type. Please check the card number");
					}
					if (ZipCode != null && ZipCode.Length == 0)
					{
						throw new InvalidRecordException("Card holder's zip code is required");
					}
					if (Address != null && Address.Length == 0)
					{
						throw new InvalidRecordException("Card holder's street address is required");
					}
				}
			}
		}

		/// <summary>
		/// Takes swiped card information and extracts the relevant data into the CreditCardInfo object.
		/// </summary>
		/// <param name="swipedData">The "raw" data coming off of the magnetic stripe reader.</param>
		/// <returns>Returns true if the data was extracted correctly.</returns>
		public bool ExtractCardData(string swipedData)
		{
			if (swipedData == null || swipedData.Length == 0)
				return false;

			string swipedString			= swipedData;
			// Only the text before the first ';' is kept as Track1Data, so any track-2 part after
			// it is dropped from that property.
			string[] mainTokens			= swipedString.Split(new char[]{';'}, 2);
			// Splits on '^', ';' and '=' together, so for a track-1 string like
			// "B4111...^DOE/JOHN^2512..." token 0 is the number, token 1 the name and token 2
			// starts with the expiry; fewer than three tokens means the swipe is rejected.
			string[] tokens				= swipedData.Split(new char[]{'^',';','='});
			string swipedCardNumber		= string.Empty;
			string swipedFirstName		= string.Empty;
			string swipedMiddleName		= string.Empty;
			string swipedExpiryInfo		= string.Empty;
			string[] nameTokens			= null;

			if (tokens.Length < 3)
				return false;
			
			Track1Data = (string)mainTokens.GetValue(0);

			swipedCardNumber = (string)tokens.GetValue(0);
			//	Pick out the numbers
			Regex reg = new System.Text.RegularExpressions.Regex(@"[^0-9]");
			// Strips every non-digit, including a leading format letter, so "B4111111111111111"
			// becomes a sixteen-digit number before CardNumber runs type detection and masking.
			string newText = reg.Replace(swipedCardNumber, "");
			CardNumber = newText;

			string nameOnCard = ((string)tokens.GetValue(1)).Trim();  //If there are leading spaces, then the card is an illegit card.  We remove them.
			nameTokens = nameOnCard.Split(new char[]{'/'});
			
			//will be set inside of the switch
			swipedFirstName = 
				swipedMiddleName = string.Empty;

			// A name with more than one '/' matches neither case and leaves both parts empty, so
			// CardHolderName ends up empty and the swipe fails the length check below.
			switch(nameTokens.Length)
			{
				case 2:
					swipedMiddleName = ((string)nameTokens.GetValue(1)).Trim();
					swipedFirstName = ((string)nameTokens.GetValue(0)).Trim();
					break;

				case 1:
					swipedFirstName = ((string)nameTokens.GetValue(0)).Trim();
					break;
			}

			//	You know, there are some people out there that try to foil the card
			//	with asterisks in place of their last name.  So, mask any numbers or
			//	asterisks from going through.
			Regex masker = new Regex(@"[^a-zA-Z'\s-]");
			newText = masker.Replace(swipedMiddleName, "");
			swipedMiddleName = newText.Trim();
			newText = masker.Replace(swipedFirstName, "");
			swipedFirstName = newText.Trim();

			// The part after '/' is placed first, so "DOE/JOHN" yields "JOHN DOE".
			if(swipedMiddleName.Length != 0 && swipedFirstName.Length != 0)
				CardHolderName = swipedMiddleName + " " + swipedFirstName;
			else if(swipedMiddleName.Length != 0)
				CardHolderName = swipedMiddleName;
			else if(swipedFirstName.Length != 0)
				CardHolderName = swipedFirstName;
			else
				CardHolderName = string.Empty;
		
			swipedExpiryInfo = (string)tokens.GetValue(2);
			
			if(swipedExpiryInfo.Length >= 4)
			{
				StringBuilder sb = new	StringBuilder();
				// Swaps the two leading pairs of the swiped expiry, so "2512" becomes "1225"; only
				// the first four characters are used and the rest of the token is ignored.
				sb.AppendFormat("{0}{1}", swipedExpiryInfo.Substring(2,2), swipedExpiryInfo.Substring(0,2));
				ExpiryInfo = sb.ToString();
			}
			else
				ExpiryInfo = string.Empty;


			//	If someone is trying to evade the barcode with a bad 
			//	pattern, then invalidate it here.
			if(CardNumber.Length < 15 || 
				CardHolderName.Length < 2 || 
				ExpiryInfo.Length == 0 )
			{
				Track1Data = string.Empty;
				return false;
			}

			return true;
		}

		/// <summary>
		/// Sets the CardType property based on the incoming card number.
		/// </summary>
		/// <param name="cnumber">The credit card number.</param>
		private void IdentifyCardType(string cnumber)
		{
			CardType = GetCardType(cnumber);
		}

		/// <summary>
		/// Copies the magnetic stripe's information into the destination card object.
		/// </summary>
		/// <param name="dest"></param>
		public void CopySwipeInfo (CreditCardInfo dest)
		{
			if (dest != null)
			{
				// Copies only when Track1Data is non-empty, so a record that was typed in rather
				// than swiped leaves dest unchanged.
				if (IsSwiped)
				{
					dest.CardType       =
						CardType;
					dest.CardHolderName =
						CardHolderName;
					// Setting CardNumber on dest recomputes its CardType, overwriting the value
					// copied just above with one worked out from the same number.
					dest.CardNumber     =
						CardNumber;
					dest.ExpiryInfo     =
						ExpiryInfo;
					dest.Track1Data     =
						Track1Data;
				}
			}

		}

		/// <summary>
		/// Checks to see if the incoming string is a valid SWIPED magnetic stripe.
		/// </summary>
		/// <param name="str">The string returned from the mag stripe reader.</param>
		/// <returns>Returns true if the data is valid.</returns>
		public static bool IsValid (string str)
		{
			// A throwaway record is used so the check never changes any caller's card.
			CreditCardInfo dummyCard = new CreditCardInfo();

			// To get a valid card out, we need 4 tokens and the 
			// extraction method to return true.
			if (dummyCard.ExtractCardData(str))
			{
				// Runs only after ExtractCardData succeeds; the swipe must split into exactly four
				// pieces on "?;", "=" and "?" to count as valid.
				string[] tempArray = str.Split(new string[]{"?;", "=", "?"}, StringSplitOptions.None);
				return (tempArray.Length == 4);
			}

			return false;
		}
		
	}
}
