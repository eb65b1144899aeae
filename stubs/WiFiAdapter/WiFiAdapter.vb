' Stand-in for the Wi-Fi OBD adapter, a device that can't be had here. On 127.0.0.1, TCP port
' 35000, it answers each command line (ended by CR) with a reply and the '>' prompt: "AT Z" with
' its version, 1.4, every other line with OK. Nothing stands behind it on a CAN bus.
Imports System.Net.Sockets
Imports System.Text

Public Class WiFiAdapter
    Inherits LoopbackServer

    Public Sub New()
        MyBase.New(35000)
    End Sub

    Public Shared Sub Main()
        Call New WiFiAdapter().Run("Wi-Fi adapter")
    End Sub

    Protected Overrides Sub Talk(stream As NetworkStream)
        Dim line As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Return
            If b <> 13 Then
                line.Append(ChrW(b))
                Continue Do
            End If
            Dim reply() As Byte = Encoding.ASCII.GetBytes(If(line.ToString() = "AT Z", "OBD Wi-Fi v1.4", "OK") & vbCr & vbCr & ">")
            stream.Write(reply, 0, reply.Length)
            line.Clear()
        Loop
    End Sub
End Class
