' Computes, for one stage and one wall, the design tension in each active soil-reinforcement
' support on the excavated side, and writes every step of the working to an XML calculation
' report. The work starts with excavation levels, the support lists and stage-wide values: an
' optional surcharge-only pressure copy, an optional seismic thrust line, and averaged
' reinforcement factors. A loop then processes the supports in list order. It carries the top of
' each tributary zone and the grid indexes iA and ib from one support to the next. The first entry
' is treated as the top zone and the last as the zone reaching the wall bottom. For each support,
' a per-support method code selects one of three tension formulas. For supports on this wall, the
' wall soil reaction is rescaled and the tension, reaction and strain are stored. A final pass
' records where each reinforcement crosses an inclined line drawn from the wall bottom.
Option Explicit On
Imports HelixPile.Mod_Math
Imports HelixPile.MODsoils
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_WallResults

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple

#Region "Drive MSE Coherent and Stiffness methods"
        ''' <summary>
        ''' Results go back into the shared objects rather than a return value: MSE_Eccentricity,
        ''' MSE_DirectFSsliding, SoilReinfResults (Tsimple, eStrain, Linteresect) on DS.Supports,
        ''' and the soil reaction on MyW. Fx and FxST are set only when OptPassReactionsToSupports
        ''' is True. The side sign produced by SetExcavationLevelsAndIndexes drives every left/right
        ''' choice: values of zero or below mean the left side, and positive values mean the right
        ''' side.
        ''' </summary>
        Public Shared Sub DriveMSE_CoherentAndStiffnessMethod(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef SP As List(Of Support), MyB As Boring, ByRef SL As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef Windex As Integer, SkipKaCalcs As Boolean, ByRef UseCustomLineMode As Boolean, ByRef MyXML As MyXML_Result, ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef SoilCase1 As Integer, OptPassReactionsToSupports As Boolean)
            ' Support type codes 8, 9 and 10 are the reinforcement kinds gathered here; later code
            ' treats type 8 separately, as strips or grids.
            Dim SupTypeMSE As New List(Of Integer)
            SupTypeMSE.Add(8)
            SupTypeMSE.Add(9)
            SupTypeMSE.Add(10)
            Dim MSEreinfList As New List(Of Integer)
            ' Runs before any support lookup so that the coefficients stored on MyW for the
            ' stage's drive side are current when later steps read them.
            Call Drive_Ka(MyN, MyW, ST.DR_Side)

            ' The full list of matching supports serves only two purposes: the emptiness test
            ' below and the count comparison that enables the local moment-arm branch.
            MSEreinfList = DS.ReturnSupportList(Windex, SupTypeMSE, MyN, True, False, DS.Staging(Windex).S(MyN).DR_Side)

            If MSEreinfList.Count <> 0 Then
                Dim MSEreinfListLOWEST As New List(Of Integer)
                ' This second list differs only by the extra True flag. It is the list that every
                ' later loop walks, so if it comes back empty the sub returns with no support
                ' results changed.
                MSEreinfListLOWEST = DS.ReturnSupportList(Windex, SupTypeMSE, MyN, True, True, DS.Staging(Windex).S(MyN).DR_Side)
                If MSEreinfListLOWEST.Count = 0 Then Exit Sub 'no active MSE supports found!

                If Windex = 1 AndAlso MyN = 5 Then
                    Windex = Windex
                End If

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(" ")

                Dim tempTOPind, tempBottomIndT, tempWBindex As Integer
                tempTOPind = 0
                tempBottomIndT = 0
                tempWBindex = 0
                Dim sinT As Double
                sinT = Math.Sin(AlphaSur)

                MyXML.Add_SimpleText(" ")
                Dim EL_TopActive, EL_BottomActive, hD As Double
                ' Fills the two active elevations, the excavation height and three indexes by
                ' reference; tempWBindex from here is the side sign used throughout.
                Call MOD_DeepCalculator.SetExcavationLevelsAndIndexes(ST, MyW, EL_TopActive, EL_BottomActive, hD, tempWBindex, tempBottomIndT, tempTOPind)

                ' A zero excavation height means there is nothing to retain, so the sub exits
                ' before any report lines for supports are written.
                If hD = 0 Then Exit Sub
                Dim hT As Double
                ' hD is replaced by the height from the bottom active level down to the wall
                ' bottom. From here on, hD is the height used by every averaging, zb,
                ' wall-stiffness and failure-line step.
                hT = EL_BottomActive - ST.WallBottomActive
                hD = hT
                'hd is height of the wall excavated portion at the side being excavated!
                Dim iYielded As Integer
                ' The grid index at the wall bottom is where the base vertical stress is read just
                ' below.
                iYielded = Find_iAtEL(MyW.RES.EL, ST.WallBottomActive)
                'find the yield EL assumed by Jaky which is at the base of the bottom excavation stage!
                Dim Ko As Double
                ' Despite its name, Ko is read from the SvL or SvR arrays at the wall-bottom
                ' index. The stiffness methods later report it as the maximum base vertical
                ' stress, and the cohesion factor divides by it.
                If tempWBindex < 0 Then 'for excavation of side 1 (i.e. left side MyW.SvL)
                    Ko = MyW.SvL(iYielded, MyN)
                Else
                    Ko = MyW.SvR(iYielded, MyN)
                End If
                MyXML.Add_SimpleText("MSE Method Reinforcement Pressure Calculations")

                Dim dmin, EL_ShearArm As Double
                ' dmin is the step length used to integrate vertical stress along the
                ' reinforcement and to build the base line: 1.0 in unit system 1 and 0.5 in the
                ' others.
                dmin = 1.0#
                If DS.ProjectInfo.UnitSystem > 1 Then dmin = 0.5

                Dim ALPHA As Double = AlphaSur
                Dim DL As Double
                ' The height grows with the backfill slope. For hT = 10 and tan α = 0.2, the extra
                ' part is 0.3·10·0.2/(1 − 0.06) = 0.638, so DL = 10.638. For a flat backfill, DL
                ' equals hT.
                DL = hT + Math.Tan(ALPHA) * 0.3 * hT / (1.0# - 0.3 * Math.Tan(ALPHA))
                ' EL_ShearArm is the reference top from which depth is measured for supports on
                ' this wall in the coherent method.
                EL_ShearArm = ST.WallBottomActive + DL
                'position of shear arm high of the drive zone truncated depending on the slope of the backfill!

                Dim iA, tempRst, ib, bottomZI As Integer
                ' iA and ib are reused and overwritten inside the support loop, so their starting
                ' values are kept in tempRst (bottom active level) and bottomZI (wall bottom).
                iA = Find_iAtEL(MyW.RES.EL, EL_BottomActive)
                tempRst = iA
                ib = Find_iAtEL(MyW.RES.EL, ST.WallBottomActive)
                bottomZI = ib
                Dim MSE_CoherentF_NAME As Double
                ' The drive-earth factor of the first code-set entry is used only to report a
                ' load-combination line and to scale the service strain at the end of the loop.
                MSE_CoherentF_NAME = tempUserCode.S(0).F_DriveEarth
                Dim GROUND_XS_DRIVE(), GROUND_YS_DRIVE() As Double
                ' These ground profile arrays feed the seismic slice surface built for
                ' coherent-method supports.
                Call SlidingSurface.SetGroundSurfaceArray(MyN, DS, GROUND_XS_DRIVE, GROUND_YS_DRIVE, True)

                Dim MSEcoherentPressures As New WallResults
                Dim CALC_QposCoherent As Boolean = False
                ' One preferred-method code per support is collected so that the surcharge-only
                ' pressure copy is built only if at least one support uses method 1.
                Dim ListTempCoherent As New List(Of Integer) 'holds the preferred MSE method of each support
                For Each i As Integer In MSEreinfListLOWEST
                    ListTempCoherent.Add(ST.GetMSEpreferredMethod(DS.Supports(i).Type))
                Next
                If ListTempCoherent.Contains(1) Then
                    CALC_QposCoherent = True

                End If

                If CALC_QposCoherent Then
                    Dim qMSExml As New MyXML_Result
                    Dim NLcomps, NCmax As Integer
                    NLcomps = DS.GetNumberOfStages
                    NCmax = MyW.GetNd
                    ' The copy is sized to the stage count and the node count of MyW, then filled
                    ' from MyW, so that placing surcharges below leaves MyW's own arrays
                    ' untouched.
                    MSEcoherentPressures.RedimWallResults(NLcomps, NCmax)
                    MyW.CopyTo(MSEcoherentPressures, True, True, True, True)

                    ' The two Qpres arrays are recreated, so they start at zero. After the next
                    ' call they hold only the horizontally loading surcharges, which the coherent
                    ' branch later sums over each zone.
                    MSEcoherentPressures.QpresI = New Double(MyW.GetNd, NLcomps) {}
                    MSEcoherentPressures.QpresJ = New Double(MyW.GetNd, NLcomps) {}

                    Call MOD_DeepCalculator.PlaceHorizontallyLoadingSurchargesOnlyOnWall(MyN, MSEcoherentPressures, ST, MyB, DS.ProjectInfo, ST.Water, True, False, False, tempWBindex, Windex, SL, DS, tempUserCode, UseStandardFactorB, StandardFactor, False, Nothing, SoilCase1, False, True, False, False, False, False, DS.UseCustomLineMode, vbTab, qMSExml, False, False, 0, Winst, DS.GetWallSection(Windex, P3), MyScratch, P3, False, False)
                End If

                Dim RTlineEQ_PTL As RT_Line
                Dim PressureEQ, PressureFulData As Double
                ' Seismic thrust is built only when the stage enables it, at least one
                ' acceleration component is non-zero, and the code set's seismic factor is
                ' positive. Otherwise PressureEQ stays 0, and that zero is the test that switches
                ' off every seismic addition further down.
                If DS.Staging(Windex).S(MyN).EQ_Use Then
                    If DS.Staging(Windex).S(MyN).EQ_ax <> 0.0# Or DS.Staging(Windex).S(MyN).EQ_ay <> 0.0# Then
                        If tempUserCode.S(0).F_EQ > 0.0# Then
                            ' The thrust line set at the reinforcement edge is kept for the whole
                            ' loop, both for the per-support force at each support level and for
                            ' the extra seismic tension added to Tsimple.
                            RTlineEQ_PTL = MSE_SetRlineAtEdge(MyN, DS, MyI, ST, Windex, tempWBindex, P3, SL, tempUserCode, GWT, MyW, SoilCase1, UseStandardFactorB, StandardFactor, False)

                            Dim yCalc As Double
                            yCalc = AlphaSur
                            If UseSingleAlpha = False Then Windex = Windex
                            PressureEQ = SeismicWallResultCalculator.CALC_EQ_R_MononobeEC8_RT_LINE(MyN, tempWBindex, RTlineEQ_PTL, ST, DS.Staging(Windex).Water, DS.ProjectInfo, ST.EQ_kFlag, yCalc, Nothing, vbTab, False, Nothing, DS.Staging(Windex).MyWall, SL)

                            ' The seismic pressure is scaled by the code set's seismic factor
                            ' after the call; the first point of the line's yp array is kept as a
                            ' reference passed to the exact seismic split later.
                            PressureEQ = PressureEQ * tempUserCode.S(0).F_EQ  'LRFD earth factor may not be applicable for this load!
                            PressureFulData = RTlineEQ_PTL.yp(0)
                        End If
                    Else
                        RTlineEQ_PTL = Nothing
                    End If
                End If
                Dim AVE_PHIg As Double
                ' A single φg value for all supports, averaged over the processed list using the
                ' excavation height; both stiffness methods pass it to their tension formula.
                AVE_PHIg = MSE_PHIg(MSEreinfListLOWEST, DS, P3, hD, MyXML, MyN)

                Dim RS_AVGt, AVEsLOC As Double 'needed for AASHTO stiffness method!
                ' The global average stiffness enters only the facing-stiffness factor in method
                ' 3.
                RS_AVGt = MSE_returnAverageRstiffnessGlobal(MSEreinfListLOWEST, DS, hD, P3, MyXML, MyN)

                ' The average local stiffness is the divisor for each support's own stiffness in
                ' the method 3 local-stiffness factor.
                AVEsLOC = MSE_ReturnAverageLocalStiffness(MSEreinfListLOWEST, MyN, MyW, DS, hD, P3, Windex, DS.Staging(Windex).S(MyN).DR_Side, ST, EL_BottomActive, MyXML)

                MyXML.Add_SimpleEqual(GREEK_PHI, "g", Math.Round(AVE_PHIg, 3), " for MSE walls per AASHTO")
                MyXML.Add_SimpleEqual("s", "loc.ave", Math.Round(AVEsLOC, 3), " average local stiffness")

                Dim counT, lastCountV1 As Integer
                counT = -1
                lastCountV1 = MSEreinfListLOWEST.Count - 1
                Dim EL_Top_tempV1, EL_bot_tempV1 As Double
                EL_Top_tempV1 = 0.0#

                For Each locI As Integer In MSEreinfListLOWEST
                    counT += 1
                    ' The support starts from a clone of the stage's generic pressure envelope; a
                    ' type 8 support switches to the wire-grid or strip envelope, depending on the
                    ' flag on its steel-strip record.
                    Dim MYpHorEnvelope As New MSEcoherentMethodPressureEnvelope
                    'For MSE walls the PHIgo factor is redefined. We assume MSE walls comprise of standard steel strip type members as well as GRID walls.
                    'For MSE steel strip walls PHI g shall be taken as 1.2 times the peak force acting based on tributary area.
                    'for a typical uniform reinforcement pattern PHIgo= 1.2 which coincides with AASHTO spec for "back face reinforcement soil blocks"
                    'The tributary area concept shall not be used to redistribute PHIg and the PHIg calculated for the layer at considered center of tributary height
                    'AASHTO for MSE GRID wall mass multiplies by 1.0+0.015*depth 
                    MYpHorEnvelope = DS.Staging(Windex).S(MyN).MSEenvelope_Generic.Clone
                    ' Eccentricity starts at 0 and the direct sliding factor at −1 for this stage.
                    ' Only the coherent branch overwrites them, so −1 remains for supports handled
                    ' by the other methods.
                    DS.Supports(locI).MSE_Eccentricity(MyN) = 0.0#
                    DS.Supports(locI).MSE_DirectFSsliding(MyN) = -1.0#
                    If DS.Supports(locI).Type = 8 Then
                        If P3.SteelStrips(DS.Supports(locI).Index).Is_SteelGrid Then
                            MYpHorEnvelope = DS.Staging(Windex).S(MyN).MSEenvelope_WireGrids.Clone
                        Else
                            MYpHorEnvelope = DS.Staging(Windex).S(MyN).MSEenvelope_Strips.Clone
                        End If
                    End If
                    Dim ixMSEstage As Integer
                    ' The support's elevation index on MyW's grid. It is used for the water force,
                    ' the active thrust and the soil-parameter lookups, even when the support
                    ' belongs to another wall.
                    ixMSEstage = Find_iAtEL(MyW.RES.EL, DS.Supports(locI).Z)

                    MyXML.Add_SimpleEqual("Examine support at EL", locI, Math.Round(DS.Supports(locI).Z, 3), DS.ProjectInfo.UnitL)
                    Dim sigv1, sum, sigVeff, Kj, BAcT1 As Double
                    Dim Wall_IX As Integer 'uset to find MSE reinforcement elevation from the wall active EL to the bottom of the layers
                    sigv1 = 0.0#
                    sum = 0.0#
                    ' Both angles default to a right angle and the friction value to zero; the
                    ' branches below overwrite ALPHa0 and the friction value, while BL0 keeps its
                    ' default and is passed on to the slice force.
                    Dim BL0 As Double = Math.PI * 0.5
                    Dim ALPHa0 As Double = Math.PI * 0.5
                    Dim SourFRinit As Double = 0.0#
                    ' A support on this wall reads stresses, friction and wall angle from MyW at
                    ' its own index; a support on another wall reads them from that wall's results
                    ' at the index found on that wall's elevation grid.
                    If DS.Supports(locI).WallIndex = Windex Then
                        Call MSE_SetSupportKoV1svb(MyW, MyN, DS.Supports(locI), ixMSEstage, sigv1, sigVeff, Kj, DS.ProjectInfo, MyXML)
                        If tempWBindex <= 0 Then 'for left excavation
                            SourFRinit = MyW.SpLJ(ixMSEstage).Fr(MyN)
                            ALPHa0 = MyW.BL(ixMSEstage)
                            ' BAcT1 is the x of the drive-side surface edge at the wall: the last
                            ' left surface point for left excavation, or the first right point for
                            ' right excavation. It is the start of the stress integration and the
                            ' edge about which moments are taken.
                            BAcT1 = DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).X
                        Else
                            SourFRinit = MyW.SpRJ(ixMSEstage).Fr(MyN)
                            ALPHa0 = MyW.BR(ixMSEstage)
                            BAcT1 = DS.Staging(Windex).S(MyN).SurfaceR(0).X 'use zero leg!
                        End If
                    Else
                        Wall_IX = Find_iAtEL(DS.WallResult(DS.Supports(locI).WallIndex).RES.EL, DS.Supports(locI).Z)
                        Call MSE_SetSupportKoV1svb(DS.WallResult(DS.Supports(locI).WallIndex), MyN, DS.Supports(locI), Wall_IX, sigv1, sigVeff, Kj, DS.ProjectInfo, MyXML)
                        If tempWBindex <= 0 Then 'for left excavation
                            SourFRinit = DS.WallResult(DS.Supports(locI).WallIndex).SpLJ(Wall_IX).Fr(MyN)
                            ALPHa0 = DS.WallResult(DS.Supports(locI).WallIndex).BL(Wall_IX)
                            BAcT1 = DS.Staging(DS.Supports(locI).WallIndex).S(MyN).SurfaceL(DS.Staging(DS.Supports(locI).WallIndex).S(MyN).SurfaceL.GetUpperBound(0)).X
                        Else
                            SourFRinit = DS.WallResult(DS.Supports(locI).WallIndex).SpRJ(Wall_IX).Fr(MyN)
                            ALPHa0 = DS.WallResult(DS.Supports(locI).WallIndex).BR(Wall_IX)
                            BAcT1 = DS.Staging(DS.Supports(locI).WallIndex).S(MyN).SurfaceR(0).X
                        End If
                    End If

                    MyXML.Add_SimpleText("Basic stresses-parameters at support elevation at wall:")
                    MyXML.Add_SimpleEqual("K", "o", Math.Round(Kj, 3), " from Jacky")
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(sigVeff, MyI.RoundF + 1), " effective vertical stress")
                    MyXML.Add_SimpleEqual("v", "1", Math.Round(sigv1, MyI.RoundF), MyI.UnitWL & " approx. weight over reinforcement")

                    Dim x1, el1 As Double
                    ' x1 is the far end of the reinforcement, found by subtracting the horizontal
                    ' projection of its full length. For X = 0, a total length of 8 and angle 0,
                    ' x1 = −8.
                    x1 = DS.Supports(locI).X - (DS.Supports(locI).Lfix + DS.Supports(locI).Lfree) * Math.Cos(RAD(DS.Supports(locI).Angle))
                    el1 = DS.Supports(locI).Z
                    Dim yavg, yradj As Double
                    yavg = 0.0#
                    Dim tempMyW As WallResults
                    If DS.Supports(locI).WallIndex = Windex Then
                        tempMyW = MyW
                    Else
                        tempMyW = DS.WallResult(DS.Supports(locI).WallIndex)
                    End If

                    ' The top of the first tributary zone is the lower of the wall's active top
                    ' and its drive-side surface elevation.
                    yradj = DS.Staging(DS.Supports(locI).WallIndex).S(MyN).WallTopActive
                    If tempWBindex <= 0 Then
                        yradj = Math.Min(yradj, DS.Staging(DS.Supports(locI).WallIndex).S(MyN).GetSurfaceELleft())
                    Else
                        yradj = Math.Min(yradj, DS.Staging(DS.Supports(locI).WallIndex).S(MyN).GetMaxSurfaceELright())
                    End If
                    ' Each zone runs from the previous midpoint to the midpoint with the next
                    ' support, and the last zone runs to the wall bottom. For supports at 10, 8
                    ' and 6 with the wall bottom at 5, the zone boundaries fall at 9 and 7, and
                    ' the last zone ends at the wall-bottom index. With a single support, this
                    ' first branch runs, ib keeps its pre-loop wall-bottom index, and yavg stays
                    ' 0.
                    If counT = 0 Then
                        iA = 0 'top Active EL
                        EL_Top_tempV1 = yradj
                        If lastCountV1 > 0 Then
                            yavg = 0.5 * (el1 + DS.Supports(MSEreinfListLOWEST(counT + 1)).Z) ' reinforcement tributary zone elevations
                            ib = Find_iAtEL(tempMyW.RES.EL, yavg)
                        End If
                    ElseIf counT = lastCountV1 Then
                        ib = bottomZI
                        yavg = 0.5 * (ST.WallBottomActive + DS.Supports(MSEreinfListLOWEST(counT)).Z) 'reinforcement tributary zone elevations
                    Else
                        yavg = 0.5 * (el1 + DS.Supports(MSEreinfListLOWEST(counT + 1)).Z)
                        ib = Find_iAtEL(tempMyW.RES.EL, yavg)
                    End If
                    ' Zone height from the grid elevations at iA and ib; method 3 divides the
                    ' support stiffness by it to get stiffness per unit height.
                    EL_bot_tempV1 = MyW.RES.EL(iA) - MyW.RES.EL(ib)

                    MyXML.Add_SimpleEqual("Top zone EL", "tp." & locI, Math.Round(MyW.RES.EL(iA), 3), MyI.UnitL)
                    MyXML.Add_SimpleEqual("Bottom zone EL", "b." & locI, Math.Round(MyW.RES.EL(ib), 3), MyI.UnitL)
                    MyXML.Add_TwoParameterSubtract(GREEK_DELTA_CAP, "z", "El", "tp." & locI, "El", "b" & locI, Math.Round(EL_bot_tempV1, 3), MyI.UnitL)

                    Dim RTlineB0 As RT_Line
                    ' The base line runs horizontally at the support elevation from the support's
                    ' X to x1, in steps of dmin, and carries soil and surcharge data for the
                    ' weight, moment and base resistance calls.
                    RTlineB0 = MSE_SetBaseRTline(MyN, DS.Supports(locI).X, x1, dmin, el1, SL, DS, Windex, ST, GWT, tempUserCode, P3, MyW, tempWBindex)
                    Dim locCoherent As Boolean
                    locCoherent = False
                    Call MSE_PassSurchargesToRTline(RTlineB0, MyN, ST, DS.MyWall(Windex), DS, P3, 1.0#, MyW, Windex, GWT, SL, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, False, tempWBindex, locCoherent)

                    Dim Wnet, WnetMom As Double
                    Wnet = 0.0#
                    WnetMom = 0.0#
                    ' Sums the weight and vertical surcharge on the base line, and their moment
                    ' about the support's X, with a factor of 1.0.
                    Call RT_LineCalculateWnetAndMoments(RTlineB0, MyN, DS.Supports(locI).X, WnetMom, Wnet, 1.0#)
                    MyXML.Add_SimpleEqual("Resisting moment from weight and vertical surcharge M", "res.w", Math.Round(WnetMom, MyI.RoundM), MyI.UnitM & "/" & MyI.UnitL)
                    MyXML.Add_SimpleEqual("Resisting force from weight and vertical surcharge " & GREEK_Sigma_CAP & "F", "res.w", Math.Round(Wnet, MyI.RoundM), MyI.UnitF & "/" & MyI.UnitL)

                    Dim Mq, Yq As Double
                    ' The line-load force and moment on the base line are only reported; they do
                    ' not enter the net moment.
                    Call RT_LineCalculateQYLinetForceAndMoments(RTlineB0, MyN, DS.Supports(locI).X, Mq, Yq)
                    MyXML.Add_SimpleEqual("Resisting moment from line load surcharge M", "res.y.QL", Math.Round(Mq, MyI.RoundM), MyI.UnitM & "/" & MyI.UnitL)
                    MyXML.Add_SimpleEqual("Resisting force from line load surcharge F", "y.QL", Math.Round(Yq, MyI.RoundM), MyI.UnitF & "/" & MyI.UnitL)


                    Dim PHIgoGOOD As Boolean = True
                    Dim SigVedge, SigVave As Double
                    SigVedge = 0.0#
                    SigVave = 0.0#
                    Dim UseLocalMSEphiGO As Boolean
                    UseLocalMSEphiGO = False
                    ' The local moment-arm branch is used only when every active support is in the
                    ' processed list, a single surface angle is used, and that angle is zero. In
                    ' that case only the edge stress is computed and the arm is half the
                    ' horizontal projection.
                    If MSEreinfListLOWEST.Count = MSEreinfList.Count AndAlso (UseSingleAlpha And AlphaSur = 0.0#) Then
                        UseLocalMSEphiGO = True
                        'all reinforcement elevations are evaluated
                    End If

                    Dim tempEXendInd As Double
                    If UseLocalMSEphiGO Then
                        sum = 0.0#
                        ' For a total length of 10 at 15°, the arm is 10·0.966/2 = 4.83.
                        tempEXendInd = (DS.Supports(locI).Lfix + DS.Supports(locI).Lfree) * Math.Abs(Math.Cos(RAD(DS.Supports(locI).Angle))) / 2.0#

                        Dim tempMaxInt As Integer
                        Dim waterZedge, uEdge As Double
                        ' The water level and pore pressure are taken at the wall-side edge x, and
                        ' SVE returns the effective vertical stress at the support elevation
                        ' there.
                        waterZedge = Water_EL(MyN, BAcT1, DS, tempMaxInt, DS.Staging(0).S(MyN))
                        uEdge = Water_UatXYZ(MyN, DS, BAcT1, waterZedge, EL_BottomActive, DS.ProjectInfo)
                        SigVedge = SVE(P3.Slabs, MyN, BAcT1, DS.Supports(locI).Z, waterZedge, uEdge, MyB, True, DS.ProjectInfo.UnitSystem, SL, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)

                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.edge", Math.Round(SigVedge, MyI.RoundF + 1), MyI.UnitS & " at edge of reinforcement")

                        MyXML.Add_SimpleEqual("Moment arm", "1", Math.Round(tempEXendInd, 3), MyI.UnitL)

                    Else
                        Dim tempMinInt As Integer
                        ' CInt rounds the number of integration steps to the nearest whole number
                        ' (half values go to the even integer), so a 8.3 length with dmin 1.0
                        ' gives 8 steps. With zero steps the loop is skipped, sum stays 0, and the
                        ' arm falls back to half the length.
                        tempMinInt = CInt(Math.Abs(x1 - BAcT1) / dmin)

                        Dim mom, x11, SigV11, FDIST As Double
                        Dim VAVI, waterZint As Double
                        Dim sigV1f As Double 'sigma effective vertical 
                        Dim tempWaterElevation As Integer

                        x11 = BAcT1
                        mom = 0.0#
                        VAVI = 0.0#
                        waterZint = Water_EL(MyN, BAcT1, DS, tempWaterElevation, DS.Staging(0).S(MyN))
                        VAVI = Water_UatXYZ(MyN, DS, BAcT1, waterZint, el1, DS.ProjectInfo)
                        sigV1f = SVE(P3.Slabs, MyN, BAcT1, el1, waterZint, VAVI, MyB, True, DS.ProjectInfo.UnitSystem, SL, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                        sum = 0.0#
                        Dim Increm As Double
                        ' Trapezoidal integration of vertical stress from the wall edge out to x1.
                        ' sum collects the force, and mom collects its moment about BAcT1 as a
                        ' rectangle part plus a triangle part for the stress change across each
                        ' step.
                        For K As Integer = 1 To tempMinInt
                            Increm = BAcT1 + (x1 - BAcT1) * K / tempMinInt
                            waterZint = Water_EL(MyN, Increm, DS, tempWaterElevation, DS.Staging(0).S(MyN))
                            VAVI = Water_UatXYZ(MyN, DS, Increm, waterZint, el1, DS.ProjectInfo)
                            SigV11 = SVE(P3.Slabs, MyN, Increm, el1, waterZint, VAVI, MyB, True, DS.ProjectInfo.UnitSystem, SL, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                            ' For a step from 0 to 1 with stresses 10 then 16, FDIST is 0.5·1·26 =
                            ' 13. The rectangle adds 0.5·1·10 = 5 to mom, and the triangle adds
                            ' (1/3)·0.5·6 = 1.0, so the arm is 6/13 = 0.46.
                            FDIST = 0.5 * Math.Abs(x11 - Increm) * (SigV11 + sigV1f)
                            mom = mom + Math.Abs(BAcT1 - (0.5 * (x11 + Increm))) * Math.Abs(x11 - Increm) * sigV1f
                            mom = mom + Math.Abs(BAcT1 - (x11 + (Increm - x11) / 3.0#)) * Math.Abs(0.5 * (x11 - Increm)) * (SigV11 - sigV1f)
                            sum = sum + FDIST
                            x11 = Increm
                            sigV1f = SigV11
                        Next
                        If sum <> 0 Then
                            ' The arm is the distance of the resultant vertical load from the wall
                            ' edge; mom divided by sum.
                            tempEXendInd = mom / sum

                        Else
                            tempEXendInd = Math.Abs(x1 - BAcT1) * 0.5

                        End If
                        ' After the loop, SigV11 holds the stress at the last step, which is at
                        ' x1, so the reported edge stress is at the far end of the reinforcement.
                        SigVedge = SigV11
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.edge", Math.Round(SigVedge, MyI.RoundF + 1), MyI.UnitS & " at edge of reinforcement")
                        ' The average stress is the integrated force divided by the horizontal
                        ' length; the stiffness methods use it as their vertical stress input.
                        SigVave = sum / Math.Abs(x1 - BAcT1)
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.ave", Math.Round(SigVave, MyI.RoundF + 1), MyI.UnitS & " average over reinforcement")


                        sigv1 = 0.0#

                    End If

                    Dim tributaryLength As Double 'pressure resistance length
                    ' The horizontal distance from the wall edge to x1 acts as the base width for
                    ' the eccentricity and bearing stress and as the lever for the friction
                    ' moment.
                    tributaryLength = Math.Abs(x1 - BAcT1)

                    Dim Fho, SourceMx, Mxw, Fhwater, Fhtotal, MwaterY, FwaterY, MwaterTotX As Double
                    Dim levTOT As Integer
                    Dim MxTOT, Fhactive, Fv_Sup_MSE As Double
                    Dim ComputeKaTributary As Boolean
                    Dim EQ_M, EqFxP, ymax, intT, MeqTot As Double
                    Fho = 0.0#
                    SourceMx = 0.0#
                    Mxw = 0.0#
                    Fhwater = 0.0#
                    Fhtotal = 0.0#
                    MwaterY = 0.0#
                    FwaterY = 0.0#
                    MwaterTotX = 0.0#
                    levTOT = 0
                    MxTOT = 0.0#
                    Fhactive = 0.0#
                    Fv_Sup_MSE = 0.0#

                    ' The tributary-Ka flag passed to the slice force is set only when the design
                    ' section has at least one wall; otherwise it keeps its default of False.
                    If DS.GetNumberOfWalls > 0 Then ComputeKaTributary = True

                    EQ_M = 0.0#
                    EqFxP = 0.0#
                    ' The seismic force and moment are read from the thrust line at the support
                    ' elevation only when a seismic pressure was computed before the loop.
                    If PressureEQ <> 0.0# Then
                        EqFxP = MSE_RTline_FX_MEQ(RTlineEQ_PTL, MyN, 0, el1, EQ_M, el1)
                    End If

                    Dim SELECT_MSE_TYPE As Integer
                    ' Method code per support type for this stage: 1 runs the coherent method, 2
                    ' the stiffness method, and 3 the extended stiffness method with wall and
                    ' cohesion factors; any other code does no work in the Select.
                    SELECT_MSE_TYPE = ST.GetMSEpreferredMethod(DS.Supports(locI).Type)
                    Select Case SELECT_MSE_TYPE
                        Case 1
                            MyXML.Add_SimpleText("Reinforcement layer examined with coherent method")

                            ' levTOT, passed to the slice force, is 1 unless the stage's drive
                            ' pressure method is 1, in which case it is 0.
                            levTOT = 1 'in coherent method thrusts are from the calculation
                            If ST.Drive_PressureMethod = 1 Then levTOT = 0

                            Dim GROUND_SURFACE_REINF As Double
                            ' Ground elevation above the far end x1; it is the top of the vertical
                            ' slice and the height used for the surface-angle offset.
                            GROUND_SURFACE_REINF = Y_SurfaceGeneral(MyN, x1, DS, P3)

                            Dim SURC_HORIZ_B As Double = 0.0#
                            ' Horizontal earth force on a vertical section at x1, from the support
                            ' elevation up to the ground. Through its reference arguments it also
                            ' returns ymax, Mxw, the water force and its y, and the horizontal
                            ' surcharge force.
                            Fho = Fhorizontal_VSliceSoilMSE(levTOT, ST, MyN, x1, el1, GROUND_SURFACE_REINF, 40, GWT, MyB, Winst, DS.ProjectInfo.UnitSystem, SL, tempUserCode, DS, False, ymax, tempWBindex, Mxw, BL0, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, FwaterY, MwaterY, MyW, P3, ComputeKaTributary, SURC_HORIZ_B)
                            'HO is pressure force
                            SourceMx = Fho * (ymax - el1)
                            MxTOT = SourceMx
                            ' The horizontal force for direct sliding is the earth force plus the
                            ' seismic thrust magnitude at this level.
                            Fhactive = Fhactive + Fho
                            Fhactive = Fhactive + Math.Abs(EqFxP)
                            ' The water moment about the support level uses the water force times
                            ' the height of its y above el1.
                            MwaterTotX = MwaterTotX + (MwaterY - el1) * FwaterY
                            ' Mxw is treated as the vertical friction force along the back
                            ' section: it is added to the vertical load, and its product with the
                            ' base width is a resisting moment.
                            Fhwater = Mxw
                            MxTOT = MxTOT + MwaterTotX
                            MxTOT = MxTOT + Math.Abs(EQ_M)

                            Fhtotal = Fhwater * tributaryLength
                            MyXML.Add_SimpleText("Calculate forces and resulting moments at edge of reinforcement layer")
                            MyXML.Add_SimpleEqual("F", "x.drive.Edge." & locI, Math.Round(Fho, MyI.RoundF), MyI.UnitWL)
                            MyXML.Add_SimpleEqual("F", "h.active" & locI, Math.Round(SURC_HORIZ_B, MyI.RoundF), MyI.UnitWL)
                            MyXML.Add_SimpleEqual("M", "x.drive.Edge" & locI, Math.Round(SourceMx, MyI.RoundF), MyI.UnitWL)
                            If FwaterY <> 0 Then


                                MyXML.Add_SimpleEqual("F", "x.drive.water." & locI, Math.Round(FwaterY, MyI.RoundF), MyI.UnitWL)
                                MyXML.Add_SimpleEqual("M", "x.drive.water" & locI, Math.Round(MwaterTotX, MyI.RoundF), MyI.UnitWL)
                            End If
                            If EqFxP <> 0.0# Then
                                MyXML.Add_SimpleEqual("F", "x.drive.EQ" & locI, Math.Round(EqFxP, MyI.RoundF), MyI.UnitWL)
                                MyXML.Add_SimpleEqual("M", "x.drive.EQ" & locI, Math.Round(EQ_M, MyI.RoundF), MyI.UnitM & "/" & MyI.UnitL)
                            End If
                            If Fhwater <> 0.0# Then
                                MyXML.Add_SimpleEqual("F", "z.friction." & locI, Math.Round(Mxw, MyI.RoundF), MyI.UnitWL)
                                MyXML.Add_TwoParameterMultiply("M", "res.friction." & locI, "F", "z.friction" & locI, "L", "base", Math.Round(Fhtotal, MyI.RoundF), MyI.UnitM & "/" & MyI.UnitL)

                            End If

                            If PHIgoGOOD Then
                                ' The total vertical load on the base is the net weight plus the
                                ' back-section friction force.
                                Fv_Sup_MSE = Wnet + Fhwater
                                MyXML.Add_TwoParameterAdd("F", "z." & locI, GREEK_Sigma_CAP, "wnet", "F", "z.friction." & locI, Math.Round(Fv_Sup_MSE, MyI.RoundF), MyI.UnitWL & " total vertical load")
                            Else
                                Fv_Sup_MSE = sigv1 + sum + Fhwater
                                MyXML.Add_ThreeParameterAdd("F", "z." & locI, "v", "1", "", "+", "v", "2", "", "+", "F", "z.friction." & locI, "", Math.Round(Fv_Sup_MSE, MyI.RoundF), MyI.UnitWL & " simplified total vertical load")

                            End If
                            Dim mxEQsoil As Double = 0.0#

                            If PressureEQ <> 0.0# Then
                                Dim EQslide_surface As New SlidingSurface
                                Dim zeroCircle As New SurfaceLine
                                ' A flat two-point line at the support elevation, spanning from
                                ' the support to x1, bounds the soil mass whose seismic inertia is
                                ' summed.
                                ReDim zeroCircle.PT(1)
                                zeroCircle.PT(0).X = Math.Min(DS.Supports(locI).X, x1)
                                zeroCircle.PT(1).X = Math.Max(DS.Supports(locI).X, x1)
                                zeroCircle.PT(0).Y = el1
                                zeroCircle.PT(1).Y = el1

                                Dim PTdummy_Moment As New SlopePoint

                                ' Slices are built over that mass with custom limits. The seismic
                                ' moment is then taken about the far end of the line, which is the
                                ' larger x for left excavation and the smaller x for right
                                ' excavation.
                                EQslide_surface.SetSlicesCustomLimits(MyN, tempWBindex, DS, MyB, SL, DS.SlopeSR(0), PTdummy_Moment, 5.0#, Windex, tempUserCode, False, GROUND_XS_DRIVE, GROUND_YS_DRIVE, DS.UseCustomLineMode, zeroCircle, False, False, 0.5, True, P3, False)
                                If tempWBindex <= 0 Then
                                    mxEQsoil = EQslide_surface.MX_SeismicAboutPT(zeroCircle.PT(1), tempWBindex)
                                Else
                                    mxEQsoil = EQslide_surface.MX_SeismicAboutPT(zeroCircle.PT(0), tempWBindex) 'accerelations are applied in EQslide_surface
                                End If

                                Dim ZEQsoil As Double
                                ' The summed vertical seismic slice force is positive upward, so
                                ' subtracting it reduces the vertical load on the base.
                                ZEQsoil = EQslide_surface.SumSliceUpSeismicForce
                                Fv_Sup_MSE = Fv_Sup_MSE - ZEQsoil
                                'SEISMIC FROCES AND MOMENT ARE DOWN!
                                MyXML.Add_SimpleEqual("M", "EQ.mass" & locI, Math.Round(mxEQsoil, MyI.RoundF), MyI.UnitM & "/" & MyI.UnitL & " moment due seismic acceleration on soil mass")
                                MyXML.Add_SimpleEqual("F", "EQ.z" & locI, Math.Round(ZEQsoil, MyI.RoundF), MyI.UnitWL & " vertical force acceleration on soil mass +up")

                                MyXML.Add_TwoParameterSubtract("F", "z." & locI, "F", "z." & locI, "F", "EQ.z." & locI, Math.Round(Fv_Sup_MSE, MyI.RoundF), MyI.UnitWL)


                            End If
                            Dim Mxwater, Z_WaterF As Double
                            ' Water force and moment on the opposite wall side (the side sign is
                            ' negated), between the bottom active index and the support index, act
                            ' as a resisting water term in the net moment.
                            Z_WaterF = MOD_NL.WaterForceOnWallSide(MyW, MyN, tempRst, ixMSEstage, False, -tempWBindex, False, 0.0#)
                            Mxwater = MOD_NL.WaterMomentOnWallSide(MyW, MyN, tempRst, ixMSEstage, False, -tempWBindex, False, 0.0#, el1)

                            If Z_WaterF <> 0.0# Then
                                MyXML.Add_SimpleEqual("F", "res.water." & locI, Math.Round(Z_WaterF, MyI.RoundF), MyI.UnitWL & " horizontal water resistance on wall")
                                MyXML.Add_SimpleEqual("M", "res.water" & locI, Math.Round(Mxwater, MyI.RoundF), MyI.UnitM & "/" & MyI.UnitL & " moment due resisting water")
                            End If
                            Dim Mxnet As Double = 0.0#
                            If PHIgoGOOD Then 'coherent method supports with pressure figure calculated earlier
                                ' Net moment = weight moment + friction moment − (earth, water and
                                ' seismic driving moments + resisting water moment + soil-mass
                                ' seismic moment).
                                Mxnet = WnetMom + Fhtotal - MxTOT - Mxwater - mxEQsoil
                                MyXML.Add_ThreeParameterAdd("M", "dr.sum." & locI, "M", "dr." & locI, "", "+", "M", "res.water." & locI, "", "+", "M", "EQ.mass", "", Math.Round(MxTOT + Mxwater + mxEQsoil, MyI.RoundF), MyI.UnitM & "/" & MyI.UnitL)

                                MyXML.Add_ThreeParameterAdd("M", "net." & locI, "M", "res.w." & locI, "", "+", "M", "res.friction.z." & locI, "", "-", "M", "dr.sum." & locI, "", Math.Round(Mxnet, MyI.RoundF), MyI.UnitM & "/" & MyI.UnitL)
                            Else
                                Mxnet = sigv1 * tributaryLength / 2 + sum * tempEXendInd + Fhtotal - MxTOT - Mxwater - mxEQsoil
                            End If

                            Dim EXcenter, Zc As Double
                            ' Zc is the distance from the edge to the resultant vertical force.
                            ' For Mxnet = 120 and Fv = 40, Zc = 3.
                            Zc = Mxnet / Fv_Sup_MSE
                            MyXML.Add_FractionSimple("center of force from edge x", "eff." & locI, "", "M", "net." & locI, "", "", "F", "z." & locI, "", "", Math.Round(Zc, 3), MyI.UnitL)


                            ' The eccentricity is measured from the base centre: a base width of 8
                            ' with Zc = 3 gives e = 1.
                            EXcenter = tributaryLength / 2.0# - Zc
                            MyXML.Add_TwoParameterSubtract("Reaction eccentricity e", "cc." & locI, "0.5 L", "base", "x", "eff." & locI, Math.Round(EXcenter, 3), MyI.UnitL)
                            DS.Supports(locI).MSE_Eccentricity(MyN) = EXcenter
                            Dim SigV, vertSForce, Lavai As Double
                            vertSForce = Fv_Sup_MSE
                            ' The vertical stress spreads over the reduced width L − 2e; 40 over 8
                            ' − 2 gives 6.67.
                            Lavai = (tributaryLength - 2.0# * EXcenter)
                            SigV = vertSForce / Lavai
                            MyXML.Add_FractionSimple(GREEK_Sigma, "v.press." & locI, "", "F", "z." & locI, "", "", "Lbase - 2 e", "cc." & locI, "", "", Math.Round(SigV, MyI.RoundF + 1), MyI.UnitS)

                            Dim supTribH As Double
                            ' Supports on this wall measure depth from the shear-arm elevation;
                            ' supports on another wall use the lower of that wall's active top and
                            ' its drive-side surface.
                            supTribH = EL_ShearArm


                            If DS.Supports(locI).WallIndex = Windex Then
                            Else
                                supTribH = DS.Staging(DS.Supports(locI).WallIndex).S(MyN).WallTopActive
                                If tempWBindex <= 0 Then
                                    supTribH = Math.Min(supTribH, DS.Staging(DS.Supports(locI).WallIndex).S(MyN).GetSurfaceELleft)
                                Else
                                    supTribH = Math.Min(supTribH, DS.Staging(DS.Supports(locI).WallIndex).S(MyN).GetMaxSurfaceELright)
                                End If

                            End If

                            Dim Drep As Double
                            ' Depth below the reference top, clipped at zero for supports above
                            ' it; the pressure envelope is read at this depth.
                            Drep = Math.Max(supTribH - el1, 0.0#)
                            MyXML.Add_SimpleEqual("Depth D", locI, Math.Round(Drep, 3), MyI.UnitL)
                            'at DL depth get the krho, ko1 values

                            Dim VSUR As Double
                            ' A quick vertical stress at x1, reported only.
                            VSUR = SVE_QUICK(MyN, x1, el1, MyB, SL, DS, True, tempUserCode, P3)
                            MyXML.Add_SimpleEqual(GREEK_Sigma, "v.edge." & locI, Math.Round(VSUR, MyI.RoundF), MyI.UnitS)
                            MyXML.Add_SimpleEqual("Ground surface at edge EL", "gre." & locI, Math.Round(GROUND_SURFACE_REINF, 3), MyI.UnitL)
                            MyXML.Add_SimpleText("Calculate Ka with internal to MSE soil at support")
                            Dim Xas As Double
                            ' The point for the slope check lies 0.7 of the ground height above
                            ' the support away from the support, in the direction of the side
                            ' sign. For X = 0, ground at 12, el1 at 2 and sign 1, Xas = 7.
                            Xas = DS.Supports(locI).X + tempWBindex * (GROUND_SURFACE_REINF - el1) * 0.7
                            MyXML.Add_SimpleEqual("Examine surface angle at 0.7 H behind wall x", "0.7", Math.Round(Xas, 3), MyI.UnitL)
                            Dim YWATER As Double
                            YWATER = Y_Surface(MyN, Xas, ST, Winst, P3, False)
                            Dim Invang As Double = 0.0#
                            If tempWBindex <= 0 Then
                                ' The backfill angle is the surface rise from the far-end ground
                                ' to the surface at Xas, over the horizontal run between Xas and
                                ' the drive-side surface edge at the wall.
                                Invang = Math.Atan((YWATER - GROUND_SURFACE_REINF) / (ST.GetSurfaceELleftX() - Xas))
                            Else
                                Invang = Math.Atan((YWATER - GROUND_SURFACE_REINF) / (Xas - ST.SurfaceR(0).X))
                            End If
                            MyXML.Add_SimpleEqual("Backfill angle for internal checks " & GREEK_ALPHA, "sur.i", Math.Round(DEG(Invang), 3), "deg.")
                            Dim Sour_Ka As Double
                            ' The active coefficient uses the friction value and wall angle read
                            ' for this support together with the backfill angle from the line
                            ' above.
                            Sour_Ka = Coulomb_Ka(SourFRinit, ALPHa0, Invang, 0.0#, True, True, MyXML)
                            If Invang <> 0.0# Then
                                ' Kj is raised for a sloping backfill: 0.5 with a 10° slope gives
                                ' 0.5·1.174 = 0.587.
                                Kj = Kj * (1.0# + Math.Sin(Invang))
                                MyXML.Add_SimpleEqual("K", "o", "1 + sin(" & GREEK_ALPHA & ".sur.i)=" & Math.Round(Kj, 3), " adjusted Ko for backfill slope")
                            End If

                            Dim stressSour As Double
                            ' The envelope returns the horizontal stress ratio at depth Drep,
                            ' between Kj and the active coefficient, following the stage's diagram
                            ' option.
                            stressSour = MYpHorEnvelope.ReturnFromDepth(Drep, Kj, Sour_Ka, MyXML, ST.MSE_CoherentPressureDiagram, MyI.UnitL)

                            ' The tension per unit vertical spacing is the bearing stress times
                            ' the envelope ratio; it is multiplied by the zone height after the
                            ' Select.
                            intT = SigV * stressSour


                            MyXML.Add_TwoParameterMultiply("Max tension for unit vertical spacing T", "max1." & locI, GREEK_Sigma, "v.press." & locI, "K", "r", Math.Round(intT, MyI.RoundF + 1), MyI.UnitF)
                            Dim SourDef_Resistance_Mob As Double
                            ' The same base line is passed as both arguments to get the soil's
                            ' direct base resistance.
                            SourDef_Resistance_Mob = RT_LineBaseResistance(RTlineB0, RTlineB0, MyN)
                            MyXML.Add_SimpleEqual("t", "base", Math.Round(SourDef_Resistance_Mob, MyI.RoundF + 1), MyI.UnitF & " base direct resistance (soil)")
                            If tempUserCode.S(0).F_Sliding > 0.0# And tempUserCode.S(0).F_Sliding <> 1.0# Then
                                MyXML.Add_SimpleEqual("FS", "sliding", Math.Round(tempUserCode.S(0).F_Sliding, 3), " sliding safety factor")
                                MyXML.Add_FractionSimple("t", "base", "t", "base", "FS", "sliding", Math.Round(SourDef_Resistance_Mob, MyI.RoundF + 1), " adjusted by MSE sliding")
                            End If

                            ' The direct sliding factor is |resistance / horizontal force|, for
                            ' example 50/20 = 2.5. It is set to 100 when there is no horizontal
                            ' force, and to 0.01 when the resistance is not positive.
                            If SourDef_Resistance_Mob > 0.0# Then
                                If Math.Abs(Fhactive) > 0.0# Then
                                    'the total horizontal force includes the surcharges!
                                    DS.Supports(locI).MSE_DirectFSsliding(MyN) = Math.Abs(SourDef_Resistance_Mob / Fhactive)
                                Else
                                    DS.Supports(locI).MSE_DirectFSsliding(MyN) = 100.0#
                                End If

                            Else
                                DS.Supports(locI).MSE_DirectFSsliding(MyN) = 0.01
                            End If

                        Case 2
                            MyXML.Add_SimpleText("Reinforcement layer examined with AASHTO 2019 stiffness method")


                            Dim Fha As Double
                            ' Active thrust on the wall between the bottom active index and the
                            ' support index, on the excavation side.
                            Fha = MyW.ActiveLinearPressureThrust(MyN, tempRst, ixMSEstage, tempWBindex)
                            Dim PhA As Double
                            ' An average active coefficient is back-calculated from the thrust,
                            ' assuming a triangular distribution over the depth from the bottom
                            ' active level to the support. A thrust of 12 with a stress of 60 over
                            ' depth 2 gives 0.2.
                            PhA = (2.0# * Fha) / (sigVeff * (EL_BottomActive - el1))
                            'EL IS BOTTOM STAGE
                            Dim AASHTOZ As Double
                            ' zb depends only on the excavation height; DTmax then uses the
                            ' support depth, zb and the 0.12 factor.
                            AASHTOZ = MSE_Zb(MyI, hD, MyXML)

                            Dim DTmax As Double

                            DTmax = MSE_Dtmax(EL_BottomActive - el1, AASHTOZ, 0.12, MyXML)

                            Dim Href As Double
                            ' Reference height of 20 in unit system 1, and 6.028 in the other unit
                            ' systems.
                            Href = 20.0#
                            If DS.ProjectInfo.UnitSystem > 1 Then Href = 6.0280000000000005
                            MyXML.Add_SimpleEqual("F", "h.wall.act." & locI, Math.Round(Fha, MyI.RoundF), MyI.UnitL & " active thrust at wall face")
                            MyXML.Add_FractionOneByTwo("K", "a.vh." & locI, "2 F", "h.wall.act." & locI, "", GREEK_Sigma, "vb", "", "(ELtop - ELsup)", "", "", Math.Round(PhA, 3), " average calculated Ka")
                            MyXML.Add_SimpleEqual("z", "b." & locI, Math.Round(AASHTOZ, 3), " AASHTO factor")
                            MyXML.Add_SimpleEqual("DT", "max." & locI, Math.Round(DTmax, 3), " pressure factor")
                            MyXML.Add_SimpleEqual("H", "ref", Math.Round(Href, 3), MyI.UnitL)
                            MyXML.Add_SimpleEqual(GREEK_Sigma, "v.base.max." & locI, Math.Round(Ko, MyI.RoundF + 1), MyI.UnitS)

                            ' The stiffness method passes 1.0 for both the local-stiffness factor
                            ' and the facing factor; only the method-3 call supplies computed
                            ' values for them.
                            intT = MSE_Tmax_StiffnessSimple(Ko, SigVave, DTmax, PhA, 1.0#, AVE_PHIg, Href, hD, MyXML, 1.0#)
                            MyXML.Add_SimpleEqual("Max tension for unit vertical spacing T", "max1." & locI, Math.Round(intT, MyI.RoundF), MyI.UnitF)

                        Case 3


                            MyXML.Add_SimpleText("Reinforcement layer examined with Allen 2015, 2018 method")


                            Dim Fha As Double
                            Fha = MyW.ActiveLinearPressureThrust(MyN, tempRst, ixMSEstage, tempWBindex)

                            Dim PhA As Double
                            ' Same back-calculated active coefficient as in method 2.
                            PhA = 2 * Fha / (sigVeff * (EL_BottomActive - el1))
                            'EL is bottom stage

                            Dim FaceBatterBETA As Double = 1.0#
                            Dim DRsurFHI As Double = 0.0#
                            Dim KSPotentialFailureSlopeSlide As Double
                            Dim indexMSErein As Integer = Find_iAtEL(MyW.RES.EL, DS.Supports(locI).Z)
                            Dim indexWall As Integer = Winst.MyWallIndex

                            ' Wall bending stiffness comes from the section found through the wall
                            ' instance's index, and feeds the facing-stiffness factor.
                            Dim EI_wall As Double = GetWallEI(P3, P3.WallSections(indexWall), Windex, P3.Concrete, P3.Steel, DS, False)
                            MyXML.Add_SimpleEqual("EI", "x.wall", Math.Round(EI_wall, 1), MyI.UnitF & " " & MyI.UnitL & "^2/" & MyI.UnitL)


                            ' Friction and cohesion at the support are chosen by the stage's drive
                            ' side rather than by the excavation side sign.
                            If ST.DR_Side <= 0 Then
                                DRsurFHI = MyW.SpLJ(indexMSErein).Fr(MyN)
                                KSPotentialFailureSlopeSlide = MyW.SpLJ(indexMSErein).c(MyN)
                            Else
                                DRsurFHI = MyW.SpRJ(indexMSErein).Fr(MyN)
                                KSPotentialFailureSlopeSlide = MyW.SpRJ(indexMSErein).c(MyN)
                            End If
                            If Winst.WallIsInclined Then
                                Dim betAn, Si, SBhT2 As Double
                                ' The batter angle takes the sign of the opposite of the drive
                                ' side, but only its magnitude, in radians, enters the formula.
                                betAn = -ST.DR_Side * Winst.BetaWall
                                Si = Math.Abs(RAD(betAn))
                                Dim Kai As Double
                                Kai = Rankine_Ka(DRsurFHI, True)
                                MyXML.Add_SimpleEqual("K", "a.Rankine", Math.Round(Kai, 3), " for " & GREEK_PHI & " " & Math.Round(DEG(DRsurFHI), 2) & " deg")



                                ' For a vertical face (ω = 0), this reduces to (1 − sin φ)/(1 +
                                ' sin φ). At φ = 30° that is 0.75/1.5² = 0.333, the same as Kai,
                                ' so the batter factor would be 1.
                                SBhT2 = (Math.Cos(DRsurFHI + Si) ^ 2.0#) / ((Math.Cos(Si) ^ 3.0#) * ((1.0# + (Math.Sin(DRsurFHI) / Math.Cos(Si))) ^ 2.0#))

                                MyXML.Add_FractionOneByTwo("K", "abh", "[cos(" & GREEK_PHI & " + " & GREEK_omega & ")]", "", "2", "[cos(" & GREEK_omega & ")]", "", "3", "[1 + sin(" & GREEK_PHI & ") / cos(" & GREEK_omega & ")]", "", "2", Math.Round(SBhT2, 3), " from Allen 2018")
                                ' With Kai = 0.3 and SBhT2 = 0.25, the batter factor is
                                ' (0.25/0.3)^0.4 = 0.930. A vertical wall keeps 1.0, so the zb
                                ' adjustment below is skipped.
                                FaceBatterBETA = (SBhT2 / Kai) ^ (0.4)
                                MyXML.Add_FractionSimple(GREEK_PHI, "fb", "", "K", "abh", "", "", "K", "a.rankine", "", "0.4", Math.Round(FaceBatterBETA, 3), " batter face factor")
                            End If

                            Dim AASHTOZ As Double
                            AASHTOZ = MSE_Zb(MyI, hD, MyXML)

                            ' zb is scaled only for a battered face, since a vertical face leaves
                            ' the factor at exactly 1.0.
                            If FaceBatterBETA <> 1.0# Then
                                AASHTOZ = AASHTOZ * FaceBatterBETA
                                MyXML.Add_TwoParameterMultiply("z", "b", "z", "b", GREEK_PHI, "fb", Math.Round(AASHTOZ, 3), MyI.UnitL & " adjusted for facing batter per Allen 2015, 18")
                            End If
                            Dim DTmax As Double

                            ' Option 0 uses the same DTmax rule as method 2. Option 1 uses the
                            ' depth ratio to the excavation height and picks the strip curve for
                            ' type 8 or the geosynthetic curve otherwise. Other option values do
                            ' not set DTmax in this Select.
                            Select Case ST.SoilReinforcementOpts.STIFFNESS_PRESS_OPTION
                                Case 0 'original AASHTO creterion is used f=0.12 * (H-zb) t AASHTO
                                    DTmax = MSE_Dtmax(EL_BottomActive - el1, AASHTOZ, 0.12, MyXML)


                                Case 1 'ALLEN CRITERION obtain
                                    Dim ZBYh As Double
                                    ZBYh = (EL_BottomActive - el1) / hD
                                    MyXML.Add_FractionTwoByOne("depth ratio zbyh", "", "EL", "top", "", "-EL", "sup." & locI, "", "H", "", "", Math.Round(ZBYh, 4), "")
                                    Select Case DS.Supports(locI).Type
                                        Case 8
                                            DTmax = MSE_DTmax_AllenDiagramSteelStrips(ZBYh, MyXML)
                                        Case Else
                                            DTmax = MSE_DTmax_AllenDiagramGeosynthetics(ZBYh, MyXML)

                                    End Select


                            End Select


                            Dim Href As Double
                            Href = 20.0#
                            If DS.ProjectInfo.UnitSystem > 1 Then Href = 6.0280000000000005

                            Dim SREF As Double
                            ' The support stiffness is divided by the zone height from this
                            ' iteration, giving stiffness per unit wall height.
                            SREF = MSE_Stiffness(DS.Supports(locI), P3, MyXML, locI) / EL_bot_tempV1 'load/ft length of wall

                            Dim RSEXPON As Double
                            RSEXPON = 0.0#
                            ' Type 8 uses exponent 0, so its local factor is 1. Other types use
                            ' 0.5: a local stiffness of 400 against an average of 100 gives √4 =
                            ' 2.
                            If DS.Supports(locI).Type <> 8 Then RSEXPON = 0.5

                            Dim RSviaLOCs As Double
                            RSviaLOCs = (SREF / AVEsLOC) ^ (RSEXPON)
                            MyXML.Add_TwoParameterFractionExtended(GREEK_PHI, "local", "s", "local." & locI, RSEXPON, "s", "local.ave", RSEXPON, Math.Round(RSviaLOCs, 3), " eq. 8 Allen 2015")



                            Dim CFAC As Double
                            CFAC = 1.0#
                            ' The cohesion factor decays with cohesion relative to the base stress
                            ' value: c = 5 against 200 gives e^(−0.4) = 0.670. Zero or negative
                            ' cohesion keeps 1.
                            If KSPotentialFailureSlopeSlide > 0.0# Then
                                'KSPotentialFailureSlopeSlide  is = to cohesion EQ. (UNITss of cohesion)
                                CFAC = Math.Exp(-16.0# * (KSPotentialFailureSlopeSlide / Ko))
                                MyXML.Add_SimpleEqual(GREEK_PHI, "c", "e^(-16 c1/" & GREEK_Sigma & "v.base = " & Math.Round(CFAC, 3), " cohesion factor Allen 2015, 2018")
                            Else
                                MyXML.Add_SimpleEqual(GREEK_PHI, "c", "1", " cohesion factor for zero cohesion")
                            End If

                            Dim SPACE As Double = 1.0#

                            Dim PATM As Double
                            PATM = GetAtmosphericPressure(MyI)
                            Dim BFTRE As Double = 0.75
                            Dim HminbELb As Double
                            ' The effective height runs from the top of this zone down to the
                            ' lower zone index; a non-positive result is replaced by 3 in unit
                            ' system 1 or 0.6 otherwise.
                            HminbELb = EL_Top_tempV1 - MyW.RES.EL(ib)

                            MyXML.Add_TwoParameterSubtract("h", "eff", Math.Round(EL_Top_tempV1, 3), "@top", Math.Round(MyW.RES.EL(ib), 3), "@midspanbelow", Math.Round(HminbELb, 3), MyI.UnitL)

                            If HminbELb <= 0.0# Then
                                If MyI.UnitSystem = 1 Then
                                    HminbELb = 3
                                Else
                                    HminbELb = 0.6
                                End If
                                MyXML.Add_SimpleEqual("h", "eff", HminbELb, MyI.UnitL & " set because calculated value was zero")

                            End If

                            Dim RWALL As Double
                            ' The facing stiffness factor grows with the cube of the excavation
                            ' height and falls with wall EI and the effective-height ratio; EI is
                            ' multiplied by 12 and by the 0.75 settlement factor.
                            RWALL = 1.5 * hD ^ 3.0# * PATM / (BFTRE * 12.0# * EI_wall * HminbELb / hD)
                            'FOR CALCULATION OF NEX ABOVE MULT BY EIwall by 12 to change per unit of 1 ft transverse span


                            MyXML.Add_FractionTwoByTwo("F", "f", "1.5 H", "", "3", "p", "atm", "", "12 (0.75) EI", "xx", "", "h.eff/H", "", "", Math.Round(RWALL, 3), " per Allen (use 12 to adjust Eb^3)")
                            MyXML.Add_SimpleText("0.75 factor included per Allen 2018 to account for settlement of panels")

                            ' A ratio of 1 gives 0.57, and a ratio of 100 gives 0.57·100^0.15 =
                            ' 0.57·1.995 = 1.137.
                            SPACE = 0.57 * (RS_AVGt * RWALL / PATM) ^ (0.15)
                            MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_PHI, "fs", "0.57", "", "", "s.global F", "f", "p", "atm", Math.Round(SPACE, 3), " per Allen 2018", "0.15")


                            ' The extended formula combines the base stress, average stress,
                            ' DTmax, active coefficient, local stiffness, φg, reference height,
                            ' excavation height, batter factor, cohesion factor and
                            ' facing-stiffness factor.
                            intT = MSE_Tmax_StiffnessSimpleExtended(Ko, SigVave, DTmax, PhA, RSviaLOCs, AVE_PHIg, Href, hD, MyXML, FaceBatterBETA, CFAC, SPACE)

                        Case Else

                    End Select
                    ' Only supports on this wall get zone scaling, surcharges, stored tension and
                    ' strain; supports on other walls end the iteration after their method result.
                    If DS.Supports(locI).WallIndex = Windex Then
                        ' iA is moved to the zone top for this support, so the zone-height product
                        ' and the reaction scaling below use the same two indexes.
                        iA = Find_iAtEL(tempMyW.RES.EL, EL_Top_tempV1)
                        ' Tension per unit height times zone height: 6 per unit over a 2.5 zone
                        ' gives 15.
                        intT = intT * (MyW.RES.EL(iA) - MyW.RES.EL(ib))
                        MyXML.Add_ThreeParameterMerge("T", "max.1." & locI, "T", "max.1." & locI, "", "", "(", Math.Round(MyW.RES.EL(iA), 3) & MyI.UnitL, "", "", "-", Math.Round(MyW.RES.EL(ib), 3) & MyI.UnitL, "", "", ")", Math.Round(intT, MyI.RoundF), MyI.UnitWL & " adjusted force for tributary height")
                        ' The soil force already on the wall over the zone is the base for
                        ' rescaling, so that MyW's reaction there matches the reinforcement force
                        ' times the wall spacing.
                        Dim InitialSupportPressure As Double = MOD_NL.SoilForceOnWallSide(MyW, MyN, iA, ib, False, tempWBindex, False, 0.0#)
                        MyXML.Add_SimpleEqual("Initial force on wall T", "soil.H0." & locI, Math.Round(InitialSupportPressure, MyI.RoundF), MyI.UnitF)

                        Dim TWallMAG As Double
                        ' The soil reaction over the zone is scaled so that its total matches the
                        ' reinforcement force. With intT = 18, S = 1 and an initial force of 12,
                        ' the factor is 1.5. A zero initial force leaves the factor at 1.
                        TWallMAG = 1.0#
                        If InitialSupportPressure <> 0.0# Then TWallMAG = intT * MyW.S / InitialSupportPressure
                        MyXML.Add_SimpleEqual("Hor. Wall Spacing", "h", Math.Round(MyW.S, 3), MyI.UnitL)
                        MyXML.Add_FractionTwoByOne("m", "", "T", "max.1." & locI, "", "Wall Spacing", "h", "", "T", "soil.H0." & locI, "", Math.Round(TWallMAG, 3), " mult. factor for original pressures")
                        ' This changes MyW's soil reaction between iA and ib for this stage, so
                        ' later readers of MyW see the rescaled values.
                        MyW.MultiplySoilReaction(MyN, iA, ib, tempWBindex, TWallMAG)

                        If MSE_CoherentF_NAME <> 1.0# Then MyXML.Add_TwoParameterMultiply("T", "max.1." & locI, "T", "max.1." & locI, "LF", "sup.reactions", Math.Round(intT, MyI.RoundF), MyI.UnitF & " for load combination")
                        'WRITE MSE STUFF
                        Dim QsiMSE As Double = 0.0#
                        ' Method 1 adds surcharges only from the surcharge-only copy built before
                        ' the loop. Methods 2 and 3 and any other code add all surcharge force
                        ' found on MyW over the zone.
                        If SELECT_MSE_TYPE = 1 Then
                            If CALC_QposCoherent Then
                                MyXML.Add_SimpleText("Coherent method vertical strip loads surcharge included in Tmax1.")

                                MyXML.Add_SimpleText("Add applicable surcharges directly on wall and horizontal surcharges")
                                QsiMSE = MOD_NL.SurchargeForceOnWallSide(MSEcoherentPressures, MyN, iA, ib, False, tempWBindex, False, 0.0#)

                            End If
                        Else 'stiffness
                            MyXML.Add_SimpleText("Stiffness method, add front face surcharges on reinforcement from all loads")
                            QsiMSE = MOD_NL.SurchargeForceOnWallSide(MyW, MyN, iA, ib, False, tempWBindex, False, 0.0#)
                        End If
                        MyXML.Add_SimpleEqual("F", "q.sur.front." & locI, Math.Round(QsiMSE, MyI.RoundF), MyI.UnitWL & " surcharge force wall face at influence zone")
                        intT = intT + QsiMSE
                        MyXML.Add_TwoParameterAdd("T", "max.1." & locI, "T", "max.1." & locI, "F", "q.sur.front." & locI, Math.Round(intT, MyI.RoundF), MyI.UnitWL)
                        Dim tempCountLL As Integer
                        ' For each active line load on this wall, the force on this reinforcement
                        ' is added. The elevations of the neighbouring supports above and below
                        ' are passed only where those neighbours exist.
                        If DS.LineLoads.Count > 0 Then
                            Dim ShowLoadAbove, ShowLoadBelow As Boolean
                            Dim EL_LineLoadAbove, EL_LineLoadBelow As Double
                            tempCountLL = -1
                            If counT = 0 Then ShowLoadAbove = False
                            If counT = lastCountV1 Then ShowLoadBelow = False
                            If counT > 0 Then
                                ShowLoadAbove = True
                                EL_LineLoadAbove = DS.Supports(MSEreinfListLOWEST(counT - 1)).Z
                            End If
                            If counT < lastCountV1 Then
                                ShowLoadBelow = True
                                EL_LineLoadBelow = DS.Supports(MSEreinfListLOWEST(counT + 1)).Z
                            End If
                            For Each Rongx As LineLoad In DS.LineLoads
                                tempCountLL = tempCountLL + 1
                                If Rongx.IsOnWall And Rongx.WallIndex = Windex AndAlso Rongx.IsActive(MyN) Then
                                    Dim qMSEAS As Double
                                    qMSEAS = DetermineLineLoadOnMSEreinf(MyN, Rongx, locI, ST, DS, tempWBindex, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, Nothing, vbTab, MyW, iA, ib, DS.Supports(locI).Z, ShowLoadAbove, EL_LineLoadAbove, ShowLoadBelow, EL_LineLoadBelow)
                                    If qMSEAS <> 0.0# Then

                                        MyXML.Add_SimpleEqual("Wall line load added q", "ll." & Rongx.name, Math.Round(qMSEAS, MyI.RoundF), MyI.UnitWL)

                                    End If
                                    intT = intT + qMSEAS
                                    MyXML.Add_TwoParameterAdd("T", "max.1." & locI, "T", "max.1." & locI, "q", "ll." & Rongx.name, Math.Round(intT, MyI.RoundF), MyI.UnitWL)

                                End If
                            Next
                        End If

                        ' The stored tension is per support: force per unit length times
                        ' horizontal spacing, divided by |cos| of the inclination. 15·1.5 / cos
                        ' 15° = 22.5 / 0.966 = 23.29.
                        DS.Supports(locI).SoilReinfResults(MyN).Tsimple = intT * DS.Supports(locI).S / Math.Abs(Math.Cos(RAD(DS.Supports(locI).Angle)))
                        MyXML.Add_FractionTwoByOne("T", "reinf." & locI, "T", "max1." & locI, "", "spacing", "h", "", "cos(" & GREEK_ALPHA & ".r)", "", "", Math.Round(DS.Supports(locI).SoilReinfResults(MyN).Tsimple, MyI.RoundF), MyI.UnitF)
                        If PressureEQ <> 0.0# Then
                            Dim TSIMPLEadded As Double
                            ' The exact seismic thrust for this support's share of the line, down
                            ' to the zone midpoint yavg, is added times spacing without the cosine
                            ' division.
                            TSIMPLEadded = MSE_RTline_FX_MEQ_Exact(RTlineEQ_PTL, MyN, PressureFulData, yavg, MeqTot, el1)
                            MyXML.Add_SimpleEqual("Add seismic thurst at back line F", "eq." & locI, Math.Round(TSIMPLEadded, MyI.RoundF), MyI.UnitWL)
                            DS.Supports(locI).SoilReinfResults(MyN).Tsimple = DS.Supports(locI).SoilReinfResults(MyN).Tsimple + TSIMPLEadded * DS.Supports(locI).S
                            MyXML.Add_TwoParameterAdd("T", "reinf." & locI, "T", "reinf." & locI, " spacing.h F", "eq", Math.Round(DS.Supports(locI).SoilReinfResults(MyN).Tsimple, MyI.RoundF), MyI.UnitF)

                        End If
                        ' When requested, the reinforcement tension also becomes the support's
                        ' force for the stage in both force arrays.
                        If OptPassReactionsToSupports Then 'pass reactions to supports
                            DS.Supports(locI).Fx(MyN) = DS.Supports(locI).SoilReinfResults(MyN).Tsimple
                            DS.Supports(locI).FxST(MyN) = DS.Supports(locI).Fx(MyN)
                        End If




                        'limit strain to 1.2

                        Dim LoadFactorAdj As Double
                        ' Service strain removes the load factor when it exceeds 1 and applies
                        ' 1.2. With a factor of 1.35, 1.2/1.35 = 0.889; for a tension of 23.29 and
                        ' J = 1000, the strain is 0.0207, or 2.07%.
                        LoadFactorAdj = 1.2 / Math.Max(MSE_CoherentF_NAME, 1.0#)
                        DS.Supports(locI).SoilReinfResults(MyN).eStrain = LoadFactorAdj * DS.Supports(locI).SoilReinfResults(MyN).Tsimple / DS.Supports(locI).SoilReinfResults(MyN).Jstiffness
                        MyXML.Add_FractionOneByTwo(GREEK_Epsilon, "strain.max.service", "1.2 T", "reinf." & locI, "", "LF", "reactions", "", "J", "stiffness", "", Math.Round(DS.Supports(locI).SoilReinfResults(MyN).eStrain * 100.0#, 3), "% strain")

                    End If
                    ' The next support's zone starts at this support's lower midpoint.
                    EL_Top_tempV1 = yavg
                Next
                Dim SURWATER As Double
                ' The x of the surface edge at the wall on the excavation side; a side sign other
                ' than zero-or-below or 1 leaves it at 0.
                Select Case tempWBindex
                    Case Is <= 0
                        SURWATER = DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).X
                    Case 1
                        SURWATER = DS.Staging(Windex).S(MyN).SurfaceR(0).X
                End Select
                Dim PHIGONEW As Double = 0.0#
                Dim PHIGOEL_SEC As Double
                Dim LINE As New MOD_NodeClass.NODE(False)
                Dim SURWATER2 As Double
                ' With a single surface angle, that angle is used directly. Otherwise the slope is
                ' measured over 0.35 of the excavation height from the wall edge into the retained
                ' side. The friction value always comes from the top index on the excavation side.
                If UseSingleAlpha Then
                    PHIGONEW = AlphaSur

                    Select Case tempWBindex
                        Case Is <= 0
                            PHIGOEL_SEC = MyW.SpLI(tempTOPind).Fr(MyN)
                        Case 1
                            PHIGOEL_SEC = MyW.SpRI(tempTOPind).Fr(MyN)
                    End Select

                Else
                    Select Case tempWBindex
                        Case Is <= 0
                            SURWATER2 = SURWATER - 0.35 * hD
                            PHIGONEW = SurfaceAngle_X1X2(MyN, SURWATER, SURWATER2, DS.Staging(Windex).S(MyN), DS.Staging(Windex).MyWall, P3)
                            PHIGOEL_SEC = MyW.SpLI(tempTOPind).Fr(MyN)
                        Case 1
                            SURWATER2 = SURWATER + 0.35 * hD
                            PHIGONEW = SurfaceAngle_X1X2(MyN, SURWATER, SURWATER2, DS.Staging(Windex).S(MyN), DS.Staging(Windex).MyWall, P3)
                            PHIGOEL_SEC = MyW.SpRI(tempTOPind).Fr(MyN)
                    End Select
                End If
                LINE.X = SURWATER
                ' The failure line starts at the wall edge x, at the wall bottom active elevation.
                LINE.Y = ST.WallBottomActive
                Dim DDtotal As Double
                ' Same height rule as the shear arm: with hD = 10 and tan = 0.2, DDtotal = 10.638.
                DDtotal = hD + Math.Tan(PHIGONEW) * 0.3 * hD / (1 - 0.3 * Math.Tan(PHIGONEW))

                Dim LineAngle As Double
                ' For φ = 30°, the right-side angle is 90° + 15° = 105° and the left-side angle is
                ' 135° − 15° = 120°.
                If tempWBindex > 0 Then
                    LineAngle = Math.PI / 2 + PHIGOEL_SEC / 2 'defined as the acute angle formed by the failure surface with the horizon
                Else
                    LineAngle = 3 * Math.PI / 4 - PHIGOEL_SEC / 2
                End If
                'the line should be perpendicular to the assumed rough soil interface(i.
                'failure) plane that delineates the KA zone.
                'It should enetered from the lowest support elevation corresponding to the active support!
                For Each Ryan As Integer In MSEreinfListLOWEST
                    ' Only supports on this wall get an intersection distance; those on other
                    ' walls keep whatever value they held.
                    If DS.Supports(Ryan).WallIndex = Windex Then
                        Dim EL_Inter, TOPEL_SEC As Double
                        TOPEL_SEC = ST.GetSurfaceELleft
                        If tempWBindex = 1 Then TOPEL_SEC = ST.GetSurfaceELright()
                        ' Depth of the support below the drive-side surface; the right surface is
                        ' used only when the side sign is exactly 1.
                        EL_Inter = TOPEL_SEC - DS.Supports(Ryan).Z
                        Dim intSep As Double
                        intSep = -1

                        Select Case DS.Supports(Ryan).Type
                            Case 8
                                ' Type 8 uses a bilinear rule. Down to half of DDtotal the
                                ' distance is 0.3·DDtotal, and below that it falls linearly to
                                ' zero at depth DDtotal. With DDtotal = 10, a depth of 4 gives 3
                                ' and a depth of 7 gives 0.3·10·3/5 = 1.8.
                                If EL_Inter <= 0.5 * DDtotal Then
                                    intSep = 0.3 * DDtotal
                                Else
                                    intSep = 0.3 * DDtotal * (DDtotal - EL_Inter) / (0.5 * DDtotal)
                                End If
                            Case 9, 10
                                Dim topANCHOR As New MOD_NodeClass.NODE(False)
                                Dim EndFree As New MOD_NodeClass.NODE(False)
                                topANCHOR.X = DS.Supports(Ryan).X
                                topANCHOR.Y = DS.Supports(Ryan).Z
                                ' The reinforcement runs from the support head to its far end over
                                ' its full length at its inclination.
                                EndFree.X = DS.Supports(Ryan).X - (DS.Supports(Ryan).Lfree + DS.Supports(Ryan).Lfix) * Math.Cos(RAD(DS.Supports(Ryan).Angle))
                                EndFree.Y = DS.Supports(Ryan).Z - (DS.Supports(Ryan).Lfree + DS.Supports(Ryan).Lfix) * Math.Sin(RAD(DS.Supports(Ryan).Angle))
                                Dim RT_LItersect As New MOD_NodeClass.NODE(False)
                                ' Types 9 and 10 measure from the head to where the reinforcement
                                ' meets the inclined line. If there is no intersection, the value
                                ' stays −1.
                                If VectorLineSegmentIntersect(LINE, LineAngle, topANCHOR, EndFree, RT_LItersect, True) Then
                                    intSep = Node_Distance(topANCHOR, RT_LItersect)
                                End If
                            Case Else

                        End Select
                        ' −1 is stored when no distance was found, including for types other than
                        ' 8, 9 and 10.
                        DS.Supports(Ryan).SoilReinfResults(MyN).Linteresect = intSep
                    End If

                Next
            End If
        End Sub
#End Region
    End Class

End Module
