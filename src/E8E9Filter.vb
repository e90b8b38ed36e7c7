''' <summary>
''' Rewrites, in a reversible way, the four bytes after each 0xE8 or 0xE9 byte. ExeEncode subtracts
''' the array position of that opcode byte, as a little-endian 32-bit number, and ExeDecode adds it
''' back. Both directions run the same state machine: Flag counts down the operand bytes still to
''' change, Address holds the opcode position, and Carry passes a borrow or carry to the next byte.
''' The per-byte arithmetic comes from lookup tables that InitE8E9Filter fills once, and they must
''' be filled before either direction runs. Opcode bytes are never changed and operand bytes are
''' never scanned for opcodes, so the encoder and decoder find the same positions.
''' </summary>
Module E8E9Filter

    Private Structure VC
        Public Value, Carry As Byte
        Public Sub Init(ByVal V As Byte, ByVal C As Byte)
            Value = V
            Carry = C
        End Sub
    End Structure

    Private E8E9Inited As Boolean = False
    ''' <summary>
    ''' The table is indexed by data byte, address byte and incoming borrow (0 to 2). Each entry
    ''' holds the result byte and the borrow for the next byte; a carry out of the fourth byte is
    ''' dropped, so the arithmetic wraps modulo 2^32.
    ''' </summary>
    Private E8E9Enc(&HFF, &HFF, 2) As VC
    Private E8E9Dec(&HFF, &HFF, 2) As VC

    Public Sub ExeEncode(ByRef Data As Byte())
        Dim Last As Integer = Data.Length - 1
        Dim Flag As Integer = -1
        Dim Address As Integer = 0
        Dim Carry As Integer = 0
        For I As Integer = 0 To Last
            If Flag >= 0 Then
                ' As Flag goes from 3 down to 0, the shift is 0, 8, 16 and then 24, so the first
                ' operand byte pairs with the lowest byte of Address.
                With E8E9Enc(Data(I), (Address >> ((3 - Flag) << 3)) And &HFF, Carry)
                    Data(I) = .Value
                    Carry = .Carry
                End With
                Flag -= 1
            Else
                Select Case Data(I)
                    Case &HE8, &HE9
                        Flag = 3
                        Address = I
                        Carry = 0
                End Select
            End If
        Next
    End Sub

    Public Sub ExeEncode(ByRef Data As Byte(), ByVal Len As Integer)
        Dim Flag As Integer = -1
        Dim Address As Integer = 0
        Dim Carry As Integer = 0
        Len -= 1
        For I As Integer = 0 To Len
            If Flag >= 0 Then
                With E8E9Enc(Data(I), (Address >> ((3 - Flag) << 3)) And &HFF, Carry)
                    Data(I) = .Value
                    Carry = .Carry
                End With
                Flag -= 1
            Else
                Select Case Data(I)
                    Case &HE8, &HE9
                        Flag = 3
                        Address = I
                        Carry = 0
                End Select
            End If
        Next
    End Sub

    Public Sub ExeDecode(ByRef Data As Byte())
        Dim Last As Integer = Data.Length - 1
        Dim Flag As Integer = -1
        Dim Address As Integer = 0
        Dim Carry As Integer
        For I As Integer = 0 To Last
            If Flag >= 0 Then
                With E8E9Dec(Data(I), (Address >> ((3 - Flag) << 3)) And &HFF, Carry)
                    Data(I) = .Value
                    Carry = .Carry
                End With
                Flag -= 1
            Else
                Select Case Data(I)
                    Case &HE8, &HE9
                        Flag = 3
                        Address = I
                        Carry = 0
                End Select
            End If
        Next
    End Sub

    Public Sub ExeDecode(ByRef Data As Byte(), ByVal Len As Integer)
        Dim Flag As Integer = -1
        Dim Address As Integer = 0
        Dim Carry As Integer
        Len -= 1
        For I As Integer = 0 To Len
            If Flag >= 0 Then
                With E8E9Dec(Data(I), (Address >> ((3 - Flag) << 3)) And &HFF, Carry)
                    Data(I) = .Value
                    Carry = .Carry
                End With
                Flag -= 1
            Else
                Select Case Data(I)
                    Case &HE8, &HE9
                        Flag = 3
                        Address = I
                        Carry = 0
                End Select
            End If
        Next
    End Sub

    Public Sub InitE8E9Filter()
        If E8E9Inited Then Exit Sub
        Dim Val As Integer
        For L As Integer = 0 To &HFF
            For M As Integer = 0 To &HFF
                For S As Integer = 0 To 2
                    ' Adding 0x200 keeps Val within 255 to 767 for L - M - S, so 2 - (Val >> 8) is
                    ' the borrow. For example, L = 0, M = 1, S = 0 gives Val = 0x1FF, which yields
                    ' byte 0xFF with borrow 1.
                    Val = L + &H200 - (M + S)
                    E8E9Enc(L, M, S).Init(Val And &HFF, 2 - (Val >> 8))
                    Val = L + M + S
                    ' Val tops out at 255 + 255 + 2 = 512, so the carry passed on is 0, 1 or 2.
                    E8E9Dec(L, M, S).Init(Val And &HFF, Val >> 8)
                Next
            Next
        Next
        E8E9Inited = True
    End Sub

End Module
