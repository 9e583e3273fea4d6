' Builds two default column sections, snaps section rebars to a chosen bar standard, and reads
' allowable moments and axial loads off a section's moment–axial envelope. It also writes a
' section, a reinforcement layer or a positioned steel beam as text, and reads a reinforcement
' layer back. The three envelope methods all use SL.Menv and SL.Nenv as paired coordinate arrays.
' Each of them returns zeros when no intersection is reported or the math call throws.
' SlabToString appends fields to a caller-held string in a fixed order, adding blocks gated on
' MyVER. Text for a given MyVER must therefore be read back field by field in exactly this order.
' ReinforcementLayerToString and ReinforcementLayerFromString share one field order.
Partial Module MOD_ConcreteSections
    ''' <summary> Represents a structural concrete section, with dimensions, material properties, reinforcement and internal forces.</summary>
    Partial Class ConcreteSection

        ''' <summary>
        ''' Replaces CS with exactly two column sections: a 60 x 60 rectangular one (Type 0) and a
        ''' circular one (Type 4). Material values are copied from Concrete(0) and RebarSteel(0), so
        ''' both arrays need at least one entry. The closing loop then overrides the top and bottom
        ''' bars, the bar count, the shear bar and the steel material for both sections, so the
        ''' earlier per-section assignments of those fields do not survive.
        ''' </summary>
        Public Sub SetDefaultConcreteSections_for_Columns(ByRef CS() As ConcreteSection, ByRef Concrete() As MOD_Materials.StructuralMaterial, ByRef RebarSteel() As MOD_Materials.StructuralMaterial)

            ' CS is ByRef, so the caller's array is replaced and any sections already in it are
            ' lost.
            ReDim CS(1)
            For i As Integer = 0 To 1
                CS(i) = New ConcreteSection(1)
            Next i

            'Section 0
            Dim I1 As Integer = 0
            CS(I1).Name = "Rectangular Section"
            CS(I1).Type = 0
            CS(I1).IsBeam = False
            CS(I1).IsColumn = True
            CS(I1).ConcMatIndex = 0
            CS(I1).RebarMatIndex = 0
            CS(I1).E = Concrete(CS(I1).ConcMatIndex).E
            CS(I1).Ixx = 0
            CS(I1).Iyy = 0
            CS(I1).Tf = 0
            CS(I1).Tw = 0
            CS(I1).Bf = 60
            CS(I1).Tw = 0
            CS(I1).H = 60
            CS(I1).A = 1625
            CS(I1).Position = 0
            CS(I1).reinf_pos = 0
            ReDim CS(I1).RStop(0)
            CS(I1).RStop(0) = New ReinforcementSet()
            CS(I1).RStop(0).C = 5

            ReDim CS(I1).RSbot(0)
            CS(I1).RSbot(0) = New ReinforcementSet()
            CS(I1).RSbot(0).C = 5

            ReDim CS(I1).RSleft(0)
            CS(I1).RSleft(0).C = 5
            ReDim CS(I1).RSright(0)
            CS(I1).RSright(0).C = 5
            CS(I1).RStop(0).N = 0
            CS(I1).RSbot(0).N = 0
            CS(I1).RSleft(0).N = 0
            CS(I1).RSright(0).N = 0
            ' The top and bottom assignments here are overwritten by the loop at the end of the
            ' method; only the left and right sets keep Rebars(14).
            CS(I1).RStop(0).R = Rebars(14)
            CS(I1).RSbot(0).R = Rebars(14)
            CS(I1).RSleft(0).R = Rebars(14)
            CS(I1).RSright(0).R = Rebars(14)
            CS(I1).Rv = New Rebar()
            CS(I1).Rv = Rebars(12)
            CS(I1).Position = 0
            CS(I1).reinf_pos = 0
            CS(I1).ReinforcementIsDefined = False
            CS(I1).UseMultipleLayers = False
            CS(I1).nLtop = 0
            CS(I1).nLbot = 0
            CS(I1).W = 0
            CS(I1).Fc = Concrete(CS(I1).ConcMatIndex).Fc
            CS(I1).Fcd = 0
            CS(I1).Fy = RebarSteel(CS(I1).RebarMatIndex).Ft(0)
            CS(I1).Fyd = 0
            CS(I1).Fall = 0
            CS(I1).Fmax = 0
            CS(I1).Mmax = 0
            CS(I1).Sv = 0
            CS(I1).Sh = 0
            CS(I1).Sv_crit = 0
            CS(I1).Sh_crit = 0
            CS(I1).IsSpiral = False
            CS(I1).N_stirrup_legs = 4
            CS(I1).TreatAsSlab = False
            CS(I1).Shear_Spacing = 10
            CS(I1).Shear_Spacing_Critical = 10

            'Section 1
            I1 = 1
            CS(I1).Name = "Circular Section"
            ' Type 4 is the value the closing loop tests to raise the top bar count of this
            ' section.
            CS(I1).Type = 4
            CS(I1).IsBeam = False
            CS(I1).IsColumn = True
            CS(I1).ConcMatIndex = 0
            CS(I1).RebarMatIndex = 0
            CS(I1).E = Concrete(CS(I1).ConcMatIndex).E
            CS(I1).Ixx = 0
            CS(I1).Iyy = 0
            CS(I1).Tf = 0
            CS(I1).Tw = 0
            CS(I1).Bf = 0
            CS(I1).Tw = 0
            CS(I1).H = 40
            CS(I1).A = 0
            CS(I1).Position = 0
            CS(I1).reinf_pos = 0
            ReDim CS(I1).RStop(0)
            CS(I1).RStop(0) = New ReinforcementSet()
            CS(I1).RStop(0).C = 5

            ReDim CS(I1).RSbot(0)
            CS(I1).RSbot(0) = New ReinforcementSet()
            CS(I1).RSbot(0).C = 5

            ReDim CS(I1).RSleft(0)
            CS(I1).RSleft(0).C = 5
            ReDim CS(I1).RSright(0)
            CS(I1).RSright(0).C = 5
            CS(I1).RStop(0).N = 0
            CS(I1).RSbot(0).N = 0
            CS(I1).RSleft(0).N = 0
            CS(I1).RSright(0).N = 0
            CS(I1).RStop(0).R = Rebars(14)
            CS(I1).RSbot(0).R = Rebars(14)
            CS(I1).RSleft(0).R = Rebars(14)
            CS(I1).RSright(0).R = Rebars(14)
            CS(I1).Rv = Rebars(12)
            CS(I1).Position = 0
            CS(I1).reinf_pos = 0
            CS(I1).ReinforcementIsDefined = False
            CS(I1).UseMultipleLayers = False
            CS(I1).nLtop = 0
            CS(I1).nLbot = 0
            CS(I1).W = 0
            CS(I1).Fc = Concrete(CS(I1).ConcMatIndex).Fc
            CS(I1).Fcd = 0
            CS(I1).Fy = RebarSteel(CS(I1).RebarMatIndex).Ft(0)
            CS(I1).Fyd = 0
            CS(I1).Fall = 0
            CS(I1).Fmax = 0
            CS(I1).Mmax = 0
            CS(I1).Sv = 0
            CS(I1).Sh = 0
            CS(I1).Sv_crit = 0
            CS(I1).Sh_crit = 0
            CS(I1).IsSpiral = False
            CS(I1).TreatAsSlab = False
            CS(I1).Shear_Spacing = 10
            CS(I1).Shear_Spacing_Critical = 10

            ' These name strings are looked up in Rebars() by RebarFrom to pick the main and shear
            ' bars for every section.
            Dim rr12c10 As String = Chr(&HD8) & "12"
            Dim rr8c10 As String = Chr(&HD8) & "8"
            Dim I2 As Integer = CS.GetUpperBound(0)
            For I1 = 0 To I2
                CS(I1).RStop(0).R = RebarFrom(Rebars(), rr12c10)
                CS(I1).RSbot(0).R = RebarFrom(Rebars(), rr12c10)
                CS(I1).Rv = RebarFrom(Rebars(), rr8c10)
                CS(I1).RStop(0).N = 2
                ' Worked numbers: the rectangular section (Type 0) keeps N = 2, while the circular
                ' one gets Math.Max(2, 6) = 6.
                If CS(I1).Type = 4 Then CS(I1).RStop(0).N = Math.Max(CS(I1).RStop(0).N, 6)
                CS(I1).RSbot(0).N = 2
                ' Picks steel index 2 when RebarSteel has at least three entries, otherwise its
                ' last entry. For example, with two materials the upper bound is 1, so index 1 is
                ' used. An empty array gives -1, and the next line then fails.
                CS(I1).RebarMatIndex = Math.Min(2, RebarSteel.GetUpperBound(0))
                ' Fy is read again after the index change so that it matches the newly chosen
                ' steel material.
                CS(I1).Fy = RebarSteel(CS(I1).RebarMatIndex).Ft(0)
            Next I1
        End Sub
        ''' <summary>
        ''' Replaces the bar of every top, bottom, left, right and user set, plus the shear bar Rv,
        ''' using ReturnClosestBar with the given standard. Because of On Error Resume Next, a
        ''' failing step, such as a set whose R is missing, is skipped and the remaining sets are
        ''' still processed.
        ''' </summary>
        Public Sub PassClosestUSbars(ByRef RBARS() As Rebar, ByRef mySTANDARD As Integer)
            On Error Resume Next
            If Not (RStop Is Nothing) Then
                For i As Integer = 0 To RStop.GetUpperBound(0)
                    RStop(i).R = ReturnClosestBar(RStop(i).R, RBARS, mySTANDARD)
                Next i
            End If
            If Not (RSbot Is Nothing) Then
                For i As Integer = 0 To RSbot.GetUpperBound(0)
                    RSbot(i).R = ReturnClosestBar(RSbot(i).R, RBARS, mySTANDARD)
                Next i
            End If
            If Not (RSleft Is Nothing) Then
                For i As Integer = 0 To RSleft.GetUpperBound(0)
                    RSleft(i).R = ReturnClosestBar(RSleft(i).R, RBARS, mySTANDARD)
                Next i
            End If
            If Not (RSright Is Nothing) Then
                For i As Integer = 0 To RSright.GetUpperBound(0)
                    RSright(i).R = ReturnClosestBar(RSright(i).R, RBARS, mySTANDARD)
                Next i
            End If
            If Not (UserRebars Is Nothing) Then
                For i As Integer = 0 To UserRebars.Count - 1
                    UserRebars(i).R = ReturnClosestBar(UserRebars(i).R, RBARS, mySTANDARD)
                Next i
            End If
            Rv = ReturnClosestBar(Rv, RBARS, mySTANDARD)
        End Sub

        ''' <summary>
        ''' Returns the first bar in RBARS, in array order, whose Standard equals mySTANDARD and
        ''' whose D is at least r.D. If no such bar exists, r itself is returned. The result is the
        ''' smallest adequate bar only when RBARS lists each standard in ascending diameter.
        ''' Example: r.D = 13 with standard bars of 10, 12, 16 and 20 gives 16.
        ''' </summary>
        Public Function ReturnClosestBar(ByRef r As Rebar, ByRef RBARS() As Rebar, ByRef mySTANDARD As Integer) As Rebar
            Dim Rout As Rebar = r
            For i As Integer = 0 To RBARS.GetUpperBound(0)
                If RBARS(i).Standard = mySTANDARD Then
                    If RBARS(i).D >= r.D Then
                        Rout = RBARS(i)
                        Exit For
                    End If
                End If
            Next i
            Return Rout

        End Function
        ''' <summary>
        ''' Math.Round with no mode rounds halves to the even neighbour, so 2.5 becomes 2 and 3.5
        ''' becomes 4. Only the cover of the first top layer is rounded; the other layers keep their
        ''' values.
        ''' </summary>
        Public Sub RoundSectionToZeroDecimals()
            Tf = Math.Round(Tf, 0)
            Tw = Math.Round(Tw, 0)
            Bf = Math.Round(Bf, 0)
            H = Math.Round(H, 0)
            RStop(0).C = Math.Round(RStop(0).C, 0)
        End Sub

        ''' <summary>
        ''' Passes the envelope and Paxial to Mod_Math.Inter_ClosedPath_Y, which returns two moments
        ''' at that axial load. MtN becomes MallowBot and MtP becomes MallowTop. A false result or
        ''' an exception, for example when Menv or Nenv is Nothing, leaves both outputs at 0.
        ''' TurnToABS has an effect only when an intersection was found.
        ''' </summary>
        Public Sub DetermineAllowableMomentsFromEnvelope(ByRef SL As ConcreteSection, ByRef MallowBot As Double, ByRef MallowTop As Double, ByRef Paxial As Double, ByRef TurnToABS As Boolean)
            Dim intp As Boolean
            Dim MtP As Double
            Dim MtN As Double
            Try
                intp = Mod_Math.Inter_ClosedPath_Y(SL.Menv, SL.Nenv, MtP, MtN, Paxial)
            Catch ex As Exception
                intp = False
            End Try
            If intp Then
                MallowBot = MtN
                MallowTop = MtP
            Else
                MallowBot = 0
                MallowTop = 0
            End If
            If TurnToABS = True Then
                If intp = True Then
                    MallowBot = Math.Abs(MallowBot)
                    MallowTop = Math.Abs(MallowTop)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Mirrors DetermineAllowableMomentsFromEnvelope with the axes swapped: for moment M,
        ''' Mod_Math.Inter_ClosedPath_X returns PP as PallowComp and PN as PallowTen. Both outputs
        ''' are zero on failure.
        ''' </summary>
        Public Sub DetermineAllowableAxialLoadFromEnvelope(ByRef SL As ConcreteSection, ByRef PallowComp As Double, ByRef PallowTen As Double, ByRef M As Double, ByRef TurnToABS As Boolean)
            Dim intp As Boolean
            Dim PP As Double
            Dim PN As Double

            Try

                intp = Mod_Math.Inter_ClosedPath_X(SL.Menv, SL.Nenv, PP, PN, M)
            Catch ex As Exception
                intp = False
            End Try

            If intp Then
                PallowTen = PN
                PallowComp = PP
            Else
                PallowComp = 0
                PallowTen = 0
            End If
            If TurnToABS = True Then
                If intp Then
                    PallowComp = Math.Abs(PallowComp)
                    PallowTen = Math.Abs(PallowTen)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Works on a copy of the envelope and intersects it with a direction taken from the load
        ''' point (M, P) relative to the origin. The X result goes to the moment outputs and the Y
        ''' result to the axial outputs. When GetNegativeValuesAlso is set, it repeats the test in
        ''' the opposite direction to fill PallowN and MallowN.
        ''' </summary>
        Public Sub DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ByRef SL As ConcreteSection, ByRef PallowP As Double, ByRef MallowP As Double, ByRef PallowN As Double, ByRef MallowN As Double, ByRef M As Double, ByRef P As Double, ByRef GetNegativeValuesAlso As Boolean)
            Dim intp As Boolean
            Dim V As Double
            Dim PP As Double
            Dim PN As Double

            Dim Xp() As Double
            Dim Yp() As Double
            Try

                Dim NV As Integer = SL.Menv.GetUpperBound(0)


                ReDim Xp(NV)
                ReDim Yp(NV)

                For i As Integer = 0 To NV
                    Xp(i) = SL.Menv(i)
                    Yp(i) = SL.Nenv(i)
                Next i
                ' The last slot is set equal to the first, so the copied path starts and ends at
                ' the same point. The envelope's own last point is not part of the copy.
                Xp(NV) = Xp(0)
                Yp(NV) = Yp(0)

                V = Mod_Math.FindAnglefromX(M, P, 0, 0)
                intp = Mod_Math.Path_Vector_Intesect(Xp, Yp, PN, PP, V, 0, 0)
                If intp Then
                    MallowP = PN
                    PallowP = PP
                Else
                    PallowP = 0
                    MallowP = 0
                End If

            Catch ex As Exception
                PallowP = 0
                MallowP = 0
            End Try
            ' The opposite side is tried only if the first intersection succeeded. Otherwise
            ' PallowN and MallowN keep whatever values the caller passed in.
            If GetNegativeValuesAlso = True Then
                If intp = True Then
                    ' Adding π reverses the direction. For example, a load of (M = 0, P = 100) is
                    ' tested a second time along the direction toward (0, -100).
                    V = V + Math.PI
                    Try
                        intp = Mod_Math.Path_Vector_Intesect(Xp, Yp, PN, PP, V, 0, 0)
                        If intp Then
                            MallowN = PN
                            PallowN = PP
                        Else
                            PallowN = 0
                            MallowN = 0
                        End If
                    Catch ex As Exception
                        PallowN = 0
                        MallowN = 0
                    End Try

                End If
            End If
        End Sub

        ''' <summary>
        ''' Appends one section record to e. The fields from here through the line ending in S.W
        ''' form a single DIVS-separated line. S is modified along the way: empty names become a
        ''' space, and nLtop, nLbot and UseMultipleLayers are reset from the layer arrays.
        ''' </summary>
        Public Sub SlabToString(ByRef e As String, ByRef S As ConcreteSection, ByRef DIVS As String, ByRef MyVER As Double)
            If S.Name = "" Then S.Name = " "
            If S.Section = "" Then S.Section = " "
            e = e & S.Name & Chr(13) & Chr(10)
            e = e & S.Section & Chr(13) & Chr(10)
            e = e & S.A & DIVS & S.RSbot(0).Ast & DIVS & S.RStop(0).Ast & DIVS & S.Bf & DIVS & S.Tw & DIVS & S.RSbot(0).C & DIVS & S.RStop(0).C & DIVS & S.H & DIVS & S.E & DIVS & S.Fc & DIVS & S.Fy & DIVS
            e = e & S.Fall & DIVS & S.Fmax & DIVS
            Dim dummy As Boolean = False
            ' Three False values are written as fixed fields, so the fields after them keep their
            ' positions.
            e = e & dummy & DIVS & dummy & DIVS & dummy & DIVS
            e = e & S.Ixx & DIVS & S.Iyy & DIVS & S.Mmax & DIVS & S.MyColor.ToArgb & DIVS & S.RSbot(0).N & DIVS & S.RStop(0).N & DIVS

            If S.RSbot(0).R.Name = "" Then S.RSbot(0).R.Name = " "
            If S.RStop(0).R.Name = "" Then S.RStop(0).R.Name = " "
            If S.Rv.Name = "" Then S.Rv.Name = " "
            e = e & S.RSbot(0).R.Ast & DIVS & S.RSbot(0).R.D & DIVS & S.RSbot(0).R.Name & DIVS
            e = e & S.RStop(0).R.Ast & DIVS & S.RStop(0).R.D & DIVS & S.RStop(0).R.Name & DIVS
            e = e & S.Tf & DIVS & S.Tw & DIVS & S.W & Chr(13) & Chr(10)
            e = e & S.ConcMatIndex & DIVS & S.RebarMatIndex & Chr(13) & Chr(10)
            e = e & S.TreatAsSlab & Chr(13) & Chr(10)
            Dim I As Integer
            ' These values are upper bounds, so 0 means a single layer. Example: three top layers
            ' give NLayersTop = 2, which sets UseMultipleLayers to True.
            Dim NLayersTop As Double = S.RStop.GetUpperBound(0)
            Dim NLayersBot As Double = S.RSbot.GetUpperBound(0)
            S.nLtop = CInt(NLayersTop)
            S.nLbot = CInt(NLayersBot)
            If NLayersTop > 0 Or NLayersBot > 0 Then
                S.UseMultipleLayers = True
            Else
                S.UseMultipleLayers = False
            End If

            e = e & NLayersTop & DIVS & NLayersBot & DIVS & S.UseMultipleLayers & Chr(13) & Chr(10)
            For I = 0 To CInt(NLayersTop)
                e = e & S.RStop(I).C & DIVS & S.RStop(I).R.Name & DIVS & S.RStop(I).R.Ast & DIVS & S.RStop(I).R.D & DIVS & S.RStop(I).N & DIVS & S.RStop(I).Ast & Chr(13) & Chr(10)
            Next I


            For I = 0 To CInt(NLayersBot)
                e = e & S.RSbot(I).C & DIVS & S.RSbot(I).R.Name & DIVS & S.RSbot(I).R.Ast & DIVS & S.RSbot(I).R.D & DIVS & S.RSbot(I).N & DIVS & S.RSbot(I).Ast & Chr(13) & Chr(10)
            Next I
            ' Each version-gated block is written only for MyVER at or above its threshold. The
            ' blocks come in a fixed order: spacing per layer at 12.09, the shear bar and Sh/Sv,
            ' T-section data at 12.01, user rebars at 12.41, then steel beams at 12.76.
            If MyVER >= 12.09 Then
                For I = 0 To CInt(NLayersTop)
                    e = e & S.RStop(I).UseSpacing & DIVS & S.RStop(I).Space & Chr(13) & Chr(10)
                Next I
                For I = 0 To CInt(NLayersBot)
                    e = e & S.RSbot(I).UseSpacing & DIVS & S.RSbot(I).Space & Chr(13) & Chr(10)
                Next I
            End If
            e = e & S.Rv.Ast & DIVS & S.Rv.D & DIVS & S.Rv.Name & Chr(13) & Chr(10)
            e = e & S.Sh & DIVS & S.Sv & Chr(13) & Chr(10)
            If MyVER >= 12.01 Then
                e = e & S.Tsection_DefineSideBars & DIVS & S.Tsection_HasInnerFlangeReinf & DIVS & S.Tsection_UseWeb2ndLayer & Chr(13) & Chr(10)
                e = e & S.Tsection_RBspace & Chr(13) & Chr(10)
                e = e & RebarToString(S.Tsection_RBside, DIVS)
                e = e & ReinforcementLayerToString(S.Tsection_Web2ndLayer, DIVS)
                e = e & ReinforcementLayerToString(S.Tsection_InnerFlange, DIVS)

            End If
            If MyVER >= 12.41 Then
                e = e & S.UserRebarsToString(S, MyVER, DIVS)
            End If
            If MyVER >= 12.76 Then
                e = e & S.Dinside & Chr(13) & Chr(10)
                e = e & S.HasSteelBeams & DIVS & S.SteelSecHasConc & Chr(13) & Chr(10)
                ' The count minus one is written, so -1 means that no beam records follow.
                Dim nSB As Integer = S.SteelBMS.Count - 1
                e = e & nSB & Chr(13) & Chr(10)
                If nSB >= 0 Then
                    For J As Integer = 0 To nSB
                        e = e & S.PositionedSteelBeamToString(DIVS, S.SteelBMS(J), MyVER)
                    Next J
                End If
            End If

        End Sub

        ''' <summary>
        ''' A Nothing layer is replaced by a new default before writing. Because R is ByRef, the
        ''' caller's variable receives that new object as well. The rebar text comes first, then one
        ''' DIVS-separated line ending in CRLF.
        ''' </summary>
        Public Function ReinforcementLayerToString(ByRef R As ReinforcementLayer, ByRef DIVS As String) As String
            If R Is Nothing Then
                R = New ReinforcementLayer()
            End If
            Dim txt As String
            txt = RebarToString(R.R, DIVS)
            txt = txt & R.IsCircular & DIVS & R.nBars & DIVS & R.Placement & DIVS & R.RA & DIVS & R.X1 & DIVS & R.X2 & DIVS & R.Y1 & DIVS & R.Y2 & Chr(13) & Chr(10)
            Return txt
        End Function
        ''' <summary>
        ''' Reads fields in the order ReinforcementLayerToString writes them, passing the same ByRef
        ''' nST to every read. The last field is taken up to Chr(13) rather than DIVS, matching the
        ''' line ending written by the writer.
        ''' </summary>
        Public Sub ReinforcementLayerFromString(ByRef e As String, ByRef nST As Integer, ByRef R As ReinforcementLayer, ByRef DIVS As String)
            If R Is Nothing Then
                R = New ReinforcementLayer()
            End If
            RebarFromString(e, R.R, DIVS, nST)
            R.IsCircular = CBool(GetTextToCharNew(e, nST, DIVS))
            R.nBars = CInt(GetTextToCharNew(e, nST, DIVS))
            R.Placement = CInt(GetTextToCharNew(e, nST, DIVS))
            R.RA = CDbl(GetTextToCharNew(e, nST, DIVS))
            R.X1 = CDbl(GetTextToCharNew(e, nST, DIVS))
            R.X2 = CDbl(GetTextToCharNew(e, nST, DIVS))
            R.Y1 = CDbl(GetTextToCharNew(e, nST, DIVS))
            R.Y2 = CDbl(GetTextToCharNew(e, nST, Chr(13)))
        End Sub

        ''' <summary>
        ''' Writes the beam's x, y and IsInternal on one line, then has SteelBeamToString append the
        ''' beam itself to the same text, so position always comes before the beam data.
        ''' </summary>
        Public Function PositionedSteelBeamToString(ByRef DIVS As String, ByRef BM As PositionedSteelBeam, ByRef MyVER As Double) As String
            Dim tt As String

            tt = BM.x & DIVS & BM.y & DIVS & BM.IsInternal & Chr(13) & Chr(10)
            SteelBeamToString(tt, BM.BM, DIVS, MyVER)
            Return tt
        End Function
    End Class

End Module
