' Stand-in for SQL Server and its client (System.Data.SqlClient): the connection string is a SQLite
' one ("Data Source=FILE") and the work is handed on to Microsoft.Data.Sqlite. A connection opened
' while a System.Transactions transaction is current joins it, as the real client does.
Namespace System.Data.SqlClient
    Public Class SqlConnection
        Inherits SqliteConnection
        Implements IEnlistmentNotification

        ' The SQLite transaction that the joined System.Transactions transaction commits or rolls back.
        Friend Joined As SqliteTransaction

        Public Overrides Sub Open()
            MyBase.Open()
            If Transactions.Transaction.Current IsNot Nothing Then
                Joined = MyBase.BeginTransaction()
                Transactions.Transaction.Current.EnlistVolatile(Me, EnlistmentOptions.None)
            End If
        End Sub

        Public Shadows Function BeginTransaction() As SqlTransaction
            Return New SqlTransaction(MyBase.BeginTransaction())
        End Function

        Private Sub Prepare(ByVal preparingEnlistment As PreparingEnlistment) Implements IEnlistmentNotification.Prepare
            preparingEnlistment.Prepared()
        End Sub

        Private Sub Commit(ByVal enlistment As Enlistment) Implements IEnlistmentNotification.Commit
            Joined.Commit()
            enlistment.Done()
        End Sub

        Private Sub Rollback(ByVal enlistment As Enlistment) Implements IEnlistmentNotification.Rollback
            Joined.Rollback()
            enlistment.Done()
        End Sub

        Private Sub InDoubt(ByVal enlistment As Enlistment) Implements IEnlistmentNotification.InDoubt
            enlistment.Done()
        End Sub
    End Class

    Public Class SqlTransaction
        Implements IDisposable

        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(ByVal inner As SqliteTransaction)
            Me.Inner = inner
        End Sub

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCommand
        Inherits SqliteCommand

        ' Without a transaction the command runs in the one that the connection has joined, if any.
        Public Sub New(ByVal commandText As String, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
            MyBase.New(commandText, connection, If(transaction?.Inner, connection.Joined))
        End Sub
    End Class
End Namespace
