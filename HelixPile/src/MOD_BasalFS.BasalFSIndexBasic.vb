' Computes a basal stability factor of safety for one wall stage by comparing the strength of the
' soil below the excavation subgrade with the vertical load on the higher side.
' Calculate_BasalFSIndex_Basic first takes the excavation depth from the two ground surfaces. It
' then collects cohesion, friction and elevation for points below subgrade, first from the wall
' result arrays and then, if the wall ends short of that depth, from soils sampled further down.
' These strengths are averaged with effective stresses from SVE and Water_UatXYZ and divided by
' the mean vertical stress plus a slice surcharge. The factor is echoed to tempECHO and optionally
' to MyXML, and Dbase returns the depth reached.
Imports HelixPile.ModMain
Imports HelixPile.MODwater
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_3D_Project

Partial Module MOD_BasalFS

    '**********************************************************************
    '* Purpose- calculate the basal FS 

    Function Calculate_BasalFSIndex_Basic(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MyB As MOD_BoringClass.Boring, ByRef ST As MOD_StageClass.Stage, ByRef STF As MOD_StageClass.Stage,
                                    ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection,
                                    ByRef Dbase As Double,
                                    ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Winst As MOD_WallResults.WallInstance,
                                    ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef nWindex As Integer) As Double

        'Calculate the basal factor of safety for the input excavation depth and criteria.
        '
        'Particulars-
        'This calculates the basal stability factor using the Terzaghi method.

        '***VARIABLE DECLARATIONS
        Dim X1     As Integer 'Counting variables
        ' Index of the last entry in the three parallel arrays below; -1 means nothing has been
        ' collected yet, and every append increments it and resizes all three arrays together.
        Dim N_fj As Integer = -1
        ' Cohesion per collected point, already in the units of the wall result arrays.
        Dim N_c() As Double
        ' Friction angle per collected point; it is fed straight into Math.Tan, so entries are
        ' kept in radians.
        Dim FrJj() As Double
        ' Elevation of each collected point, later used as the depth at which effective and
        ' vertical stresses are evaluated.
        Dim RBaseJ() As Double

        Dim Wp As Double        'water pressure at point in question (kN/m2 or psf)
        Dim FS_Basal As Double  'calculated basal factor of safety

        Dim AVE_V As Double

        Dim tempD As Double    'temporary depth value of the firm layer

        Dim Av As Double       'average vertical effective stress below the level of the water pressure in the excavation (kN/m2 or psf)
        Dim V1, V2, V3 As Double 'vertical stress points at wall (1), 0.5*D distance (2), and D distance (3)
        Dim SvExc As Double    'effective vertical stress at the excavation subgrade
        Dim QsurY As Double

        Dim U_TOP As Double 'pore pressure at top of excavation (kN/m2 or psf)

        Dim MinXbase As Double 'local post variable
        Dim MaxXbase As Double 'local post variable

        Dim AveFricI As Double
        Dim Vp1 As Double
        Dim CV As Double
        Dim XRjj As Integer
        Dim Base_L As Double
        Dim Base_R As Double
        Dim QyIndex As Integer

        Dim dlt As MOD_SlopeStabl.SlopePoint
        Dim drt As MOD_SlopeStabl.SlopePoint

        '*************************************************************
        '*********************ACTUAL CODE*****************************
        '*************************************************************

        '1.  Set up some of our main arrays and other stuff.


        If UseCustomLineMode = True Then 'User has specified special shallow soil lines, so let's update our project wide boring computations at the current wall instance before continuing.
            ' The boring is regenerated before any soil lookup so that the SoilAt_XYZ and SVE
            ' calls below see the custom shallow layer lines at this wall position.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, MySoils, P3)
        End If

        ' Set to -1 when the left ground ends higher than the right ground and to 1 when it ends
        ' lower. It picks which side's strengths and stresses are used.
        Dim FS_Index As Integer

        ' Sentinel value: if the search below the wall bottom hits a zero or negative node
        ' spacing, control jumps to the output with this -1 still in place.
        FS_Basal = -1.0#

        Dim GwL As Double  'current left    water table elev.
        Dim GwR As Double  'current right   water table elev.

        ' Water table elevations on each side at the wall's x position, passed later to SVE for
        ' the matching side.
        Call ST.GetLeftRightWaterElev(GwL, GwR, MyW.RES.x)

        Dim nsrfL As Integer
        Dim BaseL As Double
        Dim BaseR As Double
        Dim BaseDif As Double

        ' The last point of the left surface and the first point of the right surface are the
        ' grades that meet at the wall.
        nsrfL = ST.SurfaceL.GetUpperBound(0)
        BaseL = Math.Max(ST.SurfaceL(nsrfL).Y, ST.SurfaceR(0).Y)
        BaseR = Math.Min(ST.SurfaceL(nsrfL).Y, ST.SurfaceR(0).Y)

        ' BaseDif is the excavation height H; for example, grades at 10.0 and 4.0 give H = 6.0.
        ' Zero or negative means the grades are level and the factor is set to 1000.
        BaseDif = BaseL - BaseR

        '//IF EXCAVATION LEVEL IS ABOVE THE TOE OF THE WALL;

        Dim tSoil As New MODsoils.Soil(False)

        If BaseDif > 0.0# Then

            ' Exactly one of these two tests holds, because BaseDif > 0 rules out equal grades.
            If ST.SurfaceL(nsrfL).Y > ST.SurfaceR(0).Y Then FS_Index = -1
            If ST.SurfaceL(nsrfL).Y < ST.SurfaceR(0).Y Then FS_Index = 1

            If OptRecordXML = True Then

                Call MyXML.Add_SimpleText(" ")
                Call MyXML.Add_SimpleText("Evaluate basal stability for stage " & ST.Name)
                Call MyXML.Add_SimpleEqual("H", "exc", Math.Round(BaseDif, 3), MyI.UnitL & " excavation depth.")
                Call MyXML.Add_SimpleText("Examine soil layers from excavation subgrade to botom of wall, but limit to Hexc below.")

            End If
            'Set index for strength calculations and the implied height that we will be evaluating the basal stability
            'Note, if Base_L >0 then right is higher and cohesive strengths are on right, not left.
            '4. Used Righthand strengths if basement grade is on the right and vice versa.

            If DS.SoilZones.Count = 0 Then

                '7. Collect the shear strengths below the excavation subgrade, down to Hexc or to the first rock layer.

                For X1 = MyW.RES.iExc(MyN) To MyW.Nd
                    ' Depth of node X1 below the excavation node; the loop stops once this reaches
                    ' H.
                    Base_L = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(X1)

                    tSoil = SoilAt_XYZ(MyN, MyW.RES.x, MyW.RES.EL(X1), ST, MyB, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0#)

                    ' Soil type 5 is handled as rock, as the recorded message below states.
                    If tSoil.SoilType <> 5 Then
                        N_fj += 1
                        ReDim Preserve N_c(N_fj)
                        ReDim Preserve RBaseJ(N_fj)
                        ReDim Preserve FrJj(N_fj)

                        ' With no soil zones, strengths come from one side only: left result
                        ' arrays for FS_Index -1, right arrays for FS_Index 1.
                        If FS_Index <= 0 Then
                            N_c(N_fj) = MyW.SpLI(X1).c(MyN)
                            FrJj(N_fj) = MyW.SpLI(X1).FR(MyN)
                        Else
                            N_c(N_fj) = MyW.SpRI(X1).c(MyN)
                            FrJj(N_fj) = MyW.SpRI(X1).FR(MyN)
                        End If

                        RBaseJ(N_fj) = MyW.RES.EL(X1)
                    Else
                        ' Rock right at subgrade with nothing collected yet means no basal failure
                        ' is possible, so the factor is fixed at 1000 and all later work is
                        ' skipped.
                        If Base_L = 0.0# Then
                            If N_c Is Nothing = False Then
                                Exit For

                            Else
                                FS_Basal = 1000.0#

                                'AddXML
                                If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Rock layer encountered at excavation subgrade, FS", "basal", "1000", " basal stability not applicable.")

                                GoTo 3

                            End If


                        Else
                            ' Rock found below subgrade is still recorded once as the last point,
                            ' and then the search stops.
                            N_fj += 1
                            ReDim Preserve N_c(N_fj)
                            ReDim Preserve RBaseJ(N_fj)
                            ReDim Preserve FrJj(N_fj)

                            If FS_Index <= 0 Then
                                N_c(N_fj) = MyW.SpLI(X1).c(MyN)
                                FrJj(N_fj) = MyW.SpLI(X1).FR(MyN)
                            Else
                                N_c(N_fj) = MyW.SpRI(X1).c(MyN)
                                FrJj(N_fj) = MyW.SpRI(X1).FR(MyN)
                            End If

                            RBaseJ(N_fj) = MyW.RES.EL(X1)

                            Exit For

                        End If

                    End If

                    '12-21-2022
                    If Base_L >= BaseDif Then Exit For


                Next X1
            Else

                ' When soil zones exist, the soil type is sampled at the wall x or at the start of
                ' the right surface, and each strength is the mean of the left and right array
                ' values.
                For X1 = MyW.RES.iExc(MyN) To MyW.Nd
                    Base_L = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(X1)

                    If FS_Index <= 0 Then
                        tSoil = SoilAt_XYZ(MyN, MyW.RES.x, MyW.RES.EL(X1), ST, MyB, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0#)
                    Else
                        tSoil = SoilAt_XYZ(MyN, ST.SurfaceR(0).X, MyW.RES.EL(X1), ST, MyB, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0#)
                    End If

                    If tSoil.SoilType <> 5 Then
                        N_fj += 1
                        ReDim Preserve N_c(N_fj)
                        ReDim Preserve RBaseJ(N_fj)
                        ReDim Preserve FrJj(N_fj)

                        N_c(N_fj) = 0.5# * (MyW.SpLI(X1).c(MyN) + MyW.SpRI(X1).c(MyN))
                        FrJj(N_fj) = 0.5# * (MyW.SpLI(X1).FR(MyN) + MyW.SpRI(X1).FR(MyN))
                        RBaseJ(N_fj) = MyW.RES.EL(X1)

                    Else

                        If Base_L = 0.0# Then
                            If N_c IsNot Nothing Then
                                Exit For

                            Else
                                FS_Basal = 1000.0#

                                'ADD XML
                                If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Rock layer encountered at excavation subgrade, FS", "basal", "1000", " basal stability not applicable.")

                                GoTo 3

                            End If


                        Else
                            N_fj += 1
                            ReDim Preserve N_c(N_fj)
                            ReDim Preserve RBaseJ(N_fj)
                            ReDim Preserve FrJj(N_fj)

                            N_c(N_fj) = 0.5# * (MyW.SpLI(X1).c(MyN) + MyW.SpRI(X1).c(MyN))
                            FrJj(N_fj) = 0.5# * (MyW.SpLI(X1).FR(MyN) + MyW.SpRI(X1).FR(MyN))
                            RBaseJ(N_fj) = MyW.RES.EL(X1)

                            Exit For

                        End If

                    End If

                    '12-21-2022
                    If Base_L >= BaseDif Then Exit For

                Next X1

            End If

            ' Depth reached along the wall nodes, reported back through the ByRef Dbase.
            Dbase = Base_L


            'in case the wall bottom is closer than the Hexc depth...
            '

            If Base_L < BaseDif Then

                If OptRecordXML Then Call MyXML.Add_SimpleText("Investigate soils for basal stability within H below the excavation subgrade:")

                ' The spacing of the last two wall nodes is reused as the step for sampling below
                ' the wall bottom, rounded to 5 decimals.
                tempD = MyW.RES.EL(MyW.Nd - 1) - MyW.RES.EL(MyW.Nd)

                'look further layers below the wall bottom...
                tempD = Math.Round(tempD, 5)

                While Base_L < BaseDif
                    ' A zero or negative step would never advance Base_L, so the routine exits
                    ' with the -1 sentinel.
                    If tempD <= 0 Then GoTo 3

                    Base_L += tempD

                    ' Elevation of the sample: the top node elevation less H less the current
                    ' depth below subgrade.
                    Base_R = MyW.RES.EL(0) - BaseDif - Base_L

                    tSoil = SoilAt_XYZ(MyN, MyW.RES.x, Base_R, ST, MyB, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0#)

                    If tSoil.SoilType <> 5 Then

                        N_fj += 1
                        ReDim Preserve N_c(N_fj)
                        ReDim Preserve RBaseJ(N_fj)
                        ReDim Preserve FrJj(N_fj)

                        ' Soil objects carry raw strengths, so they are converted to the array
                        ' units. System 1 divides by 1000 and systems 2 and up multiply by ConvC;
                        ' any other value leaves the entry at 0.
                        Select Case MyI.UnitSystem
                            Case 1
                                N_c(N_fj) = tSoil.c / 1000.0#
                            Case Is >= 2  '9-16-2017 enh
                                N_c(N_fj) = tSoil.c * MyI.ConvC
                        End Select
                        ' Degrees to radians, matching the friction values taken from the wall
                        ' arrays.
                        FrJj(N_fj) = tSoil.FR * Math.PI / 180.0#


                        RBaseJ(N_fj) = Base_R

                    Else

                        ' Rock ends the search at the depth just sampled, skipping the step-back
                        ' below.
                        GoTo Back
                    End If
                End While

                ' Steps back by one spacing after the final sample overshoots H. Example: start
                ' 3.2, step 0.5, H 5.0 samples 3.7, 4.2, 4.7 and 5.2, and Dbase then reports 4.7.
                Base_L -= tempD
            End If

Back:
            Dbase = Base_L


            '8. Calculate weighted average vertical effective startss behind wall based on 0.5*Hexc behind wall (left or right"
            '   and averaging the computations from 0.5*Hexc plus the Wall length (the inclusion depth in the backfill soils propping the wall that will increase the effective stress.)

            If Winst.UseRT_Wall Then
                ' For the wall type taking this branch, the plan extent comes from the minimum and
                ' maximum of its x coordinates; otherwise it spans X to X+W.
                MinXbase = Array_FindMin(DS.Staging(nWindex).RT_Wal.x)
                MaxXbase = Array_FindMax(DS.Staging(nWindex).RT_Wal.x)
            Else
                MinXbase = Winst.X
                MaxXbase = Winst.X + Winst.W
            End If


            If N_fj >= 0 Then

                Vp1 = 0.0#
                Wp = 0.0#
                Av = 0.0#

                ' The first entry is the subgrade point itself. It is left out of the average
                ' unless it is the only entry.
                If N_fj = 0 Then
                    XRjj = 0
                Else
                    XRjj = 1
                End If

                Dim XX As Integer

                If Winst.WallIsInclined = False Then
                    ' For each point, cohesion is summed and half of σ'v·tanφ is added at each
                    ' edge of the wall. Each point therefore contributes c plus the mean of the
                    ' two edge values.
                    For XX = XRjj To N_fj
                        Vp1 += N_c(XX)
                        Wp = Water_UatXYZ(MyN, MyGWT, Winst, ST, STF, MinXbase, RBaseJ(XX), 0.0#, MyI.UnitSystem, MyI, DS, MyW, P3)
                        Av += 0.5# * SVE(P3.Slabs, MyN, MinXbase, RBaseJ(XX), GwL, Wp, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3) * Math.Tan(FrJj(XX))
                        Wp = Water_UatXYZ(MyN, MyGWT, Winst, ST, STF, MaxXbase, RBaseJ(XX), 0.0#, MyI.UnitSystem, MyI, DS, MyW, P3)
                        Av += 0.5# * SVE(P3.Slabs, MyN, MaxXbase, RBaseJ(XX), GwR, Wp, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3) * Math.Tan(FrJj(XX))
                    Next XX
                Else
                    Dim XleftBase As Double
                    Dim XRightBase As Double

                    ' For an inclined wall, the edges shift by the toe offset (height above the
                    ' active wall bottom)·tan(BetaWall): to the right for a non-negative angle, to
                    ' the left for a negative one.
                    If FS_Index <= 0 Then
                        'Define XleftBase
                        '*Like before, we'll need to calculate left and right locations for calculations that involve data outside of the zone of the wall
                        If Winst.BetaWall >= 0.0# Then
                            XleftBase = Math.Min(Winst.X, ST.GetSurfaceELleftX())

                            XRightBase = ST.SurfaceR(0).X + (ST.SurfaceR(0).Y - ST.WallBottomActive) * Math.Tan(RAD(Winst.BetaWall))

                        Else
                            XleftBase = Math.Min(Winst.X, ST.GetSurfaceELleftX()) - (ST.GetSurfaceELleft() - ST.WallBottomActive) * Math.Tan(Math.Abs(RAD(Winst.BetaWall)))
                            XRightBase = ST.SurfaceR(0).X

                        End If


                    Else

                        'Define XleftBase
                        '*Like before, we'll need to calculate left and right locations for calculations that involve data outside of the zone of the wall

                        If Winst.BetaWall >= 0.0# Then
                            XleftBase = Math.Min(Winst.X, ST.GetSurfaceELleftX())

                            XRightBase = ST.SurfaceR(0).X + (ST.SurfaceR(0).Y - ST.WallBottomActive) * Math.Tan(RAD(Winst.BetaWall))
                        Else
                            XleftBase = Math.Min(Winst.X, ST.GetSurfaceELleftX()) - (ST.GetSurfaceELleft() - ST.WallBottomActive) * Math.Tan(Math.Abs(RAD(Winst.BetaWall)))
                            XRightBase = ST.SurfaceR(0).X

                        End If

                    End If

                    For XX = XRjj To N_fj
                        Vp1 += N_c(XX)

                        Wp = Water_UatXYZ(MyN, MyGWT, Winst, ST, STF, XleftBase, RBaseJ(XX), 0.0#, MyI.UnitSystem, MyI, DS, MyW, P3)
                        CV = SVE(P3.Slabs, MyN, XleftBase, RBaseJ(XX), GwL, Wp, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)
                        Av += 0.5# * CV * Math.Tan(FrJj(XX))

                        Wp = Water_UatXYZ(MyN, MyGWT, Winst, ST, STF, XRightBase, RBaseJ(XX), 0.0#, MyI.UnitSystem, MyI, DS, MyW, P3)
                        CV = SVE(P3.Slabs, MyN, XRightBase, RBaseJ(XX), GwR, Wp, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)
                        Av += 0.5# * CV * Math.Tan(FrJj(XX))

                    Next XX

                End If

                ' Mean equivalent strength over the counted points. Example: two counted points
                ' with c of 20 and 30 and edge-averaged σ'·tanφ of 10 and 14 give (50 + 24) / 2 =
                ' 37.
                AveFricI = (Vp1 + Av) / (N_fj + 1 - XRjj)
            Else

                FS_Basal = 0.0#

            End If


            If OptRecordXML = True Then
                Call MyXML.Add_SimpleText("Average shear and frictional strengths over depth of interest.")
                Call MyXML.Add_ThreeParameterMerge("Equivalent undrained shear strength based on S", "u.ave", "(c or S", "u", "", ") + ", "", GREEK_Sigma, "v.eff", "", "", "tan(" & GREEK_PHI & ")", "", "", "", Math.Round(AveFricI, 3), MyI.UnitS)
            End If

            ' With no strength entries collected, the factor is set to 1000 instead of being
            ' computed.
            If N_fj = -1 Then
                FS_Basal = 1000.0#
            Else

                Dim mySearchX As New SlidingSurface

                If FS_Index = -1 Then 'Left/Upper excavation grade is lower, kick-out is larger.
                    ' A single slice is built on the higher left side, spanning 0.7·H back from
                    ' the wall and reaching down to the active wall bottom. The out-of-plane
                    ' limits are set first because Qy_Slice takes them as bounds.
                    mySearchX.Slices = {New SlopeSlice(0)}
                    mySearchX.SetOutOfPlane3Dlimits(MyN, Winst, DS, DS.SlopeSR(0), P3)

                    Dim YLimMin As Double = mySearchX.YlimMIN
                    Dim YlimMax As Double = mySearchX.YlimMax

                    With mySearchX
                        .Slices(0).Xs1 = MyW.RES.x - 0.7 * BaseDif
                        .Slices(0).Xs2 = MyW.RES.x
                        .Slices(0).ZT1 = Y_SurfaceGeneral(MyN, .Slices(0).Xs1, DS, P3)
                        .Slices(0).ZT2 = Y_SurfaceGeneral(MyN, .Slices(0).Xs2, DS, P3)

                        .Slices(0).Zs1 = ST.WallBottomActive
                        .Slices(0).Zs2 = ST.WallBottomActive

                    End With

                    Call mySearchX.Qy_Slice(MyN, YLimMin, YlimMax, mySearchX, DS.SlopeSR(0), DS, tempUserCode, ST.DR_Side, QyIndex, False, 1.0#, False, dlt, P3)
                    ' The slice surcharge is divided by its width, 0.7·H, to get an average
                    ' surcharge per unit width.
                    QsurY = mySearchX.Slices(0).QsurY / (0.7 * BaseDif)

                    ' Vertical stress at the first collected elevation is taken at the wall, 0.5·H
                    ' and H behind it on the higher side, with zero pore pressure passed in.
                    V1 = SVE(P3.Slabs, MyN, MyW.RES.x, RBaseJ(0), GwL, 0.0#, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                    V2 = SVE(P3.Slabs, MyN, MyW.RES.x - 0.5# * Math.Abs(BaseDif), RBaseJ(0), GwL, 0.0#, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                    V3 = SVE(P3.Slabs, MyN, MyW.RES.x - Math.Abs(BaseDif), RBaseJ(0), GwL, 0.0#, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                    ' Pore pressure and effective stress at the excavation node come from the
                    ' excavated (right) side's arrays; the FS_Index 1 branch mirrors this with the
                    ' left arrays.
                    U_TOP = MyW.WpresR(MyW.RES.iExc(MyN), MyN)
                    SvExc = MyW.SvR(MyW.RES.iExc(MyN), MyN)

                ElseIf FS_Index = 1 Then

                    mySearchX.Slices = {New SlopeSlice(0)}
                    mySearchX.SetOutOfPlane3Dlimits(MyN, Winst, DS, DS.SlopeSR(0), P3)

                    Dim YLimMin As Double = mySearchX.YlimMIN
                    Dim YlimMax As Double = mySearchX.YlimMax

                    With mySearchX
                        .Slices(0).Xs1 = ST.SurfaceR(0).X
                        ' This mirror case builds the slice to the right of the right surface's
                        ' start, and measures V1 to V3 from the wall's right edge at X+W.
                        .Slices(0).Xs2 = ST.SurfaceR(0).X + 0.7 * BaseDif
                        .Slices(0).ZT1 = Y_SurfaceGeneral(MyN, .Slices(0).Xs1, DS, P3)
                        .Slices(0).ZT2 = Y_SurfaceGeneral(MyN, .Slices(0).Xs2, DS, P3)

                        .Slices(0).Zs1 = ST.WallBottomActive
                        .Slices(0).Zs2 = ST.WallBottomActive

                    End With

                    Call mySearchX.Qy_Slice(MyN, YLimMin, YlimMax, mySearchX, DS.SlopeSR(0), DS, tempUserCode, ST.DR_Side, QyIndex, False, 1.0#, False, drt, P3)
                    QsurY = mySearchX.Slices(0).QsurY / (0.7 * BaseDif)

                    V1 = SVE(P3.Slabs, MyN, Winst.X + Winst.W, RBaseJ(0), GwR, 0.0#, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                    V2 = SVE(P3.Slabs, MyN, Winst.X + Winst.W + 0.5# * Math.Abs(BaseDif), RBaseJ(0), GwR, 0.0#, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                    V3 = SVE(P3.Slabs, MyN, Winst.X + Winst.W + Math.Abs(BaseDif), RBaseJ(0), GwR, 0.0#, ST, MyB, Winst, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                    U_TOP = MyW.WpresL(MyW.RES.iExc(MyN), MyN)
                    SvExc = MyW.SvL(MyW.RES.iExc(MyN), MyN)

                End If


                ' Simple mean of the three vertical stresses, used as the driving load in the
                ' denominator.
                AVE_V = (V1 + V2 + V3) / 3.0#

                If OptRecordXML = True Then
                    Call MyXML.Add_SimpleText("Calculate total vertical stress at wall, 0.5 H, and H distances behind wall:")
                    Call MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_wall", CStr(Math.Round(V1, 3)), MyI.UnitS)
                    Call MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_0.5H", CStr(Math.Round(V2, 3)), MyI.UnitS)
                    Call MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_1.0H", CStr(Math.Round(V3, 3)), MyI.UnitS)
                    Call MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_Average", CStr(Math.Round(AVE_V, 3)), MyI.UnitS)
                    Call MyXML.Add_SimpleEqual("Surcharge q", "sur.ave", CStr(Math.Round(QsurY, 3)), MyI.UnitS & " averaged over 0.7H behind the excavation")
                End If

                ' A lined excavation gets no credit for water pressure at the subgrade.
                If DS.Staging(0).S(MyN).Water.UseLining = True Then U_TOP = 0.0#

                If OptRecordXML = True Then
                    'AddXML
                    Call MyXML.Add_SimpleEqual("Water pressure at top u", "top", CStr(Math.Round(U_TOP, 3)), MyI.UnitS)
                End If


                ' This guard avoids dividing by zero when the vertical stress is zero; the factor
                ' is then reported as 0.
                If AVE_V = 0.0# Then

                    FS_Basal = 0.0#

                    If OptRecordXML = True Then
                        'AddXML
                        Call MyXML.Add_SimpleEqual("set FS", "basal", "0", " since vertical stress is zero.")

                    End If
                Else
                    ' Bearing term 5.7·S plus subgrade water pressure and effective stress, over
                    ' mean vertical stress plus surcharge. Example: S = 37, u = 20, σ' = 30, σv =
                    ' 150 and q = 10 give (210.9 + 50) / 160 ≈ 1.63.
                    FS_Basal = (5.7# * AveFricI + U_TOP + SvExc) / (AVE_V + QsurY)

                    If OptRecordXML = True Then
                        'AddXML
                        Call MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(SvExc, 3), MyI.UnitS & " effective vertical stress at excavation level (at subgrade).")
                        Call MyXML.Add_FractionGeneric("FS", "basal", New String(2) {}, {"5.7 S", " + u", " + " & GREEK_Sigma}, {"u.ave", "top", "v.eff"}, New String(2) {}, New String(1) {}, {GREEK_Sigma, "+ q"}, {"vt_Average", "sur.ave"}, New String(1) {}, Math.Round(FS_Basal, 3), " (ignores 3D effects)")
                    End If

                End If

            End If


        Else

            ' Level grades (H ≤ 0) leave no excavation to check, so a nominal 1000 is returned.
            FS_Basal = 1000.0#
            If OptRecordXML = True Then
                'AddXML
                Call MyXML.Add_SimpleEqual("FS", "basal", "1000", " set as firm layer or other condition encountered.")
            End If

        End If

3:

        'The actual output/echo
        '*OUTPUT ECHO

        tempECHO = tempECHO & MySpaceS & "* Basal Factor of Safety: FS= " & CStr(Math.Round(FS_Basal, 3)) & vbCrLf

        ' The return value is 1000 for rock at subgrade, level grades or no strength points, 0 for
        ' zero vertical stress, -1 for a zero step below the wall, and otherwise the computed
        ' ratio.
        Return FS_Basal

    End Function

End Module
