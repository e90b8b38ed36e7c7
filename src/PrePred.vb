''' <summary>
''' Ranks each byte by how often it has followed the current context, keeping one RankModel per
''' context value. The encoder writes the byte's rank in that context's model, and the decoder looks
''' the byte up by rank. Both then call Update with the real byte and build the next context from
''' it, so their models stay identical. Context is the low Order bits of the preceding bytes, so
''' 2^Order models are allocated, each with two 256-byte tables and 256 counters.
''' </summary>
Module PrePred

    Private Const B1 As Byte = 1
    Private Const B2 As Byte = 2

    Public Sub PrePred_Encode(ByRef Data As Byte(), ByVal Order As Integer)
        Dim Context As Integer = 0
        Dim Mask As Integer = (1 << Order) - 1
        Dim Last As Integer = Data.Length - 1
        Dim Ranker(Mask) As RankModel
        Dim Symbol As Byte
        For I As Integer = 0 To Mask
            Ranker(I) = New RankModel
        Next
        For I As Integer = 0 To Last
            With Ranker(Context)
                Symbol = Data(I)
                Data(I) = .Ranks(Data(I))
                .Update(Symbol)
            End With
            ' With Order 12 the mask keeps the whole previous byte plus the low 4 bits of the byte
            ' before it; with Order 0 there is a single model.
            Context = ((Context << 8) Or Symbol) And Mask
        Next
        Erase Ranker
    End Sub

    Public Sub PrePred_Encode(ByRef Data As Byte(), ByVal Order As Integer, ByVal Len As Integer)
        Dim Context As Integer = 0
        Dim Mask As Integer = (1 << Order) - 1
        Dim Ranker(Mask) As RankModel
        Dim Symbol As Byte
        For I As Integer = 0 To Mask
            Ranker(I) = New RankModel
        Next
        Len -= 1
        For I As Integer = 0 To Len
            With Ranker(Context)
                Symbol = Data(I)
                Data(I) = .Ranks(Data(I))
                .Update(Symbol)
            End With
            Context = ((Context << 8) Or Symbol) And Mask
        Next
        Erase Ranker
    End Sub

    Public Sub PrePred_Decode(ByRef Data As Byte(), ByVal Order As Integer)
        Dim Context As Integer = 0
        Dim Mask As Integer = (1 << Order) - 1
        Dim Last As Integer = Data.Length - 1
        Dim Ranker(Mask) As RankModel
        Dim Symbol As Byte
        For I As Integer = 0 To Mask
            Ranker(I) = New RankModel
        Next
        For I As Integer = 0 To Last
            With Ranker(Context)
                Symbol = .Values(Data(I))
                Data(I) = Symbol
                .Update(Symbol)
            End With
            Context = ((Context << 8) Or Symbol) And Mask
        Next
        Erase Ranker
    End Sub

    Public Sub PrePred_Decode(ByRef Data As Byte(), ByVal Order As Integer, ByVal Len As Integer)
        Dim Context As Integer = 0
        Dim Mask As Integer = (1 << Order) - 1
        Dim Ranker(Mask) As RankModel
        Dim Symbol As Byte
        For I As Integer = 0 To Mask
            Ranker(I) = New RankModel
        Next
        Len -= 1
        For I As Integer = 0 To Len
            With Ranker(Context)
                Symbol = .Values(Data(I))
                Data(I) = Symbol
                .Update(Symbol)
            End With
            Context = ((Context << 8) Or Symbol) And Mask
        Next
        Erase Ranker
    End Sub

    Public Class RankModel

        ''' <summary>
        ''' Values maps rank to byte and Ranks maps byte to rank, and the two stay inverse. Counts
        ''' never rise from rank 0 toward rank 255, and a fresh model starts from identity, so the
        ''' first byte seen is coded as itself.
        ''' </summary>
        Public Values As Byte() = New Byte(&HFF) {}
        Public Ranks As Byte() = New Byte(&HFF) {}
        Private Counts As UInt32() = New UInt32(&HFF) {}
        Private TRnk, NRnk, NVal As Byte

        Public Sub Update(ByVal Value As Byte)
            Counts(Value) += 1
            TRnk = Ranks(Value)
            If TRnk = 0 Then Return
            NRnk = TRnk - 1
            NVal = Values(NRnk)
            ' Moves the byte up one rank at a time while its count strictly exceeds the count of
            ' the byte above it, so ties keep the earlier holder in front. NRnk is bumped to
            ' become the displaced byte's new rank, then dropped by two to point above the moved
            ' byte again.
            While Counts(Value) > Counts(NVal)
                Values(NRnk) = Value
                Values(TRnk) = NVal
                TRnk -= 1
                NRnk += 1
                Ranks(Value) = TRnk
                Ranks(NVal) = NRnk
                If TRnk = 0 Then Return
                NRnk -= 2
                NVal = Values(NRnk)
            End While
        End Sub

        Public Sub New()
            For I As Integer = 0 To &HFF
                Values(I) = I
                Ranks(I) = I
                Counts(I) = 0
            Next
        End Sub

    End Class

End Module
