' Assigns soil strength and stiffness values to the right-side wall springs for one stage, and
' runs SPT- and CPT-based spring strength setup over every stage of a DesignSection.
' SetRightSideSprings maps each node elevation in MyW.RES.EL to a boring layer. It factors the
' friction angle and c through the stage's soil code and picks a drained or undrained model, then
' writes the results into both right-side spring ends, SpRI and SpRJ. The SPT and CPT entry points
' check and clamp the record index stored on the DesignSection. They then choose one soil code per
' stage and pass the work to per-stage routines. Every method works by writing into the objects
' passed in, not by returning values.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple


        Public Shared Sub SetRightSideSprings(ByRef MyB As MOD_BoringClass.Boring, ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyST As List(Of MOD_StageClass.Stage), ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef Soils As List(Of MODsoils.Soil), ByRef SUPROFS As List(Of MOD_SuProfile.SuProfile))

            'Project zones 
            Dim NZones As Integer = MyB.Nlayers
            Dim CurrentZone As Integer = 1

            Dim F_FR As Double
            Dim F_Su As Double
            Dim F_c As Double

            Dim c_just_above_or_below As Double
            Dim FR_just_above_or_below As Double

            ' ConvC is stored as its reciprocal, so dividing by conv_c multiplies by ConvC. For
            ' example, ConvC = 2 gives conv_c = 0.5, and a c of 10 becomes 10 / 0.5 = 20.
            Dim conv_c As Double = 1 / DS.ProjectInfo.ConvC
            ' Used only for the spring k value, which becomes kReese * ConvC * ConvLD^2. For
            ' example, kReese = 100, ConvC = 1 and ConvLD = 2 give 400.
            Dim conv_E As Double = (DS.ProjectInfo.ConvLD ^ 2)

            Dim UsingSuProfile As Boolean = False
            Dim DoNewKS As Boolean = False
            Dim DoNewKS_J As Boolean = False
            Dim DoNewKS_I As Boolean = False

            ' Su profiles are applied only when the DesignSection has at least one Su profile tag,
            ' and even then only to springs that took an Su-based strength below.
            If DS.SuProfileTags.Count > 0 Then UsingSuProfile = True

            'First assign strengths to springs based on zone condition
            Select Case NZones

                ' Single layer: CurrentZone stays 1 for every node, so no elevation test is needed
                ' and both ends get identical strengths.
                Case 1

                    'The project consists of a single soil layer
                    'Assign that soil to all the right springs 
                    Try

                        ' Nodes run from 0 through Nd inclusive, and the same index i addresses
                        ' SpRI, SpRJ, SvR and RES.EL.
                        For i = 0 To MyW.Nd

                            MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx

                            MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx

                            MyW.SpRI(i).LayerIndex(MyN) = 1
                            MyW.SpRJ(i).LayerIndex(MyN) = 1

                            ' Only soil type 1 can start undrained. Every other type is marked
                            ' drained at both ends.
                            If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType <> 1 Then
                                MyW.SpRI(i).InitialUndrained(MyN) = False
                                MyW.SpRJ(i).InitialUndrained(MyN) = False
                            Else
                                MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).IsUndrained
                                MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).IsUndrained
                            End If

                            ' The factors are reset for each node, so a soil code picked for one
                            ' node never carries over to the next. With no soil code, they stay at
                            ' 1 and the divisions below change nothing.
                            F_c = 1
                            F_Su = 1
                            F_FR = 1
                            c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).c / conv_c

                            'Set Soil Strengths for different soil codes
                            If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(CurrentZone).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                                ' A soil code applies only when the stage enables it and the soil
                                ' takes part in variation. The factors then come from the code
                                ' chosen by the stage's SoilCode_Index and SoilCode_Case. The
                                ' factored angle is read from Soils, while the other values come
                                ' from MySoils; both are indexed by the same LayerIndx.
                                F_Su = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                                F_c = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                                F_FR = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                                ' The angle is factored on its tangent, not directly. For example,
                                ' FR = 30 and F_FR = 1.25 give tan 30° = 0.5774, and 0.5774 / 1.25
                                ' = 0.4619. Its arctangent is 0.4326 rad, about 24.8°. The result
                                ' is in radians.
                                FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180) / F_FR))
                            ElseIf MySoils(MyB.MyLayers(CurrentZone).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                                ' When the stage uses multiple codes, the factors come from entry
                                ' 0 of UserSoilCode1.S, which the caller supplies, whatever the
                                ' stage's own code index is.
                                F_Su = UserSoilCode1.S(0).F_Su
                                F_c = UserSoilCode1.S(0).F_C
                                F_FR = UserSoilCode1.S(0).F_Fr
                                FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180) / F_FR))
                            Else
                                ' With no factoring, the angle is only converted from degrees to
                                ' radians, and c keeps its unit conversion.
                                FR_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180
                                c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).c / conv_c
                            End If


                            'Set drained parameters
                            'From MODsoils.Soil_To_Spring_Conversion()
                            If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType = 1 Then
                                'Undrained

                                MyW.SpRI(i).SoilType(MyN) = MOD_SoilCodes.SoilCodeTypes.Undrained
                                ' Type 1 soil is tagged Undrained on both ends, whichever
                                ' UndrainedAnalysis value is chosen below, including case 0, which
                                ' treats it as drained.
                                MyW.SpRJ(i).SoilType(MyN) = MOD_SoilCodes.SoilCodeTypes.Undrained


                                ' Any UndrainedAnalysis value other than 0 to 3 leaves the angle
                                ' and c as set above, without dividing c by F_c.
                                Select Case MyST(MyN).UndrainedAnalysis
                                    Case 0
                                        'Drained "cohesionless (no suction)"
                                        c_just_above_or_below /= F_c
                                    ' Case 1 drops friction and replaces c with the converted,
                                    ' factored Su. For example, Su = 50, ConvC = 1 and F_Su = 1.4
                                    ' give 50 / (1 * 1.4) = 35.71. DoNewKS marks the spring for
                                    ' the Su profile adjustment.
                                    Case 1
                                        'Undrained "cohesionless (no suction)"
                                        FR_just_above_or_below = 0
                                        c_just_above_or_below = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (conv_c * F_Su))
                                        DoNewKS = True
                                    ' Case 2 uses the Su model only for soils flagged IsUndrained.
                                    ' Any other type 1 soil is handled like drained soil, with c
                                    ' divided by F_c.
                                    Case 2
                                        'Undrained "cohesionless (no suction)", with drained response for sand/gravel,it is simply soil code data
                                        If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).IsUndrained Then
                                            c_just_above_or_below = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (conv_c * F_Su))
                                            FR_just_above_or_below = 0
                                            DoNewKS = True
                                        Else
                                            c_just_above_or_below /= F_c
                                        End If
                                    ' Case 3 keeps friction, taken from FRu, and takes c from Su.
                                    ' Both are factored by F_Su, not by F_FR or F_c.
                                    Case 3
                                        'Mixed undrained/drained with different friction/cohesion models
                                        FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FRu * Math.PI / 180) / F_Su))
                                        c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (F_Su * conv_c)
                                End Select
                            Else
                                'Drained
                                'do nothing, cohesion will be converted later
                                'divided by F_c (already in converted load units)
                                c_just_above_or_below /= F_c
                            End If


                            'Get right strength parameters
                            If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType = MOD_SoilCodes.SoilCodeTypes.Rock AndAlso MySoils(MyB.MyLayers(CurrentZone).LayerIndx).RockStrengthModel > 0 Then

                                ' Rock with a strength model above zero is handed to the
                                ' Hoek-Brown converter along with the node's SvR entry for this
                                ' stage. The values stored next are whatever
                                ' FR_just_above_or_below and c_just_above_or_below hold after this
                                ' call.
                                MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(CurrentZone).LayerIndx), MyW.SvR(i, MyN), F_Su, FR_just_above_or_below, c_just_above_or_below)

                            End If

                            MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx

                            ' Both ends share the same angle and c, because a single layer leaves
                            ' no boundary to split them.
                            MyW.SpRJ(i).Fr(MyN) = FR_just_above_or_below
                            MyW.SpRJ(i).c(MyN) = c_just_above_or_below

                            MyW.SpRI(i).Fr(MyN) = FR_just_above_or_below
                            MyW.SpRI(i).c(MyN) = c_just_above_or_below

                            MyW.SpRI(i).Bond(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).BondConcreteWalls
                            MyW.SpRJ(i).Bond(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).BondConcreteWalls

                            ' Unit weights are scaled by ConvC, the same way as c.
                            MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).gt / conv_c 'kN/m3 or psf or tsf
                            MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).gd / conv_c 'kN/m3 or psf or tsf
                            MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).e50 / 100 'divided by 100 for input as percent and not as decimal
                            ' The result is kReese * ConvC * ConvLD^2, as worked at conv_E.
                            MyW.SpRI(i).k(MyN) = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).kReese / conv_c) * conv_E
                            MyW.SpRI(i).OCR(0) = MyB.MyLayers(CurrentZone).OCR
                            MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(CurrentZone).Ko

                            If UsingSuProfile Then
                                If DoNewKS Then
                                    ModMain.AdjustForSoilSpringSuProfiles(MyW.SpRI(i), MySoils(MyB.MyLayers(CurrentZone).LayerIndx), MyB.MyLayers(CurrentZone).LayerIndx, MyN, MyB, DS, MyW.RES.EL(i), SUPROFS, F_Su)
                                End If
                            End If

                            MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx
                            MyW.SpRJ(i).gT(MyN) = MyW.SpRI(i).gT(MyN)
                            MyW.SpRJ(i).gD(MyN) = MyW.SpRI(i).gD(MyN)
                            MyW.SpRJ(i).e50(MyN) = MyW.SpRI(i).e50(MyN)
                            MyW.SpRJ(i).k(MyN) = MyW.SpRI(i).k(MyN)
                            MyW.SpRJ(i).OCR(0) = MyB.MyLayers(CurrentZone).OCR
                            MyW.SpRJ(i).Ko(MyN) = MyW.SpRI(i).Ko(MyN)

                            MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Kz
                            MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Kz

                            MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx

                            ' The Poisson arrays are indexed only by node, not by stage, so each
                            ' call overwrites them for all stages.
                            MyW.nPoissonI(i) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).v
                            MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).v
                            MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).f
                            MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).f


                        Next 'i

                    Catch ex As Exception

                        ' Only the single-layer branch catches errors. It shows a message box and
                        ' leaves the springs partly filled. Errors in the multi-layer passes reach
                        ' the caller.
                        MsgBox(ex.ToString, , Reports.lstr(5281)) 'Error assigning single zone soil to springs

                    End Try
                ' Multiple layers: each node is matched to the deepest layer whose top it has
                ' reached. The two passes use different boundary tests, so at a node lying exactly
                ' on a layer top the two ends can differ.
                Case Is > 1

                    'The project consists of a multiple soil layers

                    CurrentZone = 1
                    'Look for zone boundaries for the Right Spring J End
                    For i = 0 To MyW.Nd

                        ' This pass fills the J end. The walk only moves down, past every layer
                        ' top the node lies below. It relies on RES.EL falling as i grows and on
                        ' MyLayers being ordered top to bottom from index 1.
                        'Change zones condition
                        Do While CurrentZone + 1 <= NZones AndAlso MyW.RES.EL(i) <= MyB.MyLayers(CurrentZone + 1).EL
                            CurrentZone = CurrentZone + 1
                        Loop

                        ' The loop condition already stops at NZones, so this keeps the layer
                        ' index in range.
                        CurrentZone = Math.Min(CurrentZone, NZones)


                        ' The J pass sets InitialUndrained only for type 1 soil. For other soils,
                        ' the value from any earlier call stays in place.
                        If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType = 1 Then
                            MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).IsUndrained
                        End If

                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx
                        MyW.SpRJ(i).LayerIndex(MyN) = CurrentZone
                        ' The flag is reset for every node, so only nodes that took an Su-based
                        ' strength in this iteration get the profile adjustment.
                        DoNewKS_J = False

                        F_c = 1
                        F_Su = 1
                        F_FR = 1
                        ' The same strength derivation as the single-layer branch, worked per node
                        ' for the layer just found.
                        c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).c / conv_c

                        'Set Soil Strengths for different soil codes
                        If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(CurrentZone).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                            F_Su = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                            F_c = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                            F_FR = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                            FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180) / F_FR))
                        ElseIf MySoils(MyB.MyLayers(CurrentZone).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                            F_Su = UserSoilCode1.S(0).F_Su
                            F_c = UserSoilCode1.S(0).F_C
                            F_FR = UserSoilCode1.S(0).F_Fr
                            FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180) / F_FR))
                        Else
                            FR_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180
                            c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).c / conv_c
                        End If


                        'Set drained parameters
                        'From MODsoils.Soil_To_Spring_Conversion()
                        If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType = 1 Then
                            'Undrained
                            MyW.SpRJ(i).SoilType(MyN) = MOD_SoilCodes.SoilCodeTypes.Undrained

                            ' The same four undrained models as the single-layer branch, written
                            ' only to the J end.
                            Select Case MyST(MyN).UndrainedAnalysis
                                Case 0
                                    'Drained "cohesionless (no suction)"
                                    c_just_above_or_below /= F_c
                                Case 1
                                    'Undrained "cohesionless (no suction)"
                                    FR_just_above_or_below = 0
                                    c_just_above_or_below = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (F_Su * conv_c))
                                    DoNewKS_J = True
                                Case 2
                                    'Undrained "cohesionless (no suction)", with drained response for sand/gravel, it is simply soil code data
                                    If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).IsUndrained Then
                                        c_just_above_or_below = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (F_Su * conv_c))
                                        FR_just_above_or_below = 0
                                        DoNewKS_J = True
                                    Else
                                        c_just_above_or_below /= F_c
                                    End If
                                Case 3
                                    'Mixed undrained/drained with different friction/cohesion models
                                    FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FRu * Math.PI / 180) / F_Su))
                                    c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (F_Su * conv_c)
                            End Select

                        Else
                            'Drained
                            'do nothing, cohesion will be converted later
                            'divided by F_c (already in converted load units)
                            c_just_above_or_below /= F_c
                        End If

                        If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType = MOD_SoilCodes.SoilCodeTypes.Rock AndAlso MySoils(MyB.MyLayers(CurrentZone).LayerIndx).RockStrengthModel > 0 Then

                            ' The rock conversion uses the same SvR entry per node as the
                            ' single-layer branch.
                            MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(CurrentZone).LayerIndx), MyW.SvR(i, MyN), F_Su, FR_just_above_or_below, c_just_above_or_below)

                        End If


                        ' This pass writes only J-end fields, and the I-end values come from the
                        ' second pass.
                        MyW.SpRJ(i).Fr(MyN) = FR_just_above_or_below
                        MyW.SpRJ(i).c(MyN) = c_just_above_or_below
                        MyW.SpRJ(i).Bond(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).BondConcreteWalls
                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx

                        MyW.SpRJ(i).gT(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).gt / conv_c
                        MyW.SpRJ(i).gD(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).gd / conv_c
                        MyW.SpRJ(i).e50(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).e50 / 100
                        MyW.SpRJ(i).k(MyN) = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).kReese / conv_c) * conv_E
                        MyW.SpRJ(i).OCR(0) = MyB.MyLayers(CurrentZone).OCR
                        MyW.SpRJ(i).Ko(MyN) = MyB.MyLayers(CurrentZone).Ko
                        MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).f
                        MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Kz
                        ' Only the J Poisson value is set here, and nPoissonI is set in the second
                        ' pass.
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).v

                        If UsingSuProfile Then
                            If DoNewKS_J Then
                                ' Applied to the J spring only, using this node's elevation.
                                ModMain.AdjustForSoilSpringSuProfiles(MyW.SpRJ(i), MySoils(MyB.MyLayers(CurrentZone).LayerIndx), MyB.MyLayers(CurrentZone).LayerIndx, MyN, MyB, DS, MyW.RES.EL(i), SUPROFS, F_Su)
                            End If
                        End If

                    Next i

                    ' The walk restarts from the top layer, because the first pass left
                    ' CurrentZone at the deepest layer it reached.
                    CurrentZone = 1
                    'Look for zone boundaries for the Right Spring Soil Strengths
                    For i = 0 To MyW.Nd

                        'Change zones condition
                        Do While CurrentZone + 1 <= NZones AndAlso MyW.RES.EL(i) < MyB.MyLayers(CurrentZone + 1).EL
                            CurrentZone = CurrentZone + 1
                        Loop

                        CurrentZone = Math.Min(CurrentZone, NZones)

                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx
                        MyW.SpRI(i).LayerIndex(MyN) = CurrentZone
                        ' The flag is reset per node, for the same reason as DoNewKS_J.
                        DoNewKS_I = False

                        ' Unlike the J pass, this always sets InitialUndrained, to False for any
                        ' soil that is not type 1.
                        If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType <> 1 Then
                            MyW.SpRI(i).InitialUndrained(MyN) = False
                        Else
                            MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).IsUndrained
                        End If

                        F_c = 1
                        F_Su = 1
                        F_FR = 1
                        c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).c / conv_c

                        'Set Soil Strengths for different soil codes
                        If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(CurrentZone).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                            F_Su = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                            F_c = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                            F_FR = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                            FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180) / F_FR))
                        ElseIf MySoils(MyB.MyLayers(CurrentZone).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                            F_Su = UserSoilCode1.S(0).F_Su
                            F_c = UserSoilCode1.S(0).F_C
                            F_FR = UserSoilCode1.S(0).F_Fr
                            FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180) / F_FR))
                        Else
                            FR_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).FR * Math.PI / 180
                            c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).c / conv_c
                        End If

                        'Set drained parameters
                        'From MODsoils.Soil_To_Spring_Conversion()
                        If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType = 1 Then
                            'Undrained
                            MyW.SpRI(i).SoilType(MyN) = MOD_SoilCodes.SoilCodeTypes.Undrained

                            Select Case MyST(MyN).UndrainedAnalysis
                                Case 0
                                    'Drained "cohesionless (no suction)"
                                    c_just_above_or_below /= F_c
                                Case 1
                                    'Undrained "cohesionless (no suction)"
                                    FR_just_above_or_below = 0
                                    c_just_above_or_below = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (conv_c * F_Su))
                                    DoNewKS_I = True
                                Case 2
                                    'Undrained "cohesionless (no suction)", with drained response for sand/gravel, it is simply soil code data. 
                                    If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).IsUndrained Then
                                        c_just_above_or_below = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (conv_c * F_Su))
                                        FR_just_above_or_below = 0
                                        DoNewKS_I = True
                                    Else
                                        c_just_above_or_below /= F_c
                                    End If
                                Case 3
                                    'Mixed undrained/drained with different friction/cohesion models.
                                    FR_just_above_or_below = Math.Atan(Math.Tan((Soils(MyB.MyLayers(CurrentZone).LayerIndx).FRu * Math.PI / 180) / F_Su))
                                    c_just_above_or_below = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Su / (F_Su * conv_c)
                            End Select
                        Else
                            'Drained
                            'do nothing, cohesion will be converted later
                            'divided by F_c (already in converted load units)
                            c_just_above_or_below /= F_c
                        End If

                        If MySoils(MyB.MyLayers(CurrentZone).LayerIndx).SoilType = MOD_SoilCodes.SoilCodeTypes.Rock AndAlso MySoils(MyB.MyLayers(CurrentZone).LayerIndx).RockStrengthModel > 0 Then

                            MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(CurrentZone).LayerIndx), MyW.SvR(i, MyN), F_Su, FR_just_above_or_below, c_just_above_or_below)

                        End If

                        MyW.SpRI(i).Fr(MyN) = FR_just_above_or_below
                        MyW.SpRI(i).c(MyN) = c_just_above_or_below
                        MyW.SpRI(i).Bond(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).BondConcreteWalls
                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(CurrentZone).LayerIndx

                        MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).gt / conv_c
                        MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).gd / conv_c
                        MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).e50 / 100
                        MyW.SpRI(i).k(MyN) = (MySoils(MyB.MyLayers(CurrentZone).LayerIndx).kReese / conv_c) * conv_E
                        MyW.SpRI(i).OCR(0) = MyB.MyLayers(CurrentZone).OCR
                        MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(CurrentZone).Ko
                        MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).f
                        MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).Kz

                        ' The I Poisson value for this node is written here, completing the pair
                        ' set in the J pass.
                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(CurrentZone).LayerIndx).v

                        If UsingSuProfile Then
                            If DoNewKS_I Then
                                ModMain.AdjustForSoilSpringSuProfiles(MyW.SpRI(i), MySoils(MyB.MyLayers(CurrentZone).LayerIndx), MyB.MyLayers(CurrentZone).LayerIndx, MyN, MyB, DS, MyW.RES.EL(i), SUPROFS, F_Su)
                            End If
                        End If

                    Next i


            End Select


        End Sub

#Region "Set up Soil Springs"

        ''' <summary>
        ''' The list-based SPT entry point checks its inputs and clamps the selected record index,
        ''' then calls the single-record overload.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsSPT_DS(ByRef MyW As MOD_WallResults.WallResults, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef MySPT As List(Of SPT_Record))

            ' With no SPT records there is nothing to apply, and the springs are left unchanged.
            If (MySPT Is Nothing OrElse MySPT.Count = 0) Then Exit Sub

            ' A negative index or missing equations also leave the springs unchanged.
            If DS.SPTindex < 0 OrElse SL_EQ Is Nothing Then Exit Sub

            'Can't allow this SPT thing to go past the last one
            DS.SPTindex = Math.Min(DS.SPTindex, MySPT.Count - 1)

            ' The clamped index is written back into DS.SPTindex. For example, with 3 records and
            ' SPTindex = 7, it becomes 2 and record 2 is used.
            SetUp_SoilSpringStrengthsSPT_DS(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MySPT(DS.SPTindex))
        End Sub

        ''' <summary>
        ''' Runs the SPT spring setup once per stage, choosing each stage's soil code first.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsSPT_DS(ByRef MyW As MOD_WallResults.WallResults, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef MySPT As SPT_Record)

            Dim i As Integer
            Dim NStages As Integer

            ' A single code object is reused for every stage, and Return_TempUserCode refills it
            ' before each use.
            Dim tempUserCode As New General_SoilCode(0)
            ' The choice between the shared code and per-stage codes is made once, from stage 0's
            ' UseMultipleCodes flag, and applies to all stages.
            If DS.Stages(0).UseMultipleCodes = True Then
                'Loop through each stage
                NStages = DS.GetNumberOfStages
                ' i runs from 0 through the value GetNumberOfStages returns, inclusive.
                For i = 0 To NStages
                    SetUp_SoilSpringStrengthsSPT(MyW, MySPT, SL_EQ, IsRad, MyI, UserSoilCode1, i)
                Next i
            Else
                'Loop through each stage
                NStages = DS.GetNumberOfStages
                For i = 0 To NStages
                    ' Each stage gets its own code, loaded into tempUserCode through
                    ' Return_TempUserCode with 0 as its second argument.
                    DS.Return_TempUserCode(i, 0, tempUserCode)
                    SetUp_SoilSpringStrengthsSPT(MyW, MySPT, SL_EQ, IsRad, MyI, tempUserCode, i)
                Next i
            End If

        End Sub


        ''' <summary>
        ''' The CPT entry point checks the CPT list, index, equations and analysis mode, then clamps
        ''' the index before running all stages.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsCPT_DS(ByRef MyW As MOD_WallResults.WallResults, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef MyCPT As List(Of CPTlog), ByRef MySoils As List(Of MODsoils.Soil), ByRef Borings As List(Of MOD_BoringClass.Boring))

            ' A CPT analysis mode of none turns CPT strength setup off entirely.
            If MyCPT Is Nothing OrElse DS.CPTindex < 0 OrElse SL_EQ Is Nothing OrElse SL_EQ.CPT_AnalysisMode = EnumCPT_AnalysisMode.none Then Exit Sub

            'Can't allow the CPT index to go past the last one
            DS.CPTindex = Math.Min(DS.CPTindex, MyCPT.Count - 1)

            ' DS.CPTindex now holds the clamped value. With an empty list, Count - 1 makes it -1.
            SetUp_SoilSpringStrengthsCPT_DS2(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MyCPT, MySoils, Borings)
        End Sub


        ''' <summary>
        ''' Runs the CPT strength setup for each stage, passing that stage's object from DS.Stages,
        ''' with the same stage-0 rule for choosing the soil code as the SPT path.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsCPT_DS2(ByRef MyW As MOD_WallResults.WallResults, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef MyCPT As List(Of CPTlog), ByRef MySoils As List(Of MODsoils.Soil), ByRef Borings As List(Of MOD_BoringClass.Boring))

            Dim i As Integer

            Dim tempUserCode As New General_SoilCode(0)
            If DS.Stages(0).UseMultipleCodes = True Then
                'Loop through each stage
                For i = 0 To DS.GetNumberOfStages
                    ' Every stage receives the caller's UserSoilCode1 unchanged.
                    Setup_SoilSpringStrengthsCPT(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MyCPT, i, MySoils, DS.Stages(i), Borings)
                Next
            Else
                'Loop through each stage
                For i = 0 To DS.GetNumberOfStages
                    ' The reused tempUserCode is refilled for stage i before the call.
                    DS.Return_TempUserCode(i, 0, tempUserCode)
                    Setup_SoilSpringStrengthsCPT(MyW, SL_EQ, IsRad, MyI, DS, tempUserCode, MyCPT, i, MySoils, DS.Stages(i), Borings)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Walks every node and applies the SPT record to each of the four springs, both sides and
        ''' both ends, that is active in stage MyN.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsSPT(ByRef MyW As MOD_WallResults.WallResults, ByRef MySPT As SPT_Record, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef tempUserCode As General_SoilCode, ByRef MyN As Integer)

            ' One CurrentZone variable, starting at -1, is passed to every call for the whole walk
            ' down the nodes rather than being reset for each spring.
            Dim CurrentZone As Integer = -1

            ' Nodes are counted from RES.EL's upper bound, not from Nd.
            For i = 0 To MyW.RES.EL.GetUpperBound(0)

                ' Left springs read SvL and right springs read SvR. Each call gets column 0 and
                ' column MyN of the same row.
                If MyW.SpLI(i).IsActive(MyN) = True Then Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpLI(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvL(i, 0), IsRad, MyI, MyW.SvL(i, MyN), CurrentZone)

                If MyW.SpLJ(i).IsActive(MyN) = True Then Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpLJ(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvL(i, 0), IsRad, MyI, MyW.SvL(i, MyN), CurrentZone)

                If MyW.SpRI(i).IsActive(MyN) = True Then Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpRI(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvR(i, 0), IsRad, MyI, MyW.SvR(i, MyN), CurrentZone)

                ' Both ends of a side receive the same node elevation and the same stress entries.
                ' Inactive springs are skipped and keep their earlier values.
                If MyW.SpRJ(i).IsActive(MyN) = True Then Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpRJ(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvR(i, 0), IsRad, MyI, MyW.SvR(i, MyN), CurrentZone)

            Next


        End Sub

#End Region

    End Class


End Module
