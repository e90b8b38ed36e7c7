Imports System.Collections.ObjectModel

'''	<summary>
'''	  Holds multimedia data filter procedures.
'''	</summary>
Module MMFilter

  Private Enum BlockTypes As Byte
    Normal = 0
    Bitmap = 1
    WaveAudio = 2
  End Enum

  Private Structure BlockDescriptor
    Public Type As BlockTypes
    Public Start As UInt64
    Public Size As UInt64

    Public Sub New(ByVal T As BlockTypes, _
                   ByVal S As UInt64, _
                   ByVal L As UInt64)
      Type = T
      Start = S
      Size = L
    End Sub
  End Structure

  '''	<summary>
  '''	  Divides data into normal and wave audio blocks.
  '''	</summary>
  Private Function Divide(ByVal Data() As Byte) As BlockDescriptor()
    Dim Blocks As New Collection(Of BlockDescriptor)
    Dim LastPos, NextStart As Int32
    Dim Window As UInt64 = 0UL

    LastPos = Data.Length - 1
    NextStart = 0
    ' Window keeps the last eight bytes read, newest in the low byte. The mask compares only the
    ' last four.
    For Pos As Int32 = 0 To LastPos
      Window = (Window << 8) Or Data(Pos)
      If (Window And &HFFFFFFFFUL) = &H52494646UL AndAlso Pos + 8 <= LastPos Then
        ' Eight more bytes are read. The low half then holds the second tag, and the high half
        ' holds the little-endian size field, which counts the chunk less its first eight bytes.
        For i As Int32 = 0 To 7
          Pos += 1
          Window = (Window << 8) Or Data(Pos)
        Next
        If (Window And &HFFFFFFFFUL) = &H57415645UL Then
          ' The first tag began 11 bytes before Pos. For example, Pos = 40 with NextStart = 0
          ' gives a 29-byte normal block, followed by the audio block at 29.
          If NextStart < Pos - 11 Then
            Blocks.Add(New BlockDescriptor(BlockTypes.Normal, CULng(NextStart), CULng(Pos - 11 - NextStart)))
          End If
          Blocks.Add(New BlockDescriptor(BlockTypes.WaveAudio, CULng(Pos - 11), BitConverter.ToUInt32(Data, Pos - 7) + 8UL))
          NextStart = Pos - 11 + CInt(BitConverter.ToUInt32(Data, Pos - 7) + 8UL)
        End If
      End If
    Next
    If NextStart <= LastPos Then
      Blocks.Add(New BlockDescriptor(BlockTypes.Normal, CULng(NextStart), CULng(LastPos + 1 - NextStart)))
    End If
    Return Blocks.ToArray()
  End Function

End Module
