Namespace Model.Domain
Public Class SaleImport
    Public Property lstImportLine As List(Of ImportLine)
    ''' <summary>
    ''' Parsing and import both run in the constructor, so creating a SaleImport immediately adds
    ''' its lines to the sale.
    ''' </summary>
    Sub New(ByVal psFileName As String)
        Dim fileLines As String() = IO.File.ReadAllLines(psFileName)
        Dim lineElements As String()
        Dim ID As String
        Dim Qty As Decimal
        lstImportLine = New List(Of ImportLine)
        For Each line As String In fileLines
            ' Splits on every comma with no quote handling; columns after the second are ignored.
            lineElements = Split(line, ",")
            ' Lines with a blank first column are skipped, but the ID is stored untrimmed, so "
            ' A1,3" adds " A1" with quantity 3.
            If Trim(lineElements(0)).Length > 0 Then
                ID = lineElements(0)
                ' A missing or unparsable quantity defaults to 1: "A1" and "A1,x" both give 1,
                ' while "A1,2.5" gives 2.5.
                If lineElements.Length < 2 OrElse Not Decimal.TryParse(lineElements(1), Qty) Then
                    Qty = 1
                End If
                lstImportLine.Add(New ImportLine(ID, Qty))
            End If
        Next

        Import()
    End Sub
    Sub Import()
        For Each line As ImportLine In lstImportLine
            Sale.AddItem(line.ID, line.Qty, False)
        Next
    End Sub
End Class
Public Class ImportLine
    Public Property ID As String
    Public Property Qty As Decimal
    Sub New(ByVal pID As String, ByVal pQty As Decimal)
        ID = pID
        Qty = pQty
    End Sub
End Class
End Namespace
