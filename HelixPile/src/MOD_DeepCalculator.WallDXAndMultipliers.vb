' Computes a wall's lateral displacement profile by integrating a beam deflection polynomial
' segment by segment. It then shifts and tilts such profiles so that they meet set values at two
' nodes. It also evaluates end-moment integrals of piecewise-linear distributed loads and point
' loads over a node range; FX_M1 builds its distributed part from the trapezoid, rectangle and
' triangle helpers further down. Wall moments, shears, hoop forces and support reactions are
' scaled by case factors. All data moves through arguments: node elevations in MyW.RES.EL, result
' matrices indexed (node, stage), and per-stage arrays on supports and stages.
Imports System.Math
Imports Clipper2Lib
Imports DeepEx
Imports DeepEx.Extensions
Imports DeepEx.General_Functions
Imports DeepEx.GeometryPrimitives
Imports Elegant.Ui
Imports MathNet.Numerics
Imports MathNet.Numerics.Interpolation
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.Providers.Common
Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics.Statistics.Mcmc
Imports Newtonsoft.Json.Linq
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.Input
Imports OpenTK.Platform
Imports OpenTK.Platform.Windows
Imports TriangleNet.Data
Imports ZedGraph
Imports ZedGraph.ZedGraphControl

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Walks segments from node iST up to node 0, adding each segment's own deflection DXi to the
    ''' value at the node below it. DX(iST) is taken as given and is the starting point of the whole
    ''' sum. Each segment carries a load varying linearly from wb(i-1) to wt(i), an end moment taken
    ''' from -VJ(i), and a second moment term derived from the stored moment difference.
    ''' </summary>
    Public Sub CALC_WallDX(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef wt() As Double, ByRef wb() As Double, ByRef QL() As Double, ByRef VI() As Double, ByRef VJ() As Double, ByRef M1() As Double, ByVal BaseD As Double, ByRef DX() As Double, ByVal iST As Integer)
        Dim DXi As Double
        Dim ICyi As Double
        Dim EIyi As Double
        Dim L As Double
        Dim WTOP As Double
        Dim WBOT As Double
        Dim VJost As Double
        Dim StageMomentI As Object
        Dim StageMomentJ As Object
        Dim StageSlopeI As Object
        Dim StageDispI As Object
        Dim StageShearI As Double
        'CALCULATE DX FOR EACH SECTION
        For i = iST To 1 Step -1

            ' Segment length is the elevation difference from node i-1 to node i. With equal
            ' elevations L is zero, and the Double divisions below yield infinity or NaN rather
            ' than raising.
            L = (MyW.RES.EL(i - 1) - MyW.RES.EL(i))
            WTOP = wt(i)
            WBOT = wb(i - 1)
            ' Slope of the linear load over the segment, e.g. EL(i-1)=10 and EL(i)=6 give L=4, and
            ' wb(i-1)=1 with wt(i)=2 give (2 - 1) / 4 = 0.25 per unit length.
            VJost = (WTOP - WBOT) / L
            StageMomentJ = -VJ(i)


            ' Chosen so that this term plus the load and end-moment terms adds up to exactly
            ' M(i-1, MyN) - M(i, MyN), so the segment reproduces the stored moment change.
            StageMomentI = (MyW.RES.M(i - 1, MyN) - MyW.RES.M(i, MyN)) - (WBOT * L ^ 2 / 2 + VJost * L ^ 3 / 6 + StageMomentJ * L)
            StageSlopeI = 0
            StageDispI = 0
            StageShearI = StageMomentI + (WBOT * L ^ 2 / 2 + VJost * L ^ 3 / 6 + StageMomentJ * L)

            'CALCULATE THE ACTUAL COLUMN LENGTH:
            '###################################
            'MAY NEED SOME MODIFICATION
            ICyi = M1(i - 1)
            ' Section stiffness for this node and stage, divided by 144 before it is used as the
            ' divisor of the deflection polynomial.
            EIyi = MyW.EI(i, MyN) / 144
            ' The L^4/24 and L^5/120 terms come from the uniform and linearly increasing load
            ' parts, and the L^3/6 and L^2/2 terms from the two moment terms. Slope and
            ' displacement terms are zero, so DXi is only this segment's own contribution.
            DXi = (WBOT * L ^ 4 / 24 + VJost * L ^ 5 / 120 + StageMomentJ * L ^ 3 / 6 + StageMomentI * L ^ 2 / 2 + StageSlopeI * L + StageDispI) / EIyi
            ICyi = (M1(i - 1) - M1(i)) / L
            VJost = ((M1(i) * L ^ 2 / 2 + ICyi * L ^ 3 / 6)) / EIyi

            ' Accumulation runs upward: node i-1 gets node i's value plus this segment, so any
            ' offset already present in DX(iST) carries to every node above.
            DX(i - 1) = DX(i) + DXi

        Next
        ' Only nodes 0 through iST are multiplied by 12, and only after the whole sum is built.
        ' Scaling inside the first loop would mix scaled and unscaled values, because each node's
        ' value is reused for the next one.
        For i = iST To 0 Step -1
            DX(i) = DX(i) * 12
        Next i
        ' Nodes below iST are zeroed. The Try lets the loop run past DX's bounds when Nd exceeds
        ' them; each such index raises and is ignored.
        For i = iST + 1 To MyW.Nd
            Try
                DX(i) = 0
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Moves a profile so that node iBOT equals DxB and node iTOP equals DxT + DxB. It applies a
    ''' uniform shift first, then a correction linear in elevation that is zero at iBOT. The flags
    ''' extend the same shift and tilt to nodes above iTOP and below iBOT. The main loops step from
    ''' iBOT down to iTOP, so iBOT is expected to be the larger index; equal indices leave DX
    ''' unchanged.
    ''' </summary>
    Public Sub Reallign_DX(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal iBOT As Integer, ByVal iTOP As Integer, ByRef DX() As Double, ByVal DxB As Double, ByVal DxT As Double, ByVal UseCons_DXbelowIst As Boolean, ByVal IncludeAboveItop As Boolean, ByVal IncludeBelowBot As Boolean)
        If iBOT <> iTOP Then
            ' Example: DX(iBOT)=1.5 and DxB=0.5 give a shift of 1.0. With DX(iTOP)=3 and DxT=0.2,
            ' iTOP becomes 2.0 after the shift and 2.0 - 1.3 = 0.7 after the tilt.
            Dim DXST As Double = DX(iBOT) - DxB
            If IncludeAboveItop And iTOP > 0 Then
                For i = iTOP - 1 To 0 Step -1
                    DX(i) = DX(i) - DXST
                Next
            End If
            If IncludeBelowBot And iBOT < MyW.Nd Then
                For i = iBOT + 1 To MyW.Nd
                    DX(i) = DX(i) - DXST
                Next
            End If
            ' The three shift loops cover disjoint ranges, 0..iTOP-1, iTOP..iBOT and iBOT+1..Nd,
            ' so no node is shifted twice.
            For i = iBOT To iTOP Step -1
                DX(i) = DX(i) - DXST
            Next
            'REALLING DXT-DXB TO FORCE CLOSURE
            Dim SlopeCorr As Double = (DX(iTOP) - DxT - DX(iBOT)) / (MyW.RES.EL(iTOP) - MyW.RES.EL(iBOT))
            For i = iBOT To iTOP Step -1
                DX(i) = DX(i) - SlopeCorr * (MyW.RES.EL(i) - MyW.RES.EL(iBOT))
            Next
            'REALLING DXT-DXB TO FORCE CLOSURE
            If IncludeAboveItop And iTOP > 0 Then
                ' Extending the same straight-line correction beyond iTOP and iBOT keeps the
                ' profile continuous at both ends of the corrected range.
                For i = iTOP - 1 To 0 Step -1
                    DX(i) = DX(i) - SlopeCorr * (MyW.RES.EL(i) - MyW.RES.EL(iBOT))
                Next
            End If
            If IncludeBelowBot And iBOT < MyW.Nd Then
                For i = iBOT + 1 To MyW.Nd
                    DX(i) = DX(i) - SlopeCorr * (MyW.RES.EL(i) - MyW.RES.EL(iBOT))
                Next
            End If
            ' Applied last, so for iBOT and every node below it this discards both the shift and
            ' the tilt.
            If UseCons_DXbelowIst Then
                For i = iBOT To MyW.Nd
                    DX(i) = DxB
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shifts and tilts the whole array, from index 0 to its upper bound, so that iBOT and iTOP
    ''' both end at zero. EL needs at least as many entries as DX. Example: DX(iBOT)=2 and
    ''' DX(iTOP)=5 become 0 and 3 after the shift; the tilt then removes exactly 3 at iTOP and
    ''' nothing at iBOT.
    ''' </summary>
    Public Sub Reallign_DX_AtTwoPoints(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal iBOT As Integer, ByVal iTOP As Integer, ByRef DX() As Double)
        If iBOT <> iTOP Then
            Dim DXST As Double = DX(iBOT)
            Dim UB As Integer = DX.GetUpperBound(0)
            For i = 0 To UB
                DX(i) = DX(i) - DXST
            Next
            'REALLING DXT-DXB TO FORCE CLOSURE
            Dim SlopeCorr As Double = (DX(iTOP) - DX(iBOT)) / (MyW.RES.EL(iTOP) - MyW.RES.EL(iBOT))
            For i = 0 To UB
                DX(i) = DX(i) - SlopeCorr * (MyW.RES.EL(i) - MyW.RES.EL(iBOT))
            Next
        End If
    End Sub


    ''' <summary>
    ''' Same shift-then-tilt as the core of Reallign_DX, but limited to iBOT..iTOP. The slope term
    ''' subtracts DxT - DxB, so iTOP ends exactly at DxT. Example: DxB=0.5, DxT=0.2 and a shifted
    ''' DX(iTOP)=2.0 give a correction of 2.0 + 0.3 - 0.5 = 1.8, leaving 0.2.
    ''' </summary>
    Public Sub Reallign_M(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal iBOT As Integer, ByVal iTOP As Integer, ByRef DX() As Double, ByVal DxB As Double, ByVal DxT As Double)
        If iBOT <> iTOP Then
            Dim DXST As Double = DX(iBOT) - DxB
            For i = iBOT To iTOP Step -1
                DX(i) = DX(i) - DXST
            Next
            'REALLING DXT-DXB TO FORCE CLOSURE
            Dim SlopeCorr As Double = (DX(iTOP) - (DxT - DxB) - DX(iBOT)) / (MyW.RES.EL(iTOP) - MyW.RES.EL(iBOT))
            For i = iBOT To iTOP Step -1
                DX(i) = DX(i) - SlopeCorr * (MyW.RES.EL(i) - MyW.RES.EL(iBOT))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sums two parts over nodes nStart..nFinish and returns their negated total. The first part
    ''' comes from each segment's trapezoid, running from wj(i) to wi(i+1). The second part covers
    ''' the point loads QL at each lower node, using P·b²·a/L² with a measured from nStart. On an
    ''' inclined wall every length is stretched by 1/cos(BetaWall).
    ''' </summary>
    Public Function FX_M1(ByVal MyN As Integer, ByVal wi() As Double, ByVal wj() As Double, ByVal QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults, ByRef Winst As WallInstance) As Double
        'CALCULATE LOWER ARM M1
        FX_M1 = 0.0
        Dim FX_S1 As Double
        Dim FX_M_QuadDist As Double
        Dim PartB1 As Double
        Dim Lv As Double
        Dim Bv As Double
        Dim cw As Double = 1.0
        'TAKE INTO ACCOUNT THE INCLINATION:
        If Winst.WallIsInclined Then
            ' Example: BetaWall = 60 gives a cosine of 0.5 and cw = 2, doubling every span length.
            cw = 1 / ReturnWallInclinedCosSine(Winst)
        End If
        Dim Bb As Double = (cw * (MyW.RES.EL(nStart) - MyW.RES.EL(nFinish)))
        'CHANGE THE PERSPECTIVE FROM DOWN TO UP
        Dim wix1 As Double
        Dim wix2 As Double
        Dim wjx1 As Double
        Dim wjx2 As Double
        If Winst.WallIsInclined Then
            ' Start of the stretched axis. With cw = 1 it reduces to EL(nFinish), the XL used in
            ' the vertical branch, so both branches measure from the same end.
            Dim X0_from_Ground As Double = MyW.RES.EL(nStart) - ((MyW.RES.EL(nStart) - MyW.RES.EL(nFinish))) * cw
            For i = nStart To nFinish - 1
                wix1 = MyW.RES.EL(nStart) - (((MyW.RES.EL(nStart) - MyW.RES.EL(i))) * cw)
                wix2 = MyW.RES.EL(nStart) - (((MyW.RES.EL(nStart) - MyW.RES.EL(i + 1))) * cw)
                wjx1 = wj(i)
                wjx2 = wi(i + 1)
                Try
                    ' Zero-length segments and any failure in the helper add nothing to the sum
                    ' instead of stopping it.
                    If wix2 = wix1 Then
                        FX_M_QuadDist = 0.0
                    Else
                        FX_M_QuadDist = FX_M_TRAPEZOID_RIGHT(wjx1, wjx2, wix1, wix2, X0_from_Ground, MyW.RES.EL(nStart))
                    End If
                Catch ex As Exception
                    FX_M_QuadDist = 0.0
                End Try
                FX_S1 += FX_M_QuadDist
            Next i
        Else
            For i = nStart To nFinish - 1
                wix1 = MyW.RES.EL(i)
                wix2 = MyW.RES.EL(i + 1)
                wjx1 = wj(i)
                wjx2 = wi(i + 1)
                Try
                    If wix2 = wix1 Then
                        FX_M_QuadDist = 0.0
                    Else
                        FX_M_QuadDist = FX_M_TRAPEZOID_RIGHT(wjx1, wjx2, wix1, wix2, MyW.RES.EL(nFinish), MyW.RES.EL(nStart))
                    End If
                Catch ex As Exception
                    FX_M_QuadDist = 0.0
                End Try
                FX_S1 += FX_M_QuadDist
            Next i
        End If

        'CALCULATE PartB1
        FX_M1 = 0.0
        For i = nStart To nFinish - 1
            Lv = (cw * (MyW.RES.EL(nStart) - MyW.RES.EL(i + 1)))
            Bv = (Bb - Lv)
            ' Example: Bb = 10, Lv = 4, Bv = 6 and QL = 5 give 5·36·4/100 = 7.2. A load at nFinish
            ' has Bv = 0 and adds nothing, and QL(nStart) is never read.
            FX_M1 += QL(i + 1) * Bv * Bv * Lv / (Bb ^ 2)
        Next i
        PartB1 = FX_M1

        FX_M1 = PartB1 + FX_S1
        ' The sum is negated here; FX_M2 returns its own sum without negation.
        Return -FX_M1
    End Function


    ''' <summary>
    ''' Counterpart of FX_M1 for the other span end, with no inclination stretch. Each segment's
    ''' linear load p(x) is integrated against x²(Bb - x)/Bb² in closed form. Point loads use
    ''' P·a²·b/Bb².
    ''' </summary>
    Public Function FX_M2(ByVal MyN As Integer, ByVal wi() As Double, ByVal wj() As Double, ByVal QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults) As Double
        Dim X1 As Double
        Dim X2 As Double
        'CALCULATE M2
        FX_M2 = 0.0
        Dim FX_S1 As Double
        Dim FX_Si As Double
        Dim PartB1 As Double
        Dim P1 As Double
        Dim P2 As Double
        Dim m As Double
        Dim Aa As Double
        Dim B As Double
        Dim CC As Double
        Dim Lv As Double
        Dim Bv As Double
        Dim Bb As Double = (MyW.RES.EL(nStart) - MyW.RES.EL(nFinish))
        For i = nStart To nFinish - 1
            X1 = (MyW.RES.EL(nStart) - MyW.RES.EL(i))
            X2 = (MyW.RES.EL(nStart) - MyW.RES.EL(i + 1))
            P1 = wj(i)
            P2 = wi(i + 1)
            Try
                If X2 = X1 Then
                    FX_Si = 0.0
                Else
                    ' Load line through (X1, P1) and (X2, P2). Expanding p(x)·x²·(Bb - x) gives
                    ' the x^5, x^4 and x^3 coefficients Aa, B and CC, each already divided by its
                    ' power to form the antiderivative.
                    m = ((P2 - P1) / (X2 - X1))
                    Aa = -m / 5
                    B = (Bb * m + m * X1 - P1) / 4
                    CC = (P1 * Bb - Bb * m * X1) / 3
                    FX_Si = Aa * (X2 ^ 5 - X1 ^ 5) + B * (X2 ^ 4 - X1 ^ 4) + CC * (X2 ^ 3 - X1 ^ 3)
                    FX_Si /= (Bb ^ 2)
                End If
            Catch ex As Exception
                FX_Si = 0.0
            End Try
            FX_S1 += FX_Si
        Next i

        'CALCULATE PartB1
        FX_M2 = 0.0
        For i = nStart To nFinish - 1
            Lv = (MyW.RES.EL(nStart) - MyW.RES.EL(i + 1))
            Bv = (Bb - Lv)
            ' Example: Bb = 10, Lv = 4, Bv = 6 and QL = 5 give 5·6·16/100 = 4.8.
            FX_M2 += QL(i + 1) * Bv * Lv * Lv / (Bb ^ 2)
        Next i
        PartB1 = FX_M2

        FX_M2 = PartB1 + FX_S1

    End Function

    ''' <summary>
    ''' Returns 6·EI·DX/L² for a relative end displacement, after dividing DX by 12 and EI by 144.
    ''' Both branches set the sign to -1, so Top does not change the result. Example: EI = 144, DX =
    ''' 12 and L = 2 give -6·1·1/4 = -1.5.
    ''' </summary>
    Public Function FM_DX(ByVal EI As Double, ByVal L As Double, ByVal DX As Double, ByVal Top As Boolean)
        Dim Mi As Integer
        Mi = 1
        DX /= 12
        EI /= 144
        If Top Then
            Mi = -1
        Else
            Mi = -1
        End If
        Return Mi * 6 * EI * DX / L ^ 2

    End Function

    ''' <summary>
    ''' Integrates each segment's start value W2(i-1), plus a rise of slope m, against x(1 -
    ''' x/Bdiff)². It adds each point load QL(i) as QL·a·b²/L², written with the fractions iL and
    ''' iR. Nothing is summed when the span length is not positive.
    ''' </summary>
    Public Function FX_M1N(ByVal MyN As Integer, ByRef W1() As Double, ByRef W2() As Double, ByRef QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults) As Double
        Dim iL As Double
        Dim X1 As Double
        Dim X2 As Double
        Dim Delta As Double
        Dim m As Double
        'CALCULATE LOWER ARM M1
        Dim FX_S As Double = 0.0
        Dim FX_Si As Double = 0.0
        Dim Bdiff As Double = (MyW.RES.EL(nStart) - MyW.RES.EL(nFinish))
        If Bdiff > 0 Then
            Dim Intg1 As Double
            Dim Intg2 As Double
            Dim Intg11 As Double
            Dim Intg22 As Double
            For i = nStart + 1 To nFinish
                X1 = (MyW.RES.EL(nStart) - MyW.RES.EL(i - 1))
                X2 = (MyW.RES.EL(nStart) - MyW.RES.EL(i))
                Delta = X2 - X1
                ' Segments of zero or negative length skip the distributed part, but their point
                ' load below is still added.
                If Delta > 0 Then
                    Dim P2 As Double
                    P2 = W2(i - 1)
                    'CALCULATE PARTIAL INTEGRAL VALUE STARTING FROM 0 TO X2
                    Intg1 = X2 * X2 / 2 - 2 * X2 * X2 * X2 / (3 * Bdiff) + X2 * X2 * X2 * X2 / (4 * Bdiff * Bdiff)

                    'CALCULATE PARTIAL INTEGRAL VALUE STARTING FROM 0 TO X1
                    Intg2 = X1 ^ 2 / 2 - 2 * X1 ^ 3 / (3 * Bdiff) + X1 ^ 4 / (4 * Bdiff * Bdiff)

                    'CALCULATE THE LOAD PART
                    FX_S -= P2 * (Intg1 - Intg2)

                    '####################################################
                    'CALCULATE m : SLOPE VARIABLE
                    m = (W1(i) - W2(i - 1)) / Delta
                    'CALCULATE THE LOAD PART
                    Intg1 = X2 ^ 3 / 3 - 2 * X2 ^ 4 / (4 * Bdiff) + X2 ^ 5 / (5 * Bdiff * Bdiff)
                    Intg2 = X1 ^ 3 / 3 - 2 * X1 ^ 4 / (4 * Bdiff) + X1 ^ 5 / (5 * Bdiff * Bdiff)

                    'calculate the m * part
                    Intg11 = X1 * (X2 ^ 2 / 2 - 2 * X2 ^ 3 / (3 * Bdiff) + X2 ^ 4 / (4 * Bdiff * Bdiff))
                    Intg22 = X1 * (X1 ^ 2 / 2 - 2 * X1 ^ 3 / (3 * Bdiff) + X1 ^ 4 / (4 * Bdiff * Bdiff))
                    ' The m terms integrate m·(x - X1)·x·(1 - x/Bdiff)² as the x² integral minus
                    ' X1 times the x integral, which covers the linear rise above W2(i-1).
                    FX_Si -= (m * (Intg1) - m * (Intg2)) - (m * (Intg11) - m * (Intg22))

                End If
                iL = X2 / Bdiff
                Dim iR As Double = (Bdiff - X2) / Bdiff
                ' Example: Bdiff = 10 and X2 = 4 give iL = 0.4 and iR = 0.6, so QL = 5 subtracts
                ' 5·0.4·0.36·10 = 7.2. FX_M1's point-load part gives the same value with the same
                ' sign.
                Intg1 = QL(i) * iL * iR * iR * Bdiff
                FX_S -= Intg1
            Next i

        End If
        Return FX_S + FX_Si
    End Function


    ''' <summary>
    ''' Uses the weight x²(Bdiff - x)/Bdiff² and treats point loads as QL·a²·b/L². The constant-load
    ''' and point-load parts build up negatively in FX_S and are flipped on return, while the slope
    ''' part is added directly.
    ''' </summary>
    Public Function FX_M2N(ByVal MyN As Integer, ByRef W1() As Double, ByRef W2() As Double, ByRef QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults) As Double
        Dim iL As Double
        Dim iR As Double
        Dim X1 As Double
        Dim X2 As Double
        Dim Delta As Double
        Dim m As Double
        'CALCULATE M2
        Dim FX_S As Double = 0.0
        Dim FX_Si As Double = 0.0
        Dim Bdiff As Double = (MyW.RES.EL(nStart) - MyW.RES.EL(nFinish))
        If Bdiff > 0 Then
            Dim Intg1 As Double
            Dim Intg2 As Double
            For i = nStart + 1 To nFinish
                X1 = (MyW.RES.EL(nStart) - MyW.RES.EL(i - 1))
                X2 = (MyW.RES.EL(nStart) - MyW.RES.EL(i))
                Delta = X2 - X1
                If Delta > 0 Then
                    Dim C2 As Double
                    C2 = W2(i - 1)
                    'CALCULATE PARTIAL INTEGRAL VALUE STARTING FROM 0 TO X2
                    Intg1 = ((C2 * (Bdiff * X2 ^ 3 / 3 - X2 ^ 4 / 4)) / (Bdiff * Bdiff))

                    'CALCULATE PARTIAL INTEGRAL VALUE STARTING FROM 0 TO X1
                    Intg2 = ((C2 * (Bdiff * X1 ^ 3 / 3 - X1 ^ 4 / 4)) / (Bdiff * Bdiff))

                    'CALCULATE THE LOAD PART
                    FX_S -= (Intg1 - Intg2)

                    '####################################################
                    'CALCULATE m : SLOPE VARIABLE
                    m = (W1(i) - W2(i - 1)) / Delta
                    'CALCULATE THE LOAD PART

                    Intg1 = ((m / (Bdiff * Bdiff)) * (-X2 ^ 5 / 5 + (Bdiff + X1) * X2 ^ 4 / 4 - X1 * Bdiff * X2 ^ 3 / 3))
                    ' Antiderivative of m·(x - X1)·x²·(Bdiff - x)/Bdiff², evaluated at X2 and X1.
                    Intg2 = ((m / (Bdiff * Bdiff)) * (-X1 ^ 5 / 5 + (Bdiff + X1) * X1 ^ 4 / 4 - X1 * Bdiff * X1 ^ 3 / 3))
                    FX_Si += (Intg1) - (Intg2)

                End If
                iL = X2 / Bdiff
                iR = (Bdiff - X2) / Bdiff
                ' Example: Bdiff = 10 and X2 = 4 give 5·0.16·0.6·10 = 4.8 for QL = 5, matching
                ' FX_M2's point-load part once it is flipped on return.
                Intg1 = QL(i) * iL * iL * iR * Bdiff
                FX_S -= Intg1
            Next i

        End If
        Return -FX_S + FX_Si
    End Function


    ''' <summary>
    ''' Splits a load running from w1 at X1 to w2 at X2 into a rectangle of height w1 and a triangle
    ''' of height w2 - w1 rising toward X2. It then adds their weighted integrals over the span from
    ''' XL to XR.
    ''' </summary>
    Public Function FX_M_TRAPEZOID_RIGHT(ByRef w1 As Double, ByRef w2 As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef XL As Double, ByRef XR As Double) As Double
        Dim L, R As Double
        'Calculate L
        FX_M_TRAPEZOID_RIGHT = 0.0
        Try
            L = FX_M_RECT_SEGMENT_RIGHT(w1, X1, X2, XL, XR)
            Dim w As Double = w2 - w1
            'Calculate R
            R = FX_M_TRIANGLE_SEGMENT_RIGHT(w, X1, X2, XL, XR)
            FX_M_TRAPEZOID_RIGHT = (L + R)
        Catch ex As Exception
            FX_M_TRAPEZOID_RIGHT = 0.0
        End Try
    End Function

    Public Function FX_M_RECT_SEGMENT_RIGHT(ByRef w As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef XL As Double, ByRef XR As Double) As Double
        Dim A As Double
        A = XR - XL
        Dim X1R As Double
        Dim X2R As Double
        Try
            X1R = X1 - XL
            X2R = X2 - XL
            ' Difference of two partial integrals measured from XL, each of the form w·a³·(4A -
            ' 3a)/(12A²) as in FX_M_RECT_R. With X1R larger than X2R, this is the integral over
            ' the segment between them.
            FX_M_RECT_SEGMENT_RIGHT = (w / (12 * A ^ 2)) * (X1R ^ 3 * (4 * A - 3 * X1R) - X2R ^ 3 * (4 * A - 3 * X2R))
        Catch ex As Exception
            FX_M_RECT_SEGMENT_RIGHT = 0.0
        End Try


    End Function

    ''' <summary>
    ''' The load is zero at X1 and w at X2, and w3 is the value that line reaches at XL. The full
    ''' triangle from w3 at XL down to zero at X1 has a rectangle of height w up to X2 subtracted,
    ''' plus a triangle of height w3 - w up to X2. What remains is the segment alone. Example: XL =
    ''' 0, X1 = 4, X2 = 2 and w = 3 give w3 = 6.
    ''' </summary>
    Public Function FX_M_TRIANGLE_SEGMENT_RIGHT(ByRef w As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef XL As Double, ByRef XR As Double) As Double
        'EXTRACTS BY IDENTICAL TRIANGLE
        Dim TR1 As Double
        Dim TR2 As Double
        Dim TR3 As Double
        Dim A As Double
        A = XR - XL
        Dim X2R As Double
        Dim k1 As Double
        Dim k2 As Double
        Dim w3 As Double
        Try
            X2R = X2 - XL
            k1 = (X1 - XL) / A
            k2 = (X2 - XL) / A
            w3 = ((XL - X1) * w) / (X2 - X1)
            TR1 = FX_M_TRIANGLE_R(w3, k1, A)
            TR2 = FX_M_RECT_R(w, X2R, A)
            w3 -= w
            TR3 = FX_M_TRIANGLE_R(w3, k2, A)
            FX_M_TRIANGLE_SEGMENT_RIGHT = TR1 - TR2 - TR3
        Catch ex As Exception
            FX_M_TRIANGLE_SEGMENT_RIGHT = 0.0
        End Try
    End Function

    Public Function FX_M_TRIANGLE_R(ByRef w As Double, ByRef k As Double, ByRef L As Double) As Double
        Try
            ' Weighted integral, with weight x²(L - x)/L², of a triangular load that peaks at w at
            ' the span start and falls to zero at k·L. It equals w·a³·(5L - 3a)/(60L²) with a =
            ' k·L.
            FX_M_TRIANGLE_R = w * k ^ 3 * (L ^ 2 / 60) * (5 - 3 * k)
        Catch ex As Exception
            FX_M_TRIANGLE_R = 0.0
        End Try
    End Function

    Public Function FX_M_RECT_R(ByRef w As Double, ByRef a As Double, ByRef L As Double) As Double
        Try
            ' Same weight applied to a uniform load w from the span start to a. With a = L it
            ' gives w·L²/12.
            FX_M_RECT_R = w * a ^ 3 * (4 * L - 3 * a) / (12 * L ^ 2)
        Catch ex As Exception
            FX_M_RECT_R = 0.0
        End Try
    End Function

    ''' <summary>
    ''' Cosine of BetaWall in degrees, or 1 when the wall is not inclined. FX_M1 divides by it, so
    ''' angles near 90 make its lengths very large.
    ''' </summary>
    Function ReturnWallInclinedCosSine(ByRef W As WallInstance) As Double
        ReturnWallInclinedCosSine = 1.0
        If W.WallIsInclined Then
            ReturnWallInclinedCosSine = Cos((W.BetaWall * PI / 180))
        End If
    End Function

    ''' <summary>
    ''' Scales every node's moment for stage MyN by FS. An exception ends the loop silently, leaving
    ''' the earlier nodes already scaled.
    ''' </summary>
    Public Sub Multiply_WallM(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef FS As Double)
        Try
            For i = 0 To MyW.RES.M.GetUpperBound(0)
                MyW.RES.M(i, MyN) *= FS
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Multiply_WallV(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef FS As Double)
        Try
            ' The row count comes from M, so VI and VJ are walked up to M's first upper bound. The
            ' Try ends the loop quietly if either array is shorter.
            For i = 0 To MyW.RES.M.GetUpperBound(0)
                MyW.RES.VI(i, MyN) *= FS
                MyW.RES.VJ(i, MyN) *= FS
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Applies the case's F_Wall factor to the moments and shears of every stage column of M. Hoop
    ''' forces are not scaled here.
    ''' </summary>
    Public Sub Multiply_WallMV(ByRef MyW As WallResults, ByRef tempCode As General_SoilCode, ByRef CaseIndex As Integer)
        Try
            For i = 0 To MyW.RES.M.GetUpperBound(1)
                Call Multiply_WallM(MyW, i, tempCode.S(CaseIndex).F_Wall)
                Call Multiply_WallV(MyW, i, tempCode.S(CaseIndex).F_Wall)
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Multiply_Wall_Hoop(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef FS As Double)
        Try
            ' HoopJ is walked using HoopI's row bound.
            For i = 0 To MyW.RES.HoopI.GetUpperBound(0)
                MyW.RES.HoopI(i, MyN) *= FS
                MyW.RES.HoopJ(i, MyN) *= FS
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Scales the three reaction arrays at index MyN, Fx, FxEND and FxST, by the same factor.
    ''' </summary>
    Public Sub Multiply_SupportR(ByRef SP As Support, ByVal MyN As Integer, ByVal FS As Double)
        Try
            SP.Fx(MyN) *= FS
            SP.FxEND(MyN) *= FS
            SP.FxST(MyN) *= FS
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the case's anchor factors to every support at every index up to the first support's
    ''' IsActive bound. Struts get F_ANCH_P, and the tieback and ground-anchor types get F_ANCH_T.
    ''' An empty list returns at once.
    ''' </summary>
    Public Sub Multiply_SupportF_ALL(ByRef SP As List(Of Support), ByRef tempCode As General_SoilCode, ByRef CaseIndex As Integer)
        Dim FS As Double
        Dim J As Integer
        Dim I As Integer
        Dim UpB As Integer
        Dim N As Integer
        If SP.Count = 0 Then Exit Sub
        Try
            N = SP.Count - 1
            ' Every support is read up to this bound, so each one is expected to have at least as
            ' many IsActive entries as the first.
            UpB = SP.Item(0).IsActive.GetUpperBound(0)
            For J = 0 To SP.Count - 1
                For I = 0 To UpB
                    Select Case SP.Item(J).Type
                        Case eSupportType.GeoTieBackActiveLength
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.Geo_TieBack
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.GeoTieBackBeam
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.Geo_Strut
                            FS = tempCode.S(CaseIndex).F_ANCH_P
                        Case eSupportType.GeoTieBackRow
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.GroundAnchor
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                    End Select
                    Call Multiply_SupportR(SP.Item(J), I, FS)
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' For each support J and stage I, stores whichever of the max or min envelope value has the
    ''' larger magnitude, separately for Fx, FxST and FxEND; ties keep the max. Example: Rmax = 3
    ''' and Rmin = -5 store -5. The stage count is capped by the first support's IsActive bound and
    ''' by Rmax's second dimension.
    ''' </summary>
    Public Sub Copy_EnvelopesToSupportReactions(ByRef SP As List(Of Support), ByRef ST As List(Of Stage), ByRef Rmax As Double(,), ByRef Rmin As Double(,), ByRef RmaxST As Double(,), ByRef RminST As Double(,), ByRef RmaxEND As Double(,), ByRef RminEND As Double(,), ByRef DS As DesignSection)
        If SP.Count = 0 Then Exit Sub
        Try
            Dim N As Integer
            N = SP.Count - 1
            Dim UB, J, I As Integer
            UB = Min(SP.Item(0).IsActive.GetUpperBound(0), Rmax.GetUpperBound(1))
            For J = 0 To N
                For I = 0 To UB
                    'IF SPRINGS ENABLED DO NOT MODIFY
                    If Not ST(I).SpringIsCalculated And DS.UseSprings Then Continue For
                    If Math.Abs(Rmax(J, I)) >= Math.Abs(Rmin(J, I)) Then
                        SP.Item(J).Fx(I) = Rmax(J, I)
                    Else
                        SP(J).Fx(I) = Rmin(J, I)
                    End If
                    If Math.Abs(RmaxST(J, I)) >= Math.Abs(RminST(J, I)) Then
                        SP(J).FxST(I) = RmaxST(J, I)
                    Else
                        SP(J).FxST(I) = RminST(J, I)
                    End If
                    If Math.Abs(RmaxEND(J, I)) >= Math.Abs(RminEND(J, I)) Then
                        SP(J).FxEND(I) = RmaxEND(J, I)
                    Else
                        SP(J).FxEND(I) = RminEND(J, I)
                    End If
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Either clears STAT on every stage, or sizes it to n1 + 1 entries, since ReDim takes an upper
    ''' bound. In the second case Rmax and Rmin get one slot per support, and the displacement,
    ''' moment, shear and factor-of-safety fields are reset to zero.
    ''' </summary>
    Public Sub SetUP_AllStageStatistics(ByRef ST As List(Of Stage), ByVal n1 As Integer, ByRef SP As List(Of Support), ByVal UseStatistics1 As Boolean)

        Dim I As Integer
        Dim J As Integer
        Dim UBsup As Integer = SP.Count - 1
        If Not UseStatistics1 Then
            For I = 0 To ST.Count - 1
                ST(I).STAT = Nothing
            Next
            Exit Sub
        End If
        For I = 0 To ST.Count - 1
            ' ReDim without Preserve discards this stage's earlier STAT contents.
            ReDim ST(I).STAT(n1)
            If UBsup >= 0 Then
                For J = 0 To n1
                    ReDim ST(I).STAT(J).Rmax(UBsup)
                    ReDim ST(I).STAT(J).Rmin(UBsup)
                Next J
            Else
                ' With no supports, the reaction arrays are left as Nothing rather than
                ' zero-length arrays.
                For J = 0 To n1
                    ST(I).STAT(J).Rmax = Nothing
                    ST(I).STAT(J).Rmin = Nothing
                Next J

            End If
            For J = 0 To n1
                ST(I).STAT(J).Dmax = 0.0
                ST(I).STAT(J).Dmin = 0.0
                ST(I).STAT(J).FSembed = 0.0
                ST(I).STAT(J).FSpass = 0.0
                ST(I).STAT(J).FSrot = 0.0
                ST(I).STAT(J).FSbasal = 0.0
                ST(I).STAT(J).FSslope = 0.0
                ST(I).STAT(J).Mmax = 0.0
                ST(I).STAT(J).Mmin = 0.0
                ' nI starts at -1 rather than 0, unlike every other field reset here.
                ST(I).STAT(J).nI = -1
                ST(I).STAT(J).Vmax = 0.0
            Next J
        Next I

    End Sub

End Module
