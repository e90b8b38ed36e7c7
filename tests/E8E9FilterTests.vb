''' <summary>
''' ExeEncode is checked first against one planted call operand, then against 10000 seeded random
''' bytes with E8 or E9 every 11 bytes, and ExeDecode must restore the input each time. A Len
''' argument limits both calls to the first Len bytes and leaves the rest untouched.
''' </summary>
Public Class E8E9FilterTests

    Public Sub New()
        E8E9Filter.InitE8E9Filter()
    End Sub

    ' The operand of an E8 at &H10 is stored less &H10, little-endian, with the borrow carried on.
    <Theory>
    <InlineData(New Byte() {0, 0, 0, 0}, New Byte() {&HF0, &HFF, &HFF, &HFF})>
    <InlineData(New Byte() {&H20, 0, 0, 0}, New Byte() {&H10, 0, 0, 0})>
    Public Sub EncodesCallOperandRelativeToItsPosition(ByVal Operand As Byte(), ByVal Expected As Byte())
        Dim Original(&H17) As Byte
        ' Bytes 0 to &HF hold I * 3, at most 45, so none is E8 or E9 and only the planted opcode
        ' at &H10 can trigger the filter.
        For I As Integer = 0 To &HF
            Original(I) = I * 3
        Next
        Original(&H10) = &HE8
        Operand.CopyTo(Original, &H11)
        Original(&H15) = &H77
        Dim Data As Byte() = Original.Clone()
        E8E9Filter.ExeEncode(Data)
        Assert.Equal(Expected, Data.Skip(&H11).Take(4))
        ' Everything before and after the four operand bytes at &H11 to &H14 must come through
        ' unchanged.
        Assert.Equal(Original.Take(&H11), Data.Take(&H11))
        Assert.Equal(Original.Skip(&H15), Data.Skip(&H15))
        E8E9Filter.ExeDecode(Data)
        Assert.Equal(Original, Data)
    End Sub

    Private Shared Function Code() As Byte()
        ' A fixed seed makes each Code() call return the same bytes, so a fresh call serves as the
        ' unchanged original.
        Dim Rnd As New Random(8)
        Dim Data(9999) As Byte
        Rnd.NextBytes(Data)
        For I As Integer = 0 To Data.Length - 1 Step 11
            Data(I) = If(I Mod 2 = 0, &HE8, &HE9)
        Next
        Return Data
    End Function

    <Fact>
    Public Sub RestoresWholeArray()
        Dim Data As Byte() = Code()
        E8E9Filter.ExeEncode(Data)
        Assert.NotEqual(Code(), Data)
        E8E9Filter.ExeDecode(Data)
        Assert.Equal(Code(), Data)
    End Sub

    <Fact>
    Public Sub FiltersOnlyTheFirstLenBytes()
        Dim Data As Byte() = Code()
        E8E9Filter.ExeEncode(Data, 6000)
        Assert.NotEqual(Code().Take(6000), Data.Take(6000))
        Assert.Equal(Code().Skip(6000), Data.Skip(6000))
        E8E9Filter.ExeDecode(Data, 6000)
        Assert.Equal(Code(), Data)
    End Sub

End Class
