' Works out basal stability inputs for an excavation wall at stage MyN.
' SetVerticalStressesForBasal samples total vertical stress at three distances on each side of the
' wall and adds a surcharge averaged over a strip behind the wall. It returns its results only
' through its ByRef arguments. Calculate_BasalFSIndex_CircularSlope builds one circular slip
' surface centred at the lowest active support level, slices it, applies surcharge, runs the
' selected limit-equilibrium method and returns the rotational factor of safety. In the stress
' routine, DR_Side -1 puts the driving side left of the wall and 1 puts it right.
Imports HelixPile.ModBorings
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.MOD_SVE
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MODsoils
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MODwater

Partial Module MOD_BasalFS

    ''' <summary>
    ''' Gives tempGDR as the mean of three driving-side samples plus the surcharge average, and
    ''' tempGRES as the mean of three resisting-side samples. Example: driving samples 100, 120 and
    ''' 140, QsurY 14 and Htemp 10 give 120 + 14/7 = 122. Only DR_Side -1 and 1 are handled. Any
    ''' other value leaves every sample and the surcharge at zero, so both averages become zero and
    ''' tempUtopDR and tempUtopRES keep their incoming values.
    ''' </summary>
    Private Sub SetVerticalStressesForBasal(ByRef DR_Side As Integer, ByRef MyEL As Double, ByRef MyN As Integer, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyWres As WallResults, ByRef Htemp As Double, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyI As ProjectInformation, ByRef tempUserCode As General_SoilCode, ByRef ELwl As Double, ByRef ELwR As Double, ByRef MyXML As MyXML_Result, ByRef OptRecordXML As Boolean, ByRef tempGRES As Double, ByRef tempGDR As Double, ByRef tempUtopDR As Double, ByRef tempUtopRES As Double, ByRef MyW As WallInstance, ByRef P3 As Project3D_Deep)


        ' A one-slice surface used only to integrate surcharge over a flat strip through Qy_Slice.
        Dim slip1 As New SlidingSurface
        Dim tempSVE_Ai As Double
        Dim tempSVE_Bi As Double
        Dim tempSVE_Ci As Double
        Dim tempSVE_Di As Double
        Dim tempSVE_Ei As Double
        Dim tempSVE_Fi As Double
        Dim Pinslice As New SlopePoint
        Dim QYmin As Double
        Dim QYmax As Double


        Dim tempTOTAL_1 As Double
        Dim tempTOTAL_Phi1 As Double

        Select Case DR_Side
            Case -1

                ' The single slice spans from 0.7·Htemp behind the wall face to the face. Its base
                ' is flat at MyEL, and its top follows the ground surface at each end.
                ReDim slip1.Slices(0)
                slip1.Slices(0) = New SlopeSlice(0)

                ' The out-of-plane limits from the 3D project set the y range that Qy_Slice
                ' integrates over.
                slip1.SetOutOfPlane3Dlimits(MyN, MyW, DS, DS.SlopeSR(0), P3)
                QYmin = slip1.YlimMIN
                QYmax = slip1.YlimMax

                slip1.Slices(0).Xs1 = MyW.X - 0.7 * Htemp
                slip1.Slices(0).Xs2 = MyW.X

                slip1.Slices(0).ZT1 = Y_SurfaceGeneral(MyN, slip1.Slices(0).Xs1, DS, P3)
                slip1.Slices(0).ZT2 = Y_SurfaceGeneral(MyN, slip1.Slices(0).Xs2, DS, P3)

                slip1.Slices(0).Zs1 = MyEL
                slip1.Slices(0).Zs2 = MyEL

                ' Qy_Slice fills QsurY for the slice. Dividing by the strip width 0.7·Htemp turns
                ' it into an average pressure, so Htemp must be nonzero.
                slip1.Qy_Slice(MyN, QYmin, QYmax, slip1, DS.SlopeSR(0), DS, tempUserCode, ST.DR_Side, 0, False, 1.0, False, Pinslice, P3)

                'Calculate surcharge pressure
                tempTOTAL_Phi1 = slip1.Slices(0).QsurY / (0.7 * Htemp)

                'Calculate soil pressure
                tempSVE_Ai = SVE(P3.Slabs, MyN, MyW.X, MyEL, ELwl, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                ' Driving-side points sit at the wall face and at 0.5|H| and |H| beyond it, all
                ' using the left water level. The resisting-side points D to F start at MyW.X +
                ' MyW.W(), the far face of the wall. The flag after DS is True only for the
                ' resisting-side calls, in both cases.
                tempSVE_Bi = SVE(P3.Slabs, MyN, MyW.X - 0.5 * Math.Abs(Htemp), MyEL, ELwl, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                tempSVE_Ci = SVE(P3.Slabs, MyN, MyW.X - Math.Abs(Htemp), MyEL, ELwl, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                tempSVE_Di = SVE(P3.Slabs, MyN, MyW.X + MyW.W(), MyEL, ELwR, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)
                tempSVE_Ei = SVE(P3.Slabs, MyN, MyW.X + MyW.W() + 0.5 * Math.Abs(Htemp), MyEL, ELwR, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)
                tempSVE_Fi = SVE(P3.Slabs, MyN, MyW.X + MyW.W() + Math.Abs(Htemp), MyEL, ELwR, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)

                ' Top water pressures are read at the surface index for the driving side and at
                ' the excavation index for the resisting side. Case 1 swaps which of WpresL and
                ' WpresR feeds each output.
                tempUtopDR = MyWres.WpresL(MyWres.RES.iSUR(MyN), MyN)
                tempUtopRES = MyWres.WpresR(MyWres.RES.iExc(MyN), MyN)
            Case 1
                ReDim slip1.Slices(0)
                slip1.Slices(0) = New SlopeSlice(0)

                slip1.SetOutOfPlane3Dlimits(MyN, MyW, DS, DS.SlopeSR(0), P3)
                QYmin = slip1.YlimMIN
                QYmax = slip1.YlimMax

                ' Mirror of case -1. The surcharge strip starts at the first point of the right
                ' surface, not at the wall line.
                slip1.Slices(0).Xs1 = ST.SurfaceR(0).X
                slip1.Slices(0).Xs2 = ST.SurfaceR(0).X + 0.7 * Htemp

                slip1.Slices(0).ZT1 = Y_SurfaceGeneral(MyN, slip1.Slices(0).Xs1, DS, P3)
                slip1.Slices(0).ZT2 = Y_SurfaceGeneral(MyN, slip1.Slices(0).Xs2, DS, P3)

                slip1.Slices(0).Zs1 = MyEL
                slip1.Slices(0).Zs2 = MyEL

                slip1.Qy_Slice(MyN, QYmin, QYmax, slip1, DS.SlopeSR(0), DS, tempUserCode, ST.DR_Side, 0, False, 1.0, False, Pinslice, P3)

                'Calculate surcharge pressure
                tempTOTAL_Phi1 = slip1.Slices(0).QsurY / (0.7 * Htemp)

                'Calculate soil pressure
                tempSVE_Ai = SVE(P3.Slabs, MyN, MyW.X + MyW.W(), MyEL, ELwR, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                ' Same sampling as case -1 but mirrored: the driving samples are right of the wall
                ' with ELwR, and the resisting samples are left with ELwl.
                tempSVE_Bi = SVE(P3.Slabs, MyN, MyW.X + MyW.W() + 0.5 * Math.Abs(Htemp), MyEL, ELwR, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                tempSVE_Ci = SVE(P3.Slabs, MyN, MyW.X + MyW.W() + Math.Abs(Htemp), MyEL, ELwR, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, False, False, tempUserCode, True, P3)
                tempSVE_Di = SVE(P3.Slabs, MyN, MyW.X, MyEL, ELwl, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)
                tempSVE_Ei = SVE(P3.Slabs, MyN, MyW.X - 0.5 * Math.Abs(Htemp), MyEL, ELwl, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)
                tempSVE_Fi = SVE(P3.Slabs, MyN, MyW.X - Math.Abs(Htemp), MyEL, ELwl, 0.0, ST, MyB, MyW, True, MyI.UnitSystem, MySoils, DS, True, False, tempUserCode, True, P3)

                tempUtopRES = MyWres.WpresL(MyWres.RES.iSUR(MyN), MyN)
                tempUtopDR = MyWres.WpresR(MyWres.RES.iExc(MyN), MyN)
        End Select


        ' Plain three-point averages. Only the driving side receives the surcharge term.
        tempGRES = (tempSVE_Di + tempSVE_Ei + tempSVE_Fi) / 3
        tempGDR = (tempSVE_Ai + tempSVE_Bi + tempSVE_Ci) / 3 + tempTOTAL_Phi1

        tempTOTAL_1 = (tempSVE_Ai + tempSVE_Bi + tempSVE_Ci) / 3
        ' Reporting only: values are rounded to 3 decimals for the XML record, while the returned
        ' values keep full precision.
        If OptRecordXML = True Then
            MyXML.Add_SimpleText("Calculate total vertical stress at wall, 0.5 H, and H distances behind wall (retained side):")
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_wall.DR", Math.Round(tempSVE_Ai, 3), MyI.UnitS)
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_0.5H.DR", Math.Round(tempSVE_Bi, 3), MyI.UnitS)
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_1.0H.DR", Math.Round(tempSVE_Ci, 3), MyI.UnitS)

            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_Average.DR1", Math.Round(tempTOTAL_1, 3), MyI.UnitS)
            MyXML.Add_SimpleEqual("Surcharge q", "sur.ave", Math.Round(tempTOTAL_Phi1, 3), MyI.UnitS & " averaged over 0.7H behind the excavation")
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_Average.DR", Math.Round(tempGDR, 3), MyI.UnitS & " including surcharge")

            MyXML.Add_SimpleText("Calculate total vertical stress at wall, 0.5 H, and H distances from wall (excavation side):")
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_wall.R", Math.Round(tempSVE_Di, 3), MyI.UnitS)
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_0.5.R", Math.Round(tempSVE_Ei, 3), MyI.UnitS)
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_1.0H.R", Math.Round(tempSVE_Fi, 3), MyI.UnitS)
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt_Average.RES", Math.Round(tempGRES, 3), MyI.UnitS)
        End If

        If ST.Water.UseLining = True Then
        End If

        If OptRecordXML = True Then
            MyXML.Add_SimpleEqual("Water pressure at top u", "topDR", Math.Round(tempUtopDR, 3), MyI.UnitS)
            MyXML.Add_SimpleEqual("Water pressure at top u", "topRES", Math.Round(tempUtopRES, 3), MyI.UnitS)

        End If

    End Sub



    ''' <summary>
    ''' Returns CircularSurface.FSrot. The value is 1000 when the ground levels on both sides of the
    ''' wall are equal. When OptCopyToStageRES is True, the sliced surface is also stored in
    ''' ST.CircSurface.
    ''' </summary>
    Public Function Calculate_BasalFSIndex_CircularSlope(ByRef P3 As Project3D_Deep,
        ByRef MyN As Integer, ByRef MyW As WallResults, ByVal MyB As Boring, ByRef ST As Stage, ByRef STF As Stage,
        ByRef MyGWT As GroundWaterStageData, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil),
        ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef Dbase As Double,
        ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String,
        ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef Windex As Integer,
        Optional ByVal OptCopyToStageRES As Boolean = False) As Double


        Dim PA As SlopePoint
        Dim ZsupActive() As Double
        Dim iSupLow As Integer = -1
        Dim ZsupBOT As Double
        Dim ZGL As Double
        Dim xCenter As Double

        ' Collects the elevations of supports active at stage MyN that attach to wall Windex at
        ' either end. iSupLow ends as the count minus one, or -1 if there are none.
        If DS.Supports.Count <> 0 Then
            For i1 As Integer = 0 To DS.Supports.Count - 1
                If DS.Supports(i1).IsActive(MyN) = True AndAlso (DS.Supports(i1).WallIndex = Windex Or DS.Supports(i1).WallIndexEnd = Windex) Then
                    iSupLow = iSupLow + 1
                    ReDim Preserve ZsupActive(iSupLow)
                    ZsupActive(iSupLow) = DS.Supports(i1).Z
                End If
            Next
        End If
        ' Ground levels at the wall come from the last left-surface point and the first
        ' right-surface point. tempDsoil is their height difference, which is the unbalanced soil
        ' height.
        Dim GroundA As Double = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
        Dim GroundB As Double = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
        Dim tempDsoil As Double = GroundA - GroundB
        ' The pivot is the lowest active support, but never below the lower ground. Example:
        ' supports at 8 and 5 with GroundB 3 give 5, while GroundB 6 gives 6.
        If iSupLow >= 0 Then
            ZsupBOT = Array_FindMin(ZsupActive)
            ZsupBOT = Math.Max(ZsupBOT, GroundB)
        Else
            ZsupBOT = GroundB
        End If


        ' The circle centre x is the start of the right surface when DR_Side is at most 0, and the
        ' recorded resisting x otherwise.
        If ST.DR_Side <= 0 Then
            xCenter = ST.SurfaceR(0).X
        Else
            xCenter = MyW.RES.x
        End If

        ' Vertical distance from the pivot down to the active wall bottom. Example: pivot 5 and
        ' wall bottom -10 give 15, which later becomes a radius of 15.25.
        ZGL = ZsupBOT - ST.WallBottomActive

        'check if the soil can actually be moved
        Dim CircularSurface As New SlidingSurface

        Dim CircleForceSearch As SlopeSearch


        ' With no height difference there is no driving soil, so 1000 is returned as a stability
        ' sentinel.
        If tempDsoil = 0 Then 'no circular slope possible
            CircularSurface.FSrot = 1000
        Else

            ' Search settings start from DS.SlopeSR(0). The method code then comes from the
            ' staging settings for stage MyN, and the custom soil code is turned off.
            CopySlopeSearch(DS.SlopeSR(0), CircleForceSearch, False)
            CircleForceSearch.UseCustomSoilCode = False

            CircleForceSearch.Type = DS.Staging(0).S(MyN).CircularFS_SlopeMethod 'DS.SlopeSR(0).Type is not an option (not allowed to be ZERO)
            CircleForceSearch.UseUserSurface = True

            ' Slice width is ZGL/30 capped at 0.5, with at least 30 slices. Example: ZGL 9 gives
            ' 0.3, while ZGL 15 hits the 0.5 cap.
            CircleForceSearch.DX = Math.Min((ZGL / 30), 0.5)
            CircleForceSearch.nMIN = 30
            CircleForceSearch.nIter = 500
            CircleForceSearch.TOL = 0.01

            Dim xBasal() As Double
            Dim yBasal() As Double
            Dim iBasal() As Double

            PA.X = xCenter
            PA.Y = ZsupBOT
            Dim tempDRside As Integer = ST.DR_Side


            ' The circle points are generated first, and wall points are then inserted into the
            ' same arrays. The insertion works on the generated arrays, so the order matters.
            GenerateSimpleCircleSlip(MyN, xBasal, yBasal, iBasal, CircleForceSearch, ST, xCenter, ZsupBOT, ZGL, tempDRside, DS, P3)

            'now that the geometry has been created we can add it to the surface
            InsertWall_PointsForWalls(xBasal, yBasal, iBasal, CircleForceSearch, xCenter, ZsupBOT, ZGL, tempDRside, DS, True, False, False, 0.0, 0.0)

            ' The radius is padded by 0.25 only after the geometry is built. The generated points
            ' use the unpadded ZGL, while R uses the padded value.
            ZGL = ZGL + 0.25 'Add 0.25
            CircularSurface.R = ZGL
            CircularSurface.DR_Side = ST.DR_Side
            Dim Temp_SurfaceLine As New ModBorings.SurfaceLine
            ' The point arrays become the user surface that SetSlices cuts, because UseUserSurface
            ' is True.
            Temp_SurfaceLine.GenerateFromXYvalues(xBasal, yBasal, False, 0.0, 0.0)


            CircularSurface.SetOutOfPlane3Dlimits(MyN, DS.Staging(Windex).MyWall, DS, CircleForceSearch, P3)
            Dim YlimMIN As Double = CircularSurface.YlimMIN
            Dim YlimMax As Double = CircularSurface.YlimMax

            Dim iGround2Side1() As Double
            Dim iGround2Side2() As Double
            Dim tempDRgs = True

            ' Ground surface arrays for both sides are filled here because SetSlices takes them as
            ' inputs.
            SlidingSurface.SetGroundSurfaceArray(MyN, DS, iGround2Side1, iGround2Side2, tempDRgs)
            CircularSurface.SetSlices(MyN, tempDRside, DS, MyB, MySoils, CircleForceSearch, PA, Nothing, Windex, tempUserCode, False, iGround2Side1, iGround2Side2, DS.UseCustomLineMode, Nothing, Nothing, 30.0, 60.0, Temp_SurfaceLine, False, False, 1.0, True, False, P3, False)

            CircularSurface.DR_Side = ST.DR_Side


            Dim QYmin As Double = CircularSurface.YlimMIN
            Dim QYmax As Double = CircularSurface.YlimMax
            ' Surcharge is loaded into the slices after SetSlices has created them and before the
            ' solver reads them.
            CircularSurface.Qy_Slice(MyN, QYmin, QYmax, CircularSurface, CircleForceSearch, DS, tempUserCode, ST.DR_Side, 0, False, 1.0, True, PA, P3)

            ' Codes 0 and 1 run Bishop. Codes 2 and 3 run Morgenstern-Price with its last flag
            ' False and True respectively. Code 4 runs Ordinary. Any other code runs no solver, so
            ' FSrot keeps whatever value the earlier steps left.
            Select Case CircleForceSearch.Type
                Case 0, 1
                    CircularSurface.Slope_Bishop(MyN, DS, CircularSurface, CircleForceSearch, MyB, ST.DR_Side, PA, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode) 'NOTE post slip search was not performed... speeds things up yet less accurate
                Case 2
                    CircularSurface.Slope_MorgensternPrice(MyN, DS, CircularSurface, CircleForceSearch, MyB, ST.DR_Side, PA, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, False)
                Case 3
                    CircularSurface.Slope_MorgensternPrice(MyN, DS, CircularSurface, CircleForceSearch, MyB, ST.DR_Side, PA, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, True)
                Case 4
                    CircularSurface.Slope_Ordinary(MyN, DS, CircularSurface, CircleForceSearch, MyB, ST.DR_Side, PA, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode)
            End Select

            ' Both the surface properties and its slices are copied into a fresh SlidingSurface on
            ' the stage.
            If OptCopyToStageRES = True Then 'Save the slice information 'generally driving case
                ST.CircSurface = New SlidingSurface
                CircularSurface.Copy(CircularSurface, ST.CircSurface)
                CircularSurface.CopySlices(CircularSurface, ST.CircSurface)
            End If

        End If
        ' When tempDsoil is zero this returns the 1000 sentinel. Otherwise it returns the factor
        ' of safety from the solver that ran.
        Return CircularSurface.FSrot


    End Function


End Module
