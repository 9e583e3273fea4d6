' Computes the stress increases that a set of footing point loads causes in one soil element and
' turns them into that element's settlement. It also holds the load and element records and the
' exponential correction factors applied to that settlement. SetQultVerticalStressConditions must
' run on an element before SetSoilElemIncrement, because both the increment step and
' ElementSettlement read the dsv_qBearingCap it stores when the bearing limit is on. Both routines
' write into the SimpleSoilCol passed by reference and hand all stress work to the
' FootingSettlementCalculator passed in. The correction functions combine polynomials in Poisson
' ratio, unload-reload ratio and load ratio into one multiplier.
Imports HelixPile.ModMain
Partial Module MOD_FootingSettlements

    ''' <summary>
    ''' Fills one element's stress increments and settlement for the load list P. It computes the
    ''' vertical, two horizontal and three shear increments at (x, y, c.z), turns them into a p-q
    ''' state, then derives the failure point and finally the element settlement. It reads
    ''' c.dsv_qBearingCap, so the bearing-capacity pass must already have run on the same element.
    ''' </summary>
    Public Sub SetSoilElemIncrement(ByRef c As SimpleSoilCol, ByRef x As Double, ByRef y As Double, ByRef B As Boring,
                                    ByRef zSurface As Double, ByRef MySoils As List(Of Soil), ByRef P As List(Of SimplePointLoad),
                                    ByRef BottomEL As Double, ByRef DS As DesignSection, ByRef FC As FootingSettlementCalculator,
                                    ByRef OptUseBearingLimit As Boolean, ByRef OptConsiderOnlyPositiveIncrement As Boolean,
                                    ByRef LoadMethod As Integer, qExpCorrectionMethod As Integer, qRatio As Double,
                                    ByRef Soils As List(Of Soil))
        ' Only this vertical call honours OptConsiderOnlyPositiveIncrement; the horizontal calls
        ' pass a side flag in that argument position instead.
        c.dSv = FC.StressSzIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS, OptConsiderOnlyPositiveIncrement, LoadMethod)
        Dim SxLeft As Double = FC.StressSxIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS, -1, LoadMethod)
        Dim SxRight As Double = FC.StressSxIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS, 1, LoadMethod)
        ' The x increment is the larger magnitude of the left-side sum and the right-side sum, so
        ' their signs are dropped; for example left -3 and right 5 give 5.
        c.dSx = Math.Max(Math.Abs(SxLeft), Math.Abs(SxRight))
        Dim SyLeft As Double = FC.StressSyIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS, -1, LoadMethod)
        Dim SyRight As Double = FC.StressSyIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS, 1, LoadMethod)
        c.dSy = Math.Max(Math.Abs(SyLeft), Math.Abs(SyRight))
        ' Both horizontal increments are then set to the larger of the two, so the p-q step sees
        ' equal horizontal stress in x and y; dSx 5 and dSy 7 both become 7.
        c.dSx = Math.Max(c.dSx, c.dSy)
        c.dSy = c.dSx
        ' Shear increments have no side split and are summed over all loads above the point.
        c.txy = FC.StressTxyIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS)
        c.tzx = FC.StressTzxIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS)
        c.tyz = FC.StressTyzIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, P, BottomEL, DS)
        ' Must follow all six increments, because the Mohr circles are built from sv, sh0 and
        ' these increments.
        FC.SetPQCurrentStress(c)
        ' The failure point needs the p and q just set, together with the p0 and q0 stored when
        ' the element was created.
        c.ptf = FC.FindFailurePt(c, True)
        ' With the bearing limit, the failure q is replaced by the vertical stress the element
        ' reaches under the ultimate loads. Later hyperbolic strain is therefore capped near that
        ' stress rather than at the strength line.
        If OptUseBearingLimit Then
            c.ptf.Y = c.sv + c.dsv_qBearingCap
        End If
        ' Settlement uses the element's own soil from MySoils by SoilIndx. Soils feeds the
        ' soft-clay check of the FE correction; SettlementFromLoadList passes the same list for
        ' both.
        c.dZlocal = FC.ElementSettlement(c, c.dSv, DS.ProjectInfo, MySoils(c.SoilIndx), OptUseBearingLimit, qExpCorrectionMethod, qRatio, Soils)
    End Sub

    ''' <summary>
    ''' Stores in c.dsv_qBearingCap the vertical stress increase at the element from the
    ''' ultimate-load list Pult. When OptConsiderDepthLim is nonzero and the element centre is below
    ''' Zlim, it adds qADD plus qSlope times the distance below Zlim, so the cap grows linearly with
    ''' depth. Example: Zlim 8, qSlope 150 and qADD 0, with the element at z 6, add 300.
    ''' </summary>
    Public Sub SetQultVerticalStressConditions(ByRef c As SimpleSoilCol, ByRef x As Double, ByRef y As Double, ByRef B As Boring,
                                               ByRef zSurface As Double, ByRef MySoils As List(Of Soil), ByRef Pult As List(Of SimplePointLoad),
                                               ByRef BottomEL As Double, ByRef DS As DesignSection, ByRef FC As FootingSettlementCalculator,
                                               ByRef OptConsiderPosStress As Boolean, ByRef LoadMethod As Integer,
                                               OptConsiderDepthLim As Double, ByRef Zlim As Double, ByRef qADD As Double, ByRef qSlope As Double)
        ' Pult is the footing grid scaled to the ultimate pressure, so this is the vertical
        ' increase at failure load.
        c.dsv_qBearingCap = FC.StressSzIncreaseAtPoint(x, y, c.z, B, zSurface, MySoils, Pult, BottomEL, DS, OptConsiderPosStress, LoadMethod)
        If OptConsiderDepthLim <> 0 AndAlso c.z < Zlim Then
            c.dsv_qBearingCap += qADD + qSlope * (Zlim - c.z)
        End If
    End Sub

#Region "CLASSES"
    ''' <summary>
    ''' One grid cell of a footing load: centre x and y, elevation z, force P, cell area A and cell
    ''' sizes DX and DY. GenerateListOfFootingPointLoads sets every field except zSurface.
    ''' </summary>
    Public Structure SimplePointLoad
        Dim x As Double
        Dim y As Double
        Dim z As Double
        ''' <summary>
        ''' AdjustPointLoad rewrites this as a pressure times the stored initial value, which is the
        ''' cell area when the grid was built with qArea 1.
        ''' </summary>
        Dim P As Double
        Dim A As Double
        Dim DX As Double
        Dim DY As Double
        Dim zSurface As Double
    End Structure

    ''' <summary>
    ''' State of one horizontal slice of soil under the analysis point. AddSoilColElementsToList
    ''' creates it, and the bearing-capacity and increment routines update it in place. Elevations
    ''' fall downward, so zBot is zTop minus DL.
    ''' </summary>
    Public Structure SimpleSoilCol
        '*************************************************
        '***************INITIAL PROPERTIES*****************
        Dim svo As Double   '------Geo OV Stress
        ''' <summary>
        ''' Set to svo times the layer OCR from the boring.
        ''' </summary>
        Dim svPast As Double   '------Max Past OV Stress
        ''' <summary>
        ''' The larger of svPast and the current sv; under the bearing limit, ElementSettlement uses
        ''' it as the start of the hyperbolic curve.
        ''' </summary>
        Dim svMax As Double  '------Max overburden stress
        Dim Eo As Double      '----Initial Modulus of elasticity from projectInfo
        ''' <summary>
        ''' Holds svMax divided by sv when sv is positive, otherwise 1.
        ''' </summary>
        Dim OCR As Double
        Dim SoilIndx As Integer
        '----CURRENT STATE PROPERTIES
        Dim sv As Double       '--- Current geostatic stresses along elevation
        ''' <summary>
        ''' Set to sv times the layer Ko.
        ''' </summary>
        Dim sh0 As Double      '---Initial Lateral Horizontal stresses
        Dim u As Double        '---Pore pressure at current state
        '***************************************************
        Dim z As Double      '------Elevation of element center
        Dim zTop As Double   '------Elevation of element Top Elev.
        Dim zBot As Double   '------Elevation of element Bottom Elev.
        Dim DL As Double     '------Element thickness
        Dim y As Double      '------Elevation of element center
        Dim x As Double      '------Elevation of element center
        ''' <summary>
        ''' Settlement of this element alone, from ElementSettlement; SettlementFromLoadList adds up
        ''' the positive values over the column.
        ''' </summary>
        Dim dZlocal As Double '------VColumn total settlement
        Dim dZ As Double      '-----Iteration value for settlement
        ''' <summary>
        ''' Stress increases from the current load list; after SetSoilElemIncrement, dSx and dSy are
        ''' equal.
        ''' </summary>
        Dim dSv As Double
        Dim dSx As Double
        Dim dSy As Double
        Dim E As Double      '------Modulus of elasticity 
        Dim txy As Double    '-----Shearing Stress at current (x,y,z)
        Dim tyz As Double    '-----Shearing Stress at current (x,y,z)
        Dim tzx As Double    '-----
        ''' <summary>
        ''' Set to E times the soil's rEur and used for recompression up to svPast.
        ''' </summary>
        Dim Eur As Double    '------Modulus of Unloading reloading
        ' --are used temporarly along column for pile node class
        Dim p0 As Double
        Dim q0 As Double
        Dim p As Double
        Dim q As Double
        Dim mqX As Double
        Dim mqY As Double
        ''' <summary>
        ''' Failure point on the stress path from FindFailurePt; Y becomes sv plus dsv_qBearingCap
        ''' when the bearing limit is used.
        ''' </summary>
        Dim ptf As Dpoint
        'Soil properties
        Dim PHIrad As Double
        Dim c As Double
        Dim v As Double '----Poisson Ratio
        '--- Settlement 
        Dim dsv_qBearingCap As Double
    End Structure

    Partial Public Class FootingSettlementCalculator
        ''' <summary>
        ''' DELTAZ is the target element thickness used when a boring layer is split into elements.
        ''' </summary>
        Public Sub New(ByRef MyDelta As Double)
            DELTAZ = MyDelta
        End Sub

        Public DELTAZ As Double

        ''' <summary>
        ''' Returns 0.85 times e raised to -2.508 times qRatio, which falls as the load ratio rises.
        ''' qRatio 0 gives 0.85 and qRatio 0.5 gives about 0.243.
        ''' </summary>
        Public Function ExpSoilModelCorrection(ByRef qRatio As Double) As Double
            Dim C As Double
            C = 0.85 * (2.718281828459045 ^ (-2.508 * qRatio))
            Return C
        End Function

        ''' <summary>
        ''' Correction factor applied to hyperbolic settlement when an exponential correction method
        ''' is selected.
        ''' </summary>
        Public Function ExpSoilModelCorrectionFE(ByRef qRatio As Double,
                                                    ByRef cL As SimpleSoilCol,
                                                    ByRef Soils As List(Of Soil)) As Double
            Dim c As Double = 1.0
            Dim rUr As Double
            ' rUr is Eur/E; it falls back to 3 when E is not positive, which avoids dividing by
            ' zero.
            If cL.E > 0 Then
                rUr = cL.Eur / cL.E
            Else
                rUr = 3.0
            End If
            c = ExpSoilModel_FEadjust(cL.v, rUr, qRatio)
            ' Soft clay with zero friction and positive cohesion gets an extra factor 1.5 qRatio +
            ' 0.3207; for example, qRatio 0.5 gives 1.0707.
            If cL.PHIrad = 0 And cL.c > 0 And Soils(cL.SoilIndx).SoilType = eSoilType.Soft_Clay Then
                c *= (1.5 * qRatio + 0.3207)
            End If
            Return c
        End Function

        ''' <summary>
        ''' Multiplies a load-ratio term A by a log term: a(rUr, v) times ln of the load ratio,
        ''' floored at -0.1, plus b(rUr, v).
        ''' </summary>
        Private Function ExpSoilModel_FEadjust(ByRef v As Double, ByRef rUr As Double, ByRef qRatio As Double) As Double
            Dim C As Double
            Dim A As Double
            Dim B As Double
            A = ExpSoilModel_Frur3(v, qRatio)
            C = ExpSoilModel_aFErur(rUr, v)
            B = ExpSoilModel_bFErur(rUr, v)
            ' qRatio is floored at 0.03 before the log, so a zero or negative ratio gives ln 0.03
            ' (about -3.51) instead of an invalid log. The product is floored at -0.1 before b is
            ' added.
            C = Math.Max(C * (Math.Log(Math.Max(qRatio, 0.03))), -0.1) + B
            C *= A
            Return C
        End Function

        ''' <summary>
        ''' Quadratic in v whose three coefficients are themselves quadratics in rUr; it gives the
        ''' slope of the log term.
        ''' </summary>
        Private Function ExpSoilModel_aFErur(ByRef rUr As Double, ByRef v As Double) As Double
            Dim A As Double = -1.975 * rUr ^ 2 + 16.025 * rUr - 30.3
            Dim B As Double = 1.1482 * rUr ^ 2 - 9.311 * rUr + 17.6
            Dim C As Double = -0.2559 * rUr ^ 2 + 2.0717 * rUr - 3.9114
            Return A * v ^ 2 + B * v + C
        End Function

        ''' <summary>
        ''' Quadratic in v whose first two coefficients are linear in ln(rUr) and whose constant is
        ''' linear in rUr. At rUr 3 the constant is 0.9927.
        ''' </summary>
        Private Function ExpSoilModel_bFErur(ByRef rUr As Double, ByRef v As Double) As Double
            Dim Ln = Math.Log(rUr)
            Dim A As Double = 5.3343 * Ln - 5.8434
            Dim B As Double = -2.95 * Ln + 3.2241
            Dim C As Double = -0.0739 * rUr + 1.2144
            Return A * v ^ 2 + B * v + C
        End Function

        ''' <summary>
        ''' Evaluates a quadratic in the load ratio whose coefficients depend on v and returns its
        ''' reciprocal. A zero quadratic returns 0, which makes the whole FE correction 0.
        ''' </summary>
        Private Function ExpSoilModel_Frur3(ByRef v As Double, ByRef pRatio As Double) As Double
            Dim A3rur3 = ExpSoilModel_A3rur3(v)
            Dim B3Rur = ExpSoilModel_B3rur3(v)
            Dim C3rur = ExpSoilModel_C3rur3(v)
            Dim F As Double = A3rur3 * pRatio ^ 2 + B3Rur * pRatio + C3rur
            If F <> 0 Then F = 1 / F
            Return F
        End Function

        ''' <summary>
        ''' Leading, linear and constant coefficients, each a function of v, for the quadratic in
        ''' ExpSoilModel_Frur3.
        ''' </summary>
        Private Function ExpSoilModel_A3rur3(ByRef v As Double) As Double
            Return -29.41 * v ^ 2 + 11.589 * v - 3.5968
        End Function

        Private Function ExpSoilModel_B3rur3(ByRef v As Double) As Double
            Return 19.222 * v + 1.7153
        End Function

        Private Function ExpSoilModel_C3rur3(ByRef v As Double) As Double
            Return 34 * v ^ 2 - 17.638 * v + 3.9556
        End Function

    End Class

#End Region

End Module
