' Computes the vertical (SZ) and horizontal (SX) soil stress at a 3D point (x, y, z) from surface
' loads for one construction stage. The Quick wrappers take the load lists, the stage and the wall
' axis from the project and design section, and the full methods add the buildings, footings, line
' loads and strip surcharges. Each source sits in its own Try, so a failing source counts as zero.
' Horizontal footing stress runs from Calc_SX3D_Footings_AtPoint, which picks a load factor per
' footing, through Calc_SX3D_Footing_AtPoint, which filters by side, into Footing_Sx, which picks
' a point-load, rectangular or integrated solution. Footing_Sz and Footing_Sz_AtCenter give the
' vertical stress for one footing, and stage indexes are clamped to each footing's per-stage
' arrays before use.
Option Explicit On
Imports MitaRen

Partial Module MOD_DeepCalculator
Partial Public Class DeepCalculatorSimple

    ''' <summary>
    ''' Convenience entry for the vertical stress. The caller supplies only the stage number, the
    ''' point, the design section, the project and the wall results, and the lists and stage are
    ''' looked up from them.
    ''' </summary>
    Public Shared Function Calculate_SZ3D_AtPointQuick(ByRef MyN As Integer,
                                            ByRef x As Double,
                                            ByRef y As Double,
                                            ByRef z As Double,
                                            ByRef v As Double,
                                            ByRef DS As DesignSection,
                                            ByRef tempUserCode As General_SoilCode,
                                            ByRef qPERMcalculated As Boolean,
                                            ByRef IncludeFieldSurchargesB As Boolean,
                                            ByRef P3 As Project3D_Deep,
                                            ByRef Wres As WallResults) As Double

        ' Buildings and footings come from the project, while line loads, strip surcharges and the
        ' stage object DS.Stages(MyN) come from the design section. The wall's own axis angle
        ' Wres.RES.xAxisRAD is used as THETArad, so MyN must be a valid index into DS.Stages.
        Return Calculate_SZ3D_AtPoint(MyN,
                                          P3.Buildings,
                                          P3.Footings,
                                          DS.LineLoads,
                                          DS.Surcharges,
                                          x, y, z, v,
                                          DS.Stages(MyN),
                                          Wres,
                                          DS, tempUserCode,
                                          qPERMcalculated,
                                          IncludeFieldSurchargesB,
                                          P3,
                                          Wres.RES.xAxisRAD)


    End Function

    ''' <summary>
    ''' Vertical stress at (x, y, z) for stage MyN, built as the plain sum of four independent load
    ''' sources. A source whose routine throws adds zero instead of aborting the whole point.
    ''' </summary>
    Public Shared Function Calculate_SZ3D_AtPoint(ByRef MyN As Integer,
                                            ByRef BL As List(Of MOD_Buildings.Building),
                                            ByRef FT As List(Of MOD_Footings.Footing),
                                            ByRef LL As List(Of LineLoad),
                                            ByRef SUR As List(Of MOD_StripSurcharges.Surcharge),
                                            ByRef x As Double,
                                            ByRef y As Double,
                                            ByRef z As Double,
                                            ByRef v As Double,
                                            ByRef ST As Stage,
                                            ByRef MyW As WallResults,
                                            ByRef DS As DesignSection,
                                            ByRef tempUserCode As General_SoilCode,
                                            ByRef qPERMcalculated As Boolean,
                                            ByRef IncludeFieldSurchargesB As Boolean,
                                            ByRef P3 As Project3D_Deep,
                                            ByRef THETArad As Double,
                                            Optional UseStandardFactorB As Boolean = False,
                                            Optional StandardFactor As Double = 1.0) As Double


        'MARCH2023 
        Dim tempF_LV As Double = tempUserCode.S(0).F_LV
        ' Both factors are read from the first case S(0) of the supplied soil code, so that case
        ' must exist or the method throws before any load is summed.
        Dim tempF_LP As Double = tempUserCode.S(0).F_LP

        '-----------------
        'y direction overall
        '-----------------
        Dim Buildings_BuildingWeightLoads As Double
        Try
            ' Buildings are evaluated first. Any exception from the building routine is swallowed
            ' and that source becomes zero, so the later sources are still added.
            Buildings_BuildingWeightLoads = MOD_Buildings.Calculate_SZ_BuildingFootings_AtPoint(MyN, BL, x, y, z, v, ST, MyW, DS, tempUserCode, P3)
        Catch ex As Exception
            Buildings_BuildingWeightLoads = 0
        End Try

        ' The ByRef flag is refreshed from the running component value after buildings and again
        ' after footings. The updated value is then handed to the line-load and strip-load
        ' routines below and also returned to the caller.
        qPERMcalculated = CBool(qPERMcalculated + Buildings_BuildingWeightLoads)
        Dim Footings_ContactLoads As Double
        Try
            Footings_ContactLoads = Calculate_SZ_Footings_AtPoint(MyN, FT, x, y, z, v, ST, MyW, DS, P3)
        Catch ex As Exception
            Footings_ContactLoads = 0
        End Try

        qPERMcalculated = CBool(qPERMcalculated + Footings_ContactLoads)
        '----------------------------
        'LineLoads
        '----------------------------
        Dim LineLoads_Z_Lv As Double
        Try
            ' Line loads receive the flag as updated by buildings and footings, plus the first
            ' soil-code case for their factors.
            LineLoads_Z_Lv = Calculate_SZ_LineLoads_AtPoint(MyN, LL, x, y, z, v, ST, DS, qPERMcalculated, tempUserCode.S(0))
        Catch ex As Exception
            LineLoads_Z_Lv = 0
        End Try
        '----------------------------
        ' Strip Surcharges 
        '----------------------------
        Dim SurchargesActiveLoads As Double

        Try
            ' Strip surcharges get the same flag and soil case, a fixed False option, and the
            ' whole project for any geometry lookups.
            SurchargesActiveLoads = Calculate_SZ_StripLoads_AtPoint(MyN, SUR, x, y, z, v, ST, MyW, DS, qPERMcalculated, False, tempUserCode.S(0),
                                                                    P3)
        Catch ex As Exception
            SurchargesActiveLoads = 0
        End Try
        If SurchargesActiveLoads > 0 Then
            SurchargesActiveLoads = SurchargesActiveLoads
        End If

        ' The result is a straight sum with no weighting. For example, building 2.0 plus footing
        ' 1.5 plus line load 0 plus strip 0.5 gives 4.0.
        Calculate_SZ3D_AtPoint = Buildings_BuildingWeightLoads + Footings_ContactLoads + LineLoads_Z_Lv + SurchargesActiveLoads

        '----------------
        'Add LateralPressure Effects
        '----------------
        Dim Excavation As Double = 0


        '-------VERIFICATION CODE
        Try
            Dim VERIFY1 As Double = MyW.x()
            Dim VERIFY2 As Double = MyW.y()
            Dim VERIFY3 As Double = ST.SurfaceL(0).Y
            Dim VERIFY4 As Double = ST.GetRightXLimit
        Catch ex As Exception

        End Try
        '-------END VERIFICATION CODE

        Calculate_SZ3D_AtPoint += Excavation


    End Function

    ''' <summary>
    ''' Convenience entry for the horizontal stress, which looks up the lists and stage the same way
    ''' as the vertical wrapper. Unlike that wrapper, it takes THETArad from the caller.
    ''' </summary>
    Public Shared Function Calculate_SX3D_AtPointQuick(ByRef MyN As Integer,
                                            ByRef x As Double,
                                            ByRef y As Double,
                                            ByRef z As Double,
                                            ByRef v As Double,
                                            ByRef DS As DesignSection,
                                            ByVal IgnoreSide As Integer,
                                            ByRef THETArad As Double,
                                            ByRef tempUserCode As General_SoilCode,
                                            ByRef DR_Side As Integer,
                                            ByRef SoilCase1 As Integer,
                                            ByRef UseStandardFactorB As Boolean,
                                            ByRef StandardFactor As Double,
                                            ByRef UseRigidityEquations As Boolean,
                                            ByRef tempWarningMindlin As Boolean,
                                            ByRef P3 As Project3D_Deep,
                                            ByRef Wres As WallResults) As Double

        ' IgnoreSide is passed twice: once as the general side filter and once as the
        ' strip-surcharge side filter in the last argument.
        Return Calculate_SX3D_AtPoint(MyN,
                                          P3.Buildings,
                                          P3.Footings,
                                          DS.LineLoads,
                                          DS.Surcharges,
                                          x, y, z, v,
                                          DS.Stages(MyN),
                                          Wres,
                                          DS, IgnoreSide,
                                          THETArad,
                                          tempUserCode,
                                          DR_Side, SoilCase1,
                                          UseStandardFactorB,
                                          StandardFactor,
                                          UseRigidityEquations,
                                          tempWarningMindlin,
                                          P3,
                                          IgnoreSide)
    End Function
    ''' <summary>
    ''' Horizontal stress at (x, y, z) for stage MyN, summed from buildings, footings, line loads
    ''' and strip surcharges. Each source is wrapped so that an exception makes only that source
    ''' zero.
    ''' </summary>
    Public Shared Function Calculate_SX3D_AtPoint(ByRef MyN As Integer,
                                            ByRef BL As List(Of MOD_Buildings.Building),
                                            ByRef FT As List(Of MOD_Footings.Footing),
                                            ByRef LL As List(Of LineLoad),
                                            ByRef SUR As List(Of MOD_StripSurcharges.Surcharge),
                                            ByRef x As Double,
                                            ByRef y As Double,
                                            ByRef z As Double,
                                            ByRef v As Double,
                                            ByRef ST As Stage,
                                            ByRef MyW As WallResults,
                                            ByRef DS As DesignSection,
                                            ByVal IgnoreSide As Integer,
                                            ByRef THETArad As Double,
                                            ByRef tempUserCode As General_SoilCode,
                                            ByRef DR_Side As Integer,
                                            ByRef SoilCase1 As Integer,
                                            ByRef UseStandardFactorB As Boolean,
                                            ByRef StandardFactor As Double,
                                            ByRef UseRigidityEquations As Boolean,
                                            ByRef tempWarningMindlin As Boolean,
                                            ByRef P3 As Project3D_Deep,
                                            Optional ByVal IgnoreSideStripSurcharges As Integer = 0) As Double

        Dim tempF_LV As Double = tempUserCode.S(0).F_LV
        Dim tempF_LP As Double = tempUserCode.S(0).F_LP
        ' The stage's elastic-load multiplier is forwarded to the line-load routine only.
        Dim ElasticLoad As Double = ST.mElasticLoads
        Dim Excavation As Double
        '-------------
        'X Direction
        '-------------


        '-----------------
        'x direction overall
        '-----------------

        Dim EchoString As String
        ' The building routine receives the soil code's F_LP factor under the name Delta.
        Dim Delta As Double = tempF_LP

        Dim Buildings_BuildingWeightLoads As Double
        Try
            Buildings_BuildingWeightLoads = MOD_Buildings.Calculate_SX_BuildingFootings_AtPoint(MyN, BL, x, y, z, v, ST, MyW, DS, IgnoreSide, THETArad, Delta, False, P3)
        Catch ex As Exception
            Buildings_BuildingWeightLoads = 0
        End Try

        'Buildings
        Dim Footings_ContactLoads As Double
        Try
            ' Footings get the soil case, the standard-factor options and the design side. This
            ' lets Calc_SX3D_Footings_AtPoint work out a separate load factor for each footing.
            Footings_ContactLoads = Calc_SX3D_Footings_AtPoint(MyN, FT, ST, x, y, z, IgnoreSide, THETArad, MyW, v, DR_Side, DS, tempUserCode, SoilCase1, EchoString, UseStandardFactorB, StandardFactor, tempWarningMindlin, P3)
        Catch ex As Exception
            Footings_ContactLoads = 0
        End Try

        '----------------------------
        '  Line Loads
        '----------------------------
        Dim LineLoads_X_Lv As Double
        Try
            LineLoads_X_Lv = Calculate_SH_LineLoads_AtPoint(MyN, LL, x, y, z, v, ST, MyW, DS, IgnoreSide, tempUserCode.S(0), ElasticLoad, P3)
        Catch ex As Exception
            LineLoads_X_Lv = 0
        End Try
        '----------------------------
        ' Strip Surcharges 
        '----------------------------
        Dim SurchargesActiveLoads As Double
        Try

            ' Strip surcharges use IgnoreSideStripSurcharges, which defaults to 0, rather than
            ' IgnoreSide. A direct caller can therefore filter strips differently from the other
            ' sources, while the Quick wrapper makes them match.
            SurchargesActiveLoads = Calculate_SH_StripLoads_AtPoint(MyN, SUR, x, y, z, v, ST, MyW, DS, UseRigidityEquations, tempUserCode.S(0), P3, IgnoreSideStripSurcharges)

        Catch ex As Exception
            SurchargesActiveLoads = 0
        End Try
        If SurchargesActiveLoads > 0 Then
            SurchargesActiveLoads = SurchargesActiveLoads
        End If

        Dim ExternalLoads As Double = 0
        ' Plain sum of the four sources plus ExternalLoads, which is always zero here.
        Calculate_SX3D_AtPoint = Buildings_BuildingWeightLoads + Footings_ContactLoads + LineLoads_X_Lv + SurchargesActiveLoads + ExternalLoads
#Enable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose data

        Calculate_SX3D_AtPoint += Excavation
        Return Calculate_SX3D_AtPoint
    End Function
#Region "Footings Loading"

    ''' <summary>
    ''' Horizontal stress from a single footing for stage MyN, scaled by the given load factor MyLF.
    ''' The result is zero when the footing is inactive or lies on the ignored side of the query
    ''' point.
    ''' </summary>
    Public Shared Function Calc_SX3D_Footing_AtPoint(ByRef MyN As Integer,
                                            ByRef FT As MOD_Footings.Footing,
                                            ByRef ST As Stage,
                                            ByRef x As Double,
                                            ByRef y As Double,
                                            ByRef z As Double,
                                              ByVal IgnoreSide As Integer,
                                              ByRef THETArad As Double,
                                              ByRef MyW As WallResults,
                                              ByRef v As Double,
                                              ByVal MyLF As Double,
                                              ByRef tempWarningMindlin As Boolean,
                                              ByRef DS As DesignSection,
                                              ByRef P3 As Project3D_Deep) As Object

        Dim qX As Double
        ' Direction multiplier kept at 1, so after Footing_Sx clamps the stress at zero, the sign
        ' of the result depends only on MyLF and any added horizontal-load term.
        Dim xDIR As Double = 1
        If FT.IsActive(MyN) Then
            'skip footings on the ignored side of the point
            Select Case IgnoreSide
                Case -1
                    If x >= FT.x Then Return qX
                Case 1
                    If x <= FT.x Then Return qX
            End Select
            ' Footing_Sx writes its answer into qX through the ByRef parameter, which is why qX
            ' starts at zero and is returned unchanged on every skip path.
            Footing_Sx(FT, MyN, ST, x, y, z, qX, CInt(xDIR), MyW, v, THETArad, MyLF, tempWarningMindlin, DS, P3)
        End If
        Return qX

    End Function
    ''' <summary>
    ''' Total horizontal stress from all footings at one point. Each active footing gets its own
    ''' load factor based on where its centre sits relative to the wall.
    ''' </summary>
    Public Shared Function Calc_SX3D_Footings_AtPoint(ByRef MyN As Integer,
                                           ByRef FT As List(Of MOD_Footings.Footing),
                                           ByRef ST As Stage,
                                           ByRef x As Double,
                                           ByRef y As Double,
                                           ByRef z As Double,
                                             ByVal IgnoreSide As Integer,
                                             ByRef THETArad As Double,
                                             ByRef MyW As WallResults,
                                             ByRef v As Double,
                                             ByVal DR_Side As Integer,
                                             ByRef DS As DesignSection,
                                             ByRef tempUserCode As General_SoilCode,
                                             ByRef SoilCase1 As Integer,
                                             ByRef EchoString As String,
                                             ByRef UseStandardFactorB As Boolean,
                                             ByRef StandardFactor As Double,
                                             ByRef tempWarningMindlin As Boolean,
                                              ByRef P3 As Project3D_Deep) As Object

        Dim TotalSx As Double
        Dim FootingSx As Double
        ' The Try wraps the whole loop, so an exception on one footing stops the loop and the sum
        ' of the footings already processed is returned.
        Try
            For Ctr As Integer = 0 To FT.Count - 1
                ' Reset on each pass so that an inactive footing adds zero instead of repeating
                ' the previous footing's value.
                FootingSx = 0
                Dim LoadFactor As Double = 1
                If FT(Ctr).IsActive(MyN) Then
                    Dim CenterCoord As Node3D
                    ' The footing centre is transformed into the wall's local frame using the wall
                    ' position (MyW.x, MyW.y) and the wall axis, converted from radians to
                    ' degrees.
                    CenterCoord = FT(Ctr).ReturnTransformedCenterCoord(MyW.x, MyW.y, DEG(MyW.RES.xAxisRAD), MyN)
                    ' Only the transformed X of the centre is used to choose the load factor, so
                    ' the footing's distance along the wall's local x-axis decides which factor
                    ' applies.
                    LoadFactor = LoadFactor_Footing(MyN, FT(Ctr), Ctr, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, CenterCoord.X)
                    FootingSx = CDbl(Calc_SX3D_Footing_AtPoint(MyN, FT(Ctr), ST, x, y, z, IgnoreSide, THETArad, MyW, v, LoadFactor, tempWarningMindlin, DS, P3))
                End If
                TotalSx += FootingSx
            Next
        Catch ex As Exception
        End Try
        Return TotalSx
    End Function
    ''' <summary>
    ''' Horizontal stress in soil from one footing, written into qX. The method first chooses among
    ''' point-load formulas, a direct rectangular solution, a rotated rectangular solution or a
    ''' numerical integration. It then clamps, scales by MyLF, and finally adds any horizontal
    ''' footing load.
    ''' </summary>
    Public Shared Sub Footing_Sx(ByRef F As Footing,
                                        ByVal MyN1 As Integer,
                                        ByRef ST As Stage,
                                        ByVal X As Double,
                                        ByVal Y As Double,
                                        ByVal Z As Double,
                                        ByRef qX As Double,
                                        ByVal xDIR As Integer,
                                        ByRef MyW As WallResults,
                                        ByRef v As Double,
                                        ByRef THETArad As Double,
                                        ByVal MyLF As Double,
                                        ByRef tempWarningMindlin As Boolean,
                                        ByRef DS As DesignSection,
                                        ByRef P3 As Project3D_Deep)


        Dim ESig As Double = 0
        Dim SurfaceELEV As Double
        Dim CenterVertex As Vertex


        Dim myNF As Integer

        'MARCH2023 UPDATED- TAKES AND NOW REQUIRES A MYn1
        myNF = Math.Min(F.IsActive.GetUpperBound(0), MyN1)

        ' A query point above the footing base gets no stress and goes straight to the
        ' horizontal-load step.
        If Z > F.z Then
            ESig = 0
        Else

            'mAR2023 New x local to DS coordinate Bug correction
            Dim DSx As Double = F.GetProjectedXCoordinateToDSlocalXaxis(MyW)

            ' Point-load footings choose a formula by ElasticityEquation. Cases 1, 3 and 4 finish
            ' here, while case 0 and any other value continue to the surface/embedded test after
            ' the Select.
            If F.TreatAsPointLoad(myNF) Then
                Select Case F.ElasticityEquation
                    ' Case 0 only scales the load factor by the stage's elastic multiplier.
                    ' Because it has no jump, the stress itself still comes from the IsSurface
                    ' logic below.
                    Case 0
                        MyLF = MyLF * ST.mElasticLoads
                    Case 1
                        MyLF = MyLF * ST.mElasticLoads
                        'the surface condition needs to account for the elastic load since q0 (the surcharge from the footing) + the
                        'earth pressure calculated assumes that the pressures acting for the parabolic earth pressures uses the
                        'modified earth pressure coefficient so the footing surcharge is by consequence the elastic footing surcharge
                        ESig = Point_Load_Boussinesq_Sx_3D(F.P(myNF), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        GoTo Done
                    Case 3
                        ' The surface used is the lower of the wall top and the soil surface at
                        ' the wall position. elevTopFt is that surface's height above the active
                        ' wall bottom.
                        SurfaceELEV = MyW.Top
                        SurfaceELEV = Math.Min(Y_SurfaceNoWalls(MyW.x, ST), SurfaceELEV)
                        Dim elevTopFt As Double = SurfaceELEV - ST.WallBottomActive
                        ' The query point is moved into the footing's transformed frame using the
                        ' section angle in degrees. The point-load routine then receives the
                        ' transformed centre coordinates.
                        CenterVertex = F.GetTransformedCoordinates(X, Y, THETArad * 180 / Math.PI) 'pass on the coordinate from the surface load
                        If THETArad <> 0 Then
                            ESig = Point_Load_Sx_3D_DB33(F.P(myNF), CenterVertex.X, CenterVertex.Y, F.z, X, Y, Z, elevTopFt, 0)
                        Else
                            ESig = Point_Load_Sx_3D_DB33(F.P(myNF),
                                                        CenterVertex.X,
                                                        CenterVertex.Y,
                                                        F.z,
                                                        X, Y, Z,
                                                        elevTopFt, THETArad)
                        End If
                        GoTo Done
                    Case 4
                        ' Same surface and transform steps as case 3, feeding the alternative
                        ' point-load routine instead.
                        SurfaceELEV = MyW.Top
                        SurfaceELEV = Math.Min(Y_SurfaceNoWalls(MyW.x, ST), SurfaceELEV)
                        Dim elevTopFt As Double = SurfaceELEV - ST.WallBottomActive
                        CenterVertex = F.GetTransformedCoordinates(X, Y, THETArad * 180 / Math.PI) 'pass on the coordinate from the surface load
                        If THETArad <> 0 Then
                            ESig = Point_Load_Sx_3D_AREMA(F.P(myNF),
                                                        CenterVertex.X,
                                                        CenterVertex.Y,
                                                        F.z, X, Y, Z,
                                                        elevTopFt, 0)
                        Else
                            ESig = Point_Load_Sx_3D_AREMA(F.P(myNF),
                                                        CenterVertex.X,
                                                        CenterVertex.Y,
                                                        F.z,
                                                        X, Y, Z,
                                                        elevTopFt, THETArad)
                        End If
                        GoTo Done

                End Select
                ' A footing flagged as surface always uses Point_Load_Boussinesq_Sx_3D, whatever
                ' the ground elevation is.
                If F.IsSurface Then
                    'the point load is applied to the soil point at the surface 
                    ESig = Point_Load_Boussinesq_Sx_3D(F.P(myNF), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                    GoTo Done
                Else
                    'Single point load active
                    'Soil in Active State
                    SurfaceELEV = Y_SurfaceNoWalls(MyN1, DSx, ST)
                    If F.z > SurfaceELEV Then
                        ESig = 0
                        GoTo Done
                    ElseIf F.z = SurfaceELEV Then
                        ESig = Point_Load_Boussinesq_Sx_3D(F.P(myNF), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        GoTo Done
                    ElseIf F.z < SurfaceELEV Then
                        ESig = Point_Load_Mindlin_Sx_3D(F.P(myNF), SurfaceELEV, F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        GoTo Done
                    End If
                End If
            End If
            ' Non-point footings are handled three ways, depending on the angle between the
            ' footing and the section.
            If Not F.TreatAsPointLoad(myNF) Then
                ' The cosine is rounded to 3 decimals, so a footing within about 1.8 degrees of
                ' parallel (|cos| of at least 0.9995) counts as aligned. It counts as
                ' perpendicular only within about 0.03 degrees of 90, for example F.THETA = 90
                ' with THETArad = 0.
                If Math.Abs(Math.Round(Math.Cos(RAD(F.THETA) - THETArad), 3)) = 1 Then
                    'Placed in z direction of footing-----------------------NO ROTATION OF SOIL REQUIRED--------------
                    If F.IsSurface Then
                        Try
                            ' For the aligned case the footing's own rectangular solution is
                            ' evaluated directly at the query point, and any exception gives zero.
                            ESig = F.qX_Footing_Rect_AtXYZ(myNF, X, Y, Z)
                        Catch
                            ESig = 0
                        End Try
                        GoTo Done
                    Else
                        'the point load is applied to the soil at second point down since the footings actual point is assumed rigid and the soil is
                        'assumed to behave elastically----------------------------------------------------------------------------
                        SurfaceELEV = Y_SurfaceNoWalls(MyN1, DSx, ST)
                        If F.z > SurfaceELEV Then
                            ESig = 0
                        Else
                            Try
                                ESig = F.qX_Footing_Rect_AtXYZ(myNF, X, Y, Z)
                            Catch
                                ESig = 0
                            End Try
                            GoTo Done
                        End If
                    End If
                ElseIf Math.Abs(Math.Round(Math.Cos(RAD(F.THETA) - THETArad), 3)) = 0 Then
                    'QualifiesFor ByLine Line Intergrations
                    Dim AngleDEG As Double = THETArad * 180 / Math.PI
                    ' A working copy is rotated so that the stored footing is not changed by the
                    ' coordinate transform.
                    Dim F1 As New Footing(False)
                    F.Copy(F1, True, False)
                    Dim X1X() As Double = {0}
                    Dim Y1Y() As Double = {0}
                    X1X(0) = F.x
                    Y1Y(0) = F.y
                    'rotates the user center X and Y to a new origin for the footing
                    Call TransformCoordinatesXref(X1X, Y1Y, X, Y, AngleDEG, True)
                    F1.x = X1X(0) : F1.y = Y1Y(0)
                    ' The section angle is added to the copy's rotation so that its sides line up
                    ' with the new axes.
                    F1.THETA += AngleDEG
                    If F.IsSurface Then
                        Try
                            ESig = F1.qX_Footing_Rect_AtXYZ(myNF, 0, 0, Z)
                        Catch
                            ESig = 0
                        End Try
                        GoTo Done
                    Else
                        Dim X2X() As Double = {0}
                        Dim Y2Y() As Double = {0}
                        X2X(0) = F.x
                        Y2Y(0) = F.y
                        'rotates the user center X and Y to a new origin for the footing
                        Call TransformCoordinatesXref(X2X, Y2Y, X, Y, AngleDEG, False)
                        SurfaceELEV = Y_SurfaceNoWalls(MyN1, X2X(0), ST)

                        If F.z > SurfaceELEV Then
                            ESig = 0
                            GoTo Done
                        Else
                            Try
                                ESig = F1.qX_Footing_Rect_AtXYZ(myNF, 0, 0, Z)
                            Catch
                                ESig = 0
                            End Try
                            GoTo Done
                        End If

                    End If
                Else 'April 2010---------------FOOTINGS AND LINE LOADS------------------------------------------------------------
                    ' Any other orientation falls back to numerical integration of the footing
                    ' load over its area.
                    ESig = IntegrateFootingLoad(F, MyN1, ST, MyW, X, Y, Z, v, THETArad, tempWarningMindlin, P3)
                End If
            End If
        End If
Done:
        ' Negative stresses are clamped to zero before scaling, so the vertical-load part never
        ' reduces the horizontal stress.
        ESig = Math.Max(ESig, 0)
        ' The final vertical-load part is the clamped stress times direction times load factor.
        ' For example, 3.0 with xDIR 1 and MyLF 1.2 gives 3.6.
        qX = ESig * xDIR * MyLF


        'Dec 2021 - Piles are defined as CorePiles in a Footing (the ShowInformation calls them Piles but they are not used in the same way as EXTERNAL Pile objects. 
        If F.Piles.Count = 0 AndAlso (F.Vx(myNF) <> 0 Or F.Vy(myNF) <> 0) Then
            Dim LoadR As Double
            Dim LoadA As Double
            Dim theta As Double = RAD(F.THETA)
            ' The shear is rotated by the footing angle. For example, with THETA = 90, Vx = 10 and
            ' Vy = 0, LoadR is about 0 and LoadA is 10, both then multiplied by MyLF.
            LoadR = (F.Vx(myNF) * Math.Cos(theta) - F.Vy(myNF) * Math.Sin(theta)) * MyLF
            LoadA = (F.Vx(myNF) * Math.Sin(theta) + F.Vy(myNF) * Math.Cos(theta)) * MyLF
            Dim MyYsurface1 As Double = Y_SurfaceGeneral(MyN1, X, DS, Project3D)
            'Dec2023
            MyYsurface1 = Math.Max(MyYsurface1, F.z)
            Dim temp1 As Double = Point_Load_Mindlin_Sx_3D_HorLoadXY(LoadR, LoadA, MyYsurface1, F.x, F.y, F.z, X, Y, Z, v, THETArad)
            ' The absolute value is added, so horizontal footing loads can only increase qX,
            ' whatever their direction.
            qX += Math.Abs(temp1)
        End If
    End Sub

    ''' <summary>
    ''' Vertical stress from one footing at (X, Y, Z), written into qZ and capped at the footing
    ''' contact pressure. It is then scaled by the stage soil-code factor when the stage uses a soil
    ''' code.
    ''' </summary>
    Public Shared Sub Footing_Sz(ByRef F As Footing,
                                        ByRef MyN1 As Integer,
                                        ByRef ST As Stage,
                                        ByRef X As Double,
                                        ByRef Y As Double,
                                        ByRef Z As Double,
                                        ByRef qZ As Double,
                                        ByRef MyW As WallResults,
                                        ByRef v As Double,
                                        ByRef THETArad As Double,
                                              ByRef P3 As Project3D_Deep)


        Dim ESig As Double = 0
        Dim SurfaceELEV As Double
        Dim pointsX() As Double
        Dim pointsY() As Double
        Dim dummy As Double()
        Dim myNF As Integer
        Dim qLF As Double = 1
        'MARCH2023 UPDATED- TAKES AND NOW REQUIRES A MYn1
        myNF = Math.Min(F.IsActive.GetUpperBound(0), MyN1)

        ' With a soil code, the F_LP factor of the selected case scales the result; otherwise the
        ' factor stays 1.
        If ST.SoilCode_Use Then
            qLF = SoilCodes(ST.SoilCode_Index).S(ST.SoilCode_Case).F_LP
        End If

        ' A point inside the footing's unrotated x-span and above its base gets zero.
        If X <= F.x + F.Bx / 2 And X >= F.x - F.Bx / 2 Then
            If Z > F.z Then ESig = 0 : GoTo jumpsz
        End If
        'Dec2020 New method of load integration

        'The below check does not work with the Arbitrary Footings test******************************
        If Math.Round(F.z, 2) = Math.Round(Z, 2) Then
            ReDim pointsX(3)
            ReDim pointsY(3)
            ' The corners are built counter-clockwise from the lower-left corner before any
            ' rotation.
            pointsX(0) = F.x - F.Bx / 2
            pointsY(0) = F.y - F.By / 2
            pointsX(1) = pointsX(0) + F.Bx
            pointsY(1) = pointsY(0)
            pointsX(2) = pointsX(1)
            pointsY(2) = F.y + F.By / 2
            pointsX(3) = pointsX(0)
            pointsY(3) = pointsY(2)
            If F.THETA <> 0 Then
                ' The corners are rotated about the footing centre by THETA, converted to radians.
                Rotate_CoordinatesMult(pointsX, pointsY, F.x, F.y, F.THETA * Math.PI / 180)
            End If

            ' The outline is cut at X, and the intersection Y values come back in dummy. The point
            ' is inside when Y lies between the first and last intersection.
            If Inter_ClosedPath_MultiYatX(pointsX, pointsY, dummy, X, Y <> 0) Then
                If Y <= Math.Max(dummy(0), dummy(dummy.GetUpperBound(0))) And Y >= Math.Min(dummy(0), dummy(dummy.GetUpperBound(0))) Then
                    ' Uniform contact pressure. For example, P = 10 on a 2 by 1 footing gives 5.
                    ESig = F.P(myNF) / (F.Bx * F.By)
                Else
                    ESig = 0
                End If
            Else
                ESig = 0
            End If
        Else
            'query point is not at the footing level
            If Z > F.z Then ESig = 0 : GoTo jumpsz
            If F.TreatAsPointLoad(myNF) Then
                If F.IsSurface Then
                    'the point load is applied to the soil point at the surface 
                    ESig = Point_Load_Boussinesq_Sz_3D(F.P(myNF), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                    GoTo jumpsz
                Else
                    'Single point load active
                    'Soil in Active State
                    SurfaceELEV = Y_SurfaceNoWalls(myNF, F.x, ST)

                    If F.z > SurfaceELEV Then
                        ESig = 0
                        GoTo jumpsz
                    ElseIf F.z = SurfaceELEV Then
                        ESig = Point_Load_Boussinesq_Sz_3D(F.P(myNF), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        GoTo jumpsz
                    ElseIf F.z < SurfaceELEV Then
                        ESig = Point_Load_Mindlin_Sz_3D(F.P(myNF), SurfaceELEV, F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        GoTo jumpsz
                    End If
                End If
            Else
                ' A distributed footing is integrated over its area for the vertical stress.
                ESig = IntegrateFootingLoad_SZ(F, myNF, ST, MyW, X, Y, Z, v, THETArad, P3)
            End If
        End If
jumpsz:
        ' The result is capped at the contact pressure. For example, P = 100 on a 2 by 2 footing
        ' limits ESig to 25 even if a point formula gives more close to the load.
        ESig = Math.Min(ESig, F.P(myNF) / (F.Bx * F.By))
        qZ = ESig * qLF
    End Sub

    ''' <summary>
    ''' Vertical stress at depth below a uniformly loaded rectangular footing. It uses a closed-form
    ''' influence factor times the contact pressure P/(Bx*By), with one of two formulas chosen by
    ''' the flag.
    ''' </summary>
    Public Shared Function Footing_Sz_AtCenter(ByRef F As Footing,
                                        ByRef MyN1 As Integer,
                                        ByRef Z1 As Double,
                                        ByRef SJG_05_2011_DEF As Boolean) As Double

        Dim temp1 As Double
        Dim T_SZ As Double
        Dim alpha As Double
        Dim ELEV As Double
        Dim FAC As Double
        Dim FAC_2 As Double
        Dim K As Integer
        Dim beta As Double
        Dim MyN As Integer
        Dim m As Double
        Dim n As Double
        '---------------------------

        MyN = Math.Min(MyN1, F.IsActive.GetUpperBound(0))

        ' alpha is the depth of Z1 below the footing base.
        alpha = F.z - Z1
        ' A point above the base returns the initial zero.
        If alpha < 0 Then GoTo jumpsz
        ' At the base itself the full contact pressure is returned.
        If alpha = 0 Then
            T_SZ = F.P(MyN) / (F.Bx * F.By)
            GoTo jumpsz
        End If

        K = 1
        ' Flag set: m = By/Bx and n = depth/Bx. For example, Bx = By = 2 at depth 2 gives m = n =
        ' 1, temp1 of about 0.528 and FAC of about 0.336.
        If SJG_05_2011_DEF Then
            m = F.By / F.Bx
            n = alpha / F.Bx
            temp1 = 2 * n * m * (1 + m ^ 2 + 8 * n ^ 2) / (Math.Sqrt(1 + m ^ 2 + 4 * n ^ 2) * (1 + 4 * n ^ 2) * (m ^ 2 + 4 * n ^ 2)) + Math.Atan(m / (2 * n * Math.Sqrt(1 + m ^ 2 + 4 * n ^ 2)))
            FAC = 2 / Math.PI * temp1
        Else
            beta = 0
            ' Flag clear: m and n are the footing sides divided by the depth.
            m = F.By / alpha
            n = F.Bx / alpha
            FAC_2 = n ^ 2 + m ^ 2 + 1
            ELEV = (n * m) ^ 2
            ' When (nm)^2 reaches n^2 + m^2 + 1, the arctangent denominator is zero or negative.
            ' Adding pi keeps the angle on the correct branch.
            If ELEV >= FAC_2 Then
                beta = Math.PI
                K = 1
            End If
            ' For example, Bx = By = 1 at depth 1 gives FAC_2 = 3 and ELEV = 1, with no pi term,
            ' so FAC is about 0.175.
            FAC = 0.07957747154594767 * (2 * n * m * Math.Sqrt(FAC_2) * (FAC_2 + 1) / ((FAC_2 + ELEV) * FAC_2) + Math.Atan(2 * n * m * Math.Sqrt(FAC_2) / (FAC_2 - K * ELEV)) + beta)
        End If
        ' The influence factor scales the contact pressure. For example, 0.336 with P = 40 on a 2
        ' by 2 footing gives about 3.36.
        T_SZ = FAC * F.P(MyN) / (F.Bx * F.By)

jumpsz:
        Return T_SZ
    End Function

#End Region

End Class

End Module
