' Builds and manages the 2D regions of a tunnel model. Each region is an outer perimeter, an
' optional centre line, and inner cut perimeters, together with the stage numbers in which the
' region is active. The geometry builders fill PerimeterLine point lists. Draw maps those points
' to screen coordinates through GraphSetting, fills the outer shape minus its cuts when the region
' is active, and keeps the resulting GDI+ Region in DP. The stage helpers edit ListOfActiveStages,
' which IsActive reads. WriteToXML and ReadFromXML round-trip the fields by element name.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports HelixPile.ModMain
Imports HelixPile.MODgraphs
Imports System.Windows.Forms

Partial Module MOD_Tunnels
    Partial Public Class TunnelInstanceStageProperties



        'make a deep copy
        Public Overloads Function Clone() As TunnelInstanceStageProperties
            ' Only the fields assigned below reach the copy. Any field added to the class must be
            ' added here too, or clones will carry its default value.
            Dim TP As New TunnelInstanceStageProperties

            TP.MyN = MyN

            TP.IsActive = IsActive
            TP.ModelArea = ModelArea

            TP.hasPartialDeactivation = hasPartialDeactivation
            TP.hasActivateContraction = hasActivateContraction

            TP.InternalPressure = InternalPressure
            TP.SoilLossPercent = SoilLossPercent
            TP.PercentDeactivation = PercentDeactivation

            TP.HasUserSpecifiedPermeability = HasUserSpecifiedPermeability
            TP.Permeability = Permeability

            TP.HasUserDefinedConsolidationTime = HasUserDefinedConsolidationTime
            TP.ConsolidationTime = ConsolidationTime

            TP.TreatAsPermeable = TreatAsPermeable

            TP.DrawDownPercent = DrawDownPercent
            TP.StiffnessAdjustmentMode = StiffnessAdjustmentMode

            TP.Njoints = Njoints
            TP.StiffnessJointsPercent = StiffnessJointsPercent

            TP.UserStiffnessAdjust = UserStiffnessAdjust

            Return TP
        End Function

        ''' <summary>
        ''' Returns Nothing for a Nothing list; otherwise returns a new list holding a Clone of each
        ''' element in the same order. The caller's list variable is never reassigned despite ByRef.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of TunnelInstanceStageProperties)) As List(Of TunnelInstanceStageProperties)
            If L Is Nothing Then Return Nothing
            Dim M As New List(Of TunnelInstanceStageProperties)
            For Each p In L
                M.Add(p.Clone)
            Next
            Return M
        End Function


    End Class

    ''' <summary>
    ''' The modelled area is the inside of outer minus the inside of each cut. Type holds one of the
    ''' TYPE_ constants and DescriptionType one of the DescriptionType_ constants.
    ''' </summary>
    Public Class TunnelModelRegion
        'this class specifies the model region for an object

        Public Description As String
        ''' <summary>
        ''' outer is created with the instance, so most methods use it without a Nothing check.
        ''' CenterLine stays Nothing unless SetPipe or ReadFromXML sets it, and every use here
        ''' checks it first.
        ''' </summary>
        Public outer As New PerimeterLine
        Public CenterLine As PerimeterLine
        Public Cuts As New List(Of PerimeterLine)  'additional closed perimeters defining the holes/fillings
        Public Type As Integer

        Public MatIndex As Integer

        ''' <summary>
        ''' Stage numbers in insertion order, not sorted; IsActive does a membership test on them.
        ''' </summary>
        Public ListOfActiveStages As New List(Of Integer)

        Public LiningSectionIndex As Integer = -1

        Public Const TYPE_CONC As Integer = 0
        Public Const TYPE_STEEL As Integer = 1
        Public Const TYPE_SOIL As Integer = 2
        Public Const TYPE_EMPTY As Integer = 3
        Public Const TYPE_FILL As Integer = 4


        Public DescriptionType As Integer
        Public Const DescriptionType_InitialLining As Integer = 0
        Public Const DescriptionType_FinalLining As Integer = 1
        Public Const DescriptionType_Hole As Integer = 2
        Public Const DescriptionType_fill As Integer = 3


        ''' <summary>
        ''' Holds the Region built by the last Draw call; Draw disposes the previous Region before
        ''' storing the new one.
        ''' </summary>
        Public DP As New DetectionPath


        ''' <summary>
        ''' Scales every point of outer, the cuts and the centre line through
        ''' PerimeterLine.ModifyUnits, so all perimeters stay in the same units.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            outer.ModifyUnits(U, DoRound)
            For Each p In Cuts
                p.ModifyUnits(U, DoRound)
            Next
            If Not CenterLine Is Nothing Then CenterLine.ModifyUnits(U, DoRound)
        End Sub

        ''' <summary>
        ''' Geometry is copied with PerimeterLine.Clone, and the stage numbers go into the copy's
        ''' own list, so stage edits on the clone leave the original alone. DP is not copied, so a
        ''' clone has no stored Region until it is drawn.
        ''' </summary>
        Public Overloads Function Clone() As TunnelModelRegion
            Dim T As New TunnelModelRegion

            T.outer = outer.Clone

            For Each p In Cuts
                T.Cuts.Add(p.Clone)
            Next

            T.Type = Type
            T.MatIndex = MatIndex

            T.Description = Description

            T.MatIndex = MatIndex

            T.LiningSectionIndex = LiningSectionIndex
            T.DescriptionType = DescriptionType

            T.ListOfActiveStages.AddRange(ListOfActiveStages)

            If Not CenterLine Is Nothing Then
                T.CenterLine = CenterLine.Clone
            End If

            Return T
        End Function


        ''' <summary>
        ''' Integer fields are written as element text through implicit conversion (Option Strict
        ''' Off). Cuts are passed IDs 0, 1, 2… because the counter starts at -1 and is incremented
        ''' before each write.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("TunnelModelRegion")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Type", Type)
            w.WriteElementString("MatIndex", MatIndex)

            w.WriteElementString("Description", Description)

            w.WriteElementString("DescriptionType", DescriptionType)

            w.WriteElementString("LiningSectionIndex", LiningSectionIndex)

            outer.WriteToXML(w, "Outer", "Outer")

            If Not CenterLine Is Nothing Then CenterLine.WriteToXML(w, "CenterLine", "CenterLine")

            Dim i As Integer = -1
            For Each p In Cuts
                i = i + 1
                p.WriteToXML(w, i, "Cut")
            Next

            WriteIntegerListToXML(w, "ListOfActiveStages", ListOfActiveStages, "ALL")

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of a TunnelModelRegion element. Cuts and stages are cleared
        ''' first so a reload does not append to old data. CenterLine is replaced only when a
        ''' CenterLine element is present, otherwise the current one is kept. Unknown element names
        ''' are ignored, and non-numeric text in an integer element throws on conversion.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wl As System.Xml.XmlNodeList)

            Cuts.Clear()
            ListOfActiveStages.Clear()

            For Each w As XmlNode In wl
                Select Case w.LocalName

                    Case "Type"
                        Type = w.InnerText
                    Case "Description"
                        Description = w.InnerText
                    Case "DescriptionType"
                        DescriptionType = w.InnerText

                    Case "MatIndex"
                        MatIndex = w.InnerText

                    Case "LiningSectionIndex"
                        LiningSectionIndex = w.InnerText
                    Case "Outer"
                        outer.ReadFromXML(w)
                    Case "Cut"
                        Dim p As New PerimeterLine
                        p.ReadFromXML(w)
                        Cuts.Add(p)
                    Case "ListOfActiveStages"
                        ReadIntegerListFromXML(w, ListOfActiveStages)
                    Case "CenterLine"
                        CenterLine = New PerimeterLine
                        CenterLine.ReadFromXML(w)

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Sets only the outer circle; cuts and the centre line are left as they are.
        ''' </summary>
        Public Sub SetCircular(ByRef r As Double, ByRef xo As Double, ByRef yo As Double, Optional ByVal nP As Integer = 60)

            outer.SetCircular(r, xo, yo, nP)

        End Sub


        ''' <summary>
        ''' Outlines the part of the circle cut off by the horizontal line y = yc. Points a and d
        ''' are where that line meets the circle, and |yc - yo| must not exceed r or Sqrt returns
        ''' NaN. Example r=1, centre (0,0), yc=-0.5: a=-0.866 at 210°, d=0.866 at 330°; the arc runs
        ''' from 330° back to 210° through 270°, giving the cap below the line. Any theta other than
        ''' 0 leaves outer with no points.
        ''' </summary>
        Public Sub SetCircFill(ByRef r As Double, ByRef xo As Double, ByRef yo As Double, ByRef yc As Double, ByRef theta As Double)

            Dim np As Integer = 30

            outer.pt.Clear()

            If theta = 0 Then
                Dim a As Double = xo - Math.Sqrt(r ^ 2 - (yc - yo) ^ 2)
                Dim b As Double = yc
                Dim d As Double = xo + Math.Sqrt(r ^ 2 - (yc - yo) ^ 2)
                Dim e As Double = yc

                outer.pt.Add(New Dpoint With {.X = a, .Y = b})
                outer.pt.Add(New Dpoint With {.X = d, .Y = e})

                Dim Angle1 As Double = Math.Atan2(b - yo, a - xo)
                If Angle1 < 0 Then Angle1 += 2 * Math.PI
                Dim Angle2 As Double = Math.Atan2(e - yo, d - xo)
                If Angle2 < 0 Then Angle2 += 2 * Math.PI

                ' j runs from 1 to np-1 because the chord ends a and d are already added. The arc
                ' starts beside d and ends beside a, so the polygon closes back to a.
                For j As Integer = 1 To np - 1
                    Dim anglej As Double = Angle2 + (Angle1 - Angle2) * j / np
                    outer.pt.Add(New Dpoint With {.X = xo + r * Math.Cos(anglej), .Y = yo + r * Math.Sin(anglej)})
                Next
            End If

        End Sub

        ''' <summary>
        ''' Outlines the band of the circle between horizontal lines yc1 and yc2: a left arc from
        ''' the yc1 point to the yc2 point, then a right arc from yc2 back to yc1. Each arc has np
        ''' points including both ends, because j/(np-1) reaches 0 and 1.
        ''' </summary>
        Public Sub SetCircFill_D(ByRef r As Double, ByRef xo As Double, ByRef yo As Double, ByRef yc1 As Double, ByRef yc2 As Double, ByRef theta As Double)

            Dim np As Integer = 10

            outer.pt.Clear()

            If theta = 0 Then
                Dim a As Double = xo - Math.Sqrt(r ^ 2 - (yc1 - yo) ^ 2)
                Dim b As Double = yc1
                Dim d As Double = xo + Math.Sqrt(r ^ 2 - (yc1 - yo) ^ 2)
                Dim t As Double = yc1
                Dim Angle_l As Double = Math.Atan2(b - yo, a - xo)
                If Angle_l < 0 Then Angle_l += 2 * Math.PI
                Dim Angle_r As Double = Math.Atan2(t - yo, d - xo)
                If Angle_r < 0 Then Angle_r += 2 * Math.PI

                Dim a2 As Double = xo - Math.Sqrt(r ^ 2 - (yc2 - yo) ^ 2)
                Dim b2 As Double = yc2
                Dim d2 As Double = xo + Math.Sqrt(r ^ 2 - (yc2 - yo) ^ 2)
                Dim t2 As Double = yc2
                Dim Angle_l2 As Double = Math.Atan2(b2 - yo, a2 - xo)
                If Angle_l2 < 0 Then Angle_l2 += 2 * Math.PI
                Dim Angle_r2 As Double = Math.Atan2(t2 - yo, d2 - xo)
                If Angle_r2 < 0 Then Angle_r2 += 2 * Math.PI
                ' Right-side angles straddle the 0/2π seam. Example r=1, yc1=-0.5, yc2=0.5:
                ' Angle_r=330° and Angle_r2=30°, a difference over 180°, so Angle_r becomes -30°
                ' and the right arc runs 30°→-30° through 0° instead of through the left side.
                If Angle_r - Angle_r2 > Math.PI Then Angle_r -= 2 * Math.PI

                For j As Integer = 0 To np - 1
                    Dim anglej As Double = Angle_l + (Angle_l2 - Angle_l) * j / (np - 1)
                    outer.pt.Add(New Dpoint With {.X = xo + r * Math.Cos(anglej), .Y = yo + r * Math.Sin(anglej)})
                Next

                For j As Integer = 0 To np - 1
                    Dim anglej As Double = Angle_r2 + (Angle_r - Angle_r2) * j / (np - 1)
                    outer.pt.Add(New Dpoint With {.X = xo + r * Math.Cos(anglej), .Y = yo + r * Math.Sin(anglej)})
                Next
            End If

        End Sub


        ''' <summary>
        ''' Builds a ring: outer circle rOut and one cut circle rOut - t, both with nP points at the
        ''' same angles. Example rOut=3, t=0.3: the cut radius is 2.7 and the centre line radius is
        ''' 2.85. Without SetCenterLine, any earlier centre line is dropped.
        ''' </summary>
        Public Sub SetPipe(ByRef rOut As Double, ByRef t As Double, ByRef xo As Double, ByRef yo As Double, Optional ByVal nP As Integer = 60, Optional ByVal SetCenterLine As Boolean = False)

            outer.SetCircular(rOut, xo, yo, nP)
            Cuts.Clear()
            Dim p As New PerimeterLine
            p.SetCircular(rOut - t, xo, yo, nP)

            Cuts.Add(p)

            CenterLine = Nothing
            If SetCenterLine Then
                CenterLine = New PerimeterLine
                CenterLine.SetCircular(rOut - t / 2, xo, yo, nP)
            End If
        End Sub

        ''' <summary>
        ''' x and y are paired by index, so y needs at least as many entries as x. All cuts are
        ''' removed; the centre line is kept.
        ''' </summary>
        Public Sub setPolygon(ByRef x As List(Of Double), ByRef y As List(Of Double))

            outer.SetPolygon(x, y)
            Cuts.Clear()

        End Sub

        ''' <summary>
        ''' Makes a solid box with one rectangular hole inset by the lining heq values: the wall
        ''' lining on both sides, the base lining at the bottom and the roof lining at the top.
        ''' Example box (0,0)-(10,6) with wall 0.5, base 0.6, roof 0.4 gives the hole
        ''' (0.5,0.6)-(9.5,5.6).
        ''' </summary>
        Public Sub SetRectangularOuterBox(ByRef xL As Double, ByRef yBot As Double, ByRef xR As Double, ByRef yTop As Double, ByRef S As TunnelSection, ByRef Linings As List(Of LiningSection))
            outer.SetRectangular(xL, yBot, xR, yTop)
            Cuts.Clear()
            Dim p As New PerimeterLine
            p.SetRectangular(xL + Linings(S.LiningId_wall).heq, yBot + Linings(S.LiningId_base).heq, xR - Linings(S.LiningId_wall).heq, yTop - Linings(S.LiningId_roof).heq)

            Cuts.Add(p)
        End Sub


        ''' <summary>
        ''' Outer becomes a horseshoe with wall height S.H and roof rise S.r, and cuts are cleared,
        ''' so the shape has no hole.
        ''' </summary>
        Public Sub SetHorseShoeBox(ByRef xL As Double, ByRef yBot As Double, ByRef xR As Double, ByRef yTop As Double, ByRef S As TunnelSection, Optional ByVal SetCenterLine As Boolean = False)
            outer.SetHorseShoe(xL, yBot, xR, S.H, S.r)
            Cuts.Clear()
        End Sub


        Public Function IsActive(ByVal MyN As Integer) As Boolean

            'a region is active only in the stages listed in ListOfActiveStages

            If ListOfActiveStages.Contains(MyN) Then
                Return True
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Skips stages already listed, so repeated calls add no duplicates.
        ''' </summary>
        Public Sub ActivateForStage(ByRef MyN As Integer)
            If Not ListOfActiveStages.Contains(MyN) Then ListOfActiveStages.Add(MyN)
        End Sub

        Public Sub DeactivateForStage(ByRef MyN As Integer)
            ListOfActiveStages.Remove(MyN)
        End Sub

        ''' <summary>
        ''' Inclusive range; does nothing when MyN1 &gt; MyN2. The DeactivateFromStage range below
        ''' works the same way.
        ''' </summary>
        Public Sub ActivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For j As Integer = MyN1 To (MyN2)
                ActivateForStage(j)
            Next
        End Sub

        Public Sub DeactivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For j As Integer = MyN1 To (MyN2)
                DeactivateForStage(j)
            Next
        End Sub

        ''' <summary>
        ''' A newly added stage nST inherits activity from stage nST-1. Example list {0,1}:
        ''' AddStage(2) gives {0,1,2}; AddStage(5) with 4 absent leaves the list unchanged. Later
        ''' stage numbers are not shifted.
        ''' </summary>
        Public Sub AddStage(ByRef nST As Integer)
            If ListOfActiveStages.Contains(nST - 1) Then ListOfActiveStages.Add(nST)
        End Sub

        ''' <summary>
        ''' Removes only that number; higher stage numbers are not renumbered.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            If ListOfActiveStages.Contains(MyN) Then ListOfActiveStages.Remove(MyN)
        End Sub

        ''' <summary>
        ''' Active regions get a solid black outline and are filled with MyB; inactive ones get a
        ''' dashed dark gray outline and no fill. The filled Region is handed to DP, which owns and
        ''' later disposes it.
        ''' </summary>
        Public Sub Draw(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef xo As Integer, ByRef yo As Integer, ByRef MyB As Brush)

            Dim p As New Pen(Color.Black)
            If Not IsActive(MyN) Then
                p.Dispose()
                p = New Pen(Color.DarkGray)
                p.DashStyle = Drawing2D.DashStyle.Dash
            End If

            Dim gp As New System.Drawing.Drawing2D.GraphicsPath
            Dim gcp As New List(Of System.Drawing.Drawing2D.GraphicsPath)

            gp = outer.GenerateGraphicsPath(MyG, xo, yo)
            Dim gpfull As New System.Drawing.Drawing2D.GraphicsPath
            gpfull.AddPath(gp, True)

            'if region is active fill it!
            Dim myreg As New Region(gp)

            ' Each cut is mapped with the same GraphSetting and offsets as outer and excluded from
            ' the Region so holes stay unfilled. The cut paths are kept in gcp so their outlines
            ' can be drawn afterwards.
            For Each cut In Cuts
                gcp.Add(cut.GenerateGraphicsPath(MyG, xo, yo))
                Dim gpCut As New System.Drawing.Drawing2D.GraphicsPath
                gpCut.AddPath(gcp(gcp.Count - 1), False)
                myreg.Exclude(gpCut)
            Next

            If IsActive(MyN) Then g.FillRegion(MyB, myreg)


            ' Outlines are drawn after the fill so the brush does not cover them.
            g.DrawPath(p, gp)
            For Each pathj As Drawing2D.GraphicsPath In gcp
                g.DrawPath(p, pathj)
            Next
            p.Dispose()
            If Not DP.REG Is Nothing Then DP.REG.Dispose()
            DP.REG = myreg

        End Sub



        ''' <summary>
        ''' Command codes: 1 and 2 toggle the single stage MyN1; 4 and 5 cover MyN1 through MyNmax;
        ''' 6 and 7 cover 0 through MyN1; 8 and 9 cover 0 through MyNmax. Other codes, including 3,
        ''' do nothing, and any exception is caught and ignored.
        ''' </summary>
        Public Sub Handle_ItemOptions(ByRef CommandType As Integer, ByRef MyN1 As Integer, ByRef MyNmax As Integer)
            Try
                Select Case CommandType
                    Case 1
                        ActivateForStage(MyN1)
                    Case 2
                        DeactivateForStage(MyN1)
                    Case 4
                        ActivateFromStage(MyN1, MyNmax)
                    Case 5
                        DeactivateFromStage(MyN1, MyNmax)

                    Case 6
                        ActivateFromStage(0, MyN1)
                    Case 7
                        DeactivateFromStage(0, MyN1)
                    Case 8
                        ActivateFromStage(0, MyNmax)
                    Case 9
                        DeactivateFromStage(0, MyNmax)

                End Select

            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Midpoint of the outer bounding box in y, not the area centroid. Example: minY -3 and
        ''' maxY 5 give 1.
        ''' </summary>
        Public Function getYc() As Double
            Return (outer.GetMaxY + outer.GetMinY) / 2
        End Function

        Public Function GetMinX() As Double
            Return outer.GetMinX
        End Function

        Public Function GetMaxX() As Double
            Return outer.GetMaxX
        End Function

        Public Function GetMinY() As Double
            Return outer.GetMinY
        End Function

        Public Function GetMaxY() As Double
            Return outer.GetMaxY
        End Function

        ''' <summary>
        ''' Shifts every point of outer, the cuts and the centre line by DX in x and DZ in y, so the
        ''' pieces stay aligned.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DZ As Double)
            If Not outer Is Nothing Then outer.Move(DX, DZ)
            For Each p In Cuts
                p.Move(DX, DZ)
            Next
            If Not CenterLine Is Nothing Then CenterLine.Move(DX, DZ)
        End Sub

        ''' <summary>
        ''' Returns nSTMAX+1 entries, where the index equals the stage number.
        ''' </summary>
        Public Function ReturnListOfStageActive(ByRef nSTMAX As Integer) As List(Of Boolean)
            Dim L As New List(Of Boolean)
            For j = 0 To nSTMAX
                L.Add(IsActive(j))
            Next
            Return L
        End Function

    End Class


    Partial Public Class PerimeterLine
        Public pt As New List(Of Dpoint)  'perimeter points
        Public isopen As Boolean = False  'open or closed line

        ''' <summary>
        ''' Adds each element of pt to a new list in order, so adding or removing points on the copy
        ''' leaves the original's list unchanged.
        ''' </summary>
        Public Overloads Function Clone() As PerimeterLine
            Dim p As New PerimeterLine

            For Each D In pt
                p.pt.Add(D)
            Next
            Return p
        End Function

        ''' <summary>
        ''' Point ic sits at angle 2π·ic/nP, starting at (xo+r, yo) and going counter-clockwise with
        ''' y up. The first point is not repeated at the end. Example nP=4: (xo+r,yo), (xo,yo+r),
        ''' (xo-r,yo), (xo,yo-r).
        ''' </summary>
        Public Sub SetCircular(ByRef r As Double, ByRef xo As Double, ByRef yo As Double, Optional ByVal nP As Integer = 60)
            pt.Clear()
            For ic = 0 To nP - 1
                Dim ang As Double = (ic * 2) * (Math.PI) / nP
                pt.Add(New Dpoint With {.X = xo + r * Math.Cos(ang), .Y = yo + r * Math.Sin(ang)})
            Next
        End Sub


        Public Sub SetPolygon(ByRef x As List(Of Double), ByRef y As List(Of Double))
            pt.Clear()
            For ic = 0 To x.Count - 1
                pt.Add(New Dpoint With {.X = x(ic), .Y = y(ic)})
            Next
        End Sub

        ''' <summary>
        ''' Order is bottom-left, top-left, top-right, bottom-right, which is clockwise with y up.
        ''' </summary>
        Public Sub SetRectangular(ByRef xL As Double, ByRef yBot As Double, ByRef xR As Double, ByRef yTop As Double)
            pt.Clear()
            pt.Add(New Dpoint With {.X = xL, .Y = yBot})
            pt.Add(New Dpoint With {.X = xL, .Y = yTop})
            pt.Add(New Dpoint With {.X = xR, .Y = yTop})
            pt.Add(New Dpoint With {.X = xR, .Y = yBot})
        End Sub

        ''' <summary>
        ''' Walls rise Hwall from yBot to Ycenter, and the roof is a circular arc of rise Hroof over
        ''' the span between the wall tops.
        ''' </summary>
        Public Sub SetHorseShoe(ByRef xL As Double, ByRef yBot As Double, ByRef xR As Double, ByRef Hwall As Double, ByRef Hroof As Double)
            Dim Ycenter As Double = yBot + Hwall

            pt.Clear()

            'right wall
            pt.Add(New Dpoint With {.X = xR, .Y = Ycenter})
            pt.Add(New Dpoint With {.X = xR, .Y = yBot})
            'bottom
            pt.Add(New Dpoint With {.X = xL, .Y = yBot})
            'left wall
            pt.Add(New Dpoint With {.X = xL, .Y = Ycenter})


            'roof circular arc
            Dim D As Double = xR - xL
            ' Radius of the circle through a chord of length D with rise Hroof: D²/(8h) + h/2.
            ' Example D=10, h=2: r=7.25, and yc = Ycenter + 2 - 7.25 = Ycenter - 5.25, putting the
            ' crown at Ycenter + 2.
            Dim r As Double = D ^ 2 / (8 * Hroof) + Hroof / 2
            Dim yc As Double = Ycenter + Hroof - r
            Dim xc As Double = (0.5 * (xR + xL))


            Dim np As Integer = 20
            Dim theta As Double = FindAngle_From3Points(xc, yc, xR, Ycenter, xL, Ycenter)


            ' Angles fall from alpha - theta/np to alpha - theta = π/2 - theta/2, symmetric about
            ' the vertical through xc. The arc therefore runs from the left side over the crown to
            ' the right side. Starting j at 1 avoids repeating the starting angle.
            Dim alpha As Double = 0.5 * Math.PI + theta / 2
            For j As Integer = 1 To np
                Dim angj As Double = alpha - theta * j / (np)
                pt.Add(New Dpoint With {.X = xc + r * Math.Cos(angj), .Y = yc + r * Math.Sin(angj)})
            Next

        End Sub

        ''' <summary>
        ''' Maps model points to screen points: x' = xo + (X - Xmin)·ScaleX and y' = yo + (Ymax -
        ''' Y)·ScaleY, flipping y so larger model Y sits higher. Example Xmin=0, ScaleX=20, xo=10,
        ''' X=2 gives x'=50. Returns Nothing when there are no points.
        ''' </summary>
        Public Function GenerateGraphicsPath(ByRef MyG As MODgraphs.GraphSetting, ByRef xo As Integer, ByRef yo As Integer) As System.Drawing.Drawing2D.GraphicsPath
            Dim gp As New System.Drawing.Drawing2D.GraphicsPath

            If pt.Count < 1 Then Return Nothing
            Dim p(pt.Count - 1) As PointF
            For i As Integer = 0 To pt.Count - 1
                p(i).X = xo + (pt(i).X - MyG.Xmin) * MyG.ScaleX
                p(i).Y = yo + (MyG.Ymax - pt(i).Y) * MyG.ScaleY
            Next

            gp.AddPolygon(p)
            gp.CloseFigure()  'here the program places line between 1st and last point ...

            Return gp
        End Function




        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, ByRef GenName As String)
            WriteDpointListToXML(w, pt, GenName, ID)
        End Sub

        Public Sub ReadFromXML(ByRef w As XmlNode)
            ReadDpointListFromXML(w, pt)
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)

            If pt.Count = 0 Then Exit Sub
            For i As Integer = 0 To pt.Count - 1
                ' pt(i) is a list indexer, so VB passes a temporary ByRef and writes it back after
                ' the call. The scaling therefore sticks whether Dpoint is a class or a structure.
                ModifyUnitsDpoint(pt(i), U, DoRound)
            Next
        End Sub

        Public Sub ModifyUnitsDpoint(ByRef p As Dpoint, ByRef U As UnitConversion, ByVal DoRound As Boolean)
            p.X *= U.L
            p.Y *= U.L
            ' Rounds to U.rL decimal places after scaling by U.L.
            If DoRound Then
                p.X = Math.Round(p.X, U.rL)
                p.Y = Math.Round(p.Y, U.rL)
            End If
        End Sub


        ''' <summary>
        ''' Tests the segment (x1,y1)-(x2,y2) against every edge, including the closing edge from
        ''' the last point to the first. It returns the hit nearest (x1,y1) and sets AngInt to that
        ''' edge's FindAnglefromX value. With no hit it returns (x1,y1) and leaves AngInt unchanged.
        ''' pt must hold at least one point, because the closing-edge test indexes pt(0).
        ''' </summary>
        Public Function FindClosestIntersectionWithPath(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef AngInt As Double) As Dpoint

            Dim intp As New List(Of Dpoint)
            Dim ANgles As New List(Of Double)

            For i As Integer = 0 To pt.Count - 2
                Dim xint, yint As Double
                If LineSegmentsIntesect(x1, y1, x2, y2, pt(i).X, pt(i).Y, pt(i + 1).X, pt(i + 1).Y, xint, yint) Then
                    intp.Add(New Dpoint With {.X = xint, .Y = yint})
                    ANgles.Add(FindAnglefromX(pt(i), pt(i + 1)))
                End If
            Next

            'Finally for last points ...
            Dim i1 As Integer = pt.Count - 1
            Dim xint2, yint2 As Double
            If LineSegmentsIntesect(pt(i1).X, pt(i1).Y, pt(0).X, pt(0).Y, x1, y1, x2, y2, xint2, yint2) Then
                intp.Add(New Dpoint With {.X = xint2, .Y = yint2})
                ANgles.Add(FindAnglefromX(pt(i1), pt(0)))
            End If

            '********************************************************



            If intp.Count > 1 Then
                ' Strict < keeps the earlier hit on ties. Example distances 4.0 and 1.5 give
                ' imin=1.
                Dim imin As Integer = 0
                Dim D As Double = Math.Sqrt((intp(0).X - x1) ^ 2 + (intp(0).Y - y1) ^ 2)
                For i As Integer = 1 To intp.Count - 1
                    Dim d1 As Double = Math.Sqrt((intp(i).X - x1) ^ 2 + (intp(i).Y - y1) ^ 2)
                    If d1 < D Then
                        D = d1
                        imin = i
                    End If
                Next

                AngInt = ANgles(imin)

                Return intp(imin)

            Else

                If intp.Count = 1 Then
                    AngInt = ANgles(0)
                    Return intp(0)
                Else
                    Return New Dpoint With {.X = x1, .Y = y1}
                End If

            End If

        End Function


    End Class



End Module
