Imports System.IO

''' <summary>
''' Runs the file named on the command line through the filter that fits its type, BWT, MTF and
''' PrePred, then undoes every step in reverse order and tells whether the file came back.
''' </summary>
Module Program

    ''' <summary>
    ''' The Init calls run before any filter is used, and Args(0) is read twice: once whole into
    ''' Original, once as a stream for type detection.
    ''' </summary>
    Sub Main(ByVal Args As String())
        DeltaFilter.InitDeltaFilter()
        DeltaFilter.TestDeltaFilter()
        E8E9Filter.InitE8E9Filter()
        DivSufSort.InitDivSufSort()

        Dim Original As Byte() = File.ReadAllBytes(Args(0))
        Dim Type As TypeDetector.DataType
        Dim Channels As Integer = 0
        Using Strm As FileStream = File.OpenRead(Args(0))
            Type = TypeDetector.DetectDataType(Strm)
            ' Only WAV and BMP set Channels; a count of 0, as GetBMPChannelCount returns when its
            ' read fails, sends the file down the no-filter path below.
            If Type = TypeDetector.DataType.WAV Then Channels = TypeDetector.GetWAVChannelCount(Strm)
            If Type = TypeDetector.DataType.BMP Then Channels = TypeDetector.GetBMPChannelCount(Strm)
        End Using
        Console.WriteLine("Type: " & Type.ToString())
        If Channels > 0 Then Console.WriteLine("Channels: " & Channels)

        ' Data gets its own copy because every step below rewrites its array in place, so Original
        ' stays as the reference for the final check.
        Dim Data As Byte() = Original.Clone()
        Dim Filter As String = "none"
        If Channels > 0 Then
            Filter = "DeltaEncode"
            DeltaFilter.DeltaEncode(Data, Channels)
        ElseIf Type = TypeDetector.DataType.EXE Then
            Filter = "ExeEncode"
            E8E9Filter.ExeEncode(Data)
        ElseIf Type = TypeDetector.DataType.TXT Then
            Filter = "Reorder"
            Reorder.Reorder(Data)
        End If
        Console.WriteLine("Filter: " & Filter)
        ' The returned primary index is the only extra state UNBWT needs, so it has to be kept
        ' alongside Data.
        Dim Index As Integer = DivSufSort.BWT(Data)
        Console.WriteLine("BWT primary index: " & Index)
        MTF.MTF(Data)
        PrePred.PrePred_Encode(Data, 8)

        ' Decoding runs the encoding steps in exact reverse with the same order 8; Filter records
        ' which first stage ran, and "none" matches no Case.
        PrePred.PrePred_Decode(Data, 8)
        MTF.UnMTF(Data)
        DivSufSort.UNBWT(Data, Index)
        Select Case Filter
            Case "DeltaEncode" : DeltaFilter.DeltaDecode(Data, Channels)
            Case "ExeEncode" : E8E9Filter.ExeDecode(Data)
            Case "Reorder" : Reorder.UnReorder(Data)
        End Select
        Console.WriteLine(If(Data.SequenceEqual(Original), "restored", "NOT restored"))
    End Sub

End Module
