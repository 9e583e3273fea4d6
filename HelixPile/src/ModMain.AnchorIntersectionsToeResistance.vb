' Checks whether the installation-tolerance cones of pairs of 3D anchors overlap, records each
' anchor's overlaps as tag lists, and turns those lists into a two-row name table.
' SetInterectionLists must run first, because it creates and fills the IntersectedAnchorTAGS lists
' that the counting and report functions read. Separately, a toe calculator samples the soil just
' below the wall's active bottom and takes the axial load at that elevation. It combines adhesion
' with friction into a tip resistance, divides it by the load combination's resisting-earth factor
' and can store it on the stage.
Imports System.Windows.Forms
Imports DeepExLinkCsharp
Imports DeepCIbIosInput4NET
Imports HelixPile.MOD_UtilityFunctions

Public Module MOD_Anchor3Dintersectors
    Public Class Anchor3Dintesector

        Friend Shared Function AnchorsInteresect(ByRef a1 As MOD_Anchors3D.Anchor3D, ByRef a2 As MOD_Anchors3D.Anchor3D, ByRef P3 As Project3D_Deep) As Boolean

            Dim n1 As List(Of NODE)
            n1 = a1.GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)
            Dim n2 As List(Of NODE)
            n2 = a2.GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)

            ' Only the first and last nodes are used, so intermediate nodes do not change the
            ' axis; a one-node list gives a zero-length axis.
            Dim n1_start As New MitaRen.Vertex(n1(0).X, n1(0).Y, n1(0).Z)
            Dim n1_last As Integer = n1.Count - 1
            Dim n1_end As New MitaRen.Vertex(n1(n1_last).X, n1(n1_last).Y, n1(n1_last).Z)
            Dim r1_Top As Double
            r1_Top = Mod_Math.Node_Distance(n1_start, n1_end) * a1.InstallTolerance / 100 + 0.5 * P3.Tiebacks(a1.TB_Index).Dfix * P3.GeneralInfo.ConvDX

            Dim n2_start As New MitaRen.Vertex(n2(0).X, n2(0).Y, n2(0).Z)
            Dim n2_last As Integer = n2.Count - 1
            Dim n2_end As New MitaRen.Vertex(n2(n2_last).X, n2(n2_last).Y, n2(n2_last).Z)
            Dim r2_Top As Double
            r2_Top = Mod_Math.Node_Distance(n2_start, n2_end) * a2.InstallTolerance / 100 + 0.5 * P3.Tiebacks(a2.TB_Index).Dfix * P3.GeneralInfo.ConvDX

            ' Any exception in the cone test is reported as no intersection, so one bad geometry
            ' does not stop the whole scan.
            Try
                Return DeepEx2.TiebackIntersectionTest.ConesIntersect(n1_start, n1_end, r1_Top, n2_start, n2_end, r2_Top)
            Catch ex As Exception
                Return False
            End Try


        End Function

        ''' <summary>
        ''' Interesect all anchors
        ''' </summary>
        ''' <param name="P3"></param>
        ''' <returns>Number of interesecting anchors</returns>
        ''' <remarks></remarks>
        Friend Shared Function SetInterectionLists(ByRef P3 As Project3D_Deep) As Integer
            ' An empty project returns before any lists are created, so later readers must not
            ' assume IntersectedAnchorTAGS exists in that case.
            If P3.Anchors3D.Count = 0 Then
                Return 0
            End If

            ' Every list is reset before testing, so results from an earlier scan never
            ' accumulate.
            For Each anc In P3.Anchors3D
                anc.IntersectedAnchorTAGS = New List(Of String)
            Next


            ' Ordered pairs are tested, so A against B and B against A are separate calls. Each
            ' result is recorded only on the i1 anchor's own list.
            For i1 As Integer = 0 To P3.Anchors3D.Count - 1
                For i2 As Integer = 0 To P3.Anchors3D.Count - 1
                    If i1 = i2 Then Continue For
                    ' If the other anchor's tag is already in this anchor's list, the test is
                    ' skipped. This means two anchors sharing a tag are tested only once per i1.
                    If P3.Anchors3D(i1).IntersectedAnchorTAGS.Contains(P3.Anchors3D(i2).Tag) Then Continue For
                    Dim bIsectecd As Boolean
                    bIsectecd = AnchorsInteresect(P3.Anchors3D(i1), P3.Anchors3D(i2), P3)
                    If bIsectecd = True Then
                        P3.Anchors3D(i1).IntersectedAnchorTAGS.Add(P3.Anchors3D(i2).Tag)
                    End If
                Next i2
            Next i1

            ' The return value counts anchors with at least one overlap, not overlapping pairs.
            ' Example: A touching B and C gives lists A:{B,C}, B:{A}, C:{A} when the test is
            ' symmetric, so the result is 3.
            Dim NoOfIntersecting As Integer
            NoOfIntersecting = 0
            For Each anc In P3.Anchors3D
                If anc.IntersectedAnchorTAGS.Count > 0 Then
                    NoOfIntersecting = NoOfIntersecting + 1
                End If
            Next

            Return NoOfIntersecting
        End Function


        ''' <summary>
        ''' Reads the lists left by SetInterectionLists without re-running any geometry, so it
        ''' reflects the last scan only.
        ''' </summary>
        Friend Shared Function NumberOfIntersectingAnchors(ByRef P3 As Project3D_Deep) As Integer

            ' Count the number of intersectedAnchors
            Dim NoOfIntersectedAnchors As Integer = 0
            For Each anc In P3.Anchors3D
                If anc.IntersectedAnchorTAGS.Count > 0 Then
                    NoOfIntersectedAnchors = NoOfIntersectedAnchors + 1
                End If
            Next
            Return NoOfIntersectedAnchors
        End Function


        Friend Shared Function GeneratenTableReport(ByRef P3 As Project3D_Deep) As String(,)
            Dim tTb(,) As String


            Dim NoOfIntersectedAnchors As Integer
            NoOfIntersectedAnchors = 0
            For Each anc In P3.Anchors3D
                If anc.IntersectedAnchorTAGS.Count > 0 Then
                    NoOfIntersectedAnchors = NoOfIntersectedAnchors + 1
                End If
            Next

            ' The table has two rows and one column per intersecting anchor, plus column 0 for the
            ' headers. So with 3 anchors its bounds are (1, 3).
            ReDim tTb(1, NoOfIntersectedAnchors)
            tTb(0, 0) = "Anchor Name"
            tTb(1, 0) = "Intersected anchors"
            Dim it As Integer = 0
            For Each anc In P3.Anchors3D
                If anc.IntersectedAnchorTAGS.Count > 0 Then
                    ' it is advanced before writing, so data starts at column 1 and column 0 keeps
                    ' the headers.
                    it = it + 1
                    tTb(0, it) = anc.Name
                    Dim INamesList As String = ""
                    For Each tg As String In anc.IntersectedAnchorTAGS
                        ' Tags that no longer resolve to an anchor (negative index) are silently
                        ' left out of the name list.
                        Dim index As Integer = Anchor3D.ReturnIndexFromTag(P3.Anchors3D, tg)
                        If index >= 0 Then INamesList = INamesList & P3.Anchors3D(index).Name & ", "
                    Next
                    ' The trailing separator is trimmed, so tags for A1 and A3 give "A1, A3".
                    If INamesList.EndsWith(", ") Then INamesList = INamesList.Substring(0, INamesList.Length - 2)
                    ' If no tag resolved, a single space is stored instead of an empty cell.
                    If INamesList = "" Then INamesList = " "
                    tTb(1, it) = INamesList
                End If
            Next
            Return tTb

        End Function

    End Class


End Module

Friend Module MOD_ToeBaseResistance
    Public Class ToeBaseResistanceCalculator
        Public Function BaseResistance(ByRef MyN As Integer,
                                       ByRef ST As Stage,
                                       ByRef MyW As WallResults,
                                       ByRef DS As DesignSection,
                                       ByRef MyB As Boring,
                                       ByRef Windex As Integer,
                                       ByRef MySoils As List(Of Soil),
                                       tempUserCode As General_SoilCode,
                                       ByRef MyXML As MyXML_Result,
                                       OptPasValtoStage As Boolean,
                                       ByRef MyWi As WallInstance,
                                       ByRef P3 As Project3D_Deep) As Double


            Dim MyMaxBottomActive As Double
            MyMaxBottomActive = ST.WallBottomActive

            'Here pass the XML .. very IMPOPRTANT considering includes ...
            Dim tvXML As MyXML_Result
            tvXML = MyXML

            tvXML.Add_SimpleText("Get soil at wall center at El. " & Math.Round(MyMaxBottomActive, 3) & " " & DS.ProjectInfo.UnitL)
            'find soil for custom line

            Dim TipSoil As Soil
            Dim tmp_RESmultiplier() As Double = Nothing

            ' Soil is sampled at the wall's mid-width and 0.001 below the active bottom, so it is
            ' the layer under the tip rather than the one ending at that elevation.
            TipSoil = ModMain.SoilAt_XYZ_DS(MyN, MyWi.X + MyWi.W() / 2,
                                            MyMaxBottomActive - 0.001, DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)


            ' Wall axial loads are computed only when the stage requests them; the multiplier
            ' array is passed in as Nothing.
            If ST.UseWallAxial Then Calc_AxialWallLoadBase(MyN, DS, Windex,
                                                           tmp_RESmultiplier, ST.UseWallAxial,
                                                           P3.WallSections, P3.Steel, P3.Concrete, P3.RebarSteel, P3)

            Dim AX As New PileSetting(DS.ProjectInfo.UnitSystem)
            Dim MyWall As Wall
            MyWall = CType(DS.GetWallSection(Windex, P3), Wall)
            Dim Area1, F1 As Double

            Area1 = AX.WallEffective_BearingArea(MyWall, DS.ProjectInfo, False, False, F1)

            MyXML.Add_SimpleEqual("Base wall area = A", "tip", Math.Round(Area1, DS.ProjectInfo.RoundA), DS.ProjectInfo.UnitL & "^2")
            Dim BaseIndex As Integer
            ' The axial load used for the tip is the result row whose elevation matches the active
            ' bottom, taken for condition MyN.
            BaseIndex = Find_iAtEL(MyW.RES.EL, MyMaxBottomActive)


            Dim F_AvailableBase As Double
            ' True tells AvailableBaseRes that the soil friction angle is already in radians.
            F_AvailableBase = AvailableBaseRes(MyW.RES.P(BaseIndex, MyN), Area1, TipSoil.FR, True, MyWi, TipSoil.c, MyXML, DS.ProjectInfo)
            MyXML.Add_SimpleEqual("Tip resistance F", "tip", Math.Round(F_AvailableBase, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " per " & Math.Round(MyW.S, 3) & DS.ProjectInfo.UnitL & " of wall")

            ' A factor of 1 skips the division and its extra report lines. Example: F = 100 with
            ' FS = 1.5 gives 66.67.
            If tempUserCode.S(0).F_RES <> 1 Then
                F_AvailableBase = F_AvailableBase * (1 / tempUserCode.S(0).F_RES)
                MyXML.Add_SimpleEqual("Divide with safety factor on resisting earth loads FS", "RES.EARTH", Math.Round((tempUserCode.S(0).F_RES), 3), " due to specified load combination.")
                MyXML.Add_TwoParameterFraction("Tip resistance F",
                                               "tip", "F",
                                               "tip", "FS", "RES.EARTH",
                                               Math.Round(F_AvailableBase, DS.ProjectInfo.RoundF),
                                               DS.ProjectInfo.UnitF & " per " & Math.Round(MyW.S, 3) & DS.ProjectInfo.UnitL & " of wall")
            End If

            ' The stage is updated only when asked, so the same routine can be used for a check
            ' without side effects.
            If OptPasValtoStage = True Then ST.Toe_TipResist = F_AvailableBase


            Return F_AvailableBase
        End Function

        ''' <summary>
        ''' Returns c·A·adhesion% + N·tan(δ), where δ is BaseDeltaPercent of φ. Example: c=10,
        ''' A=0.5, adhesion 50% gives 2.5. N=100 with φ=30° at 67% gives δ≈20.1° and tan≈0.366,
        ''' about 36.6. The total is about 39.1.
        ''' </summary>
        Public Function AvailableBaseRes(ByRef N As Double, ByRef Area1 As Double, ByRef FR As Double, ByRef IsRAD As Boolean, ByRef MyW As WallInstance, ByRef c As Double,
                                         ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' Zero or tensile axial load gives no tip resistance at all; the cohesion term is
            ' dropped too.
            If N <= 0 Then
                MyXML.Add_SimpleText("Wall is in tension, tip resistance ignored.")
                Return 0
            End If
            Dim GR_tan = "tan"
            Dim tx As Double
            ' FR is converted from degrees only when the caller says it is not already in radians.
            If IsRAD = False Then
                tx = FR * (Math.PI / 180)
            Else
                tx = FR
            End If
            Dim tan1 As Double
            tan1 = Math.Tan(MyW.BaseDeltaPercent / 100 * tx)
            MyXML.Add_TwoParameterMultiply("tan(" & Mod_Math.GREEK_DELTA & ")", "",
                                           GR_tan & "(" & Math.Round(MyW.BaseDeltaPercent / 100, 3), "", Mod_Math.GREEK_PHI & ")", "", Math.Round(tan1, 3), " ")


            MyXML.Add_SimpleEqual("Axial load N", "ax", Math.Round(N, MyI.RoundF), " per spacing of " & Math.Round(MyW.S(), 3))

            Dim ToeR As Double
            ToeR = c * Area1 * MyW.adhesionPer / 100 + N * tan1
            MyXML.Add_TwoParameterAdd("Available Tip R", "x",
                                      Math.Round(MyW.adhesionPer / 100, 3) & " c A", "tip", GR_tan & "(" & Mod_Math.GREEK_DELTA & ") N", "ax", Math.Round(ToeR, MyI.RoundF), " per spacing of " & Math.Round(MyW.S(), 3))

            Return ToeR

        End Function

    End Class

End Module
