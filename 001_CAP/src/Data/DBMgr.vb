Imports System.Data.OleDb
Imports CAP.Configuration

Namespace Data
    Public Class DBMgr
        Public Shared Function getDBConnection() As DBMgr
            Return New DBMgr
        End Function

        ''' <summary>
        ''' A connection, not yet opened, to the saved database.
        ''' </summary>
        Public Function getConnection() As OleDbConnection
            Dim settings As DatabaseSettings = DatabaseSettings.GetDatabaseSetting()
            Dim builder As New OleDbConnectionStringBuilder()
            builder.Provider = "SQLOLEDB"
            builder("Data Source") = settings.Server
            builder("Initial Catalog") = settings.DBName
            builder("User ID") = settings.UserName
            builder("Password") = settings.Password
            Return New OleDbConnection(builder.ConnectionString)
        End Function
    End Class
End Namespace
