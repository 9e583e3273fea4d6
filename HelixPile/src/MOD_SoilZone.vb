Option Strict Off
Imports System.Xml
Imports System.Math
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_NewDrawingFunctions
Imports HelixPile.MOD_3D_Project

Module MOD_SoilZone
    'a soil zone defines special soil in the section
    '
    'the soil zone is given by EL for the top and EL for the bottom
    Public Class SoilZone

        Public Name As String
        Public PT As List(Of Dpoint) 'polygon (no HOLES) defining the boundaries of the soil zone
        Public IsActive As List(Of Boolean) 'true for the itemns that are active
        Public StageProperties As List(Of MOD_SoilZone.SoilZoneStageProperties)

        Public MyDetect As DetectionPath 'do not save

        Public xMin As Double 'do not save
        Public Xmax As Double 'do not save
        Public yMin As Double 'do not save
        Public yMax As Double 'do not save

        Public SoilIndex As List(Of Integer) 'index of soil corresponding to each stage (build at runtime)
        Public UseCustomFEmesh As Boolean = False 'if true, the PIER is meshed with the user specified density instead of the project default density
        Public MeshDensity As Double = 1.0 'default mesh size of the FE

        Public Sub New()
            PT = New List(Of Dpoint)
            IsActive = New List(Of Boolean)
            StageProperties = New List(Of MOD_SoilZone.SoilZoneStageProperties)
            MyDetect = New DetectionPath
            SoilIndex = New List(Of Integer)
        End Sub
        ''' <summary>
        ''' Points are stored counterclockwise, so a clockwise input is copied in reverse. The zone
        ''' is active from stage MyN to nST. A stage property is appended without clearing earlier
        ''' ones.
        ''' </summary>
        Public Sub SetFromLine(ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef nST As Integer, Optional ByRef MySoilIndx As Integer = 1)
            'consideres an array of points to set the zone

            Dim MyMAX As Integer = x.GetUpperBound(0)
            Dim i As Integer
            Dim k As Integer
            Dim SLP As SoilZoneStageProperties

            'set points
            PT.Clear()
            If Path_IsClockWise(x, y) Then
                For i = MyMAX To 0 Step -1
                    PT.Add(New Dpoint With {.X = x(i), .Y = y(i)})
                Next
            Else
                For i = 0 To MyMAX
                    PT.Add(New Dpoint With {.X = x(i), .Y = y(i)})
                Next
            End If

            'set active
            ResetActive(nST)
            Dim val As Boolean = True
            SetActive(val, MyN, nST)

            'add one stage property
            SLP = New SoilZoneStageProperties
            SLP.SoilIndex = MySoilIndx
            SLP.MyStage = MyN
            StageProperties.Add(SLP)

            'set min and max
            SetMinMaxXY()
        End Sub
        ''' <summary>
        ''' Works like SetFromLine for a point list, and a null list leaves the zone unchanged. New
        ''' points are built from PTS, so later edits to PTS do not reach the zone.
        ''' </summary>
        Public Sub SetFromDpointPath(ByRef PTS As List(Of Dpoint), ByRef MyN As Integer, ByRef nST As Integer, Optional ByRef MySoilIndx As Integer = 1)
            'consideres an array of points to set the zone

            If PTS Is Nothing Then Exit Sub
            Dim MyMAX As Integer = PTS.Count - 1
            Dim i As Integer
            Dim SLP As SoilZoneStageProperties

            'set points
            PT.Clear()
            If Path_IsClockWise(PTS) Then
                For i = MyMAX To 0 Step -1
                    PT.Add(New Dpoint With {.X = PTS(i).X, .Y = PTS(i).Y})
                Next
            Else
                For i = 0 To MyMAX
                    PT.Add(New Dpoint With {.X = PTS(i).X, .Y = PTS(i).Y})
                Next
            End If

            'set active
            ResetActive(nST)
            Dim val As Boolean = True
            SetActive(val, MyN, nST)

            'add one stage property
            SLP = New SoilZoneStageProperties
            SLP.SoilIndex = MySoilIndx
            SLP.MyStage = MyN
            StageProperties.Add(SLP)

            'set min and max
            SetMinMaxXY()
        End Sub
        ''' <summary>
        ''' Keeps the current points and their order. Only the activity range, a new stage property
        ''' and the bounds are set.
        ''' </summary>
        Public Sub SetFromExistingPTS(ByRef MyN As Integer, ByRef nST As Integer, Optional ByRef MySoilIndx As Integer = 1)
            'consideres an array of points to set the zone
            Dim SLP As SoilZoneStageProperties

            'set active
            ResetActive(nST)
            Dim val As Boolean = True
            SetActive(val, MyN, nST)

            'add one stage property
            SLP = New SoilZoneStageProperties
            SLP.SoilIndex = MySoilIndx
            SLP.MyStage = MyN
            StageProperties.Add(SLP)

            'set min and max
            SetMinMaxXY()
        End Sub
        Public Shared Sub AddStage(ByRef z As List(Of SoilZone))
            'add an item at the end of the list for all models
            For Each li As SoilZone In z
                li.AddStage()
            Next
        End Sub
        ''' <summary>
        ''' A new last stage inherits the last stage's active state, and an empty list starts
        ''' active. StageProperties need no change because lookups use the nearest earlier stage.
        ''' </summary>
        Public Sub AddStage()
            'add an item at the end of the list
            Dim i As Integer = IsActive.Count - 1
            If i >= 0 Then
                IsActive.Add(IsActive(i))
            Else
                IsActive.Add(True)
            End If
        End Sub
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef Z As List(Of SoilZone))
            'add an item at the end of the list for all models
            For Each li As SoilZone In Z
                li.DeleteStage(MyN)
            Next
        End Sub
        ''' <summary>
        ''' MyN must be a valid index of IsActive. Properties at or after the deleted stage move
        ''' back one, never below 0. Example: deleting stage 2 moves a property at stage 2 to 1 and
        ''' one at 3 to 2, so the removed stage's soil change now starts a stage earlier.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            'insert an item in the list
            IsActive.RemoveAt(MyN)
            For Each li As SoilZoneStageProperties In StageProperties
                If li.MyStage >= MyN Then
                    li.MyStage -= 1
                    li.MyStage = Max(li.MyStage, 0)
                End If
            Next
        End Sub
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef z As List(Of SoilZone))
            'add an item at the end of the list for all models
            For Each li As SoilZone In z
                li.InsertStage(MyN)
            Next
        End Sub
        ''' <summary>
        ''' The new entry copies the active state of stage MyN. Properties after MyN move up one,
        ''' while one at MyN stays, so stages MyN and MyN + 1 share the soil set there.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            'insert an item in the list
            Dim val As Boolean = IsActive(MyN)
            IsActive.Insert(MyN, val)
            For Each li As SoilZoneStageProperties In StageProperties
                If li.MyStage > MyN Then
                    li.MyStage += 1
                End If
            Next
        End Sub
        ''' <summary>
        ''' ISL lists, in new order, the old soil index of each soil, and each stored index becomes
        ''' its position in ISL. Example: ISL = {0, 2, 3} turns 2 into 1 and 3 into 2, and an index
        ''' not in ISL falls back to 1. A null ISL leaves everything unchanged.
        ''' </summary>
        Public Sub MatchSoilIndexes(ByRef ISL As List(Of Integer))
            'if the ISL list is modified, match the index to keep the right soil name
            Dim MyND As Integer
            For MyND = StageProperties.Count - 1 To 0 Step -1
                If ISL IsNot Nothing Then
                    Dim i As Integer
                    For i = 0 To ISL.Count - 1
                        If StageProperties(MyND).SoilIndex = ISL(i) Then
                            StageProperties(MyND).SoilIndex = i
                            GoTo nxtND
                        End If
                    Next i
                    'if it gets here, no match was found
                    StageProperties(MyND).SoilIndex = 1
                End If
nxtND:
            Next MyND
        End Sub
        ''' <summary>
        ''' Leaves nST + 1 entries, one per stage 0 to nST, all inactive.
        ''' </summary>
        Public Sub ResetActive(ByRef nST As Integer)
            Dim i As Integer
            IsActive.Clear()
            For i = 0 To nST
                IsActive.Add(False)
            Next i
        End Sub
        ''' <summary>
        ''' Stages past the end of the list are appended rather than indexed, so the range can
        ''' extend IsActive.
        ''' </summary>
        Public Sub SetActive(ByRef val As Boolean, ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            'sets the active stages between stage numbers MyN1 and MyN2
            Dim ie As Integer = IsActive.Count - 1
            Dim i As Integer
            For i = MyN1 To MyN2
                If i <= ie Then
                    IsActive(i) = val
                Else
                    IsActive.Add(val)
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Points and stage properties are rebuilt one by one, so editing the clone leaves this
        ''' zone untouched. MyDetect is not carried over, so the clone cannot be hit-tested until it
        ''' is drawn.
        ''' </summary>
        Public Function Clone() As SoilZone
            Dim mySZ As New SoilZone
            mySZ.Name = Name
            For Each MyP In PT
                mySZ.PT.Add(New Dpoint With {.X = MyP.X, .Y = MyP.Y})
            Next
            For Each myb In IsActive
                mySZ.IsActive.Add(myb)
            Next
            mySZ.Xmax = Xmax
            mySZ.xMin = xMin
            mySZ.yMax = yMax
            mySZ.yMin = yMin
            For Each myi In SoilIndex
                mySZ.SoilIndex.Add(myi)
            Next
            For Each ssp In StageProperties
                mySZ.StageProperties.Add(ssp.Clone)
            Next
            mySZ.MeshDensity = MeshDensity
            mySZ.UseCustomFEmesh = UseCustomFEmesh

            Return mySZ

        End Function
        Public Sub Move(ByRef DX As Double, ByRef DY As Double)
            Dim i As Integer

            If PT Is Nothing Then Exit Sub
            If PT.Count = 0 Then Exit Sub

            For i = 0 To PT.Count - 1
                PT(i) = New Dpoint With {.X = PT(i).X + DX, .Y = PT(i).Y + DY}
            Next i
            SetMinMaxXY()
        End Sub
        Public Shared Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef z As List(Of SoilZone))
            For Each M In z
                M.ModifyUnits(U)
            Next
        End Sub
        ''' <summary>
        ''' Only lengths scale: coordinates, bounds and mesh size. OCR and soil indexes stay as they
        ''' are. Example: U.L = 0.3048 turns a mesh size of 10 into 3.048.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion)
            Dim sf As Double = U.L

            For Each p In PT
                p.X *= sf
                p.Y *= sf
            Next

            xMin *= sf
            yMax *= sf
            Xmax *= sf
            yMin *= sf
            MeshDensity *= sf
        End Sub
        ''' <summary>
        ''' Inactive zones draw only a dash-dot-dot outline. Active zones draw a light grey outline,
        ''' then fill and outline the part below the ground line in the soil colour of the current
        ''' stage. An error in the fill skips the fill and label of this zone only.
        ''' </summary>
        Public Overloads Sub Draw(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Xo As Double, ByRef Yo As Double, ByRef MySoils As List(Of Soil), ByRef ShowTransparentB As Boolean, ByVal TRANLEVEL As Double, ByRef Xground() As Double, ByRef Yground() As Double, ByVal DrawSoilName As Boolean)

            Dim OBJ_IS_ACTIVE As Boolean = GetActiveState(MyN)

            If PT.Count > 0 Then

                Dim gp As New Drawing2D.GraphicsPath()
                Dim myPTS(PT.Count - 1) As PointF 'With (MyG.Xmax - MyG.Xmin) + 1 Pixels
                Dim myCol As Color
                Dim MySoilIndex As Integer
                Dim SoilPen As Pen
                Dim SolidBrush1 As SolidBrush

                For i = 0 To PT.Count - 1
                    myPTS(i).X = Xo + (PT(i).X - MyG.Xmin) * MyG.ScaleX
                    myPTS(i).Y = Yo + (MyG.Ymax - PT(i).Y) * MyG.ScaleY
                Next i
                gp.AddLines(myPTS)
                gp.CloseFigure()

                'ENABLE THE SOIL LINE IF IT IS ACTIVE AT THE CURRENT STAGE
                SoilPen = New Pen(Color.Black)
                SoilPen.DashStyle = Drawing2D.DashStyle.Dash
                If OBJ_IS_ACTIVE = False Then
                    'If it is not active, disable it baby
                    SoilPen.DashStyle = Drawing2D.DashStyle.DashDotDot
                    g.DrawPath(SoilPen, gp)
                Else

                    'If it is active check whether it is cut or not
                    MySoilIndex = GetSoilIndexAtStage(MyN, 1.0)
                    'check that it is an active soil
                    Dim SURF As List(Of Dpoint) = BooleanIntersectSurfaces(Xground, Yground, PT)

                    Dim P As New Pen(Color.LightGray)
                    P.DashStyle = Drawing2D.DashStyle.Dash
                    g.DrawPath(P, gp)
                    P.Dispose()

                    ' An area needs at least three points, and -1 means the zone has no stage
                    ' property.
                    If SURF.Count > 2 And MySoilIndex >= 0 Then

                        Dim SurfPath As New Drawing2D.GraphicsPath()
                        Dim myPTS2(SURF.Count - 1) As PointF 'With (MyG.Xmax - MyG.Xmin) + 1 Pixels
                        Try

                            For i = 0 To SURF.Count - 1
                                myPTS2(i).X = Xo + (SURF(i).X - MyG.Xmin) * MyG.ScaleX
                                myPTS2(i).Y = Yo + (MyG.Ymax - SURF(i).Y) * MyG.ScaleY
                            Next i

                            SurfPath.AddLines(myPTS2)
                            SurfPath.CloseFigure()
                            ' Painting white first keeps a transparent soil colour from mixing
                            ' with whatever was drawn beneath.
                            g.FillPath(Brushes.White, SurfPath)

                            myCol = MySoils(MySoilIndex).Color
                            If ShowTransparentB Then myCol = GetTransparentColor(TRANLEVEL, myCol)
                            SolidBrush1 = New SolidBrush(myCol)
                            g.FillPath(SolidBrush1, SurfPath)
                            SolidBrush1.Dispose()
                            g.DrawPath(SoilPen, SurfPath)

                            If DrawSoilName Then
                                'Scrive il nome del terren
                                'Searches the line
                                Dim MxY As Double = 0.5 * (Xmax + xMin)
                                ' The label goes on the first clipped edge spanning the zone's mid
                                ' x, at that edge's mean elevation, starting 10 model units left
                                ' of mid x.
                                For i = 0 To SURF.Count - 2
                                    If SURF(i).X <= MxY And SURF(i + 1).X >= MxY Then
                                        Dim myY As Integer = CInt(Yo + (MyG.Ymax - 0.5 * (SURF(i + 1).Y + SURF(i).Y)) * MyG.ScaleY)
                                        Dim myX As Integer = CInt(Xo + (MxY - 10.0 - MyG.Xmin) * MyG.ScaleX)
                                        g.DrawString(MySoils(MySoilIndex).Name, MyFontSmall, Brushes.Black, myX, myY)
                                        Exit For
                                    End If
                                Next i
                            End If
                        Catch ex As Exception

                        End Try
                        SurfPath.Dispose()
                    End If

                End If

                ' The hit-test path is the full outline and is rebuilt on every draw, so
                ' ReturnDetectedList matches what was last drawn.
                MyDetect.GRP = New Drawing2D.GraphicsPath()
                MyDetect.GRP.AddPath(gp, False)
                gp.Dispose()
                SoilPen.Dispose()
            End If
        End Sub
        ''' <summary>
        ''' Works like the other overload but fills with a hatch in the soil colour instead of a
        ''' solid brush.
        ''' </summary>
        Public Overloads Sub Draw(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Xo As Double, ByRef Yo As Double, ByRef MySoils As List(Of Soil), ByRef ShowTransparentB As Boolean, ByVal TRANLEVEL As Double, ByRef Xground() As Double, ByRef Yground() As Double, ByRef MyHatch As System.Drawing.Drawing2D.HatchStyle, ByVal DrawSoilName As Boolean)

            Dim OBJ_IS_ACTIVE As Boolean = GetActiveState(MyN)

            If PT.Count > 0 Then

                Dim gp As New Drawing2D.GraphicsPath()
                Dim myPTS(PT.Count - 1) As PointF 'With (MyG.Xmax - MyG.Xmin) + 1 Pixels

                For i = 0 To PT.Count - 1
                    myPTS(i).X = Xo + (PT(i).X - MyG.Xmin) * MyG.ScaleX
                    myPTS(i).Y = Yo + (MyG.Ymax - PT(i).Y) * MyG.ScaleY
                Next i
                gp.AddLines(myPTS)
                gp.CloseFigure()

                Dim MySoilIndex As Integer
                Dim myCol As Color

                'ENABLE THE SOIL LINE IF IT IS ACTIVE AT THE CURRENT STAGE
                Dim SoilPen As New Pen(Color.Black)
                SoilPen.DashStyle = Drawing2D.DashStyle.Dash
                If OBJ_IS_ACTIVE = False Then
                    'If it is not active, disable it baby
                    SoilPen.DashStyle = Drawing2D.DashStyle.DashDotDot
                    g.DrawPath(SoilPen, gp)
                Else

                    'If it is active check whether it is cut or not
                    MySoilIndex = GetSoilIndexAtStage(MyN, 1.0)
                    'check that it is an active soil
                    Dim SURF As List(Of Dpoint) = BooleanIntersectSurfaces(Xground, Yground, PT)

                    Dim P As New Pen(Color.LightGray)
                    P.DashStyle = Drawing2D.DashStyle.Dash
                    g.DrawPath(P, gp)

                    If SURF.Count > 2 And MySoilIndex >= 0 Then

                        Dim SurfPath As New Drawing2D.GraphicsPath()
                        Dim myPTS2(SURF.Count - 1) As PointF 'With (MyG.Xmax - MyG.Xmin) + 1 Pixels
                        Try

                            For i = 0 To SURF.Count - 1
                                myPTS2(i).X = Xo + (SURF(i).X - MyG.Xmin) * MyG.ScaleX
                                myPTS2(i).Y = Yo + (MyG.Ymax - SURF(i).Y) * MyG.ScaleY
                            Next i
                            SurfPath.AddLines(myPTS2)
                            SurfPath.CloseFigure()
                            g.FillPath(Brushes.White, SurfPath)

                            myCol = MySoils(MySoilIndex).Color
                            If ShowTransparentB Then myCol = GetTransparentColor(TRANLEVEL, myCol)
                            Dim HBrush As New Drawing2D.HatchBrush(MyHatch, myCol)
                            g.FillPath(HBrush, SurfPath)
                            g.DrawPath(SoilPen, SurfPath)

                            If DrawSoilName Then
                                'Scrive il nome del terren
                                'Searches the line
                                Dim MxY As Double = 0.5 * (Xmax + xMin)
                                For i = 0 To SURF.Count - 2
                                    If SURF(i).X <= MxY And SURF(i + 1).X >= MxY Then
                                        Dim myY As Integer = CInt(Yo + (MyG.Ymax - 0.5 * (SURF(i + 1).Y + SURF(i).Y)) * MyG.ScaleY)
                                        Dim myX As Integer = CInt(Xo + (MxY - 10.0 - MyG.Xmin) * MyG.ScaleX)
                                        g.DrawString(MySoils(MySoilIndex).Name, MyFontSmall, Brushes.Black, myX, myY)
                                        Exit For
                                    End If
                                Next i
                            End If
                        Catch ex As Exception

                        End Try
                    End If

                End If

                MyDetect.GRP = New Drawing2D.GraphicsPath()
                MyDetect.GRP.AddPath(gp, False)
            End If
        End Sub
        ''' <summary>
        ''' Cuts the zone outline by the ground polyline. The ring is built from the last point,
        ''' then every point, then the first point again when the ends differ. It is forced
        ''' clockwise before the cut.
        ''' </summary>
        Public Function ReturnDrawingPath(ByRef xGround() As Double, ByRef yGround() As Double, ByRef crossPoly As List(Of MODgraphs.Dpoint)) As List(Of MODgraphs.Dpoint)
            ' Creiamo il path del terreno
            Dim oPath As New CalnotoCad.sPolylineType()
            For j As Integer = 0 To xGround.Length - 1
                oPath.addVertex(New CalnotoCad.sVertexType(xGround(j), yGround(j), 0.0))
            Next

            ' Creiamo il path della poligonale con la croce
            Dim RailPolyPath As New CalnotoCad.sPolylineType()

            ' Aggiungi l'ultimo punto della poligonale all'inizio del nuovo path
            If crossPoly.Count > 0 Then
                RailPolyPath.addVertex(New CalnotoCad.sVertexType(crossPoly(crossPoly.Count - 1).X, crossPoly(crossPoly.Count - 1).Y, 0.0))
            End If

            ' Aggiungi tutti i punti rimanenti della poligonale al path
            For Each p As Dpoint In crossPoly
                RailPolyPath.addVertex(New CalnotoCad.sVertexType(p.X, p.Y, 0.0))
            Next
            'Check if there are coincident points in the path
            If crossPoly.Count > 1 Then
                Dim iP As Integer = crossPoly.Count - 1
                If crossPoly.Item(0).X <> crossPoly(iP).X Or crossPoly.Item(0).Y <> crossPoly(iP).Y Then
                    RailPolyPath.addVertex(New CalnotoCad.sVertexType(crossPoly(0).X, crossPoly(0).Y, 0.0))
                End If
            End If

            'this line should not be needed because the cross section is offset starting from the cross
            If Not RailPolyPath.IsClockwise() Then RailPolyPath.reverse()
            RailPolyPath.closed = True

            ' Cutting path
            Dim mCutPath As CalnotoCad.sPolylineType = RailPolyPath.cutBySurfaceLine(oPath)

            ' Get the result
            Dim sPoints As New List(Of Dpoint)()
            For Each v As CalnotoCad.sPolylineVertexType In mCutPath.vertex
                sPoints.Add(New Dpoint With {.X = v.x, .Y = v.y})
            Next
            'done
            Return sPoints

        End Function
        ''' <summary>
        ''' Returns the part of crossPoly lying below the ground line. The ground arrays must hold
        ''' at least one point each and the same count.
        ''' </summary>
        Public Function BooleanIntersectSurfaces(ByRef xGround() As Double, ByRef yGround() As Double, ByRef crossPoly As List(Of MODgraphs.Dpoint)) As List(Of MODgraphs.Dpoint)
            'creates boolean intersaction between the points in PT and Xground-yground
            Dim i As Integer
            Dim MyPath As New Clipper2Lib.PathsD(0)
            Dim MyPath2 As New Clipper2Lib.PathsD(0)
            ' Two extra points close the ground line into a polygon hanging 1000 units below its
            ' ends, so zone parts deeper than that fall outside it. Example: ground (0, 10), (20,
            ' 12) gives 8 values ending with 20, -988, 0, -990.
            Dim MyArray(xGround.Length * 2 - 1 + 4) As Double 'an array which is 4 units longer
            For i = 0 To xGround.Length - 1
                MyArray(2 * i) = xGround(i)
                MyArray(2 * i + 1) = yGround(i)
            Next i
            Dim jump As Integer = xGround.Length
            MyArray(jump * 2) = xGround(jump - 1)
            MyArray(jump * 2 + 1) = yGround(jump - 1) - 1000.0
            MyArray(jump * 2 + 2) = xGround(0)
            MyArray(jump * 2 + 3) = yGround(0) - 1000.0
            MyPath.Add(Clipper2Lib.Clipper.MakePath(MyArray))

            Dim CLZar(crossPoly.Count * 2 - 1) As Double
            For i = 0 To crossPoly.Count - 1
                CLZar(2 * i) = crossPoly(i).X
                CLZar(2 * i + 1) = crossPoly(i).Y
            Next i
            MyPath2.Add(Clipper2Lib.Clipper.MakePath(CLZar))

            ' NonZero fill with precision 2 rounds coordinates to two decimal places before
            ' clipping, so returned vertices can differ from PT by up to 0.005.
            Dim solution As Clipper2Lib.PathsD = Clipper2Lib.Clipper.Intersect(MyPath, MyPath2, Clipper2Lib.FillRule.NonZero, 2)

            Dim PTS As New List(Of Dpoint)
            ' loop to display all polygons vertex
            If solution.Count > 0 Then
                For i = 0 To CType(solution(0), Clipper2Lib.PathD).Count - 1
                    PTS.Add(New Dpoint With {.X = solution(0)(i).x, .Y = solution(0)(i).y})
                Next
            End If

            Return PTS


        End Function
        ''' <summary>
        ''' A stage past the end of IsActive takes the last entry's state, so a zone keeps its final
        ''' state for stages beyond the list.
        ''' </summary>
        Public Function GetActiveState(ByRef MyN As Integer) As Boolean
            'Returns the active state for the object with index MyN
            'if the list is empty or the stage is not found, the function returns FALSE


            If IsActive.Count > 0 Then
                Dim X As Integer = IsActive.Count - 1
                X = Min(X, MyN)
                Return IsActive(X)
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Picks the entry with the largest MyStage not above MyN, with later entries winning ties,
        ''' and MyOCR receives that entry's OCR. If no entry qualifies the first entry is used; with
        ''' no entries it returns -1 and OCR 1. Entries with a negative stage are never picked by
        ''' the loop. Example: entries (stage 0, soil 3) and (stage 2, soil 5) give 3 at stage 1 and
        ''' 5 at stage 4.
        ''' </summary>
        Public Function GetSoilIndexAtStage(ByRef MyN As Integer, ByRef MyOCR As Double) As Integer
            'returns the soil index of the soil at the given stage

            Dim INDX As Integer = -1
            Dim MYSTAGE As Integer = 0
            'set defaults
            MyOCR = 1.0
            If StageProperties.Count > 0 Then
                INDX = StageProperties(0).SoilIndex
                MyOCR = StageProperties(0).OCR
            End If

            'loop to find the closest stage
            For Each ST As SoilZoneStageProperties In StageProperties
                If ST.MyStage >= MYSTAGE And ST.MyStage <= MyN Then
                    MYSTAGE = ST.MyStage
                    INDX = ST.SoilIndex
                    MyOCR = ST.OCR
                End If
            Next
            'return
            Return INDX
        End Function
        ''' <summary>
        ''' With no points the previous bounds are kept.
        ''' </summary>
        Public Sub SetMinMaxXY()

            Dim i As Integer
            If PT.Count > 0 Then

                Xmax = PT(0).X
                yMax = PT(0).Y
                xMin = PT(0).X
                yMin = PT(0).Y

                If PT.Count > 1 Then
                    For i = 0 To PT.Count - 1
                        Xmax = Max(Xmax, PT(i).X)
                        yMax = Max(yMax, PT(i).Y)
                        xMin = Min(xMin, PT(i).X)
                        yMin = Min(yMin, PT(i).Y)
                    Next i
                End If
            End If

        End Sub
        ''' <summary>
        ''' Fills SoilIndex with nST + 1 entries, using -1 for inactive stages. IsActive must hold
        ''' at least nST + 1 entries.
        ''' </summary>
        Public Sub SetSoilIndexesForAllStages(ByRef nST As Integer)
            'set the list of soil indexes for all stages
            SoilIndex.Clear()
            Dim i As Integer
            Dim myLL As Double
            For i = 0 To nST
                If IsActive(i) Then
                    SoilIndex.Add(GetSoilIndexAtStage(i, myLL))
                Else
                    SoilIndex.Add(-1)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Each zone's ID is its position in the list.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of SoilZone))

            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", "List") 'ID fittizio
            Dim i As Integer = -1
            For Each x In L
                i += 1
                x.WriteToXML(w, i)
            Next
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Zones are appended to L, which is created if null and is not cleared. Elements other
        ''' than SoilZone are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef w1 As XmlNodeList, ByRef L As List(Of SoilZone))
            Dim W2 As XmlNodeList
            Dim obj As SoilZone

            If L Is Nothing Then L = New List(Of SoilZone)

            For Each w As XmlNode In w1
                Select Case w.LocalName
                    Case "SoilZone"
                        obj = New SoilZone()
                        W2 = w.ChildNodes
                        obj.ReadXML(W2)
                        L.Add(obj)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)

            w.WriteStartElement("SoilZone")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("Name", Name)
            WriteDpointListToXML(w, PT, "PT", "List")
            WriteBooleanListToXML(w, "IsActive", IsActive, "List")
            w.WriteElementString("xMin", xMin)
            w.WriteElementString("xMax", Xmax)
            w.WriteElementString("yMin", yMin)
            w.WriteElementString("yMax", yMax)
            WriteIntegerListToXML(w, "SoilIndex", SoilIndex, "List")
            SoilZoneStageProperties.WriteXMLlist(w, StageProperties, "StageProperties")
            w.WriteElementString("MeshDensity", MeshDensity)
            w.WriteElementString("UseCustomFEmesh", UseCustomFEmesh)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Missing elements keep their defaults. Text that does not convert to the field's type
        ''' throws. Stored bounds are overwritten by SetMinMaxXY whenever PT has points.
        ''' </summary>
        Public Sub ReadXML(ByRef w1 As XmlNodeList)

            For Each w As XmlNode In w1
                Select Case w.LocalName
                    Case "Name" : Name = w.InnerText
                    Case "PT" : ReadDpointListFromXML(w, PT)
                    Case "IsActive" : ReadBooleanListFromXML(w, IsActive)
                    Case "xMin" : xMin = w.InnerText
                    Case "xMax" : Xmax = w.InnerText
                    Case "yMin" : yMin = w.InnerText
                    Case "yMax" : yMax = w.InnerText
                    Case "StageProperties" : SoilZoneStageProperties.ReadList(w.ChildNodes, StageProperties)
                    Case "SoilIndex" : ReadIntegerListFromXML(w, SoilIndex)
                    Case "MeshDensity" : MeshDensity = w.InnerText
                    Case "UseCustomFEmesh" : UseCustomFEmesh = w.InnerText
                    Case Else
                End Select
            Next

            'recalculate min and max
            SetMinMaxXY()
        End Sub
        ''' <summary>
        ''' Returns Nothing, not an empty list, when nothing is hit. Indexes refer to positions in
        ''' T.
        ''' </summary>
        Public Shared Function ReturnDetectedList(ByRef x1 As Integer, ByRef y1 As Integer, ByRef T As List(Of SoilZone)) As List(Of Integer)
            'find all the foundation indexes detected by the point x1,y1
            If T.Count = 0 Then Return Nothing
            Dim AL As New List(Of Integer)
            Dim i As Integer = -1
            For Each f As SoilZone In T
                i += 1
                If f.MyDetect.IsDetected(x1, y1) Then AL.Add(i)
            Next
            If AL.Count > 0 Then
                Return AL
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Zones are applied in list order, each acting on the boring as left by the ones before.
        ''' Where zones overlap, the later zone's soil stands.
        ''' </summary>
        Public Shared Sub AdjustBoringForZones(ByRef MyB As MOD_BoringClass.Boring, ByRef MyN As Integer, ByRef x As Double,
                                               ByRef SLS As List(Of Soil), ByRef MyZones As List(Of SoilZone))
            'adjust a boring to take into account soil zones
            'it picks the soil layers information from SLS list using the proper index
            For Each sZone In MyZones
                'remember that is a sub so modifies myb
                sZone.ModifyBoring(MyB, MyN, x, SLS)
            Next
        End Sub
        Public Sub ModifyBoring(ByRef MyB As MOD_BoringClass.Boring, ByRef MyN As Integer, ByRef x As Double, ByRef SLS As List(Of Soil))
            'modify the boring passing through the point x (that is on the section plane)

            Try

                Dim MyEls() As Double
                Dim MyOCR As Double
                Dim i As Integer
                Dim j As Integer
                Dim k As Integer
                Dim ic As Integer
                Dim ch As Integer
                Dim ku As Integer
                Dim MyL As SoilLayer
                Dim MyL2 As SoilLayer
                Dim OBJ_IS_ACTIVE As Boolean 'true if the object is active in the current stage

                'exit if inactive
                OBJ_IS_ACTIVE = GetActiveState(MyN)
                If OBJ_IS_ACTIVE = False Then Exit Sub

                'if the path is too small exit the sub
                If PT.Count <= 2 Then Exit Sub
                ' The vertical at x cannot meet the outline outside its horizontal bounds, so the
                ' cut is skipped. The bounds must be current, which SetMinMaxXY keeps after the
                ' setters, Move and ReadXML.
                If x < xMin Or x > Xmax Then Exit Sub

                ' Collects every elevation where the vertical line at x crosses the zone outline.
                ' A zone that folds back over itself yields more than two.
                If Inter_ClosedPath_MultiYatX(PT, MyEls, x, False, True) Then

                    ic = GetSoilIndexAtStage(MyN, MyOCR)

                    'Use OCR=soilZone.ocr in Ko set
                    'OCR inserted in the boring

                    'sort the elevations
                    Array_Sort(MyEls, True)
                    ' The loop below reads each pair as (top, bottom) and removes layers lying
                    ' between them, so the elevations must come out highest first. Duplicates are
                    ' dropped so a vertex touching the line does not open an empty band.
                    Array_removeDuplicate(MyEls)

                    'with a single intersection the boring is not modified
                    If MyEls.GetUpperBound(0) = 0 Then Exit Sub

                    ' An even upper bound means an odd number of crossings, so the second-to-last
                    ' one is removed to leave every top with a bottom. Example: 10, 6, 2 becomes
                    ' 10, 2.
                    j = MyEls.GetUpperBound(0)
                    If IsEven(j) Then
                        Array_RemoveItem(MyEls, j - 1)
                    End If

                    'go through the layers in the boring...
                    k = MyEls.GetUpperBound(0) 'the number of intersection has changed
                    Dim TOP As Double = MyB.MyLayers(0).EL
                    ' Steps over bands, with MyEls(i) as the top and MyEls(i + 1) as the bottom of
                    ' one stretch of zone along the vertical. Crossings 12, 8, 5, 1 give the bands
                    ' 12 to 8 and 5 to 1.
                    For i = 0 To k Step 2
                        'This only works if the line subdivides at least in two elevations
                        'search the layer index of the soil Zone
                        j = LayerIndexAtEL(MyB, MyEls(i))
                        'search the index of the bottom layer in the boring intersected by the zone going up
                        ch = LayerIndexAtEL(MyB, MyEls(i + 1))

                        ' When LayerIndexAtEL returns below 1, the zone top goes into a new layer
                        ' at index 1, right after entry 0. Layers down to the zone bottom are then
                        ' trimmed or removed.
                        If j < 1 Then 'LAYER IS REDEFINED UP TO THE SURFACE
                            MyL = New SoilLayer
                            MyL.EL = MyEls(i)
                            ' The layer keeps an OCR of at least 1, so a zone OCR of 0.8 is stored
                            ' as 1.0.
                            MyL.OCR = Max(MyOCR, 1.0)
                            MyL.LayerIndx = ic
                            MyL.Ko = Ko_nOCR(SLS(ic), MyOCR)
                            MyB.MyLayers.Insert(1, MyL)

                            'bottom
                            ku = ch
                            ' The zone bottom also falls above layer 1, so the layer shifted to
                            ' index 2 by the insert now starts at the zone bottom.
                            If ku < 1 Then
                                MyB.MyLayers(2).EL = MyEls(i + 1)
                            ElseIf ku = MyB.MyLayers.Count - 1 Then
                                ' The zone bottom is in the last layer, so every layer between the
                                ' new one and the last is covered and removed. The last layer then
                                ' restarts at the zone bottom.
                                For k = MyB.MyLayers.Count - 2 To 2 Step -1
                                    MyB.MyLayers.RemoveAt(k)
                                Next
                                k = MyB.MyLayers.Count - 1
                                MyB.MyLayers(k).EL = MyEls(i + 1)
                            Else
                                ' The insert at index 1 moved every layer down one place, so ch is
                                ' shifted before use. The layer holding the zone bottom restarts
                                ' there and the covered layers above it are removed.
                                ch += 1
                                MyB.MyLayers(ch).EL = MyEls(i + 1)
                                For k = ch - 1 To 2 Step -1
                                    MyB.MyLayers.RemoveAt(k)
                                Next
                            End If
                        Else
                            ' Zone top and bottom fall in the same boring layer. That layer is
                            ' split into the zone layer and a copy of the host layer that resumes
                            ' at the zone bottom.
                            If j = ch Then

                                'LAYER IS REDEFINED INTO THE LAYER
                                MyL = New SoilLayer
                                MyL.EL = MyEls(i)
                                MyL.OCR = Max(MyOCR, 1.0)
                                MyL.LayerIndx = ic
                                MyL.Ko = Ko_nOCR(SLS(ic), MyOCR)
                                MyL2 = New SoilLayer
                                ' Copy writes the caller into the argument, so MyL2 takes the host
                                ' layer's soil. Setting its EL to the zone bottom makes it restart
                                ' below the zone, so EL is the top of a layer.
                                MyB.MyLayers(j).Copy(MyL2)
                                MyL2.EL = MyEls(i + 1)
                                ' A zone top strictly below the host layer top keeps the host
                                ' above it and inserts the zone layer after it. An equal or higher
                                ' top overwrites the host layer in place.
                                If MyEls(i) < MyB.MyLayers(j).EL Then
                                    MyB.MyLayers.Insert(j + 1, MyL)
                                    ku = j + 2

                                Else
                                    MyL.Copy(MyB.MyLayers(j))
                                    ku = j + 1
                                End If
                                'insert the last one always
                                MyB.MyLayers.Insert(ku, MyL2)
                            Else
                                'MORE THAN A LAYEr

                                'LAYER IS REDEFINED INTO THE LAYER
                                MyL = New SoilLayer
                                MyL.EL = MyEls(i)
                                MyL.OCR = Max(MyOCR, 1.0)
                                MyL.LayerIndx = ic
                                MyL.Ko = Ko_nOCR(SLS(ic), MyOCR)
                                MyL2 = New SoilLayer
                                ' The zone spans several layers, so the copy that resumes below
                                ' the zone takes the soil of the layer holding the zone bottom.
                                MyB.MyLayers(ch).Copy(MyL2)
                                MyL2.EL = MyEls(i + 1)
                                ku = ch
                                ' Same choice as the single-layer case: insert after layer j when
                                ' the zone top lies inside it, otherwise overwrite j. Inserting
                                ' moves layer ch down to ch + 1.
                                If MyEls(i) < MyB.MyLayers(j).EL Then
                                    MyB.MyLayers.Insert(j + 1, MyL)
                                    ku = ch + 1
                                    k = ch + 1
                                Else
                                    MyL.Copy(MyB.MyLayers(j))
                                    k = ch
                                End If
                                If MyEls(i) < MyB.MyLayers(ku).EL Then
                                    MyB.MyLayers.Insert(ku, MyL2)
                                Else
                                    MyL2.Copy(MyB.MyLayers(ku))
                                End If
                                ' Layers whose top lies strictly between the zone bottom and top
                                ' are covered by the zone layer and removed. The walk runs by
                                ' falling index so removals do not shift indexes still to visit.
                                For k = ku - 1 To j Step -1
                                    If MyB.MyLayers(k).EL > MyEls(i + 1) And MyB.MyLayers(k).EL < MyEls(i) Then
                                        MyB.MyLayers.RemoveAt(k)
                                    End If
                                Next k
                            End If
                        End If
                    Next i
                End If

            Catch ex As Exception
                ' Any exception is shown to the user, and the boring keeps whatever changes were
                ' made before it.
                MsgBox(ex.ToString)
            End Try

        End Sub
        ''' <summary>
        ''' True when the vertical line at x crosses the outline. An x outside the bounds returns
        ''' False without a cut, and errors also return False.
        ''' </summary>
        Public Function IsIntersected(ByRef x As Double) As Boolean
            'return true if the given polyline intersects the housing plane
            Dim MyEls() As Double
            Try
                If x < xMin Or x > Xmax Then Return False
                Return Inter_ClosedPath_MultiYatX(PT, MyEls, x, False)
            Catch ex As Exception
                Return False
            End Try

        End Function
        Public Function PointIsWithin(ByRef x As Double, ByRef EL As Double) As Boolean
            Return PointInPolygon(PT, x, EL)
        End Function
        ''' <summary>
        ''' Returns Nothing for a null or empty list, but an empty list when no active zone contains
        ''' the point. IsActive is indexed directly, so MyN must be within every zone's stage list.
        ''' </summary>
        Public Shared Function ReturnSoilRegionListAtPoints(ByRef x As Double, ByRef EL As Double, ByRef L As List(Of SoilZone), ByRef MyN As Integer) As List(Of Integer)
            Dim i As Integer
            Dim LD As New List(Of Integer)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing

            For i = 0 To L.Count - 1
                If L(i).IsActive(MyN) Then
                    If L(i).PointIsWithin(x, EL) Then LD.Add(i)
                End If
            Next

            Return LD

        End Function
        ''' <summary>
        ''' Elevations match when equal after rounding to three decimals, so 4.0004 matches 4.0.
        ''' </summary>
        Public Function FindPointIndexAtY(ByRef YtoMatch As Double) As List(Of Integer)
            Dim ResultList As New List(Of Integer)
            ' Loop through the points to find matches based on Y value
            For i As Integer = 0 To PT.Count - 1
                If Math.Round(PT(i).Y, 3) = Math.Round(YtoMatch, 3) Then
                    ResultList.Add(i)
                End If
            Next
            Return ResultList
        End Function
        ''' <summary>
        ''' Only neighbours are compared, not the last point with the first.
        ''' FixMatchingPointsEndStart handles that pair with precision 4 rather than 6.
        ''' </summary>
        Public Sub RemoveDuplicateConsecutivePoints()
            'if two adjacent points PT(i) and PT(i-1), have the same coordinates, then remove one of them
            ' Ensure the list is not empty and has at least three points
            If Me.PT Is Nothing OrElse Me.PT.Count < 3 Then Exit Sub

            ' Loop backwards through the list to avoid index shifting issues
            For i As Integer = Me.PT.Count - 1 To 1 Step -1
                ' Compare the current point with the previous one
                If Mod_Math.PointsMatch(Me.PT(i), Me.PT(i - 1), 6) Then
                    ' If they have the same coordinates, remove the current point
                    Me.PT.RemoveAt(i)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Treats the points up to the first highest one as the reference line and pushes every
        ''' later point down to at least minThickness below it. Example: reference elevation 10 at x
        ''' = 5 with minThickness 2 moves (5, 9) to (5, 8), while points at or below 8 stay. PT must
        ''' not be empty.
        ''' </summary>
        Public Sub FixOffsetLineCrossing(ByVal minThickness As Double)

            ' Step 1: Find the highest point in the polyline
            Dim highestPointIndex As Integer = 0
            Dim highestY As Double = PT(0).Y

            For i As Integer = 1 To PT.Count - 1
                If PT(i).Y > highestY Then
                    highestY = PT(i).Y
                    highestPointIndex = i
                End If
            Next

            ' Step 2: Split the polyline into the first part (reference) and second part (to modify)
            Dim firstPart As New List(Of Dpoint) ' Reference points
            Dim secondPart As New List(Of Dpoint) ' Points to modify

            ' Fill the first part (from the start to the highest point)
            For i As Integer = 0 To highestPointIndex
                firstPart.Add(Me.PT(i))
            Next

            ' Fill the second part (from the highest point to the end)
            For i As Integer = highestPointIndex To PT.Count - 1
                secondPart.Add(Me.PT(i))
            Next

            ' Step 3: Modify the second part by ensuring it's at least minThickness below the first part
            For i As Integer = 0 To secondPart.Count - 1
                Dim p As Dpoint = secondPart(i)

                ' Get the reference elevation (first part) at this point's X

                Dim refY As Double = GetReferenceElevation(p.X, firstPart)

                ' If the second part point is higher than the reference - minThickness, adjust it
                If p.Y > refY - minThickness Then
                    ' Adjust the Y value to be at least minThickness below the reference elevation
                    secondPart(i) = New Dpoint With {.X = p.X, .Y = refY - minThickness}
                End If
            Next

            ' Step 4: Rebuild the polyline by combining the first part and the modified second part
            PT.Clear()
            PT.AddRange(firstPart)
            ' secondPart(0) is the peak itself. Skipping it keeps the unadjusted peak from
            ' firstPart.
            For i As Integer = 1 To secondPart.Count - 1 ' Start from 1 to avoid duplicating the highest point
                PT.Add(secondPart(i))
            Next

        End Sub
        ''' <summary>
        ''' Interpolates linearly on the first segment whose x range contains x, and a segment
        ''' spanning under 0.0001 in x gives the mean of its ends. Outside the range it returns an
        ''' end elevation, chosen by comparing with the first point's x. Example: segment (0, 10) to
        ''' (4, 14) gives 12 at x = 2.
        ''' </summary>
        Private Function GetReferenceElevation(ByVal x As Double, ByVal referencePoints As List(Of Dpoint)) As Double
            ' Loop through the reference points and find where the X coordinate of the point fits in
            For i As Integer = 0 To referencePoints.Count - 2
                Dim p1 As Dpoint = referencePoints(i)
                Dim p2 As Dpoint = referencePoints(i + 1)

                ' Check if the x of the point is between x of p1 and p2
                If x >= Math.Min(p1.X, p2.X) AndAlso x <= Math.Max(p1.X, p2.X) Then
                    ' If the segment is vertical (no X range), return the average of the Y values
                    If Math.Abs(p2.X - p1.X) < 0.0001 Then
                        Return (p1.Y + p2.Y) / 2
                    End If

                    ' Perform linear interpolation to find the Y value at point.X
                    Dim t As Double = (x - p1.X) / (p2.X - p1.X)
                    Return p1.Y + t * (p2.Y - p1.Y)
                End If
            Next

            ' If no segment is found, it is outside the range: return the elevation of the closest end point
            If x < referencePoints(0).X Then
                Return referencePoints(0).Y ' X is before the first point
            Else
                Return referencePoints(referencePoints.Count - 1).Y ' X is after the last point
            End If
        End Function
        ''' <summary>
        ''' Drops a closing point equal to the first, so the ring is stored open. Lists of two
        ''' points or fewer are left as they are.
        ''' </summary>
        Public Sub FixMatchingPointsEndStart()
            ' Ensure the list is not empty and has more than two points
            If PT Is Nothing OrElse PT.Count <= 2 Then Exit Sub

            ' Index of the last point in the list
            Dim LastIndex As Integer = PT.Count - 1

            ' Compare the first point with the last point
            If Mod_Math.PointsMatch(PT.Item(0), PT(LastIndex), 4) Then
                ' If the first and last point are the same, remove the last point
                PT.RemoveAt(LastIndex)
            End If
        End Sub
        Public Shared Sub FixMatchingPoints(ByRef L As List(Of SoilZone))
            ' Ensure the list and items in the list are not empty
            If L IsNot Nothing Then
                For Each x In L
                    If Not x Is Nothing Then x.FixMatchingPointsEndStart()
                Next
            End If
        End Sub

    End Class
    ''' <summary>
    ''' MyStage is the first stage where SoilIndex and OCR apply. They hold until an entry with a
    ''' later stage.
    ''' </summary>
    Public Class SoilZoneStageProperties
        'this class keeps information about the soilZone at each stage
        'you can assign the stages that are active for the specific soilIndex
        'you can add a stage that is not defined in the list of the stages

        Public MyStage As Integer
        Public SoilIndex As Integer = 1 'index of the soil in the list SLS (defined in the MODsoils)
        Public OCR As Double = 1
        Public Function Clone() As SoilZoneStageProperties
            Dim mySSPS As New SoilZoneStageProperties
            mySSPS.MyStage = MyStage
            mySSPS.SoilIndex = SoilIndex
            mySSPS.OCR = OCR
            Return mySSPS
        End Function
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SoilZoneStageProperties), ByRef GENNAME As String)

            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", "List") 'ID fittizio
            Dim i As Integer = -1
            For Each x In L
                i += 1
                x.WriteToXML(w, i)
            Next
            w.WriteEndElement()

        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("SoilZoneStageProperties")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("MyStage", MyStage)
            w.WriteElementString("SoilIndex", SoilIndex)
            w.WriteElementString("OCR", OCR)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears L before reading, while the zone list readers append.
        ''' </summary>
        Public Shared Sub ReadList(ByRef w1 As XmlNodeList, ByRef L As List(Of SoilZoneStageProperties))
            Dim W2 As XmlNodeList
            Dim obj As SoilZoneStageProperties

            L.Clear()
            For Each w As XmlNode In w1
                Select Case w.LocalName
                    Case "SoilZoneStageProperties"
                        obj = New SoilZoneStageProperties()
                        W2 = w.ChildNodes
                        obj.ReadXML(W2)
                        L.Add(obj)
                End Select
            Next
        End Sub
        Public Sub ReadXML(ByRef x As XmlNodeList)
            For Each w As XmlNode In x
                Select Case w.LocalName
                    Case "MyStage" : MyStage = w.InnerText
                    Case "SoilIndex" : SoilIndex = w.InnerText
                    Case "OCR" : OCR = w.InnerText
                End Select
            Next
        End Sub
    End Class
    Public Class SoilZone3D

        'this is new and adds to the existing 2d version
        'TAGs are independent from the classic 2d soilzone
        'PER_INDEX, zTOP and zBOT are not for 3d
        Public Name As String
        ''' <summary>
        ''' TAG identifies a zone across clones and saves, and ReturnFromTag finds it by TAG.
        ''' TYPE_POINTS keeps PT as entered, while TYPE_PERIMETER rebuilds PT from a project
        ''' perimeter in ResetNodes.
        ''' </summary>
        Public TAG As String
        Public TYPE As Integer
        Public Const TYPE_POINTS As Integer = 0
        Public Const TYPE_PERIMETER As Integer = 1
        Public PER_INDEX As Integer
        ''' <summary>
        ''' zTOP and zBOT give the vertical extent used by ModifyBoring, ResetNodes and export,
        ''' while PT holds the plan outline.
        ''' </summary>
        Public zTOP As Double = 0
        Public zBOT As Double = 0
        Public PT As List(Of NODE) 'polygon (no HOLES) defining the boundaries of the soil zone
        Public IsActive As List(Of Boolean) 'true for the itemns that are active
        Public StageProperties As List(Of MOD_SoilZone.SoilZoneStageProperties)

        Public MyDetect As DetectionPath 'do not save

        Public xMin As Double 'do not save
        Public Xmax As Double 'do not save
        Public yMin As Double 'do not save
        Public yMax As Double 'do not save

        Public SoilIndex As List(Of Integer) 'index of soil corresponding to each stage (build at runtime)
        Public UseCustomFEmesh As Boolean = False 'if true, the PIER is meshed with the user specified density instead of the project default density
        Public MeshDensity As Double = 1.0 'default mesh size of the FE

        ''' <summary>
        ''' Shared by all 3D zones, and every constructor call advances it, so new zones get
        ''' SLZ3D_0, SLZ3D_1 and so on. It is saved and restored with the list so tags made after a
        ''' load do not repeat saved ones.
        ''' </summary>
        Public Shared NextItemTagCounter As Integer = -1

        Public Sub New(Optional SetTag As Boolean = False) 'qui ha senso un tag default per evitare problemi di ereditarieta sui boring duplicati dei campioni

            'default is points
            PT = New List(Of NODE)
            IsActive = New List(Of Boolean)
            StageProperties = New List(Of MOD_SoilZone.SoilZoneStageProperties)
            MyDetect = New DetectionPath
            SoilIndex = New List(Of Integer)
            UseCustomFEmesh = False
            MeshDensity = 1.0

            'assign default TAG
            TAG = GetNextTag()

        End Sub
        Public Shared Function GetNextTag()
            NextItemTagCounter += 1
            GetNextTag = "SLZ3D_" & CStr(NextItemTagCounter)
        End Function
        ''' <summary>
        ''' Returns the first zone with that tag, or Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of SoilZone3D), ByRef ValTag As String) As SoilZone3D
            For Each ND In ST3
                If ND.TAG = ValTag Then Return ND
            Next
            Return Nothing
        End Function
        Public Sub SetFromLine(ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef nST As Integer, Optional ByRef MySoilIndx As Integer = 1)
            'consideres an array of points to set the zone

            Dim MyMAX As Integer = x.GetUpperBound(0)
            Dim i As Integer
            Dim k As Integer
            Dim SLP As SoilZoneStageProperties

            'set points
            PT.Clear()
            If Path_IsClockWise(x, y) Then
                For i = MyMAX To 0 Step -1
                    PT.Add(New NODE(False) With {.X = x(i), .Y = y(i)})
                Next
            Else
                For i = 0 To MyMAX
                    PT.Add(New NODE(False) With {.X = x(i), .Y = y(i)})
                Next
            End If

            'set active
            ResetActive(nST)
            Dim val As Boolean = True
            SetActive(val, MyN, nST)

            'add one stage property
            SLP = New SoilZoneStageProperties
            SLP.SoilIndex = MySoilIndx
            SLP.MyStage = MyN
            StageProperties.Add(SLP)

            'set min and max
            SetMinMaxXY()
        End Sub
        Public Sub SetFromExistingPTS(ByRef MyN As Integer, ByRef nST As Integer, Optional ByRef MySoilIndx As Integer = 1)
            'consideres an array of points to set the zone
            Dim SLP As SoilZoneStageProperties

            'set active
            ResetActive(nST)
            Dim val As Boolean = True
            SetActive(val, MyN, nST)

            'add one stage property
            SLP = New SoilZoneStageProperties
            SLP.SoilIndex = MySoilIndx
            SLP.MyStage = MyN
            StageProperties.Add(SLP)

            'set min and max
            SetMinMaxXY()
        End Sub
        Public Shared Sub AddStage(ByRef z As List(Of SoilZone))
            'add an item at the end of the list for all models
            For Each li As SoilZone In z
                li.AddStage()
            Next
        End Sub
        Public Sub AddStage()
            'add an item at the end of the list
            Dim i As Integer = IsActive.Count - 1
            If i >= 0 Then
                IsActive.Add(IsActive(i))
            Else
                IsActive.Add(True)
            End If
        End Sub
        ''' <summary>
        ''' Resizes IsActive to nSTMAX + 1 entries: new stages copy the last state, and extra ones
        ''' are removed from the end. Example: 3 entries with nSTMAX = 4 append two copies of entry
        ''' 2, and 6 entries with nSTMAX = 3 remove entries 5 and 4. The list must not be empty when
        ''' growing.
        ''' </summary>
        Public Sub AddStage(ByRef nSTMAX As Integer)
            Dim i As Integer = -1
            If IsActive IsNot Nothing Then
                i = IsActive.Count - 1
            End If


            If i < nSTMAX Then
                For j As Integer = i + 1 To nSTMAX
                    IsActive.Add(IsActive(i))
                Next
            ElseIf i > nSTMAX Then
                For j As Integer = i To Math.Max(nSTMAX + 1, 0) Step -1
                    IsActive.RemoveAt(j)
                Next
            End If
        End Sub
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef Z As List(Of SoilZone3D))
            'add an item at the end of the list for all models
            For Each li In Z
                li.DeleteStage(MyN)
            Next
        End Sub
        Public Sub DeleteStage(ByRef MyN As Integer)
            'insert an item in the list
            IsActive.RemoveAt(MyN)
            For Each li As SoilZoneStageProperties In StageProperties
                If li.MyStage >= MyN Then
                    li.MyStage -= 1
                    li.MyStage = Max(li.MyStage, 0)
                End If
            Next
        End Sub
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef z As List(Of SoilZone3D))
            'add an item at the end of the list for all models
            For Each li In z
                li.InsertStage(MyN)
            Next
        End Sub
        Public Sub InsertStage(ByRef MyN As Integer)
            'insert an item in the list
            Dim val As Boolean = IsActive(MyN)
            IsActive.Insert(MyN, val)
            For Each li As SoilZoneStageProperties In StageProperties
                If li.MyStage > MyN Then
                    li.MyStage += 1
                End If
            Next
        End Sub
        Public Sub MatchSoilIndexes(ByRef ISL As List(Of Integer))
            'if the ISL list is modified, match the index to keep the right soil name
            Dim MyND As Integer
            For MyND = StageProperties.Count - 1 To 0 Step -1
                If ISL IsNot Nothing Then
                    Dim i As Integer
                    For i = 0 To ISL.Count - 1
                        If StageProperties(MyND).SoilIndex = ISL(i) Then
                            StageProperties(MyND).SoilIndex = i
                            GoTo nxtND
                        End If
                    Next i
                    'if it gets here, no match was found
                    StageProperties(MyND).SoilIndex = 1
                End If
nxtND:
            Next MyND
        End Sub
        Public Sub ResetActive(ByRef nST As Integer)
            Dim i As Integer
            IsActive.Clear()
            For i = 0 To nST
                IsActive.Add(False)
            Next i
        End Sub
        Public Sub SetActive(ByRef val As Boolean, ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            'sets the active stages between stage numbers MyN1 and MyN2
            Dim ie As Integer = IsActive.Count - 1
            Dim i As Integer
            For i = MyN1 To MyN2
                If i <= ie Then
                    IsActive(i) = val
                Else
                    IsActive.Add(val)
                End If
            Next i
        End Sub

        ''' <summary>
        ''' True keeps the tag so the copy stands for the same zone, and False gives a new one.
        ''' Either way, constructing the copy advances the tag counter.
        ''' </summary>
        Public Function Clone(ByVal OptCloneTag As Boolean) As SoilZone3D
            Dim mySZ As New SoilZone3D
            'clonea tutto meno il TAG
            If OptCloneTag Then
                mySZ.TAG = TAG
            Else
                mySZ.TAG = GetNextTag()
            End If

            mySZ.Name = Name
            For Each MyP As NODE In PT
                mySZ.PT.Add(MyP.Clone(True))
            Next
            If IsActive IsNot Nothing Then
                For Each myb In IsActive
                    mySZ.IsActive.Add(myb)
                Next
            End If
            mySZ.Xmax = Xmax
            mySZ.xMin = xMin
            mySZ.yMax = yMax
            mySZ.yMin = yMin
            mySZ.zTOP = zTOP
            mySZ.zBOT = zBOT
            mySZ.TYPE = TYPE
            mySZ.PER_INDEX = PER_INDEX
            For Each myi In SoilIndex
                mySZ.SoilIndex.Add(myi)
            Next
            For Each ssp In StageProperties
                mySZ.StageProperties.Add(ssp.Clone)
            Next
            mySZ.MeshDensity = MeshDensity
            mySZ.UseCustomFEmesh = UseCustomFEmesh

            Return mySZ

        End Function
        ''' <summary>
        ''' Copies keep their tags, so tag lookups work the same on the copied list.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SoilZone3D)) As List(Of SoilZone3D)
            Dim ZL As New List(Of SoilZone3D)
            For Each z In L
                ZL.Add(z.Clone(True))
            Next
            Return ZL
        End Function
        Public Sub Move(ByRef DX As Double, ByRef DY As Double)


            For Each p In PT
                p.X += DX
                p.Y += DY
            Next
            SetMinMaxXY()
        End Sub
        Public Shared Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef z As List(Of SoilZone))
            For Each M In z
                M.ModifyUnits(U)
            Next
        End Sub
        ''' <summary>
        ''' Z coordinates, zTOP and zBOT scale too.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion)
            Dim sf As Double = U.L

            For Each p In PT
                p.X *= sf
                p.Y *= sf
                p.Z *= sf
            Next

            zBOT *= sf
            zTOP *= sf
            xMin *= sf
            yMax *= sf
            Xmax *= sf
            yMin *= sf
            MeshDensity *= sf
        End Sub
        Public Function GetActiveState(ByRef MyN As Integer) As Boolean
            'Returns the active state for the object with index MyN
            'if the list is empty or the stage is not found, the function returns FALSE

            If IsActive.Count > 0 Then
                Dim x As Integer = IsActive.Count - 1
                x = Min(x, MyN)
                Return IsActive(x)
            Else
                Return False
            End If

        End Function
        Public Function GetSoilIndexAtStage(ByRef MyN As Integer, ByRef MyOCR As Double) As Integer
            'returns the soil index of the soil at the given stage

            Dim INDX As Integer = -1
            Dim MYSTAGE As Integer = 0
            'set defaults
            MyOCR = 1.0
            If StageProperties.Count > 0 Then
                INDX = StageProperties(0).SoilIndex
                MyOCR = StageProperties(0).OCR
            End If

            'loop to find the closest stage
            For Each ST As SoilZoneStageProperties In StageProperties
                If ST.MyStage >= MYSTAGE And ST.MyStage <= MyN Then
                    MYSTAGE = ST.MyStage
                    INDX = ST.SoilIndex
                    MyOCR = ST.OCR
                End If
            Next
            'return
            Return INDX
        End Function
        Public Sub SetMinMaxXY()

            Dim i As Integer
            If PT.Count > 0 Then

                Xmax = PT(0).X
                yMax = PT(0).Y
                xMin = PT(0).X
                yMin = PT(0).Y

                If PT.Count > 1 Then
                    For i = 0 To PT.Count - 1
                        Xmax = Max(Xmax, PT(i).X)
                        yMax = Max(yMax, PT(i).Y)
                        xMin = Min(xMin, PT(i).X)
                        yMin = Min(yMin, PT(i).Y)
                    Next i
                End If
            End If

        End Sub
        Public Sub SetSoilIndexesForAllStages(ByRef nST As Integer)
            'set the list of soil indexes for all stages
            SoilIndex.Clear()
            Dim i As Integer
            Dim myLL As Double
            For i = 0 To nST
                If IsActive(i) Then
                    SoilIndex.Add(GetSoilIndexAtStage(i, myLL))
                Else
                    SoilIndex.Add(-1)
                End If
            Next

        End Sub
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of SoilZone3D))
            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", "List")
            w.WriteElementString("NextItemTagCounter", NextItemTagCounter)
            Dim i As Integer = -1
            For Each x In L
                i += 1
                x.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef w1 As XmlNodeList, ByRef L As List(Of SoilZone3D))
            Dim W2 As XmlNodeList
            Dim obj As SoilZone3D
            If L Is Nothing Then L = New List(Of SoilZone3D)
            For Each w As XmlNode In w1
                Select Case w.LocalName
                    Case "NextItemTagCounter" : NextItemTagCounter = w.InnerText
                    Case "SoilZone3D"
                        obj = New SoilZone3D(False)
                        W2 = w.ChildNodes
                        obj.ReadXML(W2)
                        L.Add(obj)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)

            w.WriteStartElement("SoilZone3D")
            w.WriteStartAttribute("ID", ID)

            w.WriteElementString("TAG", TAG)
            w.WriteElementString("Name", Name)
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("PER_INDEX", PER_INDEX)

            WriteNodeListToXML(w, PT, "PT", "List")
            WriteBooleanListToXML(w, "IsActive", IsActive, "List")
            w.WriteElementString("xMin", xMin)
            w.WriteElementString("xMax", Xmax)
            w.WriteElementString("yMin", yMin)
            w.WriteElementString("yMax", yMax)
            w.WriteElementString("zTOP", zTOP)
            w.WriteElementString("zBOT", zBOT)
            WriteIntegerListToXML(w, "SoilIndex", SoilIndex, "List")
            SoilZoneStageProperties.WriteXMLlist(w, StageProperties, "StageProperties")
            w.WriteElementString("MeshDensity", MeshDensity)
            w.WriteElementString("UseCustomFEmesh", UseCustomFEmesh)
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef w1 As XmlNodeList)

            For Each w As XmlNode In w1
                Select Case w.LocalName
                    Case "TAG" : TAG = w.InnerText
                    Case "Name" : Name = w.InnerText
                    Case "TYPE" : TYPE = w.InnerText
                    Case "PER_INDEX" : PER_INDEX = w.InnerText
                    Case "PT" : ReadNodeListXML(w.ChildNodes, PT, False)
                    Case "IsActive" : ReadBooleanListFromXML(w, IsActive)
                    Case "xMin" : xMin = w.InnerText
                    Case "xMax" : Xmax = w.InnerText
                    Case "yMin" : yMin = w.InnerText
                    Case "yMax" : yMax = w.InnerText
                    Case "StageProperties" : SoilZoneStageProperties.ReadList(w.ChildNodes, StageProperties)
                    Case "SoilIndex" : ReadIntegerListFromXML(w, SoilIndex)
                    Case "MeshDensity" : MeshDensity = w.InnerText
                    Case "UseCustomFEmesh" : UseCustomFEmesh = w.InnerText
                    Case "zTOP" : zTOP = w.InnerText
                    Case "zBOT" : zBOT = w.InnerText
                    Case Else

                End Select
            Next

            'recalculate min and max
            SetMinMaxXY()

        End Sub
        Public Shared Function ReturnDetectedList(ByRef x1 As Integer, ByRef y1 As Integer, ByRef T As List(Of SoilZone)) As List(Of Integer)
            'find all the foundation indexes detected by the point x1,y1
            If T.Count = 0 Then Return Nothing
            Dim AL As New List(Of Integer)
            Dim i As Integer = -1
            For Each f As SoilZone In T
                i += 1
                If f.MyDetect.IsDetected(x1, y1) Then AL.Add(i)
            Next
            If AL.Count > 0 Then
                Return AL
            Else
                Return Nothing
            End If

        End Function
        Public Shared Sub AdjustBoringForZones(ByRef MyB As MOD_BoringClass.Boring, ByRef MyN As Integer, ByRef x As Double, ByRef SLS As List(Of Soil), ByRef MyZones As List(Of SoilZone))
            'adjust a boring to take into account soil zones
            'it picks the soil layers information from SLS list using the proper index
            For Each sZone In MyZones
                'remember that is a sub so modifies myb
                sZone.ModifyBoring(MyB, MyN, x, SLS)
            Next
        End Sub
        ''' <summary>
        ''' The boring at plan point (x, y) changes only if that point is inside the outline. The
        ''' zone then spans zTOP to zBOT in elevation instead of the crossings used in 2D.
        ''' </summary>
        Public Sub ModifyBoring(ByRef MyB As MOD_BoringClass.Boring, ByRef MyN As Integer, ByRef x As Double, ByRef y As Double, ByRef SLS As List(Of Soil))
            'modify the boring passing through the point x,y (that is within the zone)

            Try

                Dim MyEls() As Double
                Dim MyOCR As Double
                Dim i As Integer
                Dim j As Integer
                Dim k As Integer
                Dim ic As Integer
                Dim ch As Integer
                Dim ku As Integer
                Dim MyL As SoilLayer
                Dim MyL2 As SoilLayer
                Dim OBJ_IS_ACTIVE As Boolean 'true if the object is active in the current stage

                'exit if inactive
                OBJ_IS_ACTIVE = GetActiveState(MyN)
                If OBJ_IS_ACTIVE = False Then Exit Sub

                'if the path is too small exit the sub
                If PT.Count <= 2 Then Exit Sub
                If x < xMin Or x > Xmax Then Exit Sub
                If y < yMin Or y > yMax Then Exit Sub

                If PointInPolygon(PT, x, y) Then

                    ReDim MyEls(1)
                    MyEls(0) = zTOP
                    MyEls(1) = zBOT

                    ic = GetSoilIndexAtStage(MyN, MyOCR)

                    'Use OCR=soilZone.ocr in Ko set
                    'OCR inserted in the boring

                    'sort the elevations
                    Array_Sort(MyEls, True)
                    ' Equal zTOP and zBOT collapse to one value, and the next check leaves the
                    ' boring as it is. With two values the upper bound is 1, so the odd-count trim
                    ' below never applies.
                    Array_removeDuplicate(MyEls)

                    'with a single elevation the boring is not modified
                    If MyEls.GetUpperBound(0) = 0 Then Exit Sub

                    j = MyEls.GetUpperBound(0)
                    If IsEven(j) Then
                        Array_RemoveItem(MyEls, j - 1)
                    End If

                    'go through the layers in the boring...
                    k = MyEls.GetUpperBound(0) 'the number of intersection has changed
                    Dim TOP As Double = MyB.MyLayers(0).EL
                    For i = 0 To k Step 2
                        'This only works if the line subdivides at least in two elevations
                        'search the layer index of the soil Zone
                        j = LayerIndexAtEL(MyB, MyEls(i))
                        'search the index of the bottom layer in the boring intersected by the zone going up
                        ch = LayerIndexAtEL(MyB, MyEls(i + 1))

                        If j < 1 Then 'LAYER IS REDEFINED UP TO THE SURFACE
                            MyL = New SoilLayer
                            MyL.EL = MyEls(i)
                            MyL.OCR = Max(MyOCR, 1.0)
                            MyL.LayerIndx = ic
                            MyL.Ko = Ko_nOCR(SLS(ic), MyOCR)
                            MyB.MyLayers.Insert(1, MyL)

                            'bottom
                            ku = ch
                            If ku < 1 Then
                                MyB.MyLayers(2).EL = MyEls(i + 1)
                            ElseIf ku = MyB.MyLayers.Count - 1 Then
                                For k = MyB.MyLayers.Count - 2 To 2 Step -1
                                    MyB.MyLayers.RemoveAt(k)
                                Next
                                k = MyB.MyLayers.Count - 1
                                MyB.MyLayers(k).EL = MyEls(i + 1)
                            Else
                                ch += 1
                                MyB.MyLayers(ch).EL = MyEls(i + 1)
                                For k = ch - 1 To 2 Step -1
                                    MyB.MyLayers.RemoveAt(k)
                                Next
                            End If
                        Else
                            If j = ch Then

                                'LAYER IS REDEFINED INTO THE LAYER
                                MyL = New SoilLayer
                                MyL.EL = MyEls(i)
                                MyL.OCR = Max(MyOCR, 1.0)
                                MyL.LayerIndx = ic
                                MyL.Ko = Ko_nOCR(SLS(ic), MyOCR)
                                MyL2 = New SoilLayer
                                MyB.MyLayers(j).Copy(MyL2)
                                MyL2.EL = MyEls(i + 1)
                                If MyEls(i) < MyB.MyLayers(j).EL Then
                                    MyB.MyLayers.Insert(j + 1, MyL)
                                    ku = j + 2

                                Else
                                    MyL.Copy(MyB.MyLayers(j))
                                    ku = j + 1
                                End If
                                'insert the last one always
                                MyB.MyLayers.Insert(ku, MyL2)
                            Else
                                'MORE THAN A LAYEr

                                'LAYER IS REDEFINED INTO THE LAYER
                                MyL = New SoilLayer
                                MyL.EL = MyEls(i)
                                MyL.OCR = Max(MyOCR, 1.0)
                                MyL.LayerIndx = ic
                                MyL.Ko = Ko_nOCR(SLS(ic), MyOCR)
                                MyL2 = New SoilLayer
                                MyB.MyLayers(ch).Copy(MyL2)
                                MyL2.EL = MyEls(i + 1)
                                ku = ch
                                If MyEls(i) < MyB.MyLayers(j).EL Then
                                    MyB.MyLayers.Insert(j + 1, MyL)
                                    ku = ch + 1
                                    k = ch + 1
                                Else
                                    MyL.Copy(MyB.MyLayers(j))
                                    k = ch
                                End If
                                If MyEls(i) < MyB.MyLayers(ku).EL Then
                                    MyB.MyLayers.Insert(ku, MyL2)
                                Else
                                    MyL2.Copy(MyB.MyLayers(ku))
                                End If
                                For k = ku - 1 To j Step -1
                                    If MyB.MyLayers(k).EL > MyEls(i + 1) And MyB.MyLayers(k).EL < MyEls(i) Then
                                        MyB.MyLayers.RemoveAt(k)
                                    End If
                                Next k
                            End If
                        End If
                    Next i
                End If

            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

        End Sub
        Public Function IsIntersected(ByRef x As Double, ByRef y As Boolean) As Boolean
            'return true if the given polyline intersects the housing plane
            Try
                Return PointInPolygon(PT, x, y)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Every point gets Z = zTOP. For TYPE_PERIMETER, PT is rebuilt from the perimeter's nodes
        ''' in order, skipping nodes that cannot be resolved. An out-of-range PER_INDEX leaves PT as
        ''' it is. Bounds are not recomputed here.
        ''' </summary>
        Public Sub ResetNodes(ByRef P3 As Project3D_Deep)

            Dim ND As NODE
            For Each ND In PT
                ND.Z = zTOP
            Next

            Select Case TYPE
                Case TYPE_POINTS

                    'does nothing magic yet
                    For Each ND In PT
                        ND.Z = zTOP
                    Next

                Case TYPE_PERIMETER
                    If PER_INDEX < 0 Then Exit Sub
                    If PER_INDEX > P3.Perimeters3D.Count - 1 Then Exit Sub
                    PT.Clear()
                    Dim i As Integer
                    For i = 0 To P3.Perimeters3D(PER_INDEX).PTS.Count - 1
                        Dim ND3 As MOD_RC_Slab.Node3D = P3.Perimeters3D(PER_INDEX).PTS(i).ReturnNode3D(P3.NODES, P3.NODES_VAR)
                        If ND3 IsNot Nothing Then
                            PT.Add(New NODE(False) With {.X = ND3.X, .Y = ND3.Y, .Z = zTOP})
                        End If
                    Next


            End Select
        End Sub
        ''' <summary>
        ''' Offsets copies of the coordinates, so PT is unchanged. SCLP scales both axes and the
        ''' last line closes the ring. With no points the indexing fails inside the Try and an empty
        ''' path comes back.
        ''' </summary>
        Public Function GenerateGraphicsPath(ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                     ByRef SCLP As Double, ByRef MyOffset As Double) As System.Drawing.Drawing2D.GraphicsPath

            Dim i As Integer
            Dim MyMAX As Integer = PT.Count - 1
            Dim MyX() As Integer
            Dim MyY() As Integer
            Dim Xtmp() As Double
            Dim Ytmp() As Double
            Dim OBJ_GP As New System.Drawing.Drawing2D.GraphicsPath()

            Try
                ReDim MyX(MyMAX)
                ReDim MyY(MyMAX)
                ReDim Xtmp(MyMAX)
                ReDim Ytmp(MyMAX)

                For i = 0 To MyMAX
                    Xtmp(i) = PT(i).X
                    Ytmp(i) = PT(i).Y
                Next

                If MyOffset <> 0.0 Then
                    Offset_Path(Xtmp, Ytmp, Xtmp, Ytmp, MyOffset, False)
                End If

                i = 0
                MyX(i) = CInt(Xo + (Xtmp(i) - MyG.Xmin) * SCLP)
                MyY(i) = CInt(Yo + (MyG.Ymax - Ytmp(i)) * SCLP)
                For i = 1 To MyMAX
                    MyX(i) = CInt(Xo + (Xtmp(i) - MyG.Xmin) * SCLP)
                    MyY(i) = CInt(Yo + (MyG.Ymax - Ytmp(i)) * SCLP)
                    OBJ_GP.AddLine(MyX(i - 1), MyY(i - 1), MyX(i), MyY(i))
                Next
                OBJ_GP.AddLine(MyX(MyMAX), MyY(MyMAX), MyX(0), MyY(0)) 'chiude la figura

            Catch ex As Exception

            End Try

            Return OBJ_GP

        End Function
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of SoilZone3D))
            If L Is Nothing Then Exit Sub
            For Each z In L
                z.AddStage(nSTMAX)
            Next
        End Sub
        ''' <summary>
        ''' Each outline point becomes a vertical segment from zTOP in the start arrays to zBOT in
        ''' the end arrays. All six arrays are reallocated to PT.Count entries.
        ''' </summary>
        Public Sub SetExportCoordinates(ByRef xi() As Double, ByRef yi() As Double, ByRef zi() As Double, ByRef xf() As Double, ByRef yf() As Double, ByRef zf() As Double)
            Dim i As Integer

            Dim MyMAX As Integer = PT.Count - 1

            ReDim xi(MyMAX)
            ReDim yi(MyMAX)
            ReDim zi(MyMAX)
            ReDim xf(MyMAX)
            ReDim yf(MyMAX)
            ReDim zf(MyMAX)
            For i = 0 To MyMAX
                xi(i) = PT(i).X
                yi(i) = PT(i).Y
                zi(i) = zTOP
                xf(i) = PT(i).X
                yf(i) = PT(i).Y
                zf(i) = zBOT
            Next
        End Sub

    End Class

End Module
