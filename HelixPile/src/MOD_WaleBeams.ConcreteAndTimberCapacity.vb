' Checks the capacity of wale beams made from concrete or timber, and picks the web orientation
' angle of the section at its support. Both capacity routines build two check entries per section:
' the even index is the span and the odd index is the support. Each entry gets factored loads and
' is sent to a section analyser. The capacities are then taken back to the unfactored basis, and
' the governing entry of each pair is written into the class's shared per-section arrays
' (StressCheck, PULT, MxULT and the others). IsActive, FS_DL and the demand arrays (Mxx, Myy, P,
' Vxx, Vyy, MxLLsup, MyLLsup) must all cover the same section indices. Find_Angle passes
' rectangular sections and non-type-0 sections to FindAngle_RectSection, which looks only at the
' support type, the sign of the cosine of the support angle and which wall the beam sits on.
Partial Module MOD_WaleBeams
    Partial Public Class WaleBeam

        '-----------------------------------------

        Public Sub CalculateConcreteCap(ByRef WS As WaleSection, ByRef MyResult As String,
            ByRef MyC As ConcreteCode, ByRef MC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation,
                                        ByRef FS_DL() As Double,
                                        ByRef DS As DesignSection, tempDir As String, JobName As String)

            ' nsp stays at 1, so concrete loads are not split among beams, whereas the timber
            ' routine divides by nBeams.
            Dim nsp As Integer = 1
            ' Each section takes two slots, so nTotal is the last slot index; for example 3
            ' sections (nSec = 2) use slots 0 to 5.
            Dim nSec As Integer = IsActive.GetUpperBound(0)
            Dim nTotal As Integer = 2 * (nSec + 1) - 1
            Dim Beams(nTotal) As SteelBeam
            Dim SecChecks(nTotal) As Concrete_Check
            Dim Loads(nTotal) As BeamLoad
            Dim MatIndex(nTotal) As Integer
            Dim SectionIndex(nTotal) As Integer
            Dim BeamNames(nTotal) As String
            For i = 0 To nSec
                ' Slot 2i holds the span check of section i and slot 2i+1 holds its support check;
                ' the loop after the analysis relies on this pairing.
                Dim SS As Integer = i * 2
                Beams(SS) = WS.BM
                BeamNames(SS) = "SPAN" & i
                MatIndex(SS) = WS.SteelMatIndex
                SectionIndex(SS) = SS

                'SPAN

                Loads(SS).Mx = -FS_DL(i) * Mxx(i) / nsp
                Loads(SS).Myy = FS_DL(i) * Myy(i) / nsp
                Loads(SS).P = FS_DL(i) * P(i) / nsp
                Loads(SS).Vx = FS_DL(i) * Vxx(i) / nsp
                Loads(SS).Vy = FS_DL(i) * Vyy(i) / nsp

                ' The span check uses the member's overall and unbraced lengths with effective
                ' length factors of 1 and no self-weight.
                SecChecks(SS).Ltotal = Ltotal
                SecChecks(SS).Ly = LunbracedY
                SecChecks(SS).Lx = Lx
                SecChecks(SS).Kx = 1
                SecChecks(SS).Ky = 1
                SecChecks(SS).IncludeWeight = False
                SecChecks(SS).UseAngleA = False
                SecChecks(SS).AnA = 0
                SecChecks(SS).AnB = 0

                'SUP
                SS += 1
                ' The support entry shares axial and shear demands with the span, but its moments
                ' come from MxLLsup/MyLLsup and it uses a fixed length of 0.5 in place of the
                ' member lengths.
                Beams(SS) = WS.BM
                MatIndex(SS) = WS.SteelMatIndex
                SectionIndex(SS) = SS
                BeamNames(SS) = "SUP" & i
                Loads(SS).Mx = -FS_DL(i) * MxLLsup(i) / nsp
                Loads(SS).Myy = FS_DL(i) * MyLLsup(i) / nsp
                Loads(SS).P = FS_DL(i) * P(i) / nsp
                Loads(SS).Vx = FS_DL(i) * Vxx(i) / nsp
                Loads(SS).Vy = FS_DL(i) * Vyy(i) / nsp

                SecChecks(SS).Ltotal = 0.5
                SecChecks(SS).Ly = 0.5
                SecChecks(SS).Lx = 0.5
                SecChecks(SS).Kx = 1
                SecChecks(SS).Ky = 1
                SecChecks(SS).IncludeWeight = False
                SecChecks(SS).UseAngleA = False
                SecChecks(SS).AnA = 0
                SecChecks(SS).AnB = 0
            Next


            ' Option1/2, Value1/2 and SingleCheck are passed without being set; the results used
            ' below are read back from the elements of the SecChecks array after the call.
            Dim Option1 As Boolean
            Dim Option2 As Boolean
            Dim Value1 As Double
            Dim Value2 As Double
            Dim Report As New MyXML_Result
            Dim SUP As New Support_New
            Dim SingleCheck As Concrete_Check
            SUP.GenerateFiles_OneSlabGeneral(WS.SL, False, False, Loads, SingleCheck, SecChecks, Option1, Option2, 1, Value1, Value2, MC, MREB, MyC, MyI, tempDir, JobName, -1, DS.ConcCodeIndex, Report)
            For i = 0 To nSec
                'SPAN
                If IsActive(i) = True Then
                    Dim iSPAN As Integer = i * 2
                    Dim iSup As Integer = iSPAN + 1
                    ' The capacities were found under factored loads, so dividing by FS_DL(i) puts
                    ' them on the same basis as the unfactored demands (Mxx, Myy) used for the
                    ' ratios below; for example Pcap 300 with FS_DL 1.5 becomes 200. McapYbot is
                    ' not scaled here.
                    SecChecks(iSPAN).Pcap = SecChecks(iSPAN).Pcap / FS_DL(i)
                    SecChecks(iSPAN).McapXbot = SecChecks(iSPAN).McapXbot / FS_DL(i)
                    SecChecks(iSPAN).McapXtop = SecChecks(iSPAN).McapXtop / FS_DL(i)
                    SecChecks(iSPAN).VcapX = SecChecks(iSPAN).VcapX / FS_DL(i)
                    SecChecks(iSPAN).VcapY = SecChecks(iSPAN).VcapY / FS_DL(i)
                    SecChecks(iSup).Pcap = SecChecks(iSup).Pcap / FS_DL(i)
                    SecChecks(iSup).McapXbot = SecChecks(iSup).McapXbot / FS_DL(i)
                    SecChecks(iSup).McapXtop = SecChecks(iSup).McapXtop / FS_DL(i)
                    SecChecks(iSup).VcapX = SecChecks(iSup).VcapX / FS_DL(i)
                    SecChecks(iSup).VcapY = SecChecks(iSup).VcapY / FS_DL(i)

                    ' SLCHECK keeps both rescaled entries for the section: row 0 is the span and
                    ' row 1 is the support.
                    SLCHECK(0, i) = SecChecks(iSPAN)
                    SLCHECK(1, i) = SecChecks(iSup)


                    Dim Index As Integer
                    ' The governing entry is the one with the higher StressCheck, and a tie goes
                    ' to the span. It supplies PULT, MxULT and MyULT.
                    If SecChecks(iSPAN).StressCheck >= SecChecks(iSup).StressCheck Then
                        Index = iSPAN
                    Else
                        Index = iSup
                    End If

                    StressCheck(i) = SecChecks(Index).StressCheck
                    ' The shear ratio is the larger StressCheckVX of the two entries, whichever
                    ' entry governs overall.
                    StressCheckV(i) = Math.Max(SecChecks(iSPAN).StressCheckVX, SecChecks(iSup).StressCheckVX)
                    PULT(i) = SecChecks(Index).Pcap
                    MxULT(i) = SecChecks(Index).McapXbot
                    ' McapYbot was not divided in the rescaling block above, so it is divided by
                    ' FS_DL(i) here, unlike McapXbot.
                    MyULT(i) = SecChecks(Index).McapYbot / FS_DL(i)
                    ' A ratio stays at 100 when its capacity is zero, so a zero capacity dominates
                    ' the result; otherwise, for example, Mxx = 20 against MxULT = 40 gives 0.5.
                    Dim ms As Double = 100
                    Dim ms2 As Double = 100
                    If MxULT(i) <> 0 Then
                        ms = Math.Abs(Mxx(i) / MxULT(i))
                    End If
                    If MyULT(i) <> 0 Then
                        ms2 = Math.Abs(Myy(i) / MyULT(i))
                    End If

                    StressCheckM(i) = Math.Max(ms, ms2)
                    ' The reported ratio is the higher of the analyser's combined ratio and the
                    ' moment ratios found here.
                    StressCheck(i) = Math.Max(StressCheck(i), StressCheckM(i))
                Else
                    ' Inactive sections report zero ratios, but their capacity entries (PULT,
                    ' MxULT, MyULT) and SLCHECK keep whatever they held before.
                    StressCheck(i) = 0
                    StressCheckM(i) = 0
                    StressCheckV(i) = 0
                End If

            Next

        End Sub
        ''' <summary>
        ''' Same span/support slot layout as the concrete routine, but each slot is analysed here by
        ''' TimberPileSTRdesign.AnalyzePost, and the per-beam capacities are scaled up by nBeams.
        ''' </summary>
        Public Sub CalculateTimberCap(ByRef WS As TimberSection, ByRef MyResult As String, ByRef MyC As TimberDesignCode, ByRef MTIMB() As StructuralMaterial,
                                       ByRef MyI As ProjectInformation, ByRef FS_DL() As Double, ByRef IsTemp() As Boolean)
            'Calculates the timber cap

            Dim ULSfac As Double
            ' The loads are shared equally among nBeams beams; for example Mxx = 30 with FS_DL 1.2
            ' and 3 beams gives 12 per beam.
            Dim nsp As Integer = nBeams
            Dim nSec As Integer = IsActive.GetUpperBound(0)
            Dim nTotal As Integer = 2 * (nSec + 1) - 1
            Dim Beams(nTotal) As Beam_Check
            Dim Loads(nTotal) As BeamLoad
            Dim BeamNames(nTotal) As String
            Dim MyR(nTotal) As MyXML_Result
            Dim IsTempSec(nTotal) As Boolean
            For i = 0 To nSec
                Dim SS As Integer = i * 2

                BeamNames(SS) = "SPAN" & i

                IsTempSec(SS) = IsTemp(i)
                ' In service design FS_DL(i) is overwritten with 1, and because FS_DL is ByRef the
                ' caller's array changes too. This must happen before the loads are built so that
                ' they stay unfactored.
                If MyC.IsService Then FS_DL(i) = 1
                ' Unlike the concrete routine, Mx keeps the sign of Mxx.
                Loads(SS).Mx = FS_DL(i) * Mxx(i) / nsp
                Loads(SS).Myy = FS_DL(i) * Myy(i) / nsp
                Loads(SS).P = FS_DL(i) * P(i) / nsp
                Loads(SS).Vx = FS_DL(i) * Vxx(i) / nsp
                Loads(SS).Vy = FS_DL(i) * Vyy(i) / nsp

                Beams(SS).Ltotal = Ltotal
                Beams(SS).Ly = LunbracedY
                Beams(SS).Lx = Lx
                ' The lateral-torsional length Lb equals the Y unbraced length, and the moment
                ' factors Cb, CmX and CmY are all 1.
                Beams(SS).Lb = LunbracedY
                Beams(SS).Kx = 1
                Beams(SS).Ky = 1
                Beams(SS).IncludeWeight = False
                Beams(SS).UseAngleA = False
                Beams(SS).AnA = 0
                Beams(SS).AnB = 0
                Beams(SS).Cb = 1
                Beams(SS).CmX = 1
                Beams(SS).CmY = 1
                ' Each slot gets its own result object, so each AnalyzePost call reports
                ' separately.
                MyR(SS) = New MyXML_Result


                'SUP
                SS += 1

                ' The support slot uses the same temporary-works flag as its span, moments from
                ' MxLLsup/MyLLsup, and a fixed length of 0.5.
                BeamNames(SS) = "SUP" & i
                IsTempSec(SS) = IsTemp(i)
                Loads(SS).Mx = FS_DL(i) * MxLLsup(i) / nsp
                Loads(SS).Myy = FS_DL(i) * MyLLsup(i) / nsp
                Loads(SS).P = FS_DL(i) * P(i) / nsp
                Loads(SS).Vx = FS_DL(i) * Vxx(i) / nsp
                Loads(SS).Vy = FS_DL(i) * Vyy(i) / nsp

                Beams(SS).Ltotal = 0.5
                Beams(SS).Ly = 0.5
                Beams(SS).Lx = 0.5
                Beams(SS).Lb = 0.5
                Beams(SS).Kx = 1
                Beams(SS).Ky = 1
                Beams(SS).IncludeWeight = False
                Beams(SS).UseAngleA = False
                Beams(SS).AnA = 0
                Beams(SS).AnB = 0
                Beams(SS).Cb = 1
                Beams(SS).CmX = 1
                Beams(SS).CmY = 1
                MyR(SS) = New MyXML_Result
            Next

            Dim DESTimb As New TimberPileSTRdesign
            Dim SecIndex As Integer

            ' Every slot is analysed with the material at WS.TimbMatIndex. StressCheck, Pa, MaX
            ' and the other fields are read back from Beams(SS) below, so AnalyzePost has to write
            ' its results into the entry it is passed.
            For SS = 0 To nTotal
                DESTimb.AnalyzePost(WS, Loads(SS), Beams(SS), MyI, MTIMB(WS.TimbMatIndex), MyC, False, IsTempSec(SS), MyR(SS))
            Next
            For i = 0 To nSec
                If IsActive(i) = True Then
                    ' ULSfac undoes the load factor on the capacities; in service mode it is 1.
                    ULSfac = FS_DL(i)
                    If MyC.IsService Then
                        ULSfac = 1
                    End If

                    Dim iSPAN As Integer = i * 2
                    Dim iSup As Integer = iSPAN + 1


                    ' The slot with the higher StressCheck governs axial, moment and shear
                    ' capacity, and a tie goes to the span.
                    If Beams(iSPAN).StressCheck >= Beams(iSup).StressCheck Then
                        SecIndex = iSPAN
                    Else
                        SecIndex = iSup
                    End If

                    StressCheck(i) = Beams(SecIndex).StressCheck
                    ' A per-beam capacity times nBeams gives the group capacity, which is then
                    ' unfactored; for example Pa = 50 with 2 beams and ULSfac 1.25 gives PULT =
                    ' 80.
                    PULT(i) = Beams(SecIndex).Pa * nBeams / ULSfac
                    MxULT(i) = Beams(SecIndex).MaX * nBeams / ULSfac
                    MyULT(i) = Beams(SecIndex).MaY * nBeams / ULSfac
                    VxULT(i) = Beams(SecIndex).VcapXX * nBeams / ULSfac
                    VyULT(i) = Beams(SecIndex).VcapYY * nBeams / ULSfac


                    ' The moment ratios default to 100 when a capacity is zero. Unlike the
                    ' concrete routine, StressCheck is not raised to the moment ratio here.
                    Dim ms As Double = 100
                    Dim ms2 As Double = 100
                    If MxULT(i) <> 0 Then
                        ms = Math.Abs(Mxx(i) / MxULT(i))
                    End If
                    If MyULT(i) <> 0 Then
                        ms2 = Math.Abs(Myy(i) / MyULT(i))
                    End If

                    StressCheckM(i) = Math.Max(ms, ms2)

                    ' The shear ratio picks its own governing slot, so it can come from a
                    ' different slot than the capacities above.
                    If Beams(iSPAN).StressCheckV >= Beams(iSup).StressCheckV Then
                        SecIndex = iSPAN
                    Else
                        SecIndex = iSup
                    End If

                    StressCheckV(i) = Beams(SecIndex).StressCheckV
                Else
                    ' Inactive sections report zero ratios, and their capacity arrays are left
                    ' unchanged.
                    StressCheck(i) = 0
                    StressCheckM(i) = 0
                    StressCheckV(i) = 0
                End If
            Next
        End Sub

#Region "ROTATION FUNCTION"


        ''' <summary>
        ''' Selects the routine by WalerSectionType: types 1 and 2 use the rectangular rules, and
        ''' type 0 uses the overload with the section at Index. Any other value returns 0, the
        ''' default of the function result.
        ''' </summary>
        Public Function Find_Angle(ByRef DS As DesignSection, ByRef WaleSections As List(Of WaleSection)) As Double
            Select Case WalerSectionType
                Case 1
                    Find_Angle = FindAngle_RectSection(DS)
                Case 0
                    Find_Angle = Find_Angle(DS, WaleSections(Index))
                Case 2
                    Find_Angle = FindAngle_RectSection(DS)
            End Select
        End Function

        ''' <summary>
        ''' Returns an angle in degrees. rotp, the support angle in radians, is used only for the
        ''' sign of its cosine. Sections whose Type is not 0 go straight to the rectangular rules.
        ''' </summary>
        Public Function Find_Angle(ByRef DS As DesignSection, ByRef wls As WaleSection) As Double

            Dim supIndex As Integer = Me.Supportindex
            Dim rotp As Double = DS.Supports(supIndex).Angle * Math.PI / 180
            Dim WebAngle As Double

            If Not wls.Type = 0 Then
                Return FindAngle_RectSection(DS)
            End If

            ' The starting web angle is the support angle when Auto_Angle is set, otherwise the
            ' user value Beta.
            If wls.Auto_Angle = True Then
                WebAngle = DS.Supports(supIndex).Angle
            Else
                WebAngle = wls.Beta
            End If

            'WEB ANGLE FROM ALIGN OR USER INPUT

            Dim CX As Double = Math.Cos(WebAngle * Math.PI / 180)
            ' Branches on the support type. Any type not listed ends at the final Return with the
            ' starting web angle.
            Select Case DS.Supports(supIndex).Type
                Case 0
                    'If angle = 0 degrees on model then draw the tale on negative
                    'If angle = 180 degrees on model then draw the tale on negative

                    'find the angle depending on right wall and section type
                    If DS.UseRightWall AndAlso (DS.Supports(supIndex).WallIndex >= 0 And DS.Supports(supIndex).WallIndexEnd >= 0 And DS.Supports(supIndex).WallIndex <> DS.Supports(supIndex).WallIndexEnd) Then

                        'determine which wall it is on

                        If Me.Wallindex = 0 Then
                            ' This branch runs only when right walls are used and the support's
                            ' start and end walls are both valid and different; wall 0 gives 180
                            ' and any other wall gives 0.
                            WebAngle = 180
                        Else
                            WebAngle = 0
                        End If

                        'depending on the section type alter the angle
                        If wls.IsChannel Then

                            If wls.UseMultipleBeams And wls.nBeams > 1 Then
                                'no change FOR MULTIPLE
                                Return WebAngle
                            Else
                                ' A single channel on two walls is always turned to -90, whatever
                                ' the sign of CX.
                                If CX > 0 Then
                                    Return -90
                                Else
                                    Return -90
                                End If
                            End If
                        End If

                        Return WebAngle

                    End If

                    ' With several beams (nBeams not 1) the starting angle, from the support angle
                    ' or Beta, is returned unchanged.
                    If wls.UseMultipleBeams = True AndAlso wls.nBeams <> 1 Then
                        Return WebAngle

                    Else
                        If wls.IsChannel = False Then
                            ' A single non-channel section snaps to 0 or 180 by the cosine of the
                            ' starting angle; for example 120 degrees gives a cosine of -0.5 and
                            ' so returns 180.
                            If CX > 0 Then
                                Return 0
                            Else
                                Return 180
                            End If
                        Else
                            If wls.UseMultipleBeams And wls.nBeams > 1 Then

                                If CX > 0 Then
                                    Return WebAngle - 90
                                Else
                                    Return WebAngle - 90
                                End If
                            Else
                                ' A single channel turns by 90 either way; for example a starting
                                ' angle of 30 degrees has a positive cosine and returns -90.
                                If CX > 0 Then
                                    Return -90
                                Else
                                    Return 90

                                End If
                            End If
                        End If

                    End If



                Case 1

                    ' Type 1 replaces the starting angle with the support angle minus 180,
                    ' ignoring Auto_Angle and Beta; for example 30 becomes -150.
                    WebAngle = DS.Supports(supIndex).Angle - 180

                    'find the angle depending on right wall and section type
                    If DS.UseRightWall Then

                        If DS.Supports(supIndex).WallIndex >= 0 And DS.Supports(supIndex).WallIndexEnd >= 0 And DS.Supports(supIndex).WallIndex <> DS.Supports(supIndex).WallIndexEnd Then

                            'determine which wall it is on
                            If Me.Wallindex = 0 Then
                                WebAngle = 0
                            Else
                                WebAngle = 180
                            End If

                            'depending on the section type alter the angle
                            If wls.IsChannel Then
                                'up to this point the Web Angle is either 0 or 180 depending on the wall
                                If Math.Cos(rotp) > 0 Then
                                    ' On two distinct walls, a channel is shifted by -90 from the
                                    ' 0 or 180 set by the wall index, for either sign of the
                                    ' cosine.
                                    WebAngle += -90
                                Else
                                    WebAngle += -90
                                End If
                            End If
                            Return WebAngle
                        End If
                        ' With right walls used but no distinct wall pair, a channel is shifted by
                        ' -90 from the support angle minus 180.
                        If wls.IsChannel Then
                            If Math.Cos(rotp) > 0 Then
                                WebAngle += -90
                            Else
                                WebAngle += -90
                            End If
                        End If
                        Return WebAngle
                    End If

                    'if right wall is not used then this section hase the opposite orientation so it requires the add 90 to be in the same buble for a channel section
                    If wls.IsChannel Then
                        If Math.Cos(rotp) > 0 Then
                            WebAngle += 90
                        Else
                            WebAngle += -90
                        End If
                    End If

                    Return WebAngle
                Case 2

                    ' Type 2 ignores the walls: a positive cosine gives 180 and otherwise 0, and a
                    ' channel then has 90 subtracted.
                    If Math.Cos(rotp) > 0 Then
                        WebAngle = 180
                    Else
                        WebAngle = 0
                    End If

                    'depending on the shape we may need to shift it. shapes that are not rectangular need little adjustment
                    If Not wls.IsChannel Then
                        Return WebAngle
                    Else
                        If Math.Cos(rotp) > 0 Then
                            WebAngle += -90
                        Else
                            WebAngle += -90
                        End If
                    End If

                    Return WebAngle

                Case 3
                    ' Type 3 uses the same cosine default, but a distinct wall pair overrides it
                    ' (wall 0 gives 0, others 180), and there is no channel adjustment.
                    If Math.Cos(rotp) > 0 Then
                        WebAngle = 180
                    Else
                        WebAngle = 0
                    End If

                    If DS.UseRightWall Then
                        If DS.Supports(supIndex).WallIndex >= 0 And DS.Supports(supIndex).WallIndexEnd >= 0 And DS.Supports(supIndex).WallIndex <> DS.Supports(supIndex).WallIndexEnd Then
                            If Me.Wallindex = 0 Then
                                WebAngle = 0
                            Else
                                WebAngle = 180
                            End If
                            Return WebAngle
                        End If
                    End If

                    Return WebAngle


                Case 4
                    ' Type 4 returns 180 or 0 by the cosine alone, for every section kind.
                    If Math.Cos(rotp) > 0 Then
                        WebAngle = 180
                    Else
                        WebAngle = 0
                    End If
                    Return WebAngle


                Case 5
                    ' Type 5 returns the Auto_Angle or Beta angle unchanged.
                    Return WebAngle

            End Select
            Return WebAngle
        End Function


        ''' <summary>
        ''' Gives the rectangular-section orientation, which is always 0 or 180, from the support
        ''' type, the sign of the cosine of the support angle and which wall the beam is on. Types 0
        ''' and 5 use one mapping, types 1 and 3 the mirror of it, and types 2 and 4 ignore the
        ''' walls.
        ''' </summary>
        Private Function FindAngle_RectSection(ByRef DS As DesignSection) As Double
            Dim supIndex As Integer = Me.Supportindex
            Dim rotp As Double = DS.Supports(supIndex).Angle * Math.PI / 180

            Select Case DS.Supports(supIndex).Type
                Case 0

                    ' Only a WallIndexEnd below -1 counts here like right walls being off. A value
                    ' of -1 goes to the Else branch, fails the wall-pair test and ends at the same
                    ' cosine rule.
                    If DS.UseRightWall = False Or DS.Supports(supIndex).WallIndexEnd < -1 Then
                        If Math.Cos(rotp) > 0 Then
                            Return 0
                        Else
                            Return 180
                        End If
                    Else
                        ' With a distinct wall pair the wall index decides: for example WallIndex
                        ' 2, WallIndexEnd 3 and Wallindex 0 return 180.
                        If (DS.Supports(supIndex).WallIndex >= 0 And DS.Supports(supIndex).WallIndexEnd >= 0 And (DS.Supports(supIndex).WallIndex <> DS.Supports(supIndex).WallIndexEnd)) Then
                            If Me.Wallindex = 0 Then
                                Return 180

                            Else
                                Return 0


                            End If
                        End If


                        If Math.Cos(rotp) > 0 Then
                            Return 0
                        Else
                            Return 180
                        End If

                    End If

                Case 1

                    ' Mirror of type 0: a positive cosine gives 180, and wall 0 of a distinct pair
                    ' gives 0.
                    If DS.UseRightWall = False Or DS.Supports(supIndex).WallIndexEnd < -1 Then
                        If Math.Cos(rotp) > 0 Then
                            Return 180
                        Else
                            Return 0
                        End If
                    Else
                        If (DS.Supports(supIndex).WallIndex >= 0 And DS.Supports(supIndex).WallIndexEnd >= 0 And (DS.Supports(supIndex).WallIndex <> DS.Supports(supIndex).WallIndexEnd)) Then
                            If Me.Wallindex = 0 Then
                                Return 0

                            Else
                                Return 180


                            End If
                        End If


                        If Math.Cos(rotp) > 0 Then
                            Return 180
                        Else
                            Return 0
                        End If

                    End If

                Case 2

                    ' Type 2 ignores the walls and uses the cosine sign alone.
                    If Math.Cos(rotp) > 0 Then
                        Return 180
                    Else
                        Return 0
                    End If

                Case 3

                    ' Same mapping as type 1.
                    If DS.UseRightWall = False Or DS.Supports(supIndex).WallIndexEnd < -1 Then
                        If Math.Cos(rotp) > 0 Then
                            Return 180
                        Else
                            Return 0
                        End If
                    Else
                        If (DS.Supports(supIndex).WallIndex >= 0 And DS.Supports(supIndex).WallIndexEnd >= 0 And (DS.Supports(supIndex).WallIndex <> DS.Supports(supIndex).WallIndexEnd)) Then
                            If Me.Wallindex = 0 Then
                                Return 0

                            Else
                                Return 180


                            End If
                        End If


                        If Math.Cos(rotp) > 0 Then
                            Return 180
                        Else
                            Return 0
                        End If

                    End If

                Case 4

                    ' Type 4 ignores the walls, as type 2 does.
                    If Math.Cos(rotp) > 0 Then
                        Return 180
                    Else
                        Return 0
                    End If

                Case 5
                    ' Same mapping as type 0.
                    If DS.UseRightWall = False Or DS.Supports(supIndex).WallIndexEnd < -1 Then
                        If Math.Cos(rotp) > 0 Then
                            Return 0
                        Else
                            Return 180
                        End If
                    Else
                        If (DS.Supports(supIndex).WallIndex >= 0 And DS.Supports(supIndex).WallIndexEnd >= 0 And (DS.Supports(supIndex).WallIndex <> DS.Supports(supIndex).WallIndexEnd)) Then
                            If Me.Wallindex = 0 Then
                                Return 180

                            Else
                                Return 0


                            End If
                        End If


                        If Math.Cos(rotp) > 0 Then
                            Return 0
                        Else
                            Return 180
                        End If

                    End If

            End Select

            ' Support types outside 0 to 5 return 0.
            Return 0
        End Function


#End Region

    End Class
End Module
