' Computes seismic earth-pressure increments along an RT line for one stage using Mononobe-Okabe
' coefficients. It integrates them into a total soil seismic thrust, spreads that thrust back over
' the height as a trapezoid, and stores the right-side profile in R.EQx.
' CALC_EQ_R_MononobeEC8_RT_LINE fills Eae_left and Eae_right node by node and integrates them. It
' then passes both arrays ByRef to EQ_DistributeTrapezoidRTline, which overwrites them in place
' before the caller clamps them to non-negative values. Both routines append report lines to the
' shared tempECHO string and, when OptRecordXML is set, to MyXML. SeismicCalculator holds
' independent formulas for gravity, wave velocities, spectral values and tunnel strains; its
' soil-based velocity overloads call the plain-number overloads.
Option Explicit On
Option Strict Off

Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator

        ''' <summary>
        ''' Returns the total soil seismic thrust FEQ for stage MyN as force per unit length, with
        ''' node 0 at the top of the RT line. As a side effect it writes the redistributed pressures
        ''' into R.EQx(·, MyN) and appends to tempECHO. If the user answers No to the Mononobe
        ''' warning, it returns 0 before R.EQx is written.
        ''' </summary>
        Public Shared Function CALC_EQ_R_MononobeEC8_RT_LINE(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef R As MOD_RT_Line.RT_Line,
                                                             ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWater,
                                                             ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyPermeabilityCheck As Integer, ByRef AlphaSurface As Double, ByRef tempECHO As String,
                                                             ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                             ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil)) As Double
            Dim NEXC As Integer
            Dim xBetaWall As Double
            Dim IsOKMononobeApplicable As Boolean
            Dim ELEV_surA As Double
            Dim YtopA As Double
            Dim ELEV_surP As Double
            Dim YwaterP As Double
            Dim YGWTL As Double
            Dim YGWTR As Double

            Dim sMsg As String
            Dim BoxMsg As String
            Dim X As Integer
            ' iDUM starts at the last RT line node and may be cut back to a rock node below. iEnd
            ' keeps the full bottom index.
            Dim iDUM As Integer = R.xp.GetUpperBound(0)
            Dim iSurfPt As Integer
            Dim iEnd As Integer = iDUM

            sMsg = "Seismic pressures are applied to the RT line bottom at EL= " & Math.Round(R.yp(iDUM), 3) & MyI.UnitL

            Dim FEQ As Double = 0
            Dim iSur As Integer = 0

            Dim SurfTopL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0))
            Dim SurfTopR = ST.SurfaceR(0)

            BoxMsg = "Ground surface at EL= " & Math.Round(R.yp(iSur), 3) & MyI.UnitL

            Dim deltaRAD As Double
            Dim MyFi As Double

            'Seismic Coefficients for MON-OKU
            Dim mkAccx As Double
            Dim mkAccz As Double
            Dim mkThetaEq As Double

            Dim IsAlreadyWarned As Boolean

            Dim MyYo As Double
            Dim DY As Double
            Dim TOTH As Double
            Dim GammaW As Double
            Dim SVE As Double
            Dim Y_TOP_OF_ZW As Double
            Dim SCALE_H_W As Double
            Dim DhActive As Double
            Dim DhWater As Double

            Dim iROCKCHECK As Integer
            Dim HasWater As Boolean

            '**************************** DESIGN DISCLAIMER
            If ST.EQ_MO_TO_ROCK Then
                iROCKCHECK = -1

                For X = iSur To iDUM
                    If R.SoilType(X) = 5 Then
                        iROCKCHECK = X
                        Exit For
                    End If
                Next X

                If iROCKCHECK > iSur Then
                    iDUM = iROCKCHECK
                    tempECHO = tempECHO & MySpaceS & "* Seismic pressures with MO calculated to top of rock El. " & Math.Round(R.yp(iROCKCHECK), 3) & vbNewLine
                    If OptRecordXML Then MyXML.Add_SimpleText("* Seismic pressures with MO calculated to top of rock El. " & Math.Round(R.yp(iROCKCHECK), 3))
                End If
            End If

            Dim TOPL(iDUM) As Double
            Dim BOTL(iDUM) As Double
            Dim TOPR(iDUM) As Double
            Dim BOTR(iDUM) As Double

            Dim KE_L(iDUM) As Double  'Mononobe Okabe coefficient (seismic coeff + active coeff)
            Dim KE_R(iDUM) As Double  'Mononobe Okabe coefficient (seismic coeff + active coeff)
            Dim Ka_L(iDUM) As Double  'static Coulomb active coefficient
            Dim Ka_R(iDUM) As Double  'static Coulomb active coefficient

            Dim isPervious(iDUM) As Boolean

            Dim qArea_L(iDUM) As Double
            Dim qArea_R(iDUM) As Double
            Dim TempArea_L(iDUM) As Double
            Dim TempArea_R(iDUM) As Double
            Dim Wsup(iDUM) As Double
            Dim Wsbo(iDUM) As Double

            Dim Peq_l(iDUM) As Double
            Dim Peq_r(iDUM) As Double

            'Seismic loads that will be redistributed
            Dim Eae_left(iEnd) As Double
            Dim Eae_right(iEnd) As Double

            IsAlreadyWarned = False

            Dim Vsl(iDUM) As Double

            GammaW = GWT.g * MyI.ConvG
            ' Height from the top node to the bottom node, e.g. yp(0)=10 and yp(iDUM)=-2 give 12.
            ' The redistribution routine later overwrites it ByRef with the same span.
            TOTH = R.yp(0) - R.yp(iDUM)

            ' Takes the elevation of the node just above the first node with positive pore
            ' pressure. If no node has pore pressure, it stays at the bottom elevation. Node 0 is
            ' never tested because the loop starts at 1.
            Y_TOP_OF_ZW = R.yp(iDUM)
            For X = 1 To iDUM
                If R.up(X, MyN) > 0 Then
                    Y_TOP_OF_ZW = R.yp(X - 1)
                    Exit For
                End If
            Next X

            '**************************** SEISMIC
            'SEISMIC COEFFICIENTS
            mkAccx = Math.Abs(ST.EQ_ax)
            mkAccz = ST.EQ_ay

            mkThetaEq = mkAccx / (1 - mkAccz)

            tempECHO = tempECHO & vbNewLine & MySpaceS & "* " & BoxMsg & vbNewLine
            tempECHO = tempECHO & MySpaceS & "* " & sMsg & vbNewLine
            ' This value only feeds the echo line; inside the node loop it is replaced by R.an(X)
            ' for each node.
            xBetaWall = 0.5 * Math.PI 'soils are pushing, not sliding

            tempECHO = tempECHO & MySpaceS & "* " & "Ax= " & Math.Round(mkAccx, 3) & "g, Az= " & Math.Round(mkAccz, 3) & "g, BetaWall= " & Math.Round(xBetaWall * 180 / Math.PI, 1) & "deg" & ", AlphaSurface= " & Math.Round(AlphaSurface * 180 / Math.PI, 1) & "deg" & vbNewLine

            MyYo = R.yp(0)

            For X = 0 To iDUM
                ' Nodes with negative vertical effective stress get zero increments on both sides.
                If R.sve(X, MyN) >= 0 Then
                    xBetaWall = R.an(X)

                    '********** LEFT SIDE
                    SVE = R.sve(X, MyN)
                    ' -1 decides per node from the horizontal permeability Kx, 1 forces pervious
                    ' and 0 forces impervious. Any other value leaves isPervious(X) at its default
                    ' False.
                    Select Case MyPermeabilityCheck
                        Case -1
                            isPervious(X) = SoilIsDynamicallyPerviousEC8(R.Kx(X), MyI)
                        Case 1
                            isPervious(X) = True
                        Case 0
                            isPervious(X) = False
                    End Select
                    If isPervious(X) Then SVE = R.sve(X, MyN)

                    MyFi = R.fri(X)
                    deltaRAD = 0
                    ' Wall friction stays zero unless the stage enables UseWallFRA, in which case
                    ' it comes from the wall instance and this side's friction angle.
                    If ST.UseWallFRA Then deltaRAD = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, MyFi)

                    HasWater = False
                    If R.up(X, MyN) > 0 Then HasWater = True

                    KE_L(X) = Mononobe_Kae(mkAccx, mkAccz, isPervious(X), HasWater, R.gt(X), R.gd(X), GammaW, xBetaWall, MyFi, deltaRAD, AlphaSurface, True, True, IsOKMononobeApplicable, False, MyXML)
                    Ka_L(X) = MODsoils.Coulomb_Ka(MyFi, xBetaWall, AlphaSurface, deltaRAD, True, True)

                    ' The question is asked at most once per call. Yes sets IsAlreadyWarned, so
                    ' later inapplicable nodes pass silently; No returns FEQ, which is still 0
                    ' here.
                    If Not IsOKMononobeApplicable And Not IsAlreadyWarned Then
                        sMsg = "Mononobe equation is not applicable, in stage " & MyN
                        sMsg &= " Would you like to continue and use KaE= 1?"
                        If MsgBox(sMsg, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then
                            Return FEQ
                        End If
                        IsAlreadyWarned = True
                    End If

                    ' Dynamic increment is the seismic pressure, reduced by (1 - az), minus the
                    ' static Coulomb pressure. Example: SVE=100, KE=0.45, az=0.1, Ka=0.3 give 40.5
                    ' - 30 = 10.5. The result is negative wherever KE(1-az) < Ka.
                    Eae_left(X) = SVE * KE_L(X) * (1 - mkAccz) - R.sve(X, MyN) * Ka_L(X)

                    '********** RIGHT SIDE
                    SVE = R.sve(X, MyN)
                    Select Case MyPermeabilityCheck
                        Case -1
                            isPervious(X) = SoilIsDynamicallyPerviousEC8(R.Kx(X), MyI)
                        Case 1
                            isPervious(X) = True
                        Case 0
                            isPervious(X) = False
                    End Select
                    If isPervious(X) Then SVE = R.sve(X, MyN)

                    ' The right side uses the frj friction angle, and reuses the HasWater flag
                    ' computed for the left side of the same node.
                    MyFi = R.frj(X)
                    deltaRAD = 0
                    If ST.UseWallFRA Then deltaRAD = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, MyFi)

                    KE_R(X) = Mononobe_Kae(mkAccx, mkAccz, isPervious(X), HasWater, R.gt(X), R.gd(X), GammaW, xBetaWall, MyFi, deltaRAD, AlphaSurface, True, True, IsOKMononobeApplicable, False, MyXML)
                    Ka_R(X) = MODsoils.Coulomb_Ka(MyFi, xBetaWall, AlphaSurface, deltaRAD, True, True)

                    If Not IsOKMononobeApplicable And Not IsAlreadyWarned Then
                        sMsg = "Mononobe equation is not applicable, in stage " & MyN
                        sMsg &= " Would you like to continue and use KaE= 1 for all cases from now on?"
                        If MsgBox(sMsg, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then
                            Return FEQ
                        End If
                        IsAlreadyWarned = True
                    End If

                    Eae_right(X) = SVE * KE_R(X) * (1 - mkAccz) - R.sve(X, MyN) * Ka_R(X)
                Else
                    Eae_left(X) = 0
                    Eae_right(X) = 0
                End If
            Next X

            'Total seismic thrust
            For X = 0 To iDUM - 1
                ' Integrates each segment as a trapezoid between Eae_right at the upper node and
                ' Eae_left at the lower node, clamping each segment at zero. Example: DY=2,
                ' Eae_right(X)=3, Eae_left(X+1)=5 add 2·8/2 = 8; a pair summing to -1 adds 0.
                DY = R.yp(X) - R.yp(X + 1)
                FEQ += DY * Math.Max(Eae_right(X) + Eae_left(X + 1), 0.0) / 2
            Next X

            tempECHO = tempECHO & MySpaceS & "*     TOTAL HORIZONTAL SEISMIC THRUST DUE TO SOIL Feqk= " & Math.Round(FEQ, 3) & MyI.UnitWL & vbNewLine

            If OptRecordXML Then
                MyXML.Add_SimpleEqual("F", "eqk", Math.Round(FEQ, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL & "(total soil seismic thrust)")
                MyXML.Add_SimpleEqual("H", "", Math.Round(TOTH, 3), MyI.UnitL)
            End If

            ' nBase is the possibly rock-cut bottom iDUM and nEXC the full bottom index. The call
            ' overwrites Eae_left, Eae_right and TOTH in place.
            NEXC = iEnd
            EQ_DistributeTrapezoidRTline(ST, R, iSur, TOTH, FEQ, iDUM, NEXC, tempECHO, MySpaceS, Eae_left, Eae_right, MyI, OptRecordXML, MyXML)

            GammaW = GWT.g * MyI.ConvG
            SCALE_H_W = 1

            ' Returns the left and right groundwater elevations at the x position of the bottom
            ' node.
            ST.GetLeftRightWaterElev(YGWTL, YGWTR, R.xp(iEnd))

            ' DR_SIDE ≤ 0 takes the active surface from the last left surface point and the
            ' passive one from the first right point. DR_SIDE = 1 swaps the two surfaces. Any
            ' other value leaves both surface elevations at 0.
            If DR_SIDE <= 0 Then
                iSurfPt = ST.SurfaceL.GetUpperBound(0)
                ELEV_surA = ST.SurfaceL(iSurfPt).Y
                YtopA = Y_TOP_OF_ZW
                YwaterP = YGWTR
                ELEV_surP = ST.SurfaceR(0).Y
            ElseIf DR_SIDE = 1 Then
                iSurfPt = 0
                ELEV_surA = ST.SurfaceR(iSurfPt).Y
                iSurfPt = ST.SurfaceL.GetUpperBound(0)
                ELEV_surP = ST.SurfaceL(iSurfPt).Y
                YtopA = Y_TOP_OF_ZW
                YwaterP = YGWTR
            End If

            ' Both heights are clamped at zero when the reference level lies below the surface.
            DhActive = Math.Max(YtopA - ELEV_surA, 0.0)
            DhWater = Math.Max(YwaterP - ELEV_surP, 0.0)

            For X = 0 To iDUM
                ' Peq_l and Peq_r start at zero, so each value is max(redistributed pressure, 0).
                ' Only the right-side profile is stored in R.EQx.
                Peq_l(X) = Math.Max(Eae_left(X) + Peq_l(X), 0.0)
                Peq_r(X) = Math.Max(Eae_right(X) + Peq_r(X), 0.0)
                R.EQx(X, MyN) = Peq_r(X)
            Next X

            Return FEQ
        End Function


        ''' <summary>
        ''' Spreads FEQ over height H between nodes iSUR and nBase. It writes into EQ_I and EQ_J,
        ''' the caller's left and right arrays, so H, EQ_I and EQ_J are overwritten in the caller.
        ''' Without EQ_UseCustomTrapezoid it builds a fixed inverted trapezoid; otherwise
        ''' EQ_TrapTopPercent sets the top value. EQ_Hexc also zeroes nodes below nEXC when nEXC
        ''' &lt; nBase.
        ''' </summary>
        Public Shared Sub EQ_DistributeTrapezoidRTline(ByRef ST As MOD_StageClass.Stage,
                                                       ByRef R As MOD_RT_Line.RT_Line, ByRef iSUR As Integer, ByRef H As Double, ByRef FEQ As Double, ByRef nBase As Integer, ByRef nEXC As Integer,
                                                       ByRef tempECHO As String, ByRef MySpaceS As String,
                                                       ByRef EQ_I() As Double, ByRef EQ_J() As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result)

            Dim b As Integer
            Dim iBot As Integer
            Dim meqmax As Double
            Dim ddEQ As Double

            Dim yp_Base As Integer = R.yp.GetUpperBound(0)

            ' With or without EQ_Hexc the height runs to nBase, the bottom used for the thrust.
            iBot = iSUR
            ' If H comes out zero, the Double divisions below give infinite or NaN pressures
            ' rather than an exception.
            H = R.yp(iSUR) - R.yp(nBase)

            If ST.EQ_UseCustomTrapezoid = False Then
                If ST.EQ_Hexc = False Then
                    ' Top pressure is 0.8·meqmax = 1.6F/H, falling by 1.2F/H² per unit depth to
                    ' 0.4F/H at depth H, so the area equals F. Example: F=100, H=10 give
                    ' meqmax=20, top 16, ddEQ=1.2 and bottom 16 - 12 = 4; (16+4)/2·10 = 100.
                    meqmax = 2 * FEQ / H
                    ddEQ = 0.6 * meqmax / H

                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at surface EQK.top= 1.6 x Feqk x / H = 2 x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.8 * meqmax, 3) & MyI.UnitS & vbNewLine
                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at bottom EQK.bot= 0.4 x Feqk x / H = 0.4 x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.4 * FEQ / H, 3) & MyI.UnitS & vbNewLine

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid with centroid at 60% of H:")
                        MyXML.Add_TwoParameterFraction(GREEK_DELTA_CAP & "EQ", "top", "1.6 F", "eqk", "H", "wall", Math.Round(0.8 * meqmax, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_TwoParameterFraction(GREEK_DELTA_CAP & "EQ", "bot", "0.4 F", "eqk", "H", "wall", Math.Round(0.4 * FEQ / H, 3), MyI.UnitS & " (M-O soil Seismic pressure at top)")
                    End If

                    For b = iSUR To nBase
                        EQ_I(b) = 0.8 * meqmax - ddEQ * (R.yp(iSUR) - R.yp(b))
                        EQ_J(b) = 0.8 * meqmax - ddEQ * (R.yp(iSUR) - R.yp(b))
                    Next
                    ' Zeroes the left value at the top node and the right value at the last RT
                    ' line node. The last RT line node is nBase only when no rock cut was applied.
                    EQ_I(iSUR) = 0
                    EQ_J(yp_Base) = 0
                Else

                    meqmax = 2 * FEQ / H
                    ddEQ = 0.6 * meqmax / H

                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at surface EQK.top= 1.6 x Feqk x / H = 2 x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.8 * meqmax, 3) & MyI.UnitS & vbNewLine
                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at bottom EQK.bot= 0.4 x Feqk x / H = 0.4 x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.4 * FEQ / H, 3) & MyI.UnitS & vbNewLine
                    tempECHO = tempECHO & MySpaceS & "*     Seismic pressures below bottom set to zero. " & vbNewLine

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid with centroid at 60% of H:")
                        MyXML.Add_TwoParameterFraction(GREEK_DELTA_CAP & "EQ", "top", "1.6 F", "eqk", "H", "exc", Math.Round(0.8 * meqmax, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_TwoParameterFraction(GREEK_DELTA_CAP & "EQ", "bot", "0.4 F", "eqk", "H", "exc", Math.Round(0.4 * FEQ / H, 3), MyI.UnitS & " (M-O soil Seismic pressure at top)")
                    End If

                    ' iBot equals iSUR, so this profile starts at the same node as the one without
                    ' EQ_Hexc.
                    For b = iBot To nBase
                        EQ_I(b) = 0.8 * meqmax - ddEQ * (R.yp(iBot) - R.yp(b))
                        EQ_J(b) = 0.8 * meqmax - ddEQ * (R.yp(iBot) - R.yp(b))
                    Next
                    EQ_I(iBot) = 0
                    ' When the excavation index lies above the base, the right value at nEXC is
                    ' zeroed. Both values are also zeroed at every node below nEXC and at the last
                    ' RT line node.
                    If nEXC < nBase Then
                        EQ_J(nEXC) = 0
                        For b = nEXC + 1 To nBase
                            EQ_I(b) = 0
                            EQ_J(b) = 0
                        Next
                        EQ_I(yp_Base) = 0
                        EQ_J(yp_Base) = 0
                    End If
                End If
            Else  'CUSTOM TRAPEZ

                tempECHO = tempECHO & MySpaceS & "*     User defined trapezoidal distribution for Mononobe Okabe, top percent= " & Math.Round(ST.EQ_TrapTopPercent, 2) & "%" & vbNewLine
                Dim TopPercent As Double = ST.EQ_TrapTopPercent
                If ST.EQ_Hexc = False Then
                    ' Top pressure is the chosen percent of 2F/H, and the bottom pressure takes
                    ' the rest of 2F/H so the area stays F. Example: F=100, H=10, 60% give top 12
                    ' and bottom 20 - 12 = 8; (12+8)/2·10 = 100.
                    meqmax = 2 * FEQ * (TopPercent / 100) / H
                    ddEQ = 0
                    ' At 100% or more, the bottom pressure stays 0, which gives a triangle with
                    ' its peak at the top.
                    If TopPercent < 100 Then ddEQ = Math.Max((FEQ * 2 / H) - meqmax, 0)
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid defined by user:")
                        MyXML.Add_TwoParameterFraction(GREEK_DELTA_CAP & "EQ", "top", "2 " & Math.Round(TopPercent, 3) & "% F", "eqk", "100 H", "wall", Math.Round(meqmax, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_OneParameterMergeTwoParameterFraction("EQ", "bot", "- EQ", "top", "-", "2 F", "eqk", "H", "wall", Math.Round(ddEQ, 3), MyI.UnitS)
                    End If

                    For b = iSUR To nBase
                        ' Interpolates linearly from meqmax at the top node to ddEQ at depth H.
                        EQ_I(b) = meqmax - (meqmax - ddEQ) * (R.yp(iSUR) - R.yp(b)) / H
                        EQ_J(b) = meqmax - (meqmax - ddEQ) * (R.yp(iSUR) - R.yp(b)) / H
                    Next
                    EQ_I(iSUR) = 0
                    EQ_J(yp_Base) = 0
                Else
                    meqmax = 2 * FEQ * (TopPercent / 100) / H
                    ddEQ = 0
                    If TopPercent < 100 Then ddEQ = Math.Max((FEQ * 2 / H) - meqmax, 0)
                    tempECHO = tempECHO & MySpaceS & "*     Seismic pressures below bottom set to zero. " & vbNewLine
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid defined by user:")
                        MyXML.Add_TwoParameterFraction(GREEK_DELTA_CAP & "EQ", "top", "2 " & Math.Round(TopPercent, 3) & "% F", "eqk", "100 H", "exc", Math.Round(meqmax, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_OneParameterMergeTwoParameterFraction("EQ", "bot", "- EQ", "top", "-", "2 F", "eqk", "H", "exc", Math.Round(ddEQ, 3), MyI.UnitS)
                    End If

                    For b = iBot To nBase
                        EQ_I(b) = meqmax - (meqmax - ddEQ) * (R.yp(iSUR) - R.yp(b)) / H
                        EQ_J(b) = meqmax - (meqmax - ddEQ) * (R.yp(iSUR) - R.yp(b)) / H
                    Next
                    EQ_I(iBot) = 0
                    ' Same zeroing below the excavation node as in the non-custom EQ_Hexc branch.
                    If nEXC < nBase Then     'nEXC could be = to nBase
                        EQ_J(nEXC) = 0
                        For b = nEXC + 1 To nBase
                            EQ_I(b) = 0
                            EQ_J(b) = 0
                        Next
                        EQ_I(yp_Base) = 0
                        EQ_J(yp_Base) = 0
                    End If
                End If  'APEX OR  NOT
            End If 'SINGLE HEIGHT OR CUSTOM

        End Sub 'SUB

    End Class

    Public Class SeismicCalculator

        ''' <summary>
        ''' Returns standard gravity: 32.174 (ft/s²) for UnitSystem 1 and 9.80665 (m/s²) otherwise.
        ''' </summary>
        Public Shared Function gAcceleration(ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim g As Double
            If MyI.UnitSystem = 1 Then
                g = 32.174
            Else
                g = 9.80665
            End If
            Return g
        End Function

        Public Shared Function Cp_apparentVelocity(ByRef E As Double, ByRef gamma As Double, ByRef v As Double) As Double
            ' Elastic P-wave velocity from Young's modulus, unit weight and Poisson's ratio. With
            ' v = 0.5 the (1 - 2v) term is zero and the result is infinite.
            Return Math.Sqrt(E * (1 - v) / (gamma * (1 + v) * (1 - 2 * v)))
        End Function

        ''' <summary>
        ''' Uses the stress-dependent modulus when CalculateAtSVE is set, otherwise the soil's
        ''' stored E.
        ''' </summary>
        Public Shared Function Cp_apparentVelocity(ByRef SL As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation, IsAboveGWT As Boolean, ByRef CalculateAtSVE As Boolean, ByRef sve As Double, ByRef MyOCR As Double) As Double
            Dim Cp As Double
            Dim E As Double = SL.E
            If CalculateAtSVE Then
                E = SL.GetEatSVE(MyOCR, sve)
            End If
            Dim gamma As Double = SL.gt
            ' Above the water table the dry unit weight is used; otherwise the total unit weight
            ' is used.
            If IsAboveGWT Then
                gamma = SL.gd
            End If
            Dim UC As ModMain.UnitConversion
            Dim nu As Double
            ' Converts E and unit weight with the project's unit convertor and fixed factors
            ' before applying the formula. The result is rescaled by a fixed factor for UnitSystem
            ' 1.
            UC = ModMain.DetermineUnitConvertor(MyI.UnitSystem, 2)
            E *= UC.E
            gamma *= UC.g
            E *= 1000
            gamma *= 101.4
            nu = SL.v
            Cp = Cp_apparentVelocity(E, gamma, nu)
            If MyI.UnitSystem = 1 Then
                Cp *= 3.280839895013123
            End If
            Return Cp
        End Function

        Public Shared Function Cs_apparentVelocity(ByRef E As Double, ByRef gamma As Double, ByRef v As Double) As Double
            ' Shear-wave velocity as sqrt(G/γ), with shear modulus G = E/(2(1+v)).
            Return Math.Sqrt(E / (2 * gamma * (1 + v)))
        End Function

        ''' <summary>
        ''' Same modulus, unit-weight and unit handling as the Cp overload, so both velocities use
        ''' consistent inputs.
        ''' </summary>
        Public Shared Function Cs_apparentVelocity(ByRef SL As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation, IsAboveGWT As Boolean, ByRef CalculateAtSVE As Boolean, ByRef sve As Double, ByRef MyOCR As Double) As Double
            Dim Cs As Double
            Dim E As Double = SL.E
            If CalculateAtSVE Then
                E = SL.GetEatSVE(MyOCR, sve)
            End If
            Dim gamma As Double = SL.gt
            If IsAboveGWT Then
                gamma = SL.gd
            End If
            Dim UC As ModMain.UnitConversion
            Dim nu As Double
            UC = ModMain.DetermineUnitConvertor(MyI.UnitSystem, 2)
            E *= UC.E
            gamma *= UC.g
            E *= 1000
            gamma *= 101.4
            nu = SL.v
            Cs = Cs_apparentVelocity(E, gamma, nu)
            If MyI.UnitSystem = 1 Then
                Cs *= 3.280839895013123
            End If
            Return Cs
        End Function

        Public Shared Function Psv(ByRef PSA_Lsec2 As Double, ByRef T As Double) As Double
            ' Pseudo-spectral velocity from spectral acceleration and period. Example: PSA = 6.283
            ' and T = 1 give about 1.
            Return PSA_Lsec2 * T / (2 * Math.PI)
        End Function

        Public Shared Function SurfaceDisp(ByRef PSA As Double, ByRef T As Double) As Double
            ' Spectral displacement PSA·(T/2π)². Example: PSA = 39.48 and T = 1 give about 1.
            Return PSA * (0.5 * T / Math.PI) ^ 2
        End Function

        Public Shared Function ShearingDistortionTunnelRatio(ByRef Hrock As Double, ByRef Vave As Double, ByRef k As Double) As Double
            ' Equivalent to 2.5·Hrock·Vave²·k.
            Return 5 * Hrock * 0.5 * Vave ^ 2 * k
        End Function

        Public Shared Function Tunnel_StrainEap(ByRef Vp As Double, ByRef Cp As Double, ByRef ap As Double, ByRef R As Double, IncidenceAngleDEG As Double) As Double
            Dim a As Double = Mod_Math.RAD(IncidenceAngleDEG)
            ' Axial strain for a wave arriving at the given angle, converted from degrees to
            ' radians. At 0° only Vp/Cp remains, because the sine term vanishes.
            Return Vp / Cp * Math.Cos(a) ^ 2 + R * ap * Math.Sin(a) * Math.Cos(a) ^ 2 / Cp ^ 2
        End Function

        Public Shared Function Tunnel_StrainEas(ByRef Vs As Double, ByRef Cs As Double, ByRef as1 As Double, ByRef R As Double, IncidenceAngleDEG As Double) As Double
            Dim a As Double = Mod_Math.RAD(IncidenceAngleDEG)
            ' At 0° only the curvature term R·as1/Cs² remains.
            Return Vs / Cs * Math.Sin(a) * Math.Cos(a) + R * as1 * Math.Cos(a) ^ 3 / Cs ^ 2
        End Function

        Public Shared Function Tunnel_StrainEapMax(ByRef Vp As Double, ByRef Cp As Double, ByRef ap As Double, ByRef R As Double, IncidenceAngleDEG As Double) As Double
            Mod_Math.RAD(IncidenceAngleDEG)
            ' Uses fixed coefficients, so the result does not depend on IncidenceAngleDEG.
            Return Vp / Cp + 0.385 * R * ap / Cp ^ 2
        End Function

        Public Shared Function Tunnel_StrainEasMax(ByRef Vs As Double, ByRef Cs As Double, ByRef as1 As Double, ByRef R As Double, IncidenceAngleDEG As Double) As Double
            Mod_Math.RAD(IncidenceAngleDEG)
            ' Same as the angled form's two terms, each at its bound, with no angle in the result.
            Return Vs / (2 * Cs) + R * as1 / Cs ^ 2
        End Function

        Public Shared Function Tunnel_CurvatureDistortion(ByRef D As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim a As Double = 0.24
            ' b is six times D, and c depends on the unit system. The return is 5.2·0.24·c/b.
            Dim b As Double = D * 6
            Dim c As Double
            If MyI.UnitSystem = 1 Then
                c = 1.1000000000000001E-08 * b ^ 1.95
            Else
                c = 3.3528000000000003E-09 * (b / ft_m) ^ 1.95
            End If
            Return 5.2 * (c / b) * a
        End Function

        Public Shared Function gammaStrainMax_Pwave(ByRef Vp As Double, ByRef Cp As Double) As Double
            ' Peak strain from a P-wave is half the particle-to-wave velocity ratio.
            Return Vp / (2 * Cp)
        End Function

        Public Shared Function gammaStrainMax_Swave(ByRef Vs As Double, ByRef Cs As Double) As Double
            Return Vs / Cs
        End Function

        Public Shared Function gammaMaxStrain(ByRef gammaStrainP As Double, ByRef gammaStrainS As Double) As Double
            ' Combines the P- and S-wave strains as the square root of the sum of squares, e.g.
            ' 0.3 and 0.4 give 0.5.
            Return Math.Sqrt(gammaStrainP ^ 2 + gammaStrainS ^ 2)
        End Function

        Public Shared Function gammaMeanFreeField_Kuesel(ByRef Hsoil As Double, ByRef VshearWave As Double, ByRef aMax As Double) As Double
            ' Mean strain grows with soil thickness and peak acceleration and falls with the
            ' square of shear-wave velocity.
            Return 2.3 * (Hsoil / VshearWave ^ 2) * aMax
        End Function

    End Class

End Module
