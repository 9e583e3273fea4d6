' Builds a 2D frame model of nodes, beam elements and rotational spring releases, then solves it
' in one of two ways: in-process by a linear stiffness method, or by writing text input files for
' an external FEMengine.exe and reading back its results. Nodes are added first, then elements
' that refer to them by 1-based id, then supports through FixNode. isplastic must be set before
' elements are added, because it decides how end releases are modelled as well as which solver
' runs. Both paths use renumberDefinition to put free degrees of freedom before fixed ones, store
' reactions in that fixed order, and pass nodal displacements back to every element.
Imports System.IO

Public Class FEManalysis

    Public isplastic As Boolean = False
    ''' <summary>
    ''' Node ids must equal list position plus one, because FixNode, the plastic builder and
    ''' renumberDefinition all reach a node at index id - 1.
    ''' </summary>
    Public nodelist As New List(Of FemNode)
    ''' <summary>
    ''' Typed as Object so Beam2D and Beam2DRi can share the list; every call on its items is
    ''' late-bound.
    ''' </summary>
    Public elementlist As New List(Of Object)
    ''' <summary>
    ''' Only filled in plastic mode, where a released beam end becomes a separate node joined by a
    ''' spring.
    ''' </summary>
    Public springlist As New List(Of springRelease2D)
    ''' <summary>
    ''' Global arrays are 1-based and sized 3·n + 1, so index 0 is unused. Node k owns DOFs
    ''' 3(k-1)+1, +2, +3, which are Ux, Uy and Rz.
    ''' </summary>
    Private Koverall(,) As Single
    Private Foverall(,) As Single
    ''' <summary>
    ''' One value per fixed DOF, in the fixed-section order produced by renumberDefinition.
    ''' </summary>
    Private Reactions(,) As Single

    ''' <summary>
    ''' Callers must add nodes with ids 1, 2, 3… in order, or the id - 1 lookups elsewhere hit the
    ''' wrong node.
    ''' </summary>
    Public Sub AddNewNode(x, y, id)
        Dim newnode As New FemNode
        newnode.x = x
        newnode.y = y
        newnode.id = id
        nodelist.Add(newnode)
    End Sub

    ''' <summary>
    ''' When both ends are released no element is added at all, in either mode; otherwise the
    ''' element type is chosen from which end is released.
    ''' </summary>
    Public Sub AddNewElements(ByVal id, ByVal nodei, ByVal nodej, ByVal A, ByVal E, ByVal I, ByVal ReleaseI, ByVal ReleaseJ, Optional plasticRelease = False)


        If Me.isplastic Then
            Me.AddNewElementsPLastic(id, nodei, nodej, A, E, I, ReleaseI, ReleaseJ, plasticRelease)

        Else
            If Not (ReleaseI And ReleaseJ) Then 'si dono release su I e J non fa beam

                If ReleaseI Then
                    Dim Beam As New Beam2DRi
                    Beam.inputProperties(nodelist, nodei, nodej, E, I, A, 0)
                    Me.elementlist.Add(Beam)
                ElseIf Not ReleaseJ Then
                    Dim Beam As New Beam2D
                    Beam.inputProperties(nodelist, nodei, nodej, E, I, A, -1)
                    Me.elementlist.Add(Beam)
                Else
                    ' Release on J only: the same member laid from J to I, released at its first end.
                    Dim Beam As New Beam2DRi
                    Beam.inputProperties(nodelist, nodej, nodei, E, I, A, 0)
                    Me.elementlist.Add(Beam)
                End If
            End If

        End If

    End Sub

    Public Sub AddNewElementsPLastic(ByVal id, ByVal nodei, ByVal nodej, ByVal A, ByVal E, ByVal I, ByVal ReleaseI, ByVal ReleaseJ, ByVal plasticrelease)

        If Not (ReleaseI And ReleaseJ) Then 'si donoo release su I e J non fa beam

            If ReleaseI Then
                Dim NewNode As New FemNode
                NewNode.x = nodelist(nodei - 1).x
                NewNode.y = nodelist(nodei - 1).y
                ' The copy takes id Count + 1, which stays consistent only while all ids are
                ' consecutive; for example, with 5 nodes the copy becomes node 6 at index 5.
                NewNode.id = nodelist.Count + 1
                nodelist.Add(NewNode)
                Dim Beam As New Beam2D
                Beam.inputProperties(nodelist, nodei, nodej, E, I, A, NewNode.id)
                Me.elementlist.Add(Beam)

                Dim release As New springRelease2D
                ' Spring stiffness is ten times 4·E·I; for example, E = 210 and I = 2 give 10 ×
                ' 1680 = 16800. plasticrelease is handed to the spring unchanged.
                release.inputProperties(nodelist, nodei, NewNode.id, 10 * (4 * E * I), plasticrelease)
                Me.springlist.Add(release)


            ElseIf Not ReleaseJ Then

                Dim Beam As New Beam2D
                Beam.inputProperties(nodelist, nodei, nodej, E, I, A, -1)
                Me.elementlist.Add(Beam)
            Else
                ' Release on J only: the same member laid from J to I, released at its first end.
                AddNewElementsPLastic(id, nodej, nodei, A, E, I, True, False, plasticrelease)
            End If
        End If

    End Sub

    Public Sub FixNode(ByVal id, ByVal fixUx, ByVal FixUy, ByVal fixRz)
        ' Overwrites all three support flags of the node; nothing is combined with earlier calls.
        Me.nodelist(id - 1).fix(fixUx, FixUy, fixRz)
    End Sub

    Public Function ReturnReactions()
        Return Me.Reactions
    End Function

    ''' <summary>
    ''' Plastic mode returns the engine's success flag; elastic mode always returns True.
    ''' </summary>
    Public Function solve()
        If Me.isplastic Then
            Return Me.SolvePLastic()
        Else
            Me.SolveElastic()
            Return True
        End If
    End Function

    Public Sub SolveElastic()

        'Nodes, numbering
        'Loads
        'elements
        ReDim Me.Koverall(Me.nodelist.Count * 3, Me.nodelist.Count * 3)
        ReDim Me.Foverall(Me.nodelist.Count * 3, 1)


        ' Each element adds its own stiffness and load terms into the shared global arrays.
        For ie = 1 To Me.elementlist.Count
            Me.elementlist(ie - 1).AddStiffnessToGlobalMatrix(Me.Koverall)
            Me.elementlist(ie - 1).AddLoadToGlobalLoadMatrix(Me.Foverall)
        Next

        ''Constraint description
        Dim ReNumbering(Me.nodelist.Count * 3) As Integer
        Dim NumFixedNodes As Integer
        Dim NumFreeNodes As Integer

        Me.renumberDefinition(Me.nodelist, ReNumbering, NumFixedNodes, NumFreeNodes)


        ''solve Equation Systems
        Dim K(Me.nodelist.Count * 3, Me.nodelist.Count * 3) As Single
        Dim f(Me.nodelist.Count * 3, 1) As Single
        ' Reorders rows and columns so that rows 1..NumFree are free DOFs and the rest are fixed.
        ' Example: with two nodes and node 1 fully fixed, ReNumbering(1..3) = 4,5,6 and
        ' ReNumbering(4..6) = 1,2,3, so K(1,1) is Koverall(4,4).
        For ii = 1 To (Me.nodelist.Count * 3)
            For jj = 1 To (Me.nodelist.Count * 3)
                K(ii, jj) = Me.Koverall(ReNumbering(ii), ReNumbering(jj))
            Next
            f(ii, 1) = Me.Foverall(ReNumbering(ii), 1)
        Next

        ' KBound takes the load entries at the fixed DOFs, and Fbound takes those at the free
        ' DOFs.
        Dim KBound As Single(,) = MatrixMod.MatrixRange(f, NumFreeNodes + 1, NumFreeNodes + NumFixedNodes, 1, 1)
        Dim Fbound As Single(,) = MatrixMod.MatrixRange(f, 1, NumFreeNodes, 1, 1)

        ' Kinv is the free-free stiffness block; KSBval is fixed rows against free columns.
        Dim Kinv As Single(,) = MatrixMod.MatrixRange(K, 1, NumFreeNodes, 1, NumFreeNodes)
        Dim KSBval As Single(,) = MatrixMod.MatrixRange(K, NumFreeNodes + 1, NumFreeNodes + NumFixedNodes, 1, NumFreeNodes)

        'CHOLESKY DECOMPOSITION 

        Dim Uu As Single(,) = linearSystemMod.CholeskyDecomposition(Kinv, Fbound)

        ' The reaction at each fixed DOF is the coupling stiffness times the free displacements,
        ' minus the load applied directly at that DOF.
        Me.Reactions = MatrixMod.diffMatrix(MatrixMod.multiplyMatrix(KSBval, Uu), KBound) 'per controllare

        ' Free results are scattered back to global numbering. Fixed DOFs stay at zero, so
        ' supports act as zero prescribed displacement.
        Dim Unodal(NumFreeNodes + NumFixedNodes, 1) As Single
        For ii = 1 To NumFreeNodes
            Unodal(ReNumbering(ii), 1) = Uu(ii, 1)
        Next

        'PostProcessing elements

        For ie = 1 To Me.elementlist.Count
            Me.elementlist(ie - 1).updateElements(Unodal)
        Next

    End Sub

    ''' <summary>
    ''' Writes the model as text files, runs the engine, then reads reactions and displacements. If
    ''' the engine's exit code is not -1, it returns False before any result is read.
    ''' </summary>
    Public Function SolvePLastic()
        ''un metodo che crea i files di imput ed esegue 
        Dim manuscriptfolder As String = ModMain.FEMsolutionsDirectory + "FrameAnalysis\model"
        Dim resultsmanuscriptfolder As String = ModMain.FEMsolutionsDirectory + "FrameAnalysis\results"
        Dim resultsfolder As String = ModMain.FEMsolutionsDirectory + "FrameAnalysis\"
        Dim FEMfolder As String = ModMain.ParentDirectory + ModMain.FEMengineDirectory

        ''1) 
        If Not Directory.Exists(manuscriptfolder) Then
            Directory.CreateDirectory(manuscriptfolder)
        End If
        If Not Directory.Exists(resultsmanuscriptfolder) Then
            Directory.CreateDirectory(resultsmanuscriptfolder)
        End If

        ''2 create manuscripts 
        ''nodes manuscript
        Dim url = manuscriptfolder + "\nodes.txt"
        Using sw As StreamWriter = New StreamWriter(url)
            For ii = 0 To Me.nodelist.Count - 1
                ' Each line is id, x, y and a constant 3 written for every node.
                sw.WriteLine(Me.nodelist(ii).id & " " & Me.nodelist(ii).x & " " & Me.nodelist(ii).y & " " & 3) 'NodesNumber & Property  
            Next

        End Using

        ''elements manuscript 
        url = manuscriptfolder + "\elements.txt"
        'loadpoint number
        Dim LPN As Integer = Me.nodelist.Count + 1

        Using sw As StreamWriter = New StreamWriter(url)

            ' Elements and springs go into the same file, and springs refer to the duplicated node
            ' ids created by AddNewElementsPLastic.
            For ii = 0 To Me.elementlist.Count - 1
                Me.elementlist(ii).record(sw)
            Next
            For ii = 0 To Me.springlist.Count - 1
                Me.springlist(ii).record(sw)
            Next
        End Using


        ''Constraint description
        url = manuscriptfolder + "\constraints.txt"

        Using sw As StreamWriter = New StreamWriter(url)
            For i = 0 To Me.nodelist.Count - 1
                ' Only nodes with at least one fixed component are written, with each flag
                ' converted to 1 or 0.
                If Me.nodelist(i).fixedUx Or Me.nodelist(i).fixedUy Or Me.nodelist(i).fixedRz Then 'fix vertical and horizontal displ                                  
                    sw.WriteLine(Me.nodelist(i).id & " " & Convert.ToInt32(Me.nodelist(i).fixedUx) & " " & Convert.ToInt32(Me.nodelist(i).fixedUy) & " " & Convert.ToInt32(Me.nodelist(i).fixedRz))

                End If
            Next
        End Using

        ''loadManuscript
        url = manuscriptfolder + "\loads.txt"
        ' Written empty; element loads are written into stages.txt instead.
        Using sw As StreamWriter = New StreamWriter(url)
        End Using

        ' Materials  created but not necessary 
        url = manuscriptfolder + "\materials.txt"
        Using sw As StreamWriter = New StreamWriter(url)

        End Using

        ''flow stage manuscript
        url = manuscriptfolder + "\flowstages.txt"
        Using sw As StreamWriter = New StreamWriter(url)
            sw.WriteLine("waterRo*g " & 9.81)
            sw.WriteLine("stage " & 0) 'stage & ID
            sw.WriteLine("Dry")
        End Using

        ''stages manuscript
        url = manuscriptfolder + "\stages.txt"
        Using sw As StreamWriter = New StreamWriter(url)
            ' A stage header line comes first, followed by each element's load records and each
            ' spring's stage record.
            sw.WriteLine("stage " & 0 & " tol " & 0.01 & " substeptol " & 0.01 & " substepdist " & 1) 'probably data for the solution of the stage 
            For ii = 0 To Me.elementlist.Count - 1
                Me.elementlist(ii).recordLoads(sw)

            Next
            For ii = 0 To Me.springlist.Count - 1
                Me.springlist(ii).recordstage(sw)

            Next

        End Using


        ''run FEMengine
        Dim cluster = 4
        Dim pi As New ProcessStartInfo()
        ''invoca l'engine
        pi.FileName = FEMfolder + "FEMengine.exe"
        ' The arguments are the quoted model folder, the quoted results folder and the cluster
        ' count.
        pi.Arguments = """" & manuscriptfolder & """" & " " & """" & resultsmanuscriptfolder & """" & " " & cluster

        pi.WorkingDirectory = resultsfolder
        pi.WindowStyle = ProcessWindowStyle.Hidden
        Dim process As System.Diagnostics.Process = System.Diagnostics.Process.Start(pi)
        ' Blocks until the engine finishes, so the result files are complete before reading.
        process.WaitForExit()
        Dim exitCode As Integer = process.ExitCode
        process.Dispose()
        ''crash error

        If exitCode <> -1 Then
            Return False
        End If

        'After run postprocessing

        ''post processing reactions (Just a temporary output for the reactions) 
        Dim ReNumbering(Me.nodelist.Count * 3) As Integer
        Dim NumFixedNodes As Integer
        Dim NumFreeNodes As Integer
        Me.renumberDefinition(Me.nodelist, ReNumbering, NumFixedNodes, NumFreeNodes)
        ReDim Me.Reactions(NumFixedNodes, 1)
        Dim url1 = resultsmanuscriptfolder + "/OUTreactions" & 0 & ".txt"
        Dim sr As New StreamReader(url1)
        Dim ln As Integer = 1
        Dim line() As String
        ' Expects one line per node in nodelist order, with Ux, Uy and Rz reactions in columns
        ' 1–3. Only fixed components are kept, which matches the node-by-node, Ux-Uy-Rz order of
        ' renumberDefinition's fixed section.
        For ii = 0 To Me.nodelist.Count - 1
            line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If Me.nodelist(ii).fixedUx Then
                Me.Reactions(ln, 1) = line(1)
                ln = ln + 1
            End If
            If Me.nodelist(ii).fixedUy Then
                Me.Reactions(ln, 1) = line(2)
                ln = ln + 1
            End If
            If Me.nodelist(ii).fixedRz Then
                Me.Reactions(ln, 1) = line(3)
                ln = ln + 1
            End If

        Next
        sr.Close()
        ''post processing displacements 
        url1 = resultsmanuscriptfolder + "/OUTdisp" & 0 & ".txt"

        Dim Disp(Me.nodelist.Count * 3, 1) As Single

        sr = New StreamReader(url1)
        For ii = 0 To Me.nodelist.Count - 1
            line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ' Disp is filled directly in global numbering (3·ii + 1…), unlike the elastic path,
            ' which maps through ReNumbering.
            Disp(3 * ii + 1, 1) = line(0)
            Disp(3 * ii + 2, 1) = line(1)
            Disp(3 * ii + 3, 1) = line(2)
        Next
        sr.Close()
        For ie = 1 To Me.elementlist.Count
            Me.elementlist(ie - 1).updateElementsFEM(Disp)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds a permutation where ReNumbering(new) = old global DOF, with a first pass for free
    ''' DOFs and a second for fixed ones. Example: node 1 fixed in Ux only and node 2 free gives
    ''' 2,3,4,5,6 then 1, so NumFree = 5 and NumFixed = 1.
    ''' </summary>
    Public Sub renumberDefinition(ByRef nodelist, ByRef ReNumbering, ByRef NumFixed, ByRef NumFree)

        Dim ln As Integer = 1
        For ino As Integer = 1 To nodelist.Count
            If Not nodelist(ino - 1).fixedUx Then
                ReNumbering(ln) = (ino - 1) * 3 + 1
                ln = ln + 1

            End If
            If Not nodelist(ino - 1).fixedUy Then
                ReNumbering(ln) = (ino - 1) * 3 + 2
                ln = ln + 1

            End If
            If Not nodelist(ino - 1).fixedRz Then
                ReNumbering(ln) = (ino - 1) * 3 + 3
                ln = ln + 1

            End If
        Next

        NumFree = ln - 1
        For ino As Integer = 1 To nodelist.Count
            If nodelist(ino - 1).fixedUx Then
                ReNumbering(ln) = (ino - 1) * 3 + 1
                ln = ln + 1

            End If
            If nodelist(ino - 1).fixedUy Then
                ReNumbering(ln) = (ino - 1) * 3 + 2
                ln = ln + 1

            End If
            If nodelist(ino - 1).fixedRz Then
                ReNumbering(ln) = (ino - 1) * 3 + 3
                ln = ln + 1

            End If
        Next

        NumFixed = ln - 1 - NumFree

    End Sub


    Public Sub exportStiffnessMatrix(url, ByRef K)
        ' Uses legacy file number 1, so no other file may hold that number during the export.
        FileOpen(1, url & "\K.txt", OpenMode.Output)
        Dim line As String

        ' Starts at 1 to skip the unused index 0, and writes each matrix row as space-separated
        ' values into K.txt inside folder url.
        For i = 1 To UBound(K)
            line = ""
            For j = 1 To UBound(K, 2)
                line = line + " " & K(i, j)
            Next
            PrintLine(1, line)
        Next

        FileClose(1)

    End Sub

End Class
Public Class FemNode
    Public id As Integer
    Public x As Single
    Public y As Single
    Public fixedUx As Boolean = False
    Public fixedUy As Boolean = False
    Public fixedRz As Boolean = False

    ''' <summary>
    ''' Replaces all three flags, so a later call fully overrides an earlier one.
    ''' </summary>
    Public Sub fix(ByVal FixUx As Boolean, ByVal FixUy As Boolean, ByVal FixRz As Boolean)

        Me.fixedUx = FixUx
        Me.fixedUy = FixUy
        Me.fixedRz = FixRz
    End Sub

End Class
