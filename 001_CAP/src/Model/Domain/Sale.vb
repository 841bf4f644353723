Namespace Model.Domain
    ''' <summary>
    ''' The current sale and its line items.
    ''' </summary>
    Public Class Sale
        Public Shared Property CurrentSale As New Sale
        Public Property LineItems As New List(Of LineItem)

        Public Shared Sub AddItem(ByVal psID As String, ByVal pdQty As Decimal, ByVal pbFlag As Boolean)
            CurrentSale.LineItems.Add(New LineItem With {.ID = psID, .Qty = pdQty})
        End Sub
    End Class

    Public Class LineItem
        Public Property ID As String
        Public Property Qty As Decimal
    End Class
End Namespace
