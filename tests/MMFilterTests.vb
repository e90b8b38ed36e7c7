Imports System.Reflection
Imports System.Text

Public Class MMFilterTests

    ' Divide is private: it is called through reflection, and each block is written as "Type Start Size".
    Private Shared Function Divide(ByVal Data As Byte()) As String
        Dim Blocks As Array = GetType(MMFilter).GetMethod("Divide", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {Data})
        Return String.Join(", ", Blocks.Cast(Of Object).Select(Function(B) B.Type.ToString() & " " & B.Start & " " & B.Size))
    End Function

    ' Five bytes, a RIFF chunk whose size field says 50 (&H32) after it, so 58 bytes in all, then three bytes.
    <Fact>
    Public Sub DividesAroundAWaveChunk()
        Dim Data As Byte() = New Byte(4) {}.Concat(Encoding.ASCII.GetBytes("RIFF")).Concat({&H32, 0, 0, 0}).
            Concat(Encoding.ASCII.GetBytes("WAVE")).Concat(New Byte(48) {}).ToArray()
        Assert.Equal("Normal 0 5, WaveAudio 5 58, Normal 63 3", Divide(Data))
    End Sub

    <Fact>
    Public Sub LeavesATagNearTheEndInTheNormalBlock()
        Dim Data As Byte() = Encoding.ASCII.GetBytes("xRIFF1234WAV")
        Assert.Equal("Normal 0 12", Divide(Data))
    End Sub

End Class
