using System;
using System.Data;
using System.EnterpriseServices;
using System.Data.SqlClient;
using DataAccess;
namespace BusinessLogic
{
	//Use Automatic (Declarative) Transactions
	[Transaction(TransactionOption.Required)]
	public class AutomaticSalesComponent : ServicedComponent, ISalesComponent
	{
		public AutomaticSalesComponent()
		{
		}

		/// <summary>
		/// Runs inside a COM+ transaction, so the data calls join it. A false result means this
		/// context voted to abort.
		/// </summary>
		public bool MakeSale(string connectionString, string customerID, int productID, int requestedQty, double unitPrice, double discount)
		{			
			SqlConnection conn = new SqlConnection();
			bool ok = false;			
			DataAccess.DataAccess db = new DataAccess.DataAccess();

			try
			{
				//Set connection to the database
				conn.ConnectionString = connectionString;
				conn.Open();

				//Call functions in the DataAccess class in turn				
				ok = db.newOrder(conn, customerID, productID, requestedQty, unitPrice, discount);
				// Each step runs only if the previous one succeeded. The order is created first,
				// then stock is reduced, then the card is checked.
				if (ok)
				{
					ok = db.adjustInventory(conn, requestedQty, productID);
					if (ok)
						ok = db.checkCreditCard();
				}

				//Vote for the success of the transaction. If one is against, the whole transaction
				//is aborted
				if (ok)
					ContextUtil.SetComplete();
				else
				{
					ContextUtil.SetAbort();
					ok = false;
				}
				return ok;
			}
			catch (System.Exception e)
			{
				//If encounters error, abort the whole transaction
				ContextUtil.SetAbort();
				throw e; //Raise the exception to the front end
			}
			finally
			{
				// The vote above decides commit or rollback. Closing the connection does not
				// decide it.
				if (conn.State == ConnectionState.Open) conn.Close();
			}
		}
	}
}
