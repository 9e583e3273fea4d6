' Computes earth and water thrust on a vertical end face of a sliding surface, a wall-based
' elevation limit for passive forces, and slice totals used by the stability solution. The two
' end-slice functions sample soil and pore pressure at evenly spaced points down a vertical line
' and sum them by the trapezoid rule. WallTranferLength walks the wall result elevations and uses
' CalcTransferLengthGeneral to find the highest elevation, minus a transfer length, that still
' lies above the wall bottom. The Integrate functions sum per-slice values over the shared Slices
' array; IntergrateAndCalculateNormalReactions writes Slices(i).N, which
' IntegrateBaseFrictionalResistance then reads, so it must run first.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Partial Module MOD_SlopeStabl


    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Returns earth pressure plus water pressure on the vertical line at xs from yt down to
        ''' ys. The earth coefficient depends on TYPP: 0 uses the layer Ko, 1 uses (1-sinφ)/(1+sinφ)
        ''' and 2 uses (1+sinφ)/(1-sinφ); for φ=30°, sinφ=0.5, so these give 0.333 and 3. Any other
        ''' TYPP leaves the coefficient at zero, so only water is summed. VER_Ndiv must be at least
        ''' 1 for dl to be finite.
        ''' </summary>
        Public Function FLATvertical_EndSlice(ByRef TYPP As Integer, ByRef ST As Stage, ByVal MyN As Integer, ByRef xs As Double, ByRef ys As Double, ByRef yt As Double, ByRef VER_Ndiv As Integer, ByRef GWT As GroundWaterStageData, ByVal MyB As Boring, ByRef MyW As WallInstance, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double

            Dim phi() As Double, c() As Double, u() As Double, T() As Double, effect0() As Double
            Dim y() As Double
            Dim j As Integer, i As Integer
            Dim dl As Double, W_EL As Double, Surface_SUM As Double
            Dim CURRENTLAYER As Integer
            Dim Ct As Soil

            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)

            ReDim y(VER_Ndiv), phi(VER_Ndiv), c(VER_Ndiv), u(VER_Ndiv), T(VER_Ndiv), effect0(VER_Ndiv)

            ' Cohesion divisor: 1000 when MyU is 1 or less, 1/ConvC when MyU is 2 or more.
            Dim t4 As Double = 1000.0#
            If MyU = 1 Then t4 = 1000.0#
            If MyU >= 2 Then t4 = 1 / DS.ProjectInfo.ConvC

            ' The VER_Ndiv+1 nodes run from yt down to ys; for yt=10, ys=4 and VER_Ndiv=3, dl=2
            ' and the nodes are 10, 8, 6, 4.
            dl = (yt - ys) / VER_Ndiv
            ' The water elevation is found once for xs and reused at every node by SVE.
            W_EL = Water_EL(MyN, GWT, xs, MyW.X, DS.Staging(0).S(MyN))
            y(0) = yt
            For i = 0 To VER_Ndiv
                y(i) = yt - dl * i
            Next i


            ' Evaluated once at the bottom point (xs, ys) and applied to every node's soil lookup.
            Dim UseSoilMat As Boolean = UseSoilMassParameters(xs, ys)
            For i = 0 To VER_Ndiv
                Ct = SoilAt_XYZ(MyN, xs, y(i), ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, UseSoilMat, P3.Slabs, P3)
                phi(i) = Ct.FR * Math.PI / 180
                c(i) = Ct.c / t4
                u(i) = Water_UatXYZ(MyN, GWT, MyW, ST, ST, xs, y(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
                T(i) = SVE(P3.Slabs, MyN, xs, y(i), W_EL, u(i), ST, MyB, MyW, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, MOD_SoilCodes.SoilCodes(0), False, P3)
                Select Case TYPP
                    Case 0
                        CURRENTLAYER = LayerAt_XYZ(MyN, xs, y(i), ST, MyB, MyW, DS, False, P3.Soils, P3)
                        ' With no layer found, the jump skips the coefficient, so effect0(i) keeps
                        ' its ReDim value of zero and the node adds water pressure only.
                        If CURRENTLAYER <= 0 Then GoTo L1
                        effect0(i) = MyB.MyLayers(CURRENTLAYER).Ko
                    Case 1
                        effect0(i) = (1.0# - Math.Sin(phi(i))) / (1.0# + Math.Sin(phi(i)))
                    Case 2
                        effect0(i) = (1.0# + Math.Sin(phi(i))) / (1.0# - Math.Sin(phi(i)))
                End Select
L1:
            Next i
            Surface_SUM = 0.0#
            For i = 0 To VER_Ndiv - 1
                j = i + 1
                ' Trapezoid step per interval: averages of coefficient times T and of u at both
                ' ends, times dl. With dl=2, K=0.5 at both ends, T=0 and 20, u=0 and 10, the step
                ' adds 10 + 10 = 20.
                Surface_SUM = Surface_SUM + dl * (effect0(i) * T(i) + effect0(j) * T(j)) / 2 + dl * (u(i) + u(j)) / 2
            Next i
            FLATvertical_EndSlice = Surface_SUM

        End Function

        ''' <summary>
        ''' Same sampling as FLATvertical_EndSlice, but SVE gets tempUserCode and True instead of
        ''' the default soil code and False, and the sum leaves out pore pressure, so only the soil
        ''' part of the thrust is returned.
        ''' </summary>
        Public Function FLATvertical_EndSliceSoil(ByRef TYPP As Integer, ByRef ST As Stage, ByVal MyN As Integer, ByRef xs As Double, ByRef ys As Double, ByRef yt As Double, ByRef VER_Ndiv As Integer, ByRef GWT As GroundWaterStageData, ByVal MyB As Boring, ByRef MyW As WallInstance, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double

            Dim phi() As Double, c() As Double, u() As Double, T() As Double, effect0() As Double
            Dim y() As Double
            Dim j As Integer, i As Integer
            Dim dl As Double, W_EL As Double, Surface_SUM As Double
            Dim CURRENTLAYER As Integer
            Dim Ct As Soil

            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)

            ReDim y(VER_Ndiv), phi(VER_Ndiv), c(VER_Ndiv), u(VER_Ndiv), T(VER_Ndiv), effect0(VER_Ndiv)

            Dim t4 As Double = 1000.0#
            If MyU = 1 Then t4 = 1000.0#
            If MyU >= 2 Then t4 = 1 / DS.ProjectInfo.ConvC

            dl = (yt - ys) / VER_Ndiv
            W_EL = Water_EL(MyN, GWT, xs, MyW.X, DS.Staging(0).S(MyN))
            y(0) = yt
            For i = 0 To VER_Ndiv
                y(i) = yt - dl * i
            Next i

            Dim UseSoilMat As Boolean = UseSoilMassParameters(xs, ys)
            For i = 0 To VER_Ndiv
                Ct = SoilAt_XYZ(MyN, xs, y(i), ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, UseSoilMat, P3.Slabs, P3)
                phi(i) = Ct.FR * Math.PI / 180
                c(i) = Ct.c / t4
                u(i) = Water_UatXYZ(MyN, GWT, MyW, ST, ST, xs, y(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
                T(i) = SVE(P3.Slabs, MyN, xs, y(i), W_EL, u(i), ST, MyB, MyW, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                Select Case TYPP
                    Case 0
                        CURRENTLAYER = LayerAt_XYZ(MyN, xs, y(i), ST, MyB, MyW, DS, False, P3.Soils, P3)
                        If CURRENTLAYER <= 0 Then GoTo L1
                        effect0(i) = MyB.MyLayers(CURRENTLAYER).Ko
                    Case 1
                        effect0(i) = (1.0# - Math.Sin(phi(i))) / (1.0# + Math.Sin(phi(i)))
                    Case 2
                        effect0(i) = (1.0# + Math.Sin(phi(i))) / (1.0# - Math.Sin(phi(i)))
                End Select
L1:
            Next i
            Surface_SUM = 0.0#
            For i = 0 To VER_Ndiv - 1
                j = i + 1
                ' Only the earth-pressure term is integrated; u(i) is still computed because SVE
                ' takes it as input.
                Surface_SUM = Surface_SUM + dl * (effect0(i) * T(i) + effect0(j) * T(j)) / 2
            Next i
            FLATvertical_EndSliceSoil = Surface_SUM

        End Function
        ''' <summary>
        ''' Returns the lowest elevation down to which passive forces on wall iW are counted. The
        ''' result is never below the active wall bottom, and it equals that bottom when Zcut is at
        ''' or under it or when no node gives a higher value.
        ''' </summary>
        Public Function WallTranferLength(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef iW As Integer, ByRef Zcut As Double, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseSlopeCodeB As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef WallSections() As Wall, ByRef P3 As Project3D_Deep)
            Dim wxtop = DS.Staging(iW).S(MyN).WallTopActive
            Dim wxbot = DS.Staging(iW).S(MyN).WallBottomActive
            ' Ground level next to the wall: the lower of the last left-surface point and the
            ' first right-surface point.
            Dim surT = Math.Min(DS.Staging(iW).S(MyN).SurfaceL(DS.Staging(iW).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(iW).S(MyN).SurfaceR(0).Y)

            Dim MyStr As String
            Dim El_Result As Double = wxbot
            If Zcut <= wxbot Then
                Return wxbot
            End If
            Dim Wres As New WallResults
            Wres = DS.Staging(iW).Wres
            Dim MW As New Wall
            MW = DS.GetWallSection(iW, P3)
            MW.WallMaterial_Class = MODsoils.GetLibrarySoil("Concrete")
            MW.WallMaterial_GroutClass = MODsoils.GetLibrarySoil("Grout")
            Dim wdim As String
            Dim E_SOIL As Soil
            Dim Beam_I As Double
            Dim Beam_E As Double
            Dim wRatio As Double
            ' t_ff is the wall thickness from PAR_GEN_WALL_TH, and Beam_I = t³/12 is inertia per
            ' unit width; for t=0.6 it is 0.018.
            Dim t_ff = PAR_GEN_WALL_TH(DS.GetWallSection(iW, P3), wdim, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, MyStr, vbTab, False, 0, DS.Staging(iW).MyWall, P3, DS.IgnoreWallHoopAction)
            Beam_I = (t_ff ^ 3) / 12
            Beam_E = DS.Staging(iW).MyWall.S()

            Dim IBEAM, i, ez As Integer
            ' The scan starts at the stage's excavation node, or at the node for Zcut when Zcut
            ' lies below that node's elevation and above the wall bottom.
            ez = Wres.RES.iExc(MyN)
            If Zcut < Wres.RES.EL(ez) And Zcut > wxbot Then
                ez = Find_iAtEL(Wres, Zcut)
            End If

            Dim T_iW, T_eW As Integer
            T_iW = 0
            T_eW = Wres.RES.EL.GetUpperBound(0)
            ' Per-node arrays start at zero, so nodes not covered by the base wall or a wall
            ' element keep zero inertia.
            Dim Ixx(T_eW), Lu(T_eW), A(T_eW), KS(T_eW) As Double
            Dim Cnail As Double

            ' The base wall adds Beam_I at nodes between the result top and Top - L.
            If DS.BaseWallIsActive(iW, MyN) Then
                Dim Lnail As Double = DS.Staging(iW).MyWall.Top - DS.Staging(iW).MyWall.L
                For IBEAM = ez To T_eW
                    If Wres.RES.EL(IBEAM) <= Wres.RES.Top And Wres.RES.EL(IBEAM) >= Lnail Then
                        Ixx(IBEAM) = Beam_I
                    End If
                Next
            End If
            ' Sets the width ratio applied to Ks and the width Cnail. For a wide flange with S=2
            ' and Cnail=1, the ratio is 2/3 = 0.667, capped at 1. Wall types not listed leave both
            ' at zero.
            Select Case MW.WallType
                Case 0 'wide flange
                    Cnail = MW.W
                    If MW.UseReinforcement = False Then Cnail = MW.Beam.D * DS.ProjectInfo.ConvDX
                    wRatio = MW.S / (3 * Cnail)
                    wRatio = Math.Min(wRatio, 1)
                Case 1, 4, 5, 6, 7, 8, 9 'sheetpile
                    wRatio = 0.33
                    Cnail = MW.S
                Case 2, 3 'pipe section
                    Cnail = MW.W
                    wRatio = MW.S / (3 * Cnail)
                    wRatio = Math.Min(wRatio, 1)
            End Select
            '*************substract slots is you want************
            Dim W() As Double
            Dim wT() As Double
            Dim wStrIndex() As Integer
            Dim user_ConcreteWallMaterial() As Boolean
            Dim WTtop() As Double
            Dim WTbot() As Double
            Dim wSR() As String
            Dim tv As Single
            ' Each element that is active in this stage and belongs to wall iW adds wT³·W/12/t_ff
            ' to Ixx over its own Top-to-Bottom span, starting from the scan node.
            If DS.WallElements.Count <> 0 Then
                ReDim W(DS.WallElements.Count - 1), wT(DS.WallElements.Count - 1), wStrIndex(DS.WallElements.Count - 1), user_ConcreteWallMaterial(DS.WallElements.Count - 1), WTtop(DS.WallElements.Count - 1), WTbot(DS.WallElements.Count - 1), wSR(DS.WallElements.Count - 1)
                For i = 0 To DS.WallElements.Count - 1
                    If DS.WallElements(i).IsActive(MyN) And DS.WallElements(i).WallIndex = iW Then
                        user_ConcreteWallMaterial(i) = True
                        WTtop(i) = DS.WallElements(i).Top
                        WTbot(i) = DS.WallElements(i).Bottom
                        ' Fills wSR(i) and tv through ByRef; tv becomes the element width W(i).
                        WINPARA_SetDefaultWallMaterial(WallSections(DS.WallElements(i).WallProperty(MyN)), iW, wSR(i), tv, P3.Concrete, P3.Steel, 0, P3.Timber, P3.RebarSteel)
                        W(i) = tv
                        wT(i) = PAR_GEN_WALL_TH(WallSections(DS.WallElements(i).WallProperty(MyN)), W(i), DS.ProjectInfo.UnitSystem, DS.ProjectInfo, MyStr, vbTab, False, 0, DS.Staging(iW).MyWall, P3, False)
                        Dim Iel As Double = (wT(i) ^ 3) * W(i) / 12 / t_ff
                        For IBEAM = ez To T_eW
                            If Wres.RES.EL(IBEAM) <= DS.WallElements(i).Top And Wres.RES.EL(IBEAM) >= DS.WallElements(i).Bottom Then
                                Ixx(IBEAM) += Iel
                            End If
                        Next
                    End If
                Next
            End If
            '********************************************
            Dim iNail As Integer = -1
            El_Result = wxbot
            ' Converted once here, before the loop. Inside the loop, CalcTransferLengthGeneral
            ' then applies ConvDX to it.
            Cnail = Cnail * DS.ProjectInfo.ConvLD
            ' For each node above the wall bottom: Ks comes from Ks_Nails, or from E when Ks_Nails
            ' is not positive. It is scaled by wRatio / F_EksB. Ixx is multiplied by Beam_E and by
            ' ConvLD⁴. Lu is then computed, and candidate A is the lower of the node and the
            ' ground, minus Lu.
            For IBEAM = ez To T_eW
                If Wres.RES.EL(IBEAM) > wxbot Then
                    E_SOIL = SoilAt_XYZ_DS(MyN, DS.Staging(iW).MyWall.X, Wres.RES.EL(IBEAM), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, UseSlopeCodeB, False, P3.Slabs, P3)
                    KS(IBEAM) = E_SOIL.Ks_Nails
                    If KS(IBEAM) <= 0 Then KS(IBEAM) = E_SOIL.E
                    KS(IBEAM) = KS(IBEAM) * (wRatio / tempUserCode.S(0).F_EksB)
                    Ixx(IBEAM) = Ixx(IBEAM) * Beam_E
                    Ixx(IBEAM) = Ixx(IBEAM) * (DS.ProjectInfo.ConvLD ^ 4)
                    Lu(IBEAM) = CalcTransferLengthGeneral(Ixx(IBEAM), KS(IBEAM), t_ff, Cnail, DS.ProjectInfo)
                    A(IBEAM) = Math.Min(Wres.RES.EL(IBEAM), surT) - Lu(IBEAM)
                    ' El_Result starts at wxbot, so only candidates above the wall bottom are
                    ' kept, and iNail marks the highest one.
                    If A(IBEAM) > El_Result Then
                        El_Result = Math.Max(El_Result, A(IBEAM))
                        iNail = IBEAM
                    End If
                End If
            Next
            ' When a candidate exists, the details are reported to the scratch writer if one is
            ' given. The result is then capped at wxtop - ReqToe - Lu and floored at wxbot. With
            ' wxtop=10, ReqToe=3, Lu=2 and A=6, the cap Pl=5 gives 5.
            If iNail >= 0 Then
                i = iNail
                MyStr = "Wall passive forces for wall " & iW & " limited to elevation " & Math.Round(El_Result, 3) & " " & DS.ProjectInfo.UnitL & vbCrLf
                MyStr &= "Wall Inertia = " & Math.Round(Ixx(i), 4) & DS.ProjectInfo.UnitI & vbCrLf
                MyStr &= "Subgrade modulus Ks = " & Math.Round(KS(i), 2) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3" & vbCrLf
                MyStr &= "   safety factor on Ks FS_Ks=" & tempUserCode.S(0).F_EksB & vbCrLf
                MyStr &= "  Lu=" & Math.Round(Lu(i), 3) & DS.ProjectInfo.UnitL & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyStr)
                Dim Pl = wxtop - DS.Staging(iW).S(MyN).ReqToe - Lu(iNail)
                El_Result = Math.Min(El_Result, Pl)
                El_Result = Math.Max(El_Result, wxbot)
            End If

            Return El_Result
        End Function
        ''' <summary>
        ''' Transfer length Lu = (4·E·I/(Ks·Cw))^0.25 after unit conversion: E1 times ConvE, Ixx1
        ''' times ConvDX⁴, D times ConvDX. If 4EI/(Ks·Cw)=16, Lu=2. Ks or Cw of zero makes the
        ''' divisor zero.
        ''' </summary>
        Public Function CalcTransferLengthGeneral(ByRef Ixx1 As Double, ByRef MyKs As Double, ByRef E1 As Double, ByRef D As Double, ByRef MyI As ProjectInformation) As Double
            Dim Cw = D * MyI.ConvDX
            Dim Em, Ixx As Double
            Em = E1 * MyI.ConvE
            Ixx = Ixx1 * MyI.ConvDX ^ 4
            CalcTransferLengthGeneral = (4 * Em * Ixx / (MyKs * Cw)) ^ 0.25
        End Function


        ''' <summary>
        ''' Sums each slice's side resistance, and its cohesion and friction parts through the ByRef
        ''' Tc and Tfriction, which are reset to zero first. ReportTwoSides doubles all three. An
        ''' exception stops the loop and returns the sum reached so far.
        ''' </summary>
        Public Function IntegrateSideResistance(ByRef UseSVmax As Boolean, ByRef SVmax As Double, ByRef Cred As Double, ByRef ReportTwoSides As Boolean, ByRef Tc As Double, ByRef Tfriction As Double) As Double
            Dim TSIDE = 0.0#
            Tc = 0
            Tfriction = 0
            Try
                Dim i As Integer
                Dim TSnew As Double
                Dim Ttemp As Double
                Dim Ftemp As Double
                For i = 0 To Slices.GetUpperBound(0)
                    Ttemp = 0
                    Ftemp = 0
                    TSnew = Slices(i).IntegrateSideResistance(UseSVmax, SVmax, Cred, Ftemp, Ttemp)
                    TSIDE += TSnew
                    Tc += Ttemp
                    Tfriction += Ftemp
                Next
                If ReportTwoSides = True Then
                    TSIDE *= 2
                    Tc = Tc * 2
                    Tfriction = Tfriction * 2
                End If
            Catch ex As Exception

            End Try
            Return TSIDE
        End Function
        ''' <summary>
        ''' Base length of each slice is DX/|cos an|, times its cohesion; DX=2, an=60° and c=10 give
        ''' 4·10 = 40. The total is multiplied by MyWidth.
        ''' </summary>
        Public Function IntegrateBaseCohesion(ByRef MyWidth As Double) As Double
            Dim TBase = 0.0#
            Try
                Dim i As Integer
                For i = 0 To Slices.GetUpperBound(0)
                    With Slices(i)
                        TBase += .DX / Math.Abs(Math.Cos(.an)) * .c
                    End With
                Next
            Catch ex As Exception

            End Try
            Return TBase * MyWidth

        End Function
        ''' <summary>
        ''' Relies on Slices(i).N set by IntergrateAndCalculateNormalReactions; FR goes to Math.Tan
        ''' as radians.
        ''' </summary>
        Public Function IntegrateBaseFrictionalResistance(ByRef MyWidth As Double) As Double
            Dim Rfric = 0.0#
            Try
                Dim i As Integer
                For i = 0 To Slices.GetUpperBound(0)
                    Rfric += Slices(i).N * Math.Tan(Slices(i).FR)
                Next
            Catch ex As Exception

            End Try
            Return Rfric * MyWidth
        End Function
        ''' <summary>
        ''' Each slice adds (SUM_FY + SFX) times |sin an|, so the sign of the base angle does not
        ''' change the direction of the contribution.
        ''' </summary>
        Public Function IntegrateDrivingForcesInSliceDirection(ByRef MyWidth As Double) As Double
            Dim DRIVE = 0.0#
            Try
                Dim i As Integer
                For i = 0 To Slices.GetUpperBound(0)
                    DRIVE += Slices(i).SUM_FY * Math.Abs(Math.Sin(Slices(i).an)) + Slices(i).SFX * Math.Abs(Math.Sin(Slices(i).an))
                Next
            Catch ex As Exception

            End Try
            Return DRIVE * MyWidth
        End Function
        ''' <summary>
        ''' Stores each slice's CalculateQn result in N, with negative values set to zero so that
        ''' tension adds no friction. Returns the sum times MyWidth.
        ''' </summary>
        Public Function IntergrateAndCalculateNormalReactions(ByRef MyWidth As Double) As Double
            Dim Qnx = 0.0#
            Try
                For pier = 0 To Slices.GetUpperBound(0)
                    Slices(pier).N = Slices(pier).CalculateQn(Slices(pier))
                    Slices(pier).N = Math.Max(Slices(pier).N, 0.0#)
                    Qnx += Slices(pier).N
                Next
            Catch ex As Exception

            End Try
            Return Qnx * MyWidth
        End Function
        ''' <summary>
        ''' Stores each slice's one-side resistance in Tside3D without doubling; the cohesion and
        ''' friction parts are dropped.
        ''' </summary>
        Public Sub SideResistancesCalculate(ByRef UseSVmax As Boolean, ByRef SVmax As Double, ByRef Cred As Double, ByRef ReportTwoSides As Boolean)
            Dim Tc As Double, Tfriction As Double
            Dim TSnew As Double
            Dim i As Integer
            For i = 0 To Slices.GetUpperBound(0)
                With Slices(i)
                    TSnew = .IntegrateSideResistance(UseSVmax, SVmax, Cred, Tfriction, Tc)
                    .Tside3D = TSnew
                End With
            Next
        End Sub
        Public Sub CalculateSoilNailPlateMoments(ByRef DS As DesignSection, ByRef MyN As Integer)
            If DS.SoilNails.Count = 0 Then Exit Sub
            Dim i As Integer
            Try
                For i = 0 To DS.SoilNails.Count - 1
                    If DS.SoilNails(i).IsActive(MyN) = False Then GoTo Nextwallelement
Nextwallelement:
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Raises the stored mobilized nail forces for stage MyN. The step is skipped when the FE
        ''' result is already calculated. MOB_FACT stays 1 unless mobilization is iterated. Any
        ''' runtime error jumps to the end and leaves the stored values as they are.
        ''' </summary>
        Public Sub CallSoilNailMobilization(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef PwedgeL As Dpoint, ByRef PwedgeR As Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef NailsAreInteresectedB As Boolean, ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
            On Error GoTo L0
            Dim MOB_FACT As Double = 1.0#
            If DS.UseFE And DS.Staging(0).S(MyN).FEM_IsCalculated Then GoTo L0
            If SS.SoilNails_CalculateMobilizationFromIteration = True Then MOB_FACT = DetermineSoilNailMobilizationFactor(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SS, SLP, R, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, PwedgeL, PwedgeR, AngleAct, AnglePas, CustomFailureSurface, UseSlopeCodeB, y3Dmin, y3Dmax, NailsAreInteresectedB, RPTL, UseRPTL, MyScratch, OptRecordScratch, P3)

            If NailsAreInteresectedB = True Then
                Dim i As Integer
                ' NailForcesMOB only grows. A nail's force at interval NailIint(i) is stored,
                ' together with its factor, only when it exceeds the value already stored. A nail
                ' with zero force or a negative interval index is left alone.
                For i = 0 To NailForces.GetUpperBound(0)
                    NailForcesMOB(i) = Math.Max(NailForcesMOB(i), NailForces(i) * MOB_FACT)
                    If NailForces(i) > 0 And NailIint(i) >= 0 Then
                        If NailForcesMOB(i) > DS.SoilNails(i).FXmobilized(CInt(NailIint(i)), MyN) Then
                            DS.SoilNails(i).FXmobilized(CInt(NailIint(i)), MyN) = NailForcesMOB(i)
                            DS.SoilNails(i).MOB_Factor(CInt(NailIint(i)), MyN) = MOB_FACT
                        End If
                    End If
                Next
            End If
L0:
        End Sub


    End Class

End Module
