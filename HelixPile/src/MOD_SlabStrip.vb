' Models slab strips on a piled raft, with their segments, placed reinforcement, results and
' punching shear summaries, and saves and loads them as XML. A SlabStrip keeps local end nodes.
' RegenerateSegmentPositions turns those nodes, and each SlabStripSegment's nodes, into global
' plan positions. PointIsWithin and CalculateReinforcementRatiosXYatPoint use those global
' positions to find the strips at a point and read reinforcement ratios from each strip's first
' segment. Each class writes its fields as named child elements and reads them back by matching
' the same names, so writer and reader must change together. PunchingResultsHolder turns per-stage
' punching results into a string table.
Imports System.Xml

Module MOD_SlabStrip

    ''' <summary>
    ''' Represents a slab strip consisting possibly more strips.
    ''' </summary>
    Public Class SlabStrip
        Public Name As String = ""
        ''' <summary>
        ''' Local end nodes of the strip axis, relative to the reference point and direction passed
        ''' to RegenerateSegmentPositions.
        ''' </summary>
        Public N1 As New Node3D
        Public N2 As New Node3D
        ''' <summary>
        ''' Global plan positions of the axis ends, overwritten by RegenerateSegmentPositions.
        ''' PointIsWithin reads only these, so they must be regenerated after the local nodes or the
        ''' reference change.
        ''' </summary>
        Public N1global As New Node3D
        Public N2global As New Node3D

        ''' <summary>
        ''' Full strip width. PointIsWithin spreads it as Width/2 on each side of the axis.
        ''' </summary>
        Public Width As Double = 1.0
        ''' <summary>
        ''' Segments along the strip. Each one carries its own nodes, reinforcement and design
        ''' forces. The per-width and reinforcement ratio queries below read from this list.
        ''' </summary>
        Public Strips As List(Of SlabStripSegment) = New List(Of SlabStripSegment)

        Public DefaultSectionIndex As Integer

        'Pile ref
        Public UsePileRef As Boolean
        Public LocalRefDirectionRad As Double = 0.0
        Public RefPT As New Node3D
        Public PileRefTag As String 'Attached pile ref
        Public PileRefIndex As Integer 'Attached pile ref

        Public RAT_STR_MCAP As Double = 0
        Public RAT_STR_VCAP As Double = 0

        Public IsPileStrip As Boolean


        ''' <summary>
        ''' Copies the local nodes, reference point and segments as clones. N1global and N2global
        ''' are assigned directly rather than cloned, and RAT_STR_MCAP and RAT_STR_VCAP keep their
        ''' zero defaults in the copy.
        ''' </summary>
        Public Function Clone() As SlabStrip
            Dim newx As New SlabStrip
            With newx
                .Name = Me.Name
                .N1 = Me.N1.Clone
                .N2 = Me.N2.Clone
                .Width = Me.Width
                .DefaultSectionIndex = Me.DefaultSectionIndex
                .UsePileRef = Me.UsePileRef
                .LocalRefDirectionRad = Me.LocalRefDirectionRad
                .RefPT = Me.RefPT.Clone

                .N1global = Me.N1global
                .N2global = Me.N2global
                .IsPileStrip = Me.IsPileStrip
                .PileRefTag = Me.PileRefTag
                .PileRefIndex = Me.PileRefIndex

                For Each act In Me.Strips
                    .Strips.Add(act.Clone)
                Next

            End With
            Return newx
        End Function



        ''' <summary>
        ''' Writes nothing when the list is Nothing. Otherwise it writes one wrapper element whose
        ''' children are named "SlabStrip" with IDs 0, 1, 2 in list order, which is the element name
        ''' ReadXMLlist looks for.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SlabStrip), ByRef ID As String, Optional ByVal GENNAME As String = "SlabStripList")
            If L Is Nothing Then Exit Sub
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim MyIDa As Integer = -1
            For Each ACT In L
                MyIDa = MyIDa + 1
                ACT.WriteToXML(w, MyIDa, "SlabStrip")
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Replaces the caller's list with a new one, since L is ByRef, and builds one SlabStrip
        ''' for each "SlabStrip" child. Other child names are skipped and the IDs are not read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SlabStrip))
            L = New List(Of SlabStrip)
            For Each xnd As XmlNode In wn
                Select Case xnd.LocalName
                    Case "SlabStrip"
                        Dim NEWACT As New [SlabStrip]
                        NEWACT.ReadXML(xnd.ChildNodes)
                        L.Add(NEWACT)
                End Select
            Next xnd
        End Sub

        ''' <summary>
        ''' Scalars are written through implicit string conversion and read back by implicit
        ''' conversion of InnerText in ReadXML, so any element renamed here must be renamed there
        ''' too.
        ''' </summary>
        Sub WriteToXML(ByRef w As XmlWriter,
                       ByRef ID As String,
                       Optional ByVal GENNAME As String = "SlabStrip")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)


            w.WriteElementString("Name", Name)
            w.WriteElementString("Width", Width)
            w.WriteElementString("DefaultSectionIndex", DefaultSectionIndex)
            w.WriteElementString("UsePileRef", UsePileRef)
            w.WriteElementString("LocalRefDirectionRad", LocalRefDirectionRad)
            N1.WriteXML(w, "N1", "N1")
            N1global.WriteXML(w, "N1global", "N1global")
            N2.WriteXML(w, "N2", "N2")
            N2global.WriteXML(w, "N2global", "N2global")
            RefPT.WriteXML(w, "RefPT", "RefPT")
            w.WriteElementString("IsPileStrip", IsPileStrip)
            w.WriteElementString("PileRefTag", PileRefTag)
            w.WriteElementString("PileRefIndex", PileRefIndex)

            Dim j As Integer = -1
            For Each ACT In Strips
                j += 1
                ' Segments are written under the element name "Strips" rather than the segment's
                ' default name, because ReadXML matches "Strips".
                ACT.WriteToXML(w, j, "Strips")
            Next

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Clears Strips first, so a loaded strip holds only the segments found in the XML. Every
        ''' other field keeps its current value unless its element is present. Node fields are read
        ''' into the existing Node3D objects.
        ''' </summary>
        Sub ReadXML(ByRef wn As XmlNodeList)
            Strips = New List(Of SlabStripSegment)
            For Each xnd As XmlNode In wn
                Select Case xnd.LocalName
                    Case "Name" : Name = xnd.InnerText
                    Case "Width" : Width = xnd.InnerText
                    Case "DefaultSectionIndex" : DefaultSectionIndex = xnd.InnerText
                    Case "UsePileRef" : UsePileRef = xnd.InnerText
                    Case "LocalRefDirectionRad" : LocalRefDirectionRad = xnd.InnerText
                    Case "N1" : N1.ReadFromXML(xnd)
                    Case "N1global" : N1global.ReadFromXML(xnd)
                    Case "N2" : N2.ReadFromXML(xnd)
                    Case "N2global" : N2global.ReadFromXML(xnd)
                    Case "RefPT" : RefPT.ReadFromXML(xnd)
                    Case "IsPileStrip" : IsPileStrip = xnd.InnerText
                    Case "PileRefTag" : PileRefTag = xnd.InnerText
                    Case "PileRefIndex" : PileRefIndex = xnd.InnerText
                    Case "Strips"
                        Dim NEWACT As New SlabStripSegment
                        NEWACT.ReadXML(xnd.ChildNodes)
                        Strips.Add(NEWACT)
                End Select
            Next xnd
        End Sub

        ''' <summary>
        ''' RES starts at zero, so the result is never below zero, and an empty Strips list gives 0.
        ''' Example: segments with MmaxU 30 at width 2 and 20 at width 0.5 give max(15, 40) = 40. A
        ''' zero width divides to infinity.
        ''' </summary>
        Function ReturnMaxMomentPerWidth() As Double
            Dim RES As Double
            For Each act In Strips
                RES = Math.Max(RES, act.MmaxU / act.Width)
            Next
            Return RES
        End Function
        ''' <summary>
        ''' Mirrors the maximum: RES starts at zero, so the result is never above zero. Example:
        ''' MminU −12 at width 3 and −5 at width 1 give min(−4, −5) = −5.
        ''' </summary>
        Function ReturnMinMomentPerWidth() As Double
            Dim RES As Double
            For Each act In Strips
                RES = Math.Min(RES, act.MminU / act.Width)
            Next
            Return RES
        End Function
        ''' <summary>
        ''' Takes the absolute value of VmaxU before dividing, so a negative design shear still
        ''' counts by its size. Example: −18 over width 2 gives 9.
        ''' </summary>
        Function ReturnMaxShearPerWidth() As Double
            Dim RES As Double
            For Each act In Strips
                RES = Math.Max(RES, Math.Abs(act.VmaxU) / act.Width)
            Next
            Return RES
        End Function

        ''' <summary>
        ''' Returns every strip whose global rectangle contains (x, y), in list order. Overlapping
        ''' strips, such as crossing x and y strips, all appear.
        ''' </summary>
        Public Shared Function ReturnListOfStripsAtPoint(ByRef L As List(Of SlabStrip), ByRef x As Double, ByRef y As Double) As List(Of SlabStrip)
            Dim res As New List(Of SlabStrip)
            For Each act In L
                If act.PointIsWithin(x, y) Then
                    res.Add(act)
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' Tests the point against the strip's plan rectangle. The rectangle is built centred at
        ''' the origin along X, rotated by the axis angle and moved to the axis midpoint, so it
        ''' needs N1global and N2global to be current.
        ''' </summary>
        Public Function PointIsWithin(ByRef x As Double, ByRef y As Double) As Boolean
            Dim L As Double = Node_DistancePlan(Me.N1global, Me.N2global)
            Dim xC(3), yC(3) As Double
            ' Corners are built in order (−L/2, −W/2), (−L/2, W/2), (L/2, W/2), (L/2, −W/2).
            ' Example: ends (0,0) and (4,0) with width 1 give x from −2 to 2 and y from −0.5 to
            ' 0.5 before the move.
            xC(0) = -L / 2.0
            xC(1) = xC(0)
            xC(2) = L / 2.0
            xC(3) = xC(2)
            yC(0) = -Me.Width / 2.0
            yC(1) = Me.Width / 2.0
            yC(2) = yC(1)
            yC(3) = yC(0)

            Dim ANG As Double = FindAnglefromX(Me.N1global, Me.N2global)
            If xC Is Nothing Then Return False
            ' Rotation is about the origin and happens before the move. Doing it after the move
            ' would swing the rectangle around the global origin instead of its own centre.
            ' Rotation is skipped when the angle is zero.
            If ANG <> 0 Then Rotate_CoordinatesMult(xC, yC, 0, 0, ANG)
            Dim x0 As Double = 0.5 * (Me.N1global.X + Me.N2global.X)
            Dim y0 As Double = 0.5 * (Me.N1global.Y + Me.N2global.Y)
            ' Continuing the example, the midpoint (2,0) shifts the corners to x from 0 to 4, so
            ' the point (3, 0.2) tests inside and (5, 0) tests outside.
            Move_Coordinates(xC, yC, x0, y0)
            Return PointInPolygon(xC, yC, x, y)


        End Function


        ''' <summary>
        ''' Uses the local nodes N1 and N2, not the global ones. The strip directions are therefore
        ''' relative to the reference rotation, and equal angles collapse to one entry after
        ''' ListRemoveDuplicates.
        ''' </summary>
        Public Shared Function ReturnListOfDirectionsLocal(ByRef L As List(Of SlabStrip)) As List(Of Double)
            Dim RES As New List(Of Double)
            For Each act In L
                Dim TH As Double = FindAnglefromX(act.N1, act.N2)
                RES.Add(TH)
            Next
            ListRemoveDuplicates(RES)
            Return RES
        End Function

        ''' <summary>
        ''' Outputs pl_x for the strip running along the first direction found at the point, and
        ''' pl_y for a strip crossing it. Both are read as top reinforcement ratios. Each stays zero
        ''' when no matching strip exists.
        ''' </summary>
        Public Shared Sub CalculateReinforcementRatiosXYatPoint(ByRef L As List(Of SlabStrip),
                                                                ByRef x As Double, ByRef y As Double,
                                                                ByRef pl_x As Double, ByRef pl_y As Double,
                                                                ByRef DslabDX As Double)
            ' Outputs are reset first, so an early exit leaves both ratios at zero rather than at
            ' the caller's old values.
            pl_x = 0.0 : pl_y = 0.0

            Dim LX As List(Of SlabStrip) = ReturnListOfStripsAtPoint(L, x, y)
            If LX.Count = 0 Then Exit Sub
            Dim dirs As List(Of Double) = ReturnListOfDirectionsLocal(LX)
            If dirs.Count = 0 Then Exit Sub


            ' The first distinct direction at the point is taken as the longitudinal one, so the x
            ' and y roles depend on the order of strips in L.
            Dim TH1 As Double = dirs(0)

            'FIND THE LONGITUDINAL
            For Each act In LX
                Dim TH0 As Double = FindAnglefromX(act.N1, act.N2)
                ' Angles are compared after rounding to 3 decimals, so tiny floating differences
                ' between strips of the same direction still match. Only the first matching strip
                ' is used.
                If Math.Round(TH0, 3) = Math.Round(dirs(0), 3) Then
                    pl_x = act.ReturnPlacedReinforcementRatio(True, DslabDX)
                    Exit For
                End If
            Next

            ' sin(TH1 + π/2) equals cos(TH1) and sin(TH1 − π/2) equals −cos(TH1). Example: TH1 = 0
            ' gives 1 and −1, so a strip at π/2 (sine 1) or −π/2 (sine −1) is picked as
            ' transverse.
            Dim Perp1 As Double = Math.Sin(TH1 + Math.PI / 2)
            Dim Perp2 As Double = Math.Sin(TH1 - Math.PI / 2)


            ' The transverse search runs only when more than one distinct direction exists at the
            ' point. Otherwise pl_y stays zero.
            If dirs.Count > 1 Then
                For Each act In LX
                    Dim TH0 As Double = FindAnglefromX(act.N1, act.N2)
                    If Math.Round(Math.Sin(TH0), 3) = Math.Round(Perp1, 3) Or
                        Math.Round(Math.Sin(TH0), 3) = Math.Round(Perp2, 3) Then
                        pl_y = act.ReturnPlacedReinforcementRatio(True, DslabDX)
                        Exit For
                    End If
                Next
            End If

        End Sub


        ''' <summary>
        ''' Reads the ratio from the first segment only: top bars when TopReinf is set, otherwise
        ''' bottom bars. With no segments both loops are skipped and the result is 0.
        ''' </summary>
        Function ReturnPlacedReinforcementRatio(ByRef TopReinf As Boolean, ByRef DslabDX As Double) As Double

            If TopReinf Then
                For Each act In Strips
                    Return act.ReturnTOpReinforcementRatio(DslabDX)
                Next act
            End If

            For Each act In Strips
                Return act.ReturnBotReinforcementRatio(DslabDX)
            Next act
            Return 0.0
        End Function

        ''' <summary>
        ''' Takes the reference rotation in degrees and converts it with RAD, unlike
        ''' SlabStripSegment.GenerateGlobalNodes, which expects radians. Global nodes are the local
        ''' nodes rotated about the origin and then shifted by (xREF, yREF). Example: zero rotation
        ''' with local N1 (2,0) and reference (10,5) gives global (12,5).
        ''' </summary>
        Sub RegenerateSegmentPositions(ByRef xREF As Double, ByRef yREF As Double, ByRef THETAdeg As Double)
            ' Starts from clones, so transforming the global nodes never changes the local N1 and
            ' N2.
            Me.N1global = Me.N1.Clone
            Me.N2global = Me.N2.Clone
            Dim THETArad As Double = RAD(THETAdeg)

            If THETArad <> 0 Then
                Rotate_Coordinates(Me.N1global.X, Me.N1global.Y,
                                   0, 0, THETArad)
                Rotate_Coordinates(Me.N2global.X, Me.N2global.Y,
                                   0, 0, THETArad)
            End If
            Me.N1global.X += xREF
            Me.N2global.X += xREF
            Me.N1global.Y += yREF
            Me.N2global.Y += yREF


            ' Each segment's local nodes are rebuilt from the strip's local nodes on every call.
            ' Any earlier segment positions are therefore overwritten, not accumulated.
            For Each act In Strips
                'Nodes on pile ref
                Dim MyN1 As New Node3D
                Dim MyN2 As New Node3D

                MyN1 = Me.N1.Clone
                MyN2 = Me.N2.Clone

                ' A PLACEMENT_FULL segment, and any unrecognised PlacementType, covers the whole
                ' strip from N1 to N2.
                Select Case act.PlacementType

                    Case SlabStripSegment.PLACEMENT_FULL

                    Case SlabStripSegment.PLACEMENT_LENGTH

                        Dim L1 As Double = act.L1
                        Dim L2 As Double = act.L2
                        Dim ANG As Double = FindAnglefromX(MyN1, MyN2)

                        ' For PLACEMENT_LENGTH, each end is moved from the strip's own end by L1
                        ' or L2 along the strip axis angle through OffSetNode3D.
                        MyN1 = OffSetNode3D(Me.N1, L1, ANG, 0)
                        MyN2 = OffSetNode3D(Me.N2, L2, ANG, 0)
                End Select
                act.N1 = MyN1.Clone
                act.N2 = MyN2.Clone

                act.N1global = act.N1.Clone
                act.N2global = act.N2.Clone
                ' Segments get the same rotation-then-shift as the strip ends, keeping strip and
                ' segment global positions consistent.
                If THETArad <> 0 Then
                    Rotate_Coordinates(act.N1global.X, act.N1global.Y,
                                       0, 0, THETArad)
                    Rotate_Coordinates(act.N2global.X, act.N2global.Y,
                                       0, 0, THETArad)
                End If

                'Nodes on pile ref
                act.N1global.X += xREF
                act.N2global.X += xREF
                act.N1global.Y += yREF
                act.N2global.Y += yREF
            Next

        End Sub
    End Class

    ''' <summary>
    ''' Represents a strip segment which has two nodes and a width that defines any 
    ''' slab strip in Helix Pile. It is a simple way to handle reinforcement strips as well.
    ''' </summary>
    Public Class SlabStripSegment
        ''' <summary>
        ''' Local end nodes, set by SlabStrip.RegenerateSegmentPositions or the constructor. The
        ''' global pair is derived from them.
        ''' </summary>
        Public N1 As New Node3D
        Public N2 As New Node3D

        Public N1global As New Node3D
        Public N2global As New Node3D

        ''' <summary>
        ''' Segment width. The reinforcement ratios below divide by it, so it should not be zero.
        ''' </summary>
        Public Width As Double = 1.0

        'Reinforcement
        Public RES As New List(Of SlabStripResults)
        ''' <summary>
        ''' Reinforcement set definitions for each face. The RPLACED lists below hold the individual
        ''' bars, whose summed areas give the ratios.
        ''' </summary>
        Public RTOP As New List(Of ReinforcementSet)
        Public RBOT As New List(Of ReinforcementSet)
        Public RLEFT As New List(Of ReinforcementSet)
        Public RRIGHT As New List(Of ReinforcementSet)
        Public ConcMatIndex As Integer = 0
        Public RebarMatIndex As Integer = 0

        Public RPLACEDtop As New List(Of Rebar3D)
        Public RPLACEDbot As New List(Of Rebar3D)
        Public RPLACED_LEFT As New List(Of Rebar3D)
        Public RPLACED_RIGHT As New List(Of Rebar3D)


        ''' <summary>
        ''' Design forces read by SlabStrip's per-width queries. They are neither written to XML nor
        ''' cloned, so they are zero after loading or copying.
        ''' </summary>
        Public MmaxU As Double = 0.0
        Public MminU As Double = 0.0
        Public VmaxU As Double = 0.0

        Public MmaxUglobal As Double = 0.0
        Public MminUglobal As Double = 0.0
        Public VmaxUglobal As Double = 0.0

        Public RSTR_MAX_M As Double = 0.0
        Public RSTR_MAX_V As Double = 0.0

        ''' <summary>
        ''' Selects how SlabStrip.RegenerateSegmentPositions places the segment ends: the whole
        ''' strip, or ends offset by L1 and L2.
        ''' </summary>
        Public PlacementType As Integer = PLACEMENT_FULL
        Public Const PLACEMENT_FULL As Integer = 0
        Public Const PLACEMENT_LENGTH As Integer = 1


        'Properties when placement is Placementtype
        Public L1 As Double = 0.0 'Fraction of the length at node start
        Public L2 As Double = 1.0 'Fraction of the length at node end

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Clones the nodes passed in, so the caller can reuse or change its Node3D objects without
        ''' moving the segment.
        ''' </summary>
        Public Sub New(ByRef MyN1 As Node3D, ByRef MyN2 As Node3D,
                       ByRef MyWidth As Double)
            Me.N1 = MyN1.Clone
            Me.N2 = MyN2.Clone
            Me.Width = MyWidth
        End Sub

        ''' <summary>
        ''' Copies geometry, placement and all reinforcement lists as clones. Results, design
        ''' forces, material indices and capacity ratios keep their defaults in the copy.
        ''' </summary>
        Public Function Clone() As SlabStripSegment
            Dim newx As New SlabStripSegment
            With newx
                .N1 = Me.N1.Clone
                .N2 = Me.N2.Clone

                .N1global = Me.N1global.Clone
                .N2global = Me.N2global.Clone
                .Width = Me.Width
                .PlacementType = Me.PlacementType
                .L1 = Me.L1
                .L2 = Me.L2

                For Each act In Me.RTOP
                    .RTOP.Add(act.clone)
                Next

                For Each act In Me.RBOT
                    .RBOT.Add(act.clone)
                Next

                For Each act In Me.RLEFT
                    .RLEFT.Add(act.clone)
                Next

                For Each act In Me.RRIGHT
                    .RRIGHT.Add(act.clone)
                Next


                For Each act In Me.RPLACEDbot
                    .RPLACEDbot.Add(act.Clone)
                Next

                For Each act In Me.RPLACEDtop
                    .RPLACEDtop.Add(act.Clone)
                Next

                For Each act In Me.RPLACED_LEFT
                    .RPLACED_LEFT.Add(act.Clone)
                Next

                For Each act In Me.RPLACED_RIGHT
                    .RPLACED_RIGHT.Add(act.Clone)
                Next


            End With
            Return newx
        End Function

        ''' <summary>
        ''' Same rotate-then-shift as SlabStrip.RegenerateSegmentPositions, but the angle is in
        ''' radians and the rotation is skipped when it is zero.
        ''' </summary>
        Sub GenerateGlobalNodes(ByRef xREF As Double, ByRef yREF As Double, ByRef THETArad As Double)
            Me.N1global = Me.N1.Clone
            Me.N2global = Me.N2.Clone

            If THETArad <> 0 Then
                Rotate_Coordinates(Me.N1global.X, Me.N1global.Y,
                                   0, 0, THETArad)
                Rotate_Coordinates(Me.N2global.X, Me.N2global.Y,
                                   0, 0, THETArad)
            End If
            Me.N1global.X += xREF
            Me.N2global.X += xREF
            Me.N1global.Y += yREF
            Me.N2global.Y += yREF

        End Sub

        ''' <summary>
        ''' Written element names must match the Case labels in ReadXML. Placed bar lists go under
        ''' RPLACEDBOT, RPLACEDTOP, RPLACED_LEFT and RPLACED_RIGHT, with shorter IDs as attributes.
        ''' </summary>
        Sub WriteToXML(ByRef w As XmlWriter,
                       ByRef ID As String,
                       Optional ByRef GENNAME As String = "SlapStripSegment")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Me.N1.WriteXML(w, "N1", "N1")
            Me.N1global.WriteXML(w, "N1global", "N1global")
            Me.N2.WriteXML(w, "N2", "N2")
            Me.N2global.WriteXML(w, "N2global", "N2global")
            w.WriteElementString("Width", Me.Width)

            WriteReinforcementSetsToXML(w, "RTOP", "RTOP", Me.RTOP)
            WriteReinforcementSetsToXML(w, "RBOT", "RBOT", Me.RBOT)
            WriteReinforcementSetsToXML(w, "RLEFT", "RLEFT", Me.RLEFT)
            WriteReinforcementSetsToXML(w, "RRIGHT", "RRIGHT", Me.RRIGHT)

            w.WriteElementString("L1", Me.L1)
            w.WriteElementString("L2", Me.L2)
            w.WriteElementString("PlacementType", Me.PlacementType)

            Rebar3D.WriteXMLlist(w, Me.RPLACEDbot, "RPBOT", "RPLACEDBOT")
            Rebar3D.WriteXMLlist(w, Me.RPLACEDtop, "RPTOP", "RPLACEDTOP")
            Rebar3D.WriteXMLlist(w, Me.RPLACED_LEFT, "RPLEFT", "RPLACED_LEFT")
            Rebar3D.WriteXMLlist(w, Me.RPLACED_RIGHT, "RPRIGHT", "RPLACED_RIGHT")

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Does not clear the lists before reading. The placed bar lists are replaced by
        ''' Rebar3D.ReadXMLlist, which creates a new list, while the reinforcement set lists are
        ''' filled by ReadReinforcementSetsFromXML.
        ''' </summary>
        Sub ReadXML(ByRef wn As XmlNodeList)

            For Each xnd As XmlNode In wn
                Select Case xnd.LocalName
                    Case "N1" : Me.N1.ReadFromXML(xnd)
                    Case "N1global" : Me.N1global.ReadFromXML(xnd)
                    Case "N2" : Me.N2.ReadFromXML(xnd)

                    Case "L1" : Me.L1 = xnd.InnerText
                    Case "L2" : Me.L2 = xnd.InnerText
                    Case "PlacementType" : Me.PlacementType = xnd.InnerText


                    Case "N2global" : Me.N2global.ReadFromXML(xnd)
                    Case "Width" : Me.Width = xnd.InnerText
                    Case "RTOP" : ReadReinforcementSetsFromXML(xnd.ChildNodes, Me.RTOP)
                    Case "RBOT" : ReadReinforcementSetsFromXML(xnd.ChildNodes, Me.RBOT)
                    Case "RLEFT" : ReadReinforcementSetsFromXML(xnd.ChildNodes, Me.RLEFT)
                    Case "RRIGHT" : ReadReinforcementSetsFromXML(xnd.ChildNodes, Me.RRIGHT)

                    Case "RPLACEDBOT" : Rebar3D.ReadXMLlist(xnd.ChildNodes, Me.RPLACEDbot)
                    Case "RPLACEDTOP" : Rebar3D.ReadXMLlist(xnd.ChildNodes, Me.RPLACEDtop)
                    Case "RPLACED_LEFT" : Rebar3D.ReadXMLlist(xnd.ChildNodes, Me.RPLACED_LEFT)
                    Case "RPLACED_RIGHT" : Rebar3D.ReadXMLlist(xnd.ChildNodes, Me.RPLACED_RIGHT)
                End Select
            Next xnd
        End Sub

        ''' <summary>
        ''' Replaces only the target's top and bottom placed bars with clones. Its left and right
        ''' placed bars are untouched.
        ''' </summary>
        Public Sub ClonePlacedReinforcementsTo(ByRef v As SlabStripSegment)
            v.RPLACEDbot.Clear()
            v.RPLACEDtop.Clear()
            For Each act In Me.RPLACEDbot
                v.RPLACEDbot.Add(act.Clone)
            Next
            For Each act In Me.RPLACEDtop
                v.RPLACEDtop.Add(act.Clone)
            Next

        End Sub

        ''' <summary>
        ''' Clears the target's top sets first, so repeated calls do not duplicate them.
        ''' </summary>
        Public Sub CloneTopReinforcementSetTo(ByRef o As SlabStripSegment)
            o.RTOP.Clear()
            For Each act In Me.RTOP
                Dim a As ReinforcementSet = act.clone
                o.RTOP.Add(a)
            Next
        End Sub
        Public Sub CloneBotReinforcementSetTo(ByRef o As SlabStripSegment)
            o.RBOT.Clear()
            For Each act In Me.RBOT
                Dim a As ReinforcementSet = act.clone
                o.RBOT.Add(a)
            Next
        End Sub


        ''' <summary>
        ''' MyI is passed on to a ProjectInformation parameter, so it must hold a ProjectInformation
        ''' at run time.
        ''' </summary>
        Public Function GetReinfDescribeTop(ByRef MyI As Object) As String
            Return Me.GetReinfDescribe(Me.RTOP, MyI)
        End Function

        Public Function GetReinfDescribebot(ByRef MyI As Object) As String
            Return Me.GetReinfDescribe(Me.RBOT, MyI)
        End Function
        ''' <summary>
        ''' Joins one description per set with ", " and returns "N/A" for an empty list. Spaced sets
        ''' read as name/spacing plus unit and counted sets as count-name. Example: "B16" at 200
        ''' with unit "mm" gives "B16/200mm", and 4 of "B20" gives "4-B20".
        ''' </summary>
        Public Function GetReinfDescribe(ByRef RL As List(Of ReinforcementSet), ByRef MyI As ProjectInformation) As String
            If RL.Count = 0 Then Return "N/A"
            Dim RES As String
            For i As Integer = 0 To RL.Count - 1
                ' RES starts as Nothing, which string concatenation treats as empty, so the first
                ' entry has no leading separator.
                If i > 0 Then RES += ", "
                If RL(i).UseSpacing Then
                    RES += RL(i).R.Name + "/" & RL(i).Space & MyI.UnitD
                Else
                    RES += RL(i).N & "-" + RL(i).R.Name
                End If
            Next
            Return RES
        End Function

        ''' <summary>
        ''' Describes the list as count-name using only the first bar's name. Example: 6 bars give
        ''' "6-" plus that name, and an empty list gives "N/A".
        ''' </summary>
        Public Function GetPlacedReinforcementDescribe(ByRef L As List(Of Rebar3D)) As String
            Dim RES As String = "N/A"
            If L.Count > 0 Then
                RES = L.Count & "-" & L(0).R.Name
            End If
            Return RES
        End Function

        Public Function GetPlacedReinforcementDescribeTop() As String
            Return GetPlacedReinforcementDescribe(Me.RPLACEDtop)
        End Function

        Public Function GetPlacedReinforcementDescribeBottom() As String
            Return GetPlacedReinforcementDescribe(Me.RPLACEDbot)
        End Function


        ''' <summary>
        ''' Ratio is the total Ast of the placed top bars divided by depth × Width × ConvDX from the
        ''' project info. Example: Ast total 10, depth 0.5, width 1 and ConvDX 100 give 10 / 50 =
        ''' 0.2. With no bars the result is 0.
        ''' </summary>
        Public Function ReturnTOpReinforcementRatio(ByRef DbeamDX As Double) As Double
            Dim AS_ As Double
            For Each act In Me.RPLACEDtop
                AS_ += act.R.Ast
            Next
            Return AS_ / (DbeamDX * Me.Width * MOD_3D_Project.GeneralInfo().ConvDX)
        End Function


        ''' <summary>
        ''' Same calculation as the top ratio, summed over the placed bottom bars.
        ''' </summary>
        Public Function ReturnBotReinforcementRatio(ByRef DbeamDX As Double) As Double
            Dim AS_ As Double
            For Each act In Me.RPLACEDbot
                AS_ += act.R.Ast
            Next
            Return AS_ / (DbeamDX * Me.Width * MOD_3D_Project.GeneralInfo().ConvDX)
        End Function


    End Class


    ''' <summary>
    ''' Represents slab strip results at a slab strip segment.
    ''' </summary>
    Public Class SlabStripResults
        ''' <summary>
        ''' Stage number these results belong to.
        ''' </summary>
        Public MyStage As Integer
        Public N1global As New Node3D
        Public N2global As New Node3D

        ''' <summary>
        ''' Station coordinates along the segment, with z left unfilled by SetCoordinates.
        ''' </summary>
        Public x() As Double
        Public y() As Double
        Public z() As Double

        Public Mxx() As Double
        Public Vxx() As Double

        Public McapTop() As Double
        Public McapBot() As Double
        Public Vcap() As Double

        Public Mmax As Double = 0
        Public Mmin As Double = 0
        Public Vmax As Double = 0
        Public Vmin As Double = 0

        ''' <summary>
        ''' ReDim sets upper bounds, so every array gets n + 1 entries, indices 0 to n, one per
        ''' station including both ends.
        ''' </summary>
        Sub Reset(ByRef n As Integer)
            ReDim x(n), y(n), z(n)
            ReDim Mxx(n), Vxx(n)
            ReDim McapTop(n), McapBot(n), Vcap(n)
        End Sub
        ''' <summary>
        ''' Requires Reset with the same n first, because it writes indices 0 to n. Stations are
        ''' evenly spaced from N1 to N2. Example: n = 4 from (0,0) to (8,0) gives x = 0, 2, 4, 6, 8.
        ''' An n of 0 divides zero by zero.
        ''' </summary>
        Sub SetCoordinates(ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef n As Integer)
            Me.N1global = N1.Clone
            Me.N2global = N2.Clone
            For i As Integer = 0 To n
                Me.x(i) = N1.X + (N2.X - N1.X) * i / n
                Me.y(i) = N1.Y + (N2.Y - N1.Y) * i / n
            Next
        End Sub
    End Class


    ''' <summary>
    ''' A class used to represent reference point for a slab below a pile.
    ''' </summary>
    Public Class DaldaDexpileRef
        ''' <summary>
        ''' Same pile reference data that SlabStrip stores in PileRefTag, PileRefIndex,
        ''' LocalRefDirectionRad and RefPT.
        ''' </summary>
        Public PileTag As String
        Public PileIndex As Integer
        Public LocalDirection As Double
        Public RefPT As New Node3D
    End Class


    ''' <summary>
    ''' Represents a rebar of a slab strip segment.
    ''' </summary>
    Public Class Rebar3D
        Public R As Rebar
        Public offset As Double

        'SEGMENTS
        Public N As New List(Of Node3D)

        ''' <summary>
        ''' Written and read as element "c" next to Offset.
        ''' </summary>
        Public c As Double


        ''' <summary>
        ''' Clones the node list but shares the same Rebar object R. The offset and c fields keep
        ''' their defaults in the copy.
        ''' </summary>
        Public Function Clone() As Rebar3D
            Dim newx As New Rebar3D
            With newx
                .R = Me.R
                For Each act In Me.N
                    .N.Add(act.Clone)
                Next
            End With
            Return newx
        End Function

        ''' <summary>
        ''' Writes nothing when the list is Nothing. Otherwise child elements named "REBAR3D" with
        ''' IDs from 0 go under GENNAME, and ReadXMLlist matches that child name.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of Rebar3D), ByRef ID As String, Optional ByVal GENNAME As String = "Rebar3DList")
            If L Is Nothing Then Exit Sub
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim MyIDa As Integer = -1
            For Each ACT In L
                MyIDa = MyIDa + 1
                ACT.WriteToXML(w, MyIDa, "REBAR3D")
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Replaces the caller's list, since L is ByRef, with one bar for each "REBAR3D" child.
        ''' Other names are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of Rebar3D))
            L = New List(Of Rebar3D)
            For Each xnd As XmlNode In wn
                Select Case xnd.LocalName
                    Case "REBAR3D"
                        Dim NEWACT As New Rebar3D
                        NEWACT.ReadXML(xnd.ChildNodes)
                        L.Add(NEWACT)
                End Select
            Next xnd
        End Sub

        Sub WriteToXML(ByRef w As XmlWriter,
                       ByRef ID As String,
                       Optional ByVal GENNAME As String = "REBAR3D")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            WriteRebarToXML(w, "R", Me.R, "R")
            w.WriteElementString("Offset", Me.offset)
            w.WriteElementString("c", Me.c)

            Dim j As Integer = -1
            For Each ACT In Me.N
                j += 1
                ' Each node goes under the element name "Node3D" with its index as ID, and ReadXML
                ' collects every such element in document order.
                ACT.WriteXML(w, "Node3D", j)
            Next

            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Clears the node list first, so reading into an existing bar does not append to its old
        ''' nodes.
        ''' </summary>
        Sub ReadXML(ByRef wn As XmlNodeList)
            Me.N.Clear()
            For Each xnd As XmlNode In wn
                Select Case xnd.LocalName
                    Case "R"
                        ReadRebarXML(xnd, Me.R)
                    Case "Offset"
                        Me.offset = xnd.InnerText
                    Case "c"
                        Me.c = xnd.InnerText
                    Case "Node3D"
                        Dim NEWACT As New Node3D
                        NEWACT.ReadFromXML(xnd)
                        Me.N.Add(NEWACT)
                End Select
            Next xnd
        End Sub


    End Class

    ''' <summary>
    ''' Represents preferred top and bottom reinforcement sets in X and Y for slabs.
    ''' </summary>
    Public Class SlabPreferredReinforcementSets
        Public RTOPxx As New ReinforcementSet
        Public RTOPyy As New ReinforcementSet

        Public RBOTxx As New ReinforcementSet
        Public RBOTyy As New ReinforcementSet

        ''' <summary>
        ''' Set to True by SetDefaultPreferredReinforcements. It is stored and read back with the
        ''' other fields.
        ''' </summary>
        Public UseSameOnAll As Boolean
        Public PileCapStripMode As Integer = 0
        Public PileCapWidthUser As Double = 0

        ''' <summary>
        ''' Assigns the four reinforcement sets directly rather than cloning them. Only the scalar
        ''' fields are copied by value.
        ''' </summary>
        Public Function Clone() As SlabPreferredReinforcementSets
            Dim res As New SlabPreferredReinforcementSets
            With res
                .UseSameOnAll = Me.UseSameOnAll
                .RTOPxx = Me.RTOPxx
                .RBOTxx = Me.RBOTxx
                .RTOPyy = Me.RTOPyy
                .RBOTyy = Me.RBOTyy
                .PileCapWidthUser = Me.PileCapWidthUser
                .PileCapStripMode = Me.PileCapStripMode
            End With
            Return res
        End Function

        ''' <summary>
        ''' Fills all four layers with the same bar from project bar list index 5. The cover is 3.5
        ''' and the spacing 12, or, when UnitSystem is above 1, 0.1 × ConvLD and 0.25 × ConvLD.
        ''' </summary>
        Public Sub SetDefaultPreferredReinforcements(ByRef MyI As ProjectInformation)
            Me.UseSameOnAll = True

            Dim cov As Double = 3.5
            Dim spa As Double = 12
            If MyI.UnitSystem > 1 Then
                cov = MyI.ConvLD * 0.1
                spa = 0.25 * MyI.ConvLD
            End If
            Dim covxx As Double = cov
            Dim R As Rebar = MOD_3D_Project.Rebars(5)
            Me.RTOPxx.C = covxx
            Me.RTOPxx.Space = spa
            Me.RTOPxx.R = R
            Me.RTOPxx.UseSpacing = True

            ' The yy layers get cover plus one bar diameter, placing them directly inside the xx
            ' layers on the same face.
            Me.RTOPyy.C = covxx + R.D
            Me.RTOPyy.Space = spa
            Me.RTOPyy.R = R
            Me.RTOPyy.UseSpacing = True

            Me.RBOTxx.C = covxx
            Me.RBOTxx.Space = spa
            Me.RBOTxx.R = R
            Me.RBOTxx.UseSpacing = True

            Me.RBOTyy.C = covxx + R.D
            Me.RBOTyy.Space = spa
            Me.RBOTyy.R = R
            Me.RBOTyy.UseSpacing = True

            ' The default pile cap width also depends on UnitSystem: 2.0 normally, 0.6 when
            ' UnitSystem is above 1.
            Me.PileCapWidthUser = 2.0
            If MyI.UnitSystem > 1 Then
                Me.PileCapWidthUser = 0.6
            End If

        End Sub

        Sub WriteToXML(ByRef w As XmlWriter,
                       ByRef ID As String,
                       Optional ByVal GENNAME As String = "SlabPreferredReinforcementSets")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("UseSameOnAll", Me.UseSameOnAll)

            ' Written names must match the Case labels in ReadXML, which reads each set into the
            ' existing object.
            WriteReinforcementSetToXML(w, "RTOPxx", "RTOPxx", Me.RTOPxx)
            WriteReinforcementSetToXML(w, "RTOPyy", "RTOPyy", Me.RTOPyy)
            WriteReinforcementSetToXML(w, "RBOTxx", "RBOTxx", Me.RBOTxx)
            WriteReinforcementSetToXML(w, "RBOTyy", "RBOTyy", Me.RBOTyy)
            w.WriteElementString("PileCapStripMode", Me.PileCapStripMode)
            w.WriteElementString("PileCapWidthUser", Me.PileCapWidthUser)
            w.WriteEndElement()

        End Sub


        Sub ReadXML(ByRef wn As XmlNodeList)


            For Each xnd As XmlNode In wn

                Select Case xnd.LocalName
                    Case "UseSameOnAll" : Me.UseSameOnAll = xnd.InnerText
                    Case "RTOPxx"
                        ReadReinforcementSetFromXML(xnd.ChildNodes, Me.RTOPxx)
                    Case "RTOPyy"
                        ReadReinforcementSetFromXML(xnd.ChildNodes, Me.RTOPyy)
                    Case "RBOTxx"
                        ReadReinforcementSetFromXML(xnd.ChildNodes, Me.RBOTxx)
                    Case "RBOTyy"
                        ReadReinforcementSetFromXML(xnd.ChildNodes, Me.RBOTyy)
                    Case "PileCapStripMode" : Me.PileCapStripMode = xnd.InnerText
                    Case "PileCapWidthUser" : Me.PileCapWidthUser = xnd.InnerText
                End Select


            Next xnd

        End Sub


    End Class


    ''' <summary>
    ''' Represents a punching shear on a piled raft.
    ''' </summary>
    Public Class PunchingShearPerimeter
        ''' <summary>
        ''' Perimeter paths around a pile. LinePath.GetLength gives their plan lengths.
        ''' </summary>
        Public PERS As List(Of LinePath) = New List(Of LinePath)
        Public T As Double
        ''' <summary>
        ''' Not initialised, so it is Nothing until assigned.
        ''' </summary>
        Public REFpt As Node3D
        Public VCAP As Double
        Public FxU As Double
        Public iPILE As Integer
        Public RAT_STR As Double
        Public PileName As String
    End Class

    ''' <summary>
    ''' Represents a punching shear stages on a piled raft.
    ''' </summary>
    Public Class PunchingShearStageResults
        Public MyN As Integer
        ''' <summary>
        ''' iCRIT indexes into this list for the critical case, and GenerateSummaryTable reads it
        ''' only when iCRIT is at least 0 and the list is not empty.
        ''' </summary>
        Public Cases As List(Of PunchingShearPerimeter) = New List(Of PunchingShearPerimeter)
        Public RAT_MAX As Double
        Public iCRIT As Integer
    End Class

    ''' <summary>
    ''' Represents a line path defined by nodes.
    ''' </summary>
    Public Class LinePath
        Public PTS As List(Of Node3D) = New List(Of Node3D)
        ''' <summary>
        ''' Sums the plan distances between consecutive points, so fewer than two points give 0.
        ''' Example: (0,0), (3,0), (3,4) give 3 + 4 = 7.
        ''' </summary>
        Public Function GetLength() As Double
            If PTS.Count <= 1 Then Return 0
            Dim RES As Double
            For i As Integer = 0 To PTS.Count - 2
                RES += Node_DistancePlan(PTS(i), PTS(i + 1))
            Next
            Return RES
        End Function
    End Class

    ''' <summary>
    ''' Represents punching results for out-of-phase loading stages
    ''' </summary>
    Public Class PunchingResultsHolder
        Public StageRes As List(Of PunchingShearStageResults) = New List(Of PunchingShearStageResults)
        Public StageResTension As List(Of PunchingShearStageResults) = New List(Of PunchingShearStageResults)

        Public RAT_MAX As Double
        Public RAT_MAX_TENSION As Double

        ''' <summary>
        ''' Builds a 5-row table. Column 0 holds headers, column 1 the overall critical ratio, and
        ''' columns 2 onward one stage each. The flag chooses between the ordinary and the tension
        ''' stage lists.
        ''' </summary>
        Public Function GenerateSummaryTable(ByRef MyI As ProjectInformation, ByVal OptLookTension As Boolean) As String(,)
            Dim nstage As Integer = StageRes.Count
            If OptLookTension Then nstage = StageResTension.Count

            ' Upper bound nstage + 1 gives nstage + 2 columns. Example: 3 stages give columns 0 to
            ' 4, with stages in columns 2, 3 and 4.
            Dim RES(4, nstage + 1) As String
            Dim id As Integer
            RES(0, id) = "Case "
            RES(1, id) = "RAT.STR"
            RES(2, id) = "Vcap (" + MyI.UnitF + ")"
            RES(3, id) = "Pile ID"
            RES(4, id) = "Fx.ULT (" + MyI.UnitF + ")"
            id += 1
            RES(0, id) = "Critical"
            ' RAT_MAX covers both stage lists, so with the tension flag the critical ratio is
            ' RAT_MAX_TENSION, the largest of the tension stages.
            RES(1, id) = Math.Round(If(OptLookTension, Me.RAT_MAX_TENSION, Me.RAT_MAX), 3)
            RES(2, id) = "-"
            RES(3, id) = " "
            RES(4, id) = " "

            If Not OptLookTension Then
                For Each act In StageRes
                    id += 1
                    RES(0, id) = "Stage " & act.MyN
                    RES(1, id) = Math.Round(act.RAT_MAX, 3)
                    ' And evaluates both sides, and only iCRIT >= 0 is checked, so iCRIT must also
                    ' be below Cases.Count when set. Otherwise placeholders fill the row.
                    If act.Cases.Count > 0 And act.iCRIT >= 0 Then
                        RES(2, id) = Math.Round(act.Cases(act.iCRIT).VCAP, MyI.RoundF)
                        RES(3, id) = act.Cases(act.iCRIT).PileName
                        RES(4, id) = Math.Round(act.Cases(act.iCRIT).FxU, MyI.RoundF)
                    Else
                        RES(2, id) = "-"
                        RES(3, id) = " "
                        RES(4, id) = " "
                    End If
                Next
            Else
                ' Same layout as the ordinary stages, filled from the tension stage list.
                For Each act In StageResTension
                    id += 1
                    RES(0, id) = "Stage " & act.MyN
                    RES(1, id) = Math.Round(act.RAT_MAX, 3)

                    If act.Cases.Count > 0 And act.iCRIT >= 0 Then
                        RES(2, id) = Math.Round(act.Cases(act.iCRIT).VCAP, MyI.RoundF)
                        RES(3, id) = act.Cases(act.iCRIT).PileName
                        RES(4, id) = Math.Round(act.Cases(act.iCRIT).FxU, MyI.RoundF)
                    Else
                        RES(2, id) = "-"
                        RES(3, id) = " "
                        RES(4, id) = " "
                    End If
                Next
            End If
            Return RES
        End Function
    End Class

End Module
