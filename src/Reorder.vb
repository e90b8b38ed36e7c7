''' <summary>
''' Applies a fixed byte substitution in place. Reorder replaces every byte with the Forward entry
''' at that byte's index, and UnReorder does the same with Backward. Both tables have 256 entries,
''' so every byte value is a valid index and no range check is needed. Data survives a Reorder
''' followed by an UnReorder only if Backward(Forward(x)) equals x for every byte value x, so the
''' two tables have to be edited together.
''' </summary>
Module Reorder

    ''' <summary>
    ''' Must hold exactly 256 entries, one per possible byte; a shorter table throws
    ''' IndexOutOfRangeException for the missing indexes.
    ''' </summary>
    Private Forward As Byte() =         {&H93, &H7A, &H50, &H22, &H7D, &HC7, &H1C, &H23, &HE2, &H3, &H1B, &HD6, &H12, &H5F, &H16, &H2D, &HD, &H29, &H79, &H5D, &HA9, &H15, &H2A, &HAC, &HC0, &HDA, &H27, &H1D, &HC2, &H21, &H20, &H10, &H1F, &H2B, &HC, &H5, &H26, &H25, &H11, &HE, &H6, &HF, &H1A, &H5E, &H24, &H2F, &H28, &H2C, &H30, &H31, &H32, &H33, &H34, &H35, &H36, &H37, &H38, &H39, &H3E, &H3D, &H0, &H2, &H1, &H3C, &H1E, &H40, &H4A, &H44, &H4B, &H4D, &H53, &H4F, &H4C, &H41, &H43, &H4E, &H56, &H55, &H47, &H48, &H46, &H45, &H42, &H54, &H57, &H52, &H5A, &H51, &HA7, &H59, &H58, &H5B, &HB, &H9, &H5C, &H3F, &H14, &H87, &H68, &H6B, &H64, &H7F, &H66, &H6F, &H71, &H7C, &H70, &H61, &H6D, &H62, &H6A, &H7B, &H67, &H6C, &H6E, &H60, &H65, &H77, &H75, &H72, &H76, &H7E, &H69, &H18, &H4, &H8, &H19, &H17, &H84, &H85, &H82, &H83, &H89, &H8B, &H8A, &H91, &H86, &H8E, &H88, &H8F, &H8C, &H8D, &HC4, &HCA, &H9D, &H3A, &H9B, &H9C, &HA4, &HA6, &H90, &H81, &H92, &HA1, &HA5, &H80, &H95, &HA2, &H9E, &HB5, &H9F, &HA3, &HA0, &H98, &H96, &HA8, &HB3, &HB4, &HAA, &HAB, &HB2, &HB0, &H97, &HAE, &HAD, &HAF, &H94, &HB6, &HB1, &H99, &H9A, &HB7, &HC3, &HB8, &HBD, &HBA, &HB9, &HBB, &HBC, &HC1, &HBE, &HBF, &H7, &H3B, &H2E, &HC9, &HC6, &HC5, &HCC, &HC8, &HFB, &HCB, &HCD, &HEE, &HD4, &H74, &HCE, &HCF, &HD3, &HD2, &HD1, &HD0, &H49, &HD5, &HF8, &HDB, &HD8, &HD9, &HDE, &HD7, &HDC, &HDD, &H63, &HE3, &HDF, &HE1, &HA, &HE0, &HEA, &HEF, &HED, &HE5, &HE6, &HE9, &HE4, &HEB, &HEC, &HE8, &HFA, &HE7, &HF0, &HF1, &HF2, &HF3, &HF4, &HF5, &HF6, &HF7, &H13, &HF9, &H73, &H78, &HFC, &HFD, &HFE, &HFF}
    Private Backward As Byte() =         {&H3C, &H3E, &H3D, &H9, &H7C, &H23, &H28, &HC0, &H7D, &H5D, &HE2, &H5C, &H22, &H10, &H27, &H29, &H1F, &H26, &HC, &HF8, &H60, &H15, &HE, &H7F, &H7B, &H7E, &H2A, &HA, &H6, &H1B, &H40, &H20, &H1E, &H1D, &H3, &H7, &H2C, &H25, &H24, &H1A, &H2E, &H11, &H16, &H21, &H2F, &HF, &HC2, &H2D, &H30, &H31, &H32, &H33, &H34, &H35, &H36, &H37, &H38, &H39, &H91, &HC1, &H3F, &H3B, &H3A, &H5F, &H41, &H49, &H52, &H4A, &H43, &H51, &H50, &H4E, &H4F, &HD4, &H42, &H44, &H48, &H45, &H4B, &H47, &H2, &H57, &H55, &H46, &H53, &H4D, &H4C, &H54, &H5A, &H59, &H56, &H5B, &H5E, &H13, &H2B, &HD, &H73, &H6B, &H6D, &HDE, &H64, &H74, &H66, &H70, &H62, &H7A, &H6E, &H63, &H71, &H6C, &H72, &H67, &H6A, &H68, &H77, &HFA, &HCD, &H76, &H78, &H75, &HFB, &H12, &H1, &H6F, &H69, &H4, &H79, &H65, &H9B, &H97, &H82, &H83, &H80, &H81, &H88, &H61, &H8A, &H84, &H86, &H85, &H8C, &H8D, &H89, &H8B, &H96, &H87, &H98, &H0, &HB0, &H9C, &HA4, &HAC, &HA3, &HB3, &HB4, &H92, &H93, &H90, &H9E, &HA0, &HA2, &H99, &H9D, &HA1, &H94, &H9A, &H95, &H58, &HA5, &H14, &HA8, &HA9, &H17, &HAE, &HAD, &HAF, &HAB, &HB2, &HAA, &HA6, &HA7, &H9F, &HB1, &HB5, &HB7, &HBA, &HB9, &HBB, &HBC, &HB8, &HBE, &HBF, &H18, &HBD, &H1C, &HB6, &H8E, &HC5, &HC4, &H5, &HC7, &HC3, &H8F, &HC9, &HC6, &HCA, &HCE, &HCF, &HD3, &HD2, &HD1, &HD0, &HCC, &HD5, &HB, &HDB, &HD8, &HD9, &H19, &HD7, &HDC, &HDD, &HDA, &HE0, &HE3, &HE1, &H8, &HDF, &HEA, &HE7, &HE8, &HEF, &HED, &HE9, &HE4, &HEB, &HEC, &HE6, &HCB, &HE5, &HF0, &HF1, &HF2, &HF3, &HF4, &HF5, &HF6, &HF7, &HD6, &HF9, &HEE, &HC8, &HFC, &HFD, &HFE, &HFF}

    Public Sub Reorder(ByRef Data As Byte())
        ' The upper bound is evaluated once; an empty array gives -1, so the loop body never runs.
        For I As Integer = 0 To Data.Length - 1
            Data(I) = Forward(Data(I))
        Next
    End Sub

    Public Sub Reorder(ByRef Data As Byte(), ByVal L As Integer)
        ' Only the first L bytes are substituted and the rest stay as they are. L = 0 does
        ' nothing, and an L above Data.Length throws IndexOutOfRangeException after the bytes
        ' within range have already been changed.
        L -= 1
        For I As Integer = 0 To L
            Data(I) = Forward(Data(I))
        Next
    End Sub

    Public Sub UnReorder(ByRef Data As Byte())
        For I As Integer = 0 To Data.Length - 1
            Data(I) = Backward(Data(I))
        Next
    End Sub

    Public Sub UnReorder(ByRef Data As Byte(), ByVal L As Integer)
        ' Must use the same L as the matching Reorder call, since only the bytes that the forward
        ' pass changed should be mapped back.
        L -= 1
        For I As Integer = 0 To L
            Data(I) = Backward(Data(I))
        Next
    End Sub

End Module
