' Computes seismic earth-pressure data for excavation stages and prints a summary table of it.
' Draw_SeismicP turns each stage's seismic settings into a string grid that DrawTableP draws.
' Three functions derive seismic factors from an allowable wall displacement, converting lengths
' between unit sets through UnitConvert. The CALC_EQ_Wood overloads choose a Wood routine from the
' stage's EQ_kFlag. The impervious and pervious routines turn a vertical-stress difference into a
' uniform pressure, write it with a sign set by the wall side into MyW.EQI and MyW.EQJ for stage
' MyN, and copy summary values back onto the stage.
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Module MOD_Seismic
    Partial Public Class SeismicWallResultCalculator


        Public Shared Sub Draw_SeismicP(ByRef target As System.Drawing.Printing.PrintPageEventArgs, ByRef MyFontSize As Integer, ByVal MyWidth As Integer, ByVal MyHeight As Integer, _
                                        ByRef ST As List(Of Stage), ByVal MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As ProjectInformation)
            'draws seismic pressures data on printPageEventArgs target

            Dim I, J As Integer
            Dim MyS(,) As String
            Dim MyCaption As String
            Dim MyMethod As String

            Dim vv As Integer
            vv = ST.Count - 1
            ' Gives 7 columns and ST.Count + 2 rows; for example, 3 stages give vv = 2 and rows 0
            ' to 4.
            ReDim MyS(6, vv + 2)
            MyCaption = "Seismic Assuptions for Stages "

            MyS(0, 0) = "Stage"
            MyS(1, 0) = "Seismic g"
            MyS(2, 0) = "Method"
            MyS(3, 0) = "aX"
            MyS(4, 0) = "aY"
            MyS(5, 0) = "beta"
            MyS(6, 0) = "Building Code Used"

            J = 1

            MyS(0, J) = "Number"
            MyS(1, J) = "Used"
            MyS(2, J) = "Used"
            MyS(3, J) = "(g)"
            MyS(4, J) = "(g)"
            MyS(5, J) = "(-)"
            MyS(6, J) = "(Name)"

            For I = 0 To vv
                J = I + 2

                ' Stage numbers are printed as zero-based list indexes.
                MyS(0, J) = CStr(I)
                If ST(I).EQ_Use Then
                    MyS(1, J) = "YES"
                Else
                    MyS(1, J) = "NO"
                End If


                Select Case ST(I).EQ_Method
                    Case 0 : MyMethod = "Semi-rigid wall with B"
                    Case 1 : MyMethod = "Richards-Shi 1994"
                    Case 2 : MyMethod = "Building Code"
                    Case 3 : MyMethod = "User Specified"
                End Select

                MyS(2, J) = MyMethod
                ' The rounded Doubles are stored in the String grid through implicit conversion to
                ' text.
                MyS(3, J) = Math.Round(ST(I).EQ_ax, 4)
                MyS(4, J) = Math.Round(ST(I).EQ_ay, 4)
                MyS(5, J) = Math.Round(ST(I).EQ_B, 4)


                ' A code name is printed only for method 2 (Building Code); every other method
                ' shows N/A in the last column.
                If ST(I).EQ_Method = 2 Then
                    Select Case ST(I).EQ_CodeIndex
                        Case 0 : MyMethod = "California"
                        Case 1 : MyMethod = "Massachussetts"
                        Case 2 : MyMethod = "New York City"
                        Case 3 : MyMethod = "IBC 2004"
                        Case 4 : MyMethod = "AASHTO 2004"
                    End Select
                Else
                    MyMethod = "N/A"
                End If
                MyS(6, J) = MyMethod
            Next I

            ' Passes the grid's last row index, MyS.GetUpperBound(1), to DrawTableP, then adds the
            ' value it returns to the ByRef MyYo.
            MyYo = MyYo + DrawTableP(target, True, 0, MyS.GetUpperBound(1), 1, MyXo, MyYo, MyS, True, MyCaption, MyFontSize)

        End Sub
        ''' <summary>
        ''' Computes R = Dallow·k·10 / (MyIMP·S·St·aBase·100) − 1, where k rescales Dallow from unit
        ''' set MyU − 1 to unit set 1, then clamps R to the range 1 to 2. For example, a converted
        ''' Dallow of 6.25 with MyIMP·S·St·aBase = 0.25 gives 62.5 / 25 − 1 = 1.5.
        ''' </summary>
        Public Shared Function R_SeismicFromDallow(ByRef Dallow As Double, ByRef S As Double, ByRef aBase As Double, ByRef MyU As Integer, ByRef St As Double, ByRef MyIMP As Double)
            Dim tempR As Double = 1.0
            Try
                ' A zero denominator in Double arithmetic gives +Infinity for a positive Dallow
                ' rather than an exception, and the clamp below then returns 2. The Catch covers
                ' failures such as a bad UnitConvert index.
                tempR = (Dallow * (UnitConvert(MyU - 1).Dx / UnitConvert(1).Dx) * 10 / (MyIMP * S * St * aBase * 100)) - 1
            Catch
                tempR = 1.0
            End Try

            tempR = Math.Max(tempR, 1.0)
            tempR = Math.Min(tempR, 2.0)

            Return tempR
        End Function
        ''' <summary>
        ''' Returns a horizontal coefficient m in units of g. Amax and Vmax are ByRef outputs
        ''' holding the peak acceleration and velocity, converted back to the caller's length unit.
        ''' If anything throws, m is 0, and Amax and Vmax keep whatever was computed before the
        ''' failure.
        ''' </summary>
        Public Shared Function Ax_FromEC8_DxAllow(ByRef DXallow As Double, ByRef S As Double, ByRef R As Double, ByRef I As Double, ByRef Abase As Double, _
                                                  ByRef VmaxByAmax As Double, ByRef Amax As Double, ByRef Vmax As Double, _
                                                  ByRef MyU As Integer, ByRef St As Double) As Double

            Dim Dx_allow, m As Double
            Dim tempAmax, tempVmax As Double
            Try
                Dx_allow = DXallow
                Dx_allow = Dx_allow * (UnitConvert(MyU - 1).Dx / UnitConvert(1).Dx)
                ' After the unit-set conversion, the factor 0.01 puts the displacement in metres,
                ' as the inline note states, to match g in m/s².
                Dx_allow = Dx_allow * 0.01 'm
                Dim g As Double = 9.807
                ' Peak ground acceleration in m/s², from the product of the site and importance
                ' factors and the base acceleration Abase given in g.
                tempAmax = St * S * I * g * Abase
                tempVmax = tempAmax * VmaxByAmax
                ' This is the fourth root of 0.087·Vmax²·Amax³ / Dx_allow, divided by g on the
                ' next line to express it in g. A zero Dx_allow gives Infinity rather than
                ' reaching the Catch.
                m = (0.087 * (tempVmax ^ 2) * (tempAmax ^ 3) / Dx_allow) ^ (1 / 4)
                m = m * (1 / g)
                ' The L ratio is the inverse of the one used on the input, so Amax and Vmax leave
                ' in the caller's length units.
                tempAmax = tempAmax * (UnitConvert(1).L / UnitConvert(MyU - 1).L)
                tempVmax = tempVmax * (UnitConvert(1).L / UnitConvert(MyU - 1).L)
            Catch ex As Exception
                m = 0
            End Try
            Amax = tempAmax
            Vmax = tempVmax
            Return m
        End Function
        ''' <summary>
        ''' Applies the formula in the comment below, with Q = Amax in g. For example, with Q = 0.3,
        ''' Amax = 2.942 m/s², VmaxByAmax = 0.1 and Dx = 0.05 m, the log argument is 0.1471 / 3.203
        ''' ≈ 0.0459, ln ≈ −3.08, and the result is ≈ 0.098.
        ''' </summary>
        Public Shared Function Ax_FromLiaoWhitman_DxAllow(ByRef DXallow As Double, ByRef S As Double, ByRef R As Double, ByRef I As Double, ByRef Abase As Double, _
                                                          ByRef VmaxByAmax As Double, ByRef Amax As Double, ByRef Vmax As Double, _
                                                          ByRef MyU As Integer, ByRef St As Double) As Double
            '-Q * ln(DispAllow * Amax / (37 * Vmax^2)) / 9.4

            Dim Dx_allow, Q, tempAx As Double
            Dim tempAmax, tempVmax As Double
            Try
                Dx_allow = DXallow
                Dx_allow = Dx_allow * (UnitConvert(MyU - 1).Dx / UnitConvert(1).Dx)
                Dx_allow = Dx_allow * 0.01 'm
                Dim g As Double = 9.807
                Q = St * S * I * Abase
                tempAmax = St * S * I * g * Abase
                tempVmax = tempAmax * VmaxByAmax
                ' Math.Log returns NaN or −Infinity for a non-positive argument instead of
                ' throwing, so those cases pass through without reaching the Catch. A log argument
                ' above 1 gives a negative coefficient.
                tempAx = -Q * Math.Log(Dx_allow * tempAmax / (37 * (tempVmax ^ 2))) / 9.4
                tempAmax = tempAmax * (UnitConvert(1).L / UnitConvert(MyU - 1).L)
                tempVmax = tempVmax * (UnitConvert(1).L / UnitConvert(MyU - 1).L)
            Catch ex As Exception
                tempAx = 0
            End Try
            Amax = tempAmax
            Vmax = tempVmax
            Return tempAx
        End Function
        ''' <summary>
        ''' Forwards the arguments unchanged to the routine for the stage's flag, so the callee's
        ''' ByRef writes to MyW, ST and tempECHO reach the caller.
        ''' </summary>
        Public Shared Sub CALC_EQ_Wood(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, _
                                       ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByRef MyB As Boring, ByRef tempUserCode As General_SoilCode, _
                                       ByVal UseAverageEQB As Boolean, ByRef tempECHO As String, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean,
                                       ByRef MySpaceS As String, ByRef OptRecordXMl As Boolean, ByRef MyXML As MyXML_Result, ByRef P3 As Project3D_Deep)
            'assign total diagrams to extreme condition
            'that is : assign total only at excavation side mobilizable at current stage N
            Try

                ' Only flags 0, 1 and -1 are handled; any other value leaves the stage's seismic
                ' arrays as they were. An exception from the chosen routine is written to tempECHO
                ' as a warning; results can then be partly written.
                Select Case (ST.EQ_kFlag)
                    Case 0 : CALC_EQ_Wood_Impervious(MyN, DR_SIDE, MyW, ST, GWT, MyI, OptRecordXMl, MyXML)
                    Case 1 : CALC_EQ_Wood_Pervious(MyN, DR_SIDE, MyW, ST, GWT, MyI, OptRecordXMl, MyXML)
                    Case -1 : CALC_EQ_Wood_Automatic(MyN, DR_SIDE, MyW, ST, GWT, MyI, MyB, tempUserCode, UseAverageEQB, tempECHO, DS, UseCustomLineMode, MySpaceS, OptRecordXMl, MyXML, P3)
                End Select


            Catch ex As Exception
                ' MySpaceS is put first so the warning lines up with the surrounding echo output.
                tempECHO = tempECHO & MySpaceS & "* WARNING: Wood seismic pressures could not be calculated: " & ex.Message & vbCrLf
            End Try
        End Sub
        ''' <summary>
        ''' Same dispatch as the overload above, but it also passes the WallInstance MyWi to the
        ''' automatic routine. The impervious and pervious routines do not receive it.
        ''' </summary>
        Public Shared Sub CALC_EQ_Wood(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, _
                                           ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByRef MyB As Boring, ByRef tempUserCode As General_SoilCode, _
                                           ByVal UseAverageEQB As Boolean, ByRef tempECHO As String, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean,
                                           ByRef MySpaceS As String, ByRef OptRecordXMl As Boolean, ByRef MyXML As MyXML_Result, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
            'assign total diagrams to extreme condition
            'that is : assign total only at excavation side mobilizable at current stage N
            Try

                Select Case (ST.EQ_kFlag)
                    Case 0 : CALC_EQ_Wood_Impervious(MyN, DR_SIDE, MyW, ST, GWT, MyI, OptRecordXMl, MyXML)
                    Case 1 : CALC_EQ_Wood_Pervious(MyN, DR_SIDE, MyW, ST, GWT, MyI, OptRecordXMl, MyXML)
                    Case -1 : CALC_EQ_Wood_Automatic(MyN, DR_SIDE, MyW, ST, GWT, MyI, MyB, tempUserCode, UseAverageEQB, tempECHO, DS, UseCustomLineMode, MySpaceS, OptRecordXMl, MyXML, MyWi, P3)
                End Select


            Catch ex As Exception
                tempECHO = tempECHO & MySpaceS & "* WARNING: Wood seismic pressures could not be calculated: " & ex.Message & vbCrLf
            End Try
        End Sub
        ''' <summary>
        ''' Uses total vertical stresses (SvTL and SvTR) at stage MyN. The pressure is q = (σv at
        ''' node Nd − σv at surface node X)·Ax·(1 − Az), applied as a constant block from X down to
        ''' Nd. A positive sign marks the left side and a negative sign the right side.
        ''' </summary>
        Public Shared Sub CALC_EQ_Wood_Impervious(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result)
            'assign total diagrams to extreme condition in N stage
            'that is : assign total only at excavation side mobilizable at current stage N
            Dim I As Integer
            Dim Nd As Integer = MyW.Nd
            Dim ExcavationSide As Integer
            Dim U, Utot As Double()
            Dim MyBottom, MyTop As Double
            Dim KH As Double
            Dim AX, beta As Double
            Dim X As Integer
            Dim GWTsx, GWTdx As Double
            Dim tempUTOP, tempUBot, tempZEL, tempVW, XSUR As Double
            Dim DeltaQ As Double
            If OptRecordXML Then
                MyXML.Add_SimpleText("Calculate seismic pressures with Wood method considering soil as impervious:")
            End If


            ' Fills GWTsx and GWTdx, the water elevations on the left and right, through ByRef.
            ST.GetLeftRightWaterElev(GWTsx, GWTdx, MyW)
            'set top and botton
            If DR_SIDE = -1 Then
                MyTop = MyW.RES.Top - MyW.RES.L
                MyBottom = MyTop
                ExcavationSide = MyW.Nd
            Else
                MyTop = MyW.RES.Top - MyW.RES.L
                MyBottom = MyTop
                ExcavationSide = MyW.Nd
            End If

            ' Because ExcavationSide is MyW.Nd, Nd (the last node of the pressure block) equals
            ' MyW.Nd here, whether or not the flag is set.
            If ST.EQ_Hexc Then 'seismic total pressures are set to excav. subgarde
                Nd = ExcavationSide
                If OptRecordXML Then
                    MyXML.Add_SimpleText("Seismic pressures assumed to excavation subgrade at El. " & Math.Round(MyW.RES.EL(Nd), 3) & MyI.UnitL)
                End If
            End If
            ' ReDim creates zero-filled arrays with one entry per node, 0 to MyW.Nd. The loops
            ' below add into them.
            ReDim U(MyW.Nd)
            ReDim Utot(MyW.Nd)

            ' Abs drops the sign of EQ_ax. The side of the wall, and so the sign of the result,
            ' comes only from DR_SIDE.
            AX = Math.Abs(ST.EQ_ax)
            beta = ST.EQ_az
            KH = AX / (1 - beta)
            tempVW = 1
            tempVW = 1 - beta
            ' For a DR_SIDE other than −1 or 1, XSUR, X and tempUBot stay at 0, so every stored
            ' pressure ends up zero.
            If DR_SIDE = -1 Then ' search on left side
                ' Ground-surface elevation at the wall's left face, read with walls ignored.
                ' Find_iAtEL maps it to a node index.
                XSUR = Y_SurfaceNoWalls(MyW.RES.x, ST)
                X = MyW.Find_iAtEL(XSUR)
                ' Clamps X so a surface above the wall top starts at node 0; the right-side branch
                ' clamps the same way.
                X = Math.Max(X, 0)
                DeltaQ = (MyW.SvTL(Nd, MyN) - MyW.SvTL(X, MyN))
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Bot", Math.Round(MyW.SvTL(Nd, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Top.(" & Math.Round(XSUR, 3) & ")", Math.Round(MyW.SvTL(X, MyN), 3), MyI.UnitS)
                End If

                ' For example, DeltaQ = 100, Ax = 0.2 and Az = 0.1 give q = 100·0.2·0.9 = 18.
                tempUBot = DeltaQ * AX * tempVW
                tempZEL = GWTsx
            ElseIf DR_SIDE = 1 Then ' search on right side
                XSUR = Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
                X = MyW.Find_iAtEL(XSUR)
                X = Math.Max(X, 0)
                DeltaQ = (MyW.SvTR(Nd, MyN) - MyW.SvTR(X, MyN))
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Bot", Math.Round(MyW.SvTR(Nd, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Top.(" & Math.Round(XSUR, 3) & ")", Math.Round(MyW.SvTR(X, MyN), 3), MyI.UnitS)
                End If

                tempUBot = DeltaQ * AX * tempVW
                tempZEL = GWTdx
            End If
            ' Writes the same formula as text into the XML report, followed by the computed q.
            If OptRecordXML Then
                Dim EQA(3) As String
                EQA(0) = MyXML.Return_OneParameter("(" & GREEK_Sigma, "vTot.Bot", "")
                EQA(1) = MyXML.Return_OneParameter(" - " & GREEK_Sigma, "vTot.El(" & Math.Round(XSUR, 3) & ")", "")
                EQA(2) = MyXML.Return_OneParameter(")(1 - A", "z", "")
                EQA(3) = MyXML.Return_OneParameter(") A", "x", "")
                MyXML.Add_GenericEquations("q", "h.eq", EQA, Math.Round(tempUBot, 3), MyI.UnitS & " (Wood earthquake pressure applied as rectangular distribution)")
            End If

            Dim ZTOP As Double = Math.Max(tempZEL - XSUR, 0)
            Dim ZBot As Double = Math.Max(MyBottom - MyTop, 0)


            'use rectangular diagram

            tempUTOP = 1
            'set U starting from NA to excavation side
            U(X) = U(X) + tempUBot


            ' U starts at the surface node X, while Utot starts one node lower, at X + 1. For
            ' example, with X = 2 and Nd = 5, U is q at nodes 2 to 4 (node 5 is zeroed next), and
            ' Utot is q at nodes 3 to 5.
            For I = X + 1 To Nd
                'assign U to the VE side in area not yet considered
                Utot(I) = Utot(I) + tempUBot
                U(I) = U(I) + tempUBot
            Next

            ' set zero at bottom CONSERVATIVE
            U(Nd) = 0
            ' set zero at top
            Utot(0) = 0
            'at the end I must allocate in remaining bottom part
            If Nd < MyW.nd Then
                Try
                    For I = Nd + 1 To MyW.nd
                        Utot(I) = 0
                        U(I) = 0
                    Next I
                Catch ex As Exception

                End Try
            End If


            ' Removes negative values, which appear when the stress at the surface node exceeds
            ' the stress at Nd (DeltaQ < 0).
            For I = 0 To Nd
                Utot(I) = Math.Max(Utot(I), 0)
                U(I) = Math.Max(U(I), 0)
            Next

            ' The right-side pressures are stored as negative values and the left-side pressures
            ' as positive ones, in column MyN of the wall's EQ arrays.
            If DR_SIDE = 1 Then
                For I = 0 To Nd
                    MyW.EQI(I, MyN) = -Utot(i)
                    MyW.EQJ(I, MyN) = -U(i)
                Next
            Else
                For I = 0 To Nd
                    MyW.EQI(I, MyN) = Utot(i)
                    MyW.EQJ(I, MyN) = U(i)
                Next
            End If


            'to allow NA and RES to be correctly designed in foundation case as a wall subjected to total earthquake pressures
            If ST.EQ_Hexc Then
                MyW.EQJ(Nd, MyN) = 0
                For I = Nd + 1 To MyW.nd
                    If I <= MyW.Nd Then
                        MyW.EQI(i, MyN) = 0
                        MyW.EQJ(i, MyN) = 0
                    End If
                Next i
            End If
            ' Values are rounded to 3 decimals. EQ_Utop is the unsigned q, while EQ_Ubot is read
            ' back from EQI and so carries the side's sign. Any failure here is swallowed.
            Try
                ST.EQ_Ztop = Math.Round(XSUR, 3)
                ST.EQ_Zbot = Math.Round(MyW.RES.EL(Nd), 3)
                ST.EQ_Utop = Math.Round(tempUBot, 3)
                ST.EQ_Ubot = Math.Round(MyW.EQI(Nd, MyN), 3)
            Catch ex As Exception

            End Try
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("EQ", "top", Math.Round(ST.EQ_Utop, 3), MyI.UnitS & " (seismic pressure at Ztop)")
                MyXML.Add_SimpleEqual("Z", "top", Math.Round(ST.EQ_Ztop, 3), MyI.UnitL & " (top elevation for seismic pressures)")

                MyXML.Add_SimpleEqual("EQ", "bot", Math.Round(ST.EQ_Ubot, 3), MyI.UnitS & " (seismic pressure at Zbot)")
                MyXML.Add_SimpleEqual("Z", "bot", Math.Round(ST.EQ_Zbot, 3), MyI.UnitL & " (bottom elevation for seismic pressures)")
            End If

        End Sub
        ''' <summary>
        ''' Mirrors the impervious routine but uses the effective stresses SvL and SvR, so q = (σ'v
        ''' at Nd − σ'v at surface node X)·Ax·(1 − Az).
        ''' </summary>
        Public Shared Sub CALC_EQ_Wood_Pervious(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result)
            Dim I As Integer
            Dim Nd As Integer = MyW.Nd
            Dim ExcavationSide As Integer
            Dim U, Uw, Utot As Double()
            Dim MyBottom, MyTop As Double
            Dim KH As Double
            Dim AX, beta As Double
            Dim X As Integer
            Dim GWTsx, GWTdx As Double
            Dim tempUTOP, tempUBot, tempZEL, tempVW, XSUR As Double
            Dim DeltaQ As Double
            If OptRecordXML Then
                MyXML.Add_SimpleText("Calculate seismic pressures with Wood method considering soil as pervious:")
            End If
            ST.GetLeftRightWaterElev(GWTsx, GWTdx, MyW)
            'set top and botton
            MyBottom = MyW.ReturnBottom
            MyTop = MyBottom
            ExcavationSide = MyW.Nd
            If ST.EQ_Hexc Then 'seismic total pressures are set to excav. subgarde
                Nd = ExcavationSide
                If OptRecordXML Then
                    MyXML.Add_SimpleText("Seismic pressures assumed to excavation subgrade at El. " & Math.Round(MyW.RES.EL(Nd), 3) & MyI.UnitL)
                End If
            End If

            ReDim U(MyW.Nd)
            ReDim Uw(MyW.Nd)
            ReDim Utot(MyW.Nd)

            AX = Math.Abs(ST.EQ_ax)
            beta = ST.EQ_az
            KH = AX / (1 - beta)
            tempVW = 1
            tempVW = 1 - beta

            If DR_SIDE = -1 Then ' search on left side
                Dim NSUR As Integer = ST.SurfaceL.GetUpperBound(0)
                ' The surface is read at MyW.x here, whereas the impervious routine reads it at
                ' MyW.RES.x.
                XSUR = Y_SurfaceNoWalls(MyW.x, ST)
                X = MyW.Find_iAtEL(XSUR)
                X = Math.Max(X, 0)
                ' The effective-stress difference over the same node range, so water pressure is
                ' left out of q.
                DeltaQ = (MyW.SvL(Nd, MyN) - MyW.SvL(X, MyN))
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Bot", Math.Round(MyW.SvL(Nd, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Top.(" & Math.Round(XSUR, 3) & ")", Math.Round(MyW.SvL(X, MyN), 3), MyI.UnitS)
                End If


                tempUBot = DeltaQ * AX * tempVW
                tempZEL = GWTsx
            ElseIf DR_SIDE = 1 Then ' search on right side
                XSUR = Y_SurfaceNoWalls(MyW.x + MyW.RES.W, ST)
                X = MyW.Find_iAtEL(XSUR)
                X = Math.Max(X, 0)
                DeltaQ = (MyW.SvR(Nd, MyN) - MyW.SvR(X, MyN))
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Bot", Math.Round(MyW.SvR(Nd, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Top.(" & Math.Round(XSUR, 3) & ")", Math.Round(MyW.SvR(X, MyN), 3), MyI.UnitS)
                End If

                ' The same formula as the left side, using the right-side effective stresses.
                tempUBot = DeltaQ * AX * tempVW
                tempZEL = GWTdx
            End If
            If OptRecordXML Then
                Dim EQA(3) As String
                EQA(0) = MyXML.Return_OneParameter("(" & GREEK_Sigma, "vEff.Bot", "")
                EQA(1) = MyXML.Return_OneParameter(" - " & GREEK_Sigma, "vEff.El(" & Math.Round(XSUR, 3) & ")", "")
                EQA(2) = MyXML.Return_OneParameter(")(1 - A", "z", "")
                EQA(3) = MyXML.Return_OneParameter(") A", "x", "")
                MyXML.Add_GenericEquations("q", "h.eq", EQA, Math.Round(tempUBot, 3), MyI.UnitS & " (Wood earthquake pressure applied as rectangular distribution)")
            End If

            ' Measures the height of the groundwater elevation above the bottom node, floored at
            ' 0.
            Dim ZTOP As Double = Math.Max(tempZEL - MyW.RES.EL(Nd), 0)
            Dim ZBot As Double = Math.Max(MyTop - MyBottom, 0)


            'use rectangular diagram

            tempUTOP = 1


            'set U starting from NA to excavation side
            U(X) = tempUBot


            For I = X + 1 To Nd
                Utot(I) = Utot(I) + tempUBot
                U(I) = U(I) + tempUBot
            Next

            ' set zero at bottom CONSERVATIVE
            U(Nd) = 0
            ' set zero at top
            Utot(0) = 0


            ' Here the clamp runs before the tail below Nd is zeroed, while the impervious routine
            ' does the reverse. The tail ends at zero in both orders.
            For I = 0 To Nd
                Utot(i) = Math.Max(Utot(i), 0)
                U(i) = Math.Max(U(i), 0)
            Next

            'at the end I must allocate in remaining bottom part
            If Nd < MyW.nd Then
                For I = Nd + 1 To MyW.nd
                    Utot(I) = 0
                    U(I) = 0
                Next I
            End If

            ' The sign convention is the same as in the impervious routine: negative values for
            ' the right side.
            If DR_SIDE = 1 Then
                For I = 0 To Nd
                    MyW.EQI(i, MyN) = -Utot(i)
                    MyW.EQJ(i, MyN) = -U(i)
                Next
            Else
                For I = 0 To Nd
                    MyW.EQI(I, MyN) = Utot(i)
                    MyW.EQJ(I, MyN) = U(i)
                Next
            End If

            'to allow NA and RES to be correctly designed in foundation case as a wall subjected to total earthquake pressures
            If ST.EQ_Hexc Then
                MyW.EQJ(Nd, MyN) = 0
                For I = Nd + 1 To MyW.nd
                    If I <= MyW.Nd Then
                        MyW.EQI(i, MyN) = 0
                        MyW.EQJ(i, MyN) = 0
                    End If
                Next i
            End If

            ' These are the same rounded summary values as in the impervious routine, and EQ_Ubot
            ' is again signed by side.
            Try
                ST.EQ_Ztop = Math.Round(XSUR, 3)
                ST.EQ_Zbot = Math.Round(MyW.RES.EL(Nd), 3)
                ST.EQ_Utop = Math.Round(tempUBot, 3)
                ST.EQ_Ubot = Math.Round(MyW.EQI(Nd, MyN), 3)
            Catch ex As Exception

            End Try
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("EQ", "top", Math.Round(ST.EQ_Utop, 3), MyI.UnitS & " (seismic pressure at Ztop)")
                MyXML.Add_SimpleEqual("Z", "top", Math.Round(ST.EQ_Ztop, 3), MyI.UnitL & " (top elevation for seismic pressures)")

                MyXML.Add_SimpleEqual("EQ", "bot", Math.Round(ST.EQ_Ubot, 3), MyI.UnitS & " (seismic pressure at Zbot)")
                MyXML.Add_SimpleEqual("Z", "bot", Math.Round(ST.EQ_Zbot, 3), MyI.UnitL & " (bottom elevation for seismic pressures)")
            End If
        End Sub
    End Class
End Module
