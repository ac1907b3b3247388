' Makes one sale: manual|automatic, database file, customerID, productID, quantity, unitPrice, discount.
Module Program
    Sub Main(ByVal args As String())
        Dim connectionString = "Data Source=" & args(1)
        ' Only a missing file gets the shipped schema; opening the connection creates the file,
        ' and the unused @ProductID is bound to 0.
        If Not File.Exists(args(1)) Then Query(connectionString, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "TransactionDemoDataAccess", "Schema.sql")), 0)

        Dim component As ISalesComponent
        ' Any first argument other than "automatic" picks the manual component.
        If args(0) = "automatic" Then component = New AutomaticSalesComponent() Else component = New ManualSalesComponent()
        Console.WriteLine("MakeSale returned: " & component.MakeSale(connectionString, args(2), CInt(args(3)), CInt(args(4)), CDbl(args(5)), CDbl(args(6))))
        Console.WriteLine("Units in stock: " & Query(connectionString, "SELECT UnitsInStock FROM Products WHERE ProductID = @ProductID", CInt(args(3))))
        Console.WriteLine("Order rows: " & Query(connectionString, "SELECT COUNT(*) FROM Orders", 0))
    End Sub

    Function Query(ByVal connectionString As String, ByVal sql As String, ByVal productID As Integer) As Object
        Using connection As New SqlConnection With {.ConnectionString = connectionString}
            connection.Open()
            Using command As New SqlCommand(sql, connection, Nothing)
                command.Parameters.AddWithValue("@ProductID", productID)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function
End Module
