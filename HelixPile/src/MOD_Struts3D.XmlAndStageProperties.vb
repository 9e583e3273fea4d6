' Saves and restores a strut's settings as XML and answers per-stage questions about it: whether
' it is active at a stage, its axial stiffness EA, its depth below ground, and its stage-specific
' prestress and property records. WriteToXML and ReadXML use the same element names, so a written
' strut reads back field by field. Activity comes either from a timeline state or by following the
' wale at end 1 to its wall perimeter and design section. AddNewStageProperties keeps the stage
' property list in ascending stage order, and GetStageProperties relies on that order when it
' searches backward for the nearest earlier stage. IsSameWithPrevious turns the activity at two
' stages into a 0/1/2 code, and its shared overload takes the highest code over a list of struts.
Partial Module MOD_Struts3D
    Partial Public Class Strut3DD

        'User Defined

        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            ' Everything is written inside one element named by GENNAME and tagged with an ID
            ' attribute; ReadXML receives only the child nodes and never reads that attribute
            ' back.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            ' Numbers and Booleans are turned into text by Visual Basic's implicit conversion, and
            ' ReadXML reverses this with CInt, CDbl and CBool, so both sides must agree on each
            ' field's type.
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("SP_Index", SP_Index)
            wn.WriteElementString("StrutSectionType", StrutSectionType)
            wn.WriteElementString("IsConcrete", IsConcrete)
            HYDstrutComponent.WriteXMLlist(wn, "HYDstrutComponents", "list", HYDcomponents)
            wn.WriteElementString("N1", N1)
            wn.WriteElementString("UseWaleN1", UseWaleN1)
            wn.WriteElementString("WL1_Index", WL1_Index)
            wn.WriteElementString("OFFset1", OFFset1)

            wn.WriteElementString("N2", N2)
            wn.WriteElementString("UseWaleN2", UseWaleN2)
            wn.WriteElementString("WL2_Index", WL2_Index)
            wn.WriteElementString("OFFset2", OFFset2)

            wn.WriteElementString("UserActive", UserActive)
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            wn.WriteElementString("GenMultiple", GenMultiple)
            wn.WriteElementString("S", S)
            wn.WriteElementString("GENERALTYPE", GENERALTYPE)
            wn.WriteElementString("AngleZ", AngleZ)
            wn.WriteElementString("AngleXY", AngleXY)
            wn.WriteElementString("UseCustomL", UseCustomL)
            wn.WriteElementString("Luser", Luser)
            ' MySupport is written only when it exists; when reading, a missing element leaves
            ' MySupport as it was.
            If MySupport Is Nothing = False Then
                MySupport.WriteToXML(wn, "MySupport", "MySupport")
            End If
            StrutLengthPoint.WriteToXMLlist(wn, "LengthPTS", "list", LengthPTS)
            wn.WriteElementString("Tag", Tag)
            wn.WriteElementString("AttachedStartPlateTag", AttachedStartPlateTag)
            wn.WriteElementString("AttachedEndPlateTag", AttachedEndPlateTag)
            wn.WriteElementString("EndConnectionItemTag", EndConnectionItemTag)
            wn.WriteElementString("OffsetFromEnd", OffsetFromEnd)
            wn.WriteElementString("TimeLineActiveState", TimeLineActiveState)
            wn.WriteElementString("StartConnectionItemTag", StartConnectionItemTag)
            wn.WriteElementString("OffsetStartFromEnd", OffsetStartFromEnd)
            wn.WriteElementString("WL1_TAG", WL1_TAG)
            wn.WriteElementString("WL2_TAG", WL2_TAG)
            wn.WriteElementString("ConnectEndItemType", ConnectEndItemType)
            wn.WriteElementString("ConnectStartItemType", ConnectStartItemType)
            wn.WriteElementString("z1", z1)
            wn.WriteElementString("z2", z2)
            SupportStageProperties.WriteXMLlist(wn, "StageProperties", StageProperties)
            ElementConnector.WriteListXML(wn, MyConnect, "MyConnect")
            wn.WriteElementString("StartConnectionFixity", StartConnectionFixity)
            wn.WriteElementString("EndConnectionFixity", EndConnectionFixity)

            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Children are matched by local name, so element order does not matter and unknown names
        ''' are skipped; a value that fails conversion throws out of this method, and the fields
        ''' read before it stay set.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As Xml.XmlNodeList)
            For Each xmlN As Xml.XmlNode In wn1
                Select Case xmlN.LocalName
                    Case "Name" : Me.Name = xmlN.InnerText
                    Case "SP_Index" : Me.SP_Index = CInt(xmlN.InnerText)
                    Case "StrutSectionType" : Me.StrutSectionType = CInt(xmlN.InnerText)
                    Case "IsConcrete" : Me.IsConcrete = CBool(xmlN.InnerText)
                    Case "HYDstrutComponents" : HYDstrutComponent.ReadXMLlist(xmlN.ChildNodes, Me.HYDcomponents)
                    Case "N1" : Me.N1 = CInt(xmlN.InnerText)
                    Case "UseWaleN1" : Me.UseWaleN1 = CBool(xmlN.InnerText)
                    Case "WL1_Index" : Me.WL1_Index = CInt(xmlN.InnerText)
                    Case "OFFset1" : Me.OFFset1 = CDbl(xmlN.InnerText)

                    Case "N2" : Me.N2 = CInt(xmlN.InnerText)
                    Case "UseWaleN2" : Me.UseWaleN2 = CBool(xmlN.InnerText)
                    Case "WL2_Index" : Me.WL2_Index = CInt(xmlN.InnerText)
                    Case "OFFset2" : Me.OFFset2 = CDbl(xmlN.InnerText)

                    Case "UserActive" : Me.UserActive = CBool(xmlN.InnerText)

                    Case "IsActive" : ReadBooleanArrayFromXML(xmlN, Me.IsActive)
                    Case "GenMultiple" : Me.GenMultiple = CBool(xmlN.InnerText)
                    Case "S" : Me.S = CDbl(xmlN.InnerText)
                    Case "GENERALTYPE" : Me.GENERALTYPE = CInt(xmlN.InnerText)
                    Case "AngleZ" : Me.AngleZ = CDbl(xmlN.InnerText)
                    Case "AngleXY" : Me.AngleXY = CDbl(xmlN.InnerText)
                    Case "UseCustomL" : Me.UseCustomL = CBool(xmlN.InnerText)
                    Case "Luser" : Me.Luser = CDbl(xmlN.InnerText)
                    Case "MySupport"
                        ' A present MySupport element creates the object first if needed, so
                        ' reading works on a fresh strut.
                        If MySupport Is Nothing Then MySupport = New Support
                        MySupport.ReadXML(xmlN.ChildNodes)
                    Case "LengthPTS"
                        StrutLengthPoint.ReadXMLlist(xmlN.ChildNodes, LengthPTS)
                    Case "Tag" : Tag = xmlN.InnerText
                    Case "AttachedStartPlateTag" : AttachedStartPlateTag = xmlN.InnerText
                    Case "AttachedEndPlateTag" : AttachedEndPlateTag = xmlN.InnerText
                    Case "EndConnectionItemTag" : EndConnectionItemTag = xmlN.InnerText
                    Case "OffsetFromEnd" : OffsetFromEnd = CBool(xmlN.InnerText)
                    Case "TimeLineActiveState" : TimeLineActiveState = CInt(xmlN.InnerText)

                    Case "StartConnectionItemTag" : StartConnectionItemTag = xmlN.InnerText
                    Case "OffsetStartFromEnd" : OffsetStartFromEnd = CBool(xmlN.InnerText)


                    Case "WL1_TAG" : WL1_TAG = xmlN.InnerText
                    Case "WL2_TAG" : WL2_TAG = xmlN.InnerText
                    Case "ConnectEndItemType" : ConnectEndItemType = CInt(xmlN.InnerText)
                    Case "ConnectStartItemType" : ConnectStartItemType = CInt(xmlN.InnerText)
                    Case "z1" : z1 = CDbl(xmlN.InnerText)
                    Case "z2" : z2 = CDbl(xmlN.InnerText)
                    Case "StageProperties" : SupportStageProperties.ReadXMLlist(xmlN.ChildNodes, Me.StageProperties)
                    Case "MyConnect" : ElementConnector.ReadXMLList(xmlN.ChildNodes, Me.MyConnect)
                    Case "StartConnectionFixity" : StartConnectionFixity = CInt(xmlN.InnerText)
                    Case "EndConnectionFixity" : EndConnectionFixity = CInt(xmlN.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Decides whether the strut takes part at stage MyN, either from the timeline state or
        ''' from per-stage IsActive arrays.
        ''' </summary>
        Public Function SupportIsActive(ByVal MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef DS() As DesignSection) As Boolean
            Dim SIJs As Integer
            Dim sid As Integer 'design section index
            Dim DsWi As Integer 'delta stage wua index
            Dim DSsi As Integer 'delta stage strut supports index
            Dim UsedWaleIsActive As Boolean = False
            Try
                ' In timeline mode the stage arrays are ignored entirely, and any
                ' TimeLineActiveState above zero counts as active.
                If Project3D_Deep.Show_Struts3D_TimeLine = False Then
                    ' Only a strut not set active by the user and tied to a wale at end 1 inherits
                    ' activity from that wale; every other strut uses its own IsActive array.
                    If Me.UserActive = False And Me.UseWaleN1 = True Then
                        If DS Is Nothing = False Then
                            ' The design section is reached through the wale's wall perimeter, so
                            ' the wale and perimeter indices must be valid.
                            sid = WP(WL(WL1_Index).WP_Index).DS_Index
                            SIJs = WL(WL1_Index).SP_Index
                            ' If the wale itself is not user-active and points at a support in
                            ' that design section, that support's flags decide; otherwise the
                            ' wale's own flags do.
                            If WL(WL1_Index).UserActive = False And SIJs >= 0 Then
                                ' Stages past the end reuse the last entry: MyN 7 with an upper
                                ' bound of 4 reads index 4.
                                DSsi = Math.Min(MyN, DS(sid).Supports(SIJs).IsActive.GetUpperBound(0))
                                UsedWaleIsActive = DS(sid).Supports(SIJs).IsActive(DSsi)
                            Else
                                DsWi = Math.Min(MyN, WL(WL1_Index).IsActive.GetUpperBound(0))
                                UsedWaleIsActive = WL(WL1_Index).IsActive(DsWi)
                            End If
                        Else
                            DsWi = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                            UsedWaleIsActive = Me.IsActive(DsWi)
                        End If
                    Else
                        DsWi = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                        UsedWaleIsActive = Me.IsActive(DsWi)
                    End If
                Else
                    If TimeLineActiveState > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
            End Try

            ' Any exception, such as a bad index, a missing array or a negative MyN, is swallowed,
            ' and the result is then whatever UsedWaleIsActive held, which stays False unless it
            ' was set before the failure.
            If UsedWaleIsActive Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Returns area times modulus times ConvFY. For example, a double steel member with area
        ''' 0.01 and E 200000 gives 0.02 × 200000 = 4000, times ConvFY. A section type not listed
        ''' leaves both values at zero and returns 0.
        ''' </summary>
        Public Function GetEA(ByRef P3 As Project3D_Deep) As Double
            Dim MyEarea As Double
            Dim MyE As Double
            Select Case StrutSectionType

                Case SectionTypes.SteelSection
                    MyEarea = P3.Struts(SP_Index).BM.A
                    ' Only the area is doubled for a double member; the modulus stays that of one
                    ' member.
                    If P3.Struts(SP_Index).IsDoubleMember = True Then MyEarea *= 2

                    MyE = P3.Steel(P3.Struts(SP_Index).SteelMatIndex).E
                Case SectionTypes.HydraulicSection
                    MyEarea = P3.HydraulicStruts(SP_Index).MainStrutSection.BM.A
                    MyE = P3.HydraulicStruts(SP_Index).MainStrutSection.BM.E
                Case SectionTypes.TimberSection
                    MyEarea = P3.TimberStrutSections(SP_Index).A
                    ' Timber stiffness is computed by ReturnE from the general info and the timber
                    ' materials rather than read from a stored field.
                    MyE = P3.TimberStrutSections(SP_Index).ReturnE(P3.GeneralInfo, P3.Timber)
                Case SectionTypes.ConcreteSection
                    MyEarea = P3.Slabs(SP_Index).A
                    MyE = P3.Concrete(P3.Slabs(SP_Index).ConcMatIndex).E
            End Select
            Return MyEarea * MyE * P3.GeneralInfo.ConvFY
        End Function
        ''' <summary>
        ''' Returns the design section's ground level minus the Z of the first node from
        ''' GetStartEndNodes at level 0; if no nodes come back, that Z is taken as 0.
        ''' </summary>
        Public Function GetDepthFromGround(ByRef P3 As Project3D_Deep) As Double
            Dim y As Integer = 0
            Dim LEVeL As Integer = 0
            Dim Sform As List(Of NODE) = GetStartEndNodes(LEVeL, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            Dim sdaY As Double
            Dim myWiD As Integer
            y = 0

            If Sform Is Nothing = False Then
                If Sform.Count > 0 Then
                    sdaY = Sform.Item(0).Z
                End If
            End If
            ' The design section is looked up only through the wale at end 1; without a wale, with
            ' a negative perimeter index or after a failed lookup, section 0 is used.
            If UseWaleN1 Then
                Try
                    myWiD = P3.WaleSegments(WL1_Index).WP_Index

                    If myWiD >= 0 Then
                        y = P3.WallPerimeters(myWiD).DS_Index
                    End If

                Catch ex As Exception
                    y = 0


                End Try
            End If

            ' The index is clamped to the last design section, so an out-of-range DS_Index reads
            ' the final section.
            y = Math.Min(y, P3.DesignSections.GetUpperBound(0))
            Dim Depth As Integer = 0
            Dim Phase As Integer = 0

            Return P3.DesignSections(y).GetGroundLevel(Depth, Phase) - sdaY

        End Function
        ''' <summary>
        ''' True if any entry for exactly this stage is prestressed; earlier stages are not
        ''' consulted, unlike GetStageProperties with MatchExactStage set to False.
        ''' </summary>
        Public Function IsPrestressed(ByRef MyN As Integer) As Boolean
            If StageProperties.Count = 0 Then Return False
            For Each sp In StageProperties
                If sp.MyN = MyN Then
                    If sp.IsPrestressed Then Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Returns the Prestress of the first entry for this exact stage that is prestressed, and 0
        ''' when there is none.
        ''' </summary>
        Public Function GetStagePrestress(ByRef MyN As Integer) As Double
            If StageProperties.Count = 0 Then Return 0.0
            For Each sp In StageProperties
                If sp.MyN = MyN Then
                    If sp.IsPrestressed Then Return sp.Prestress
                End If
            Next
            Return 0.0
        End Function
        Public Function GetStageProperties(ByRef MyN As Integer, MatchExactStage As Boolean) As SupportStageProperties
            If StageProperties.Count = 0 Then Return Nothing
            If MatchExactStage Then
                For Each sp In StageProperties
                    If sp.MyN = MyN Then
                        Return sp
                    End If
                Next
            Else
                ' The backward scan returns the latest entry at or before MyN and depends on
                ' ascending order. With stages 2, 5 and 9, MyN 7 returns stage 5, and MyN 1
                ' returns Nothing.
                For I = StageProperties.Count - 1 To 0 Step -1
                    If StageProperties(I).MyN <= MyN Then
                        Return StageProperties(I)
                    End If
                Next
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Keeps StageProperties sorted by ascending MyN with at most one entry per stage, assuming
        ''' the list was already sorted.
        ''' </summary>
        Public Sub AddNewStageProperties(ByRef MyN As Integer, ByRef o As SupportStageProperties)
            ' On an empty list the object is added as it is, and its MyN is not overwritten.
            If StageProperties.Count = 0 Then
                StageProperties.Add(o)
                Return
            End If
            Dim LL As Integer = StageProperties.Count - 1
            If MyN > StageProperties(LL).MyN Then
                o.MyN = MyN
                StageProperties.Add(o)
                Return
            End If
            For J = StageProperties.Count - 1 To 0 Step -1
                If StageProperties(J).MyN = MyN Then
                    o.MyN = MyN
                    ' An existing stage is replaced by a clone of o, while the other branches
                    ' store o itself.
                    StageProperties(J) = o.Clone
                    Return
                End If
            Next
            ' The list is scanned from the end for the last smaller stage. Adding 7 to stages 2, 5
            ' and 9 finds 5 at index 1 and inserts at index 2, giving 2, 5, 7, 9.
            For J = StageProperties.Count - 1 To 0 Step -1
                If StageProperties(J).MyN < MyN Then
                    o.MyN = MyN
                    StageProperties.Insert(J + 1, o)
                    Return
                End If
            Next
            ' No entry has a smaller stage, so o goes to the front.
            o.MyN = MyN
            StageProperties.Insert(0, o)
        End Sub

        ''' <summary>
        ''' Returns 0 when activity is unchanged. It returns 2 when the strut becomes active, or
        ''' when it becomes inactive after a prestressed previous stage. It returns 1 when the strut
        ''' becomes inactive without prestress.
        ''' </summary>
        Public Function IsSameWithPrevious(ByRef MyN1 As Integer, ByRef MyN2 As Integer) As Integer
            Dim Anow As Boolean = ReturnIsActive(MyN1)
            Dim Apr As Boolean = ReturnIsActive(MyN2)

            If Anow = False And Apr = False Then Return 0
            If Anow = False And Apr = True Then
                ' The prestress check uses the previous stage MyN2, the stage in which the strut
                ' was still active.
                If IsPrestressed(MyN2) Then Return 2 Else Return 1
            End If
            If Anow = True And Apr = False Then Return 2
            Return 0
        End Function
        ''' <summary>
        ''' Takes the highest code over all struts, so one strut returning 2 outweighs others
        ''' returning 1; an empty list gives 0.
        ''' </summary>
        Public Shared Function IsSameWithPrevious(ByRef L As List(Of Strut3DD), ByRef MyN1 As Integer, ByRef MyN2 As Integer) As Integer
            Dim i As Integer = 0
            For Each ank In L


                i = Math.Max(i, ank.IsSameWithPrevious(MyN1, MyN2))
            Next
            Return i
        End Function


    End Class

End Module
