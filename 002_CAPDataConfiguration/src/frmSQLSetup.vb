' Lets the user choose a SQL Server instance named CAPSERVER, then save, test or edit database
' settings through a dialog. The form implements IDatabaseSettings and hands itself to the
' LoadDatabaseSettings, SaveDatabaseSettings and TestConnection constructors, which do the work
' when created. Server reads and writes the combo box text, and setting MessageToUser shows a
' message box.
Imports CAPDataConfigurationController
Imports System.Data.Sql
Imports CAP.PresentationModel.Interfaces.Utilities


Public Class frmSQLSetup
    Implements IDatabaseSettings

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        'Load the saved database settings at startup
        Dim dto As New LoadDatabaseSettings(Me)

        'set up the servers
        Try
            ' This enumeration searches the network and can be slow. Any exception is shown to the
            ' user and leaves the server list empty without stopping the form from opening.
            Dim ServerTable As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources

            For Each server As Object In ServerTable.Rows
                ' Default instances report DBNull here, so they are skipped before the string
                ' comparison.
                If Not TypeOf server("InstanceName") Is DBNull Then
                    If server("InstanceName") = "CAPSERVER" Then
                        ' For example, instance CAPSERVER on host APP1 is listed as
                        ' "APP1\CAPSERVER".
                        cmbServerName.Items.Add(server("ServerName") & "\" & server("InstanceName"))
                    End If
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Property Datapath As String Implements IDatabaseSettings.Datapath
    Public Property DBName As String Implements IDatabaseSettings.DBName
    Public Property MessageToUser As String Implements IDatabaseSettings.MessageToUser
        Set(value As String)
            MsgBox(value)
        End Set
        Get

        End Get
    End Property
    Public Property Password As String Implements IDatabaseSettings.Password
    ''' <summary>
    ''' Because the value lives in the combo box text, a typed server name that is not in the list
    ''' is also used.
    ''' </summary>
    Public Shadows Property Server As String Implements IDatabaseSettings.Server
        Set(value As String)
            cmbServerName.Text = value
        End Set
        Get
            Return cmbServerName.Text
        End Get
    End Property
    Public Property Station As Integer Implements IDatabaseSettings.Station
    Public Property UserName As String Implements IDatabaseSettings.UserName
    Private Sub btnSetServer_Click(sender As System.Object, e As System.EventArgs) Handles btnSetServer.Click
        Dim dto As New SaveDatabaseSettings(Me)

        MsgBox("New Database Settings Saved")


        Me.Close()

    End Sub

    Private Sub btnAdvanced_Click(sender As System.Object, e As System.EventArgs) Handles btnAdvanced.Click
        frmCAPDataConfiguration.ShowDialog()
        ' The dialog may have saved new settings: this form saves and tests with them from now on.
        Dim dto As New LoadDatabaseSettings(Me)
    End Sub

    Private Sub btnTest_Click(sender As System.Object, e As System.EventArgs) Handles btnTest.Click
        Dim dto As New TestConnection(Me)

        ' Any other result value shows no message.
        Select Case dto.result
            Case TestConnectionResult.Success
                MsgBox("Connection Worked")
            Case TestConnectionResult.Failure
                MsgBox("Connection Failed. It's possible your database hasn't been setup by mirivia yet.")
        End Select
    End Sub
End Class
