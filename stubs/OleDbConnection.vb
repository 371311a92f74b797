' Stand-in for System.Data.OleDb.OleDbConnection, compiled into the program only off Windows:
' Mono's own throws NotImplementedException in its constructor. It holds the connection string
' and opens nothing.
Public Class OleDbConnection
    Public ConnectionString As String

    Public Sub New(ByVal connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    Public Sub Close()
    End Sub
End Class
