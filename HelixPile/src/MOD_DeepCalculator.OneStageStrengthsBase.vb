' Fills the per-node soil spring properties of one wall for one stage, then marks which springs
' are active and submerged. For each node k from 0 to MyW.Nd, it finds the boring layer the node
' lies in and reads that layer's soil. It reduces the strengths by the stage's soil-code factors
' and the undrained-analysis mode. It writes the results into the four spring sets SpLI, SpLJ,
' SpRI and SpRJ. Node elevations in MyW.RES.EL must run from top to bottom, because the layer
' search only moves downward. The last step compares each node with the groundwater levels and a
' surface elevation at the wall's X.
Imports System.Math
Imports HelixPile.Reports
Imports MathNet.Numerics
Imports Microsoft.Office.Interop.Word
Imports HelixPile.MOD_RankineCake
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_StageClass.Stage.SpringTypes
Imports HelixPile.MOD_StandardRoutines
Imports HelixPile.MOD_SVE
Imports HelixPile.MODsoils

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Writes stage MyN's columns of every spring array for all nodes of MyW. Strength (Fr, c)
        ''' goes to index j, which starts equal to MyN. Other soil data goes to MyN, and OCR always
        ''' goes to index 0. IsActive and IsSubmerged go to the j set from Soil_Changes near the
        ''' end. With Nlayers of 0 or less, neither Select case runs and only the water and activity
        ''' step runs. Two soil lists are passed in: MySoils supplies most values, and Soils
        ''' supplies the friction angles that get factored.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsOneStage_BASE(ByRef MyN As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MySoils As List(Of MODsoils.Soil), ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil))
            Dim i As Integer = 1
            Dim j As Integer
            Dim k As Integer
            Dim Ly As Integer
            ' MyLayers is read from index 1 up to Ly, so layer 1 is the topmost.
            Ly = MyB.Nlayers
            j = MyN 'для А-А 25.05.2023
            ' Partial factors start at 1.0 so that unfactored soils pass through unchanged. Fs
            ' divides c, Fsu divides Su and tan(FRu), and ffr divides tan(FR).
            Dim Fs As Double = 1.0
            Dim Fsu As Double = 1.0
            Dim ffr As Double = 1.0
            Dim FCost As Double
            Dim SuNew As Double
            Dim ConvC As Double = 1000.0
            Dim ConvM As Double = 144.0   '12*12, kxs factor for Reese case modulus change with depth
            ' Dividing by ConvC later is the same as multiplying by ProjectInfo.ConvC, because of
            ' the reciprocal taken here. The 1000.0 initial value is always overwritten.
            ConvC = 1 / DS.ProjectInfo.ConvC
            ' Squared length factor for the Reese k value; for example, ConvLD = 12 gives 144. The
            ' initial 144.0 is overwritten.
            ConvM = Math.Pow(DS.ProjectInfo.ConvLD, 2) '04.02.2025
            Select Case Ly
                Case 1
                    Try
                        ' Errors in this single-layer branch are caught and shown in a message
                        ' box, and the sub goes on to the water step. The multi-layer branch has
                        ' no such handler.
                        For k = 0 To MyW.Nd()
                            Fs = 1.0
                            Fsu = 1.0
                            ffr = 1.0
                            ' Unfactored strength, scaled to the stored units; it is divided by Fs
                            ' or replaced by Su further down.
                            SuNew = MySoils(MyB.MyLayers(i).LayerIndx).c / ConvC
                            ' A factored soil code applies only when the stage uses codes and the
                            ' soil takes part in variation. The stage's code index and case pick
                            ' the factor set from the shared SoilCodes table.
                            If MyST.SoilCode_Use And MySoils(MyB.MyLayers(i).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                                Fsu = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                                Fs = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                                ffr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                                ' Factors the friction angle through its tangent. For example, FR
                                ' = 30° and ffr = 1.25 give atan(0.5774 / 1.25) = atan(0.4619),
                                ' about 24.8°, stored in radians as about 0.433.
                                FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FR * PI / 180) / ffr)
                            ElseIf MySoils(MyB.MyLayers(i).LayerIndx).UseInVariation And MyST.UseMultipleCodes = True Then
                                ' With multiple codes, the factors come from the first set of the
                                ' passed UserSoilCode1, not from the stage's index.
                                Fsu = UserSoilCode1.S(0).F_Su
                                Fs = UserSoilCode1.S(0).F_C
                                ffr = UserSoilCode1.S(0).F_Fr
                                FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FR * PI / 180) / ffr)
                            Else
                                ' No factoring: Fs stays 1, so the later SuNew / Fs leaves c as
                                ' is. The angle is only converted to radians.
                                FCost = MySoils(MyB.MyLayers(i).LayerIndx).FR * PI / 180
                                SuNew = MySoils(MyB.MyLayers(i).LayerIndx).c / ConvC
                            End If
                            ' Only soil type 1 can start undrained; every other type is forced
                            ' drained, whatever its IsUndrained flag says.
                            If MySoils(MyB.MyLayers(i).LayerIndx).SoilType <> 1 Then
                                MyW.SpLI(k).InitialUndrained(MyN) = False
                                MyW.SpRI(k).InitialUndrained(MyN) = False
                                MyW.SpLJ(k).InitialUndrained(MyN) = False
                                MyW.SpRJ(k).InitialUndrained(MyN) = False
                            Else
                                MyW.SpLI(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                                MyW.SpRI(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                                MyW.SpLJ(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                                MyW.SpRJ(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                            End If
                            ' For type 1 soils, UndrainedAnalysis picks the strength model. Values
                            ' other than 0 to 3 match no case and leave SuNew unreduced, with
                            ' FCost as computed above.
                            If MySoils(MyB.MyLayers(i).LayerIndx).SoilType = 1 Then
                                MyW.SpLI(k).SoilType(MyN) = 1
                                MyW.SpLJ(k).SoilType(MyN) = 1
                                MyW.SpRI(k).SoilType(MyN) = 1
                                MyW.SpRJ(k).SoilType(MyN) = 1
                                Select Case MyST.UndrainedAnalysis
                                    ' Mode 0 keeps the drained pair: factored FR with c / Fs.
                                    Case 0
                                        SuNew = SuNew / Fs
                                    Case 1
                                        FCost = 0.0
                                        SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (ConvC * Fsu) '18.11.2020
                                    ' Mode 2 decides per soil: undrained soils get Su with zero
                                    ' friction, and the rest keep the drained pair.
                                    Case 2
                                        If MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained Then
                                            SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (ConvC * Fsu)
                                            FCost = 0.0
                                        Else
                                            SuNew = SuNew / Fs
                                        End If
                                    ' Mode 3 combines the undrained angle FRu with Su. Both are
                                    ' reduced by Fsu, so the same factor divides tan(FRu) and Su.
                                    Case 3
                                        FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FRu * PI / 180) / Fsu)
                                        SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (Fsu * ConvC)
                                End Select
                            Else
                                ' Soils that are not type 1 always use factored c with the
                                ' factored or raw friction angle.
                                SuNew = SuNew / Fs
                            End If

                            ' Fr and c are written at index j while the other properties use MyN.
                            ' The two indices match only because j was set from MyN.
                            MyW.SpLI(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                            MyW.SpLI(k).Fr(j) = FCost
                            MyW.SpLI(k).c(j) = SuNew
                            MyW.SpLJ(k).Fr(j) = FCost
                            MyW.SpLJ(k).c(j) = SuNew
                            MyW.SpRJ(k).Fr(j) = FCost
                            MyW.SpRJ(k).c(j) = SuNew
                            MyW.SpRI(k).Fr(j) = FCost
                            MyW.SpRI(k).c(j) = SuNew
                            MyW.SpLI(k).gT(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).gt / ConvC
                            MyW.SpLI(k).gD(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).gd / ConvC
                            ' e50 is stored at one hundredth of the soil value; for example, 1.0
                            ' becomes 0.01.
                            MyW.SpLI(k).e50(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).e50 / 100.0
                            ' kReese × ProjectInfo.ConvC × ConvLD²; for example, with ConvLD = 12
                            ' it is multiplied by 144 and by the ConvC factor.
                            MyW.SpLI(k).k(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).kReese / ConvC * ConvM '02.02.2024
                            ' OCR is written to slot 0 rather than the stage slot, so each stage
                            ' call overwrites the same entry.
                            MyW.SpLI(k).OCR(0) = MyB.MyLayers(i).OCR
                            MyW.SpLI(k).Ko(MyN) = MyB.MyLayers(i).Ko

                            MyW.SpLJ(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                            MyW.SpLJ(k).gT(MyN) = MyW.SpLI(k).gT(MyN)
                            MyW.SpLJ(k).gD(MyN) = MyW.SpLI(k).gD(MyN)
                            MyW.SpLJ(k).e50(MyN) = MyW.SpLI(k).e50(MyN)
                            MyW.SpLJ(k).k(MyN) = MyW.SpLI(k).k(MyN)
                            MyW.SpLJ(k).OCR(0) = MyB.MyLayers(i).OCR
                            MyW.SpLJ(k).Ko(MyN) = MyW.SpLI(k).Ko(MyN)

                            MyW.SpRJ(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                            MyW.SpRJ(k).gT(MyN) = MyW.SpLI(k).gT(MyN)
                            MyW.SpRJ(k).gD(MyN) = MyW.SpLI(k).gD(MyN)
                            MyW.SpRJ(k).e50(MyN) = MyW.SpLI(k).e50(MyN)
                            MyW.SpRJ(k).k(MyN) = MyW.SpLI(k).k(MyN)
                            MyW.SpRJ(k).OCR(0) = MyB.MyLayers(i).OCR
                            MyW.SpRJ(k).Ko(MyN) = MyW.SpLI(k).Ko(MyN)

                            MyW.SpRI(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                            MyW.SpRI(k).gT(MyN) = MyW.SpLI(k).gT(MyN)
                            MyW.SpRI(k).gD(MyN) = MyW.SpLI(k).gD(MyN)
                            MyW.SpRI(k).e50(MyN) = MyW.SpLI(k).e50(MyN)
                            MyW.SpRI(k).k(MyN) = MyW.SpLI(k).k(MyN)
                            MyW.SpRI(k).OCR(0) = MyB.MyLayers(i).OCR
                            MyW.SpRI(k).Ko(MyN) = MyW.SpLI(k).Ko(MyN)


                            MyW.nPoissonI(k) = MySoils(MyB.MyLayers(i).LayerIndx).v
                            MyW.nPoissonJ(k) = MySoils(MyB.MyLayers(i).LayerIndx).v
                            MyW.SpRI(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f
                            MyW.SpRJ(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f
                            MyW.SpLI(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f
                            MyW.SpLJ(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f

                            '15.11.2022
                            MyW.SpLI(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx
                            MyW.SpLJ(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx
                            MyW.SpRI(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx
                            MyW.SpRJ(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx
                        Next
                    Catch ex As Exception
                        ' The full exception text is shown with the localized caption string 5281;
                        ' processing then continues.
                        Dim strException As String = ex.ToString
                        MsgBox(strException, 0, lstr(5281))
                    End Try
                Case Is > 1
                    i = 1
                    For k = 0 To MyW.Nd()
                        ' This first pass fills only the J springs (LJ, RJ). The layer index
                        ' starts at 1, never moves back and moves past every layer top the node
                        ' lies below, so nodes must run from top to bottom in EL.
                        ' Uses <=, so for the J springs a node exactly at the next layer's EL
                        ' already belongs to the lower layer.
                        Do While i + 1 <= Ly AndAlso MyW.RES.EL(k) <= MyB.MyLayers(i + 1).EL
                            i = i + 1
                        Loop
                        i = Min(i, Ly)
                        Fs = 1.0
                        Fsu = 1.0
                        ffr = 1.0
                        ' The strength logic below is the same as in the single-layer case, but it
                        ' writes only to LJ and RJ.
                        SuNew = MySoils(MyB.MyLayers(i).LayerIndx).c / ConvC

                        If MyST.SoilCode_Use And MySoils(MyB.MyLayers(i).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                            Fsu = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                            Fs = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                            ffr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                            FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FR * PI / 180) / ffr)
                        ElseIf MySoils(MyB.MyLayers(i).LayerIndx).UseInVariation And MyST.UseMultipleCodes = True Then
                            Fsu = UserSoilCode1.S(0).F_Su
                            Fs = UserSoilCode1.S(0).F_C
                            ffr = UserSoilCode1.S(0).F_Fr
                            FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FR * PI / 180) / ffr)
                        Else
                            FCost = MySoils(MyB.MyLayers(i).LayerIndx).FR * PI / 180
                            SuNew = MySoils(MyB.MyLayers(i).LayerIndx).c / ConvC
                        End If
                        If MySoils(MyB.MyLayers(i).LayerIndx).SoilType <> 1 Then
                            MyW.SpLJ(k).InitialUndrained(MyN) = False
                            MyW.SpRJ(k).InitialUndrained(MyN) = False
                        Else
                            MyW.SpLJ(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                            MyW.SpRJ(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                        End If
                        If MySoils(MyB.MyLayers(i).LayerIndx).SoilType = 1 Then
                            MyW.SpLJ(k).SoilType(MyN) = 1
                            MyW.SpRJ(k).SoilType(MyN) = 1
                            Select Case MyST.UndrainedAnalysis
                                Case 0
                                    SuNew = SuNew / Fs
                                Case 1
                                    FCost = 0.0
                                    SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (Fsu * ConvC) '18.11.2020
                                Case 2
                                    If MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained Then
                                        SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (Fsu * ConvC)
                                        FCost = 0.0
                                    Else
                                        SuNew = SuNew / Fs
                                    End If
                                Case 3
                                    FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FRu * PI / 180) / Fsu)
                                    SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (Fsu * ConvC)
                            End Select
                        Else
                            SuNew = SuNew / Fs
                        End If
                        ' Strength goes to index j, which is still MyN at this point.
                        MyW.SpLJ(k).Fr(j) = FCost
                        MyW.SpLJ(k).c(j) = SuNew
                        MyW.SpRJ(k).Fr(j) = FCost
                        MyW.SpRJ(k).c(j) = SuNew

                        MyW.SpLJ(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                        MyW.SpLJ(k).gT(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).gt / ConvC
                        MyW.SpLJ(k).gD(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).gd / ConvC
                        MyW.SpLJ(k).e50(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).e50 / 100.0
                        ' Same scaling as in the single-layer case: kReese × ProjectInfo.ConvC ×
                        ' ConvLD².
                        MyW.SpLJ(k).k(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).kReese / ConvC * ConvM '02.02.2024
                        MyW.SpLJ(k).OCR(0) = MyB.MyLayers(i).OCR
                        MyW.SpLJ(k).Ko(MyN) = MyB.MyLayers(i).Ko
                        MyW.SpLJ(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f

                        '15.11.2022
                        MyW.SpLJ(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx

                        MyW.SpRJ(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                        MyW.SpRJ(k).gT(MyN) = MyW.SpLJ(k).gT(MyN)
                        MyW.SpRJ(k).gD(MyN) = MyW.SpLJ(k).gD(MyN)
                        MyW.SpRJ(k).e50(MyN) = MyW.SpLJ(k).e50(MyN)
                        MyW.SpRJ(k).k(MyN) = MyW.SpLJ(k).k(MyN)
                        MyW.SpRJ(k).OCR(0) = MyB.MyLayers(i).OCR
                        MyW.SpRJ(k).Ko(MyN) = MyB.MyLayers(i).Ko

                        ' Only the J Poisson ratio is set in this pass.
                        MyW.nPoissonJ(k) = MySoils(MyB.MyLayers(i).LayerIndx).v
                        MyW.SpRJ(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f

                        '15.11.2022
                        MyW.SpRJ(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx
                    Next
                    i = 1
                    For k = 0 To MyW.Nd()
                        Do While i + 1 <= Ly AndAlso MyW.RES.EL(k) < MyB.MyLayers(i + 1).EL
                            i = i + 1
                        Loop
                        i = Min(i, Ly)
                        Fs = 1.0
                        Fsu = 1.0
                        ffr = 1.0
                        SuNew = MySoils(MyB.MyLayers(i).LayerIndx).c / ConvC

                        ' Same factor selection as in the J pass, applied to the layer found by
                        ' the strict comparison.
                        If MyST.SoilCode_Use And MySoils(MyB.MyLayers(i).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                            Fsu = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                            Fs = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                            ffr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                            FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FR * PI / 180) / ffr)
                        ElseIf MySoils(MyB.MyLayers(i).LayerIndx).UseInVariation And MyST.UseMultipleCodes = True Then
                            Fsu = UserSoilCode1.S(0).F_Su
                            Fs = UserSoilCode1.S(0).F_C
                            ffr = UserSoilCode1.S(0).F_Fr
                            FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FR * PI / 180) / ffr)
                        Else
                            FCost = MySoils(MyB.MyLayers(i).LayerIndx).FR * PI / 180
                            SuNew = MySoils(MyB.MyLayers(i).LayerIndx).c / ConvC
                        End If
                        If MySoils(MyB.MyLayers(i).LayerIndx).SoilType <> 1 Then
                            MyW.SpLI(k).InitialUndrained(MyN) = False
                            MyW.SpRI(k).InitialUndrained(MyN) = False
                        Else
                            MyW.SpLI(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                            MyW.SpRI(k).InitialUndrained(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained
                        End If
                        If MySoils(MyB.MyLayers(i).LayerIndx).SoilType = 1 Then
                            MyW.SpLI(k).SoilType(MyN) = 1
                            MyW.SpRI(k).SoilType(MyN) = 1
                            ' Same undrained modes as in the J pass; only the target springs
                            ' differ.
                            Select Case MyST.UndrainedAnalysis
                                Case 0
                                    SuNew = SuNew / Fs
                                Case 1
                                    FCost = 0.0
                                    SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (ConvC * Fsu) '18.11.2020
                                Case 2
                                    If MySoils(MyB.MyLayers(i).LayerIndx).IsUndrained Then
                                        SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (ConvC * Fsu)
                                        FCost = 0.0
                                    Else
                                        SuNew = SuNew / Fs
                                    End If
                                Case 3
                                    SuNew = MySoils(MyB.MyLayers(i).LayerIndx).Su / (Fsu * ConvC)
                                    FCost = Atan(Tan(Soils(MyB.MyLayers(i).LayerIndx).FRu * PI / 180) / Fsu)
                            End Select
                        Else
                            SuNew = SuNew / Fs
                        End If

                        MyW.SpLI(k).Fr(j) = FCost
                        MyW.SpLI(k).c(j) = SuNew
                        MyW.SpRI(k).Fr(j) = FCost
                        MyW.SpRI(k).c(j) = SuNew

                        MyW.SpLI(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                        MyW.SpLI(k).gT(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).gt / ConvC
                        MyW.SpLI(k).gD(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).gd / ConvC
                        MyW.SpLI(k).e50(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).e50 / 100.0
                        MyW.SpLI(k).k(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).kReese / ConvC * ConvM '02.02.2024
                        MyW.SpLI(k).OCR(0) = MyB.MyLayers(i).OCR
                        MyW.SpLI(k).Ko(MyN) = MyB.MyLayers(i).Ko
                        MyW.SpLI(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f

                        '15.11.2022
                        MyW.SpLI(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx

                        MyW.SpRI(k).SoilIndex(MyN) = MyB.MyLayers(i).LayerIndx
                        MyW.SpRI(k).gT(MyN) = MyW.SpLI(k).gT(MyN)
                        MyW.SpRI(k).gD(MyN) = MyW.SpLI(k).gD(MyN)
                        MyW.SpRI(k).e50(MyN) = MyW.SpLI(k).e50(MyN)
                        MyW.SpRI(k).k(MyN) = MyW.SpLI(k).k(MyN)
                        MyW.SpRI(k).OCR(0) = MyB.MyLayers(i).OCR
                        MyW.SpRI(k).Ko(MyN) = MyB.MyLayers(i).Ko

                        MyW.nPoissonI(k) = MySoils(MyB.MyLayers(i).LayerIndx).v
                        MyW.SpRI(k).fDM7 = MySoils(MyB.MyLayers(i).LayerIndx).f

                        '15.11.2022
                        MyW.SpRI(k).Kx(MyN) = MySoils(MyB.MyLayers(i).LayerIndx).Kx
                    Next
            End Select

            ' From here on, j indexes the active and submerged flags by the last Soil_Changes
            ' entry. If reading the count throws, the catch leaves j equal to MyN.
            Try
                j = DS.Soil_Changes.Count - 1
            Catch ex As Exception
            End Try

            ' yGW is compared with left-side nodes and yGWex with right-side nodes.
            Dim yGW As Double
            Dim yGWex As Double
            Dim yGWp As Double

            Dim LNum As Integer = MyST.SurfaceL.GetUpperBound(0)

            ' Water levels come from the stage; LNum is not read later in this sub.
            yGW = MyST.Water.Z
            yGWex = MyST.Water.Zexc
            ' A custom water surface replaces both levels with the single surface elevation at the
            ' wall's X, so left and right then share one level.
            If MyST.Water.UseCustomSurface Then
                yGW = MyST.Water.CustomSurface.Y_Surface(MyW.RES.X)
                yGWex = MyST.Water.CustomSurface.Y_Surface(MyW.RES.X)
            End If
            ' Surface elevation at the wall's X, from Y_SurfaceNoWalls; this sets which springs
            ' are active, on both sides.
            yGWp = Y_SurfaceNoWalls(MyW.RES.X, MyST)

            ' Each node gets its flags from three mutually exclusive comparisons against yGWp, so
            ' exactly one branch fires per side.
            For k = 0 To MyW.Nd
                If MyW.RES.EL(k) < yGWp Then MyW.SpLI(k).IsActive(j) = True : MyW.SpLJ(k).IsActive(j) = True
                If MyW.RES.EL(k) > yGWp Then MyW.SpLI(k).IsActive(j) = False : MyW.SpLJ(k).IsActive(j) = False
                If MyW.RES.EL(k) = yGWp Then MyW.SpLI(k).IsActive(j) = False : MyW.SpLJ(k).IsActive(j) = True

                ' The right side uses the same yGWp, so activity is symmetric on both sides.
                If MyW.RES.EL(k) < yGWp Then MyW.SpRI(k).IsActive(j) = True : MyW.SpRJ(k).IsActive(j) = True
                If MyW.RES.EL(k) > yGWp Then MyW.SpRI(k).IsActive(j) = False : MyW.SpRJ(k).IsActive(j) = False
                If MyW.RES.EL(k) = yGWp Then MyW.SpRI(k).IsActive(j) = False : MyW.SpRJ(k).IsActive(j) = True

                ' Both flags are cleared first, so a node at or above the level ends not
                ' submerged.
                MyW.SpLI(k).IsSubmerged(j) = False
                MyW.SpLJ(k).IsSubmerged(j) = False
                ' Strictly below the left-side level only; a node exactly at yGW stays dry.
                If MyW.RES.EL(k) < yGW Then
                    MyW.SpLI(k).IsSubmerged(j) = True : MyW.SpLJ(k).IsSubmerged(j) = True
                End If
                ' Right-side flags are cleared first too, then set from yGWex.
                MyW.SpRI(k).IsSubmerged(j) = False
                MyW.SpRJ(k).IsSubmerged(j) = False
                ' Right-side submergence uses yGWex, so it can differ from the left unless a
                ' custom surface made the two levels equal.
                If MyW.RES.EL(k) < yGWex Then
                    MyW.SpRI(k).IsSubmerged(j) = True : MyW.SpRJ(k).IsSubmerged(j) = True
                End If
            Next k
        End Sub
    End Class
End Module
