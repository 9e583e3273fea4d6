' Checks and sizes concrete pile walls. The first routine treats the unreinforced concrete between
' two beams of an SPTC wall as a circular arch. It derives a clear span, fits a circle through
' three points and computes curved-beam section values once. Then, for each active stage, it turns
' the peak lateral stress into shear, moment and thrust and stores demand-to-capacity ratios in
' the wall results. The other two routines share one support-scanning scheme: they gather the
' active supports on the wall for a stage, order them down the wall, cut the list at the
' excavation node and give each node the distance between the entries around it; one feeds these
' lengths to a column capacity call, the other returns them as unbraced lengths with a subgrade
' extension for some wall types.
Partial Module MOD_Walls

    ''' <summary>
    ''' Results go into MyWres.RES per stage in the Lag* and Secant_* arrays; each ratio is demand
    ''' over capacity times the structural factor, so a value of 1 means demand equals the factored
    ''' capacity.
    ''' </summary>
    Sub SPTC_Wall_CheckArching(ByRef MyW As Wall, ByRef DS As DesignSection, ByRef MyWres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
        'simplified method for determining internal arch stresses in SPTC type wall
        Dim h As Double = MyW.S
        Dim MyMsg As String
        MyMsg = vbCrLf & "*******************************************************************************************" & vbCrLf
        MyMsg += "* Start calculations for SPTC pile wall: determine internal arching stresses on unreinforced concrete"
        MyMsg += " with simplified method." & vbCrLf

        ' The clear span h is the spacing less the beam width across the span: D for a wide
        ' flange, bf for a single channel, bf plus the channel offset for a double channel, e.g.
        ' spacing 2.0 with bf 0.3 gives 1.7.
        If MyW.UseDoubleChannel = False Then
            If MyW.Beam.Type = BeamTypes.Steel_WideFlange Then
                h = h - MyW.Beam.D * P3.GeneralInfo.ConvDX
                MyMsg += " Clear span = wall spacing - beam.Diam = " & Math.Round(h, 3) & P3.GeneralInfo.UnitL & vbCrLf
            Else
                h = h - MyW.Beam.bf * P3.GeneralInfo.ConvDX
                MyMsg += " Clear span = wall spacing - beam.bf = " & Math.Round(h, 3) & P3.GeneralInfo.UnitL & vbCrLf
            End If
        Else
            h = h - (MyW.Beam.bf + MyW.ChannelOffset) * P3.GeneralInfo.ConvDX
            MyMsg += " Clear span = wall spacing - (beam.bf + beam.offset) = " & Math.Round(h, 3) & P3.GeneralInfo.UnitL & vbCrLf
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        Dim x1 As Double, x2 As Double, x3 As Double
        Dim y1 As Double, y2 As Double, y3 As Double
        Dim Xc As Double, Yc As Double, Ri As Double, Ro As Double

        ' Points 1 and 3 sit at the two supports, symmetric about x = 0, so the fitted arch is
        ' symmetric and its centre lies on the y axis.
        x1 = -h / 2
        x2 = 0
        x3 = h / 2

        ' The clear span is stored once and serves every stage below.
        MyWres.RES.LagSpan = h

        Dim Wstr As Double
        ' This starting value is replaced in both branches of the Select Case.
        Wstr = MyW.W * 0.95

        ' Wstr is the arch thickness: for a wide flange, the concrete from the flange to the wall
        ' centreline, never more than half the width; for channels, the clear web depth between
        ' flanges, capped at 75% of the width; only the channel branch moves y1 to the inside face
        ' of the flange, so for wide flanges the end points stay at y = 0.
        Select Case MyW.Beam.Type
            Case BeamTypes.Steel_WideFlange
                Wstr = 0.5 * MyW.W - 0.5 * MyW.Beam.D * DS.ProjectInfo.ConvDX
                Wstr = Math.Min(Wstr, 0.5 * MyW.W)
            Case Else 'Channel or double channel
                Wstr = (MyW.Beam.D - MyW.Beam.tf * 2) * DS.ProjectInfo.ConvDX
                Wstr = Math.Min(Wstr, 0.75 * MyW.W)
                y1 = -(MyW.Beam.D / 2 - MyW.Beam.tf) * DS.ProjectInfo.ConvDX
        End Select

        Dim tArch As Double
        ' tArch is the crown height used as the middle point, e.g. width 1.0 and Wstr 0.3 put the
        ' crown at y = 0.2.
        tArch = MyW.W / 2 - Wstr
        y3 = y1

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Determine point locations: x1, y1 left inside flange, x2,y2 at center of arch inside radius, x3, y3, right inside flange")
        MyMsg = "    x1 = - s1/2 = " & Math.Round(x1, 3) & DS.ProjectInfo.UnitL & ", y1= - Beam.D/2 + Beam.tf = " & Math.Round(y1, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "    x2 = 0      = " & Math.Round(x2, 3) & DS.ProjectInfo.UnitL & ", y2=   Wall.Width/2 - t.arch = " & Math.Round(tArch, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "    x3 = + s1/2 = " & Math.Round(x3, 3) & DS.ProjectInfo.UnitL & ", y3= y1 = " & Math.Round(y3, 3) & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        ' Ri and Yc come from the circle through the three points, e.g. (-1,-0.5), (0,0.5) and
        ' (1,-0.5) give centre (0,-0.5) and radius 1; Xc is then set to exactly 0 to match the
        ' symmetry.
        Circle_FindRadiusAndCenterFrom3Points(x1, y1, x2, tArch, x3, y3, Ri, Xc, Yc)
        Xc = 0
        MyMsg = "   Center of circle, determined from points 1, 2, 3: Xc = 0, Yc= " & Math.Round(Yc, 3) & DS.ProjectInfo.UnitL & ", radius Ri= " & Math.Round(Ri, 3) & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        ' The outer radius adds the arch thickness, so the section depth Ro - Ri below equals
        ' Wstr.
        Ro = Ri + Wstr
        MyMsg = "   Outside arch radius Ro.1 = ((x1 - Xc) ^ 2 + (MyW.Beam.D / 2 - Yc) ^ 2)^1/2 = " & Math.Round(Ro, 3) & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        ' Curved-beam values for a unit-wide strip, e.g. Ri = 1 and Ro = 1.5 give depth 0.5, rC =
        ' 1.25, rNA = 0.5/ln(1.5) = 1.233 and e = 0.017; Ro/Ri must exceed 1 for the log to be
        ' non-zero.
        Dim MyH As Double = Ro - Ri
        Dim MyRasq As Double = (Ro + Ri) / 2
        Dim MyRna As Double = MyH / Math.Log(Ro / Ri)
        Dim MyE As Double = MyRasq - MyRna
        ' MySigE is the depth Ro - Ri and serves below as the area per unit length that the thrust
        ' is divided by.
        Dim MySigE As Double = MyH
        Math.Exp(1)
        ' Co and Ci are only reported; the fiber stresses below use the section modulus instead.
        Dim MyCo As Double = Ro - MyRna
        Dim MyCi As Double = MyRna - Ri

        MyMsg = "   Equivalent arch height:                 h= Ro - Ri = " & Math.Round(MyH, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "   Radius to center of arch:          rC= 0.5 (Ro+Ri) = " & Math.Round(MyRasq, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "   Radius distance to neutral axis: rNA = h/ln(Ro/Ri) = " & Math.Round(MyRna, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "   Eccentricity center radius to neutral e= rC - rNA  = " & Math.Round(MyE, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "   Distance from neutral axis to outer fiber Co=Ro-rNA= " & Math.Round(MyCo, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "   Distance from neutral axis to inner fiber Ci=rNA-Ri= " & Math.Round(MyCi, 3) & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        Dim TH1 As Double
        ' TH1 is the angle of the line from the arch centre to the right support, and the thrust
        ' below is taken along it.
        TH1 = FindAnglefromX(x3, y3, Xc, Yc)

        Dim MyFsapr As Double, MyFsap As Double
        ' FcTP is a percentage of the compressive capacity, e.g. Fa 0.45, Fc 30 and FcTP 10 give
        ' CapC = 13.5 and CapT = 1.35.
        MyFsapr = ConcreteCodes(DS.ConcCodeIndex).Fa * P3.Concrete(MyW.ConcMatIndex).Fc * P3.Concrete(MyW.ConcMatIndex).FcTP / 100
        MyFsap = ConcreteCodes(DS.ConcCodeIndex).Fa * P3.Concrete(MyW.ConcMatIndex).Fc
        MyMsg = "   Concrete material design capacity in compression:   CapC = Mat.Fc x Reduction factor by code = " & Math.Round(ConcreteCodes(DS.ConcCodeIndex).Fa, 3) & " x " & Math.Round(P3.Concrete(MyW.ConcMatIndex).Fc, 3) & "= " & Math.Round(MyFsap, 3) & DS.ProjectInfo.UnitFy & vbCrLf
        MyMsg += "   Concrete material design capacity in tension (approx):   CapT = Mat.Fc x Reduction factor by code x Tension reduction factor = " & Math.Round(ConcreteCodes(DS.ConcCodeIndex).Fa, 3) & " x " & Math.Round(P3.Concrete(MyW.ConcMatIndex).Fc, 3) & " x" & Math.Round(P3.Concrete(MyW.ConcMatIndex).FcTP, 3) & "% = " & Math.Round(MyFsapr, 3) & DS.ProjectInfo.UnitFy & vbCrLf
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        Dim MyFvcu As Double
        ' Plain-concrete shear stress from the ACI 318 routine with phi 0.75.
        MyFvcu = VFrFvc_ACI318(0, MyW.Fc, 0.75, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, True, True)
        MyMsg = "   Ultimate design shear strength stress for plain concrete According to ACI 318, PHI=0.75: FVc.ult = " & Math.Round(MyFvcu, 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitD & "2"
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        Dim MyCapV As Double
        Dim Dvc As Double
        Dvc = MyW.W
        ' Shear capacity counts two shear planes, one at each side, each over the full wall width,
        ' with ConvLD applied twice to bring the area into the stress units.
        MyCapV = 2 * Dvc * DS.ProjectInfo.ConvLD * MyFvcu * DS.ProjectInfo.ConvLD
        MyMsg = "   Consider full depth of wall subjected to shear: Dvc= Wall width = " & Math.Round(Dvc, 3) & DS.ProjectInfo.UnitL & vbCrLf
        MyMsg += "   Shear capacity Vcap = 2 sides x Dvc x FVc.ult x (" & DS.ProjectInfo.UnitL & " to " & DS.ProjectInfo.UnitD & " unit conversion factor^2) = "
        MyMsg += "   Vcap = " & Math.Round(Dvc, 3) & " x " & Math.Round(MyFvcu, 4) & " x " & Math.Round(DS.ProjectInfo.ConvLD, 7) & "^2 = " & Math.Round(MyCapV, 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

        Dim SxxA As Double
        ' Section modulus of a unit-wide strip of thickness Wstr, computed once since the geometry
        ' does not change between stages.
        SxxA = RectSxx(1, Wstr)

        ' The upper bound GetNumberOfStages is included, and stages where the base wall is
        ' inactive are skipped.
        For i = 0 To DS.GetNumberOfStages
            If MyWres.BaseWallIsActive(i) = True Then
                Dim FSstru As Double = DS.ReturnWallFS_STR(i)
                ' The stage structural factor is passed through the SPTC arching adjustment before
                ' it scales the ratios.
                FSstru = DS.SPTCarchingStructuralFS(FSstru, i)

                MyMsg = "   Calculate arch stress checks for secant pile and stage " & i & vbCrLf
                Dim MyMaxQ As Double
                ' The peak lateral stress is searched only between the arching check elevation
                ' limits for this stage.
                MyMaxQ = FindMaxTotalLateralStress(MyWres, i, DS.LimitSPTClaggingCheckElevation, DS.LimitSPTClaggingCheckReturnElevation(DS.Staging(Windex).S(i)))

                MyWres.RES.LagPressure(i) = MyMaxQ

                ' Shear over the clear span, e.g. h = 1.7 and q = 50 give V = 85 per unit length.
                MyWres.RES.LagV(i) = h * MyMaxQ
                MyWres.RES.LagVcap(i) = MyCapV
                MyWres.RES.LagFSv(i) = MyWres.RES.LagV(i) / MyWres.RES.LagVcap(i) * FSstru
                MyMsg += "       Max. net lateral stress:     sh.net = " & Math.Round(MyMaxQ, 3) & DS.ProjectInfo.UnitS & vbCrLf
                MyMsg += "       shear on arch:  V.crit= s1 x sh.net = " & Math.Round(h, 3) & DS.ProjectInfo.UnitL & " x " & Math.Round(MyMaxQ, 3) & DS.ProjectInfo.UnitS & " = " & Math.Round(MyWres.RES.LagV(i), 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
                MyMsg += "       Shear check ratio:      V.crit/Vcap = " & Math.Round(MyWres.RES.LagV(i), 3) & "/" & Math.Round(MyWres.RES.LagVcap(i), 3) & " = " & Math.Round(MyWres.RES.LagFSv(i), 3) & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

                Dim MyM As Double
                Dim MyP As Double
                ' Moment and thrust treat the arch as a simply supported span, e.g. q = 50 and h =
                ' 1.7 give M = 50 x 2.89/8 = 18.06 and P = 42.5/cos(TH1).
                MyM = MyMaxQ * h ^ 2 / 8
                MyP = MyMaxQ * h * 0.5 / Math.Cos(TH1)
                MyWres.RES.LagM(i) = MyM
                MyWres.RES.LagP(i) = MyP
                MyMsg = "       Design moment for arch: Mdes = sh.net x s1^2/8 = " & Math.Round(MyMaxQ, 3) & " x " & Math.Round(h, 3) & "^2/8= " & Math.Round(MyWres.RES.LagM(i), 3) & DS.ProjectInfo.UnitM & "/" & DS.ProjectInfo.UnitL & vbCrLf
                MyMsg += "       Design axial load on arch: Pdes = 0.5 x sh.net x s1 x cos(TH1) = 0.5 x " & Math.Round(MyMaxQ, 3) & " x " & Math.Round(h, 3) & "x cos(" & Math.Round(TH1 * 180 / Math.PI, 2) & ") = " & Math.Round(MyWres.RES.LagP(i), 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

                Dim Ro1 As Double, Ri1 As Double
                ' Compression is positive: the moment reduces the outer fiber and adds to the
                ' inner one, and both sums are scaled by the unit conversion product to match the
                ' capacity units.
                Ro1 = -MyM / SxxA + MyP / MySigE
                Ri1 = MyM / SxxA + MyP / MySigE
                Ri1 *= 1 / (DS.ProjectInfo.ConvLD ^ 2 * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE)
                Ro1 *= 1 / (DS.ProjectInfo.ConvLD ^ 2 * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE)
                MyMsg = "       Stress on outer fiber: SigmaRo = -Mdes x Co/(h x e x Ro) + Pdes /h = " & Math.Round(Ro1, 5) & DS.ProjectInfo.UnitFy & vbCrLf
                MyMsg += "       Stress on inner fiber: SigmaRi = Mdes x Ci/(h x e x Ro) + Pdes /h = " & Math.Round(Ri1, 5) & DS.ProjectInfo.UnitFy & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

                MyWres.RES.Secant_StressRi(i) = Ri1
                MyWres.RES.Secant_StressRo(i) = Ro1

                ' The outer fiber's capacity follows its sign, with zero counted as compressive.
                If MyWres.RES.Secant_StressRo(i) >= 0 Then
                    MyWres.RES.Secant_QuCapT(i) = MyFsap
                    MyMsg = "       Outer stress is compressive, design capacity Cap.Ro=  outer determined from CapC = " & Math.Round(MyFsap, 3) & vbCrLf
                Else
                    MyWres.RES.Secant_QuCapT(i) = MyFsapr
                    MyMsg = "       Outer stress is tensile, design capacity Cap.Ro= outer determined from CapT = " & Math.Round(MyFsapr, 3) & vbCrLf
                End If

                ' The inner fiber is always compared with the compressive capacity, and the outer
                ' by magnitude with the capacity chosen above, e.g. Ri1 = 6, Ro1 = -0.9, CapC 13.5
                ' and CapT 1.35 give max(0.44, 0.67) = 0.67 before the factor.
                MyWres.RES.Secant_QuCap(i) = MyFsap
                MyWres.RES.LagFSm(i) = Math.Max(Ri1 / MyWres.RES.Secant_QuCap(i), Math.Abs(Ro1) / MyWres.RES.Secant_QuCapT(i)) * FSstru
                MyMsg += "       Critical stress ratio = Max(SigmaRi/CapC, SigmaRo/Cap.Ro) = " & Math.Round(MyWres.RES.LagFSm(i), 3) & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)

            End If
        Next

        MyMsg = "* End calculations for SPTC pile wall: determine internal arching stresses on unreinforced pile" & vbCrLf
        MyMsg += "*******************************************************************************************" & vbCrLf
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MyMsg)


    End Sub

    ''' <summary>
    ''' Fills MyW.RES.MultL and MultR for stage MyN at each node in use with a circular concrete
    ''' column capacity, after building per-node unbraced lengths from the supports attached to wall
    ''' Windex.
    ''' </summary>
    Sub CONCCOLWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), MyP() As Double, _
                          ByRef MyU As Integer, ByRef Windex As Integer, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef MyWsec As Wall)
        'Created to find the maximum inter-support distance for circular concrete column type MyW
        Dim MySupIndex() As Integer ' will be used to sort support indexes, and do not keep duplicate entries for base and top wall surface
        Dim MySPindex() As Integer
        Dim MyIcol As Integer = -1 'how many data elements exist in MySupIndex()
        Dim ifor As Integer, jFor As Integer, DoneAlready As Boolean, tinteg As Integer, i2 As Integer
        Dim MyNd As Integer = MyW.Nd 'all node indexes
        ' Per-node length arrays, sized 0..Nd to match the result nodes.
        Dim MyuX(0 To MyNd) As Double
        Dim Mylb(0 To MyNd) As Double
        Dim MyBasic As Beam_Check
        Dim ss As Double, BaseWallH As Double, Hmax As Double, Hd As Double, tCap As Double
        Dim DistToStandCL As Double

        Try
            ' Supports count if either end is attached to this wall; Find_iAtEL maps each support
            ' elevation to a node index, and the two arrays grow together so entry k of MySPindex
            ' names the support behind entry k of MySupIndex.
            For ifor = 0 To MySP.Count - 1
                If MySP(ifor).IsActive(MyN) = True Then
                    If MySP(ifor).WallIndex = Windex Or MySP(ifor).WallIndexEnd = Windex Then
                        MyIcol += 1
                        ReDim Preserve MySupIndex(0 To MyIcol)
                        ReDim Preserve MySPindex(0 To MyIcol)
                        MySupIndex(MyIcol) = Find_iAtEL(MyW, MySP(ifor).Z)
                        MySPindex(MyIcol) = ifor
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any error during the scan is treated as no supports at all.
            MyIcol = -1
        End Try
        Try
            If MyIcol < 0 Then
                'no support is attached to wall, continue with no arching or braced walls from wall top or surface elevation
                ss = System.Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
                For ifor = 0 To MyW.Nd
                    If MyW.RES.EL(ifor) >= ss Then
                        MyuX(ifor) = System.Math.Max(MyW.Nd - ss, 1)
                        Mylb(ifor) = MyWsec.Lb
                    Else
                        MyuX(ifor) = 1
                        Mylb(ifor) = 1
                    End If
                Next
                ' The jump skips the sorting and span filling and goes straight to the capacity
                ' loop.
                GoTo DoneAlready
            End If
        Catch ex As Exception
        End Try
        'sort MySupIndex from the largest (most top elevation) to smallest
        For ifor = 0 To MyIcol
            ' Exchange sort on ascending node index, swapping MySPindex in step; a lower index
            ' sits higher, since the span fill below takes EL(0) minus a lower elevation as a
            ' positive height.
            For jFor = ifor To MyIcol
                If MySupIndex(ifor) > MySupIndex(jFor) Then
                    tinteg = MySupIndex(ifor)
                    i2 = MySPindex(ifor)
                    MySupIndex(ifor) = MySupIndex(jFor)
                    MySPindex(ifor) = MySPindex(jFor)
                    MySupIndex(jFor) = tinteg
                    MySPindex(jFor) = i2
                End If
            Next
        Next

        'Renew MyIcol and MyISupindex based on wall interval index MyW.RES.iExc(MyN)
        Dim MyWallInterval As Integer = MyW.RES.iEXC(MyN)
        ' Supports below the excavation node are dropped; if the first one is already below, the
        ' list becomes empty and MyIcol is -1.
        For ifor = 0 To MyIcol
            If MySupIndex(ifor) > MyWallInterval Then
                MyIcol = ifor - 1
                ReDim Preserve MySupIndex(0 To MyIcol)
                ReDim Preserve MySPindex(0 To MyIcol)
                Exit For
            End If
        Next
        'after sort, we must have MyIcol > 0, if support is attached to the pile only ( not arch), we must at least Have 2 support nodes: one at wall top and one at base.
        'if support is attached to arch only, we should have at least one single support, MyIcol>=0 must be true here:
        MyIcol += 1
        ' The excavation node is appended as the last entry, so the list always has at least one,
        ' e.g. supports at nodes 5 and 12 with iEXC 20 give {5, 12, 20}.
        ReDim Preserve MySupIndex(0 To MyIcol)
        MySupIndex(MyIcol) = MyW.RES.iEXC(MyN)
        'fill in MyuX data, elevation of support should be corresponding MyuX(MysupIndex(ifor))
        ss = System.Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
        Try
            ' The first span runs from the wall top to the first entry, and the span is written
            ' before the advance check, so with {5, 12, 20} nodes 0-6 get EL(0)-EL(5), nodes 7-13
            ' get EL(5)-EL(12) and nodes 14-20 get EL(12)-EL(20).
            BaseWallH = MyW.RES.EL(0) - MyW.RES.EL(MySupIndex(0))
            jFor = 0
            For ifor = 0 To MyW.Nd
                If ifor <= MyW.RES.iEXC(MyN) Then
                    MyuX(ifor) = BaseWallH
                    Mylb(ifor) = MyWsec.Lb
                    If ifor > MySupIndex(jFor) And MyIcol > 0 Then
                        jFor += 1
                        BaseWallH = MyW.RES.EL(MySupIndex(jFor - 1)) - MyW.RES.EL(MySupIndex(jFor))
                    End If
                Else
                    ' Nodes below the excavation get 1 for both lengths.
                    MyuX(ifor) = 1
                    Mylb(ifor) = 1
                End If
            Next
        Catch ex As Exception
            ' If filling fails, every node down to the excavation gets one span from the wall top.
            BaseWallH = MyW.RES.EL(0) - MyW.RES.EL(MyW.RES.iEXC(MyN))
            For ifor = 0 To MyW.Nd
                If ifor <= MyW.RES.iEXC(MyN) Then
                    MyuX(ifor) = BaseWallH
                    Mylb(ifor) = MyWsec.Lb
                Else
                    MyuX(ifor) = 1
                    Mylb(ifor) = 1
                End If
            Next
        End Try

DoneAlready:
        MyBasic.Kx = 1
        MyBasic.Ky = 1
        MyBasic.CmX = 1
        MyBasic.CmY = 1
        MyBasic.Cb = 1
        ' Only nodes not flagged DoNotUseBaseWall for this stage get a capacity, and the same
        ' value is stored for the left and right faces.
        For ifor = 0 To MyW.Nd
            If MyW.RES.DoNotUseBaseWall(ifor, MyN) = False Then
                MyBasic.Lb = Mylb(ifor)
                MyBasic.Lx = MyuX(ifor)
                MyBasic.Ly = Mylb(ifor)
                ' The column routine is given the diaphragm chosen by the node's slab index and
                ' the first Ft value of the wall's reinforcing material.
                Dim LConc As Double = CIRCOL_MultCONV(MyWsec.Diaphragm(MyW.RES.SlabIndex(ifor)), 0, MyU, False, MREB(MyWsec.ConcSteelIndex).Ft(0), 0, MCONC, MREB, MyI)
                MyW.RES.MultL(ifor, MyN) = LConc
                MyW.RES.MultR(ifor, MyN) = LConc
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns per-node unbraced lengths LuX, Lb and LuY for stage MyN, using the same support scan
    ''' as the capacity routine and adding a subgrade extension to the span that reaches the
    ''' excavation.
    ''' </summary>
    Sub WallUnbraced(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef LuX() As Double, ByRef Lb() As Double, ByRef LuY() As Double, ByRef LbBasic As Double, ByRef Windex As Integer, ByRef MyWsec As Wall)
        'Created to find the maximum inter-support distance for circular concrete column type MyW

        Dim MySupIndex() As Integer ' will be used to sort support indexes, and do not keep duplicate entries for base and top wall surface
        Dim MySPindex() As Integer
        Dim MyIcol As Integer = -1 'how many data elements exist in MySupIndex()
        Dim ifor As Integer, jFor As Integer, DoneAlready As Boolean, tinteg As Integer, i2 As Integer
        Dim MyNd As Integer = MyW.Nd 'all node indexes
        ' The ByRef arrays are replaced with new arrays sized 0..Nd, so earlier caller contents
        ' are lost.
        ReDim LuX(0 To MyNd)
        ReDim Lb(0 To MyNd)
        ReDim LuY(0 To MyNd)
        Dim ss As Double, BaseWallH As Double, Hmax As Double, Hd As Double, tCap As Double
        Dim DistToStandCL As Double
        Dim BantoFound0 As Double = 0
        ' The extension is wall width times LxUnbraced_Subgrade: for secant, tangent and soldier
        ' pile walls only when unreinforced, for SPTC always, otherwise 0; e.g. W 0.9 and factor 2
        ' give 1.8.
        Select Case MyWsec.WallType
            Case WallTypeList.CipBoredPile_Secant_Cased, WallTypeList.CipBoredPile_Secant_Plain, _
            WallTypeList.CipBoredPile_Tangent, WallTypeList.SoldierPileAnLagging
                If MyWsec.UseReinforcement = False Then
                    BantoFound0 = MyWsec.W * MyWsec.LxUnbraced_Subgrade 'MOD_SCOUR: Get added length for base in subgrade due to scour/restraint with subsoil
                End If
            Case WallTypeList.SPTC
                BantoFound0 = MyWsec.W * MyWsec.LxUnbraced_Subgrade 'MOD_SCOUR: Get added length for base in subgrade due to scour/restraint with subsoil
        End Select

        Try
            For ifor = 0 To MySP.Count - 1
                If MySP(ifor).IsActive(MyN) = True Then
                    If MySP(ifor).WallIndex = Windex Or MySP(ifor).WallIndexEnd = Windex Then
                        MyIcol += 1
                        ReDim Preserve MySupIndex(0 To MyIcol)
                        ReDim Preserve MySPindex(0 To MyIcol)
                        MySupIndex(MyIcol) = Find_iAtEL(MyW, MySP(ifor).Z)
                        MySPindex(MyIcol) = ifor
                    End If
                End If
            Next
        Catch ex As Exception
            MyIcol = -1
        End Try
        Try
            If MyIcol < 0 Then
                'no support is attached to wall, continue with no arching or braced walls from wall top or surface elevation
                ss = System.Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
                For ifor = 0 To MyW.Nd
                    If MyW.RES.EL(ifor) >= ss Then
                        ' With no supports, nodes at or above ss get the height from the wall top
                        ' down to ss plus the extension, never less than 1.
                        LuX(ifor) = System.Math.Max(BantoFound0 + MyW.RES.Top - ss, 1)
                        Lb(ifor) = LbBasic
                    Else
                        LuX(ifor) = 1
                        Lb(ifor) = 1
                    End If
                Next
                GoTo DoneAlready
            End If
        Catch ex As Exception
        End Try
        'sort MySupIndex from the largest (most top elevation) to smallest
        For ifor = 0 To MyIcol
            For jFor = ifor To MyIcol
                If MySupIndex(ifor) > MySupIndex(jFor) Then
                    tinteg = MySupIndex(ifor)
                    i2 = MySPindex(ifor)
                    MySupIndex(ifor) = MySupIndex(jFor)
                    MySPindex(ifor) = MySPindex(jFor)
                    MySupIndex(jFor) = tinteg
                    MySPindex(jFor) = i2
                End If
            Next
        Next

        'Renew MyIcol and MyISupindex based on wall interval index MyW.RES.iExc(MyN)
        Dim MyWallInterval As Integer = MyW.RES.iEXC(MyN)
        For ifor = 0 To MyIcol
            If MySupIndex(ifor) > MyWallInterval Then
                MyIcol = ifor - 1
                ReDim Preserve MySupIndex(0 To MyIcol)
                ReDim Preserve MySPindex(0 To MyIcol)
                Exit For
            End If
        Next
        'after sort, we must have MyIcol > 0, if support is attached to the pile only ( not arch), we must at least Have 2 support nodes: one at wall top and one at base.
        'if support is attached to arch only, we should have at least one single support, MyIcol>=0 must be true here:
        MyIcol += 1
        ReDim Preserve MySupIndex(0 To MyIcol)
        MySupIndex(MyIcol) = MyW.RES.iEXC(MyN)
        'fill in LuX data, elevation of support should be corresponding LuX(MysupIndex(ifor))
        ss = System.Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
        Try
            BaseWallH = MyW.RES.EL(0) - MyW.RES.EL(MySupIndex(0))
            jFor = 0
            For ifor = 0 To MyW.Nd
                If ifor <= MyW.RES.iEXC(MyN) Then
                    LuX(ifor) = BaseWallH
                    Lb(ifor) = LbBasic
                    If ifor > MySupIndex(jFor) And MyIcol > 0 Then
                        jFor += 1
                        BaseWallH = MyW.RES.EL(MySupIndex(jFor - 1)) - MyW.RES.EL(MySupIndex(jFor))
                    End If
                    ' The span between the last real support and the excavation node gets the
                    ' extension, e.g. EL 10 to EL 4 with 1.8 gives 7.8; when only the excavation
                    ' entry remains (MyIcol = 0) this is skipped and the span from the top has
                    ' none.
                    If MyIcol > 0 AndAlso ifor >= MySupIndex(MyIcol - 1) Then
                        If ifor < MySupIndex(MyIcol) Then BaseWallH = MyW.RES.EL(MySupIndex(MyIcol - 1)) - MyW.RES.EL(MySupIndex(MyIcol)) + BantoFound0
                    End If
                Else
                    LuX(ifor) = 1
                    Lb(ifor) = 1
                End If
            Next
        Catch ex As Exception
            ' The fallback single span from the top to the excavation includes the extension.
            BaseWallH = BantoFound0 + MyW.RES.EL(0) - MyW.RES.EL(MyW.RES.iEXC(MyN))
            For ifor = 0 To MyW.Nd
                If ifor <= MyW.RES.iEXC(MyN) Then
                    LuX(ifor) = BaseWallH
                    Lb(ifor) = LbBasic
                Else
                    LuX(ifor) = 1
                    Lb(ifor) = 1
                End If
            Next
        End Try
DoneAlready:
        ' The weak-axis length is taken equal to the lateral bracing length at every node.
        For ifor = 0 To MyW.Nd
            LuY(ifor) = Lb(ifor)
        Next
    End Sub

End Module
