' Handlers that apply one parsed voice command to a deep-excavation project: wall beams,
' excavation width, wall length and spacing, wall reinforcement, model elevation, horizontal
' support spacing, water density, the no-wall mode and bitmap refresh flags. Each handler receives
' a design section index, usually a wall index where a negative value means every wall, the
' project and the command result, and reads its values from the result's number list, description
' strings, intents and reason actions. Most handlers first resolve the parent design section with
' GetMyDSparent; the beam and reinforcement handlers index DesignSections directly. Several finish
' with Recheck_Stages or RecheckSurfacesAndItems so stages, surfaces and items match the edited
' geometry.
Imports HelixPile.Modmain
Imports HelixPile.MOD_DeepSpeech
Imports HelixPile.MOD_3D_Project


Partial Module MOD_DeepCommandCenter

    Partial Class DeepCommandCenters


        ''' <summary>
        ''' Sets the steel beam of one wall, or of every wall when Windex is negative, from the last
        ''' description string of the command. Walls whose type class does not use a steel beam are
        ''' skipped.
        ''' </summary>
        Public Sub ChangeWallBeam(ByRef DSindex As Integer, ByRef Windex As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult)
            ' Beam adjust
            Dim DS As DesignSection = P3.DesignSections(DSindex)
            Dim nWallL As Integer = DS.GetNumberOfWalls()
            Dim wIndexFrom As Integer
            Dim wIndexBy As Integer
            ' GetNumberOfWalls acts as the highest wall index here, so the loop runs 0 To nWallL
            ' inclusive; with nWallL = 1 it visits walls 0 and 1.
            If Windex < 0 Then
                wIndexFrom = 0
                wIndexBy = nWallL
            Else
                wIndexFrom = Windex
                wIndexBy = Windex
                If Windex > nWallL Then
                    Exit Sub
                End If
            End If

            For iw As Integer = wIndexFrom To wIndexBy
                ' Get the wall first:
                Dim iWP3 As Integer = P3.DesignSections(DSindex).Staging(Math.Max(iw, 0)).MyWall.MyWallIndex
                Dim WTC As WallTypeClass = WallTypeClasses(P3.WallSections(iWP3).WallTypeClassIndex)
                If Not WTC.UsesSteelBeam Then
                    Continue For
                End If
                Dim flag As Boolean = False
                ' The last description entry is taken as the section name, so MyDescribe must hold
                ' at least one entry.
                Dim s As String = MyVC.MyDescribe(MyVC.MyDescribe.Count - 1)
                ' A-pile walls get the name parsed as a pipe section and always count as changed;
                ' other walls count as changed only when the steel member database lookup
                ' succeeds.
                If WTC.PileType = EmbedmentType.APile Then
                    PipeSectionEnter(s, WTC.FillWithConcrete, P3.WallSections(iWP3).Beam, P3.GeneralInfo)
                    flag = True
                Else
                    Dim sName As String = s
                    flag = GetSteelBeamFromDataBaseNew(sName, P3.WallSections(iWP3).Beam, ReadMetricSteelMemberDatabase, P3.GeneralInfo.UnitSystem, True)
                End If
                ' A wall section can be listed by several design sections, so every design section
                ' that lists this wall rechecks its surfaces and items, not only the one that was
                ' addressed.
                If flag Then
                    For Each ds2 As DesignSection In P3.DesignSections
                        Dim l As List(Of Integer) = ds2.ListOfWallSections()
                        If l.Contains(iWP3) Then
                            ds2.RecheckSurfacesAndItems(P3)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sets the excavation width from the absolute value of the first spoken number; a missing
        ''' or zero number leaves the model unchanged. Only models with no wall or with walls 0 and
        ''' 1 are handled; any other wall count returns at once.
        ''' </summary>
        Public Sub ChangeExcavationWidth(ByRef DSindex As Integer, ByRef Windex As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult)
            ' changes excavation only WITHOUT supports and data:
            If MyVC.MyNumber Is Nothing OrElse MyVC.MyNumber.Count = 0 Then Exit Sub
            Dim [neW] As Double = Math.Abs(MyVC.MyNumber(0))
            If [neW] = 0.0 Then Exit Sub
            Dim DSi As Integer = GetMyDSparent(P3.DesignSections, DSindex)
            Dim DS As DesignSection = P3.DesignSections(DSi)
            Dim nWallL As Integer = DS.GetNumberOfWalls()
            Dim stagesM As Integer = DS.GetNumberOfStages()
            Select Case nWallL
                ' With no wall, the final-stage surface elevations decide the side that moves:
                ' when the right is higher, the right boundary becomes the first right-surface
                ' point X plus the width, otherwise (ties included) the left boundary becomes the
                ' wall X minus the width. Example: ELleft 10, ELright 12 and width 8 set Right to
                ' SurfaceR(0).X + 8.
                Case 0
                    ' Null Model
                    Dim ELleft As Double = DS.Staging(0).S(stagesM).GetSurfaceELleft()
                    Dim ELright As Double = DS.Staging(0).S(stagesM).GetSurfaceELright()
                    Dim lr As Integer = -1
                    If ELright > ELleft Then lr = 1
                    Select Case lr
                        Case -1
                            ' Left
                            DS.ProjectInfo.Left = DS.Staging(0).MyWall.X - [neW]
                            DS.MyInfo.Left = DS.ProjectInfo.Left
                        Case 1
                            ' Right
                            DS.ProjectInfo.Right = DS.Staging(0).S(stagesM).SurfaceR(0).X + [neW]
                            DS.MyInfo.Right = DS.ProjectInfo.Right
                    End Select
                    Recheck_Stages(DS.ProjectInfo, DS, P3)
                    DS.ResetGlobalXY()
                    Exit Sub
                Case 1
                    ' multi propped walls 
                Case Else
                    Exit Sub
            End Select
            ' Wall 1 is always the one moved, so wall 0 stays fixed; with wall 0 at X = 0 and a
            ' width of 8, wall 1 ends at X = 8.
            Dim numIndex As Integer = 1  ' active Wall
            Dim Olds As Double = DS.Staging(numIndex).MyWall.X
            ' The spoken width is measured from wall 0 to give wall 1's X. The old X is passed so
            ' its items can follow the change.
            DS.Staging(numIndex).MyWall.X = DS.Staging(0).MyWall.X + [neW]
            DS.ExamineWallItems(DS.Staging(numIndex).MyWall, numIndex, Olds, False, True, P3, DSindex)
            If numIndex > 0 Then
                Dim iiN As Integer = numIndex - 1
                DS.MyWallIndex(iiN)
                ' Wall 0 is examined with its own current X as the old value, so its position is
                ' unchanged while its items are rechecked against the moved wall 1.
                DS.ExamineWallItems(DS.MyWall(iiN), iiN, DS.MyWall(iiN).X, False, True, P3, DSindex)
            End If
            ' Stages are rechecked for the whole section first, then stages and items from the
            ' moved wall.
            Recheck_Stages(DS.ProjectInfo, DS, P3)
            Recheck_StagesAndItems(DS, numIndex, P3)

        End Sub
        ''' <summary>
        ''' Sets the wall length L to the absolute value of the first number; zero or a missing
        ''' number does nothing, and a wall index above the last wall index returns.
        ''' </summary>
        Public Sub ChangeWallLength(ByRef DSindex As Integer, ByRef Windex As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult)
            If MyVC.MyNumber Is Nothing OrElse MyVC.MyNumber.Count = 0 Then Exit Sub
            Dim [neW] As Double = Math.Abs(MyVC.MyNumber(0))
            If [neW] = 0.0 Then Exit Sub
            Dim DSi As Integer = GetMyDSparent(P3.DesignSections, DSindex)
            Dim DS As DesignSection = P3.DesignSections(DSi)
            Dim nWallL As Integer = DS.GetNumberOfWalls()
            If Windex > nWallL Then Exit Sub
            Dim stagesM As Integer = DS.GetNumberOfStages()
            Select Case nWallL
                ' With no wall only staging slot 0 is set; otherwise a negative Windex sets every
                ' slot from 0 to nWallL and a non-negative one sets just that slot.
                Case 0
                    ' Null Model
                    DS.Staging(0).MyWall.L = [neW]
                    Exit Sub
                Case Else
                    If Windex < 0 Then
                        For i As Integer = 0 To nWallL
                            DS.Staging(i).MyWall.L = [neW]
                        Next
                        Exit Sub
                    Else
                        DS.Staging(Windex).MyWall.L = [neW]
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Sets the spacing S of one wall, where a negative Windex selects wall 0, and keeps the
        ''' active, passive and water spacings consistent with it.
        ''' </summary>
        Public Sub ChangeWallSpacing(ByRef DSindex As Integer, ByRef Windex As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult)
            If MyVC.MyNumber Is Nothing OrElse MyVC.MyNumber.Count = 0 Then Exit Sub
            Dim DSi As Integer = GetMyDSparent(P3.DesignSections, DSindex)
            Dim DS As DesignSection = P3.DesignSections(DSi)
            Dim iw As Integer = Math.Max(Windex, 0)
            If iw > DS.GetNumberOfWalls() Then Exit Sub
            Dim wi As Integer = DS.MyWallIndex(iw)
            Dim w As Wall = P3.WallSections(wi)
            ' The spoken value is floored at 0.01, so zero or a negative spacing becomes 0.01.
            w.S = Math.Max(MyVC.MyNumber(0), 0.01)
            Select Case w.WallType
                ' Wall type 0 only caps the three partial spacings at S: with S = 2.5 and Sact =
                ' 3, Sact becomes 2.5 and a smaller Spass stays as it was.
                Case 0
                    ' general checks:
                    w.Sact = Math.Min(w.Sact, w.S)
                    w.Spass = Math.Min(w.Spass, w.S)
                    w.Swater = Math.Min(w.Swater, w.S)
                ' Types 1, 10 and 11 force every spacing to 1.0 and so override the spoken value;
                ' every other type copies S into all three.
                Case 1, 10, 11
                    w.S = 1.0
                    w.Sact = 1.0
                    w.Spass = 1.0
                    w.Swater = 1.0
                Case Else
                    w.Sact = w.S
                    w.Spass = w.S
                    w.Swater = w.S
            End Select

        End Sub
        ''' <summary>
        ''' Applies rebar size and bar count intents to the top and/or bottom rebar rows of every
        ''' concrete section of each addressed wall; a negative Windex addresses walls 0 to nWallL
        ''' inclusive.
        ''' </summary>
        Public Sub ChangeWallReinforcement(ByRef DSindex As Integer, ByRef Windex As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult)
            Dim DS As DesignSection = P3.DesignSections(DSindex)
            Dim nWallL As Integer = DS.GetNumberOfWalls()
            Dim wIndexFrom As Integer
            Dim wIndexBy As Integer
            If Windex < 0 Then
                wIndexFrom = 0
                wIndexBy = nWallL
            Else
                wIndexFrom = Windex
                wIndexBy = Windex
                If Windex > nWallL Then
                    Exit Sub
                End If
            End If
            For iw As Integer = wIndexFrom To wIndexBy
                Dim iWP3 As Integer = P3.DesignSections(DSindex).Staging(Math.Max(iw, 0)).MyWall.MyWallIndex
                Dim WTC As WallTypeClass = WallTypeClasses(P3.WallSections(iWP3).WallTypeClassIndex)
                If Not WTC.UsesRebarMAT Then
                    ' Walls without a rebar mat are skipped, and later walls in the range are
                    ' still processed.
                    Continue For
                End If
                Dim w As Wall = P3.WallSections(iWP3)
                Dim doTop As Boolean = True
                Dim doBot As Boolean

                ' The first diaphragm section's type picks the face: sheet and anchor-slab types
                ' edit the top rows only and ignore face intents. Other types default to the
                ' bottom, and when both face intents are present the top intent wins because it is
                ' tested last.
                Select Case w.Diaphragm(0).Type
                    Case concreteSectionType.Sheet, concreteSectionType.anchorSlab
                        doBot = False
                    Case Else
                        doTop = False
                        doBot = True
                        If MyVC.MyIntends.Contains(CommandIntends.ChangeWallBottomReinforcement) Then doTop = False : doBot = True
                        If MyVC.MyIntends.Contains(CommandIntends.ChangeWallTOPreinforcement) Then doTop = True : doBot = False
                End Select
                ' The position of the "reinforcement to" entry in the description list anchors the
                ' rebar names; each ChangeRebarSize intent advances one entry and reads the rebar
                ' name there, and ChangeNumberOfBars also advances the position though it takes
                ' its count from the first number.
                Dim lastMyDES As Integer = MyVC.MyDescribe.LastIndexOf("reinforcement to")
                For Each MyIntend As CommandIntends In MyVC.MyIntends
                    Try
                        Select Case MyIntend
                            Case CommandIntends.ChangeRebarSize
                                lastMyDES += 1
                                Dim Rd As Rebar = RebarFrom(Rebars(), MyVC.MyDescribe(lastMyDES))
                                ' A rebar with a diameter of zero or less is not applied, so an
                                ' unrecognised name leaves the bars untouched.
                                If Rd.D > 0.0 Then
                                    If doTop Then
                                        For Each cs As ConcreteSection In w.Diaphragm
                                            For wi As Integer = 0 To cs.RStop.GetUpperBound(0)
                                                cs.RStop(wi).R = Rd
                                            Next
                                        Next
                                    End If
                                    If doBot Then
                                        For Each cs As ConcreteSection In w.Diaphragm
                                            For wi As Integer = 0 To cs.RSbot.GetUpperBound(0)
                                                cs.RSbot(wi).R = Rd
                                            Next
                                        Next
                                    End If
                                End If
                            Case CommandIntends.ChangeNumberOfBars
                                lastMyDES += 1
                                ' CInt rounds to the nearest integer with halves going to the even
                                ' value, so 4.5 gives 4 bars; a count of zero or less is ignored.
                                Dim Nb As Integer = CInt(MyVC.MyNumber(0))
                                If Nb > 0 Then
                                    If doTop Then
                                        For Each cs As ConcreteSection In w.Diaphragm
                                            For wi As Integer = 0 To cs.RStop.GetUpperBound(0)
                                                cs.RStop(wi).N = Nb
                                            Next
                                        Next
                                    End If
                                    If doBot Then
                                        For Each cs As ConcreteSection In w.Diaphragm
                                            For wi As Integer = 0 To cs.RSbot.GetUpperBound(0)
                                                cs.RSbot(wi).N = Nb
                                            Next
                                        Next
                                    End If
                                End If
                        End Select
                    Catch ex As Exception

                    End Try

                Next

            Next iw

        End Sub
        ''' <summary>
        ''' Moves the whole section vertically so wall 0's top reaches the spoken elevation; with
        ''' the top at 100 and 102 spoken, Move_All gets a shift of +2.
        ''' </summary>
        Public Sub ChangeInitialModelElevation(ByRef DSindex As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult)
            If MyVC.MyNumber Is Nothing OrElse MyVC.MyNumber.Count = 0 Then Exit Sub
            Dim DSi As Integer = GetMyDSparent(P3.DesignSections, DSindex)
            Dim DS As DesignSection = P3.DesignSections(DSi)
            Dim newV As Double = MyVC.MyNumber(0)
            Dim oldV As Double = DS.Staging(0).MyWall.Top
            Move_All(0.0, newV - oldV, DS, True, True, False, True, True, True, True, False)
        End Sub

        ''' <summary>
        ''' Sets the horizontal spacing S of supports; the last number is the spacing and, when two
        ''' or more numbers are given, the first is a 1-based support ordinal. Example: numbers {2,
        ''' 3.5} set the second support's spacing to 3.5.
        ''' </summary>
        Public Sub ChangeSupportSpacingHorizontal(ByRef DSindex As Integer, ByRef Windex As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, Optional ByVal MyOverrideSupType As Integer = -2)
            If MyVC.MyNumber Is Nothing OrElse MyVC.MyNumber.Count = 0 Then Exit Sub
            Dim SupportTypeCode As Integer = -1
            ' Reason actions narrow edits to one support type code; a later test replaces an
            ' earlier one, so code 2 beats 1 and 1 beats 0, and any override above -2 replaces
            ' them all, with -1 meaning every type.
            If MyVC.MyReasonActs.Contains(CommandReasonAction.ChangeSupportsClosestToGroundSurface) Then SupportTypeCode = 0
            If MyVC.MyReasonActs.Contains(CommandReasonAction.ChangeSupportsClosestToBottomExcavation) Then SupportTypeCode = 1
            If MyVC.MyReasonActs.Contains(CommandReasonAction.ChangeSupportsClosestToTopExcavation) Then SupportTypeCode = 2
            If MyOverrideSupType > -2 Then SupportTypeCode = MyOverrideSupType
            Dim siG As Integer = MyVC.MyNumber.Count - 1
            Dim [neW] As Double = Math.Abs(MyVC.MyNumber(siG))
            Dim isupA2Edit As Integer = -1
            If siG > 0 Then isupA2Edit = CInt(MyVC.MyNumber(0) - 1)
            ' The ChangeAt end-reason discards the ordinal, so every matching support is edited.
            If MyVC.MyReasonActs.Contains(CommandEndReasonAction.ChangeAt) Then isupA2Edit = -1

            If [neW] <= 0.0 Then Exit Sub
            Dim DSi As Integer = GetMyDSparent(P3.DesignSections, DSindex)
            Dim DS As DesignSection = P3.DesignSections(DSi)
            Dim nWallL As Integer = DS.GetNumberOfWalls()
            If Windex > nWallL Then Exit Sub
            Dim stagesM As Integer = DS.GetNumberOfStages()

            ' An ordinal beyond the total support count returns; otherwise the ordinal still
            ' counts only within the supports listed for the chosen wall.
            If isupA2Edit > DS.Supports.Count - 1 Then Exit Sub
            If isupA2Edit < 0 Then
                ' all supports: - with given support type - if any: or if nothing given - all of them
                If nWallL = 0 Then
                    For Each sp As Support In DS.Supports
                        If (sp.WallIndex = 0 Or sp.WallIndexEnd = 0) AndAlso (SupportTypeCode < 0 Or sp.Type = SupportTypeCode) Then
                            sp.S = [neW]
                        End If
                    Next
                Else
                    If Windex < 0 Then
                        For Each sp As Support In DS.Supports
                            If (SupportTypeCode < 0 Or sp.Type = SupportTypeCode) Then
                                sp.S = [neW]
                            End If
                        Next
                    Else
                        For Each sp As Support In DS.Supports
                            If (sp.WallIndex = Windex Or sp.WallIndexEnd = Windex) AndAlso (SupportTypeCode < 0 Or sp.Type = SupportTypeCode) Then
                                sp.S = [neW]
                            End If
                        Next
                    End If
                End If
            Else
                ' only these one
                If nWallL = 0 Then
                    Dim LiS As New List(Of Integer)
                    LiS = DS.ListOfSupportsAtWallDoNotCheckActive(0, True, False)
                    If LiS.Count > 0 And isupA2Edit <= LiS.Count - 1 Then
                        DS.Supports(LiS(isupA2Edit)).S = [neW]
                    End If
                Else
                    ' With a negative Windex, the same ordinal is applied to each wall's own
                    ' support list, so the nth support of every wall gets the spacing.
                    If Windex < 0 Then
                        ' all walls:
                        Dim wI As Integer
                        For wI = 0 To DS.GetNumberOfWalls()
                            Dim LiS As New List(Of Integer)
                            LiS = DS.ListOfSupportsAtWallDoNotCheckActive(wI, True, False)
                            If LiS.Count > 0 And isupA2Edit <= LiS.Count - 1 Then
                                DS.Supports(LiS(isupA2Edit)).S = [neW]
                            End If
                        Next
                    Else
                        ' this wall only
                        Dim LiS As New List(Of Integer)
                        LiS = DS.ListOfSupportsAtWallDoNotCheckActive(Windex, True, False)
                        If LiS.Count > 0 And isupA2Edit <= LiS.Count - 1 Then
                            DS.Supports(LiS(isupA2Edit)).S = [neW]
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Pairs an elevation with a support index.
        ''' </summary>
        Public Structure Support_EL_Index
            Public EL As Double
            Public iSP As Integer
        End Structure
        ''' <summary>
        ''' Sets the water unit weight from the density type on every staging slot, 0 through the
        ''' last wall index, of every design section; a non-positive weight from WaterSetDensity
        ''' changes nothing.
        ''' </summary>
        Public Sub ChangeWaterDensityAllDS(ByRef TYP As Integer, ByRef P3 As Project3D_Deep)
            Dim g As Double = WaterSetDensity(TYP, P3.GeneralInfo)
            If g <= 0.0 Then Exit Sub
            For Each DS As DesignSection In P3.DesignSections
                For ii As Integer = 0 To DS.GetNumberOfWalls()
                    DS.Staging(ii).Water.g = g
                Next
            Next
        End Sub
        ''' <summary>
        ''' Resolves the parent section, then sets the no-wall flag on every section linked to it
        ''' and marks each as not calculated, so earlier results are not reused.
        ''' </summary>
        Public Shared Sub SetNoWallToDesignSection(ByRef dsIndex As Integer, ByRef val As Boolean, ByRef P3 As Project3D_Deep)
            Dim DSi As Integer = GetMyDSparent(P3.DesignSections, dsIndex)
            Dim li As List(Of Integer) = DesignSection.ListOfLinkedDS(P3.DesignSections, DSi)
            For Each i As Integer In li
                P3.DesignSections(i).IsCalculated = False
                SetNoWallModel(P3.DesignSections(i), val, P3)
            Next
        End Sub
        ''' <summary>
        ''' The flag is always stored, but stages and water loads are rechecked only when the
        ''' wall-less model is switched on.
        ''' </summary>
        Public Shared Sub SetNoWallModel(ByRef DS As DesignSection, ByRef val As Boolean, ByRef P3 As Project3D_Deep)
            DS.DontUseWalls = val
            If Not val Then Exit Sub
            Recheck_Stages(DS.ProjectInfo, DS, P3)
            Recheck_LoadsWaterAndOthers(DS, 0, P3)
        End Sub
        ''' <summary>
        ''' Marks the bitmaps of every design section, or only section nD, for an immediate update;
        ''' if nD is out of range the exception is swallowed and no section is marked.
        ''' </summary>
        Public Sub UpdateBitmapsNow(ByRef DS() As DesignSection, ByRef UpdateAllB As Boolean, ByRef nD As Integer)
            ' sets pictures as needed to update now
            Dim i1 As Integer
            Dim i2 As Integer
            If UpdateAllB Then
                i1 = 0 : i2 = DS.GetUpperBound(0)
            Else
                i1 = nD : i2 = nD
            End If
            Try
                For i As Integer = i1 To i2
                    DS(i).UpdateBitmapsNow = True
                Next
            Catch ex As Exception

            End Try

        End Sub

    End Class
End Module
