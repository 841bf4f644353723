' A Windows form for editing database connection settings that exposes its controls as
' IDatabaseSettings properties, so controller classes can work on the form itself. The constructor
' first hands the form to LoadDatabaseSettings, then fills the server combo box with SQL Server
' instances found on the network. The save and test buttons likewise pass the form to
' SaveDatabaseSettings and TestConnection, and the fix-station button passes the station number to
' ClearStation. Controllers can show text through MessageToUser.
Imports CAP.PresentationModel.Interfaces.Utilities
Imports CAPDataConfigurationController
Imports CAP.PresentationModel.Interfaces
Public Class frmCAPDataConfiguration
    Implements IDatabaseSettings

#Region "Subcribe"

#End Region

#Region "Publish"

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' This runs after InitializeComponent, so the controls behind the interface properties
        ' already exist when the form is passed in.
        Dim LoadDatabaseSettings As New LoadDatabaseSettings(Me)
        Dim SQLDS As DataTable
        Try
        SQLDS = Sql.SqlDataSourceEnumerator.Instance.GetDataSources
        For Each row In SQLDS.Rows
            ' Only named instances are listed, as "Server\Instance"; rows whose InstanceName is
            ' DBNull, such as default instances, are skipped.
            If Not row("InstanceName") Is DBNull.Value Then
                cmbServerName.Items.Add(row("ServerName") & "\" & row("InstanceName"))
            End If
        Next row
        Catch ex As Exception
            ' A failed enumeration is only reported, and construction still completes with
            ' whatever server entries were added.
            MsgBox(ex.Message)
        End Try

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Property Datapath As String Implements IDatabaseSettings.Datapath
        Get
            Return txtDatapath.Text
        End Get
        Set(ByVal value As String)
            txtDatapath.Text = value
        End Set
    End Property

    Public Property DBName As String Implements IDatabaseSettings.DBName
        Get
            Return txtDBName.Text
        End Get
        Set(ByVal value As String)
            txtDBName.Text = value
        End Set
    End Property

    Private Sub btnSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveSettings.Click
        Try
        Dim SaveSettings As New SaveDatabaseSettings(Me)
        MsgBox("New Database Settings Saved")
        Catch ex As InvalidCastException
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Property Password As String Implements IDatabaseSettings.Password
        Get
            Return txtPassword.Text
        End Get
        Set(ByVal value As String)
            txtPassword.Text = value
        End Set
    End Property

    Public Property Server As String Implements IDatabaseSettings.Server
        Get
            Return cmbServerName.Text
        End Get
        Set(ByVal value As String)
            cmbServerName.Text = value
        End Set
    End Property

    Public Property Station As Integer Implements IDatabaseSettings.Station
        Get
            ' Text converts implicitly to Integer, so empty or non-numeric text throws here; Save
            ' shows that error, which names the text.
            Return txtStation.Text
        End Get
        Set(ByVal value As Integer)
            ' The number is written as plain digits, for example 3 becomes "3", which the getter
            ' converts back.
            txtStation.Text = value.ToString
        End Set
    End Property

    Public Property UserName As String Implements IDatabaseSettings.UserName
        Get
            Return txtUserID.Text
        End Get
        Set(ByVal value As String)
            txtUserID.Text = value
        End Set
    End Property

    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        ' The object is created and not kept, so all of its work happens through its constructor.
        Dim TestConnection As New TestConnection(Me)
    End Sub

    Public Property MessageToUser As String Implements IDatabaseSettings.MessageToUser
        Get
            ' The getter always returns an empty string; the property only carries text out to a
            ' message box.
            Return ""
        End Get
        Set(ByVal value As String)
            MsgBox(value)
        End Set
    End Property

    Private Sub btnBrowseDatapath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseDatapath.Click
        fbdDatapath.SelectedPath = Datapath
        ' The dialog's result is not checked, so the next line copies SelectedPath back whichever
        ' button closes it.
        fbdDatapath.ShowDialog()
        Datapath = fbdDatapath.SelectedPath
    End Sub

    Private Sub btnFixStation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFixStation.Click
        ' CInt rounds fractions, so "2.5" becomes 2; empty or non-numeric text is shown as an error.
        Try
        Dim ClearStation As New ClearStation(CInt(txtStation.Text))
        ' The failure message gives no reason; only the success flag is read.
        If ClearStation.success Then
            MsgBox("Station cleared")
        Else
            MsgBox("Clear Failed")

        End If
        Catch ex As InvalidCastException
            MsgBox(ex.Message)
        End Try
    End Sub

   
End Class
