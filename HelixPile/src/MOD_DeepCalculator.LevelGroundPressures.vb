' Computes lateral earth pressures on either side of a wall, either as a critical-wedge search
' result or as an integrated Rankine-type resultant. The two wedge functions build a two-point
' surface line from the wall at a result elevation out to a trial x on the ground. They configure
' the shared search object and return its FX value. The two level-ground functions sample soil,
' pore pressure and vertical stress at evenly spaced elevations, form a pressure at each, and
' integrate with the trapezoidal rule.
Partial Module MOD_DeepCalculator
    'ACTIVE PRESSURE FOR SEVERAL CASES
    Function RightWedgeActiveCFS(ByRef i As Integer, ByRef MyST As Stage, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef xTEMP As Double, ByRef cSEARCH2 As CriticalFailureSearch,
                                 ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer,
                                 ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef Windex As Integer, ByRef TXT_Up As TextBox,
                                 ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean,
                                 ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                 ByRef OptUseEQK As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean,
                                 ByRef P3 As Project3D_Deep,Optional  IncludeSurchargesY as Boolean=false ,Optional  IncludeSurchargesX as Boolean=false ) As Object

        ' The line runs from the right-side surface reference x at result elevation EL(i) to
        ' xTEMP, lying on the ground at that x.
        Dim SL As New SurfaceLine
        SL.PT = New Dpoint(1) {}
        SL.PT(0) = New Dpoint With {.X = MyST.SurfaceR(0).X, .Y = MyW.RES.EL(i)}
        SL.PT(1) = New Dpoint With {.X = xTEMP, .Y = Y_SurfaceGeneral(MyN, xTEMP, DS, P3)}
        Dim SLIP As New SlidingSurface
        Dim MyActiveP As New ActivePassivePressureCalculator
        MyActiveP.nP = 2
        ' The direction sign 1 marks the right side, and the same sign is passed to the search
        ' below; the left variant uses -1 for both.
        MyActiveP.SetCriticalSearchSettings(cSEARCH2, SL.PT(0).Y, MyST.SurfaceR(0).Y, 1, MyST.SurfaceR(0).X, DS.ProjectInfo)
        ' The search mutates cSEARCH2, and its FX field is read afterwards as the result, so
        ' callers reusing cSEARCH2 see it overwritten.
        cSEARCH2.AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, 1, MyB, MySoils, Windex, SLIP, TXT_Up, UserSoilCase1, UseCustomLineMode,
                                                       Xground, Zground, False, y3Dmin, y3Dmax, Nothing, False, False, OptUseEQK,
                                                       True, SL, MyScratch, False,P3,IncludeSurchargesY ,IncludeSurchargesX)
        Return cSEARCH2.FX
    End Function


    'ACTIVE PRESSURE FOR SEVERAL CASES
    Function LeftWedgeActiveCFS(ByRef i As Integer, ByRef MyST As Stage, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef xTEMP As Double, ByRef cSEARCH2 As CriticalFailureSearch,
                                ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer,
                                ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef Windex As Integer, ByRef TXT_Up As TextBox,
                                ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean,
                                ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                ByRef OptUseEQK As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean,
                                ByRef P3 As Project3D_Deep, Optional  IncludeSurchargesY as Boolean=false ,Optional  IncludeSurchargesX as Boolean=false) As Object

        Dim SL As New SurfaceLine
        SL.PT = New Dpoint(1) {}
        ' Unlike the right wedge, the wall end is stored as PT(1) and the ground end as PT(0), so
        ' the points stay ordered left to right.
        SL.PT(1) = New Dpoint With {.X = MyW.RES.x, .Y = MyW.RES.EL(i)}
        SL.PT(0) = New Dpoint With {.X = xTEMP, .Y = Y_SurfaceGeneral(MyN, xTEMP, DS, P3)}
        Dim SLIP As New SlidingSurface
        Dim MyActiveP As New ActivePassivePressureCalculator
        MyActiveP.nP = 2
        ' The left ground elevation comes from the stage rather than from a surface point, and the
        ' wall x serves as the reference.
        MyActiveP.SetCriticalSearchSettings(cSEARCH2, SL.PT(1).Y, MyST.GetSurfaceELleft, -1, MyW.RES.x, DS.ProjectInfo)
        cSEARCH2.AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, -1, MyB, MySoils, Windex, SLIP, TXT_Up, UserSoilCase1,
                                                       UseCustomLineMode, Xground, Zground, False, y3Dmin, y3Dmax, Nothing, False, False, OptUseEQK,
                                                       True, SL, MyScratch, False,P3,IncludeSurchargesY ,IncludeSurchargesX )
        Return cSEARCH2.FX
    End Function


    'INTEGRATE PASSIVE PRESSURE IN LEVEL GROUND
    Public Function PassiveP_LevelGround(ByRef MyN As Integer, ByRef MyX As Double, ByRef ELtop As Double, ByRef ELbot As Double,
                                         ByVal DZ As Double, ByRef DS As DesignSection, ByRef Ax As Double, ByRef Ay As Double,
                                         ByRef MyW As WallInstance, ByVal ELWR As Double, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                         ByRef tempUserCode As General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef MyST As Stage, ByRef P3 As Project3D_Deep) As Double
        Dim P As Double
        Dim U As Double
        Dim nZL As Integer
        Dim nZ As Integer
        ' A zero DZ means no subdivision: one interval spanning the whole depth, so only the top
        ' and bottom are sampled.
        If DZ = 0 Then
            nZL = 1
            DZ = ELtop - ELbot
        Else
            ' CInt rounds to the nearest even integer on halves; a 6 span with DZ 4 gives 1.5,
            ' which becomes 2 intervals. A DZ larger than twice the span rounds to 0, which is
            ' forced up to 1.
            nZL = CInt((ELtop - ELbot) / DZ)
            If nZL = 0 Then nZL = 1
        End If
        Dim tempSoil As Soil
        Dim CoT As Double
        Dim FrT As Double
        Dim kP(nZL) As Double
        Dim EL As Double
        Dim KA As Double
        Dim SV As Double
        For nZ = 0 To nZL
            ' Samples are spaced by span/nZL, not DZ, so they always land exactly on ELtop and
            ' ELbot.
            EL = ELtop - (ELtop - ELbot) * nZ / nZL
            tempSoil = SoilAt_XYZ_DS(MyN, MyX, EL, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, False, False,P3.Slabs,P3)
            U = Water_UatXYZ(MyN, DS, MyX, 0, EL, DS.ProjectInfo)
            ' SV is the vertical stress used to form the pressure, computed with the pore pressure
            ' U found at the same point.
            SV = SVE(P3.Slabs, MyN, MyX, EL, ELWR, U, MyST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, UseCustomLineMode, tempUserCode, True,P3)
            CoT = tempSoil.c
            FrT = tempSoil.FR

            'CALCULATE KP
            If tempSoil.SoilType = 5 AndAlso tempSoil.RockStrengthModel > 0 Then
                ' For rock with a strength model, the converter receives SV along with FrT and
                ' CoT, so the strength used can change with depth.
                Call HoekBrownConverter.SetFrictionAndCohesion(tempSoil, SV, tempUserCode.S(0).F_Su, FrT, CoT)
            End If
            KA = ReturnKP_LevelGround(FrT, MyW, MyST, Ax, Ay)
            ' Passive pressure adds the cohesion term 2c times the square root of the coefficient
            ' to SV times the coefficient.
            kP(nZ) = SV * KA + 2 * CoT * Math.Sqrt(KA)
        Next
        'INTEGRATION
        P = 0
        ' Example: ELtop 10, ELbot 4 and DZ 2 give three intervals of 2, so P = (k0+k1) + (k1+k2)
        ' + (k2+k3), the area under the pressure profile.
        Dim deltaZ As Double = (ELtop - ELbot) / nZL
        For nZ = 1 To nZL
            P = P + 0.5 * deltaZ * (kP(nZ - 1) + kP(nZ))
        Next
        Return P
    End Function


    'INTEGRATE ACTIVE PRESSURE IN LEVEL GROUND
    Public Function ActiveP_LevelGround(ByRef MyN As Integer, ByRef MyX As Double, ByRef ELtop As Double, ByRef ELbot As Double, ByVal DZ As Double,
                                         ByRef DS As DesignSection, ByRef Ax As Double, ByRef Ay As Double, ByRef MyW As WallInstance, ByVal ELWR As Double,
                                         ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                                         ByRef UseCustomLineMode As Boolean, ByRef MyST As Stage, ByRef P3 As Project3D_Deep) As Double
        Dim P As Double
        Dim U As Double
        Dim nZL As Integer
        Dim nZ As Integer
        If DZ = 0 Then
            nZL = 1
            DZ = ELtop - ELbot
        Else
            nZL = CInt((ELtop - ELbot) / DZ)
            If nZL = 0 Then nZL = 1
        End If

        Dim tempSoil As Soil
        Dim CoT As Double
        Dim FrT As Double
        Dim kA(nZL) As Double
        Dim EL As Double
        Dim KP As Double
        Dim SV As Double
        For nZ = 0 To nZL
            EL = ELtop - (ELtop - ELbot) * nZ / nZL
            tempSoil = SoilAt_XYZ_DS(MyN, MyX, EL, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, False, False, P3.Slabs, P3)
            U = Water_UatXYZ(MyN, DS, MyX, 0, EL, DS.ProjectInfo)
            SV = SVE(P3.Slabs, MyN, MyX, EL, ELWR, U, MyST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, UseCustomLineMode, tempUserCode, True,P3)

            FrT = tempSoil.FR
            CoT = tempSoil.c
            'CALCULATE KA
            If tempSoil.SoilType = 5 AndAlso tempSoil.RockStrengthModel > 0 Then
                Call HoekBrownConverter.SetFrictionAndCohesion(tempSoil, SV, tempUserCode.S(0).F_Su, FrT, CoT)
            End If

            KP = Rankine_Ka(FrT, True)
            ' Active pressure subtracts the cohesion term and is clipped at zero, so cohesive
            ' layers contribute no tension to the integral.
            kA(nZ) = Math.Max(SV * KP - 2 * CoT * Math.Sqrt(KP), 0)
        Next
        'INTEGRATION
        P = 0
        ' Same trapezoidal rule as the passive case; an ELbot above ELtop makes deltaZ and the
        ' result negative.
        Dim deltaZ As Double = (ELtop - ELbot) / nZL
        For nZ = 1 To nZL
            P = P + 0.5 * deltaZ * (kA(nZ - 1) + kA(nZ))
        Next
        Return P
    End Function


End Module
