' Builds the 2D model regions of a tunnel instance from its cross-section shape and lining
' thicknesses: an empty opening, lining rings or walls, and optional fill. It also keeps the
' per-stage data of those regions, trains, internal line loads and fire options in step when
' stages are added, deleted or toggled. GenerateRegions clears and refills Models in a fixed order
' per shape and hands generic sections to addgenericsection. GenerateRegionsWithActive wraps it so
' that stage activity lists survive a rebuild, matched by region position. The shared methods and
' WriteToXML write lists of instances under a TunnelInstances root, and readXMLString rebuilds
' them from that text.
Imports System.Xml
Imports HelixPile.MOD_SegmentalLining
Partial Module MOD_Tunnels


    Partial Public Class TunnelInstance


        ''' <summary>
        ''' Rebuilds Models for section S, looking up lining thicknesses (heq) in Linings by the
        ''' section's lining ids. For every shape the opening region is added first and the lining
        ''' regions after it. Later code that matches regions by index relies on this order.
        ''' </summary>
        Public Sub GenerateRegions(ByRef S As TunnelSection, ByRef MyI As ProjectInformation, ByRef Linings As List(Of LiningSection))
            ' Models is emptied first, so repeated calls replace the regions rather than stacking
            ' them. A SHAPE_TYPE outside 0 to 4 leaves Models empty.
            Me.Models.Clear()
            Select Case S.SHAPE_TYPE
                Case 0 ' circular
                    ' Two-stage circle: the opening, then the initial ring at the outside, then
                    ' the final ring just inside it.
                    If S.HAS_INITIAL_PROP = True Then 'two stage
                        Dim aa As New TunnelModelRegion
                        aa.Description = "tunnel opening"
                        aa.Type = TunnelModelRegion.RegionType.EMPTY
                        aa.DescriptionType = TunnelModelRegion.RegionDescriptionType.UNEXCAVATED
                        ' The opening radius is the section radius less both lining thicknesses.
                        ' With r = 3, initial heq 0.2 and final heq 0.3 the opening radius is 2.5.
                        aa.SetCircular(S.r - (Linings(S.LiningId_Initial).heq + Linings(S.LiningId_final).heq), x, z, 60)
                        Models.Add(aa)

                        Dim Ring1 As New TunnelModelRegion
                        Ring1.Description = "initial lining"
                        Ring1.Type = TunnelModelRegion.RegionType.LINING
                        Ring1.MatIndex = 0
                        Ring1.DescriptionType = TunnelModelRegion.RegionDescriptionType.LINING
                        ' The initial ring is given the full section radius S.r and the initial
                        ' thickness, so it forms the outermost region.
                        Ring1.SetPipe(S.r, Linings(S.LiningId_Initial).heq, x, z, 60, True)
                        Ring1.LiningSectionIndex = S.LiningId_Initial
                        Models.Add(Ring1)


                        Dim Ring2 As New TunnelModelRegion
                        Ring2.Type = TunnelModelRegion.RegionType.LINING
                        Ring2.Description = "final lining"
                        Ring2.MatIndex = 0
                        Ring2.DescriptionType = TunnelModelRegion.RegionDescriptionType.SEALED_RING
                        ' The final ring starts at r minus the initial thickness. In the example
                        ' above it gets 2.8 with thickness 0.3, reaching down to the 2.5 opening
                        ' radius.
                        Ring2.SetPipe(S.r - Linings(S.LiningId_Initial).heq, Linings(S.LiningId_final).heq, x, z, 60, True)
                        Ring2.LiningSectionIndex = S.LiningId_final

                        Models.Add(Ring2)

                    Else ' only one stage

                        Dim aa As New TunnelModelRegion
                        aa.Description = "tunnel opening"
                        aa.Type = TunnelModelRegion.RegionType.EMPTY
                        ' Single stage: only the final lining exists, so the opening radius is r
                        ' minus that one thickness.
                        aa.SetCircular(S.r - Linings(S.LiningId_final).heq, x, z, 60)

                        aa.DescriptionType = TunnelModelRegion.RegionDescriptionType.UNEXCAVATED
                        Models.Add(aa)

                        Dim Ring1 As New TunnelModelRegion
                        Ring1.Type = TunnelModelRegion.RegionType.LINING
                        Ring1.Description = "final lining"
                        Ring1.MatIndex = 0
                        Ring1.SetPipe(S.r, Linings(S.LiningId_final).heq, x, z, 60, True)
                        Ring1.DescriptionType = TunnelModelRegion.RegionDescriptionType.SEALED_RING
                        Ring1.LiningSectionIndex = S.LiningId_final
                        Models.Add(Ring1)

                    End If

                    ' Fill is built on the same inner radius as the opening, so it sits inside the
                    ' innermost lining.
                    If S.HasTunnelFiller = True Then
                        ' Despite its name, fillerRadius holds the total lining thickness; the
                        ' radius passed on is S.r minus this value. Using the earlier numbers,
                        ' that is 3 - 0.3 = 2.7 single stage or 3 - 0.5 = 2.5 two stage.
                        Dim fillerRadius As Double = Linings(S.LiningId_final).heq
                        If S.HAS_INITIAL_PROP = True Then
                            fillerRadius = Linings(S.LiningId_Initial).heq + Linings(S.LiningId_final).heq
                        End If
                        Dim filler1 As New TunnelModelRegion
                        filler1.Type = TunnelModelRegion.RegionType.FILL
                        filler1.Description = "Fill"
                        filler1.MatIndex = 0
                        ' GetZc is given the tunnel z and the inner radius, and its result l is
                        ' passed on to SetCircFill as the fill level.
                        Dim l As Double = S.TunnelFiller.GetZc(z, S.r - fillerRadius)
                        filler1.SetCircFill(S.r - fillerRadius, Me.x, Me.z, l, 0.0)
                        filler1.DescriptionType = TunnelModelRegion.RegionDescriptionType.FILLER
                        Me.Models.Add(filler1)

                        If S.TunnelFiller.IsTwoStage = True Then
                            Dim filler2 As New TunnelModelRegion
                            filler2.Type = TunnelModelRegion.RegionType.FILL
                            filler2.Description = "Fill"
                            filler2.MatIndex = 0
                            Dim l2 As Double = S.TunnelFiller.GetZc2(z, S.r - fillerRadius)
                            ' The second fill receives both the first-stage level l and the new
                            ' level l2.
                            filler2.SetCircFill_D(S.r - fillerRadius, Me.x, Me.z, l, l2, 0.0)
                            filler2.DescriptionType = TunnelModelRegion.RegionDescriptionType.FILLER
                            Me.Models.Add(filler2)

                        End If

                    End If


                ' Horseshoe: centred on x with width b, base at z and top at z + H.
                Case 2 ' horseshoe
                    Dim ExcavatedBox As New TunnelModelRegion
                    ExcavatedBox.Type = TunnelModelRegion.RegionType.LINING
                    ExcavatedBox.MatIndex = 0
                    Dim xleft As Double = Me.x - S.b / 2
                    Dim xright As Double = Me.x + S.b / 2
                    Dim ybot As Double = Me.z
                    Dim ytop As Double = Me.z + S.H

                    Dim Opening As New TunnelModelRegion
                    Opening.Type = TunnelModelRegion.RegionType.EMPTY
                    Opening.Description = "tunnel opening"
                    ' The opening is inset from the box by the wall thickness at each side and the
                    ' base thickness at the bottom. With x = 0, b = 8 and wall heq 0.5, it runs
                    ' from -3.5 to 3.5.
                    Dim Xcentre As Double = xleft + Linings(S.LiningId_wall).heq
                    Dim Xr As Double = xright - Linings(S.LiningId_wall).heq
                    Dim Zb As Double = ybot + Linings(S.LiningId_base).heq
                    Dim Zt As Double = ytop - Linings(S.LiningId_roof).heq
                    ' Zc is a clear height rather than a coordinate: H less the base and roof
                    ' thicknesses. With H = 7, base 0.4 and roof 0.6 it is 6.
                    Dim Zc As Double = S.H - Linings(S.LiningId_base).heq - Linings(S.LiningId_roof).heq
                    ' The arc radius is the section radius reduced by the roof thickness and
                    ' increased by the wall thickness.
                    Dim RC As Double = S.r - Linings(S.LiningId_roof).heq + Linings(S.LiningId_wall).heq

                    Opening.outer.SetHorseShoe(Xcentre, Zb, Xr, Zc, RC)
                    Opening.Type = TunnelModelRegion.RegionType.EMPTY
                    Me.Models.Add(Opening)
                    ' The S and False arguments are passed straight on; the box outline is taken
                    ' from SetHorseShoeBox.
                    ExcavatedBox.SetHorseShoeBox(xleft, ybot, xright, ytop, S, False)
                    ExcavatedBox.DescriptionType = TunnelModelRegion.RegionDescriptionType.SEALED_RING
                    ' The horseshoe walls take the final lining's section index.
                    ExcavatedBox.LiningSectionIndex = S.LiningId_final

                    ' The same formulas are applied again with half thicknesses, placing the
                    ' centre line mid-way through each wall. In the example, x runs from -3.75 to
                    ' 3.75.
                    Xcentre = xleft + Linings(S.LiningId_wall).heq / 2
                    Xr = xright - Linings(S.LiningId_wall).heq / 2
                    Zb = ybot + Linings(S.LiningId_base).heq / 2
                    Zt = ytop - Linings(S.LiningId_roof).heq / 2
                    Zc = S.H - Linings(S.LiningId_base).heq / 2 - Linings(S.LiningId_roof).heq / 2
                    RC = S.r - Linings(S.LiningId_roof).heq + Linings(S.LiningId_wall).heq / 2

                    ExcavatedBox.CenterLine = New PerimeterLine
                    ExcavatedBox.CenterLine.SetHorseShoe(Xcentre, Zb, Xr, Zc, RC)
                    ' The opening outline is registered as a cut of the wall region.
                    ExcavatedBox.Cuts.Add(Opening.outer.Clone)

                    ExcavatedBox.Description = "tunnel walls"
                    Me.Models.Add(ExcavatedBox)

                ' Shape codes 3 and 4 both build the section from the user-defined generic data.
                Case 3 ' generic
                    addgenericsection(S.GenericSection)
                Case 1  ' rectangular
                    Dim ExcavatedBox As New TunnelModelRegion
                    ExcavatedBox.Type = TunnelModelRegion.RegionType.LINING
                    ExcavatedBox.MatIndex = 0
                    ' Rectangular: here x is the right edge and the box extends b to the left,
                    ' unlike the centred horseshoe. With x = 10 and b = 6 the box spans 4 to 10.
                    Dim xleft As Double = Me.x - S.b
                    Dim xright As Double = Me.x
                    Dim ybot As Double = Me.z
                    Dim ytop As Double = Me.z + S.H

                    Dim Opening As New TunnelModelRegion
                    Opening.Type = TunnelModelRegion.RegionType.EMPTY
                    Dim Xl As Double = xleft + Linings(S.LiningId_wall).heq
                    Dim Xr As Double = xright - Linings(S.LiningId_wall).heq
                    Dim Zb As Double = ybot + Linings(S.LiningId_base).heq
                    Dim Zt As Double = ytop - Linings(S.LiningId_roof).heq
                    ' The opening is the box inset by each lining thickness. With wall heq 0.4 it
                    ' spans 4.4 to 9.6.
                    Opening.outer.SetRectangular(Xl, Zb, Xr, Zt)
                    Opening.Description = "tunnel opening"
                    Opening.Type = TunnelModelRegion.RegionType.EMPTY
                    Me.Models.Add(Opening)
                    ExcavatedBox.SetRectangularOuterBox(xleft, ybot, xright, ytop, S, Linings)
                    ExcavatedBox.DescriptionType = TunnelModelRegion.RegionDescriptionType.SEALED_RING
                    ExcavatedBox.CenterLine = New PerimeterLine
                    ' The whole rectangular box takes the wall lining's section index, even when
                    ' roof and base thicknesses differ.
                    ExcavatedBox.LiningSectionIndex = S.LiningId_wall


                    ' The centre line runs at half-thickness from each outer face, for example 4.2
                    ' to 9.8.
                    Xl = xleft + Linings(S.LiningId_wall).heq / 2
                    Xr = xright - Linings(S.LiningId_wall).heq / 2
                    Zb = ybot + Linings(S.LiningId_base).heq / 2
                    Zt = ytop - Linings(S.LiningId_roof).heq / 2

                    ExcavatedBox.CenterLine.SetRectangular(Xl, Zb, Xr, Zt)
                    ExcavatedBox.Description = "tunnel walls"
                    Me.Models.Add(ExcavatedBox)
                Case 4 ' generic
                    addgenericsection(S.GenericSection)
            End Select
        End Sub
        ''' <summary>
        ''' Appends regions to Models for a user-defined section without clearing it first. The
        ''' order is each active area as an empty opening, then each lining of every external
        ''' segment, then each lining of every internal segment.
        ''' </summary>
        Public Sub addgenericsection(ByRef UserTunnel As genericTunnelSection)
            For i As Integer = 0 To UserTunnel.Areas.Count - 1
                If UserTunnel.Areas(i).Active = True Then


                    Dim Model As New TunnelModelRegion
                    ' The area description uses the zero-based index, while the segment
                    ' descriptions below are one-based.
                    Model.Description = "tunnel opening" & i.ToString
                    Model.Type = TunnelModelRegion.RegionType.EMPTY
                    Model.DescriptionType = TunnelModelRegion.RegionDescriptionType.UNEXCAVATED
                    Dim Xaa As New List(Of Double)
                    Dim YY As New List(Of Double)
                    ' getAreaIds fills the two coordinate lists for area i, given the instance
                    ' position x, z.
                    UserTunnel.getAreaIds(i, x, z, Xaa, YY)
                    Model.setPolygon(Xaa, YY)
                    Models.Add(Model)
                End If
            Next
            For i As Integer = 0 To UserTunnel.ControlableSegmentsEx.Count - 1
                For j As Integer = 0 To UserTunnel.ControlableSegmentsEx(i).linings.Count - 1
                    Dim Model As New TunnelModelRegion
                    Model.Description = "segmentex: " & (i + 1).ToString & " lining:" & (j + 1).ToString
                    Model.Type = TunnelModelRegion.RegionType.LINING
                    Model.DescriptionType = TunnelModelRegion.RegionDescriptionType.LINING
                    Dim Xaa As New List(Of Double)
                    Dim YY As New List(Of Double)
                    UserTunnel.getexSegmentIds(i, j, x, z, Xaa, YY)
                    Model.setPolygon(Xaa, YY)
                    Model.CenterLine = New PerimeterLine
                    ' Every lining j of external segment i gets the centre line of segment i, so
                    ' linings of one segment share a centre line.
                    Model.CenterLine = UserTunnel.GetCenterlineExternal(i, x, z)
                    ' Each lining region records the section id of its own lining entry.
                    Model.LiningSectionIndex = UserTunnel.ControlableSegmentsEx(i).linings(j).SectionId
                    Models.Add(Model)
                Next
            Next
            For i As Integer = 0 To UserTunnel.ControlableSegmentsIn.Count - 1
                For j As Integer = 0 To UserTunnel.ControlableSegmentsIn(i).linings.Count - 1
                    Dim Model As New TunnelModelRegion
                    Model.Description = "segmentin: " & (i + 1).ToString & " lining:" & (j + 1).ToString
                    Model.Type = TunnelModelRegion.RegionType.LINING
                    Model.DescriptionType = TunnelModelRegion.RegionDescriptionType.LINING
                    Dim Xaa As New List(Of Double)
                    Dim YY As New List(Of Double)
                    UserTunnel.getinSegmentIds(i, j, x, z, Xaa, YY)
                    Model.setPolygon(Xaa, YY)
                    Model.CenterLine = New PerimeterLine
                    Model.CenterLine = UserTunnel.GetCenterlineInternal(i, x, z)
                    Model.LiningSectionIndex = UserTunnel.ControlableSegmentsIn(i).linings(j).SectionId
                    Models.Add(Model)
                Next
            Next

            ' Any outline or cut that reports clockwise order has its points reversed. Every
            ' region in Models is checked, including ones added before this call.
            For Each c In Models
                If Not c.outer Is Nothing Then
                    If c.outer.IsClockWise = True Then
                        c.outer.pt.Reverse()
                    End If
                End If

                For Each d In c.Cuts
                    If d.IsClockWise = True Then
                        d.pt.Reverse()
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Regenerates the regions from the section named by SectionTag while keeping each region's
        ''' list of active stages.
        ''' </summary>
        Public Sub GenerateRegionsWithActive(ByRef MyI As ProjectInformation, ByRef Linings As List(Of LiningSection), ByRef TunnelSections As List(Of TunnelSection))
            Dim ott As New TunnelInstance
            ' The snapshot is taken before GenerateRegions clears Models, so the old activity
            ' lists stay readable afterwards.
            ott = Clone(True)
            ' S is found from TunnelSections by this instance's SectionTag.
            Dim S As TunnelSection = TunnelSection.ReturnBasedOnTag(SectionTag, TunnelSections)

            GenerateRegions(S, MyI, Linings)
            ' mirror units
            If ott.SectionTag = SectionTag Then
                ' same tunnel
                For i As Integer = 0 To ott.Models.Count - 1
                    ' Activity is copied by position, so old region i hands its stages to new
                    ' region i. If the new Models is shorter, the index error is caught and that
                    ' entry is skipped.
                    Try
                        ' Copying into a temporary list first keeps the values even if both
                        ' regions share one list object, since Clear would otherwise empty the
                        ' source.
                        Dim tmpLst As New List(Of Integer)
                        tmpLst.AddRange(ott.Models(i).ListOfActiveStages)

                        Me.Models(i).ListOfActiveStages.Clear()
                        Me.Models(i).ListOfActiveStages.AddRange(tmpLst)
                    Catch ex As Exception

                    End Try
                Next
            Else
                ' different units
                For i As Integer = 0 To Me.Models.Count - 1
                    ' check for activities
                    If i < ott.Models.Count Then
                        ' Here the loop follows the new Models and skips indices the snapshot does
                        ' not have. New regions beyond the old count keep whatever activity they
                        ' were created with.
                        Dim tmpLst As New List(Of Integer)
                        tmpLst.AddRange(ott.Models(i).ListOfActiveStages)

                        Me.Models(i).ListOfActiveStages.Clear()
                        Me.Models(i).ListOfActiveStages.AddRange(tmpLst)
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Adds stage nST to every region, and a stage to every train and internal line load.
        ''' Trains and line loads receive no stage number.
        ''' </summary>
        Public Sub AddStage(ByRef nST As Integer)
            For Each Region In Models
                Region.AddStage(nST)
            Next
            For Each c In Trains
                c.AddStage()
            Next
            For Each c In InternalLineLoads
                c.AddStage()
            Next
        End Sub
        ''' <summary>
        ''' Removes stage MyN from regions, stage parameters, trains, fire options and internal line
        ''' loads.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            For Each aa In Models
                aa.DeleteStage(MyN)
            Next
            If StageParam.Count > 0 Then
                ' The loop runs backwards so that RemoveAt does not shift entries that have not
                ' yet been checked.
                For i = StageParam.Count - 1 To 0 Step -1
                    If StageParam(i).MyN = MyN Then
                        StageParam.RemoveAt(i)
                    End If
                Next
            End If
            ' Later stage numbers are shifted down so numbering stays contiguous. Deleting stage 2
            ' from entries 1, 2, 3 leaves 1 and 2.
            For Each SS In StageParam
                If SS.MyN > MyN Then SS.MyN -= 1
            Next

            For Each c In Trains
                c.DeleteStage(MyN)
            Next
            TunnelFireOptions.DeleteStage(MyN, FireOptions)
            For Each c In InternalLineLoads
                c.DeleteStage(MyN)
            Next


        End Sub
        ''' <summary>
        ''' Only fire options and internal line loads are shifted here; regions, trains and
        ''' StageParam are not touched by this method.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            TunnelFireOptions.InsertStage(MyN, FireOptions)
            For Each c In InternalLineLoads
                c.InsertStage(MyN)
            Next

        End Sub
        ''' <summary>
        ''' Each of these forwards the stage arguments to every region in Models.
        ''' </summary>
        Public Sub ActivateFullForStage(ByRef MyN As Integer)
            For Each aa In Models
                aa.ActivateForStage(MyN)
            Next
        End Sub
        Public Sub ActivateFromStage(ByRef MyN As Integer, ByRef nST As Integer)
            For Each aa In Models
                aa.ActivateFromStage(MyN, nST)
            Next
        End Sub

        Public Sub DeActivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            ' A negative second stage number makes the call do nothing.
            If MyN2 < 0 Then Exit Sub
            For Each aa In Models
                aa.DeactivateFromStage(MyN1, MyN2)
            Next


        End Sub
        Public Sub DeactivateFullForStage(ByRef MyN As Integer)
            For Each aa In Models
                aa.DeactivateForStage(MyN)
            Next
        End Sub

        ''' <summary>
        ''' Writes the list to a tab-indented XML string. Any exception yields an empty string
        ''' instead of partial text.
        ''' </summary>
        Public Shared Function writeTunnelsToXMLString(ByRef T As List(Of TunnelInstance)) As String
            Dim sb As New Text.StringBuilder
            Try


                Dim settings As New XmlWriterSettings
                settings.Indent = True
                settings.IndentChars = ControlChars.Tab
                settings.Encoding = New System.Text.UTF8Encoding
                Dim writer As XmlWriter = XmlWriter.Create(sb, settings)
                WriteTunnelInstancesToXML(writer, T)
                ' Flush and Close come before ToString so that buffered output reaches the
                ' StringBuilder.
                writer.Flush()
                writer.Close()


            Catch ex As Exception
                Return ""
            End Try
            Return sb.ToString
        End Function
        ''' <summary>
        ''' Replaces the contents of NH with the instances read from the text. Returns False on any
        ''' failure, in which case NH may hold the instances read before the error.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef NH As List(Of TunnelInstance)) As Boolean
            NH.Clear()
            Try
                Dim reader As XmlReader = XmlReader.Create(New System.IO.StringReader(xml))
                Dim doc As New Xml.XmlDocument
                doc.Load(reader)

                ' Only the TunnelInstances root element is read. Child elements with other names
                ' are ignored.
                For Each m1 As XmlNode In doc.SelectNodes("/TunnelInstances")
                    Dim NodeName As String = m1.LocalName
                    Select Case NodeName
                        Case "TunnelInstances"
                            For Each m2 As XmlNode In m1.ChildNodes
                                Dim nodeName2 As String = m2.LocalName
                                If nodeName2 = "TunnelInstance" Then
                                    Dim tunnel As New TunnelInstance
                                    tunnel.ReadXML(m2.ChildNodes)
                                    NH.Add(tunnel)
                                End If
                            Next
                    End Select
                Next
                ' Close is skipped when an exception is thrown earlier.
                reader.Close()
            Catch ex As Exception
                Return False
            End Try


            Return True
        End Function
        ''' <summary>
        ''' The root's ID attribute holds the instance count, and each instance is written with a
        ''' zero-based position.
        ''' </summary>
        Public Shared Sub WriteTunnelInstancesToXML(ByRef x As XmlWriter, ByRef SP As List(Of TunnelInstance))
            x.WriteStartElement("TunnelInstances")
            x.WriteAttributeString("ID", SP.Count.ToString)
            Dim ID As Integer = -1
            For Each s In SP
                ID += 1
                s.WriteToXML(x, ID)
            Next
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes the child nodes of a TunnelInstances element, clears SP, and adds one instance per
        ''' TunnelInstance node.
        ''' </summary>
        Public Shared Sub ReadTunnelInstancesToXML(ByRef x As XmlNodeList, ByRef SP As List(Of TunnelInstance))
            SP.Clear()

            For Each m2 As XmlNode In x
                Dim nodeName As String = m2.LocalName
                If nodeName = "TunnelInstance" Then
                    Dim tunnel As New TunnelInstance
                    tunnel.ReadXML(m2.ChildNodes)
                    SP.Add(tunnel)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Writes one TunnelInstance element. Scalar settings come first, then regions, stage,
        ''' consolidation and stiffness parameters with zero-based indices, then rings, gasket and
        ''' track settings, trains, fire options and line loads.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)

            w.WriteStartElement("TunnelInstance")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Tag", Tag)
            w.WriteElementString("x", x)
            w.WriteElementString("z", z)
            w.WriteElementString("WaterBoundaries", WaterBoundaries)
            w.WriteElementString("Rinter", Rinter)
            w.WriteElementString("SectionTag", SectionTag)
            w.WriteElementString("TBM_PROFILE_TAG", TBM_PROFILE_TAG)
            w.WriteElementString("CalculateCrackWidths", CalculateCrackWidths)
            ' A single counter is reset before each collection so every list is numbered from
            ' zero.
            Dim Id2 As Integer = -1
            For Each Region In Models
                Id2 += 1
                Region.WriteToXML(w, Id2)
            Next

            Id2 = -1
            For Each item In StageParam
                Id2 += 1
                item.WriteToXML(w, Id2, "TunnelInstanceStageProperties")
            Next

            Id2 = -1
            For Each item In ConsolidationParam
                Id2 += 1
                item.WriteToXML(w, Id2, "ConsolidationParameters")
            Next
            Id2 = -1
            For Each item In StiffnessParam
                Id2 += 1
                item.WriteToXML(w, Id2, "StiffnessParameters")
            Next
            Id2 = -1
            For Each item In Rings
                item.WriteToXML(w, Id2, "TunnelRing2D")
            Next
            ' Gasket offsets are written as a list element; the gasket and track scalars are
            ' written as strings via CStr.
            WriteDoubleListToXML(w, "GasketOffsets", Me.GasketOffsets, "list")
            w.WriteElementString("GasketRelaxationPercent", CStr(Me.GasketRelaxationPercent))
            w.WriteElementString("GasketMaxDXSLS", CStr(Me.GasketMaxDXSLS))
            w.WriteElementString("SpecifyTrackBaseRotation", CStr(Me.SpecifyTrackBaseRotation))
            w.WriteElementString("UserDefinedTrackBaseRotation", CStr(Me.UserDefinedTrackBaseRotation))
            TrainStageHolder.WriteXMLlist(w, Me.Trains, "Trains", "Trains")
            TunnelFireOptions.WriteXMLlist(w, Me.FireOptions, "Fire", "FireOptions")
            w.WriteElementString("MinSegmentOffsetDX", CStr(Me.MinSegmentOffsetDX))
            Id2 = -1
            For Each itm In Me.InternalLineLoads
                itm.WriteToXML(w, Id2, "InternalLineLoads")
            Next
            w.WriteEndElement()

        End Sub



    End Class


End Module
