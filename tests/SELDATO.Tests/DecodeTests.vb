''' <summary>
''' Checks Decode on empty input, and that -500 comes out as the big-endian bytes of 0xFFFFFE0C.
''' </summary>
Public Class DecodeTests
    <Fact>
    Public Sub EmptyTextAndNegativeNumbersConvert()
        Dim coding As New Decode
        Assert.False(coding.TestHex(""))
        Assert.Equal("", coding.ByteToText({}, 0, 0))
        Assert.Empty(coding.FromText("", 0))
        Assert.Equal(New Byte() {&HFF, &HFF, &HFE, &HC}, coding.IntToBytes(-500))
    End Sub
End Class
