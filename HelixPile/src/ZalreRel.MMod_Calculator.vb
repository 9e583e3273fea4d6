' Rescales the passive-side soil springs at one wall node so they reflect wall friction, and
' separately resets spring R values from Sp divided by a factor across a whole side. The first
' routine computes a passive coefficient with wall friction and one without it, using the equation
' chosen by the stage's RESIST_KP_EQUATION_DFR setting. It then multiplies the spring's R and Sp
' by a ratio built from them. It also appends a text trace to tempECHO and, when OptRecordXML is
' set, writes XML entries, but only at soil changes or at the last node. Both routines change the
' spring arrays in place, so the order in which a caller runs them on the same springs decides the
' final R values.
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Handles spring entry MyN at node i. FR, DFR and beta are treated as radians, since each is
    ''' multiplied by 180/π for printing. iL holds the soil index of the last reported node and is
    ''' overwritten at the end. A caller looping over nodes with the same variable therefore prints
    ''' the soil header and Kp lines once per soil layer, plus once at node Nd. Each call multiplies
    ''' the current R and Sp, so calling it twice on one spring compounds the factor.
    ''' </summary>
    Public Sub Resist_ReCALC_WallFriction_SoilSpring(ByRef SP As MOD_SoilSpringDeepEX.SoilSpring,
                                                     ByRef MyN As Integer, ByRef MyST As MOD_StageClass.Stage,
                                                     ByRef MyW As MOD_WallResults.WallResults,
                                                     ByRef iL As Integer, ByRef i As Integer, ByRef tempECHO As String, ByRef MySpaceS As String,
                                                     ByRef Ax As Double, ByRef Ay As Double,
                                                     ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                     ByRef SideS As String, ByRef MySVE As Double, ByRef MySide As Integer, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation)

        ' R and Sp are read on entry so the scaling at the end always starts from the values held
        ' before this call.
        Dim FR As Double = SP.Fr(MyN) 'friction beetween soil and spring
        Dim DFR As Double
        Dim R As Double = SP.R(MyN)
        Dim Sp0 As Double = SP.Sp(MyN)


        Dim KP, Kph, Bmur As Double
        Dim Ka As Double
        ' beta comes from BR when MySide is positive and from BL when it is zero or negative.
        Dim beta As Double = MyW.BR(i) 'wall incination
        If MySide <= 0 Then beta = MyW.BL(i)
        Dim Composed, ComposedFR As Boolean


        ' Whatever KP holds after this call is overwritten by every Select Case branch below.
        DFR = Return_WallFriction(FR, MyWinst, beta, KP, MyST.UseWallFRP, ComposedFR)
        ' Reporting happens only when the soil index differs from iL or at the last node Nd; the
        ' coefficients and spring scaling run for every node.
        If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
            tempECHO = tempECHO & vbCrLf
            ' Soils is indexed directly by the spring's soil index, so that index must lie within
            ' the list.
            tempECHO = tempECHO & MySpaceS & "Soil type on " & SideS & " side for passive Soil: " & Soils.Item(SP.SoilIndex(MyN)).Name & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & "Wall Friction: FR = " & CStr(Math.Round(FR * 180 / Math.PI, 2)) & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & "Wall Friction: DFR = " & CStr(Math.Round(DFR * 180 / Math.PI, 2)) & vbCrLf
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Passive pressure calculations at El. ", "", CStr(Math.Round(MyW.RES.EL(i), 3)), MyI.UnitL & " soil type: " & Soils.Item(SP.SoilIndex(MyN)).Name)
            End If
        End If

        ' Each case yields KP, the coefficient with zero wall friction, and Kph, the coefficient
        ' with wall friction DFR; only their combination in NumKp/DenKp is used later. Cases 1 to
        ' 3 correct Kph for wall inclination afterwards through Adjust_Kp_InclinedWall, while
        ' cases 4, 6 and the default pass beta straight into the equation.
        Select Case MyST.RESIST_KP_EQUATION_DFR
            Case 3
                'LANCELLOTA
                KP = Lancellota_Kp(FR, 0, 0, True, True, 0, 0)
                'compute the correct DKP according to Xiao formulation
                Kph = Lancellota_Kp(FR, 0, DFR, True, True, Ax, Ay)

                ' The inclination adjustment touches Kph only, so it also changes the final
                ' scaling ratio.
                If MyWinst.WallIsInclined Then Dim KK As New MOD_DM7_Calcs.DM72_Calculations : Kph = KK.Adjust_Kp_InclinedWall(Kph, FR, beta, True)
                If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "Lancellota Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting Kp= " & CStr(Math.Round(KP, 3)) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Lancellota resisting Kp= " & CStr(Math.Round(Kph, 3)) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("K", "p.h.Rankine", CStr(Math.Round(KP, 3)), " ")
                        Lancellota_Kp(FR, 0, 0, True, True, 0, 0, MyXML)
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp adjusted for beta wall " & CStr(Math.Round(beta * 180 / Math.PI, 3)) & "deg")
                    End If

                End If
            ' Kp_ButteeTable takes DFR as its second argument and FR as its third, unlike the
            ' other coefficient functions.
            Case 1 'Jky Method
                KP = Kp_ButteeTable(0, 0, FR, True, True)
                'compute the correct DKP according to Xiao formulation

                Kph = Kp_ButteeTable(0, DFR, FR, True, True)

                If MyWinst.WallIsInclined Then Dim KK As New MOD_DM7_Calcs.DM72_Calculations : Kph = KK.Adjust_Kp_InclinedWall(Kph, FR, beta, True)
                If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "Buttee Table Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting Kp= " & CStr(Math.Round(KP, 3)) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Caquot-Kerisel table interpolate resisting Kp= " & CStr(Math.Round(Kph, 3)) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", CStr(Math.Round(KP, 3)), " (zero surface inclination)")
                        MyXML.Add_SimpleEqual("K", "ph.Caquot", CStr(Math.Round(Kph, 3)), " for zero surface inclination.")
                    End If
                End If
            Case 2 ' Kp caquot kerisel
                KP = Kp_CaquotKerisel(FR, 0, 0, True, True)
                'compute the correct DKP according to Xiao formulation
                Kph = Kp_CaquotKerisel(FR, DFR, 0, True, True)

                If MyWinst.WallIsInclined Then Dim KK As New MOD_DM7_Calcs.DM72_Calculations : Kph = KK.Adjust_Kp_InclinedWall(Kph, FR, beta, True)
                If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "Caquot Kerisel Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting  Kp= " & CStr(Math.Round(KP, 3)) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Caquot-Kerisel equation resisting Kp= " & CStr(Math.Round(Kph, 3)) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", CStr(Math.Round(KP, 3)), " (zero surface inclination)")
                        MyXML.Add_SimpleEqual("K", "ph.Caquot", CStr(Math.Round(Kph, 3)), " For zero surface inclination.")
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp adjusted for beta wall " & CStr(Math.Round(beta * 180 / Math.PI, 3)) & "deg")
                    End If

                End If
            Case 4 'EC7 standard
                ' The reference KP passes π/2 in place of beta, so it stays independent of wall
                ' inclination while Kph uses the actual beta.
                KP = EC7_Kp(FR, 0, Math.PI / 2, 0, True, True)
                'compute the correct DKP according to Xiao formulation
                Kph = EC7_Kp(FR, 0, beta, DFR, True, True)

                If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7 Analytical Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting  Kp= " & CStr(Math.Round(KP, 3)) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7 equation resisting Kp= " & CStr(Math.Round(Kph, 3)) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", CStr(Math.Round(KP, 3)), " (zero surface inclination)")
                        ' With XML recording on, Kph is recomputed with the same arguments plus
                        ' MyXML so the equation steps are written out, and this result replaces
                        ' the earlier Kph.
                        Kph = EC7_Kp(FR, 0, beta, DFR, True, True, MyXML)
                        MyXML.Add_SimpleEqual("K", "ph.EC7", CStr(Math.Round(Kph, 3)), " ")
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp considers beta wall " & CStr(Math.Round(beta * 180 / Math.PI, 3)) & "deg")
                    End If

                End If
            Case 5 'EC7 orr
                ' Same pattern as case 4: π/2 for the reference value, beta and DFR for Kph.
                KP = EC7_Kp_Orr(FR, 0, Math.PI / 2, 0, True, True)
                'compute the correct DKP according to Xiao formulation
                Kph = EC7_Kp_Orr(FR, 0, beta, DFR, True, True)
                If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7 Analytical Method, modified by Orr, 2017" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting  Kp= " & CStr(Math.Round(KP, 3)) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7.Orr equation resisting Kp= " & CStr(Math.Round(Kph, 3)) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", CStr(Math.Round(KP, 3)), " (zero surface inclination)")
                        Kph = EC7_Kp_Orr(FR, 0, beta, DFR, True, True, MyXML)
                        MyXML.Add_SimpleEqual("K", "ph.EC7.Orr", CStr(Math.Round(Kph, 3)), " ")
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp considers beta wall " & CStr(Math.Round(beta * 180 / Math.PI, 3)) & "deg")
                    End If

                End If

            Case 6
                ' Rankine passive coefficient; for FR = 30° (sin = 0.5) this gives 1.5 / 0.5 = 3.
                KP = (1 + Math.Sin(FR)) / (1 - Math.Sin(FR))
                Kph = Coulomb_Kp_DAS(FR, 0, beta, DFR, True, True, 0, 0)
                If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
                    tempECHO = tempECHO & MySpaceS & "Coulomb resisting passive method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "Rankine resisting Kp= " & CStr(Math.Round(KP, 3)) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "Coulomb resisting Kp= " & CStr(Math.Round(Kph, 3)) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", CStr(Math.Round(KP, 3)), " (zero surface inclination)")
                        Coulomb_Kp(FR, 0, beta, DFR, True, True, 0, 0)
                    End If
                End If
            Case Else 'coulomb
                KP = (1 + Math.Sin(FR)) / (1 - Math.Sin(FR))
                Kph = Coulomb_Kp(FR, 0, beta, DFR, True, True, 0, 0)
                If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
                    tempECHO = tempECHO & MySpaceS & "Coulomb resisting passive method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "Rankine resisting Kp= " & CStr(Math.Round(KP, 3)) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "Coulomb resisting Kp= " & CStr(Math.Round(Kph, 3)) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", CStr(Math.Round(KP, 3)), " (zero surface inclination)")
                        Coulomb_Kp(FR, 0, beta, DFR, True, True, 0, 0)
                    End If
                End If
        End Select
        Dim Kpstar As Double
        Dim NumKp As Double
        Dim DenKp As Double
        Dim Ka_c As Double
        Dim WallAdhesion As Double = 0
        ' adhesionPerSu is a percentage: 50 gives WallAdhesion 0.5, which enlarges the cohesion
        ' term by √1.5. If UseWallKpC is off or the value is zero or negative, adhesion stays 0.
        If MyST.UseWallKpC AndAlso MyWinst.adhesionPerSu > 0 Then WallAdhesion = MyWinst.adhesionPerSu / 100

        ' Both terms have the form K·MySVE + 2c·√(K(1+WallAdhesion)). Example: MySVE 100, c 10, no
        ' adhesion, Kph 6, KP 3 give NumKp ≈ 648.99 and DenKp ≈ 334.64, so Kpstar ≈ 1.94 and a
        ' spring with R 50 ends with R ≈ 96.97.
        NumKp = (Kph * MySVE + 2 * SP.c(MyN) * Math.Sqrt(Kph * (1 + WallAdhesion)))
        DenKp = (KP * MySVE + 2 * SP.c(MyN) * Math.Sqrt(KP * (1 + WallAdhesion)))
        ' When DenKp is zero or negative, the bare ratio Kph/KP is used instead. This happens, for
        ' example, with MySVE 0 and c 0, where both sums vanish.
        If DenKp > 0 Then
            Kpstar = NumKp / DenKp
            'Kpstar has to be computed with no beta angle

            SP.R(MyN) = R * Kpstar
            SP.Sp(MyN) = Sp0 * Kpstar
        Else
            SP.R(MyN) = R * Kph / KP
            SP.Sp(MyN) = Sp0 * Kph / KP

        End If

        ' iL is updated only here, after reporting, so the next call compares against this node's
        ' soil.
        If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
            iL = SP.SoilIndex(MyN)
            If OptRecordXML Then
                MyXML.Add_SimpleText("Prorate passive pressures to account for wall friction (simplified approach):")
                ' Shows the R held on entry, NumKp over DenKp, and the scaled SP.R with the
                ' project's UnitS label.
                MyXML.Add_FractionTwoByOneExtended(GREEK_Sigma, "h.passive.El(" & CStr(Math.Round(MyW.RES.EL(i), 3)) & ")", GREEK_Sigma, "h.wedge", "", GREEK_Sigma, "p.h.with." & GREEK_DELTA,
                                                  "", GREEK_Sigma, "p.h." & GREEK_DELTA & "=0", "", CStr(Math.Round(SP.R(MyN), 3)), MyI.UnitS, Math.Round(R, 3), 1, 1, Math.Round(NumKp, 3), 1, Math.Round(DenKp, 3))
                'Σp.h.passive.El(0.00)=Σh.wedge*p.h.with.DELTA/p.h.DELTA=0 = 0.00*2.00/2.00=0.00[kN/m]
            End If
        End If

    End Sub

    ''' <summary>
    ''' MySide -1 works on the SpL* arrays and 1 on the SpR* arrays; any other value changes
    ''' nothing. For each active entry MyN, R is set to Sp/m: for example, Sp 40 and m 2 give R 20.
    ''' R is rebuilt from Sp rather than from its current value, so repeated calls with the same m
    ''' give the same result. With m = 0 the Double division gives infinity or NaN rather than
    ''' raising an error.
    ''' </summary>
    Public Sub Resist_KpDIV(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MySide As Integer, ByVal m As Double)


        Dim i As Integer
        If MySide = -1 Then
            For i = 0 To MyW.Nd
                If MyW.SpLI(i).IsActive(MyN) Then MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN) / m
                If MyW.SpLJ(i).IsActive(MyN) Then
                    MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).Sp(MyN) / m
                End If
            Next i
            ' The J spring at node Nd is zeroed after the loop whether or not it is active,
            ' overriding what the loop set.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0#
        End If
        If MySide = 1 Then
            For i = 0 To MyW.Nd
                If MyW.SpRI(i).IsActive(MyN) Then MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN) / m
                If MyW.SpRJ(i).IsActive(MyN) Then MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).Sp(MyN) / m
            Next i
            ' As on the other side, the J spring at the last node always ends with R = 0.
            MyW.SpRJ(MyW.Nd).R(MyN) = 0#
        End If
    End Sub
End Module
