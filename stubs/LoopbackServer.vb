' Shared by the stand-ins for the update server and the Wi-Fi adapter (built into each): serves one
' TCP connection after the other on 127.0.0.1 until it is stopped.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public MustInherit Class LoopbackServer
    Private ReadOnly Listener As TcpListener

    Protected Sub New(port As Integer)
        Listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    Public Sub Start()
        Listener.Start()
        Dim serving As New Thread(AddressOf Serve) With {.IsBackground = True}
        serving.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Stop()
    End Sub

    ''' <summary>
    ''' Starts the server and keeps the program running, for a start from the command line.
    ''' </summary>
    Protected Sub Run(what As String)
        Start()
        Console.WriteLine(what & " on " & Listener.LocalEndpoint.ToString())
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Private Sub Serve()
        Do
            Dim client As TcpClient
            Try
                client = Listener.AcceptTcpClient()
            Catch ex As SocketException
                Return
            End Try
            Using stream As NetworkStream = client.GetStream()
                Try
                    Talk(stream)
                Catch ex As IOException
                End Try
            End Using
            client.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Holds one conversation; the connection closes when it returns.
    ''' </summary>
    Protected MustOverride Sub Talk(stream As NetworkStream)
End Class
