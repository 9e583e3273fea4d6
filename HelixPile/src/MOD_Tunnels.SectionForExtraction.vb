' Holds a tunnel excavation section made of an outer extraction perimeter, a list of cut
' perimeters and an optional lining centre line, and applies every load, copy and geometric change
' to all three together. Stage sequencing writes ItemStageProperties events into each perimeter's
' StageProperties, either as a fixed pattern (excavate, cut, line) or by replaying the per-stage
' active flags of TunnelModelRegion templates. The stage counter nSTART is passed ByRef through
' these calls and advanced as stages are used, so a caller can chain several sections on one
' counter. ExtractionPerimeter wraps one PerimeterLine3D with a tag and its stage events, and
' handles its own XML round trip, unit conversion and elevation queries. Shared helpers clone,
' filter and sort lists of sections by outer centroid elevation and find the highest stage number
' used.
Imports HelixPile.ModMain
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports Net = MathNet.Numerics
Imports System.Xml
Imports System.Math

Imports HelixPile.Mod_Math
Imports MathNet.Spatial.Euclidean
Imports MathNet.Numerics.Interpolation
Imports MathNet.Numerics.Tests.InterpolationTests
Imports MathNet.Spatial.Units
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu
Imports MathNet.Numerics.RootFinding
Partial Module MOD_Tunnels


    Partial Public Class SectionForExtraction

        ''' <summary>
        ''' Rebuilds the section from XML child nodes; outer is replaced and Cuts emptied first, so
        ''' reading twice does not accumulate cuts, while Name, Type and the other scalars keep
        ''' their old values when their node is absent.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)

            outer = New ExtractionPerimeter
            Cuts.Clear()
            ' myVER stays 0 until a MyVersion node is met, so MyVersion must precede OuterLine and
            ' CutLine in the node list; otherwise those lines are read with the legacy format.
            Dim myVER As Double = 0
            For Each ll As XmlNode In wl
                Select Case ll.LocalName
                    Case "Name" : Name = ll.InnerText
                    Case "Type" : Type = ll.InnerText
                    Case "MaxIndex" : MatIndex = ll.InnerText
                    Case "MyVersion" : myVER = ll.InnerText
                    Case "OuterLine"
                        ' Files at version 24.01 or lower store only the bare perimeter line,
                        ' which is read straight into PER and leaves StageProperties empty; newer
                        ' files store a full ExtractionPerimeter with tag and stage events.
                        If myVER <= 24.01 Then
                            outer.PER.ReadXML(ll)
                        Else
                            outer.ReadXML(ll.ChildNodes)
                        End If
                    Case "CutLine"
                        Dim cutX As New ExtractionPerimeter
                        If myVER <= 24.01 Then
                            cutX.PER.ReadXML(ll)
                            Cuts.Add(cutX)
                        Else
                            cutX.ReadXML(ll.ChildNodes)
                            Cuts.Add(cutX)
                        End If
                    Case "LiningSectionIndex"
                        ' The text is converted implicitly to the field's type, so non-numeric
                        ' content makes the assignment throw.
                        LiningSectionIndex = ll.InnerText

                    Case "LiningCenterLine"
                        LiningCenterLine = New PerimeterLine3D
                        LiningCenterLine.ReadXML(ll)


                End Select
            Next
        End Sub

        ''' <summary>
        ''' Deep-copies each section through Clone, so changes to the returned list's items never
        ''' reach the originals.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SectionForExtraction)) As List(Of SectionForExtraction)
            Dim out As New List(Of SectionForExtraction)
            For Each oo In L
                out.Add(oo.Clone)
            Next
            Return out
        End Function

        ''' <summary>
        ''' Builds an independent copy: outer and each cut are cloned with their stage events, and
        ''' LiningCenterLine stays Nothing in the copy when absent in the source.
        ''' </summary>
        Public Function Clone() As SectionForExtraction
            Dim out As New SectionForExtraction
            out.Name = Name
            out.Type = Type
            out.outer = outer.Clone
            out.LiningSectionIndex = LiningSectionIndex
            out.MatIndex = MatIndex
            For Each co In Cuts
                out.Cuts.Add(co.Clone)
            Next
            If Not LiningCenterLine Is Nothing Then
                out.LiningCenterLine = PerimeterLine3D.Clone(LiningCenterLine)
            End If

            Return out
        End Function

        ''' <summary>
        ''' Translates outer, every cut and the lining centre line by the same offsets, keeping
        ''' their relative layout.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)
            outer.PER.Transpose(DX, DY, DZ)
            If Not LiningCenterLine Is Nothing Then LiningCenterLine.Transpose(DX, DY, DZ)
            For Each cu In Cuts
                cu.PER.Transpose(DX, DY, DZ)
            Next
        End Sub



        ''' <summary>
        ''' Applies the same projection to outer, cuts and lining line about the shared NodeREF, so
        ''' the parts stay aligned.
        ''' </summary>
        Public Sub ProjectToDirectionAngle(AngleRAD As Double, ByRef NodeREF As Node3D)
            outer.ProjectToDirectionAngle(AngleRAD, NodeREF)
            For Each c In Cuts
                c.ProjectToDirectionAngle(AngleRAD, NodeREF)
            Next
            If Not LiningCenterLine Is Nothing Then LiningCenterLine.ProjectToDirectionAngle(AngleRAD, NodeREF)
        End Sub

        ''' <summary>
        ''' Mx and Mz are factors about NodeREF; RotateAndScaleToDirection calls this with Mz = 1 to
        ''' stretch only horizontally.
        ''' </summary>
        Public Sub Resize(ByRef Mx As Double, ByRef Mz As Double, ByRef NodeREF As Node3D)
            outer.Resize(Mx, Mz, NodeREF)
            For Each c In Cuts
                c.Resize(Mx, Mz, NodeREF)
            Next
            If Not LiningCenterLine Is Nothing Then LiningCenterLine.Resize(Mx, Mz, NodeREF)
        End Sub

        ''' <summary>
        ''' Appends stage events to outer and cuts starting at nSTART and leaves nSTART at the next
        ''' free stage; IncreaseNstageAtEND is used only in template mode.
        ''' </summary>
        Public Sub SetStageSequence(ByRef nSTART As Integer, SEQUENCE_MODE As Integer, SetInternalPressure As Boolean,
                                    InternalPress As Double,
                                    ByRef UseVolLoss As Boolean, ByRef VolLoss As Double,
                                    IncreaseNstageAtEND As Integer, Optional TunInstallTemp As TunnelInstallTemplate = Nothing)
            Dim mD As Integer = SEQUENCE_MODE
            ' Mode 1 without a template falls back to mode 0; any mode other than 0 or 1 adds no
            ' events and leaves nSTART unchanged.
            If SEQUENCE_MODE = 1 Then
                If Not TunInstallTemp Is Nothing Then
                    mD = 1
                Else : mD = 0
                End If
            End If
            ' Mode 0 example with nSTART = 3: outer is excavated at stage 3 and nSTART becomes 4,
            ' every cut is excavated at stage 4 without advancing, the outer lining is activated
            ' at 4, and nSTART ends at 5.
            Select Case mD
                Case 0
                    '<@SEQ PER TUTTO IL GIRO DI PERIMETRO


                    Call AddExcavationStage(nSTART, outer, True, SetInternalPressure, InternalPress, UseVolLoss, VolLoss)
                    If Cuts.Count > 0 Then
                        For Each Cut In Cuts
                            Call AddExcavationStage(nSTART, Cut, False, False, 0, UseVolLoss, VolLoss)
                        Next

                    End If

                    Call AddOuterLiningActivation(nSTART, outer, True)
                Case 1


                    Call AddStagesFromTunnelInstallTemplate(nSTART, TunInstallTemp, IncreaseNstageAtEND)


            End Select
        End Sub


        ''' <summary>
        ''' Adds one event with StageActiveState 0 at stage nSTART, carrying internal pressure or
        ''' volume loss only when their flags are set; nSTART advances by one only if IncreaseStage
        ''' is True, letting callers place several events on one stage.
        ''' </summary>
        Public Sub AddExcavationStage(ByRef nSTART As Integer, ByRef e As ExtractionPerimeter, ByRef IncreaseStage As Boolean,
                                          OptAddInternalPressure As Boolean, InternalPressure As Double,
                                          ByRef UseVolLoss As Boolean, ByRef VolLoss As Double)
            Dim E1 As New ItemStageProperties
            E1.StageActiveState = 0
            E1.MyN = nSTART
            If OptAddInternalPressure = True Then
                E1.UseInternalPressure = True
                E1.InternalPressure = InternalPressure
            End If
            If UseVolLoss = True Then
                E1.UseVolumeLoss = True
                E1.VolumeLossPercent = VolLoss
            End If
            e.StageProperties.Add(E1)
            If IncreaseStage = True Then nSTART += 1

        End Sub
        ''' <summary>
        ''' Adds an event with StageActiveState 1 at nSTART, the same state value that
        ''' AddExcavationStage sets to 0; nSTART advances only if IncreaseStage is True.
        ''' </summary>
        Public Sub AddOuterLiningActivation(ByRef nSTART As Integer, ByRef e As ExtractionPerimeter, ByRef IncreaseStage As Boolean)
            Dim E1 As New ItemStageProperties
            E1.StageActiveState = 1
            E1.MyN = nSTART
            e.StageProperties.Add(E1)
            If IncreaseStage = True Then nSTART += 1

        End Sub
        ''' <summary>
        ''' Adds a state-0 event like AddExcavationStage but without pressure or volume-loss
        ''' settings; used when a non-cut perimeter turns inactive.
        ''' </summary>
        Public Sub AddOuterLiningInactive(ByRef nSTART As Integer, ByRef e As ExtractionPerimeter, ByRef IncreaseStage As Boolean)
            Dim E1 As New ItemStageProperties
            E1.StageActiveState = 0
            E1.MyN = nSTART
            e.StageProperties.Add(E1)
            If IncreaseStage = True Then nSTART += 1

        End Sub


        ''' <summary>
        ''' Replays every model region of the template onto this section, all starting from the same
        ''' stage window, because SetActivationStagesForExtractionPerimeter works on a local copy of
        ''' the counter and does not move nSTART.
        ''' </summary>
        Public Sub AddStagesFromTunnelInstallTemplate(ByRef nSTART As Integer, ByRef o As TunnelInstallTemplate, IncreaseNstageAtEnd As Integer)

            If o.T.Models IsNot Nothing AndAlso o.T.Models.Count > 0 Then
                Dim i As Integer = -1
                ' Stepped back by one because SetActivationStagesForExtractionPerimeter increments
                ' before its first stage, so template stage 0 lands on the original nSTART.
                nSTART -= 1

                For i = 0 To o.T.Models.Count - 1


                    Select Case o.T.Models(i).Type
                        ' Type 0 and 1 regions drive the outer perimeter as a lining (non-cut)
                        ' element: always for the first model, and for later models only when they
                        ' carry cuts.
                        Case 0, 1 : If i = 0 Then SetActivationStagesForExtractionPerimeter(o.T.Models(i), outer, nSTART, o.Nstages, False) Else If o.T.Models(i).Cuts.Count > 0 Then SetActivationStagesForExtractionPerimeter(o.T.Models(i), outer, nSTART, o.Nstages, False)
                        ' Type 3 and 2 regions drive the outer perimeter as an excavation (cut)
                        ' element, but only when the region has no cuts of its own.
                        Case 3 : If o.T.Models(i).Cuts.Count = 0 Then SetActivationStagesForExtractionPerimeter(o.T.Models(i), outer, nSTART, o.Nstages, True)
                        Case 2 : If o.T.Models(i).Cuts.Count = 0 Then SetActivationStagesForExtractionPerimeter(o.T.Models(i), outer, nSTART, o.Nstages, True)


                    End Select

                    ' Cut h of the model is mapped by position to this section's Cuts(h), so the
                    ' section is expected to hold at least as many cuts as each model region.
                    If Not o.T.Models(i).Cuts Is Nothing AndAlso o.T.Models(i).Cuts.Count > 0 Then
                        For h = 0 To o.T.Models(i).Cuts.Count - 1
                            SetActivationStagesForExtractionPerimeter(o.T.Models(i), Cuts(h), nSTART, o.Nstages, True)
                        Next

                    End If
                Next


                ' Net change is IncreaseNstageAtEnd - 1 because of the earlier decrement; for
                ' example nSTART = 5 and IncreaseNstageAtEnd = 4 leave nSTART at 8.
                nSTART += IncreaseNstageAtEnd

            End If
        End Sub

        ''' <summary>
        ''' Single-region form of the template replay: the outer perimeter and cuts follow only m,
        ''' using o just for its stage count; nothing happens and nSTART is untouched when m is
        ''' Nothing.
        ''' </summary>
        Public Sub AddStagesFromTunnelInstallTemplate(ByRef nSTART As Integer, ByRef o As TunnelInstallTemplate, IncreaseNstageAtEnd As Integer, ByRef m As TunnelModelRegion)

            If Not m Is Nothing Then
                nSTART -= 1

                Select Case m.Type
                    ' Unlike the list overload, a type 0 or 1 region always drives the outer
                    ' perimeter as lining, whether or not it has cuts.
                    Case 0, 1 : SetActivationStagesForExtractionPerimeter(m, outer, nSTART, o.Nstages, False)

                    Case 3 : If m.Cuts.Count = 0 Then SetActivationStagesForExtractionPerimeter(m, outer, nSTART, o.Nstages, True)
                    Case 2 : If m.Cuts.Count = 0 Then SetActivationStagesForExtractionPerimeter(m, outer, nSTART, o.Nstages, True)


                End Select

                If Not m.Cuts Is Nothing AndAlso m.Cuts.Count > 0 Then
                    For h = 0 To m.Cuts.Count - 1
                        SetActivationStagesForExtractionPerimeter(m, Cuts(h), nSTART, o.Nstages, True)
                    Next

                End If


                nSTART += IncreaseNstageAtEnd

            End If
        End Sub

        ''' <summary>
        ''' Turns the region's per-stage active flags into events on e, placing template stage i at
        ''' absolute stage nSTART + 1 + i; events are added only where the wanted state changes or
        ''' differs from the stage condition already recorded.
        ''' </summary>
        Public Sub SetActivationStagesForExtractionPerimeter(ByRef m As TunnelModelRegion, ByRef e As ExtractionPerimeter, ByRef nSTART As Integer, ByRef nSTMAX As Integer, ByRef IsCut As Boolean)
            ' One flag per template stage, nSTMAX of them; stX(i) True means the perimeter should
            ' be active at that stage.
            Dim stX As List(Of Boolean) = m.ReturnListOfStageActive(nSTMAX)
            ' Local copy of the counter: although nSTART is ByRef it is never modified here, so
            ' callers control the advance.
            Dim n0 As Integer = nSTART
            If e.StageProperties Is Nothing Then e.StageProperties = New List(Of ItemStageProperties)

            ' Cut perimeters only receive excavation (state 0) events on activation; turning
            ' inactive adds nothing, so they stay excavated.
            If IsCut Then
                Dim InjectPress As Boolean = False
                Dim InjectP_value As Double = 0.0
                Dim addVolLoss As Boolean = True
                Dim Vol_Loss_pdiam As Double = 0.0
                ' Example for a cut with nSTART = 4 and flags F, T, T, F and no prior events:
                ' stage 5 adds nothing, stage 6 adds an excavation, stage 7 sees the event just
                ' added, and stage 8 adds nothing.
                For i = 0 To stX.Count - 1

                    n0 += 1
                    '@< è il caso di vedere se per questo EXT esiste già una azione a questo stage
                    Dim q As ItemStageProperties = e.ReturnItemStageCondition(n0)
                    If q Is Nothing Then
                        '@< caso di extraction senza una azione a questo nSTAGE Specifico


                        If i = 0 Then ' cioè si tratta del primo STAGE NON CHE SIA il NSTART originale, perchè a partire da una definizione dello STAGE "NSTART" all'interno del processo di ricorsività NSTART può diventare il LCS+1 se elemento già esplorato
                            '@< deve essere attivo?
                            If stX(i) Then
                                '@< se è attivo, AGGIUNGO ATTIVAZIONE
                                Call AddExcavationStage(n0, e, False, InjectPress, Vol_Loss_pdiam, addVolLoss, InjectP_value)
                                '@< se non è attivo, NON SERVE AGGIUNGERE NESSUNA AZIONE
                            End If


                        Else

                            If stX(i) = True Then

                                If stX(i - 1) = False Then


                                    Call AddExcavationStage(n0, e, False, InjectPress, Vol_Loss_pdiam, addVolLoss, InjectP_value)


                                Else
                                    '@< Era attivo anche lo stage precedente quindi non serve aggiungere niente
                                End If
                            Else
                                If stX(i - 1) Then
                                    '@< scatta la inattivazione


                                Else
                                    '@< era inattivo anche prima quindi nessuna azione +

                                End If
                            End If


                        End If

                    Else
                        'caso in cui esiste già una definizione di stato a questo Nstage
                        If stX(i) <> q.ReturnIsActiveState(IsCut) Then
                            If stX(i) = True Then
                                '@< Se lo stage attuale è attivo ed era inattivo allora aggiungo evento di attivazione STAGE
                                Call AddExcavationStage(n0, e, False, InjectPress, Vol_Loss_pdiam, addVolLoss, InjectP_value)

                            Else
                                '@< se lo stage attuale è INATTIVO ED ERA ATTIVO allora NON SERVE AGGIUNGERE EVENTO DI INATTIVAZIONE SE VA INSTALLATO PER PICCHETTI SUCCESSIVI RIMUOVO YES CUT NEL DOC E COSI può funzionare anche quello, il resto lo fa il modello
                                '@< quando attivo sarà attivo perchè ho il comp tot esca altro ti mostra le sezioni lo  segmento attivo oppure la superfice attiva anche solo quella esterna per raivon


                            End If

                        End If

                    End If

                Next


            Else
                '@< CASO DI ELEMENTO NON DI TIPO CUT per cui sempre attivo nella sua parti di superficie non ferrata

                For i = 0 To stX.Count - 1

                    ' Non-cut perimeters follow the flags in both directions, getting an
                    ' activation event when turning on and an inactive event when turning off.
                    Dim stateX As Boolean = stX(i)
                    '@< EXT NON AVENDO MEZZA PERIMETRICO, ESAURISCE SEMPRE IL SUO RUOLO A CON LA INSTALLAZIONE DEL PRIMO ANELLO DI TUTTO IL GIRO DI SCAVO, PER CUI DAL SECONDO STAGE IN POI SARà SEMPRE INATTIVO, SALVO PER I CLAD UNI BULKHEAD RING ED EXIT CHE POSSONO ESSERE RIATTIVATI.
                    n0 += 1
                    '@< è il caso di vedere se per questo EXT esiste già una azione a questo stage
                    Dim q As ItemStageProperties = e.ReturnItemStageCondition(n0)
                    ' With no recorded condition, stage 0 needs an event only if active, and later
                    ' stages only where the flag differs from the previous one.
                    If q Is Nothing Then
                        '@< caso di extraction senza una azione a questo nSTAGE Specifico
                        If i = 0 Then ' cioè si tratta del primo STAGE NON CHE SIA il NSTART originale, perchè a partire da una definizione dello STAGE "NSTART" all'interno del processo di ricorsività NSTART può diventare il LCS+1 se elemento già esplorato
                            '@< deve essere attivo?
                            If stX(i) Then
                                '@< se è attivo, AGGIUNGO ATTIVAZIONE
                                Call AddOuterLiningActivation(n0, e, False)
                                '@< se non è attivo, NON SERVE AGGIUNGERE NESSUNA AZIONE
                            End If
                        Else

                            If stX(i) = True Then

                                If stX(i - 1) = False Then


                                    Call AddOuterLiningActivation(n0, e, False)

                                Else
                                    '@< Era attivo anche lo stage precedente quindi non serve aggiungere niente
                                End If
                            Else
                                ' Flag dropped from active to inactive, so an explicit state-0
                                ' event marks the lining as removed at this stage.
                                If stX(i - 1) Then
                                    '@< scatta la inattivazione

                                    Call AddOuterLiningInactive(n0, e, False)

                                Else
                                    '@< era inattivo anche prima quindi nessuna azione +

                                End If
                            End If


                        End If

                    Else
                        'caso in cui esiste già una definizione di stato a questo Nstage
                        If stX(i) <> q.ReturnIsActiveState(IsCut) Then
                            ' An existing condition disagreeing with the wanted state is replaced
                            ' by an event of the wanted state at this stage.
                            If stX(i) = True Then
                                '@< Se lo stage attuale è attivo ed era inattivo allora aggiungo evento di attivazione STAGE
                                Call AddOuterLiningActivation(n0, e, False)

                            Else
                                Call AddOuterLiningInactive(n0, e, False)

                            End If

                        End If

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Highest stage number used by any section of the list; 0 for an empty list.
        ''' </summary>
        Public Shared Function ReturnMaxNumberOfStages(ByRef L As List(Of SectionForExtraction)) As Integer
            Dim out As Integer = 0
            For Each oo In L
                out = Math.Max(out, oo.ReturnMaxNumberOfStages)
            Next
            Return out
        End Function

        Public Function ReturnMaxNumberOfStages() As Integer
            ' Highest MyN over the outer perimeter and all cuts, never below 0; a section with no
            ' events returns 0.
            Return Math.Max(Math.Max(0, outer.ReturnMaxNumberOfStages), ExtractionPerimeter.ReturnMaxNumberOfStages(Cuts))
        End Function

        ''' <summary>
        ''' Returns the sections whose Type is in MatchingTyps, as the same instances rather than
        ''' copies; unsorted output keeps the input order.
        ''' </summary>
        Public Shared Function ReturnListOfMatchingType(ByRef L As List(Of SectionForExtraction), ByRef MatchingTyps As List(Of Integer), OptSortElevations As Boolean) As List(Of SectionForExtraction)
            Dim out As New List(Of SectionForExtraction)
            If OptSortElevations = True Then


                ' ylist holds the outer centroid elevations parallel to out, kept in descending
                ' order so the highest section comes first.
                Dim ylist As New List(Of Double)

                For Each oo In L
                    If MatchingTyps.Contains(oo.Type) Then
                        Dim ta As Double
                        Dim tb As Double
                        Call Mod_Math.Region_Area_Centroid_XZ(
                                oo.outer.PER.PT, ta, tb)
                        If out.Count = 0 Then
                            out.Add(oo)
                            ylist.Add(tb)
                        Else
                            If ylist.Count = 1 Then
                                If tb > ylist(0) Then
                                    out.Insert(0, oo)
                                    ylist.Insert(0, tb)
                                Else
                                    out.Add(oo)
                                    ylist.Add(tb)
                                End If
                            Else
                                ' With two or more entries, a value at or above the top goes
                                ' first, one below the bottom goes last, and otherwise it is
                                ' inserted before the first entry it is not below; with ylist =
                                ' [5, 2] and tb = 3, i = 1 satisfies 3 < 5 and 3 >= 2, giving [5,
                                ' 3, 2].
                                Dim n0 As Integer = ylist.Count - 1
                                If tb >= ylist(0) Then
                                    out.Insert(0, oo)
                                    ylist.Insert(0, tb)
                                Else
                                    If tb < ylist(n0) Then
                                        out.Add(oo)
                                        ylist.Add(tb)
                                    Else
                                        For i = 1 To n0
                                            If tb < ylist(i - 1) And tb >= ylist(i) Then
                                                out.Insert(i, oo)
                                                ylist.Insert(i, tb)
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If


                        End If

                    End If
                Next
            Else
                For Each oo In L
                    If MatchingTyps.Contains(oo.Type) Then
                        out.Add(oo)

                    End If
                Next
            End If

            Return out
        End Function

        ''' <summary>
        ''' Returns the vertical coordinate of the outer perimeter's area centroid in the XZ plane,
        ''' the same value used to sort sections.
        ''' </summary>
        Public Function Return_OuterRegionCentroidElevation() As Double
            Dim Ax, Az As Double
            Call Mod_Math.Region_Area_Centroid_XZ(outer.PER.PT, Ax, Az)
            Return Az
        End Function

        ''' <summary>
        ''' Turns the whole section in plan so the outer perimeter faces AngleRAD, then optionally
        ''' stretches it horizontally.
        ''' </summary>
        Public Sub RotateAndScaleToDirection(ByVal AngleRAD As Double, ByRef mSCALE As Double, ByRef NodeREF As Node3D)
            ' The rotation is the difference between the target and the outer line's current plan
            ' angle, computed before anything turns; for a current angle of 0.5 rad and a target
            ' of 1.2 rad every part turns by 0.7 rad about NodeREF.
            Dim dALPHA As Double = AngleRAD - outer.PER.ReturnAngleXY
            outer.PER.RotateInPlan(dALPHA, NodeREF)
            For Each cut In Cuts
                cut.PER.RotateInPlan(dALPHA, NodeREF)
            Next
            If Not LiningCenterLine Is Nothing Then LiningCenterLine.RotateInPlan(dALPHA, NodeREF)

            ' Scales only the first axis, with Mz = 1 leaving the other unchanged; a scale of
            ' exactly 1 skips resizing.
            If mSCALE <> 1 Then Call Resize(mSCALE, 1, NodeREF)
        End Sub
    End Class

    Partial Public Class ExtractionPerimeter
        ''' <summary>
        ''' Geometry of this perimeter; FindMinElevation, FindMaxElevation and GeneratePointArrays
        ''' read its point list PT directly.
        ''' </summary>
        Public PER As New PerimeterLine3D
        Public TAG As String
        ''' <summary>
        ''' Stage events for this perimeter, each tagged with its stage number MyN; looked up
        ''' through ReturnItemStageCondition and scanned by ReturnMaxNumberOfStages.
        ''' </summary>
        Public StageProperties As New List(Of ItemStageProperties)

        ''' <summary>
        ''' Copies geometry and stage events into new objects so the clone can be moved or re-staged
        ''' independently.
        ''' </summary>
        Public Function Clone() As ExtractionPerimeter
            Dim out As New ExtractionPerimeter
            out.PER = PerimeterLine3D.Clone(PER)
            out.TAG = TAG
            out.StageProperties = ItemStageProperties.CloneList(StageProperties)

            Return out
        End Function

        ''' <summary>
        ''' Pressures are scaled by u.S and their vertical gradients by u.g; when DoRound is set
        ''' only the pressures, not the gradients, are rounded to u.rF + 1 decimals.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, DoRound As Boolean)
            Call PER.ModifyUnits(u, DoRound)
            For Each ss In StageProperties
                ss.InternalPressure *= u.S
                ss.facePressure *= u.S
                ss.InternalPressure_dp_dz *= u.g
                ss.facePressure_dp_dz *= u.g
            Next
            If DoRound = True Then
                For Each ss In StageProperties

                    ss.InternalPressure = Math.Round(ss.InternalPressure, u.rF + 1)
                    ss.facePressure = Math.Round(ss.facePressure, u.rF + 1)

                Next
            End If
        End Sub
        ''' <summary>
        ''' Element names TAG, PER and StageProperties written here match those ReadXML recognises,
        ''' so output reads back into an equal perimeter.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, ByRef GenName As String)
            w.WriteStartElement(GenName)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TAG", TAG)

            If Not PER Is Nothing Then PER.WriteToXML(w, "PER", "PERIM")
            If Not StageProperties Is Nothing Then ItemStageProperties.WriteXMLlist(w, StageProperties, "StageProperties")

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Stage events are cleared before reading so a reload does not duplicate them; PER is
        ''' replaced only when a PER node exists, and TAG keeps its old value if absent.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)

            StageProperties.Clear()

            For Each ll As XmlNode In wl
                Select Case ll.LocalName
                    Case "TAG" : TAG = ll.InnerText

                    Case "PER" : PER = New PerimeterLine3D : PER.ReadXML(ll)

                    Case "StageProperties"
                        ItemStageProperties.ReadXMLlist(ll.ChildNodes, StageProperties)

                End Select
            Next

        End Sub
        ''' <summary>
        ''' Only the perimeter line is scaled; stage events carry no geometry.
        ''' </summary>
        Public Sub Resize(ByRef mx As Double, ByRef mz As Double, ByRef NodeREF As Node3D)
            Call PER.Resize(mx, mz, NodeREF)

        End Sub
        Public Sub ProjectToDirectionAngle(AngleRAD As Double, ByRef NodeREF As Node3D)
            If Not PER Is Nothing Then
                PER.ProjectToDirectionAngle(AngleRAD, NodeREF)
            End If

        End Sub
        ''' <summary>
        ''' Highest MyN among this perimeter's events, or 0 when it has none.
        ''' </summary>
        Public Function ReturnMaxNumberOfStages() As Integer
            Dim out As Integer = 0
            For Each i In StageProperties
                out = Math.Max(i.MyN, out)
            Next
            Return out

        End Function
        Public Shared Function ReturnMaxNumberOfStages(ByRef L As List(Of ExtractionPerimeter)) As Integer
            Dim out As Integer = 0
            For Each e As ExtractionPerimeter In L
                out = Math.Max(out, e.ReturnMaxNumberOfStages)
            Next
            Return out
        End Function

        ''' <summary>
        ''' Lowest Z over the perimeter points; an empty perimeter returns 0 rather than throwing.
        ''' </summary>
        Public Function FindMinElevation() As Double
            Dim out As Double
            If PER.PT.Count = 0 Then
                out = 0
            Else
                out = PER.PT(0).Z
                For i = 0 To PER.PT.Count - 1
                    out = Math.Min(out, PER.PT(i).Z)
                Next
            End If
            Return out
        End Function
        ''' <summary>
        ''' Highest Z over the perimeter points, with the same 0 result for an empty perimeter.
        ''' </summary>
        Public Function FindMaxElevation() As Double
            Dim out As Double
            If PER.PT.Count = 0 Then
                out = 0
            Else
                out = PER.PT(0).Z
                For i = 0 To PER.PT.Count - 1
                    out = Math.Max(out, PER.PT(i).Z)
                Next
            End If
            Return out
        End Function
        ''' <summary>
        ''' Gives the stage condition in force at stage MyN, as the set-activation logic uses it to
        ''' decide whether an event is needed.
        ''' </summary>
        Public Function ReturnItemStageCondition(ByRef MyN As Integer) As ItemStageProperties
            Return ItemStageProperties.ReturnItemLastApplicableUpToStage(StageProperties, MyN)
        End Function
        ''' <summary>
        ''' Copies point coordinates into three parallel arrays of length PT.Count; an empty
        ''' perimeter gives n = -1 and zero-length arrays.
        ''' </summary>
        Public Sub GeneratePointArrays(ByRef x() As Double, ByRef y() As Double, ByRef z() As Double)
            Dim n As Integer = PER.PT.Count - 1
            ReDim x(n), y(n), z(n)
            For i = 0 To n
                x(i) = PER.PT(i).X
                y(i) = PER.PT(i).Y
                z(i) = PER.PT(i).Z
            Next
        End Sub

    End Class


End Module
