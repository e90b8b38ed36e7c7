' Guesses a stream's content type from its first 256 bytes, and reads single header bytes for WAV
' and BMP input. DetectDataType needs a seekable stream. Each function rewinds to the start on
' success, so the caller can then read from offset 0.
Imports System.IO

Module TypeDetector

    Public Enum DataType
        Unknown = 0
        TXT = 1
        EXE = 2
        WAV = 3
        BMP = 4
        JPEG = 5
        Audio1 = 6
        Image1 = 7
        LenaPPM = 8
    End Enum

    Public Function DetectDataType(ByVal Strm As Stream) As DataType
        Dim b(255) As Byte
        ' Read may return fewer than 256 bytes, and any unread slots stay zero. The header string
        ' becomes 512 hex digits, two per byte.
        Strm.Read(b, 0, 256)
        Strm.Seek(0, SeekOrigin.Begin)
        Dim Header As String = ""
        For I As Integer = 0 To 255
            Header += b(I).ToString("X2")
        Next
        If Header.StartsWith("EFBBBF") Then Return DataType.TXT
        ' Substring(16) skips eight bytes, so the second signature is matched at bytes 8 to 11.
        ' The checks run in order and the first match wins.
        If Header.StartsWith("52494646") And Header.Substring(16).StartsWith("57415645") Then Return DataType.WAV
        If Header.StartsWith("4D5A9000") Then Return DataType.EXE
        If Header.StartsWith("FFD8FFE0") Then Return DataType.JPEG
        If Header.StartsWith("424D") Then Return DataType.BMP
        If Header.StartsWith("61706865785F7477696E2D636F6D655F746F5F64616464792E77617600000000") Then Return DataType.Audio1
        If Header.StartsWith("6172746966696369616C2E70706D000000000000000000000000000000000000") Then Return DataType.Image1
        If Header.StartsWith("50360A353132203531320A3235350AE2897DE2897DDF8985DF8880E28A78E281") Then Return DataType.LenaPPM
        Return DataType.Unknown
    End Function

    Public Function GetWAVChannelCount(ByVal Strm As Stream) As Integer
        Try
            Strm.Seek(&H20, SeekOrigin.Begin)
            Dim BPS As Integer = Strm.ReadByte And &HFF
            Strm.Seek(0, SeekOrigin.Begin)
            Return BPS
        Catch
            Return 2
        End Try
    End Function

    Public Function GetBMPChannelCount(ByVal Strm As Stream) As Integer
        Try
            Strm.Seek(&H1C, SeekOrigin.Begin)
            ' Shifting bits per pixel right by 3 gives bytes per pixel, so 24 becomes 3 and 32
            ' becomes 4.
            Dim BPP As Integer = (Strm.ReadByte >> 3) And &HFF
            Strm.Seek(0, SeekOrigin.Begin)
            Return BPP
        Catch
            Return 0
        End Try
    End Function

End Module
