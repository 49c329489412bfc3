using System;
using System.Data;
using InterSystems.Data.CacheClient;

namespace Quatezo.CreditCardProcess
{
	/// <summary>
	/// Miscellaneous queries to database.
	/// </summary>
	public class UtilityDAL
	{
		public UtilityDAL()
		{
		}

		/// <summary>
		/// Function determines if Account Number exists.
		/// </summary>
		/// <param name="acct"></param>
		/// <param name="DbConnection"></param>
		public static bool IsAccountExist(string acct, CacheConnection DbConnection)
		{
			if (DbConnection == null)
			{
				throw new ArgumentNullException("DbConnection");
			}
			bool isAccount = false;

			using (CacheCommand adapterCommand = DbConnection.CreateCommand())
			{
				adapterCommand.CommandText = "MedicsElite.Utility_IsAccountExists";
				adapterCommand.CommandType = System.Data.CommandType.StoredProcedure;
				adapterCommand.Parameters.Add("Account",CacheDbType.Varchar);
				adapterCommand.Parameters["Account"].Value = acct;
				
				try
				{
					DbConnection.Open();
					// The account counts as existing when the procedure reports a nonzero result.
					// Zero means it was not found.
					int ret = adapterCommand.ExecuteNonQuery();
					isAccount = (ret == 0) ? false : true;
				}
				catch (CacheException cacex)
				{
					// Cache errors are traced and passed on, so they are not taken for a missing
					// account.
					System.Diagnostics.Trace.WriteLine("UtilityDAL.IsAccountExist caught CacheException");
					System.Diagnostics.Trace.WriteLine(cacex.Message);
					throw;
				}
				finally
				{
					// The caller's connection is always left closed, even after success.
					DbConnection.Close();
				}
			}
			return isAccount;
		}
		 
		public static bool IsAccountExist(string acct, PremierCommServer premcomm)
		{
			if (premcomm == null)
			{
				throw new ArgumentNullException("PremCommConnection");
			}
			bool isAccount = false;
			string ret = string.Empty;
			try
			{
				ret = PremierCommDataManager.CommGetDataAsString(PremierCommDataManager.OperationType.D_ISACCOUNTEXIST,premcomm,acct,string.Empty);
				// The reply means not found only when it contains '|' and "ERROR" begins at index
				// 1, after one leading character. Any other reply, including an empty one, counts
				// as an existing account.
				if (PremierCommDataManager.CharOccurs(ret,'|') > 0 && ret.IndexOf("ERROR") == 1)
				{
					System.Diagnostics.Trace.WriteLine("UtilityDAL.IsAccountExist:(acct# " + acct + ")" + ret);
					return  false;
				}
				else
				{//Account exists
					return  true;
				}
			}
			catch (Exception ex)
			{
				// Any exception from the comm call is traced and passed on, so it is not taken for
				// a missing account.
				System.Diagnostics.Trace.WriteLine("UtilityDAL.IsAccountExist caught Exception");
				System.Diagnostics.Trace.WriteLine(ex.Message);
				throw;
			}
			return isAccount;
		}
	}
}
