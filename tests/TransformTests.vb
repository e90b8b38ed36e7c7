''' <summary>
''' MTF, PrePred and Reorder are each checked for exact encoded values and for a full round trip,
''' with and without a Len argument that leaves bytes past Len untouched. The last test runs every
''' step the example can take on a zero-length array.
''' </summary>
Public Class TransformTests

    <Fact>
    Public Sub MovesToFrontAndRestores()
        Dim Data As Byte() = {5, 5, 3, 9, 5}
        MTF.MTF(Data)
        ' The list starts as 0 to 255: 5 ranks 5 and then 0, 3 sits at 4 behind 5, 9 sits at 9,
        ' and the last 5 sits at 2 behind 9 and 3.
        Assert.Equal(New Byte() {5, 0, 4, 9, 2}, Data)
        MTF.UnMTF(Data)
        Assert.Equal(New Byte() {5, 5, 3, 9, 5}, Data)
        MTF.MTF(Data, 3)
        Assert.Equal(New Byte() {5, 0, 4, 9, 5}, Data)
        MTF.UnMTF(Data, 3)
        Assert.Equal(New Byte() {5, 5, 3, 9, 5}, Data)
    End Sub

    ' The context is the low Order bits of the preceding bytes: none, the previous byte, the previous two.
    <Theory>
    <InlineData(0, New Byte() {7, 0, 0, 4})>
    <InlineData(8, New Byte() {7, 7, 0, 4})>
    <InlineData(16, New Byte() {7, 7, 7, 4})>
    Public Sub RanksByContextAndRestores(ByVal Order As Integer, ByVal Expected As Byte())
        ' For Order 8 the second 7 is the first byte after a 7 and stays 7, the third gives 0 and
        ' the 3 gives 4, the same ranks MTF gives for 7 followed by 3.
        Dim Data As Byte() = {7, 7, 7, 3}
        PrePred.PrePred_Encode(Data, Order)
        Assert.Equal(Expected, Data)
        PrePred.PrePred_Decode(Data, Order)
        Assert.Equal(New Byte() {7, 7, 7, 3}, Data)
    End Sub

    <Fact>
    Public Sub RanksOnlyTheFirstLenBytes()
        Dim Data As Byte() = {7, 7, 7, 3, 3}
        PrePred.PrePred_Encode(Data, 0, 4)
        Assert.Equal(New Byte() {7, 0, 0, 4, 3}, Data)
        PrePred.PrePred_Decode(Data, 0, 4)
        Assert.Equal(New Byte() {7, 7, 7, 3, 3}, Data)
    End Sub

    <Fact>
    Public Sub ReordersEveryByteValueAndRestores()
        Dim Data(255) As Byte
        For I As Integer = 0 To 255
            Data(I) = I
        Next
        Reorder.Reorder(Data)
        Assert.Equal(&H93, Data(0))
        ' 256 distinct outputs from 256 distinct inputs show that no two byte values collide.
        Assert.Equal(256, Data.Distinct().Count())
        Reorder.UnReorder(Data)
        Assert.Equal(Enumerable.Range(0, 256).Select(Function(I) CByte(I)), Data)
        Reorder.Reorder(Data, 2)
        Assert.Equal(New Byte() {&H93, &H7A, 2}, Data.Take(3))
        Reorder.UnReorder(Data, 2)
        Assert.Equal(New Byte() {0, 1, 2}, Data.Take(3))
    End Sub

    ' The example runs every step on an empty file.
    <Fact>
    Public Sub LeavesAnEmptyArrayEmpty()
        DeltaFilter.InitDeltaFilter()
        E8E9Filter.InitE8E9Filter()
        DivSufSort.InitDivSufSort()
        ' Data(-1) declares a zero-length array, not Nothing.
        Dim Data(-1) As Byte
        DeltaFilter.DeltaEncode(Data, 2)
        DeltaFilter.DeltaDecode(Data, 2)
        E8E9Filter.ExeEncode(Data)
        E8E9Filter.ExeDecode(Data)
        Reorder.Reorder(Data)
        Reorder.UnReorder(Data)
        DivSufSort.UNBWT(Data, DivSufSort.BWT(Data))
        MTF.MTF(Data)
        MTF.UnMTF(Data)
        PrePred.PrePred_Encode(Data, 8)
        PrePred.PrePred_Decode(Data, 8)
        Assert.Empty(Data)
    End Sub

End Class
