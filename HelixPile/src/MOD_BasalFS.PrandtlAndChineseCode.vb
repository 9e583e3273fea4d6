' Computes a basal heave factor of safety for one wall at one stage, by two methods that share the
' same setup. Each method reads the excavation depth from the stage's left and right ground
' surfaces and samples soil strength and unit weight at elevations below the wall bottom. It gets
' vertical stresses from SetVerticalStressesForBasal and returns the smallest ratio (qsup·Nq +
' c·Nc)/qdif. The Prandtl variant samples at fixed steps, uses depth-averaged properties and one
' stress pair. The Chinese-code variant samples at boring layer boundaries, uses point values and
' recomputes stresses at each elevation. Both write the deepest examined elevation to Dbase,
' append an FS line to tempECHO, and can log the derivation to MyXML.
Partial Module MOD_BasalFS

#Region "Basal Calculator"


    ''' <summary>
    ''' Calculate basal head factor of safety according to Prandtl for vertical walls
    ''' </summary>
    ''' <remarks> Backfill supported by wall and footings, dragging on the deepest soil layer.</remarks>
    Public Function Calculate_BasalFSIndex_Prandtl(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MyB As MOD_BoringClass.Boring, ByRef ST As MOD_StageClass.Stage, ByRef STF As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef Dbase As Double, ByRef UseCustomLineMode As Boolean,
                                                       ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        ' The result is the minimum FS over all sample depths below the active wall bottom. It is
        ' 1000 when the two surfaces are level or no samples exist, and 0 when the supporting
        ' vertical stress qsup is zero.
        Dim SoilsInLayer As Integer
        Dim I As Integer
        Dim tempvar1 As Double, tempvar4, tempvar5, tempvar6 As Double
        Dim tempmin As Double = -1
        Dim cavg() As Double, gavg() As Double, qavg() As Double
        Dim soilLayer As Integer = -1
        Dim tempS As MODsoils.Soil
        Dim WTleft, WTright As Double


        '13 ============================== 'BASAL FS
        'prior to any of this stuff we should fill the soil
        If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, MySoils, P3)

        ' Fills WTleft and WTright with the water elevations on each side at the wall position.
        ' The higher of the two later decides which samples switch to submerged unit weight.
        ST.GetLeftRightWaterElev(WTleft, WTright, MyWinst.X)

        ' calculate average soil properties up the current subgrade depth
        Dim LayerL As Integer = ST.SurfaceL.GetUpperBound(0) 'OK 7/9/14
        ' Despite the names, SLmin takes the higher of the left surface's last point and the right
        ' surface's first point, and SLmax takes the lower. SLmin is reused later as the running
        ' sample elevation.
        Dim SLmin As Double = Math.Max(ST.SurfaceL(LayerL).Y, ST.SurfaceR(0).Y)
        Dim SLmax As Double = Math.Min(ST.SurfaceL(LayerL).Y, ST.SurfaceR(0).Y)
        ' Hexc is never negative. It is zero when both sides stand at the same level, which sends
        ' control to the FS = 1000 branch.
        Dim Hexc As Double = SLmin - SLmax

        ' Sampling step in length units: 0.5 by default, 0.25 when UnitSystem is above 1.
        Dim IncreaseFactor As Double = 0.5
        If DS.ProjectInfo.UnitSystem > 1 Then IncreaseFactor = 0.25
        ' Counts the steps from the wall bottom down to the shallower of the model bottom and one
        ' excavation depth below the wall. Example: wall bottom -10, model bottom -30, Hexc 6
        ' gives max(-30, -16) = -16, so (−10 − −16)/0.5 = 12, which means 13 samples at -10, -10.5
        ' … -16. The Double is rounded to Integer on assignment.
        SoilsInLayer = (ST.WallBottomActive - Math.Max(DS.ProjectInfo.Bottom, ST.WallBottomActive - Hexc)) / IncreaseFactor
        ' The arrays start unassigned, so these ReDim calls just size them to SoilsInLayer + 1
        ' entries, one per sample elevation.
        ReDim Preserve cavg(SoilsInLayer)
        ReDim Preserve qavg(SoilsInLayer)
        ReDim Preserve gavg(SoilsInLayer)

        Dim Elevation() As Double
        ReDim Preserve Elevation(SoilsInLayer)

        'filling soil
        Dim caux() As Double
        ' Raw per-sample values. They start at zero and are filled in sample order, top down.
        ReDim caux(SoilsInLayer)
        Dim phiaux() As Double
        ReDim phiaux(SoilsInLayer)
        Dim gaux() As Double
        ReDim gaux(SoilsInLayer)

        ' define average soil properties by layer
        If Hexc > 0 Then

            ' Records which side stands higher: -1 for the left surface, +1 for the right. Because
            ' Hexc > 0 here, exactly one branch runs, and the value is handed to
            ' SetVerticalStressesForBasal.
            If ST.SurfaceL(LayerL).Y > ST.SurfaceR(0).Y Then
                soilLayer = -1
            ElseIf ST.SurfaceL(LayerL).Y < ST.SurfaceR(0).Y Then
                soilLayer = +1
            End If
            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Evaluate basal stability for stage " & ST.Name)
                MyXML.Add_SimpleEqual("H", "exc", Math.Round(Hexc, 3), MyI.UnitL & " excavation depth.")
                MyXML.Add_SimpleText("Examine soil layers from botom of wall to bottom of model, but limit to Hexc below.")
            End If

            Dim gwl_temp As Double

            ' Without soil zones, only the soil column at the wall's x is sampled. With zones,
            ' each property is the mean of the wall column and the column at the right surface's
            ' first point.
            If DS.SoilZones.Count = 0 Then
                For I = 0 To SoilsInLayer
                    ' get soil AT BOTTOM OF WALL
                    SLmin = ST.WallBottomActive - I * IncreaseFactor
                    ' SLmin steps down by IncreaseFactor each pass, so after the loop it holds the
                    ' deepest sampled elevation.
                    Elevation(I) = SLmin
                    tempS = ModMain.SoilAt_XYZ(MyN, MyW.RES.x, SLmin, ST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    caux(I) = tempS.c
                    phiaux(I) = tempS.FR
                    gaux(I) = tempS.gd
                    gwl_temp = Math.Max(WTleft, WTright)
                    ' At or below the higher water level, the dry unit weight is replaced by total
                    ' unit weight minus the first stage's water unit weight, scaled by ConvG.
                    If SLmin <= gwl_temp Then gaux(I) = (tempS.gt - DS.Staging(0).Water.g) * DS.ProjectInfo.ConvG
                    cavg(I) = Mod_Math.Array_FindAverage(caux, I)
                    qavg(I) = Mod_Math.Array_FindAverage(phiaux, I)
                    gavg(I) = Mod_Math.Array_FindAverage(gaux, I)
                Next
            Else
                Dim tempS2 As New MODsoils.Soil(False)
                For I = 0 To SoilsInLayer
                    ' get soil AT BOTTOM OF WALL
                    SLmin = ST.WallBottomActive - I * IncreaseFactor
                    Elevation(I) = SLmin
                    tempS = ModMain.SoilAt_XYZ(MyN, MyW.RES.x, SLmin, ST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    ' Second sample at the same elevation, taken at the x of the right surface's
                    ' first point.
                    tempS2 = ModMain.SoilAt_XYZ(MyN, ST.SurfaceR(0).X, SLmin, ST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    caux(I) = (tempS.c + tempS2.c) / 2
                    phiaux(I) = (tempS.FR + tempS2.FR) / 2
                    gaux(I) = (tempS.gd + tempS2.gd) / 2
                    gwl_temp = Math.Max(WTleft, WTright)
                    ' The submerged weight uses the mean of the two total unit weights.
                    If SLmin <= gwl_temp Then gaux(I) = ((tempS.gt + tempS2.gt) / 2 - DS.Staging(0).Water.g) * DS.ProjectInfo.ConvG
                    cavg(I) = Mod_Math.Array_FindAverage(caux, I)
                    qavg(I) = Mod_Math.Array_FindAverage(phiaux, I)
                    gavg(I) = Mod_Math.Array_FindAverage(gaux, I)
                Next
            End If

            ' .. and stresses
            Dbase = SLmin
            ' Dbase receives the last SLmin: the deepest sample, or the higher surface if the loop
            ' did not run. SoilsInLayer is -1 when the rounded step count is -1, leaving empty
            ' arrays, and FS is then set to 1000.
            If SoilsInLayer = -1 Then
                tempmin = 1000
            Else
                Dim qsup, qdif As Double
                ' qsup and qdif come back by reference, evaluated once at the wall bottom. Every
                ' sample in the loop below is checked against this same pair.
                SetVerticalStressesForBasal(soilLayer, ST.WallBottomActive, MyN, ST, DS, MyW, Hexc, MyB, MySoils, MyI, tempUserCode, WTleft, WTright, MyXML, OptRecordXML, qsup, qdif, tempvar4, tempvar5, MyWinst, P3)

                ' A zero qsup yields FS 0 and skips the ratio entirely.
                If qsup = 0 Then
                    tempmin = 0
                    If OptRecordXML Then MyXML.Add_SimpleEqual("set FS", "basal", "0", " since vertical stress is zero.")
                Else
                    Dim tempNq, tempNc, tempNg As Double
                    Dim FS_options(SoilsInLayer) As Double
                    ' minFS starts at 1000, so a sample is kept only if its FS is below 1000. If
                    ' none is, fsindex stays -1, the XML summary is skipped and tempmin keeps its
                    ' initial -1.
                    Dim minFS As Double = 1000
                    Dim fsindex As Integer = -1
                    Dim myF As New MOD_Footings.Footing(False)
                    For I = 0 To SoilsInLayer
                        ' Bearing factors come from the Footing helpers, driven by the
                        ' depth-averaged friction angle at sample I.
                        tempNq = myF.FOOT_Nq(qavg(I), False)
                        tempNc = myF.FOOT_Nc(qavg(I), False)
                        tempNg = myF.FOOT_Ng(0, qavg(I), False)

                        ' FIRST BASAL CHECK
                        FS_options(I) = (qsup * tempNq + DS.ProjectInfo.ConvC * cavg(I) * tempNc) / qdif
                        ' Example: qsup 100, Nq 1, ConvC 1, c 20, Nc 5.14, qdif 150 gives (100 +
                        ' 102.8)/150 ≈ 1.35. A zero qdif gives an infinite Double, which never
                        ' replaces minFS.
                        If FS_options(I) < minFS Then
                            fsindex = I
                            tempmin = FS_options(I)
                            minFS = tempmin
                        End If
                    Next
                    ' Only the governing sample is written out: its averaged c and phi, and the FS
                    ' fraction.
                    If OptRecordXML = True And fsindex >= 0 Then
                        MyXML.Add_SimpleEqual(Mod_Math.GREEK_Sigma, "v.eff", Math.Round(tempvar6, 3), MyI.UnitS & " effective vertical stress at excavation level (at subgrade).")
                        Dim tempL1(2) As String, tempL2(2) As String
                        Dim tempL3(2) As String, tempL4(2) As String
                        Dim tempL1b(1) As String, tempL2b(1) As String
                        Dim tempL3b(1) As String, tempL4b(1) As String

                        tempvar1 = cavg(fsindex)
                        MyXML.Add_SimpleText("Average shear and frictional strengths over depth of interest.")
                        MyXML.Add_SimpleEqual("S", "u.ave", Math.Round(tempvar1, MyI.RoundF), MyI.UnitC)
                        MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "ave", Math.Round(qavg(fsindex), 2), " deg.")
                        ' The fraction's terms are passed as parallel arrays of base text and
                        ' subscripts. The printed value is the rounded governing FS.
                        tempL1(0) = "Nc S" : tempL2(0) = "u.ave" : tempL1(1) = " + " & Mod_Math.GREEK_Sigma : tempL2(1) = "vt.RES" : tempL1(2) = "N" : tempL2(2) = "q"
                        tempL3b(0) = "" & Mod_Math.GREEK_Sigma : tempL4b(0) = "vt_Average" : tempL3b(1) = "+ q" : tempL4b(1) = "sur.ave"
                        MyXML.Add_FractionGeneric("FS", "basal", tempL3, tempL1, tempL2, tempL4, tempL1b, tempL3b, tempL4b, tempL2b, Math.Round(tempmin, 3), " (ignores 3D effects)")
                    End If
                End If

            End If

        Else
            ' With no height difference between the two surfaces there is no basal check, and 1000
            ' stands for an unlimited FS.
            tempmin = 1000
            MyXML.Add_SimpleEqual("FS", "basal", "1000", " set as firm layer or other condition encountered.")
        End If

        ' The echo line is appended on every path, including the 1000, 0 and -1 results.
        tempECHO = tempECHO & (MySpaceS & "* Basal Factor of Safety: FS= " & Math.Round(tempmin, 3) & vbCrLf)
        Return tempmin

    End Function


    ''' <summary>
    ''' Calculate basal head factor of safety according to Chinese code for vertical wall. This should be only used for PLANE STRESS
    ''' </summary>
    ''' <remarks> Backfill supported by wall and footings, dragging on the deepest soil layer.</remarks>
    Public Function Calculate_BasalFSIndex_ChineseCode(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MyB As MOD_BoringClass.Boring, ByRef ST As MOD_StageClass.Stage, ByRef STF As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef Dbase As Double, ByRef UseCustomLineMode As Boolean,
                                                       ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        ' Same setup as the Prandtl version, with three differences. Samples sit at boring layer
        ' boundaries between the wall bottom and the model bottom. Each sample uses the soil found
        ' at its own elevation, without averaging. Stresses are recomputed per elevation before
        ' the minimum FS is taken.
        Dim SoilsInLayer As Integer
        Dim I As Integer, iLayer As Integer
        Dim tempvar1 As Double, tempvar4, tempvar5, tempvar6 As Double
        Dim tempmin As Double = -1
        Dim cavg() As Double, uavg() As Double, gavg() As Double, qavg() As Double
        Dim soilLayer As Integer = -1
        Dim tempS As MODsoils.Soil
        Dim WTleft, WTright As Double


        '13 ============================== 'BASAL FS
        'prior to any of this stuff we should fill the soil
        If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, MySoils, P3)

        ' These water levels drive both the submerged-weight switch and every stress call below.
        ST.GetLeftRightWaterElev(WTleft, WTright, MyWinst.X)

        ' calculate average soil properties up the current subgrade depth
        Dim LayerL As Integer = ST.SurfaceL.GetUpperBound(0) 'OK 7/9/14
        Dim SLmin As Double = Math.Max(ST.SurfaceL(LayerL).Y, ST.SurfaceR(0).Y)
        Dim SLmax As Double = Math.Min(ST.SurfaceL(LayerL).Y, ST.SurfaceR(0).Y)
        Dim Hexc As Double = SLmin - SLmax

        SoilsInLayer = 0

        ' CHANGE 150727
        Dim Elevation As New List(Of Double)
        Dim Bottom = DS.ProjectInfo.Bottom
        ' Elevation lists the wall bottom, then each boring layer top that lies below the last
        ' added entry and above the model bottom, then the model bottom. Example: wall bottom -10,
        ' model bottom -40, layer tops 0, -5, -15, -25 give -10, -15, -25 (each less 1e-8) and
        ' -40.
        Elevation.Add(ST.WallBottomActive)
        For iLayer = 1 To MyB.MyLayers.Count - 1
            ' Layer 0 is skipped. Each accepted top is lowered by 1e-8 so the sample lands just
            ' under the boundary rather than exactly on it, and only tops below the previous entry
            ' are taken, so the list only descends.
            If MyB.MyLayers(iLayer).EL > Bottom And MyB.MyLayers(iLayer).EL < Elevation(Elevation.Count - 1) Then Elevation.Add(MyB.MyLayers(iLayer).EL - 1.0E-08)
        Next
        Elevation.Add(Bottom)

        ' The list always holds at least the wall bottom and the model bottom, so SoilsInLayer is
        ' at least 1 here.
        SoilsInLayer = Elevation.Count - 1
        ReDim Preserve cavg(SoilsInLayer)
        ReDim Preserve qavg(SoilsInLayer)
        ReDim Preserve gavg(SoilsInLayer)
        ReDim Preserve uavg(SoilsInLayer)
        'end change

        'filling soil
        Dim caux() As Double
        ReDim caux(SoilsInLayer)
        Dim phiaux() As Double
        ReDim phiaux(SoilsInLayer)
        Dim gaux() As Double
        ReDim gaux(SoilsInLayer)

        ' define average soil properties by layer
        If Hexc > 0 Then

            If ST.SurfaceL(LayerL).Y > ST.SurfaceR(0).Y Then
                soilLayer = -1
            ElseIf ST.SurfaceL(LayerL).Y < ST.SurfaceR(0).Y Then
                soilLayer = +1
            End If
            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Evaluate basal stability for stage " & ST.Name)
                MyXML.Add_SimpleEqual("H", "exc", Math.Round(Hexc, 3), MyI.UnitL & " excavation depth.")
                MyXML.Add_SimpleText("Examine each soil layer independetly from botom of wall to bottom of model, but limit to Hexc below.") 'EXTENDED
            End If


            Dim gwl_temp As Double

            If DS.SoilZones.Count = 0 Then
                For I = 0 To SoilsInLayer

                    ' get soil AT BOTTOM OF WALL
                    SLmin = Elevation(I)
                    ' Each pass samples exactly at Elevation(I), so the last pass leaves SLmin at
                    ' the model bottom, which then becomes Dbase.
                    tempS = ModMain.SoilAt_XYZ(MyN, MyW.RES.x, SLmin, ST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    caux(I) = tempS.c
                    phiaux(I) = tempS.FR
                    gaux(I) = tempS.gd
                    gwl_temp = Math.Max(WTleft, WTright)
                    If SLmin <= gwl_temp Then gaux(I) = (tempS.gt - DS.Staging(0).Water.g) * DS.ProjectInfo.ConvG
                    ' Point values rather than running averages: each elevation is judged only by
                    ' the soil found there.
                    cavg(I) = caux(I) 'CHANGE
                    qavg(I) = phiaux(I) 'CHANGE
                    gavg(I) = gaux(I) 'CHANGE
                Next
            Else
                Dim tempS2 As New MODsoils.Soil(False)
                For I = 0 To SoilsInLayer

                    ' get soil AT BOTTOM OF WALL
                    SLmin = Elevation(I)
                    tempS = ModMain.SoilAt_XYZ(MyN, MyW.RES.x, SLmin, ST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    ' Second column at the right surface's first point, averaged with the wall
                    ' column below.
                    tempS2 = ModMain.SoilAt_XYZ(MyN, ST.SurfaceR(0).X, SLmin, ST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    caux(I) = (tempS.c + tempS2.c) / 2
                    phiaux(I) = (tempS.FR + tempS2.FR) / 2
                    gaux(I) = (tempS.gd + tempS2.gd) / 2
                    gwl_temp = Math.Max(WTleft, WTright)
                    If SLmin <= gwl_temp Then gaux(I) = ((tempS.gt + tempS2.gt) / 2 - DS.Staging(0).Water.g) * DS.ProjectInfo.ConvG
                    cavg(I) = caux(I) 'CHANGE
                    qavg(I) = phiaux(I) 'CHANGE
                    gavg(I) = gaux(I) 'CHANGE
                Next
            End If

            ' .. and stresses
            Dbase = SLmin
            If SoilsInLayer = -1 Then
                tempmin = 1000
            Else
                Dim qsup, qdif As Double
                ' This first stress call is at the wall bottom, which equals Elevation(0). The
                ' zero-qsup test below looks only at this pair.
                SetVerticalStressesForBasal(soilLayer, ST.WallBottomActive, MyN, ST, DS, MyW, Hexc, MyB, MySoils, MyI, tempUserCode, WTleft, WTright, MyXML, OptRecordXML, qsup, qdif, tempvar4, tempvar5, MyWinst, P3)

                If qsup = 0 Then
                    tempmin = 0
                    If OptRecordXML Then MyXML.Add_SimpleEqual("set FS", "basal", "0", " since vertical stress is zero.")
                Else
                    Dim tempNq, tempNc, tempNg As Double
                    Dim FS_options(SoilsInLayer) As Double
                    Dim minFS As Double = 1000
                    Dim fsindex As Integer = -1
                    Dim myF As New MOD_Footings.Footing(False)
                    For I = 0 To SoilsInLayer

                        If OptRecordXML = True Then MyXML.Add_SimpleText("Examine basal stability for Elevation: " & Math.Round(Elevation(I), 3) & MyI.UnitL)

                        tempNq = myF.FOOT_Nq(qavg(I), False)
                        tempNc = myF.FOOT_Nc(qavg(I), False)
                        tempNg = myF.FOOT_Ng(0, qavg(I), False)

                        ' For deeper elevations, qsup and qdif are overwritten with stresses at
                        ' Elevation(I). Each FS therefore pairs the strength at that elevation
                        ' with the stresses there.
                        If I > 0 Then SetVerticalStressesForBasal(soilLayer, Elevation(I), MyN, ST, DS, MyW, Hexc, MyB, MySoils, MyI, tempUserCode, WTleft, WTright, MyXML, OptRecordXML, qsup, qdif, tempvar4, tempvar5, MyWinst, P3)

                        ' FIRST BASAL CHECK
                        FS_options(I) = (qsup * tempNq + DS.ProjectInfo.ConvC * cavg(I) * tempNc) / qdif
                        ' Each elevation gets its own XML block with its c, phi, Nc, Nq and FS,
                        ' written before the minimum is updated.
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleEqual(Mod_Math.GREEK_Sigma, "v.eff", Math.Round(tempvar6, 3), MyI.UnitS & " effective vertical stress at excavation level (at subgrade).")
                            Dim tempL1(2) As String, tempL2(2) As String
                            Dim tempL3(2) As String, tempL4(2) As String
                            Dim tempL1b(1) As String, tempL2b(1) As String
                            Dim tempL3b(1) As String, tempL4b(1) As String

                            tempvar1 = cavg(I)
                            MyXML.Add_SimpleText("Average shear and frictional strengths over depth of interest.")
                            MyXML.Add_SimpleEqual("S", "u", Math.Round(cavg(I), MyI.RoundF), MyI.UnitC)
                            MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "", Math.Round(qavg(I), 2), " deg.")
                            MyXML.Add_SimpleEqual("N", "c", Math.Round(tempNc, 3), " ")
                            MyXML.Add_SimpleEqual("N", "q", Math.Round(tempNq, 3), " ")
                            tempL1(0) = "Nc S" : tempL2(0) = "u" : tempL1(1) = " + " & Mod_Math.GREEK_Sigma : tempL2(1) = "vt.RES" : tempL1(2) = "N" : tempL2(2) = "q"
                            tempL3b(0) = "" & Mod_Math.GREEK_Sigma : tempL4b(0) = "vt_Average" : tempL3b(1) = "+ q" : tempL4b(1) = "sur.ave"
                            MyXML.Add_FractionGeneric("FS", "basal", tempL3, tempL1, tempL2, tempL4, tempL1b, tempL3b, tempL4b, tempL2b, Math.Round(FS_options(I), 3), " (ignores 3D effects)")
                        End If
                        ' Same minimum search as the Prandtl version: only values under 1000
                        ' replace it, and tempmin stays -1 if none do.
                        If FS_options(I) < minFS Then
                            fsindex = I
                            tempmin = FS_options(I)
                            minFS = tempmin
                        End If
                    Next
                    ' The governing elevation is reported last, repeating its strength values and
                    ' the FS fraction.
                    If OptRecordXML = True And fsindex >= 0 Then
                        MyXML.Add_SimpleText("Critical basal stability at Elevation: " & Math.Round(Elevation(fsindex), 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual(Mod_Math.GREEK_Sigma, "v.eff", Math.Round(tempvar6, 3), MyI.UnitS & " effective vertical stress at excavation level (at subgrade).")
                        Dim tempL1(2) As String, tempL2(2) As String
                        Dim tempL3(2) As String, tempL4(2) As String
                        Dim tempL1b(1) As String, tempL2b(1) As String
                        Dim tempL3b(1) As String, tempL4b(1) As String

                        tempvar1 = cavg(fsindex)
                        MyXML.Add_SimpleText("Average shear and frictional strengths over depth of interest.")
                        MyXML.Add_SimpleEqual("S", "u", Math.Round(cavg(fsindex), MyI.RoundF), MyI.UnitC)
                        MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "ave", Math.Round(qavg(fsindex), 2), " deg.")
                        tempL1(0) = "Nc S" : tempL2(0) = "u" : tempL1(1) = " + " & Mod_Math.GREEK_Sigma : tempL2(1) = "vt.RES" : tempL1(2) = " + 0.5 Ng H" & Mod_Math.GREEK_GAMMA : tempL2(2) = "ave"
                        tempL3b(0) = "" & Mod_Math.GREEK_Sigma : tempL4b(0) = "vt_Average" : tempL3b(1) = "+ q" : tempL4b(1) = "sur.ave"
                        MyXML.Add_FractionGeneric("FS", "basal", tempL3, tempL1, tempL2, tempL4, tempL1b, tempL3b, tempL4b, tempL2b, Math.Round(tempmin, 3), " (ignores 3D effects)")
                    End If
                End If

            End If

        Else
            ' Level surfaces on both sides give FS 1000 without any sampling.
            tempmin = 1000
            MyXML.Add_SimpleEqual("FS", "basal", "1000", " set as firm layer or other condition encountered.")
        End If

        ' Appended on every path, so the echo always ends with the returned value.
        tempECHO = tempECHO & (MySpaceS & "* Basal Factor of Safety: FS= " & Math.Round(tempmin, 3) & vbCrLf)
        Return tempmin

    End Function


#End Region

End Module
