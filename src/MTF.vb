''' <summary>
''' Applies move-to-front coding to bytes. MTF replaces each byte with its current position in a
''' 256-entry recency list and then moves that byte to the front. UnMTF replays the same list
''' updates to turn positions back into bytes. Both start from the identity list, so they must see
''' the same bytes in the same order.
''' </summary>
Module MTF

    Public Sub MTF(ByRef Data As Byte())
        Dim I, J, L As Integer
        Dim T As Byte
        Dim List(&HFF) As Byte
        Dim Prev, Next_ As Byte
        For I = 0 To &HFF
            List(I) = I
        Next
        L = Data.Length - 1
        J = 0
        For I = 0 To L
            J = 0
            Next_ = Data(I)
            ' Seeding Prev with the symbol makes the first write put it at the front, while the
            ' scan shifts each earlier entry back one slot. For input 1, 1, 0 the output is 1, 0,
            ' 1.
            Prev = Next_
            While J < &H100
                T = List(J)
                List(J) = Prev
                If Next_ = T Then
                    Exit While
                Else
                    J += 1
                    Prev = T
                End If
            End While
            Data(I) = J
        Next
    End Sub

    Public Sub MTF(ByRef Data As Byte(), ByVal Len As Integer)
        Dim I, J As Integer
        Dim T As Byte
        Dim List(&HFF) As Byte
        Dim Prev, Next_ As Byte
        For I = 0 To &HFF
            List(I) = I
        Next
        Len -= 1
        J = 0
        For I = 0 To Len
            J = 0
            Next_ = Data(I)
            Prev = Next_
            While J < &H100
                T = List(J)
                List(J) = Prev
                If Next_ = T Then
                    Exit While
                Else
                    J += 1
                    Prev = T
                End If
            End While
            Data(I) = J
        Next
    End Sub

    Public Sub UnMTF(ByRef Data As Byte())
        Dim I, J, L As Integer
        Dim Symbol As Byte
        Dim List(&HFF) As Byte
        For I = 0 To &HFF
            List(I) = I
        Next
        L = Data.Length - 1
        J = 0
        For I = 0 To L
            J = Data(I)
            Symbol = List(J)
            ' Shifts entries 0 to J-1 down one slot so the decoded symbol can go to the front,
            ' matching the encoder's list.
            While J > 0
                List(J) = List(J - 1)
                J -= 1
            End While
            List(0) = Symbol
            Data(I) = Symbol
        Next
    End Sub

    Public Sub UnMTF(ByRef Data As Byte(), ByVal Len As Integer)
        Dim I, J As Integer
        Dim Symbol As Byte
        Dim List(&HFF) As Byte
        For I = 0 To &HFF
            List(I) = I
        Next
        J = 0
        Len -= 1
        For I = 0 To Len
            J = Data(I)
            Symbol = List(J)
            While J > 0
                List(J) = List(J - 1)
                J -= 1
            End While
            List(0) = Symbol
            Data(I) = Symbol
        Next
    End Sub

End Module
