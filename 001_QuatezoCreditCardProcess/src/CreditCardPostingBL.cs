using System;
using System.Text;
using System.Data;
using System.Xml.Serialization;
using System.IO.IsolatedStorage;

using InterSystems.Data.CacheClient;

using Quatezo.Data;

namespace Quatezo.CreditCardProcess
{
	/// <summary>
	/// This class performs Medics Elite Credit Card posting business logic.
	/// </summary>
	public class CreditCardPostingBL: CreditTransactionInfo
	{
		// This pointer to Database object
		// that has database information for Elite DBMS.
		private Database database = null;
		// Determines if Credit Card posting will connect
		// directly to the Medic Elite database.
		private bool integratedMode = false;
		// Determines if Credit Card posting will be using PremierComm com component to insert, query and retrieve credit card trans
		// to and from Elite's database.
		private bool _useComm = false;		
		// This is COM object that processes Credit card to Elitle database.
		private PremierCommServer _premcomm = null;
		
		/// <summary>
		/// Accessor and Mutator for EliteDatabase
		/// </summary>
		[XmlIgnore]
		public Quatezo.Data.Database EliteDatabase
		{
			get { return this.database; }
			set { this.database = value; }
		}

		/// <summary>
		/// Accessor and Mutator for IntegratedMode
		/// </summary>
		[XmlIgnore]
		public bool IntegratedMode
		{
			get { return this.integratedMode; }
			set { this.integratedMode = value; }
		}

		/// <summary>
		/// Gets/Sets if PremCommServer is being used.
		/// </summary>
		[XmlIgnore]
		public bool UseComm
		{
			get {	return _useComm; }
			set { _useComm = value;	}
		}
		
		/// <summary>
		/// Returns the PremierCommServer
		/// </summary>
		[XmlIgnore]
		public PremierCommServer PremCommServer
		{
			get { return _premcomm;	}
		}

        /// <summary>
        /// Default Public Constructor
        /// </summary>
		public CreditCardPostingBL()
		{
			this.Initialize();
		}
		
        /// <summary>
        /// Public Constructor that allows us to pass a Database object to this business class.
        /// </summary>
        /// <param name="database"></param>
		public CreditCardPostingBL(Database database)
		{
			this.EliteDatabase = database;
			this.Initialize();
		}

        /// <summary>
        /// Public Constructor that allows us to pass a PaymentGatewayInfo object and a Database object
        /// to this business class.
        /// </summary>
        /// <param name="src"></param>
        /// <param name="database"></param>
		public CreditCardPostingBL(PaymentGatewayInfo src, Database database) : base(src)
		{
			this.EliteDatabase = database;
			this.Initialize();
		}
		
		/// <summary>
		/// Opens Medic Elite's Database using application preferences.
		/// </summary>
		/// <param name="server"></param>
		/// <param name="port"></param>
		/// <param name="directory"></param>
		/// <param name="dbuser"></param>
		/// <param name="dbpassword"></param>
		/// <param name="appuser"></param>
		public void UpdateDbConnection (string server, int port, string directory, string dbuser, string dbpassword, string appuser, int entity)
		{
			// Creates a Database on first use so the settings below have somewhere to go. An
			// existing Database is updated in place, not replaced.
			if (this.EliteDatabase == null)
			{
				this.EliteDatabase = new Database();
			}
			// Each setting is applied only when supplied. Empty strings, a zero port and a zero
			// entity keep the current value, so a caller can change one field without resending
			// the others.
			if (!String.IsNullOrEmpty(server))
			{
				this.EliteDatabase.Server = server;
			}
			if (port != 0)
			{
				this.EliteDatabase.Port = port;
			}
			if (!String.IsNullOrEmpty(dbuser))
			{
				this.EliteDatabase.UserName = dbuser;
			}
			if (!String.IsNullOrEmpty(dbpassword))
			{
				this.EliteDatabase.Password = dbpassword;
			}
			if (!String.IsNullOrEmpty(directory))
			{
				this.EliteDatabase.Directory = directory;
			}
			if (entity != 0)
			{
				this.EliteDatabase.Entity = entity;
				this.Entity = entity;
			}
			if (!String.IsNullOrEmpty(appuser))
			{
				this.EliteDatabase.AppUser = appuser;
			}
		}
		/// <summary>
		/// The comm server is built only on the first call. Later calls with different settings
		/// leave the first instance in place.
		/// </summary>
		public void UpdateCommConnection(string server,string port,string username,string pw,string entity,int timeout)
		{
			if (this._premcomm == null)
			{
				this._premcomm = new PremierCommServer(server, port, username, pw, entity, timeout);
			}
		}
		
		/// <summary>
		/// Hooks the card authorized event and turns off integrated mode.
		/// </summary>
		private void Initialize()
		{
			// Every constructor calls this exactly once, so each instance has the handler attached
			// once. IntegratedMode starts false, so the Premier application is used until a caller
			// switches it.
			this.OnCardAuthorized += new EventHandler<EventArgs>(MedicsEliteCreditCardPosting_OnCardAuthorized);
			this.IntegratedMode = false;
		}

		private void MedicsEliteCreditCardPosting_OnCardAuthorized(object sender, EventArgs args)
		{
		}

		#region "Saving Transacation"
		/// <summary>
		/// Private method that allows us to insert into Medic Elite's CreditCard enquence table using a concrete
		/// CreditCardApplication class.
		/// </summary>
		/// <param name="dApp"></param>
		/// <returns></returns>
		private bool SaveRecord(ICreditCard dApp)
		{
			// A null application is reported as a failed save, not thrown.
			if (dApp == null)
			{
				return false;
			}

			bool status = false;
			
			string errorMessage = string.Empty;
			try
			{
				// Exceptions from the save are caught here and stored in ErrorMessage and
				// ErrorMsgObject, so callers only see false.
				status = dApp.SaveCreditCardTransactionQueue(this);
				
				if (! status)
				{
					// On a plain false result ErrorMessage is set to an empty string, which
					// replaces any earlier text.
					this.ErrorMessage = errorMessage;
				}
			}
			catch (Exception ex)
			{
				this.ErrorMessage = ex.Message;
				this.ErrorMsgObject = ex;
			}
			
			return status;
		}

		/// <summary>
		/// Saving of data will depend on the value of IntegratedMode.  
		/// Uses MedicEliteCreditCardApplication if in Integrated Mode
		/// or PremierCreditCardApplication if not.
		/// </summary>
		/// <returns></returns>
		private bool SaveRecord()
		{
			bool status = false;
			ICreditCard dApp = null;
			
			// Integrated mode passes only the server, app user and directory. Otherwise the
			// Premier application gets the whole Database plus the comm settings.
			if (this.IntegratedMode)
			{
				dApp = new MedicEliteCreditCardApplication(this.EliteDatabase.Server, this.EliteDatabase.AppUser, this.EliteDatabase.Directory, Entity);
			}
			else
			{
				dApp = new PremierCreditCardApplication(this.EliteDatabase, Entity, _useComm, _premcomm);
			}
			
			try
			{
				status = SaveRecord(dApp);
			}
			finally
			{
				// The application is disposed even when the save throws.
				if (dApp != null)
				{
					dApp.Dispose();
				}
			}
			
			return status;
		}
		#endregion

		#region "Posting Payment to Database"

		/// <summary>
		/// Payment posting using one of the ICreditCard
		/// </summary>
		/// <param name="dApp"></param>
		/// <returns></returns>
		private bool PostPayment(ICreditCard dApp)
		{
			if (dApp == null)
			{
				return false;
			}
			
			bool status = false;

			string errorMessage = string.Empty;
			try
			{
				// Posting problems go to PostingError and PostErrorMsgObject. These are kept apart
				// from the ErrorMessage that queueing uses.
				status = dApp.PostCreditTransaction(this);

				if (!status)
				{
					this.PostingError = errorMessage;
				}
			}
			catch (Exception ex)
			{
				this.PostingError = ex.Message;
				this.PostErrorMsgObject = ex;
			}
			
			return status;

		}

		/// <summary>
		/// Using credit card data object, stored above, post record to 
		/// Elite.
		/// </summary>
		private bool PostPayment()
		{
			bool status = false;
			ICreditCard dApp = null;
			
			if (this.IntegratedMode)
			{
				dApp = new MedicEliteCreditCardApplication(this.EliteDatabase.Server, this.EliteDatabase.AppUser, this.EliteDatabase.Directory, Entity);
			}
			else
			{
				dApp = new PremierCreditCardApplication(this.EliteDatabase, Entity
					, UseComm, PremCommServer);
			}
						
			try
			{
				status = PostPayment(dApp);
			}
			finally
			{
				if (dApp != null)
				{
					dApp.Dispose();
				}
			}

			return status;
		}
		#endregion

		/// <summary>
		///  Inserts transaction to acctedi credit card enquence and post record to acct and acctdtl
		/// </summary>
		/// <returns></returns>
		public ProcessStatus SaveAndPost()
		{
			string errorMessage = string.Empty;
			// One application instance serves both the queue step and the post step, and it is
			// disposed once at the end.
			ICreditCard dApp = null;

			if (this.IntegratedMode)
			{
				dApp = new MedicEliteCreditCardApplication(this.EliteDatabase.Server, this.EliteDatabase.AppUser, this.EliteDatabase.Directory, Entity);
			}
			else
			{
				dApp = new PremierCreditCardApplication(this.EliteDatabase, Entity, _useComm, _premcomm);
			}
			try
			{					
				// The order matters: a record is queued before it is posted. When queueing fails
				// the result is QueueFailed and posting is never tried.
				if (!SaveRecord(dApp))
				{
					return ProcessStatus.QueueFailed;
				}
				
				// When posting fails the queued record stays in place. PostingFailed tells the
				// caller that the queue step did succeed.
				if (!PostPayment(dApp))
				{
					return ProcessStatus.PostingFailed;
				}
			}
			finally
			{
				if (dApp != null)
				{
					dApp.Dispose();
				}
			}
			return ProcessStatus.Success;
		}

		/// <summary>
		/// Processes the sale and, in production, queues or posts the transaction
		/// according to the posting method.
		/// </summary>
		/// <returns></returns>
		public override ProcessStatus ProcessSale()
		{
			ProcessStatus status = base.ProcessSale();

			try
			{
				// Database work happens only when the gateway approved the sale and the mode is
				// Production. In every other case the status from the base call is returned
				// unchanged.
				if (status == ProcessStatus.Authorized && this.TransMode == ProcessMode.Production)
				{
					switch (this.PostingMethod)
					{
						case CardPostMethod.Automatic:
							status = SaveAndPost();
							break;
						// Manual, and any posting method not listed here, only queue the sale for
						// later posting.
						case CardPostMethod.Manual:
						default:
							if (this.SaveRecord())
							{
								status = ProcessStatus.Success;
							}
							else
							{
								status = ProcessStatus.QueueFailed;
							}
							break;
					}
					
				}
			}
			catch (InvalidRecordException irex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = irex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():InvalidRecordException");
				System.Diagnostics.Trace.WriteLineIf((irex.StackTrace != null),irex.StackTrace);
			}
			catch (System.DllNotFoundException dllex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = dllex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():DllNotFoundException");
				System.Diagnostics.Trace.WriteLineIf((dllex.StackTrace != null),dllex.StackTrace);
			}
			catch (System.EntryPointNotFoundException enpex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = enpex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():EntryPointNotFoundException");
				System.Diagnostics.Trace.WriteLineIf((enpex.StackTrace != null),enpex.StackTrace);
			}
			catch (System.Exception ex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = ex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():Exception");
				System.Diagnostics.Trace.WriteLineIf((ex.StackTrace != null),ex.StackTrace);
			}
			
			return status;
		}
		
		/// <summary>
		/// Processes the void and, in production, voids the transaction
		/// in the Elite database.
		/// </summary>
		/// <returns></returns>
		public override ProcessStatus ProcessVoid()
		{
			ProcessStatus status = base.ProcessVoid();

			try
			{
				// Exceptions from the void call itself are caught inside. Exceptions raised while
				// creating the application are caught only if they are DllNotFoundException or
				// EntryPointNotFoundException; any other kind reaches the caller.
				if (status == ProcessStatus.Authorized && this.TransMode == ProcessMode.Production)
				{
					ICreditCard dApp = null;
					
					if (this.IntegratedMode)
					{
						dApp = new MedicEliteCreditCardApplication(this.EliteDatabase.Server, this.EliteDatabase.AppUser, this.EliteDatabase.Directory, Entity);
					}
					else
					{
                        dApp = new PremierCreditCardApplication(this.EliteDatabase, Entity, _useComm, _premcomm);
					}

					try
					{
						//Use the dApp (Data application) ICreditCard interface and call VoidCreditTransaction method
						if (!dApp.VoidCreditTransaction(this))
						{
							status = ProcessStatus.QueueFailed;
						}
					}
					catch (Exception ex)
					{
						// Void errors are recorded only in the posting error fields. ErrorMessage
						// is left as it was.
						this.PostingError = ex.Message;
						this.PostErrorMsgObject = ex;
						status = ProcessStatus.QueueFailed;
					}
					finally
					{
						dApp.Dispose();
					}
				}
			}
			catch (System.DllNotFoundException dllex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = dllex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():DllNotFoundException");
				System.Diagnostics.Trace.WriteLineIf((dllex.StackTrace != null),dllex.StackTrace);
			}
			catch (System.EntryPointNotFoundException enpex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = enpex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():EntryPointNotFoundException");
				System.Diagnostics.Trace.WriteLineIf((enpex.StackTrace != null),enpex.StackTrace);
			}
			return status;
		}

		/// <summary>
		/// Processes the refund and, in production, refunds the transaction
		/// in the Elite database.
		/// </summary>
		/// <returns></returns>
		public override ProcessStatus ProcessRefund()
		{
			ProcessStatus status = base.ProcessRefund();

			try
			{
				if (status == ProcessStatus.Authorized && this.TransMode == ProcessMode.Production)
				{
					ICreditCard dApp = null;
					
					if (this.IntegratedMode)
					{
						dApp = new MedicEliteCreditCardApplication(this.EliteDatabase.Server, this.EliteDatabase.AppUser, this.EliteDatabase.Directory, Entity);
					}
					else
					{
                        dApp = new PremierCreditCardApplication(this.EliteDatabase, Entity, _useComm, _premcomm);
					}
					
					try
					{
						// Use the dApp (Data application) ICreditCard interface and call RefundCreditTransaction method
						if (!dApp.RefundCreditTransaction(this))
						{
							status = ProcessStatus.QueueFailed;
						}
					}
					catch (Exception ex)
					{
						// On a refund the error is also copied to ErrorMessage, which the void
						// path does not do.
						this.PostingError = ex.Message;
						this.PostErrorMsgObject = ex;
						this.ErrorMessage = ex.Message;
						status = ProcessStatus.QueueFailed;
					}
					finally
					{
						dApp.Dispose();
					}
				}
			}
			catch (System.DllNotFoundException dllex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = dllex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():DllNotFoundException");
				System.Diagnostics.Trace.WriteLineIf((dllex.StackTrace != null),dllex.StackTrace);
			}
			catch (System.EntryPointNotFoundException enpex)
			{
				status = ProcessStatus.QueueFailed;
				this.ErrorMessage = enpex.Message;
				System.Diagnostics.Trace.WriteLine("ProcessSale():EntryPointNotFoundException");
				System.Diagnostics.Trace.WriteLineIf((enpex.StackTrace != null),enpex.StackTrace);
			}
			return status;
		}

		/// <summary>
		/// Serializes CreditCardPostingBL object to Machine store, 
		/// in an 'Quatezo' folder of the machine isolated storage.
		/// </summary>
		public void LogCurrentStateInIsolatedStorage()
		{
			// The machine-scoped store for this assembly is shared by all users on the computer.
			System.Xml.Serialization.XmlSerializer s = new XmlSerializer(typeof(CreditCardPostingBL));
			// The store is closed when the block ends, even when opening the stream throws.
			using (IsolatedStorageFile isoFile = IsolatedStorageFile.GetMachineStoreForAssembly())
			{
				try
				{
					// A failure to create the folder is only traced. If the folder does not exist,
					// opening the stream below throws.
					isoFile.CreateDirectory("Quatezo");
				}
				catch (IsolatedStorageException isoex)
				{
					System.Diagnostics.Trace.WriteLine("Creating 'Quatezo' folder in machine IsolatedStorage failed, " + isoex.Message);
				}
				catch (Exception ex)
				{
					System.Diagnostics.Trace.WriteLine("Creating 'Quatezo' folder in machine IsolatedStorage failed, " + ex.Message);
				}
		
				StringBuilder fileName = new StringBuilder();
				// The file is named after the current time as a Windows file time, in 100-nanosecond
				// ticks since 1601, for example 130000000000000000.cdt. CreateNew throws if a file
				// with that name already exists.
				fileName.AppendFormat (@"Quatezo\{0}.cdt", DateTime.Now.ToFileTime().ToString());
				IsolatedStorageFileStream ifs = new IsolatedStorageFileStream(fileName.ToString(), System.IO.FileMode.CreateNew, isoFile);

				try
				{
					s.Serialize(ifs, this);
				}
				catch (InvalidOperationException ioex)
				{
					// This failure is traced only when it carries an inner exception.
					System.Diagnostics.Trace.WriteLineIf((ioex.InnerException != null),"Serializing authorized transaction data failed.\nInvalid Operation Exception\n " + (ioex.InnerException != null ? ioex.InnerException.Message : string.Empty));
				}
				catch (Exception ex)
				{
					System.Diagnostics.Trace.WriteLine("Serializing authorized transaction data failed.\n" + ex.Message);
				}
				finally
				{
					if (ifs != null)
					{
						ifs.Dispose();
					}
				}
			}
		}

		
		/// <summary>
		/// Serializes CreditCardPostingBL object to a file in appDataPath named after the current file time, with extension .cdt
		/// </summary>
		/// <param name="appDataPath"></param>
		public void LogCurrentState(string appDataPath)
		{
			// An empty path is rejected with an ArgumentNullException named AppDataPath.
			if (appDataPath.Length == 0)
			{
				throw new ArgumentNullException("AppDataPath");
			}
			XmlSerializer s = new XmlSerializer (typeof(CreditCardPostingBL));
			
			StringBuilder fileName = new StringBuilder();
			// The path is joined with a backslash, for example C:\Data gives
			// C:\Data\<filetime>.cdt. File.Create overwrites an existing file of the same name.
			fileName.AppendFormat("{0}\\{1}.cdt", appDataPath, DateTime.Now.ToFileTime().ToString());

			using(System.IO.FileStream fs = System.IO.File.Create(fileName.ToString()))
			{
				try
				{
					s.Serialize(fs, this);
				}
				catch (InvalidOperationException ioex)
				{
					System.Diagnostics.Trace.WriteLineIf((ioex.InnerException != null),"[InvalidOperationException] Serializing authorized transaction data failed. " + (ioex.InnerException != null ? ioex.InnerException.Message : string.Empty));
				}
				catch (System.Security.SecurityException sex)
				{
					System.Diagnostics.Trace.WriteLine("[SecurityException] Serializing authorized transaction data failed. " + sex.Message);
				}
				catch (Exception ex)
				{
					System.Diagnostics.Trace.WriteLine("[Exception] Serializing authorized transaction data failed. " + ex.Message);
				}
				finally
				{
					fs.Close();
				}
			}
		}

		#region Credit Card Transactions 
		/// <summary>
		/// Returns a list of Refundable or Voidable credit card transactions.
		/// </summary>
		/// <param name="tableName">The table that will hold the result returned</param>
		/// <param name="filter">The filter for the query</param>
		/// <param name="order">The sort for the query</param>
		/// <param name="commparams">The parameters for the comm server query</param>
		/// <param name="isVoidableTransList">Determines if table will result will be voidable or nonvoidable</param>
		/// <returns></returns>
		protected internal override DataTable GetAuthorizedTransList(string tableName, string filter, string order, string commparams, bool isVoidableTransList)
		{
			if (this.EliteDatabase == null)
			{
				throw new InvalidRecordException("Database information is invalid");
			}

			string errMsg = string.Empty;
			DataTable dt = null;
			// The comm path ignores tableName, filter and order and sends only commparams.
			if (_useComm)
			{
				try
				{
                    PremierCommDataManager.OperationType operation;
					if (isVoidableTransList)
					{
						operation = PremierCommDataManager.OperationType.DT_CCVOIDABLETRANS;
					}
					else
					{
						operation =	PremierCommDataManager.OperationType.DT_CCREFUNDABLETRANS;
					}
					dt = PremierCommDataManager.CommGetDataAsDataTable(operation,_premcomm,string.Empty,commparams);
				}
				catch (Exception ex)
				{
					errMsg = ex.Message;
				}
			}
			else
			{
				// The table name is placed directly into the SQL text, so it must pass the
				// identifier check. The filter and order are inserted unchanged and must already
				// be valid SQL fragments.
				if (!IsSqlIdentifier(tableName))
				{
					throw new ArgumentException("Table name is not a valid identifier", "tableName");
				}
				using(CacheConnection conn = this.EliteDatabase.GetConnection())
				{
					using (CacheCommand command = conn.CreateCommand())
					{
						StringBuilder query = new StringBuilder();
						// transType='S' limits the list to sales, whether the list is voidable or
						// refundable.
						query.AppendFormat("SELECT internalId AS ID,entity AS Entity,account AS Acct,paymentDate as DateOfPost,paymentAmount AS Amount,effectiveAmount As EffAmt, transId AS AuthTransNo,cardNo AS CardNo,cardType As CardType FROM {0} WHERE {1} AND transType='S' {2}", tableName, filter, order);

						command.CommandText = query.ToString();
						command.CommandType = CommandType.Text;
						dt = new DataTable(tableName);

						using (CacheDataAdapter adapter = new CacheDataAdapter(command))
						{
							try
							{
								conn.Open();
								adapter.Fill(dt);
							}
							catch (CacheException cex)
							{
								errMsg = cex.Message;
							}
							catch (Exception ex)
							{
								errMsg = ex.Message;
							}
							finally
							{
								conn.Close();
							}
						}
					}
				}
			}
			// Errors from either path surface as one InvalidRecordException, raised after the
			// connection has been closed. A partly filled table is never returned.
			if (errMsg.Length > 0)
			{
				throw new InvalidRecordException(errMsg);
			}
			return dt;
		}

		/// <summary>
		/// Determines if a name consists only of SQL identifier characters (letters, digits, '_', '%' and '.' for schema qualification).
		/// </summary>
		private static bool IsSqlIdentifier(string name)
		{
			if (String.IsNullOrEmpty(name))
			{
				return false;
			}
			foreach (char c in name)
			{
				// Letters, digits, '_', '%' and '.' are the only characters allowed. Spaces,
				// quotes and semicolons are rejected.
				if (!char.IsLetterOrDigit(c) && c != '_' && c != '%' && c != '.')
				{
					return false;
				}
			}
			return true;
		}
		
		/// <summary>
		/// Gets a list of voidable credit card transactions given a transaction date, merchant ids and entity.
		/// </summary>
		/// <param name="tableName">Table name</param>
		/// <param name="tm">Transaction date</param>
		/// <param name="merchantIds">Array of merchant ids</param>
		/// <param name="entity">Entity</param>
		/// <returns></returns>
		public override System.Data.DataTable VoidableTransList(string tableName, DateTime tm,  string[] merchantIds, int entity)
		{
			//Build filter
			StringBuilder filter = new StringBuilder();
			StringBuilder commparam = new StringBuilder();
			// The filter matches a single payment day. commparam is tab-separated as date,
			// comma-joined merchant ids, entity. For example ids A and B with entity 3 give
			// "<date>\tA,B\t3".
			filter.AppendFormat("paymentDate='{0}'", tm.ToString("yyyy-MM-dd"));
			commparam.Append(tm.ToString("yyyy-MM-dd"));
			commparam.Append("\t");

			if (merchantIds != null && merchantIds.Length > 0)
			{
				filter.Append(" AND merchantCode in (");
				foreach (string merchantId in merchantIds)
				{
					// Single quotes are doubled so each id stays inside its SQL string literal,
					// and a null id becomes ''. The comm parameter gets the raw id.
					filter.AppendFormat("'{0}',", (merchantId ?? string.Empty).Replace("'", "''"));
					commparam.AppendFormat("{0},", merchantId);
				}
				// Drops the trailing comma after the last id.
				filter.Remove(filter.Length - 1, 1);
				filter.Append(")");
				commparam.Remove(commparam.Length - 1, 1).Append("\t");
			}
			else
			{
				// With no ids the merchant field is left empty, but the tab keeps the entity in
				// the third position.
				commparam.Append("\t");
			}
			
			// An entity of zero or less adds no entity filter and leaves the last comm field
			// empty.
			if (entity > 0)
			{
				filter.AppendFormat(" AND entity = {0}", entity);
				commparam.Append(entity);					
			}
			return this.GetAuthorizedTransList(tableName, filter.ToString(), string.Empty, commparam.ToString(), true);
		}
		
		/// <summary>
		/// Gets a list of refundable credit card transactions given a date range, merchant ids and entity.
		/// </summary>
		/// <param name="tableName">Table name</param>
		/// <param name="fromDate">From date</param>
		/// <param name="toDate">To date</param>
		/// <param name="merchantIds">Array of merchant ids</param>
		/// <param name="entity">Entity</param>
		/// <returns></returns>
		public override DataTable RefundableTransList(string tableName, DateTime fromDate, DateTime toDate, string[] merchantIds, int entity)
		{
			//Build filter
			StringBuilder filter = new StringBuilder();
			StringBuilder commparam = new StringBuilder();
			// A payment qualifies when its date is on or after toDate and before fromDate, so
			// fromDate is the exclusive upper bound. Only rows with a positive effective amount
			// are listed.
			filter.AppendFormat("paymentDate<'{0}' AND paymentDate >= '{1}' and CAST(effectiveAmount AS NUMERIC) > 0", fromDate.ToString("yyyy-MM-dd"), toDate.ToString("yyyy-MM-dd"));
			commparam.Append(fromDate.ToString("yyyy-MM-dd"));
			commparam.Append("\t");
			commparam.Append(toDate.ToString("yyyy-MM-dd"));
			commparam.Append("\t");

			if (merchantIds != null && merchantIds.Length > 0)
			{
				filter.Append(" AND merchantCode in (");
				foreach (string merchantId in merchantIds)
				{
					filter.AppendFormat("'{0}',", (merchantId ?? string.Empty).Replace("'", "''"));
					commparam.AppendFormat("{0},", merchantId);
				}
				filter.Remove(filter.Length - 1, 1);
				filter.Append(")");
				commparam.Remove(commparam.Length - 1, 1).Append("\t");
			}
			else
			{
				commparam.Append("\t");
			}
			
			if (entity > 0)
			{
				filter.AppendFormat(" AND entity = {0}", entity);
				commparam.Append(entity);					
			}
			//Sort by date first
			return this.GetAuthorizedTransList(tableName, filter.ToString(), "ORDER BY paymentDate DESC", commparam.ToString(), false);
		}
		

		/// <summary>
		/// Gets the credit card transaction queue for the given date range.
		/// </summary>
		/// <returns>TransactionQueueDataSet</returns>
		public override TransactionQueueDataSet GetTransactionSummary(string tableName, DateTime fromDate, DateTime toDate)
		{
			DateTime startDate = DateTime.Today;
			DateTime endDate = DateTime.Today;

			if (this.EliteDatabase == null)
			{
				throw new InvalidRecordException("Database information is invalid");
			}
			
			startDate = fromDate;
			endDate = toDate;
			
			string errorMessage = string.Empty;
			TransactionQueueDataSet dts = null;

			StringBuilder param = new StringBuilder();
			if (_useComm)
			{
				try
				{					
					param.Append(fromDate.ToString("yyyy-MM-dd"));
					param.Append("\t");
					param.Append(toDate.ToString("yyyy-MM-dd"));
					dts = new TransactionQueueDataSet();
                    using(DataTable dt = PremierCommDataManager.CommGetDataAsDataTable(PremierCommDataManager.OperationType.DT_CCTRANSQUEUE,_premcomm,string.Empty,param.ToString()))						
					{
						if (dt != null && dt.Rows.Count > 0)
						{
							foreach(DataRow row in dt.Rows)
							{
								// Rows are imported one at a time and accepted, so the dataset
								// holds them as unchanged rows.
								dts.TransactionQueue.ImportRow(row);
								dts.TransactionQueue.AcceptChanges();
							}
						}
					}
				}
				catch (Exception ex)
				{
					errorMessage = ex.Message;
				}
			}
			else
			{
				using(CacheConnection conn = this.EliteDatabase.GetConnection())
				{
					using (CacheCommand command = conn.CreateCommand())
					{
						command.CommandText = @"MedicsElite.CreditCardTransactionQueue_ByDate";
						command.CommandType = System.Data.CommandType.StoredProcedure;
						command.Parameters.Add("startDate", CacheDbType.Date).Value = startDate;
						command.Parameters.Add("endDate", CacheDbType.Date).Value = endDate;

						dts = new TransactionQueueDataSet();
						// Constraints are turned off so that rows from the stored procedure that
						// do not fit the typed dataset's constraints do not make Fill throw.
						dts.EnforceConstraints = false;

						using (CacheDataAdapter adapter = new CacheDataAdapter(command))
						{
							try
							{
								conn.Open();
								adapter.Fill(dts, dts.TransactionQueue.TableName);									
							}
							catch (CacheException cex)
							{
								errorMessage = cex.Message;
							}
							catch (Exception ex)
							{
								errorMessage = ex.Message;
							}
							finally
							{
								conn.Close();
							}
						}
					}
				}
			}
			if (errorMessage.Length > 0)
			{
				throw new InvalidRecordException(errorMessage);
			}
			return dts;
		}

		/// <summary>
		/// Gets the credit transactions report for the given date range.
		/// </summary>
		/// <returns></returns>
		public override TransactionQueueDataSet GetCreditTransList(DateTime fromDate, DateTime toDate)
		{
			DateTime startDate = DateTime.Today;
			DateTime endDate = DateTime.Today;

			if (this.EliteDatabase == null)
			{
				throw new InvalidRecordException("Database information is invalid");
			}
			
			startDate = fromDate;
			endDate = toDate;
			
			string errorMessage = string.Empty;
			TransactionQueueDataSet dts = null;

			StringBuilder param = new StringBuilder();

			if (_useComm)
			{
				try
				{					
					param.Append(fromDate.ToString("yyyy-MM-dd"));
					param.Append("\t");
					param.Append(toDate.ToString("yyyy-MM-dd"));
					dts = new TransactionQueueDataSet();
					using(DataTable dt = PremierCommDataManager.CommGetDataAsDataTable(PremierCommDataManager.OperationType.DT_CCTRANSLIST,_premcomm,string.Empty,param.ToString()))						
					{
						if (dt != null && dt.Rows.Count > 0)
						{
							foreach(DataRow row in dt.Rows)
							{
								dts.TransCreditReport.ImportRow(row);
								dts.TransCreditReport.AcceptChanges();
							}
						}
					}
				}
				catch (Exception ex)
				{
					errorMessage = ex.Message;
				}
			}
			else
			{
				using(CacheConnection conn = this.EliteDatabase.GetConnection())
				{
					using (CacheCommand command = conn.CreateCommand())
					{
						command.CommandText = @"MedicsElite.CreditCardTransactionQueue_GetCreditTransByDate";
						command.CommandType = CommandType.StoredProcedure;
						command.Parameters.Add("startDate", CacheDbType.Date).Value = startDate;
						command.Parameters.Add("endDate", CacheDbType.Date).Value = endDate;

						dts = new TransactionQueueDataSet();
						dts.EnforceConstraints = false;

						using (CacheDataAdapter adapter = new CacheDataAdapter(command))
						{
							try
							{
								conn.Open();
								adapter.Fill(dts, dts.TransCreditReport.TableName);									
							}
							catch (CacheException cex)
							{
								errorMessage = cex.Message;
							}
							catch (Exception ex)
							{
								errorMessage = ex.Message;
							}
							finally
							{
								conn.Close();
							}
						}
					}
				}
			}
			if (errorMessage.Length > 0)
			{
				throw new InvalidRecordException(errorMessage);
			}
			return dts;
		}
		#endregion 

		/// <summary>
		/// Determines if account number is valid.
		/// </summary>
		/// <returns></returns>
		public bool IsAccountValid()
		{
			// An account of "0" counts as no account. A missing Database returns false even in
			// comm mode.
			if (String.IsNullOrEmpty(this.Account) || this.Account.CompareTo ("0") == 0 || EliteDatabase == null)
			{
				return false;
			}
			
			if (_useComm)
			{
				return UtilityDAL.IsAccountExist(Account,_premcomm);
			}
			else
			{
				using (CacheConnection conn = EliteDatabase.GetConnection())
				{
					try
					{
						// Only ArgumentNullException is caught here, and the method then falls
						// through to false. Other exceptions reach the caller.
						return UtilityDAL.IsAccountExist(Account, conn);
					}
					catch(ArgumentNullException argex)
					{
						System.Diagnostics.Trace.WriteLine("IsAccountValid - IsAccount Valid");
						System.Diagnostics.Trace.WriteLine(argex.Message);
					}

				}
			}
			return false;
		}
		
	}
}
