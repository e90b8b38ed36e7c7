' Runs the native Burrows–Wheeler transform routines divbwt and divunbwt through two delegate
' fields that InitDivSufSort points at either the 32-bit or the 64-bit DLL entry points.
' InitDivSufSort must therefore run before any BWT or UNBWT call, or the delegates are still
' Nothing. BWT and UNBWT pass the same array as input and output, so the array is transformed in
' place. A negative native result is raised as OutOfMemoryException. The index that BWT returns
' must be kept and passed to UNBWT to restore the data.
Imports System.Runtime.InteropServices

Module DivSufSort

    Private Delegate Function _divbwt(ByVal Input As Byte(), ByVal Output As Byte(), ByVal Temp As IntPtr, ByVal Count As Integer) As Integer
    Private Delegate Function _divunbwt(ByVal Input As Byte(), ByVal Output As Byte(), ByVal Temp As IntPtr, ByVal Count As Integer, ByVal Index As Integer) As Integer

    Private divbwt As _divbwt
    Private divunbwt As _divunbwt

    <DllImport("DivSufSort32.dll", EntryPoint:="divbwt", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Function divbwt32(ByVal Input As Byte(), ByVal Output As Byte(), ByVal Temp As IntPtr, ByVal Count As Integer) As Integer
    End Function

    <DllImport("DivSufSort32.dll", EntryPoint:="divunbwt", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Function divunbwt32(ByVal Input As Byte(), ByVal Output As Byte(), ByVal Temp As IntPtr, ByVal Count As Integer, ByVal Index As Integer) As Integer
    End Function

    <DllImport("DivSufSort64.dll", EntryPoint:="divbwt", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Function divbwt64(ByVal Input As Byte(), ByVal Output As Byte(), ByVal Temp As IntPtr, ByVal Count As Integer) As Integer
    End Function

    <DllImport("DivSufSort64.dll", EntryPoint:="divunbwt", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Function divunbwt64(ByVal Input As Byte(), ByVal Output As Byte(), ByVal Temp As IntPtr, ByVal Count As Integer, ByVal Index As Integer) As Integer
    End Function

    Public Function BWT(ByRef Data As Byte()) As Integer
        Dim Index As Integer = divbwt(Data, Data, IntPtr.Zero, Data.Length)
        If Index < 0 Then Throw New OutOfMemoryException()
        Return Index
    End Function

    Public Function BWT(ByRef Data As Byte(), ByVal Size As Integer) As Integer
        ' Size must not exceed Data.Length, since the native side reads and writes Size bytes of
        ' the array; the overload taking only Data uses the full length.
        Dim Index As Integer = divbwt(Data, Data, IntPtr.Zero, Size)
        If Index < 0 Then Throw New OutOfMemoryException()
        Return Index
    End Function

    Public Sub UNBWT(ByRef Data As Byte(), ByVal Index As Integer)
        ' Index and the length must be the ones used and returned by the matching BWT call, or the
        ' native routine rebuilds different bytes.
        If divunbwt(Data, Data, IntPtr.Zero, Data.Length, Index) < 0 Then Throw New OutOfMemoryException()
    End Sub

    Public Sub UNBWT(ByRef Data As Byte(), ByVal Index As Integer, ByVal Size As Integer)
        If divunbwt(Data, Data, IntPtr.Zero, Size, Index) < 0 Then Throw New OutOfMemoryException()
    End Sub

    Public Sub InitDivSufSort()
        ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one, so the DLL chosen matches
        ' the process; DllImport loads each library only when one of its functions is first
        ' called.
        If IntPtr.Size = 4 Then
            divbwt = AddressOf divbwt32
            divunbwt = AddressOf divunbwt32
        Else
            divbwt = AddressOf divbwt64
            divunbwt = AddressOf divunbwt64
        End If
    End Sub

End Module
