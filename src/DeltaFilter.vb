'''	<summary>
'''	  Holds delta data filter procedures.
'''	</summary>
''' <remarks>
''' DeltaEnc and DeltaDec matrices generates in procedure InitDeltaFilter;
''' so the key to understanding the code in module is following:
''' The best model of prediction, which still exists so widely that it is used by
''' almost all compression algorithms and by lossless image compression in particular,
''' uses the preceding values for prediction. The best predictors can be provided by
''' the following function: Delta[i-d,...i-1,i+1,..i+d] where d defines the depth of
''' the neighborhood considered by this function, parameter i determines the location
''' of the current pixel, and Delta is some function that is monotone by each its
''' argument, that is increased when uu increases. In other words larger brightness of
''' neighbor pels is expected when brightness of known pels increases. The simplest
''' monotone and therefore appropriate function is subtraction, we can expect that
''' differences between adjacent pels (both in vertical and horizontal directions) are
''' nearly always small, therefore procedure DeltaEncode replace bytes with their
''' differences, and procedure DeltaDecode reconstructs the initial data. Of course,
''' differencing works if algorithm performs to a monochrome or RGB images, or to
''' audio data that are also functions of uu.
''' </remarks>
Module DeltaFilter
  Private DeltaInited As Boolean = False
  ''' <summary>
  ''' Both tables are indexed (current, previous). They stay all zero until InitDeltaFilter runs,
  ''' so call it before any encode or decode.
  ''' </summary>
  Private DeltaEnc(255, 255) As Byte
  Private DeltaDec(255, 255) As Byte

  '''	<summary>
  '''	  Applies delta-filter to data.
  '''	</summary>
  Public Sub DeltaEncode(ByRef Data() As Byte, _
                         ByVal Channels As Int32)
    Dim Last As Int32 = Data.Length - 1

    ' There is one previous byte per interleaved channel, starting at zero, so the first byte of
    ' each channel is stored unchanged. Channels must be at least 1.
    Dim PrevByte(Channels - 1) As Byte
    Dim CurChannel As Int32 = 0

    Dim LocalByte As Byte
    For Pos As Int32 = 0 To Last
      LocalByte = Data(Pos)
      ' Byte i is differenced against byte i - Channels, which is the same channel of the
      ' previous sample.
      Data(Pos) = DeltaEnc(LocalByte, PrevByte(CurChannel))
      PrevByte(CurChannel) = LocalByte

      CurChannel += 1
      If CurChannel >= Channels Then
        CurChannel = 0
      End If
    Next
  End Sub

  '''	<summary>
  '''	  Applies delta-filter to fixed part of data.
  '''	</summary>
  Public Sub DeltaEncode(ByRef Data() As Byte, _
                         ByVal Channels As Int32, _
                         ByVal Len As Int32)
    ' Only the first Len bytes are filtered, and the rest are left as they are. Len must not
    ' exceed Data.Length.
    Dim PrevByte(Channels - 1) As Byte
    Dim CurChannel As Int32 = 0

    Len -= 1
    Dim LocalByte As Byte
    For Pos As Int32 = 0 To Len
      LocalByte = Data(Pos)
      Data(Pos) = DeltaEnc(LocalByte, PrevByte(CurChannel))
      PrevByte(CurChannel) = LocalByte

      CurChannel += 1
      If CurChannel >= Channels Then
        CurChannel = 0
      End If
    Next
  End Sub

  '''	<summary>
  '''	  Restores initial data from former delta-filtered data.
  '''	</summary>
  Public Sub DeltaDecode(ByRef Data() As Byte, _
                         ByVal Channels As Int32)
    Dim Last As Int32 = Data.Length - 1

    Dim PrevByte(Channels - 1) As Byte
    Dim CurChannel As Int32 = 0

    For Pos As Int32 = 0 To Last
      Data(Pos) = DeltaDec(Data(Pos), PrevByte(CurChannel))
      ' The restored byte, not the stored difference, becomes the predecessor, matching what the
      ' encoder kept. Decoding therefore must use the same Channels and start at the same byte.
      PrevByte(CurChannel) = Data(Pos)

      CurChannel += 1
      If CurChannel >= Channels Then
        CurChannel = 0
      End If
    Next
  End Sub

  '''	<summary>
  '''	  Restores initial data from former delta-filtered fixed part of data.
  '''	</summary>
  Public Sub DeltaDecode(ByRef Data() As Byte, _
                         ByVal Channels As Int32, _
                         ByVal Len As Int32)
    Dim PrevByte(Channels - 1) As Byte
    Dim CurChannel As Int32 = 0

    Len -= 1
    For Pos As Int32 = 0 To Len
      Data(Pos) = DeltaDec(Data(Pos), PrevByte(CurChannel))
      PrevByte(CurChannel) = Data(Pos)

      CurChannel += 1
      If CurChannel >= Channels Then
        CurChannel = 0
      End If
    Next
  End Sub


  ''' <summary>
  ''' Generates matrices for delta filter. It is enough to generate them only once.
  ''' </summary>
  Public Sub InitDeltaFilter()
    If DeltaInited Then
      Return
    End If

    For CurByte As Int32 = 0 To 255
      For PrevByte As Int32 = 0 To 255
        ' This is the difference modulo 256. For example, current 10 after 250 gives 16.
        ' Decoding adds it back: 250 + 16 = 266, and 266 And 255 = 10.
        DeltaEnc(CurByte, PrevByte) = CByte((CurByte + 256 - PrevByte) And 255)
        DeltaDec(CurByte, PrevByte) = CByte((PrevByte + CurByte) And 255)
      Next
    Next
    DeltaInited = True
  End Sub

  Public Sub TestDeltaFilter()
    For CurByte As Int32 = 0 To 255
      For PrevByte As Int32 = 0 To 255
        ' This checks the round trip over all 65536 pairs. It throws unless InitDeltaFilter ran
        ' first.
        If DeltaDec(DeltaEnc(CurByte, PrevByte), PrevByte) <> CurByte Then
          Throw New ArgumentOutOfRangeException
        End If
      Next
    Next
  End Sub

End Module
