Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.IO
Imports System.Security.Cryptography
Imports System.Data.SqlServerCe
Imports SELDATO.Shield
Imports SELDATO.Devices
Public Class Login
#Region "DB Updated Struct"
    ''' <summary>
    ''' One record parsed from the server's update list: the record id, its count and used values,
    ''' and a Download flag where 0 means the record's data must still be fetched.
    ''' </summary>
    Public Structure DBUpdate
        Public Id As Integer
        Public Count As Integer
        Public Used As Integer
        Public Download As Integer
    End Structure
#End Region
#Region "Var"
    ''' <summary>
    ''' Opened writable so the handlers can save the user, protected password, adapter and language
    ''' choices and the database time stamp; it is Nothing when the key does not exist yet, and
    ''' GetRegistryData creates it in that case.
    ''' </summary>
    Private regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(My.Resources.Registry, True)
    ''' <summary>
    ''' Directory that holds the per-user local database file; GetRegistryData creates it when it is
    ''' missing.
    ''' </summary>
    Private Folder As New IO.DirectoryInfo(Environment.GetEnvironmentVariable(My.Resources.Folder))
    Private WithEvents Adapter As Devices.BRP
    ''' <summary>
    ''' Full path of the local database file, built from the folder and the stored user name.
    ''' </summary>
    Dim DataBase As String
    ''' <summary>
    ''' Database password derived from the login password once the server accepts the login; strCon
    ''' embeds it.
    ''' </summary>
    Dim DBPassword As String
    ''' <summary>
    ''' One command object shared by every database method; each method points it at its own new
    ''' connection before use, and AddFlash clears its parameters before adding new ones.
    ''' </summary>
    Dim cmd As New SqlCeCommand
    Dim strCon As String
    Dim Coding As New Decode
    Dim Stream As NetworkStream
    Dim Client As TcpClient
    Dim w As BinaryWriter
    Dim r As BinaryReader
    ''' <summary>
    ''' Counts polls that found no server data; on the 20th, tmrUpdate_Tick resets it and abandons
    ''' the session.
    ''' </summary>
    Dim iCount As UInt32 = 0
    ''' <summary>
    ''' Last command byte sent to the server; tmrUpdate_Tick checks it to decide whether a rejection
    ''' refers to the login.
    ''' </summary>
    Dim MyCommand As Byte
    Dim FlashUpdate() As DBUpdate

#End Region
    ''' <summary>
    ''' Runs before the form is built so a second running instance exits before any window or
    ''' registry work; GetRegistryData must follow InitializeComponent because it fills the
    ''' controls.
    ''' </summary>
    Public Sub New()
        TestProc()
        InitializeComponent()
        GetRegistryData()
    End Sub
#Region "Buttons"
    ''' <summary>
    ''' Validates input before any network work: a user name is required and the password must be
    ''' exactly 8 characters.
    ''' </summary>
    Private Sub btnUpdate_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdate.Click
        If txtUser.Text = "" Then
            AddToList(My.Resources.msgIUN, 1)
            txtUser.Select()
            Return
        End If
        ' Any password whose length is not 8, including an empty one, is rejected here.
        If txtPassword.Text = "" Or txtPassword.Text.Length <> 8 Then
            AddToList(My.Resources.msgPI, 1)
            txtPassword.Select()
            Return
        End If
        UpdateData()
    End Sub
    ''' <summary>
    ''' Each list choice is saved as its index so GetRegistryData and btnOffline_Click can restore
    ''' and use it on the next run.
    ''' </summary>
    Private Sub lstAdapter_SelectedIndexChanged(sender As System.Object, e As Telerik.WinControls.UI.Data.PositionChangedEventArgs) Handles lstAdapter.SelectedIndexChanged
        regKey.SetValue(My.Resources.Adapter, lstAdapter.SelectedIndex)
    End Sub
    Private Sub lstLanguage_SelectedIndexChanged(sender As System.Object, e As Telerik.WinControls.UI.Data.PositionChangedEventArgs) Handles lstLanguage.SelectedIndexChanged
        regKey.SetValue(My.Resources.Lang, lstLanguage.SelectedIndex)
    End Sub
    ''' <summary>
    ''' While an update session runs, or when no local database exists yet, the button reads as exit
    ''' and ends the program instead of starting offline work.
    ''' </summary>
    Private Sub btnOffline_Click(sender As System.Object, e As System.EventArgs) Handles btnOffline.Click
        If btnOffline.Text = My.Resources.bExit Then
            End
        End If
        AddToList(My.Resources.msgTestCon, 0)
        AddToList(" ", 0)
        ' Offline work needs a responding adapter; the saved adapter index picks the device type,
        ' with 0 used when nothing is stored.
        If Not AdapterTest(regKey.GetValue(My.Resources.Adapter, 0)) Then
            AddToList(My.Resources.msgNoRespond, 1)
            AddToList(" ", 0)
            Return
        End If
        ' The login form hides while the main dialog runs modally and reappears after it closes.
        Me.Hide()
        SELDATO.ShowDialog()
        Me.Show()
    End Sub
#End Region
#Region "Network"
    ''' <summary>
    ''' Starts an update session: hides the update button to prevent a second session, connects,
    ''' sends the login, then leaves the reply handling to tmrUpdate_Tick.
    ''' </summary>
    Private Sub UpdateData()
        btnUpdate.Visible = False
        btnOffline.Text = My.Resources.bExit
        Try
            AddToList(My.Resources.msgConInt, 0)
            Client = New TcpClient
            ' Port 9000 on the host stored in the resources.
            Client.Connect(My.Resources.IP, 9000)
            Stream = Client.GetStream()
            r = New BinaryReader(Stream)
            w = New BinaryWriter(Stream)
            AddToList(My.Resources.lstOk, 2)
            ' Command 2 is the login request; its payload is the user name and password joined by
            ' a backtick, sent as an Int32 character count followed by the characters.
            MyCommand = 2
            Dim Temp As String = String.Format("{0}`{1}", txtUser.Text, txtPassword.Text)
            w.Write(MyCommand)
            w.Write(Temp.Length)
            w.Write(Temp.ToCharArray)
            tmrUpdate.Enabled = True
        Catch ex As Exception
            Client.Close()
            AddToList(My.Resources.lstErr, 3)
            btnUpdate.Visible = True
            ' Tag is set only when no local database exists, and then the button stays as exit.
            If btnOffline.Tag = "" Then
                btnOffline.Text = My.Resources.bOffline
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Polls the server's reply and advances the protocol one message per tick: reply 0 rejects,
    ''' reply 1 accepts the login and the client sends its local record list as command 5, reply 6
    ''' carries the update list and ends the session.
    ''' </summary>
    Private Sub tmrUpdate_Tick(sender As System.Object, e As System.EventArgs) Handles tmrUpdate.Tick
        ' The timer is stopped while a tick runs, because blocking reads and DoEvents could
        ' otherwise let a new tick re-enter; each path that keeps the session alive re-enables it.
        tmrUpdate.Enabled = False
        Try
            If Stream.DataAvailable = False Then
                iCount += 1
                If iCount = 20 Then
                    iCount = 0
                    CloseNetwork()
                    AddToList(My.Resources.msgErrConn, 1)
                    Return
                End If
                tmrUpdate.Enabled = True
                Return
            End If
            Dim Respond As Byte = r.ReadByte
            Select Case Respond
                Case 0
                    CloseNetwork()
                    If MyCommand = 2 Then
                        AddToList(My.Resources.msgErrNamePass, 1)
                    End If
                    Return
                Case 1
                    regKey.SetValue(My.Resources.mUser, txtUser.Text)
                    ' The password is saved encrypted for the current Windows user, and
                    ' GetRegistryData decrypts it on the next start.
                    regKey.SetValue(My.Resources.mPass, ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(txtPassword.Text), Nothing, DataProtectionScope.CurrentUser))
                    ' The database key depends on the typed password, so an existing database is
                    ' opened with a key derived from the password entered at login.
                    Dim Protect As New Protect With {.Mode = 0, .Key = My.Resources.dbKey, .SubKey = txtPassword.Text}
                    DBPassword = Protect.OutKey
                    ' Must come after the user name is written to the registry, because the
                    ' database path is built from the stored name.
                    CreateDataBase()
                    MyCommand = 5
                    w.Write(MyCommand)
                    Dim DBTemp As String = GetDBInfo()
                    ' An empty local database is reported as a zero length with no characters.
                    w.Write(DBTemp.Length)
                    If DBTemp.Length <> 0 Then
                        w.Write(DBTemp.ToCharArray)
                    End If
                Case 6
                    ' Reply 6 carries an Int32 length and then that many characters; a zero length
                    ' means nothing to update, and the client answers with command 255 before
                    ' closing.
                    Dim Count As Integer = r.ReadInt32
                    If Count <> 0 Then
                        Dim Data As String = New String(r.ReadChars(Count))
                        DataBaseUpdate(Data)
                    Else
                        MyCommand = 255
                        w.Write(MyCommand)
                    End If
                    CloseNetwork()
                    AddToList(My.Resources.lstUpdOk, 0)
                    AddToList(" ", 0)
                    ' The stamp is refreshed after the session, so the next VerifyTime accepts the
                    ' file's latest write time.
                    StoreTime(DataBase)
                    Return
            End Select
            tmrUpdate.Enabled = True
        Catch ex As Exception
            CloseNetwork()
            AddToList(ex.ToString, 1)
        End Try
    End Sub
#End Region
#Region "Database"
    ''' <summary>
    ''' Creates the encrypted database and its table only when the file does not exist; an existing
    ''' file is left untouched.
    ''' </summary>
    Private Sub CreateDataBase()
        DataBase = String.Format(My.Resources.mStore, Folder.FullName, regKey.GetValue(My.Resources.mUser, ""))
        strCon = String.Format(My.Resources.strCon, DataBase, DBPassword)
        If Not File.Exists(DataBase) Then
            Using MyEngine As New SqlCeEngine(strCon)
                MyEngine.CreateDatabase()
            End Using
            Using MyConnection As New SqlCeConnection(strCon)
                cmd.Connection = MyConnection
                MyConnection.Open()
                cmd.CommandText = My.Resources.sqlCreateTableFlash
                cmd.ExecuteNonQuery()
                MyConnection.Close()
            End Using
            ' A new file gets a time stamp at once, so the first VerifyTime in GetDBInfo does not
            ' end the program.
            StoreTime(DataBase)
        End If
    End Sub
    ''' <summary>
    ''' Parses the update list and syncs each record. Format is the record count, then records, each
    ''' ended by a dot with comma separated fields id,count,used,download. Example
    ''' "2.5,3,1,0.7,2,2,1." gives Size 2, record id 5 with count 3, used 1, download 0, and record
    ''' id 7 with download 1.
    ''' </summary>
    Private Sub DataBaseUpdate(mData As String)
        Dim Temp As String
        Dim Size As Integer = mData.Substring(0, mData.IndexOf("."))
        If Size = 0 Then
            Return
        End If
        ' Ends the program if the database was changed since the last stamp.
        VerifyTime(DataBase)
        ReDim Preserve FlashUpdate(Size - 2)
        Dim DB_Temp(Size - 1) As DBUpdate
        mData = mData.Substring(mData.IndexOf(".") + 1)
        For i = 0 To Size - 1
            Temp = mData.Substring(0, mData.IndexOf("."))
            mData = mData.Substring(mData.IndexOf(".") + 1)
            Dim Data() As String = Temp.Split(",")
            DB_Temp(i).Id = CInt(Data(0))
            DB_Temp(i).Count = CInt(Data(1))
            DB_Temp(i).Used = CInt(Data(2))
            DB_Temp(i).Download = CInt(Data(3))
        Next
        ' Records are handled one at a time on their own connection, and the stamp is refreshed
        ' after each one, since each record can write to the file.
        For i = 0 To Size - 1
            Using MyConnection As New SqlCeConnection(strCon)
                cmd.Connection = MyConnection
                MyConnection.Open()
                cmd.CommandText = My.Resources.sqlSelIdCountUsed & DB_Temp(i).Id
                Dim DB_Reader As SqlCeDataReader = cmd.ExecuteReader
                ' CInt of True is -1, so any nonzero value means a local row with this id exists;
                ' AddFlash uses it to choose between update and insert.
                Dim mRows As Integer = CInt(DB_Reader.Read)
                If mRows Then
                    Dim MyId As Integer = DB_Reader(My.Resources.dbId)
                    Dim MyCount As Integer = DB_Reader(My.Resources.dbCount)
                    Dim MyUsed As Integer = DB_Reader(My.Resources.dbUsed)
                    ' Local count and used values are only ever raised to the server's values,
                    ' never lowered: local count 2 with server count 3 becomes 3, and local count
                    ' 4 stays 4.
                    If MyCount < DB_Temp(i).Count Then
                        cmd.CommandText = String.Format(My.Resources.sqlUPDCount, DB_Temp(i).Count, MyId)
                        cmd.ExecuteNonQuery()
                    End If
                    If MyUsed < DB_Temp(i).Used Then
                        cmd.CommandText = String.Format(My.Resources.sqlUPDUsed, DB_Temp(i).Used, MyId)
                        cmd.ExecuteNonQuery()
                    End If
                End If

                ' A record with Download 0 is fetched at once and synchronously: byte 7 plus the
                ' Int32 id is sent, and reply 8 is followed by an Int32 length and the record's
                ' text fields.
                If DB_Temp(i).Download = 0 Then
                    Stream.WriteByte(7)
                    w.Write(DB_Temp(i).Id)
                    If r.ReadByte = 8 Then
                        Dim _Count As Integer = r.ReadInt32
                        If _Count Then
                            Dim holder As String = New String(r.ReadChars(_Count))
                            AddFlash(holder, DB_Temp(i).Count, DB_Temp(i).Used, mRows)
                        End If
                    End If
                End If
                DB_Reader.Close()
                MyConnection.Close()
            End Using
            StoreTime(DataBase)
        Next
    End Sub
    ''' <summary>
    ''' Reads the binary data that follows the record's text on the stream, stores the record, then
    ''' sends command 9 with the id. Data is split on backticks into at least 19 fields; field 0 is
    ''' the id, field 1 is shown in the log, and field 15 is the byte size of the binary data.
    ''' </summary>
    Private Sub AddFlash(data As String, count As UInt32, used As UInt32, Rows As Integer)
        Dim id As Integer
        Dim Command As Byte
        Dim FlashFiles() As String = data.Split("`")
        Dim Image(FlashFiles(15) - 1) As Byte
        AddToList(String.Format(My.Resources.lstDload, FlashFiles(1)), 0)
        Try
            Dim Length As UInt32 = 0
            Dim Pos As UInt32 = 0
            Do Until Pos = Image.Length
                ' Each read asks for at least 1 byte, so it blocks while nothing is buffered, and
                ' never more than remain. With a size of 1000 and 300 bytes buffered, it reads up
                ' to 300 and Pos becomes 300, and so on until Pos reaches 1000.
                Length = Stream.Read(Image, Pos, Math.Max(1, Math.Min(Client.Available, Image.Length - Pos)))
                ' A zero-byte read means the server closed the connection, which goes to the
                ' catch, shows an error and ends the program.
                If Length = 0 Then Throw New EndOfStreamException
                Pos += Length
                AddToList(".", 2)
                Application.DoEvents()
            Loop
        Catch
            MsgBox(My.Resources.msgInternetErr, MsgBoxStyle.OkOnly, My.Resources.msgErr)
            End
        End Try
        AddToList(My.Resources.lstOk, 2)
        ' Rows 0 means no local row exists, so the record is inserted together with the server's
        ' count and used values; otherwise the update sets every field except those two, which
        ' DataBaseUpdate has already raised.
        If Rows = 0 Then
            Using MyConnection As New SqlCeConnection(strCon)
                cmd.Connection = MyConnection
                MyConnection.Open()
                cmd.CommandText = My.Resources.sqlINSflashfiles
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@id", FlashFiles(0))
                cmd.Parameters.AddWithValue("@AN", FlashFiles(1))
                cmd.Parameters.AddWithValue("@VC1", FlashFiles(2))
                cmd.Parameters.AddWithValue("@VC2", FlashFiles(3))
                cmd.Parameters.AddWithValue("@VC3", FlashFiles(4))
                cmd.Parameters.AddWithValue("@VC4", FlashFiles(5))
                cmd.Parameters.AddWithValue("@PC1", FlashFiles(6))
                cmd.Parameters.AddWithValue("@PC2", FlashFiles(7))
                cmd.Parameters.AddWithValue("@PC3", FlashFiles(8))
                cmd.Parameters.AddWithValue("@PC4", FlashFiles(9))
                cmd.Parameters.AddWithValue("@PC5", FlashFiles(10))
                cmd.Parameters.AddWithValue("@PC6", FlashFiles(11))
                cmd.Parameters.AddWithValue("@PC7", FlashFiles(12))
                cmd.Parameters.AddWithValue("@PC8", FlashFiles(13))
                cmd.Parameters.AddWithValue("@LP", FlashFiles(14))
                cmd.Parameters.AddWithValue("@FS", FlashFiles(15))
                cmd.Parameters.AddWithValue("@FD", Image)
                cmd.Parameters.AddWithValue("@M", FlashFiles(16))
                cmd.Parameters.AddWithValue("@T", FlashFiles(17))
                cmd.Parameters.AddWithValue("@D", FlashFiles(18))
                cmd.Parameters.AddWithValue("@C", count)
                cmd.Parameters.AddWithValue("@U", used)
                cmd.ExecuteNonQuery()
                MyConnection.Close()
                ' Once a record is stored, a local database exists, so CloseNetwork can offer
                ' offline mode again.
                btnOffline.Tag = ""
            End Using
        Else
            Using MyConnection As New SqlCeConnection(strCon)
                cmd.Connection = MyConnection
                MyConnection.Open()
                cmd.CommandText = My.Resources.sqlUPDflashfiles
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@id", FlashFiles(0))
                cmd.Parameters.AddWithValue("@AN", FlashFiles(1))
                cmd.Parameters.AddWithValue("@VC1", FlashFiles(2))
                cmd.Parameters.AddWithValue("@VC2", FlashFiles(3))
                cmd.Parameters.AddWithValue("@VC3", FlashFiles(4))
                cmd.Parameters.AddWithValue("@VC4", FlashFiles(5))
                cmd.Parameters.AddWithValue("@PC1", FlashFiles(6))
                cmd.Parameters.AddWithValue("@PC2", FlashFiles(7))
                cmd.Parameters.AddWithValue("@PC3", FlashFiles(8))
                cmd.Parameters.AddWithValue("@PC4", FlashFiles(9))
                cmd.Parameters.AddWithValue("@PC5", FlashFiles(10))
                cmd.Parameters.AddWithValue("@PC6", FlashFiles(11))
                cmd.Parameters.AddWithValue("@PC7", FlashFiles(12))
                cmd.Parameters.AddWithValue("@PC8", FlashFiles(13))
                cmd.Parameters.AddWithValue("@LP", FlashFiles(14))
                cmd.Parameters.AddWithValue("@FS", FlashFiles(15))
                cmd.Parameters.AddWithValue("@FD", Image)
                cmd.Parameters.AddWithValue("@M", FlashFiles(16))
                cmd.Parameters.AddWithValue("@T", FlashFiles(17))
                cmd.Parameters.AddWithValue("@D", FlashFiles(18))
                cmd.ExecuteNonQuery()
                MyConnection.Close()
                btnOffline.Tag = ""
            End Using
        End If
        ' Command 9 with the Int32 id reports the record as received to the server.
        Command = 9
        w.Write(Command)
        id = FlashFiles(0)
        w.Write(id)
        StoreTime(DataBase)

    End Sub
    ''' <summary>
    ''' Builds the local record list sent as command 5: each row becomes id,count,used followed by
    ''' an apostrophe, and the result is empty when the table has no rows.
    ''' </summary>
    Private Function GetDBInfo() As String
        Dim DBInfo As String = ""
        VerifyTime(DataBase)
        Using MyConnection As New SqlCeConnection(strCon)
            cmd.Connection = MyConnection
            MyConnection.Open()
            cmd.CommandText = My.Resources.sqlSELflash
            Dim DB_Reader As SqlCeDataReader = cmd.ExecuteReader
            Do While DB_Reader.Read
                DBInfo &= String.Format("{0},{1},{2}'", DB_Reader(My.Resources.dbId), DB_Reader(My.Resources.dbCount), DB_Reader(My.Resources.dbUsed))
            Loop
            DB_Reader.Close()
            MyConnection.Close()
        End Using
        StoreTime(DataBase)
        Return DBInfo
    End Function
#End Region
#Region "Procedures"
    ''' <summary>
    ''' Ends the session and restores the buttons; it also runs on errors and timeouts.
    ''' </summary>
    Private Sub CloseNetwork()
        tmrUpdate.Enabled = False
        r.Close()
        w.Close()
        Stream.Close()
        If Client.Connected = True Then
            Client.Close()
        End If
        btnUpdate.Visible = True
        If btnOffline.Tag = "" Then
            btnOffline.Text = My.Resources.bOffline
        End If
    End Sub
    ''' <summary>
    ''' Ends the program when another process with the same executable name is already running.
    ''' </summary>
    Private Sub TestProc()
        Dim ModulName As String = Process.GetCurrentProcess.MainModule.ModuleName
        Dim nameWithoutExtension As String = Path.GetFileNameWithoutExtension(ModulName)
        Dim ProcessArray() As Process = Process.GetProcessesByName(nameWithoutExtension)
        If ProcessArray.Length > 1 Then
            End
        End If
    End Sub
    ''' <summary>
    ''' Loads the saved settings into the form and decides whether offline mode can be offered.
    ''' </summary>
    Private Sub GetRegistryData()
        If regKey Is Nothing Then
            regKey = Registry.CurrentUser.CreateSubKey(My.Resources.Registry)
        End If
        ' Without a stored user the path uses "1", and the file check below decides how the
        ' offline button is labelled.
        DataBase = String.Format(My.Resources.mStore, Folder.FullName, regKey.GetValue(My.Resources.mUser, "1"))
        If Not Folder.Exists Then
            Folder.Create()
        End If
        ' Without a local database file, offline work is impossible, so the button becomes exit,
        ' and Tag keeps it that way after sessions end.
        If Not File.Exists(DataBase) Then
            btnOffline.Text = My.Resources.bExit
            btnOffline.Tag = My.Resources.bExit
        Else
            btnOffline.Text = My.Resources.bOffline
        End If
        txtUser.Text = regKey.GetValue(My.Resources.mUser, "")
        Dim Pass As Object = regKey.GetValue(My.Resources.mPass, "")
        ' A stored password is a DPAPI-protected byte array; the empty string default passes
        ' through unchanged.
        If TypeOf Pass Is Byte() Then Pass = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Pass, Nothing, DataProtectionScope.CurrentUser))
        txtPassword.Text = Pass
        lstAdapter.SelectedIndex = regKey.GetValue(My.Resources.Adapter, 0)
        lstLanguage.SelectedIndex = regKey.GetValue(My.Resources.Lang, 0)
    End Sub
    ''' <summary>
    ''' Writes to the log list. Type 0 adds an orange line, 1 adds a red line, 2 appends to the last
    ''' line, 3 appends and turns the last line red; types 2 and 3 need at least one existing line.
    ''' </summary>
    Private Sub AddToList(text As String, type As UInt32)
        Select Case type
            Case 0
                Listing.Items.Add(text)
                Listing.Items(Listing.Items.Count - 1).ForeColor = Color.DarkOrange
            Case 1
                Listing.Items.Add(text)
                Listing.Items(Listing.Items.Count - 1).ForeColor = Color.Red
            Case 2
                Listing.Items(Listing.Items.Count - 1).Text &= text
            Case 3
                Listing.Items(Listing.Items.Count - 1).Text &= text
                Listing.Items(Listing.Items.Count - 1).ForeColor = Color.Red
        End Select
        ' Selecting the newest line keeps it in view, and DoEvents repaints the list during the
        ' long blocking work.
        Listing.Items(Listing.Items.Count - 1).Selected = True
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Builds the adapter for the saved type, where 0 uses the MPI device on socket 0 and 1 uses
    ''' the Wi-Fi device at the resource address, then probes it. An already open adapter is
    ''' restarted; otherwise an open and close that succeed count as a response, and any exception
    ''' means none.
    ''' </summary>
    Private Function AdapterTest(type As UInt32) As Boolean
        Select Case type
            Case 0
                Adapter = New Devices.MPI
                Adapter.Socket = 0
            Case 1
                Adapter = New Devices.WIFI
                Adapter.Socket = My.Resources.WiFiIP
        End Select
        Adapter.Mask = &HFF0
        Adapter.Filter = &HE40
        Adapter.Receiver = &H720
        Adapter.Tester = &H710
        Adapter.BitRate = "250"
        If Adapter.State Then
            Adapter.Restart()
        Else
            Try
                Adapter.Open()
                Adapter.Close()
                Adapter = Nothing
            Catch ex As Exception
                Return False
            End Try
        End If
        Return True
    End Function
    ''' <summary>
    ''' Saves a keyed value of the database file's last write time, so VerifyTime can spot later
    ''' changes made outside this code; it must run after every write to the file.
    ''' </summary>
    Private Sub StoreTime(ByVal FileName As String)
        Dim tDB As New FileInfo(FileName)
        Dim Protect As New Protect With {.Mode = 0, .Key = My.Resources.dbKey, .SubKey = tDB.LastWriteTime.ToString(My.Resources.mTime)}
        regKey.SetValue(My.Resources.CTRL, Protect.OutKey)
    End Sub
    ''' <summary>
    ''' Recomputes the keyed value from the file's current write time and ends the program when it
    ''' differs from the stored one.
    ''' </summary>
    Private Sub VerifyTime(ByVal FileName As String)
        Dim tDB As New FileInfo(FileName)
        Dim Protect As New Protect With {.Mode = 0, .Key = My.Resources.dbKey, .SubKey = tDB.LastWriteTime.ToString(My.Resources.mTime)}
        If Protect.OutKey <> regKey.GetValue(My.Resources.CTRL, 0) Then
            MsgBox(My.Resources.msgDBErr, MsgBoxStyle.OkOnly, My.Resources.msgErr)
            End
        End If
    End Sub
#End Region
End Class
