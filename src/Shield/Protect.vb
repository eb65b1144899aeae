Imports System.Security.Cryptography
Imports System.Text

Namespace Shield
''' <summary>
''' Makes keyed values. OutKey is the HMAC-SHA1 of SubKey under Key as 40 hex digits: the same Key
''' and SubKey always give the same value, a change in either gives another, and it fits as a SQL
''' Server Compact password.
''' </summary>
Public Class Protect
    ''' <summary>
    ''' Mode 0, the one in use, is the keyed hash.
    ''' </summary>
    Public Property Mode As Integer
    Public Property Key As String
    Public Property SubKey As String

    Public ReadOnly Property OutKey As String
        Get
            Using hmac As New HMACSHA1(Encoding.UTF8.GetBytes(Key))
                Return BitConverter.ToString(hmac.ComputeHash(Encoding.UTF8.GetBytes(SubKey))).Replace("-", "")
            End Using
        End Get
    End Property
End Class
End Namespace
