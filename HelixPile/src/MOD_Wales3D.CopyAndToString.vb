' Fills loading patterns from XML nodes, copies one WaleSegment's settings into another, and
' writes a segment as delimited text whose contents depend on a format version number. CloneList
' builds a list copy by calling CopyTo on each element with tag copying switched on. ToString
' appends fields in a fixed order, adding each later block only when the given version reaches its
' threshold, so any reader must consume the blocks in the same order. Both CopyTo and ToString can
' change the source object by replacing an empty Tag with a single space, and ToString does the
' same to ConnectedBracingLineTag.
Imports System.Numerics
Imports System.Xml
Imports Clipper2Lib
Imports MathNet.Numerics
Imports OpenTK
Partial Module MOD_Wales3D

     
    Partial Public Class WaleSegment

        ''' <summary>
        ''' Child nodes with any other local name are ignored, and fields with no matching node keep
        ''' their current values; CInt and CDbl throw on text they cannot convert.
        ''' </summary>
        Public Shared Sub ReadWaleLoadingPatternXML(ByRef wn As XmlNodeList, ByRef hs As WaleLoadingPattern)

            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "DSindex"
                        hs.DSindex = CInt(n.InnerText)
                    Case "SPindex"
                        hs.SPindex = CInt(n.InnerText)
                    Case "L1"
                        hs.L1 = CDbl(n.InnerText)
                    Case "L2"
                        hs.L2 = CDbl(n.InnerText)
                End Select
            Next

        End Sub

        Public Sub CopyTo(ByRef WS2 As WaleSegment, ByVal OptionCopyTag As Boolean, ByRef P3 As Project3D_Deep)

            ' This changes the source segment itself, not only the copy.
            If Tag = "" Then Tag = " "
            ' With OptionCopyTag set, any object passed in as WS2 is discarded and replaced by a
            ' new instance built with False. Otherwise an existing WS2 is reused, one built with
            ' True is made only when WS2 is Nothing, and Tag is not copied.
            If OptionCopyTag Then
                WS2 = New WaleSegment(False, P3)
                WS2.Tag = Tag
            Else
                If WS2 Is Nothing Then WS2 = New WaleSegment(True, P3)
            End If

            Dim na As Integer
            ' GetUpperBound throws when IsActive is Nothing, and the catch turns that case into
            ' -1.
            Try
                na = IsActive.GetUpperBound(0)
            Catch ex As Exception
                na = -1
            End Try
            ' For example, a three-element IsActive gives na = 2, so the target is resized to
            ' indexes 0 to 2 and all three values are copied.
            If na >= 0 Then
                ReDim Preserve WS2.IsActive(na)
                For i = 0 To na : WS2.IsActive(i) = IsActive(i) : Next i
            Else
                ' An empty or missing source array still leaves the target with one element, and
                ' ReDim Preserve keeps whatever value the target already had there.
                ReDim Preserve WS2.IsActive(0)
            End If

            WS2.Name = Name
            WS2.WP_Index = WP_Index
            WS2.SP_Index = SP_Index
            WS2.WS_Index = WS_Index
            WS2.ConnectionTypeToEndWaler = ConnectionTypeToEndWaler
            WS2.ConnectionTypeToStartWaler = ConnectionTypeToStartWaler

            WS2.WL_Index = WL_Index
            WS2.UseWallSegment = UseWallSegment
            WS2.Z = Z
            WS2.AutoZ = AutoZ

            ' The points are cloned rather than assigned, so the copy does not hold the source's
            ' point references.
            WS2.StartPT = StartPT.clone
            WS2.EndPT = EndPT.clone

            WS2.RM1 = RM1
            WS2.RV1 = RV1
            WS2.RP1 = RP1
            WS2.RM2 = RM2
            WS2.RV2 = RV2
            WS2.RP2 = RP2
            WS2.UserActive = UserActive
            WS2.nNodes = nNodes

            WS2.StartWalerIndex = StartWalerIndex
            WS2.EndWalerIndex = EndWalerIndex

            WS2.StartWalerTag = StartWalerTag
            WS2.EndWalerTag = EndWalerTag

            WS2.LoadAnalysisMode = LoadAnalysisMode
            WS2.VerticalSpacingOption = VerticalSpacingOption
            WS2.VerticalSpacingUser = VerticalSpacingUser

            WS2.LpinOffsetStart = LpinOffsetStart
            WS2.LpinOffsetEnd = LpinOffsetEnd

            WS2.UseLoadingPatters = UseLoadingPatters
            ' The target list is cleared and filled with new pattern objects built field by field.
            ' A missing source list leaves the target list empty.
            WS2.LoadingPatterns.Clear()
            If LoadingPatterns IsNot Nothing Then
                Dim ii1 As Integer = LoadingPatterns.Count - 1
                For Each n1 As WaleLoadingPattern In LoadingPatterns
                    Dim n2 As New WaleLoadingPattern
                    n2.DSindex = n1.DSindex
                    n2.L1 = n1.L1
                    n2.L2 = n1.L2
                    n2.SPindex = n1.SPindex
                    WS2.LoadingPatterns.Add(n2)
                Next
            End If

            WS2.WalerSectionType = WalerSectionType
            WS2.IsCapBeam = IsCapBeam

            ' Each hydraulic component is added through its own clone, after the target's old
            ' entries are cleared.
            WS2.HYDcomponents.Clear()
            For Each HYD In HYDcomponents
                WS2.HYDcomponents.Add(HYD.clone)
            Next

            WS2.EndJointUseMainType = EndJointUseMainType
            WS2.FrictionReductionMode = FrictionReductionMode
            WS2.deltaInterface = deltaInterface

            WS2.MC_L.Clear()
            If MC_L IsNot Nothing Then
                WS2.MC_L.AddRange(MC_L)
            End If

            WS2.ConnectToBracingLine = ConnectToBracingLine
            WS2.ConnectedBracingLineTag = ConnectedBracingLineTag

            ' Copy_Node3D takes the source node first and the target second.
            Mod_Math.Copy_Node3D(X_END, WS2.X_END)
            Mod_Math.Copy_Node3D(X_START, WS2.X_START)

            WS2.UseCustomAngle = UseCustomAngle
            WS2.CustomAngle = CustomAngle

            WS2.StartFixPointType = StartFixPointType
            WS2.EndFixPointType = EndFixPointType

            WS2.EndConnectionIsLoadedFromPreviousWaler = EndConnectionIsLoadedFromPreviousWaler
            WS2.StartConnectionIsLoadedFromPreviousWaler = StartConnectionIsLoadedFromPreviousWaler

            WS2.ExtendEndToWalerTag = ExtendEndToWalerTag
            WS2.ExtendStartToWalerTag = ExtendStartToWalerTag

            WS2.ExtendWalerEndType = ExtendWalerEndType
            WS2.ExtendWalerStartType = ExtendWalerStartType

            WS2.StrutPositionAnalysis = StrutPositionAnalysis
            WS2.ConnectionStartIsFixed = ConnectionStartIsFixed
            WS2.ConnectionEndIsFixed = ConnectionEndIsFixed
            WS2.OffsetFromWallType = OffsetFromWallType
            WS2.OffsetFromWall = OffsetFromWall

        End Sub

        ''' <summary>
        ''' Each copy uses OptionCopyTag = True, so CopyTo replaces the WS2 made here with another
        ''' new instance through ByRef. The result keeps the order of L, and an empty L gives an
        ''' empty list.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of WaleSegment), ByRef P3 As Project3D_Deep) As List(Of WaleSegment)

            CloneList = New List(Of WaleSegment)

            For Each WS In L
                Dim WS2 As New WaleSegment(False, P3)
                WS.CopyTo(WS2, True, P3)
                CloneList.Add(WS2)
            Next
            Return CloneList

        End Function

        Public Function ToString(ByVal DIVS As String, ByRef MyVER As Double) As String

            ' The first line is Name, Z, UseWallSegment, the four indexes, AutoZ, the results of
            ' N1() and N2(), then the spring values, ending at RV2.
            ToString = Name & DIVS & Z & DIVS & UseWallSegment & DIVS & SP_Index & DIVS & WL_Index & DIVS & WP_Index & DIVS & WS_Index & DIVS
            ToString += AutoZ & DIVS & N1() & DIVS & N2() & DIVS

            ToString += RM1 & DIVS & RM2 & DIVS & RP1 & DIVS & RV1 & DIVS & RV2 & vbCrLf
            ToString += UserActive & vbCrLf
            Dim na As Integer
            Try
                na = IsActive.GetUpperBound(0)
            Catch ex As Exception
                na = -1
            End Try
            ' The upper bound is written rather than the count, followed by one line per element.
            ' Two flags give "1" and then two lines, while a missing array gives "-1" and no
            ' lines.
            ToString += na & vbCrLf
            If na >= 0 Then
                For i = 0 To na
                    ToString += IsActive(i) & vbCrLf
                Next i
            End If
            ' The blocks from here on only append, in ascending threshold order. Output for
            ' version 11.003 stops after the waler indexes.
            If MyVER >= 11.003 Then
                ToString += StartWalerIndex & DIVS & EndWalerIndex & vbCrLf
            End If

            If MyVER >= 11.004 Then

                ToString += UseLoadingPatters & vbCrLf
                Dim n1 As Integer = -1
                ' A missing pattern list is written as -1, so a reader sees the same marker as for
                ' an empty one.
                If LoadingPatterns IsNot Nothing Then n1 = LoadingPatterns.Count - 1
                ToString += n1 & vbCrLf
                If n1 >= 0 Then
                    For i = 0 To n1
                        ToString += LoadingPatterns(i).DSindex & DIVS & LoadingPatterns(i).L1 & DIVS & LoadingPatterns(i).L2 & DIVS & LoadingPatterns(i).SPindex & vbCrLf
                    Next
                End If

            End If
            If MyVER >= 11.008 Then
                ToString += VerticalSpacingOption & DIVS & VerticalSpacingUser & vbCrLf
            End If

            If MyVER >= 12.43 Then
                ToString += WalerSectionType & vbCrLf
                Dim n1 As Integer = -1
                If HYDcomponents IsNot Nothing Then n1 = HYDcomponents.Count - 1
                ToString += n1 & vbCrLf
                If n1 >= 0 Then
                    For i = 0 To n1
                        ' Each component writes its own text for the same version and delimiter,
                        ' and no separator is added between components here.
                        ToString += HYDcomponents(i).ToString(MyVER, DIVS)
                    Next
                End If
            End If
            If MyVER >= 12.45 Then
                ToString += LpinOffsetEnd & DIVS & LpinOffsetStart & vbCrLf
            End If
            If MyVER >= 12.51 Then
                ToString += EndJointUseMainType & vbCrLf
            End If
            If MyVER >= 12.55 Then
                ToString += IsCapBeam & vbCrLf
            End If
            If MyVER >= 12.62 Then
                ' The count is written, followed by one line per entry.
                ToString += MC_L.Count & vbCrLf
                If MC_L.Count > 0 Then
                    For i = 0 To MC_L.Count - 1
                        ToString += MC_L(i) & vbCrLf
                    Next
                End If
            End If
            If MyVER >= 17.03 Then
                ToString += FrictionReductionMode & DIVS & deltaInterface & vbCrLf
            End If
            If MyVER >= 17.07 Then
                ToString += LoadAnalysisMode & vbCrLf
            End If
            If MyVER >= 17.12 Then
                ToString += ConnectToBracingLine & vbCrLf
                ' An empty tag is replaced on the object itself before writing, so the line
                ' written for it is never empty.
                If ConnectedBracingLineTag = "" Then ConnectedBracingLineTag = " "
                ToString += ConnectedBracingLineTag & vbCrLf
                ' The start node and then the end node are each written as Name, X, Y, Z, Index
                ' and IsSurface.
                ToString += X_START.Name & DIVS & X_START.X & DIVS & X_START.Y & DIVS & X_START.Z & DIVS & X_START.Index & DIVS & X_START.IsSurface & vbCrLf
                ToString += X_END.Name & DIVS & X_END.X & DIVS & X_END.Y & DIVS & X_END.Z & DIVS & X_END.Index & DIVS & X_END.IsSurface & vbCrLf
            End If
            If MyVER >= 17.15 Then
                If Tag = "" Then Tag = " "
                ToString += Tag & vbCrLf
            End If
            If MyVER >= 17.18 Then
                ToString += UseCustomAngle & DIVS & CustomAngle & vbCrLf
            End If
            ' As a Double, 17.2 equals 17.20, so this block follows the 17.18 block.
            If MyVER >= 17.2 Then
                ToString += ConnectionTypeToStartWaler & DIVS & ConnectionTypeToEndWaler & vbCrLf
            End If
            ' The fix point types are the last block, written only from version 20.06.
            If MyVER >= 20.06 Then
                ToString += StartFixPointType & DIVS & EndFixPointType & vbCrLf
            End If


        End Function

    End Class

End Module
