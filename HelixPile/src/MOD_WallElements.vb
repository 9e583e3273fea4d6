' Keeps the list of extra wall elements on a design section in step with the wall, stages and
' supports around it. Elements are created with coordinates taken from the wall, and their result
' arrays are resized and given elevations. They are also copied and deleted by shifting entries,
' and written to and read from the project text file between matching start and end marker lines,
' with each element's block tagged by file version. Other helpers query critical results through
' the first element, spread stage-zero code settings to other walls, and move slave supports onto
' element faces.
Partial Module MOD_WallElements
    ''' <summary>
    ''' When True, WallElementClassicalWarning may show its message box; answering No sets it to
    ''' False for the rest of the session.
    ''' </summary>
    Public OptionShowWallElementClassicalB As Boolean = True
    Public OptionHideWallElementResutls As Boolean = False

    ''' <summary>
    ''' Param picks the quantity: 1 and 2 fill both VALmin and VALmax; 30 to 32 fill only VALmax; 50
    ''' to 62 use hoop or service-stress routines. Each query is called on WEL(0) with the whole
    ''' list and Windex, so WEL(0) only serves as the entry point. Any other Param, or an exception,
    ''' leaves VALmin and VALmax as they were.
    ''' </summary>
    Public Sub WallElement_ReturnCriticalValues(ByRef VALmin As Double, ByRef VALmax As Double, ByVal Param As Integer, ByRef MyN As Integer, ByRef WEL As List(Of WallElement), ByRef Windex As Integer, ByRef OptionAllStagesB As Boolean, ByRef OptionShow_Envelopes As Boolean, ByRef Option_ShowGlobalEnvelopes As Boolean, ByRef Option_ShowCapacity As Boolean, ByRef OptionActualValues As Boolean, ByRef P3 As Project3D_Deep)
        Dim VAL2 As Double
        Dim ST_start As Integer
        Dim valHmax As Double = Nothing, valHmin As Double = Nothing
        If WEL.Count = 0 Then Exit Sub
        ' VAL2 starts at -1, so cases 50, 51 and 60 only overwrite VALmax when the routine returns
        ' a non-negative value.
        VAL2 = -1.0
        Try
            ST_start = WEL.Count - 1
            Select Case Param
                Case 1
                    ' The sign argument -1 asks for the negative extreme and +1 for the positive
                    ' one.
                    WEL(0).Return_CriticalMomentLine(VALmin, WEL, MyN, OptionAllStagesB, Windex, -1, OptionShow_Envelopes, Option_ShowGlobalEnvelopes, Option_ShowCapacity, OptionActualValues, P3.WallSections)
                    WEL(0).Return_CriticalMomentLine(VALmax, WEL, MyN, OptionAllStagesB, Windex, +1, OptionShow_Envelopes, Option_ShowGlobalEnvelopes, Option_ShowCapacity, OptionActualValues, P3.WallSections)
                Case 2
                    WEL(0).Return_CriticalShearLine(VALmin, WEL, MyN, OptionAllStagesB, Windex, -1, OptionShow_Envelopes, Option_ShowGlobalEnvelopes, Option_ShowCapacity, OptionActualValues, P3.WallSections)
                    WEL(0).Return_CriticalShearLine(VALmax, WEL, MyN, OptionAllStagesB, Windex, +1, OptionShow_Envelopes, Option_ShowGlobalEnvelopes, Option_ShowCapacity, OptionActualValues, P3.WallSections)
                Case 30
                    WEL(0).Return_CriticalStressRatio(VALmax, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes, Option_ShowGlobalEnvelopes)
                Case 31
                    WEL(0).Return_CriticalStressRatioM(VALmax, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes, Option_ShowGlobalEnvelopes)
                Case 32
                    WEL(0).Return_CriticalStressRatioV(VALmax, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes, Option_ShowGlobalEnvelopes)
                Case 50
                    WEL(0).Return_CriticalStressRatioFIC(VAL2, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes)
                    If VAL2 >= 0 Then VALmax = VAL2
                Case 51
                    WEL(0).Return_CriticalStressRatioFIS(VAL2, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes)
                    If VAL2 >= 0 Then VALmax = VAL2
                Case 60 'hoop stress
                    WEL(0).Return_CriticalHoopMax(VAL2, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes)
                    If VAL2 >= 0 Then VALmax = VAL2
                Case 61
                    WEL(0).Return_CriticalHoopMin(VAL2, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes)
                    ' The minimum hoop value is kept only when it is negative. A zero or positive
                    ' result leaves VALmin unchanged.
                    If VAL2 < 0 Then VALmin = VAL2
                Case 62
                    WEL(0).Return_CriticalHoopMax(valHmax, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes)
                    WEL(0).Return_CriticalHoopMin(valHmin, WEL, MyN, OptionAllStagesB, Windex, OptionShow_Envelopes)
                    ' The value with the larger magnitude is kept with its sign. Example: valHmax
                    ' = 5 and valHmin = -8 gives VALmax = -8.
                    If Math.Abs(valHmax) > Math.Abs(valHmin) Then VALmax = valHmax Else VALmax = valHmin
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the layout written by WallElementsToString, with n as the running read position in e.
    ''' The header line is skipped, then NELEM (count minus one) is read and NELEM+1 elements are
    ''' parsed, then the end marker is skipped. New elements are addressed by loop index, so WEL
    ''' must be empty on entry.
    ''' </summary>
    Public Sub WallElementsFromString(ByRef e As String, ByRef WEL As List(Of WallElement), ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer, ByRef DS As DesignSection)
        Dim iWel, NELEM As Integer
        Dim tmpStrng As String
        tmpStrng = GetTextToCharNew(e, n)
        NELEM = CInt(GetTextToCharNew(e, n))
        If NELEM >= 0 Then
            For iWel = 0 To NELEM
                ' Placeholder element with bottom -2 and X 0, whose fields are all overwritten by
                ' FromString.
                WEL.Add(New WallElement(" ", 0, 0, DS, 0.0, 0.0, -2.0))
                WEL(iWel).FromString(e, DIVS, MyVER, n)
            Next
        Else
            ' A stored NELEM of -1 means no elements were saved.
            WEL.Clear()
        End If
        tmpStrng = GetTextToCharNew(e, n)
    End Sub

    ''' <summary>
    ''' Output is the start marker, the element count minus one, each element's own block, and then
    ''' the end marker. An empty or Nothing list writes -1, which WallElementsFromString reads back
    ''' as a cleared list.
    ''' </summary>
    Public Function WallElementsToString(ByRef WEL As List(Of WallElement), ByRef DIVS As String, ByRef MyVER As Double) As String
        Dim MyStr As String
        Dim i, NELEM As Integer
        Dim tmpStrng As String
        MyStr = "*START DATA FOR ADDITIONAL WALL ELEMENTS" & vbCrLf
        Try
            NELEM = WEL.Count - 1
        Catch ex As Exception
            NELEM = -1
        End Try
        MyStr = MyStr & NELEM & vbCrLf
        If NELEM >= 0 Then
            For i = 0 To NELEM
                tmpStrng = WEL(i).ToString(DIVS, MyVER)
                MyStr = MyStr & tmpStrng
            Next
        End If
        MyStr = MyStr & "*END DATA FOR ADDITIONAL WALL ELEMENTS" & vbCrLf
        Return MyStr
    End Function

    ''' <summary>
    ''' The new element's index is the list count before the add, so with three existing elements it
    ''' becomes index 3, named "Wall element 3".
    ''' </summary>
    Public Sub AddNewWallElement(ByRef DS As DesignSection, ByRef Windex As Integer, ByRef iST As Integer, ByRef X1 As Double, ByRef Z1 As Double, ByRef Z2 As Double)
        Dim iM As Integer
        Dim Tnm As String
        Dim T1, B1 As Double
        Try
            iM = DS.WallElements.Count - 1
        Catch ex As Exception
            iM = -1
        End Try
        iM += 1
        Tnm = "Wall element " & iM
        ' Z1 and Z2 may come in either order. Z1 = -3 and Z2 = 2 give Top 2 and Bottom -3.
        T1 = Math.Max(Z1, Z2)
        B1 = Math.Min(Z1, Z2)
        DS.WallElements.Add(New WallElement(Tnm, Windex, iST, DS, X1, T1, B1))
        ' PositionOption is worked out only after the element is in the list, from its X relative
        ' to wall Windex.
        DS.WallElements(iM).PositionOption = DS.WallElements(iM).DeterminePositionIndex(X1, DS, Windex)
    End Sub

    ''' <summary>
    ''' WEL2 is cleared and rebuilt with fresh elements, each filled by Copy with the source first
    ''' and the target second. An empty or Nothing WEL1 leaves WEL2 empty.
    ''' </summary>
    Public Sub CopyWallElements(ByVal WEL1 As List(Of WallElement), ByRef WEL2 As List(Of WallElement))
        Dim iM, NM As Integer
        Try
            NM = WEL1.Count - 1
        Catch ex As Exception
            NM = -1
        End Try
        If NM >= 0 Then
            WEL2.Clear()
            For iM = 0 To NM
                WEL2.Add(New WallElement())
                WEL1(iM).Copy(WEL1(iM), WEL2(iM))
            Next
        Else
            Try
                WEL2.Clear()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Removes entry iW by copying each later element one slot down, then trimming the tail.
    ''' Example: four elements and iW = 1 copy 2 into 1 and 3 into 2, then remove index 3. The wall
    ''' index is read before the shift, so ExamineWallItems refreshes the wall the deleted element
    ''' belonged to.
    ''' </summary>
    Public Sub DeleteWallElement(ByRef p3 As Project3D_Deep, ByRef WEL As List(Of WallElement), ByRef iW As Integer, ByRef DS As DesignSection, Optional ByRef nSection As Integer = -1)  '1-10-2021
        Dim W_index As Integer
        Dim NM, i As Integer
        Try
            NM = WEL.Count - 1
            ' An index beyond the list leaves the sub before the wall refresh runs.
            If iW > NM Then Exit Sub
            W_index = WEL(iW).WallIndex
            If iW <> NM Then
                If iW < NM Then
                    For i = iW To NM - 1
                        WEL(i).Copy(WEL(i + 1), WEL(i))
                    Next
                End If
            End If
            ' NM now holds the last index that should remain. When the only element is deleted it
            ' becomes -1 and the list is cleared.
            NM += -1
            If NM >= 0 Then
                If WEL.Count - 1 > NM Then
                    For i = WEL.Count - 1 To NM + 1 Step -1
                        WEL.RemoveAt(i)
                    Next
                End If
            Else
                WEL.Clear()
            End If
        Catch ex As Exception
        End Try
        Try
            Call DS.ExamineWallItems(DS.Staging(W_index).MyWall, W_index, DS.Staging(W_index).MyWall.X, False, True, p3, nSection) '1-10-2021
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds each element's result arrays and the EL elevations for the current number of
    ''' stages. Segment length follows the main wall's spacing L/Nd. Example: wall L = 20 and Nd =
    ''' 40 give 0.5; an element from 10 down to 4 gets j = 12 segments, with EL(0) = 10 through
    ''' EL(12) = 4.
    ''' </summary>
    Public Sub ResetWallElements(ByRef DS As DesignSection)
        Dim i, j, iM, NM As Integer
        Dim dH, MyL As Double
        Dim nST As Integer  'CP24csi23
        If DS.WallElements.Count = 0 Then Exit Sub
        Try
            NM = DS.WallElements.Count - 1
            nST = DS.GetNumberOfStages
            MyL = DS.Staging(0).MyWall.L / DS.Staging(0).MyWall.Nd
            For iM = 0 To NM
                j = CInt((DS.WallElements(iM).Top - DS.WallElements(iM).Bottom) / MyL)
                ' At least two segments are kept. A 0.6-long element with 0.5 spacing gives
                ' CInt(1.2) = 1, which is raised to 2.
                j = Math.Max(j, 2)
                DS.WallElements(iM).ResetResultElements(j, nST)
                dH = DS.WallElements(iM).Top - DS.WallElements(iM).Bottom
                dH = dH / j
                For i = 0 To j
                    DS.WallElements(iM).EL(i) = DS.WallElements(iM).Top - i * dH
                Next i
                ' The last point is set to Bottom directly, so rounding in i*dH cannot leave it
                ' slightly off.
                DS.WallElements(iM).EL(j) = DS.WallElements(iM).Bottom
            Next iM
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the warning only when elements exist, the option is on, calculator messages are not
    ''' suppressed, and the final stage of wall 0 does not use the elastic beam pressure method. It
    ''' is shown only for conventional analysis without springs.
    ''' </summary>
    Public Sub WallElementClassicalWarning(DS As DesignSection) 'CP25nov05
        Dim NM, iST As Integer
        If MOD_DeepCalculator.DeepCalculatorSimple.IgnoreCalcMessages Then Exit Sub
        If DS.WallElements.Count = 0 Then Exit Sub  'cp25may08
        If OptionShowWallElementClassicalB = False Then Exit Sub
        iST = DS.GetNumberOfStages
        If DS.Staging(0).S(iST).Drive_PressureMethod = DrivePressureMethods.ElasticBeam Then Exit Sub  'cp22apr04
        Try
            NM = DS.WallElements.Count - 1
            If DS.UseConventional = True And DS.UseSprings = False Then '1-19-2022
                If MsgBox("IMPORTANT WARNING: The displacements are approximate with multiple wall elements in classical limit equilibrium analysis." & vbCrLf _
                          & "Wall results are redistributed in an approximate way after the base analysis is performed." & vbCrLf _
                          & "Recommendation: Run non-linear spring analysis for consistent results." & vbCrLf _
                          & "Would you like to show this warning again?", MsgBoxStyle.YesNo, "WARNING: Wall elements in classical analysis") = MsgBoxResult.No Then
                    OptionShowWallElementClassicalB = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stage 0 of wall 0 is the source. Its entries have CodesIsIncluded reset, and UserCodeIndex
    ''' is clamped to the last user soil code; with three user codes an index of 5 becomes 2. It is
    ''' made to have at least one used code, then cloned into every stage of walls 1 to nW. The
    ''' Clear before assignment empties the old list object before it is replaced.
    ''' </summary>
    Public Sub PassZeroStageMultipleCodeSettingsToAllStages(ByRef DS As DesignSection)
        Dim isT, iw, nW As Integer
        Dim nST As Integer
        Dim useOne As Boolean

        nST = DS.GetNumberOfStages

        Try

            Dim mx As Integer = DS.Staging(0).S(0).MultCode.Count - 1
            Dim NuserSoilCodes As Integer = UserSoilCodes.Count - 1
            For Each ms As MultCodeUse In DS.Staging(0).S(0).MultCode
                ms.CodesIsIncluded = False
                If ms.UseCode Then useOne = True
                ms.UserCodeIndex = Math.Min(ms.UserCodeIndex, NuserSoilCodes)
            Next

            ' If no code was marked as used, the first one is switched on, or a new entry pointing
            ' to user code 0 is added.
            If Not useOne Then
                If DS.Staging(0).S(0).MultCode.Count > 0 Then
                    DS.Staging(0).S(0).MultCode(0).UseCode = True
                Else
                    DS.Staging(0).S(0).MultCode.Add(New MultCodeUse With {.UseCode = True, .UserCodeIndex = 0})
                End If
            End If

            nW = DS.GetNumberOfWalls
            For iw = 1 To nW
                For isT = 0 To nST
                    DS.Staging(iw).S(isT).MultCode.Clear()
                    DS.Staging(iw).S(isT).MultCode = MultCodeUse.CloneList(DS.Staging(0).S(0).MultCode)
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves a slave, non-pile support onto a face of the slave wall element that spans its
    ''' elevation on the same wall. x1 is the element's X, and x2 is X plus the section width for
    ''' the first active stage. The cosine of the support angle picks the face: for a 30 degree
    ''' bottom anchor with no end wall, cosa is about 0.866, so X becomes x2.
    ''' </summary>
    Public Sub CheckSupportCoordinatesWithSlaveWallElements(ByRef S As Support, ByRef W As List(Of WallElement), ByRef WallSections() As Wall)
        Dim cosa As Double
        Dim i, iW As Integer
        Dim x1, x2, Xi As Double
        If Not W Is Nothing AndAlso S.IsSlave AndAlso Not S.IsPile Then
            cosa = Math.Cos(S.Angle * Math.PI / 180.0)
            iW = -1
            ' The first stage in which the support is active selects the element activity flag and
            ' section to use. A support with no active stage is left unchanged.
            For i = 0 To S.IsActive.GetUpperBound(0)
                If S.IsActive(i) Then
                    iW = i
                    Exit For
                End If
            Next
            If iW < 0 Then Exit Sub
            For i = 0 To W.Count - 1
                If W(i).IsActive(iW) AndAlso W(i).WallIndex = S.WallIndex And W(i).IsSlave Then
                    If W(i).Top >= S.Z And W(i).Bottom <= S.Z Then
                        x1 = W(i).X
                        x2 = W(i).X + WallSections(W(i).WallProperty(iW)).W
                        Select Case S.Type
                            Case SupportTypes.BottomAnchor
                                If S.WallIndexEnd < 0 Then
                                    If cosa > 0 Then S.X = x2 Else S.X = x1
                                Else
                                    ' For anchors that reach another wall, Xi is the far end from
                                    ' the old X and free length. After X snaps to the face, Lfree
                                    ' is recomputed as the horizontal distance to that end.
                                    Xi = S.X - cosa * S.Lfree
                                    If S.WallIndex = 0 Then S.X = x1 Else If S.WallIndex = 1 Then S.X = x2
                                    S.Lfree = Math.Abs(Xi - S.X)
                                End If
                            Case SupportTypes.TopStrut, SupportTypes.TieBack
                                If cosa < 0 Then S.X = x1 Else S.X = x2
                            Case SupportTypes.KneeBrace
                                S.X = 0.5 * (x1 + x2)
                            Case SupportTypes.BottomAnchorDole, SupportTypes.BottomAnchorDole_Prestressed
                                If S.WallIndexEnd < 0 Then
                                    If cosa > 0 Then S.X = x1 Else S.X = x2
                                Else
                                    Xi = S.X - cosa * S.Lfree
                                    If S.WallIndex = 0 Then S.X = x2 Else If S.WallIndex = 1 Then S.X = x1
                                    S.Lfree = Math.Abs(Xi - S.X)
                                End If
                        End Select
                        Exit For
                    End If
                End If
            Next i
            ' When the anchor ends on a different wall, the far end is snapped too, to the
            ' matching face of a slave element on the end wall at the same elevation, and Lfree is
            ' measured again. Example: X = 2.6 and an end face at 8 give Lfree = 5.4.
            If S.WallIndexEnd >= 0 And S.WallIndex <> S.WallIndexEnd AndAlso (S.Type = SupportTypes.BottomAnchor Or S.Type = SupportTypes.BottomAnchorDole Or S.Type = SupportTypes.BottomAnchorDole_Prestressed) Then
                For i = 0 To W.Count - 1
                    If W(i).IsActive(iW) And W(i).WallIndex = S.WallIndexEnd AndAlso W(i).IsSlave Then
                        If W(i).Top >= S.Z And W(i).Bottom <= S.Z Then
                            x1 = W(i).X
                            x2 = W(i).X + WallSections(W(i).WallProperty(iW)).W
                            Select Case S.Type
                                Case SupportTypes.BottomAnchor
                                    If S.WallIndexEnd = 0 Then Xi = x1 Else Xi = x2
                                Case SupportTypes.BottomAnchorDole, SupportTypes.BottomAnchorDole_Prestressed
                                    If S.WallIndexEnd = 0 Then Xi = x2 Else Xi = x1
                            End Select
                            S.Lfree = Math.Abs(Xi - S.X)
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each element is checked with its list index, which feeds tempECHO messages. Only after all
    ''' checks do elements without per-stage sections take one shared section index from P3.
    ''' </summary>
    Public Sub WallElementsIntegrityCheck(ByRef DS As DesignSection, ByRef tempECHO As String, ByRef P3 As Project3D_Deep)
        Dim i As Integer
        If DS.WallElements.Count = 0 Then Exit Sub
        For i = 0 To DS.WallElements.Count - 1
            DS.WallElements(i).IntegrityCheck(DS, tempECHO, i, P3.WallSections)
        Next
        For i = 0 To DS.WallElements.Count - 1
            If Not DS.WallElements(i).UseDifferentWallSections Then DS.WallElements(i).PassSameWallSectionIndex(P3)
        Next
    End Sub

    Partial Public Class WallElement
        Public Name As String
        Public WallIndex As Integer
        ''' <summary>
        ''' Per-stage flag, indexed by stage from 0 to the number of stages.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' Per-stage index into the project's WallSections array, used for example to get section
        ''' width W.
        ''' </summary>
        Public WallProperty() As Integer
        Public IsSlave As Boolean
        ''' <summary>
        ''' X measured from the host wall's X, set in the constructors.
        ''' </summary>
        Public Xoff As Double
        Public X As Double
        Public Top, Bottom As Double
        Public L As Double
        Public PositionOption As Integer
        Public FIX_ROT_top, FIX_ROT_bot As Boolean
        Public FIX_TR_top, FIX_TR_bot As Boolean
        Public UseDifferentWallSections As Boolean
        ''' <summary>
        ''' Elevations of result points from Top down to Bottom, filled by ResetWallElements.
        ''' </summary>
        Public EL() As Double
        Public MI(,) As Double
        Public MJ(,) As Double
        Public VI(,) As Double
        Public VJ(,) As Double
        Public dx(,) As Double
        Public P(,) As Double
        Public MultL(,), MultR(,) As Double
        Public VultL(,), VultR(,) As Double
        Public StressCheck(,) As Double
        Public StressCheckM(,) As Double
        Public StressCheckV(,) As Double
        Public HoopI(,) As Double 'cp21may10
        Public HoopJ(,) As Double
        Public HoopMax() As Double
        Public HoopMin() As Double
        Public HoopMaxALL, HoopMinALL As Double
        Public HoopSigmaMAX() As Double
        Public HoopSigmaMIN() As Double
        Public FS_HoopBuck() As Double
        Public HasFS_Buckling_Hoop() As Boolean

        Public MenvP(), MenvN() As Double
        Public VIenvP(), VJenvP(), VIenvN(), VJenvN() As Double
        Public MmaxP, MmaxN As Double
        Public iMaxP, iMaxN As Integer
        Public McapCritL, McapCritR As Double
        Public VmaxN, VmaxP As Double
        Public VcapCritL, VcapCritR As Double
        Public MmaxST(), MminST(), VmaxST(), VminST() As Double
        Public MenvPglobal(), MenvNglobal() As Double
        Public MmaxNglobal, MmaxPglobal As Double
        Public VIenvGlobalP(), VJenvGlobalP(), VIenvGlobalN(), VJenvGlobalN() As Double
        Public VmaxGlobal, VminGlobal As Double
        Public STRmaxM, STRmaxV, STRmax As Double
        Public STRmaxMST(), STRmaxVST(), STRmaxST() As Double
        Public iST_STRmaxM, iST_STRmaxV, iST_STRmax, i_STRmaxM, i_STRmaxV, i_STRmax As Integer
        Public iST_MMaxP, iST_MMaxN As Integer
        Public ServiceStressesExistB() As Boolean
        Public FIC(,), FIS(,) As Double
        Public FICmaxST() As Double
        Public FICmaxENV As Double
        Public FISmaxST() As Double
        Public FISmaxENV As Double
        Public PmaxST(), PminST() As Double
        Public Pmax, Pmin As Double

        Public Crack_Checked() As Boolean 'cp23apr17
        Public Crack_Width() As Double
        Public Crack_IsTop() As Double
        Public Crack_Good() As Double

        Public Shear_ReinforcementIsChecked() As Boolean
        Public Shear_MaxSpaceV() As Double
        Public Shear_MinSpaceV() As Double
        Public Shear_MeetsSpacing() As Boolean
        Public Shear_MeetsMinSize() As Boolean
        Public Shear_MinSize() As Double
        Public Shear_MinShearAreaCode() As Double
        Public Shear_ShearAreaProvided() As Double
        Public Shear_MeetsMinArea() As Double

        Public LagMcap(), LagVcap() As Double 'CP25cp06
        Public LagFSm(), LagFSv() As Double 'CP25cp06
        Public LagM(), LagV() As Double 'CP25cp06
        Public LagP(), LagPressure(), LagSpan() As Double 'CP25cp06

        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>
        ''' Xoff is measured from the host wall. Wall X = 5 and MyX1 = 5.4 give Xoff = 0.4.
        ''' ResetStages must size the stage arrays before IsActive is written, and the element is
        ''' active from stage iST through the last stage. All four end fixities default to fixed.
        ''' </summary>
        Public Sub New(MyName As String, Windex As Integer, ByRef iST As Integer,
                        ByRef DS As DesignSection, ByRef MyX1 As Double, ByRef Top1 As Double, ByRef Bottom1 As Double)
            Dim iStage As Integer
            Dim NST As Integer
            Dim i As Integer
            Name = MyName
            WallIndex = Windex
            NST = DS.GetNumberOfStages
            X = MyX1
            Xoff = X - DS.Staging(Windex).MyWall.X
            Top = Top1
            Bottom = Bottom1
            L = Top - Bottom
            ResetStages(NST)
            FIX_ROT_top = True
            FIX_ROT_bot = True
            FIX_TR_bot = True
            FIX_TR_top = True
            For iStage = iST To NST
                IsActive(iStage) = True
            Next
            UseDifferentWallSections = False
        End Sub

        Public Sub New()
            Name = " "
        End Sub

        ''' <summary>
        ''' Unlike the staged constructor, this one leaves the per-stage arrays unallocated, so
        ''' ToString writes -1 stages for such an element.
        ''' </summary>
        Public Sub New(MyName As String, Windex As Integer,
                        ByRef DS As DesignSection, ByRef MyX1 As Double, ByRef Top1 As Double, ByRef Bottom1 As Double)
            Name = MyName
            WallIndex = Windex
            X = MyX1
            Xoff = X - DS.Staging(Windex).MyWall.X
            Top = Top1
            Bottom = Bottom1
            L = Top - Bottom
            FIX_ROT_top = True
            FIX_ROT_bot = True
            FIX_TR_bot = True
            FIX_TR_top = True
            UseDifferentWallSections = False
        End Sub

        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim MyStr As String, i, NST As Integer
            MyStr = "*START: WALL ELEMENT DATA" & vbCrLf
            ' A blank name is written as a space so the name line is not empty.
            If Name = "" Then Name = " "
            MyStr = MyStr & Name & vbCrLf
            MyStr = MyStr & WallIndex & DIVS _
                          & X & DIVS & Xoff & DIVS & Top & DIVS & Bottom & DIVS & L & DIVS & PositionOption & DIVS
            MyStr = MyStr & FIX_ROT_bot & DIVS & FIX_ROT_top & DIVS & FIX_TR_bot & DIVS & FIX_TR_top & vbCrLf
            ' IsSlave is written only for file version 8.183 and later, and
            ' UseDifferentWallSections only from 11.005. The reader must apply the same
            ' thresholds.
            If MyVER >= 8.183 Then 'CP20nov14
                MyStr = MyStr & IsSlave & vbCrLf
            End If
            Try
                ' Unallocated IsActive raises here, and the stage count is then written as -1 with
                ' no stage lines.
                NST = IsActive.GetUpperBound(0)
            Catch ex As Exception
                NST = -1
            End Try
            MyStr = MyStr & NST & vbCrLf
            If NST >= 0 Then
                For i = 0 To NST
                    ' Each stage line holds the activity flag and the section index, separated by
                    ' DIVS.
                    MyStr = MyStr & IsActive(i) & DIVS & WallProperty(i) & vbCrLf
                Next
            End If
            If MyVER >= 11.005 Then
                MyStr = MyStr & UseDifferentWallSections & vbCrLf 'cp2015-01-31
            End If
            MyStr = MyStr & "*END: WALL ELEMENT DATA" & vbCrLf

            Return MyStr
        End Function

    End Class

End Module
