' Builds the load combinations for one support at one stage, and rebuilds the project tree view
' shown to the user. Update_TreeALL passes the project-wide design sections, soils and borings to
' Update_GenTree, which clears and refills the chosen root groups. For each design section and
' stage it calls Update_GenTreeStageAssumptions, which asks the Get_*StageTreeText functions for
' one line per pile, surcharge or line load that changes state at that stage. The tree code
' reaches nodes only by position, so these methods rely on the same root order (0 sections, 1
' soils, 2 borings, 3 helical anchors) and the same fixed order of child groups under each
' section; LangNumber = 1 selects Italian labels and any other value English.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Localization
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting.Native.Extension
Imports DevExpress.XtraReports.UI
Imports HelixPile.MOD_LimitStates
Imports HelixPile.ModMain
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports MathNet.Numerics
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.LookAndFeel
Imports System.Linq
Imports DevExpress.XtraGrid
Imports HelixPile.UITypeEditorsClass
Imports DevExpress.Data.Filtering

Partial Module MOD_DesignSection
    ''' <summary>
    ''' Fills parallel arrays with the axial force, shear and moment of each load combination for
    ''' support SP at stage iST, scaling forces by ConvF and moments by ConvM. Only NA1, VX1 and MX1
    ''' receive values; VY1, MYY1 and MT1 stay at zero. When the support is inactive at this stage,
    ''' every entry stays zero.
    ''' </summary>
    Public Sub DetermineSlabSupportCombinations(ByRef SP As Support, ByRef iST As Integer, ByRef NA1() As Double, ByRef VX1() As Double, ByRef VY1() As Double, ByRef MX1() As Double, ByRef MYY1() As Double, ByRef MT1() As Double, ByRef ConvM As Double, ByRef ConvF As Double, UseFE As Boolean)
        ' Nine combinations (indices 0 to 8) are written for an active support; UseFE adds two
        ' more, giving upper bound 10.
        Dim CMB As Integer = 8
        If UseFE Then
            CMB = 10
        End If


        Dim uk As Double = SP.uBottom(iST)
        Dim newIndex As Integer
        ' ReDim without Preserve creates fresh zero-filled arrays of CMB + 1 entries, and because
        ' the parameters are ByRef the caller's variables now refer to these new arrays, so
        ' anything passed in is discarded.
        ReDim NA1(CMB), VX1(CMB), VY1(CMB), MX1(CMB), MYY1(CMB), MT1(CMB)
        If SP.IsActive(iST) Then
            'LC..
            newIndex = 0
            ' Combinations come in three groups of three, one group per moment/shear pair (centre,
            ' L, R), and inside each group the axial force steps through 0, Fx and Fx times
            ' FS_ULT; e.g. Fx = 100, FS_ULT = 2, ConvF = 1 gives NA1 = 0, 100, 200 at indices 0,
            ' 1, 2.
            NA1(newIndex) = 0.0  'combination 1 concentric loads gamma g=1, q=0, gamma uk max
            ' A NaN centre moment is written back as 0 into the support itself, so it persists
            ' after this call and the centre and UseFE combinations get a finite moment.
            If Double.IsNaN(SP.MCFactored(iST)) Then SP.MCFactored(iST) = 0
            MX1(newIndex) = SP.MCFactored(iST) * ConvM
            VX1(newIndex) = 0.0

            newIndex += 1
            NA1(newIndex) = SP.Fx(iST) * ConvF
            MX1(newIndex) = SP.MCFactored(iST) * ConvM
            VX1(newIndex) = 0.0

            newIndex += 1
            NA1(newIndex) = SP.Fx(iST) * SP.FS_ULT(iST) * ConvF
            MX1(newIndex) = SP.MCFactored(iST) * ConvM
            VX1(newIndex) = 0.0


            newIndex += 1
            ' Left-side group, indices 3 to 5, with the same three axial levels.
            NA1(newIndex) = 0.0  'LC L gamma g=1, q=0, gamma uk max, gamma VA=max
            MX1(newIndex) = SP.MLfactored(iST) * ConvM
            VX1(newIndex) = SP.VLfactored(iST) * ConvF

            newIndex += 1
            NA1(newIndex) = SP.Fx(iST) * ConvF
            MX1(newIndex) = SP.MLfactored(iST) * ConvM
            VX1(newIndex) = SP.VLfactored(iST) * ConvF

            newIndex += 1
            NA1(newIndex) = SP.Fx(iST) * SP.FS_ULT(iST) * ConvF
            MX1(newIndex) = SP.MLfactored(iST) * ConvM
            VX1(newIndex) = SP.VLfactored(iST) * ConvF

            newIndex += 1
            ' Right-side group, indices 6 to 8.
            NA1(newIndex) = 0.0 'LC R gamma g=1, q=0, gamma uk max, gamma VA=max
            MX1(newIndex) = SP.MRfactored(iST) * ConvM
            VX1(newIndex) = SP.VRfactored(iST) * ConvF

            newIndex += 1
            NA1(newIndex) = SP.Fx(iST) * ConvF
            MX1(newIndex) = SP.MRfactored(iST) * ConvM
            VX1(newIndex) = SP.VRfactored(iST) * ConvF

            newIndex += 1
            NA1(newIndex) = SP.Fx(iST) * SP.FS_ULT(iST) * ConvF
            MX1(newIndex) = SP.MRfactored(iST) * ConvM
            VX1(newIndex) = SP.VRfactored(iST) * ConvF

            uk = SP.uBottom(iST)

            If UseFE Then
                newIndex += 1
                ' Indices 9 and 10 pair the ReturnFmax and ReturnFmin values, each times FS_ULT,
                ' with the centre moment and no shear.
                NA1(newIndex) = SP.ReturnFmax(iST, True) * SP.FS_ULT(iST) * ConvF
                MX1(newIndex) = SP.MCFactored(iST) * ConvM
                VX1(newIndex) = 0.0 'LC Fmax gamma g=1, q=0, gamma uk max
                newIndex += 1
                NA1(newIndex) = SP.ReturnFmin(iST) * SP.FS_ULT(iST) * ConvF
                MX1(newIndex) = SP.MCFactored(iST) * ConvM
                VX1(newIndex) = 0.0 'LC Fmin gamma g=1, q=0, gamma uk max
            End If


        End If

        Exit Sub
 
    End Sub

    ''' <summary>
    ''' Refreshes the tree from the global Project3D data. Any exception from the rebuild is caught
    ''' and dropped here, so callers get no error back.
    ''' </summary>
    Public Sub Update_TreeALL(ByRef TR As TreeView, UpdateALL As Boolean, updateItem1 As Integer, ByRef ExpandItem1 As Boolean)
        Try
            Update_GenTree(TR, Project3D.DesignSections, Project3D.Soils, Project3D.Borings, UpdateALL, updateItem1, ExpandItem1)
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Rebuilds the children of the selected root groups of TR from DS, SL, MyB and the global
    ''' HelicalAnchors array. UpdateItem1 codes do not match root positions: code 1 (borings)
    ''' refills root node 2 and code 2 (soils) refills root node 1. Each group sits in its own Try,
    ''' so a failure in one group still lets the later groups be rebuilt.
    ''' </summary>
    Public Sub Update_GenTree(ByRef TR As TreeView, ByRef DS() As DesignSection, ByRef SL As List(Of Soil), ByRef MyB As List(Of Boring), UpdateALL As Boolean, UpdateItem1 As Integer, ExpandItem1 As Boolean)

        'UpdateItem1 = 0 design sections
        'UpdateItem1 = 1 borings
        'UpdateItem1 = 2 soils
        'UpdateItem1 = 3 helical anchors

        Dim nF, ns, ni, ik, CN As Integer
        Dim TXT1, TXT2 As String
        Try

            nF = DS.GetUpperBound(0)
            ik = 0 'DESIGN SECTIONS

            If UpdateALL Or UpdateItem1 = 0 Then 'Design Sections
                ' Section nodes are recreated from scratch, so each section's node index equals
                ' the loop counter ns.
                TR.Nodes(ik).Nodes.Clear()
                For ns = 0 To nF

                    TR.Nodes(ik).Nodes.Add(DS(ns).Name)
                    ' The root image is copied first and then replaced by image 5 once the stages
                    ' group exists.
                    CN = TR.Nodes(ik).ImageIndex
                    TR.Nodes(ik).Nodes(ns).ImageIndex = CN
                    TR.Nodes(ik).Nodes(ns).SelectedImageIndex = CN

                    'Stages
                    Dim maxSTX As Integer = DS(ns).Stages.Count - 1
                    ' The count shown is Stages.Count - 1, one less than the stage nodes added
                    ' below: with 4 stages the label reads 3 and nodes 0 to 3 are added.
                    If LangNumber = 1 Then
                        TXT1 = CStr(DS(ns).Stages.Count - 1) & " fasi"
                    Else
                        TXT1 = CStr(DS(ns).Stages.Count - 1) & " stages"
                    End If

                    ' The four groups under each section are added in a fixed order (0 stages, 1
                    ' piles, 2 axial loads, 3 pile caps), and later code, including
                    ' Update_GenTreeStageAssumptions, reaches them by these positions.
                    TR.Nodes(ik).Nodes(ns).Nodes.Add(TXT1)
                    TR.Nodes(ik).Nodes(ns).Nodes(0).ImageIndex = 30
                    TR.Nodes(ik).Nodes(ns).Nodes(0).SelectedImageIndex = 30
                    TR.Nodes(ik).Nodes(ns).ImageIndex = 5
                    TR.Nodes(ik).Nodes(ns).SelectedImageIndex = 5
                    Try
                        For StX = 0 To maxSTX
                            ' A stage named with a single space gets a default name, and the new
                            ' name is stored in the stage itself, not just in the tree.
                            If DS(ns).Stages(StX).Name = " " Then
                                If LangNumber = 1 Then
                                    DS(ns).Stages(StX).Name = "Fase " & StX
                                Else : DS(ns).Stages(StX).Name = "Stage " & StX
                                End If
                            End If
                            TXT1 = CStr(StX) & ": " & DS(ns).Stages(StX).Name
                            TR.Nodes(ik).Nodes(ns).Nodes(0).Nodes.Add(TXT1)
                            TR.Nodes(ik).Nodes(ns).Nodes(0).Nodes(StX).ImageIndex = 30
                            TR.Nodes(ik).Nodes(ns).Nodes(0).Nodes(StX).SelectedImageIndex = 30
                            ' Relies on the stage node just added sitting at position StX, which
                            ' holds because the stages group was empty before this loop.
                            Update_GenTreeStageAssumptions(ns, StX, DS, TR)
                        Next

                    Catch ex As Exception

                    End Try

                    'piles
                    If LangNumber <> 1 Then
                        TXT1 = "Piles"
                    Else
                        TXT1 = "Pilastri"
                    End If

                    TR.Nodes(ik).Nodes(ns).Nodes.Add(TXT1)
                    TR.Nodes(ik).Nodes(ns).Nodes(1).ImageIndex = 18
                    TR.Nodes(ik).Nodes(ns).Nodes(1).SelectedImageIndex = 18

                    Try
                        For nPlasti = 0 To DS(ns).PileSupports.Count - 1
                            TXT2 = ""
                            CN = TR.Nodes(ik).Nodes(ns).Nodes(1).ImageIndex
                            ' Pile label: index and pile elevation Z rounded to 2 decimals.
                            TXT1 = CStr(nPlasti) & ": Z= " & Math.Round(DS(ns).PileSupports(nPlasti).MyPile.Z, 2) & TXT2
                            TR.Nodes(ik).Nodes(ns).Nodes(1).Nodes.Add(TXT1)
                            TR.Nodes(ik).Nodes(ns).Nodes(1).Nodes(nPlasti).ImageIndex = CN
                            TR.Nodes(ik).Nodes(ns).Nodes(1).Nodes(nPlasti).SelectedImageIndex = CN
                        Next
                    Catch ex As Exception

                    End Try
                    'Axial pile loads

                    If LangNumber <> 1 Then
                        TXT1 = "Axial pile loads"
                    Else
                        TXT1 = "Carichi"
                    End If
                    TR.Nodes(ik).Nodes(ns).Nodes.Add(TXT1)
                    CN = 22
                    TR.Nodes(ik).Nodes(ns).Nodes(2).ImageIndex = CN
                    TR.Nodes(ik).Nodes(ns).Nodes(2).SelectedImageIndex = CN

                    Try
                        For nPlasti = 0 To DS(ns).PileSupports.Count - 1
                            ' Only the first entry of each load array is shown. Compression is
                            ' clipped at zero, and tension is shown as the magnitude of its
                            ' negative part: TotalLoadZcomp(0) = -5 shows 0, TotalLoadZtension(0)
                            ' = -12.3 shows 12.3, and a positive tension value shows 0.
                            TXT1 = CStr(nPlasti) & ": " & "Fcomp= " & Math.Round(Math.Max(DS(ns).PileSupports(nPlasti).MyLoads.TotalLoadZcomp(0), 0), 2) & GeneralInfo.UnitF &
                                ", Ftension= " & Math.Round(Math.Abs(Math.Min(DS(ns).PileSupports(nPlasti).MyLoads.TotalLoadZtension(0), 0)), 2) & GeneralInfo.UnitF
                            CN = 22
                            TR.Nodes(ik).Nodes(ns).Nodes(2).Nodes.Add(TXT1)
                            TR.Nodes(ik).Nodes(ns).Nodes(2).Nodes(nPlasti).ImageIndex = CN
                            TR.Nodes(ik).Nodes(ns).Nodes(2).Nodes(nPlasti).SelectedImageIndex = CN
                        Next
                    Catch ex As Exception

                    End Try

                    'pile caps
                    TXT1 = "Pile caps"
                    ' The caps label is English in both languages.
                    TR.Nodes(ik).Nodes(ns).Nodes.Add(TXT1)
                    TR.Nodes(ik).Nodes(ns).Nodes(3).ImageIndex = 10
                    TR.Nodes(ik).Nodes(ns).Nodes(3).SelectedImageIndex = 10
                    Try
                        ' The counter starts at -1 and is bumped before use, so node indexes run
                        ' from 0 while the visible numbering (nPileCap + 1) starts at 1.
                        Dim nPileCap As Integer = -1
                        For Each F1 In DS(ns).Footings
                            nPileCap += 1
                            TXT2 = ""
                            ' Cap nodes take the image of the piles group (child 1), not of the
                            ' caps group.
                            CN = TR.Nodes(ik).Nodes(ns).Nodes(1).ImageIndex
                            TXT1 = CStr(nPileCap + 1) & ": " & F1.Name
                            TR.Nodes(ik).Nodes(ns).Nodes(3).Nodes.Add(TXT1)
                            TR.Nodes(ik).Nodes(ns).Nodes(3).Nodes(nPileCap).ImageIndex = CN
                            TR.Nodes(ik).Nodes(ns).Nodes(3).Nodes(nPileCap).SelectedImageIndex = CN
                            Dim nPile As Integer = -1
                            For Each FP In F1.Piles
                                nPile += 1
                                ' Pile positions inside a cap are shown to 3 decimals, with
                                ' numbering from 1.
                                TXT1 = "Pile " & nPile + 1 & ": " & FP.GetPileName & ", @ x= " & Math.Round(FP.MyPile.X, 3) & ", y= " & Math.Round(FP.MyPile.Y, 3)
                                TR.Nodes(ik).Nodes(ns).Nodes(3).Nodes(nPileCap).Nodes.Add(TXT1)
                                TR.Nodes(ik).Nodes(ns).Nodes(3).Nodes(nPileCap).Nodes(nPile).ImageIndex = 18
                                TR.Nodes(ik).Nodes(ns).Nodes(3).Nodes(nPileCap).Nodes(nPile).SelectedImageIndex = 18
                            Next FP
                        Next F1

                    Catch ex As Exception

                    End Try

                Next

            End If
        Catch ex As Exception

        End Try

        Try
            ' Borings live under root node 2 although they are selected with UpdateItem1 = 1.
            ik = 2 'BORINGS
            If UpdateALL Or UpdateItem1 = 1 Then
                Try
                    TR.Nodes(ik).Nodes.Clear()
                Catch ex As Exception

                End Try
                Try

                    ns = MyB.Count - 1 'numero di sondaggi
                    CN = TR.Nodes(ik).ImageIndex
                    ' The loop starts at 1, so list entry 0 never appears, and boring ni goes to
                    ' node ni - 1; with three borings in the list, two nodes are shown, numbered 1
                    ' and 2.
                    For ni = 1 To ns
                        TXT1 = CStr(ni) & ": " & MyB(ni).Name

                        TR.Nodes(ik).Nodes.Add(TXT1)
                        TR.Nodes(ik).Nodes(ni - 1).ImageIndex = CN
                        TR.Nodes(ik).Nodes(ni - 1).SelectedImageIndex = CN
                    Next
                Catch ex As Exception

                End Try
            End If


        Catch ex As Exception

        End Try

        Try
            ' Soils live under root node 1, selected by UpdateItem1 = 2.
            ik = 1 'Soils
            If UpdateALL Or UpdateItem1 = 2 Then
                Try
                    TR.Nodes(ik).Nodes.Clear()
                Catch ex As Exception

                End Try
                Try
                    ns = SL.Count - 1
                    CN = TR.Nodes(ik).ImageIndex
                    ' As with borings, entry 0 of the list is skipped.
                    For ni = 1 To ns
                        TXT2 = ""
                        ' A description equal to a single space counts as none and adds no
                        ' parenthesis.
                        If SL(ni).Description <> " " Then TXT2 = " (" & SL(ni).Description & ")"
                        TXT1 = CStr(ni) & ": " & SL(ni).Name & TXT2
                        TR.Nodes(ik).Nodes.Add(TXT1)
                        TR.Nodes(ik).Nodes(ni - 1).ImageIndex = CN
                        TR.Nodes(ik).Nodes(ni - 1).SelectedImageIndex = CN
                    Next
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try

        Try
            If UpdateALL Or UpdateItem1 = 3 Then 'helical anchors
                ik = 3
                Try
                    TR.Nodes(ik).Nodes.Clear()
                Catch ex As Exception

                End Try


                Try
                    ' The helical anchor array is read from index 0, so here the node index equals
                    ' the array index.
                    ns = HelicalAnchors.GetUpperBound(0)
                    CN = TR.Nodes(ik).ImageIndex

                    For ni = 0 To ns
                        TXT1 = CStr(ni) & ": " & HelicalAnchors(ni).Name
                        TR.Nodes(ik).Nodes.Add(TXT1)
                        TR.Nodes(ik).Nodes(ni).ImageIndex = CN
                        TR.Nodes(ik).Nodes(ni).SelectedImageIndex = CN
                    Next
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the children of stage node i1 of design section i: an assumptions line, a water
    ''' line, then one line per pile, surcharge and line load that is added or removed at this
    ''' stage. Each child gets a Tag made of a prefix and an index (ST_, WAT_, SP_, SUR_, LLOAD_)
    ''' telling what it stands for. The path TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1) relies on the
    ''' section and stages layout built by Update_GenTree.
    ''' </summary>
    Public Sub Update_GenTreeStageAssumptions(ByRef i As Integer, ByRef i1 As Integer, ByRef DS() As DesignSection, ByRef TR As TreeView)
        Dim nP, n, ik As Integer
        Dim ST As Stage
        Dim TXT1 As String

        Try
            ' Children are removed from last to first so that the indexes still to be visited do
            ' not shift.
            For n = TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Count - 1 To 0 Step -1
                TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(n).Remove()
            Next
        Catch ex As Exception

        End Try
        ST = DS(i).Stages(i1)
        TXT1 = GET_ClassicalAssumptions(ST, " ")

        ' With the stage node emptied, the assumptions line becomes child 0 and the water line
        ' child 1, which the fixed indexes below rely on.
        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Add(TXT1)
        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(0).ImageIndex = 46
        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(0).SelectedImageIndex = 46
        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(0).Tag = "ST_" & i1

        ' The water image is 46 plus an offset by mode: 47 hydrostatic, 48 1D flow, 49 flow net,
        ' 50 user.
        Dim VisImageINDEX As Integer = 46
        'water
        Select Case DS(i).Stages(i1).Water.Mode

            Case WaterModes.Hydrostatic
                If LangNumber <> 1 Then
                    TXT1 = "Hydrostatic: "
                Else : TXT1 = "Idrostatico"
                End If
                VisImageINDEX += 1
            Case WaterModes.SimpleFlow
                If LangNumber <> 1 Then
                    TXT1 = "1D Flow: "
                Else
                    TXT1 = "Flusso 1D: "
                End If
                VisImageINDEX += 2
            Case WaterModes.FlowNet
                If LangNumber <> 1 Then
                    TXT1 = "Flow net: "
                Else
                    TXT1 = "Flusso 2D: "
                End If
                VisImageINDEX += 3
            Case WaterModes.WaterUser
                If LangNumber <> 1 Then
                    TXT1 = "Water User: "
                Else : TXT1 = "Utente: "
                End If
                VisImageINDEX += 4
        End Select

        TXT1 = TXT1 & " Elev.= " & Math.Round(DS(i).Stages(i1).Water.Z, 2)

        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Add(TXT1)
        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(1).ImageIndex = VisImageINDEX
        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(1).SelectedImageIndex = VisImageINDEX
        ' Unlike ST_, the water tag is the constant WAT_0 and does not carry the stage index.
        TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(1).Tag = "WAT_0"

        'PILASTI
        Try
            For nP = 0 To DS(i).PileSupports.Count - 1
                TXT1 = ""
                TXT1 = Get_SupportStageTreeText(i, i1, nP, DS)
                ' An empty result means the pile does not change state at this stage, so no node
                ' is added.
                If TXT1 <> "" Then
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Add(TXT1)
                    VisImageINDEX = 0
                    ' A removed pile gets image 0, and an active one gets 51 plus the pile type,
                    ' e.g. type 2 gives image 53.
                    If DS(i).PileSupports(nP).MyPile.IsActive(i1) Then VisImageINDEX = 51 + DS(i).PileSupports(nP).MyPile.Type
                    ' Nodes are only appended, so the new node is the last child.
                    ik = TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Count - 1
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).ImageIndex = VisImageINDEX
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).SelectedImageIndex = VisImageINDEX
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).Tag = "SP_" & nP
                    TXT1 = ""
                End If
            Next
        Catch ex As Exception

        End Try


        'surcharge
        Try
            ' Get_SurchargeStageTreeText has no Try of its own, so an exception there ends this
            ' loop and the remaining surcharges of this stage get no node.
            For nS = 0 To DS(i).Surcharges.Count - 1
                TXT1 = ""
                TXT1 = Get_SurchargeStageTreeText(i, i1, nS, DS)
                If TXT1 <> "" Then
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Add(TXT1)
                    VisImageINDEX = 0
                    ' Active surcharges show 58 when on the wall and 57 otherwise; a removal shows
                    ' 0.
                    If DS(i).Surcharges(nS).Q(i1).IsActive Then
                        If DS(i).Surcharges(nS).IsOnWall Then
                            VisImageINDEX = 58
                        Else : VisImageINDEX = 57
                        End If
                    End If
                    ik = TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Count - 1
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).ImageIndex = VisImageINDEX
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).SelectedImageIndex = VisImageINDEX
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).Tag = "SUR_" & nS
                    TXT1 = ""
                End If
            Next
        Catch ex As Exception

        End Try

        'linear loads
        Try
            For nl = 0 To DS(i).LineLoads.Count - 1
                TXT1 = ""
                TXT1 = Get_LineLoadStageTreeText(i, i1, nl, DS)
                If TXT1 <> "" Then
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Add(TXT1)
                    VisImageINDEX = 0
                    ' Line loads follow the same scheme with 60 on the wall and 59 otherwise.
                    If DS(i).LineLoads(nl).IsActive(i1) Then
                        If DS(i).LineLoads(nl).IsOnWall Then
                            VisImageINDEX = 60
                        Else
                            VisImageINDEX = 59
                        End If
                    End If
                    ik = TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes.Count - 1
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).ImageIndex = VisImageINDEX
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).SelectedImageIndex = VisImageINDEX
                    TR.Nodes(0).Nodes(i).Nodes(0).Nodes(i1).Nodes(ik).Tag = "LLOAD_" & nl
                    TXT1 = ""
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns an add or remove line for pile support i6 only when its active state at stage i1
    ''' differs from stage i1 - 1; at stage 0 an active pile counts as added. For IsActive = False,
    ''' True, True, False over stages 0 to 3 it gives nothing, Add, nothing, Remove.
    ''' </summary>
    Public Function Get_SupportStageTreeText(ByRef i As Integer, ByRef i1 As Integer, ByRef i6 As Integer, ByRef DS() As DesignSection) As String
        Dim TXT1 As String = ""
        Try
            If i1 = 0 Then
                If DS(i).PileSupports(i6).MyPile.IsActive(i1) Then
                    TXT1 = "Add pile: " & i6 & ", EL= " & Math.Round(DS(i).PileSupports(i6).MyPile.Z, 3)
                End If
            Else
                TXT1 = ""
                If DS(i).PileSupports(i6).MyPile.IsActive(i1) <> DS(i).PileSupports(i6).MyPile.IsActive(i1 - 1) Then
                    If DS(i).PileSupports(i6).MyPile.IsActive(i1) Then
                        TXT1 = "Add pile: " & i6 & ", EL= " & Math.Round(DS(i).PileSupports(i6).MyPile.Z, 3)
                    Else : TXT1 = "Remove pile: " & i6 & ", EL= " & Math.Round(DS(i).PileSupports(i6).MyPile.Z, 3)
                    End If
                End If
            End If

        Catch ex As Exception

        End Try


        ' With an empty TXT1 the function ends without Return and yields Nothing, which VB string
        ' comparison treats as equal to "", so the caller's TXT1 <> "" test skips it. An exception
        ' inside the Try also ends here with empty text.
        If TXT1 <> "" Then
            Return TXT1
        End If
    End Function
    ''' <summary>
    ''' Builds the same kind of water label as Update_GenTreeStageAssumptions, but with "Simple
    ''' flow" as the English text for SimpleFlow. The elevation part is always appended, so the
    ''' result is never empty.
    ''' </summary>
    Public Function Get_WaterStageTreeText(ByRef i As Integer, ByRef i1 As Integer, ByRef i6 As Integer, ByRef DS() As DesignSection) As String
        Dim TXT1 As String
        Dim VisImageINDEX = 46

        Select Case DS(i).Stages(i1).Water.Mode
            Case WaterModes.Hydrostatic
                If LangNumber <> 1 Then
                    TXT1 = "Hydrostatic: "
                Else
                    TXT1 = "Idrostatico: "
                End If
                VisImageINDEX += 1
            Case WaterModes.SimpleFlow
                If LangNumber <> 1 Then
                    TXT1 = "Simple flow: "
                Else
                    TXT1 = "Flusso 1D: "
                End If
                VisImageINDEX += 2
            Case WaterModes.FlowNet
                If LangNumber <> 1 Then
                    TXT1 = "Flow net: "
                Else
                    TXT1 = "Flusso 2D: "

                End If
                VisImageINDEX += 3
            Case WaterModes.WaterUser
                If LangNumber <> 1 Then
                    TXT1 = "Water User: "
                Else
                    TXT1 = "Utente: "
                End If
                VisImageINDEX += 4
        End Select
        TXT1 = TXT1 & " Elev.= " & Math.Round(DS(i).Stages(i1).Water.Z, 2)

        If TXT1 <> "" Then
            Return TXT1
        End If
    End Function
    ''' <summary>
    ''' Applies the same state-change rule as for piles to Q(i1).IsActive of surcharge i6. An added
    ''' surcharge shows its qZ1 and qX1 at stage i1 rounded to 3 decimals; a removal shows only the
    ''' index.
    ''' </summary>
    Public Function Get_SurchargeStageTreeText(ByRef i As Integer, ByRef i1 As Integer, ByRef i6 As Integer, ByRef DS() As DesignSection) As String
        Dim TXT1 As String

        ' At stage 0 with an inactive surcharge TXT1 is never assigned and stays Nothing, which
        ' the test below and the caller both treat as empty.
        If i1 = 0 Then
            If DS(i).Surcharges(i6).Q(i1).IsActive Then
                TXT1 = "ADD Surcharge: " & i6 & ", qZ= " & Math.Round(DS(i).Surcharges(i6).Q(i1).qZ1, 3) & " qX= " & Math.Round(DS(i).Surcharges(i6).Q(i1).qX1, 3)
            End If
        Else
            TXT1 = ""
            If DS(i).Surcharges(i6).Q(i1).IsActive <> DS(i).Surcharges(i6).Q(i1 - 1).IsActive Then
                If DS(i).Surcharges(i6).Q(i1).IsActive Then
                    TXT1 = "ADD Surcharge: " & i6 & ", qZ= " & Math.Round(DS(i).Surcharges(i6).Q(i1).qZ1, 3) & " qX= " & Math.Round(DS(i).Surcharges(i6).Q(i1).qX1, 3)
                Else : TXT1 = "REMOVE Surcharge: " & i6
                End If
            End If
        End If

        If TXT1 <> "" Then
            Return TXT1
        End If
    End Function

End Module
