' Turns soil friction angle, cohesion and geometry into earth-pressure coefficients and passive
' resistance values. Return_KP selects one of several coefficient routines by equation number,
' optionally writing intermediate values into a MyXML_Result, and rescales some results when the
' wall angle B is not vertical. The wall-friction helpers choose a delta from a WallInstance's
' friction type and options, and the Brinch Hansen functions evaluate closed-form coefficients.
' Passive3D_PartialWedgeTrapezoidal builds a one-layer Boring, reads stress values at the wedge
' base and pivot, and combines friction, cohesion and side terms into one horizontal force.
Option Strict Off

Imports System.Math

Module MOD_PowerFoundationModels
    Public Class PowerFoundationSpringModels
        Public Shared Function Pult_1(ByRef FR As Double, ByRef c As Double, ByRef ST As MOD_StageClass.Stage, ByRef DFR_Percent As Double, ByRef isRAD As Boolean,
                    ByRef alpha_surface_rad As Double, ByRef sve As Double, ByRef EquationType As Integer, Optional ByVal BetaPileRad As Double = consPI / 2) As Double
            Dim FRrad As Double = FR
            ' FRrad holds the angle in radians; it passes through RAD only when the caller flags
            ' FR as not already in radians.
            If Not isRAD Then FRrad = RAD(FRrad)
            ' DFR is a percentage of the unconverted FR, so it stays in FR's own units; e.g. FR =
            ' 30 and DFR_Percent = 50 give DFR = 15.
            Dim DFR As Double = FR * DFR_Percent / 100
            Dim SENPHI As Double
            Dim twoSENPHI As Double = 2 * Math.Sqrt(SENPHI)
        End Function
        ''' <summary>
        ''' Every callee receives True for its radians flag, so FRrad, ALPHArad, B and DFR must all
        ''' be in radians. An EQ_No outside 0–7 leaves Kp at 0 unless the zero-friction override at
        ''' the end applies.
        ''' </summary>
        Public Shared Function Return_KP(ByRef FRrad As Double, ByRef EQ_No As Integer, ByRef MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef ALPHArad As Double,
                                         ByRef B As Double, ByRef DFR As Double, ByRef GetToHorizontal As Boolean,
                                         ByRef Ax As Double, ByRef Ay As Double,
                                         ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double
            Dim Kp As Double
            ' Both branches compute the same coefficients; the XML branch also records values for
            ' methods 1 and 3 and passes MyXML into the two EC7 routines.
            If Not OptRecordXML Then
                Select Case EQ_No
                    Case 0
                        Kp = Coulomb_Kp(FRrad, ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)
                    Case 1
                        Kp = Kp_ButteeTable(ALPHArad, DFR, FRrad, True, GetToHorizontal)
                        ' The inclined-wall adjustment is applied only to methods 1, 2 and 3, and
                        ' only when B differs from pi/2 at four decimals; B = 1.5708 counts as
                        ' vertical and is not adjusted, while B = 1.5 is.
                        If Round(B, 4) <> Round(consPI / 2, 4) Then Kp = New DM72_Calculations().Adjust_Kp_InclinedWall(Kp, FRrad, B, True)
                    Case 2
                        Kp = Caquot_Kp(FRrad, DFR, ALPHArad, True, GetToHorizontal)
                        If Round(B, 4) <> Round(consPI / 2, 4) Then Kp = New DM72_Calculations().Adjust_Kp_InclinedWall(Kp, FRrad, B, True)
                    Case 4
                        Kp = EC7_Kp(FRrad, ALPHArad, B, DFR, True, GetToHorizontal)
                    Case 5
                        Kp = EC7_Kp_Orr(FRrad, ALPHArad, B, DFR, True, GetToHorizontal)
                    Case 3
                        Kp = Lancellota_Kp(FRrad, ALPHArad, DFR, True, GetToHorizontal, Ax, Ay)
                        If Round(B, 4) <> Round(consPI / 2, 4) Then Kp = New DM72_Calculations().Adjust_Kp_InclinedWall(Kp, FRrad, B, True)
                    Case 6
                        Kp = Coulomb_Kp_DAS(FRrad, ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)
                    Case 7
                        Kp = Kp_BrinchHansen(FRrad, DFR, True)
                    Case Else
                End Select
            Else
                Select Case EQ_No
                    Case 0
                        Kp = Coulomb_Kp(FRrad, ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)
                    Case 1
                        Kp = Kp_ButteeTable(ALPHArad, DFR, FRrad, True, GetToHorizontal)
                        ' The unadjusted table value is recorded first, so an inclined wall
                        ' produces two entries: before and after adjustment.
                        With MyXML : .Add_SimpleEqual("K", "p.Caquot", Round(Kp, 3), " extrapolated from Caquot-Kerisel tables.") : End With
                        If Round(B, 4) <> Round(consPI / 2, 4) Then
                            Kp = New DM72_Calculations().Adjust_Kp_InclinedWall(Kp, FRrad, B, True)
                            With MyXML : .Add_SimpleEqual("K", "p.Caquot", Round(Kp, 3), " adjusted for inclined wall per DM7.2 approximation.") : End With
                        End If
                    Case 2
                        Kp = Caquot_Kp(FRrad, DFR, ALPHArad, True, GetToHorizontal)
                        If Round(B, 4) <> Round(consPI / 2, 4) Then Kp = New DM72_Calculations().Adjust_Kp_InclinedWall(Kp, FRrad, B, True)
                    Case 3
                        Kp = Lancellota_Kp(FRrad, ALPHArad, DFR, True, GetToHorizontal, Ax, Ay)
                        If Round(B, 4) <> Round(consPI / 2, 4) Then
                            Kp = New DM72_Calculations().Adjust_Kp_InclinedWall(Kp, FRrad, B, True)
                            With MyXML : .Add_SimpleEqual("K", "p.Caquot", Round(Kp, 3), " adjusted for inclined wall per DM7.2 Fig. 5") : End With
                        End If
                    Case 4
                        Kp = EC7_Kp(FRrad, ALPHArad, B, DFR, True, GetToHorizontal, MyXML)
                    Case 5
                        Kp = EC7_Kp_Orr(FRrad, ALPHArad, B, DFR, True, GetToHorizontal, MyXML)
                    Case 6
                        Kp = Coulomb_Kp_DAS(FRrad, ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)
                    Case 7
                        Kp = Kp_BrinchHansen(FRrad, DFR, True)
                    Case Else
                End Select
            End If
            ' With a friction angle of exactly zero and a nonzero ALPHArad, the chosen method's
            ' result is discarded and replaced by this ratio, whichever EQ_No was requested.
            If FRrad = 0 And ALPHArad <> 0 Then Kp = TriangleAreaRatioWithBhorizontal(consPI / 4, ALPHArad)
            Return Kp
        End Function
        ''' <summary>
        ''' Returns the wall-friction delta and, as a side output, sets tempHF to sin(B − delta).
        ''' tempHF is written only when useWallFR is True; otherwise it keeps the caller's value and
        ''' the function returns 0.
        ''' </summary>
        Public Function Return_WallFriction(ByRef FR As Double, ByRef MyW As WallInstance, ByRef B As Double, ByRef tempHF As Double, ByRef useWallFR As Boolean, ByRef OptUseActiveDELTA As Boolean) As Double
            Dim DD As Double
            If useWallFR Then
                If OptUseActiveDELTA Then 'in CodeCheck EQ9-5-1 DM7.2, wall Friction and Cohesion relies on the "active value":
                    DD = Return_ActiveWallFrictionDeltaRAD(MyW, FR)
                Else 'Rankine and x-Sloping distribution:
                    ' Type 1 scales FR by the percentage DFRP; type 2 converts the fixed angle DFR
                    ' from degrees to radians; any other type leaves DD at 0.
                    Select Case MyW.DFrictionType
                        Case 0 : DD = 0
                        Case 1 : DD = MyW.DFRP * FR / 100
                        Case 2 : DD = MyW.DFR * consPI / 180
                    End Select
                End If
                tempHF = Math.Sin(B - DD)
            Else : DD = 0
            End If
            Return DD
        End Function
        ''' <summary>
        ''' When OptUseDifferentActiveDelta is set, the active-side fields DFR_AP and DFR_A are
        ''' read; otherwise the same DFRP and DFR fields as the passive case are used. A friction
        ''' type other than 0, 1 or 2 reaches the end without a Return and yields the Double
        ''' default, 0.
        ''' </summary>
        Public Function Return_ActiveWallFrictionDeltaRAD(ByRef MyW As WallInstance, ByRef FR As Double) As Double
            If MyW.OptUseDifferentActiveDelta Then
                Select Case MyW.DFrictionType
                    Case 1 : Return MyW.DFR_AP * FR / 100
                    Case 2 : Return MyW.DFR_A * consPI / 180
                    Case 0 : Return 0
                End Select
            Else
                Select Case MyW.DFrictionType
                    Case 1 : Return MyW.DFRP * FR / 100
                    Case 2 : Return MyW.DFR * consPI / 180
                    Case 0 : Return 0
                End Select
            End If
        End Function
        ''' <summary>
        ''' Computes exp((pi/2 + φ)·tan φ)·cos δ·tan(pi/4 + φ/2). With φ = δ = 0 this gives 1. With
        ''' φ = 30° and δ = 0: 2.0944 × 0.5774 = 1.2092, exp = 3.351, times tan 60° = 1.732, giving
        ''' about 5.80.
        ''' </summary>
        Public Shared Function Kp_BrinchHansen(ByRef FR As Double, ByRef DFR As Double, ByRef isRad As Boolean) As Double
            Dim FRrad As Double = FR
            Dim DFRad As Double = DFR
            ' In a single-line If, both colon-separated assignments depend on the condition, so φ
            ' and δ are converted together or not at all.
            If Not isRad Then FRrad = RAD(FR) : DFRad = RAD(DFR)
            Return Math.Exp((consPI / 2 + FRrad) * Math.Tan(FRrad)) * Math.Cos(DFRad) * (Math.Tan(consPI / 4 + FRrad / 2))
        End Function
        ''' <summary>
        ''' Mirrors Kp_BrinchHansen with the signs of φ reversed; φ = 30° and δ = 0 give exp(1.0472
        ''' × 0.5774) = 1.831, times tan 30° = 0.577, giving about 1.06.
        ''' </summary>
        Public Shared Function Ka_BrinchHansen(ByRef FR As Double, ByRef DFR As Double, ByRef isRad As Boolean) As Double
            Dim FRrad As Double = FR
            Dim DFRad As Double = DFR
            If Not isRad Then FRrad = RAD(FR) : DFRad = RAD(DFR)
            Return Math.Exp((consPI / 2 - FRrad) * Math.Tan(FRrad)) * Math.Cos(DFRad) * (Math.Tan(consPI / 4 - FRrad / 2))
        End Function
        ''' <summary>
        ''' Evaluates (Kp − 1)·cot φ using the same Kp expression; φ = 30° and δ = 0 give (5.804 −
        ''' 1) × 1.732 ≈ 8.32.
        ''' </summary>
        Public Shared Function Kpc_BrinchHansen(ByRef FR As Double, ByRef DFR As Double, ByRef isRad As Boolean) As Double
            Dim FRrad As Double = FR
            Dim DFRad As Double = DFR
            If Not isRad Then FRrad = RAD(FR) : DFRad = RAD(DFR)
            Return (Math.Exp((consPI / 2 + FRrad) * Math.Tan(FRrad)) * Math.Cos(DFRad) * (Math.Tan(consPI / 4 + FRrad / 2)) - 1) * cot(FRrad)
        End Function
        ''' <summary>
        ''' At MyDepth = 0 both brackets equal 1 and the result reduces to (sve + 2c)·tan(pi/4 +
        ''' φ/2). The friction and cohesion terms each grow linearly with the ratio MyDepth/MyDiam.
        ''' </summary>
        Public Shared Function Passive3D_BrinchHansenWedgeForce(ByRef sve As Double, ByRef FRrad As Double, ByRef MyDepth As Double, ByRef MyDiam As Double, ByRef c As Double) As Double
            Dim temp1 As Double = (1 - Math.Sin(FRrad))
            Return sve * Math.Tan(consPI / 4 + FRrad / 2) * (1 + MyDepth / MyDiam * temp1 * Math.Sin(FRrad) / Math.Sin(consPI / 4 + FRrad / 2)) + 2 * c * Math.Tan(consPI / 4 + FRrad / 2) * (1 + MyDepth / MyDiam * 2 * Math.Sin(consPI / 4 + FRrad / 2))
        End Function
        ''' <summary>
        ''' Same shape as the wedge-force formula, but with caller-supplied Kqo and Kco and with Ko
        ''' in place of (1 − sin φ); at zero depth it reduces to sve·Kqo + c·Kco.
        ''' </summary>
        Public Shared Function Passive3D_BrinchHansenSimpleWedge(ByRef Kqo As Double, ByRef Kco As Double, ByRef sve As Double, ByRef FRrad As Double, ByRef c As Double, ByRef MyDepth As Double, ByRef MyDiam As Double, ByRef Ko As Double) As Double
            Return sve * Kqo * (1 + MyDepth / MyDiam * Ko * Math.Sin(FRrad) / Math.Sin(consPI / 4 + FRrad / 2)) + c * Kco * (1 + MyDepth / MyDiam * Ko * 2 * Math.Sin(consPI / 4 + FRrad / 2))
        End Function
        Public Shared Function BearingCapacityFailureAtDepth(ByRef Ko As Double, ByRef FRrad As Double, ByRef sve As Double, ByRef c As Double) As Double
            ' Exponentiation binds tighter than multiplication, so this is 1.58 + 4.09·tan⁴φ; φ =
            ' 30° gives 1.58 + 4.09 × 0.111 ≈ 2.03.
            Dim Alpha_qa As Double = 1.58 + 4.09 * Math.Tan(FRrad) ^ 4
            Dim TempV As Double = Ko * sve
            ' For φ = 30°: exp(π × 0.5774) = 6.134, times tan²60° = 3 gives 18.40; subtracting 1
            ' and multiplying by cot 30° gives about 30.1.
            Dim TempX As Double = cot(FRrad) * (Math.Exp(consPI * Math.Tan(FRrad)) * Math.Tan(consPI / 4 + FRrad / 2) ^ 2 - 1)
            Return (c + TempV * Math.Tan(FRrad)) * TempX * Alpha_qa
        End Function
        Public Shared Function Passive3D_PartialWedgeTrapezoidal(ByRef Ko As Double, ByRef iSL As Integer, ByRef MySoils As List(Of Soil), ByRef alphaSurRad As Double, ByVal BlockLength As Double, ByRef Diam As Double, ByRef MyDepth As Double, ByRef ELsur As Double, ByRef ELw As Double, ByRef MyI As ProjectInformation, ByRef gWater As Double, ByRef DFRpercent As Double, ByRef DepthBaseEdge As Double, ByRef ElBaseEdge As Double) As Double
            ' The Boring gets one layer of soil iSL with OCR 1 and Ko = 1 − sin φ, so each
            ' SVE_BASE_BORING call below reads that soil alone. The layer's top elevation is moved
            ' between calls.
            Dim MyB As New Boring(False, False)
            MyB.MyLayers(1).EL = ELsur : MyB.MyLayers(1).LayerIndx = iSL
            MyB.MyLayers(1).OCR = 1
            MyB.MyLayers(1).Ko = 1 - Math.Sin(RAD(MySoils(iSL).FR))
            Dim FR As Double = RAD(MySoils(iSL).FR)
            Dim ELtrace As Double = ELsur - MyDepth
            Dim DeltaNatural As Double = consPI / 2 - 0.5 * FR
            ' The water term is gWater times the water height above the base; e.g. ELw = 10, ELsur
            ' = 12 and MyDepth = 5 give ELtrace = 7 and uw = 3·gWater. It is 0 when the water lies
            ' below the base.
            Dim uw As Double = gWater * Math.Max(ELw - (ELsur - MyDepth), 0)
            Dim TANn As Double = Math.Tan(consPI / 4 - 0.5 * RAD(MySoils(iSL).FR))
            Dim SVEbase As Double = SVE_BASE_BORING(ELtrace, ELw, uw, MyB, True, MySoils, MyI, gWater)
            ' The wedge line rises from the base at slope tan(pi/4 − φ/2); ELpivot is its height
            ' after BlockLength, and MyWedgeElevation is the sloping ground height at the same
            ' distance.
            Dim ELpivot As Double = ELtrace + BlockLength * TANn
            Dim MyWedgeElevation As Double = ELsur + BlockLength * Math.Tan(alphaSurRad)
            ' If the wedge line would emerge above the ground, BlockLength is cut back to where
            ' the two lines meet. With ELsur = 12, ELtrace = 7, level ground and φ = 30°, they
            ' meet at x = 5 / 0.577 ≈ 8.66, so a BlockLength of 10 becomes 8.66. BlockLength is
            ' ByVal, so the caller's value is unchanged.
            If ELpivot > MyWedgeElevation Then
                Dim newX As Double, newY As Double
                If LinesInfiniteIntersect(0, ELtrace, TANn, False, 0, ELsur, Math.Tan(alphaSurRad), newX, newY) Then
                    BlockLength = newX : MyWedgeElevation = newY : ELpivot = newY
                End If
            End If
            ' Keeps the pivot at or below the ground even if no intersection was returned.
            ELpivot = Math.Min(ELpivot, MyWedgeElevation)

            Dim uwPivot As Double = gWater * Math.Max(ELw - ELpivot, 0)
            ' The layer top is moved to the ground above the pivot before that stress is read, so
            ' the pivot value is measured from the sloping surface there.
            MyB.MyLayers(1).EL = MyWedgeElevation
            Dim SVEpivot As Double = SVE_BASE_BORING(ELpivot, ELw, uwPivot, MyB, True, MySoils, MyI, gWater)

            ' The trapezoidal average of the base and pivot stresses, times BlockLength and Diam,
            ' gives the normal reaction on the wedge bottom.
            Dim FpReaction As Double = (SVEbase + SVEpivot) * BlockLength / 2 * Diam
            Dim DeltaA As Double = FR * DFRpercent / 100 'wall friction A == B(!)
            Dim betaPile As Double = consPI / 4 - FR / 2
            Dim LcosB As Double = BlockLength / Math.Cos(betaPile)
            Dim TanFR As Double = Math.Tan(FR)
            Dim MyC As Double = MySoils(iSL).c * MyI.ConvC
            ' Cohesion along the inclined face of length BlockLength / cos β plus the frictional
            ' component, minus the normal reaction's sine component, is divided by TempDEN to give
            ' the force that balances the cohesion.
            Dim FcReact As Double = LcosB * MyC * Diam + FpReaction * Math.Cos(betaPile) * TanFR - FpReaction * Math.Sin(betaPile)
            Dim TempDEN As Double = Math.Sin(betaPile - DeltaA) - Math.Cos(DeltaA) * Math.Cos(betaPile) * TanFR
            Dim FpReactionGivenC As Double = FcReact / TempDEN

            Dim SveAreaBase As Double
            ' Area under the stress profile over the base column. When the water table lies
            ' between surface and base, it is split into a triangle above the water and a
            ' trapezoid below; e.g. ELsur 12, ELw 10, ELtrace 7 gives 0.5·2·SveAtWater +
            ' 0.5·(SveAtWater + SVEbase)·3.
            If ELsur > ELw Then
                ' Restores the layer top to ELsur, which the pivot calculation had moved.
                MyB.MyLayers(1).EL = ELsur
                If ELw > ELtrace Then
                    Dim SveAtWater As Double = SVE_BASE_BORING(ELw, ELw, 0, MyB, True, MySoils, MyI, gWater)
                    SveAreaBase = 0.5 * (ELsur - ELw) * SveAtWater + 0.5 * (SveAtWater + SVEbase) * (ELw - ELtrace)
                Else
                    SveAreaBase = 0.5 * (ELsur - ELtrace) * SVEbase
                End If
            Else
                SveAreaBase = 0.5 * (ELsur - ELtrace) * SVEbase
            End If
            Dim SveAreaPivot As Double
            ' Same split as for the base, measured over the pivot column from the wedge's ground
            ' elevation.
            If MyWedgeElevation > ELw Then
                MyB.MyLayers(1).EL = MyWedgeElevation
                If ELw > ELpivot Then
                    Dim SveAtWater As Double = SVE_BASE_BORING(ELw, ELw, 0, MyB, True, MySoils, MyI, gWater)
                    SveAreaPivot = 0.5 * (MyWedgeElevation - ELw) * SveAtWater + 0.5 * (SveAtWater + SVEpivot) * (ELw - ELpivot)
                Else
                    SveAreaPivot = 0.5 * (MyWedgeElevation - ELpivot) * SVEpivot
                End If
            Else
                SveAreaPivot = 0.5 * (MyWedgeElevation - ELpivot) * SVEpivot
            End If

            Dim H1 As Double = FpReactionGivenC * Math.Cos(DeltaA)
            ' The averaged base and pivot areas, scaled by Ko·tan φ, BlockLength and cos(pi/2 −
            ' φ/2), give a side term that is counted twice in the returned total.
            Dim FpHorizontal As Double = 0.5 * (SveAreaPivot + SveAreaBase) * Ko * Math.Tan(FR) * BlockLength * Math.Cos(DeltaNatural)

            ' ByRef outputs report the pivot elevation and its depth below the wedge ground,
            ' clamped so the depth is never negative.
            ElBaseEdge = ELpivot : DepthBaseEdge = Math.Max(MyWedgeElevation - ELpivot, 0)
            Return H1 + FpHorizontal * 2
        End Function
        ''' <summary>
        ''' The declaration has no As clause, so under Option Strict Off its return type is Object.
        ''' </summary>
        Public Shared Function CriticalPult(ByRef s As StressPoint, ByRef iP As Integer)
            Dim temp1 As Object
            Return temp1
        End Function
    End Class 'function class
End Module
