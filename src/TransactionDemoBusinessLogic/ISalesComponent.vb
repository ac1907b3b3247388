' Declares the sale operation implemented by both the manual and automatic sales components.
Namespace TransactionDemoBusinessLogic
    Public Interface ISalesComponent
        Function MakeSale(ByVal connectionString As String, ByVal customerID As String, ByVal productID As Integer, ByVal requestedQty As Integer, ByVal unitPrice As Double, ByVal discount As Double) As Boolean
    End Interface
End Namespace
