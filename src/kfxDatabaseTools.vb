Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' Connections to the capture system database and to a batch's own .mdb.
''' </summary>
Public Class kfxDatabaseTools
    Public Shared Function GetACSystemConnection(ByVal AppName As String, ByVal Open As Boolean) As SqlConnection
        ' Starts from the connection string stored in the registry and replaces only the
        ' application name, so each caller appears under its own name; with Open False the caller
        ' opens the connection itself.
        Dim builder As New SqlConnectionStringBuilder(CaptureRegistry.ACSystemConnection)
        builder.ApplicationName = AppName
        Dim conn As New SqlConnection(builder.ConnectionString)
        If Open Then conn.Open()
        Return conn
    End Function

    Public Shared Function GetMdbConnection(ByVal MdbFile As FileInfo) As OleDbConnection
        ' The connection is opened here before it is returned, unlike the SQL one, and the caller
        ' owns and closes it.
        Dim conn As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MdbFile.FullName)
        conn.Open()
        Return conn
    End Function
End Class
