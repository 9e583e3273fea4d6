' Holds one mesh zone: a closed outline of points with a bounding box and a density value, used to
' confine or modify the mesh in an area. Points enter through SetFromLine, ReadXML or Clone, and
' the code paths that set or shift them recompute the bounding box with SetMinMaxXY, which
' IsIntersected uses as a quick rejection test. Draw maps the points to screen coordinates and
' keeps a copy of the closed path in MyDetect, which ReturnDetectedList then hit-tests. Zone lists
' are written as MeshZone elements under one parent element and read back by matching element
' names.
Imports System.Xml
Module MOD_MeshZone
    Public Class MeshZone

        'this class list defines an area with a maximum element area
        'it may be used to confine the mesh to a specified area, or modify the mesh in an area

        'zone name
        Public Name As String

        'zone outline
        Public PT As New List(Of Dpoint)

        'graphics path and detection region (obtained when last drawn)
        Public MyDetect As New DetectionPath

        'bounding box
        Public xMin As Double
        Public Xmax As Double
        Public yMin As Double
        Public yMax As Double

        'mesh control
        Public MeshDensity As Double = 1

        ''' <summary>
        ''' Reads y(i) for every index of x, so both arrays need the same length. A path that
        ''' Path_IsClockWise reports as clockwise is stored reversed, so clockwise input A,B,C is
        ''' stored as C,B,A. Empty arrays (upper bound -1) leave PT empty and the old bounding box
        ''' in place.
        ''' </summary>
        Public Sub SetFromLine(ByRef x() As Double, ByRef y() As Double)

            'the line should be traced clockwise (with y increasing upwards, x increasing to the left)
            Dim N As Integer = x.GetUpperBound(0)
            ' Clearing first makes each call replace the outline rather than append to it.
            PT.Clear()


            'set path arrangement
            If Mod_Math.Path_IsClockWise(x, y) Then
                If x.GetUpperBound(0) >= 0 Then
                    For i = x.GetUpperBound(0) To 0 Step -1
                        PT.Add(New Dpoint With {.X = x(i), .Y = y(i)})
                    Next
                End If
            Else
                'counterclockwise path kept in order
                If x.GetUpperBound(0) >= 0 Then
                    For i = 0 To x.GetUpperBound(0)
                        PT.Add(New Dpoint With {.X = x(i), .Y = y(i)})
                    Next
                End If
            End If
            SetMinMaxXY()
        End Sub

        ''' <summary>
        ''' Only recomputes the bounding box from the points already held in PT.
        ''' </summary>
        Public Sub SetFromExistingPTS(ByRef MyN As Integer, ByRef nST As Integer, Optional ByRef MySoilIndx As Integer = 1)

            SetMinMaxXY()
        End Sub

        ''' <summary>
        ''' Deep-copies each zone; a Nothing list gives an empty list, not Nothing.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of MeshZone)) As List(Of MeshZone)
            Dim OUT As New List(Of MeshZone)
            If Not L Is Nothing Then
                For Each tp In L
                    OUT.Add(tp.Clone)
                Next
            End If

            Return OUT
        End Function

        ''' <summary>
        ''' Points are copied into new Dpoint objects, so Move or ModifyUnits on the clone leaves
        ''' the original outline alone. MyDetect is not copied; the clone keeps the new
        ''' DetectionPath created by its field declaration.
        ''' </summary>
        Public Function Clone() As MeshZone
            Dim C As New MeshZone
            C.Name = Name
            For Each P In PT
                C.PT.Add(New Dpoint With {.X = P.X, .Y = P.Y})
            Next
            C.Xmax = Xmax
            C.xMin = xMin
            C.yMax = yMax
            C.yMin = yMin
            C.MeshDensity = MeshDensity
            Return C
        End Function

        ''' <summary>
        ''' Shifts the stored points in place and rebuilds the box, e.g. a box from 0 to 10 moved by
        ''' DX=2 becomes 2 to 12. MyDetect keeps the old position until the next Draw.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DY As Double)
            For Each P In PT
                P.X += DX
                P.Y += DY
            Next
            SetMinMaxXY()
        End Sub

        ''' <summary>
        ''' Works on SoilZone items, handing each one to its own ModifyUnits.
        ''' </summary>
        Public Shared Sub ModifyUnits(ByRef U As UnitConversion, ByRef z As List(Of SoilZone))

            'method to modify units of SoilZones
            For Each zz In z
                zz.ModifyUnits(U)
            Next

        End Sub

        ''' <summary>
        ''' Everything is multiplied by the length factor U.L, including MeshDensity, which is
        ''' scaled as a length. With U.L=1000, point (1.5, 2) becomes (1500, 2000) and a density of
        ''' 1 becomes 1000.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion)

            'method to modify units of MeshZone
            For Each p In PT
                p.X *= U.L
                p.Y *= U.L
            Next

            xMin *= U.L
            yMax *= U.L
            Xmax *= U.L
            yMin *= U.L
            MeshDensity *= U.L
        End Sub

        Public Sub Draw(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Xo As Double, ByRef Yo As Double)
            If PT.Count > 0 Then

                'set graphics path to store detection path
                Dim GRP As New Drawing2D.GraphicsPath

                'set point array to draw
                Dim p(PT.Count - 1) As PointF

                Dim Mypen As Pen
                ' X is offset from MyG.Xmin. Y is measured down from MyG.Ymax, so higher world Y
                ' draws higher on screen. With Ymax=10, ScaleY=5 and Yo=0, a point at Y=8 lands 10
                ' pixels down.
                For i = 0 To PT.Count - 1
                    p(i).X = Xo + (PT(i).X - MyG.Xmin) * MyG.ScaleX
                    p(i).Y = Yo + (MyG.Ymax - PT(i).Y) * MyG.ScaleY
                Next


                'add region to graphics path
                GRP.AddLines(p)
                GRP.CloseFigure()

                'draw line
                Mypen = New Pen(Color.Black)
                Mypen.DashStyle = Drawing2D.DashStyle.Dash
                Mypen.DashStyle = Drawing2D.DashStyle.DashDotDot
                g.DrawPath(Mypen, GRP)
                Mypen.Dispose()

                'set detection path
                MyDetect.GRP = New Drawing2D.GraphicsPath
                MyDetect.GRP.AddPath(GRP, False)
                GRP.Dispose()

            End If

        End Sub

        ''' <summary>
        ''' With an empty outline the previous box values are left unchanged. Seeding from the first
        ''' point avoids needing sentinel extremes.
        ''' </summary>
        Public Sub SetMinMaxXY()

            If PT.Count > 0 Then
                Xmax = PT(0).X
                yMax = PT(0).Y
                xMin = PT(0).X
                yMin = PT(0).Y


                If PT.Count > 1 Then
                    For i = 0 To PT.Count - 1
                        Xmax = Math.Max(Xmax, PT(i).X)
                        yMax = Math.Max(yMax, PT(i).Y)
                        xMin = Math.Min(xMin, PT(i).X)
                        yMin = Math.Min(yMin, PT(i).Y)

                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each zone is passed its zero-based position in L as its ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of MeshZone))

            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", "List")


            Dim ix As Integer = -1
            For Each z In L
                ix += 1
                z.WriteToXML(w, ix)
            Next

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Appends to L and does not clear it, creating L when Nothing; because L is ByRef, the
        ''' caller sees the new list. Child nodes not named MeshZone are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef w1 As Xml.XmlNodeList, ByRef L As List(Of MeshZone))

            If L Is Nothing Then L = New List(Of MeshZone)

            For Each XMLitem1 As XmlNode In w1

                Select Case XMLitem1.LocalName



                    Case "MeshZone"

                        Dim z As New MeshZone
                        z.ReadXML(XMLitem1.ChildNodes)
                        L.Add(z)

                End Select
            Next


        End Sub

        ''' <summary>
        ''' Numbers go through VB's implicit Double-to-String conversion and come back through CDbl,
        ''' both of which depend on the current culture settings.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)

            'start mesh zone
            w.WriteStartElement("MeshZone")
            w.WriteStartAttribute("ID", ID)

            'enter parameters
            w.WriteElementString("Name", Name)
            WriteDpointListToXML(w, PT, "PT", "List")
            w.WriteElementString("xMin", xMin)
            w.WriteElementString("xMax", Xmax)
            w.WriteElementString("yMin", yMin)
            w.WriteElementString("yMax", yMax)

            w.WriteElementString("MeshDensity", MeshDensity)
            'end mesh zone
            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Unrecognised elements are ignored. The closing SetMinMaxXY overwrites the stored box
        ''' values whenever points were read.
        ''' </summary>
        Public Sub ReadXML(ByRef w1 As Xml.XmlNodeList)

            For Each XMLitem1 As XmlNode In w1

                'read zone
                Select Case XMLitem1.LocalName

                    Case "Name"
                        Name = XMLitem1.InnerText

                    Case "PT"
                        ReadDpointListFromXML(XMLitem1, PT)
                    Case "xMin"
                        xMin = CDbl(XMLitem1.InnerText)
                    Case "xMax"
                        Xmax = CDbl(XMLitem1.InnerText)
                    Case "yMin"
                        yMin = CDbl(XMLitem1.InnerText)
                    Case "yMax"
                        yMax = CDbl(XMLitem1.InnerText)
                    Case "MeshDensity"
                        MeshDensity = CDbl(XMLitem1.InnerText)
                End Select

            Next


            SetMinMaxXY()

        End Sub

        ''' <summary>
        ''' Returns Nothing, not an empty list, both when T is empty and when nothing is hit.
        ''' Returned indices are zero-based positions in T.
        ''' </summary>
        Public Shared Function ReturnDetectedList(ByRef x1 As Integer, ByRef y1 As Integer, ByRef T As List(Of MeshZone)) As List(Of Integer)

            'end if no layers
            If T.Count = 0 Then
                Return Nothing
            End If

            Dim DetectedLayers As New List(Of Integer)

            Dim ix As Integer = -1
            For Each tp In T
                ix += 1

                If tp.MyDetect.IsDetected(x1, y1) Then
                    DetectedLayers.Add(ix)
                End If
            Next

            If DetectedLayers.Count > 0 Then
                Return DetectedLayers
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' An x outside xMin..Xmax returns False without calling Inter_ClosedPath_MultiYatX, e.g.
        ''' x=12 against a box from 0 to 10. Values equal to the bounds go on to the path test. The
        ''' y values found are not returned, and any exception gives False.
        ''' </summary>
        Function IsIntersected(ByRef x As Double) As Boolean
            Try
                If x < xMin Or x > Xmax Then Return False
                Dim yd() As Double
                Return Inter_ClosedPath_MultiYatX(PT, yd, x, False)
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Module
