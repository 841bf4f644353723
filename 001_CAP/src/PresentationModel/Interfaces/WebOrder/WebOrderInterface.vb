' Contracts for web order screens: login fields read-write, order and line-item lists pushed in
' write-only, and a read-only sID the view supplies.
Imports CAP.Model.Domain

Namespace PresentationModel.Interfaces.WebOrder
    Public Interface IWebLogin
        Property WebKey As String
        Property WebID As String
        Property WebPassword As String

        WriteOnly Property Message As String
    End Interface

    Public Interface IWebOrderOverview

        ''' <summary>
        ''' Fully qualified because inside the namespace PresentationModel.Interfaces.WebOrder the
        ''' bare name WebOrder resolves to that namespace.
        ''' </summary>
        WriteOnly Property lstWebOrder As List(Of Global.CAP.Model.Domain.WebOrder)
    End Interface

    Public Interface IWebProcess

        WriteOnly Property lLineItem As List(Of LineItem)
        ReadOnly Property sID As String
        WriteOnly Property Message As String

    End Interface


End Namespace
