' Declares the abstract contract for a CAN device. It covers opening, closing and restarting,
' along with configuration such as socket, bit rate, receiver, tester, mask and filter
' identifiers. Status is reported through State, Busy, InData and ErrorCAN. WriteCAN takes a delay
' and a data buffer and returns a byte array. Subclasses supply every member, because nothing is
' implemented here.
Namespace Devices
Public MustInherit Class BRP

    ''' <summary>
    ''' OK and No_Responding sit below 0x10 and concern the device itself. Codes from 0x10 upward
    ''' follow the numbering of UDS negative response codes, and Done uses 0x90.
    ''' </summary>
    Public Enum CanError As Byte
        'Error BRP
        OK = &H0
        No_Responding = &H1
        'UDS Rejection Code
        General_Regect = &H10
        Service_Not_Supported = &H11
        SubFunction_Not_Supported = &H12
        Busy = &H21
        Conditions_Not_Correct = &H22
        Routine_Not_Complete = &H23
        Out_Of_Range = &H31
        Security_Access_Denied = &H33
        Invalid_Key = &H35
        Exceed_Number_Of_Attempts = &H36
        Time_Delay_Not_Expired = &H37
        Download_Not_Accepted = &H40
        Improper_Download_Type = &H41
        Not_Download_Number_Of_Bytes = &H43
        UploadNotAccepted = &H50
        Improper_Upload_Type = &H51
        Not_Upload_From_Specified_Address = &H52
        Not_Upload_Number_Of_Bytes = &H53
        Transfer_Suspended = &H71
        Transfer_Aborted = &H72
        Illegal_Address_In_Block_Transfer = &H74
        Illegal_Byte_Count_In_Block_Transfer = &H75
        Illegal_Block_Transfer_Type = &H76
        Transfer_Data_Checksum_Error = &H77
        Correctly_Received = &H78
        Incorrectly_Byte_Count = &H79
        Negative_Response = &H7F
        Service_Not_Supported_In_Active_Diagnostic_Mode = &H80
        Done = &H90
    End Enum
    Public MustOverride Sub Open()
    Public MustOverride Sub Close()
    Public MustOverride Sub Restart()

    ''Se Busy è un comando in corso
    Public MustOverride ReadOnly Property State() As Boolean
    ''' <summary>
    ''' Socket and BitRate are strings, while the identifiers and masks are UInteger values.
    ''' </summary>
    Public MustOverride Property Socket() As String
    Public MustOverride ReadOnly Property Serial() As String
    Public MustOverride Property Receiver() As UInteger
    Public MustOverride Property Mask() As UInteger
    Public MustOverride ReadOnly Property InData() As Boolean
    Public MustOverride Property Filter() As UInteger
    Public MustOverride ReadOnly Property ErrorCAN() As CanError
    ''' <summary>
    ''' Delay is write-only, so a caller cannot read back the value it set.
    ''' </summary>
    Public MustOverride WriteOnly Property Delay() As UInteger
    Public MustOverride ReadOnly Property Busy() As Boolean
    Public MustOverride Property BitRate() As String
    Public MustOverride Property Tester() As UInteger

    ''' <summary>
    ''' The delay passed here is a separate argument from the Delay property.
    ''' </summary>
    Public MustOverride Function WriteCAN(ByVal delay As UInteger, ByVal data() As Byte) As Byte()

End Class
End Namespace
