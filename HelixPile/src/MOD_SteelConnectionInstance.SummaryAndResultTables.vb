' Turns steel connection instances into column-first string grids, V(column, row), for display and
' for reports, and holds the helpers those grids and the drawing code rely on. The two summary
' builders first count the rows they need: every instance when ShowAll is set, otherwise only
' those whose Z is within 0.5 of the requested elevation. They then fill each row by resolving the
' waler and strut tags against the collections of the Project3D_Deep passed in. Per-instance
' tables cover stub checks, strut welds and stiffener equations for one stage result. The
' remaining methods find stub connections, size plates and welds, colour stub results and pick the
' governing analysis stage.
Imports HelixPile.MOD_SlopeStabl

Partial Module MOD_SteelConnectionInstance


    Partial Public Class SteelConnectionInstance


#Region "Properties"

        'MAIN PROPERTIES
        'Steel Connection Data ========================================================

        'Results ======================================================================

#End Region

#Region "Summary Table"

        ''' <summary>
        ''' Row 0 holds the column captions and rows 1..N hold one instance each, so V has 16
        ''' columns and N+1 rows. Numeric cells are Math.Round results stored into a String array,
        ''' so they are converted to text implicitly.
        ''' </summary>
        Public Shared Function PrepareSummaryTable(ByRef MyI As ProjectInformation, ByRef L As List(Of SteelConnectionInstance), ByRef ShowAll As Boolean, ByRef z As Double, ByRef P3 As Project3D_Deep) As String(,)
            Dim V As String(,)
            Dim N As Integer
            Dim J As Integer
            N = L.Count
            ' A first pass counts only the matching elevations so that ReDim sizes the array
            ' exactly. For example, with instances at Z = 10.0, 10.3 and 12.0 and z = 10.2, the
            ' first two count and N = 2.
            If ShowAll = False Then
                N = 0
                For Each JS As SteelConnectionInstance In L
                    If VAL_IsWithinTolerance(JS.Z, z, 0.5) = True Then
                        N += 1
                    End If
                Next
            End If
            ' ReDim V(15, N) gives indices 0..N, leaving one extra row for the header at row 0.
            ReDim V(15, N)
            J = 0
            V(0, J) = "Name"
            V(1, J) = "Waler"
            V(2, J) = "Strut"
            V(3, J) = "Weld size (" & MyI.UnitD & ")"
            V(4, J) = "Weld Length (" & MyI.UnitD & ")"
            V(5, J) = "Stiffeners"
            V(6, J) = "RAT Welds"
            V(7, J) = "RAT Stiffeners"
            V(8, J) = "Base-PL"
            V(9, J) = "Base-PL Welds (" & MyI.UnitD & ")"
            V(10, J) = "RAT Base-PL Welds"
            V(11, J) = "Stub"
            V(12, J) = "Stub weld (" & MyI.UnitD & ")"
            V(13, J) = "RAT stub welds"
            V(14, J) = "RAT stub PL-shear"
            V(15, J) = "RAT stub axial"
            ' Both branches fill identical columns. The filtered branch skips instances outside
            ' the 0.5 elevation tolerance, which keeps the row count equal to the N counted above.
            If ShowAll = True Then
                For Each JS As SteelConnectionInstance In L
                    J += 1
                    V(0, J) = JS.NAME
                    Dim MyW As WaleSegment
                    ' A waler tag that resolves to no segment is shown as N/A rather than stopping
                    ' the table.
                    MyW = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.WALER_TAG)
                    If MyW IsNot Nothing Then
                        V(1, J) = MyW.Name
                    Else
                        V(1, J) = "N/A"
                    End If
                    ' STRUT_TAG_TYPE 0 means the tag points into P3.Struts3D. Type 1 means it
                    ' points to another wale segment, so the same tag is looked up in
                    ' P3.WaleSegments instead.
                    Select Case JS.STRUT_TAG_TYPE
                        Case 0
                            ' If the strut lookup returns Nothing, reading .Name throws. The Catch
                            ' turns that into a "Disconnected <tag>" label, so one broken link
                            ' does not abort the whole table.
                            Try
                                V(2, J) = Strut3DD.ReturnFromTag(P3.Struts3D, JS.STRUT_TAG).Name
                            Catch ex As Exception
                                V(2, J) = "Disconnected " & JS.STRUT_TAG
                            End Try

                        Case 1
                            Dim MyWS As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.STRUT_TAG)
                            If MyWS IsNot Nothing Then
                                V(2, J) = MyWS.Name
                            Else
                                V(2, J) = "N/A"
                            End If


                    End Select

                    ' Weld size is rounded one decimal further than the project's RoundDX setting,
                    ' while weld length uses RoundDX itself.
                    V(3, J) = Math.Round(JS.BaseWeld, MyI.RoundDX + 1)
                    V(4, J) = Math.Round(JS.ReturnWeldLength, MyI.RoundDX)
                    V(5, J) = JS.ReturnStiffenerDescribe(MyI)
                    V(6, J) = Math.Round(JS.WeldStressRatioMax, 3)
                    V(7, J) = Math.Round(JS.StiffenerCheckMax, 3)

                    V(8, J) = JS.BasePlateDescribe
                    ' Base-plate weld size and ratio have meaning only when at least one
                    ' base-plate weld exists. Otherwise both columns read N/A.
                    If JS.BasePlateWelds.Count > 0 Then
                        V(9, J) = Math.Round(JS.BasePlateWeld, MyI.RoundDX + 1)
                        V(10, J) = Math.Round(JS.BaseWeldRatioMax, 3)
                    Else
                        V(9, J) = "N/A"
                        V(10, J) = "N/A"
                    End If

                    ' Stub columns are filled only when HasStubConnection resolves the strut and
                    ' its beam types. Otherwise all five stub columns are N/A.
                    If JS.HasStubConnection(P3) = True Then
                        V(11, J) = JS.ReturnStubConnectorDescription(MyI)
                        ' For ConnectionBeamType 3 the stub weld size, weld ratio and plate-shear
                        ' ratio are shown as N/A. The axial member ratio in column 15 is still
                        ' reported.
                        If JS.ConnectionBeamType = 3 Then
                            V(12, J) = "N/A"
                            V(13, J) = "N/A"
                            V(14, J) = "N/A"
                        Else
                            V(12, J) = Math.Round(JS.ConnectorWeld, MyI.RoundDX + 1)
                            V(13, J) = Math.Round(JS.ConnectorWeldStressCheckMax, 3)
                            V(14, J) = Math.Round(JS.ConnectorAxialShearStressCheckMax, 3)

                        End If

                        V(15, J) = Math.Round(JS.ConnectorAxialMemberStressCheckMax, 3)
                    Else
                        V(11, J) = "N/A"
                        V(12, J) = "N/A"
                        V(13, J) = "N/A"
                        V(14, J) = "N/A"
                        V(15, J) = "N/A"

                    End If


                Next
            Else
                For Each JS As SteelConnectionInstance In L
                    If VAL_IsWithinTolerance(JS.Z, z, 0.5) = True Then
                        J += 1
                        V(0, J) = JS.NAME
                        Dim MyW As WaleSegment
                        MyW = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.WALER_TAG)
                        If MyW IsNot Nothing Then
                            V(1, J) = MyW.Name
                        Else
                            V(1, J) = "N/A"
                        End If
                        Select Case JS.STRUT_TAG_TYPE
                            Case 0
                                Try
                                    V(2, J) = Strut3DD.ReturnFromTag(P3.Struts3D, JS.STRUT_TAG).Name
                                Catch ex As Exception
                                    V(2, J) = "Disconnected " & JS.STRUT_TAG
                                End Try
                            Case 1
                                Dim MyWS As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.STRUT_TAG)
                                If MyWS IsNot Nothing Then
                                    V(2, J) = MyWS.Name
                                End If

                        End Select

                        V(3, J) = Math.Round(JS.BaseWeld, MyI.RoundDX + 1)
                        V(4, J) = Math.Round(JS.ReturnWeldLength, MyI.RoundDX)
                        V(5, J) = JS.ReturnStiffenerDescribe(MyI)
                        V(6, J) = Math.Round(JS.WeldStressRatioMax, 3)
                        V(7, J) = Math.Round(JS.StiffenerCheckMax, 3)

                        V(8, J) = JS.BasePlateDescribe

                        If JS.BasePlateWelds.Count > 0 Then
                            V(9, J) = Math.Round(JS.BasePlateWeld, MyI.RoundDX + 1)
                            V(10, J) = Math.Round(JS.BaseWeldRatioMax, 3)
                        Else
                            V(9, J) = "N/A"
                            V(10, J) = "N/A"
                        End If

                        If JS.HasStubConnection(P3) = True Then
                            V(11, J) = JS.ReturnStubConnectorDescription(MyI)
                            If JS.ConnectionBeamType = 3 Then
                                V(12, J) = "N/A"
                                V(13, J) = "N/A"
                                V(14, J) = "N/A"
                            Else
                                V(12, J) = Math.Round(JS.ConnectorWeld, MyI.RoundDX + 1)
                                V(13, J) = Math.Round(JS.ConnectorWeldStressCheckMax, 3)
                                V(14, J) = Math.Round(JS.ConnectorAxialShearStressCheckMax, 3)
                            End If
                            V(15, J) = Math.Round(JS.ConnectorAxialMemberStressCheckMax, 3)
                        Else
                            V(11, J) = "N/A"
                            V(12, J) = "N/A"
                            V(13, J) = "N/A"
                            V(14, J) = "N/A"
                            V(15, J) = "N/A"

                        End If


                    End If
                Next
            End If

            Return V
        End Function

        ''' <summary>
        ''' Describes the stiffeners from the first one only, as count x height x width x thickness
        ''' with the length unit. For example, two stiffeners of 8, 4 and 0.5 give "2x8 x4x0.5 in"
        ''' when the unit is in. An empty list gives "-".
        ''' </summary>
        Public Function ReturnStiffenerDescribe(ByRef MyI As ProjectInformation) As String
            If Stiffeners.Count = 0 Then
                Return "-"
            Else
                Return Stiffeners.Count & "x" & Math.Round(Stiffeners(0).Height, MyI.RoundDX) & " x" & Math.Round(Stiffeners(0).Width, MyI.RoundDX) & "x" & Math.Round(Stiffeners(0).t, MyI.RoundDX) & " " & MyI.UnitD

            End If
        End Function

        ''' <summary>
        ''' Report variant with 11 columns and two header rows, because each caption is split over
        ''' rows 0 and 1. The array is therefore sized V(10, N + 1), and data rows start at row 2.
        ''' </summary>
        Public Shared Function PrepareSummaryTableReport(ByRef MyI As ProjectInformation, ByRef L As List(Of SteelConnectionInstance), ByRef ShowAll As Boolean, ByRef z As Double, ByRef P3 As Project3D_Deep) As String(,)
            Dim V As String(,)
            Dim N As Integer
            Dim J As Integer

            N = L.Count
            If ShowAll = False Then
                N = 0
                For Each JS As SteelConnectionInstance In L
                    If VAL_IsWithinTolerance(JS.Z, z, 0.5) = True Then
                        N += 1
                    End If
                Next
            End If
            ReDim V(10, N + 1)
            J = 0
            V(0, J) = "Name"
            V(1, J) = "Waler"
            V(2, J) = "S: Strut"
            V(3, J) = "EL."
            V(4, J) = "Weld"
            V(5, J) = "Weld L"
            V(6, J) = "Stiffeners"
            V(7, J) = "STR RAT."
            V(8, J) = "STR RAT."
            V(9, J) = "STR RAT"
            V(10, J) = "Stub"
            ' The second header row carries the caption continuations and units. Data rows
            ' continue from J = 1, so the first instance lands at row 2.
            J += 1
            V(0, J) = " "
            V(1, J) = "Name"
            V(2, J) = "W: Waler"
            V(3, J) = "(" & MyI.UnitL & ")"
            V(4, J) = "(" & MyI.UnitD & ")"
            V(5, J) = "(" & MyI.UnitD & ")"
            V(6, J) = "Describe"
            V(7, J) = "Welds"
            V(8, J) = "Stiffeners"
            V(9, J) = "Stub"
            V(10, J) = "Descr."

            If ShowAll = True Then
                For Each JS As SteelConnectionInstance In L
                    J += 1
                    V(0, J) = JS.NAME
                    Dim MyW As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.WALER_TAG)
                    If MyW IsNot Nothing Then
                        V(1, J) = MyW.Name
                    Else
                        V(1, J) = "N/A"
                    End If

                    Select Case JS.STRUT_TAG_TYPE
                        Case 0
                            Try
                                ' In this branch the strut column is prefixed "S: " for a strut
                                ' link or "W: " for a wale link, matching the "S: Strut / W:
                                ' Waler" caption.
                                V(2, J) = "S: " & Strut3DD.ReturnFromTag(P3.Struts3D, JS.STRUT_TAG).Name
                            Catch ex As Exception
                                V(2, J) = "Disconnected " & JS.STRUT_TAG
                            End Try
                        Case 1
                            Dim MyWS As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.STRUT_TAG)
                            If MyWS IsNot Nothing Then
                                V(2, J) = "W: " & MyWS.Name
                            Else
                                V(2, J) = "N/A"
                            End If


                    End Select

                    ' The elevation is rounded to three decimals, independent of the project
                    ' rounding settings.
                    V(3, J) = Math.Round(JS.Z, 3)
                    V(4, J) = Math.Round(JS.BaseWeld, MyI.RoundDX + 1)
                    V(5, J) = Math.Round(JS.ReturnWeldLength, MyI.RoundDX)
                    V(6, J) = JS.ReturnStiffenerDescribe(MyI)
                    V(7, J) = Math.Round(JS.WeldStressRatioMax, 3)
                    V(8, J) = Math.Round(JS.StiffenerCheckMax, 3)
                    ' One stub ratio column reports the larger of the axial member check and the
                    ' axial shear check. For example, 0.62 and 0.81 give 0.81.
                    V(9, J) = Math.Round(Math.Max(JS.ConnectorAxialMemberStressCheckMax, JS.ConnectorAxialShearStressCheckMax), 3)
                    ' The stub description is built from Project3D.GeneralInfo rather than the MyI
                    ' argument used by the other columns.
                    V(10, J) = JS.ReturnStubConnectorDescription(Project3D.GeneralInfo)
                Next
            Else
                For Each JS As SteelConnectionInstance In L
                    If VAL_IsWithinTolerance(JS.Z, z, 0.5) = True Then
                        J += 1
                        V(0, J) = JS.NAME
                        Dim MyW As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.WALER_TAG)
                        If MyW IsNot Nothing Then
                            V(1, J) = MyW.Name
                        Else
                            V(1, J) = "N/A"
                        End If

                        Select Case JS.STRUT_TAG_TYPE
                            Case 0
                                Try
                                    V(2, J) = Strut3DD.ReturnFromTag(P3.Struts3D, JS.STRUT_TAG).Name
                                Catch ex As Exception
                                    V(2, J) = "Disconnected " & JS.STRUT_TAG
                                End Try
                            Case 1
                                Dim MyWS As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, JS.STRUT_TAG)
                                If MyWS IsNot Nothing Then
                                    V(2, J) = MyWS.Name
                                Else
                                    V(2, J) = "N/A"
                                End If


                        End Select

                        V(3, J) = Math.Round(JS.Z, 3)
                        V(4, J) = Math.Round(JS.BaseWeld, MyI.RoundDX + 1)
                        V(5, J) = Math.Round(JS.ReturnWeldLength, MyI.RoundDX)
                        V(6, J) = JS.ReturnStiffenerDescribe(MyI)
                        V(7, J) = Math.Round(JS.WeldStressRatioMax, 3)
                        V(8, J) = Math.Round(JS.StiffenerCheckMax, 3)
                        V(9, J) = Math.Round(Math.Max(JS.ConnectorAxialMemberStressCheckMax, JS.ConnectorAxialShearStressCheckMax), 3)
                        V(10, J) = JS.ReturnStubConnectorDescription(Project3D.GeneralInfo)

                    End If
                Next
            End If

            Return V
        End Function
        ''' <summary>
        ''' Fixed four-by-four grid: a caption row, then axial member strength, shear along the
        ''' welds, and weld resistance from one stage result. Forces are rounded to RoundF and
        ''' stress checks to three decimals.
        ''' </summary>
        Public Function PrepareStubResultsTable(ByRef MyI As ProjectInformation, ByRef RS As SteelConnectionDeepResults) As String(,)
            Dim V(3, 3) As String

            Dim J As Integer
            J = 0
            V(0, J) = " "
            V(1, J) = "Units"
            V(2, J) = "Value"
            V(3, J) = "Stress Check"
            J += 1
            V(0, J) = "Axial Strength"
            V(1, J) = "(" & MyI.UnitF & ")"
            V(2, J) = Math.Round(RS.RES.Stub_AxialMemberStrength, MyI.RoundF)
            V(3, J) = Math.Round(RS.RES.Stub_AxialMemberStressCheck, 3)
            J += 1
            V(0, J) = "Shear strength (along welds)"
            V(1, J) = "(" & MyI.UnitF & ")"
            V(2, J) = Math.Round(RS.RES.Stub_AxialShearStrength, MyI.RoundF)
            V(3, J) = Math.Round(RS.RES.Stub_AxialShearStrengthCheck, 3)
            J += 1
            V(0, J) = "Weld strength strength"
            V(1, J) = "(" & MyI.UnitF & ")"
            V(2, J) = Math.Round(RS.RES.Stub_WeldResistanceProvided, MyI.RoundF)
            V(3, J) = Math.Round(RS.RES.Stub_WeldResistanceStressCheck, 3)

            Return V
        End Function

        ''' <summary>
        ''' One caption row plus one row per strut weld. N is Count - 1, so V(2, N + 1) has exactly
        ''' Count + 1 rows. With no welds N = -1 and only the caption row exists. Weld numbers in
        ''' column 0 run from 1.
        ''' </summary>
        Public Function PrepareWeldTable(ByRef MyI As ProjectInformation) As String(,)
            Dim N As Integer = Me.StrutWelds.Count - 1
            Dim V(2, N + 1) As String
            V(0, 0) = "Weld Number"
            V(1, 0) = "Length (" & MyI.UnitD & ")"
            V(2, 0) = "Location"
            Dim J As Integer = 0
            For Each JW As Weld In Me.StrutWelds
                J += 1
                V(0, J) = J
                V(1, J) = Math.Round(JW.L, MyI.RoundDX)
                V(2, J) = Weld.LocationDescription(JW.SideIndex)
            Next
            Return V
        End Function
        ''' <summary>
        ''' Two caption rows sit above one row per stiffener equation, hence T(4, N + 1) for N
        ''' equations. Units and rounding come from Project3D.GeneralInfo, not from an argument.
        ''' </summary>
        Public Function PrepareStiffenerResultTable(ByVal v As SteelConnectionDeepResults) As String(,)
            Dim N As Integer = v.RES.STIFFEQ.Count
            Dim T(4, N + 1) As String
            T(0, 0) = "Equation"
            T(1, 0) = "Provided"
            T(2, 0) = "Req. Tension"
            T(3, 0) = "Req. Compression"
            T(4, 0) = "Stiffeners"
            Dim J As Integer
            ' J starts at 0 by default, so this moves to row 1 for the second caption row.
            J += 1
            T(0, J) = "Name"
            T(1, J) = "Resistance (" & Project3D.GeneralInfo.UnitF & ")"
            T(2, J) = "Force (" & Project3D.GeneralInfo.UnitF & ")"
            T(3, J) = "Force (" & Project3D.GeneralInfo.UnitF & ")"
            T(4, J) = "Required"
            For Each JE As StiffenerEquationResult In v.RES.STIFFEQ
                J += 1
                T(0, J) = JE.EquationName
                T(1, J) = Math.Round(JE.ResistanceProvided, Project3D.GeneralInfo.RoundF)
                T(2, J) = Math.Round(JE.StiffenerForceReqT, Project3D.GeneralInfo.RoundF)
                T(3, J) = Math.Round(JE.StiffenerForceReqC, Project3D.GeneralInfo.RoundF)
                ' StiffenersRequired = -1 overwrites the numbers just written with N/A. 0 and 1
                ' map to No and Yes. Any other value leaves column 4 empty.
                Select Case JE.StiffenersRequired
                    Case -1
                        T(1, J) = "N/A"
                        T(2, J) = "N/A"
                        T(3, J) = "N/A"
                        T(4, J) = "N/A"
                    Case 0
                        T(4, J) = "No"
                    Case 1
                        T(4, J) = "Yes"
                End Select

            Next

            Return T
        End Function

#End Region

#Region "Methods"

        ''' <summary>
        ''' Only a strut link (type 0) can carry a stub, and only when its tag resolves to a strut.
        ''' A wale-to-wale link (type 1) never does. Any other tag type reaches Return Nothing,
        ''' which converts to False for a Boolean.
        ''' </summary>
        Public Function HasStubConnection(ByRef P3 As Project3D_Deep) As Boolean
            Select Case STRUT_TAG_TYPE
                Case 0
                    Dim MyS As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, STRUT_TAG)
                    If MyS Is Nothing Then Return False
                    Return HasStubConnection(MyS, P3)
                Case 1
                    Return False
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' The 3D strut's SP_Index selects its section definition in P3.Struts. A strut whose beam
        ''' type is 0 has no stub whatever the connection says. Otherwise ConnectionBeamType 1, 2 or
        ''' 3 means a stub, and 0 or any unlisted value means none.
        ''' </summary>
        Public Function HasStubConnection(ByRef S3 As Strut3DD, ByRef P3 As Project3D_Deep) As Boolean
            Dim MyS As Strut = P3.Struts(S3.SP_Index)
            Select Case MyS.BM.Type
                Case 0
                    Return False
            End Select

            Select Case ConnectionBeamType
                Case 0
                    Return False
                Case 1
                    Return True
                Case 2, 3
                    Return True

            End Select
            Return False
        End Function

        ''' <summary>
        ''' The limit defaults to the flange width bf of the waler's section. For a strut link it is
        ''' replaced by the width B of the bearing plate on the strut end that meets this waler. It
        ''' stays bf when no plate is attached there or when the link is wale-to-wale.
        ''' </summary>
        Public Function ConnectionDepthLimit(ByRef W As List(Of WaleSegment), ByRef WLS As List(Of WaleSection), ByRef P3 As Project3D_Deep) As Double
            Dim MyW As WaleSegment = WaleSegment.ReturnFromTag(W, WALER_TAG)
            Dim H As Double = WLS(MyW.WL_Index).BM.bf
            Select Case STRUT_TAG_TYPE
                Case 0
                    Dim MyS As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, STRUT_TAG)
                    Dim MyP As BearingPlate
                    ' IsAtStartOfStrut picks which end tag to read, because each strut can carry
                    ' different plates at its start and end.
                    If IsAtStartOfStrut(MyS, W) = True Then
                        MyP = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, MyS.AttachedStartPlateTag)
                    Else
                        MyP = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, MyS.AttachedEndPlateTag)
                    End If
                    If MyP IsNot Nothing Then
                        H = MyP.B
                    End If

                Case 1

            End Select

            Return H
        End Function

        Public Sub AddOrAdjustMatchingBasePlateWeld(ByRef Lweld As Double, ByRef LOCATION As Integer, OptResetIfNotFound As Boolean)

            'Checks if a matching basePL weld exists. If it does, it overrides its value.
            'If not it adds the weld to BasePlateWeld
            If Me.IncludesBasePlateWeldOnSide(LOCATION) = False Then
                ' With OptResetIfNotFound set, welds on every other side are removed first, so the
                ' new weld becomes the only base-plate weld. The new weld takes its throat size
                ' from BaseWeld.
                If OptResetIfNotFound = True Then
                    Me.BasePlateWelds.Clear()
                End If
                Dim Wno As New Weld
                With Wno
                    .Use = True
                    .t = Me.BaseWeld
                    .L = Lweld
                    .SideIndex = LOCATION
                End With
                Me.BasePlateWelds.Add(Wno)
            Else
                ' An existing weld on that side only has its length and Use flag updated. Its
                ' thickness t is left as it was.
                Dim Wno As Weld = ReturnMatchingBasePlateWeld(LOCATION)
                With Wno
                    .Use = True
                    .L = Lweld
                    .SideIndex = LOCATION
                End With
            End If

        End Sub

        ''' <summary>
        ''' Fills the section properties of a solid rectangle of depth D and thickness tw. For D =
        ''' 10 and tw = 1 this gives Ixx = 83.33, Iyy = 0.833, Sxx = 16.67, Zxx = 25, A = 10 and rX
        ''' = sqrt(8.333) = 2.89.
        ''' </summary>
        Public Sub SetPlateBeamProperties(ByRef B As SteelBeam, ByRef D As Double, ByRef tw As Double)
            ' D is the overal plate height
            ' tw is the plate width
            B.Ixx = (D ^ 3) * tw / 12
            B.Iyy = D * (tw ^ 3) / 12
            B.Sxx = D ^ 2 * tw / 6
            B.Syy = D * (tw ^ 2) / 6
            B.Zxx = D ^ 2 * tw / 4
            B.Zyy = D * (tw ^ 2) / 4
            B.A = D * tw
            ' J is stored as the square root of Ixx² + Iyy² from the two values just computed, so
            ' Ixx and Iyy must be set before this line.
            B.J = Math.Sqrt(B.Ixx ^ 2 + B.Iyy ^ 2)
            B.D = D
            B.tw = tw
            B.rX = (B.Ixx / B.A) ^ 0.5
            B.rY = (B.Iyy / B.A) ^ 0.5
        End Sub

        ''' <summary>
        ''' Returns a result colour only when the frame has been analysed, draw option 25 is
        ''' switched on, and a result exists for stage MyN. The colour follows the larger of the
        ''' stub shear check and the member check. In every other case the supplied base colour is
        ''' used.
        ''' </summary>
        Public Function ReturnStubStressColor(ByRef BaseColor As System.Drawing.Color, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef Frame3DisCalculated As Boolean) As SolidBrush
            If Frame3DisCalculated = True Then
                If MyDrawResults(25) = True Then
                    Dim MyRes As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, MyN)
                    If MyRes IsNot Nothing Then
                        Return New Drawing.SolidBrush(interpolatedColor(Math.Max(MyRes.RES.Stub_AxialShearStrengthCheck, MyRes.RES.Stub_AxialMemberStressCheck)))
                    End If
                End If
            End If
            Return New SolidBrush(BaseColor)
        End Function


        ''' <summary>
        ''' Distance is half the strut's plan width, converted by ConvLD, times the tangent of the
        ''' horizontal angle, plus Stub_C, all scaled by ConvDX. For example, width 2, 30 degrees
        ''' and Stub_C = 0.1 give 0.5·2·0.577 + 0.1 = 0.677 before scaling.
        ''' </summary>
        Public Function ReturnDistanceForStub(ByRef MyI As ProjectInformation, ByRef S3 As Strut3DD, ByRef P3 As Project3D_Deep) As Double

            Dim H As Double = ConnectorBeam.D
            ' The absolute value is taken after RAD, so the tangent does not change with the
            ' angle's sign.
            Dim AngRad As Double = Math.Abs(RAD(AngHOR))
            H = S3.PlanWidth(P3) * MyI.ConvLD

            Return (0.5 * H * Math.Tan(AngRad) + Stub_C) * MyI.ConvDX

        End Function

        Public Function ReturnWeldDescription() As String
            Dim DESC As String
            ' Designation 0 and 1 map to electrode classes E70XX and E80XX. Any other value gives
            ' an empty string.
            Select Case WeldDesignation
                Case 0
                    DESC = "E70XX"
                Case 1
                    DESC = "E80XX"

                Case Else
                    DESC = ""

            End Select

            Return DESC

        End Function


        ''' <summary>
        ''' Scans all stage results for the highest stub member check or stub weld check. H starts
        ''' at 0, so stages whose checks are all zero are never picked, and an empty RES returns
        ''' Nothing. Because the comparison is strict, ties keep the earlier stage. For example,
        ''' stages with (0.4, 0.2) and (0.3, 0.5) pick the second stage, since 0.5 beats 0.4.
        ''' </summary>
        Public Function ReturnCriticalStubStage() As SteelConnectionDeepResults
            Dim L As Integer = -1
            Dim H As Double
            For Each RS As SteelConnectionDeepResults In RES
                If RS.RES.Stub_AxialMemberStressCheck > H Or RS.RES.Stub_WeldResistanceStressCheck > H Then
                    L = RS.Stage
                    H = Math.Max(H, RS.RES.Stub_AxialMemberStressCheck)
                    H = Math.Max(H, RS.RES.Stub_WeldResistanceStressCheck)
                End If
            Next
            If L = -1 Then
                Return Nothing
            Else
                Return SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, L)
            End If

        End Function

        ''' <summary>
        ''' Same scan on the strut weld stress ratio alone. It returns the stage with the highest
        ''' positive ratio, or Nothing if none is above zero.
        ''' </summary>
        Public Function ReturnCriticalStrutWeldStage() As SteelConnectionDeepResults
            Dim L As Integer = -1
            Dim H As Double
            For Each RS As SteelConnectionDeepResults In RES
                If RS.RES.WeldsStressRatio > H Then
                    L = RS.Stage
                    H = RS.RES.WeldsStressRatio

                End If
            Next
            If L = -1 Then
                Return Nothing
            Else
                Return SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, L)
            End If

        End Function
        ''' <summary>
        ''' Same scan on the stiffener stage summary check. The stage number found is resolved back
        ''' to its result object through ReturnBasedOnStageNumber.
        ''' </summary>
        Public Function ReturnCriticalStiffenerStage() As SteelConnectionDeepResults
            Dim L As Integer = -1
            Dim H As Double
            For Each RS As SteelConnectionDeepResults In RES
                If RS.RES.StiffStageSummary.StressCheck > H Then
                    L = RS.Stage
                    H = RS.RES.StiffStageSummary.StressCheck

                End If
            Next
            If L = -1 Then
                Return Nothing
            Else
                Return SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, L)
            End If

        End Function

#End Region

    End Class


End Module
