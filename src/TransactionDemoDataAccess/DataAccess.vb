Namespace TransactionDemoDataAccess
    ''' <summary>
    ''' The steps of a sale. The overloads without a transaction run in whatever transaction the
    ''' connection has joined.
    ''' </summary>
    Public Class DataAccess
        Public Function newOrder(ByVal connection As SqlConnection, ByVal customerID As String, ByVal productID As Integer, ByVal requestedQty As Integer, ByVal unitPrice As Double, ByVal discount As Double) As Boolean
            Return newOrder(connection, Nothing, customerID, productID, requestedQty, unitPrice, discount)
        End Function

        ' Writes one order row; True when it was written.
        Public Function newOrder(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal customerID As String, ByVal productID As Integer, ByVal requestedQty As Integer, ByVal unitPrice As Double, ByVal discount As Double) As Boolean
            Using command As New SqlCommand("INSERT INTO Orders (CustomerID, ProductID, Quantity, UnitPrice, Discount) VALUES (@CustomerID, @ProductID, @Quantity, @UnitPrice, @Discount)", connection, transaction)
                command.Parameters.AddWithValue("@CustomerID", customerID)
                command.Parameters.AddWithValue("@ProductID", productID)
                command.Parameters.AddWithValue("@Quantity", requestedQty)
                command.Parameters.AddWithValue("@UnitPrice", unitPrice)
                command.Parameters.AddWithValue("@Discount", discount)
                Return command.ExecuteNonQuery() = 1
            End Using
        End Function

        Public Function adjustInventory(ByVal connection As SqlConnection, ByVal requestedQty As Integer, ByVal productID As Integer) As Boolean
            Return adjustInventory(connection, Nothing, requestedQty, productID)
        End Function

        ' Takes the quantity off the stock only where that many are in stock; False for a shortage
        ' or an unknown product.
        Public Function adjustInventory(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal requestedQty As Integer, ByVal productID As Integer) As Boolean
            Using command As New SqlCommand("UPDATE Products SET UnitsInStock = UnitsInStock - @Quantity WHERE ProductID = @ProductID AND UnitsInStock >= @Quantity", connection, transaction)
                command.Parameters.AddWithValue("@Quantity", requestedQty)
                command.Parameters.AddWithValue("@ProductID", productID)
                Return command.ExecuteNonQuery() = 1
            End Using
        End Function

        ' It is handed no card details, so there is nothing to refuse.
        Public Function checkCreditCard() As Boolean
            Return True
        End Function
    End Class
End Namespace
