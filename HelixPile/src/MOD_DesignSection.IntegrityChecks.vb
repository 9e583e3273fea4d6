' Validation and repair routines for a design section's input, run before analysis. Each Examine
' method checks one area (support prestress, custom water pressures and surfaces, limited-version
' features, wale beams, surface points next to the walls, slave settings, surcharges, stage
' counts, wall bottoms, axisymmetric wall types) and usually fixes what it finds in place. It
' reports in one of two ways: by appending text to a ByRef string, or by returning text, a flag or
' a count. All of them read and write shared state of the section, mainly Staging, Supports,
' WallElements, Water, Surcharges, UseSprings and UseRightWall, and several also reach into the
' project object P3. Two of them can stop and ask the user through a message box.
Partial Module MOD_DesignSection
    Partial Public Class DesignSection
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Enforces the sign convention for prestress and allows only one prestressed active stage
        ''' per support. Tieback prestress must be tension (zero or positive) and strut prestress
        ''' must be compression (zero or negative); a wrong sign is flipped and reported. If more
        ''' than one active stage is prestressed, every stage after an active stage has its
        ''' prestress flag cleared. Stages that are not active are never examined, so their flags
        ''' and values are left as they are.
        ''' </summary>
        Public Sub ExamineSupportPrestress(ByRef SP As Support, ByRef iSP As Integer, ByRef tempECHO As String)
            Dim tempInt As Integer
            Dim MaxStages As Integer
            Dim iStage As Integer
            Dim ActivePrestressCount As Integer
            Dim PrestressCount As Integer
            ' The stage range comes from the Prestress array, so IsActive and IsPrestressed must
            ' have at least as many entries.
            MaxStages = SP.Prestress.GetUpperBound(0)

            'Count active and prestressed stages
            ActivePrestressCount = -1
            PrestressCount = -1
            For iStage = 0 To MaxStages
                If SP.IsActive(iStage) Then
                    ActivePrestressCount = ActivePrestressCount + 1
                    If SP.IsPrestressed(iStage) Then
                        PrestressCount = PrestressCount + 1
                        'Case tieback
                        If SP.Type = settings_support.eREFERENCETYPE.Tieback Then
                            If SP.Prestress(iStage) >= 0 Then
                                'nothing
                            Else
                                tempECHO = tempECHO & "Support " & iSP & " is a tieback but is prestressed with compression " & SP.Prestress(iStage) & ". Prestress reset to tension (+value)." & vbCrLf
                                ' Example: a tieback with -50 becomes 50; a value that is already
                                ' zero or positive is kept.
                                SP.Prestress(iStage) = Math.Abs(SP.Prestress(iStage))
                            End If
                            'Case strut
                        ElseIf SP.Type = settings_support.eREFERENCETYPE.Strut Then
                            If SP.Prestress(iStage) <= 0 Then
                                'nothing
                            Else
                                tempECHO = tempECHO & "Support " & iSP & " is a strut but is prestressed with tension " & SP.Prestress(iStage) & ". Prestress reset to compression (-value)." & vbCrLf
                                ' Example: a strut with 30 becomes -30.
                                SP.Prestress(iStage) = -SP.Prestress(iStage)
                            End If
                        End If
                    End If
                End If
            Next iStage

            'Examine number of prestress stages
            If PrestressCount <= 0 Then
                'nothing
            Else
                ' The message is written once, before the reset loop, however many extra
                ' prestressed stages there are.
                tempECHO = tempECHO & "Support " & iSP & " is prestressed on more than one stages (after initial installation). Prestress reset to installation stage only" & vbCrLf
                ' For each active stage, all later stages are cleared. In effect, only the first
                ' active stage and the stages before it keep their flag. Example: with stages 1 to
                ' 3 active and prestressed, stage 1 keeps its flag and stages 2 and 3 are cleared.
                For iStage = 0 To MaxStages
                    If SP.IsActive(iStage) Then
                        If iStage + 1 <= MaxStages Then
                            For tempInt = iStage + 1 To MaxStages
                                SP.IsPrestressed(tempInt) = False
                            Next tempInt
                        End If
                    End If
                Next iStage
            End If
        End Sub
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Warns, in non-linear analysis only, when a custom pressure envelope has a zero pressure
        ''' above the water level. The left side is checked against Z and the right side against
        ''' Zexc. Each wall is looked at only if its stage-0 water entry has Mode 4, the case the
        ''' messages call custom water pressure. With any other mode, the stage loop for that wall
        ''' ends at once. The routine only appends warnings and changes no data.
        ''' </summary>
        Public Sub ExamineCustomWaterIntegrity(ByRef tempECHO As String)
            'Examine water pressure from spreadsheet input to see if any pressures are applied ABOVE the surface.
            'Assume pressure envelope points are arranged by descending level
            If Not UseSprings Then Return
            ' Any runtime error, such as an index out of range, skips that statement and carries
            ' on, so a failing stage or wall gives no message and stops nothing.
            On Error Resume Next
            Dim iStage As Integer
            Dim iStage2 As Integer
            Dim ELcheck As Double
            Dim iWall As Integer
            Dim WallOK As Boolean
            ' Both counts are used as inclusive upper bounds (0 To N), the same way every method
            ' in this class uses them.
            Dim NumStages As Integer = GetNumberOfStages()
            Dim NumWalls As Integer = GetNumberOfWalls()
            For iWall = 0 To NumWalls
                For iStage = 0 To NumStages
                    If Water(iWall, 0).Mode = 4 Then

                        'LEFT SIDE
                        ELcheck = Water(iWall, iStage).Z
                        ' A True result means the envelope has at least one zero-pressure point
                        ' above ELcheck.
                        WallOK = ExamineCustomWaterInt(Me.Staging(iWall).S(iStage).UPRESSL, ELcheck)

                        'show warning is zero pressure is applied above EITHER the water table OR the drilling water elevation
                        If WallOK Then
                            tempECHO = tempECHO & "* WARNING: Custom water pressure (wall " & iWall & ", left side) on stage " & iStage & ", zero user pressure applied above water table. THIS INCREASES VERTICAL STRESS IN NL ANALYSIS." & vbCrLf
                        End If

                        'RIGHT SIDE
                        ELcheck = Water(iWall, iStage).Zexc
                        ' The right side is compared with the excavation-side level Zexc, not with
                        ' Z.
                        WallOK = ExamineCustomWaterInt(Me.Staging(iWall).S(iStage).UPRESSR, ELcheck)

                        'show warning is zero pressure is applied above EITHER the water table OR the drilling water elevation
                        If WallOK Then
                            tempECHO = tempECHO & "* WARNING: Custom water pressure (wall " & iWall & ", right side) on stage " & iStage & ", zero user pressure applied above water table. THIS INCREASES VERTICAL STRESS IN NL ANALYSIS." & vbCrLf
                        End If

                    Else
                        Exit For
                    End If
                Next iStage
            Next iWall
        End Sub
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Returns True at the first point that is higher than EL1 and has zero pressure, and False
        ''' if there is none. Example: with EL1 = 10, points (Y=12, P=5) and (Y=8, P=0) give False,
        ''' while adding (Y=11, P=0) gives True. The loop runs over PT.Count points but reads the Y
        ''' and P arrays, so those arrays need at least that many entries. VB's And evaluates both
        ''' sides.
        ''' </summary>
        Public Function ExamineCustomWaterInt(ByRef P As CustomPressureEnvelope, ByRef EL1 As Double) As Boolean
            ExamineCustomWaterInt = False

            Dim i As Integer
            For i = 0 To P.PT.Count - 1
                If P.Y(i) > EL1 And P.P(i) = 0 Then
                    ExamineCustomWaterInt = True
                    Exit For
                End If
            Next i

        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Turns off the custom water surface for a stage when wall 0's custom surface has no
        ''' points (PT is Nothing). In that case the custom surface is also switched off and cleared
        ''' on every other wall for the same stage. The function has no return type and never
        ''' assigns a result, so callers receive Nothing.
        ''' </summary>
        Public Function ExamineCustomSurfaceWaterSettings(ByRef tempECHO As String)
            Dim iStage As Integer
            Dim iWall As Integer
            ' Errors are skipped one statement at a time, so a missing Water entry does not stop
            ' the other stages.
            On Error Resume Next
            Dim NumStages As Integer
            ' Only wall 0's settings decide whether a stage is reset; the flags of the other walls
            ' are never checked on their own.
            NumStages = GetNumberOfStages()
            For iStage = 0 To NumStages
                iWall = 0
                If Water(iWall, iStage).UseCustomSurface Then
                    iWall = 0
                    If Water(iWall, iStage).CustomSurface.PT Is Nothing Then
                        tempECHO = tempECHO & "* Horizontal water surface reset from custom surface because surface had no data points for stage " & iStage & vbCrLf
                        iWall = 0
                        Water(iWall, iStage).UseCustomSurface = False
                        If GetNumberOfWalls() > 0 Then
                            iWall = GetNumberOfWalls()
                            ' A For loop reads its upper bound once when it starts, so reusing
                            ' iWall as both the counter and the bound still runs from wall 1 to
                            ' the last wall.
                            For iWall = 1 To iWall
                                Water(iWall, iStage).UseCustomSurface = False
                                Water(iWall, iStage).CustomSurface.PT = Nothing
                            Next
                        End If
                    End If
                End If
            Next iStage

            ' Runs on every call, whether or not anything was reset, so any surfaces on the second
            ' wall are derived again from the current settings.
            Call CopyWaterCustomSurfacesFor2ndWall(Me)
        End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Returns True when the project uses a feature the limited version does not allow;
        ''' otherwise the Boolean result is left at its default, False. Every failure is listed. The
        ''' only state it changes is clearing UseCustomLineMode.
        ''' </summary>
        Function ExamineLimitedVersion(ByRef tempECHO As String) As Boolean

            Dim FailCount As Integer = 0
            'Number of walls
            If GetNumberOfWalls() > 0 Then
                ' This path assigns rather than appends, so any text already in tempECHO is
                ' replaced by this message.
                tempECHO = "Limited version cannot have two walls" & vbCrLf
                FailCount = FailCount + 1
            End If
            'Wall elements
            If WallElements.Count <> 0 Then
                tempECHO = tempECHO & "Limited version cannot use wall elements" & vbCrLf
                FailCount = FailCount + 1
            End If
            'Non-linear analysis with more than one support
            If UseSprings Then
                If Supports.Count <> 0 Then
                    ' Count - 1 > 0 means two or more supports, so exactly one support is allowed
                    ' in non-linear analysis.
                    If Supports.Count - 1 > 0 Then
                        tempECHO = tempECHO & "Limited version, for non-linear analysis the maximum number of supports is 1." & vbCrLf
                        FailCount = FailCount + 1
                    End If
                End If
            End If
            If UseCustomLineMode Then
                tempECHO = tempECHO & "Limited version cannot include non horizontal soil layers" & vbCrLf
                FailCount = FailCount + 1
                ' Custom line mode is switched off even though the method still reports failure
                ' for it.
                UseCustomLineMode = False
            End If

            If FailCount > 0 Then
                ' The header goes in front so it is the first line the caller shows.
                tempECHO = "Analysis cannot be performed because features are not enabled." & vbCrLf & tempECHO
                ExamineLimitedVersion = True
            End If
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Removes wale beams whose Supportindex is past the last support, then passes the support
        ''' coordinates to each remaining beam. Returns the collected messages, or Nothing when
        ''' nothing was removed and nothing failed. If there are no beams or no supports, nothing is
        ''' checked or changed.
        ''' </summary>
        Public Function ExamineWalerBeams(ByRef P3 As Project3D_Deep) As String
            'Set wale beam support coordinates
            Dim i, END_index, iSUPPORT, maxSupports As Integer
            Dim outS As String = ""
            If WaleBeams.Count <> 0 Then
                maxSupports = Supports.Count - 1
                If maxSupports >= 0 Then 'At least 1 support
                    Try
                        END_index = WaleBeams.Count - 1
                        'first remove all wale beams that have support index out of range
                        For i = END_index To 0 Step -1
                            If WaleBeams(i).Supportindex > maxSupports Then
                                outS &= "* Wale beam " & i & " removed because it was using a support that does not exist." & vbCrLf
                                DeleteWaleBeam(WaleBeams, i, False, Me, P3)
                            End If
                        Next
                        ' The count is read again because deletions may have shortened the list.
                        END_index = WaleBeams.Count - 1
                        For i = 0 To END_index
                            WaleBeams(i).PassSupportCoordinates(Me, 0, P3.WaleSections, i, P3.HydraulicWalers, P3.TimberWalerSections, P3)
                        Next i
                    Catch ex As Exception
                        ' Any exception stops processing of the remaining beams; its text is
                        ' returned as a message and is not thrown again.
                        outS &= "* Wale beams could not be updated: " & ex.Message & vbCrLf
                    End Try
                End If

            End If
            ' Returns Nothing when nothing was removed or failed.
            If outS <> "" Then Return outS
            Return Nothing
        End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Runs the wall-point X check for every stage of wall 0, and also of wall 1 when the right
        ''' wall is in use, and joins the messages of all stages into one string.
        ''' </summary>
        Public Function ExamineSameXpointsStage() As String
            Dim i As Integer
            Dim tempS As String = ""
            Dim outS As String
            Dim NumStages As Integer = GetNumberOfStages
            For i = 0 To NumStages
                outS = ""
                outS = ExamineSameXPointsInSurfaceNextToWall(Staging(0).S(i), i)
                tempS = tempS & outS
            Next i
            If UseRightWall Then
                NumStages = GetNumberOfStages
                For i = 0 To NumStages
                    outS = ""
                    outS = ExamineSameXPointsInSurfaceNextToWall(Staging(1).S(i), i)
                    tempS = tempS & outS
                Next i
            End If

            Return tempS
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Removes interior surface points that have the same X as the point at the wall. On the
        ''' left surface the wall point is the last index; on the right surface it is index 0. Only
        ''' points 1 to max-1 are compared. Example: left X = [0, 5, 10, 10] with max = 3: point 2
        ''' matches and is erased, the scan restarts with max = 2, point 1 (X = 5) does not match,
        ''' and the scan ends.
        ''' </summary>
        Public Function ExamineSameXPointsInSurfaceNextToWall(ByRef ST As Stage, ByRef MyN As Integer) As String
            Dim iPoint As Integer
            Dim maxPoint As Integer
            Dim outS As String = ""
' After each erase the scan restarts here, because the array has shrunk and the For loop's bound
' was fixed when the loop started.
standarda:
            maxPoint = ST.SurfaceL.GetUpperBound(0)
            For iPoint = 1 To maxPoint - 1
                If ST.SurfaceL(maxPoint).X = ST.SurfaceL(iPoint).X Then
                    outS = outS & "Point " & iPoint & " on left side, stage " & MyN & " has same X= " & ST.SurfaceL(maxPoint).X & " as point at wall, this is not permitted. Point removed." & vbCrLf
                    ' The third argument tells Erase_SurfacePoint which side to erase from: True
                    ' for the left surface, False for the right.
                    Erase_SurfacePoint(ST, iPoint, True)
                    GoTo standarda
                End If
            Next

standardc:
            maxPoint = ST.SurfaceR.GetUpperBound(0)
            For iPoint = 1 To maxPoint - 1
                ' The right side is compared with its first point (index 0), which is the one next
                ' to the wall.
                If ST.SurfaceR(0).X = ST.SurfaceR(iPoint).X Then
                    outS = outS & "Point " & iPoint & " on right side, stage " & MyN & " has same X= " & ST.SurfaceR(0).X & "as point at wall, this is not permitted. Point removed." & vbCrLf
                    Erase_SurfacePoint(ST, iPoint, False)
                    GoTo standardc
                End If
            Next
            Return outS
        End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Clears IsSlave on each slave support whose wall (WallIndex 0 or 1) has no slave wall
        ''' element. If there are wall elements but no supports, nothing is checked. If there are no
        ''' wall elements, every slave support is reset. tempS starts as Nothing, which &amp; treats
        ''' as empty, so the result is Nothing when no support is reset.
        ''' </summary>
        Public Function ExamineSlaveElementSettings() As String
            'If wall element is slave but no slave support exists, reset slave
            Dim ExistsSlaveW(1) As Boolean
            Dim tempW As Integer
            Dim i, N As Integer
            Dim tempS As String

            If WallElements.Count <> 0 Then
                If Supports.Count <> 0 Then
                    N = WallElements.Count - 1
                    For i = 0 To N
                        If WallElements(i).IsSlave Then
                            tempW = WallElements(i).WallIndex
                            ' WallIndex is used directly as an index into the two-slot array, so
                            ' it must be 0 or 1.
                            ExistsSlaveW(tempW) = True
                        End If
                    Next i
                Else
                    GoTo standar1
                End If

            End If

            'Check supports
            N = Supports.Count - 1
            For i = 0 To N
                If Supports(i).IsSlave Then
                    If ExistsSlaveW(Supports(i).WallIndex) Then
                        'all good
                    Else
                        ' Messages exist only for walls 0 and 1, but the reset below happens
                        ' whatever the index is.
                        If Supports(i).WallIndex = 0 Then
                            tempS = tempS & "* Support " & i & " is slave, but no slave wall element exists on left wall. Slave option unselected" & vbCrLf
                        End If
                        If Supports(i).WallIndex = 1 Then
                            tempS = tempS & "* Support " & i & " is slave, but no slave wall element exists on right wall. Slave option unselected" & vbCrLf
                        End If
                        Supports(i).IsSlave = False
                    End If
                End If
            Next i

standar1:
            Return tempS
        End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Repairs surface surcharges whose X2 - X1 width is zero or negative. A negative width is
        ''' corrected by swapping the end points. A zero width is widened according to where the
        ''' surcharge sits: behind the left wall, to the right of a single wall, beyond the second
        ''' wall's soil, or in the centre between the walls. Each repair adds a message.
        ''' </summary>
        Public Function ExamineSurcharges() As String
            Dim i As Integer
            Dim s As String = ""

            ' Jumping ahead here avoids reading Staging when there are no surcharges.
            If Surcharges.Count = 0 Then GoTo stopME
            Dim leftWallX As Double = Staging(0).MyWall.X
            ' The soil point next to the left wall is the first point of stage 0's right surface.
            Dim leftSoilX As Double = Staging(0).S(0).SurfaceR(0).X
            Dim rightWallX, rightSoilX As Double
            ' With no right wall, both right values stay 0, but no branch that reads them can be
            ' reached.
            If UseRightWall Then
                rightWallX = Staging(1).MyWall.X
                rightSoilX = Staging(1).S(0).SurfaceR(0).X
            End If
            Dim w As Double
            For si = 0 To Surcharges.Count - 1
                If Surcharges(si).IsSurface Then
                    'check for zero width surcharges
                    w = Surcharges(si).X2 - Surcharges(si).X1 'should never be zero, will be negative if end point is before the first
                    If w = 0 Then
                        'change coordinate to make this a small valid surcharge
                        If Math.Round(Surcharges(si).X2, 4) <= Math.Round(leftWallX, 4) Then 'surcharge located entirely between wall and back
                            Surcharges(si).X1 = Surcharges(si).X2 - 1
                            s &= "*Surface surcharge " & si & " on left side had zero width. Issue fixed left point moved by -1, please verify." & vbCrLf
                        ElseIf Not UseRightWall Then
                            s &= "*Surface surcharge " & si & " on right side had zero width. Issue fixed right point moved by +1, please verify." & vbCrLf
                            Surcharges(si).X2 = Surcharges(si).X1 + 1
                        ElseIf Math.Round(Surcharges(si).X1, 4) >= Math.Round(rightSoilX, 4) Then
                            s &= "*Surface surcharge " & si & " on right side of 2nd wall had zero width. Issue fixed right point moved by +1, please verify." & vbCrLf
                            Surcharges(si).X2 = Surcharges(si).X1 + 1
                        Else ' center
                            Surcharges(si).X1 -= 0.5
                            Surcharges(si).X2 += 0.5
                            ' The centre case is clamped between the soil next to the left wall
                            ' and the right wall. Example: X1 = X2 = 20.2 with rightWallX = 20 and
                            ' rightSoilX = 21 gives X1 = 19.7 and X2 = min(20.7, 20) = 20.
                            Surcharges(si).X1 = Math.Max(Surcharges(si).X1, leftSoilX)
                            Surcharges(si).X2 = Math.Min(Surcharges(si).X2, rightWallX)
                            s &= "*Surface surcharge " & si & " in center had zero width. Issue fixed points moved by -0.5 and +0.5, please verify." & vbCrLf
                        End If

                    ElseIf w < 0 Then
                        'reverse a surcharge where end less than start (not possible to define without code
                        Surcharges(si).Swap_Surcharge_Points()
                        s &= "*Surface surcharge " & si & " coordinate points reversed. Issue fixed." & vbCrLf
                    End If

                End If
            Next

stopME:
            Return s
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' In non-linear analysis only, compares the stage-0 surface elevations on both sides of
        ''' each wall: the last left point against the first right point. When they differ, a
        ''' Yes/No/Cancel box asks which side to keep. Yes copies the left elevation to the right,
        ''' No copies the right to the left, and Cancel changes nothing. The returned text records
        ''' both the mismatch and the choice.
        ''' </summary>
        Public Function ExamineDSnlSameSurfaceZeroStage() As String
            Dim S = ""
            Dim Spost = ""
            Dim Answer As MsgBoxResult
            Dim Max As Integer
            If UseSprings Then
                Max = Staging(0).S(0).SurfaceL.GetUpperBound(0)
                If Staging(0).S(0).SurfaceL(Max).Y <> Staging(0).S(0).SurfaceR(0).Y Then
                    S &= "Stage 0: Surface points left and right of 1st wall have different elevations. In non-linear analysis points must have same elevation." & vbCrLf
                    Spost = "Select YES to use the left point EL. " & Math.Round(Staging(0).S(0).SurfaceL(Max).Y, 3) & ". Select no to use the right wall El. " & Math.Round(Staging(0).S(0).SurfaceR(0).Y, 3)
                    ' The dialog shows everything gathered in S so far. For the second wall, this
                    ' includes the first wall's lines as well.
                    Answer = MsgBox(S & Spost, MsgBoxStyle.YesNoCancel, "Diagnostics message")
                    If Answer = MsgBoxResult.Yes Then
                        Staging(0).S(0).SurfaceR(0).Y = Staging(0).S(0).SurfaceL(Max).Y
                        S &= "Stage 0: user selected to change the right wall el. next to 1st wall to " & Math.Round(Staging(0).S(0).SurfaceL(Max).Y, 3) & vbCrLf
                    End If
                    If Answer = MsgBoxResult.No Then
                        Staging(0).S(0).SurfaceL(Max).Y = Staging(0).S(0).SurfaceR(0).Y
                        S &= "Stage 0: user selected to change the left wall el. next to 1st wall to " & Math.Round(Staging(0).S(0).SurfaceR(0).Y, 3) & vbCrLf
                    End If
                End If
                If UseRightWall Then
                    Max = Staging(1).S(0).SurfaceL.GetUpperBound(0)
                    If Staging(1).S(0).SurfaceL(Max).Y <> Staging(1).S(0).SurfaceR(0).Y Then
                        S &= "Stage 0: Surface points left and right of 2nd wall have different elevations. In non-linear analysis points must have same elevation." & vbCrLf
                        Spost = "Select YES to use the left point EL. " & Math.Round(Staging(1).S(0).SurfaceL(Max).Y, 3) & ". Select no to use the right wall El. " & Math.Round(Staging(1).S(0).SurfaceR(0).Y, 3)
                        Answer = MsgBox(S & Spost, MsgBoxStyle.YesNoCancel, "Diagnostics message")
                        If Answer = MsgBoxResult.Yes Then
                            Staging(1).S(0).SurfaceR(0).Y = Staging(1).S(0).SurfaceL(Max).Y
                            S &= "Stage 0: user selected to change the right wall el. next to 2nd wall to " & Math.Round(Staging(1).S(0).SurfaceL(Max).Y, 3) & vbCrLf
                        End If
                        If Answer = MsgBoxResult.No Then
                            Staging(1).S(0).SurfaceL(Max).Y = Staging(1).S(0).SurfaceR(0).Y
                            S &= "Stage 0: user selected to change the left wall el. next to 2nd wall to " & Math.Round(Staging(1).S(0).SurfaceR(0).Y, 3) & vbCrLf
                        End If
                    End If
                End If
            End If
            Return S
        End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Trims the stage list of each extra wall (index 1 and up) to the number of stages of wall
        ''' 0. Example: with GetNumberOfStages() = 4 and 7 entries, RemoveRange(5, 2) leaves 5
        ''' entries. A wall with fewer stages is not extended. Exceptions are swallowed, and the
        ''' messages gathered up to that point are returned.
        ''' </summary>
        Public Function Examine2ndStageNumberOfStages() As String
            Dim iWall As Integer
            Dim NumWalls As Integer
            Dim NumStages As Integer
            Dim Sout As String = ""
            Try
                If GetNumberOfWalls() > 0 Then
                    NumWalls = GetNumberOfWalls()
                    For iWall = 1 To NumWalls
                        If GetNumberOfStages() < Staging(iWall).S.Count - 1 Then
                            NumStages = GetNumberOfStages()
                            Sout = Sout & "Wall " & iWall & " stage numbers was greater than left wall. Issue fixed" & vbCrLf
                            Staging(iWall).S.RemoveRange(NumStages + 1, Staging(iWall).S.Count - 1 - NumStages)
                        End If
                    Next iWall
                End If
            Catch ex As Exception
            End Try
            Return Sout
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Finds the lowest elevation the model reaches, from wall bottoms, wall element bottoms
        ''' and, in FE mode without custom lines, the last boring layer. If the project bottom is
        ''' not below that elevation, the project bottom is moved down. Returns the message, or
        ''' Nothing (the String default) when nothing changed. Errors are skipped statement by
        ''' statement.
        ''' </summary>
        Public Function ExamineWallBottomAndModelDimensions(ByRef P3 As Project3D_Deep) As String
            'Exeamine if wall bottom elevation it above the Project Settings Bottom El
            On Error Resume Next
            Dim tempS As String = ""
            Dim Wallbottom As Double
            Dim i As Integer
            ' The search starts from wall 0's Top minus L; the loop below includes wall 0 again.
            Dim ModelBottom = Staging(0).MyWall.Top - Staging(0).MyWall.L
            For i = 0 To GetNumberOfWalls()
                Wallbottom = Staging(i).MyWall.Top - Staging(i).MyWall.L
                'Check if RT wall is used and if it is defined via SectionTypes or RT_wall_sections
                If UseRT_Wall(i) Then
                    ' For a non-POLY RT wall section, the section height H is used in place of the
                    ' wall length L.
                    If P3.RT_WallSections(MyRT_WallIndex(i)).Type <> eWallType.POLY Then
                        Wallbottom = Staging(i).MyWall.Top - P3.RT_WallSections(MyRT_WallIndex(i)).H 'Earth center El
                    End If
                End If
                ModelBottom = Math.Min(ModelBottom, Wallbottom)
            Next
            'Check if wall elements cross the bottom
            If WallElements.Count <> 0 Then
                For i = 0 To WallElements.Count - 1
                    ModelBottom = Math.Min(ModelBottom, WallElements(i).Bottom)
                Next
            End If
            'Check Borings if ExistBoringIndex
            If UseFE() Then
                If Not UseCustomLineMode Then
                    Dim maxLayer As Integer
                    ' Only the last layer of the linked boring is taken; Math.Min keeps it only if
                    ' it is lower than the bottoms found so far.
                    maxLayer = P3.Borings(Me.BoringIndex).MyLayers.Count - 1
                    Dim minBor As Double
                    minBor = P3.Borings(BoringIndex).MyLayers(maxLayer).EL
                    ModelBottom = Math.Min(ModelBottom, minBor)
                End If
            End If
            'Compare values  
            If Math.Round(ProjectInfo.Bottom, 3) >= Math.Round(ModelBottom, 3) Then
                'project setting Bottom El is > or = to the wall bottom and it must be adjusted
                Dim deltaEL As Double
                ' The new bottom is the model bottom rounded to whole units, minus 15 when
                ' UnitSystem is 1 and minus 5 otherwise. Example: -32.4 with 5 gives -32 - 5 =
                ' -37. Values are rounded to 3 decimals before the comparison, so a project bottom
                ' equal to the model bottom is also moved.
                If ProjectInfo.UnitSystem = 1 Then deltaEL = 15 Else deltaEL = 5
                'Change the bottom El of the project settings
                ProjectInfo.Bottom = Math.Round(ModelBottom, 0) - deltaEL
                'Change also MyInfo if exist
                MyInfo = ProjectInfo
                tempS &= "Wall bottom elevation is at El. " & Math.Round(ModelBottom, 3) & " that is below current model bottom. Model bottom set to " & ProjectInfo.Bottom & " " & ProjectInfo.UnitL & vbCrLf
            End If
            If tempS <> "" Then 'Show the message
                Return tempS
            End If
        End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Grows a per-stage array to upper bound n, filling the new slots with the old last value.
        ''' Example: {1.5, 2.0} with n = 3 becomes {1.5, 2.0, 2.0, 2.0}, with the message "was 1,
        ''' changed to 3". A longer array is never shrunk. A Nothing array becomes n+1 zeros. A is
        ''' ByRef so the new array reaches the caller. This Double overload returns "" when nothing
        ''' changed.
        ''' </summary>
        Public Function ExamineStagesN(ByRef n As Integer, ByRef A() As Double, ByRef DES As String) As String
            'if array (A) is Nothing then do not change sizes
            'if array (A) is has same number fo stages do not change it
            'else redim
            Dim i As Integer
            Dim S As String = ""
            If A IsNot Nothing Then
                Dim m As Integer = A.GetUpperBound(0)
                If m < n Then
                    ' Preserve keeps elements 0 to m, and the loop copies A(m) forward; the first
                    ' pass rewrites A(m) with itself.
                    ReDim Preserve A(n)
                    For i = m To n
                        A(i) = A(m)
                    Next i
                    S = DES & " number of stages was " & m & ", changed to " & n
                End If
            Else
                ' ReDim Preserve on Nothing creates a new array of default values.
                ReDim Preserve A(n)
                S = DES & " number of stages was changed to " & n
            End If
            If S <> "" Then
                Return S
            Else
                Return ""
            End If
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Boolean version of the same resize. New slots copy the old last flag, a Nothing array
        ''' becomes all False, and the result is Nothing when no resize happens.
        ''' </summary>
        Public Function ExamineStagesN(ByRef n As Integer, ByRef A() As Boolean, ByRef DES As String) As String
            'if array (A) is Nothing then do not change sizes
            'if array (A) is has same number fo stages do not change it
            'else redim
            Dim i As Integer
            Dim S As String = ""
            If A IsNot Nothing Then
                Dim m As Integer = A.GetUpperBound(0)
                If m < n Then
                    ReDim Preserve A(n)
                    For i = m To n
                        A(i) = A(m)
                    Next i
                    S = DES & " number of stages was " & m & ", changed to " & n
                End If
            Else
                ReDim Preserve A(n)
                S = DES & " number of stages was changed to " & n
            End If
            If S <> "" Then
                Return S
            End If
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Integer version of the same resize. New slots copy the old last value, a Nothing array
        ''' becomes zeros, and the result is Nothing when no resize happens.
        ''' </summary>
        Public Function ExamineStagesN(ByRef n As Integer, ByRef A() As Integer, ByRef DES As String) As String
            'if array (A) is Nothing then do not change sizes
            'if array (A) is has same number fo stages do not change it
            'else redim
            Dim i As Integer
            Dim S As String = ""
            If A IsNot Nothing Then
                Dim m As Integer = A.GetUpperBound(0)
                If m < n Then
                    ReDim Preserve A(n)
                    For i = m To n
                        A(i) = A(m)
                    Next i
                    S = DES & " number of stages was " & m & ", changed to " & n
                End If
            Else
                ReDim Preserve A(n)
                S = DES & " number of stages was changed to " & n
            End If
            If S <> "" Then
                Return S
            End If
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Runs the same stage-0 elevation check at each wall as ExamineDSnlSameSurfaceZeroStage,
        ''' but without dialogs or changes. tempS is cleared first. The result is True if either
        ''' wall has a mismatch and is left at False otherwise. Elevations are compared for exact
        ''' equality, with no rounding.
        ''' </summary>
        Public Function ExamineSameSurfaceZeroStage(ByRef tempS As String) As Boolean
            'surface points next to wall have different elevation, show message
            tempS = ""
            If UseSprings Then
                Dim Max As Integer
                Max = Staging(0).S(0).SurfaceL.GetUpperBound(0)
                If Staging(0).S(0).SurfaceL(Max).Y <> Staging(0).S(0).SurfaceR(0).Y Then
                    tempS = tempS & "Stage 0: Surface points left and right of 1st wall have different elevations. In non-linear analysis points must have same elevation." & vbCrLf
                    ExamineSameSurfaceZeroStage = True
                End If
                If UseRightWall Then
                    Max = Staging(1).S(0).SurfaceL.GetUpperBound(0)
                    If Staging(1).S(0).SurfaceL(Max).Y <> Staging(1).S(0).SurfaceR(0).Y Then
                        tempS = tempS & "Stage 0: Surface points left and right of 2nd wall have different elevations. In non-linear analysis points must have same elevation." & vbCrLf
                        ExamineSameSurfaceZeroStage = True
                    End If
                End If
            End If
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Only for AXI_HOLLOW sections. Returns True at the first wall section, or wall element
        ''' section at any stage, that WallTypeNotApplicableForAxisym rejects, and can show a
        ''' warning box. For other shapes, or when nothing is rejected, the result is False.
        ''' </summary>
        Public Function CheckAxisymWallProp(ByVal OptShowWarnignB As Boolean, ByRef P3 As Project3D_Deep) As Boolean

            Dim tempS As String = ""
            Dim i As Integer

            CheckAxisymWallProp = False
            If Me.ShapeType <> eSECTIONTYPE.AXI_HOLLOW Then Exit Function
            For i = 0 To GetNumberOfWalls()
                If WallTypeNotApplicableForAxisym(GetWallSection(i, P3), tempS, Staging(i).MyWall, P3.GeneralInfo) Then
                    CheckAxisymWallProp = True
                    GoTo stopME
                End If
            Next
            'Examine our wall elements
            If WallElements.Count <> 0 Then
                For i = 0 To WallElements.Count - 1
                    For j = 0 To GetNumberOfStages()
                        ' A wall element's section can change per stage, so each stage's
                        ' WallProperty index is checked. The elements are checked against wall 0's
                        ' MyWall.
                        If WallTypeNotApplicableForAxisym(P3.WallSections(WallElements(i).WallProperty(j)), tempS, Staging(0).MyWall, P3.GeneralInfo) Then
                            CheckAxisymWallProp = True
                            GoTo stopME
                        End If
                    Next
                Next i
            End If
stopME:
            If CheckAxisymWallProp = True Then
                If OptShowWarnignB Then 'Show warning
                    Dim OutMsg As String
                    Dim MyTitle As String
                    OutMsg = "One or more walls (or wall elements) uses a wall type that cannot be used in the axisymmetric analysis."
                    MyTitle = MyProgName & ":  Warning"
                    OutMsg = OutMsg & vbCrLf
                    OutMsg = OutMsg & "This could be a soldier pile or the specified tolerances result in a zero or negative effective wall width."
                    OutMsg = OutMsg & "Please change your wall properties."
                    ' For Italian, the whole English text is replaced, including the second
                    ' sentence.
                    If LangNumber = eLanguage.IT Then
                        OutMsg = "Analisi non eseguibile. Sezione non compatibile con il tipo di calcolo"
                        MyTitle = MyProgName & ":  Avviso"
                    End If
                    MsgBox(OutMsg, , MyTitle)
                End If
            End If

        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Resizes each support's per-stage parameters when its IsActive upper bound differs from
        ''' the stage count in either direction. Example: stages 0 to 3 and IsActive up to 5 means
        ''' REDIM_Support_Parameters(3, support). Only IsActive is measured, so the other per-stage
        ''' arrays are assumed to match it.
        ''' </summary>
        Public Function ExamineSupportStageNumbers() As String

            Dim maxSupport As Integer = Me.Supports.Count - 1
            Dim tempS As String = ""
            Dim MyNumberOfStages As Integer = GetNumberOfStages()
            Dim i As Integer
            For i = 0 To maxSupport
                Dim SupStages As Integer = Me.Supports(i).IsActive.GetUpperBound(0)
                If SupStages < MyNumberOfStages Or SupStages > MyNumberOfStages Then
                    REDIM_Support_Parameters(MyNumberOfStages, Me.Supports(i))
                    tempS &= "Support" & i & " : Difference between number of stages and active stages. Issue fixed" & vbCrLf
                End If
            Next i
            Return tempS
        End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' Adds up CheckSurfaceIntegrity over every stage of every wall. The Integer function
        ''' result starts at 0 and collects the sum. Every wall needs at least GetNumberOfStages()+1
        ''' stage entries.
        ''' </summary>
        Public Function ExamineDoublePointsInSurfaces() As Integer
            Dim i As Integer
            Dim j As Integer
            For i = 0 To GetNumberOfStages()
                For j = 0 To GetNumberOfWalls()
                    ExamineDoublePointsInSurfaces = ExamineDoublePointsInSurfaces + Staging(j).S(i).CheckSurfaceIntegrity()
                Next j
            Next i

        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' When this section is linked to another design section, and LinkIndex is not this
        ''' section's own index DSindex, copies that section's data into this one through
        ''' Copy_DesignSection. Any exception ends the copy at the point it occurred and is not
        ''' reported.
        ''' </summary>
        Public Sub PassFromLinkedDesignSection(ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)

            Try
                If LinkToDesignSection Then
                    If LinkIndex <> DSindex Then
                        Copy_DesignSection(P3.DesignSections(LinkIndex), True, True, True, True, True, True, True, False, False, False, False, True, True, P3)
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub
        'CUSTOM WALL SECTIONS in LineMode

    End Class

End Module
