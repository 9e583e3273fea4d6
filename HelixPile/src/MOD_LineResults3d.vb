' Stores displacement, strain and damage-score results at nodes along a line, for each calculation
' stage, and reduces them to maxima. NodeResult3d holds one node's values. NodeResult3DSET keeps
' one stage's nodes in order and folds them into its MaxResults. LineResults3d groups stages,
' folds the stage maxima into its own MaxResults and tracks the largest damage-length product.
' Maxima must be rebuilt from the bottom up: SetMaxResults on each changed set, then SetMax on the
' line, because SetMax reads the stage maxima as they stand. Each class writes itself to XML as an
' element with an ID attribute and reads back by matching child local names, so the names written
' and read must stay in step.
Imports System.Collections.Generic
Imports System.Xml
Imports HelixPile.MODprojectInfo

Module MOD_LineResults3d

    ''' <summary>
    ''' this class will be used to output results on the surface, every node will be assigned maximum displacement ad stresses
    ''' </summary>
    ''' <remarks></remarks>
    Public Class LineResults3d
        ''' <summary>
        ''' Shared across all instances, so setting it affects every line result at once.
        ''' </summary>
        Public Shared ShowDXY As Boolean
        ''' <summary>
        ''' Shared across all instances, like ShowDXY.
        ''' </summary>
        Public Shared ShowContour As Integer

        ''' <summary>
        ''' Result codes that GenerateResultArray and GetResultYaxis switch on. Go by what those
        ''' methods plot, not by the names: code 2 plots Dxy, 3 and 4 plot the X and Y displacement,
        ''' 5 plots axial strain in percent and 6 plots AxialDX. Codes 7 to 12 have no constant of
        ''' their own and are written as Contour_DamageScore plus an offset.
        ''' </summary>
        Public Const Contour_None = 0
        Public Const Contour_Settlement = 1
        Public Const Contour_AxialStrain = 2
        Public Const Contour_ShearStrainVertical = 3
        Public Const Contour_ShearStrainHorizontal = 4
        Public Const Contour_ShearStrainCombined = 5
        Public Const Contour_DamageScore = 6
        ''' <summary>
        ''' collection, at least 1, of node result datasets, every dataset will be converted to a plane
        ''' </summary>
        ''' <remarks></remarks>
        Public RES As New List(Of NodeResult3DSET)
        ''' <summary>
        ''' -1 for none; 0 for quick utility; 1 for full utility
        ''' </summary>
        ''' <remarks></remarks>
        Public OWNER_TYPE As Integer = -1
        ''' <summary>
        ''' Values for OWNER_TYPE. The field starts at -1, which matches none of them. ReturnMatch
        ''' compares against it together with TAG_OWNER.
        ''' </summary>
        Public Const OWNER_TYPE_UTILITY_QUICK = 0
        Public Const OWNER_TYPE_UTILITY_FULL = 1
        Public Const OWNER_TYPE_TUNNEL3D = 2

        ''' <summary>
        ''' Shown as the row name in the list tables built by the shared table methods.
        ''' </summary>
        Public OwnerNameRef As String
        ''' <summary>
        ''' Key that ReturnFromTagOwner and ReturnMatch use to find a line's results in a list.
        ''' </summary>
        Public TAG_OWNER As String
        Public TAG_OWNER2 As String
        ''' <summary>
        ''' reference to NetworkBuilder/Corridor item
        ''' </summary>
        ''' <remarks></remarks>
        Public MyRef As New PairItemSelection
        ''' <summary>
        ''' just to store the maximum of all planes
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxResults As New NodeResult3d
        ''' <summary>
        ''' MAT_TYPE and DiamDX are only stored and persisted in this file; no method here reads
        ''' them otherwise.
        ''' </summary>
        Public MAT_TYPE As Integer
        Public DiamDX As Double
        ''' <summary>
        ''' Largest DamageLengthProduct over all stages, set by SetMax or SetMaxDamageLength and
        ''' never below 0 after either. ReturnListIndexMostCritical skips lines where it is 0.
        ''' </summary>
        Public MaxDamageLengthProduct As Double

        ' FOR DAMAGE COST
        ''' <summary>
        ''' total damage cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxDamageCost As Double
        ''' <summary>
        ''' total reaplcement cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxReplacementCost As Double
        ''' <summary>
        ''' total disruption cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxDisruptionCost As Double
        ''' <summary>
        ''' Returns the first stage set whose StageIndex equals iST. It returns Nothing when RES is
        ''' Nothing, empty or has no such stage. StageIndex is matched, not the position in RES.
        ''' </summary>
        Public Function ReturnSetOnStage(ByRef iST As Integer) As NodeResult3DSET
            If RES Is Nothing Then Return Nothing
            If RES.Count = 0 Then Return Nothing
            For Each r As NodeResult3DSET In RES
                If r.StageIndex = iST Then Return r
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same lookup as ReturnSetOnStage, using an indexed loop. Both return the first match, so
        ''' duplicate stage indices hide later sets.
        ''' </summary>
        Public Function ReturnStageResults(ByRef MyN As Integer) As MOD_LineResults3d.NodeResult3DSET
            If RES Is Nothing Then Return Nothing
            If RES.Count = 0 Then Return Nothing
            For i = 0 To RES.Count - 1
                If RES(i).StageIndex = MyN Then Return RES(i)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first line in L whose TAG_OWNER equals the tag, ignoring OWNER_TYPE. Use
        ''' ReturnMatch when lines of different owner types can share a tag.
        ''' </summary>
        Public Shared Function ReturnFromTagOwner(ByRef MyTagToMatch As String, ByRef L As List(Of LineResults3d)) As LineResults3d
            If L Is Nothing Then Return Nothing
            For Each lr As LineResults3d In L
                If lr.TAG_OWNER = MyTagToMatch Then Return lr
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes a wrapper element named GENNAME with the given ID and one LineResults3D child per
        ''' line, whose ID is its 0-based position in L. A Nothing list still yields an empty
        ''' wrapper, which ReadXMLlist turns into an empty list.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of LineResults3d), ByRef ID As String, Optional ByRef GENNAME As String = "LineResults3DLIST")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If L Is Nothing = False Then
                Dim K As Integer = -1
                For Each ML As LineResults3d In L
                    K = K + 1
                    ML.WriteToXML(w, K, "LineResults3D")
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of the wrapper written by WriteXMLlist. L is always replaced by
        ''' a new list and items are appended in document order. Nodes with any other local name are
        ''' skipped, and the ID attributes are not read back.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of LineResults3d))
            L = New List(Of LineResults3d)
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "LineResults3D"
                        Dim nr As New LineResults3d
                        nr.ReadXML(xNode.ChildNodes)
                        L.Add(nr)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The element names written here are the ones ReadXML matches on. Numbers go out through
        ''' implicit string conversion and come back through CInt and CDbl, both of which follow the
        ''' current culture, so a file reads back under the same number format. Stages are written
        ''' as RES elements with their 0-based index as ID, and the line maximum as a MaxResults
        ''' element.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "LineResults3D")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("OWNER_TYPE", OWNER_TYPE)
            w.WriteElementString("TAG_OWNER", TAG_OWNER)
            w.WriteElementString("TAG_OWNER2", TAG_OWNER2)
            ' Both arguments are "MyRef", the local name ReadXML looks for.
            MyRef.WriteToXML(w, "MyRef", "MyRef")
            w.WriteElementString("OwnerNameRef", OwnerNameRef)
            w.WriteElementString("DiamDX", DiamDX)
            w.WriteElementString("MAT_TYPE", MAT_TYPE)
            w.WriteElementString("MaxDamageLengthProduct", MaxDamageLengthProduct)
            If RES Is Nothing = False Then
                Dim K As Integer = -1
                For Each ML As NodeResult3DSET In RES
                    K = K + 1
                    ML.WriteToXML(w, K, "RES")
                Next
            End If
            If MaxResults Is Nothing = False Then
                MaxResults.WriteToXML(w, "MaxResultsAll", "MaxResults")
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' RES is rebuilt from the RES children in document order. MyRef is read into the existing
        ''' object, and MaxResults is replaced only when a MaxResults element is present; any field
        ''' with no element keeps its current value. A non-numeric value in a numeric element makes
        ''' CInt or CDbl throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wx As XmlNodeList)
            RES = New List(Of NodeResult3DSET)
            For Each xNode As XmlNode In wx
                Select Case xNode.LocalName
                    Case "OWNER_TYPE"
                        OWNER_TYPE = CInt(xNode.InnerText)
                    Case "TAG_OWNER"
                        TAG_OWNER = xNode.InnerText
                    Case "TAG_OWNER2"
                        TAG_OWNER2 = xNode.InnerText
                    Case "MyRef"
                        MyRef.ReadXML(xNode.ChildNodes)
                    Case "RES"
                        Dim n As New NodeResult3DSET
                        n.ReadXML(xNode.ChildNodes)
                        RES.Add(n)
                    Case "OwnerNameRef"
                        OwnerNameRef = xNode.InnerText
                    Case "DiamDX"
                        DiamDX = CDbl(xNode.InnerText)
                    Case "MAT_TYPE"
                        MAT_TYPE = CInt(xNode.InnerText)
                    Case "MaxDamageLengthProduct"
                        MaxDamageLengthProduct = CDbl(xNode.InnerText)
                    Case "MaxResults"
                        ' A fresh object here stops values from before the read from surviving in
                        ' fields the element omits.
                        MaxResults = New NodeResult3d
                        MaxResults.ReadXML(xNode.ChildNodes)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Both TAG_OWNER and OWNER_TYPE must match, and the first such line wins. Nothing comes
        ''' back for a Nothing or empty list, or when there is no match.
        ''' </summary>
        Public Shared Function ReturnMatch(ByRef L As List(Of LineResults3d), ByRef TagToMatch As String, ByRef OwnerTypeToMatch As Integer) As LineResults3d
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each nr As LineResults3d In L
                If nr.TAG_OWNER = TagToMatch And nr.OWNER_TYPE = OwnerTypeToMatch Then Return nr
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Rebuilds the line maximum from scratch by folding each stage's MaxResults, in RES order,
        ''' through PassToMaxFromOtherNode. It reads the stage maxima as they are, so call
        ''' SetMaxResults on every changed stage first. With no stages, the result is an all-default
        ''' NodeResult3d and a product of 0; if every stage product is negative, the product also
        ''' stays 0.
        ''' </summary>
        Public Sub SetMax()
            MaxResults = New NodeResult3d
            MaxDamageLengthProduct = 0
            For Each nr As NodeResult3DSET In RES
                NodeResult3DSET.PassToMaxFromOtherNode(MaxResults, nr.MaxResults)
                MaxDamageLengthProduct = Math.Max(MaxDamageLengthProduct, nr.DamageLengthProduct)
            Next
        End Sub
        ''' <summary>
        ''' Builds an 11-column table indexed (column, row). It has a title row, a units row, one
        ''' row per stage in RES order and a final Max. row, so RES.Count + 3 rows fit the upper
        ''' bound RES.Count + 2. The stage number shown is the position in RES, not StageIndex.
        ''' Column 10 is filled only on the Max. row.
        ''' </summary>
        Public Function GenerateTableWithMaxResultsAllStages(ByRef MyI As ProjectInformation) As String(,)
            Dim nR As Integer = Me.RES.Count + 2
            Dim nC As Integer = 10
            Dim S(nC, nR) As String
            Dim I As Integer = 0
            S(0, I) = "Stage"
            S(1, I) = GREEK_DELTA & ".max"
            S(2, I) = GREEK_DELTA & ".max.xy"
            S(3, I) = "Settl."
            S(4, I) = GREEK_DELTA & ".axial"
            S(5, I) = GREEK_Epsilon & ".axial"
            S(6, I) = GREEK_GAMMA & ".|strain|"
            S(7, I) = GREEK_GAMMA & ".strain.V"
            S(8, I) = GREEK_GAMMA & ".strain.H"
            S(9, I) = "Category"
            S(10, I) = "Damage x"
            I = I + 1
            S(0, I) = "Number"
            S(1, I) = MyI.UnitD
            S(2, I) = MyI.UnitD
            S(3, I) = MyI.UnitD
            S(4, I) = MyI.UnitD
            S(5, I) = GREEK_M & "." & GREEK_Epsilon
            S(6, I) = "%"
            S(7, I) = "%"
            S(8, I) = "%"
            S(9, I) = "Score"
            S(10, I) = "Length"
            Dim K As Integer = -1
            For Each mR As NodeResult3DSET In RES
                I = I + 1
                K = K + 1
                S(0, I) = K
                ' Displacements are rounded to one more decimal than MyI.RoundDX. Axial strain is
                ' multiplied by 1,000,000 for micro-strain, so 0.0001234 shows as 123.4. Shear
                ' strains are multiplied by 100 for percent, so 0.001234 shows as 0.123.
                S(1, I) = Math.Round(mR.MaxResults.Dxyz, MyI.RoundDX + 1)
                S(2, I) = Math.Round(mR.MaxResults.Dxy, MyI.RoundDX + 1)
                S(3, I) = Math.Round(mR.MaxResults.Displacement.Z, MyI.RoundDX + 1)
                S(4, I) = Math.Round(mR.MaxResults.AxialDX, MyI.RoundDX + 1)
                S(5, I) = Math.Round(mR.MaxResults.StrainAxial * 1000000, 1)
                S(6, I) = Math.Round(mR.MaxResults.ShearStrainCOMB * 100, 3)
                S(7, I) = Math.Round(mR.MaxResults.ShearStrainZ * 100, 3)
                S(8, I) = Math.Round(mR.MaxResults.ShearStrainH * 100, 3)
                S(9, I) = Math.Round(mR.MaxResults.CategoryScore, 3)
            Next

            I = I + 1
            S(0, I) = "Max."
            ' The Max. row reads the line's own MaxResults, so it is current only after SetMax.
            S(1, I) = Math.Round(Me.MaxResults.Dxyz, MyI.RoundDX + 1)
            S(2, I) = Math.Round(Me.MaxResults.Dxy, MyI.RoundDX + 1)
            S(3, I) = Math.Round(Me.MaxResults.Displacement.Z, MyI.RoundDX + 1)
            S(4, I) = Math.Round(Me.MaxResults.AxialDX, MyI.RoundDX + 1)
            S(5, I) = Math.Round(Me.MaxResults.StrainAxial * 1000000, 1)
            S(6, I) = Math.Round(Me.MaxResults.ShearStrainCOMB * 100, 3)
            S(7, I) = Math.Round(Me.MaxResults.ShearStrainZ * 100, 3)
            S(8, I) = Math.Round(Me.MaxResults.ShearStrainH * 100, 3)
            S(9, I) = Math.Round(Me.MaxResults.CategoryScore, 3)
            S(10, I) = Math.Round(Me.MaxDamageLengthProduct, 2)
            Return S
        End Function
        ''' <summary>
        ''' Overwrites CategoryScore on every node of every stage but leaves every MaxResults
        ''' untouched. Because maxima are folded with Math.Max, a lower score reaches them only
        ''' after SetMaxResults on each stage and then SetMax here.
        ''' </summary>
        Public Sub ResetCategorieScoreToVal(ByRef val As Double)
            For Each n As NodeResult3DSET In Me.RES
                n.ResetCategorieScoreToVal(val)
            Next
        End Sub
        ''' <summary>
        ''' Refreshes only MaxDamageLengthProduct, for when stage products change but the other
        ''' maxima are still current.
        ''' </summary>
        Public Sub SetMaxDamageLength()
            MaxDamageLengthProduct = 0
            For Each nr As NodeResult3DSET In RES
                MaxDamageLengthProduct = Math.Max(MaxDamageLengthProduct, nr.DamageLengthProduct)
            Next
        End Sub

        ''' <summary>
        ''' Returns the positions in L of lines with a positive MaxDamageLengthProduct, ordered from
        ''' largest product to smallest. It returns Nothing for a Nothing or empty list, and an
        ''' empty list when no product is positive. A MaxLim above 0 keeps only the first MaxLim
        ''' positions; 0 or below keeps them all.
        ''' </summary>
        Public Shared Function ReturnListIndexMostCritical(ByRef L As List(Of LineResults3d), Optional MaxLim As Integer = -1) As List(Of Integer)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            Dim Lout As New List(Of Integer)
            Dim LD As New List(Of MODgraphs.Dpoint)
            For i = 0 To L.Count - 1
                ' Lines with a product of 0 or below are left out altogether, so the result can be
                ' shorter than L.
                If L(i).MaxDamageLengthProduct > 0 Then
                    Dim d As New MODgraphs.Dpoint
                    d.X = i
                    d.Y = L(i).MaxDamageLengthProduct
                    LD.Add(d)
                End If
            Next
            ' For each slot i, every later entry with a strictly larger product is exchanged into
            ' slot i through SwapDpoints. This leaves the largest remaining product at i and gives
            ' a descending order overall.
            If LD.Count > 1 Then
                For i = 0 To LD.Count - 2
                    For j = i + 1 To LD.Count - 1
                        If LD(j).Y > LD(i).Y Then SwapDpoints(LD(j), LD(i))
                    Next
                Next
                ' Removes entries from the end down to index MaxLim. For example, 5 entries with
                ' MaxLim 3 drop indices 4 and 3 and keep 3. When MaxLim is at least the count, the
                ' loop does not run.
                If MaxLim > 0 Then
                    For i = LD.Count - 1 To MaxLim Step -1
                        LD.RemoveAt(i)
                    Next
                End If
                For i = 0 To LD.Count - 1
                    Lout.Add(LD(i).X)
                Next
            ElseIf LD.Count = 1 Then
                Lout.Add(LD(0).X)
            End If
            Return Lout
        End Function
        ''' <summary>
        ''' One row per line follows the title and units rows, so L.Count + 2 rows fit the upper
        ''' bound L.Count + 1, and L must not be Nothing. Values come from each line's MaxResults
        ''' and MaxDamageLengthProduct, so SetMax should have run on every line. Here the
        ''' damage-length column is rounded to 3 decimals, against 2 in the per-stage table.
        ''' </summary>
        Public Shared Function GenerateTableWithMaxResultsList(ByRef L As List(Of LineResults3d), ByRef MyI As ProjectInformation) As String(,)
            Dim nR As Integer = L.Count + 1
            Dim nC As Integer = 10
            Dim S(nC, nR) As String
            Dim I As Integer = 0
            S(0, I) = "Utility"
            S(1, I) = GREEK_DELTA & ".max"
            S(2, I) = GREEK_DELTA & ".max.xy"
            S(3, I) = "Settl."
            S(4, I) = GREEK_DELTA & ".axial"
            S(5, I) = GREEK_Epsilon & ".axial"
            S(6, I) = GREEK_GAMMA & ".|strain|"
            S(7, I) = GREEK_GAMMA & ".strain.V"
            S(8, I) = GREEK_GAMMA & ".strain.H"
            S(9, I) = "Category"
            S(10, I) = "Damage x"
            I = I + 1
            S(0, I) = "Name"
            S(1, I) = MyI.UnitD
            S(2, I) = MyI.UnitD
            S(3, I) = MyI.UnitD
            S(4, I) = MyI.UnitD
            S(5, I) = GREEK_M & "." & GREEK_Epsilon
            S(6, I) = "%"
            S(7, I) = "%"
            S(8, I) = "%"
            S(9, I) = "Score"
            S(10, I) = "Length"
            Dim K As Integer = -1
            For Each ll As LineResults3d In L
                I = I + 1
                K = K + 1
                S(0, I) = ll.OwnerNameRef
                S(1, I) = Math.Round(ll.MaxResults.Dxyz, MyI.RoundDX + 1)
                S(2, I) = Math.Round(ll.MaxResults.Dxy, MyI.RoundDX + 1)
                S(3, I) = Math.Round(ll.MaxResults.Displacement.Z, MyI.RoundDX + 1)
                S(4, I) = Math.Round(ll.MaxResults.AxialDX, MyI.RoundDX + 1)
                S(5, I) = Math.Round(ll.MaxResults.StrainAxial * 1000000, 1)
                S(6, I) = Math.Round(ll.MaxResults.ShearStrainCOMB * 100, 3)
                S(7, I) = Math.Round(ll.MaxResults.ShearStrainZ * 100, 3)
                S(8, I) = Math.Round(ll.MaxResults.ShearStrainH * 100, 3)
                S(9, I) = Math.Round(ll.MaxResults.CategoryScore, 3)
                S(10, I) = Math.Round(ll.MaxDamageLengthProduct, 3)

            Next
            Return S
        End Function
        ''' <summary>
        ''' Seven-column table (upper bound 6) with a title row, a units row and one row per line.
        ''' The currency label is taken from the first entry of Project3D.DEEP_COST, which must
        ''' exist. The total column sums the line's three cost fields and rounds to 3 decimals,
        ''' while each part is rounded to 2.
        ''' </summary>
        Public Shared Function GenerateTableWithMaxDamageCostsList(ByRef L As List(Of LineResults3d), ByRef MyI As ProjectInformation) As String(,)
            Dim nR As Integer = L.Count + 1
            Dim nC As Integer = 6
            Dim S(nC, nR) As String
            Dim I As Integer = 0
            S(0, I) = "Utility"
            S(1, I) = "Category"
            S(2, I) = "Damage x"
            S(3, I) = "Damage"
            S(4, I) = "Replacement"
            S(5, I) = "Disruption"
            S(6, I) = "Total"
            Dim UNI As String = Project3D.DEEP_COST(0).CUR.DES
            I = I + 1
            S(0, I) = "Name"
            S(1, I) = "Score"
            S(2, I) = "Length"
            S(3, I) = "Cost (" & UNI & ")"
            S(4, I) = "Cost (" & UNI & ")"
            S(5, I) = "Cost (" & UNI & ")"
            S(6, I) = "Cost (" & UNI & ")"
            Dim K As Integer = -1
            For Each ll As LineResults3d In L
                I = I + 1
                K = K + 1
                S(0, I) = ll.OwnerNameRef
                S(1, I) = Math.Round(ll.MaxResults.CategoryScore, 3)
                S(2, I) = Math.Round(ll.MaxDamageLengthProduct, 3)
                S(3, I) = Math.Round(ll.MaxDamageCost, 2)
                S(4, I) = Math.Round(ll.MaxReplacementCost, 2)
                S(5, I) = Math.Round(ll.MaxDisruptionCost, 2)
                S(6, I) = Math.Round(ll.MaxDamageCost + ll.MaxReplacementCost + ll.MaxDisruptionCost, 3)

            Next
            Return S
        End Function
    End Class

    ''' <summary>
    ''' Results of one stage. The nodes in RES are kept in order along the line, and
    ''' GenerateResultArray measures distance by walking them in that order.
    ''' </summary>
    Public Class NodeResult3DSET
        Public StageIndex As Integer
        ''' <summary>
        ''' collection, at least 1, of node result nodes, all will go into the same resultant
        ''' </summary>
        ''' <remarks></remarks>
        Public RES As New List(Of NodeResult3d)
        ''' <summary>
        ''' the max value of all increments
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxResults As New NodeResult3d
        ''' <summary>
        ''' Persisted with the set and folded into LineResults3d.MaxDamageLengthProduct by SetMax.
        ''' Nothing in this class computes it.
        ''' </summary>
        Public DamageLengthProduct As Double

        ' FOR DAMAGE COST
        ''' <summary>
        ''' total damage cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public DamageCost As Double
        ''' <summary>
        ''' total reaplcement cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public DamageReplacementCost As Double
        ''' <summary>
        ''' total disruption cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public DisruptionCost As Double
        ''' <summary>
        ''' Rebuilds MaxResults from a fresh NodeResult3d by folding in every node. A Nothing or
        ''' empty RES leaves all-default maxima.
        ''' </summary>
        Public Sub SetMaxResults()
            MaxResults = New NodeResult3d
            If RES Is Nothing = False Then
                For Each nodeResult In RES
                    PassToMaxFromOtherNode(MaxResults, nodeResult)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Folds o into the running maximum MyMaxRes in place, so its fields can come from
        ''' different nodes. POS follows the node with the largest combined shear strain and DIR the
        ''' node with the largest Dxyz, both on strict greater-than, so ties keep the earlier node.
        ''' Displacement components, AxialDX and the axial, bending, vertical and horizontal strains
        ''' compare absolute values and keep the magnitude, so -12 then 8 gives 12. Dxy, Dxyz,
        ''' ShearStrainCOMB and CategoryScore compare signed values, so from a fresh zero start a
        ''' negative value never wins. The cost fields are not folded.
        ''' </summary>
        Public Shared Sub PassToMaxFromOtherNode(ByRef MyMaxRes As NodeResult3d, ByRef o As NodeResult3d)
            If o.ShearStrainCOMB > MyMaxRes.ShearStrainCOMB Then
                MyMaxRes.POS = o.POS.Clone
                MyMaxRes.ShearStrainCOMB = o.ShearStrainCOMB
            End If
            If o.Dxyz > MyMaxRes.Dxyz Then
                MyMaxRes.Dxyz = Math.Max(MyMaxRes.Dxyz, o.Dxyz)
                MyMaxRes.DIR = o.DIR
            End If
            MyMaxRes.Dxy = Math.Max(MyMaxRes.Dxy, o.Dxy)
            MyMaxRes.Displacement.X = Math.Max(Math.Abs(MyMaxRes.Displacement.X), Math.Abs(o.Displacement.X))
            MyMaxRes.Displacement.Y = Math.Max(Math.Abs(MyMaxRes.Displacement.Y), Math.Abs(o.Displacement.Y))
            MyMaxRes.Displacement.Z = Math.Max(Math.Abs(MyMaxRes.Displacement.Z), Math.Abs(o.Displacement.Z))
            MyMaxRes.AxialDX = Math.Max(Math.Abs(MyMaxRes.AxialDX), Math.Abs(o.AxialDX))
            MyMaxRes.StrainAxial = Math.Max(Math.Abs(MyMaxRes.StrainAxial), Math.Abs(o.StrainAxial))
            MyMaxRes.StrainBending = Math.Max(Math.Abs(MyMaxRes.StrainBending), Math.Abs(o.StrainBending))
            MyMaxRes.ShearStrainZ = Math.Max(Math.Abs(MyMaxRes.ShearStrainZ), Math.Abs(o.ShearStrainZ))
            MyMaxRes.ShearStrainH = Math.Max(Math.Abs(MyMaxRes.ShearStrainH), Math.Abs(o.ShearStrainH))
            MyMaxRes.CategoryScore = Math.Max(MyMaxRes.CategoryScore, o.CategoryScore)
        End Sub
        ''' <summary>
        ''' RES must not be Nothing here. Maxima are written as a MaxResults element with ID "Max",
        ''' and nodes as RES elements with their 0-based index as ID, matching the names ReadXML
        ''' looks for.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "NodeResult3DSET")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("StageIndex", StageIndex)
            w.WriteElementString("DamageLengthProduct", DamageLengthProduct)
            MaxResults.WriteToXML(w, "Max", "MaxResults")
            Dim K As Integer = -1
            For Each ML As NodeResult3d In RES
                K = K + 1
                ML.WriteToXML(w, K, "RES")
            Next
            w.WriteElementString("DamageCost", DamageCost)
            w.WriteElementString("DamageReplacementCost", DamageReplacementCost)
            w.WriteElementString("DisruptionCost", DisruptionCost)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' RES is rebuilt in document order. MaxResults is read into the existing object without a
        ''' reset, so fields missing from its element keep their earlier values.
        ''' </summary>
        Public Sub ReadXML(ByRef wx As XmlNodeList)
            RES = New List(Of NodeResult3d)
            For Each xNode As XmlNode In wx
                Select Case xNode.LocalName
                    Case "StageIndex"
                        StageIndex = CInt(xNode.InnerText)
                    Case "MaxResults"
                        MaxResults.ReadXML(xNode.ChildNodes)
                    Case "DamageLengthProduct"
                        DamageLengthProduct = CDbl(xNode.InnerText)
                    Case "RES"
                        Dim n As New NodeResult3d
                        n.ReadXML(xNode.ChildNodes)
                        RES.Add(n)
                    Case "DamageCost"
                        DamageCost = CDbl(xNode.InnerText)
                    Case "DamageReplacementCost"
                        DamageReplacementCost = CDbl(xNode.InnerText)
                    Case "DisruptionCost"
                        DisruptionCost = CDbl(xNode.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Builds a profile for plotting: X is the running distance along the nodes in RES order
        ''' and Y is the value picked by TYPE_RESULT. The first point measures node 0 against itself
        ''' through the Math.Max(i - 1, 0) clamp. With Node_Distance giving 0 for a node and itself,
        ''' nodes 3 and then 4 apart give X = 0, 3, 7. Codes outside 0 to 12 return an empty list.
        ''' The labels in GetResultYaxis must follow the same codes.
        ''' </summary>
        Public Function GenerateResultArray(ByRef TYPE_RESULT As Integer, ByRef MyI As ProjectInformation) As List(Of MODgraphs.Dpoint)
            Dim N As Integer = Me.RES.Count - 1
            Dim LD As New List(Of MODgraphs.Dpoint)
            Dim dX As Double
            Select Case TYPE_RESULT
                Case LineResults3d.Contour_None
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).Dxyz
                        LD.Add(D)
                    Next
                Case LineResults3d.Contour_Settlement
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).Displacement.Z
                        LD.Add(D)
                    Next
                ' Code 2 plots Dxy, which GetResultYaxis labels as horizontal displacement.
                Case LineResults3d.Contour_AxialStrain
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).Dxy
                        LD.Add(D)
                    Next
                Case LineResults3d.Contour_ShearStrainVertical
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).Displacement.X
                        LD.Add(D)
                    Next
                Case LineResults3d.Contour_ShearStrainHorizontal
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).Displacement.Y
                        LD.Add(D)
                    Next
                ' Code 5 plots axial strain as a percentage, while code 6 below plots AxialDX.
                Case LineResults3d.Contour_ShearStrainCombined
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).StrainAxial * 100
                        LD.Add(D)
                    Next
                Case LineResults3d.Contour_DamageScore
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).AxialDX
                        LD.Add(D)
                    Next
                ' Codes 7, 8 and 9 plot the combined, horizontal and vertical shear strains in
                ' percent, in that order.
                Case LineResults3d.Contour_DamageScore + 1
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).ShearStrainCOMB * 100
                        LD.Add(D)
                    Next
                Case LineResults3d.Contour_DamageScore + 2
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).ShearStrainH * 100
                        LD.Add(D)
                    Next
                Case LineResults3d.Contour_DamageScore + 3
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).ShearStrainZ * 100
                        LD.Add(D)
                    Next
                ' Code 10 plots the node's own elevation, POS.Z. Code 11 below plots the displaced
                ' elevation and also measures X along the displaced positions, so its distances
                ' can differ from those of the other codes.
                Case LineResults3d.Contour_DamageScore + 4
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).POS.Z
                        LD.Add(D)
                    Next
                Case LineResults3d.Contour_DamageScore + 5
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).ReturnDisplacedNode(MyI), RES(Math.Max(i - 1, 0)).ReturnDisplacedNode(MyI))
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).ReturnDisplacedNode(MyI).Z
                        LD.Add(D)
                    Next
                ' Code 12 plots CategoryScore unscaled.
                Case LineResults3d.Contour_DamageScore + 6
                    For i = 0 To RES.Count - 1
                        dX = dX + Node_Distance(RES(i).POS, RES(Math.Max(i - 1, 0)).POS)
                        Dim D As New MODgraphs.Dpoint
                        D.X = dX
                        D.Y = RES(i).CategoryScore
                        LD.Add(D)
                    Next
            End Select
            Return LD
        End Function
        ''' <summary>
        ''' Returns the axis label for the same codes as GenerateResultArray, so both Select blocks
        ''' must change together. An unknown code gives a single space. Elevation codes use
        ''' MyI.UnitL and displacement codes use MyI.UnitD.
        ''' </summary>
        Public Shared Function GetResultYaxis(ByRef TYPE_RESULT As Integer, ByRef MyI As ProjectInformation) As String
            Dim RET = " "
            Select Case TYPE_RESULT
                Case LineResults3d.Contour_None
                    RET = GREEK_DELTA & ".total" & " (" & MyI.UnitD & ")"
                Case LineResults3d.Contour_Settlement
                    RET = "Settlement (" & MyI.UnitD & ")"
                Case LineResults3d.Contour_AxialStrain
                    RET = GREEK_DELTA & ".horizontal (" & MyI.UnitD & ")"
                Case LineResults3d.Contour_ShearStrainVertical
                    RET = GREEK_DELTA & ".X (" & MyI.UnitD & ")"
                Case LineResults3d.Contour_ShearStrainHorizontal
                    RET = GREEK_DELTA & ".Y (" & MyI.UnitD & ")"
                Case LineResults3d.Contour_ShearStrainCombined
                    RET = GREEK_Epsilon & ".axial" & " (%)"
                Case LineResults3d.Contour_DamageScore
                    RET = GREEK_DELTA & ".axial (" & MyI.UnitD & ")"
                Case LineResults3d.Contour_DamageScore + 1
                    RET = GREEK_GAMMA & ".combined (%)"
                Case LineResults3d.Contour_DamageScore + 2
                    RET = GREEK_GAMMA & ".horizontal (%)"
                Case LineResults3d.Contour_DamageScore + 3
                    RET = GREEK_GAMMA & ".vertical (%)"
                Case LineResults3d.Contour_DamageScore + 4
                    RET = "EL (" & MyI.UnitL & ")"
                Case LineResults3d.Contour_DamageScore + 5
                    RET = "EL (" & MyI.UnitL & ")"
                Case LineResults3d.Contour_DamageScore + 6
                    RET = "Damage Category Score"
            End Select
            Return RET
        End Function
        ''' <summary>
        ''' Sets CategoryScore on every node but not on MaxResults. Call SetMaxResults afterwards
        ''' for the maximum to follow.
        ''' </summary>
        Public Sub ResetCategorieScoreToVal(ByRef val As Double)
            For Each n As NodeResult3d In RES
                n.CategoryScore = val
            Next
        End Sub
        ''' <summary>
        ''' Clears the displacement vector and both displacement magnitudes but keeps AxialDX, DIR
        ''' and the strains. With Dxyz at 0, ReturnDisplacedNode then returns the undisplaced
        ''' position. MaxResults is not refreshed here.
        ''' </summary>
        Public Sub ResetDisplacementsToZero()
            For Each r As NodeResult3d In Me.RES
                r.Displacement.X = 0
                r.Displacement.Y = 0
                r.Displacement.Z = 0
                r.Dxy = 0
                r.Dxyz = 0
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Values at one node. It also serves as the holder of folded maxima, whose fields may come
    ''' from different nodes.
    ''' </summary>
    Public Class NodeResult3d
        Public POS As New Node3D
        Public Displacement As New Node3D
        Public Dxyz As Double
        Public Dxy As Double
        Public DIR As Double
        Public AxialDX As Double
        Public StrainAxial As Double
        Public StrainBending As Double
        Public ShearStrainZ As Double
        Public ShearStrainH As Double
        Public ShearStrainCOMB As Double
        Public CategoryScore As Double
        Public DamageCost As Double
        Public DamageReplacementCost As Double
        ''' <summary>
        ''' Starts from POS.Clone and moves it by the displacement scaled by MyI.ConvDX, but only
        ''' when Dxyz is positive. X and Y are raised by their scaled displacements, while Z is
        ''' lowered by the scaled Displacement.Z. For example, with ConvDX 0.001, Z 100 and
        ''' Displacement.Z 25, the result has Z 99.975.
        ''' </summary>
        Public Function ReturnDisplacedNode(ByRef MyI As ProjectInformation) As Node3D
            Dim nn As New Node3D
            nn = POS.Clone
            If Me.Dxyz > 0 Then
                If Me.Displacement.X = 0 And Me.Displacement.Y = 0 Then
                    nn.Z = nn.Z - Me.Displacement.Z * MyI.ConvDX
                Else
                    nn.X = nn.X + Me.Displacement.X * MyI.ConvDX
                    nn.Y = nn.Y + Me.Displacement.Y * MyI.ConvDX
                    nn.Z = nn.Z - Me.Displacement.Z * MyI.ConvDX
                End If
            End If
            Return nn
        End Function
        ''' <summary>
        ''' The element names written here are the ones ReadXML matches on. POS and Displacement are
        ''' written through WriteNode3DToXML.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "NodeResult3D")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            WriteNode3DToXML(w, POS, "POS", "POS")
            WriteNode3DToXML(w, Displacement, "Displacement", "Disp")
            w.WriteElementString("Dxyz", Dxyz)
            w.WriteElementString("Dxy", Dxy)
            w.WriteElementString("DIR", DIR)
            w.WriteElementString("AxialDX", AxialDX)
            w.WriteElementString("StrainAxial", StrainAxial)
            w.WriteElementString("StrainBending", StrainBending)
            w.WriteElementString("ShearStrainZ", ShearStrainZ)
            w.WriteElementString("ShearStrainH", ShearStrainH)
            w.WriteElementString("ShearStrainCOMB", ShearStrainCOMB)
            w.WriteElementString("CategoryScore", CategoryScore)
            w.WriteElementString("DamageCost", DamageCost)
            w.WriteElementString("DamageReplacementCost", DamageReplacementCost)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads into the existing object with no reset: POS and Displacement are filled in place,
        ''' and any field without an element keeps its current value. A non-numeric value makes CDbl
        ''' throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wx As XmlNodeList)
            For Each xNode As XmlNode In wx
                Select Case xNode.LocalName
                    Case "POS"
                        ReadNode3DFromXML(xNode, POS)
                    Case "Displacement"
                        ReadNode3DFromXML(xNode, Displacement)
                    Case "Dxyz"
                        Dxyz = CDbl(xNode.InnerText)
                    Case "Dxy"
                        Dxy = CDbl(xNode.InnerText)
                    Case "DIR"
                        DIR = CDbl(xNode.InnerText)
                    Case "AxialDX"
                        AxialDX = CDbl(xNode.InnerText)
                    Case "StrainAxial"
                        StrainAxial = CDbl(xNode.InnerText)
                    Case "StrainBending"
                        StrainBending = CDbl(xNode.InnerText)
                    Case "ShearStrainZ"
                        ShearStrainZ = CDbl(xNode.InnerText)
                    Case "ShearStrainH"
                        ShearStrainH = CDbl(xNode.InnerText)
                    Case "ShearStrainCOMB"
                        ShearStrainCOMB = CDbl(xNode.InnerText)
                    Case "CategoryScore"
                        CategoryScore = CDbl(xNode.InnerText)
                    Case "DamageCost"
                        DamageCost = CDbl(xNode.InnerText)
                    Case "DamageReplacementCost"
                        DamageReplacementCost = CDbl(xNode.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Returns a 3-column table (name, unit, value) indexed (column, row): a header row and 9
        ''' result rows, plus a damage-length row when DamageLProduct is 0 or more. The default -1
        ''' leaves that row out. Passing 12.34 adds the row with the value rounded to 12.3. Other
        ''' values are rounded as in the line tables.
        ''' </summary>
        Public Function GenerateTable(ByRef MyI As ProjectInformation, Optional ByVal DamageLProduct As Double = -1) As String(,)
            Dim nR As Integer = 9
            If DamageLProduct >= 0 Then nR = nR + 1
            Dim S(2, nR) As String
            S(0, 0) = "Result"
            S(1, 0) = "Units"
            S(2, 0) = "Max."
            Dim I As Integer = 0
            I = I + 1
            S(0, I) = "Category"
            S(1, I) = ""
            S(2, I) = Math.Round(CategoryScore, 3)
            I = I + 1
            S(0, I) = GREEK_DELTA & ".max"
            S(1, I) = MyI.UnitD
            S(2, I) = Math.Round(Dxyz, MyI.RoundDX + 1)
            I = I + 1
            S(0, I) = GREEK_DELTA & ".max.xy"
            S(1, I) = MyI.UnitD
            S(2, I) = Math.Round(Dxy, MyI.RoundDX + 1)
            I = I + 1
            S(0, I) = "Settlement"
            S(1, I) = MyI.UnitD
            S(2, I) = Math.Round(Displacement.Z, MyI.RoundDX + 1)
            I = I + 1
            S(0, I) = GREEK_DELTA & ".axial"
            S(1, I) = MyI.UnitD
            S(2, I) = Math.Round(AxialDX, MyI.RoundDX + 1)
            I = I + 1
            S(0, I) = GREEK_Epsilon & ".axial"
            S(1, I) = "micro-strain"
            S(2, I) = Math.Round(StrainAxial * 1000000, 1)
            I = I + 1
            S(0, I) = GREEK_GAMMA & ".strain.Comb"
            S(1, I) = "%"
            S(2, I) = Math.Round(ShearStrainCOMB * 100, 3)
            I = I + 1
            S(0, I) = GREEK_GAMMA & ".strain.Vert"
            S(1, I) = "%"
            S(2, I) = Math.Round(ShearStrainZ * 100, 3)
            I = I + 1
            S(0, I) = GREEK_GAMMA & ".strain.Hor"
            S(1, I) = "%"
            S(2, I) = Math.Round(ShearStrainH * 100, 3)
            ' nR is 10 only when the damage-length row was requested above.
            If nR = 10 Then
                I = I + 1
                S(0, I) = "Damage Score x Length"
                S(1, I) = MyI.UnitL
                S(2, I) = Math.Round(DamageLProduct, 1)
            End If
            Return S
        End Function

    End Class
    ''' <summary>
    ''' Keeps a maximum NodeResult3d together with the largest damage-length product and three cost
    ''' totals, and persists them as one element.
    ''' </summary>
    Public Class MaxUtilityDamageResult
        ''' <summary>
        ''' just to store the maximum of all planes
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxResults As New NodeResult3d
        Public MaxDamageLengthProduct As Double

        ' FOR DAMAGE COST
        ''' <summary>
        ''' total damage cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxDamageCost As Double
        ''' <summary>
        ''' total reaplcement cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxReplacementCost As Double
        ''' <summary>
        ''' total disruption cost associated to max damagelength
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxDisruptionCost As Double

        ''' <summary>
        ''' Writes the product, then MaxResults as element "MaxResults" with ID "Max", then the
        ''' three costs, under the names ReadXML matches.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional GENNAME As String = "MaxUtilityDamageResult")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("MaxDamageLengthProduct", MaxDamageLengthProduct)
            If MaxResults Is Nothing = False Then
                MaxResults.WriteToXML(w, "Max", "MaxResults")
            End If
            w.WriteElementString("MaxDamageCost", MaxDamageCost)
            w.WriteElementString("MaxReplacementCost", MaxReplacementCost)
            w.WriteElementString("MaxDisruptionCost", MaxDisruptionCost)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' MaxResults and MaxDamageLengthProduct are reset before reading, but the three costs are
        ''' not, so a cost with no element keeps its earlier value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            MaxResults = New NodeResult3d
            MaxDamageLengthProduct = 0
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "MaxDamageLengthProduct"
                        MaxDamageLengthProduct = CDbl(xNode.InnerText)
                    Case "MaxResults"
                        MaxResults.ReadXML(xNode.ChildNodes)
                    Case "MaxDamageCost"
                        MaxDamageCost = CDbl(xNode.InnerText)
                    Case "MaxReplacementCost"
                        MaxReplacementCost = CDbl(xNode.InnerText)
                    Case "MaxDisruptionCost"
                        MaxDisruptionCost = CDbl(xNode.InnerText)
                End Select
            Next
        End Sub
    End Class

End Module
