' Sizes tiebacks by the geotechnical check and computes anchor pull-out resistance. The redesign
' routine collects the supports that share one tieback Index into RED_SP and finds the stage and
' support with the largest StressCheckGEO. It runs Tieback_GEO_Redesign on that governing support,
' copies its rounded fixed length to every collected support, and then re-runs
' Update_SupportDesign for each active stage. Tieback_R splits the fixed length into nF segments
' and gets the unit resistance at each node from tf_R. It then iterates a load-transfer scheme
' until the computed head displacement matches dx.
Partial Module MOD_Tiebacks
    Partial Public Class Tieback

        ''' <summary>
        ''' Returns True when at least one Update_SupportDesign call finishes without an exception.
        ''' A support that sits on the right wall (UseRightWall with both WallIndex and WallIndexEnd
        ''' &gt;= 0) skips all work and returns False.
        ''' </summary>
        Public Shared Function Redesign_TiebackSupportGEOSingleDS(ByRef nSP As Integer, ByRef nDS As Integer, ByRef TB() As Tieback, ByRef MyB As Boring, ByRef MyI As ProjectInformation, ByRef RED_SP() As Integer, ByRef MySoils As List(Of Soil),
                               ByRef DS As DesignSection, ByRef OptionRedesignLevel As Boolean, ByRef OptionRedesignLinked As Boolean, ByRef P3 As Project3D_Deep) As Boolean

            Dim i, j, m_SP, Sli_Real, LastCodeUsedType As Integer
            Dim tempUserCode As General_SoilCode
            tempUserCode = New General_SoilCode(0)
            Dim SupportRedesigned As Boolean = False
            Dim FilePath, ErrSTR As String
            ErrSTR = Chr(9)
            Dim f3 As Double
            Dim SoilCodeAt_B As Integer
            Dim totREqUsed As Double
            Dim Tieback_IndexOfMaxCapacity As Integer
            Dim SupWallIndex As Integer

            ' Supports that share this Index refer to the same TB entry, so they are grouped and
            ' redesigned together.
            Dim I_sp As Integer = DS.Supports(nSP).Index

            ' numOf starts at -1, so the first ReDim Preserve gives RED_SP one slot; RED_SP is
            ' ByRef, so the caller receives the collected indices.
            Dim numOf As Integer = -1
            If Not DS.UseRightWall OrElse Not (DS.Supports(nSP).WallIndex >= 0 And
                                               DS.Supports(nSP).WallIndexEnd >= 0) Then
                '□□□□
                ' Redesign_TiebackSupportGeo 
                If OptionRedesignLinked Then
                    totREqUsed = DS.Supports(nSP).StressCheckMaxGEO
                    LastCodeUsedType = DS.Supports(nSP).iSTmaxGEO
                    numOf += 1 : ReDim Preserve RED_SP(numOf) : RED_SP(numOf) = nSP
                End If
                ' With level mode off, every left-wall tieback sharing I_sp is collected. With it
                ' on, only nSP itself qualifies.
                If Not OptionRedesignLevel Then
                    Try
                        For i = 0 To DS.Supports.Count - 1
                            If DS.Supports(i).Type = SupportType.Tieback Then
                                If Not DS.UseRightWall OrElse Not (DS.Supports(i).WallIndex >= 0 And
                                                                   DS.Supports(i).WallIndexEnd >= 0) Then
                                    If I_sp = DS.Supports(i).Index Then
                                        numOf += 1 : ReDim Preserve RED_SP(numOf) : RED_SP(numOf) = i
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        For i = 0 To DS.Supports.Count - 1
                            If DS.Supports(i).Type = SupportType.Tieback And i = nSP Then
                                If Not DS.UseRightWall OrElse Not (DS.Supports(i).WallIndex >= 0 And
                                                                   DS.Supports(i).WallIndexEnd >= 0) Then
                                    numOf += 1 : ReDim Preserve RED_SP(numOf) : RED_SP(numOf) = i
                                End If
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                End If

                ' Stages run 0 to GetNumberOfStages() inclusive, and only a strictly larger value
                ' replaces the maximum, so ties keep the first found. Example: support 3 peaking
                ' at 0.8 in stage 2 and support 5 at 1.1 in stage 4 give index 5 and stage 4.
                totREqUsed = 0.0#
                For i = 0 To RED_SP.GetUpperBound(0)
                    For j = 0 To DS.GetNumberOfStages()
                        If DS.Supports(RED_SP(i)).StressCheckGEO(j) > totREqUsed Then
                            totREqUsed = DS.Supports(RED_SP(i)).StressCheckGEO(j)
                            Tieback_IndexOfMaxCapacity = RED_SP(i)
                            LastCodeUsedType = j
                        End If
                    Next
                Next

                Dim LastCode_fx = DS.Supports(Tieback_IndexOfMaxCapacity).Fx(LastCodeUsedType)

                '□□□□
                ' Recupera l'indice di soil in corrispondenza del Muro
                '□□□□

                If Math.Abs(totREqUsed) > 0.0# Then
                    ' Reached only for a nonzero governing check; otherwise the lengths are left
                    ' as they are and f3 is never set.
                    Dim LastSupportIndex As Integer = DS.Supports(Tieback_IndexOfMaxCapacity).WallIndex
                    ' With multiple codes on the first stage's first section, the first flagged
                    ' code supplies the soil code index; otherwise SoilCodeAt_B keeps its default
                    ' of 0.
                    If (DS.Staging(0).S(0).UseMultipleCodes) Then
                        For i = 0 To DS.Staging(0).S(0).MultCode.Count - 1
                            If DS.Staging(0).S(0).Mult_Codes(i) Then
                                SoilCodeAt_B = DS.Staging(0).S(0).MultCode(i).UserCodeIndex : Exit For
                            End If
                        Next
                    End If
                    ' tempUserCode must be filled for the governing stage before the redesign call
                    ' reads it.
                    DS.Return_TempUserCode(LastCodeUsedType, SoilCodeAt_B, tempUserCode)

                    ' Uses the governing support, its TB entry via Index, and the wall data at its
                    ' WallIndex.
                    Tieback_GEO_Redesign(DS.Supports(Tieback_IndexOfMaxCapacity), LastCodeUsedType, TB(DS.Supports(Tieback_IndexOfMaxCapacity).Index),
                                         DS.Staging(DS.Supports(Tieback_IndexOfMaxCapacity).WallIndex).S, MyB, DS.Staging(LastSupportIndex).MyWall, MyI, True, MySoils,
                                         tempUserCode, DS, DS.UseCustomLineMode, DS.Staging(LastSupportIndex).Wres, P3)

                    ' Rounded to 3 decimals, e.g. 12.34567 becomes 12.346, and shared by the whole
                    ' group.
                    f3 = System.Math.Round(DS.Supports(Tieback_IndexOfMaxCapacity).Lfix, 3)
                End If
                '■■■■
                ' Fine verifica per GEO
                '■■■■

                '□□□□
                ' Ridimensiona Geo TIE BACK
                '□□□□
                For i = 0 To RED_SP.GetUpperBound(0)
                    ' Same soil-code selection as for the governing stage.
                    If (DS.Staging(0).S(0).UseMultipleCodes) Then
                        For j = 0 To DS.Staging(0).S(0).MultCode.Count - 1
                            If DS.Staging(0).S(0).Mult_Codes(j) Then
                                SoilCodeAt_B = DS.Staging(0).S(0).MultCode(j).UserCodeIndex : Exit For
                            End If
                        Next
                    End If
                    ' The guard matters because f3 is unassigned when no positive check was found.
                    If Math.Abs(totREqUsed) > 0.0# Then DS.Supports(RED_SP(i)).Lfix = f3
                    m_SP = RED_SP(i)
                    ' Each stage where the support is active gets its own soil code and a fresh
                    ' design update.
                    For j = 0 To DS.GetNumberOfStages()
                        If DS.Supports(m_SP).IsActive(j) Then
                            DS.Return_TempUserCode(j, SoilCodeAt_B, tempUserCode)

                            SupWallIndex = DS.Supports(m_SP).WallIndex

                            ' A failure in one stage is swallowed, leaves SupportRedesigned
                            ' unchanged and does not stop the later stages.
                            Try
                                Update_SupportDesign(j, DS.Supports, DS.Staging(SupWallIndex).MyWall, MyB, MyI.UnitSystem, MySoils, tempUserCode, DS, Sli_Real, DS.UseCustomLineMode, m_SP, FilePath, ErrSTR, P3)
                                SupportRedesigned = True
                            Catch ex As Exception
                                j = j
                            End Try
                            ' Restores m_SP from RED_SP so every stage of this support uses the
                            ' same index.
                            m_SP = RED_SP(i)
                        End If
                    Next
                Next
            End If
            Return SupportRedesigned
        End Function

        ''' <summary>
        ''' Returns the first index whose Type, RebarMatIndex, Dfix and Afree all equal TB0's, using
        ''' exact Double equality. Returns -1 for a Nothing array or when nothing matches.
        ''' </summary>
        Public Function ReturnTiebackMatchingIndex(ByRef TB0 As Tieback, ByRef TB() As Tieback) As Integer
            If TB Is Nothing Then
                ReturnTiebackMatchingIndex = -1
            Else
                For i = 0 To TB.GetUpperBound(0)
                    If TB0.Type = TB(i).Type AndAlso TB0.RebarMatIndex = TB(i).RebarMatIndex AndAlso
                            TB0.Dfix = TB(i).Dfix AndAlso TB0.Afree = TB(i).Afree Then
                        Return i
                    End If
                Next
                ReturnTiebackMatchingIndex = -1
            End If
        End Function
        ''' <summary>
        ''' Only tiebacks whose AllSTR exceeds 1.0 are reset from DS(0)'s allowable steel code. Fmax
        ''' is rebuilt from the ultimate code's Rtb and Fall from the new AllSTR, each rounded to 2
        ''' decimals. Any exception ends the loop silently, so later tiebacks stay unchanged.
        ''' </summary>
        Public Sub RecheckTiebackCapacity(ByRef DS() As DesignSection, ByRef P3 As Project3D_Deep)
            Try
                With P3

                    For i = 0 To .Tiebacks.GetUpperBound(0)
                        If .Tiebacks(i).AllSTR > 1.0# Then
                            .Tiebacks(i).AllSTR = SteelCodes(DS(0).MySupportSteelCodeALL).Rtb
                            .Tiebacks(i).Fmax = Math.Round(.Tiebacks(i).TiebackFmax(DS(0).ProjectInfo, SteelCodes(DS(0).MySupportSteelCodeULT).Rtb), 2)
                            .Tiebacks(i).Fall = Math.Round(.Tiebacks(i).TiebackFmax(DS(0).ProjectInfo, .Tiebacks(i).AllSTR), 2)
                        End If
                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub

        '□□□□
        ' Funzione: Tieback_R
        ' Scopo: Verifica della fondazione a resistenza
        Public Function Tieback_R(ByVal MyN As Integer, ByVal dx As Double, ByRef MyTB As Support, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData,
                                  ByVal MyB As Boring, ByVal nF As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean,
                                  ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep) As Double

            ' OutVal stays 0 for supports that are not tiebacks, because the whole computation is
            ' skipped.
            Dim OutVal, S_x, Qell As Double

            Dim i, codeLayIndex As Integer
            ' Arrays of size nF+1 hold nodes 0..nF along the fixed length, with node 0 at its
            ' start.
            Dim x(nF) As Double
            Dim Y(nF) As Double
            Dim up(nF) As Double
            Dim O(nF) As Double

            Dim Volumes(nF) As Double
            Dim VolumeI(nF) As Double
            Dim F(nF) As Double
            Dim Fi(nF) As Double
            Dim Fold(nF) As Double
            Dim dF(nF) As Double
            Dim HStar(nF) As Double
            Dim hS(nF) As Double
            Dim Rupt(nF) As Double
            Dim TD(nF) As Double
            Dim Dis_Sol As New Soil(False)
            Dim Dis_Sol_B As New Soil(False)
            Dim J As Integer

            Dim BetaR As Double = MyTB.Angle * Math.PI / 180.0#
            Dim conv As Double = 12.0#
            ' conv comes from the project's ConvLD; the literal 12 is always overwritten.
            conv = DS.ProjectInfo.ConvLD
            Dim convs As Double = 1.0# / DS.ProjectInfo.ConvC
            Dim itmax As Integer
            Dim toll1, dz0, deltaLfix, deltaQ, zini, toll2, Qi, ValC, ValA As Double
            Dim iter, iterF As Integer

            Dim Momento_Fondazione_ini As Double
            Dim MOM As Double

            If MyTB.Type = SupportType.Tieback Then
                ' Node 0 lies Lfree back along the inclination from the head. Example: Lfree 5 at
                ' 30° gives x0 = X - 4.330 and y0 = Z - 2.5.
                x(0) = MyTB.X - (MyTB.Lfree * Math.Cos(BetaR))
                Y(0) = MyTB.Z - (MyTB.Lfree * Math.Sin(BetaR))
                ' Segment length, e.g. Lfix 10 and nF 20 give 0.5.
                dz0 = MyTB.Lfix / nF
                O(0) = P3.Tiebacks(MyTB.Index).Dfix / conv
                If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, x(0), DS, MyB, MySoils, P3)
                With Me
                    SoilAt_XYZ(MyN, x(0), Y(0), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3)
                    codeLayIndex = LayerAt_XYZ(MyN, x(0), Y(0), MyST, MyB, DS, False)
                    ' A point outside every layer gives zero resistance and leaves HStar at 0.
                    If codeLayIndex >= 0 Then
                        Fi(0) = tf_R(MyN, x(0), Y(0), MyTB.Angle, O(0), MyST, GWT, MyB, MyU, MySoils, tempUserCode, DS, False, UseSlopeCodeB, P3)
                        ' HStar is E/(2(1+v)), and hS = 1/2^m; for example m = 0.5 gives hS ≈
                        ' 0.707.
                        HStar(0) = MySoils(MyB.MyLayerIndex(codeLayIndex)).E / (2.0# * (1.0# + MySoils(MyB.MyLayerIndex(codeLayIndex)).v))
                        Rupt(0) = MySoils(MyB.MyLayerIndex(codeLayIndex)).m ' Coeff ass Non linear behaviour
                        hS(0) = 1.0# / (2 ^ Rupt(0))
                    Else
                        Fi(0) = 0.0
                        hS(0) = 0.0
                        Rupt(0) = 1.0
                    End If
                End With
                For i = 1 To nF
                    x(i) = x(0) - dz0 * Math.Cos(BetaR) * i
                    Y(i) = Y(0) - dz0 * Math.Sin(BetaR) * i
                    O(i) = O(0)
                    If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, x(i), DS, MyB, MySoils, P3)
                    With Me
                        SoilAt_XYZ(MyN, x(i), Y(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
                        codeLayIndex = LayerAt_XYZ(MyN, x(i), Y(i), MyST, MyB, DS, False)
                        If codeLayIndex >= 0 Then
                            Fi(i) = tf_R(MyN, x(i), Y(i), MyTB.Angle, P3.Tiebacks(MyTB.Index).Dfix, MyST, GWT, MyB, MyU, MySoils, tempUserCode, DS, False, UseSlopeCodeB, Project3D)
                            HStar(i) = MySoils(MyB.MyLayerIndex(codeLayIndex)).E / (2.0# * (1.0# + MySoils(MyB.MyLayerIndex(codeLayIndex)).v))
                            Rupt(i) = MySoils(MyB.MyLayerIndex(codeLayIndex)).m
                            hS(i) = 1.0# / (2 ^ Rupt(i))
                        Else
                            Fi(i) = 0.0
                            hS(i) = 0.0
                            Rupt(i) = 1.0
                        End If


                    End With
                Next i

                ' The starting node-0 displacement is dx/20. toll1 = 4·conv normalises
                ' displacement by diameter, toll2 = Lfree·conv feeds the free-length elongation,
                ' and ValA and ValC are the 2% tolerances for force and displacement.
                itmax = 20
                deltaLfix = dx / itmax
                toll1 = 4.0 * conv
                toll2 = MyTB.Lfree * conv
                ValC = 0.02
                ValA = 0.02
                iterF = 0.0#
                iter = 0
                ' MOM sums π·dz0·(Fi·O at both segment ends) over every segment and is used as the
                ' cap on the head force.
                For J = 0 To nF - 1
                    MOM = MOM + dz0 * Math.PI * (Fi(J) * O(J) + Fi(J + 1) * O(J + 1))
                Next J

                Momento_Fondazione_ini = -2000
                ' S_x and Qell are both Afree·Efree, the free-length axial stiffness.
                S_x = P3.Tiebacks(MyTB.Index).Afree * P3.Tiebacks(MyTB.Index).Efree
                Qell = P3.Tiebacks(MyTB.Index).Afree * P3.Tiebacks(MyTB.Index).Efree

                ' Node-0 displacement starts at dx/20 and is then divided by O(0)·toll1.
                Volumes(0) = deltaLfix
                VolumeI(0) = Volumes(0) / (O(0) * toll1)

                Try
                    ' Mobilised friction is hS·Fi·(VolumeI/(0.5·Fi/HStar))^m, capped at Fi; if the
                    ' expression throws, F is zero.
                    F(0) = hS(0) * Fi(0) * ((VolumeI(0) / (0.5 * Fi(0) / HStar(0))) ^ Rupt(0))
                    F(0) = Math.Min(Fi(0), F(0))
                Catch ex As Exception
                    F(0) = 0.0#
                End Try
                ' F(1) is still 0 here, so only node 0 contributes to the first head force.
                dF(0) = dF(0) + Math.PI * (F(0) * O(0) + F(1) * O(1)) * dz0


                Fold(0) = dF(0)
' Inner iteration start; the outer loop re-enters here with iter reset.
FOR_I1:
                iter = iter + 1

                ' Marches toward the tip: each node's displacement is the previous one minus the
                ' elastic shortening force·dz0·conv/(A·E). For positive displacement, segment
                ' friction is subtracted from the force, floored at 0. Zero displacement stops the
                ' march. Negative displacement scales the previous force by the still-moving
                ' fraction, e.g. 0.004 then -0.001 gives ×0.75, and stops.
                For i = 1 To nF
                    Qi = dF(i - 1) * dz0 * conv / S_x
                    Volumes(i) = Volumes(i - 1) - Qi
                    If Volumes(i) > 0.0 Then
                        Try
                            VolumeI(i) = Volumes(i) / (O(i) * toll1)
                            F(i) = hS(i) * Fi(i) * ((VolumeI(i) / (0.5 * Fi(i) / HStar(i))) ^ Rupt(i))
                            F(i) = Math.Min(Fi(i), F(i))
                            dF(i) = dF(i - 1) - Math.PI * (F(i) * O(i) + F(i - 1) * O(i - 1)) * dz0
                            dF(i) = Math.Max(dF(i), 0.0)
                        Catch ex As Exception
                            F(i) = 0.0
                        End Try
                    ElseIf Volumes(i) = 0.0 Then
                        Exit For
                    ElseIf Volumes(i) < 0.0 Then
                        Try
                            dF(i - 1) = dF(i - 1) * ((Volumes(i - 1) - Math.Abs(Volumes(i))) / Volumes(i - 1))
                        Catch ex As Exception
                            dF(i - 1) = dF(i - 1)
                        End Try
                        Exit For
                    End If
                Next i

                ' Rebuilds the forces from the tip back to the head by adding each segment's
                ' friction to dF(i+1).
                For i = nF - 1 To 0 Step -1
                    dF(i) = dF(i + 1) + Math.PI * (F(i) * O(i) + F(i + 1) * O(i + 1)) * dz0
                Next i

                ' A head force above MOM is clamped. A force within ±2% of the previous one is
                ' accepted. Otherwise the inner loop repeats; after 100 iterations it falls
                ' through to the displacement check.
                If dF(0) > MOM Then
                    dF(0) = MOM
                    Fold(0) = dF(0)
                ElseIf dF(0) >= (1.0 - ValA) * Fold(0) And dF(0) <= (1.0 + ValA) * Fold(0) Then
                    Fold(0) = dF(0)
                Else
                    If iter > 100 Then
                        OutVal = Momento_Fondazione_ini
                    Else
                        Fold(0) = dF(0)
                        GoTo FOR_I1
                    End If
                End If

                ' Head displacement is the node-0 displacement plus the free-length elongation
                ' Fold·toll2/Qell. Example: dx 0.020 and zini 0.0195 give deltaQ 0.0005, which
                ' exceeds 0.02·dx = 0.0004, so iteration continues.
                iterF = iterF + 1
                Qi = Fold(0) * toll2 / Qell
                zini = Volumes(0) + Qi
                deltaQ = dx - zini
                If Math.Abs(deltaQ) <= ValC * dx Then ' Custom ErrorAccepted
                    OutVal = Fold(0)
                    GoTo FINE
                ElseIf zini > 0.0 Then
                    ' For positive zini this scales Volumes(0) by dx/zini; otherwise it adds a
                    ' third of the gap.
                    Volumes(0) = Volumes(0) + (deltaQ * Volumes(0) / zini)
                    dF(0) = dF(0) + (dF(0) * ((deltaQ - Volumes(0)) / zini))
                    Fold(0) = dF(0)
                Else
                    Volumes(0) = Volumes(0) + deltaQ / 3.0
                    dF(0) = dF(0)
                End If

                Fold(0) = dF(0)
                VolumeI(0) = Volumes(0) / (O(0) * toll1)
                Try
                    F(0) = hS(0) * Fi(0) * ((VolumeI(0) / (0.5 * Fi(0) / HStar(0))) ^ Rupt(0))
                    F(0) = Math.Min(Fi(0), F(0))
                Catch ex As Exception
                    F(0) = 0.0#
                End Try
                ' After 100 outer iterations the last force is returned as it stands.
                If iterF > 100 Then
                    OutVal = Fold(0)
                    GoTo FINE
                Else
                    iter = 0
                    GoTo FOR_I1
                End If
            End If
FINE:
            Tieback_R = OutVal

        End Function

        ''' <summary>
        ''' Returns unit shaft resistance at (X, Y) for inclination A in degrees.
        ''' </summary>
        Public Function tf_R(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal A As Double, ByVal D As Double, ByRef MyST As Stage,
                             ByRef GWT As GroundWaterStageData, ByVal MyB As Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection,
                             ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep) As Double
            '□□□□
            ' Scopo della funzione:
            '   Restituisce la resistenza del tirante per unità di lunghezza
            '
            ' Ritorno:
            '   Restituisce un numero reale rappresentante la resistenza unitaria
            '   alla quota specificata dagli altri parametri di input
            '
            '□□□□

            Dim AngleRad As Double = A * Math.PI / 180.0#
            Dim AL As Double

            Dim Dis_Sol_B As New Soil(False)
            Dim B, U As Double
            Dim i_B As Integer
            Dim convS As Double = 1000.0#
            convS = 1.0# / DS.ProjectInfo.ConvC


            Dim Ktb As Double

            ' Water elevation and pore pressure at the point are passed into MOD_SVE.SVE, whose
            ' result AL drives the normal stress.
            B = Water_EL(MyN, GWT, X)
            U = Water_U(MyN, GWT, X, Y, MyU, DS.ProjectInfo, DS)


            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB, MySoils, P3)

            AL = MOD_SVE.SVE(MyN, X, Y, B, U, MyST, MyB, True, MyU, MySoils, DS, True, False, SoilCodes(0), False)

            ' Ricava indice del BoreHole dove si trova il piede Backfill
            '
            Dis_Sol_B = SoilAt_XYZ(MyN, X, Y, MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
            ' Ktb is AL times the layer's Ko, or 0 when the point lies in no layer.
            i_B = LayerAt_XYZ(MyN, X, Y, MyST, MyB, DS, False)

            If (i_B >= 0) Then
                Ktb = AL * MyB.Ko(i_B)
            Else
                Ktb = 0.0#
            End If


            ' The Ktb term is counted twice, so the normal stress is (|AL·cos A| + 2|Ktb·sin
            ' A|)/2. Example: AL 100, Ko 0.5 and FR 30° give 28.87 at both 0° and 90°. Cohesion is
            ' divided by convS = 1/ConvC, i.e. multiplied by ConvC.
            tf_R = (Math.Abs(AL * Math.Cos(AngleRad)) + Math.Abs(Ktb * Math.Sin(AngleRad)) + Math.Abs(Ktb * Math.Sin(AngleRad))) / 2.0# * Math.Tan(Dis_Sol_B.FR * Math.PI / 180.0#) + Dis_Sol_B.c / convS

            Exit Function

        End Function 'tf_R

    End Class
End Module
