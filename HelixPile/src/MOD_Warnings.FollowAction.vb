' Applies the remedy attached to a warning to the project data the warning points at, and can
' optionally open an editing dialog for the affected item. FollowAction picks a branch from the
' warning's BaseID. It then uses the warning's DSindex, WLindex, Index and StageNo fields to find
' the target in the design sections, the soil list or the tieback array. It writes the warning's
' ValueRec, or a fixed setting, into that target and, for most branches, marks the warning
' resolved. The arrays are changed in place, so the caller sees the edits once the call returns,
' and LaunchFormB decides only whether a dialog is built. Copy transfers a warning's fields into
' another existing warning.
Partial Module MOD_Warnings

    Partial Public Class Warning
        ' Είναι απόλυτος αριθμός 

        ''' <summary>
        ''' Follows warning action (by launching a form, or fix related parameters from within the code
        ''' </summary>
        Function FollowAction(ByRef W As MOD_Warnings.Warning, ByVal DS() As DesignSection, ByRef SL As List(Of MODsoils.Soil), ByRef STR() As Strut, ByRef SLB() As ConcreteSection, ByRef TB() As Tieback,
                         ByRef LaunchFormB As Boolean, ByRef tempBwallEdited As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            ' FollowAction works on the W argument, not on the instance it is called on, and no
            ' return value is assigned on any path, so callers get False. WLpos is an index that
            ' is safe to use even when the warning names no wall, while WLsel keeps the original
            ' choice. For example, WLindex -1 gives WLpos 0 and WLsel -1, and WLindex 2 gives 2
            ' for both.
            Dim WLpos As Integer = 0
            Dim WLsel As Integer = -1
            ' Math.Max clamps a negative wall index to 0, so Staging(WLpos) below always addresses
            ' an existing first entry when no wall was named.
            WLpos = Math.Max(W.WLindex, 0)
            ' WLsel stays -1 unless a real wall index was given. The staging cases test WLsel < 0
            ' to decide whether the new value must also be spread across every wall.
            If W.WLindex >= 0 Then
                WLsel = W.WLindex
            End If
            ' A BaseID with no Case here (15, 16, 20 to 25, 52, 59, 61, 68, 85 to 87, 93 to 97,
            ' above 99) changes nothing. Cases 0 to 14, 67, 88 to 92, 98 and 99 also leave
            ' W.IsResolved as it was. Every other Case sets it, whether or not LaunchFormB is set.
            ' Cases 0 to 3, 11 to 14, 17, 18, 70 and 71 have no form to open: their form variable
            ' stays Nothing, so ?. skips it.
            Select Case W.BaseID
                Case 0               '   1-1
                    If LaunchFormB Then
                        Dim Frm40_1 As Object
                        Frm40_1?.Dispose()
                    End If
                Case 1
                    If LaunchFormB Then
                        Dim Frm40_2 As Object
                        Frm40_2?.Dispose()
                    End If
                Case 2
                    If LaunchFormB Then
                        Dim Frm40_3 As Object
                        Frm40_3?.Dispose()
                    End If
                Case 3
                    If LaunchFormB Then
                        Dim Frm40_4 As Object
                        Frm40_4?.Dispose()
                    End If
                ' Cases 4 and 5 have empty LaunchFormB blocks, so they neither edit data nor open
                ' anything, whatever the caller asks.
                Case 4
                    If LaunchFormB Then
                    End If
                Case 5
                    If LaunchFormB Then
                    End If
                ' Cases 6 to 10 build an FRM_ModSupport for the warning's Index, StageNo and
                ' DSindex, passing on the caller's tempBwallEdited, then dispose it without
                ' calling ShowDialog. No project value is written here.
                Case 6
                    If LaunchFormB Then
                        Dim Frm016_1 = New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited)
                        Frm016_1.Dispose()
                    End If
                Case 7
                    If LaunchFormB Then
                        Dim Frm016_2 = New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited)
                        Frm016_2.Dispose()
                    End If
                Case 8
                    If LaunchFormB Then
                        Dim Frm016_3 = New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited)
                        Frm016_3.Dispose()
                    End If
                Case 9
                    If LaunchFormB Then
                        Dim Frm016_4 = New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited)
                        Frm016_4.Dispose()
                    End If
                Case 10
                    If LaunchFormB Then
                        Dim Frm016_4c = New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited)
                        Frm016_4c.Dispose()
                    End If
                Case 11              '1-12
                    If LaunchFormB Then
                        Dim Frm155_1 As Object
                        Frm155_1?.Dispose()
                    End If
                Case 12              '1-13
                    If LaunchFormB Then
                        Dim Frm0155_2 As Object
                        Frm0155_2?.Dispose()
                    End If
                Case 13              '1-14
                    If LaunchFormB Then
                        Dim Frm0155_4a As Object
                        Frm0155_4a?.Dispose()
                    End If
                Case 14              '1-15
                    If LaunchFormB Then
                        Dim Frm0155_4b As Object
                        Frm0155_4b?.Dispose()
                    End If
                Case 17              '     2-18
                    ' The wall is taken from W.WLindex as is, not from the clamped WLpos, so this
                    ' case expects a wall index of 0 or more. ValueRec is stored before any dialog
                    ' is considered.
                    DS(W.DSindex).MyWall(W.WLindex).DFRP = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm084_2a As Object
                        Frm084_2a?.ShowDialog()
                        Frm084_2a?.Dispose()
                    End If
                    W.IsResolved = True
                Case 18
                    ' This is the same pattern as Case 17 but for the DFR field of the same wall.
                    ' The value is written whether or not LaunchFormB is set.
                    DS(W.DSindex).MyWall(W.WLindex).DFR = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm084_3a As Object
                        Frm084_3a?.ShowDialog()
                        Frm084_3a?.Dispose()
                    End If
                    W.IsResolved = True
                Case 19 's                '2-33
                    ' The soil cases address SL by W.Index, not by DSindex. They store ValueRec
                    ' first, then open SoilData modally for that section and soil when LaunchFormB
                    ' is set, and dispose it after it closes.
                    SL(W.Index).KpP = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm046_1 = New SoilData(W.DSindex, W.Index, True)
                        Frm046_1.ShowDialog()
                        Frm046_1.Dispose()
                    End If
                    W.IsResolved = True
                Case 26              '2-108
                    ' Cases 26, 27 and 29 all overwrite the same FR property with ValueRec. They
                    ' differ only in the local name of the dialog they open.
                    SL(W.Index).FR = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm045_3a = New SoilData(W.DSindex, W.Index, True)
                        Frm045_3a.ShowDialog()
                        Frm045_3a.Dispose()
                    End If
                    W.IsResolved = True
                Case 27              '      2-119
                    SL(W.Index).FR = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm047_5a = New SoilData(W.DSindex, W.Index, True)
                        Frm047_5a.ShowDialog()
                        Frm047_5a.Dispose()
                    End If
                    W.IsResolved = True
                Case 28
                    ' Case 28 changes no soil property at all. It only offers the dialog and then
                    ' marks the warning resolved.
                    If LaunchFormB Then
                        Dim Frm048_4 = New SoilData(W.DSindex, W.Index, True)
                        Frm048_4.ShowDialog()
                        Frm048_4.Dispose()
                    End If
                    W.IsResolved = True
                Case 29
                    SL(W.Index).FR = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm049_4 = New SoilData(W.DSindex, W.Index, True)
                        Frm049_4.ShowDialog()
                        Frm049_4.Dispose()
                    End If
                    W.IsResolved = True
                Case 30
                    ' Case 30 ignores ValueRec and copies the soil's own FRcv into FRpeak. After
                    ' it runs, both properties hold the same number, e.g. an FRcv of 30 makes
                    ' FRpeak 30.
                    SL(W.Index).FRpeak = SL(W.Index).FRcv
                    If LaunchFormB Then
                        Dim Frm055_1 = New SoilData(W.DSindex, W.Index, True)
                        Frm055_1.ShowDialog()
                        Frm055_1.Dispose()
                    End If
                    W.IsResolved = True
                Case 31
                    ' Cases 31 and 32 both write ValueRec into c, and Cases 33 and 34 both write
                    ' it into Su, each on soil W.Index.
                    SL(W.Index).c = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm058_3 = New SoilData(W.DSindex, W.Index, True)
                        Frm058_3.ShowDialog()
                        Frm058_3.Dispose()
                    End If
                    W.IsResolved = True

                Case 32
                    SL(W.Index).c = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm060_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm060_2.ShowDialog()
                        Frm060_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 33
                    SL(W.Index).Su = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm064_3 = New SoilData(W.DSindex, W.Index, True)
                        Frm064_3.ShowDialog()
                        Frm064_3.Dispose()
                    End If
                    W.IsResolved = True
                Case 34
                    SL(W.Index).Su = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm067_4 = New SoilData(W.DSindex, W.Index, True)
                        Frm067_4.ShowDialog()
                        Frm067_4.Dispose()
                    End If
                    W.IsResolved = True
                Case 35
                    ' From here to Case 50, the cases alternate between gt and gd on soil W.Index.
                    ' Each stores ValueRec unchanged and then optionally shows SoilData.
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm062_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm062_2.ShowDialog()
                        Frm062_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 36
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm062_1 = New SoilData(W.DSindex, W.Index, True)
                        Frm062_1.ShowDialog()
                        Frm062_1.Dispose()
                    End If
                    W.IsResolved = True
                Case 37
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm062_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm062_2.ShowDialog()
                        Frm062_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 38
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm063_1 = New SoilData(W.DSindex, W.Index, True)
                        Frm063_1.ShowDialog()
                        Frm063_1.Dispose()
                    End If
                    W.IsResolved = True
                Case 39
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm063_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm063_2.ShowDialog()
                        Frm063_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 40
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm063_3 = New SoilData(W.DSindex, W.Index, True)
                        Frm063_3.ShowDialog()
                        Frm063_3.Dispose()
                    End If
                    W.IsResolved = True
                Case 41
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm063_4 = New SoilData(W.DSindex, W.Index, True)
                        Frm063_4.ShowDialog()
                        Frm063_4.Dispose()
                    End If
                    W.IsResolved = True
                Case 42                       '2-146
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm066_3 = New SoilData(W.DSindex, W.Index, True)
                        Frm066_3.ShowDialog()
                        Frm066_3.Dispose()
                    End If
                    W.IsResolved = True
                Case 43
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm066_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm066_2.ShowDialog()
                        Frm066_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 44
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm066_1 = New SoilData(W.DSindex, W.Index, True)
                        Frm066_1.ShowDialog()
                        Frm066_1.Dispose()
                    End If
                    W.IsResolved = True
                Case 45
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm065_3 = New SoilData(W.DSindex, W.Index, True)
                        Frm065_3.ShowDialog()
                        Frm065_3.Dispose()
                    End If
                    W.IsResolved = True
                Case 46                         '2-161
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm065_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm065_2.ShowDialog()
                        Frm065_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 47
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm065_1 = New SoilData(W.DSindex, W.Index, True)
                        Frm065_1.ShowDialog()
                        Frm065_1.Dispose()
                    End If
                    W.IsResolved = True
                Case 48                       '2-164
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm068_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm068_2.ShowDialog()
                        Frm068_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 49
                    SL(W.Index).gt = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm068_1 = New SoilData(W.DSindex, W.Index, True)
                        Frm068_1.ShowDialog()
                        Frm068_1.Dispose()
                    End If
                    W.IsResolved = True
                Case 50
                    SL(W.Index).gd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm069_4 = New SoilData(W.DSindex, W.Index, True)
                        Frm069_4.ShowDialog()
                        Frm069_4.Dispose()
                    End If
                    W.IsResolved = True
                Case 51
                    ' MinSh on soil W.Index receives ValueRec, after which the same optional
                    ' SoilData dialog follows.
                    SL(W.Index).MinSh = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm070_2 = New SoilData(W.DSindex, W.Index, True)
                        Frm070_2.ShowDialog()
                        Frm070_2.Dispose()
                    End If
                    W.IsResolved = True
                Case 53
                    ' The staging pattern first writes to Staging(WLpos) for stage W.StageNo. When
                    ' no wall was named, the loop then covers walls 0 through GetNumberOfWalls
                    ' inclusive, rewriting wall 0 as well. For example, with WLindex -1 and
                    ' GetNumberOfWalls 1, Staging(0) and Staging(1) both get ValueRec. The
                    ' inclusive bound means Staging must hold GetNumberOfWalls + 1 entries.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                        Next
                    End If
                    ' The LaunchFormB block is empty, so for this and the other staging cases the
                    ' edit is the only effect and no dialog appears.
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 54
                    ' Cases 53, 54, 57 and 58 all set the same Drive_Ka_Mult field, using the
                    ' single-wall-or-all-walls rule from Case 53.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 55
                    ' Cases 55 and 56 use the same spreading rule but target Drive_Ka_Htri and
                    ' Drive_Ka_HtriBot respectively.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Drive_Ka_Htri = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Drive_Ka_Htri = W.ValueRec
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 56
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Drive_Ka_HtriBot = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Drive_Ka_HtriBot = W.ValueRec
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 57
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 58
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Drive_Ka_Mult = W.ValueRec
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 60          'sto drive
                    ' This case writes the fixed value 3 rather than ValueRec. The warning's
                    ' recommended value therefore has no effect here.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Drive_PressureMethod = 3
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Drive_PressureMethod = 3
                        Next
                    End If

                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 62
                    ' The below-grade pressure choice is forced to Ignore for the chosen wall, or
                    ' for all walls. There is no LaunchFormB check at all in this case.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).DriveType_PressuresBelowGrade = Soil.enumPressureBelowDexcavation.Ignore
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).DriveType_PressuresBelowGrade = Soil.enumPressureBelowDexcavation.Ignore
                        Next
                    End If
                    W.IsResolved = True

                Case 63         '  25100
                    ' Resist_Ko_M takes ValueRec for stage W.StageNo, for one wall or for every
                    ' wall as WLsel dictates.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Resist_Ko_M = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Resist_Ko_M = W.ValueRec
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 64         '     2-222
                    ' Resist_KpDIV follows the same rule, with WLsel < 0 spreading the value to
                    ' walls 0 through GetNumberOfWalls.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Resist_KpDIV = W.ValueRec
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Resist_KpDIV = W.ValueRec
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True
                Case 65
                    ' Case 65 ignores WLindex. It always sets the water mode to 3 for wall 0 and
                    ' then for walls 1 through GetNumberOfWalls at stage W.StageNo. With zero
                    ' extra walls, only the entry for wall 0 changes.
                    DS(W.DSindex).Water(0, W.StageNo).Mode = 3
                    If DS(W.DSindex).GetNumberOfWalls > 0 Then
                        For J = 1 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Water(J, W.StageNo).Mode = 3
                        Next
                    End If
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True


                Case 66         '     2-165
                    ' Clough_Factors is switched on for the stage, spread to all walls when none
                    ' was named, and the warning is resolved without any dialog.
                    DS(W.DSindex).Staging(WLpos).S(W.StageNo).Clough_Factors = True
                    If WLsel < 0 Then
                        For J = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(J).S(W.StageNo).Clough_Factors = True
                        Next
                    End If
                    W.IsResolved = True
                Case 67         '     2-166
                    ' Case 67 sets a flag on the whole design section. It neither looks at a wall
                    ' or stage nor touches IsResolved.
                    DS(W.DSindex).UseSlopeFSforClough = True
                Case 69
                    ' Nd on the wall W.WLindex takes ValueRec, read as is without clamping, so a
                    ' wall index of 0 or more is expected.
                    DS(W.DSindex).MyWall(W.WLindex).Nd = W.ValueRec
                    If LaunchFormB Then
                    End If
                    W.IsResolved = True

                Case 70
                    DS(W.DSindex).MyWall(W.WLindex).Nd = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm138_1a As Object
                        Frm138_1a?.Dispose()
                    End If
                    W.IsResolved = True
                Case 71            ' 155-2_145
                    ' Case 71 clamps the wall index before use. It sets Nd and then derives the
                    ' section's PARATIE_Mesh as the wall's L divided by the new Nd, rounded to
                    ' three decimals. For example, L 12 and Nd 7 give 1.714.
                    DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd = W.ValueRec
                    Dim Dl As Double = Math.Round(DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).L / DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd, 3)
                    DS(W.DSindex).PARATIE_Mesh = Dl
                    If LaunchFormB Then
                        Dim Frm145a As Object
                        Frm145a?.Dispose()
                    End If
                    W.IsResolved = True
                Case 72          ' 84-1
                    ' Nd is written through Staging(0).MyWall, and through Staging(1).MyWall when
                    ' UseRightWall is set. The mesh on the following line is read from MyWall at
                    ' the clamped wall index, which is a separate access path from these two
                    ' writes.
                    DS(W.DSindex).Staging(0).MyWall.Nd = W.ValueRec
                    If DS(W.DSindex).UseRightWall Then DS(W.DSindex).Staging(1).MyWall.Nd = W.ValueRec
                    ' The mesh is L / Nd rounded to three decimals, in the same way as Case 71.
                    ' For example, L 10 and Nd 4 give 2.5.
                    Dim Dl As Double = Math.Round(DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).L / DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd, 3)
                    DS(W.DSindex).PARATIE_Mesh = Dl
                    W.IsResolved = True
                Case 73
                    ' Case 73 repeats Case 72 step for step, including the right-wall condition
                    ' and the mesh recalculation.
                    DS(W.DSindex).Staging(0).MyWall.Nd = W.ValueRec
                    If DS(W.DSindex).UseRightWall Then DS(W.DSindex).Staging(1).MyWall.Nd = W.ValueRec
                    Dim Dl As Double = Math.Round(DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).L / DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd, 3)
                    DS(W.DSindex).PARATIE_Mesh = Dl
                    W.IsResolved = True
                Case 74    ' û  9609  
                    ' KpCV on soil W.Index receives ValueRec. The warning is then resolved whether
                    ' or not the dialog branch runs.
                    SL(W.Index).KpCV = W.ValueRec
                    If LaunchFormB Then
                        Dim NewSoilX2 As New SoilData(W.DSindex, W.Index, True)
                    End If
                    W.IsResolved = True
                Case 75    ' û  9610 
                    ' Cases 75, 76 and 77 store ValueRec into KpP, KaCV and KaP respectively and
                    ' show SoilData modally when asked.
                    SL(W.Index).KpP = W.ValueRec
                    If LaunchFormB Then
                        Dim NewSoil = New SoilData(W.DSindex, W.Index, True)
                        NewSoil.ShowDialog()
                    End If
                    W.IsResolved = True
                Case 76   ' û  9612 
                    SL(W.Index).KaCV = W.ValueRec
                    If LaunchFormB Then
                        Dim NewSoil = New SoilData(W.DSindex, W.Index, True)
                        NewSoil.ShowDialog()
                    End If
                    W.IsResolved = True
                Case 77   ' û  9613 
                    SL(W.Index).KaP = W.ValueRec
                    If LaunchFormB Then
                        Dim NewSoil = New SoilData(W.DSindex, W.Index, True)
                        NewSoil.ShowDialog()
                    End If
                    W.IsResolved = True
                Case 78   ' û  9675 
                    ' The tieback cases index TB by W.Index and work in pairs: 78 and 79 set Dfix,
                    ' 80 and 81 set FSgeo, 82 and 83 set AllSTR. Each pair writes ValueRec to the
                    ' same field.
                    TB(W.Index).Dfix = W.ValueRec
                    If LaunchFormB Then
                        ' FRM_Tiebacks is built with a leading 0 plus the section and tieback
                        ' indexes, then disposed without ShowDialog.
                        Dim Ten = New FRM_Tiebacks(0, W.DSindex, W.Index)
                        Ten.Dispose()
                    End If
                    W.IsResolved = True
                Case 79   ' û  9676
                    TB(W.Index).Dfix = W.ValueRec
                    If LaunchFormB Then
                        Dim Ten = New FRM_Tiebacks(0, W.DSindex, W.Index)
                        Ten.Dispose()
                    End If
                    W.IsResolved = True
                Case 80   ' û  9677
                    TB(W.Index).FSgeo = W.ValueRec
                    If LaunchFormB Then
                        Dim Ten = New FRM_Tiebacks(0, W.DSindex, W.Index)
                        Ten.Dispose()
                    End If
                    W.IsResolved = True
                Case 81   ' û  9678
                    TB(W.Index).FSgeo = W.ValueRec
                    If LaunchFormB Then
                        Dim Ten = New FRM_Tiebacks(0, W.DSindex, W.Index)
                        Ten.Dispose()
                    End If
                    W.IsResolved = True
                Case 82   ' û  9679
                    TB(W.Index).AllSTR = W.ValueRec
                    If LaunchFormB Then
                        Dim Ten = New FRM_Tiebacks(0, W.DSindex, W.Index)
                        Ten.Dispose()
                    End If
                    W.IsResolved = True
                Case 83   ' û  9680 
                    TB(W.Index).AllSTR = W.ValueRec
                    If LaunchFormB Then
                        Dim Ten = New FRM_Tiebacks(0, W.DSindex, W.Index)
                        Ten.Dispose()
                    End If
                    W.IsResolved = True
                Case 84   ' û  9889
                    ' Case 84 writes the free length of support W.Index in section W.DSindex. It
                    ' then builds and disposes an FRM_ModSupport in the same way as Cases 6 to 10.
                    DS(W.DSindex).Supports(W.Index).Lfree = W.ValueRec
                    If LaunchFormB Then
                        Dim Frm016_4e = New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited)
                        Frm016_4e.Dispose()
                    End If
                    W.IsResolved = True
                ' The range covers BaseIDs 88, 89, 90, 91 and 92 alike. With LaunchFormB set, they
                ' only read the wall property for element W.Index at stage W.StageNo into a local,
                ' so no data changes and IsResolved stays as it was.
                Case 88 To 92 ' û  9336
                    If LaunchFormB Then
                        Dim W2 = DS(W.DSindex).WallElements(W.Index).WallProperty(W.StageNo)
                    End If

                Case 98  ' û  10087

                    ' Case 98 ignores StageNo and WLindex and sets UseWallAxial on every stage of
                    ' every wall, with both bounds inclusive. For example, GetNumberOfStages 2 and
                    ' GetNumberOfWalls 1 update 3 × 2 = 6 entries.
                    For J = 0 To DS(W.DSindex).GetNumberOfStages
                        For JW = 0 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Staging(JW).S(J).UseWallAxial = True
                        Next
                    Next
                Case 99 ' û  10088
                    For J = 0 To DS(W.DSindex).GetNumberOfStages
                        For JW = 0 To DS(W.DSindex).GetNumberOfWalls
                            ' Case 99 uses the same full sweep as Case 98. For every stage and
                            ' wall, it sets the beam analysis type and then a negative moment
                            ' percentage of 20, and it leaves IsResolved unchanged.
                            DS(W.DSindex).Staging(JW).S(J).WallBeamAnalysisType = Soil.Enum_WallBeamAnalysisType.Semi_Cont_Bazant_Percent_X_M_Moments
                            DS(W.DSindex).Staging(JW).S(J).WallBeam_NegativeMomentPercent = 20
                        Next
                    Next
            End Select
        End Function
        ''' <summary>
        ''' Copy assigns these 22 fields from W1 into W2 one by one, leaving W1 unchanged. Because
        ''' Warning is a class, W2 must already refer to an instance: it is filled in, not replaced.
        ''' IsResolved is copied too, so a resolved warning yields a resolved copy. Passing the same
        ''' object as both arguments changes nothing.
        ''' </summary>
        Sub Copy(ByRef W1 As Warning, ByRef W2 As Warning)
            W2.BaseID = W1.BaseID
            W2.Type = W1.Type
            W2.Name = W1.Name
            W2.Subject = W1.Subject
            W2.SubjectType = W1.SubjectType
            W2.AnalysisType = W1.AnalysisType
            W2.Description = W1.Description
            W2.Recommend = W1.Recommend
            W2.ActionDirection = W1.ActionDirection
            W2.MyU = W1.MyU
            W2.ValueRec = W1.ValueRec
            W2.UnitType = W1.UnitType
            W2.Comparison = W1.Comparison
            W2.ActionLauches = W1.ActionLauches
            ' The location fields DSindex, WLindex, Index and StageNo are copied together with
            ' BaseID and ValueRec. This lets FollowAction run on the copy and reach the same
            ' target with the same value as it would on the original.
            W2.DSindex = W1.DSindex
            W2.WLindex = W1.WLindex
            W2.Index = W1.Index
            W2.StageNo = W1.StageNo
            W2.Value = W1.Value
            W2.Critical = W1.Critical
            W2.Vital = W1.Vital
            W2.IsResolved = W1.IsResolved
        End Sub

    End Class
End Module
