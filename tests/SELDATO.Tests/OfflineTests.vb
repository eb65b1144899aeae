Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Res = SELDATO.My.Resources.Resources

Public Class OfflineTests
    Implements IDisposable
    Private ReadOnly Adapter As New WiFiAdapter.WiFiAdapter

    Public Sub Dispose() Implements IDisposable.Dispose
        Adapter.Stop()
    End Sub

    ''' <summary>
    ''' Login for a remembered user who has a local database, with the adapter chosen.
    ''' </summary>
    Private Function LoginWithDatabase(choice As Integer) As Login
        ' Remembers anna and makes an empty file at mStore's path for her, so Login starts with a
        ' known user and a local database before the adapter is picked.
        Dim folder As String = CleanStart()
        Registry.CurrentUser.CreateSubKey(RegistryKey).SetValue(Res.mUser, "anna")
        Directory.CreateDirectory(folder)
        File.WriteAllText(String.Format(Res.mStore, folder, "anna"), "")
        Dim login As New Login
        login.Show()
        login.lstAdapter.SelectedIndex = choice
        Return login
    End Function

    <Theory, InlineData(0), InlineData(1)>
    Public Sub OfflineShowsTheMainWindowInPlaceOfLogin(choice As Integer)
        Adapter.Start()
        Using login As Login = LoginWithDatabase(choice), watch As New Timer With {.Interval = 100, .Enabled = True}
            Dim loginHidden As Boolean
            ' The tick runs while the click is still busy: once the main window shows, it records
            ' whether Login was hidden and closes that window, after which Login must be visible
            ' again.
            AddHandler watch.Tick, Sub()
                                       Dim main As Form = Application.OpenForms.OfType(Of Global.SELDATO.SELDATO)().FirstOrDefault(Function(f) f.Visible)
                                       If main Is Nothing Then Return
                                       loginHidden = Not login.Visible
                                       main.Close()
                                   End Sub
            login.btnOffline.PerformClick()
            Assert.True(loginHidden)
            Assert.True(login.Visible)
            Assert.Equal({Res.msgTestCon, " "}, Lines(login))
        End Using
    End Sub

    ''' <summary>
    ''' No Wi-Fi adapter at all, or one that takes the connection and never answers.
    ''' </summary>
    <Theory, InlineData(False), InlineData(True)>
    Public Sub OfflineWithoutAnswerKeepsLogin(silent As Boolean)
        ' With silent, port 35000 is open but never accepted, so the connection succeeds and no
        ' reply comes; otherwise nothing listens there.
        Dim listener As New TcpListener(IPAddress.Loopback, 35000)
        If silent Then listener.Start()
        Using login As Login = LoginWithDatabase(1)
            login.btnOffline.PerformClick()
            Assert.Equal({Res.msgTestCon, " ", Res.msgNoRespond, " "}, Lines(login))
            ' Item 2 is the msgNoRespond line, the one shown in red.
            Assert.Equal(Color.Red, login.Listing.Items(2).ForeColor)
            Assert.True(login.Visible)
            Assert.Empty(Application.OpenForms.OfType(Of Global.SELDATO.SELDATO)().Where(Function(f) f.Visible))
        End Using
        listener.Stop()
    End Sub

    <Fact>
    Public Sub IxxatOpenFailsOnALineTheInterfaceLacks()
        ' Socket 1 names a CAN line the virtual interface lacks; Open must throw
        ' ApplicationException and leave State False.
        Dim adapter As New Devices.MPI With {.Socket = "1"}
        Assert.Throws(Of ApplicationException)(Sub() adapter.Open())
        Assert.False(adapter.State)
    End Sub
End Class
