' Checks a concrete section's load cases against its interaction envelope, held in the arrays Menv
' (moments) and Nenv (axial loads), and supplies the factors used to build and scale that
' envelope. For each load, Calculate_CombinedSTRChecks asks three envelope helpers for three
' things: the axial capacity at the load's moment, the moment capacity at its axial load, and the
' envelope point along the load's own direction. It stores the governing ratio in the matching
' Concrete_Check. Other members link bars between adjacent sections and return ACI, EC2 and
' AS3600:2018 factors. AS3600_2018_AdjustForPHI rescales Menv and Nenv in place, so it must run
' before checks that expect factored capacities.
Partial Module MOD_ConcreteDetailSection
    Partial Public Class ConcreteDetailedSection

        ''' <summary>
        ''' MyL and BC are paired by index, and BC must reach at least MyL's upper bound. MyFS
        ''' divides every capacity. When ResetChecksB is True, StressCheck and StressCheckM are
        ''' overwritten. When it is False, StressCheck keeps the larger of the new and stored ratios
        ''' and StressCheckM is left as it was, so repeated calls build an envelope over several
        ''' load sets.
        ''' </summary>
        Public Sub Calculate_CombinedSTRChecks(ByRef MyL() As BeamLoad, ByRef BC() As Concrete_Check, ByRef MyFS As Double, ByRef ResetChecksB As Boolean)
            Dim i As Integer
            Dim N1 As Integer
            Dim McrtopX As Double
            Dim McrbotX As Double
            Dim PcompY As Object
            Dim PtenY As Object

            Dim Pu As Double
            Dim MY As Double
            Dim Moneway As Double
            Dim StressCheckM As Double
            Dim StressCheck As Double
            Dim StressCheckMi As Double
            Dim Factor As Double

            'capacities of the envelope for zero moment and zero axial load
            Try
                ' Zero-moment cut of the envelope; these compression and tension capacities stand
                ' for loads whose Pu is zero. TurnToABS False keeps the signs the envelope gives.
                DetermineAllowableAxialLoadFromEnvelope(PcompY, PtenY, 0.0#, False)
            Catch ex As Exception
            End Try
            Try
                ' Zero-axial cut, taken as absolute values, gives the bottom and top moment
                ' capacities used when Pu is zero.
                DetermineAllowableMomentsFromEnvelope(McrbotX, McrtopX, 0.0#, True)
            Catch ex As Exception
            End Try

            ' MyL must not be Nothing, because this call is outside the Try below.
            N1 = MyL.GetUpperBound(0)
            ' An exception on one load leaves the loop through the outer Catch, so that BC entry
            ' and all later ones are not written by this call.
            Try
                For i = 0 To N1
                    Pu = MyL(i).P
                    MY = MyL(i).Mx
                    StressCheckMi = 0.0#

                    '1) Determine allowable moments and axial loads based on envelope
                    Dim MyAllowPtmp1 As Double = McrtopX
                    ' MyAllowN starts from the bottom capacity and serves positive MY, while
                    ' MyAllowP starts from the top and serves negative MY. The MxAllow pair is
                    ' seeded the other way round, but the load-vector call replaces MxAllowP.
                    Dim MyAllowNtmp1 As Double = McrbotX
                    Dim PaxialCompXtmp1 As Double = PcompY
                    Dim PaxialTenXtmp1 As Double = PtenY
                    Dim MxAllowPtmp1 As Double = McrbotX
                    Dim MxAllowNtmp1 As Double = McrtopX
                    Dim PaxialCompYtmp1 As Double = PcompY
                    Dim PaxialTenYtmp1 As Double = PtenY

                    ' Only nonzero axial loads get load-specific cuts. A lookup that throws zeroes
                    ' its own pair of capacities, and the zero-load defaults apply otherwise.
                    If Pu <> 0.0# Then
                        Try
                            ' Moments available at this Pu, kept signed (TurnToABS False). The
                            ' first argument receives the envelope's bottom value and the second
                            ' its top value.
                            DetermineAllowableMomentsFromEnvelope(MyAllowNtmp1, MyAllowPtmp1, Pu, False)
                        Catch ex As Exception
                            MyAllowPtmp1 = 0.0#
                            MyAllowNtmp1 = 0.0#
                        End Try
                        Try
                            ' Axial capacities at the load's moment MY.
                            DetermineAllowableAxialLoadFromEnvelope(PaxialCompXtmp1, PaxialTenXtmp1, MY, False)
                        Catch ex As Exception
                            PaxialCompXtmp1 = 0.0#
                            PaxialTenXtmp1 = 0.0#
                        End Try
                        Try
                            ' Envelope point on the ray from the origin through (MY, Pu). Because
                            ' GetNegativeValuesAlso is False, the N outputs keep their defaults.
                            ' The helper zeroes PaxialCompY and MxAllowP itself when no crossing
                            ' is found.
                            DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(PaxialCompYtmp1, MxAllowPtmp1, PaxialTenYtmp1, MxAllowNtmp1, MY, Pu, False)
                        Catch ex As Exception

                        End Try
                    End If

                    ' BCaxial and BCaxialT are the compression and tension capacities at MY. BCmx
                    ' and BCmxT are the capacities for positive and negative MY. BCaxialTot and
                    ' BCmxTot are the envelope point on the load ray.
                    Dim BCaxial As Double = PaxialCompXtmp1
                    Dim BCaxialT As Double = PaxialTenXtmp1
                    Dim BCmx As Double = MyAllowNtmp1
                    Dim BCmxT As Double = MyAllowPtmp1
                    Dim BCaxialTot As Double = PaxialCompYtmp1
                    Dim BCmxTot As Double = MxAllowPtmp1

                    ' With Pu zero the load ray lies on the moment axis, so the radial capacity is
                    ' just the moment capacity on MY's side. For example, MY = 50 with MyAllowN =
                    ' 200 gives BCmxTot = 200 and a combined ratio of 50/200 = 0.25.
                    If Pu = 0.0# Then
                        BCaxialTot = 0.0#
                        If MY >= 0 Then
                            BCmxTot = Math.Abs(MyAllowNtmp1)
                        Else
                            BCmxTot = Math.Abs(MyAllowPtmp1)
                        End If
                    End If

                    ' Dividing by MyFS turns capacities into allowable values. For example, MyFS =
                    ' 1.5 turns a capacity of 300 into 200. Loads are not scaled.
                    If MyFS = 1.0# Then
                    Else
                        Factor = 1 / MyFS
                        BCaxial *= Factor
                        BCaxialT *= Factor
                        BCmx *= Factor
                        BCmxT *= Factor
                        BCaxialTot *= Factor
                        BCmxTot *= Factor
                    End If

                    '2) calculate the check for the axial load
                    Try
                        ' Compression (Pu >= 0) is checked against BCaxial and tension against
                        ' BCaxialT. Double division by a zero capacity yields Infinity or NaN
                        ' rather than throwing. When the envelope gives tension capacity as
                        ' negative, a negative Pu over it gives a positive ratio.
                        If Pu >= 0 Then
                            Moneway = Pu / BCaxial
                            BC(i).Pcap = BCaxial
                        Else
                            Moneway = Pu / BCaxialT
                            BC(i).Pcap = BCaxialT
                        End If
                    Catch ex As Exception
                        Moneway = 100.0#
                    End Try
                    ' StressCheckMi starts at 0 for each load, so a negative axial ratio cannot
                    ' lower the result.
                    StressCheckMi = Math.Max(StressCheckMi, Moneway)

                    '3) calculate the check for the moment
                    Try
                        ' Positive MY is divided by the bottom capacity BCmx. Negative MY takes
                        ' the absolute value of MY over the top capacity BCmxT.
                        If MY <> 0.0# Then
                            If MY > 0.0# Then
                                StressCheckM = MY / BCmx
                            Else
                                StressCheckM = Math.Abs(MY / BCmxT)
                            End If
                        Else
                            StressCheckM = 0.0#
                        End If
                    Catch ex As Exception
                        StressCheckM = 100.0#
                    End Try

                    ' An infinite axial ratio is replaced by the moment ratio only when that ratio
                    ' is at least 1. For example, Infinity with StressCheckM = 1.3 becomes 1.3,
                    ' but with StressCheckM = 0.4 it stays Infinity.
                    If Double.IsInfinity(StressCheckMi) Then
                        If StressCheckM >= 1.0# Then
                            StressCheckMi = StressCheckM
                        End If
                    Else
                        StressCheckMi = Math.Max(StressCheckMi, StressCheckM)
                    End If

                    '4) calculate the check for the combined load vector
                    Try
                        ' Radial ratio: the load point's distance from the origin over the
                        ' distance of the envelope point on the same ray. For example, Pu = 300
                        ' and MY = 400 give 500; an envelope point of (600, 800) gives 1000, so
                        ' the ratio is 0.5.
                        StressCheck = Math.Sqrt(Pu ^ 2 + MY ^ 2) / Math.Sqrt(BCaxialTot ^ 2 + BCmxTot ^ 2)
                    Catch ex As Exception
                        StressCheck = 100.0#
                    End Try
                    StressCheckMi = Math.Max(StressCheckMi, StressCheck)

                    ' Stored capacities are the values after the MyFS scaling.
                    BC(i).McapXbot = BCmx
                    BC(i).McapXtop = BCmxT

                    If ResetChecksB = True Then
                        BC(i).StressCheck = StressCheckMi
                        BC(i).StressCheckM = StressCheckM
                    Else
                        BC(i).StressCheck = Math.Max(StressCheckMi, BC(i).StressCheck)
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Gets from Mod_Math.Inter_ClosedPath_Y the two envelope moments at axial load Paxial,
        ''' with MyTop going to MallowTop and MyBot to MallowBot. When the call finds no area or
        ''' throws, both outputs are zero. Absolute values are applied only when a crossing exists.
        ''' </summary>
        Public Sub DetermineAllowableMomentsFromEnvelope(ByRef MallowBot As Double, ByRef MallowTop As Double, ByRef Paxial As Double, ByRef TurnToABS As Boolean)
            'returns the allowable moments based on the axial load and the envelope; (M-vector)
            Dim MyTop As Double
            Dim MyBot As Double
            Dim AREAexists As Boolean
            Try
                AREAexists = Mod_Math.Inter_ClosedPath_Y(Menv, Nenv, MyTop, MyBot, Paxial)

                If AREAexists = True Then
                    MallowBot = MyBot
                    MallowTop = MyTop
                Else
                    MallowBot = 0.0#
                    MallowTop = 0.0#
                End If
            Catch ex As Exception
                MallowBot = 0.0#
                MallowTop = 0.0#
            End Try
            ' If the call threw before AREAexists was assigned, it is still False, so the zeros
            ' from the Catch are kept.
            If TurnToABS = True And AREAexists = True Then
                MallowBot = Math.Abs(MallowBot)
                MallowTop = Math.Abs(MallowTop)
            End If
        End Sub

        ''' <summary>
        ''' Counterpart at a fixed moment M. Inter_ClosedPath_X returns the compression and tension
        ''' axial values where the envelope is crossed at M. Both are zero when there is no crossing
        ''' or the call throws.
        ''' </summary>
        Public Sub DetermineAllowableAxialLoadFromEnvelope(ByRef PallowComp As Double, ByRef PallowTen As Double, ByRef M As Double, ByRef TurnToABS As Boolean)
            'returns the allowable axial loads based on the moment and the envelope
            Dim Pyc As Double
            Dim Pyt As Double
            Dim AREAexists As Boolean
            Try
                AREAexists = Mod_Math.Inter_ClosedPath_X(Menv, Nenv, Pyc, Pyt, M)

                If AREAexists = True Then
                    PallowTen = Pyt
                    PallowComp = Pyc
                Else
                    PallowComp = 0.0#
                    PallowTen = 0.0#
                End If
            Catch ex As Exception
                PallowComp = 0.0#
                PallowTen = 0.0#
            End Try
            If TurnToABS = True And AREAexists = True Then
                PallowComp = Math.Abs(PallowComp)
                PallowTen = Math.Abs(PallowTen)
            End If
        End Sub

        ''' <summary>
        ''' Casts a ray from the origin at the angle of the point (M, P). Its crossing with the
        ''' envelope gives the positive capacity (MallowP, PallowP). When GetNegativeValuesAlso is
        ''' True and the first search succeeded, the ray is turned by pi to find the
        ''' opposite-direction capacity (MallowN, PallowN).
        ''' </summary>
        Public Sub DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ByRef PallowP As Double, ByRef MallowP As Double, ByRef PallowN As Double, ByRef MallowN As Double, ByRef M As Double, ByRef P As Double, ByRef GetNegativeValuesAlso As Boolean)
            'Returns the allowable moments accociated with the passed axial load, as positive and negative values
            'Receives the Envelope (Menv,Nenv) defining the section capacity, the Moment vector (M) that the load is induced, 
            'and the Axial load comp/ten/(P>0 for compression, P<0 for tension) , returns max positive capacity moment in the M direction induced by the axial load
            'if GetNegativeValuesAlso = true then returns ,as well, the negative counterpart of the capacity postive moment.
            Dim AREAexists As Boolean
            Dim M_angle As Double
            Dim PallowTmp As Double
            Dim MallowTmp As Double
            Dim M1() As Double
            Dim M2() As Double
            Dim j1 As Integer
            Dim NM As Integer

            Try
                NM = Menv.GetUpperBound(0)
                ' Works on copies so that forcing the last axial value to equal the first leaves
                ' Nenv unchanged. Nenv must reach at least Menv's upper bound.
                ReDim M1(NM)
                ReDim M2(NM)
                For j1 = 0 To NM
                    M1(j1) = Menv(j1)
                    M2(j1) = Nenv(j1)
                Next
                M2(NM) = M2(0)

                ' Angle of the load point about the origin, with M on the horizontal axis and P on
                ' the vertical.
                M_angle = Mod_Math.FindAnglefromX(M, P, 0.0#, 0.0#)

                AREAexists = Mod_Math.Path_Vector_Intesect(M1, M2, MallowTmp, PallowTmp, M_angle, 0.0#, 0.0#)
                If AREAexists = True Then
                    MallowP = MallowTmp
                    PallowP = PallowTmp
                Else
                    PallowP = 0.0#
                    MallowP = 0.0#
                End If
            Catch ex As Exception
                PallowP = 0.0#
                MallowP = 0.0#
            End Try
            If GetNegativeValuesAlso = True And AREAexists = True Then
                ' Adding pi reverses the ray; for example, a load ray at 30 degrees becomes 210
                ' degrees.
                M_angle += Math.PI
                Try
                    AREAexists = Mod_Math.Path_Vector_Intesect(M1, M2, MallowTmp, PallowTmp, M_angle, 0.0#, 0.0#)
                    If AREAexists = True Then
                        MallowN = MallowTmp
                        PallowN = PallowTmp
                    Else
                        PallowN = 0.0#
                        MallowN = 0.0#
                    End If
                Catch ex As Exception
                    PallowN = 0.0#
                    MallowN = 0.0#
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Allocates one Concrete_Check per load and runs the checks with ResetChecksB True, so
        ''' every entry written holds values from this call alone. The array is returned typed as
        ''' Object.
        ''' </summary>
        Public Function GetChecks(ByRef Myl() As BeamLoad, ByVal Fstr1 As Double) As Object
            Dim BC(Myl.GetUpperBound(0)) As Concrete_Check
            Calculate_CombinedSTRChecks(Myl, BC, Fstr1, True)
            Return BC
        End Function

        Public Sub GenerateStressDistributionToCorrelationValuePicker(ByRef C As correlationControl.CorrelationValuePicker)
            Dim Nsteps As Integer = MyPoly.slicedPolygons.Count - 1 - 1
            Dim X() As Double
            Dim Y() As Double
            ReDim Preserve X(Nsteps)
            ReDim Preserve Y(Nsteps)
        End Sub

        ''' <summary>
        ''' Bars match when X and Y agree after rounding to three decimals and the diameters are
        ''' equal. If several bars of D match, the last one found sets Bindex. Unmatched bars keep B
        ''' False and Bindex -1. On Error Resume Next carries on past any failing statement.
        ''' </summary>
        Public Sub ReturnBarsAreConnectedToNextSection(ByRef D As ConcreteDetailedSection, ByRef B() As Boolean, ByRef Bindex() As Integer)
            'Gets a new Section D and returns the bars that are shared between current section (considered the left Section) and Section D (considered the "right" section)
            On Error Resume Next
            ' Clearing the arrays first means ReDim Preserve creates fresh arrays sized to
            ' Me.MyRB, with every B entry False.
            B = Nothing
            Bindex = Nothing
            Dim n1 As Integer = Me.MyRB.GetUpperBound(0)
            ReDim Preserve B(n1)
            ReDim Preserve Bindex(n1)
            'set all connections as false 
            For i = 0 To Me.MyRB.GetUpperBound(0)
                Bindex(i) = -1
                For j = 0 To D.MyRB.GetUpperBound(0)
                    'Check if the 2 bars have the same x, y and diameter
                    'Otherwise, it perceived as not the same bar. 
                    If Math.Round(Me.MyRB(i).X, 3) = Math.Round(D.MyRB(j).X, 3) And Math.Round(Me.MyRB(i).Y, 3) = Math.Round(D.MyRB(j).Y, 3) Then
                        If Me.MyRB(i).RB.D = D.MyRB(j).RB.D Then
                            B(i) = True
                            Bindex(i) = j
                        End If
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Only bars flagged in B get a new link; the others keep whatever link they already had. B
        ''' and Bindex must cover Me.MyRB's index range, as ReturnBarsAreConnectedToNextSection
        ''' builds them.
        ''' </summary>
        Public Sub SetConnectioBars(ByRef B() As Boolean, ByRef Bindex() As Integer, ByRef LeftSide As Boolean)
            'Gets an array (B) that includes True/False for each bar (if it is connected to a single beam narrowing) of the current section and an array the returns the bar index it connects to
            'if the variable LeftSide is set as true then the Bar is connected to a bar that it is located by the left of the discontinuity. (otherwise to the right)
            Dim i As Integer
            If LeftSide = True Then
                For i = 0 To Me.MyRB.GetUpperBound(0)
                    If B(i) = True Then
                        MyRB(i).ConnectLeftBar = Bindex(i)
                    End If
                Next
            Else
                For i = 0 To Me.MyRB.GetUpperBound(0)
                    If B(i) = True Then
                        MyRB(i).ConnectRightBar = Bindex(i)
                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' Sets both links to -1, the same no-link value ReturnBarsAreConnectedToNextSection uses,
        ''' and clears IsExaminedForLong. A section without bars is left as it is.
        ''' </summary>
        Public Sub ResetRebarConnections()
            Dim i As Integer
            If Not Me.MyRB Is Nothing Then
                For i = 0 To Me.MyRB.GetUpperBound(0)
                    MyRB(i).ConnectLeftBar = -1
                    MyRB(i).ConnectRightBar = -1
                    MyRB(i).IsExaminedForLong = False
                Next
            End If

        End Sub

        ''' <summary>
        ''' Scans polygon 1 from vertex index 1, so vertex 0 is not examined. For example, with PL.y
        ''' = 10 and vertices at y = 12 and 18 it returns 8. It returns 0 when no vertex lies above
        ''' PL.
        ''' </summary>
        Public Function ReturnDistanceTopToPL() As Double
            'returns the biggest distance of the polygon vertices above PL
            Dim MaxDif As Double = 0.0#
            For i = 1 To Me.MyPoly.polygons(1).vertex.Count - 1
                If Me.MyPoly.polygons(1).vertex(i).y > Me.PL.y Then
                    MaxDif = Math.Max(MaxDif, Me.MyPoly.polygons(1).vertex(i).y - Me.PL.y)
                End If
            Next
            Return MaxDif
        End Function

        ''' <summary>
        ''' Type 0 rises linearly from 0.75 at et &lt;= ecres to 1 at et &gt;= etmax. For example,
        ''' ecres = 0.002, etmax = 0.005 and et = 0.0035 give 0.75 + 0.25*0.0015/0.003 = 0.875.
        ''' Types 1 and 2 give 0.75, and any other type returns 0.
        ''' </summary>
        Public Function LRFD_ReturnPHIprestress(ByVal type, ByVal et, ByVal ecres, Optional ByVal etmax = 0.005) As Double
            If type = 0 Then
                If et <= ecres Then
                    LRFD_ReturnPHIprestress = 0.75
                ElseIf et > etmax Then
                    LRFD_ReturnPHIprestress = 1

                Else

                    LRFD_ReturnPHIprestress = 0.75 + 0.25 * (et - ecres) / (etmax - ecres)
                End If
            ElseIf type = 1 Then
                LRFD_ReturnPHIprestress = 0.75
            ElseIf type = 2 Then
                LRFD_ReturnPHIprestress = 0.75
            End If
        End Function

        ''' <summary>
        ''' Phi runs linearly from Fa (FaSpriral when IsSpiral) at eT &lt;= eY up to C.Ft at the
        ''' tension limit. That limit is eY + 0.003 when C.Index &gt;= 25 and 0.005 otherwise. For
        ''' example, with Index &gt;= 25, eY = 0.002, Fa = 0.65, Ft = 0.9 and eT = 0.0035, C2 is
        ''' 0.005 and phi = 0.9 - 0.25*0.5 = 0.775.
        ''' </summary>
        Public Function ACI_ReturnPHI(ByRef eT As Double, ByRef eY As Double, ByRef C As ConcreteCode, ByRef IsSpiral As Boolean) As Double
            Dim Fa As Double
            Dim C2 As Double
            Fa = C.Fa
            If IsSpiral = True Then Fa = C.FaSpriral
            If C.Index >= 25 Then
                C2 = eY + 0.003

                If eT <= eY Then
                    ACI_ReturnPHI = Fa
                ElseIf eY < eT And eT <= C2 Then
                    ACI_ReturnPHI = C.Ft - (C.Ft - Fa) * (C2 - eT) / (C2 - eY)
                    ACI_ReturnPHI = Math.Min(ACI_ReturnPHI, C.Ft)
                Else
                    ACI_ReturnPHI = C.Ft
                End If

            Else
                If eT <= eY Then
                    ACI_ReturnPHI = Fa
                ElseIf eY < eT And eT <= 0.005 Then
                    ACI_ReturnPHI = C.Ft - (C.Ft - Fa) * (0.005 - eT) / (0.005 - eY)
                    ACI_ReturnPHI = Math.Min(ACI_ReturnPHI, C.Ft)
                Else
                    ACI_ReturnPHI = C.Ft
                End If

            End If
        End Function

        ''' <summary>
        ''' UnitSystem 1 multiplies fc by 1000. Other systems also scale by the UnitConvert fc ratio
        ''' against entry 0. Beta1 then drops 0.05 per 1000 above 4000 and is clamped to 0.65..0.85.
        ''' For example, fc = 6 in UnitSystem 1 gives 6000 and 0.75.
        ''' </summary>
        Public Function ACI_ReturnB1(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Dim MyValue As Double = fc
            If MyI.UnitSystem = 1 Then
                MyValue *= 1000
            Else
                MyValue = MyValue * 1000 * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            End If

            ACI_ReturnB1 = 0.85 - 0.05 * (MyValue - 4000) / 1000
            ACI_ReturnB1 = Math.Min(0.85, ACI_ReturnB1)
            ACI_ReturnB1 = Math.Max(0.65, ACI_ReturnB1)
        End Function

        ''' <summary>
        ''' Sums bar area Ast, prestressing area Ast2 with effective force Ps2, and steel-shape
        ''' force Ps. External shapes add Fy·A and internal ones add (Fy - fc)·A. The result is
        ''' phi·0.8·((0.85·fc·(Area - Ast - Ast2) + Fy·Ast + Ps)·ConvFY - Ps2). CS.SteelBMS must
        ''' have an entry for each PolyBeams item.
        ''' </summary>
        Public Function ACI_ReturnMaxCompression(ByRef fc As Double, ByRef Fy As Double, ByRef isSpiral As Double, ByRef CS As ConcreteSection) As Double

            Dim Area As Double = Me.MyPoly.polygons(1).calcArea
            Dim Ast As Double
            Dim Ast2 As Double
            Dim Ps As Double
            Dim Ps2 As Double
            Dim PhiFactor As Double
            If Not Me.MyRB Is Nothing Then
                For i = 0 To Me.MyRB.GetUpperBound(0)
                    Ast += MyRB(i).RB.Ast
                Next
            End If
            If Not Me.MyRBprestress Is Nothing Then
                For i = 0 To Me.MyRBprestress.GetUpperBound(0)
                    Ast2 += MyRBprestress(i).RB.Ast
                    Ps2 += MyRBprestress(i).Pe_f
                Next
            End If
            If Me.PolyBeams.Count > 0 Then
                For i = 0 To Me.PolyBeams.Count - 1
                    If CS.SteelBMS(i).IsInternal = False Then
                        Ps += CS.SteelBMS(i).BM.Fy * CS.SteelBMS(i).BM.A
                    Else
                        Ps += (CS.SteelBMS(i).BM.Fy - fc) * CS.SteelBMS(i).BM.A

                    End If
                Next
            End If
            PhiFactor = 0.65
            ' isSpiral is a Double, and VB's True converts to -1. Any prestress area then
            ' overrides phi to 0.85, whatever the spiral setting.
            If isSpiral = -1 Then PhiFactor = 0.75
            If Ast2 > 0.0# Then PhiFactor = 0.85
            ACI_ReturnMaxCompression = PhiFactor * 0.8 * ((0.85 * fc * (Area - Ast - Ast2) + Fy * Ast + Ps) * GeneralInfo.ConvFY - Ps2)

        End Function

        ''' <summary>
        ''' Unless UnitSystem is 2, fck is converted by the UnitConvert fc ratio against entry 1.
        ''' Lambda is 0.8 up to 50, then 0.8 - (fck - 50)/400 up to 90; for example, 70 gives 0.75.
        ''' Above 90 nothing is assigned, so the function returns 0.
        ''' </summary>
        Public Function EC2_ReturnBlockLamda(ByRef fck As Double, ByRef MyI As ProjectInformation) As Double
            'fck MUST be in N/MM2 or MPa

            Dim MyValue As Double = fck

            If MyI.UnitSystem <> 2 Then MyValue = MyValue * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            If MyValue <= 50 Then
                EC2_ReturnBlockLamda = 0.8
            ElseIf MyValue > 50 And MyValue <= 90 Then
                EC2_ReturnBlockLamda = 0.8 - (MyValue - 50) / 400
            End If

        End Function

        ''' <summary>
        ''' Same conversion as the lambda helper. Eta is 1 up to 50, then 1 - (fck - 50)/200 up to
        ''' 90; for example, 70 gives 0.9. Above 90 it returns 0.
        ''' </summary>
        Public Function EC2_ReturnBlock_n(ByRef fck As Double, ByRef MyI As ProjectInformation) As Double
            'fck MUST be in N/MM2 or MPa

            Dim MyValue As Double = fck

            If MyI.UnitSystem <> 2 Then MyValue = MyValue * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            If MyValue <= 50 Then
                EC2_ReturnBlock_n = 1
            ElseIf MyValue > 50 And MyValue <= 90 Then
                EC2_ReturnBlock_n = 1 - (MyValue - 50) / 200
            End If


        End Function

        ''' <summary>
        ''' Scales each envelope point in place by a phi built from its Kuo and axial load. Kuo is
        ''' the plan distance from the extreme node (SNmax when Menv &lt;= 0, SNmin otherwise) to
        ''' the point's sNA node, divided by that node's distance to the far-side bar node. Points
        ''' without a neutral axis use Kuo = 1. Nenv is then capped at Nuo, and calling this twice
        ''' applies phi twice.
        ''' </summary>
        Public Sub AS3600_2018_AdjustForPHI(ByRef SL As sNodeCl, ByRef SNmax As sNodeCl, ByRef SNmin As sNodeCl, ByRef RBmax As sNodeCl, ByRef RBmin As sNodeCl, ByRef RBfoundMax As Boolean, ByRef RBfoundMin As Boolean, ByRef CM As StructuralMaterial, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef CSEC As ConcreteSection, ByRef MyI As ProjectInformation)
            If Me.Nenv Is Nothing Then Exit Sub

            Dim PtenMaxValue As Double = Me.PTensionMax(CM, RM, CD, CSEC, MyI)
            Dim PcompMaxValue As Double = Me.PaxialMax(CM, RM, CD, CSEC, MyI)

            Call AS3600_2018_Kuo(SL, SNmax, SNmin, RBmax, RBmin, RBfoundMax, RBfoundMin)
            Dim Kuo As Double
            Dim KuoMaxS As Double
            Dim KuoMinS As Double
            ' If either distance is zero, the matching Kuo becomes infinite and AS3600_2018_PHI
            ' clamps the base phi to 0.65.
            Dim KuoMaxR As Double = Mod_Math.Node_DistancePlan(SNmax, RBmin)
            Dim KuoMinR As Double = Mod_Math.Node_DistancePlan(SNmin, RBmax)
            Dim DistS As Double = Mod_Math.Node_DistancePlan(SNmax, SNmin)
            KuoMaxS = Mod_Math.Node_DistancePlan(SNmax, RBmin) / DistS
            KuoMinS = Mod_Math.Node_DistancePlan(SNmin, RBmax) / DistS

            Dim PhiFactor As Double
            Dim Nuo As Double

            ' Nuo is computed with the project's concrete and rebar materials at this section's
            ' indices, with isSpiral 0.
            Nuo = AS3600_2018_ReturnNuo(MOD_3D_Project.Concrete(ConcMatIndex).Fc, MOD_3D_Project.RebarSteel(RebarMatIndex).Fb, 0.0#, CSEC, MyI)

            For i = 0 To Me.Nenv.GetUpperBound(0)
                If Me.NAexists(i) = True Then
                    If Me.Menv(i) <= 0.0# Then
                        Kuo = Node_DistancePlan(SNmax, sNA(i)) / KuoMaxR
                    Else
                        Kuo = Node_DistancePlan(SNmin, sNA(i)) / KuoMinR
                    End If
                Else
                    Kuo = 1.0#
                End If

                ' PHI(i) records the factor applied to point i. Menv is scaled by it but not
                ' capped.
                PhiFactor = AS3600_2018_PHI(Kuo, Me.Nenv(i), PtenMaxValue, PcompMaxValue)

                Me.PHI(i) = PhiFactor


                Me.Nenv(i) *= PhiFactor
                ' The cap applies after phi; for example, Nenv = 5000 with phi 0.65 gives 3250,
                ' which Nuo = 3000 then limits to 3000.
                Me.Nenv(i) = Math.Min(Me.Nenv(i), Nuo)
                Me.Menv(i) *= PhiFactor
            Next

        End Sub


        ''' <summary>
        ''' For each found bar, divides its plan distance from SL by the matching extreme node's
        ''' distance, then takes the larger ratio. For example, distances of 400 and 500 give 0.8.
        ''' If neither bar is found, or both ratios are 0, it returns 1.
        ''' </summary>
        Public Function AS3600_2018_Kuo(ByRef SL As sNodeCl, ByRef SNmax As sNodeCl, ByRef SNmin As sNodeCl, ByRef RBmax As sNodeCl, ByRef RBmin As sNodeCl, ByRef RBfoundMax As Boolean, ByRef RBfoundMin As Boolean) As Double
            Dim KuoMaxR As Double
            Dim KuoMinR As Double
            If RBfoundMax = True Then
                KuoMaxR = Mod_Math.Node_DistancePlan(RBmax, SL) / Mod_Math.Node_DistancePlan(SNmax, SL)
            End If
            If RBfoundMin = True Then
                KuoMinR = Mod_Math.Node_DistancePlan(RBmin, SL) / Mod_Math.Node_DistancePlan(SNmin, SL)
            End If
            If KuoMaxR = 0.0# And KuoMinR = 0.0# Then
                AS3600_2018_Kuo = 1.0#
            Else
                AS3600_2018_Kuo = Math.Max(KuoMaxR, KuoMinR)
            End If

        End Function

        ''' <summary>
        ''' Base phi = 1.24 - 13·Kuo/12, clamped to 0.65..0.85; for example, Kuo = 0.5 gives about
        ''' 0.698. Tension (N &lt; 0) raises phi toward 0.85 in proportion to |N/Nut|. Compression
        ''' lowers it toward 0.65 as |N/Nucomp| grows; for example, base 0.85 with N = Nucomp/2
        ''' gives 0.75.
        ''' </summary>
        Public Function AS3600_2018_PHI(ByRef Kuo As Double, ByRef N As Double, ByRef Nut As Double, ByRef Nucomp As Double) As Double
            Dim PhiValue As Double = 1.24 - 13 * Kuo / 12
            PhiValue = Math.Min(Math.Max(PhiValue, 0.65), 0.85)
            If N = 0.0# Then
                AS3600_2018_PHI = PhiValue
            Else
                Dim Phi2 As Double = PhiValue
                If N < 0 Then
                    Phi2 = PhiValue + (0.85 - PhiValue) * Math.Abs(N / Nut)
                Else
                    Phi2 = 0.65 + (PhiValue - 0.65) * (1 - Math.Abs(N / Nucomp))
                End If
                AS3600_2018_PHI = Phi2
            End If


        End Function

        ''' <summary>
        ''' Converts fc like the EC2 helpers, then computes 0.85 - 0.0015·fc with a floor of 0.67;
        ''' for example, fc = 50 gives 0.775. The 0.95 factor for shape types 4, 7 and 8 comes after
        ''' the floor, so it can take the result below 0.67.
        ''' </summary>
        Public Function AS3600_2018_Alpha2(ByRef fc As Double, ByRef MyI As ProjectInformation, ByRef SHAPETYPE As Integer) As Double
            'As per AS3600:2018,5.4.4.2 Equivalent rectangular stress block
            'alpha2 = 0.85-0.0015f′c ≥ 0.67
            Dim MyValue As Double = fc

            If MyI.UnitSystem <> 2 Then MyValue *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            AS3600_2018_Alpha2 = 0.85 - 0.0015 * MyValue
            AS3600_2018_Alpha2 = Math.Max(AS3600_2018_Alpha2, 0.67)
            'for circular section shapes alpha2 is multiplied by 0.95
            Select Case SHAPETYPE
                Case 4, 7, 8
                    AS3600_2018_Alpha2 *= 0.95
            End Select

            Return AS3600_2018_Alpha2
        End Function

        ''' <summary>
        ''' Same conversion as above, then 0.97 - 0.0025·fc with a floor of 0.67; for example, fc =
        ''' 40 gives 0.87.
        ''' </summary>
        Public Function AS3600_2018_gamma(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double

            'As per AS3600:2018,5.4.4.2 Equivalent rectangular stress block
            Dim MyValue As Double = fc
            If MyI.UnitSystem <> 2 Then MyValue *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc


            AS3600_2018_gamma = Math.Max(0.97 - 0.0025 * MyValue, 0.67)
        End Function

        ''' <summary>
        ''' Uses the same steel and prestress sums as ACI_ReturnMaxCompression, but without the 0.8
        ''' factor. The concrete factor comes from RCsolver's alpha1, and the gross area comes from
        ''' CS when CS.Type is 4. Phi ends as 0.65 on every path, so isSpiral and prestress do not
        ''' change it.
        ''' </summary>
        Public Function AS3600_2018_ReturnNuo(ByRef fc As Double, ByRef Fy As Double, ByRef isSpiral As Double, ByRef CS As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim Area As Double = Me.MyPoly.polygons(1).calcArea
            Dim Ast As Double
            Dim Ast2 As Double
            Dim Ps As Double
            Dim Ps2 As Double
            Dim alpha2 As Double
            Dim PhiFactor As Double
            If CS.Type = 4 Then
                Area = CS.ReturnGrossConcreteArea(0.0#)
            End If
            If Not Me.MyRB Is Nothing Then
                For i = 0 To Me.MyRB.GetUpperBound(0)
                    Ast += MyRB(i).RB.Ast
                Next
            End If
            If Not Me.MyRBprestress Is Nothing Then
                For i = 0 To Me.MyRBprestress.GetUpperBound(0)
                    Ast2 += MyRBprestress(i).RB.Ast
                    Ps2 += MyRBprestress(i).Pe_f
                Next
            End If
            If Me.PolyBeams.Count > 0 Then
                For i = 0 To Me.PolyBeams.Count - 1
                    If CS.SteelBMS(i).IsInternal = False Then
                        Ps += CS.SteelBMS(i).BM.Fy * CS.SteelBMS(i).BM.A
                    Else
                        Ps += (CS.SteelBMS(i).BM.Fy - fc) * CS.SteelBMS(i).BM.A

                    End If
                Next
            End If
            'As per AS3600:2018,5.4.4.2 Equivalent rectangular stress block
            alpha2 = RCsolver.AS3600_2018_ReturnAlpha1(fc, MyI)
            PhiFactor = 0.65
            If isSpiral = -1 Then PhiFactor = 0.65
            If Ast2 > 0.0# Then PhiFactor = 0.65
            AS3600_2018_ReturnNuo = PhiFactor * ((alpha2 * fc * (Area - Ast - Ast2) + Fy * Ast + Ps) * GeneralInfo.ConvFY - Ps2)
        End Function

    End Class


End Module
