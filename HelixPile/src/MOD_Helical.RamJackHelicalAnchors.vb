' Supplies helical-pile helpers: a display color chosen from a support's stress-check ratio, a
' default helical pile sized from the project extents and stages, and a fixed catalog of four
' single-helix anchors appended to an anchor array. Catalog values are entered once and converted
' in place only when the requested unit system is not 1. SetOnlyRamjack empties the array and then
' refills it from that catalog. Arrays and objects are passed ByRef, so these routines create or
' grow them and the caller need not allocate them first.
Imports MathNet.Numerics
Imports netDxf

Partial Module MOD_Helical

    ''' <summary>
    ''' Type picks which ratio family is read: 0 reads the StressCheck members, 1 the STR members
    ''' and 2 the GEO members. StressResultB picks the per-stage value at index MyN (0), the
    ''' support's maximum (1) or the global maximum (2). Any other Type or StressResultB value
    ''' leaves StressCheck at 0.
    ''' </summary>
    Public Function SupportStressColor(ByRef MySP As MOD_Supports.Support, ByRef MyN As Integer, ByRef Type As Integer, ByRef StressResultB As Integer) As System.Drawing.Color
        Dim MyColor As System.Drawing.Color
        Dim StressCheck As Double
        Try
            If Type = 0 Then
                If StressResultB = 0 Then
                    StressCheck = MySP.StressCheck(MyN)
                ElseIf StressResultB = 1 Then
                    StressCheck = MySP.StressCheckMax
                ElseIf StressResultB = 2 Then
                    StressCheck = MySP.StressCheckMaxGlobal
                End If
            ElseIf Type = 1 Then
                If StressResultB = 0 Then
                    StressCheck = MySP.StressCheckSTR(MyN)
                ElseIf StressResultB = 1 Then
                    StressCheck = MySP.StressCheckMaxSTR
                ElseIf StressResultB = 2 Then
                    StressCheck = MySP.StressCheckMaxSTRGlobal
                End If
            ElseIf Type = 2 Then
                If StressResultB = 0 Then
                    StressCheck = MySP.StressCheckGEO(MyN)
                ElseIf StressResultB = 1 Then
                    StressCheck = MySP.StressCheckMaxGEO
                ElseIf StressResultB = 2 Then
                    StressCheck = MySP.StressCheckMaxGEOGlobal
                End If
            End If
            ' If no branch matched, the color is computed for a ratio of 0.
            MyColor = interpolatedColor(StressCheck)
        Catch ex As Exception
        End Try
        ' If the lookup throws, for example when MyN is outside the per-stage array, the exception
        ' is swallowed and the unassigned default Color is returned.
        Return MyColor
    End Function

    ''' <summary>
    ''' S is replaced by a new pile, not modified. It is centred between the project's Left and
    ''' Right bounds, so Left 0 and Right 40 give X = 20. Its Z is the Y of the first surface point
    ''' of stage 0, so at least one stage with a surface point must exist.
    ''' </summary>
    Public Sub CreateDefaultHelicalPile(ByRef S As Helical_Pile, ByRef DS As DesignSection)
        S = New Helical_Pile
        S.X = (DS.ProjectInfo.Right + DS.ProjectInfo.Left) / 2.0
        S.Z = DS.Stages(0).SurfaceL(0).Y
        S.Type = 0
        S.Index = 0
        S.Angle = 90.0
        S.kUnbraced = 1.0
        ' Unit system 1 gives 15 free plus 10 fixed, a total of 25. Any other system gives 3 free
        ' plus 5 fixed, a total of 8.
        If DS.ProjectInfo.UnitSystem = 1 Then
            S.Lfree = 15
            S.Lfix = 10

        Else
            S.Lfix = 5
            S.Lfree = 3
        End If
        ' A single section spans the whole length, Lfree + Lfix.
        S.Li.Add(New Lsection(S.Lfree + S.Lfix, 0))
        ' This call receives the last stage index, and the loop below then marks every IsActive
        ' entry true.
        S.Redim_Support_Nstages(DS.Stages.Count - 1)
        For i = 0 To S.IsActive.GetUpperBound(0)
            S.IsActive(i) = True
        Next
    End Sub

    ''' <summary>
    ''' New anchors are appended after any existing entries. ConversionIndex marks the first new
    ''' slot, so only the new anchors are finalized and converted. With three existing entries
    ''' (upper bound 2), the new anchors fill slots 3 to 6.
    ''' </summary>
    Public Sub ImportRamJack_HelicalAnchors(ByRef H() As Helical_Anchor, ByVal MyU As Integer)
        Dim N As Integer = -1
        Dim ConversionIndex As Integer
        ' A Nothing array gives an upper bound of -1, so the first anchor lands at slot 0.
        If H Is Nothing Then N = -1 Else N = H.GetUpperBound(0)
        N += 1
        ConversionIndex = N

        ReDim Preserve H(N)
        H(N) = New Helical_Anchor
        H(N).Name = "Shaft 2-3/8 x 12 inch helix"
        H(N).MAN = "RAM JACK"
        H(N).WEB = "www.ramjack.com"
        H(N).TEL = "Not specified"
        H(N).Dp = 2.375
        H(N).Tp = 0.19
        H(N).A = 1.304
        H(N).Fy = 60.0
        H(N).Fu = 80.0
        H(N).I = 0.784
        H(N).Sxx = 0.66
        H(N).Zxx = 0.909
        H(N).r = 0.755
        H(N).J = 1.568
        H(N).Ty = 4.13
        H(N).Tplastic = 4.47
        H(N).Qshaft = 43.5
        ReDim H(N).MyPlates(0)
        H(N).MyPlates(0) = New Helical_Plate
        H(N).UseDifferentPlates = False
        H(N).MyPlates(0).Dh = 12
        H(N).MyPlates(0).Th = 0.375
        H(N).MyPlates(0).AhelixEffective = 0.755
        H(N).MyPlates(0).Qs = 87
        H(N).MyPlates(0).QsAll = 43.5
        ' With Dh = 12, S = 3 * 12 / 12 = 3.
        H(N).MyPlates(0).S = 3 * H(N).MyPlates(0).Dh / 12
        H(N).kT = 10
        H(N).TorqueRating = 4
        N += 1
        ReDim Preserve H(N)
        H(N) = New Helical_Anchor
        H(N).Name = "Shaft 2-7/8 x 12 inch helix"
        H(N).MAN = "RAM JACK"
        H(N).WEB = "www.ramjack.com"
        H(N).TEL = "Not specified"
        H(N).Dp = 2.875
        H(N).Tp = 0.217
        H(N).A = 1.812
        H(N).Fy = 60.0
        H(N).Fu = 80.0
        H(N).I = 1.611
        H(N).Sxx = 1.121
        H(N).Zxx = 1.536
        H(N).r = 0.923
        H(N).J = 3.222
        H(N).Ty = 7.8
        H(N).Tplastic = 8.5
        H(N).Qshaft = 43.5
        ReDim H(N).MyPlates(0)
        H(N).MyPlates(0) = New Helical_Plate
        H(N).UseDifferentPlates = False
        H(N).MyPlates(0).Dh = 12
        H(N).MyPlates(0).Th = 0.5
        H(N).MyPlates(0).AhelixEffective = 0.74
        H(N).MyPlates(0).Qs = 128
        H(N).MyPlates(0).QsAll = 64
        H(N).MyPlates(0).S = 3 * H(N).MyPlates(0).Dh / 12
        H(N).kT = 9
        H(N).TorqueRating = 4
        N += 1
        ReDim Preserve H(N)
        H(N) = New Helical_Anchor
        H(N).Name = "Shaft 3-1/2 x 12 inch helix"
        H(N).MAN = "RAM JACK"
        H(N).WEB = "www.ramjack.com"
        H(N).TEL = "Not specified"
        H(N).Dp = 3.5
        H(N).Tp = 0.254
        H(N).A = 2.59
        H(N).Fy = 60.0
        H(N).Fu = 80.0
        H(N).I = 3.432
        H(N).Sxx = 1.961
        H(N).Zxx = 2.682
        H(N).r = 1.151
        H(N).J = 6.865
        H(N).Ty = 12.1
        H(N).Tplastic = 13
        H(N).Qshaft = 43.5
        ReDim H(N).MyPlates(0)
        H(N).MyPlates(0) = New Helical_Plate
        H(N).UseDifferentPlates = False
        H(N).MyPlates(0).Dh = 12
        H(N).MyPlates(0).Th = 0.5
        H(N).MyPlates(0).AhelixEffective = 0.719
        H(N).MyPlates(0).Qs = 161
        H(N).MyPlates(0).QsAll = 80.5
        H(N).MyPlates(0).S = 3 * H(N).MyPlates(0).Dh / 12
        H(N).kT = 8
        H(N).TorqueRating = 12
        N += 1
        ReDim Preserve H(N)
        H(N) = New Helical_Anchor
        H(N).Name = "Shaft 4-1/2 x 12 inch helix"
        H(N).MAN = "RAM JACK"
        H(N).WEB = "www.ramjack.com"
        H(N).TEL = "Not specified"
        H(N).Dp = 4.5
        H(N).Tp = 0.438
        H(N).A = 5.589
        H(N).Fy = 60.0
        H(N).Fu = 80.0
        H(N).I = 11.66
        H(N).Sxx = 5.183
        H(N).Zxx = 7.255
        H(N).r = 1.445
        H(N).J = 23.32
        H(N).Ty = 23
        H(N).Tplastic = 25.2
        ReDim H(N).MyPlates(0)
        H(N).MyPlates(0) = New Helical_Plate
        H(N).UseDifferentPlates = False
        ' This value, like the Qshaft values set above, is overwritten in the loop below.
        H(N).Qshaft = 43.5
        H(N).MyPlates(0).Dh = 12
        H(N).MyPlates(0).Th = 0.5
        H(N).MyPlates(0).AhelixEffective = 0.675
        H(N).MyPlates(0).Qs = 189
        H(N).MyPlates(0).QsAll = 94.5
        H(N).MyPlates(0).S = 3 * H(N).MyPlates(0).Dh / 12
        H(N).kT = 8
        H(N).TorqueRating = 21
        For j = ConversionIndex To N
            ' The capacities are derived from area times strength. For the first anchor, QuT =
            ' 1.304 * 80 = 104.32 and Qshaft = 1.304 * 60 = 78.24, which replaces the 43.5 entered
            ' earlier.
            H(j).QuT = H(j).A * H(j).Fu
            H(j).Qshaft = H(j).A * H(j).Fy
            H(j).Nhelix = 1
            H(j).MyPlates(0).Pitch = 3.0
            H(j).InitialOffset = 0.5
            H(j).E = 29000
        Next

        ' Conversion must run after the loop so the derived values are converted too. It is
        ' limited to the new entries so earlier entries are not converted a second time.
        If MyU <> 1 Then
            Dim MyConversion As UnitConversion = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1))

            For jj = ConversionIndex To N
                H(jj).ModifyUnits(MyConversion, True)
            Next
        End If

    End Sub


    Public Sub SetOnlyRamjack(ByRef H() As Helical_Anchor)
        ' Any existing contents are discarded. The catalog is then rebuilt in the project's
        ' current unit system.
        Dim MyU As Integer = GeneralInfo().UnitSystem
        H = Nothing
        ImportRamJack_HelicalAnchors(H, MyU) 'Ramjack helical anchors

    End Sub

End Module
