''' <summary>
''' DeltaEncode is checked to store each byte less the byte one channel width back, modulo 256, and
''' DeltaDecode to undo it, on the whole array or on its first Len bytes; the constructor runs
''' InitDeltaFilter before each test.
''' </summary>
Public Class DeltaFilterTests

    Public Sub New()
        DeltaFilter.InitDeltaFilter()
    End Sub

    <Fact>
    Public Sub DifferencesEachChannelAndRestores()
        DeltaFilter.TestDeltaFilter()
        Dim Data As Byte() = {10, 20, 250, 30, 4, 40}
        DeltaFilter.DeltaEncode(Data, 2)
        ' With two channels 4 follows 250, so 4 - 250 wraps to 10.
        Assert.Equal(New Byte() {10, 20, 240, 10, 10, 10}, Data)
        DeltaFilter.DeltaDecode(Data, 2)
        Assert.Equal(New Byte() {10, 20, 250, 30, 4, 40}, Data)
    End Sub

    <Fact>
    Public Sub FiltersOnlyTheFirstLenBytes()
        Dim Data As Byte() = {1, 2, 3, 7, 9, 11, 13}
        DeltaFilter.DeltaEncode(Data, 1, 5)
        Assert.Equal(New Byte() {1, 1, 1, 4, 2, 11, 13}, Data)
        DeltaFilter.DeltaDecode(Data, 1, 5)
        Assert.Equal(New Byte() {1, 2, 3, 7, 9, 11, 13}, Data)
    End Sub

End Class
