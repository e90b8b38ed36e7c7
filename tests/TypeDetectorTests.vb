Imports System.IO

Public Class TypeDetectorTests

    ' Each header is shorter than the 256 bytes that DetectDataType reads.
    <Theory>
    <InlineData("EFBBBF48656C6C6F", TypeDetector.DataType.TXT)>
    <InlineData("52494646240000005741564566", TypeDetector.DataType.WAV)>
    <InlineData("52494646240000004156492020", TypeDetector.DataType.Unknown)>
    <InlineData("4D5A900003", TypeDetector.DataType.EXE)>
    <InlineData("FFD8FFE000104A464946", TypeDetector.DataType.JPEG)>
    <InlineData("424D3600", TypeDetector.DataType.BMP)>
    <InlineData("61706865785F7477696E2D636F6D655F746F5F64616464792E7761760000000001", TypeDetector.DataType.Audio1)>
    <InlineData("6172746966696369616C2E70706D00000000000000000000000000000000000001", TypeDetector.DataType.Image1)>
    <InlineData("50360A353132203531320A3235350AE2897DE2897DDF8985DF8880E28A78E28101", TypeDetector.DataType.LenaPPM)>
    Public Sub DetectsTypeAndRewinds(ByVal Header As String, ByVal Expected As Object)
        ' Convert.FromHexString turns each header string into the stream's bytes.
        Using Strm As New MemoryStream(Convert.FromHexString(Header))
            Assert.Equal(Expected, TypeDetector.DetectDataType(Strm))
            ' DetectDataType has to rewind, because the caller reads the channel count from the
            ' same stream next.
            Assert.Equal(0, Strm.Position)
        End Using
    End Sub

    <Fact>
    Public Sub ReadsChannelCounts()
        Dim Data(&H2F) As Byte
        Data(&H1C) = 24
        ' Only these two bytes are non-zero in the 48-byte buffer, so the expected 4 and 3 must
        ' come from them; 3 equals 24 \ 8.
        Data(&H20) = 4
        Using Strm As New MemoryStream(Data)
            Assert.Equal(4, TypeDetector.GetWAVChannelCount(Strm))
            Assert.Equal(3, TypeDetector.GetBMPChannelCount(Strm))
            ' Both channel reads also leave the position back at 0.
            Assert.Equal(0, Strm.Position)
        End Using
    End Sub

    <Fact>
    Public Sub ChannelCountsFallBackOnException()
        Dim Strm As New MemoryStream(New Byte(&H2F) {})
        ' A disposed MemoryStream throws on any read, so both calls return their fallback values,
        ' 2 for WAV and 0 for BMP.
        Strm.Dispose()
        Assert.Equal(2, TypeDetector.GetWAVChannelCount(Strm))
        Assert.Equal(0, TypeDetector.GetBMPChannelCount(Strm))
    End Sub

End Class
