' Records a sale in one local database transaction that is passed explicitly to the order and
' inventory data access calls. Each step runs only if the previous one returned True. Success
' commits, anything else rolls back, and exceptions are rethrown after the rollback.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports TransactionDemoDataAccess.DataAccess

Namespace TransactionDemoBusinessLogic
    Public Class ManualSalesComponent
        Implements ISalesComponent
        Public Function MakeSale(ByVal connectionString As String, ByVal customerID As String, ByVal productID As Integer, ByVal requestedQty As Integer, ByVal unitPrice As Double, ByVal discount As Double) As Boolean Implements ISalesComponent.MakeSale
            Dim connection As New SqlConnection
            Dim transaction As SqlTransaction
            Dim AccessObject As New TransactionDemoDataAccess.DataAccess
            Dim status As Boolean

            Try
                ' Create and open a connection to the database
                connection.ConnectionString = connectionString
                connection.Open()

                ' Start a transaction object and explicitly enlist
                ' the data access methods in it.
                transaction = connection.BeginTransaction()
                ' The order insert and the inventory change share this connection and transaction,
                ' so a later rollback undoes both.
                status = AccessObject.newOrder(connection, transaction, customerID, productID, requestedQty, unitPrice, discount)

                If status Then
                    status = AccessObject.adjustInventory(connection, transaction, requestedQty, productID)

                    If status Then
                        status = AccessObject.checkCreditCard()
                    End If
                End If

                If status Then
                    transaction.Commit()
                Else
                    transaction.Rollback()
                    status = False
                End If

            Catch ex As Exception
                ' transaction is still Nothing if opening the connection or BeginTransaction
                ' failed, so there is nothing to roll back.
                If transaction IsNot Nothing Then
                    transaction.Rollback()
                End If
                Throw (ex)
            Finally
                ' This runs on both paths, but when an exception is rethrown the caller never sees
                ' this value.
                MakeSale = status
                If transaction IsNot Nothing Then
                    transaction.Dispose()
                End If

                ' The connection is closed after the transaction is disposed, and only if Open
                ' succeeded.
                If connection.State = ConnectionState.Open Then
                    connection.Close()
                End If
            End Try
        End Function
    End Class
End Namespace
