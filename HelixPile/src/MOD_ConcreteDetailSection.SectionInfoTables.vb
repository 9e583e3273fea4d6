' Part of the ConcreteDetailedSection class: it assigns plastic-state strains to concrete slices,
' builds one-line text summaries of a section's materials and bar groups, and fills
' two-dimensional string tables for display. Every table is filled as s(column, row), with headers
' in row 0 when requested, and is left as Nothing when its source array is Nothing. The strain
' routines compare each slice centroid with the plastic center along a line through the extreme
' compression node. GenerateLoadsAndEnvelopeRatiosFromElement fills Mload, Nload and MyChecks,
' which the two load-and-check tables then read, so it must run before those tables are built.
Option Strict Off
Option Explicit On
Imports System.Math
Imports HelixPile.GeometryExtensions
Imports DeepEx2
Imports Clipper2Lib
Partial Module MOD_ConcreteDetailSection


    Partial Public Class ConcreteDetailedSection




        ''' <summary>
        ''' Sets SL.ResultS.strain to one of the two extreme strains, chosen by where the slice
        ''' centroid projects relative to the plastic center; slices with no positive area and
        ''' failed or NaN results get 0.
        ''' </summary>
        Public Sub GenerateStrainAtConcreteSlicePlastic(ByRef SL As sPolygonCl, ByRef eCmax As Double, ByRef eTmax As Double,
                                                ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double,
                                                ByRef nPLASTICcenter As sNodeCl)
            ' Strain is zeroed before the call, so an error inside ReturnStrainAtNodePlastic skips
            ' the assignment and leaves the slice at 0 instead of stopping the loop over slices.
            On Error Resume Next

            'Return strain at section element

            SL.ResultS.strain = 0
            If SL.area > 0 Then
                ' Arguments are passed so that S1 = sCmax, S2 = sTmax, e1 = eCmax and e2 = eTmax
                ' in the called function.
                SL.ResultS.strain = Me.ReturnStrainAtNodePlastic(SL.centroid, sCmax, angNormal, sTmax, eCmax, eTmax, nPLASTICcenter)
                If Double.IsNaN(SL.ResultS.strain) Then SL.ResultS.strain = 0
            End If

        End Sub

        ''' <summary>
        ''' Returns e1, e2 or 0 for node SL by comparing two distances measured from S1 along the
        ''' line through S1 at angle ang: the distance of SL's projection and the distance of nPL's
        ''' projection, with nPL acting as the dividing threshold.
        ''' </summary>
        Public Function ReturnStrainAtNodePlastic(ByRef SL As sNodeCl, ByRef S1 As sNodeCl, ByRef ang As Double,
                                    ByRef S2 As sNodeCl, ByRef e1 As Double, ByRef e2 As Double, ByRef nPL As sNodeCl) As Double


            Dim PointsProjCN As New sNodeCl

            ' PointsProjCN receives the foot of the perpendicular from SL onto the line; xF
            ' reports whether a projection was found.
            Dim xF As Boolean = Snode_FindProjectionPointToLine(S1, ang, SL, PointsProjCN)


            Dim res As Double
            Dim PointsProjCN0 As New sNodeCl

            ' The same projection is done for the plastic center; its distance from S1 is the
            ' threshold used below.
            Dim xF0 As Boolean = Snode_FindProjectionPointToLine(S1, ang, nPL, PointsProjCN0)

            ' When SL cannot be projected, res keeps its default of 0.
            If xF Then
                Dim dd As Double = DistanceBetweenNodes(PointsProjCN, S1)
                Dim dd0 As Double = DistanceBetweenNodes(PointsProjCN0, S1)

                Dim D0c As Double = DistanceBetweenNodes(S1, S2)
                ' Distances are unsigned, so only the size of the offset from S1 counts. With the
                ' plastic center's projection 200 from S1: a centroid projecting at 150 gets e1,
                ' at 250 gets e2, and at exactly 200 gets 0.
                If dd < dd0 Then
                    res = e1
                ElseIf dd = dd0 Then
                    res = 0
                Else
                    res = e2
                End If
            End If

            Return res

        End Function

        ''' <summary>
        ''' Opens the edit form for this section only when the section is selected and no bar in
        ''' MyRB is selected. ChangedItems receives the form's GetVals result and stays untouched
        ''' when no form opens.
        ''' </summary>
        Public Sub HandleDoubleClick(ByRef ChangedItems As Boolean, ByRef MyIndex As Integer, ByRef SEC_TYPE As Integer)
            Dim ListOfRebars() As Integer, COUNTRE As Integer = -1
            If Not Me.MyRB Is Nothing Then
                For I As Integer = 0 To Me.MyRB.GetUpperBound(0)
                    If Me.MyRB(I).IsSelected Then
                        COUNTRE += 1
                        ReDim Preserve ListOfRebars(COUNTRE)
                        ListOfRebars(COUNTRE) = I
                    End If
                Next

                ' Any selected bar takes priority over the section, so the section form is not
                ' shown.
                If COUNTRE >= 0 Then
                    Exit Sub
                End If

            End If

            If IsSelected = True Then
                ' SEC_TYPE 0 or 1 (or lower) opens the concrete section form with that type, 2
                ' opens the slab form, and any other value opens nothing.
                If SEC_TYPE <= 1 Then
                    Dim FRM As New FRM_ConcreteSectionsNew(SEC_TYPE, MyIndex)
                    ChangedItems = FRM.GetVals
                ElseIf SEC_TYPE = 2 Then
                    Dim FRM As New FRM_SlabSections(MyIndex)
                    ChangedItems = FRM.GetVals
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds a two-line summary: material strengths and strain limits, then gross concrete
        ''' area, followed by bar groups counted by name for the bars placed on all sides or at
        ''' SEC_POS.
        ''' </summary>
        Public Function ReturnSectionInfo(ByRef SEC_POS As Integer, ByRef P3 As Project3D_Deep) As String
            Dim Str As String

            ' On any error, jumps to L1 and returns whatever text was built so far, or Nothing if
            ' the first line failed.
            On Error GoTo L1
            ' Strain limits are multiplied by 1000 so they print in per mille, e.g. 0.0035 becomes
            ' 3.5.
            Str = "Fc= " & Math.Round(P3.Concrete(Me.ConcMatIndex).Fc, 2) & " " & P3.GeneralInfo.UnitFy & ", Fy= " & Math.Round(P3.RebarSteel(Me.RebarMatIndex).Ft(0), 3) & P3.GeneralInfo.UnitFy
            Str = Str & ", ec2= " & Math.Round(P3.Concrete(Me.ConcMatIndex).ec2 * 1000, 2)
            Str = Str & ", ecu= " & Math.Round(P3.Concrete(Me.ConcMatIndex).eru * 1000, 2)
            Str = Str & ", eud= " & Math.Round(P3.RebarSteel(Me.RebarMatIndex).eru * 1000, 2) & vbNewLine
            Dim MyCOUNT As Integer = -1
            Dim MyRebars() As String, MyCounts() As Integer
            ' The area is read from polygons(1) of MyPoly, not polygons(0).
            Str = Str & "Ac= " & Math.Round(MyPoly.polygons(1).area, 2) & " " & P3.GeneralInfo.UnitA & vbNewLine
            If Not MyRB Is Nothing Then
                For I As Integer = 0 To Me.MyRB.GetUpperBound(0)
                    ' A bar counts when its placement is A_ALL_Sides or equals SEC_POS.
                    If Me.MyRB(I).PLACEMENT = EnumRebarPosition.A_ALL_Sides Or SEC_POS = Me.MyRB(I).PLACEMENT Then
                        ' Bars are grouped by RB.Name in first-seen order, and each group's count
                        ' grows per match. For example, names A, B, A give MyRebars = {A, B} and
                        ' MyCounts = {2, 1}.
                        If MyCOUNT < 0 Then
                            MyCOUNT += 1
                            ReDim Preserve MyRebars(MyCOUNT), MyCounts(MyCOUNT)
                            MyRebars(MyCOUNT) = MyRB(I).RB.Name
                            MyCounts(MyCOUNT) = 1

                        Else
                            For J As Integer = 0 To MyCOUNT
                                If MyRB(I).RB.Name = MyRebars(J) Then
                                    MyCounts(J) += 1
                                    ' Jumps past the new-group code so a matched name does not
                                    ' also open a new group.
                                    GoTo NXTREBARSDEF
                                End If
                            Next
                            MyCOUNT += 1
                            ReDim Preserve MyRebars(MyCOUNT), MyCounts(MyCOUNT)
                            MyRebars(MyCOUNT) = MyRB(I).RB.Name
                            MyCounts(MyCOUNT) = 1
                        End If
                    End If
NXTREBARSDEF:
                Next

                If MyCOUNT >= 0 Then
                    For I As Integer = 0 To MyCOUNT
                        If I > 0 Then
                            Str = Str & ", "
                        End If
                        ' Produces e.g. "2 bars A, 1 bars B" with no trailing separator.
                        Str = Str & MyCounts(I) & " bars " & MyRebars(I)
                    Next
                End If
            End If
L1:
            Return Str
        End Function
        ''' <summary>
        ''' Same summary as the overload above, but material arrays and unit labels come from the
        ''' arguments instead of a Project3D_Deep object.
        ''' </summary>
        Public Function ReturnSectionInfo(ByRef SEC_POS As Integer, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation) As String
            Dim Str As String

            On Error GoTo L1
            Str = "Fc= " & Math.Round(Concrete(Me.ConcMatIndex).Fc, 2) & " " & MyI.UnitFy & ", Fy= " & Math.Round(RebarSteel(Me.RebarMatIndex).Ft(0), 3) & MyI.UnitFy
            Str = Str & ", ec2= " & Math.Round(Concrete(Me.ConcMatIndex).ec2 * 1000, 2)
            Str = Str & ", ecu= " & Math.Round(Concrete(Me.ConcMatIndex).eru * 1000, 2)
            Str = Str & ", eud= " & Math.Round(RebarSteel(Me.RebarMatIndex).eru * 1000, 2) & vbNewLine
            Dim MyCOUNT As Integer = -1
            Dim MyRebars() As String, MyCounts() As Integer
            Str = Str & "Ac= " & Math.Round(MyPoly.polygons(1).area, 2) & " " & MyI.UnitA & vbNewLine
            If Not MyRB Is Nothing Then
                For I As Integer = 0 To Me.MyRB.GetUpperBound(0)
                    If Me.MyRB(I).PLACEMENT = EnumRebarPosition.A_ALL_Sides Or SEC_POS = Me.MyRB(I).PLACEMENT Then
                        If MyCOUNT < 0 Then
                            MyCOUNT += 1
                            ReDim Preserve MyRebars(MyCOUNT), MyCounts(MyCOUNT)
                            MyRebars(MyCOUNT) = MyRB(I).RB.Name
                            MyCounts(MyCOUNT) = 1

                        Else
                            For J As Integer = 0 To MyCOUNT
                                If MyRB(I).RB.Name = MyRebars(J) Then
                                    MyCounts(J) += 1
                                    GoTo NXTREBARSDEF
                                End If
                            Next
                            MyCOUNT += 1
                            ReDim Preserve MyRebars(MyCOUNT), MyCounts(MyCOUNT)
                            MyRebars(MyCOUNT) = MyRB(I).RB.Name
                            MyCounts(MyCOUNT) = 1
                        End If
                    End If
NXTREBARSDEF:
                Next

                If MyCOUNT >= 0 Then
                    For I As Integer = 0 To MyCOUNT
                        If I > 0 Then
                            Str = Str & ", "
                        End If
                        Str = Str & MyCounts(I) & " bars " & MyRebars(I)
                    Next
                End If
            End If
L1:
            Return Str
        End Function

        ''' <summary>
        ''' Slab variant: takes materials and units from the Concrete, RebarSteel and GeneralInfo
        ''' members it can reach, prints no eud or area line, and lists each bar group as
        ''' name/spacing instead of a count.
        ''' </summary>
        Public Function ReturnSectionInfoSlab(ByRef SEC_POS As Integer) As String
            Dim Str As String

            On Error GoTo L1
            Str = "Fc= " & Math.Round(Concrete(Me.ConcMatIndex).Fc, 2) & " " & GeneralInfo.UnitFy & ", Fy= " & Math.Round(RebarSteel(Me.RebarMatIndex).Ft(0), 3) & GeneralInfo.UnitFy
            Str = Str & ", ec2= " & Math.Round(Concrete(Me.ConcMatIndex).ec2 * 1000, 2)
            Str = Str & ", ecu= " & Math.Round(Concrete(Me.ConcMatIndex).eru * 1000, 2)
            Dim MyCOUNT As Integer = -1
            Dim MyRebars() As String, MyCounts() As Integer
            If Not MyRB Is Nothing Then
                For I As Integer = 0 To Me.MyRB.GetUpperBound(0)
                    ' Uses the same placement filter and name grouping as ReturnSectionInfo, so
                    ' groups keep first-seen order.
                    If Me.MyRB(I).PLACEMENT = EnumRebarPosition.A_ALL_Sides Or SEC_POS = Me.MyRB(I).PLACEMENT Then
                        If MyCOUNT < 0 Then
                            MyCOUNT += 1
                            ReDim Preserve MyRebars(MyCOUNT), MyCounts(MyCOUNT)
                            MyRebars(MyCOUNT) = MyRB(I).RB.Name
                            MyCounts(MyCOUNT) = 1

                        Else
                            For J As Integer = 0 To MyCOUNT
                                If MyRB(I).RB.Name = MyRebars(J) Then
                                    MyCounts(J) += 1
                                    GoTo NXTREBARSDEF
                                End If
                            Next
                            MyCOUNT += 1
                            ReDim Preserve MyRebars(MyCOUNT), MyCounts(MyCOUNT)
                            MyRebars(MyCOUNT) = MyRB(I).RB.Name
                            MyCounts(MyCOUNT) = 1
                        End If
                    End If
NXTREBARSDEF:
                Next

                If MyCOUNT >= 0 Then
                    Dim MXS As Double
                    For I As Integer = 0 To MyCOUNT
                        If I > 0 Then
                            Str = Str & ", "
                        End If
                        ' Spacing is the X span between the first and last bar in MyRB, divided by
                        ' the gaps between the bars of this name. The span uses all bars, not only
                        ' those of this name. For example, X from 0 to 1000 with 5 bars gives 250.
                        ' A single bar has no gap and is given the whole span.
                        MXS = Abs(MyRB(MyRB.GetUpperBound(0)).X - MyRB(0).X) / Math.Max(MyCounts(I) - 1, 1)
                        ' Each group is printed as " bars name/spacing unit"; the count itself is
                        ' not printed.
                        Str = Str & " bars " & MyRebars(I) & "/" & Math.Round(MXS, 0) & " " & GeneralInfo.UnitD
                    Next
                End If

                ' Only the first MyRV entry is reported for the second direction. It is checked
                ' only when MyRB exists, and its unit comes from Project3D.GeneralInfo.
                If Not MyRV Is Nothing Then
                    Str = Str & ", second direction bars: " & MyRV(0).RB.Name & "/" & Math.Round(MyRV(0).Spacing, 0) & " " & Project3D.GeneralInfo.UnitD
                End If
            End If
L1:
            Return Str
        End Function

        ''' <summary>
        ''' Fills s with one row per envelope point of Menv: strains, moment, axial force, and the
        ''' neutral axis data when it exists. It reads eC, eT, Nenv, NAexists, sNA and PHI at the
        ''' same index, so those arrays must be at least as long as Menv.
        ''' </summary>
        Public Sub GenerateTable(ByRef OptAddHeaders As Boolean, ByRef s(,) As String)
            Dim I As Integer, c As Integer
            Dim dH As Integer
            s = Nothing
            If Not Menv Is Nothing Then
                Dim Mut As Integer = Menv.GetUpperBound(0)
                c = 0
                If OptAddHeaders = True Then
                    dH = 1
                End If
                ' There are ten columns (0 to 9); rows run from 0 to Mut + dH, with row 0 holding
                ' headers when dH = 1.
                ReDim s(9, Mut + dH)

                If OptAddHeaders = True Then
                    s(0, 0) = "Point"
                    s(1, 0) = "eC (o/oo)"
                    s(2, 0) = "eT (o/oo)"
                    s(3, 0) = "M (" & GeneralInfo.UnitM & ")"
                    s(4, 0) = "N (" & GeneralInfo.UnitF & ")"
                    s(5, 0) = "N/A exists"
                    s(6, 0) = "N/A x (" & GeneralInfo.UnitMM & ")"
                    s(7, 0) = "N/A y (" & GeneralInfo.UnitMM & ")"
                    s(8, 0) = "Distance N/A to PL (" & GeneralInfo.UnitMM & ")"
                    s(9, 0) = GREEK_PHI
                End If
                Dim yT As Double
                For I = 0 To Mut
                    c = I + dH
                    s(0, c) = I
                    ' Strains are shown in per mille to 4 decimals, matching the "o/oo" headers.
                    s(1, c) = Math.Round(Me.eC(I) * 1000, 4)
                    s(2, c) = Math.Round(Me.eT(I) * 1000, 4)
                    s(3, c) = Math.Round(Me.Menv(I), 2)
                    s(4, c) = Math.Round(Me.Nenv(I), 2)
                    If Me.NAexists(I) = True Then
                        s(5, c) = "Yes"
                        s(6, c) = Math.Round(Me.sNA(I).x, 1)
                        s(7, c) = Math.Round(Me.sNA(I).y, 1)
                        ' Gives the straight-line distance from the neutral axis point to PL. For
                        ' example, sNA (3, 4) and PL (0, 0) give 5.
                        yT = ((Me.sNA(I).x - Me.PL.x) ^ 2 + (Me.sNA(I).y - Me.PL.y) ^ 2) ^ 0.5
                        s(8, c) = Math.Round(yT, 1)
                        ' PHI is stored unrounded, unlike the other numeric columns.
                        s(9, c) = Me.PHI(I)
                    Else
                        s(5, c) = "No"
                        s(6, c) = "-"
                        s(7, c) = "-"
                        s(8, c) = "-"
                        s(9, c) = "-"
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Fills a four-column table of bars: ID with name, then coordinates, then either strain
        ''' and force, or diameter and area when ShowForces is False.
        ''' </summary>
        Public Sub GenerateRebarTable(ByRef OptAddHeaders As Boolean, ByRef s(,) As String, Optional ShowForces As Boolean = False)
            Dim I As Integer, c As Integer
            Dim dH As Integer
            s = Nothing
            If Not Me.MyRB Is Nothing Then
                Dim Mut As Integer = Me.MyRB.GetUpperBound(0)
                c = 0
                ' dH is fixed at 1, so headers are always written in row 0 whatever OptAddHeaders
                ' says.
                dH = 1
                ReDim s(3, Mut + dH)
                s(0, 0) = "ID: Rebar des."
                s(1, 0) = "x, y (" & GeneralInfo.UnitD & ")"
                If ShowForces = True Then
                    s(2, 0) = "Strain"
                    s(3, 0) = "Force (" & GeneralInfo.UnitF & ")"
                    For I = 0 To Mut
                        c = I + dH
                        s(0, c) = CStr(I + 1) & ": " & Me.MyRB(I).RB.Name
                        s(1, c) = Math.Round(Me.MyRB(I).X, 2) & ", " & Math.Round(Me.MyRB(I).Y, 2)
                        ' Strain is converted with CStr and not rounded; force is rounded to 3
                        ' decimals.
                        s(2, c) = CStr(Me.MyRB(I).e)
                        s(3, c) = Math.Round(Me.MyRB(I).F, 3)
                    Next
                Else
                    s(2, 0) = "Diam (" & GeneralInfo.UnitD & ")"
                    s(3, 0) = "Area (" & GeneralInfo.UnitD & "2)"
                    For I = 0 To Mut
                        c = I + dH
                        s(0, c) = CStr(I + 1) & " " & Me.MyRB(I).RB.Name
                        s(1, c) = Math.Round(Me.MyRB(I).X, 2) & ", " & Math.Round(Me.MyRB(I).Y, 2)
                        ' The rounding digits for diameter and area come from
                        ' Project3D.GeneralInfo rather than GeneralInfo.
                        s(2, c) = Math.Round(Me.MyRB(I).RB.D, Project3D.GeneralInfo.RoundDX)
                        s(3, c) = Math.Round(Me.MyRB(I).RB.Ast, Project3D.GeneralInfo.RoundA)
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Lists each load case's moment and axial force with its two check ratios from MyChecks.
        ''' MyChecks must have at least as many entries as Mload.
        ''' </summary>
        Public Sub GenerateLoadAndCheckTable(ByRef OptAddHeaders As Boolean, ByRef S(,) As String)
            Dim I As Integer, c As Integer
            Dim dH As Integer
            S = Nothing
            If Not Me.Mload Is Nothing Then
                Dim Mut As Integer = Me.Mload.GetUpperBound(0)
                c = 0
                If OptAddHeaders = True Then
                    dH = 1
                End If
                ReDim S(3, Mut + dH)

                If OptAddHeaders = True Then
                    S(0, I) = "Moment " & GeneralInfo.UnitM
                    S(1, I) = "Axial " & GeneralInfo.UnitF
                    S(2, I) = "RAT M"
                    S(3, I) = "RAT"
                End If
                For I = 0 To Mut
                    c = I + dH
                    S(0, c) = Math.Round(Me.Mload(I), 2)
                    S(1, c) = Math.Round(Me.Nload(I), 2)
                    ' Both ratios are rounded to 3 decimals, and moment and axial force to 2.
                    S(2, c) = Math.Round(Me.MyChecks(I).StressCheckM, 3)
                    S(3, c) = Math.Round(Me.MyChecks(I).StressCheck, 3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Same table as GenerateLoadAndCheckTable plus two capacity columns, for six columns in
        ''' total.
        ''' </summary>
        Public Sub GenerateExtendedLoadAndCheckTable(ByRef OptAddHeaders As Boolean, ByRef S(,) As String)
            Dim I As Integer, c As Integer
            Dim dH As Integer
            S = Nothing
            If Not Me.Mload Is Nothing Then
                Dim Mut As Integer = Me.Mload.GetUpperBound(0)
                c = 0
                If OptAddHeaders = True Then
                    dH = 1
                End If
                ReDim S(5, Mut + dH)

                If OptAddHeaders = True Then
                    S(0, I) = "Moment (" & GeneralInfo.UnitM & ")"
                    S(1, I) = "Axial (" & GeneralInfo.UnitF & ")"
                    S(2, I) = "RAT M"
                    S(3, I) = "RAT"
                    S(4, I) = "McapL (" & GeneralInfo.UnitM & ")"
                    S(5, I) = "McapR (" & GeneralInfo.UnitM & ")"
                End If
                For I = 0 To Mut
                    c = I + dH
                    S(0, c) = Math.Round(Me.Mload(I), 2)
                    S(1, c) = Math.Round(Me.Nload(I), 2)
                    S(2, c) = Math.Round(Me.MyChecks(I).StressCheckM, 3)
                    S(3, c) = Math.Round(Me.MyChecks(I).StressCheck, 3)
                    ' McapL is the negated McapXtop, while McapR is McapXbot as stored.
                    S(4, c) = Math.Round(-Me.MyChecks(I).McapXtop, 3)
                    S(5, c) = Math.Round(Me.MyChecks(I).McapXbot, 3)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Fills a six-column table of bar number, name, diameter, area and coordinates. The array
        ''' is redimensioned here, so no earlier contents of s remain.
        ''' </summary>
        Public Sub GenerateReinforcementPositionTable(ByRef s(,) As String, ByRef OptIncludeHeaders As Boolean)
            Dim I As Integer, c As Integer
            Dim dH As Integer
            If OptIncludeHeaders = True Then
                dH = 1
            End If
            ' MUT is the last row index: the last bar index plus the header row if one is
            ' included.
            Dim MUT As Integer = Me.MyRB.GetUpperBound(0) + dH
            ReDim s(5, MUT)
            If OptIncludeHeaders = True Then
                s(0, 0) = "No."
                s(1, 0) = "Bar"
                s(2, 0) = "Diam. (" & GeneralInfo.UnitD & ")"
                s(3, 0) = "Area (" & GeneralInfo.UnitA & ")"
                s(4, 0) = "x (" & GeneralInfo.UnitD & ")"
                s(5, 0) = "y (" & GeneralInfo.UnitD & ")"
            End If
            For I = 0 To Me.MyRB.GetUpperBound(0)
                c = I + dH
                s(0, c) = CStr(I + 1)
                s(1, c) = MyRB(I).RB.Name
                s(2, c) = Math.Round(Me.MyRB(I).RB.D, Project3D.GeneralInfo.RoundDX)
                ' Area is shown with one more decimal than the project's RoundA setting; the other
                ' numeric columns use RoundDX.
                s(3, c) = Math.Round(Me.MyRB(I).RB.Ast, Project3D.GeneralInfo.RoundA + 1)
                s(4, c) = Math.Round(Me.MyRB(I).X, Project3D.GeneralInfo.RoundDX)
                s(5, c) = Math.Round(Me.MyRB(I).Y, Project3D.GeneralInfo.RoundDX)
            Next
        End Sub
        ''' <summary>
        ''' Replaces Mload, Nload and MyChecks with the element's load cases for POS and
        ''' MyGeneralMode, then runs the combined checks whose ratios the load tables display.
        ''' </summary>
        Public Sub GenerateLoadsAndEnvelopeRatiosFromElement(ByRef CE As ConcreteElement, ByRef POS As Integer, ByRef MyGeneralMode As Integer)
            Dim SF() As Integer
            Dim TT() As String

            ' Clearing these first means that if CE fills nothing, Mload stays Nothing, MyChecks
            ' is left Nothing, and the load tables come out empty.
            Me.Mload = Nothing
            Me.Nload = Nothing

            ' CE fills Mload and Nload, along with TT and SF, through ByRef arguments; TT and SF
            ' are not used further here.
            CE.GenerateLoadMomentAxialArrays(Mload, Nload, TT, SF, POS, MyGeneralMode)
            Me.MyChecks = Nothing
            If Not Mload Is Nothing Then
                Dim MUT As Integer = Mload.GetUpperBound(0)
                ReDim MyChecks(MUT)
                ' Each load case becomes a BeamLoad carrying the moment as Mx and the axial force
                ' as P, at the same index as in Mload. Nload must be at least as long as Mload.
                Dim LI(MUT) As BeamLoad
                For I As Integer = 0 To LI.GetUpperBound(0)
                    LI(I).Mx = Me.Mload(I)
                    LI(I).P = Nload(I)
                Next

                ' MyChecks was sized to match LI above, so each check result lines up with its
                ' load case by index.
                Calculate_CombinedSTRChecks(LI, MyChecks, 1, True)

            End If
        End Sub
    End Class


End Module
