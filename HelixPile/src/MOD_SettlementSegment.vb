' Computes and draws ground-surface displacement beside the walls of a 3D excavation model, one
' result set per construction stage. GlobalSettlements.SetFrom3Dmodel builds one
' StageGlobalSettlement per stage, either in sequence or on worker threads, and then gathers the
' extremes that set a colour scale shared by all stages. Each stage makes one SettlementSegment
' per wall segment from that stage's design-section profile and lays a rectangular grid of
' SettlementPoint objects beside each segment. It takes their ground elevation from the first
' topographic surface, sums every segment's contribution into DV, triangulates the points with DV
' as height and splits the triangles into StepDV bands for filled drawing. State is shared through
' GlobalSettlements3D, InitTunnelPTS and the shared fields of GlobalSettlementMaxMin, and each
' class saves and loads itself through paired WriteToXML and ReadXML routines.
Imports System.Xml

Module MOD_SettlementSegment
    ''' <summary>
    ''' Module-wide result set. The threaded workers started by SetFrom3Dmodel and the VisiblePTS
    ''' filters in the stage draw routines read this instance directly, not the instance they are
    ''' called on.
    ''' </summary>
    Public GlobalSettlements3D As New GlobalSettlements
    ''' <summary>
    ''' Passed by reference to stage 0 and to every worker stage during a threaded run, and reset to
    ''' Nothing before and after that run.
    ''' </summary>
    Public InitTunnelPTS As List(Of SettlementPoint)

    ''' <summary>
    ''' One plan grid point: x and y are plan coordinates and z is ground elevation. DV is vertical
    ''' displacement, DX and DY are horizontal components, and DXY and DIRECTION are derived from DX
    ''' and DY by SetDXYandDirection.
    ''' </summary>
    Public Class SettlementPoint
        Public Property x As Double
        Public Property y As Double
        Public Property z As Double
        Public Property DV As Double
        Public Property DX As Double
        Public Property DY As Double
        Public Property ELW0 As Double
        Public Property ELW As Double
        Public Property BottomModel As Double
        Public Property DXY As Double 'extra DX and DY
        Public Property DIRECTION As Double

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Copies only position, BottomModel, ELW and ELW0. DV, DX, DY, DXY and DIRECTION start at
        ''' zero in the copy, so results must be computed again on it.
        ''' </summary>
        Public Function CloneSimple() As SettlementPoint
            Dim p As New SettlementPoint

            p.x = Me.x
            p.y = Me.y
            p.z = Me.z
            p.BottomModel = Me.BottomModel
            p.ELW = Me.ELW
            p.ELW0 = Me.ELW0
            Return p
        End Function
        ''' <summary>
        ''' Ground level after displacement, since DV is subtracted: z = 12.50 with DV = 0.03 gives
        ''' 12.47.
        ''' </summary>
        Public Function getFinalZ() As Double
            Dim z0 As Double

            z0 = z - DV

            Return z0
        End Function
#Region "Write read method"
        ''' <summary>
        ''' IDs are written as 0, 1, 2... in list order. ReadXMLlist ignores them, so on reload the
        ''' order comes only from element order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of SettlementPoint), Optional ByRef GENNAME As String = "SettlementPointList")
            Dim ID As Integer
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            ID = -1
            For Each p In L
                ID += 1
                p.WriteToXML(w, ID, "SettlementPoint")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces L with a new list instead of appending, and skips any child that is not named
        ''' SettlementPoint.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SettlementPoint))
            L = New List(Of SettlementPoint)
            For Each nd As XmlNode In wn
                Select Case nd.LocalName
                    Case "SettlementPoint"
                        Dim p As New SettlementPoint
                        p.ReadXML(nd.ChildNodes)
                        L.Add(p)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' DX and DY are not written, so after a save and reload they read back as zero while DXY
        ''' and DIRECTION keep their saved values.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SettlementPoint")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            ' Doubles reach WriteElementString through implicit string conversion, which follows
            ' the current culture; ReadXML converts back the same way, so both sides must run
            ' under the same number format.
            w.WriteElementString("x", x)
            w.WriteElementString("y", y)
            w.WriteElementString("z", z)
            w.WriteElementString("DV", DV)
            w.WriteElementString("ELW0", ELW0)
            w.WriteElementString("ELW", ELW)
            w.WriteElementString("BottomModel", BottomModel)
            w.WriteElementString("DXY", DXY)
            w.WriteElementString("DIRECTION", DIRECTION)


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements that are missing or unknown leave the matching property unchanged, so calling
        ''' this on a reused object keeps its old values for those fields.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each nd As XmlNode In wn
                Select Case nd.LocalName
                    Case "x"
                        x = nd.InnerText
                    Case "y"
                        y = nd.InnerText
                    Case "z"
                        z = nd.InnerText
                    Case "DV"
                        DV = nd.InnerText
                    Case "ELW0"
                        ELW0 = nd.InnerText
                    Case "ELW"
                        ELW = nd.InnerText
                    Case "BottomModel"
                        BottomModel = nd.InnerText
                    Case "DXY"
                        DXY = nd.InnerText
                    Case "DIRECTION"
                        DIRECTION = nd.InnerText
                End Select
            Next
        End Sub
#End Region
        ''' <summary>
        ''' Maps world to screen with y flipped. With Xo = 20, Xmin = 100, ScaleX = 2 and x = 110,
        ''' X1 is 40; with Yo = 10, Ymax = 50, ScaleY = 2 and y = 45, Y1 is 20.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer)
            Dim X1 As Integer
            Dim Y1 As Integer


            X1 = MyXo + (x - MyG.Xmin) * MyG.ScaleX
            Y1 = MyYo + (MyG.Ymax - y) * MyG.ScaleY


            DrawSimpleMark(g, X1, Y1)

        End Sub
        ''' <summary>
        ''' Same mapping as the plain overload, but it draws in MyColor with alpha taken from
        ''' ShowTransparentLevel. It disposes the pen and brush it creates.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyColor As Color)
            Dim MyPen As Pen
            Dim MyBrush As SolidBrush
            Dim X1 As Integer
            Dim Y1 As Integer

            MyPen = New Pen(Color.FromArgb(ShowTransparentLevel, MyColor.R, MyColor.G, MyColor.B))
            MyBrush = New SolidBrush(MyPen.Color)

            X1 = MyXo + (x - MyG.Xmin) * MyG.ScaleX
            Y1 = MyYo + (MyG.Ymax - y) * MyG.ScaleY


            DrawSimpleMark(g, X1, Y1, , , , MyPen, MyBrush)
            MyBrush.Dispose()
            MyPen.Dispose()

        End Sub
        ''' <summary>
        ''' Draws only when the point lies inside the GraphSetting window, with all four bounds
        ''' inclusive.
        ''' </summary>
        Public Sub DrawPlanLims(ByRef g As Graphics, ByRef MyG As GraphSetting,
                                ByRef MyXo As Integer, ByRef MyYo As Integer)
            Dim X1 As Integer
            Dim Y1 As Integer


            If MyG.Xmin <= x And x <= MyG.Xmax And y <= MyG.Ymax And y >= MyG.Ymin Then
                X1 = MyXo + (x - MyG.Xmin) * MyG.ScaleX
                Y1 = MyYo + (MyG.Ymax - y) * MyG.ScaleY


                DrawSimpleMark(g, X1, Y1)
            End If

        End Sub
        ''' <summary>
        ''' Coloured form of DrawPlanLims. The pen and brush are created only when the point is
        ''' inside the window.
        ''' </summary>
        Public Sub DrawPlanLimits(ByRef g As Graphics, ByRef MyG As GraphSetting,
                                  ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyColor As Color)
            Dim MyPen As Pen
            Dim MyBrush As SolidBrush
            Dim X1 As Integer
            Dim Y1 As Integer


            If MyG.Xmin <= x And x <= MyG.Xmax And y <= MyG.Ymax And y >= MyG.Ymin Then

                MyPen = New Pen(Color.FromArgb(ShowTransparentLevel, MyColor.R, MyColor.G, MyColor.B))
                MyBrush = New SolidBrush(MyPen.Color)

                X1 = MyXo + (x - MyG.Xmin) * MyG.ScaleX
                Y1 = MyYo + (MyG.Ymax - y) * MyG.ScaleY


                DrawSimpleMark(g, X1, Y1, , , , MyPen, MyBrush)
            End If

        End Sub

        ''' <summary>
        ''' Reads only L, never this instance. Both extremes start at zero, so MaxDV is never below
        ''' 0 and MinDV never above 0, and an empty list gives 0 and 0.
        ''' </summary>
        Public Sub MaxMinDV(ByRef L As List(Of SettlementPoint), ByRef MaxDV As Double, ByRef MinDV As Double)
            Dim i As Integer

            MaxDV = 0
            MinDV = 0

            For i = 0 To L.Count - 1

                MaxDV = Math.Max(L(i).DV, MaxDV)
                MinDV = Math.Min(L(i).DV, MinDV)

            Next

        End Sub

        ''' <summary>
        ''' MyValue starts at its default of zero, so an empty list or one with only zero DXY
        ''' returns 0.
        ''' </summary>
        Public Shared Function MaxDXY(ByRef L As List(Of SettlementPoint)) As Double
            Dim MyValue As Double
            Dim i As Integer

            For i = 0 To L.Count - 1

                MyValue = Math.Max(L(i).DXY, MyValue)

            Next

            Return MyValue
        End Function
        ''' <summary>
        ''' Runs the per-point calculation below on every point in L, in place.
        ''' </summary>
        Public Shared Sub SetDXYandDirection(ByRef L As List(Of SettlementPoint))

            For Each p In L
                p.SetDXYandDirection()
            Next

        End Sub
        Public Sub SetDXYandDirection()
            Dim xLoc, yLoc As Double

            ' Plan magnitude of the horizontal displacement: DX = 3 and DY = 4 give DXY = 5.
            DXY = Math.Sqrt(DX ^ 2 + DY ^ 2)

            DIRECTION = 0.0
            ' With no horizontal movement the direction is left at 0 and FindAnglefromX is not
            ' called.
            If DXY = 0 Then Exit Sub

            ' DX and DY are copied into locals for the call and the locals are written back
            ' afterwards, so any change the call makes to them ends up in DX and DY.
            xLoc = DX
            yLoc = DY
            DIRECTION = FindAnglefromX(xLoc, yLoc, 0, 0)

            DY = yLoc
            DX = xLoc


        End Sub

        ''' <summary>
        ''' Returns N1, then interior points every DL of plan distance, then N2. z is interpolated
        ''' by the same plan fraction, so the points lie on the straight 3D line.
        ''' </summary>
        Public Shared Function GenerateSettlementPointsAlongLinePlan(ByRef N1 As NODE, ByRef N2 As NODE, ByRef DL As Double) As List(Of SettlementPoint)
            Dim i As Double

            Dim PX As Double
            Dim PY As Double
            Dim PZ As Double
            Dim L As Double


            L = Node_DistancePlan(N1, N2)

            GenerateSettlementPointsAlongLinePlan = New List(Of SettlementPoint)

            GenerateSettlementPointsAlongLinePlan.Add(New SettlementPoint With {.x = N1.X, .y = N1.Y, .z = N1.Z})
            i = DL
            ' With L = 10 and DL = 3 the fractions are 0.3, 0.6 and 0.9, giving points at 0, 3, 6,
            ' 9 and 10. The last gap is shorter whenever L is not a multiple of DL.
            Do While i < L

                PX = N1.X + (i / L) * (N2.X - N1.X)
                PY = N1.Y + (i / L) * (N2.Y - N1.Y)
                PZ = N1.Z + (i / L) * (N2.Z - N1.Z)
                GenerateSettlementPointsAlongLinePlan.Add(New SettlementPoint With {.x = PX, .y = PY, .z = PZ})
                i += DL
            Loop
            GenerateSettlementPointsAlongLinePlan.Add(New SettlementPoint With {.x = N2.X, .y = N2.Y, .z = N2.Z})

        End Function
        ''' <summary>
        ''' Turns a point list into parallel arrays: the plan distance of each point from the first
        ''' divided by the first-to-last distance, plus DV and DX. The arrays are left untouched
        ''' when the list is Nothing or empty, or when its ends coincide.
        ''' </summary>
        Public Shared Sub GenerateRatioPointsFromStartLinearPlan(ByRef L As List(Of SettlementPoint), ByRef xRAT() As Double,
                                 ByRef ySettl() As Double, ByRef DX() As Double)
            Dim i As Integer
            Dim n As Integer
            Dim LL As Double

            If L Is Nothing Then Exit Sub
            If L.Count < 1 Then Exit Sub

            n = L.Count - 1

            ' Plan distance between the first and last points. One point, or ends at the same
            ' place, gives zero and leaves the arrays unchanged.
            LL = Math.Sqrt((L(n).x - L(0).x) ^ 2 + (L(n).y - L(0).y) ^ 2)
            If LL = 0 Then
                Exit Sub
            End If

            ReDim xRAT(n)
            ReDim ySettl(n)
            ReDim DX(n)

            For i = 0 To n
                ' For points at 0, 5 and 10 along a line, the ratios are 0, 0.5 and 1. An interior
                ' point farther from the first point than the last one is gives a ratio above 1.
                xRAT(i) = Math.Sqrt((L(i).x - L(0).x) ^ 2 + (L(i).y - L(0).y) ^ 2) / LL
                ySettl(i) = L(i).DV
                DX(i) = L(i).DX
            Next


        End Sub
        ''' <summary>
        ''' Same ratio calculation as the previous routine, but it outputs ELW instead of DV and DX.
        ''' </summary>
        Public Shared Sub GenerateRatioPointsFromStartLinearPlanDrawDown(ByRef L As List(Of SettlementPoint), ByRef xRAT() As Double,
                                 ByRef ySettl() As Double)
            Dim i As Integer
            Dim n As Integer
            Dim LL As Double

            If L Is Nothing Then Exit Sub
            If L.Count < 1 Then Exit Sub

            n = L.Count - 1

            LL = Math.Sqrt((L(n).x - L(0).x) ^ 2 + (L(n).y - L(0).y) ^ 2)
            If LL = 0 Then
                Exit Sub
            End If

            ReDim xRAT(n)
            ReDim ySettl(n)

            For i = 0 To n
                xRAT(i) = Math.Sqrt((L(i).x - L(0).x) ^ 2 + (L(i).y - L(0).y) ^ 2) / LL
                ySettl(i) = L(i).ELW
            Next


        End Sub

        ''' <summary>
        ''' Drops from PT every point that lies within ZoneWidth of any point of L, inclusive, in
        ''' plan. L itself is not changed.
        ''' </summary>
        Public Shared Sub RemoveDuplicateNodesInNewListPT(ByRef L As List(Of SettlementPoint), ByRef PT As List(Of SettlementPoint), ByRef ZoneWidth As Double)
            Dim i As Integer

            If PT Is Nothing Then Exit Sub
            If PT.Count = 0 Then Exit Sub
            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub

            ' Walks backwards so that RemoveAt does not shift the indices still to be visited.
            For i = PT.Count - 1 To 0 Step -1

                If PT(i).FindPointInPlanZone(L, ZoneWidth) Then
                    PT.RemoveAt(i)
                End If

            Next


        End Sub
        ''' <summary>
        ''' Returns True at the first point of L within ZoneWidth in plan, inclusive. It returns
        ''' False for a Nothing or empty list.
        ''' </summary>
        Public Function FindPointInPlanZone(ByRef L As List(Of SettlementPoint), ByRef ZoneWidth As Double) As Boolean
            Dim i As Integer
            Dim Lv As Double

            FindPointInPlanZone = False

            If L Is Nothing Then Exit Function
            If L.Count = 0 Then Exit Function

            For i = 0 To L.Count - 1
                Lv = Math.Sqrt((x - L(i).x) ^ 2 + (y - L(i).y) ^ 2)

                If Lv <= ZoneWidth Then Return True

            Next

        End Function

        ''' <summary>
        ''' Exact plan match on x and y. It returns Nothing for a Nothing or empty L, but an empty
        ''' list when L has points and none match, so callers must test for both.
        ''' </summary>
        Public Function FindPointIndexListPlan(ByRef p As SettlementPoint, ByRef L As List(Of SettlementPoint)) As List(Of Integer)
            Dim i As Integer
            Dim OptFind As Boolean

            FindPointIndexListPlan = Nothing
            If L Is Nothing Then Exit Function
            If L.Count = 0 Then Exit Function

            FindPointIndexListPlan = New List(Of Integer)

            For i = 0 To L.Count - 1
                OptFind = False
                If p.x = L(i).x And p.y = L(i).y Then
                    OptFind = True
                End If

                If OptFind Then
                    FindPointIndexListPlan.Add(i)
                End If
            Next

        End Function
        ''' <summary>
        ''' Matches after rounding both coordinates to iR decimals: with iR = 2, x values 1.004 and
        ''' 1.001 both round to 1.00 and count as equal.
        ''' </summary>
        Public Function FindPointIndexListPlan(ByRef p As SettlementPoint, ByRef L As List(Of SettlementPoint), ByVal iR As Integer) As List(Of Integer)
            Dim i As Integer
            Dim OptFind As Boolean

            FindPointIndexListPlan = Nothing
            If L Is Nothing Then Exit Function
            If L.Count = 0 Then Exit Function

            FindPointIndexListPlan = New List(Of Integer)

            For i = 0 To L.Count - 1
                OptFind = False
                If Math.Round(p.x, iR) = Math.Round(L(i).x, iR) And Math.Round(p.y, iR) = Math.Round(L(i).y, iR) Then
                    OptFind = True
                End If

                If OptFind Then
                    FindPointIndexListPlan.Add(i)
                End If
            Next

        End Function

        ''' <summary>
        ''' Collects the indices of points in L whose plan distance from p is at least zoneWidth. It
        ''' returns Nothing for a Nothing or empty list.
        ''' </summary>
        Public Function FindPointIndexListPlanWithinZone(ByRef p As SettlementPoint, ByRef L As List(Of SettlementPoint), ByRef zoneWidth As Double) As List(Of Integer)
            Dim i As Integer
            Dim OptFind As Boolean

            FindPointIndexListPlanWithinZone = Nothing
            If L Is Nothing Then Exit Function
            If L.Count = 0 Then Exit Function

            FindPointIndexListPlanWithinZone = New List(Of Integer)
            Dim distance As Double
            For i = 0 To L.Count - 1

                distance = Math.Sqrt((p.x - L(i).x) ^ 2 + (p.y - L(i).y) ^ 2)
                If (distance >= zoneWidth) Then
                    FindPointIndexListPlanWithinZone.Add(i)
                End If
            Next

        End Function
    End Class

    ''' <summary>
    ''' Process-wide display settings. SetFrom3Dmodel resets MaxDHshow and raises it, and the arrow
    ''' drawing divides by it.
    ''' </summary>
    Public Class GlobalSettlementMaxMin

        Public Shared MaxDHshow As Double
        Public Shared ShowDXYarrows As Boolean

#Region "Write read method"
        Public Shared Sub WriteToXML(ByRef w As Xml.XmlWriter)
            w.WriteStartElement("GlobalSettlementMaxMin")
            w.WriteAttributeString("ID", "Shared")

            ' CStr writes a Boolean as True or False. ReadFromXML assigns that text straight back
            ' to the Boolean through implicit conversion.
            w.WriteElementString("MaxDHshow", CStr(MaxDHshow))
            w.WriteElementString("ShowDXYarrows", CStr(ShowDXYarrows))

            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadFromXML(ByRef wl As Xml.XmlNodeList)
            For Each nd As XmlNode In wl
                Select Case nd.LocalName
                    Case "MaxDHshow"
                        MaxDHshow = nd.InnerText
                    Case "ShowDXYarrows"
                        ShowDXYarrows = nd.InnerText
                End Select
            Next
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Holds the per-stage results and the extremes across all stages. StageSettl index equals
    ''' stage number after SetFrom3Dmodel.
    ''' </summary>
    Public Class GlobalSettlements
        Public StageSettl As New List(Of StageGlobalSettlement)
        Public MaxDV As Double
        Public MinDV As Double
        Public MaxDVshow As Double
        Public MaxDH As Double

        ''' <summary>
        ''' Indices into a stage's pointList. The DV and arrow draw routines use them as a filter
        ''' when asked to show only visible points, so they must be valid for the stage being drawn.
        ''' </summary>
        Public VisiblePTS As New List(Of Integer)

        ''' <summary>
        ''' Point markers in DrawSettlementPointPlan_DV are drawn only when this is 1; the filled
        ''' bands are drawn either way.
        ''' </summary>
        Public Shared VisiblePTSshow As Integer = 0

#Region "Write read method"
        ''' <summary>
        ''' Any existing file is deleted first, and a failure to delete is ignored. The root element
        ''' is GlobalSettlements with ID Data, the name ReadXMLfile looks for.
        ''' </summary>
        Public Shared Sub WriteXMLfile(ByRef MyFile1 As String, ByRef g As GlobalSettlements)
            Dim objWriter As Xml.XmlTextWriter

            Try
                My.Computer.FileSystem.DeleteFile(MyFile1)
            Catch ex As Exception

            End Try

            objWriter = New Xml.XmlTextWriter(MyFile1, System.Text.Encoding.UTF8)
            objWriter.WriteStartDocument(True)

            g.WriteToXML(objWriter, "Data", "GlobalSettlements")

            objWriter.WriteEndDocument()
            objWriter.Close()

        End Sub
        ''' <summary>
        ''' Loads only the children of nodes named GlobalSettlements into g, through ReadXML. Stage
        ''' lists are appended to what g already holds.
        ''' </summary>
        Public Shared Sub ReadXMLfile(ByRef MyFile1 As String, ByRef g As GlobalSettlements)
            Dim nodelist As Xml.XmlNodeList


            nodelist = ReturnXmlNodeList(MyFile1, "/GlobalSettlements")

            For Each nd As XmlNode In nodelist
#If DEBUG Then
                Debug.Print("Reading node= " & nd.LocalName)
#End If

                Select Case nd.LocalName
                    Case "GlobalSettlements"
                        g.ReadXML(nd.ChildNodes)
#If DEBUG Then
                        Debug.Print("Reading correct")
#End If
                End Select
            Next

        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "GlobalSettlements")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("MaxDV", CStr(MaxDV))
            w.WriteElementString("MinDV", CStr(MinDV))
            w.WriteElementString("MaxDVshow", CStr(MaxDVshow))
            w.WriteElementString("MaxDH", CStr(MaxDH))

            ' Stages are written as one StageSettl element holding a StageGlobalSettlement element
            ' per stage.
            If Not (StageSettl Is Nothing) Then
                StageGlobalSettlement.WriteXMLlist(w, Me.StageSettl, "StageSettl")
            End If

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The StageSettl case appends read stages to the existing list without clearing it, so
        ''' reading into a filled object duplicates stages.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each nd As XmlNode In wn
                Select Case nd.LocalName
                    Case "MaxDV"
                        MaxDV = nd.InnerText
                    Case "MinDV"
                        MinDV = nd.InnerText
                    Case "MaxDVshow"
                        MaxDVshow = nd.InnerText
                    Case "MaxDH"
                        MaxDH = nd.InnerText
                    Case "StageSettl"
                        StageGlobalSettlement.ReadXMLlist(nd.ChildNodes, Me.StageSettl)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Returns the result of the XML export, or the default False when there are no stages to
        ''' save.
        ''' </summary>
        Public Function SaveSettlementListToFile(ByVal filename As String) As Boolean
            If Not (StageSettl Is Nothing) Then
                If (StageSettl.Count > 0) Then
                    Return MitaRen.Utilities.XML.ExportToXML(StageSettl, filename)
                End If
            End If
        End Function
        ''' <summary>
        ''' Leaves StageSettl unchanged if the file is absent. A failed import that yields Nothing
        ''' is replaced by an empty list, so StageSettl is never left as Nothing here.
        ''' </summary>
        Public Sub LoadSettlementListFromFile(ByVal filename As String)
            If (IO.File.Exists(filename)) Then
                StageSettl = MitaRen.Utilities.XML.ImportFromXML(Of List(Of StageGlobalSettlement))(filename)
                If (StageSettl Is Nothing) Then
                    StageSettl = New List(Of StageGlobalSettlement)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Whole-object serialization through the XML utility, separate from the element-by-element
        ''' WriteToXML format.
        ''' </summary>
        Public Shared Function SaveGlobalSettlementsToFile(ByVal g As GlobalSettlements, ByVal filename As String) As Boolean
            Return MitaRen.Utilities.XML.ExportToXML(g, filename)
        End Function
        ''' <summary>
        ''' Returns Nothing when the file does not exist, so callers must check the result.
        ''' </summary>
        Public Shared Function LoadGlobalSettlementsFromFile(ByVal filename As String) As GlobalSettlements
            If (IO.File.Exists(filename)) Then
                Return MitaRen.Utilities.XML.ImportFromXML(Of GlobalSettlements)(filename)
            Else
                Return Nothing
            End If
        End Function
#End Region

        ''' <summary>
        ''' Rebuilds every stage from the 3D project. The threaded path computes stages on worker
        ''' threads that read GlobalSettlements3D and Project3D, so it fills and polls the right
        ''' list only when this instance is GlobalSettlements3D. The sequential path works on Me and
        ''' P3.
        ''' </summary>
        Public Sub SetFrom3Dmodel(ByVal Levels_3D() As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                  ByVal OptUseThreading As Boolean,
                                  ByRef MyPBAR As ProgressBar)
            Dim i As Integer
            Dim dum As Integer

            Dim MaxStages As Integer
            Dim OptPasssInit As Boolean

            ' Clears previous results. MaxDVshow and MaxDHshow start at 1, which makes 1 the
            ' smallest colour-scale top they can end with.
            StageSettl.Clear()
            MaxDV = 0
            MaxDH = 0
            MinDV = 0
            MaxDVshow = 1
            GlobalSettlementMaxMin.MaxDHshow = 1

            ' Stage numbers run 0 to MaxStages inclusive, so MaxStages + 1 stages are built.
            MaxStages = P3.MaxNumberOfStages()

            If Not (MyPBAR Is Nothing) Then
                MyPBAR.Value = 0
                MyPBAR.Maximum = MaxStages
            End If
            If OptUseThreading Then

                OptPasssInit = False
                InitTunnelPTS = Nothing

                ' Placeholder stages are added first so every worker can index its own entry, each
                ' marked not completed for the polling loop below.
                For i = 0 To MaxStages
                    StageSettl.Add(New StageGlobalSettlement With {.StageNumber = i, .IsCompletedB = False})
                Next


                dum = P3.UtilityLines.Count
                ' dum ends at zero, so workers are started for every stage including stage 0.
                dum = 0
                If Not (OptPasssInit) Then
                    ' Stage 0 is computed here first, on this thread, with OptPassInit True and
                    ' InitTunnelPTS passed by reference, before any worker starts.
                    StageSettl(0).SetFromWallPerimeters(0, P3, True, InitTunnelPTS)
                End If

                Dim Mythread As List(Of System.Threading.Thread)
                Dim MyBool As List(Of Boolean)
                Dim j As Integer
                Dim MyCountTHREADS As Integer

                Mythread = New List(Of System.Threading.Thread)
                MyBool = New List(Of Boolean)
                j = -1
                ' Starts one thread per stage; the lambda captures iStage, not i.
                For i = dum To MaxStages

                    MyBool.Add(False)
                    ' Each thread gets its own copy of the stage index.
                    Dim iStage As Integer = i
                    Mythread.Add(New System.Threading.Thread(Sub() CalculateStageSettlement(GlobalSettlements3D.StageSettl(iStage), GlobalSettlements3D.StageSettl(iStage).StageNumber, Project3D)))
                    j += 1
                    Mythread(j).Start()

                    wait(0.4)
                Next

                MyCountTHREADS = 0

                ' Polls once per wait(1) until every stage reports IsCompletedB. MyBool(i) lines
                ' up with stage i because the loop starts at zero.
                Do While MyBool.Contains(False)

                    MyCountTHREADS = 0
                    For i = dum To MaxStages
                        If StageSettl(i).IsCompletedB Then
                            MyBool(i) = True
                            MyCountTHREADS += 1
                        End If

                        ' Updates the progress bar only when the completed count changes, and
                        ' calls DoEvents so the window keeps repainting while this method blocks.
                        If Not (MyPBAR Is Nothing) Then
                            If MyPBAR.Value <> MyCountTHREADS Then

                                MyPBAR.Value = MyCountTHREADS
                                MyPBAR.Refresh()
                                Application.DoEvents()
                            End If
                        End If
                    Next

                    wait(1)
                Loop


                ' Runs only after every stage has set IsCompletedB.
                For i = 0 To Mythread.Count - 1
                    Mythread(i).Abort()
                Next

                InitTunnelPTS = Nothing
            Else

                ' Sequential path: stages are computed one at a time in order, each with
                ' OptPassInit True and no initial point list.
                For i = 0 To MaxStages
                    Dim tmpGlobalSettlements As New StageGlobalSettlement
                    StageSettl.Add(tmpGlobalSettlements)
                    StageSettl(i).SetFromWallPerimeters(i, P3, True)
                Next

            End If

            'calculates global extremes and generates the definitive pointlists
            For i = 0 To MaxStages
                ' Because MaxDV and MinDV start at zero, the overall range always includes zero.
                MaxDV = Math.Max(MaxDV, StageSettl(i).MaxDV)
                MinDV = Math.Min(MinDV, StageSettl(i).MinDV)
                MaxDH = Math.Max(MaxDH, StageSettl(i).MaxDH)
            Next
            ' Stage maxima of 0.4 and 1.7 give MaxDVshow = 1.7; if every stage stays below 1 it
            ' remains 1.
            MaxDVshow = Math.Max(MaxDVshow, MaxDV)
            For i = 0 To MaxStages
                ' Every stage gets the same colour range, so a given DV has the same colour
                ' whatever stage is shown.
                StageSettl(i).MaxDVshow = MaxDVshow
                StageSettl(i).MinDVshow = MinDV
            Next
            GlobalSettlementMaxMin.MaxDHshow = Math.Max(GlobalSettlementMaxMin.MaxDHshow, MaxDH)

        End Sub
        ''' <summary>
        ''' Worker body. IsCompletedB is set only after SetFromWallPerimeters returns, which is what
        ''' the polling loop in SetFrom3Dmodel waits on.
        ''' </summary>
        Public Shared Function CalculateStageSettlement(ByRef o As StageGlobalSettlement, ByRef iStage As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

            o.SetFromWallPerimeters(iStage, P3, False, InitTunnelPTS)

            o.IsCompletedB = True
            Return True

        End Function
        ''' <summary>
        ''' Stage numbers past the last stage are clamped to the last one, so later construction
        ''' stages show the final results.
        ''' </summary>
        Public Function ReturnSettlementAtSurfacePoint(ByRef MyX As Double, ByRef MyY As Double, ByRef MyN1 As Integer, Optional ByVal GetABSelevation As Boolean = False) As Double
            Dim n As Integer

            n = Math.Min(MyN1, StageSettl.Count - 1)

            Return StageSettl(n).ReturnSettlementAtSurfacePoint(MyX, MyY, GetABSelevation)


        End Function
        ''' <summary>
        ''' Draws plain markers for one stage, clamped to the last stage; CheckLims restricts them
        ''' to the visible window.
        ''' </summary>
        Public Sub DrawSettlementPointPlan(ByRef g As Graphics, ByRef MyG As GraphSetting,
                                           ByRef MyXo As Integer, ByRef MyYo As Integer,
                                           ByRef MyN1 As Integer,
                                           Optional ByVal CheckLims As Boolean = False)
            Dim n As Integer
            If StageSettl.Count <= 0 Then Exit Sub

            n = Math.Min(StageSettl.Count - 1, MyN1)
            StageSettl(n).DrawSettlementPoints(g, MyG, MyXo, MyYo, CheckLims)


        End Sub
        ''' <summary>
        ''' Draws the filled DV bands of one stage and, when VisiblePTSshow is 1, coloured point
        ''' markers on top.
        ''' </summary>
        Public Sub DrawSettlementPointPlan_DV(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyN1 As Integer, ByVal CheckLims As Boolean, ByVal CheckOnlyVisibleB As Boolean)
            Dim n As Integer

            If StageSettl.Count <= 0 Then Exit Sub

            n = Math.Min(StageSettl.Count - 1, MyN1)
            If (VisiblePTSshow = 1) Then
                StageSettl(n).DrawSettlementPointsDV(g, MyG, MyXo, MyYo, CheckLims, CheckOnlyVisibleB)
            End If
            StageSettl(n).DrawTrianglesSettlement(g, MyG, MyXo, MyYo, False, CheckLims)

        End Sub
        ''' <summary>
        ''' Draws horizontal-displacement arrows for one stage, with the stage number clamped as in
        ''' the other draw routines.
        ''' </summary>
        Public Sub DrawSettlementPointPlan_DXY_Arrows(ByRef g As Graphics, ByRef MyG As GraphSetting,
                                           ByRef MyXo As Integer, ByRef MyYo As Integer,
                                           ByRef MyN1 As Integer, ByVal CheckLims As Boolean,
                                           ByVal OptShowOnlyVisible As Boolean)
            Dim n As Integer

            If StageSettl.Count <= 0 Then Exit Sub

            n = Math.Min(StageSettl.Count - 1, MyN1)
            StageSettl(n).DrawSettlementPointsDXY_Arrow(g, MyG, MyXo, MyYo, CheckLims, OptShowOnlyVisible)

        End Sub
    End Class

    ''' <summary>
    ''' Results for one construction stage: the wall segments, the grid points with their DV, the
    ''' triangulation of those points and the DV range used for colouring.
    ''' </summary>
    Public Class StageGlobalSettlement
        Public Segments As New List(Of SettlementSegment)
        Public GlobalStageNo As Integer
        Public pointList As New List(Of SettlementPoint)
        ''' <summary>
        ''' Built from pointList with DV as height, so triangle vertex indices refer to pointList
        ''' positions.
        ''' </summary>
        Public trianglesDtm As New ValriLix.Dtm.sDtmLite

        Public MaxDV As Double
        Public MinDV As Double
        Public MaxDH As Double

        Public MinDVshow As Double
        Public MaxDVshow As Double

        ''' <summary>
        ''' Band width. splitTriangle uses it in DV units to cut triangles;
        ''' DrawTriangSettlementPolygon uses it on the 0 to 1 colour fraction.
        ''' </summary>
        Public StepDV As Double = 0.02
        Public StageNumber As Integer
        ''' <summary>
        ''' Set by CalculateStageSettlement when a threaded computation of this stage finishes.
        ''' </summary>
        Public IsCompletedB As Boolean

#Region "Write read method"
        ''' <summary>
        ''' Writes nothing inside the list element when L is Nothing, so a reader gets an empty
        ''' list.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of StageGlobalSettlement), Optional ByRef GENNAME As String = "StageGlobalSettlementList")
            Dim ID As Integer

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            ID = -1

            If Not (L Is Nothing) Then

                For Each p In L
                    ID += 1
                    p.WriteToXML(w, ID, "StageGlobalSettlement")
                Next

            End If
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Appends to L rather than replacing it, so L must already exist.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of StageGlobalSettlement))
            For Each nd As XmlNode In wn
                Select Case nd.LocalName
                    Case "StageGlobalSettlement"
                        Dim p As New StageGlobalSettlement
                        p.ReadXML(nd.ChildNodes)
                        L.Add(p)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Segments are written as repeated SettlementSegment elements directly under the stage
        ''' element, the form ReadXML expects.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "StageGlobalSettlement")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("GlobalStageNo", GlobalStageNo)
            w.WriteElementString("MaxDV", MaxDV)
            w.WriteElementString("MinDV", MinDV)
            w.WriteElementString("MaxDH", MaxDH)
            w.WriteElementString("MinDVshow", MinDVshow)
            w.WriteElementString("MaxDVshow", MaxDVshow)
            w.WriteElementString("StepDV", StepDV)
            If Not (Segments Is Nothing) Then
                Dim MyID As Integer = -1
                Dim MySID As String
                For Each MySGM In Segments
                    MyID += 1
                    MySID = MyID
                    MySGM.WriteToXML(w, MySID, "SettlementSegment")
                    MyID = MySID
                Next
            End If
            If Not (pointList Is Nothing) Then
                SettlementPoint.WriteXMLlist(w, pointList, "PointList")
            End If
            ' The triangulation is stored as one serialized XML string inside a dtmLite element.
            If (Not (Me.trianglesDtm Is Nothing)) Then
                w.WriteStartElement("triangleDtm")
                w.WriteAttributeString("ID", "dtmLite")
                w.WriteElementString("dtmLite", MitaRen.Utilities.XML.ExportToXMLstring(Me.trianglesDtm, True))
                w.WriteEndElement()
            End If

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Segments are appended to the existing list. The PointList case replaces pointList, and
        ''' the triangleDtm case replaces trianglesDtm.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each nd As XmlNode In wn
                Select Case nd.LocalName
                    Case "GlobalStageNo"
                        GlobalStageNo = nd.InnerText
                    Case "MaxDV"
                        MaxDV = nd.InnerText
                    Case "MinDV"
                        MinDV = nd.InnerText
                    Case "MaxDH"
                        MaxDH = nd.InnerText
                    Case "MinDVshow"
                        MinDVshow = nd.InnerText
                    Case "MaxDVshow"
                        MaxDVshow = nd.InnerText
                    Case "StepDV"
                        StepDV = nd.InnerText
                    Case "SettlementSegment"
                        Dim p As New SettlementSegment
                        p.ReadXML(nd.ChildNodes)
                        Segments.Add(p)
                    Case "PointList"
                        SettlementPoint.ReadXMLlist(nd.ChildNodes, pointList)
                    Case "triangleDtm"
                        For Each nod As XmlNode In nd.ChildNodes
                            Select Case nod.LocalName
                                Case "dtmLite"
                                    Me.trianglesDtm = MitaRen.Utilities.XML.ImportFromXMLString(Of ValriLix.Dtm.sDtmLite)(nod.InnerText)
                            End Select
                        Next
                End Select
            Next
        End Sub
#End Region

        ''' <summary>
        ''' Full stage calculation. The order matters: segments first, then the grid built from
        ''' them, then elevations, then DV, then triangulation with DV as height, then the extremes
        ''' and horizontal values.
        ''' </summary>
        Public Sub SetFromWallPerimeters(ByRef MyN1 As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal OptPassInit As Boolean, Optional ByRef vlInit As List(Of SettlementPoint) = Nothing)
            Dim i, j As Integer

            ' Drops any previous segments so repeated calls do not stack results.
            Segments.Clear()

            ' One SettlementSegment per wall segment of every wall perimeter, each set from the
            ' design-section profile for stage MyN1.
            For i = 0 To P3.WallPerimeters.Count - 1
                For j = 0 To P3.WallPerimeters(i).SEGS.Count - 1
                    ''ALL THE 3D PARALLELS ARE CALCULATED AND NEW POINTS CALCULATED
                    '''wall_perimeter_indices and wall_segment_index
                    Dim setStage As New SettlementSegment
                    Segments.Add(setStage)
                    Dim segIndex As Integer = Segments.Count - 1
                    Segments(segIndex).SetFromWall3Dsegment(P3.WallPerimeters(i).SEGS(j),
                                                             P3.WallPerimeters(i), i, P3.NODES,
                                                             P3.DesignSections, MyN1, j)
                Next
            Next


            'CALCULATES GRID BASED ON THE CLASS'S SEGMENTS
            Me.generatePointGrids(32)

            ' Runs after the grid has been generated, because it gives each new point a ground
            ' elevation z.
            SetSettlementPointElevationsFromTopoList(Me.pointList, P3, MyN1)


            ' DV at each point is the sum over all segments, so grids near corners get
            ' contributions from more than one wall.
            calculateSettlementsForPointList()

            ' Triangulates the stage points with DV as height; the triangle vertex indices refer
            ' back to pointList.
            Dim dtmTemp As ValriLix.Dtm.sDtmLite = CType(StageTriangulation(MyN1), ValriLix.Dtm.sDtmLite)
            DeactivateTrianglesInsideExcavationPerimeter(P3, dtmTemp)
            'DEACTIVATE
            Me.trianglesDtm = dtmTemp


            Dim tmpPtr_MaxMinDV As New SettlementPoint
            ' The extremes start at zero, so MinDV is at most 0 and MaxDV at least 0.
            tmpPtr_MaxMinDV.MaxMinDV(Me.pointList, Me.MaxDV, Me.MinDV)

            ' The colour-scale top for this stage never falls below 1.
            Me.MaxDVshow = Math.Max(Me.MaxDV, 1)

            SettlementPoint.SetDXYandDirection(Me.pointList)
            Me.MaxDH = SettlementPoint.MaxDXY(Me.pointList)


        End Sub
        ''' <summary>
        ''' Sums getSettlementAtPoint over every segment. Nothing for a Double is 0, so a point no
        ''' segment reaches gets zero. GetABSelevation is not used in this body.
        ''' </summary>
        Public Function ReturnSettlementAtSurfacePoint(ByRef MyX As Double, ByRef MyY As Double, Optional ByVal GetABSelevation As Boolean = False) As Double

            ReturnSettlementAtSurfacePoint = Nothing
            If Me.Segments Is Nothing Then Exit Function

            For i = 0 To Segments.Count - 1
                ReturnSettlementAtSurfacePoint += Segments(i).getSettlementAtPoint(MyX, MyY).settlement
            Next

        End Function
        ''' <summary>
        ''' Returns one entry per segment that reaches the point, tagged with that segment's index
        ''' and the angle from the point to the wall.
        ''' </summary>
        Public Function ReturnSettlementValuesAtSurfacePoint(ByRef MyX As Double, ByRef MyY As Double) As List(Of SettlementSegment.SettlementFactors)

            ReturnSettlementValuesAtSurfacePoint = New List(Of SettlementSegment.SettlementFactors)
            If Me.Segments Is Nothing Then Exit Function

            For i = 0 To Segments.Count - 1
                Dim tmpVal As SettlementSegment.SettlementFactors = Segments(i).getSettlementAtPoint(MyX, MyY)
                If tmpVal.isAffected Then
                    tmpVal.affectedFromIndex = i
                    tmpVal.angleToWall = Segments(i).getPointToWallAngle(MyX, MyY)
                    ReturnSettlementValuesAtSurfacePoint.Add(tmpVal)
                End If
            Next

        End Function
        ''' <summary>
        ''' Overwrites DV on every grid point with the summed value at its plan position.
        ''' </summary>
        Public Function calculateSettlementsForPointList()
            For Each p In pointList
                p.DV = Me.ReturnSettlementAtSurfacePoint(p.x, p.y)
            Next
        End Function
        ''' <summary>
        ''' Sets z of each point from the first 3D surface. It uses the surface triangle that
        ''' contains the point, or else the nearest surface vertex. Points where both lookups fail
        ''' keep their old z, and nothing happens when the surface data is missing.
        ''' </summary>
        Public Sub SetSettlementPointElevationsFromTopoList(ByRef PL As List(Of SettlementPoint), ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyN As Integer)
            Dim nearestpointElevation As Double

            If P3.Surfaces3D Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then Exit Sub
            Dim ntdm As ValriLix.Dtm.sDtm
            ' ntdmPoly is the surface DTM used for triangle lookup; ntdm gets copies of its
            ' vertices only, for the nearest-vertex fallback.
            Dim ntdmPoly As ValriLix.Dtm.sDtm = P3.Surfaces3D(0).GetDtm()
            ntdm = New ValriLix.Dtm.sDtm

            'MIGHT BE USEFUL TO EXPAND THE DTM TO THE LOCAL USE, TOO.
            ' FOR EXAMPLE LOCKING THE TOP POINTS AROUND THE EXCAVATION 
            ' BY ADDING THE TOP EXCAVATION POINTS TO THE DTM
            For Each edg As ValriLix.Dtm.sDtmVertexL In ntdmPoly.vertexList
                ntdm.vertexList.Add(edg.getClone())
            Next

            'ADD DOWN THE NEW STAGE POINTS AS VERTICES TO INTERPOLATE THE FINAL ELEVATION
            For Each p As SettlementPoint In PL
                Dim sv As New ValriLix.Dtm.sDtmVertexL
                sv.x = p.x
                sv.y = p.y

                Dim lsTriangs As List(Of ValriLix.Dtm.sDtmTriangleL) = ntdmPoly.FindTriangleContainingPointInRange(sv, True, ntdmPoly.VertexSearchRange)
                If Not (lsTriangs Is Nothing) Then
                    If lsTriangs.Count > 0 Then
                        ' Elevation interpolated inside the first triangle found for the point.
                        p.z = ntdmPoly.InterpolatePointElevationInTriangle(p.x, p.y, lsTriangs(0).id)
                    Else
                        Dim nearestpointIndex As Integer
                        ' Outside every triangle: takes the elevation of the nearest vertex in
                        ' plan.
                        nearestpointIndex = ReturnClosestPoint(ntdm, sv, nearestpointElevation)
                        If nearestpointIndex >= 0 Then
                            p.z = nearestpointElevation
                        Else
                            nearestpointIndex = nearestpointIndex
                        End If
                    End If
                Else
                    MyN = MyN
                End If
            Next
        End Sub
        ''' <summary>
        ''' Linear scan for the vertex nearest to sv in plan. Ties keep the first, and an empty list
        ''' returns -1 with valZ left unchanged.
        ''' </summary>
        Public Shared Function ReturnClosestPoint(ntdm As ValriLix.Dtm.sDtm, ByRef sv As ValriLix.Dtm.sDtmVertexL, ByRef valZ As Double) As Integer
            Dim vInt As Integer
            Dim vD, vRes As Double
            If (ntdm.vertexList.Count = 0) Then
                Return -1
            End If
            vRes = Node_DistancePlanLocal(ntdm.vertexList(0), sv)
            vInt = 0
            valZ = ntdm.vertexList(0).z
            For i As Integer = 1 To ntdm.vertexList.Count - 1
                vD = Node_DistancePlanLocal(ntdm.vertexList(i), sv)
                If (vD < vRes) Then
                    vRes = vD
                    vInt = i
                    valZ = ntdm.vertexList(i).z
                End If
            Next
            Return vInt
        End Function

        ''' <summary>
        ''' Plan distance only; z is ignored.
        ''' </summary>
        Public Shared Function Node_DistancePlanLocal(ByRef N1 As ValriLix.Dtm.sDtmVertexL, ByRef N2 As ValriLix.Dtm.sDtmVertexL) As Double

            Node_DistancePlanLocal = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)


        End Function
        ''' <summary>
        ''' Joins the Node1 of each segment in list order, so the outline follows the order the
        ''' segments were added in.
        ''' </summary>
        Private Function getPerimeterPolyline() As CalnotoCad.sPolylineType
            Dim outline As New CalnotoCad.sPolylineType
            For i As Integer = 0 To Segments.Count - 1
                Dim v As New CalnotoCad.sVertexType(Segments(i).Node1.X, Segments(i).Node1.Y, 0)
                outline.addVertex(v)
            Next
            Return outline
        End Function
        ''' <summary>
        ''' Builds pointList as the union of one rectangular grid per segment that has a profile.
        ''' Points from neighbouring segments are appended as they are, with no duplicate removal.
        ''' </summary>
        Private Sub generatePointGrids(ByVal subdivisions As Double)
            Dim spacing, spacingMin, minX, maxX, minY, maxY, maxD, l As Double
            pointList.Clear()

            If (Segments.Count = 0) Then
                Exit Sub
            End If
            ' Bounding box of the segment start nodes; only Node1 is considered.
            minX = Segments(0).Node1.X
            maxX = Segments(0).Node1.X
            minY = Segments(0).Node1.Y
            maxY = Segments(0).Node1.Y
            ' Removes empty entries backwards so that RemoveAt does not skip entries.
            For i As Integer = Segments.Count - 1 To 0 Step -1
                If (Segments(i) Is Nothing) Then
                    Segments.RemoveAt(i)
                End If
            Next
            For i As Integer = 0 To Segments.Count - 1
                If (Segments(i).Node1.X > maxX) Then
                    maxX = Segments(i).Node1.X
                End If
                If (Segments(i).Node1.X < minX) Then
                    minX = Segments(i).Node1.X
                End If
                If (Segments(i).Node1.Y > maxY) Then
                    maxY = Segments(i).Node1.Y
                End If
                If (Segments(i).Node1.Y < minY) Then
                    minY = Segments(i).Node1.Y
                End If
            Next

            ' Base spacing comes from the larger side of the box: a 64 by 40 box with 32
            ' subdivisions gives 2.
            maxD = Math.Max(maxX - minX, maxY - minY)
            If (subdivisions <= 0) Then
                subdivisions = 32
            End If
            spacing = maxD / subdivisions
            ' A zero-size box would give zero spacing, so 2 is used instead.
            If (spacing <= 0) Then
                spacing = 2
            End If


            ' Fallback spacing for short segments, 10, or 3 when UnitSystem is above 1.
            spacingMin = 10
            If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem > 1 Then
                spacingMin = 3
            End If
            For i As Integer = 0 To Segments.Count - 1
                If (Not (Segments(i) Is Nothing) AndAlso (Not (Segments(i).SettlXEL Is Nothing))) Then
                    Dim spacingCurrent As Double = spacing
                    l = Node_DistancePlan(Segments(i).Node1, Segments(i).Node2)
                    ' For a segment of length l, a base spacing above l/5 is replaced by the
                    ' fallback, and the result is then capped at l/4. With base 2 and l = 8, 2 is
                    ' above 1.6, so 10 is taken and capped to 2.
                    If (spacingCurrent > (l / 5)) Then
                        spacingCurrent = spacingMin
                    End If
                    spacingCurrent = Math.Min(spacingCurrent, l / 4.0)
                    ' Rows start WWidth away from the wall line, so grid points begin beyond the
                    ' wall thickness.
                    Dim vert As List(Of SettlementPoint) = CType(Segments(i).generateRectangularGrid(spacingCurrent, Segments(i).WWidth), List(Of SettlementPoint))
                    Me.pointList.AddRange(vert)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Exports the stage points with DV as the third coordinate, each named by its index in
        ''' pointList.
        ''' </summary>
        Public Function extractData() As CalnotoCad.deepSectionGenerator
            Dim newSS As New CalnotoCad.deepSectionGenerator
            For i As Integer = 0 To pointList.Count - 1
                Dim v As New CalnotoCad.sTopoPointType With {.name = CStr(i), .position = New CalnotoCad.sVertexType(pointList(i).x, pointList(i).y, pointList(i).DV)}
                newSS.pointArray.Add(v)
            Next
            newSS.generateSimpleDTM = True
            Return newSS
        End Function

        ''' <summary>
        ''' Plain markers with no colour. CheckLims skips points outside the window.
        ''' </summary>
        Public Sub DrawSettlementPoints(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional ByVal CheckLims As Boolean = False)
            Dim i As Integer
            If pointList Is Nothing Then Exit Sub

            If CheckLims Then
                For i = 0 To pointList.Count - 1
                    pointList(i).DrawPlanLims(g, MyG, MyXo, MyYo)
                Next
            Else

                For i = 0 To pointList.Count - 1
                    pointList(i).DrawPlan(g, MyG, MyXo, MyYo)
                Next
            End If


        End Sub

        ''' <summary>
        ''' Colours each point by its place in the stage colour range and optionally writes its DV
        ''' beside it.
        ''' </summary>
        Public Sub DrawSettlementPointsDV(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByVal CheckLims As Boolean, ByVal CheckOnlyVisible As Boolean)
            Dim i As Integer
            Dim MyColor As Color
            Dim iv As Integer
            Dim xx, yy As Single


            ' Nothing is drawn when zoomed out below 0.35 pixels per unit, because markers would
            ' overlap.
            If MyG.ScaleX < 0.35 Then Exit Sub

            If pointList Is Nothing Then Exit Sub

            ' Takes priority over CheckLims; draws only the points listed in
            ' GlobalSettlements3D.VisiblePTS.
            If CheckOnlyVisible Then
                If (Not (GlobalSettlements3D.VisiblePTS Is Nothing)) Then
                    For Each iv In GlobalSettlements3D.VisiblePTS
                        ' Colour fraction: MinDVshow = -0.2, MaxDVshow = 1.8 and DV = 0.8 give
                        ' 0.5.
                        MyColor = interpolatedColor((pointList(iv).DV - Me.MinDVshow) / (Me.MaxDVshow - Me.MinDVshow))
                        pointList(iv).DrawPlan(g, MyG, MyXo, MyYo, MyColor)

                    Next
                    ' Labels are written only when zoomed in beyond 4 pixels per unit; the
                    ' unfiltered branch below uses a threshold of 3.
                    If (Show_MinMax) AndAlso (MyG.ScaleX > 4) Then
                        For Each iv In GlobalSettlements3D.VisiblePTS
                            xx = MyXo + (pointList(iv).x - MyG.Xmin) * MyG.ScaleX
                            yy = MyYo + (MyG.Ymax - pointList(iv).y) * MyG.ScaleY
                            g.DrawString(CStr(Math.Round(pointList(iv).DV, 3)), MyFontSmall, Brushes.Black, xx, yy)
                        Next
                    End If
                End If

            ElseIf CheckLims Then

                Dim MyColor1 As Color
                For i = 0 To pointList.Count - 1
                    MyColor1 = interpolatedColor((pointList(i).DV - Me.MinDVshow) / (Me.MaxDVshow - Me.MinDVshow))
                    pointList(i).DrawPlanLimits(g, MyG, MyXo, MyYo, MyColor1)
                Next
                If Show_MinMax Then
                    For i = 0 To pointList.Count - 1
                        xx = MyXo + (pointList(i).x - MyG.Xmin) * MyG.ScaleX
                        yy = MyYo + (MyG.Ymax - pointList(i).y) * MyG.ScaleY
                        g.DrawString(CStr(Math.Round(pointList(i).DV, 3)), MyFontSmall, Brushes.Black, xx, yy)
                    Next
                End If

            Else
                Dim MyColor1 As Color
                For i = 0 To pointList.Count - 1
                    MyColor1 = interpolatedColor((pointList(i).DV - Me.MinDVshow) / (Me.MaxDVshow - Me.MinDVshow))
                    pointList(i).DrawPlan(g, MyG, MyXo, MyYo, MyColor1)
                Next
                If (Show_MinMax) And (MyG.ScaleX > 3) Then
                    For i = 0 To pointList.Count - 1
                        xx = MyXo + (pointList(i).x - MyG.Xmin) * MyG.ScaleX
                        yy = MyYo + (MyG.Ymax - pointList(i).y) * MyG.ScaleY
                        ' This branch also writes the point index and ground elevation next to DV.
                        g.DrawString(CStr(Math.Round(pointList(i).DV, 3)) + " " + CStr(i) + ", z= " + CStr(Math.Round(pointList(i).z, 3)), MyFontSmall, Brushes.Black, xx, yy)
                    Next
                End If
            End If


        End Sub

        ''' <summary>
        ''' Draws arrows for horizontal displacement. Every branch draws only when Show_MinMax is
        ''' set, and points with DXY of 0.01 or less are skipped.
        ''' </summary>
        Public Sub DrawSettlementPointsDXY_Arrow(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByVal CheckLims As Boolean, ByVal OptShowOnlyVisible As Boolean)
            Dim i As Integer
            Dim MyColor As Color
            Dim Len As Integer
            Dim MaxArrLen, ArrRatio As Double
            Dim XX, yy As Single

            If pointList Is Nothing Then Exit Sub


            MaxArrLen = 6
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                MaxArrLen = 3
            End If

            ' Pixels per unit of DXY, so that a DXY equal to MaxDHshow gives an arrow MaxArrLen
            ' units long on screen. With MaxArrLen 6, ScaleX 2 and MaxDHshow 0.05 the ratio is
            ' 240, so DXY 0.025 gives 6 pixels.
            ArrRatio = MaxArrLen * MyG.ScaleX / GlobalSettlementMaxMin.MaxDHshow


            If OptShowOnlyVisible Then

                If (Show_MinMax) Then
                    For Each iv In GlobalSettlements3D.VisiblePTS
                        If pointList(iv).DXY > 0.01 Then

                            XX = MyXo + (pointList(iv).x - MyG.Xmin) * MyG.ScaleX
                            yy = MyYo + (MyG.Ymax - pointList(iv).y) * MyG.ScaleY
                            ' Arrow colour is DXY as a fraction of the shared maximum.
                            MyColor = interpolatedColor(pointList(iv).DXY / GlobalSettlementMaxMin.MaxDHshow)
                            Len = ArrRatio * pointList(iv).DXY
                            Draw_Arrow_From(g, 5, XX, yy, Len, pointList(iv).DIRECTION, CStr(Math.Round(pointList(iv).DXY, 3)), True, New Pen(MyColor), MyFontSmall)
                        End If
                    Next
                End If


            ElseIf CheckLims Then

                If (Show_MinMax) Then
                    For i = 0 To pointList.Count - 1
                        If pointList(i).x >= MyG.Xmin And pointList(i).x <= MyG.Xmax And pointList(i).y <= MyG.Ymax And pointList(i).y >= MyG.Ymin Then
                            If pointList(i).DXY > 0.01 Then
                                XX = MyXo + (pointList(i).x - MyG.Xmin) * MyG.ScaleX
                                yy = MyYo + (MyG.Ymax - pointList(i).y) * MyG.ScaleY
                                MyColor = interpolatedColor(pointList(i).DXY / GlobalSettlementMaxMin.MaxDHshow)
                                Len = ArrRatio * pointList(i).DXY
                                Draw_Arrow_From(g, 5, XX, yy, Len, pointList(i).DIRECTION, CStr(Math.Round(pointList(i).DXY, 3)), True, New Pen(MyColor), MyFontSmall)
                            End If
                        End If
                    Next
                End If
            Else

                If Show_MinMax And MyG.ScaleX > 3 Then
                    For i = 0 To pointList.Count - 1
                        If pointList(i).x >= MyG.Xmin And pointList(i).x <= MyG.Xmax And pointList(i).y <= MyG.Ymax And pointList(i).y >= MyG.Ymin Then
                            If pointList(i).DXY > 0.01 Then
                                XX = MyXo + (pointList(i).x - MyG.Xmin) * MyG.ScaleX
                                yy = MyYo + (MyG.Ymax - pointList(i).y) * MyG.ScaleY
                                MyColor = interpolatedColor(pointList(i).DXY / GlobalSettlementMaxMin.MaxDHshow)
                                Len = ArrRatio * pointList(i).DXY
                                Draw_Arrow_From(g, 5, XX, yy, Len, pointList(i).DIRECTION, CStr(Math.Round(pointList(i).DXY, 3)), True, New Pen(MyColor), MyFontSmall)
                            End If
                        End If
                    Next
                End If
            End If


        End Sub
        ''' <summary>
        ''' Triangulates pointList with DV as height. The index parameter is not used in this body.
        ''' </summary>
        Public Function StageTriangulation(ByVal index As Integer) As ValriLix.Dtm.sDtmLite
            Dim dtm As ValriLix.Dtm.sDtm = New ValriLix.Dtm.sDtm()
            Dim vl As New List(Of ValriLix.Entities.sTopoPoint)
            For i As Integer = 0 To Me.pointList.Count - 1
                Dim tp As ValriLix.Entities.sTopoPoint
                tp = New ValriLix.Entities.sTopoPoint()
                ' Vertices are named by their pointList index. getTrianglePoints and splitTriangle
                ' read triangle vertex indices straight into pointList, so they rely on the import
                ' keeping pointList order.
                tp.Name = CStr(i)
                tp.x = pointList(i).x
                tp.y = pointList(i).y
                tp.z = pointList(i).DV
                vl.add(tp)
            Next
            dtm.importFromTopoPoints(vl)
            dtm.Triangulate()

            Return dtm.generateDTMlite()
        End Function

        ''' <summary>
        ''' Fills the cached DV bands, then optionally outlines the active triangles. The shown
        ''' caller passes False for the outlines.
        ''' </summary>
        Public Sub DrawTrianglesSettlement(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByVal fDrawTriangles As Boolean, Optional ByVal CheckLims As Boolean = False)
            Dim p As displayPolygon
            Dim i As Integer

            ' Builds the band cache on the first draw only.
            reGeneratePolygonCache(False)
            For Each p In polygonCache
                DrawTriangSettlementPolygon(g, MyG, MyXo, MyYo, p, MaxDVshow, MinDVshow, StepDV)
            Next

            If (fDrawTriangles) Then
                For i = 0 To trianglesDtm.triangleList.Count - 1
                    If (trianglesDtm.triangleList(i).isActive) Then
                        DrawTriangSettlement(g, MyG, MyXo, MyYo, getTrianglePoints(i), MaxDVshow, MinDVshow, StepDV)
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Outlines one polygon in blue using the same world-to-screen mapping as the point
        ''' markers.
        ''' </summary>
        Public Sub DrawTriangSettlement(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByVal P As List(Of SettlementPoint), ByRef MaxVAL As Double, ByRef MinVAL As Double, ByRef StepDV As Double) 'haromszog

            Dim GrPath As System.Drawing.Drawing2D.GraphicsPath
            Dim aP() As Point
            Dim i As Integer

            If P.Count = 0 Then Exit Sub

            GrPath = New System.Drawing.Drawing2D.GraphicsPath

            ReDim aP(P.Count - 1)

            For i = 0 To P.Count - 1
                aP(i).X = Xo + (P(i).x - MyG.Xmin) * MyG.ScaleX
                aP(i).Y = Yo + (MyG.Ymax - P(i).y) * MyG.ScaleY

            Next
            GrPath.AddPolygon(aP)
            g.DrawPath(Pens.Blue, GrPath)

        End Sub
        ''' <summary>
        ''' Fills one band polygon with a colour for its band and a transparency that fades in at
        ''' the low end.
        ''' </summary>
        Private Sub DrawTriangSettlementPolygon(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByVal P As displayPolygon, ByRef MaxVAL As Double, ByRef MinVAL As Double, ByRef StepDV As Double) 'haromszog
            If (P.vertex Is Nothing) Then
                Exit Sub
            End If
            If P.vertex.Count = 0 Then Exit Sub
            Dim gPath As System.Drawing.Drawing2D.GraphicsPath
            Dim AP() As Point
            gPath = New System.Drawing.Drawing2D.GraphicsPath
            ReDim AP(P.vertex.Count - 1)
            For i As Integer = 0 To P.vertex.Count - 1
                AP(i).X = Xo + (P.vertex(i)(0) - MyG.Xmin) * MyG.ScaleX
                AP(i).Y = Yo + (MyG.Ymax - P.vertex(i)(1)) * MyG.ScaleY
            Next
            gPath.AddPolygon(AP)
            Dim MyBrush As SolidBrush


            Dim ht As Double = P.ht 'get actual elevation for these grid points (assigned in draw polygon)
            ' Position of the band value in the colour range, 0 at MinVAL and 1 at MaxVAL.
            Dim fACT As Double = (ht - MinVAL) / (MaxVAL - MinVAL)
            ' Snaps the colour to the band below: fACT = 0.537 with StepDV = 0.02 leaves 0.017 as
            ' remainder, giving 0.52.
            Dim MyColor As Color = interpolatedColor(fACT - (fACT Mod StepDV))
            Dim cTransparentValue As Integer = 100
            Dim MyTransval As Integer = cTransparentValue
            ' Alpha is 100 from fraction 0.2 up and scales linearly below it, so 0.1 gives 50 and
            ' small displacements show faintly.
            If (fACT < 0.2) Then
                MyTransval = (fACT / 0.2) * cTransparentValue
            End If

            MyBrush = New SolidBrush(Color.FromArgb(MyTransval, MyColor.R, MyColor.G, MyColor.B))

            ' Only bands with a positive value are painted; zero and negative bands stay empty.
            If ht > 0 Then
                g.FillPath(MyBrush, gPath)
            End If
            MyBrush.Dispose()
            gPath.Dispose()
        End Sub
        ''' <summary>
        ''' Marks active only the triangles whose centroid lies inside some segment's grid strip;
        ''' all others end inactive.
        ''' </summary>
        Public Sub checkTrianglesPerimeter(ByRef dtm As CalnotoCad.sDtmLite)
            For Each tr As CalnotoCad.sDtmTriangleL In dtm.triangleList
                tr.isActive = False
            Next
            For Each seg As SettlementSegment In Me.Segments
                Dim poly As CalnotoCad.sPolylineType = seg.getGridPerimeter(seg.WWidth)
                For Each tr As CalnotoCad.sDtmTriangleL In dtm.triangleList
                    If (poly.containsVertex(tr.getCentroid(dtm.vertexList))) Then
                        tr.isActive = True
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Re-activates every triangle, then deactivates those whose plan centroid lies inside the
        ''' perimeter of a Foundation-type surface that uses a perimeter.
        ''' </summary>
        Public Sub DeactivateTrianglesInsideExcavationPerimeter(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef dtm As ValriLix.Dtm.sDtmLite)
            For Each tr As ValriLix.Dtm.sDtmTriangleL In dtm.triangleList
                tr.isActive = True
            Next
            For Each surf As MOD_Surfaces3D.Surface3D In P3.Surfaces3D
                If surf.UsePerimeter And surf.Type = ValriLix.Dtm.sType.Foundation Then
                    ' An exception for one surface ends the triangle pass for that surface only;
                    ' later surfaces are still processed.
                    Try
                        Dim p As MOD_Perimeters3D.Perimeter3D = P3.Perimeters3D(surf.iPER)
                        For Each tr As ValriLix.Dtm.sDtmTriangleL In dtm.triangleList
                            'POSSIBLY I DONT NEED THE TRIANGLTE CENTROID BUT ALL THE VERTICES
                            Dim v As ValriLix.Dtm.sDtmVertexL = tr.getCentroid2D(dtm.vertexList)
                            If Not (v Is Nothing) Then
                                If (p.PointIsWithinPerimeter(P3.NODES, P3.NODES_VAR, v.x, v.y)) Then
                                    tr.isActive = False
                                End If
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns the three grid points of a triangle, looked up by vertex index in pointList.
        ''' </summary>
        Public Function getTrianglePoints(ByVal index As Integer) As List(Of SettlementPoint)
            Return New List(Of SettlementPoint) From {pointList(trianglesDtm.triangleList(index).v0),
                                                      pointList(trianglesDtm.triangleList(index).v1),
                                                      pointList(trianglesDtm.triangleList(index).v2)}
        End Function
        ''' <summary>
        ''' Three compare-and-swap steps that order the indices by ascending DV. DVs 3, 1, 2 become
        ''' 2, 1, 3 after the first swap and then 1, 2, 3.
        ''' </summary>
        Private Sub sortListByDV(ByRef lst() As Integer)
            If (Me.pointList(lst(0)).DV > Me.pointList(lst(2)).DV) Then
                swap(lst(0), lst(2))
            End If
            If (Me.pointList(lst(0)).DV > Me.pointList(lst(1)).DV) Then
                swap(lst(0), lst(1))
            End If
            If (Me.pointList(lst(1)).DV > Me.pointList(lst(2)).DV) Then
                swap(lst(1), lst(2))
            End If
        End Sub
        ''' <summary>
        ''' Generic exchange through a temporary, used with ByRef array elements.
        ''' </summary>
        Private Sub swap(Of T)(ByRef v1 As T, ByRef v2 As T)
            Dim v3 As T = v2
            v2 = v1
            v1 = v3
        End Sub
        ''' <summary>
        ''' One band piece: plan vertices as {x, y} pairs and ht, the lower band level that picks
        ''' the fill colour.
        ''' </summary>
        Public Class displayPolygon
            Public vertex As List(Of Single())
            Public ht As Single

        End Class

        ''' <summary>
        ''' Band polygons for every active triangle. Once built, the cache is kept even if
        ''' trianglesDtm or pointList change later, because the shown caller passes False.
        ''' </summary>
        Private polygonCache As List(Of displayPolygon)
        ''' <summary>
        ''' Rebuilds only when the cache is empty or a rebuild is forced; bands start at level 0 in
        ''' steps of StepDV.
        ''' </summary>
        Private Sub reGeneratePolygonCache(ByVal forceRegen As Boolean)
            If ((Not (polygonCache Is Nothing)) And (Not forceRegen)) Then
                Exit Sub
            End If
            polygonCache = New List(Of displayPolygon)
            For i As Integer = 0 To trianglesDtm.triangleList.Count - 1
                If (trianglesDtm.triangleList(i).isActive) Then

                    Dim polyList As List(Of displayPolygon) = splitTriangle(index:=i, startHT:=0.0, stepHT:=Me.StepDV)
                    For Each poly As displayPolygon In polyList
                        polygonCache.Add(poly)
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Cuts one triangle along the DV levels that are multiples of stepHT and returns the band
        ''' polygons between consecutive cuts, each labelled with its lower level.
        ''' </summary>
        Private Function splitTriangle(ByVal index As Integer, ByVal startHT As Double, ByVal stepHT As Double) As List(Of displayPolygon)
            Dim triangViewer As New List(Of Double)
            Dim sortedVertexIndex(0 To 2) As Integer
            sortedVertexIndex(0) = Me.trianglesDtm.triangleList(index).v0
            sortedVertexIndex(1) = Me.trianglesDtm.triangleList(index).v1
            sortedVertexIndex(2) = Me.trianglesDtm.triangleList(index).v2
            ' Sorting makes vertex 0 lowest and vertex 2 highest in DV, so every level crosses the
            ' long edge 0 to 2 and exactly one of the two short edges.
            sortListByDV(sortedVertexIndex)
            Dim DV0 As Double = Me.pointList(sortedVertexIndex(0)).DV
            Dim DV1 As Double = Me.pointList(sortedVertexIndex(1)).DV
            Dim DV2 As Double = Me.pointList(sortedVertexIndex(2)).DV

            Dim x0 As Double = Me.pointList(sortedVertexIndex(0)).x
            Dim y0 As Double = Me.pointList(sortedVertexIndex(0)).y
            Dim x1 As Double = Me.pointList(sortedVertexIndex(1)).x
            Dim y1 As Double = Me.pointList(sortedVertexIndex(1)).y
            Dim x2 As Double = Me.pointList(sortedVertexIndex(2)).x
            Dim y2 As Double = Me.pointList(sortedVertexIndex(2)).y

            Dim h1 As Double = DV1 - DV0
            Dim h2 As Double = DV2 - DV1
            Dim hTotal As Double = DV2 - DV0
            Dim htStart As Double = startHT Mod stepHT
            ' First level above DV0: DV0 = 0.013 with step 0.02 gives 0.013 - 0.013 + 0.02 = 0.02,
            ' and with DV2 = 0.07 the levels are 0.02, 0.04 and 0.06.
            Dim ht As Double = DV0 - (DV0 Mod stepHT) + stepHT + htStart
            Dim lin1 As New CalnotoCad.slineType(x0, y0, x1, y1, "0", "ByLayer")
            Dim lin2 As New CalnotoCad.slineType(x1, y1, x2, y2, "0", "ByLayer")
            Dim lin3 As New CalnotoCad.slineType(x0, y0, x2, y2, "0", "ByLayer")
            Dim listPoints As New List(Of CalnotoCad.sVertexType())

            While ht <= DV2
                Dim res1, res2 As CalnotoCad.sVertexType
                ' Below DV1 the cut lies on edge 0 to 1, at or above it on edge 1 to 2, each at
                ' the fraction of its own DV rise.
                If (ht < DV1) Then
                    res1 = lin1.getPointAtDistanceFraction((ht - DV0) / h1)
                Else
                    res1 = lin2.getPointAtDistanceFraction((ht - DV1) / h2)
                End If
                ' Cut on the long edge: level 0.04 with DV0 0.013 and DV2 0.07 lies 0.027/0.057 of
                ' the way, about 0.47.
                res2 = lin3.getPointAtDistanceFraction((ht - DV0) / hTotal)

                res1.z = ht
                res2.z = ht
                listPoints.add(New CalnotoCad.sVertexType() {res1, res2})
                ht += stepHT
            End While


            Dim plist As New List(Of displayPolygon)
            ' No level falls inside the triangle's DV range, so the whole triangle is one band
            ' valued at DV0.
            If (listPoints.Count = 0) Then
                Dim vl As New List(Of Single())
                vl.Add(New Single() {x0, y0})
                vl.Add(New Single() {x1, y1})
                vl.Add(New Single() {x2, y2})
                Dim poly As New displayPolygon With {.vertex = vl, .ht = DV0}
                plist.Add(poly)
            End If
            For i As Integer = 0 To listPoints.Count - 1
                Dim hBase As Single = listPoints(i)(0).z

                ' Lowest band, from vertex 0 up to the first cut, taking vertex 1 along when the
                ' first level is already above DV1. It is labelled one step below the first level.
                If (i = 0) Then
                    Dim vl As New List(Of Single())
                    vl.Add(New Single() {x0, y0})
                    If (listPoints(i)(0).z > DV1) Then
                        vl.Add(New Single() {x1, y1})
                    End If
                    vl.Add(New Single() {listPoints(i)(0).x, listPoints(i)(0).y})
                    vl.Add(New Single() {listPoints(i)(1).x, listPoints(i)(1).y})
                    hBase = listPoints(i)(0).z - (stepHT)
                    Dim poly As New displayPolygon With {.vertex = vl, .ht = hBase}
                    plist.Add(poly)

                End If

                ' The last cut also closes the top band up to vertex 2, taking vertex 1 along when
                ' the last level is still below DV1. With a single level both the first and last
                ' blocks run.
                If (i = listPoints.Count - 1) Then
                    Dim vl As New List(Of Single())
                    vl.Add(New Single() {listPoints(i)(1).x, listPoints(i)(1).y})
                    vl.Add(New Single() {listPoints(i)(0).x, listPoints(i)(0).y})
                    If (listPoints(i)(0).z < DV1) Then
                        vl.Add(New Single() {x1, y1})
                    End If
                    vl.Add(New Single() {x2, y2})
                    Dim poly As New displayPolygon With {.vertex = vl, .ht = hBase}
                    plist.Add(poly)
                Else
                    Dim vl As New List(Of Single())
                    ' A middle band that straddles DV1 gets vertex 1 as a corner, so the ring goes
                    ' from vertex 1 to the upper cuts and back down along the lower cuts.
                    If ((listPoints(i)(0).z < DV1) And (listPoints(i + 1)(0).z > DV1)) Then
                        vl.Add(New Single() {x1, y1})
                    End If

                    vl.Add(New Single() {listPoints(i + 1)(0).x, listPoints(i + 1)(0).y})
                    vl.Add(New Single() {listPoints(i + 1)(1).x, listPoints(i + 1)(1).y})
                    vl.Add(New Single() {listPoints(i)(1).x, listPoints(i)(1).y})
                    vl.Add(New Single() {listPoints(i)(0).x, listPoints(i)(0).y})
                    Dim poly As New displayPolygon With {.vertex = vl, .ht = hBase}
                    plist.Add(poly)

                End If
            Next

            Return plist
        End Function

        ''' <summary>
        ''' Removes points that lie inside the perimeter of any wall perimeter flagged
        ''' UsePerimeterOnly. Exceptions are swallowed, and one thrown while collecting leaves the
        ''' list unchanged.
        ''' </summary>
        Public Shared Sub RemoveSettlementPointsWithinExcavationAreas(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef PL As List(Of SettlementPoint))
            Dim i As Integer
            Dim vDel As New List(Of Integer)

            If PL Is Nothing Then Exit Sub
            If PL.Count = 0 Then Exit Sub


            Try
                For Each p As MOD_WallPerimeters.WallPerimeter In P3.WallPerimeters

                    If p.UsePerimeterOnly Then
                        For i = PL.Count - 1 To 0 Step -1
                            If P3.Perimeters3D(p.PER_Index).PointIsWithinPerimeter(P3.NODES, P3.NODES_VAR, PL(i).x, PL(i).y) Then
                                ' Indices are collected first and deduplicated, since one point
                                ' can fall inside several perimeters.
                                If Not vDel.Contains(i) Then vDel.Add(i)
                            End If
                        Next
                    End If

                Next


                If vDel.Count > 0 Then
                    ' Removing in descending index order keeps the remaining indices valid.
                    vDel.Sort()
                    vDel.Reverse()
                    For i = 0 To vDel.Count - 1
                        PL.RemoveAt(vDel(i))
                    Next
                End If

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Expands the stored light triangulation into a full DTM object.
        ''' </summary>
        Public Function ReturnDTM() As ValriLix.Dtm.sDtm
            Dim retVal As New ValriLix.Dtm.sDtm
            retVal.importFromDTMlite(Me.trianglesDtm)
            Return retVal
        End Function

    End Class
    ''' <summary>
    ''' Displacement influence of one straight wall segment. It holds a profile of values against
    ''' distance from the wall, shaped along the segment by trim and fade factors near its ends.
    ''' </summary>
    Public Class SettlementSegment
        Public WallPerimeter As Integer
        Public WallSegIndex As Integer

        ''' <summary>
        ''' Segment ends; local coordinates measure along the segment from Node1.
        ''' </summary>
        Public Node1 As New NODE(False)
        Public Node2 As New NODE(False)

        ''' <summary>
        ''' Read and written but not used in the calculations shown.
        ''' </summary>
        Public OptionTriangulateStart As Boolean = True
        Public OptionTriangulateEnd As Boolean = True
        ''' <summary>
        ''' Profile narrowing near each end, as a fraction of the profile length getMaxX; see
        ''' getTrimFactor.
        ''' </summary>
        Public TrimDistanceFactorStart As Double = 0.33
        Public TrimDistanceFactorEnd As Double = 0.33
        ''' <summary>
        ''' Value fade near each end, as a fraction of segment length; see getEdgeDistanceFactor.
        ''' </summary>
        Public EdgeDistanceFactorStart As Double = 0.15
        Public EdgeDistanceFactorEnd As Double = 0.15

        Public StageNo As Integer
        Public WallIndex As Integer '(INDEX WITHIN THE LISTOFWALLS) 'for walls
        Public DSindex As Integer
        Public WWidth As Double

        ''' <summary>
        ''' Profile: SettlXEL(i).X is distance from the wall and DV(i) the value there, with
        ''' matching indices. DH is saved and loaded but not used by the shown calculations.
        ''' </summary>
        Public DV() As Double
        Public DH() As Double
        Public SettlXEL() As Dpoint

#Region "caching"
        Private cacheWallLength As Double = -1 'this assumes that the length of the wall itself will not change over the lifetime of an instance of this class
        Private cacheMaxX As Double = -1 'this assumes the settlement array will not change when one of the instances of this class has done something.
        Private cacheNode1 As CalnotoCad.sVertexType
        Private cacheNode2 As CalnotoCad.sVertexType
        Private cacheWallLine As CalnotoCad.slineType
        ''' <summary>
        ''' Clears every cached value so the next getter rebuilds it from Node1, Node2 and SettlXEL.
        ''' It is needed after any of those change.
        ''' </summary>
        Private Sub resetCache()
            cacheWallLength = -1
            cacheMaxX = -1
            cacheNode1 = Nothing
            cacheNode2 = Nothing
            cacheWallLine = Nothing
        End Sub
#End Region
        ''' <summary>
        ''' TrimDistanceFactorEnd and DSindex are not written, so after reload they keep their
        ''' defaults.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SettlementSegment")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("WallPerimeter", WallPerimeter)
            w.WriteElementString("WallSegIndex", WallSegIndex)
            w.WriteElementString("OptionTriangulateStart", OptionTriangulateStart)
            w.WriteElementString("OptionTriangulateEnd", OptionTriangulateEnd)
            w.WriteElementString("TrimDistanceFactorStart", TrimDistanceFactorStart)
            w.WriteElementString("EdgeDistanceFactorStart", EdgeDistanceFactorStart)
            w.WriteElementString("EdgeDistanceFactorEnd", EdgeDistanceFactorEnd)
            w.WriteElementString("StageNo", StageNo)
            w.WriteElementString("WallIndex", WallIndex) '(INDEX WITHIN THE LISTOFWALLS) 'for walls
            w.WriteElementString("WWidth", WWidth)
            WriteNode3ToXML(w, Node1, "Node1", "1")
            WriteNode3ToXML(w, Node2, "Node2", "1")
            If Not (DV Is Nothing) Then WriteDoubleArrayToXM(w, "DV", DV, "DV")
            If Not (DH Is Nothing) Then WriteDoubleArrayToXM(w, "DH", DH, "DH")
            If Not (SettlXEL Is Nothing) Then WriteDpointArrayToXML(w, SettlXEL, "SettlXEL", "SettlXEL")

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements that are absent keep current values; arrays are read through helpers that take
        ''' the array by reference.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)

            For Each nd As XmlNode In wl
                Select Case nd.LocalName
                    Case "WallPerimeter"
                        WallPerimeter = nd.InnerText
                    Case "WallSegIndex"
                        WallSegIndex = nd.InnerText
                    Case "OptionTriangulateStart"
                        OptionTriangulateStart = nd.InnerText
                    Case "OptionTriangulateEnd"
                        OptionTriangulateEnd = nd.InnerText
                    Case "TrimDistanceFactorStart"
                        TrimDistanceFactorStart = nd.InnerText
                    Case "EdgeDistanceFactorStart"
                        EdgeDistanceFactorStart = nd.InnerText
                    Case "EdgeDistanceFactorEnd"
                        EdgeDistanceFactorEnd = nd.InnerText
                    Case "StageNo"
                        StageNo = nd.InnerText
                    Case "WallIndex"
                        WallIndex = nd.InnerText
                    Case "WWidth"
                        WWidth = nd.InnerText
                    Case "Node1"
                        ReadNodeFromXML(nd, Node1)
                    Case "Node2"
                        ReadNodeFromXML(nd, Node2)
                    Case "DV"
                        ReadDoubleArrayFromXML(nd, DV)
                    Case "DH"
                        ReadDoubleArrayFromXML(nd, DH)
                    Case "SettlXEL"
                        ReadDpointArrayFromXML(nd, SettlXEL)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Returns the wall's W value.
        ''' </summary>
        Public Function WallWidth(ByRef MyW As Wall) As Double
            Return MyW.W
        End Function
        ''' <summary>
        ''' Copies the stage profile, shifts it so distances start at zero, and shrinks it for short
        ''' segments. A profile with fewer than two points leaves SettlXEL and DV unchanged.
        ''' </summary>
        Public Sub SetFromStage(ByRef ST As Stage, ByRef MyN As Integer, ByRef Windex As Integer, ByRef DSindex As Integer, ByRef WPindex As Integer)
            Dim MaxY As Integer
            Dim LH, TrFact As Double
            Dim i As Integer

            If Not (ST.SETTL_xy Is Nothing) Then
                MaxY = ST.SETTL_xy.GetUpperBound(0)
                If MaxY > 0 Then
                    ' Wall height in play, with a floor of 5 so very short walls still give a
                    ' finite ratio.
                    LH = Math.Max(ST.WallTopActive - ST.WallBottomActive, 5)
                    ' Shrink factor: a segment 6 long beside a wall 12 high gives 0.5; segments at
                    ' least as long as the height give 1.
                    TrFact = Math.Min(Node_DistancePlan(Node1, Node2) / LH, 1)
                    Copy_Surface(ST.SETTL_xy, SettlXEL)
                    ' Profile X [2, 5, 9] with factor 0.5 becomes [.., 1.5, 3.5], each measured
                    ' from the first point's original X.
                    For i = 1 To MaxY
                        SettlXEL(i).X = Math.Abs(SettlXEL(0).X - SettlXEL(i).X) * TrFact
                    Next
                    ' Zeroed only after the loop, because every other point is measured from its
                    ' original value.
                    SettlXEL(0).X = 0
                    Array_Copy(ST.SETTL_dv, DV)
                    ' Values are scaled by the same factor, so short segments give both a narrower
                    ' and a shallower trough.
                    If TrFact < 1 Then
                        Array_Multiply(DV, TrFact)
                    End If

                End If
            End If

        End Sub
        ''' <summary>
        ''' Picks the design section and wall for this segment, copies its end nodes and loads the
        ''' profile for the requested stage.
        ''' </summary>
        Public Sub SetFromWall3Dsegment(ByRef SEG As MOD_WallPerimeters.WallSegment, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef WPindex As Integer, ByRef NN As List(Of NODE), ByRef DS() As DesignSection, ByRef MyN1 As Integer, ByRef WSEGindex As Integer)
            Dim myDSindex, MyWindex, N As Integer

            ' A segment with its own design section overrides the perimeter's default.
            If SEG.UseCustomDS Then
                myDSindex = SEG.DSindex
                MyWindex = SEG.WallIndex
            Else
                myDSindex = WP.DS_Index
                MyWindex = WP.W_Index
            End If

            ' Follows one link only; the linked section is used as it stands.
            If DS(myDSindex).LinkToDesignSection Then
                myDSindex = DS(myDSindex).LinkIndex
            End If


            WWidth = DS(myDSindex).Staging(MyWindex).MyWall.W


            With SEG
                Copy_Node3D(NN(.N1), Me.Node1)
                Copy_Node3D(NN(.N2), Me.Node2)
            End With

            ' Requests beyond the section's last stage use its last stage.
            N = Math.Min(MyN1, DS(myDSindex).GetNumberOfStages)
            SetFromStage(DS(myDSindex).Staging(MyWindex).S(N), N, MyWindex, myDSindex, WPindex)

            WallPerimeter = WPindex
            WallIndex = MyWindex
            WallSegIndex = WSEGindex
            StageNo = N

        End Sub
        ''' <summary>
        ''' Value at a plan point from this segment alone. Points past the segment ends, on the
        ''' positive side of the wall line, or beyond the profile reach return isAffected False with
        ''' zero settlement.
        ''' </summary>
        Public Function getSettlementAtPoint(ByVal px As Double, ByVal py As Double) As SettlementFactors
            Dim sf As New SettlementFactors
            sf.isAffected = False
            sf.settlement = 0
            If SettlXEL Is Nothing Then
                Return sf
            End If
            ' Local x is the signed offset from the wall line and local y the distance along it
            ' from Node1.
            Dim localCoords As CalnotoCad.sVertexType = Me.getLocalCoordinates(px, py)
            Dim lineDistance As Double = localCoords.y
            Dim distFromLine As Double = localCoords.x

            ' Only points on the non-positive side, or on the line itself, are affected.
            If (distFromLine > 0) Then
                Return sf
            End If

            If ((lineDistance > Me.getWallLength()) Or (lineDistance < 0)) Then
                Return sf
            End If
            ' Zero at the very ends, so those points are unaffected.
            Dim trimFactor As Double = Me.getTrimFactor(lineDistance)
            If (trimFactor = 0.0) Then
                Return sf
            End If

            Dim edgeDistanceFactor As Double = Me.getEdgeDistanceFactor(lineDistance)

            ' Dividing by the trim factor stretches the offset: trimFactor 0.5 and offset -3 look
            ' up the profile at 6, so the trough narrows towards the ends.
            Dim absXCoord As Double = Math.Abs(distFromLine / trimFactor)
            If (absXCoord > Me.getMaxX()) Then
                Return sf
            End If

            Dim settI As Double
            ' Segment index into the profile. The lookup returns -1 when absXCoord is at or past
            ' the last profile X, which leaves the point unaffected.
            Dim index As Integer = CInt(Me.getInterpolationIndex(absXCoord))
            If (index < 0) Then
                Return sf
            End If
            If (index = SettlXEL.Length - 1) Then
                settI = DV(index)
            Else
                Dim point0 As Dpoint = SettlXEL(index)
                Dim point1 As Dpoint = SettlXEL(index + 1)
                ' Profile X [0, 4, 10] with DV [0.03, 0.02, 0] and absXCoord 6 uses index 1,
                ' giving 0.02 - (2/6) * 0.02, about 0.0133, before the fade factor.
                settI = edgeDistanceFactor * Me.interpolateValue(absXCoord, point0.X, point1.X, DV(index), DV(index + 1))
            End If
            sf.settlement = settI
            sf.distAlongLine = lineDistance
            sf.distFromLine = distFromLine
            sf.trimFactor = trimFactor
            sf.fadeFactor = edgeDistanceFactor
            sf.isAffected = True
            sf.affectedFromIndex = -1
            Return sf

        End Function
        ''' <summary>
        ''' Which side of the wall line a point is on, as reported by the line routine.
        ''' </summary>
        Public Function getSide(ByVal px As Double, ByVal py As Double) As Integer
            Dim l As CalnotoCad.slineType = getWallLine()
            Dim p As New CalnotoCad.sVertexType(px, py, 0)
            Return l.pointOnWhichSide(p)
        End Function
        ''' <summary>
        ''' Projects the point onto the wall line. The side sign times the perpendicular distance
        ''' becomes x and the signed distance from Node1 becomes y.
        ''' </summary>
        Public Function getLocalCoordinates(ByRef pnt As CalnotoCad.sVertexType) As CalnotoCad.sVertexType
            Dim N1 As CalnotoCad.sVertexType = getN1vertex()
            Dim N2 As CalnotoCad.sVertexType = getN2vertex()
            Dim l As CalnotoCad.slineType = getWallLine()
            Dim pntProj As CalnotoCad.sVertexType = pnt.projectOnLine(l)
            Dim distPntProj As Double = pnt.distanceToVertex(pntProj)
            Dim distN1 As Double = N1.distanceToVertex(pntProj)
            Dim distN2 As Double = N2.distanceToVertex(pntProj)
            Dim s As Integer = 1
            ' A projection beyond Node1, away from Node2, makes distN2 - distN1 equal the length.
            ' Its along distance is then negative: on a 10-long wall, 2 before Node1 gives y = -2.
            If (Math.Abs((distN2 - distN1) - Me.getWallLength()) < 0.00001) Then
                s = -1
            End If
            Dim dir As Integer = l.pointOnWhichSide(pnt)
            Return New CalnotoCad.sVertexType(dir * distPntProj, s * distN1, 0)
        End Function
        Public Function getLocalCoordinates(ByRef nod As MOD_NodeClass.NODE) As CalnotoCad.sVertexType
            Dim pt As New CalnotoCad.sVertexType(nod.X, nod.Y, 0)
            Return Me.getLocalCoordinates(pt)
        End Function
        Public Function getLocalCoordinates(ByVal px As Double, ByVal py As Double) As CalnotoCad.sVertexType
            Dim pt As New CalnotoCad.sVertexType(px, py, 0)
            Return Me.getLocalCoordinates(pt)
        End Function
        ''' <summary>
        ''' Quadrilateral from the wall line to a parallel line at 1.1 times the profile reach, on
        ''' the side given by a positive offset.
        ''' </summary>
        Public Function getEnvelopePolyline() As CalnotoCad.sPolylineType
            Dim wall As CalnotoCad.slineType = Me.getWallLine()
            Dim maxSecLen As Double = 2.0
            Dim maxSecLenFactor As Double = 1.1
            maxSecLen = (maxSecLenFactor * Me.getMaxX())
            Dim gridPerimeter As CalnotoCad.slineType = wall.calcOffset(maxSecLen)
            Dim res As New CalnotoCad.sPolylineType
            res.closed = True

            Dim v As CalnotoCad.sVertexType
            v = wall.vertex(0).clone()
            res.addVertex(v)
            v = gridPerimeter.vertex(0).clone()
            res.addVertex(v)
            v = gridPerimeter.vertex(1).clone()
            res.addVertex(v)
            v = wall.vertex(1).clone()
            res.addVertex(v)
            Return res

        End Function
        ''' <summary>
        ''' Angle of the vector from the point to its foot on the wall line, remapped by 90 minus
        ''' the angle, modulo 360: raw 0 becomes 90, 90 becomes 0 and 180 becomes 270.
        ''' </summary>
        Public Function getPointToWallAngle(ByRef MyX As Double, ByRef MyY As Double) As Double
            Dim p As New CalnotoCad.sVertexType(MyX, MyY, 0)
            Dim l As CalnotoCad.slineType = Me.getWallLine()
            Dim pOnLine As CalnotoCad.sVertexType = p.projectOnLine(l)
            Dim res As Double = p.ThemBproper(pOnLine).getAngleDeg()
            getPointToWallAngle = (-(res - 90) + 360.0) Mod 360
        End Function
        ''' <summary>
        ''' Strip between offsets of -wallOffset and -1.1 times the profile reach, the same band
        ''' generateRectangularGrid fills.
        ''' </summary>
        Public Function getGridPerimeter(ByVal wallOffset As Double) As CalnotoCad.sPolylineType
            Dim l As CalnotoCad.slineType = Me.getWallLine()
            Dim maxSecLen As Double
            Dim maxSecLenFactor As Double = 1.1

            maxSecLen = (maxSecLenFactor * Me.getMaxX())
            Dim innerBorder As CalnotoCad.slineType = l.calcOffset(-wallOffset)

            Dim gridPerimeter As CalnotoCad.slineType = l.calcOffset(-maxSecLen)
            getGridPerimeter = New CalnotoCad.sPolylineType
            getGridPerimeter.addVertex(innerBorder.vertex(0))

            getGridPerimeter.addVertex(gridPerimeter.vertex(0))
            getGridPerimeter.addVertex(gridPerimeter.vertex(1))
            getGridPerimeter.addVertex(innerBorder.vertex(1))
            getGridPerimeter.closed = True
        End Function
        ''' <summary>
        ''' Grid of points in rows every spacing along the wall from wall.vertex(0) while below the
        ''' length. Columns run every spacing out from wallOffset while below 1.1 times the profile
        ''' reach, at the wall angle minus 90 degrees. Both loops test at the end, so at least one
        ''' point is made.
        ''' </summary>
        Public Function generateRectangularGrid(ByVal spacing As Double, ByVal wallOffset As Double)
            If (spacing <= 0) Then
                spacing = 0.5
            End If
            Dim vl As New List(Of SettlementPoint)

            Dim wall As CalnotoCad.slineType = Me.getWallLine()
            Dim maxSecLen As Double
            Dim maxSecLenFactor As Double = 1.1

            maxSecLen = (maxSecLenFactor * Me.getMaxX())

            Dim wallStart As CalnotoCad.sVertexType = wall.vertex(0)
            Dim nodeStart As New CalnotoCad.sVertexType(Me.Node1.X, Me.Node1.Y, 0)
            Dim nodeEnd As New CalnotoCad.sVertexType(Me.Node2.X, Me.Node2.Y, 0)
            Dim pol As CalnotoCad.sPolar = nodeStart.ThemBproper(nodeEnd)
            Dim angleStart As Double = pol.getAngleDeg()
            ' With spacing 2, length 7, wallOffset 0.5 and reach 5.5, rows sit at 0, 2, 4, 6 and
            ' columns at 0.5, 2.5, 4.5, giving 12 points.
            Dim angleBisect As Double = angleStart - 90
            Dim Len As Double = pol.distance()

            Dim currentDistLongSide As Double = 0
            Dim currentDistShortSide As Double = wallOffset

            Do
                Dim p0 As CalnotoCad.sVertexType = wallStart.themA_deg(angleStart, currentDistLongSide)
                Do
                    Dim p As CalnotoCad.sVertexType = p0.themA_deg(angleBisect, currentDistShortSide)
                    Dim sp As New SettlementPoint
                    sp.x = p.x
                    sp.y = p.y
                    vl.Add(sp)
                    currentDistShortSide += spacing
                Loop While currentDistShortSide < maxSecLen
                currentDistLongSide += spacing
                currentDistShortSide = wallOffset
            Loop While currentDistLongSide < Len

            Return vl
        End Function
        ''' <summary>
        ''' Linear interpolation: X = 6 between 4 and 10 with values 0.02 and 0 gives about 0.0133.
        ''' Equal positions return the average instead of dividing by zero.
        ''' </summary>
        Private Function interpolateValue(ByVal X As Double, ByVal d1 As Double, ByVal d2 As Double, ByVal v1 As Double, ByVal v2 As Double) As Double
            Dim dx As Double = d2 - d1
            Dim dvDiff As Double = v2 - v1
            Dim dxDist As Double = X - d1
            If (dx = 0) Then
                Return (v2 + v1) / 2.0
            End If
            Return v1 + (dxDist / dx) * dvDiff
        End Function
        ''' <summary>
        ''' Ramps from 0 to 1 over the first TrimDistanceFactorStart times the profile reach and
        ''' back to 0 over the last stretch, so its lengths scale with the profile and not the
        ''' segment.
        ''' </summary>
        Private Function getTrimFactor(ByVal L As Double) As Double
            Dim segLen As Double = getWallLength()
            Dim maxX As Double = Me.getMaxX()
            Dim len0 As Double = maxX * Me.TrimDistanceFactorStart
            Dim len1 As Double = maxX * Me.TrimDistanceFactorEnd
            If ((L < 0) Or (L > segLen)) Then
                Return 0.0
            End If
            ' Profile reach 12 gives a start ramp of 3.96; at L = 1.98 the factor is 0.5.
            If (L < len0) Then
                Return Me.interpolateValue(L, 0, len0, 0.0, 1.0)
            End If
            If (L > (segLen - len1)) Then
                Return Me.interpolateValue(L, (segLen - len1), segLen, 1.0, 0.0)
            End If
            Return 1.0

        End Function
        ''' <summary>
        ''' Same ramp shape as the trim factor, but over fractions of the segment length: on a
        ''' 20-long segment the first 3 fade in, so L = 1.5 gives 0.5.
        ''' </summary>
        Private Function getEdgeDistanceFactor(ByVal L As Double) As Double
            Dim segLen As Double = getWallLength()
            Dim len0 As Double = segLen * Me.EdgeDistanceFactorStart
            Dim len1 As Double = segLen * Me.EdgeDistanceFactorEnd
            If ((L < 0) Or (L > segLen)) Then
                Return 0.0
            End If
            If (L < len0) Then
                Return Me.interpolateValue(L, 0, len0, 0.0, 1.0)
            End If
            If (L > (segLen - len1)) Then
                Return Me.interpolateValue(L, (segLen - len1), segLen, 1.0, 0.0)
            End If
            Return 1.0

        End Function
        ''' <summary>
        ''' Recomputed on every call from the current nodes, so node changes are always seen here.
        ''' </summary>
        Private Function getWallLength() As Double
            cacheWallLength = Math.Sqrt(Math.Pow((Node1.X - Node2.X), 2) + Math.Pow((Node1.Y - Node2.Y), 2))
            Return cacheWallLength
        End Function
        ''' <summary>
        ''' Largest profile X, at least 0, cached on the first call; -1 when there is no profile. A
        ''' profile replaced later keeps the old cached value until resetCache.
        ''' </summary>
        Public Function getMaxX() As Double
            If (SettlXEL Is Nothing) Then
                Return (-1)
            End If
            If (cacheMaxX < 0) Then
                Dim max As Double = 0
                For Each p In SettlXEL
                    max = Math.Max(max, p.X)
                Next
                cacheMaxX = max
            End If
            Return cacheMaxX
        End Function
        ''' <summary>
        ''' Cached plan copy of Node1; a moved node is not seen until resetCache.
        ''' </summary>
        Private Function getN1vertex() As CalnotoCad.sVertexType
            If (cacheNode1 Is Nothing) Then
                cacheNode1 = New CalnotoCad.sVertexType(Node1.X, Node1.Y, 0)
            End If
            Return cacheNode1
        End Function
        Private Function getN2vertex() As CalnotoCad.sVertexType
            If (cacheNode2 Is Nothing) Then
                cacheNode2 = New CalnotoCad.sVertexType(Node2.X, Node2.Y, 0)
            End If
            Return cacheNode2
        End Function
        ''' <summary>
        ''' Cached wall line from Node1 to Node2, shared by the local-coordinate, envelope, angle
        ''' and grid routines.
        ''' </summary>
        Public Function getWallLine() As CalnotoCad.slineType
            If (cacheWallLine Is Nothing) Then
                cacheWallLine = New CalnotoCad.slineType(Node1.X, Node1.Y, Node2.X, Node2.Y, "0", "ByLayer")
            End If
            Return cacheWallLine
        End Function
        ''' <summary>
        ''' Index of the profile interval that holds X: with X [0, 4, 10], 6 gives 1 and 2 gives 0.
        ''' A negative X, or one at or past the last X, gives -1.
        ''' </summary>
        Private Function getInterpolationIndex(ByVal X As Double)
            If (X < 0) Then
                Return -1
            End If
            For i As Integer = 0 To SettlXEL.Length - 1
                If (X < SettlXEL(i).X) Then
                    If (i > 0) Then
                        Return i - 1
                    End If
                    Return 0
                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Result of one segment at one point. It carries the value and the factors that shaped it,
        ''' plus the segment index and angle that ReturnSettlementValuesAtSurfacePoint fills in.
        ''' </summary>
        Public Structure SettlementFactors
            Public settlement As Double
            Public distFromLine As Double
            Public distAlongLine As Double
            Public trimFactor As Double
            Public fadeFactor As Double
            Public isAffected As Boolean
            Public affectedFromIndex As Integer
            Public angleToWall As Double
            Public WallPerimeterIndex As Integer
            Public WallSegmentIndex As Integer
        End Structure
    End Class


End Module
