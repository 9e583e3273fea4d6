' Models railway track surcharge loads on a 2D design section. A TrainTrackLoad groups one or more
' TrainTracks (edge width w, force F and offset x) around a center line x at elevation EL,
' optionally on a trapezoidal embankment, with one activity flag per construction stage. Preset
' methods build standard layouts from base values given in unit system 1 (or 2), converting them
' through DetermineUnitConvertor. Per-stage embankment base outlines are computed from the
' DesignSection's ground surface and walls by SetEmbankmentBasePTSallStages, and must exist before
' TopEmbankmentElevAtX or any drawing of a load with HasEmbankment set. TrainSection outlines are
' looked up by the tag in TrainTracks.TrainSectionTag and drawn by TrainTrackDrawing, which also
' rebuilds each item's DetectPath. Every class saves through XmlWriter and reads back from XmlNode
' lists; TrainStageHolder is a standalone track at a fixed elevation with its own stage flags.
Imports System.Text

Imports System.IO
Imports System.Xml

Module MOD_TrainLoads

    ''' <summary>
    ''' Owns the tracks, the embankment geometry, the stage flags and the per-stage embankment base
    ''' outlines; track positions are measured from x unless a track's xIsAbsolute is set.
    ''' </summary>
    Public Class TrainTrackLoad
        Public Const LoadType_AREMA As Integer = 0
        Public Const LoadType_Elastic As Integer = 1
        Public Const LoadType_OneWayDist As Integer = 2
        Public Const LoadType_AREMA_TIMES_FACTOR As Integer = 3
        Public Const EmbankmentLoad_OneWayDistribution As Integer = 0
        Public Const EmbankmentLoad_TwoWayDistribution As Integer = 1
        Public Const EmbankmentLoad_Elastic As Integer = 2
        Public Const EmbankmentLoad_AREMA As Integer = 3
        Public Name As String
        ''' <summary>
        ''' Crest elevation: TopEmbankmentElevAtX returns it across the top width,
        ''' FindEmbankmentBasePoints casts both side slopes down from it, and Draw2D starts
        ''' embankment load leaders at it.
        ''' </summary>
        Public EL As Double
        ''' <summary>
        ''' Center line of the embankment top; the crest edges are x minus and plus Embank_TopWidth
        ''' / 2, and relative track offsets are added to it.
        ''' </summary>
        Public x As Double
        Public HasEmbankment As Boolean
        Public Embank_TopWidth As Double
        ''' <summary>
        ''' Horizontal run per unit of vertical drop on both sides; it is a divisor in
        ''' FindEmbankmentBasePoints and TopEmbankmentElevAtX.
        ''' </summary>
        Public Embank_SlopeHtoV As Double

        ''' <summary>
        ''' Each track contributes two load edges, at its position plus and minus w / 2, to
        ''' GetListOfTrackPositions and to the drawing.
        ''' </summary>
        Public Trains As New List(Of TrainTracks)
        Public gammaBallast As Double
        ''' <summary>
        ''' One flag per construction stage, indexed from 0; SetNumberOfStages gives it nST + 1
        ''' entries, and Draw2D clamps the requested stage to its last index.
        ''' </summary>
        Public IsActive As New List(Of Boolean)
        ''' <summary>
        ''' Per-stage base outlines indexed by stage number; they are neither written to XML nor
        ''' copied by CopyTo, and SetEmbankmentBasePTSallStages rebuilds them.
        ''' </summary>
        Public EmbankBasePT() As TrainEmbBase
        Public TrainLoadType As Integer
        Public EmbankTrain_DistributeToBase As Boolean
        Public EmbankmentLoadType As Integer
        ''' <summary>
        ''' The 1.5 default is set here, again in New, and again at the start of ReadXML, so a file
        ''' without a LoadFactorArema element reads back as 1.5.
        ''' </summary>
        Public LoadFactorArema As Double = 1.5
        '---------Transient-----------------------
        Public DetectPath As New DetectionPath(0, 0, 0, 0)


        Public Sub New()
            Me.Name = "Train & Tracks"
            Me.LoadFactorArema = 1.5
        End Sub
        ''' <summary>
        ''' This sub is used within the DESIGN Geometry
        ''' </summary>
        ''' <param name="MyI"></param>
        ''' <remarks></remarks>
        Public Sub SetDefaultSingleTrack(ByRef MyI As ProjectInformation)
            ' The preset values are in unit system 1; only the top width needs converting here
            ' because the slope is a ratio, and E80 converts its own width and force.
            Embank_SlopeHtoV = 2
            Embank_TopWidth = 9
            ' Existing tracks are discarded, so the preset replaces any layout rather than adding
            ' to it.
            Trains.Clear()
            '-----------Unit Conversion--------------
            If MyI.UnitSystem <> 1 Then
                ' K.L multiplies lengths and K.rL gives the number of decimals they are rounded
                ' to.
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                Embank_TopWidth *= K.L
                Embank_TopWidth = Math.Round(Embank_TopWidth, K.rL)
            End If
            '----------------------------------------
            Dim TT As TrainTracks = TrainTracks.E80(MyI)
            ' A single track sits on the center line, so its edges fall at w / 2 either side of
            ' the load's x.
            TT.x = 0
            Trains.Add(TT)
        End Sub
        ''' <summary>
        ''' It is used within the design geometry
        ''' </summary>
        ''' <param name="MyI"></param>
        ''' <remarks></remarks>
        Public Sub SetDefatultDoubleTrackWithEmbankment(ByRef MyI As ProjectInformation)
            Embank_SlopeHtoV = 2
            Embank_TopWidth = 20
            Trains.Clear()
            ' TRACKSPACING is the clear gap between facing track edges, not the center spacing: in
            ' unit system 1 with w = 5 the tracks are centered at -5.5 and 5.5, with edges at -8,
            ' -3, 3 and 8.
            Dim TRACKSPACING As Double = 6
            Dim GAMMA_BALLAST As Double = 130
            '-----------Unit Conversion--------------
            If MyI.UnitSystem <> 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                Embank_TopWidth *= K.L
                Embank_TopWidth = Math.Round(Embank_TopWidth, K.rL)
                TRACKSPACING *= K.L
                TRACKSPACING = Math.Round(TRACKSPACING, K.rL)
                ' Ballast unit weight converts with its own factor K.g and rounding digits K.rg,
                ' separate from lengths.
                GAMMA_BALLAST *= K.g
                GAMMA_BALLAST = Math.Round(GAMMA_BALLAST, K.rg)

            End If
            '----------------------------------------
            Me.gammaBallast = GAMMA_BALLAST
            ''''LEFT TRACK
            Dim TT1 As TrainTracks = TrainTracks.E80(MyI)
            ' Center of the left track: half a track width plus half the gap to the left of the
            ' load's center line.
            TT1.x = -TT1.w / 2 - TRACKSPACING / 2
            Trains.Add(TT1)
            '''RIGHT TRACK
            Dim TT2 As TrainTracks = TrainTracks.E80(MyI)
            ' TT1.w serves for the right track too because both tracks come from E80 with the same
            ' width.
            TT2.x = TT1.w / 2 + TRACKSPACING / 2
            Trains.Add(TT2)

        End Sub
        ''' <summary>
        '''Only set Loads and default crane parameters
        ''' </summary>
        ''' <param name="MyI"></param>
        ''' <param name="nTRACKS"></param>
        ''' <remarks></remarks>
        Public Sub SetTracksForNumberTracksSymmetrical(ByRef MyI As ProjectInformation, ByRef nTRACKS As Integer)
            Dim TRACKSPACING As Double = 6
            Dim GAMMA_BALLAST As Double = 130
            Trains.Clear()
            '-----------Unit Conversion--------------
            If MyI.UnitSystem <> 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                Embank_TopWidth *= K.L
                Embank_TopWidth = Math.Round(Embank_TopWidth, K.rL)
                TRACKSPACING *= K.L
                TRACKSPACING = Math.Round(TRACKSPACING, K.rL)
                GAMMA_BALLAST *= K.g
                GAMMA_BALLAST = Math.Round(GAMMA_BALLAST, K.rg)
            End If
            '----------------------------------------
            Me.HasEmbankment = False
            ' HasEmbankment is cleared above, so tracks laid out here take their leader elevations
            ' from the ground surface when drawn.
            Me.gammaBallast = GAMMA_BALLAST
            ' An nTRACKS of 0 or less matches neither branch and leaves Trains empty.
            If nTRACKS = 1 Then ' CENTERED
                Dim TT1 As TrainTracks = TrainTracks.E80(MyI)
                TT1.x = 0
                Trains.Add(TT1)

            ElseIf nTRACKS > 1 Then
                If IsEven(nTRACKS) Then
                    For I As Integer = 1 To nTRACKS
                        Dim TT As TrainTracks = TrainTracks.E80(MyI)
                        ' Centers are w + TRACKSPACING apart and the set is centered on 0; with w
                        ' = 5 and gap 6, nTRACKS = 4 gives -16.5, -5.5, 5.5 and 16.5.
                        Dim LOCx As Double = -TT.w / 2 - TRACKSPACING / 2 + (TT.w + TRACKSPACING) * (-(nTRACKS - 2) / 2 + (I - 1))
                        TT.x = LOCx
                        Trains.Add(TT)
                    Next
                Else
                    For I As Integer = 1 To nTRACKS
                        Dim TT As TrainTracks = TrainTracks.E80(MyI)
                        ' Ref is nTRACKS / 2 as a Double, so three tracks give 1.5.
                        Dim Ref As Double = nTRACKS / 2
                        ' For three tracks with w = 5 and gap 6 this gives -11, 0 and 11, so the
                        ' middle track stays on the center line.
                        Dim LOCx As Double = TT.w / 2 + TRACKSPACING / 2 + (TT.w + TRACKSPACING) * (-Ref + I - 1)
                        TT.x = LOCx
                        Trains.Add(TT)
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' This sub is used within the DESIGN Geometry
        ''' </summary>
        ''' <param name="MyI"></param>
        ''' <remarks></remarks>
        Public Sub SetDefaultCTADoubleTrackWithEmbankment(ByRef MyI As ProjectInformation)
            Embank_SlopeHtoV = 2
            Embank_TopWidth = 20
            Trains.Clear()
            ' The gap is 7 in this preset, against 6 in the other double-track presets.
            Dim TRACKSPACING As Double = 7
            Dim GAMMA_BALLAST As Double = 130
            '-----------Unit Conversion--------------
            If MyI.UnitSystem <> 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                Embank_TopWidth *= K.L
                Embank_TopWidth = Math.Round(Embank_TopWidth, K.rL)
                TRACKSPACING *= K.L
                TRACKSPACING = Math.Round(TRACKSPACING, K.rL)
                GAMMA_BALLAST *= K.g
                GAMMA_BALLAST = Math.Round(GAMMA_BALLAST, K.rg)
            End If
            '----------------------------------------

            Me.gammaBallast = GAMMA_BALLAST

            Dim TT1 As TrainTracks = TrainTracks.E80(MyI)
            ' SetCTA_Crane reassigns w, F and TrainDesignation from unit-system-1 values and
            ' converts them itself, so the conversion done inside E80 is replaced rather than
            ' compounded; x is set only afterwards because that conversion also scales x.
            TT1.SetCTA_Crane(MyI)
            TT1.x = -TT1.w / 2 - TRACKSPACING / 2
            Trains.Add(TT1)

            Dim TT2 As TrainTracks = TrainTracks.E80(MyI)
            ' The right track gets the CTA normal preset while the left gets the crane preset, so
            ' the two tracks carry different F.
            TT2.SetCTA_Normal(MyI)
            TT2.x = TT1.w / 2 + TRACKSPACING / 2
            Trains.Add(TT2)

        End Sub


        ''' <summary>
        ''' Writes one TrainTrackLoad element with the scalar fields, then one TrainTracks element
        ''' per track, then a StageActivations element holding one IsActive child per stage. Doubles
        ''' and Booleans become text by implicit conversion, which ReadXML reverses the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, iTT As Integer)
            w.WriteStartElement("TrainTrackLoad")
            w.WriteAttributeString("ID", iTT)
            w.WriteElementString("Name", Name)
            w.WriteElementString("EL", EL)
            w.WriteElementString("x", x)
            w.WriteElementString("HasEmbankment", HasEmbankment)
            w.WriteElementString("Embank_TopWidth", Embank_TopWidth)
            w.WriteElementString("Embank_SlopeHtoV", Embank_SlopeHtoV)
            w.WriteElementString("gammaBallast", gammaBallast)
            w.WriteElementString("TrainLoadType", TrainLoadType)
            w.WriteElementString("EmbankmentLoadType", EmbankmentLoadType)
            w.WriteElementString("LoadFactorArema", LoadFactorArema)
            w.WriteElementString("EmbankTrain_DistributeToBase", EmbankTrain_DistributeToBase)
            For I As Integer = 0 To Trains.Count - 1
                Trains(I).WriteToXML(w)
            Next

            ' The ID is the fixed text ALL; ReadXML matches the element by name and does not read
            ' the ID.
            w.WriteStartElement("StageActivations")
            w.WriteAttributeString("ID", "ALL")

            For I As Integer = 0 To IsActive.Count - 1
                w.WriteElementString("IsActive", IsActive(I))
            Next

            ' The first close ends StageActivations, the second ends the TrainTrackLoad element
            ' opened at the top.
            w.WriteEndElement() 'STAGE ACTIVATION
            w.WriteEndElement() 'TRAINTRACKLOAD


        End Sub
        ''' <summary>
        ''' Takes the child nodes of one TrainTrackLoad element. Trains and IsActive are emptied and
        ''' LoadFactorArema reset first, so the result depends only on the elements present; unknown
        ''' element names are ignored, and tracks and stage flags keep their file order.
        ''' </summary>
        Public Sub ReadXML(ByRef xL As XmlNodeList)

            Trains.Clear()
            IsActive.Clear()
            LoadFactorArema = 1.5
            ' The loop variable x hides the field of the same name, so the field is reached as
            ' Me.x throughout this loop.
            For Each x As XmlNode In xL
                Select Case x.LocalName
                    Case "EL"
                        ' InnerText converts implicitly to the field's type; text that cannot
                        ' convert raises an InvalidCastException out of this method.
                        EL = x.InnerText
                    Case "x"
                        Me.x = x.InnerText
                    Case "Name"
                        Name = x.InnerText
                    Case "HasEmbankment"
                        HasEmbankment = x.InnerText
                    Case "Embank_TopWidth"
                        Embank_TopWidth = x.InnerText
                    Case "Embank_SlopeHtoV"
                        Embank_SlopeHtoV = x.InnerText
                    Case "gammaBallast"
                        Me.gammaBallast = x.InnerText
                    Case "TrainLoadType"
                        Me.TrainLoadType = x.InnerText
                    Case "EmbankmentLoadType"
                        Me.EmbankmentLoadType = x.InnerText
                    Case "TrainTracks"
                        ' A new TrainTracks per element, so each TrainTracks element becomes its
                        ' own object in Trains.
                        Dim TT As New TrainTracks()
                        TT.ReadFromXML(x.ChildNodes)
                        Trains.Add(TT)
                    Case "StageActivations"
                        ' Only IsActive children count; each appends one stage flag in file order.
                        For Each Gx As XmlNode In x.ChildNodes
                            Select Case Gx.LocalName
                                Case "IsActive"
                                    Dim ISA As Boolean = Gx.InnerText
                                    IsActive.Add(ISA)
                            End Select
                        Next
                    Case "LoadFactorArema"
                        Me.LoadFactorArema = x.InnerText
                    Case "EmbankTrain_DistributeToBase"
                        EmbankTrain_DistributeToBase = x.InnerText
                End Select
            Next


        End Sub

        ''' <summary>
        ''' Creates a new TrainTrackLoad and assigns it to the caller's variable through ByRef, so
        ''' the object T held before is left untouched. Stage flags and tracks are copied one by
        ''' one; EmbankBasePT and DetectPath keep the new instance's defaults.
        ''' </summary>
        Public Sub CopyTo(ByRef T As TrainTrackLoad)
            T = New TrainTrackLoad
            T.EL = EL
            T.x = x
            T.HasEmbankment = HasEmbankment
            T.gammaBallast = gammaBallast
            T.Embank_SlopeHtoV = Embank_SlopeHtoV
            T.Embank_TopWidth = Embank_TopWidth
            T.EmbankmentLoadType = EmbankmentLoadType
            T.TrainLoadType = TrainLoadType
            T.LoadFactorArema = LoadFactorArema
            T.EmbankTrain_DistributeToBase = EmbankTrain_DistributeToBase
            T.Trains.Clear()
            T.IsActive.Clear()
            For J As Integer = 0 To IsActive.Count - 1
                Dim JA As Boolean = IsActive(J)
                T.IsActive.Add(JA)
            Next
            For II As Integer = 0 To Trains.Count - 1
                ' TrainTracks.CopyTo replaces ITT with its own new instance, so each copied track
                ' is independent of the source track.
                Dim ITT As New TrainTracks
                Trains(II).CopyTo(ITT)
                T.Trains.Add(ITT)
            Next
            T.Name = Name

        End Sub
        ''' <summary>
        ''' Applies the E80 preset to every track, each converting its own units; with no tracks it
        ''' returns at once.
        ''' </summary>
        Public Sub SetE80(ByRef MyI As ProjectInformation)
            If Trains.Count = 0 Then Exit Sub
            For I As Integer = 0 To Trains.Count - 1
                Trains(I).SetE80(MyI)
            Next
        End Sub

        Public Sub SetCTAnormal(ByRef MyI As ProjectInformation)
            If Trains.Count = 0 Then Exit Sub
            For I As Integer = 0 To Trains.Count - 1
                Trains(I).SetCTA_Normal(MyI)
            Next
        End Sub

        Public Sub SetCTA_Crane(ByRef MyI As ProjectInformation)
            If Trains.Count = 0 Then Exit Sub
            For I As Integer = 0 To Trains.Count - 1
                Trains(I).SetCTA_Crane(MyI)
            Next
        End Sub
        ''' <summary>
        ''' Scales lengths by U.L and ballast unit weight by U.g, rounding to U.rL and U.rg decimals
        ''' only when DoRound is set; each track then converts its own x, w and F with the same U.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Embank_TopWidth *= U.L
            gammaBallast *= U.g
            EL *= U.L
            x *= U.L

            If DoRound Then
                Embank_TopWidth = Math.Round(Embank_TopWidth, U.rL)
                gammaBallast = Math.Round(gammaBallast, U.rg)
                EL = Math.Round(EL, U.rL)
                Me.x = Math.Round(Me.x, U.rL)
            End If

            For Each T As TrainTracks In Trains
                T.ModifyUnits(U, DoRound)
            Next
        End Sub

        ''' <summary>
        ''' Returns two entries per track, left edge then right edge, in track order. A relative
        ''' track is offset by the load's x: with Me.x = 10 and a track at -5.5 of width 5 it adds 2
        ''' and 7. No tracks gives an empty list.
        ''' </summary>
        Public Function GetListOfTrackPositions() As List(Of Double)
            Dim L As New List(Of Double)
            If Trains.Count = 0 Then Return L
            For I As Integer = 0 To Trains.Count - 1
                If Trains(I).xIsAbsolute Then
                    L.Add(Trains(I).x - Trains(I).w / 2)
                    L.Add(Trains(I).x + Trains(I).w / 2)
                Else
                    L.Add(Me.x + Trains(I).x - Trains(I).w / 2)
                    L.Add(Me.x + Trains(I).x + Trains(I).w / 2)
                End If

            Next

            Return L
        End Function


        'Stages________________________________________
        Public Sub SetNumberOfStages(ByRef nST As Integer, Optional InitState As Boolean = False)
            ' Replaces the flags with nST + 1 entries, stages 0 through nST, all set to InitState.
            Me.IsActive.Clear()
            For I As Integer = 0 To nST
                Me.IsActive.Add(InitState)
            Next
        End Sub
        ''' <summary>
        ''' Sets stage MyN and every later stage active; a MyN at or past IsActive.Count changes
        ''' nothing.
        ''' </summary>
        Public Sub ActivateFrom(ByRef MyN As Integer)
            For I As Integer = MyN To Me.IsActive.Count - 1
                Me.IsActive(I) = True
            Next
        End Sub
        ''' <summary>
        ''' Sets stage MyN and every later stage inactive; a MyN at or past IsActive.Count changes
        ''' nothing.
        ''' </summary>
        Public Sub DeActivateFrom(ByRef MyN As Integer)
            For I As Integer = MyN To Me.IsActive.Count - 1
                Me.IsActive(I) = False
            Next
        End Sub
        ''' <summary>
        ''' Sets stages 0 through MyN inclusive active; MyN must be below IsActive.Count or the
        ''' indexer throws.
        ''' </summary>
        Public Sub ActivateTo(ByRef MyN As Integer)
            For I As Integer = 0 To MyN
                Me.IsActive(I) = True
            Next
        End Sub
        ''' <summary>
        ''' Sets stages 0 through MyN inclusive inactive, with the same bound on MyN as ActivateTo.
        ''' </summary>
        Public Sub DeActivateTo(ByRef MyN As Integer)
            For I As Integer = 0 To MyN
                Me.IsActive(I) = False
            Next
        End Sub
        ''' <summary>
        ''' Appends a stage repeating the last stage's flag; the list must hold at least one flag.
        ''' </summary>
        Public Sub AddStage()
            Dim MyV As Boolean = Me.IsActive(Me.IsActive.Count - 1)
            Me.IsActive.Add(MyV)
        End Sub
        ''' <summary>
        ''' Calls AddStage on every load so all loads keep the same stage count.
        ''' </summary>
        Public Shared Sub AddStageForList(ByRef T As List(Of TrainTrackLoad))
            If T.Count = 0 Then Exit Sub
            For I As Integer = 0 To T.Count - 1
                T(I).AddStage()
            Next
        End Sub
        Public Sub DeleteStage(ByRef MyN As Integer)
            ' Later stages shift down by one index; MyN must be an existing index.
            Me.IsActive.RemoveAt(MyN)
        End Sub
        Public Sub InsertStage(ByRef MyN As Integer)
            ' Inserts a copy of stage MyN's flag at MyN, so the old stage moves to MyN + 1 and
            ' both hold the same value; [False, True] with MyN = 1 becomes [False, True, True].
            Dim MyV As Boolean = IsActive(MyN)
            Me.IsActive.Insert(MyN, MyV)
        End Sub
        ''' <summary>
        ''' Inserts the stage at the same index in every load so stage numbers stay aligned across
        ''' loads.
        ''' </summary>
        Public Shared Sub InsertStageForList(ByRef T As List(Of TrainTrackLoad), ByRef MyN As Integer)
            If T.Count = 0 Then Exit Sub
            For I As Integer = 0 To T.Count - 1
                T(I).InsertStage(MyN)
            Next
        End Sub

        '''''Embankment Base Types
        Public Shared Sub SetEmbankmentBasePTSallStagesAllTrains(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            ' Rebuilds the base outlines of every load in the design section for all stages.
            If DS.Trains.Count = 0 Then Exit Sub
            For I As Integer = 0 To DS.Trains.Count - 1
                DS.Trains(I).SetEmbankmentBasePTSallStages(DS, P3)
            Next
        End Sub
        ''' <summary>
        ''' Recomputes EmbankBasePT for each stage of the design section, discarding previous
        ''' outlines.
        ''' </summary>
        Public Sub SetEmbankmentBasePTSallStages(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Dim ns As Integer = DS.GetNumberOfStages
            ' Slots for stages 0 through ns inclusive, ns + 1 entries.
            ReDim EmbankBasePT(ns)
            For I As Integer = 0 To ns
                Try
                    ' The entry is created before the search, so if FindEmbankmentBasePoints
                    ' throws, that stage keeps an outline with whatever points were added before
                    ' the failure, possibly none, and the loop continues with the next stage.
                    EmbankBasePT(I) = New TrainEmbBase
                    FindEmbankmentBasePoints(DS, I, EmbankBasePT(I).PT, P3)
                Catch ex As Exception

                End Try
            Next
        End Sub


        ''' <summary>
        ''' Appends to PTS, for stage MyN, the ground line under the embankment from left to right:
        ''' left toe, ground points between the toes, right toe, plus ground points below each crest
        ''' edge. Each toe is where a side slope cast from a crest edge at elevation EL meets the
        ''' ground or a wall's right surface; when the search finds no meeting point, a fallback
        ''' point is used instead.
        ''' </summary>
        Public Sub FindEmbankmentBasePoints(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef PTS As List(Of Dpoint), ByRef P3 As Project3D_Deep)

            Dim SrfcX() As Double, Srfc() As Double
            ' SrfcX and Srfc receive the stage's ground surface as parallel x and elevation
            ' arrays; the insertion loop below keeps PTS in x order only if SrfcX ascends.
            SlidingSurface.SetGroundSurfaceArray(MyN, DS, SrfcX, Srfc, True)

            ' DHDZ is vertical drop per horizontal unit: Embank_SlopeHtoV = 2 gives 0.5, so a
            ' crest 3 above flat ground meets it 6 out from the crest edge.
            Dim DHDZ As Double = 1 / Embank_SlopeHtoV
            Dim XLeft As Double = x - Embank_TopWidth / 2
            Dim Z = EL
            ' The walls found at the left crest x decide which surface the left slope is cast
            ' against; with none returned, LST_RES(0) throws at the first wall lookup and the
            ' caller's Try absorbs it.
            Dim LST_RES As List(Of Integer) = DS.ListOfWallsAtX(XLeft, MyN)
            Dim Pdum, Pdum1, PL, PR As Dpoint, I1, [IN] As Integer
            ' Exactly one wall: wall index 0 casts against the ground arrays, any other wall
            ' against that wall's right surface for this stage.
            If LST_RES.Count = 1 Then
                If LST_RES(0) = 0 Then

                    ' With the embankment center at or left of the wall, the line is cast with
                    ' +DHDZ and direction flag True, otherwise with -DHDZ and False; the other
                    ' branches use the same pairing.
                    If x <= DS.Staging(LST_RES(0)).MyWall.X Then
                        If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, DHDZ, PL.X, PL.Y, SrfcX, Srfc, True, I1, [IN]) Then
                            ' No meeting point found, so the left crest edge itself becomes the
                            ' left toe.
                            PL.X = XLeft
                            PL.Y = Z
                        End If
                    Else
                        If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, -DHDZ, PL.X, PL.Y, SrfcX, Srfc, False, I1, [IN]) Then
                            PL.X = XLeft
                            PL.Y = Z
                        End If
                    End If

                Else
                    Dim XR() As Double, ZR() As Double
                    ' XR and ZR receive this wall's right-side surface for the stage; if the slope
                    ' misses it, the first SurfaceR point becomes the toe.
                    DS.Staging(LST_RES(0)).S(MyN).GetRightSurfaceToArray(XR, ZR)
                    If x <= DS.Staging(LST_RES(0)).MyWall.X Then
                        If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, DHDZ, PL.X, PL.Y, XR, ZR, True, I1, [IN]) Then
                            PL.X = DS.Staging(LST_RES(0)).S(MyN).SurfaceR(0).X
                            PL.Y = DS.Staging(LST_RES(0)).S(MyN).SurfaceR(0).Y
                        End If
                    Else
                        If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, -DHDZ, PL.X, PL.Y, XR, ZR, False, I1, [IN]) Then
                            PL.X = DS.Staging(LST_RES(0)).S(MyN).SurfaceR(0).X
                            PL.Y = DS.Staging(LST_RES(0)).S(MyN).SurfaceR(0).Y
                        End If
                    End If
                End If
            Else
                ' Zero or several walls: the first listed wall's X picks the cast direction,
                ' against the ground arrays.
                If x <= DS.Staging(LST_RES(0)).MyWall.X Then
                    If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, DHDZ, PL.X, PL.Y, SrfcX, Srfc, True, I1, [IN]) Then
                        PL.X = XLeft
                        PL.Y = Z
                    End If
                Else
                    If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, -DHDZ, PL.X, PL.Y, SrfcX, Srfc, False, I1, [IN]) Then
                        PL.X = XLeft
                        PL.Y = Z
                    End If
                End If
            End If

            PTS.Add(PL)

            ' XLeft is reused for the right crest edge. The right slope is always cast with -DHDZ
            ' against the ground arrays; only the direction flag depends on which side of the
            ' first listed wall that edge lies.
            XLeft = x + Embank_TopWidth / 2
            Z = EL
            If XLeft > DS.Staging(LST_RES(0)).MyWall.X Then
                If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, -DHDZ, PR.X, PR.Y, SrfcX, Srfc, False, I1, [IN]) Then
                    PR.X = XLeft
                    PR.Y = Z
                End If

                PTS.Add(PR)
            Else
                If Not Find_Line_SurfaceIntersectionFromPoint(XLeft, Z, -DHDZ, PR.X, PR.Y, SrfcX, Srfc, True, I1, [IN]) Then
                    PR.X = XLeft
                    PR.Y = Z
                End If

                PTS.Add(PR)
            End If

            ' I9 = 1 places each ground point after the left toe and ahead of the right toe; the
            ' scan starts at I1 as left by the last intersection search and keeps only points
            ' strictly between the toes.
            Dim I9 As Integer = 1
            For I As Integer = I1 To SrfcX.GetUpperBound(0)
                If SrfcX(I) > PL.X And SrfcX(I) < PR.X Then
                    Pdum.X = SrfcX(I)
                    Pdum.Y = Srfc(I)
                    PTS.Insert(I9, Pdum)
                    I9 += 1
                End If
            Next
            ' PL is reused for the ground point below the left crest edge, with elevation from
            ' Y_SurfaceGeneral; it goes into the first gap it lies strictly inside, and is not
            ' added when it lands on an existing x or outside the outline.
            PL.X = x - Embank_TopWidth / 2
            PL.Y = Y_SurfaceGeneral(MyN, PL.X, DS, P3)
            For I As Integer = 0 To PTS.Count - 2
                If PL.X > PTS(I).X And PL.X < PTS(I + 1).X Then
                    PTS.Insert(I + 1, PL)
                    Exit For
                End If
            Next

            ' Same for the ground point below the right crest edge, searched in the list that now
            ' includes the left one.
            PR.X = x + Embank_TopWidth / 2
            PR.Y = Y_SurfaceGeneral(MyN, PR.X, DS, P3)
            For I As Integer = 0 To PTS.Count - 2
                If PR.X > PTS(I).X And PR.X < PTS(I + 1).X Then
                    PTS.Insert(I + 1, PR)
                    Exit For
                End If
            Next
        End Sub
        ''' <summary>
        ''' Elevation of the embankment surface at MyX for stage MyN, read from EmbankBasePT(MyN),
        ''' which must already be built. Left of the first outline point or right of the last, it
        ''' returns that point's ground elevation.
        ''' </summary>
        Public Function TopEmbankmentElevAtX(ByRef MyX As Double, ByRef MyN As Integer) As Double
            If MyX <= EmbankBasePT(MyN).PT(0).X Then
                Return EmbankBasePT(MyN).PT(0).Y
            End If
            Dim LastIndex As Integer = EmbankBasePT(MyN).PT.Count - 1
            If MyX >= EmbankBasePT(MyN).PT(LastIndex).X Then
                Return EmbankBasePT(MyN).PT(LastIndex).Y
            End If

            ' Builds the embankment surface above each outline point: EL between the crest edges,
            ' and outside them EL minus the horizontal distance to the nearer edge divided by
            ' Embank_SlopeHtoV. With EL = 100, x = 0, top width 20 and slope 2, a point at X = -14
            ' gets 100 - 4 / 2 = 98.
            Dim XPTS() As Double = New Double(LastIndex) {}
            Dim ZPTS() As Double = New Double(LastIndex) {}
            Dim XLeft As Double = x - Embank_TopWidth / 2
            Dim XRight As Double = x + Embank_TopWidth / 2
            Dim Z As Double
            For I As Integer = 0 To LastIndex
                XPTS(I) = EmbankBasePT(MyN).PT(I).X
                If EmbankBasePT(MyN).PT(I).X < XLeft Then
                    ZPTS(I) = Me.EL - (XLeft - EmbankBasePT(MyN).PT(I).X) / Embank_SlopeHtoV
                ElseIf EmbankBasePT(MyN).PT(I).X > XRight Then
                    ZPTS(I) = Me.EL - (EmbankBasePT(MyN).PT(I).X - XRight) / Embank_SlopeHtoV
                Else
                    ZPTS(I) = Me.EL
                End If
            Next

            ' Find_VALatX reads the value at MyX from these parallel arrays into Z.
            Find_VALatX(XPTS, ZPTS, MyX, Z, 0)

            Return Z

        End Function

        ''' <summary>
        ''' Writes the list under a TrainTrackLoads root into a tab-indented string; any exception
        ''' returns an empty string instead of propagating.
        ''' </summary>
        Public Shared Function writeTrainsToXMLString(ByRef T As List(Of TrainTrackLoad)) As String

            Dim stringWriter As New System.Text.StringBuilder
            Try
                Dim xmlWriterSettingsS As New XmlWriterSettings()
                xmlWriterSettingsS.Indent = True
                xmlWriterSettingsS.IndentChars = ChrW(9)
                xmlWriterSettingsS.Encoding = New UTF8Encoding


                Dim w As XmlWriter = XmlWriter.Create(stringWriter, xmlWriterSettingsS)
                WriteTrainsToXML(w, T, "TrainTrackLoads")
                ' Flush and Close push the buffered output into the StringBuilder before ToString
                ' reads it.
                w.Flush()
                w.Close()

            Catch ex As Exception
                Return ""
            End Try
            Return stringWriter.ToString
        End Function
        ''' <summary>
        ''' Parses xml and fills NH from its TrainTrackLoads root, returning False on any exception,
        ''' malformed XML included. When the root has another name, NH is left as it was and True is
        ''' returned.
        ''' </summary>
        Public Shared Function readTrainsXMLString(ByRef xml As String, ByRef NH As List(Of TrainTrackLoad)) As Boolean

            Try
                Dim r As XmlReader = XmlReader.Create(New StringReader(xml))
                Dim doc As New System.Xml.XmlDocument()
                doc.Load(r)
                ' The absolute path matches only a document root named TrainTrackLoads, so the
                ' loop runs at most once.
                Dim wn As System.Xml.XmlNodeList = doc.SelectNodes("/TrainTrackLoads")
                For Each x As Xml.XmlNode In wn
                    Dim NodeName As String = x.LocalName
                    Select Case NodeName
                        Case "TrainTrackLoads"
                            ReadTrainsFromXML(x, NH)
                    End Select
                Next
                r.Close()

            Catch ex As Exception
                Return False
            End Try


            Return True
        End Function

        ''' <summary>
        ''' Writes GENNAME as both element name and ID, a Number element with the count (-1 when the
        ''' list is Nothing), then each load with its zero-based index as ID.
        ''' </summary>
        Public Shared Sub WriteTrainsToXML(ByRef X As XmlWriter, ByRef T As List(Of TrainTrackLoad), ByRef GENNAME As String)
            X.WriteStartElement(GENNAME)
            X.WriteAttributeString("ID", GENNAME)
            Dim n As Integer = -1
            If T IsNot Nothing Then
                n = T.Count
                X.WriteElementString("Number", n)
                For I As Integer = 0 To n - 1
                    T(I).WriteToXML(X, I)
                Next
            Else
                X.WriteElementString("Number", n)
            End If
            X.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Clears H and adds one load per TrainTrackLoad child in file order; the list length
        ''' follows the children present, whatever Number holds.
        ''' </summary>
        Public Shared Sub ReadTrainsFromXML(ByRef xL As XmlNode, ByRef H As List(Of TrainTrackLoad))
            H.Clear()
            For Each x As XmlNode In xL.ChildNodes
                Select Case x.LocalName
                    Case "Number"
                        Dim N As Integer = x.InnerText
                    Case "TrainTrackLoad"
                        Dim T As New TrainTrackLoad
                        T.ReadXML(x.ChildNodes)
                        H.Add(T)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Same layout as SetDefaultCTADoubleTrackWithEmbankment but with a gap of 6 and with
        ''' HasEmbankment taken from OptSetEmbankment: left track CTA crane, right track CTA normal.
        ''' </summary>
        Public Sub SetCTADoubleTrackWithEmbankment(ByRef MyI As ProjectInformation, OptSetEmbankment As Boolean)
            Embank_SlopeHtoV = 2
            Embank_TopWidth = 20
            Trains.Clear()
            Dim TRACKSPACING As Double = 6
            Dim GAMMA_BALLAST As Double = 130
            '-----------Unit Conversion--------------
            If MyI.UnitSystem <> 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                Embank_TopWidth *= K.L
                Embank_TopWidth = Math.Round(Embank_TopWidth, K.rL)
                TRACKSPACING *= K.L
                TRACKSPACING = Math.Round(TRACKSPACING, K.rL)
                GAMMA_BALLAST *= K.g
                GAMMA_BALLAST = Math.Round(GAMMA_BALLAST, K.rg)
            End If
            '----------------------------------------
            Me.gammaBallast = GAMMA_BALLAST
            ''''LEFT TRACK
            Me.HasEmbankment = OptSetEmbankment
            Dim TT1 As TrainTracks = TrainTracks.E80(MyI)
            TT1.SetCTA_Crane(MyI)
            TT1.x = -TT1.w / 2 - TRACKSPACING / 2
            Trains.Add(TT1)
            '''RIGHT TRACK
            Dim TT2 As TrainTracks = TrainTracks.E80(MyI)
            TT2.SetCTA_Normal(MyI)
            TT2.x = TT1.w / 2 + TRACKSPACING / 2
            Trains.Add(TT2)

        End Sub
    End Class


    ''' <summary>
    ''' One track: two load edges at x plus and minus w / 2, force F on each edge, a designation
    ''' label, and TrainSectionTag naming the TrainSection outline drawn over it.
    ''' </summary>
    Public Class TrainTracks
        Public xIsAbsolute As Boolean 'if yes x, is absolite otherwise it is relative
        Public x As Double                       'DISTANCE FROM TRACK 1
        Public w As Double                       'TRACK WIDTH
        Public F As Double                       'AXIAL FORCE
        Public TrainSectionTag As String
        Public TrainDesignation As String
        ''' <summary>
        ''' Replaces the caller's variable, through ByRef, with a new TrainTracks holding the same
        ''' values.
        ''' </summary>
        Public Sub CopyTo(ByRef T As TrainTracks)
            T = New TrainTracks
            T.x = x
            T.xIsAbsolute = xIsAbsolute
            T.w = w
            T.F = F
            T.TrainSectionTag = TrainSectionTag
            T.TrainDesignation = TrainDesignation
        End Sub
        ''' <summary>
        ''' Every track is written with ID INFO; ReadFromXML matches child names and does not use
        ''' the ID.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter)
            w.WriteStartElement("TrainTracks")
            w.WriteAttributeString("ID", "INFO")
            w.WriteElementString("xIsAbsolute", xIsAbsolute)
            w.WriteElementString("x", x)
            w.WriteElementString("w", Me.w)
            w.WriteElementString("F", F)
            w.WriteElementString("TrainSectionTag", TrainSectionTag)
            w.WriteElementString("TrainDesignation", TrainDesignation)
            w.WriteEndElement()
        End Sub
        Public Sub ReadFromXML(ByRef xL As XmlNodeList)
            ' TrainDesignation starts as a single space, so a file without that element still
            ' gives a non-Nothing label for drawing.
            Me.TrainDesignation = " "
            For Each x As XmlNode In xL
                Select Case x.LocalName
                    Case "xIsAbsolute"
                        xIsAbsolute = x.InnerText
                    Case "x"
                        Me.x = x.InnerText
                    Case "w"
                        Me.w = x.InnerText
                    Case "F"
                        Me.F = x.InnerText
                    Case "TrainSectionTag"
                        Me.TrainSectionTag = x.InnerText
                    Case "TrainDesignation"
                        TrainDesignation = x.InnerText
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Preset values are for unit system 1; for systems above 1, ModifyUnits converts w and F,
        ''' and x while it is still 0, with rounding.
        ''' </summary>
        Public Shared Function E80(ByRef MyI As ProjectInformation) As TrainTracks
            Dim T As New TrainTracks
            T.w = 5
            T.F = 8
            T.TrainDesignation = "E80"

            If MyI.UnitSystem > 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                T.ModifyUnits(K, True)
            End If
            Return T
        End Function
        ''' <summary>
        ''' Resets w, F and the label to the E80 preset in place, converting through ModifyUnits for
        ''' unit systems above 1.
        ''' </summary>
        Public Sub SetE80(ByRef MyI As ProjectInformation)
            w = 5
            F = 8
            TrainDesignation = "E80"
            If MyI.UnitSystem > 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(K, True)
            End If
        End Sub
        Public Sub SetCTA_Normal(ByRef MyI As ProjectInformation)
            w = 5
            ' Same width as E80 but F = 2.36, converted from unit system 1 like the other presets.
            F = 2.36
            TrainDesignation = "CTA Normal"
            If MyI.UnitSystem > 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(K, True)
            End If
        End Sub
        Public Sub SetCTA_Crane(ByRef MyI As ProjectInformation)
            w = 5
            ' Same width as E80 but F = 2.86, converted from unit system 1 like the other presets.
            F = 2.86
            TrainDesignation = "CTA Crane"
            If MyI.UnitSystem > 1 Then
                Dim K As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(K, True)
            End If
        End Sub
        Public Sub SetSubwayTypical(ByRef MyI As ProjectInformation)
            w = 1.435
            F = 14
            TrainDesignation = "Subway Train"
            ' Base values here are in unit system 2 and are converted whenever the project uses
            ' any other system, while the E80 and CTA presets start from system 1.
            If MyI.UnitSystem <> 2 Then
                Dim K As UnitConversion = DetermineUnitConvertor(2, MyI.UnitSystem)
                ModifyUnits(K, True)
            End If
        End Sub
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            x *= U.L
            w *= U.L
            ' F is scaled by U.F / U.L, so it is handled as force per unit length, while x and w
            ' are plain lengths.
            F *= U.F / U.L

            ' Rounding uses U.rL decimals for lengths and U.rF for force, only when DoRound is
            ' set.
            If DoRound Then
                x = Math.Round(x, U.rL)
                w = Math.Round(w, U.rL)
                F = Math.Round(F, U.rF)
            End If
        End Sub
        ''' <summary>
        ''' Left and right edge of this track; a relative position is offset by xCL, an absolute one
        ''' ignores it. With xCL = 10, x = 5.5 and w = 5 it returns 13 and 18.
        ''' </summary>
        Public Function GetListOfTrackPositions(ByRef xCL As Double) As List(Of Double)

            Dim L As New List(Of Double)
            If xIsAbsolute Then
                L.Add(Me.x - Me.w / 2)
                L.Add(Me.x + w / 2)
            Else
                L.Add(xCL + Me.x - Me.w / 2)
                L.Add(xCL + Me.x + w / 2)
            End If
            Return L
        End Function


    End Class

    ''' <summary>
    ''' One stage's embankment base outline as an ordered point list, filled by
    ''' FindEmbankmentBasePoints.
    ''' </summary>
    Public Class TrainEmbBase

        Public PT As New List(Of Dpoint)
    End Class

    ''' <summary>
    ''' A named vehicle cross-section: PT holds the outline relative to the track center and the
    ''' reference elevation, generated by regenPoints from w1 (full width), H1, off1 (lift above the
    ''' reference) and the bottom and top fillet radii arcB and arcT.
    ''' </summary>
    Public Class TrainSection
        Public TAG As String
        Public PT As New List(Of Dpoint)
        Public Name As String ''A FRIENDLY NAME
        ''' <summary>
        ''' The field defaults equal the values set by SetATHENSstandard.
        ''' </summary>
        Public w1 As Double = 2.8
        Public H1 As Double = 3.75
        Public off1 As Double = 0.3
        Public arcB As Double = 0.5
        Public arcT As Double = 0.5
        ''' <summary>
        ''' Shared by all instances, and saved and restored with the section list, so tags generated
        ''' after a file is read continue past the counter stored in it.
        ''' </summary>
        Public Shared TrainSectionTagCounter As Integer = 0


        Public Sub New(Optional ByVal SetTag As Boolean = False)
            If SetTag Then TAG = GetNextTag()


        End Sub
        Public Shared Function GetNextTag() As String
            ' Increments first, so the first tag produced is TRAINSECT_1.
            TrainSectionTagCounter += 1
            Return "TRAINSECT_" & TrainSectionTagCounter
        End Function

        ''' <summary>
        ''' FULL CLONE WOULD GENERATE A NEW TAG IN THE PASIVE COLECTIONS LIKE SHELL INTERIOR CATIONS OR PLATE TO MATCH THE PRIMARY'S
        ''' </summary>
        ''' <param name="CopyTag"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone(ByVal CopyTag As Boolean) As TrainSection
            ' With CopyTag False the clone's TAG stays Nothing, because New runs without SetTag.
            ' Points are rebuilt as new Dpoint values, so changing the clone's list leaves the
            ' source's untouched.
            Dim C As New TrainSection
            If CopyTag Then C.TAG = TAG
            C.Name = Name
            C.w1 = w1
            C.H1 = H1
            C.off1 = off1
            C.arcB = arcB
            C.arcT = arcT

            For I As Integer = 0 To PT.Count - 1
                C.PT.Add(New Dpoint With {.X = PT(I).X, .Y = PT(I).Y})
            Next

            Return C
        End Function

        Public Sub SetUSstandard(ByRef MyU As Integer)
            ' Sets dimensions in unit system 1, builds the outline, then converts both if the
            ' project uses another system; regenPoints must run before ModifyUnits because
            ' ModifyUnits scales the existing points.
            Name = "Cooper E80"
            w1 = 10
            H1 = 15
            off1 = 1
            arcB = 2
            arcT = 2
            regenPoints()

            If MyU <> 1 Then
                Dim u As UnitConversion = DetermineUnitConvertor(1, MyU)
                ModifyUnits(u)
            End If
        End Sub
        Public Sub SetATHENSstandard(ByRef MyU As Integer)
            ' Same order as SetUSstandard, but with base values in unit system 2.
            Name = "Subway Train"
            w1 = 2.8
            H1 = 3.75
            off1 = 0.3
            arcB = 0.5
            arcT = 0.5
            regenPoints()
            If MyU <> 2 Then
                Dim u As UnitConversion = DetermineUnitConvertor(2, MyU)
                ModifyUnits(u)
            End If
        End Sub
        ''' <summary>
        ''' Traces the outline counter-clockwise from the bottom-right fillet: a quarter arc of
        ''' radius arcB up to the right side, the top-right and top-left arcs of radius arcT, then
        ''' down into the bottom-left arc, in steps of pi/8. That gives 19 points; the bottom edge
        ''' comes from closing the figure back to the first point. With w1 = 2.8, off1 = 0.3 and
        ''' arcB = 0.5 the first point is (0.9, 0.3), and the top lies at off1 + H1.
        ''' </summary>
        Public Sub regenPoints()
            Dim PTS As New List(Of Dpoint)
            Dim P As Dpoint
            P.X = w1 / 2 - arcB
            P.Y = off1
            PTS.Add(P)
            For II As Integer = 1 To 3
                P.X = w1 / 2 - arcB + arcB * Math.Sin(II * 0.5 * Math.PI / 4)
                P.Y = off1 + arcB - arcB * Math.Cos(II * 0.5 * Math.PI / 4)
                PTS.Add(P)
            Next
            P.X = w1 / 2
            P.Y = off1 + arcB
            PTS.Add(P)
            For II As Integer = 0 To 4
                P.X = w1 / 2 - arcT + arcT * Math.Cos(II * 0.5 * Math.PI / 4)
                P.Y = off1 + H1 - arcT + arcT * Math.Sin(II * 0.5 * Math.PI / 4)
                PTS.Add(P)
            Next
            For II As Integer = 0 To 4
                P.X = -w1 / 2 + arcT - arcT * Math.Sin(II * 0.5 * Math.PI / 4)
                P.Y = off1 + H1 - arcT + arcT * Math.Cos(II * 0.5 * Math.PI / 4)
                PTS.Add(P)
            Next
            For II As Integer = 0 To 3
                P.X = -w1 / 2 + arcB - arcB * Math.Cos(II * 0.5 * Math.PI / 4)
                P.Y = off1 + arcB - arcB * Math.Sin(II * 0.5 * Math.PI / 4)
                PTS.Add(P)
            Next
            Dim LST As Integer = PTS.Count - 1
            ' PT is cleared and refilled only after all points are computed.
            PT.Clear()
            For I As Integer = 0 To LST
                PT.Add(New Dpoint With {.X = PTS(I).X, .Y = PTS(I).Y})
            Next


        End Sub
        ''' <summary>
        ''' Outline points scale by U.L without rounding; the dimension fields scale and then round
        ''' to 3 decimals, regardless of U's rounding digits.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion)

            For I As Integer = 0 To PT.Count - 1
                PT(I) = New Dpoint With {.X = PT(I).X * U.L, .Y = PT(I).Y * U.L}
            Next

            w1 *= U.L
            H1 *= U.L
            off1 *= U.L
            arcB *= U.L
            arcT *= U.L
            w1 = Math.Round(w1, 3)
            H1 = Math.Round(H1, 3)
            off1 = Math.Round(off1, 3)
            arcB = Math.Round(arcB, 3)
            arcT = Math.Round(arcT, 3)
        End Sub
        ''' <summary>
        ''' Returns the first section whose TAG equals MyTag, or Nothing; the drawing code skips the
        ''' outline when it gets Nothing.
        ''' </summary>
        Public Shared Function GetTrainSectionByTag(ByRef MyTag As String, ByRef TrainSections As List(Of TrainSection)) As TrainSection
            If TrainSections.Count = 0 Then Return Nothing
            For I As Integer = 0 To TrainSections.Count - 1
                If TrainSections(I).TAG = MyTag Then Return TrainSections(I)
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the first section whose Name equals MyName, or Nothing when no section has that
        ''' name.
        ''' </summary>
        Public Shared Function GetTrainSectionByName(ByRef MyName As String, ByRef TrainSections As List(Of TrainSection)) As TrainSection
            If TrainSections.Count = 0 Then Return Nothing
            For I As Integer = 0 To TrainSections.Count - 1
                If TrainSections(I).Name = MyName Then Return TrainSections(I)
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Replaces the list with the two presets, tagged TRAINSEC_0 and TRAINSEC_1; those fixed
        ''' tags use a different prefix from GetNextTag's TRAINSECT_, so a generated tag never
        ''' equals them.
        ''' </summary>
        Public Shared Sub SetDefaultTrainSections(ByRef TrainSections As List(Of TrainSection), ByRef MyI As ProjectInformation)
            TrainSections.Clear()
            If TrainSections.Count = 0 Then
                Dim T As New TrainSection(False)
                T.SetUSstandard(MyI.UnitSystem)
                T.TAG = "TRAINSEC_0"
                TrainSections.Add(T)

                Dim TH As New TrainSection(False)
                TH.SetATHENSstandard(MyI.UnitSystem)
                TH.TAG = "TRAINSEC_1"
                TrainSections.Add(TH)

            End If

        End Sub

        ''' <summary>
        ''' Writes the shared tag counter first, then each section with its zero-based index as ID.
        ''' </summary>
        Public Shared Sub WriteListToXML(ByRef w As XmlWriter, ByRef L As List(Of TrainSection), ByRef GENNAME As String, ByRef ID As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TrainSectionTagCounter", TrainSectionTagCounter)

            Dim I As Integer = -1
            For Each s As TrainSection In L
                I += 1
                s.WriteToXML(w, I)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears L, restores the shared tag counter and appends the sections in file order.
        ''' </summary>
        Public Shared Sub ReadListFromXML(ByRef x As XmlNodeList, ByRef L As List(Of TrainSection))
            L.Clear()
            For Each Vx As XmlNode In x
                Select Case Vx.LocalName
                    Case "TrainSectionTagCounter"
                        TrainSectionTagCounter = Vx.InnerText
                    Case "TrainSection"
                        Dim T As New TrainSection(False)
                        T.ReadFromXML(Vx.ChildNodes)
                        L.Add(T)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' The point list goes through WriteDpointListToXML under the name PT; the dimension fields
        ''' are written after it and read back by name, so their order does not matter.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("TrainSection")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("TAG", TAG)
            WriteDpointListToXML(w, Me.PT, "PT", "List")
            w.WriteElementString("w1", w1)
            w.WriteElementString("H1", H1)
            w.WriteElementString("off1", off1)
            w.WriteElementString("arcB", arcB)
            w.WriteElementString("arcT", arcT)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads into this instance; fields with no matching element keep their current values,
        ''' which for a new instance are the class defaults.
        ''' </summary>
        Public Sub ReadFromXML(ByRef x As XmlNodeList)
            For Each xx As XmlNode In x
                Select Case xx.LocalName
                    Case "Name"
                        Name = xx.InnerText
                    Case "TAG"
                        TAG = xx.InnerText
                    Case "PT"
                        ReadDpointListFromXML(xx, PT)
                    Case "w1"
                        w1 = xx.InnerText
                    Case "H1"
                        H1 = xx.InnerText
                    Case "off1"
                        off1 = xx.InnerText
                    Case "arcB"
                        arcB = xx.InnerText
                    Case "arcT"
                        arcT = xx.InnerText


                End Select
            Next
        End Sub
    End Class


    ''' <summary>
    ''' Draws train loads on a Graphics surface. A world x maps to Xo + (x - Xmin) times ScaleX and
    ''' an elevation y to Yo + (Ymax - y) times ScaleY, so screen y grows as elevation falls.
    ''' </summary>
    Public Class TrainTrackDrawing
        ''' <summary>
        ''' DRAWS LEADER 
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub Draw2DDS(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyN1 As Integer, ByRef DS As DesignSection, ByRef SCLLOAD As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef TrainSections As List(Of TrainSection), ByRef P3 As Project3D_Deep)
            ' Each load is drawn inside its own Try, so an exception in one load skips only that
            ' load.
            If DS.Trains.Count <= 0 Then Exit Sub
            For J As Integer = 0 To DS.Trains.Count - 1
                Try
                    Draw2D(g, MyG, MyN1, DS, DS.Trains(J), SCLLOAD, Xo, Yo, TrainSections, P3)

                Catch ex As Exception
                End Try
            Next
        End Sub
        Public Shared Sub Draw2D(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyN1 As Integer, ByRef DS As DesignSection, ByRef T As TrainTrackLoad, ByRef SCLLOAD As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef TrainSections As List(Of TrainSection), ByRef P3 As Project3D_Deep)
            ' Clamps the stage to the last flag: MyN1 = 5 with three flags draws stage 2. An empty
            ' IsActive gives -1, and the next line then throws.
            Dim N As Integer = Math.Min(MyN1, T.IsActive.Count - 1)
            Dim MyPen As New Pen(Color.Gray, 1)
            Dim MyPendet As New Pen(Color.Gray, 1)
            ' Active stages draw in solid black, inactive ones in gray dashed lines.
            If T.IsActive(N) Then
                MyPen.Color = Color.Black
                MyPendet.Color = Color.Black
            Else
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
                MyPendet.DashStyle = Drawing2D.DashStyle.Dash
            End If

            Dim grp As New System.Drawing.Drawing2D.GraphicsPath
            ' DetectPath.GRP is replaced on every draw and then collects the embankment outline
            ' and the train section outlines drawn below.
            T.DetectPath.GRP = New Drawing2D.GraphicsPath
            Dim I As Integer

            If T.HasEmbankment Then
                ' The polygon is the base outline, then the right crest, then the left crest; lof
                ' + 1 slots hold Count + 2 points, and CloseFigure joins the left crest back to
                ' the left toe. EmbankBasePT(N) must be built for stage N.
                Dim lof As Integer = T.EmbankBasePT(N).PT.Count + 1
                Dim P(lof) As PointF
                Dim dum As PointF, Z As Double
                For I = 0 To T.EmbankBasePT(N).PT.Count - 1
                    P(I).X = Xo + (T.EmbankBasePT(N).PT(I).X - MyG.Xmin) * MyG.ScaleX
                    P(I).Y = Yo + (MyG.Ymax - T.EmbankBasePT(N).PT(I).Y) * MyG.ScaleY
                Next

                I = lof - 1
                P(I).X = Xo + (T.x + T.Embank_TopWidth / 2 - MyG.Xmin) * MyG.ScaleX
                P(I).Y = Yo + (MyG.Ymax - T.EL) * MyG.ScaleY

                I = lof
                P(I).X = Xo + (T.x - T.Embank_TopWidth / 2 - MyG.Xmin) * MyG.ScaleX
                P(I).Y = Yo + (MyG.Ymax - T.EL) * MyG.ScaleY


                grp.AddLines(P)
                grp.CloseFigure()
                ' Only active stages get the hatch fill; the outline is drawn either way.
                If T.IsActive(N) Then
                    Dim hb As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Weave, Color.LightGray)
                    g.FillPath(hb, grp)
                    hb.Dispose()
                End If
                g.DrawPath(MyPen, grp)
                T.DetectPath.GRP.AddPath(grp, False)
            End If
            grp.Dispose()
            ' For active stages the load leaders switch to a red pen 2 wide; inactive ones keep
            ' the gray dashed pen.
            If T.IsActive(N) Then
                MyPen.Color = Color.Red
                MyPen.Width = 2
            End If
            'Draw Piramids-----------------------------------
            If T.Trains.Count <= 0 Then
                MyPen.Dispose()
                MyPendet.Dispose()
                Exit Sub
            End If
            Dim Xpv As Integer, Ypv As Integer

            ' With an embankment every leader starts at the crest elevation EL; without one, each
            ' leader starts at the ground under its own edge.
            If T.HasEmbankment Then
                Dim Z As Double = T.EL
                Ypv = Yo + (MyG.Ymax - Z) * MyG.ScaleY

                For II As Integer = 0 To T.Trains.Count - 1
                    Dim LA As List(Of Double) = T.Trains(II).GetListOfTrackPositions(T.x)

                    Dim Ti As Double

                    Dim TS As TrainSection = TrainSection.GetTrainSectionByTag(T.Trains(II).TrainSectionTag, TrainSections)
                    If TS IsNot Nothing Then
                        ' The outline is centered on the midpoint of the track's two edges and
                        ' sits at EL.
                        DrawTrainSectionAtXY(g, MyG, TS, 0.5 * (LA(0) + LA(1)), T.EL, Xo, Yo, MyPendet, T.DetectPath.GRP, T.Trains(II).TrainDesignation)

                    End If

                    For I = 0 To LA.Count - 1
                        Xpv = Xo + (LA(I) - MyG.Xmin) * MyG.ScaleX

                        ' One leader per edge, length F times SCLLOAD, at angle pi/2, labeled with
                        ' F rounded to the project's force decimals.
                        DrawLeaderTo(g, Xpv, Ypv, T.Trains(II).F * SCLLOAD, Math.PI / 2, 10, 0, Math.Round(T.Trains(II).F, DS.ProjectInfo.RoundF), MyPen, MyFontSmall, 0)
                    Next
                Next

            Else

                For II As Integer = 0 To T.Trains.Count - 1
                    Dim LA As List(Of Double) = T.Trains(II).GetListOfTrackPositions(T.x)

                    Dim Ti As Double
                    Dim TS As TrainSection = TrainSection.GetTrainSectionByTag(T.Trains(II).TrainSectionTag, TrainSections)

                    If TS IsNot Nothing Then
                        ' The outline sits on the ground surface found at the midpoint of the
                        ' track's two edges.
                        Ti = Y_SurfaceGeneral(MyN1, 0.5 * (LA(0) + LA(1)), DS, P3)
                        DrawTrainSectionAtXY(g, MyG, TS, 0.5 * (LA(0) + LA(1)), Ti, Xo, Yo, MyPendet, T.DetectPath.GRP, T.Trains(II).TrainDesignation)

                    End If
                    For I = 0 To LA.Count - 1
                        Xpv = Xo + (LA(I) - MyG.Xmin) * MyG.ScaleX
                        Ti = Y_SurfaceGeneral(MyN1, LA(I), DS, P3)
                        Ypv = Yo + (MyG.Ymax - Ti) * MyG.ScaleY
                        DrawLeaderTo(g, Xpv, Ypv, T.Trains(II).F * SCLLOAD, Math.PI / 2, 10, 0, Math.Round(T.Trains(II).F, DS.ProjectInfo.RoundF), MyPen, MyFontSmall, 0)
                    Next


                Next
            End If
            MyPen.Dispose()
            MyPendet.Dispose()

        End Sub
        ''' <summary>
        ''' Draws the trainsection at the specified points X>In Real Coordinates
        ''' </summary>
        ''' <param name="G"></param>
        ''' <param name="MyG"></param>
        ''' <param name="T"></param>
        ''' <param name="Xref"></param>
        ''' <param name="Yref"></param>
        ''' <param name="Xo"></param>
        ''' <param name="Yo"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawTrainSectionAtXY(ByRef G As Graphics, ByRef MyG As GraphSetting, ByRef T As TrainSection, ByRef Xref As Double, ByRef Yref As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen, ByRef MyGRPdet As Drawing2D.GraphicsPath, ByRef DES As String)
            ' Draws the outline closed, adds it to MyGRPdet and writes DES above it; a PT of
            ' Nothing draws nothing.
            If T.PT Is Nothing Then Exit Sub

            Dim GRP As New Drawing2D.GraphicsPath
            Dim LOF_C As Integer = T.PT.Count - 1
            Dim PC(LOF_C) As PointF, Xpv, YPVTOP As Integer
            For KC As Integer = 0 To LOF_C
                ' PT offsets are added to Xref and Yref before mapping, so the outline moves with
                ' the track.
                PC(KC).X = Xo + (Xref + T.PT(KC).X - MyG.Xmin) * MyG.ScaleX
                PC(KC).Y = Yo + (MyG.Ymax - (Yref + T.PT(KC).Y)) * MyG.ScaleY
            Next
            GRP.AddLines(PC)
            GRP.CloseFigure()
            G.DrawPath(MyPen, GRP)
            MyGRPdet.AddPath(GRP, False)

            ' The smallest screen y is the highest point of the outline; the label's top edge is
            ' placed there, centered on Xref by half its measured width.
            YPVTOP = PC(0).Y
            For I As Integer = 1 To LOF_C
                YPVTOP = Math.Min(YPVTOP, PC(I).Y)
            Next
            Xpv = Xo + (Xref - MyG.Xmin) * MyG.ScaleX - G.MeasureString(DES, MyFontSmall).Width / 2
            G.DrawString(DES, MyFontSmall, Brushes.Black, Xpv, YPVTOP)
            GRP.Dispose()
        End Sub

        ''' <summary>
        ''' Each holder draws its one track at its own elevation z, without consulting any ground
        ''' surface; the outline pen stays gray, and the load pen turns red and 2 wide for active
        ''' stages.
        ''' </summary>
        Public Shared Sub Draw2D_TrainStageHolder(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyN1 As Integer, ByRef MyI As ProjectInformation, ByRef TL As List(Of TrainStageHolder), ByRef SCLLOAD As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef TrainSections As List(Of TrainSection))
            If TL.Count = 0 Then Exit Sub
            Dim N As Integer = MyN1
            Dim MyPen As New Pen(Color.Gray, 1)
            Dim MyPendet As New Pen(Color.Gray, 1)
            For Each T As TrainStageHolder In TL
                T.DetectPath.GRP = New Drawing2D.GraphicsPath
                ' Stage clamped to the holder's last flag, as in Draw2D.
                N = Math.Min(MyN1, T.IsActive.Count - 1)

                If T.IsActive(N) Then
                    MyPen.Color = Color.Red
                    MyPen.Width = 2
                Else
                    MyPen.Color = Color.Gray
                    MyPen.Width = 1
                End If
                Dim Ti As Double
                Dim Xpv As Integer, Ypv As Integer
                Dim LA As List(Of Double) = T.T.GetListOfTrackPositions(T.x)
                Dim TS As TrainSection = TrainSection.GetTrainSectionByTag(T.T.TrainSectionTag, TrainSections)
                If TS IsNot Nothing Then
                    Ti = T.z
                    DrawTrainSectionAtXY(g, MyG, TS, 0.5 * (LA(0) + LA(1)), Ti, Xo, Yo, MyPendet, T.DetectPath.GRP, T.T.TrainDesignation)
                End If

                For II As Integer = 0 To LA.Count - 1
                    Xpv = Xo + (LA(II) - MyG.Xmin) * MyG.ScaleX
                    Ti = T.z
                    Ypv = Yo + (MyG.Ymax - Ti) * MyG.ScaleY
                    DrawLeaderTo(g, Xpv, Ypv, T.T.F * SCLLOAD, Math.PI / 2, 10, 0, Math.Round(T.T.F, MyI.RoundF), MyPen, MyFontSmall, 0)
                Next

            Next
            MyPen.Dispose()
            MyPendet.Dispose()
        End Sub

    End Class
    ''A COLECTION OF TRAIN LOADS AT CERTAIN ELEVATION
    Public Class TrainStageHolder
        ''' <summary>
        ''' The single track; its position is measured from the holder's x unless the track's
        ''' xIsAbsolute is set.
        ''' </summary>
        Public T As New TrainTracks
        Public z As Double               'ELEVATION OF THE TRAIN LOADS THIS SECTION DOES NOT HAVE SUPPORT REACTIONS
        Public x As Double
        Public IsActive As New List(Of Boolean)
        ''' <summary>
        ''' Not saved; Draw2D_TrainStageHolder replaces its path on every draw.
        ''' </summary>
        Public DetectPath As New DetectionPath
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Writes each holder with its zero-based index as ID under a GENNAME element carrying the
        ''' given ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of TrainStageHolder), ByRef ID As String, Optional GENNAME As String = "TrainStageHolderList")


            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim I As Integer = -1
            For Each D As TrainStageHolder In L
                I += 1
                D.WriteToXML(w, I, "TrainStageHolder")
            Next

            w.WriteEndElement()

        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of TrainStageHolder))


            ' L is replaced with a new list through ByRef, so other references to the old list
            ' keep their content.
            L = New List(Of TrainStageHolder)
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "TrainStageHolder"
                        Dim P As New TrainStageHolder
                        P.ReadXML(x.ChildNodes)
                        L.Add(P)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Writes z, x, the TrainTracks element, then the flags through WriteBooleanListToXML;
        ''' ReadXML matches by name, so the order is not required.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "TrainStageHolder")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("z", z)
            w.WriteElementString("x", x)
            Me.T.WriteToXML(w)
            WriteBooleanListToXML(w, "IsActive", IsActive, "IsActive")

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads into the existing T field by field, so values with no element keep those of the
        ''' current track.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "TrainTracks"

                        Me.T.ReadFromXML(x.ChildNodes)

                    Case "z"
                        Me.z = x.InnerText
                    Case "x"
                        Me.x = x.InnerText

                    Case "IsActive"
                        ReadBooleanListFromXML(x, IsActive)

                End Select

            Next
        End Sub

        ''' <summary>
        ''' x and z scale as lengths; the track converts and rounds its own values with the same U
        ''' and DoRound.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean)
            x *= u.L
            z *= u.L
            T.ModifyUnits(u, DoRound)

            If DoRound Then
                x = Math.Round(x, u.rL)
                z = Math.Round(z, u.rL)
            End If



        End Sub

        ''' <summary>
        ''' Copies T through CopyTo and the stage flags by value, and leaves the clone's DetectPath
        ''' new.
        ''' </summary>
        Public Function Clone() As TrainStageHolder
            Dim C As New TrainStageHolder
            Me.T.CopyTo(C.T)
            C.z = z
            C.x = x
            C.IsActive.AddRange(IsActive)
            Return C
        End Function

        ''' <summary>
        ''' Resizes the flags to nST + 1 entries. Growing copies the last flag only when n &gt; 0,
        ''' meaning at least two flags exist, so [True] with nST = 2 becomes [True, False, False];
        ''' shrinking removes from the end.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)

            Dim n As Integer = IsActive.Count - 1
            If n < nST Then
                Dim LA As Boolean = False
                If n > 0 Then LA = IsActive(n)
                For I As Integer = n + 1 To nST
                    IsActive.Add(LA)
                Next
            ElseIf n > nST Then
                For I As Integer = n To nST + 1 Step -1
                    IsActive.RemoveAt(I)
                Next

            End If

        End Sub
        ''' <summary>
        ''' Appends a copy of the last flag, or False when the list is empty.
        ''' </summary>
        Public Sub AddStage()
            If IsActive.Count > 0 Then
                Dim N As Integer = IsActive.Count - 1
                IsActive.Add(IsActive(N))
            Else
                IsActive.Add(False)
            End If
        End Sub
        ''' <summary>
        ''' An index outside the list raises an exception that the empty Catch absorbs, so the flags
        ''' stay unchanged.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            Try
                IsActive.RemoveAt(MyN)
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Module
