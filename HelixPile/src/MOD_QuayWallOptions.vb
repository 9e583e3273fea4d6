' Models the infill cells of a quay wall as plan-view polygons with vertical fill limits, and
' computes each cell's self-weight and centroid. SetNumberOfBoxes splits an outer rectangle into a
' grid of cells, each built through SetRect and AddArrayToPTS. The weight methods take the polygon
' area from AreaAndLocalCentroid and combine it with the fill elevations from
' ReturnFillTopElevation and ReturnFillBotomElevation. Zone lists are saved and restored as XML
' through WriteXMLlist and ReadXMLlist, which hand each zone to WriteToXML or ReadXML, and
' ModifyUnits rescales every length field and point.
Option Explicit On

Module MOD_QuayWallOptions


    Public Class InfillZone
        Public pts As New List(Of MODgraphs.Dpoint)
        Public MATindex As Integer = 1
        ''' <summary>
        ''' Height above the base elevation where the fill starts; ReturnFillBotomElevation adds it
        ''' to BOT_EL.
        ''' </summary>
        Public StartFromBottom As Double = 5.0
        ''' <summary>
        ''' Distance below the top elevation where a FULL fill ends, and where the concrete column
        ''' ends in ConcreteWeightAndCentroid.
        ''' </summary>
        Public EndToFromTop As Double

        Public Const FillType_FULL As Integer = 0
        Public Const FillType_USER As Integer = 1
        Public Const FillType_ELEV As Integer = 2

        Public FillType As Integer = FillType_FULL
        ''' <summary>
        ''' Meaning depends on FillType: for USER it is a depth measured up from the fill bottom,
        ''' for ELEV an absolute top elevation, and for FULL it is not read.
        ''' </summary>
        Public FillDepthUser As Double

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The point list is rebuilt as a new list, so adding or removing points on the clone
        ''' leaves this zone's list untouched.
        ''' </summary>
        Public Function Clone() As InfillZone
            Dim RET As New InfillZone
            For Each P As MODgraphs.Dpoint In pts
                RET.pts.Add(P)
            Next
            RET.MATindex = MATindex
            RET.StartFromBottom = StartFromBottom
            RET.EndToFromTop = EndToFromTop
            RET.FillType = FillType
            RET.FillDepthUser = FillDepthUser
            Return RET
        End Function


        ''' <summary>
        ''' Corners run up, across, then down from the origin; for example xo=0, yo=0, bx=2, by=3
        ''' gives (0,0), (0,3), (2,3), (2,0).
        ''' </summary>
        Public Sub SetRect(ByRef xo As Double, ByRef yo As Double, ByRef bx As Double, ByRef by As Double)

            Dim x(3), y(3) As Double
            x(0) = xo
            y(0) = yo
            x(1) = xo
            y(1) = yo + by
            x(2) = x(1) + bx
            y(2) = y(1)
            x(3) = x(2)
            y(3) = y(0)
            Me.AddArrayToPTS(x, y)

        End Sub

        ''' <summary>
        ''' Xo is the left edge and Yo the vertical centre of the outer rectangle. Cells are added
        ''' column by column, so the cell in column i and row j sits at index i*ny+j. Returns
        ''' Nothing when the exterior walls use up the whole width or height.
        ''' </summary>
        Public Shared Function SetNumberOfBoxes(ByRef nx As Integer, ByRef ny As Integer, ByRef WallTexternal As Double, ByRef WallTinternal As Double, ByRef Xo As Double, ByRef Yo As Double, ByRef DX As Double, ByRef DY As Double, ByRef TCEILING As Double, ByRef TFLOOR As Double) As List(Of InfillZone)


            Dim dx2 As Double = DX - 2 * WallTexternal
            Dim dy2 As Double = DY - 2 * WallTexternal

            If dx2 <= 0.0 Or dy2 <= 0.0 Then Return Nothing

            Dim xc As Double = Xo + WallTexternal
            Dim yc As Double = Yo - DY / 2 + WallTexternal

            Dim ret As New List(Of InfillZone)
            ' Cell size is the clear span less the internal walls, shared equally. For example
            ' DX=10, WallTexternal=0.5, WallTinternal=0.3, nx=3 gives bx=(10-1-0.6)/3=2.8, so the
            ' cells start at offsets 0, 3.1 and 6.2, and the last one ends 0.5 short of the outer
            ' edge.
            Dim bx As Double = (DX - 2 * WallTexternal - WallTinternal * (nx - 1)) / nx
            Dim by As Double = (DY - 2 * WallTexternal - WallTinternal * (ny - 1)) / ny
            Dim X, Y As Double
            For i As Integer = 0 To nx - 1
                ' Only the offset is rounded to three decimals; the cell size bx stays unrounded.
                X = xc + Math.Round(i * (bx + WallTinternal), 3)
                For j As Integer = 0 To ny - 1
                    Y = yc + Math.Round(j * (by + WallTinternal), 3)

                    Dim tt As New InfillZone
                    tt.EndToFromTop = TCEILING
                    tt.StartFromBottom = TFLOOR
                    tt.SetRect(X, Y, bx, by)
                    ret.Add(tt)

                Next
            Next

            Return ret

        End Function

        ''' <summary>
        ''' Replaces the current points; y needs at least as many entries as x.
        ''' </summary>
        Public Sub AddArrayToPTS(ByRef x() As Double, ByRef y() As Double)

            Me.pts.Clear()
            For i As Integer = 0 To x.GetUpperBound(0)
                Me.pts.Add(New MODgraphs.Dpoint With {.X = x(i), .Y = y(i)})
            Next

        End Sub

        Public Sub SetPointArrayFromPTS(ByRef x() As Double, ByRef y() As Double)
            Dim N As Integer = Me.pts.Count - 1
            ' An empty point list gives N=-1, so both arrays come back with zero length.
            ReDim x(N), y(N)
            For i As Integer = 0 To N
                x(i) = Me.pts(i).X
                y(i) = Me.pts(i).Y
            Next
        End Sub

        ''' <summary>
        ''' The centroid is in the polygon's own coordinates; WeightAndCentroidEL shifts its X by
        ''' xRef.
        ''' </summary>
        Public Function AreaAndLocalCentroid(ByRef xc As Double, ByRef yc As Double) As Double

            Dim X(), Y() As Double
            Call Me.SetPointArrayFromPTS(X, Y)
            Dim A As Double = Mod_Math.Region_Area(X, Y, True)
            Call Mod_Math.Region_Area_Centroid(X, Y, A, xc, yc)

            Return A

        End Function

        ''' <summary>
        ''' The fill column is split into three layers: WET below the water line (gTOT), DRY above
        ''' it (gBULK), and free water above the fill top (GAMMA_W). The result is the total weight,
        ''' and CENTROID_EL is the weight-averaged height of the layers.
        ''' </summary>
        Public Function WeightAndCentroidEL(ByRef TOP_EL As Double, ByRef BOT_EL As Double, ByRef gBULK As Double, ByRef gTOT As Double, ByRef WATER_EL As Double, ByRef CENTROID_EL As Double, ByRef CENTROID_X As Double, ByRef xRef As Double, ByRef GAMMA_W As Double) As Double
            Dim xc_L, yc_L As Double
            Dim AREA As Double = Me.AreaAndLocalCentroid(xc_L, yc_L)
            CENTROID_X = xRef + xc_L

            Dim El_top As Double = Me.ReturnFillTopElevation(TOP_EL, BOT_EL)
            Dim El_bot As Double = Me.ReturnFillBotomElevation(BOT_EL)

            Dim dEL_TOT As Double = Math.Max(El_top - El_bot, 0.0)

            Dim WET As Double = Math.Min(WATER_EL, El_top) - El_bot
            WET = Math.Max(WET, 0.0)

            Dim DRY As Double
            ' When the water is below El_bot, Max picks El_bot, so the whole column counts as dry.
            If WATER_EL <= El_top Then
                DRY = Math.Max(El_top - Math.Max(WATER_EL, El_bot), 0.0)
            End If

            Dim BELOWWATER As Double
            If WATER_EL > El_top Then
                BELOWWATER = WATER_EL - El_top
            End If

            Dim W As Double = AREA * (WET * gTOT + DRY * gBULK + BELOWWATER * GAMMA_W)
            ' Each layer's weight is multiplied by the height of its middle above El_bot. For
            ' example El_bot=0, El_top=10, WATER_EL=4, gTOT=20, gBULK=18, AREA=1 gives WET=4,
            ' DRY=6, W=188 and moment 160+756=916, so Yw1 is about 4.87.
            Dim Yw1 As Double = (WET * WET * gTOT / 2.0 + (WET + DRY / 2.0) * DRY * gBULK + (WET + BELOWWATER / 2.0) * BELOWWATER * GAMMA_W) * AREA / W

            CENTROID_EL = El_bot + Yw1


            Return W

        End Function

        ''' <summary>
        ''' Any FillType other than the three constants falls out of the Select and returns 0.0, the
        ''' default value of Double.
        ''' </summary>
        Public Function ReturnFillTopElevation(ByRef TOP_EL As Double, ByRef BOT_EL As Double) As Double
            Select Case Me.FillType
                Case FillType_FULL
                    Return TOP_EL - Me.EndToFromTop
                Case FillType_USER
                    Return ReturnFillBotomElevation(BOT_EL) + Me.FillDepthUser
                Case FillType_ELEV
                    Return Me.FillDepthUser
            End Select
        End Function

        Public Function ReturnFillBotomElevation(ByRef BOT_EL As Double) As Double
            Return BOT_EL + Me.StartFromBottom
        End Function

        ''' <summary>
        ''' FillType is ignored here; the concrete always runs from the fill bottom to
        ''' TOP_EL-EndToFromTop, with its centroid at mid-height.
        ''' </summary>
        Public Function ConcreteWeightAndCentroid(ByRef TOP_EL As Double, ByRef BOT_EL As Double, ByRef gCONC As Double, ByRef EL_CENTR As Double) As Double
            Dim xc_L, yc_L As Double
            Dim AREA As Double = Me.AreaAndLocalCentroid(xc_L, yc_L)

            Dim H As Double = TOP_EL - Me.EndToFromTop - (BOT_EL + StartFromBottom)
            EL_CENTR = BOT_EL + StartFromBottom + H / 2

            Return gCONC * H * AREA

        End Function

        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of InfillZone), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            ' i is converted to a String for the ID parameter, so every zone is written with the
            ' ID attribute "-1".
            Dim i As Integer = -1
            For Each t As InfillZone In L
                t.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Child nodes with any other name are skipped, and the list is emptied first, so it holds
        ''' only the zones that were read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNode, ByRef L As List(Of InfillZone))
            L.Clear()
            For Each w As Xml.XmlNode In wn.ChildNodes
                Select Case w.LocalName
                    Case "InfillZone"
                        Dim t As New InfillZone
                        t.ReadXML(w.ChildNodes)
                        L.Add(t)
                End Select
            Next
        End Sub

        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("InfillZone")
            w.WriteAttributeString("ID", ID)
            ' CStr formats with the current culture, which matches the CInt and CDbl parsing in
            ' ReadXML.
            w.WriteElementString("MatIndex", CStr(Me.MATindex))
            w.WriteElementString("EndToFromTop", CStr(Me.EndToFromTop))
            w.WriteElementString("FillDepthUser", CStr(Me.FillDepthUser))
            w.WriteElementString("FillType", CStr(Me.FillType))
            w.WriteElementString("StartFromBottom", CStr(Me.StartFromBottom))

            Call MOD_XML.WriteDpointListToXML(w, Me.pts, "PTS", "ALL")

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Elements that are missing leave the field at its current value, which on a new zone is
        ''' the constructor default (MATindex 1, StartFromBottom 5.0, FillType FULL).
        ''' </summary>
        Public Sub ReadXML(ByRef w As Xml.XmlNodeList)
            For Each n As Xml.XmlNode In w
                Select Case n.LocalName
                    Case "MatIndex"
                        Me.MATindex = CInt(n.InnerText)
                    Case "EndToFromTop"
                        Me.EndToFromTop = CDbl(n.InnerText)
                    Case "FillDepthUser"
                        Me.FillDepthUser = CDbl(n.InnerText)
                    Case "FillType"
                        Me.FillType = CInt(n.InnerText)
                    Case "StartFromBottom"
                        Me.StartFromBottom = CDbl(n.InnerText)
                    Case "PTS"
                        Call MOD_XML.ReadDpointListFromXML(n, Me.pts)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Only length quantities are scaled; MATindex and FillType are left as they are. When
        ''' DoRound is set, values are rounded to U.rL decimals after scaling.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)

            Me.StartFromBottom *= U.L
            Me.EndToFromTop *= U.L
            Me.FillDepthUser *= U.L

            For Each t As MODgraphs.Dpoint In Me.pts
                t.X *= U.L
                t.Y *= U.L
            Next

            If DoRound Then
                Me.StartFromBottom = Math.Round(Me.StartFromBottom, U.rL)
                Me.EndToFromTop = Math.Round(Me.EndToFromTop, U.rL)
                Me.FillDepthUser = Math.Round(Me.FillDepthUser, U.rL)
                For Each t As MODgraphs.Dpoint In Me.pts
                    t.X = Math.Round(t.X, U.rL)
                    t.Y = Math.Round(t.Y, U.rL)
                Next
            End If

        End Sub

    End Class

End Module
