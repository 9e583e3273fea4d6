' Reads one wale segment's settings from a delimited text record, rescales its length values when
' units change, and collects the distinct section indices used by segments of a chosen section
' type. FromString walks a shared cursor n through the string and reads fields in a fixed order.
' Blocks after the base fields are read only when the file version MyVER reaches their threshold;
' otherwise defaults are set or the current values are kept, so the order must match how the
' record was written. ModifyUnits multiplies lengths by U.L and can round them to U.rL digits. The
' three list builders append WL_Index values to an existing array, remove duplicates and drop
' entries below -1.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Math
Imports GeometryLibNet
Imports MathNet.Numerics

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        'INFO FOR WALER CONNECTION
        'Structure 
        'ConnectionType*10000 + Type1*1000 + Type2*100 + Type2Us  
        'ConnectionType     Connection Description
        '1                  "Hinged Connection"
        '2                  "Fixed Connection"

        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)

            Dim pos As Integer, x As String, i As Integer, N2 As Integer

            ' Each field is read the same way: find the next DIVS after n, take the text in
            ' between, then move n past that text and one separator character. This step therefore
            ' expects DIVS to be a single character. If no separator follows, pos is -1 and
            ' Substring throws, so a truncated record stops the read.
            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            Name = x
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            Z = CDbl(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            UseWallSegment = CBool(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            SP_Index = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            WL_Index = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            WP_Index = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            WS_Index = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            AutoZ = CBool(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            ' Only the node number N1 of the start and end points is stored in the record.
            StartPT.N1 = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            EndPT.N1 = CInt(x)
            n += x.Length + 1

            'OLD PART TO READ FORMAT----------------------------------------

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            RM1 = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            RM2 = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            RP1 = CInt(x)
            n += x.Length + 1

            pos = e.IndexOf(DIVS, n)
            x = e.Substring(n, pos - n)
            RV1 = CInt(x)
            n += x.Length + 1

            ' From RV2 on, each field ends a line with vbNewLine (carriage return plus line feed),
            ' so n advances by the text length plus 2.
            pos = e.IndexOf(vbNewLine, n)
            x = e.Substring(n, pos - n)
            RV2 = CInt(x)
            n += x.Length + 2

            pos = e.IndexOf(vbNewLine, n)
            x = e.Substring(n, pos - n)
            UserActive = CBool(x)
            n += x.Length + 2

            pos = e.IndexOf(vbNewLine, n)
            x = e.Substring(n, pos - n)
            N2 = CInt(x)
            n += x.Length + 2

            ' N2 is the upper bound of IsActive, not a count. For example, N2 = 2 reads three
            ' lines into IsActive(0..2). A negative N2 reads nothing and leaves a one-element
            ' array holding False.
            If N2 >= 0 Then
                ReDim IsActive(N2)
                For i = 0 To N2
                    pos = e.IndexOf(vbNewLine, n)
                    x = e.Substring(n, pos - n)
                    IsActive(i) = CBool(x)
                    n += x.Length + 2
                Next
            Else
                ReDim IsActive(0)
            End If

            ' The remaining blocks use GetTextToCharNew with the same cursor n as the inline reads
            ' above. The second value of each pair ends at vbCr.
            If MyVER >= 11.003 Then
                StartWalerIndex = GetTextToCharNew(e, n, DIVS)
                EndWalerIndex = GetTextToCharNew(e, n, vbCr)
            Else
                StartWalerIndex = -1
                EndWalerIndex = -1
            End If

            ' LoadingPatterns is emptied before the version check, so records older than 11.004
            ' end up with no patterns. N2 is an upper bound again, and each pattern takes four
            ' fields, with the last one ending its line.
            LoadingPatterns.Clear()
            If MyVER >= 11.004 Then
                UseLoadingPatters = GetTextToCharNew(e, n, vbCr)
                N2 = GetTextToCharNew(e, n, vbCr)
                If N2 >= 0 Then
                    For i = 0 To N2
                        LoadingPatterns.Add(New WaleLoadingPattern)
                        LoadingPatterns.Item(i).DSindex = GetTextToCharNew(e, n, DIVS)
                        LoadingPatterns.Item(i).L1 = GetTextToCharNew(e, n, DIVS)
                        LoadingPatterns.Item(i).L2 = GetTextToCharNew(e, n, DIVS)
                        LoadingPatterns.Item(i).SPindex = GetTextToCharNew(e, n, vbCr)
                    Next
                End If
            Else
                UseLoadingPatters = False
            End If

            If MyVER >= 11.008 Then
                VerticalSpacingOption = GetTextToCharNew(e, n, DIVS)
                VerticalSpacingUser = GetTextToCharNew(e, n, vbCr)
            Else
                VerticalSpacingOption = 0
                VerticalSpacingUser = 10
            End If

            ' The section type may be stored as True/False, in any letter case, or as a number.
            ' "TRUE" becomes 1, "FALSE" becomes 0, and "2" becomes 2. NC is an upper bound, and
            ' each HYDwaleComponent reads its own fields starting from the current n.
            HYDcomponents.Clear()
            If MyVER >= 12.43 Then
                Dim checkS As String = GetTextToCharNew(e, n, vbCr)
                If checkS.ToUpper = "TRUE" Then
                    WalerSectionType = 1
                ElseIf checkS.ToUpper = "FALSE" Then
                    WalerSectionType = 0
                Else
                    WalerSectionType = CInt(checkS)
                End If
                Dim NC As Integer = GetTextToCharNew(e, n, vbCr)
                If NC >= 0 Then
                    For i = 0 To NC
                        Dim dum As New HYDwaleComponent
                        dum.FromString(n, e, DIVS, MyVER)
                        HYDcomponents.Add(dum)
                    Next
                End If
            Else
                WalerSectionType = 0
            End If

            ' There is no else branch here, so for older records both pin offsets keep whatever
            ' values they already had.
            If MyVER >= 12.45 Then
                LpinOffsetEnd = GetTextToCharNew(e, n, DIVS)
                LpinOffsetStart = GetTextToCharNew(e, n, vbCr)
            End If

            If MyVER >= 12.51 Then
                EndJointUseMainType = GetTextToCharNew(e, n, vbCr)
            Else
                EndJointUseMainType = False
            End If
            If MyVER >= 12.55 Then
                IsCapBeam = GetTextToCharNew(e, n, vbCr)
            Else
                IsCapBeam = False
            End If

            ' Unlike the earlier lists, NC is a count here. NC = 3 reads three values, and 0 or -1
            ' reads none. MC_L is cleared only inside this branch, so older records leave its
            ' contents unchanged.
            If MyVER >= 12.62 Then
                Dim NC As Integer = -1
                NC = GetTextToCharNew(e, n, vbCr)
                MC_L.Clear()
                If NC > 0 Then
                    Dim dum As Double
                    For i = 0 To NC - 1
                        dum = GetTextToCharNew(e, n, vbCr)
                        MC_L.Add(dum)
                    Next
                End If
            End If


            If MyVER >= 17.03 Then
                FrictionReductionMode = GetTextToCharNew(e, n, DIVS)
                deltaInterface = GetTextToCharNew(e, n, vbCr)
            Else
                FrictionReductionMode = 0
                deltaInterface = 26.5 'just some typical value
            End If

            ' LoadAnalysisMode is reset first and replaced only when the record is new enough to
            ' contain it.
            LoadAnalysisMode = 0
            If MyVER >= 17.07 Then
                LoadAnalysisMode = GetTextToCharNew(e, n, vbCr)
            End If

            ' The bracing-line connection data and the X_START/X_END nodes are read only from
            ' 17.12 on. Older records keep the current values.
            If MyVER >= 17.12 Then
                ConnectToBracingLine = GetTextToCharNew(e, n, vbCr)
                ConnectedBracingLineTag = GetTextToCharNew(e, n, vbCr)
                D3_StringToNode(e, n, X_START, DIVS)
                D3_StringToNode(e, n, X_END, DIVS)
            End If

            ' Older records carry no tag, so one is assigned from the project's wale segment
            ' counter. This is the only use of P3.
            If MyVER >= 17.15 Then
                Tag = GetTextToCharNew(e, n, vbCr)
            Else
                Me.SetTag(P3.CounterNextWaleSegment)
            End If

            If MyVER >= 17.18 Then
                UseCustomAngle = GetTextToCharNew(e, n, DIVS)
                CustomAngle = GetTextToCharNew(e, n, vbCr)
            Else
                UseCustomAngle = False
                CustomAngle = 0.0
            End If


            ' Neither connection types nor fix point types have defaults for older records; the
            ' current values remain.
            If MyVER >= 17.2 Then
                ConnectionTypeToStartWaler = GetTextToCharNew(e, n, DIVS)
                ConnectionTypeToEndWaler = GetTextToCharNew(e, n, vbCr)
            End If

            If MyVER >= 20.06 Then
                StartFixPointType = GetTextToCharNew(e, n, DIVS)
                EndFixPointType = GetTextToCharNew(e, n, vbCr)
            End If

        End Sub

        ''' <summary>
        ''' Multiplies every stored length by the factor U.L, and when DoRound is set rounds it to
        ''' U.rL decimals. For example, Z = 3.2 with U.L = 3.28084 gives 10.498688, which rounds to
        ''' 10.5 with U.rL = 2. Indices, flags and the custom angle are not scaled.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            Me.Z *= U.L
            Me.VerticalSpacingUser *= U.L
            Me.LpinOffsetStart *= U.L
            Me.LpinOffsetEnd *= U.L

            Dim i As Integer
            If LoadingPatterns.Count <> 0 Then
                For i = 0 To LoadingPatterns.Count - 1
                    LoadingPatterns.Item(i).L1 *= U.L
                    LoadingPatterns.Item(i).L2 *= U.L
                Next
            End If
            If DoRound = True Then
                Me.Z = System.Math.Round(Me.Z, U.rL)
                Me.VerticalSpacingUser = System.Math.Round(Me.VerticalSpacingUser, U.rL)
                Me.LpinOffsetEnd = System.Math.Round(Me.LpinOffsetEnd, U.rL)
                Me.LpinOffsetStart = System.Math.Round(Me.LpinOffsetStart, U.rL)
                If LoadingPatterns.Count <> 0 Then
                    For i = 0 To LoadingPatterns.Count - 1
                        LoadingPatterns.Item(i).L1 = System.Math.Round(LoadingPatterns.Item(i).L1, U.rL)
                        LoadingPatterns.Item(i).L2 = System.Math.Round(LoadingPatterns.Item(i).L2, U.rL)
                    Next
                End If
            End If

            ' Hydraulic component lengths and ranges are scaled but never rounded, whatever
            ' DoRound is.
            If Not Me.HYDcomponents Is Nothing Then
                If Me.HYDcomponents.Count > 0 Then
                    For i = 0 To Me.HYDcomponents.Count - 1
                        Me.HYDcomponents(i).Length *= U.L
                        Me.HYDcomponents(i).LengthOut *= U.L
                        Me.HYDcomponents(i).LengthTrans *= U.L
                        Me.HYDcomponents(i).rangeMax *= U.L
                        Me.HYDcomponents(i).rangeMin *= U.L
                    Next
                End If
            End If
            ' MC_L values are scaled first and rounded afterwards only when DoRound is set.
            If Me.MC_L.Count > 0 Then
                For i = 0 To Me.MC_L.Count - 1
                    Me.MC_L(i) *= U.L
                Next
                If DoRound = True Then
                    For i = 0 To Me.MC_L.Count - 1
                        Me.MC_L(i) = System.Math.Round(Me.MC_L(i), U.rL)
                    Next
                End If
            End If
            ' The bracing nodes get the same factor, but the second argument is False whatever
            ' DoRound is.
            If Not Me.X_END Is Nothing Then
                Me.X_END.ModifyUnits(U.L, False)
            End If
            If Not Me.X_START Is Nothing Then
                Me.X_START.ModifyUnits(U.L, False)
            End If
            ' OffsetFromWall is scaled here even though FromString does not read it.
            Me.OffsetFromWall *= U.L
            If DoRound = True Then
                Me.OffsetFromWall = System.Math.Round(Me.OffsetFromWall, U.rL)
            End If

        End Sub


        ''' <summary>
        ''' Appends the WL_Index of every segment with WalerSectionType 0 to iUsed, keeping entries
        ''' already present. k starts at the current upper bound, so new items go after them. For
        ''' example, iUsed = {4} with type-0 segments at 4 and 7 and a type-1 segment at 9 grows to
        ''' {4, 4, 7}, and after duplicate removal it holds 4 and 7.
        ''' </summary>
        Public Sub GenerateListOfWaleSections(ByRef W As List(Of WaleSegment), ByRef iUsed() As Integer)
            If W Is Nothing Then Exit Sub
            If W.Count = 0 Then Exit Sub
            Dim i As Integer, k As Integer = -1
            If iUsed Is Nothing = False Then k = iUsed.GetUpperBound(0)

            For i = 0 To W.Count - 1
                If W(i).WalerSectionType = 0 Then
                    k += 1
                    ReDim Preserve iUsed(k)
                    iUsed(k) = W(i).WL_Index
                End If
            Next

            Array_removeDuplicates(iUsed)
            ' Entries below -1 are dropped, but -1 itself is kept. The loop runs backwards so that
            ' removing an item does not shift the positions still to be visited.
            If iUsed Is Nothing = False Then
                For i = iUsed.GetUpperBound(0) To 0 Step -1
                    If iUsed(i) < -1 Then
                        Array_RemoveItem(iUsed, i)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Same collection as GenerateListOfWaleSections but for WalerSectionType 1. It returns
        ''' True only when iUsed is not Nothing afterwards. It returns False at once for a null or
        ''' empty W, even if iUsed already has entries.
        ''' </summary>
        Public Function GenerateListOfHYDWaleSections(ByRef W As List(Of WaleSegment), ByRef iUsed() As Integer) As Boolean
            GenerateListOfHYDWaleSections = False
            If W Is Nothing Then Exit Function
            If W.Count = 0 Then Exit Function
            Dim i As Integer, k As Integer = -1
            If iUsed Is Nothing = False Then k = iUsed.GetUpperBound(0)

            For i = 0 To W.Count - 1
                If W(i).WalerSectionType = 1 Then
                    k += 1
                    ReDim Preserve iUsed(k)
                    iUsed(k) = W(i).WL_Index
                End If
            Next

            Array_removeDuplicates(iUsed)
            If iUsed Is Nothing = False Then
                For i = iUsed.GetUpperBound(0) To 0 Step -1
                    If iUsed(i) < -1 Then
                        Array_RemoveItem(iUsed, i)
                    End If
                Next
                GenerateListOfHYDWaleSections = True
            End If

        End Function

        ''' <summary>
        ''' Same collection for WalerSectionType 2, with the same return rule as the hydraulic
        ''' version: True only when iUsed is not Nothing after filtering.
        ''' </summary>
        Public Function GenerateListOfWaleSectionsTimber(ByRef W As List(Of WaleSegment), ByRef iUsed() As Integer) As Boolean
            GenerateListOfWaleSectionsTimber = False
            If W Is Nothing Then Exit Function
            If W.Count = 0 Then Exit Function
            Dim i As Integer, k As Integer = -1
            If iUsed Is Nothing = False Then k = iUsed.GetUpperBound(0)

            For i = 0 To W.Count - 1
                If W(i).WalerSectionType = 2 Then
                    k += 1
                    ReDim Preserve iUsed(k)
                    iUsed(k) = W(i).WL_Index
                End If
            Next

            Array_removeDuplicates(iUsed)
            If iUsed Is Nothing = False Then
                For i = iUsed.GetUpperBound(0) To 0 Step -1
                    If iUsed(i) < -1 Then
                        Array_RemoveItem(iUsed, i)
                    End If
                Next
                GenerateListOfWaleSectionsTimber = True
            End If

        End Function

    End Class


End Module
