' Holds pile cap results and turns them into tables and extremes: a per-stage table of cap moment
' and shear extremes, a plain set of critical values, and the mesh results of the cap slab. Nodal
' result lists (Dx, Reaction, s11 and so on) hold one value per mesh node, at index node id minus
' one. The *MinMax methods reduce these lists to scalar extremes. DuInElements and
' reactionInElements copy the nodal values into the four corner slots of each quad, so they must
' run after the nodal lists and SlabQuads are filled. The get*slabValue methods sample a value at
' an (x, y) point through whichever quad contains it.
Imports System.Security.Cryptography
Imports HelixPile.MOD_HelicalPileResults
Imports Clipper2Lib.Clipper
Imports HelixPile.MOD_SoilLayer
Imports System.Math
Partial Module MOD_PileCapResults

    Partial Public Class PileCapResults

        ''' <summary>
        ''' Builds a transposed table: each row is a quantity (row 0 the stage number, rows 1 to 6
        ''' the cap moment and shear extremes) and each column is one stage of StageCapSummary,
        ''' after optional header columns on the left.
        ''' </summary>
        Public Function GenerateStageSummaryOnlyCap(ByVal OptAddHeaders As Boolean, ByRef MyI As ProjectInformation, ByVal OptUseTwoHeaderRows As Boolean) As String(,)


            'from Stage 0 to N

            Dim stagenum As Integer = StageCapSummary.Count - 1
            ' VB array bounds are inclusive, so the array gets totalcolumns + 1 columns. With 3
            ' stages and two header rows: stagenum = 2, totalcolumns = 4, columns 0..4, headers in
            ' 0 and 1, stages in 2, 3 and 4.
            Dim totalcolumns As Integer = stagenum + 1
            If OptAddHeaders Then
                totalcolumns = totalcolumns + 1
            End If

            Dim TMPFileArr(6, totalcolumns) As String
            ' Starts at -1 because every write first increments it, so the first column written is
            ' 0.
            Dim tmpcolumn As Integer = -1


            'load header on first column
            If OptAddHeaders Then
                tmpcolumn = tmpcolumn + 1

                ' Because the table is transposed, the two "header rows" become two leading
                ' columns: the first holds the group labels and the second holds the quantity
                ' names with their units.
                If OptUseTwoHeaderRows Then
                    'layers
                    TMPFileArr(0, tmpcolumn) = "Stage"
                    TMPFileArr(1, tmpcolumn) = "Cap"
                    TMPFileArr(2, tmpcolumn) = "Cap"
                    TMPFileArr(3, tmpcolumn) = "Cap"
                    TMPFileArr(4, tmpcolumn) = "Cap"
                    TMPFileArr(5, tmpcolumn) = "Cap"
                    TMPFileArr(6, tmpcolumn) = "Cap"

                    'units
                    tmpcolumn = tmpcolumn + 1
                    TMPFileArr(0, tmpcolumn) = "Number"
                    ' Moments are given per unit width (moment unit over length unit), and the
                    ' shears below use force unit over length unit.
                    TMPFileArr(1, tmpcolumn) = "Mmax.xx (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(2, tmpcolumn) = "Mmax.yy (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(3, tmpcolumn) = "Mmin.xx (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(4, tmpcolumn) = "Mmin.yy (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(5, tmpcolumn) = "Vmax.xx (" & MyI.UnitF & "/" & MyI.UnitL & ")"
                    TMPFileArr(6, tmpcolumn) = "Vmax.yy (" & MyI.UnitF & "/" & MyI.UnitL & ")"
                Else
                    TMPFileArr(0, tmpcolumn) = "Stage"
                    TMPFileArr(1, tmpcolumn) = "Cap Mmax.xx (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(2, tmpcolumn) = "Cap Mmax.yy (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(3, tmpcolumn) = "Cap Mmin.xx (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(4, tmpcolumn) = "Cap Mmin.yy (" & MyI.UnitM & "/" & MyI.UnitL & ")"
                    TMPFileArr(5, tmpcolumn) = "Cap Vmax.xx (" & MyI.UnitF & "/" & MyI.UnitL & ")"
                    TMPFileArr(6, tmpcolumn) = "Cap Vmax.yy (" & MyI.UnitF & "/" & MyI.UnitL & ")"
                End If



            End If


            ' If StageCapSummary is empty, stagenum is -1 and this loop does not run, so only the
            ' header columns, if any, are filled.
            For i As Integer = 0 To stagenum
                tmpcolumn = tmpcolumn + 1
                ' The numbers are converted to strings on assignment. Each value is rounded to
                ' MyI.RoundF decimals, moments as well as shears.
                TMPFileArr(0, tmpcolumn) = i
                TMPFileArr(1, tmpcolumn) = Math.Round(StageCapSummary(i).Cap_MmaxXX, MyI.RoundF)
                TMPFileArr(2, tmpcolumn) = Math.Round(StageCapSummary(i).Cap_MmaxYY, MyI.RoundF)
                TMPFileArr(3, tmpcolumn) = Math.Round(StageCapSummary(i).Cap_MminXX, MyI.RoundF)
                TMPFileArr(4, tmpcolumn) = Math.Round(StageCapSummary(i).Cap_MminYY, MyI.RoundF)
                TMPFileArr(5, tmpcolumn) = Math.Round(StageCapSummary(i).Cap_VmaxXX, MyI.RoundF)
                TMPFileArr(6, tmpcolumn) = Math.Round(StageCapSummary(i).Cap_VmaxYY, MyI.RoundF)
            Next


            'Return final results
            Return TMPFileArr

        End Function

    End Class

    ''' <summary>
    ''' Plain container of critical cap values. No method here fills it, so every field reads 0
    ''' until something assigns it.
    ''' </summary>
    Public Class PileCapCriticalResults

        'displacements
        Public Dmax As Double
        Public Dxmax As Double
        Public Dxmin As Double
        Public Dymax As Double
        Public Dymin As Double
        Public Dzmax As Double
        Public Dzmin As Double

        'stress
        Public s11max As Double
        Public s11min As Double
        Public s22max As Double
        Public s22min As Double
        Public s12max As Double
        Public s12min As Double

        'moment
        Public m11max As Double
        Public m11min As Double
        Public m22max As Double
        Public m22min As Double
        Public m12max As Double
        Public m12min As Double

        'shear
        Public q1max As Double
        Public q1min As Double
        Public q2max As Double
        Public q2min As Double

        'normal force
        Public rMax As Double
        Public rMin As Double

        'verification moment
        Public Cap_RGEO_DES As Double
        Public CAP_RGEO_ULT As Double

        'verification pulll-out
        Public Cap_RGEO_DES_TENS As Double
        Public Cap_RGEO_ULT_TENS As Double

        'structural design
        Public Cap_RDES_COMP As Double
        Public Cap_RDES_TENS As Double
        Public Cap_RULT_COMP As Double
        Public Cap_RULT_TENS As Double

        'pile reactions
        Public FreactionCompMax As Double
        Public FreactionTensMax As Double

    End Class

    Partial Public Class PileCapMeshResults

        'Scaler results
        Public Dmax As Double
        Public Dxmax As Double
        Public Dxmin As Double
        Public Dymax As Double
        Public Dymin As Double
        Public Dzmax As Double
        Public Dzmin As Double
        ''' <summary>
        ''' Extremes of the Reaction list, set by getReactionMinMax.
        ''' </summary>
        Public Recmax As Double
        Public Recmin As Double

        'Rotation
        Public Rxmax As Double
        Public Rxmin As Double
        Public Rymax As Double
        Public Rymin As Double
        Public Rzmax As Double
        Public Rzmin As Double


        'Stress results
        Public s11max As Double
        Public s11min As Double
        Public s22max As Double
        Public s22min As Double
        Public s12max As Double
        Public s12min As Double


        'Moment results
        Public m11max As Double
        Public m11min As Double
        Public m22max As Double
        Public m22min As Double
        Public m12max As Double
        Public m12min As Double

        'shear force
        Public q1max As Double
        Public q1min As Double
        Public q2max As Double
        Public q2min As Double

        '---------------------
        'Vector results
        '---------------------

        '3D mesh
        Public SlabNodes As New List(Of MeshNode)
        Public SlabNodesvert As New List(Of MeshNode)
        ''' <summary>
        ''' Each quad refers to four nodes (Nodei, nodej, nodek, nodel) and holds four-slot corner
        ''' arrays that DuInElements and reactionInElements fill.
        ''' </summary>
        Public SlabQuads As New List(Of PlotterQuad)
        Public perimeterNodes As New List(Of MeshNode) 'needed to plot

        'displacement results for regular pushover
        Public Dx As New List(Of Double)
        Public Dy As New List(Of Double)
        Public Dz As New List(Of Double)

        'rotation results for regular pushover
        Public Rx As New List(Of Double)
        Public Ry As New List(Of Double)
        Public Rz As New List(Of Double)

        'reaction results for regular pushover
        Public Reaction As New List(Of Double)

        'stress results for regular pushover
        Public s11 As New List(Of Double)
        Public s22 As New List(Of Double)
        Public s12 As New List(Of Double)

        'moment results for regular pushover
        Public m11 As New List(Of Double)
        Public m22 As New List(Of Double)
        Public m12 As New List(Of Double)

        'shear force results for regular pushover
        Public q1 As New List(Of Double)
        Public q2 As New List(Of Double)

        'single DOF pushover results
        Public Upush As New List(Of Double)
        Public Spush As New List(Of Double)

        'unique to this analysis
        Public pushoverDOF As Integer = -1  'the index in Dx Dy or Dz of the pushover results to display

        'natural vibration
        Public periods() As Double
        Public eigenDx() As List(Of Double)
        Public eigenDy() As List(Of Double)
        Public eigenDz() As List(Of Double)


        Public areas As List(Of Double)

        ''' <summary>
        ''' Sizes the mode arrays to exactly eigenum entries: eigenum = 3 gives indices 0..2, and
        ''' eigenum = 0 gives empty arrays with the loop skipped. ReDim without Preserve drops any
        ''' earlier mode data.
        ''' </summary>
        Public Sub allocateEigenResults(ByRef eigenum As Integer)

            'initialize list
            ReDim periods(eigenum - 1)
            ReDim eigenDx(eigenum - 1)
            ReDim eigenDy(eigenum - 1)
            ReDim eigenDz(eigenum - 1)

            ' ReDim leaves each element Nothing, so every mode gets its own empty list for later
            ' appends.
            For i As Integer = 0 To eigenum - 1
                eigenDx(i) = New List(Of Double)
                eigenDy(i) = New List(Of Double)
                eigenDz(i) = New List(Of Double)
            Next


        End Sub


        ''' <summary>
        ''' Linear scan over SlabQuads: the first quad whose PointInQuad is true supplies the value.
        ''' A point on an edge shared by two quads takes the lower-index quad's value. A point
        ''' outside every quad, or an empty mesh, returns 0. The untyped parameters and return are
        ''' Object, so the calls are late-bound.
        ''' </summary>
        Public Function getMxxslabValue(x, y)

            For i As Integer = 0 To SlabQuads.Count - 1
                If SlabQuads(i).PointInQuad(x, y) Then
                    Return SlabQuads(i).GetValuesAtPointMxx(x, y)
                End If
            Next
            Return 0

        End Function


        ''' <summary>
        ''' Same first-containing-quad lookup as getMxxslabValue, for the yy moment.
        ''' </summary>
        Public Function getMyyslabValue(x, y)

            For i As Integer = 0 To SlabQuads.Count - 1
                If SlabQuads(i).PointInQuad(x, y) Then
                    Return SlabQuads(i).GetValuesAtPointMyy(x, y)
                End If
            Next
            Return 0

        End Function

        ''' <summary>
        ''' Same lookup for the x shear. It returns 0 when no quad contains the point.
        ''' </summary>
        Public Function getqxslabValue(x, y)

            For i As Integer = 0 To SlabQuads.Count - 1
                If SlabQuads(i).PointInQuad(x, y) Then
                    Return SlabQuads(i).GetValuesAtPointqx(x, y)
                End If
            Next
            Return 0

        End Function
        ''' <summary>
        ''' Same lookup for the y shear.
        ''' </summary>
        Public Function getqyslabValue(x, y)

            For i As Integer = 0 To SlabQuads.Count - 1
                If SlabQuads(i).PointInQuad(x, y) Then
                    Return SlabQuads(i).GetValuesAtPointqy(x, y)
                End If
            Next
            Return 0

        End Function

        ''' <summary>
        ''' Same lookup for the vertical displacement.
        ''' </summary>
        Public Function getDzslabValue(x, y)

            For i As Integer = 0 To SlabQuads.Count - 1
                If SlabQuads(i).PointInQuad(x, y) Then
                    Return SlabQuads(i).GetValuesAtPointDz(x, y)
                End If
            Next
            Return 0

        End Function


        ''' <summary>
        ''' Same lookup for the reaction. This relies on the quads' Rec values, which
        ''' reactionInElements fills.
        ''' </summary>
        Public Function getReactionslabValue(x, y)

            For i As Integer = 0 To SlabQuads.Count - 1
                If SlabQuads(i).PointInQuad(x, y) Then
                    Return SlabQuads(i).GetValuesAtPointReaction(x, y)
                End If
            Next
            Return 0

        End Function

        ''' <summary>
        ''' Folds each listed result's extremes into this instance's current values, so this
        ''' object's starting values take part. On a fresh instance all fields are 0, so a max
        ''' cannot end below 0 and a min cannot end above 0: if every Dxmin in the list is 0.5,
        ''' Dxmin stays 0. An empty list changes nothing.
        ''' </summary>
        Public Sub DynamicMaxValues(ByRef dynlist As List(Of PileCapMeshResults))

            'maximum values for dynamic analysis
            For i As Integer = 0 To dynlist.Count - 1
                Dmax = Math.Max(Dmax, dynlist(i).Dmax)
                Dxmax = Math.Max(Dxmax, dynlist(i).Dxmax)
                Dymax = Math.Max(Dymax, dynlist(i).Dymax)
                Dzmax = Math.Max(Dzmax, dynlist(i).Dzmax)
                Dxmin = Math.Min(Dxmin, dynlist(i).Dxmin)
                Dymin = Math.Min(Dymin, dynlist(i).Dymin)
                Dzmin = Math.Min(Dzmin, dynlist(i).Dzmin)
                Rxmax = Math.Max(Rxmax, dynlist(i).Rxmax)
                Rymax = Math.Max(Rymax, dynlist(i).Rymax)
                Rzmax = Math.Max(Rzmax, dynlist(i).Rzmax)
                Rxmin = Math.Min(Rxmin, dynlist(i).Rxmin)
                Rymin = Math.Min(Rymin, dynlist(i).Rymin)
                Rzmin = Math.Min(Rzmin, dynlist(i).Rzmin)
                Recmax = Math.Max(Recmax, dynlist(i).Recmax)
                Recmin = Math.Min(Recmin, dynlist(i).Recmin)

                s11max = Math.Max(s11max, dynlist(i).s11max)
                s22max = Math.Max(s22max, dynlist(i).s22max)
                s12max = Math.Max(s12max, dynlist(i).s12max)
                m11max = Math.Max(m11max, dynlist(i).m11max)
                m22max = Math.Max(m22max, dynlist(i).m22max)
                m12max = Math.Max(m12max, dynlist(i).m12max)
                q1max = Math.Max(q1max, dynlist(i).q1max)
                q2max = Math.Max(q2max, dynlist(i).q2max)

                s11min = Math.Min(s11min, dynlist(i).s11min)
                s22min = Math.Min(s22min, dynlist(i).s22min)
                s12min = Math.Min(s12min, dynlist(i).s12min)
                m11min = Math.Min(m11min, dynlist(i).m11min)
                m22min = Math.Min(m22min, dynlist(i).m22min)
                m12min = Math.Min(m12min, dynlist(i).m12min)
                q1min = Math.Min(q1min, dynlist(i).q1min)
                q2min = Math.Min(q2min, dynlist(i).q2min)
            Next


        End Sub

        ''' <summary>
        ''' Each max is seeded at -1e7 and each min at +1e7, so the first element replaces the seed.
        ''' An empty list leaves the seeds in place: max = -1e7, min = 1e7.
        ''' </summary>
        Public Sub getDuMinMax()

            'displacements
            Dxmax = -10000000.0
            Dxmin = 10000000.0
            For i As Integer = 0 To Dx.Count - 1
                Dxmax = Math.Max(Dxmax, Dx(i))
                Dxmin = Math.Min(Dxmin, Dx(i))
            Next
            Dymax = -10000000.0
            Dymin = 10000000.0
            For i As Integer = 0 To Dy.Count - 1
                Dymax = Math.Max(Dymax, Dy(i))
                Dymin = Math.Min(Dymin, Dy(i))
            Next
            Dzmax = -10000000.0
            Dzmin = 10000000.0
            For i As Integer = 0 To Dz.Count - 1
                Dzmax = Math.Max(Dzmax, Dz(i))
                Dzmin = Math.Min(Dzmin, Dz(i))
            Next

            'rotations
            Rxmax = -10000000.0
            Rxmin = 10000000.0
            For i As Integer = 0 To Rx.Count - 1
                Rxmax = Math.Max(Rxmax, Rx(i))
                Rxmin = Math.Min(Rxmin, Rx(i))
            Next
            Rymax = -10000000.0
            Rymin = 10000000.0
            For i As Integer = 0 To Ry.Count - 1
                Rymax = Math.Max(Rymax, Ry(i))
                Rymin = Math.Min(Rymin, Ry(i))
            Next
            Rzmax = -10000000.0
            Rzmin = 10000000.0
            For i As Integer = 0 To Rz.Count - 1
                Rzmax = Math.Max(Rzmax, Rz(i))
                Rzmin = Math.Min(Rzmin, Rz(i))
            Next

            'displacement modulus
            Dmax = 0
            For i As Integer = 0 To Dx.Count - 1
                Dmax = Math.Max(Dmax, Math.Sqrt(Dx(i) ^ 2 + Dy(i) ^ 2))
            Next

        End Sub


        ''' <summary>
        ''' Same seeding as getDuMinMax. With an empty Reaction list, Recmax stays -1e7 and Recmin
        ''' stays 1e7.
        ''' </summary>
        Public Sub getReactionMinMax()

            Recmax = -10000000.0
            Recmin = 10000000.0
            For i As Integer = 0 To Reaction.Count - 1
                Recmax = Math.Max(Recmax, Reaction(i))
                Recmin = Math.Min(Recmin, Reaction(i))
            Next

        End Sub

        ''' <summary>
        ''' Copies the six nodal degrees of freedom into each quad's corner slots, in the order i,
        ''' j, k, l to slots 0..3. It reads index node id minus one, so ids must be 1-based and
        ''' within the list counts. The corner arrays must already have four slots, since they are
        ''' written by index.
        ''' </summary>
        Public Sub DuInElements()

            For i As Integer = 0 To SlabQuads.Count - 1
                'displacements
                SlabQuads(i).Dx(0) = Dx(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Dx(1) = Dx(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Dx(2) = Dx(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Dx(3) = Dx(SlabQuads(i).nodel.id - 1)
                SlabQuads(i).Dy(0) = Dy(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Dy(1) = Dy(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Dy(2) = Dy(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Dy(3) = Dy(SlabQuads(i).nodel.id - 1)
                SlabQuads(i).Dz(0) = Dz(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Dz(1) = Dz(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Dz(2) = Dz(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Dz(3) = Dz(SlabQuads(i).nodel.id - 1)
                'rotations
                SlabQuads(i).Rx(0) = Rx(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Rx(1) = Rx(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Rx(2) = Rx(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Rx(3) = Rx(SlabQuads(i).nodel.id - 1)
                SlabQuads(i).Ry(0) = Ry(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Ry(1) = Ry(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Ry(2) = Ry(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Ry(3) = Ry(SlabQuads(i).nodel.id - 1)
                SlabQuads(i).Rz(0) = Rz(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Rz(1) = Rz(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Rz(2) = Rz(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Rz(3) = Rz(SlabQuads(i).nodel.id - 1)
            Next

        End Sub

        ''' <summary>
        ''' Same corner mapping as DuInElements, for the reaction values into Rec. Run it before
        ''' getReactionslabValue samples reactions.
        ''' </summary>
        Public Sub reactionInElements()

            'reactions
            For i As Integer = 0 To SlabQuads.Count - 1
                SlabQuads(i).Rec(0) = Reaction(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Rec(1) = Reaction(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Rec(2) = Reaction(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Rec(3) = Reaction(SlabQuads(i).nodel.id - 1)
            Next

        End Sub


        ''' <summary>
        ''' Same ±1e7 seeding as getDuMinMax, applied on its own to each stress, moment and shear
        ''' component. An empty list keeps its seeds.
        ''' </summary>
        Public Sub getStressMinMax()

            s11max = -10000000.0
            s11min = 10000000.0
            For i As Integer = 0 To s11.Count - 1
                s11max = Math.Max(s11max, s11(i))
                s11min = Math.Min(s11min, s11(i))
            Next
            s22max = -10000000.0
            s22min = 10000000.0
            For i As Integer = 0 To s22.Count - 1
                s22max = Math.Max(s22max, s22(i))
                s22min = Math.Min(s22min, s22(i))
            Next
            s12max = -10000000.0
            s12min = 10000000.0
            For i As Integer = 0 To s12.Count - 1
                s12max = Math.Max(s12max, s12(i))
                s12min = Math.Min(s12min, s12(i))
            Next

            '-----------------------------
            'MOMENT RESULTS
            '-----------------------------
            m11max = -10000000.0
            m11min = 10000000.0
            For i As Integer = 0 To m11.Count - 1
                m11max = Math.Max(m11max, m11(i))
                m11min = Math.Min(m11min, m11(i))
            Next
            m22max = -10000000.0
            m22min = 10000000.0
            For i As Integer = 0 To m22.Count - 1
                m22max = Math.Max(m22max, m22(i))
                m22min = Math.Min(m22min, m22(i))
            Next
            m12max = -10000000.0
            m12min = 10000000.0
            For i As Integer = 0 To m12.Count - 1
                m12max = Math.Max(m12max, m12(i))
                m12min = Math.Min(m12min, m12(i))
            Next

            '--------------------------------
            'SHEAR FORCE RESULTS
            '-------------------------------
            q1max = -10000000.0
            q1min = 10000000.0
            For i As Integer = 0 To q1.Count - 1
                q1max = Math.Max(q1max, q1(i))
                q1min = Math.Min(q1min, q1(i))
            Next
            q2max = -10000000.0
            q2min = 10000000.0
            For i As Integer = 0 To q2.Count - 1
                q2max = Math.Max(q2max, q2(i))
                q2min = Math.Min(q2min, q2(i))
            Next

        End Sub

    End Class

End Module
