Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.EnterpriseServices
Imports TransactionDemoDataAccess.DataAccess

Namespace TransactionDemoBusinessLogic
    ''' <summary>
    ''' Required makes COM+ start a transaction for each call, or join the caller's transaction if
    ''' it has one, so every step here shares one outcome.
    ''' </summary>
    <Transaction(TransactionOption.Required)> _
    Public Class AutomaticSalesComponent
        Inherits ServicedComponent
        Implements ISalesComponent
        Public Function MakeSale(ByVal connectionString As String, ByVal customerID As String, ByVal productID As Integer, ByVal requestedQty As Integer, ByVal unitPrice As Double, ByVal discount As Double) As Boolean Implements ISalesComponent.MakeSale
            Dim connection As New SqlConnection
            Dim AccessObject As New TransactionDemoDataAccess.DataAccess
            Dim status As Boolean

            Try
                ' Create and open a connection to the database
                connection.ConnectionString = connectionString
                connection.Open()

                ' Advanced Transactional determines automatically
                ' which COM+ transaction to enlist into the data
                ' access methods.  Hence, it is not necessary to
                ' pass the transaction type object to these methods
                ' as it was done in the previous transaction components.
                status = AccessObject.newOrder(connection, customerID, productID, requestedQty, unitPrice, discount)

                ' Each step runs only if the previous one returned True; a False from any step
                ' aborts the order and stock change together.
                If status Then
                    status = AccessObject.adjustInventory(connection, requestedQty, productID)

                    If status Then
                        status = AccessObject.checkCreditCard()
                    End If
                End If

                ' The final outcome is decided when the root object of the transaction finishes,
                ' so a caller sharing this transaction can still abort it.
                If status Then
                    ' The SetComplete method call is the same as a 
                    ' Commit method call for database transactions
                    ContextUtil.SetComplete()
                Else
                    ' And, the SetAbort method call is the same as 
                    ' the Rollback method call for database transactions
                    ContextUtil.SetAbort()
                    status = False
                End If
            Catch ex As Exception
                ' Vote to abort before rethrowing so a failing step can never let the transaction
                ' commit.
                ContextUtil.SetAbort()
                Throw (ex)
            Finally
                ' Close only when Open succeeded.
                If connection.State = ConnectionState.Open Then
                    connection.Close()
                End If

                MakeSale = status
            End Try
        End Function
    End Class
End Namespace
