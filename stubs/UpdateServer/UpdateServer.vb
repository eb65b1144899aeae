' Stand-in for SELDATO's update server, which can't be had here. It speaks Login's protocol on
' 127.0.0.1, TCP port 9000, and answers from the data folder it is given:
'   users.txt  one line a user: name`password`id,count,used`id,count,used...
'   flash.txt  one line a flash file: its 19 fields split by "`", field 0 the id and field 15 the
'              name of its image file in the same folder (the server sends the image's size there)
Imports System.IO
Imports System.Net.Sockets

Public Class UpdateServer
    Inherits LoopbackServer
    Private ReadOnly Folder As String

    Public Sub New(folder As String)
        MyBase.New(9000)
        Me.Folder = folder
    End Sub

    Public Shared Sub Main(args() As String)
        Call New UpdateServer(args(0)).Run("Update server with the data in " & args(0) & ",")
    End Sub

    Protected Overrides Sub Talk(stream As NetworkStream)
        Dim r As New BinaryReader(stream)
        Dim w As New BinaryWriter(stream)
        Dim files() As String = Nothing
        Do
            Select Case r.ReadByte()
                Case 2
                    Dim login() As String = New String(r.ReadChars(r.ReadInt32())).Split("`"c)
                    Dim user() As String = Lines("users.txt").FirstOrDefault(Function(u) u(0) = login(0) AndAlso u.Length > 1 AndAlso u(1) = login(1))
                    If user Is Nothing Then
                        w.Write(CByte(0))
                        Return
                    End If
                    files = user.Skip(2).ToArray()
                    w.Write(CByte(1))
                Case 5
                    Dim length As Integer = r.ReadInt32()
                    Dim stored As String() = If(length = 0, "", New String(r.ReadChars(length))).Split("'"c).Select(Function(f) f.Split(","c)(0)).ToArray()
                    w.Write(CByte(6))
                    If files.Length = 0 Then
                        w.Write(0)
                    Else
                        Dim answer As String = files.Length & "." & String.Concat(files.Select(Function(f) String.Format("{0},{1}.", f, If(stored.Contains(f.Split(","c)(0)), 1, 0))))
                        w.Write(answer.Length)
                        w.Write(answer.ToCharArray())
                    End If
                Case 7
                    Dim id As String = CStr(r.ReadInt32())
                    Dim fields() As String = Lines("flash.txt").First(Function(f) f(0) = id)
                    Dim image() As Byte = File.ReadAllBytes(Path.Combine(Folder, fields(15)))
                    fields(15) = CStr(image.Length)
                    Dim text As String = String.Join("`", fields)
                    w.Write(CByte(8))
                    w.Write(text.Length)
                    w.Write(text.ToCharArray())
                    w.Write(image)
                Case 9
                    Console.WriteLine("Flash file {0} stored", r.ReadInt32())
                Case 255
                    Return
            End Select
        Loop
    End Sub

    Private Function Lines(name As String) As IEnumerable(Of String())
        Return File.ReadAllLines(Path.Combine(Folder, name)).Where(Function(l) l <> "").Select(Function(l) l.Split("`"c))
    End Function
End Class
