' Stand-in for SQL Server Compact (System.Data.SqlServerCe), whose engine needs Windows DLLs: the
' calls that SELDATO makes, handed on to SQLite through Mono.Data.Sqlite. The database password is
' checked when a connection opens; the file itself is not encrypted.
Imports System.Data.Common
Imports System.Security.Cryptography
Imports System.Text
Imports Mono.Data.Sqlite

Public Class SqlCeEngine
    Implements IDisposable
    Private ReadOnly ConnectionString As String

    Public Sub New(connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    ''' <summary>
    ''' Makes the database file, which keeps a hash of its password.
    ''' </summary>
    Public Sub CreateDatabase()
        Dim target As New SqlCeConnection(ConnectionString)
        If IO.File.Exists(target.DataSource) Then Throw New IO.IOException("The database file already exists: " & target.DataSource)
        Using db As New SqliteConnection("Data Source=" & target.DataSource)
            db.Open()
            Using cmd As New SqliteCommand("CREATE TABLE SqlCePassword (Hash TEXT); INSERT INTO SqlCePassword VALUES (@hash)", db)
                cmd.Parameters.AddWithValue("@hash", target.PasswordHash)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each call opens and closes what it needs, so nothing is held here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class SqlCeConnection
    Implements IDisposable
    Friend ReadOnly DataSource As String
    Friend ReadOnly PasswordHash As String
    Friend Sqlite As SqliteConnection

    Public Sub New(connectionString As String)
        Dim parts As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
        DataSource = parts("Data Source")
        Dim password As Object = ""
        parts.TryGetValue("Password", password)
        Using sha As SHA256 = SHA256.Create()
            PasswordHash = Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(password)))
        End Using
    End Sub

    ''' <summary>
    ''' Opens an existing database with its own password, as SQL Server Compact does.
    ''' </summary>
    Public Sub Open()
        If Not IO.File.Exists(DataSource) Then Throw New IO.FileNotFoundException("The database file cannot be found.", DataSource)
        Sqlite = New SqliteConnection("Data Source=" & DataSource)
        Sqlite.Open()
        Using cmd As New SqliteCommand("SELECT Hash FROM SqlCePassword", Sqlite)
            If CStr(cmd.ExecuteScalar()) <> PasswordHash Then
                Close()
                Throw New UnauthorizedAccessException("The password does not match the database password.")
            End If
        End Using
    End Sub

    Public Sub Close()
        If Sqlite IsNot Nothing Then Sqlite.Dispose()
        Sqlite = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class

''' <summary>
''' Each call runs a statement of its own, so the command may change and run again while a
''' reader it gave is still open: the reader holds its rows already read.
''' </summary>
Public Class SqlCeCommand
    Public Property Connection As SqlCeConnection
    Public Property CommandText As String
    Public ReadOnly Property Parameters As New SqlCeParameterCollection

    Private Function Statement() As SqliteCommand
        Dim cmd As New SqliteCommand(CommandText, Connection.Sqlite)
        For Each parameter In Parameters
            cmd.Parameters.AddWithValue(parameter.Key, parameter.Value)
        Next
        Return cmd
    End Function

    Public Function ExecuteNonQuery() As Integer
        Using cmd = Statement()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteReader() As SqlCeDataReader
        Dim rows As New DataTable
        Using cmd = Statement(), reader = cmd.ExecuteReader()
            rows.Load(reader)
        End Using
        Return New SqlCeDataReader(rows.CreateDataReader())
    End Function
End Class

Public Class SqlCeParameterCollection
    Inherits Dictionary(Of String, Object)

    Public Sub AddWithValue(parameterName As String, value As Object)
        Me(parameterName) = value
    End Sub
End Class

Public Class SqlCeDataReader
    Private ReadOnly Rows As DataTableReader

    Friend Sub New(rows As DataTableReader)
        Me.Rows = rows
    End Sub

    Public Function Read() As Boolean
        Return Rows.Read()
    End Function

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return Rows(name)
        End Get
    End Property

    Public Sub Close()
        Rows.Close()
    End Sub
End Class
