' Spreads a uniform support over a slab by placing a fixed six-degree-of-freedom uniaxial spring
' at each slab node. Each spring gets its own material copies, scaled by that node's area share.
' Import later turns element results back into per-area reactions and keeps running extremes.
' createInterface must run first, because it sets areas, springs and the size of Reactions.
Imports System.IO
Public Class connectionShellToUniformSpring
    Public shelltag As String
    Public isactive As Boolean()
    Public UniaxialMats(5) As Integer

    Public springs As New List(Of FEspring6DOFuniaxial3Dfixed)
    Private areas() As Double
    Public Reactions(,) As Double
    Public ReactionMin(5) As Double
    Public ReactionMax(5) As Double
    Public Sub New(ByRef shelltag As String, ByRef isactive As Boolean(), ByRef UniaxialMats() As Integer)
        Me.isactive = isactive
        Me.shelltag = shelltag
        Me.UniaxialMats = UniaxialMats
    End Sub
    Friend Sub createInterface(ByRef shell As FEslab3D, ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        Me.areas = shell.getNodeAreaContribution()
        For i = 0 To shell.slabNodes.Count - 1
            Dim MatTags(UniaxialMats.GetUpperBound(0)) As Integer
            For j = 0 To UniaxialMats.GetUpperBound(0)
                ' A value of -1 marks a direction with no spring, and it is passed through
                ' unchanged.
                If UniaxialMats(j) = -1 Then
                    MatTags(j) = -1 ' no spring
                Else
                    ' The entries in UniaxialMats are 1-based tags, hence the -1 index. For
                    ' example, with 10 materials and an entry of 3, the material at index 2 is
                    ' copied, scaled by areas(i), and given tag 11.
                    System.UniaxialMaterials.Add(System.UniaxialMaterials(UniaxialMats(j) - 1).copyFactored(System.UniaxialMaterials.Count, areas(i)))
                    MatTags(j) = System.UniaxialMaterials.Count
                End If
            Next
            Me.springs.Add(New FEspring6DOFuniaxial3Dfixed(eleid + 1, shell.slabNodes(i), MatTags))
            eleid = eleid + 1
        Next
        ' Reactions has one column for each spring, holding six components.
        ReDim Reactions(5, springs.Count - 1)
    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        For i = 0 To Me.springs.Count - 1
            Me.springs(i).record(outputfile)
        Next
    End Sub
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef Active As Boolean)
        If Active = False And Me.isactive(stg) = False Then
            For i = 0 To Me.springs.Count - 1
                outputfile.writeline("EleDeactivate " + CStr(Me.springs(i).eleid))
            Next
        End If
    End Sub
    Public Sub Import(ByRef stresses(,) As Double, ByRef stg As Integer)
        ' These sentinels are replaced by the first spring's values. Only components 0 to 2 are
        ' updated below, so components 3 to 5 keep the sentinels.
        Me.ReactionMin = {10 ^ 8, 10 ^ 8, 10 ^ 8, 10 ^ 8, 10 ^ 8, 10 ^ 8}
        Me.ReactionMax = {-10 ^ 8, -10 ^ 8, -10 ^ 8, -10 ^ 8, -10 ^ 8, -10 ^ 8}
        For i = 0 To Me.springs.Count - 1
            ' The row is eleid - 1 and columns 1 to 6 hold the six components. Dividing by the
            ' node area undoes the area scaling; for example, 20 over an area of 0.5 gives 40.
            Me.Reactions(0, i) = stresses(springs(i).eleid - 1, 1) / areas(i)
            Me.Reactions(1, i) = stresses(springs(i).eleid - 1, 2) / areas(i)
            Me.Reactions(2, i) = stresses(springs(i).eleid - 1, 3) / areas(i)
            Me.Reactions(3, i) = stresses(springs(i).eleid - 1, 4) / areas(i)
            Me.Reactions(4, i) = stresses(springs(i).eleid - 1, 5) / areas(i)
            Me.Reactions(5, i) = stresses(springs(i).eleid - 1, 6) / areas(i)

            Me.ReactionMin(0) = Math.Min(Me.ReactionMin(0), Reactions(0, i))
            Me.ReactionMax(0) = Math.Max(Me.ReactionMax(0), Reactions(0, i))
            Me.ReactionMin(1) = Math.Min(Me.ReactionMin(1), Reactions(1, i))
            Me.ReactionMax(1) = Math.Max(Me.ReactionMax(1), Reactions(1, i))
            Me.ReactionMin(2) = Math.Min(Me.ReactionMin(2), Reactions(2, i))
            Me.ReactionMax(2) = Math.Max(Me.ReactionMax(2), Reactions(2, i))


        Next


    End Sub
End Class
