' Builds string tables that summarize a footing's pile results for reporting, and builds and draws
' the footing's load graphics. The three table builders share one layout: the first index is the
' column and the second is the row, with titles in row 0, units or labels in row 1, and one pile
' per row from row 2 in Piles order. The two stage tables read results at stage index MyN, while
' the critical table reads per-pile values through methods that take no stage. updateLoadGrOb
' rebuilds the load graphic lists, scaling every arrow by the reciprocal of the largest force
' magnitude. drawLoadGraphics builds those lists on its first call and only redraws the stored
' objects after that.
Option Strict Off
Option Explicit On

Imports DeepEx
Imports DeepEx.MathAdditional
Imports DeepEx.Units

Imports System.Math

Imports HelixFramework
Imports HelixPile.Math_Additional
Imports HelixPile.ModBorings

Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Forms.Layout


Partial Module MOD_Footings

    Partial Public Class Footing

        'name (is ID)

        'PY coordinates

        'OFFSET from PY coordinates

        'shape index
        '1 = rectangle
        '2 = circle
        '3 = hexagon
        '4 = generic pile
        '5 = users perimeter

        'loads, size = n load cases

        'piles list

        'loading mode

        'real coordinates (for perimeters that are NOT usual)

        'stage summary of pile results
        Public Function GeneratePileStageSummary(ByRef MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)

            ' nPiles is the last pile index, so it is -1 when there are no piles and the function
            ' returns Nothing rather than a table holding only headers.
            Dim nPiles As Integer = Me.Piles.Count - 1
            Dim row As Integer = 0

            If nPiles < 0 Then Return Nothing

            ' Nine columns (0 to 8) and nPiles + 3 rows: two header rows plus one row per pile.
            ' For example, 4 piles give nPiles = 3 and rows 0 to 5.
            Dim table(8, nPiles + 2) As String

            'titles
            table(0, row) = "Pile"
            table(1, row) = "Axial"
            table(2, row) = "Fxx"
            table(3, row) = "Fyy"
            table(4, row) = "Mmax.xx"
            table(5, row) = "Mmax.yy"
            table(6, row) = Mod_Math.GREEK_DELTA & "z"
            table(7, row) = Mod_Math.GREEK_DELTA & "x"
            table(8, row) = Mod_Math.GREEK_DELTA & "y"

            'units
            row += 1
            table(0, row) = "Name"
            table(1, row) = "(" & MyI.UnitF & ")"
            table(2, row) = "(" & MyI.UnitF & ")"
            table(3, row) = "(" & MyI.UnitF & ")"
            table(4, row) = "(" & MyI.UnitM & ")"
            table(5, row) = "(" & MyI.UnitM & ")"
            table(6, row) = "(" & MyI.UnitD & ")"
            table(7, row) = "(" & MyI.UnitD & ")"
            table(8, row) = "(" & MyI.UnitD & ")"

            For i As Integer = 0 To nPiles
                row += 1
                table(0, row) = Me.Piles(i).MyPile.MyPile.Name
                ' The Axial column shows whichever of Fx and FxTension has the larger magnitude at
                ' this stage, keeping its sign, and a tie picks Fx. For example, Fx = 120 and
                ' FxTension = -150 shows -150.
                If Abs(Me.Piles(i).MyPile.MyRes.Fx(MyN)) >= Abs(Me.Piles(i).MyPile.MyRes.FxTension(MyN)) Then
                    table(1, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.Fx(MyN), MyI.RoundF))
                Else
                    table(1, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.FxTension(MyN), MyI.RoundF))
                End If
                ' Shears and displacements come from element 0 of PYpileRES for the stage, while
                ' the moments are the stage's Mxmax and Mymax. Forces and moments are rounded to
                ' RoundF digits and displacements to RoundDX digits.
                table(2, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressPoints(MyN).PYpileRES(0).VBOT_XX, MyI.RoundF))
                table(3, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressPoints(MyN).PYpileRES(0).VBOT_YY, MyI.RoundF))
                table(4, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressPoints(MyN).Mxmax, MyI.RoundF))
                table(5, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressPoints(MyN).Mymax, MyI.RoundF))
                table(6, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressPoints(MyN).PYpileRES(0).DZ, MyI.RoundDX))
                table(7, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressPoints(MyN).PYpileRES(0).DX, MyI.RoundDX))
                table(8, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressPoints(MyN).PYpileRES(0).DY, MyI.RoundDX))
            Next i

            Return table

        End Function

        'stage summary of group factors
        Public Function GeneratePileStageGroupFactorSummary(ByRef MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)

            Dim nPiles As Integer = Me.Piles.Count - 1
            Dim row As Integer = 0

            If nPiles < 0 Then Return Nothing

            ' Seven columns (0 to 6) with the same row layout as the stage result table.
            Dim table(6, nPiles + 2) As String

            'titles
            table(0, row) = "Pile"
            table(1, row) = "Axial Side"
            table(2, row) = "End Bearing"
            table(3, row) = "Lateral"
            table(4, row) = "Lateral"
            table(5, row) = "Lfree"
            table(6, row) = "Ltotal"

            'units
            row += 1
            table(0, row) = "Name"
            ' Columns 1 to 4 carry factor labels here instead of units, and their values below are
            ' rounded to a fixed 3 decimals rather than to the project rounding.
            table(1, row) = "Pred.side"
            table(2, row) = "Pred.b"
            table(3, row) = "Pxx"
            table(4, row) = "Pyy"
            table(5, row) = "(" & MyI.UnitL & ")"
            table(6, row) = "(" & MyI.UnitL & ")"

            For i As Integer = 0 To nPiles
                row += 1
                table(0, row) = Me.Piles(i).MyPile.MyPile.Name
                table(1, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.Pz_Group.Pred(MyN), 3))
                table(2, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.Pz_Bearing_Group.Pred(MyN), 3))
                table(3, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.Px_Group.Pred(MyN), 3))
                table(4, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.Py_Group.Pred(MyN), 3))
                ' The free and total lengths come from pile methods that take no stage index, so
                ' these two columns do not change with MyN.
                table(5, row) = CStr(Math.Round(Me.Piles(i).MyPile.Lfree(), 3))
                table(6, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyPile.GetLength(), 3))
            Next i

            Return table

        End Function

        'critical summary of pile results
        Public Function GeneratePileCriticalSummary(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)

            Dim nPiles As Integer = Me.Piles.Count - 1
            Dim row As Integer = 0
            ' dzMin and dzMax are passed to ReturnMaxMinDZ for each pile, and the values it leaves
            ' in them are written to the two DZ columns.
            Dim dzMin As Double = 0
            Dim dzMax As Double = 0

            If nPiles < 0 Then Return Nothing

            ' Eleven columns (0 to 10). The last column holds StressCheckMax, rounded to 3
            ' decimals.
            Dim table(10, nPiles + 2) As String

            'titles
            table(0, row) = "Pile"
            table(1, row) = "Axial"
            table(2, row) = "Vmax.xx"
            table(3, row) = "Vmax.yy"
            table(4, row) = "Mmax.xx"
            table(5, row) = "Mmax.yy"
            table(6, row) = Mod_Math.GREEK_DELTA & "z.max"
            table(7, row) = Mod_Math.GREEK_DELTA & "z.min"
            table(8, row) = Mod_Math.GREEK_DELTA & "x"
            table(9, row) = Mod_Math.GREEK_DELTA & "y"
            table(10, row) = "Stress"

            'units
            row += 1
            table(0, row) = "Name"
            table(1, row) = "(" & MyI.UnitF & ")"
            table(2, row) = "(" & MyI.UnitF & ")"
            table(3, row) = "(" & MyI.UnitF & ")"
            table(4, row) = "(" & MyI.UnitM & ")"
            table(5, row) = "(" & MyI.UnitM & ")"
            table(6, row) = "(" & MyI.UnitD & ")"
            table(7, row) = "(" & MyI.UnitD & ")"
            table(8, row) = "(" & MyI.UnitD & ")"
            table(9, row) = "(" & MyI.UnitD & ")"
            table(10, row) = "Check"

            For i As Integer = 0 To nPiles
                row += 1
                table(0, row) = Me.Piles(i).MyPile.MyPile.Name
                ' None of these per-pile calls takes a stage index, so this table comes out the
                ' same for any selected stage.
                table(1, row) = CStr(Math.Round(Me.Piles(i).MyPile.ReturnMaxMinAxialCritical(), MyI.RoundF))
                table(2, row) = CStr(Math.Round(Me.Piles(i).MyPile.ReturnMaxShearXX(False), MyI.RoundF))
                table(3, row) = CStr(Math.Round(Me.Piles(i).MyPile.ReturnMaxShearYY(), MyI.RoundF))
                table(4, row) = CStr(Math.Round(Me.Piles(i).MyPile.ReturnMaxMomentXX(), MyI.RoundF))
                table(5, row) = CStr(Math.Round(Me.Piles(i).MyPile.ReturnMaxMomentYY(), MyI.RoundF))
                Me.Piles(i).MyPile.ReturnMaxMinDZ(dzMin, dzMax)
                table(6, row) = CStr(Math.Round(dzMax, MyI.RoundDX))
                table(7, row) = CStr(Math.Round(dzMin, MyI.RoundDX))
                table(8, row) = CStr(Math.Round(Me.Piles(i).MyPile.ReturnMaxDispDX(), MyI.RoundDX))
                table(9, row) = CStr(Math.Round(Me.Piles(i).MyPile.ReturnMaxDispDY(), MyI.RoundDX))
                table(10, row) = CStr(Math.Round(Me.Piles(i).MyPile.MyRes.StressCheckMax, 3))
            Next i

            Return table

        End Function

        'list of pile Y coordinates (no duplicates)
        Public Function ListOfPileY() As List(Of Double)

            Dim pileY As New List(Of Double)

            ' Each pile's Y value is collected in Piles order and converted with CDbl.
            For Each pile As FootingPile In Me.Piles
                pileY.Add(CDbl(pile.MyPile.Y()))
            Next

            ' Duplicate removal is skipped for zero or one entries, since such a list cannot
            ' contain duplicates.
            If pileY.Count > 1 Then Mod_Math.ListRemoveDuplicates(pileY)

            Return pileY

        End Function

        'generate surface from input data
        Public Sub GenerateFromPath(ByRef tempLine As SurfaceLine, Optional Xloc As Double = 0, Optional Yloc As Double = 0)

            'control
            If tempLine Is Nothing OrElse tempLine.PT.Count < 3 Then Exit Sub

            'copy
            tempLine.Copy(tempLine, UserPerimeter)
            ' Subtracting Xloc and Yloc stores the copied perimeter relative to that location.
            ' With both at zero the move is skipped.
            If Xloc <> 0 Or Yloc <> 0 Then UserPerimeter.Move(-Xloc, -Yloc)

            'set flags
            Me.Shape = 5

        End Sub

        'LOADS GRAPHICS functions 

        'graphics section
        'loads

        Public Sub updateLoadGrOb(ist, Lmax)

            'new graphic objects
            graphicObjectsLoads.Clear()
            ' Both lists are cleared first so that repeated rebuilds do not pile up objects from
            ' earlier calls.
            graphicObjectsLoadswords.Clear()
            Dim MyLmax As Double = Lmax
            Dim temphere As Double

            ' z is saved because case 1 uses it as a loop index. It is restored before every draw
            ' and again at the end.
            temphere = Me.z

            ' Mode 0 draws the footing's single load set and mode 1 draws each load group. Any
            ' other mode leaves both lists empty.
            Select Case Me.LoadingMode
                Case 0 'ONE LOAD
                    Dim loadVx As Double = Me.Vx(ist)
                    Dim loadVy As Double = Me.Vy(ist)

                    ' The axial load is negated before scaling and drawing, and case 1 does the
                    ' same. The moments read here are not passed to drawLoad.
                    Dim P As Double = -Me.P(ist)
                    Dim loadMx As Double = Me.Mx(ist)
                    Dim MY As Double = Me.Myy(ist)

                    ' MaxV becomes the reciprocal of the largest absolute force, and moments are
                    ' not included. For example, Vx = 10, Vy = -40 and P = 25 give MaxV = 1/40 =
                    ' 0.025. When all forces are zero, MaxV stays 0 and the division is skipped.
                    Dim MaxV As Double = 0
                    MaxV = Math.Max(MaxV, Abs(loadVx))
                    MaxV = Math.Max(MaxV, Abs(loadVy))
                    MaxV = Math.Max(MaxV, Abs(P))

                    If MaxV <> 0 Then
                        MaxV = 1 / MaxV
                    End If

                    Me.z = temphere
                    ' The single load is drawn at the footing position x + xg, y + yg.
                    Me.drawLoad(P, loadVx, loadVy, MyLmax, MaxV, x + xg, y + yg)
                Case 1 'COMBINATION OF LOAD GROUPS 

                    ' The scale starts from the footing totals and then grows over every load of
                    ' every group, so all arrows in this mode share one scale.
                    Dim MaxV As Double = 0
                    MaxV = Math.Max(MaxV, Abs(-Me.P(ist)))
                    MaxV = Math.Max(MaxV, Abs(Me.Vx(ist)))
                    MaxV = Math.Max(MaxV, Abs(Me.Vy(ist)))

                    Dim i As Integer, j As Integer
                    Dim kmax As Double

                    For i = 0 To Me.MyLoads.Count - 1
                        ' kmax holds the last load index in group i, and z walks from 0 through
                        ' kmax as the index into that group's loads.
                        kmax = Me.MyLoads(i).MyLoads.Count - 1
                        Me.z = 0
                        While (Me.z <= kmax)
                            MaxV = Math.Max(MaxV, Abs(Me.MyLoads(i).MyLoads(Me.z).FX(ist)))
                            MaxV = Math.Max(MaxV, Abs((Me.MyLoads(i).MyLoads(Me.z).FY(ist))))
                            MaxV = Math.Max(MaxV, Abs((Me.MyLoads(i).MyLoads(Me.z).FZ(ist))))
                            Me.z = Me.z + 1
                        End While

                    Next i

                    If MaxV <> 0 Then
                        MaxV = 1 / MaxV
                    End If

                    For i = 0 To Me.MyLoads.Count - 1

                        For j = 0 To Me.MyLoads(i).MyLoads.Count - 1

                            Me.z = temphere
                            MyLmax = Lmax
                            ' The group's X and Y are converted to global coordinates by
                            ' SetCoordinatesX1Y1toGlobal before drawing.
                            Dim xLoad As Double = Me.MyLoads(i).X
                            Dim yLoad As Double = Me.MyLoads(i).Y
                            SetCoordinatesX1Y1toGlobal(xLoad, yLoad)

                            ' Each group is drawn with its critical axial and horizontal loads for
                            ' stage ist rather than with its individual loads.
                            Dim axialLoad As Object = -Me.MyLoads(i).ReturnCriticalLoadAxial(ist)

                            Dim horizontalLoadxx As Object = Me.MyLoads(i).ReturnCriticalLoadHorizontalxx(ist)

                            Me.drawLoad(axialLoad, horizontalLoadxx, Me.MyLoads(i).ReturnCriticalLoadHorizontalyy(ist), MyLmax, MaxV, xLoad, yLoad)
                        Next j

                    Next i

            End Select

            ' Restoring z leaves the field as it was before the method ran, whichever case was
            ' taken.
            Me.z = temphere

        End Sub

        'loads graphics
        Public Sub drawLoadGraphics(ist, Lmax)

            ' The lists are built only while they are empty. After that, ist and Lmax are ignored,
            ' so a change of stage needs updateloadgraphics.
            If graphicObjectsLoads.Count = 0 Then
                updateLoadGrOb(ist, Lmax)
            Else

                For zz As Integer = 0 To graphicObjectsLoads.Count - 1

                    graphicObjectsLoads(zz).drawGraphics()

                Next zz

            End If

        End Sub

        Public Sub renderLoadGraphics()

            ' Redraws the stored objects without rebuilding them, and does nothing while the list
            ' is empty.
            If graphicObjectsLoads.Count = 0 Then

            Else

                For zz As Integer = 0 To graphicObjectsLoads.Count - 1

                    graphicObjectsLoads(zz).drawGraphics()

                Next zz

            End If

        End Sub

        Public Sub drawLoadTextGraphics(glcontrol1, camera, target)

            If graphicObjectsLoadswords.Count = 0 Then

            Else

                For zz As Integer = 0 To graphicObjectsLoadswords.Count - 1
                Next zz

            End If

        End Sub

        Public Sub updateloadgraphics(ist, Lmax)

            ' Rebuilds the load graphics unconditionally, unlike drawLoadGraphics, which rebuilds
            ' only when the list is empty.
            updateLoadGrOb(ist, Lmax)

        End Sub

    End Class

End Module
