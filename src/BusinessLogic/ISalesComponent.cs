namespace BusinessLogic
{
	/// <summary>
	/// Contains one public method MakeSale()
	/// </summary>
	public interface ISalesComponent
	{
		/// <summary>
		/// Returns true only when every step of the sale succeeded and was committed.
		/// </summary>
		bool MakeSale(string connectionString, string customerID, int productID, int requestedQty, double unitPrice, double discount);
	}
}
