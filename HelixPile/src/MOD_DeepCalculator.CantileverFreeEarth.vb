' Runs the cantilever analysis of one wall for stage MyN. Cantilever_Conventional chooses free or
' fixed earth and, for RT walls, puts back the stage's toe safety factors and failure flag
' afterward. Cantilever_FreeEarth works in a fixed order: it places line loads and total
' pressures, integrates them into shear and moment, and finds the zero-moment node. From that node
' it derives the embedment, passive and rotation safety factors. It then clears loads below that
' node before wall stiffness, slope and deflection are computed and copied into MyW for column
' MyN.
Imports System.Math

Partial Module MOD_DeepCalculator
    Public Sub Cantilever_Conventional(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MYST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring, ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef TXT_UP As TextBox, ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyFRM As FormMainNew, ByRef OptAllow3D As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        ' For RT walls these five stage fields are saved before the solver runs and written back
        ' after it, so only ToeFS_required and fields outside this set keep the solver's changes.
        Dim rotToesave As Double, pasToe As Double
        Dim embedToesave As Double, MinToesave As Double
        Dim Hasfailvalue As Boolean
        If Winst.UseRT_Wall Then
            rotToesave = MYST.ToeFSrot
            pasToe = MYST.ToeFSpas
            embedToesave = MYST.ToeFSembed
            MinToesave = MYST.ToeFS
            Hasfailvalue = MYST.HasFailed
        End If

        ' With neither method flagged, free earth is used. With both flagged, both solvers run,
        ' free earth first, and the fixed-earth call sees the stage as the free-earth pass left
        ' it.
        If MYST.FreeEarth = False And MYST.FixedEarth = False Then MYST.FreeEarth = True
        Dim MyString As String
        If MYST.FreeEarth Then
            If MyScratch IsNot Nothing Then
                MyString = vbTab & vbTab & "Cantilever earth solution: Free earth method"
                MyScratch.WriteMSG(MyString)
            End If

            Call Cantilever_FreeEarth(MyN, MyW, MYST, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, DS, tempUserCode, 0, UseStandardFactorB, StandardFactor, EchoString, MySpaceS, OptRecordXML, MyXML, Winst, P3)
            ' Rowe's moment reduction is applied only on the free-earth path, after its moments
            ' and deflections have been stored.
            If MYST.UseRowesMomentReduction Then
                Dim mRowes As New MOD_RowesMethod.RowesMethodOfMomentReduction
                Call mRowes.ApplyRowesMethod_Cantilever(MyW, MyN, MYST, Windex, DS, P3.Soils)
            End If
        End If

        If MYST.FixedEarth Then
            If MyScratch IsNot Nothing Then
                MyString = vbTab & vbTab & "Cantilever earth solution: Fixed earth method (note solution is approximate)"
                MyScratch.WriteMSG(MyString)
            End If
            Call Cantilever_FixedEarth(MyN, MyW, MYST, MySTF, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, MySoils, tempUserCode, DS, 0, UseStandardFactorB, StandardFactor, EchoString, TXT_UP, UseCustomLineMode, MySpaceS, OptRecordXML, MyXML, MyFRM, OptAllow3D, Winst, MyScratch, P3)
        End If

        If Winst.UseRT_Wall Then
            MYST.ToeFSrot = rotToesave
            MYST.ToeFSpas = pasToe
            MYST.ToeFSembed = embedToesave
            MYST.ToeFS = MinToesave
            MYST.HasFailed = Hasfailvalue
        End If
        ' The required toe factor is set from the first soil code case on every call, whichever
        ' method ran.
        MYST.ToeFS_required = SetMinToeFSrequirements(tempUserCode.S(0), True)

    End Sub

    Public Sub Cantilever_FreeEarth(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MYST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring, ByVal Dr_Side As Integer,
                ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer,
                ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef p3 As MOD_3D_Project.Project3D_Deep)

        ' Every local array is sized Nd so it holds nodes 0 through Nd.
        Dim Nd As Integer = MyW.Nd

        Dim QSL(Nd) As Double, QSR(Nd) As Double, Qlv2(Nd) As Double, Mtemp(Nd) As Double
        Dim dxShear(Nd) As Double, V1(Nd) As Double, V2(Nd) As Double


        Dim MinEL_Surf As Double

        Dim Temp As Double

        Dim iELM0 As Integer


        Dim i As Integer, ELa(Nd) As Double, Alpha(Nd) As Double
        Dim dx(Nd) As Double

        Dim HasWaterLeft As Boolean = False
        ' An UndrainedAnalysis value of 3 sets both HasWaterLeft here and HasWaterPres below; any
        ' other value leaves both False.
        If MYST.UndrainedAnalysis = 3 Then HasWaterLeft = True

        'Set free earth to be zero
        MYST.ToeFS_CALC_TYPE = 0


        'Alter 2019, use net water..

        Dim needsNet As Boolean
        Dim HasWaterPres As Boolean = False
        Dim FoundByShear As Boolean = False
        Dim waveforce As Double
        For i = 0 To Nd
            dx(i) = 0
            dxShear(i) = 0
        Next i

        ' The last left-surface point and the first right-surface point give the two ground
        ' elevations compared below.
        iELM0 = MYST.SurfaceL.GetUpperBound(0)

        'grab the lowest surface elevation

        Dim El1, El2 As Double
        El1 = MYST.SurfaceL(iELM0).Y
        El2 = MYST.SurfaceR(0).Y

        ' Example: left at 10.0 and right at 6.5 give 6.5; with UseElPass and ELpass 5.0 the
        ' result is 5.0.
        MinEL_Surf = Min(MYST.SurfaceL(iELM0).Y, MYST.SurfaceR(0).Y)

        If MyWinst.UseElPass Then
            MinEL_Surf = Min(MinEL_Surf, MyWinst.ELpass)
        End If

        Call Place_LineLoadQ(MyN, Qlv2, MyW, MYST, MyGWT, MyB, MinEL_Surf, Dr_Side, Windex, DS, TempUserCode, 0,
                             UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
        ' The line loads in Qlv2 are also kept in MyW.QL under stage MyN.
        Call Array_TransferSingleRowToDoubleArray(Qlv2, MyW.QL, MyN)


        If MYST.UndrainedAnalysis = 3 Then
            HasWaterPres = True
        End If

        ' The net-water choice is read from soil case 0, while the water and flood factors below
        ' come from SoilCase1.
        needsNet = UseNetWaterMethod(MYST, TempUserCode.S(0))


        Dim F_Wave As Double = TempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MYST.Water.WavesAreFloodLoads, MYST.FloodSettings.IsCoastal)
        Dim F_Flood As Double = 1
        Dim F_FloodResist As Double = 1

        waveforce = TempUserCode.S(SoilCase1).ReturnFloodWallFactor(MYST.FloodSettings.IsCoastal, MYST.Water.WaterFlowAreFloodLoads)
        F_FloodResist = TempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MYST.FloodSettings.IsCoastal, MYST.Water.WaterFlowAreFloodLoads)
        ' F_Flood starts at 1, so the Min caps it at 1. An F_Wave of 1.3 gives 1, while 0.9 gives
        ' 0.9.
        F_Flood = Min(F_Wave, F_Flood)
        Call Place_TotalPres(MyN, MyW, QSL, QSR, MinEL_Surf, Dr_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, needsNet, HasWaterPres, F_Wave, F_Flood, waveforce, F_FloodResist, -1)

        Call Pass_WL_ToWall(MyW, MyN, QSL, QSR)


        ' Shear and moment both read QSL, QSR and Qlv2, so they must follow Place_TotalPres.
        Call Place_Shear(MyN, MyW, V1, V2, QSL, QSR, Qlv2, dxShear, Winst:=MyWinst)
        Dim MtempV As Double = Place_Moment(MyN, MyW, Mtemp, V1, V2, QSL, QSR, Qlv2, Winst:=MyWinst)


        Dim PFpas As Double, TempEp As Double
        Dim FSrot As Double, TempBy As Double
        Dim minToe As Double
        Dim iZmFree As Integer

        'Find Iex Zero Moment
        iZmFree = I_ZeroMoment(MyN, MyW.RES.iExc(MyN), MyW.Nd, Mtemp, Dr_Side)

        ' Fallback when no zero-moment node was found and both grounds sit at the same elevation
        ' above the active wall bottom. Take the node at that elevation (capped at the wall top).
        ' If the shear there and one node below both carry the driving side's sign, the node below
        ' becomes the zero-moment point and FoundByShear is set.
        If El1 = El2 And iZmFree < 0 Then
            If El1 > MYST.WallBottomActive Then


                Dim i1 As Integer = Find_iAtEL(MyW.RES.EL, Min(El1, MYST.WallTopActive))
                If Dr_Side <= 0 Then
                    If V1(i1 + 1) < 0 And V1(i1) <= 0 Then
                        iZmFree = i1 + 1
                        FoundByShear = True
                    End If
                Else
                    If V1(i1 + 1) > 0 And V1(i1) >= 0 Then
                        iZmFree = i1 + 1
                        FoundByShear = True
                    End If
                End If
            End If
        End If
        ' An index of 0 or below means no zero-moment point, and control falls to the failure
        ' branch.
        If iZmFree > 0 Then


            'set moment to zero below the zero moment point
            Call Set_Value(0, iZmFree, MyW.Nd, Mtemp)
            MYST.HasFailed = False


            ' Required embedment is the excavation elevation minus the zero-moment elevation. With
            ' excavation at 0.0 and zero moment at -8.0, Temp is 8.0.
            Temp = (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(iZmFree)) * 1
            Dim PFem As Double
            If FoundByShear = False Then
                If OptRecordXML Then
                    'add extra information about the procedure used to determine the embedment
                    Call MyXML.Add_SimpleText(" ")
                    Call MyXML.Add_SimpleText("Free earth method performed for stage: " & MyN & ", wall " & MyWinst.Name)
                    Call MyXML.Add_SimpleEqual("L", "toe.FS1", Math.Round(Temp, 3), DS.ProjectInfo.UnitL & " (required wall embedment for moments to balance out)")
                End If




                Try
                    If Temp = 0 Then Throw New DivideByZeroException()
                    ' The embedment factor is available over required. With the toe at -12.0 this
                    ' gives 12/8 = 1.5, and a zero Temp is routed to the catch, which sets 0.
                    PFem = (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(MyW.Nd)) / Temp
                    If OptRecordXML Then
                        Call MyXML.Add_SimpleEqual("L", "embedment", Math.Round(MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(MyW.Nd), 3), DS.ProjectInfo.UnitL & " (available wall embedment)")
                        Call MyXML.Add_TwoParameterFraction("FS", "embedment", "L", "embedment", "L", "toe.FS1", Math.Round(PFem, 3), " safety factor on available wall embedment.")
                    End If

                Catch ex As Exception
                    PFem = 0
                    If OptRecordXML Then
                        Call MyXML.Add_SimpleEqual("FS", "embedment", "0", " no embedment or required embedment is zero")
                    End If
                End Try
            Else
                ' When the point came from shear, required embedment is 0 and the embedment factor
                ' is 100, so the passive or rotation check normally sets the minimum.
                Temp = 0
                PFem = 100
            End If

            If MYST.Use_FS_PAS = True Then
                Try
                    ' TempEp has no initializer and so stays 0 unless this call fills it. It later
                    ' joins maxToe as a required-embedment candidate, and TempBy plays the same
                    ' role for the rotation check.
                    PFpas = Cant_FS_PAS(MyN, Dr_Side, MyW, Qlv2, 0, MyW.Nd, TempEp, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, needsNet, MYST.ToeFSpas_Fdr, MYST.ToeFSpas_Fres, OptRecordXML, MyXML, HasWaterLeft, MyWinst, DS.ProjectInfo)
                Catch ex As Exception
                    PFpas = 0
                End Try
                If FoundByShear Then
                    ' On the shear-found path the sign of the factor is dropped.
                    PFpas = Abs(PFpas)
                End If
            End If

            If MYST.Use_FS_ROT Then

                Try
                    FSrot = Cant_Toe_ROT(MyN, MyW, MYST, Dr_Side, MyW.Nd, Qlv2, MinEL_Surf, TempBy, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, needsNet, OptRecordXML, MyXML, HasWaterLeft, MyWinst, DS.ProjectInfo)
                    If OptRecordXML Then
                        Call MyXML.Add_SimpleText("Note: With free earth method a minimum rotational safety factor of 1.2 is suggested to obtain an equivalent FS=1.0")
                        Call MyXML.Add_SimpleText("      With service based designs and reasonable soil parameters a rotational safety factor of 1.5 is typically desirable.")
                    End If
                Catch ex As Exception
                    FSrot = 0
                End Try

                If FoundByShear Then
                    FSrot = Abs(FSrot)
                End If
            End If

            ' ToeFS is the smallest enabled factor and ReqToe the largest required embedment.
            ' Example: PFem 1.5, PFpas 1.3 and FSrot 1.8 with both checks on give ToeFS 1.3. A
            ' disabled check leaves its stage field untouched.
            minToe = PFem
            Dim maxToe As Double = Temp
            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = True Then

                minToe = Min(minToe, PFpas)
                MYST.ToeFSpas = PFpas

                maxToe = Max(maxToe, TempEp)
                minToe = Min(minToe, FSrot)

                MYST.ToeFSrot = FSrot
                maxToe = Max(maxToe, TempBy)
            End If
            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = False Then
                minToe = Min(minToe, PFpas)
                MYST.ToeFSpas = PFpas
                maxToe = Max(maxToe, TempEp)
            End If
            If MYST.Use_FS_PAS = False And MYST.Use_FS_ROT = True Then
                minToe = Min(minToe, FSrot)
                MYST.ToeFSrot = FSrot
                maxToe = Max(maxToe, TempBy)
            End If

            MYST.ToeFS = Math.Round(minToe, 3)
            MYST.ReqToe = Math.Round(maxToe, 2)
        Else
            'no solution was found
            MYST.HasFailed = True
            'still evaluate
            MYST.ReqToe = -1
            ' With no zero-moment point, ReqToe stays -1 and only the enabled passive and rotation
            ' checks set ToeFS. If neither is enabled, minToe is still 0 and ToeFS becomes 0.
            If MYST.Use_FS_PAS = True Then
                Try
                    PFpas = Cant_FS_PAS(MyN, Dr_Side, MyW, Qlv2, 0, MyW.Nd, TempEp, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, needsNet, MYST.ToeFSpas_Fdr, MYST.ToeFSpas_Fres, OptRecordXML, MyXML, HasWaterLeft, MyWinst, DS.ProjectInfo)
                Catch ex As Exception
                    PFpas = 0
                End Try

            End If
            If MYST.Use_FS_ROT Then
                Try
                    FSrot = Cant_Toe_ROT(MyN, MyW, MYST, Dr_Side, MyW.Nd, Qlv2, MinEL_Surf, TempBy, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, needsNet, OptRecordXML, MyXML, HasWaterLeft, MyWinst, DS.ProjectInfo)
                Catch ex As Exception
                    FSrot = 0
                End Try

            End If
            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = True Then

                minToe = PFpas
                MYST.ToeFSpas = PFpas
                minToe = Min(minToe, FSrot)
                MYST.ToeFSrot = FSrot
            End If
            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = False Then
                minToe = PFpas
                MYST.ToeFSpas = PFpas
            End If
            If MYST.Use_FS_PAS = False And MYST.Use_FS_ROT = True Then
                minToe = FSrot
                MYST.ToeFSrot = FSrot
            End If
            MYST.ToeFS = Math.Round(minToe, 3)
            If OptRecordXML Then
                Call MyXML.Add_SimpleEqual("FS", "embed.min", Math.Round(MYST.ToeFS, 3), " minimum available wall embedment safety factor.")
            End If
        End If

        ' Below the zero-moment node, shear and pressures are cleared so slope and deflection
        ' treat that part of the wall as unloaded. V1 keeps its value at the node itself.
        If iZmFree > 0 Then

            Dim Ld As Double
            'set Iex left force to zero after iexc
            Call Set_Value(0, iZmFree, MyW.Nd, V2)
            Ld = V1(iZmFree)
            Call Set_Value(0, iZmFree, MyW.Nd, V1)
            V1(iZmFree) = Ld

            ' Pressures are cleared whenever at least one node lies below the point.
            If iZmFree + 1 <= MyW.Nd Then

                QSR(iZmFree) = 0
                For i = iZmFree + 1 To MyW.Nd
                    QSL(i) = 0
                    QSR(i) = 0
                Next i
            End If

            ' A zero-moment node one below the surface index also has its V1 cleared.
            If iZmFree = 1 + MyW.RES.iSUR(MyN) Then V1(iZmFree) = 0

        End If

        'add updating wall stiffness...


        Call MOD_Walls.SetUpWallEI(MyW, MyN, Mtemp, MyU, DS, DS.GetWallSection(Windex, p3), DS.Staging(Windex).MyWall.UseRT_Wall, Windex, p3)


        ' Slope and then deflection integrate the truncated moment and shear, after SetUpWallEI
        ' has set the stiffness from that same moment.
        Call Place_CantSlope(MyN, MyW, Alpha, Mtemp, V1, V2, QSL, QSR, Qlv2, DS.ProjectInfo, Winst:=MyWinst)
        Call Place_CantDeflections(MyN, MyW, ELa, dx, Alpha, Mtemp, V1, V2, QSL, QSR, Qlv2, DS.ProjectInfo, Winst:=MyWinst)


        ' Results for stage MyN are copied out. MyW.dx receives the deflections in ELa, not the
        ' local dx array, which stays zero.
        For i = 0 To MyW.Nd
            MyW.RES.M(i, MyN) = Mtemp(i)
            MyW.RES.VI(i, MyN) = V1(i)
            MyW.RES.VJ(i, MyN) = V2(i)
            MyW.an(i, MyN) = Alpha(i)
            MyW.dx(i, MyN) = ELa(i)
        Next i

        If MYST.CALTRANS_Settings.UseCantileverDeflectionMethod = True Then
            ' The CALTRANS displacement adjustment runs only when ToeFSrot is at least 1. If the
            ' rotation check was off, that value is whatever the stage already held.
            If MYST.ToeFSrot >= 1 Then
                Call CALTRANS_AdjustCantileverWallDisplacements(MYST, MyW, Dr_Side, MyN)
            End If
        End If

        'Thease steps should be taken to limit all over shear stresses in the wall
        If MYST.LimitCantileverShear = True Then
            If iZmFree > 0 Then
                ' The shear cap is the largest |V2| from node 0 to one node below excavation,
                ' times the stage factor. Example: 20 with factor 1.5 gives 30. Below excavation,
                ' Dr_Side > 0 caps VI and VJ at +30; otherwise they are floored at -30. Only the
                ' stored results are clipped, after the deflections were computed.
                Dim maxAboveGrade As Double = 0
                For i = 0 To MyW.RES.iExc(MyN) + 1
                    maxAboveGrade = Max(maxAboveGrade, Abs(V2(i)))
                Next
                maxAboveGrade *= MYST.ShearLimitCantileveFactor
                If Dr_Side > 0 Then
                    For i = MyW.RES.iExc(MyN) + 1 To MyW.Nd
                        MyW.RES.VI(i, MyN) = Min(MyW.RES.VI(i, MyN), maxAboveGrade)
                        MyW.RES.VJ(i, MyN) = Min(MyW.RES.VJ(i, MyN), maxAboveGrade)
                    Next
                Else
                    For i = MyW.RES.iExc(MyN) + 1 To MyW.Nd
                        MyW.RES.VI(i, MyN) = Max(MyW.RES.VI(i, MyN), -maxAboveGrade)
                        MyW.RES.VJ(i, MyN) = Max(MyW.RES.VJ(i, MyN), -maxAboveGrade)
                    Next
                End If

            End If
        End If
    End Sub

End Module
