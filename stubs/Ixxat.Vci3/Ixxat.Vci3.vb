' Stand-in for IXXAT's VCI driver (Ixxat.Vci3), the USB-to-CAN interface's device driver, which
' can't be had here: the members that SELDATO's MPI class calls, over one virtual CAN interface
' with nothing on its bus, so frames sent are dropped and none is ever received.
Imports System.Threading

Public Interface IVciDevice
    Inherits IDisposable
    ReadOnly Property UniqueHardwareId As Object
    Function OpenBusAccessLayer() As Bal.IBalObject
End Interface

Public Interface IVciDeviceList
    Inherits IDisposable, IEnumerable
End Interface

Public Interface IVciDeviceManager
    Inherits IDisposable
    Function GetDeviceList() As IVciDeviceList
End Interface

Public NotInheritable Class VciServer
    Public Shared Function GetDeviceManager() As IVciDeviceManager
        Return New VirtualDeviceManager
    End Function
End Class

''' <summary>
''' The device manager and its list, which holds the one virtual interface.
''' </summary>
Friend Class VirtualDeviceManager
    Implements IVciDeviceManager, IVciDeviceList

    Public Function GetDeviceList() As IVciDeviceList Implements IVciDeviceManager.GetDeviceList
        Return Me
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New Object() {New VirtualDevice}.GetEnumerator()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Friend Class VirtualDevice
    Implements IVciDevice, Bal.IBalObject

    Public ReadOnly Property UniqueHardwareId As Object Implements IVciDevice.UniqueHardwareId
        Get
            Return "VIRTUAL-CAN-0"
        End Get
    End Property

    Public Function OpenBusAccessLayer() As Bal.IBalObject Implements IVciDevice.OpenBusAccessLayer
        Return Me
    End Function

    ''' <summary>
    ''' The interface has one CAN line, number 0.
    ''' </summary>
    Public Function OpenSocket(portNo As Byte, socketType As Type) As Object Implements Bal.IBalObject.OpenSocket
        If portNo <> 0 Then Throw New ArgumentOutOfRangeException(NameOf(portNo), "The interface has no CAN line " & portNo)
        Return New Bal.Can.VirtualCanLine
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Namespace Bal
    Public Interface IBalObject
        Inherits IDisposable
        Function OpenSocket(portNo As Byte, socketType As Type) As Object
    End Interface
End Namespace

Namespace Bal.Can
    Public Enum CanBitrate
        Cia250KBit
        Cia500KBit
    End Enum

    Public Enum CanOperatingModes
        Standard
    End Enum

    Public Enum CanFilter
        Std
    End Enum

    Public Enum CanMsgFrameType
        Data
    End Enum

    Public Structure CanMessage
        Private mData As Byte()
        Public Property Identifier As UInteger
        Public Property FrameType As CanMsgFrameType
        Public Property DataLength As Byte
        Public Property RemoteTransmissionRequest As Boolean

        ''' <summary>
        ''' The 8 data bytes of the frame.
        ''' </summary>
        Public Property Data(index As Integer) As Byte
            Get
                Return If(mData Is Nothing, CByte(0), mData(index))
            End Get
            Set(value As Byte)
                If mData Is Nothing Then mData = New Byte(7) {}
                mData(index) = value
            End Set
        End Property
    End Structure

    Public Interface ICanChannel
        Inherits IDisposable
        Sub Initialize(receiveFifoSize As UShort, transmitFifoSize As UShort, exclusive As Boolean)
        Function GetMessageReader() As ICanMessageReader
        Function GetMessageWriter() As ICanMessageWriter
        Sub Activate()
    End Interface

    Public Interface ICanControl
        Inherits IDisposable
        Sub InitLine(operatingMode As CanOperatingModes, bitrate As CanBitrate)
        Sub SetAccFilter(filter As CanFilter, code As UInteger, mask As UInteger)
        Sub StartLine()
        Sub StopLine()
    End Interface

    Public Interface ICanMessageReader
        Inherits IDisposable
        Property Threshold As UShort
        Sub AssignEvent(messageEvent As AutoResetEvent)
        Function ReadMessage(ByRef message As CanMessage) As Boolean
    End Interface

    Public Interface ICanMessageWriter
        Inherits IDisposable
        Property Threshold As UShort
        Function SendMessage(message As CanMessage) As Boolean
    End Interface

    ''' <summary>
    ''' One CAN line of the virtual interface, as channel, control, reader and writer at once.
    ''' </summary>
    Friend Class VirtualCanLine
        Implements ICanChannel, ICanControl, ICanMessageReader, ICanMessageWriter
        Private Started As Boolean

        Public Property Threshold As UShort Implements ICanMessageReader.Threshold, ICanMessageWriter.Threshold

        Public Sub Initialize(receiveFifoSize As UShort, transmitFifoSize As UShort, exclusive As Boolean) Implements ICanChannel.Initialize
        End Sub

        Public Function GetMessageReader() As ICanMessageReader Implements ICanChannel.GetMessageReader
            Return Me
        End Function

        Public Function GetMessageWriter() As ICanMessageWriter Implements ICanChannel.GetMessageWriter
            Return Me
        End Function

        Public Sub Activate() Implements ICanChannel.Activate
        End Sub

        Public Sub InitLine(operatingMode As CanOperatingModes, bitrate As CanBitrate) Implements ICanControl.InitLine
        End Sub

        Public Sub SetAccFilter(filter As CanFilter, code As UInteger, mask As UInteger) Implements ICanControl.SetAccFilter
        End Sub

        Public Sub StartLine() Implements ICanControl.StartLine
            Started = True
        End Sub

        Public Sub StopLine() Implements ICanControl.StopLine
            Started = False
        End Sub

        Public Sub AssignEvent(messageEvent As AutoResetEvent) Implements ICanMessageReader.AssignEvent
        End Sub

        ''' <summary>
        ''' Nothing is on the bus, so no frame is ever there to read.
        ''' </summary>
        Public Function ReadMessage(ByRef message As CanMessage) As Boolean Implements ICanMessageReader.ReadMessage
            Return False
        End Function

        ''' <summary>
        ''' A frame is taken only while the line is started; with nothing on the bus it goes no further.
        ''' </summary>
        Public Function SendMessage(message As CanMessage) As Boolean Implements ICanMessageWriter.SendMessage
            Return Started
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
