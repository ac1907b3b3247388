' Stand-in for COM+ (System.EnterpriseServices). Making an object of a class marked
' Transaction(Required) starts a System.Transactions transaction and makes it the current one, as
' COM+ does when it activates such a component; SetComplete commits it, SetAbort rolls it back, and
' each ends it. So each component object carries one transaction: make one for each sale.
Namespace System.EnterpriseServices
    Public Enum TransactionOption
        Required
    End Enum

    <AttributeUsage(AttributeTargets.Class)>
    Public Class TransactionAttribute
        Inherits Attribute

        Public ReadOnly Value As TransactionOption

        Public Sub New(ByVal val As TransactionOption)
            Value = val
        End Sub
    End Class

    Public Class ServicedComponent
        Public Sub New()
            Dim attribute = CType(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(TransactionAttribute)), TransactionAttribute)
            If attribute IsNot Nothing AndAlso attribute.Value = TransactionOption.Required Then
                Transaction.Current = New CommittableTransaction()
            End If
        End Sub
    End Class

    Public Class ContextUtil
        Public Shared Sub SetComplete()
            EndTransaction().Commit()
        End Sub

        Public Shared Sub SetAbort()
            EndTransaction().Rollback()
        End Sub

        Private Shared Function EndTransaction() As CommittableTransaction
            EndTransaction = CType(Transaction.Current, CommittableTransaction)
            Transaction.Current = Nothing
        End Function
    End Class
End Namespace
