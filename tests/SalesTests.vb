''' <summary>
''' Checks both sale components against the same three outcomes through xUnit theories, each run on
''' a fresh database from NewDatabase. Sale makes a new component for every sale, and Query reads
''' the results back as text on a separate connection. A good sale must write one order and take its
''' quantity off stock, a shortage must change nothing, and an error after the order insert must be
''' rethrown and leave no order row.
''' </summary>
Public Class SalesTests
    ' A fresh SQLite database made from the shipped schema; returns its connection string.
    Private Shared Function NewDatabase() As String
        ' A GUID file name keeps every test on its own database.
        Dim connectionString = "Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        Query(connectionString, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "TransactionDemoDataAccess", "Schema.sql")))
        Return connectionString
    End Function

    Private Shared Function Query(ByVal connectionString As String, ByVal sql As String) As String
        Using connection As New SqlConnection With {.ConnectionString = connectionString}
            connection.Open()
            Using command As New SqlCommand(sql, connection, Nothing)
                Return CStr(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A new object each time, since each component object carries one transaction; customer,
    ''' product, price and discount are fixed.
    ''' </summary>
    Private Shared Function Sale(ByVal component As Type, ByVal connectionString As String, ByVal requestedQty As Integer) As Boolean
        Return CType(Activator.CreateInstance(component), ISalesComponent).MakeSale(connectionString, "ALFKI", 1, requestedQty, 18.5, 0.1)
    End Function

    <Theory>
    <InlineData(GetType(ManualSalesComponent))>
    <InlineData(GetType(AutomaticSalesComponent))>
    Public Sub SaleWritesTheOrderAndTakesTheStock(ByVal component As Type)
        Dim connectionString = NewDatabase()
        Assert.True(Sale(component, connectionString, 3))
        Assert.Equal("ALFKI 1 3 18.5 0.1", Query(connectionString, "SELECT CustomerID || ' ' || ProductID || ' ' || Quantity || ' ' || UnitPrice || ' ' || Discount FROM Orders"))
        ' Product 1 starts with 10 units, so selling 3 leaves 7.
        Assert.Equal("7", Query(connectionString, "SELECT UnitsInStock FROM Products WHERE ProductID = 1"))
    End Sub

    <Theory>
    <InlineData(GetType(ManualSalesComponent))>
    <InlineData(GetType(AutomaticSalesComponent))>
    Public Sub ShortageWritesNothing(ByVal component As Type)
        Dim connectionString = NewDatabase()
        ' Asking for 11 of the 10 in stock makes the guarded stock update match no row.
        Assert.False(Sale(component, connectionString, 11))
        Assert.Equal("0", Query(connectionString, "SELECT COUNT(*) FROM Orders"))
        Assert.Equal("10", Query(connectionString, "SELECT UnitsInStock FROM Products WHERE ProductID = 1"))
    End Sub

    ' The order is written before the stock step fails, so the rethrown error must undo it.
    <Theory>
    <InlineData(GetType(ManualSalesComponent))>
    <InlineData(GetType(AutomaticSalesComponent))>
    Public Sub ErrorIsRethrownAndWritesNothing(ByVal component As Type)
        Dim connectionString = NewDatabase()
        ' With Products gone, the stock update fails after the order insert.
        Query(connectionString, "DROP TABLE Products")
        Assert.Throws(Of Microsoft.Data.Sqlite.SqliteException)(Function() Sale(component, connectionString, 3))
        Assert.Equal("0", Query(connectionString, "SELECT COUNT(*) FROM Orders"))
    End Sub
End Class
