Imports System.Data.SqlServerCe
Imports System.Drawing
Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Res = SELDATO.My.Resources.Resources

''' <summary>
''' Each test instance gets its own temporary data folder and an update server on port 9000 over it;
''' tests start the server when needed.
''' </summary>
Public Class UpdateTests
    Implements IDisposable
    Private Const User As String = "anna", Password As String = "12345678"
    Private ReadOnly Data As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly Server As New UpdateServer.UpdateServer(Data)
    ''' <summary>
    ''' Filled from Random with fixed seeds, so each run gets the same bytes; the sizes 3000 and 10
    ''' become the FS values asserted.
    ''' </summary>
    Private ReadOnly Images()() As Byte = {New Byte(2999) {}, New Byte(9) {}}

    ''' <summary>
    ''' Gives the update server two flash files, with images, for the user's accounts.
    ''' </summary>
    Public Sub New()
        Call New Random(1).NextBytes(Images(0))
        Call New Random(2).NextBytes(Images(1))
        For i As Integer = 1 To 2
            File.WriteAllBytes(Path.Combine(Data, i & ".bin"), Images(i - 1))
            ' The 19 fields the server reads: id, AN-id, placeholders, the image file id.bin as
            ' field 15, and File id last, which comes back as column D.
            File.AppendAllText(Path.Combine(Data, "flash.txt"), String.Format("{0}`AN-{0}`V1`V2`V3`V4`P1`P2`P3`P4`P5`P6`P7`P8`LP`{0}.bin`M`T`File {0}" & vbLf, i))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub

    Private Sub Accounts(ParamArray files() As String)
        ' Writes the one user line, e.g. anna`12345678`1,5,0`2,3,1: name, password, then
        ' id,count,used for each account.
        File.WriteAllText(Path.Combine(Data, "users.txt"), String.Join("`", {User, Password}.Concat(files)))
    End Sub

    Private Sub Update(login As Login)
        login.Show()
        ' Counting lstUpdOk lines before the click and waiting for one more lets a Login already
        ' showing an earlier update still wait for its own.
        Dim done As Integer = Lines(login).Count(Function(l) l = Res.lstUpdOk)
        login.btnUpdate.PerformClick()
        WaitFor(Function() Lines(login).Count(Function(l) l = Res.lstUpdOk) > done)
    End Sub

    Private Function Downloads(login As Login) As String()
        Return Lines(login).Where(Function(l) l.StartsWith("Downloading ")).ToArray()
    End Function

    ''' <summary>
    ''' The rows of the user's database, opened with the password that Login makes.
    ''' </summary>
    Private Function Stored(folder As String) As String()
        ' The database password is the HMAC of the user's password under dbKey; opening with it
        ' checks that Login made the database with this key.
        Dim key As New Shield.Protect With {.Key = Res.dbKey, .SubKey = Password}
        Dim rows As New List(Of String)
        Using connection As New SqlCeConnection(String.Format(Res.strCon, String.Format(Res.mStore, folder, User), key.OutKey))
            connection.Open()
            Dim reader As SqlCeDataReader = New SqlCeCommand With {.Connection = connection, .CommandText = "SELECT Id, AN, FS, FD, D, Count, Used FROM Flash ORDER BY Id"}.ExecuteReader()
            Do While reader.Read()
                ' FD must hold exactly the image the server sent for that id; id 1 is compared
                ' with Images(0).
                Dim image As Boolean = CType(reader("FD"), Byte()).SequenceEqual(Images(CInt(reader("Id")) - 1))
                rows.Add(String.Join(" ", reader("Id"), reader("AN"), reader("FS"), image, reader("D"), reader("Count"), reader("Used")))
            Loop
        End Using
        Return rows.ToArray()
    End Function

    <Fact>
    Public Sub UpdateStoresEachFileThenRaisesCountAndUsed()
        Dim folder As String = CleanStart()
        Accounts("1,5,0", "2,3,1")
        Server.Start()
        Using login As New Login
            login.txtUser.Text = User
            login.txtPassword.Text = Password
            Update(login)
            ' Both accounts are new, so each is downloaded once; FS holds the image sizes 3000 and
            ' 10, with count and used as the accounts give them.
            Assert.Collection(Downloads(login), Sub(l) Assert.Matches("^Downloading AN-1 \.+ OK$", l), Sub(l) Assert.Matches("^Downloading AN-2 \.+ OK$", l))
            Assert.Equal({"1 AN-1 3000 True File 1 5 0", "2 AN-2 10 True File 2 3 1"}, Stored(folder))
            ' Once a database exists, the second button offers offline work in place of bExit.
            Assert.Equal(Res.bOffline, login.btnOffline.Text)
        End Using
        ' The password is kept for the next start, but not as it was typed.
        Assert.NotEqual(Password, Registry.CurrentUser.OpenSubKey(RegistryKey).GetValue(Res.mPass))

        ' Only file 1's count and used change: the next Login, with nothing typed, downloads
        ' nothing yet stores 9 and 4.
        Accounts("1,9,4", "2,3,1")
        Using login As New Login
            Update(login)
            Assert.Empty(Downloads(login))
            Assert.Equal({"1 AN-1 3000 True File 1 9 4", "2 AN-2 10 True File 2 3 1"}, Stored(folder))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateReportsEachError()
        CleanStart()
        Accounts("1,5,0")
        Using login As New Login
            login.Show()
            ' No user name, then a password that is not 8 characters: nothing is sent.
            login.btnUpdate.PerformClick()
            login.txtUser.Text = User
            login.txtPassword.Text = "1234567"
            login.btnUpdate.PerformClick()
            Assert.Equal({Res.msgIUN, Res.msgPI}, Lines(login))
            Assert.All(login.Listing.Items, Sub(i) Assert.Equal(Color.Red, i.ForeColor))

            ' No server: the connecting line ends with the error in red, and Update is shown again.
            login.txtPassword.Text = Password
            login.btnUpdate.PerformClick()
            Assert.Equal(Res.msgConInt & Res.lstErr, Lines(login).Last())
            Assert.Equal(Color.Red, login.Listing.Items.Last().ForeColor)
            Assert.True(login.btnUpdate.Visible)

            ' A wrong password is refused and the connection closed.
            Server.Start()
            login.txtPassword.Text = "87654321"
            login.btnUpdate.PerformClick()
            WaitFor(Function() login.btnUpdate.Visible)
            ' Skip(3) passes the two input errors and the failed connection; the server then
            ' answers the sign-in with 0 and closes, giving msgErrNamePass.
            Assert.Equal({Res.msgConInt & Res.lstOk, Res.msgErrNamePass}, Lines(login).Skip(3))
        End Using
    End Sub

    ''' <summary>
    ''' A clean start in which the user has updated once, so that the next Login knows the user.
    ''' </summary>
    Private Function UpdatedOnce() As String
        Dim folder As String = CleanStart()
        Accounts("1,5,0")
        Server.Start()
        Using login As New Login
            login.txtUser.Text = User
            login.txtPassword.Text = Password
            Update(login)
        End Using
        Return folder
    End Function

    <Fact>
    Public Sub ChangedDatabaseEndsTheProgram()
        Dim folder As String = UpdatedOnce()
        ' Only the file's write time changes, not its rows; that must make the next Update report
        ' msgDBErr and end the program, so it runs in a child.
        File.SetLastWriteTime(String.Format(Res.mStore, folder, User), Date.Now.AddMinutes(-5))

        Dim changed = RunChild("btnUpdate")
        Assert.Contains(Res.msgDBErr, changed.Output)
        Assert.Equal(0, changed.ExitCode)
    End Sub

    ''' <summary>
    ''' An update server that signs the user in, offers one new flash file of 100 bytes and closes
    ''' the connection after 10 of them.
    ''' </summary>
    Private Class LostConnection
        Inherits UpdateServer.LoopbackServer

        Public Sub New()
            MyBase.New(9000)
        End Sub

        Protected Overrides Sub Talk(stream As NetworkStream)
            Dim r As New BinaryReader(stream), w As New BinaryWriter(stream)
            ' The offer reads: one account, id 3, count 1, used 0, flag 0 for not yet stored;
            ' field 15 of fields announces a 100-byte image.
            Dim files As String = "1.3,1,0,0.", fields As String = "3`AN-3`V1`V2`V3`V4`P1`P2`P3`P4`P5`P6`P7`P8`LP`100`M`T`File 3"
            ' Takes the sign-in (code byte, length, text) and accepts it without checking
            ' anything.
            r.ReadByte()
            r.ReadChars(r.ReadInt32())
            w.Write(CByte(1))
            r.ReadByte()
            r.ReadChars(r.ReadInt32())
            w.Write(CByte(6))
            w.Write(files.Length)
            w.Write(files.ToCharArray())
            r.ReadByte()
            r.ReadInt32()
            w.Write(CByte(8))
            w.Write(fields.Length)
            w.Write(fields.ToCharArray())
            ' Only 10 of the 100 announced bytes follow; returning makes Serve close the
            ' connection in the middle of the image.
            w.Write(New Byte(9) {})
        End Sub
    End Class

    <Fact>
    Public Sub LostConnectionDuringADownloadEndsTheProgram()
        UpdatedOnce()
        ' UpdatedOnce leaves a known user and database; the real server must stop so
        ' LostConnection can listen on port 9000.
        Server.Stop()
        Dim lost As New LostConnection
        lost.Start()
        Try
            Dim ended = RunChild("btnUpdate")
            ' msgInternetErr must be among the message box texts Child printed.
            Assert.Contains(Res.msgInternetErr, ended.Output)
            Assert.Equal(0, ended.ExitCode)
        Finally
            lost.Stop()
        End Try
    End Sub
End Class
