' Checks a staged retaining-wall model for inconsistent, missing or non-numeric data, repairs what
' it can in place, and appends one line per finding to the tempECHO report. It first cleans the
' stage surfaces, then brings every per-stage array on surcharges, supports, walebeams and line
' loads to the stage count from GetNumberOfStages. Next come the earthquake, water and wall-index
' settings, then material, soil, boring and wall-section data in the P3 project. Several repairs
' stop to ask the user through MsgBox, so the method is interactive. The last step hands the model
' to a chain of Examine* helpers whose text is added to the same report.
Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        ''' <summary>
        ''' tempECHO receives the report text. CheckGlobalB switches on the project-wide checks of
        ''' P3 materials, soils, borings and wall sections. P3 is the project whose sections and
        ''' soils are read and may be changed in place.
        ''' </summary>
        Public Sub CheckModelIntegrity(ByRef tempECHO As String, ByRef CheckGlobalB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' The report is cleared first, so it only holds findings from this call.
            tempECHO = ""
            ' With On Error Resume Next, a statement that raises an error is skipped and execution
            ' continues at the next one. One bad array or missing section therefore does not stop
            ' the remaining checks. A skipped repair also leaves its value unchanged and may still
            ' write its report line.
            On Error Resume Next
            Dim Nact As Integer
            Dim ii As Integer
            Dim jj As Integer
            Dim ia As Integer
            Dim ib As Integer
            Dim ibb As Integer
            Dim ic As Integer
            Dim ie As Integer
            Dim jsupp As Integer
            Dim iw As Integer
            Dim jw As Integer
            Dim ik As Integer
            Dim iel As Integer
            Dim JJa As Boolean
            Dim mess As String
            Dim caption As String
            Dim TiebacksFound As Boolean
            'ii counts the number of points where the error was corrected
            ii = 0

            ' Nact is the highest stage index and the required upper bound of every per-stage
            ' array below. For example, Nact = 4 means stages 0 to 4, so five entries.
            Nact = GetNumberOfStages()

            ' For each stage, consecutive duplicate points are removed from the left and right
            ' surfaces of Staging(0). When a right wall is used, Staging(1) is also cleaned and
            ' kept in step with them.
            For i = 0 To Nact
561:
                'jj count points on each side
                ia = Staging(0).S(i).SurfaceL.GetUpperBound(0)
                ' The loop stops at ia - 1 because each point is compared with the next one. An
                ' array with a single point (upper bound 0) makes no comparisons.
                For jj = 0 To ia - 1
                    ' A point is a duplicate only when both X and Y exactly equal those of the
                    ' next point. Points that differ by any rounding are kept.
                    If Staging(0).S(i).SurfaceL(jj).X = Staging(0).S(i).SurfaceL(jj + 1).X _
                        And Staging(0).S(i).SurfaceL(jj).Y = Staging(0).S(i).SurfaceL(jj + 1).Y Then
                        ii = ii + 1
                        ' The later point of the pair (jj + 1) is passed for erasing, so the first
                        ' occurrence stays. True selects the left surface, and the right-surface
                        ' calls below pass False.
                        Erase_SurfacePoint(Staging(0).S(i), jj + 1, True)
                        ' Jumping back to label 561 rereads the upper bound and rescans from index
                        ' 0. The scan ends only after a full pass finds no equal neighbours.
                        ' Example: (0,0),(0,0),(0,0),(5,2) takes two removals, both at index 1,
                        ' and adds 2 to ii.
                        GoTo 561
                    End If
                Next jj
562:
                ' The same restart-on-removal scan is applied to the right surface of Staging(0),
                ' using label 562.
                ia = Staging(0).S(i).SurfaceR.GetUpperBound(0)
                For jj = 0 To ia - 1
                    If Staging(0).S(i).SurfaceR(jj).X = Staging(0).S(i).SurfaceR(jj + 1).X _
                        And Staging(0).S(i).SurfaceR(jj).Y = Staging(0).S(i).SurfaceR(jj + 1).Y Then
                        ii = ii + 1
                        Erase_SurfacePoint(Staging(0).S(i), jj + 1, False)
                        GoTo 562
                    End If
                Next jj
                ' With a right wall, the left surface of Staging(1) must mirror the right surface
                ' of Staging(0) at every stage.
                If UseRightWall = True Then
563:
                    'For righ soil surface =Left wall surface at stages>0
                    ib = Staging(0).S(i).SurfaceR.GetUpperBound(0)
                    ic = Staging(1).S(i).SurfaceL.GetUpperBound(0)
                    ' The copy is made only when the upper bounds differ. Example: SurfaceR has
                    ' bound 5 and SurfaceL has bound 3, so SurfaceL is redimensioned to bound 5
                    ' and filled index for index. Arrays of equal length are not compared value by
                    ' value.
                    If ib < ic Or ib > ic Then
                        ReDim Staging(1).S(i).SurfaceL(ib)
                        For ibb = 0 To ib
                            Staging(1).S(i).SurfaceL(ibb) = Staging(0).S(i).SurfaceR(ibb)
                        Next ibb
                    End If

                    ic = Staging(1).S(i).SurfaceL.GetUpperBound(0)
                    ' Duplicates in the mirrored surface are searched after the copy, so both
                    ' arrays start from the same points.
                    For jj = 0 To ic - 1
                        If Staging(1).S(i).SurfaceL(jj).X = Staging(1).S(i).SurfaceL(jj + 1).X _
                            And Staging(1).S(i).SurfaceL(jj).Y = Staging(1).S(i).SurfaceL(jj + 1).Y Then
                            ii = ii + 1
                            Erase_SurfacePoint(Staging(1).S(i), jj + 1, True)
                            ' The same index is erased in Staging(1) left and Staging(0) right, so
                            ' the two surfaces stay index-aligned after each removal.
                            Erase_SurfacePoint(Staging(0).S(i), jj + 1, False)
                            ' ic holds the upper bound read before this loop. When it is 2, the
                            ' loop exits after a single removal instead of jumping back to label
                            ' 563.
                            If ic <> 2 Then
                                GoTo 563
                            Else
                                Exit For
                            End If
                        End If
                    Next jj

564:
                    ' The right surface of Staging(1) has no mirror partner, so only that array is
                    ' erased from.
                    ic = Staging(1).S(i).SurfaceR.GetUpperBound(0)
                    For jj = 0 To ic - 1
                        If Staging(1).S(i).SurfaceR(jj).X = Staging(1).S(i).SurfaceR(jj + 1).X _
                            And Staging(1).S(i).SurfaceR(jj).Y = Staging(1).S(i).SurfaceR(jj + 1).Y Then
                            ii = ii + 1
                            Erase_SurfacePoint(Staging(1).S(i), jj + 1, False)
                            If ic <> 2 Then
                                GoTo 564
                            Else
                                ' With three points, the scan stops after one removal instead
                                ' of restarting.
                                Exit For
                            End If
                        End If
                    Next jj
                End If

            Next i
            ' Duplicates found by ExamineDoublePointsInSurfaces are added to this method's own
            ' count, so both sources give one report line.
            ii = ii + ExamineDoublePointsInSurfaces()

            ' A single summary line reports the total number of removed points. Nothing is written
            ' when none were found.
            If ii >= 1 Then
                tempECHO = tempECHO + CType(ii, String) & " identical surface points were found. Issue fixed identical points deleted." & vbNewLine
            End If
            ' The bitmap refresh flag is set on every call, whether or not anything changed.
            UpdateBitmapsNow = True

            'deals with SURCHARGES
            If Surcharges.Count <> 0 Then
                ' Each surcharge must hold exactly Nact + 1 per-stage entries in Q.
                ia = Surcharges.Count - 1
                For ib = 0 To ia
                    ic = Surcharges(ib).Q.Count - 1
                    ' The Q.Count - 1 must equal Nact. Example: Nact = 4 with three Q entries
                    ' gives ic = 2, so ReDim_SurchargeNstages is called with Nact and the mismatch
                    ' is reported.
                    If ic < Nact Or ic > Nact Then
                        ReDim_SurchargeNstages(Surcharges(ib), Nact)
                        tempECHO = tempECHO + "Surcharges: Difference between number of stages and active stages." _
                            & "Issue fixed" & vbNewLine
                    End If

                    For i = 0 To Nact
                        ' The sign check applies only to surcharges that are not on a wall and are
                        ' field or surface loads. Each stage's side values are read through Qz(0,
                        ' i) and Qz(1, i). A negative value is written back as positive into qZ1
                        ' or qZ2, so -10 becomes 10.
                        If Surcharges(ib).IsOnWall = False Then 'only if the load is not on walls
                            If Surcharges(ib).IsFieldSurcharge = True Or Surcharges(ib).IsSurface = True Then
                                If Surcharges(ib).Qz(0, i) < 0 Then
                                    tempECHO = tempECHO + "left side direction of surcharge " + CStr(ib) + " was negative and is corrected" & vbNewLine
                                    Surcharges(ib).Q(i).qZ1 = -Surcharges(ib).Qz(0, i)
                                End If
                                If Surcharges(ib).Qz(1, i) < 0 Then
                                    tempECHO = tempECHO + "right side direction of surcharge " + CStr(ib) + " was negative and is corrected" & vbNewLine
                                    Surcharges(ib).Q(i).qZ2 = -Surcharges(ib).Qz(1, i)
                                End If
                            End If
                        End If
                    Next
                Next
            End If

            'New For V4.8 examine that a wall pointer is not higher than the number of wall sections

            For iw = 0 To GetNumberOfWalls()
                ' The index returned by MyWallIndex(iw) is compared with the last valid index of
                ' P3.WallSections. When it is past the end, Staging(iw).MyWall.MyWallIndex is
                ' reset to 0.
                iel = MyWallIndex(iw)
                If iel > P3.WallSections.GetUpperBound(0) Then
                    Staging(iw).MyWall.MyWallIndex = 0
                    tempECHO = tempECHO & "The wall index of wall " & CStr(iw) & "was greater than the number of wall sections. Property reset to 0. " & vbNewLine
                End If
            Next iw

            ' The model itself, the report and the project are passed on, and
            ' WallElementsIntegrityCheck appends its own lines to tempECHO.
            WallElementsIntegrityCheck(Me, tempECHO, P3)

            ' Visual Basic names ignore case, so iC is the same variable as ic. The NaN resets
            ' come before the zero test below. A NaN acceleration is therefore reported as zero
            ' instead of passing that test, because comparisons with NaN are always False.
            For iC = 0 To Nact
                If Double.IsNaN(Staging(0).S(iC).EQ_ax) = True Then
                    Staging(0).S(iC).EQ_ax = 0
                    tempECHO = tempECHO + "Ax for stage " + CStr(iC) + " had a non numeric value. Issue fixed, the number is reset to zero" & vbNewLine
                End If
                If Double.IsNaN(Staging(0).S(iC).EQ_ay) = True Then
                    Staging(0).S(iC).EQ_ay = 0
                    tempECHO = tempECHO + "Az for stage " + CStr(iC) + " had a non numeric value. Issue fixed, the number is reset to zero" & vbNewLine
                End If
                ' An earthquake switched on with both coefficients at zero prompts the user.
                ' Answering Yes switches the earthquake off for that stage on the left wall and,
                ' when present, on the right wall.
                If Staging(0).S(iC).EQ_Use = True Then
                    If Staging(0).S(iC).EQ_ax = 0 And Staging(0).S(iC).EQ_ay = 0 Then
                        mess = "Ax and Az  for stage " + CStr(iC) + " are zero while an earthquake is applied." & vbNewLine
                        mess = mess + "Would you like to not use an earthquake in this stage?"
                        caption = "Warning: Earthquake analysis settings"
                        If MsgBox(mess, MsgBoxStyle.YesNo, caption) = MsgBoxResult.Yes Then
                            Staging(0).S(iC).EQ_Use = False
                            If UseRightWall = True Then Staging(1).S(iC).EQ_Use = False
                        End If
                    End If
                End If
            Next

            'NEW V4.8: if non linear analysis is used and WATER at stage 0 is set to 2D, water must be reset to simplified 1D flow. FlowNet is allowed only
            ''for serviceability analysis, otheriwse analysis fails very often.
            ' Moreover StreamDir.U and StreamDir.Perm are not used to reset the 2D net
            If UseSprings = True Then
                ' Mode 3 in stage 0 is the 2D flownet named in the message. Its warning goes into
                ' the report before the question, whatever the answer. A Yes switches stage 0 to
                ' mode 2, the simplified 1D flow, on both walls.
                If Staging(0).S(0).Water.Mode = 3 Then
                    caption = "Warning: Water NL Analysis settings"
                    mess = "User assumes water analysis with a 2D flownet in stage 0. "
                    mess = mess + "For non-linear analysis you should use simplified flow or hydrostatic in stage 0." & vbNewLine
                    tempECHO = tempECHO + vbNewLine + mess & vbNewLine
                    mess = mess + "Would you like to switch to simplified 1D flow for stage 0 (otherwise model may not analyze)?"
                    If MsgBox(mess, MsgBoxStyle.YesNo, caption) = MsgBoxResult.Yes Then
                        mess = "User has switched to 1D simplified flow for stage 0"
                        tempECHO = tempECHO + mess & vbNewLine
                        Staging(0).S(0).Water.Mode = 2
                        If UseRightWall = True Then
                            Staging(1).S(0).Water.Mode = 2
                        End If
                    End If
                End If
            End If

            ' Each support is brought to the stage count, given a positive spacing and pointed at
            ' an existing section. Tiebacks, rakers and struts then get their prestress checked.
            If Supports.Count <> 0 Then
                ia = Supports.Count - 1
                For ib = 0 To ia
                    ' IsActive must have upper bound Nact. Otherwise REDIM_Support_Parameters
                    ' resizes the support's per-stage data to Nact.
                    ic = Supports(ib).IsActive.GetUpperBound(0)
                    If ic < Nact Or ic > Nact Then
                        REDIM_Support_Parameters(Nact, Supports(ib))
                        tempECHO = tempECHO + "Support" + CStr(ib) + " : Difference between number of stages and active stages. Issue fixed" & vbNewLine
                    End If
                    ' The test uses <= 0, so a negative spacing is also replaced by 1.0.
                    If Supports(ib).S <= 0 Then
                        tempECHO = tempECHO + "Support" + CStr(ib) + " Horizontal spacing was zero. Issue fixed spacing set to 1" & vbNewLine
                        Supports(ib).S = 1.0
                    End If

                    ' The Type value selects the section list the Index must fall within. Tiebacks
                    ' and slabs are arrays bounded by GetUpperBound, while struts and rakers use
                    ' the Struts collection bounded by Count - 1.
                    jj = Supports(ib).Index 'check for inconsistent support section index selection
                    Select Case Supports(ib).Type
                        Case 0
                            ie = P3.Tiebacks.GetUpperBound(0)
                            ' Example: three tieback sections give ie = 2. An Index of 3 is then
                            ' reset to section 0.
                            If ie < jj Then
                                Supports(ib).Index = 0
                                tempECHO = tempECHO + "Tieback support " + CStr(ib) + " used a tieback section that did not exist. Issue fixed selected tieback section 0." & vbNewLine
                            End If
                        Case 1
                            ie = P3.Struts.Count - 1
                            If ie < jj Then
                                Supports(ib).Index = 0
                                tempECHO = tempECHO + "Raker support " + CStr(ib) + " used a strut section that did not exist. Issue fixed selected strut section 0." & vbNewLine
                            End If
                        Case 2
                            ie = P3.Struts.Count - 1
                            If ie < jj Then
                                Supports(ib).Index = 0
                                tempECHO = tempECHO + "Strut support " + CStr(ib) + " used a strut section that did not exist. Issue fixed selected strut section 0." & vbNewLine
                            End If
                            ' A negative WaleBeamIndexEnd marks a strut on one wall, according to
                            ' the message. That case needs a positive length effectiveness Rfix,
                            ' so zero or less becomes 50.
                            If Supports(ib).WaleBeamIndexEnd < 0 Then
                                If Supports(ib).Rfix <= 0.0 Then
                                    Supports(ib).Rfix = 50
                                    tempECHO = tempECHO + "Strut support " + CStr(ib) + " (on one wall) the user has selected zero length effectiveness (not acceptable). Value set to 50%" & vbNewLine
                                End If
                            End If
                        Case 3
                            ie = P3.Slabs.GetUpperBound(0)
                            If ie < jj Then
                                Supports(ib).Index = 0
                                tempECHO = tempECHO + "Slab support " + CStr(ib) + " used a slab section that did not exist. Issue fixed selected slab section 0." & vbNewLine
                            End If
                            ' This line runs after any reset of Index above, so it reads the
                            ' section actually in use. Example: Bf = 2, ConvDX = 1 and spacing S =
                            ' 1.5 raise S to 2.
                            If P3.Slabs(Supports(ib).Index).Bf * ProjectInfo.ConvDX > Supports(ib).S Then
                                Supports(ib).S = P3.Slabs(Supports(ib).Index).Bf * ProjectInfo.ConvDX
                                tempECHO = tempECHO + "For support " + CStr(ib) + ", the slab width was greater than the support spacing. Issue fixed slab spacing increased to " + CStr(Math.Round(Supports(ib).S, 3)) + ProjectInfo.UnitL & vbNewLine
                            End If
                            ' The same one-wall Rfix rule as for struts applies to slab supports.
                            If Supports(ib).WaleBeamIndexEnd < 0 Then
                                If Supports(ib).Rfix <= 0.0 Then
                                    Supports(ib).Rfix = 50
                                    tempECHO = tempECHO + "Slab support " + CStr(ib) + " (on one wall) the user has selected zero length effectiveness (not acceptable). Value set to 50%" & vbNewLine
                                End If
                            End If
                    End Select

                    ' Types 0 to 2 (tieback, raker and strut in the cases above) get the prestress
                    ' check, and slabs (type 3) are skipped.
                    If Supports(ib).Type < 3 Then ExamineSupportPrestress(Supports(ib), ib, tempECHO)
                Next
            End If


            If WaleBeams.Count <> 0 Then
                ia = WaleBeams.Count - 1
                For jww = 0 To ia
                    jsupp = WaleBeams(jww).IsActive.GetUpperBound(0)
                    If jsupp < Nact Or jsupp > Nact Then
                        ' ReDim Preserve keeps the existing stage flags. Growing the array adds
                        ' default False entries, and shrinking it drops the trailing stages.
                        ReDim Preserve WaleBeams(jww).IsActive(Nact)
                        tempECHO = tempECHO + "Walebeam " + CStr(jww) + " : Difference between number of stages and active stages. Issue fixed" & vbNewLine
                    End If
                Next
            End If

            If LineLoads.Count <> 0 Then
                ia = LineLoads.Count - 1
                For jw = 0 To ia
                    ic = LineLoads(jw).IsActive.GetUpperBound(0)
                    If ic < Nact Or ic > Nact Then
                        ' All four per-stage arrays of a line load are resized together, so each
                        ' stage index stays valid in every one of them.
                        ReDim Preserve LineLoads(jw).IsActive(Nact)
                        ReDim Preserve LineLoads(jw).Z(Nact)
                        ReDim Preserve LineLoads(jw).Px(Nact)
                        ReDim Preserve LineLoads(jw).Pz(Nact)
                        tempECHO = tempECHO + "Line Load " + CStr(jw) + " : Difference between number of stages and active stages. Issue fixed." & vbNewLine
                    End If
                Next jw
            End If

            If UseCustomLineMode = True Then
                ' The returned count is reported whenever it is zero or greater.
                iel = SurfaceLine.RemoveConsecutiveIdenticalPointsFromArray(LayerLines)
                If iel >= 0 Then
                    tempECHO = tempECHO + "Layer lines had " + CStr(iel) + " consecutive points with identical coordinates. Issue fixed." & vbNewLine
                End If
            End If


            'check that E>0 for all materials
            If CheckGlobalB = True Then
                ' The material modulus checks run only when CheckGlobalB is set. A zero modulus in
                ' any of the four material lists is replaced by 1.0 and reported so the user
                ' corrects it.
                iel = P3.Concrete.GetUpperBound(0)
                For ii = 0 To iel
                    If P3.Concrete(ii).E = 0 Then
                        P3.Concrete(ii).E = 1.0
                        tempECHO = tempECHO + "Modulus of elasticity for concrete material " + CStr(ii) + " was zero. The value is set to 1. Please correct." & vbNewLine
                    End If
                Next ii

                iel = P3.Steel.GetUpperBound(0)
                For ii = 0 To iel
                    If P3.Steel(ii).E = 0 Then
                        P3.Steel(ii).E = 1.0
                        tempECHO = tempECHO + "Modulus of elasticity for steel material " + CStr(ii) + " was zero. The value is set to 1. Please correct." & vbNewLine
                    End If
                Next ii

                iel = P3.RebarSteel.GetUpperBound(0)
                For ii = 0 To iel
                    If P3.RebarSteel(ii).E = 0 Then
                        P3.RebarSteel(ii).E = 1.0
                        tempECHO = tempECHO + "Modulus of elasticity for rebar steel material " + CStr(ii) + "  was zero. The value is set to 1. Please correct." & vbNewLine
                    End If
                Next ii

                iel = P3.UserMat.GetUpperBound(0)
                For ii = 0 To iel
                    If P3.UserMat(ii).E = 0 Then
                        P3.UserMat(ii).E = 1.0
                        tempECHO = tempECHO + "Modulus of elasticity for User defined material  " + CStr(ii) + " was 0. The value is set to 1. Please correct." & vbNewLine
                    End If
                Next ii

                ie = P3.Tiebacks.GetUpperBound(0)
                For ii = 0 To ie
                    ' Zero section areas for tiebacks, struts and slabs are only reported. No
                    ' value is changed.
                    If P3.Tiebacks(ii).Afree = 0 Then
                        tempECHO = tempECHO + "The area of tieback " + CStr(ii) + " is 0. Please correct" & vbNewLine
                    End If
                Next ii

                ie = P3.Struts.Count - 1
                For ii = 0 To ie
                    If P3.Struts(ii).BM.A = 0 Then
                        tempECHO = tempECHO + "The area of strut " + CStr(ii) + " is 0. Please correct" & vbNewLine
                    End If
                Next ii

                ie = P3.Slabs.GetUpperBound(0)
                For ii = 0 To ie
                    If P3.Slabs(ii).A = 0 Then
                        tempECHO = tempECHO + "The area of slab " + CStr(ii) + " is 0. Please correct" & vbNewLine
                    End If
                Next ii

            End If
            'water issue check
            iel = GetNumberOfWalls()
            ' For each wall, stage 0 (ik = 0) water in mode 4, the custom mode in the message, is
            ' reset to mode 1, hydrostatic, but only when UseSprings is on.
            For iw = 0 To iel
                ik = 0
                If Water(iw, ik).Mode = 4 And UseSprings = True Then
                    tempECHO = tempECHO + "Water in stage 0, wall " + CStr(iw) + " cannot be custom user defined. Water reset to Hydrostatic" & vbNewLine

                    ik = 0
                    Water(iw, ik).Mode = 1
                End If
            Next

            ' JJa is True until the user first answers Yes. After that, later soils with the same
            ' issue are fixed and reported without asking. A No leaves JJa True, so the next soil
            ' asks again.
            JJa = True
            If CheckGlobalB = True Then

                'CONVENTIONAL ANALYSIS: EXAMINATION OF SOIL STRENGTH
                If UseConventional = True Then
                    'check cohesive sopil with Ka=0 to fix to Ka=0.2

                    iel = P3.Soils.Count - 1
                    ' Every soil loop in this method starts at index 1, so the soil at index 0 is
                    ' never checked.
                    For ii = 1 To iel
                        If P3.Soils(ii).SoilType = 1 Then
                            If P3.Soils(ii).MinK < 0.2 Then
                                ' Example: three clays with MinK = 0.1. A Yes for the first sets
                                ' it to 0.2, and the other two are then set to 0.2 silently, each
                                ' with its own report line.
                                If JJa = True Then

                                    mess = "Clay Soil: " + P3.Soils(ii).Name + " minimum horizontal lateral earth pressure coefficient= 0" & vbNewLine
                                    mess = mess + "Would you like to set a minimu Ka = 0.2 (suggested)?"
                                    If MsgBox(mess, MsgBoxStyle.YesNo, Title:="WARNING: Soil not included in variation") = MsgBoxResult.Yes Then
                                        P3.Soils(ii).MinK = 0.2
                                        JJa = False
                                        tempECHO = tempECHO + mess & vbNewLine
                                    End If
                                Else
                                    mess = "Clay Soil: " + P3.Soils(ii).Name + " minimum horizontal lateral earth pressure coefficient set = 0.2" & vbNewLine

                                    tempECHO = tempECHO + mess & vbNewLine
                                    P3.Soils(ii).MinK = 0.2
                                End If
                            End If
                        End If
                    Next
                End If

                ' JJa is reset so the variation prompt below asks again, independent of the
                ' answers given for MinK.
                JJa = True


                If UseSprings = True Then
                    'SOILS not included in variation parameters and where selected they are included
                    'also the check for FRPeak, if problem then change and FRpeak= atan(tan(FRcv)/1.5). It seems that if this doesnt apply a problem arises
                    iel = P3.Soils.Count - 1
                    For ii = 1 To iel
                        ' Soils left out of the parameter variation follow the same ask-once
                        ' pattern with JJa. Only the soils actually changed get a report line.
                        If P3.Soils(ii).UseInVariation = False Then 'soil not included (this soil is not affected by design approach methods and other options)
                            'strongly suggest inclusion of soils
                            mess = "Soil: " + P3.Soils(ii).Name + " not included in variation (this means that the soil is not affected by design approach methods and other options)."
                            mess = mess + "It is strongly recommended to include the soil within the parameter variation. Select yes to apply this setting (and for all soils)."
                            If JJa = True Then
                                If MsgBox(mess, MsgBoxStyle.YesNo, Title:="WARNING: Soil not included in variation") = MsgBoxResult.Yes Then
                                    P3.Soils(ii).UseInVariation = True
                                    JJa = False
                                    tempECHO = tempECHO + mess & vbNewLine
                                End If
                            Else
                                mess = "Soil: " + P3.Soils(ii).Name + " not included in variation (this means that the soil is not affected by design approach methods and other options)."
                                mess = mess + "   soil included in variation according to previous selection."
                                tempECHO = tempECHO + mess & vbNewLine
                                P3.Soils(ii).UseInVariation = True
                            End If
                        End If

                        ' NaN rEur is replaced by 3 before the rEur range checks below, because a
                        ' NaN compared with 1 is always False and would pass those checks
                        ' unnoticed.
                        If Double.IsNaN(P3.Soils(ii).rEur) Then
                            mess = "Soil: " + P3.Soils(ii).Name + ", rEur is not numeric. Value changed to 3"
                            tempECHO = tempECHO + mess & vbNewLine
                            P3.Soils(ii).rEur = 3
                        End If


                        'check for incorrect KP KpEAK etc in clays
                        If P3.Soils(ii).SoilType = 1 Then 'clay
                            ' Flag1 marks the constant-volume coefficients KaCV and KpCV for
                            ' recalculation, and Flag2 marks the peak coefficients KaP and KpP.
                            ' Both are recomputed only after all the angle fixes below.
                            Dim Flag1 As Boolean
                            Dim Flag2 As Boolean

                            Flag1 = False
                            Flag2 = False
                            ' A zero FRcv gets 28 degrees and sets Flag1, so the CV coefficients
                            ' are rebuilt from the new angle.
                            If P3.Soils(ii).FRcv = 0 Then
                                P3.Soils(ii).FRcv = 28
                                tempECHO = tempECHO + "Clay soil: " + P3.Soils(ii).Name + " FRcv was zero set new value FRcv = 28 deg (please change this value)"
                                Flag1 = True
                            End If
                            If P3.Soils(ii).FRpeak >= P3.Soils(ii).FRcv Then
                                mess = "Clay soil: " + P3.Soils(ii).Name + " FRpeak >= FRconstant.volume Change FRpeak to atan(tan(FrCV)/1.5) = " + CStr(Math.Round(P3.Soils(ii).FRpeak, 3)) + " deg?"
                                If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Integrity check: Clay model issue non-linear analysis.") = MsgBoxResult.Yes Then
                                    ' The peak angle is derived as atan(tan(FRcv)/1.5) with a
                                    ' degree-radian conversion, rounded to 3 decimals. Example:
                                    ' FRcv = 30 gives tan 0.5774 / 1.5 = 0.3849 and about 21.05
                                    ' degrees.
                                    P3.Soils(ii).FRpeak = Math.Round(Math.Atan(Math.Tan(P3.Soils(ii).FRcv * Math.PI / 180) / 1.5) * 180 / Math.PI, 3)
                                    tempECHO = tempECHO + "Clay soil: " + P3.Soils(ii).Name + " FRpeak >= FRconstant.volume Change FRpeak to atan(tan(FrCV)/1.5) = " + CStr(Math.Round(P3.Soils(ii).FRpeak, 3)) + " deg" & vbNewLine
                                    Flag2 = True
                                End If
                            End If

                            If P3.Soils(ii).FR = 0 Then
                                tempECHO = tempECHO + "Clay soil: " + P3.Soils(ii).Name + " FR.effective = 0 (please change this value)"
                            End If

                            'Peak values

                            If Flag2 = False Then
                                ' KaP below KaCV, or KpP above KpCV, marks both coefficient sets
                                ' for recalculation without asking.
                                If P3.Soils(ii).KaP < P3.Soils(ii).KaCV Then
                                    tempECHO = tempECHO + "Clay soil: " + P3.Soils(ii).Name + " KaP < KaCV, issue to be fixed" & vbNewLine
                                    Flag2 = True
                                    Flag1 = True
                                End If

                                If P3.Soils(ii).KpP < 1 Then
                                    mess = "KpPeak is smaller than 1, this might be an indication that KpPeak is incorrect. " & vbNewLine
                                    mess = mess + "Would you like to recalculate KpPeak with Rankine from FrPeak?"
                                    ' A Yes only sets Flag2. The value of KpP is actually changed
                                    ' at the recalculation further down.
                                    If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                        tempECHO = tempECHO + "Clay soil: " + P3.Soils(ii).Name + " KpP < 1, possibly unrealistic value, issue to be fixed" & vbNewLine
                                        Flag2 = True
                                    End If
                                End If

                                If P3.Soils(ii).KpP > P3.Soils(ii).KpCV Then
                                    tempECHO = tempECHO + "Clay soil: " + P3.Soils(ii).Name + " KpP > KpCV, issue to be fixed" & vbNewLine
                                    Flag2 = True
                                    Flag1 = True
                                End If
                            End If

                            ' KpCV is checked only when the CV set is not already marked for
                            ' recalculation.
                            If Flag1 = False Then
                                If P3.Soils(ii).KpCV < 1 Then
                                    mess = "KpCv is smaller than 1, this might be an indication that KpCV is incorrect. " & vbNewLine
                                    mess = mess + "Would you like to recalculate KpCV with Rankine from FRcv?"
                                    If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                        tempECHO = tempECHO + "Clay soil: " + P3.Soils(ii).Name + " KpCV < 1, possibly unrealistic value, issue to be fixed" & vbNewLine
                                        Flag1 = True
                                    End If
                                End If

                            End If


                            If Flag1 = True Then
                                tempECHO = tempECHO + "     KaCV and KpCV values changed to rankine for clay soil : " + P3.Soils(ii).Name & vbNewLine
                                ' The recalculation runs after FRcv and FRpeak are final, so
                                ' Rankine_Kp and Rankine_Ka get the corrected angles. Results are
                                ' rounded to 3 decimals.
                                P3.Soils(ii).KpCV = Math.Round(Rankine_Kp(P3.Soils(ii).FRcv, False), 3)
                                P3.Soils(ii).KaCV = Math.Round(Rankine_Ka(P3.Soils(ii).FRcv, False), 3)
                            End If

                            If Flag2 = True Then
                                tempECHO = tempECHO + "     KaPeak and KpPeak values changed to rankine for clay soil : " + P3.Soils(ii).Name & vbNewLine
                                P3.Soils(ii).KpP = Math.Round(Rankine_Kp(P3.Soils(ii).FRpeak, False), 3)
                                P3.Soils(ii).KaP = Math.Round(Rankine_Ka(P3.Soils(ii).FRpeak, False), 3)
                            End If

                            'ESP FOR CLAY SOILS
                            If ControlESP = True Then
                                ' With ControlESP on, a zero Eu for a clay is copied from E and
                                ' reported for confirmation.
                                If P3.Soils(ii).Eu = 0 Then
                                    P3.Soils(ii).Eu = P3.Soils(ii).E
                                    tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " Eu was zero, changed to E (please confirm value) " & vbNewLine
                                End If
                            End If

                            ' For models 0 and 1, E must be non-zero and rEur must be at least 1.
                            ' For model 2, f must be non-zero and rkur is set to 3 without asking
                            ' when it is 1 or less.
                            Select Case P3.Soils(ii).Model
                                Case 0, 1
                                    If P3.Soils(ii).E = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " E is zero, please correct" & vbNewLine
                                    If P3.Soils(ii).rEur < 1 Then
                                        mess = "rEur is <= t1. Typically rEur = 3. " & vbNewLine
                                        mess = mess + "Would you like to accept this changed valued for rEur for soil " + P3.Soils(ii).Name + " ?"
                                        If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                            tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " Eur<= E, changed value to 3 x E (please confirm)." & vbNewLine
                                            P3.Soils(ii).rEur = 3
                                        End If
                                    End If
                                Case 2
                                    If P3.Soils(ii).f = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " Kvc is zero, please correct" & vbNewLine
                                    If P3.Soils(ii).rkur <= 1 Then
                                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " rKur<= E, changed value to 3 (please confirm)." & vbNewLine
                                        P3.Soils(ii).rkur = 3
                                    End If
                            End Select


                            ' For hyperbolic clays, the clay values aH = 0 and aV = 1 are offered.
                            If P3.Soils(ii).Model = 1 Then 'hyperbolic
                                If P3.Soils(ii).Coefh = 0 And P3.Soils(ii).Coefv = 0 Then
                                    mess = "Coefficients aH =" + CStr(P3.Soils(ii).Coefh) + " for horizontal, and aV= " + CStr(P3.Soils(ii).Coefv) + " for vertical stress with hyperbolic model are both zero." & vbNewLine
                                    mess = mess + "Typical values for clays are aH= 0 and aV=1." & vbNewLine
                                    mess = mess + "Would you like to use these values for soil " + P3.Soils(ii).Name + " ?"
                                    If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + ", changed aH=0 and aV=1 for Hyperbolic model." & vbNewLine
                                        P3.Soils(ii).Coefh = 0
                                        P3.Soils(ii).Coefv = 1
                                    End If
                                End If
                                ' This wider test, Coefv < 1, also covers the both-zero case
                                ' above. A soil declined at the first prompt is therefore asked
                                ' again here.
                                If P3.Soils(ii).Coefh = 0 And P3.Soils(ii).Coefv < 1 Then
                                    mess = "Coefficients aH =" + CStr(P3.Soils(ii).Coefh) + " for horizontal, and aV= " + CStr(P3.Soils(ii).Coefv) + " for vertical stress with hyperbolic model are both zero." & vbNewLine
                                    mess = mess + "Typical values for clays are aH= 0 and aV=1." & vbNewLine
                                    mess = mess + "Would you like to use these values for soil " + P3.Soils(ii).Name + " ?"
                                    If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + ", changed aH=0 and aV=1 for Hyperbolic model." & vbNewLine
                                        P3.Soils(ii).Coefh = 0
                                        P3.Soils(ii).Coefv = 1
                                    End If
                                End If

                            End If

                        Else
                            'check for C and Phi sufficient number (not correct for Clays)
                            If P3.Soils(ii).FR = 0 And P3.Soils(ii).c = 0 Then
                                tempECHO = tempECHO + "Soil: " + P3.Soils(ii).Name + " FR.effective = 0 and c'= 0 (please change this value)"
                            End If

                            Select Case P3.Soils(ii).Model
                                Case 0, 1
                                    If P3.Soils(ii).E = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " E is zero, please correct" & vbNewLine

                                    ' The non-clay test uses <= 1, so rEur = 1 is also offered the
                                    ' value 3, while the clay branch uses < 1.
                                    If P3.Soils(ii).rEur <= 1 Then
                                        mess = "rEur is <= than E. Typically rEur = 3." & vbNewLine
                                        mess = mess + "Would you like to accept this changed valued for rEur for soil " + P3.Soils(ii).Name + " ?"
                                        If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                            tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " rEur<= 1, changed value to 3 (please confirm)." & vbNewLine
                                            P3.Soils(ii).rEur = 3.0
                                        End If
                                    End If
                                Case 2
                                    If P3.Soils(ii).f = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " Kvc is zero, please correct" & vbNewLine
                                    If P3.Soils(ii).rkur <= 1 Then
                                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " rKur<= 1, changed value to 3 (please confirm)." & vbNewLine
                                        P3.Soils(ii).rkur = 3
                                    End If
                            End Select


                            ' For hyperbolic non-clay soils, the sand values aH = 1 and aV = 0 are
                            ' offered through the same two-step prompt.
                            If P3.Soils(ii).Model = 1 Then
                                If P3.Soils(ii).Coefh = 0 And P3.Soils(ii).Coefv = 0 Then
                                    mess = "Coefficients aH =" + CStr(P3.Soils(ii).Coefh) + " for horizontal, and aV= " + CStr(P3.Soils(ii).Coefv) + " for vertical stress with hyperbolic model are both zero." & vbNewLine
                                    mess = mess + "Typical values for sand soils are aH= 1 and aV=0." & vbNewLine
                                    mess = mess + "Would you like to use these values for soil " + P3.Soils(ii).Name + " ?"
                                    If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + ", changed aH=1 and aV=0 for Hyperbolic model." & vbNewLine
                                        P3.Soils(ii).Coefh = 1
                                        P3.Soils(ii).Coefv = 0
                                    End If
                                End If
                                If P3.Soils(ii).Coefh < 1 And P3.Soils(ii).Coefv = 0 Then
                                    mess = "Coefficients aH =" + CStr(P3.Soils(ii).Coefh) + " for horizontal, and aV= " + CStr(P3.Soils(ii).Coefv) + " for vertical stress with hyperbolic model are both zero." & vbNewLine
                                    mess = mess + "Typical values for sand soils are aH= 1 and aV=0." & vbNewLine
                                    mess = mess + "Would you like to use these values for soil " + P3.Soils(ii).Name + " ?"
                                    If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + ", changed aH=1 and aV=0 for Hyperbolic model." & vbNewLine
                                        P3.Soils(ii).Coefh = 1
                                        P3.Soils(ii).Coefv = 0
                                    End If
                                End If
                            End If

                        End If
                        ' The reference stress check applies to every hyperbolic soil. The default
                        ' reference is 2 when UnitSystem is below 2.
                        If P3.Soils(ii).Model = 1 Then 'hyperbolic
                            Const Pref = 2 'bar
                            Dim PrefMat As Double
                            PrefMat = Pref
                            If ProjectInfo.UnitSystem >= 2 Then
                                PrefMat = 100
                                ' For UnitSystem 2 or higher, the reference starts at 100 and is
                                ' scaled by the ratio of UnitConvert(1).S to
                                ' UnitConvert(UnitSystem - 1).S, then rounded to 3 decimals.
                                PrefMat = PrefMat * UnitConvert(1).S / UnitConvert(ProjectInfo.UnitSystem - 1).S
                                PrefMat = Math.Round(PrefMat, 3)
                            End If
                            ' A stored Pref below 70 percent of the reference is flagged. Example:
                            ' the default reference 2 gives a threshold of 1.4, so Pref = 1.0
                            ' prompts.
                            If P3.Soils(ii).Pref < 0.7 * PrefMat Then
                                mess = "Reference stress Pa=" + CStr(P3.Soils(ii).Pa) + " appears to be very small. " & vbNewLine
                                mess = mess + "Typically most parameters are refenced to the Atmospheric pressure Pa= " & CStr(PrefMat) & ProjectInfo.UnitS & vbNewLine
                                mess = mess + "Would you like to use this value for soil " + P3.Soils(ii).Name + " ?"
                                If MsgBox(mess, MsgBoxStyle.YesNo, Title:="Warning: Change soil property?") = MsgBoxResult.Yes Then
                                    tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + ", change Pa to " & CStr(Math.Round(PrefMat)) & CStr(vbNewLine)
                                    P3.Soils(ii).Pref = PrefMat
                                End If
                            End If
                        End If


                        'check for peak parameters in clay soils
                        If P3.Soils(ii).SoilType = 1 Then
                            ' Zero CV coefficients are reported only for clays.
                            If P3.Soils(ii).KaCV = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " KaCV= 0 is a clay please change this value." & vbNewLine
                            If P3.Soils(ii).KpCV = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " KpCV= 0 is a clay please change this value." & vbNewLine
                        End If
                        ' Zero peak coefficients are reported for every soil, clay or not.
                        If P3.Soils(ii).KaP = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " KaPeak= 0 is a clay please change this value." & vbNewLine
                        If P3.Soils(ii).KpP = 0 Then tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + " KpPeak= 0 is a clay please change this value." & vbNewLine

                    Next

                End If


            End If

            If UseSprings = True Then 'SEISMIC LOADS . THE SEISMIC LOAD SHOULD BE APPLIED ONLY TO THE LAST STAGE
                'else analysis does not converge realistically
                Nact = GetNumberOfStages()
                ' Stages 0 to Nact - 1 are searched, so a seismic load on the last stage never
                ' prompts.
                For iC = 0 To Nact - 1
                    If Staging(0).S(iC).EQ_Use = True Then
                        caption = "WARNING: SEISMIC LOADS NOT ON FINAL STAGE"
                        mess = "Seismic loads are included not in the final stage. It is recommended that for NL you apply SEISMIC only to the last stage." & vbNewLine
                        mess = mess + "Would you like to not include the seismic loads according to the recommended guidelines for these stages (select yes)?"
                        ' When LangNumber is 1, the caption and message are replaced by their
                        ' Italian text.
                        If LangNumber = 1 Then
                            caption = "Avviso: Carico sismico non applicato all’ultima fase"
                            mess = "Il carico sismico è stato applicato in una fase che non è l’ultima. Si desidera eliminarlo in corrispondenza delle altre fasi (consigliato, nel caso di un’analisi NL)? "
                        End If
                        If MsgBox(mess, MsgBoxStyle.YesNo, Title:=caption) = MsgBoxResult.Yes Then
                            'set all until before last stage to false
                            For iw = 0 To Nact - 1
                                Staging(0).S(iw).EQ_Use = False
                                If UseRightWall = True Then Staging(1).S(iw).EQ_Use = False
                                tempECHO = tempECHO + "Seismic loads not included in stage " + CStr(iw) + " to conform with standard guidelines" & vbNewLine
                            Next
                        End If
                        ' The loop exits after the first seismic stage found, whatever the answer,
                        ' so the user is asked at most once.
                        Exit For
                    End If
                Next
            End If
            'CHECK THAT SOIL MATERIAL C=0 is not used prior to this stage

            If Soil_Changes.Count <> 0 Then
                ia = Soil_Changes.Count - 1
                For ii = 0 To ia
                    ' Soil change commands with VAR = 3, the c' case, and VAL = 0 are reported
                    ' with their stage, and nothing is changed.
                    Select Case (Soil_Changes(ii).VAR)
                        Case 3 'C
                            If Soil_Changes(ii).VAL = 0 Then
                                tempECHO = tempECHO + "Soil change command " + CStr(ii) + " uses c'=0 at stage " + CStr(Soil_Changes(ii).nACT) + ", please confirm." & vbNewLine
                            End If

                    End Select
                Next
            End If

            If CheckGlobalB = True Then
                'boring integirty issues----------------------
                ia = P3.Borings.Count - 1
                ' Borings are checked from index 1. Layers are compared in pairs at indices 1 to
                ' Nlayers, each with the next one.
                For jj = 1 To ia
                    iel = P3.Borings(jj).Nlayers()
                    If iel > 1 Then
                        For ie = 1 To iel - 1
                            If P3.Borings(jj).MyLayers(ie).EL = P3.Borings(jj).MyLayers(ie + 1).EL Then
                                ' A layer at the same elevation as the one above is moved down by
                                ' 0.1. Example: two layers at EL 10 leave the second at 9.9.
                                P3.Borings(jj).MyLayers(ie + 1).EL += -0.1
                                tempECHO = tempECHO + "Layer with identical elevations found in boring " + P3.Borings(jj).Name + ", moved layer " + CStr(ie + 1) + " to EL. " + CStr(P3.Borings(jj).MyLayers(ie + 1).EL) & vbNewLine
                            End If
                        Next
                    End If
                Next jj

                'wall section integirty issues----------------------
                ia = P3.WallSections.GetUpperBound(0)
                For jj = 0 To ia
                    Select Case P3.WallSections(jj).WallType
                        ' Reinforced concrete wall types 0, 2 and 3, with reinforcement on and
                        ' plain concrete off, must have shear steel and a positive vertical
                        ' spacing in every diaphragm entry. Failures are only reported.
                        Case 0, 2, 3
                            If P3.WallSections(jj).UseReinforcement = True And P3.WallSections(jj).UsePlainConcrete = False Then
                                'check that all sections have shear reinforcement and vertical spacing Sv values
                                ie = P3.WallSections(jj).Diaphragm.GetUpperBound(0)
                                For iel = 0 To ie
                                    If P3.WallSections(jj).Diaphragm(iel).Rv.Ast = 0 Then
                                        tempECHO = tempECHO + "Wall section " + P3.WallSections(jj).Name + ", is reinforced concrete pile but has zero shear reinforcement. Issue not fixed please change." & vbNewLine
                                    End If
                                    If P3.WallSections(jj).Diaphragm(iel).Sv <= 0 Then
                                        tempECHO = tempECHO + "Wall section " + P3.WallSections(jj).Name + ", is reinforced concrete pile but vertical spacing Sv of reinforcement is zero. Issue not fixed." & vbNewLine
                                    End If
                                Next
                            End If
                    End Select

                Next

            End If

            'check to find tiebacks in the model if they do not check cbond
            If Supports.Count <> 0 Then
                ic = Supports.Count - 1
                For ii = 0 To ic
                    ' Only a type 0 support with WallIndexEnd = -1 counts as a tieback for the
                    ' bond check. The loop stops at the first one found.
                    If Supports(ii).Type = 0 Then
                        If Supports(ii).WallIndexEnd = -1 Then
                            TiebacksFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
            If TiebacksFound = True Then
                'check for Cbondfor tiebacks here (if tiebacks exist)
                ie = P3.Soils.Count - 1
                For ii = 1 To ie
                    ' A zero tieback bond is reported for every soil from index 1 onward, whether
                    ' or not that soil touches a tieback.
                    If P3.Soils(ii).Bond = 0 Then
                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + ", has zero Ultimate bond resistance for tiebacks. please change." & vbNewLine
                    End If
                Next
            End If
            TiebacksFound = False

            'check for bond of soil nails here (if soil nails exist)

            If SoilNails.Count <> 0 Then
                ie = P3.Soils.Count - 1
                For ii = 1 To ie
                    ' Any soil nail in the model triggers the nail bond report for all soils from
                    ' index 1 onward.
                    If P3.Soils(ii).BondNails = 0 Then
                        tempECHO = tempECHO + "Soil " + P3.Soils(ii).Name + ", has zero Ultimate bond resistance for soil nails. Please change." & vbNewLine
                    End If
                Next
            End If

            mess = ""
            ' The walebeam examiner returns its findings as text, and only non-empty text is
            ' appended.
            mess = ExamineWalerBeams(P3)
            If mess <> "" Then tempECHO = tempECHO + mess

            ' These two examiners take tempECHO by argument and append to it themselves.
            ExamineCustomWaterIntegrity(tempECHO)
            ExamineCustomSurfaceWaterSettings(tempECHO)

            mess = ""
            ' Each of the remaining examiners returns a string that is appended as is, so an empty
            ' result adds nothing.
            mess = ExamineSameXpointsStage()
            tempECHO = tempECHO + mess

            mess = ""
            mess = ExamineSlaveElementSettings()
            tempECHO = tempECHO + mess

            mess = ""
            mess = Examine2ndStageNumberOfStages()
            tempECHO = tempECHO + mess

            mess = ""
            mess = ExamineSurcharges()
            tempECHO = tempECHO + mess

            mess = ""
            mess = ExamineDSnlSameSurfaceZeroStage()
            tempECHO = tempECHO + mess

            mess = ""
            mess = ExamineWallBottomAndModelDimensions(P3)
            tempECHO = tempECHO + mess

        End Sub


    End Class
End Module
