Namespace Model.Domain
    ''' <summary>
    ''' The current sale and its line items.
    ''' </summary>
    Public Class Sale
        Public Shared Property CurrentSale As New Sale
        Public Property LineItems As New List(Of LineItem)

        Public Shared Sub AddItem(ByVal psID As String, ByVal pdQty As Decimal, ByVal pbFlag As Boolean)
            CurrentSale.LineItems.Add(New LineItem(psID, pdQty))
        End Sub
    End Class

    Public Class LineItem
        Public Property ID As String
        Public Property Qty As Decimal
        Sub New(ByVal pID As String, ByVal pQty As Decimal)
            ID = pID
            Qty = pQty
        End Sub
    End Class
End Namespace
