' Two CAN transports share the BRP base. MPI drives an Ixxat VCI interface through the library's
' device, channel and control objects. WIFI talks to a network adapter over TCP port 35000, using
' text AT commands and hex-encoded frames. In both, WriteCAN sends a request of up to 6 bytes as
' one frame, or splits a longer one into a first frame that carries the length followed by
' numbered frames, then waits for the reply and parses it. Setters store IDs, filter, mask and bit
' rate, and Open pushes them to the hardware, so Open must precede WriteCAN; MPI also reapplies
' them in Restart.
Imports System.Net.Sockets
Imports System.Net

Imports Ixxat.Vci3
Imports Ixxat.Vci3.Bal
Imports Ixxat.Vci3.Bal.Can
Imports System.IO.Ports
Imports System.Threading

Namespace Devices
''' <summary>
''' Receives through a background thread that passes each matching frame to the caller in mMessage
''' and raises mInData, which ReadCAN polls.
''' </summary>
Friend Class MPI
    Inherits BRP
    ' Declaration of required data members
    Public Event MsgCAN(ByVal Message As CanMessage)
    ''' <summary>
    ''' These fields are Shared, so every MPI instance uses the same device, channel, control,
    ''' reader, writer, thread and event. Open fills them and FinalizeApp disposes them.
    ''' </summary>
    Private Shared mDevice As IVciDevice
    Private Shared mCanCtl As ICanControl
    Private Shared mCanChn As ICanChannel
    Private Shared mWriter As ICanMessageWriter
    Private Shared mReader As ICanMessageReader
    Private Shared rxThread As Thread
    ''' <summary>
    ''' A nonzero value makes ReceiveThreadFunc leave its loop. It is set through Interlocked and
    ''' tested after each wait of up to 20 ms.
    ''' </summary>
    Private mMustQuit As Long = 0
    Private Shared mRxEvent As System.Threading.AutoResetEvent

    ' Variables for properties of MPI
    Private mSocket As UInteger = 0
    Private mFilter As UInteger = 0
    Private mMask As UInteger = 0
    ''' <summary>
    ''' Only 250 and 500 kbit are ever stored here; the BitRate setter maps every other string to
    ''' 250.
    ''' </summary>
    Private mBitRate As CanBitrate = CanBitrate.Cia250KBit
    ''' <summary>
    ''' True between a successful Open or Restart and Close. WriteCAN sends frames only while this
    ''' is true, but it waits for a reply either way.
    ''' </summary>
    Private mState As Boolean

    'Other variables
    Private mReceiver As UInteger
    ''' <summary>
    ''' Set by the receive thread and cleared by the InData getter, so each received frame satisfies
    ''' one ReadCAN wait.
    ''' </summary>
    Private mInData As Boolean
    Private mMessage As CanMessage
    Private mErrorCAN As CanError
    Private mTester As UInteger
    Private mBusy As Boolean
    Private OutData As CanMessage
    ''' <summary>
    ''' ReadCAN polls mDelay + 1 times at 10 ms each, so the default of 50 gives about 510 ms.
    ''' </summary>
    Private mDelay As UInteger = 50
    Private mType As UInteger
#Region "Procedures for interfaces"
    ''' <summary>
    ''' Returns True on failure, which Open turns into an exception, and the default False on
    ''' success. It keeps the first enumerated device in mDevice and disposes the manager, list and
    ''' enumerator on both paths.
    ''' </summary>
    Private Function SelectDevice() As Boolean
        Dim deviceEnumerator As System.Collections.IEnumerator = Nothing
        Dim deviceManager As IVciDeviceManager = Nothing
        Dim deviceList As IVciDeviceList = Nothing
        Try
            deviceManager = VciServer.GetDeviceManager
            deviceList = deviceManager.GetDeviceList
            deviceEnumerator = deviceList.GetEnumerator
            deviceEnumerator.MoveNext()
            mDevice = deviceEnumerator.Current
        Catch ex As Exception
            Return True
        Finally
            DisposeVciObject(deviceManager)
            DisposeVciObject(deviceList)
            DisposeVciObject(deviceEnumerator)
        End Try
    End Function
    ''' <summary>
    ''' Returns True on any exception and False otherwise. The bus access layer in mTemp is disposed
    ''' once the channel and control have been opened from it.
    ''' </summary>
    Private Function InitSocket() As Boolean
        Dim mTemp As IBalObject = Nothing
        Try
            ' Open a MPI socket.
            mTemp = mDevice.OpenBusAccessLayer
            mCanChn = mTemp.OpenSocket(CByte(mSocket), GetType(ICanChannel))
            mCanChn.Initialize(1024, 128, False)
            mReader = mCanChn.GetMessageReader()
            mReader.Threshold = 1
            mRxEvent = New AutoResetEvent(False)
            ' ReceiveThreadFunc waits on this event before each ReadMessage, so it must be
            ' assigned before Open starts the thread.
            mReader.AssignEvent(mRxEvent)
            mWriter = mCanChn.GetMessageWriter()
            mWriter.Threshold = 1
            mCanChn.Activate()
            ' Open the CAN control
            mCanCtl = mTemp.OpenSocket(CByte(mSocket), GetType(ICanControl))
            ' The line is configured after the channel is activated. Restart repeats these three
            ' calls to apply a new bit rate, filter or mask.
            mCanCtl.InitLine(CanOperatingModes.Standard, mBitRate)
            mCanCtl.SetAccFilter(CanFilter.Std, mFilter, mMask)
            mCanCtl.StartLine()
        Catch ex As Exception
            Return True
        Finally
            DisposeVciObject(mTemp)
        End Try
    End Function
    ''' <summary>
    ''' Loops until mMustQuit becomes nonzero. Each pass waits up to 20 ms for the reader event and
    ''' reads one message. It keeps only data frames that are not remote requests.
    ''' </summary>
    Private Sub ReceiveThreadFunc()
        Dim message As CanMessage

        Do
            If mRxEvent.WaitOne(20, False) Then
                If (mReader.ReadMessage(message)) Then
                    If message.FrameType = CanMsgFrameType.Data AndAlso Not message.RemoteTransmissionRequest Then
                        ' Only frames whose identifier equals Receiver reach the caller. A newer
                        ' matching frame overwrites mMessage even if the caller has not consumed
                        ' the previous one.
                        If message.Identifier = mReceiver Then
                            mMessage = message
                            mInData = True
                            System.Windows.Forms.Application.DoEvents()
                            Thread.Sleep(10)
                        End If
                    End If
                End If
            End If
        Loop While (0 = mMustQuit)
    End Sub

#End Region

#Region "Procedures for Bus"
    ''' <summary>
    ''' The order matters: InitSocket needs the mDevice that SelectDevice sets, and the thread needs
    ''' the reader and event that InitSocket creates.
    ''' </summary>
    Public Overrides Sub Open()
        If SelectDevice() Then Throw New ApplicationException("No Find Device")
        If InitSocket() Then Throw New ApplicationException("No Open Socket")
        mState = True
        ' The flag must be reset here because a previous Close left it at 1, which would end the
        ' new thread after its first pass.
        Interlocked.Exchange(mMustQuit, 0)

        rxThread = New Thread(New ThreadStart(AddressOf ReceiveThreadFunc))
        rxThread.Start()

    End Sub
    Public Overrides Sub Close()
        mState = False
        Interlocked.Exchange(mMustQuit, 1)
        ' Close joins the thread before FinalizeApp so the thread has stopped using the reader and
        ' event before they are disposed.
        rxThread.Join()
        FinalizeApp()
    End Sub
    ''' <summary>
    ''' If StopLine throws, Restart returns with mState still False, and WriteCAN then stops
    ''' sending.
    ''' </summary>
    Public Overrides Sub Restart()
        mState = False
        Try
            mCanCtl.StopLine()
        Catch ex As Exception
            Exit Sub
        End Try
        mCanCtl.InitLine(CanOperatingModes.Standard, mBitRate)
        mCanCtl.SetAccFilter(CanFilter.Std, mFilter, mMask)
        mCanCtl.StartLine()
        mState = True
    End Sub
    ''' <summary>
    ''' Disposes the reader and writer before the channel they came from, then the control, the
    ''' device and the event.
    ''' </summary>
    Private Shared Sub FinalizeApp()
        DisposeVciObject(mReader)
        DisposeVciObject(mWriter)
        DisposeVciObject(mCanChn)
        DisposeVciObject(mCanCtl)
        DisposeVciObject(mDevice)
        DisposeVciObject(mRxEvent)
    End Sub
    ''' <summary>
    ''' Disposes only objects that implement IDisposable; it ignores Nothing and any other object.
    ''' </summary>
    Private Shared Sub DisposeVciObject(ByVal obj As Object)
        If Nothing IsNot obj Then
            Dim disp As IDisposable = TryCast(obj, IDisposable)
            If disp IsNot Nothing Then
                disp.Dispose()
                obj = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' A failed send is printed and swallowed, so the caller learns of it only when ReadCAN times
    ''' out.
    ''' </summary>
    Private Shared Sub Write(ByVal CanMsg As CanMessage)
        Try
            mWriter.SendMessage(CanMsg)
        Catch ex As Exception
            Console.Write(vbLf + "error")
        End Try
    End Sub
#End Region

#Region "Procedures MPI for read write data"
    ' Procedure/Function for read write data to ECU
    Public Overrides Function WriteCAN(ByVal delay As UInteger, ByVal data() As Byte) As Byte()
        ' Byte 0 of every outgoing frame is the delay argument. Returns the reply payload, the
        ' result of ReadLongData, or Nothing, and ErrorCAN records the outcome.
        mBusy = True
        Dim indexIn, i As Byte
        Dim repeat As UInteger = 3
        ' OutData persists across calls, and only the bytes assigned here change. DataLength is
        ' always 8.
        OutData.Identifier = mTester
        OutData.FrameType = CanMsgFrameType.Data
        OutData.DataLength = 8
        mErrorCAN = CanError.No_Responding
#Region "Loop for write command"
' For a 10-byte request, this frame carries delay, &H10 and length 10 in Data(0..2), and request
' bytes 0–4 in Data(3..7). One frame numbered &H21 then carries bytes 5–9.
Again:  If data.Length > 6 Then
            OutData.Data(0) = delay
            OutData.Data(1) = &H10
            OutData.Data(2) = data.Length
            indexIn = 0
            Dim countFrame As Byte = &H21
            i = 3
            Do
                OutData.Data(i) = data(indexIn)
                indexIn += 1
                i += 1
            Loop While i <= 7

            If mState Then
                Write(OutData)
            End If

            ' Sends the first frame and waits for one reply before sending the rest. A missing
            ' reply restarts from Again, with three attempts in all.
            If Not ReadCAN() Then
                repeat -= 1
                If repeat = 0 Then
                    Return Nothing
                Else
                    GoTo Again
                End If
            End If

            ' Follow-on frames are numbered from &H21 upward, and each one puts up to six request
            ' bytes in Data(2..7).
            Do
                OutData.Data(0) = delay
                OutData.Data(1) = countFrame
                Dim j As Byte = 2
                Do
                    OutData.Data(j) = data(indexIn)
                    indexIn += 1
                    If indexIn > data.Length - 1 Then
                        Exit Do
                    End If
                    j += 1
                Loop While j <= 7
                countFrame += 1
                If mState Then
                    Write(OutData)
                End If
            Loop While indexIn <= data.Length - 1

ReadData_Wait:
            If Not ReadCAN() Then
                repeat -= 1
                If repeat = 0 Then
                    Return Nothing
                Else
                    GoTo Again
                End If
            End If

            ' Success means reply Data(2) with bit 6 cleared equals the first request byte, so
            ' &H50 And &HBF gives &H10 and matches a request starting with &H10.
            If (mMessage.Data(2) And &HBF) = data(0) Then
                mErrorCAN = CanError.OK
                GoTo TheEndFunction
            End If

            ' A reply whose byte 4 equals Correctly_Received means "wait": the code sleeps 1 s and
            ' reads again without resending. Every other reply is stored as the error, and the
            ' call returns Nothing.
            If mMessage.Data(4) = CanError.Correctly_Received Then
                Thread.Sleep(1000)
                GoTo ReadData_Wait
            End If
            mErrorCAN = mMessage.Data(4)
TheEndFunction:
            mBusy = False
            Exit Function
        End If
#End Region
        ' A short request such as {&H10, &H03} becomes delay, 2, &H10, &H03 in Data(0..3).
        OutData.Data(0) = delay
        OutData.Data(1) = data.Length
        For i = 0 To data.Length - 1
            OutData.Data(2 + i) = data(i)
        Next

        If mState Then
            Write(OutData)
        End If
ReadData:
        If Not ReadCAN() Then
            mErrorCAN = CanError.No_Responding
            Exit Function
        End If

        ' A reply with Data(1) = &H10 announces a long reply, which ReadLongData collects.
        If mMessage.Data(1) = &H10 Then
            Return ReadLongData()

        ElseIf (mMessage.Data(2) And &HBF) = data(0) Then  ' Check Sev
            ' The length byte must be 1 to 6 so the payload fits in Data(2..7).
            If mMessage.Data(1) = 0 OrElse mMessage.Data(1) > 6 Then
                mErrorCAN = CanError.No_Responding
                mBusy = False
                Exit Function
            End If
            mErrorCAN = CanError.OK
            Dim returnData(mMessage.Data(1) - 1) As Byte
            For i = 0 To mMessage.Data(1) - 1
                returnData(i) = mMessage.Data(2 + i)
            Next
            mBusy = False
            Return returnData
        ElseIf mMessage.Data(4) = CanError.Correctly_Received Then
            Thread.Sleep(3000)
            GoTo ReadData
        End If
        mErrorCAN = mMessage.Data(4)
        mBusy = False
        Exit Function

    End Function
    ''' <summary>
    ''' Data(2) of the first reply frame is the total length L. The result has L − 2 bytes, starting
    ''' with Data(5..7). For L = 20, 18 bytes are returned: 3 from this frame, then 6, 6 and 3 from
    ''' the follow-on frames.
    ''' </summary>
    Private Function ReadLongData() As Byte()
        If mMessage.Data(2) < 6 Then
            mErrorCAN = CanError.No_Responding
            mBusy = False
            Return Nothing
        End If
        Dim returnData(mMessage.Data(2) - 3) As Byte
        Dim indexin As Byte = 3
        Dim LenOut As Byte = mMessage.Data(2) - 2
        returnData(0) = mMessage.Data(5)
        returnData(1) = mMessage.Data(6)
        returnData(2) = mMessage.Data(7)
        ' Before the remaining frames arrive, the code sends a frame with &H30 in byte 1; only
        ' bytes 0–3 are changed from the previous OutData.
        OutData.Data(0) = 1
        OutData.Data(1) = &H30
        OutData.Data(2) = 0
        OutData.Data(3) = 1

        If mState Then
            Write(OutData)
        End If
ReadData:
        If Not ReadCAN() Then
            mErrorCAN = CanError.No_Responding
            Exit Function
        End If
        mErrorCAN = CanError.OK
        ' Each follow-on frame contributes Data(2..7). The method returns once indexin reaches
        ' LenOut, which fills the array exactly; otherwise it waits for the next frame.
        For i As Byte = 2 To 7
            returnData(indexin) = mMessage.Data(i)
            indexin += 1
            If indexin = LenOut Then
                mBusy = False
                Return returnData
            End If
        Next
        GoTo ReadData
    End Function
    ''' <summary>
    ''' Returns True as soon as the receive thread has flagged a frame, and False after mDelay + 1
    ''' polls. It clears mBusy only on timeout.
    ''' </summary>
    Private Function ReadCAN() As Boolean
        mErrorCAN = CanError.No_Responding
        For i As UInteger = 0 To mDelay
            ' Reading InData also clears it, so a frame is consumed exactly once.
            If InData Then
                Return True
            End If
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(10)
        Next
        mBusy = False
        Return False
    End Function
#End Region

#Region "Properties of ECU"
    Public Overrides Property Socket() As String
        Get
            Return CStr(mSocket)
        End Get
        Set(ByVal value As String)
            ' CUInt throws InvalidCastException for a non-numeric string. The number is later
            ' narrowed with CByte as the socket index.
            mSocket = CUInt(value)
        End Set
    End Property
    Public Overrides Property Filter() As UInteger
        Get
            Return mFilter
        End Get
        Set(ByVal value As UInteger)
            mFilter = value
        End Set
    End Property
    Public Overrides Property Mask() As UInteger
        Get
            Return mMask
        End Get
        Set(ByVal value As UInteger)
            mMask = value
        End Set
    End Property
    ''' <summary>
    ''' Reports "250" for any value that is not 500 kbit.
    ''' </summary>
    Public Overrides Property BitRate() As String
        Get
            If mBitRate = CanBitrate.Cia250KBit Then
                Return "250"
            ElseIf mBitRate = CanBitrate.Cia500KBit Then
                Return "500"
            End If
            Return "250"
        End Get
        Set(ByVal value As String)
            Select Case value
                Case "250"
                    mBitRate = CanBitrate.Cia250KBit
                Case "500"
                    mBitRate = CanBitrate.Cia500KBit
                Case Else
                    mBitRate = CanBitrate.Cia250KBit
            End Select
        End Set
    End Property
    Public Overrides ReadOnly Property State() As Boolean
        Get
            Return mState
        End Get
    End Property
    Public Overrides ReadOnly Property Serial() As String
        Get
            ' Requires Open to have set mDevice. When the ID is not a string, it is read as a
            ' Guid, and bytes 1 through 8 of its byte array each become one character.
            If mDevice.UniqueHardwareId.GetType().ToString() = "System.String" Then
                Return mDevice.UniqueHardwareId
            Else
                Dim serialID As String = ""
                Dim uniqueHardwareID As Guid = mDevice.UniqueHardwareId
                Dim b() As Byte = uniqueHardwareID.ToByteArray()
                For j As UInteger = 1 To 8
                    serialID &= Chr(b(j))
                Next
                Return serialID
            End If
        End Get
    End Property
    Public Overrides Property Receiver() As UInteger
        Get
            Return mReceiver
        End Get
        Set(ByVal value As UInteger)
            mReceiver = value
        End Set
    End Property
    Public Overrides Property Tester() As UInteger
        Get
            Return mTester
        End Get
        Set(ByVal value As UInteger)
            mTester = value
        End Set
    End Property
    Public Overrides ReadOnly Property InData() As Boolean
        Get
            ' Read-and-clear: the getter returns the flag and resets it, so two reads in a row
            ' return True at most once.
            InData = mInData
            mInData = False
            Return InData
        End Get
    End Property
    Public Overrides ReadOnly Property ErrorCAN() As CanError
        Get
            Return mErrorCAN
        End Get
    End Property
    Public Overrides WriteOnly Property Delay() As UInteger
        Set(ByVal Value As UInteger)
            ' Takes effect at the next ReadCAN wait; nothing is sent to the device.
            mDelay = Value
        End Set
    End Property
    Public Overrides ReadOnly Property Busy() As Boolean
        Get
            Return mBusy
        End Get
    End Property
#End Region

End Class
''' <summary>
''' Each command is one Write round trip that returns the adapter's text up to its prompt. Frames
''' are sent and received as 16 hex characters.
''' </summary>
Friend Class WIFI
    Inherits BRP
    ''' <summary>
    ''' Opened by Open, and opened again by Write when a send fails.
    ''' </summary>
    Private OBDsrv As TcpClient
    Private OBDStream As NetworkStream

    ' Variables for properties of WIFI
    Private mSocket As String = "192.168.0.10"  ' Property/String
    ''' <summary>
    ''' The filter, mask, receiver and tester fields hold hex text produced by the setters and are
    ''' sent verbatim in Open's AT commands.
    ''' </summary>
    Private mFilter As String               ' Property/String
    Private mMask As String                 ' Property/String
    Private mBitRate As String              ' Property/String
    Private mState As Boolean
    Private mReceiver As String
    Private mInData As Boolean
    Private mMessage As String
    Private mErrorCAN As CanError
    Private mTester As String
    Private mBusy As Boolean
    Private OutData(7) As Byte
    ''' <summary>
    ''' Sent as two hex digits in AT ST, for example 10 gives "AT ST 0A".
    ''' </summary>
    Private mDelay As UInteger = 10
    Private Decode As New Decode
    Private mType As UInteger
#Region "Procedures for interfaces"
    ''' <summary>
    ''' Sends the command with a trailing CR and collects text until the '&gt;' prompt, removing CRs
    ''' and the prompt. A failed write reconnects once and resends. Each pass waits up to 1000 × 10
    ''' ms for data, and the function returns when '&gt;' arrives or a pass gets nothing.
    ''' </summary>
    Private Function Write(ByVal data As String) As String
        Dim Result As String = ""
        Dim received(1) As Byte
        Dim command As String = data & vbCr
        Dim buffer() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes(command)
        Try
            OBDStream.Write(buffer, 0, buffer.Length)
        Catch ex As Exception
            If OBDsrv IsNot Nothing Then OBDsrv.Close()
            OBDsrv = New TcpClient
            OBDsrv.Connect(IPAddress.Parse(mSocket), 35000)
            OBDStream = OBDsrv.GetStream
            OBDStream.Write(buffer, 0, buffer.Length)
        End Try
        OBDStream.Flush()
Again:  Dim tryread As Integer = 1000
        While OBDsrv.Available = 0 And tryread <> 0
            Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
            tryread -= 1
        End While
        If tryread = 0 Then Return Result

        Dim Length As Integer = OBDsrv.Available
        Array.Resize(received, Length)
        Length = OBDStream.Read(received, 0, Length)
        Result &= System.Text.ASCIIEncoding.ASCII.GetString(received, 0, Length).Replace(vbCr, "")
        If Not Result.Contains(">") Then GoTo Again
        Result = Result.Replace(">", "")
        Return Result
    End Function
    ''' <summary>
    ''' Reads back an ID that a setter stored as at least three hex digits, padded to the four that
    ''' TextToByte turns into two bytes.
    ''' </summary>
    Private Function IdFromHex(hex As String) As UInteger
        Dim temp() As Byte = Decode.TextToByte(hex.PadLeft(4, "0"c))
        ' For example, "7E0" pads to "07E0", which gives 7 × 256 + &HE0 = 2016.
        Return temp(0) * 256 + temp(1)
    End Function
    Public Overrides Sub Open()
        mState = False
        OBDsrv = New TcpClient
        OBDsrv.Connect(IPAddress.Parse(mSocket), 35000)
        OBDStream = OBDsrv.GetStream
        ' The reset reply must contain "1.4"; otherwise Open throws with mState still False.
        If Not Write("AT Z").Contains("1.4") Then      ' Reset all
            Throw New ApplicationException("Error")
        End If
        Write("AT E0")      ' Do not repeat characters
        Write("AT L0")      ' No linefeeds
        Write("AT BRD 08")  ' Try a particular baud rate
        Write("AT BRT 01") 'msec 
        ' Any BitRate other than "500" selects "AT SP 8".
        If mBitRate = "500" Then   'baudrate 
            Write("AT SP 6")    ' protocol save 
        Else
            Write("AT SP 8")
        End If
        Write("AT CF " & mFilter)   ' ID filtering
        Write("AT CM " & mMask)     ' ID masking
        Write("AT CRA " & mReceiver)        ' Set Receive address
        Write("AT SH " & mTester)        ' Set Transmit address
        Write("AT FC SH " & mTester)        ' Set Transmit address
        Write("AT CAF0")    ' CAN auto formatting
        Write("AT S0")      ' Printing of all spaces
        Write(String.Format("AT ST {0:X2}", mDelay))      ' Set time-out
        mState = True
    End Sub
    ''' <summary>
    ''' Exceptions are ignored, so Close also works when Open never ran, and it always leaves mState
    ''' False.
    ''' </summary>
    Public Overrides Sub Close()
        Try
            OBDStream.Close()
            OBDsrv.Close()
        Catch ex As Exception

        End Try
        mState = False
    End Sub
    Public Overrides Sub Restart()
        mState = False
        ' Reopens only when the TCP client reports it is disconnected, and sets mState True in
        ' both cases.
        If Not OBDsrv.Connected Then
            Open()
        End If
        mState = True
    End Sub
#End Region

#Region "Procedures WIFI for read write data"
    ' Procedure/Function for read write data to ECU
    Public Overrides Function WriteCAN(ByVal delay As UInteger, ByVal data() As Byte) As Byte()
        ' Same framing as MPI.WriteCAN. Each frame is sent as hex text, and the adapter's text
        ' reply serves as the reply frame. Returns the payload or Nothing, and sets ErrorCAN.
        Dim timeoutChanged As Boolean
        mBusy = True
        Dim buffer() As Byte
        Dim indexIn, i As Byte
        Dim repeat As UInteger = 3
        Dim OBDstr As String = ""
        mErrorCAN = CanError.No_Responding
#Region "Loop for write command"
Again:  If data.Length > 6 Then
            OutData(0) = delay
            OutData(1) = &H10
            OutData(2) = data.Length
            indexIn = 0
            Dim countFrame As Byte = &H21
            For i = 3 To 7
                OutData(i) = data(indexIn)
                indexIn += 1
            Next
            ' For example, bytes 0A 10 0C … are sent as "0A100C…". A reply shorter than 16
            ' characters counts as no reply; three attempts are made in all.
            OBDstr = Write(BitConverter.ToString(OutData).Replace("-", ""))
            If OBDstr.Length < 16 Then
                repeat -= 1
                If repeat = 0 Then mBusy = False : Return Nothing
                GoTo Again
            End If
            OBDstr = ""
            ' When more than one follow-on frame is needed, the adapter timeout drops to 01 so the
            ' intermediate Writes return quickly. For a 20-byte request, 15 bytes remain and go
            ' out as 6, 6 and 3.
            If data.Length - indexIn > 6 Then
                timeoutChanged = True
                Write("AT ST 01")
            End If
            Dim j As Byte
            Do
                OutData(0) = delay
                OutData(1) = countFrame
                For j = 2 To 7
                    OutData(j) = data(indexIn)
                    indexIn += 1
                    If indexIn > data.Length - 1 Then
                        Exit For
                    End If
                Next
                countFrame += 1
                ' The normal timeout is restored before the last frame is sent, so the final reply
                ' is awaited with mDelay.
                If ((data.Length - indexIn) = 0) And timeoutChanged Then
                    timeoutChanged = False
                    Write(String.Format("AT ST {0:X2}", mDelay))      ' Set time-out
                End If
                OBDstr = Write(BitConverter.ToString(OutData).Replace("-", ""))

            Loop While indexIn <= data.Length - 1
ReadData_Wait:
            ' OBDstr holds the reply to the last follow-on frame, or WaitOk's result after a wait.
            If OBDstr Is Nothing OrElse OBDstr.Length < 16 Then
                mErrorCAN = CanError.No_Responding
                mBusy = False
                Exit Function
            End If
            buffer = Decode.TextToByte(OBDstr)
            If (buffer(2) And &HBF) = data(0) Then
                ' The length byte must be at least 1 and must fit within the decoded bytes after
                ' index 1.
                If buffer(1) = 0 OrElse buffer(1) > buffer.Length - 2 Then
                    mErrorCAN = CanError.No_Responding
                    mBusy = False
                    Exit Function
                End If
                mErrorCAN = CanError.OK
                Dim returndata(buffer(1) - 1) As Byte
                For i = 0 To buffer(1) - 1
                    returndata(i) = buffer(i + 2)
                Next
                mBusy = False
                Return returndata
            Else
                mErrorCAN = buffer(4)
                ' A reply with length 3 and Correctly_Received in byte 4 means "wait": WaitOk
                ' polls, and the result is checked again.
                If (buffer(1) = 3) And (buffer(4) = CanError.Correctly_Received) Then
                    OBDstr = WaitOk()
                    GoTo ReadData_Wait
                End If
            End If
            mBusy = False
            Exit Function
        End If
#End Region
        ' For example, delay 10 and data {&H22, &HF1, &H90} give "0A0322F190".
        OBDstr = String.Format("{0:X2}{1:X2}", delay, data.Length)
        For i = 0 To data.Length - 1
            OBDstr &= String.Format("{0:X2}", data(i))
        Next
        OBDstr = Write(OBDstr)
ReadData:
        If OBDstr Is Nothing OrElse (OBDstr.Length < 16) Then
            mErrorCAN = CanError.No_Responding
            mBusy = False
            Exit Function
        End If
        ' Only the last 16 characters are kept, which is the final frame when the text holds more
        ' than one.
        OBDstr = OBDstr.Substring(OBDstr.Length - 16, 16)
        buffer = Decode.TextToByte(OBDstr)
        If (buffer(1) = &H10) Then
            Return ReadLongData(buffer)
        ElseIf ((buffer(2) And &HBF) = data(0)) Then  ' Check Sev
            If buffer(1) = 0 OrElse buffer(1) > buffer.Length - 2 Then
                mErrorCAN = CanError.No_Responding
                mBusy = False
                Exit Function
            End If
            mErrorCAN = CanError.OK
            Dim returndata(buffer(1) - 1) As Byte
            For i = 0 To buffer(1) - 1
                returndata(i) = buffer(i + 2)
            Next
            mBusy = False
            Return returndata
        Else
            mErrorCAN = buffer(4)
            If ((buffer(1) = 3) And (buffer(4) = CanError.Correctly_Received)) Then
                OBDstr = WaitOk()
                GoTo ReadData
            End If
        End If
        mBusy = False
        Exit Function
    End Function

    ''' <summary>
    ''' Uses the same size rule as MPI.ReadLongData: for a length byte L, it returns L − 2 bytes,
    ''' the first three taken from bytes 5–7.
    ''' </summary>
    Private Function ReadLongData(ByVal data() As Byte) As Byte()
        Dim buffer() As Byte
        If data(2) < 6 Then
            mErrorCAN = CanError.No_Responding
            mBusy = False
            Return Nothing
        End If
        Dim returndata(data(2) - 3) As Byte
        Dim indexin As Integer = 2
        Dim indexout As Byte = 3
        Dim LenOut As Byte = data(2) - 2
        returndata(0) = data(5)
        returndata(1) = data(6)
        returndata(2) = data(7)

        OutData(0) = 1
        OutData(1) = 48
        OutData(2) = 0
        OutData(3) = 1
        Thread.Sleep(50)
        ' Sends the &H30 frame after a 50 ms pause. One Write then returns the remaining frames as
        ' a single text.
        Dim strCAN As String = Write(String.Format("{0:X2}{1:X2}{2:X2}{3:X2}{4:X2}{5:X2}{6:X2}{7:X2}", OutData(0), OutData(1), OutData(2), OutData(3), OutData(4), OutData(5), OutData(6), OutData(7)))
        If strCAN.Length = 0 Then
            mErrorCAN = CanError.No_Responding
            mBusy = False
            Exit Function
        End If
        buffer = Decode.TextToByte(strCAN)
        mErrorCAN = CanError.OK
        mBusy = False
        ' Walks the decoded text in 8-byte frames. It copies bytes 2–7 of each frame, then skips 2
        ' bytes to reach the next frame's byte 2.
        For index As Double = 1 To (buffer.Length / 8)
            For j As Byte = 2 To 7
                returndata(indexout) = buffer(indexin)
                indexout += 1
                indexin += 1
                If indexout = LenOut Then Return returndata
            Next
            indexin += 2
        Next
        Return returndata
    End Function
    ''' <summary>
    ''' Sends "CF00" up to 20 times. It returns the last 16 characters of the first reply whose
    ''' second byte, read as a number, is not 3, or Nothing if none arrives.
    ''' </summary>
    Private Function WaitOk() As String
        For i As Integer = 20 To 1 Step -1
            Dim bufferString As String = Write("CF00")
            If bufferString.Length < 16 Then
            Else
                bufferString = bufferString.Substring(bufferString.Length - 16, 16)
                If bufferString.Substring(2, 2) <> 3 Then Return bufferString
                If i = 0 Then Exit Function   'false timeout
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Properties of ECU"
    Public Overrides Property Socket() As String    ' access points (Property/String)
        Get
            Return mSocket
        End Get
        Set(ByVal Value As String)
            mSocket = Value
        End Set
    End Property
    Public Overrides Property Filter() As UInteger  ' message filter (Property/UInteger)
        Get
            Return IdFromHex(mFilter)
        End Get
        Set(ByVal Value As UInteger)
            ' Stored as at least three hex digits, so 2024 becomes "7E8".
            mFilter = String.Format("{0:X3}", Value)
        End Set
    End Property
    Public Overrides Property Mask() As UInteger    ' message mask (Property/UInteger)
        Get
            Return IdFromHex(mMask)
        End Get
        Set(ByVal Value As UInteger)
            mMask = String.Format("{0:X3}", Value)
        End Set
    End Property
    Public Overrides Property BitRate() As String   ' message transfer rate (Property/String)
        Get
            Return mBitRate
        End Get
        Set(ByVal Value As String)
            ' While connected, the new protocol is sent at once; otherwise the next Open applies
            ' it.
            mBitRate = Value
            If mState Then
                If mBitRate = "500" Then
                    Write("AT SP 6")
                Else
                    Write("AT SP 8")
                End If
            End If
        End Set
    End Property
    Public Overrides ReadOnly Property State() As Boolean
        Get
            Return mState
        End Get
    End Property
    Public Overrides ReadOnly Property Serial() As String
        Get
            ' Asks the adapter with "AT @2" and returns its text, so a connection must be open.
            Return Write("AT @2")
        End Get
    End Property
    Public Overrides Property Receiver() As UInteger ' message reciever (Property/UInteger)
        Get
            Return IdFromHex(mReceiver)
        End Get
        Set(ByVal Value As UInteger)
            mReceiver = String.Format("{0:X3}", Value)
        End Set
    End Property
    Public Overrides Property Tester() As UInteger ' message tester (Property/UInteger)
        Get
            Return IdFromHex(mTester)
        End Get
        Set(ByVal Value As UInteger)
            mTester = String.Format("{0:X3}", Value)
        End Set
    End Property
    Public Overrides ReadOnly Property InData() As Boolean
        Get
            InData = mInData
            mInData = False
            Return InData
        End Get
    End Property
    Public Overrides ReadOnly Property ErrorCAN() As CanError
        Get
            Return mErrorCAN
        End Get
    End Property
    Public Overrides WriteOnly Property Delay() As UInteger
        Set(ByVal value As UInteger)
            mDelay = value
            ' While connected, the new timeout is sent at once; otherwise the next Open applies
            ' it.
            If mState Then
                Write(String.Format("AT ST {0:X2}", mDelay))
            End If
        End Set
    End Property
    Public Overrides ReadOnly Property Busy() As Boolean
        Get
            Return mBusy
        End Get
    End Property
#End Region

End Class
End Namespace
