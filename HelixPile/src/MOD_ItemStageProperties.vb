''' <summary>
''' Holds per-stage property records for an element and answers which record governs a given stage.
''' Each record is tagged with a stage number MyN and carries optional settings, each behind its own
''' flag or mode: volume loss, face volume loss, internal and face pressure with a depth gradient,
''' activation state for the element and its lining, consolidation time, permeability and drainage.
''' Records live in lists that are deep-copied with CloneList, written to XML with WriteXMLlist and
''' read back with ReadXMLlist. The lookup functions scan a list for the record with the greatest
''' MyN not above the requested stage that also meets a condition, and the Return...Percentage and
''' ReturnPermeability wrappers fall back to a caller-supplied base value when no record qualifies.
''' </summary>
Module MOD_ItemStageProperties

''' <summary>
''' One record of settings that takes effect at stage MyN and stays in force for later stages until
''' a record with a higher qualifying MyN overrides it, as the lookup functions below resolve it.
''' </summary>
Public Class ItemStageProperties
    ''' <summary>
    ''' Stage number the record applies from; the lookups compare it against the requested stage and
    ''' against each other to find the latest applicable record.
    ''' </summary>
    Public MyN As Integer
    ''' <summary>
    ''' Values of StageActiveState and StageActiveState_Lining; the lookups treat any value of 0 or
    ''' above as defined, and only values above 0 as an activation.
    ''' </summary>
    Public Const StageActiveState_NotSpecified As Integer = -1
    Public Const StageActiveState_Inactive As Integer = 0
    Public Const StageActiveState_Active As Integer = 1
    ''' <summary>
    ''' Activation state of the lining, resolved separately from StageActiveState by the _lining
    ''' lookup.
    ''' </summary>
    Public StageActiveState_Lining As Integer = StageActiveState_NotSpecified
    Public StageActiveState As Integer = StageActiveState_NotSpecified 'as an integer to alloe for multipoe states, suc h as partially active, etc.
    Public UseVolumeLoss As Boolean
    Public VolumeLossPercent As Double
    Public VolumeLossPercent_start As Double
    Public UseInternalPressure As Boolean = False
    Public InternalPressure As Double = 0.0
    Public InternalPressure_dp_dz As Double = 0.0

    Public UseFaceVolumeLoss As Boolean
    Public FaceVolumeLossPercent As Double

    Public UsefacePressure As Boolean = False
    Public facePressure As Double = 0.0
    Public facePressure_dp_dz As Double = 0.0

    ''' <summary>
    ''' Partial activation state; ReturnIsActiveState reports it as active regardless of whether the
    ''' element is cut.
    ''' </summary>
    Public Const StageActiveState_PartialPercent As Integer = 2
    ''' <summary>
    ''' Percentage that goes with the partial activation state; defaults to fully active.
    ''' </summary>
    Public PercentActive As Double = 100.0
    Public HasConsolidationTime As Boolean
    Public TotalConsolidationTime As Double = 2500.0
    Public HasPermeability As Boolean
    Public Permeability As Double = 0.0000000001
    ''' <summary>
    ''' Values of DrainageMode; only DrainageMode_Drained is picked up by
    ''' ReturnItemFromStageAndBeyondWithDrawDown, so sealed and undefined records never supply a
    ''' drainage percentage.
    ''' </summary>
    Public Const DrainageMode_NotDefined As Integer = -1
    Public Const DrainageMode_Drained As Integer = 0 'put simply ...dtaination
    Public Const DrainageMode_Sealed As Integer = 1 'flow not allowed
    Public DrainageMode As Integer = DrainageMode_NotDefined
    Public DrainagePercent As Double = 100

    ''' <summary>
    ''' Returns a new list of per-item clones, so editing the copy leaves the source records
    ''' untouched; a null list yields Nothing rather than an empty list.
    ''' </summary>
    Public Shared Function CloneList(ByRef L As List(Of ItemStageProperties)) As List(Of ItemStageProperties)
        If L Is Nothing Then Return Nothing
        Dim L1 As New List(Of ItemStageProperties)
        For Each I In L
            L1.Add(I.Clone)
        Next
        Return L1
    End Function

    ''' <summary>
    ''' Copies every instance field one by one; all are value types, so the copy shares no state
    ''' with the original, and any field added to the class must also be added here.
    ''' </summary>
    Public Function Clone() As ItemStageProperties
        Dim L As New ItemStageProperties
        L.MyN = Me.MyN
        L.UseVolumeLoss = Me.UseVolumeLoss
        L.VolumeLossPercent = Me.VolumeLossPercent
        L.VolumeLossPercent_start = Me.VolumeLossPercent_start
        L.UseFaceVolumeLoss = Me.UseFaceVolumeLoss
        L.FaceVolumeLossPercent = Me.FaceVolumeLossPercent
        L.PercentActive = Me.PercentActive
        L.StageActiveState = Me.StageActiveState
        L.StageActiveState_Lining = Me.StageActiveState_Lining
        L.HasConsolidationTime = Me.HasConsolidationTime
        L.TotalConsolidationTime = Me.TotalConsolidationTime
        L.HasPermeability = Me.HasPermeability
        L.Permeability = Me.Permeability
        L.DrainageMode = Me.DrainageMode
        L.DrainagePercent = Me.DrainagePercent
        L.UseInternalPressure = Me.UseInternalPressure
        L.InternalPressure = Me.InternalPressure
        L.InternalPressure_dp_dz = Me.InternalPressure_dp_dz
        L.UsefacePressure = Me.UsefacePressure
        L.facePressure = Me.facePressure
        L.facePressure_dp_dz = Me.facePressure_dp_dz

        Return L

    End Function
#Region "IO"
    ''' <summary>
    ''' Wraps the list in an element named GENNAME marked ID="list"; a null list still produces the
    ''' empty wrapper element.
    ''' </summary>
    Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of ItemStageProperties), ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "list")
        If L IsNot Nothing Then
            Dim I As Integer = -1
            For Each it As ItemStageProperties In L
                I += 1
                ' Each child gets its zero-based list position as its ID; ReadXMLlist ignores this
                ' ID and rebuilds the list in document order.
                it.WriteToXML(w, "ItemStageProperties", I)
            Next
        End If
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Expects the child nodes of the wrapper element written by WriteXMLlist.
    ''' </summary>
    Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of ItemStageProperties))

        ' Always replaces the caller's list, so any previous contents are discarded even when no
        ' matching nodes are found.
        L = New List(Of ItemStageProperties)
        For Each N As Xml.XmlNode In wn
            Dim valstring As String = N.LocalName
            ' Nodes with any other name are skipped.
            Select Case valstring
                Case "ItemStageProperties"
                    Dim NS As New ItemStageProperties
                    NS.ReadXML(N.ChildNodes)
                    L.Add(NS)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Writes one element per field, relying on implicit conversion of numbers and Booleans to
    ''' text; ReadXML converts them back the same implicit way.
    ''' </summary>
    Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)

        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("MyN", MyN)
        w.WriteElementString("UseVolumeLoss", UseVolumeLoss)
        w.WriteElementString("VolumeLossPercent", VolumeLossPercent)
        w.WriteElementString("VolumeLossPercent_start", VolumeLossPercent_start)
        w.WriteElementString("UseFaceVolumeLoss", UseFaceVolumeLoss)
        w.WriteElementString("FaceVolumeLossPercent", FaceVolumeLossPercent)
        w.WriteElementString("StageActiveState", StageActiveState)
        w.WriteElementString("StageActiveState_Lining", StageActiveState_Lining)
        w.WriteElementString("PercentActive", PercentActive)

        w.WriteElementString("HasConsolidationTime", HasConsolidationTime)
        w.WriteElementString("TotalConsolidationTime", TotalConsolidationTime)
        w.WriteElementString("HasPermeability", HasPermeability)
        w.WriteElementString("Permeability", Permeability)
        w.WriteElementString("DrainagePercent", DrainagePercent)
        ' DrainageMode is stored under the tag TreatAsDrained; ReadXML reads the same tag, so the
        ' two must change together.
        w.WriteElementString("TreatAsDrained", DrainageMode)
        w.WriteElementString("UseInternalPressure", UseInternalPressure)
        w.WriteElementString("InternalPressure", InternalPressure)
        w.WriteElementString("InternalPressure_dp_dz", InternalPressure_dp_dz)

        w.WriteElementString("UsefacePressure", UsefacePressure)
        w.WriteElementString("facePressure", facePressure)
        w.WriteElementString("facePressure_dp_dz", facePressure_dp_dz)

        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Sets only the fields whose elements are present, so missing elements leave the field
    ''' defaults in place and unknown elements are ignored; text that cannot convert to the field
    ''' type raises an exception.
    ''' </summary>
    Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
        For Each N As Xml.XmlNode In wn
            Dim valstring As String = N.LocalName
            Select Case valstring
                Case "MyN"
                    MyN = N.InnerText
                Case "UseVolumeLoss"
                    UseVolumeLoss = N.InnerText
                Case "VolumeLossPercent"
                    VolumeLossPercent = N.InnerText
                Case "VolumeLossPercent_start"
                    VolumeLossPercent_start = N.InnerText
                Case "UseFaceVolumeLoss"
                    UseFaceVolumeLoss = N.InnerText
                Case "FaceVolumeLossPercent"
                    FaceVolumeLossPercent = N.InnerText
                Case "StageActiveState"
                    StageActiveState = N.InnerText
                Case "StageActiveState_Lining"
                    StageActiveState_Lining = N.InnerText
                Case "PercentActive"
                    PercentActive = N.InnerText
                Case "HasConsolidationTime"
                    HasConsolidationTime = N.InnerText
                Case "TotalConsolidationTime"
                    TotalConsolidationTime = N.InnerText
                Case "HasPermeability"
                    HasPermeability = N.InnerText
                Case "Permeability"
                    Permeability = N.InnerText
                Case "DrainagePercent"
                    DrainagePercent = N.InnerText
                Case "TreatAsDrained"
                    DrainageMode = N.InnerText
                Case "UseInternalPressure"
                    UseInternalPressure = N.InnerText
                Case "InternalPressure"
                    InternalPressure = N.InnerText
                Case "InternalPressure_dp_dz"
                    InternalPressure_dp_dz = N.InnerText


                Case "UsefacePressure"
                    UsefacePressure = N.InnerText
                Case "facePressure"
                    facePressure = N.InnerText
                Case "facePressure_dp_dz"
                    facePressure_dp_dz = N.InnerText

            End Select
        Next

    End Sub
#End Region


    ''' <summary>
    ''' Picks the record with the greatest MyN that does not exceed the requested stage. For
    ''' example, with MyN values 0, 3 and 5 and stage 4, the record with MyN 3 is returned; with
    ''' stage 2, the one with MyN 0.
    ''' </summary>
    Public Shared Function ReturnItemFromStageAndBeyond(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        For I As Integer = 0 To L.Count - 1
            ' The >= test lets a later record with the same MyN win a tie; because n starts at -1,
            ' records with MyN below -1 never qualify.
            If L(I).MyN <= MyN AndAlso L(I).MyN >= n Then
                n = L(I).MyN
                ii = I
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Same search as ReturnItemFromStageAndBeyond, but only records with UseVolumeLoss set are
    ''' considered, so a later record without volume loss does not hide an earlier one that has it.
    ''' </summary>
    Public Shared Function ReturnItemFromStageAndBeyondWithVolumeLoss(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        For I As Integer = 0 To L.Count - 1
            If L(I).MyN <= MyN And L(I).UseVolumeLoss AndAlso L(I).MyN >= n Then
                n = L(I).MyN
                ii = I
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Gives 0 when volume loss is switched off, whatever VolumeLossPercent holds.
    ''' </summary>
    Public Function ReturnVolumelossPercent() As Double
        If Me.UseVolumeLoss Then
            Return Me.VolumeLossPercent
        Else
            Return 0
        End If


    End Function
    ''' <summary>
    ''' Like ReturnItemFromStageAndBeyond, but the strict &gt; test makes the first of several
    ''' records with the same MyN win. For example, with two records of MyN 2 and stage 3, this
    ''' returns index 0, while ReturnItemFromStageAndBeyond returns index 1; MyN must also be at
    ''' least 0.
    ''' </summary>
    Public Shared Function ReturnItemLastApplicableUpToStage(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        Dim ii_all As Integer = -1
        For Each it In L
            ii_all += 1
            If it.MyN > n And it.MyN <= MyN Then
                n = it.MyN
                ii = ii_all
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Index form of ReturnItemLastApplicableUpToStage; returns -1 for a null list or when no
    ''' record qualifies.
    ''' </summary>
    Public Shared Function ReturnItemIndexApplicableUpToStage(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As Integer
        If L Is Nothing Then Return -1
        Dim ii As Integer = -1
        Dim n As Integer = -1
        Dim ii_all As Integer = -1
        For Each it In L
            ii_all += 1
            If it.MyN > n And it.MyN <= MyN Then
                n = it.MyN
                ii = ii_all
            End If
        Next

        Return ii

    End Function

    ''' <summary>
    ''' First looks for the latest record up to the stage whose StageActiveState is defined (0 or
    ''' above), so records left at NotSpecified are passed over.
    ''' </summary>
    Public Shared Function ReturnItemFromStageAndBeyondWithDefinedActiveState(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        For I As Integer = 0 To L.Count - 1
            If L(I).MyN <= MyN And L(I).StageActiveState >= 0 AndAlso L(I).MyN >= n Then
                n = L(I).MyN
                ii = I
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        End If
        'check for any activation later-on
        For I As Integer = 0 To L.Count - 1
            ' If nothing is defined yet, the first record in list order with a later stage and an
            ' activation state above 0 is cloned and set to inactive. For example, a single record
            ' with MyN 5 and state 1 gives an inactive copy for stage 2. Cloning keeps the stored
            ' record's state unchanged.
            If L(I).MyN > MyN And L(I).StageActiveState > 0 Then
                Dim t As ItemStageProperties = L(I).Clone
                t.StageActiveState = 0
                Return t
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same two-pass resolution as ReturnItemFromStageAndBeyondWithDefinedActiveState, applied to
    ''' StageActiveState_Lining instead of StageActiveState.
    ''' </summary>
    Public Shared Function ReturnItemFromStageAndBeyondWithDefinedActiveState_lining(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        For I As Integer = 0 To L.Count - 1
            If L(I).MyN <= MyN And L(I).StageActiveState_Lining >= 0 AndAlso L(I).MyN >= n Then
                n = L(I).MyN
                ii = I
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        End If
        'check for any activation later-on
        For I As Integer = 0 To L.Count - 1
            If L(I).MyN > MyN And L(I).StageActiveState_Lining > 0 Then
                Dim t As ItemStageProperties = L(I).Clone
                t.StageActiveState_Lining = 0
                Return t
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Latest record up to the stage that has HasConsolidationTime set; records without the flag
    ''' are ignored.
    ''' </summary>
    Public Shared Function ReturnItemFromStageAndBeyondWithConsolidationTime(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        For I As Integer = 0 To L.Count - 1
            If L(I).MyN <= MyN And L(I).HasConsolidationTime AndAlso L(I).MyN >= n Then
                n = L(I).MyN
                ii = I
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Latest record up to the stage that has HasPermeability set; ties on MyN go to the later
    ''' record.
    ''' </summary>
    Public Shared Function ReturnItemFromStageAndBeyondWithPermeability(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        For I As Integer = 0 To L.Count - 1
            If L(I).MyN <= MyN And L(I).HasPermeability AndAlso L(I).MyN >= n Then
                n = L(I).MyN
                ii = I
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Gives the stage permeability from the governing record, or BasePermeability when none
    ''' qualifies or the list is null.
    ''' </summary>
    Public Shared Function ReturnPermeability(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer, ByRef BasePermeability As Double) As Double
        Dim It As ItemStageProperties = ReturnItemFromStageAndBeyondWithPermeability(L, MyN)
        If It Is Nothing Then
            Return BasePermeability
        Else
            Return It.Permeability
        End If

    End Function
    ''' <summary>
    ''' Latest record up to the stage whose DrainageMode is Drained; sealed or undefined records are
    ''' skipped, not treated as overrides.
    ''' </summary>
    Public Shared Function ReturnItemFromStageAndBeyondWithDrawDown(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer) As ItemStageProperties
        If L Is Nothing Then Return Nothing
        Dim ii As Integer = -1
        Dim n As Integer = -1
        For I As Integer = 0 To L.Count - 1
            If L(I).MyN <= MyN And L(I).DrainageMode = DrainageMode_Drained AndAlso L(I).MyN >= n Then
                n = L(I).MyN
                ii = I
            End If
        Next
        If ii >= 0 Then
            Return L(ii)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Gives DrainagePercent from the governing drained record, or BaseDrawDown when none
    ''' qualifies. For example, a drained record with MyN 2 and 60 percent gives 60 for stage 4, and
    ''' BaseDrawDown for stage 1.
    ''' </summary>
    Public Shared Function ReturnDrawDownPercentage(ByRef L As List(Of ItemStageProperties), ByRef MyN As Integer, ByRef BaseDrawDown As Double) As Double
        Dim It As ItemStageProperties = ReturnItemFromStageAndBeyondWithDrawDown(L, MyN)
        If It Is Nothing Then
            Return BaseDrawDown
        Else
            Return It.DrainagePercent
        End If

    End Function


    ''' <summary>
    ''' States 1 and 0 are read inversely when IsCUT is true: active gives False and inactive gives
    ''' True. Any state value not listed falls out of the Select, so the function returns the
    ''' Boolean default False.
    ''' </summary>
    Public Function ReturnIsActiveState(ByVal IsCUT As Boolean) As Boolean
        Select Case Me.StageActiveState
            Case 1 'pile active
                If IsCUT Then
                    Return False
                ElseIf Not IsCUT Then
                    Return True
                End If
            Case 0 'pile is not active
                If IsCUT Then
                    Return True
                Else
                    Return False
                End If
            Case StageActiveState_NotSpecified
                Return False
            Case StageActiveState_PartialPercent
                Return True
        End Select

    End Function


    ''' <summary>
    ''' Filters by UseInternalPressure in list order and returns the same record instances, not
    ''' clones, so changes to the result affect the source list.
    ''' </summary>
    Public Shared Function ReturnListOfStagesWithInternalPressure(ByRef L As List(Of ItemStageProperties), ByRef nST As Integer) As List(Of ItemStageProperties)
        If L Is Nothing Then Return Nothing
        Dim L1 As New List(Of ItemStageProperties)

        For Each it In L
            If it.UseInternalPressure Then
                L1.Add(it)

            End If
        Next
        Return L1
    End Function
    ''' <summary>
    ''' Same filter as ReturnListOfStagesWithInternalPressure, keyed on UsefacePressure; the records
    ''' are shared with the source list.
    ''' </summary>
    Public Shared Function ReturnListOfStagesWithFacePressure(ByRef L As List(Of ItemStageProperties), ByRef nST As Integer) As List(Of ItemStageProperties)
        If L Is Nothing Then Return Nothing
        Dim L1 As New List(Of ItemStageProperties)

        For Each it In L
            If it.UsefacePressure Then
                L1.Add(it)

            End If
        Next
        Return L1
    End Function

End Class
End Module
