using System;
using System.Data;
using System.Data.SqlClient;
using DataAccess;
namespace BusinessLogic
{
	//Use Manual Transactions
	public class ManualSalesComponent : ISalesComponent
	{
		public ManualSalesComponent()
		{
		}

			
		/// <summary>
		/// Same contract as the automatic version, but an exception is turned into a rollback and a
		/// false result. It is never rethrown.
		/// </summary>
		public bool MakeSale(string connectionString, string customerID, int productID, int requestedQty, double unitPrice, double discount)
		{			
			SqlConnection conn = new SqlConnection();
			bool ok;			
			DataAccess.DataAccess db = new DataAccess.DataAccess();

			//Set connection to the database
			conn.ConnectionString = connectionString;
			conn.Open();
			//Start the transaction
			SqlTransaction tran = conn.BeginTransaction(); 
			try
			{
				//Call functions in the DataAccess class in turn, passing in the transaction object 
				ok = db.newOrder(conn, tran, customerID, productID, requestedQty, unitPrice, discount);
				if (ok)
				{
					// The transaction must be passed, because SqlClient commands on a connection
					// with an open transaction must enlist in it.
					ok = db.adjustInventory(conn, tran, requestedQty, productID);
					if (ok)
						ok = db.checkCreditCard();
				}

				//Vote for the success of the transaction. If one is against, the whole transaction
				//is aborted
				if (ok)
					tran.Commit();
				else
				{
					// checkCreditCard takes no transaction, so only the order and stock changes
					// are undone.
					tran.Rollback();
					ok = false;
				}
				return ok;
			}
			catch (System.Exception)
			{
				//If encounter error, abort the whole transaction
				tran.Rollback();
				return false;		
			}
			finally
			{
				//Release the resources occupied by the transaction object
				tran.Dispose();
				if (conn.State == ConnectionState.Open) conn.Close();
			}
		}
	}
}
