Imports System.Text

Public Class DivSufSortTests

    Public Sub New()
        DivSufSort.InitDivSufSort()
    End Sub

    <Fact>
    Public Sub TransformsBanana()
        Dim Data As Byte() = Encoding.ASCII.GetBytes("banana")
        Dim Index As Integer = DivSufSort.BWT(Data)
        ' These output bytes and index 4 are exact values for this input, so any change in suffix
        ' ordering shows up here.
        Assert.Equal("annbaa", Encoding.ASCII.GetString(Data))
        Assert.Equal(4, Index)
        DivSufSort.UNBWT(Data, Index)
        Assert.Equal("banana", Encoding.ASCII.GetString(Data))
    End Sub

    <Fact>
    Public Sub RestoresWholeArrayAndFirstSizeBytes()
        Dim Original(4095) As Byte
        For I As Integer = 0 To Original.Length - 1
            ' Values stay within 0 to 250 and fit a Byte; for I = 10 the byte is (100 + 1) Mod 251
            ' = 101.
            Original(I) = (I * I + I \ 7) Mod 251
        Next
        Dim Data As Byte() = Original.Clone()
        DivSufSort.UNBWT(Data, DivSufSort.BWT(Data))
        Assert.Equal(Original, Data)
        ' Size 3000 limits the transform to the first 3000 bytes, and UNBWT must be given the same
        ' size along with the index.
        Dim Index As Integer = DivSufSort.BWT(Data, 3000)
        Assert.NotEqual(Original.Take(3000), Data.Take(3000))
        Assert.Equal(Original.Skip(3000), Data.Skip(3000))
        DivSufSort.UNBWT(Data, Index, 3000)
        Assert.Equal(Original, Data)
    End Sub

End Class
