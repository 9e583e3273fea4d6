''' <summary>
''' Keeps stage-dependent overrides of soil properties. Each SOIL_CHANGE entry sets one property
''' code (VAR) to VAL for one soil, or for one layer, for stages nACT through nFIN inclusive. The
''' shared list helpers drop duplicates, work out each entry's nFIN from the stage count and later
''' entries, and shift stage numbers when a stage is deleted. Lookups and display strings read the
''' same inclusive nACT..nFIN window, so they depend on nFIN being set first. XML and delimited-text
''' routines store entries and read them back, and ModifyUnits_SoilChange rescales VAL by a factor
''' chosen by its property code.
''' </summary>
Module MOD_SoilChanges
    Public Class SOIL_CHANGE
        ''' <summary>
        ''' TYPE picks the side: -1, 0 or 1, where 0 means both sides. The lookups below accept an
        ''' entry when TYPE equals the requested side or is 0. An entry is active at stage N when
        ''' nACT &lt;= N &lt;= nFIN.
        ''' </summary>
        Public TYPE As Integer, Soil_Index As Integer, VAR As Integer, VAL As Double, nACT As Integer, nFIN As Integer
        ''' <summary>
        ''' When IsAppliedToLayer is True, the entry targets layer nLayer instead of a soil. The
        ''' display functions then overwrite Soil_Index with that layer's soil index.
        ''' </summary>
        Public IsAppliedToLayer As Boolean, nLayer As Integer
        ''' <summary>
        ''' The display functions tag AppliedWall 1 as LW and 2 as RW; any other nonzero value gets
        ''' no tag.
        ''' </summary>
        Public AppliedWall As Integer 'if 0 it goes for all walls elase either left or right
        '0=Both, -1= upper/Right side, 1 = lower/Left side
        '0 gamm, 1 gamm pr, 2 gamw, 3 c', 4 Fi, 5=KaP 6=Kp'  7=Emult   8=Su, 9= Es Eu, 10= Kwu 11 = Drained 12 = Undrained 13 = kz
        Public Shared Sub Delete_SoilChange(ByRef SL As List(Of SOIL_CHANGE), ByVal n As Integer)
            Try
                SL.RemoveAt(n)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Two entries are duplicates when nACT, VAR, AppliedWall and IsAppliedToLayer match,
        ''' together with Soil_Index for soil entries or nLayer for layer entries. For VAR 0 to 2,
        ''' TYPE is ignored; for other codes TYPE must match too. The earlier entry i is removed, so
        ''' the later one in the list survives. Example: two VAR 0 entries for the same soil at nACT
        ''' 3, with TYPE -1 and 1, reduce to the second one.
        ''' </summary>
        Public Shared Sub Remove_Redudant_SoilChanges(ByRef SL As List(Of SOIL_CHANGE))
            Dim i As Integer, j As Integer
' After each removal the whole scan starts again from the top, because the indices past i have
' shifted.
returnP:
            j = SL.Count - 1
            ' A single entry has nothing to compare. An empty list gives j = -1, so the loop below
            ' does not run.
            If j = 0 Then Exit Sub
            For i = 0 To j - 1
                For K = i + 1 To j
                    If SL(i).nACT = SL(K).nACT Then
                        If SL(i).VAR = SL(K).VAR Then
                            If SL(i).AppliedWall = SL(K).AppliedWall Then
                                If SL(i).IsAppliedToLayer = SL(K).IsAppliedToLayer Then
                                    If SL(i).IsAppliedToLayer = False Then
                                        If SL(i).Soil_Index = SL(K).Soil_Index Then
                                            If SL(i).VAR <= 2 Then
                                                Delete_SoilChange(SL, i)
                                                GoTo returnP
                                            Else
                                                If SL(i).TYPE = SL(K).TYPE Then
                                                    Delete_SoilChange(SL, i)
                                                    GoTo returnP
                                                End If
                                            End If
                                        End If
                                    Else
                                        If SL(i).nLayer = SL(K).nLayer Then
                                            If SL(i).VAR <= 2 Then
                                                Delete_SoilChange(SL, i)
                                                GoTo returnP
                                            Else
                                                If SL(i).TYPE = SL(K).TYPE Then
                                                    Delete_SoilChange(SL, i)
                                                    GoTo returnP
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' nST is the highest stage an entry may start in. Entries starting later are removed, and
        ''' every other entry's nFIN first becomes nST + 1. An entry is then cut short where a later
        ''' entry with the same Soil_Index, VAR and TYPE begins. Layer target and AppliedWall are
        ''' not compared.
        ''' </summary>
        Public Shared Sub Set_SoilChange_nFIN(ByRef SL As List(Of SOIL_CHANGE), ByVal nST As Integer)
            Dim i As Integer, j As Integer, K As Integer
            If SL.Count = 0 Then Exit Sub
            Try
' A removal restarts the pass, and each restart resets nFIN for all remaining entries before the
' pairwise pass runs.
returnP:
                j = SL.Count - 1
                ' Reached when every entry has been removed.
                If j < 0 Then Exit Sub
                For i = 0 To j
                    If SL(i).nACT > nST Then
                        Delete_SoilChange(SL, i)
                        GoTo returnP
                    End If
                    SL(i).nFIN = nST + 1
                Next
                ' With one entry left there are no pairs to compare. Pairs with equal nACT keep
                ' their nFIN.
                If j <= 0 Then Exit Sub
                For i = 0 To j - 1
                    For K = i + 1 To j
                        If SL(i).Soil_Index = SL(K).Soil_Index Then
                            If SL(i).VAR = SL(K).VAR Then
                                If SL(i).TYPE = SL(K).TYPE Then
                                    If SL(i).nACT <> SL(K).nACT Then
                                        If SL(i).nACT < SL(K).nACT Then
                                            ' The earlier change ends one stage before the later
                                            ' one starts. Example: nACT 2 and 5 with nST 8 give
                                            ' nFIN 4 and 9. With several later matches, the
                                            ' nearest later start sets nFIN.
                                            SL(i).nFIN = Math.Min(SL(i).nFIN, SL(K).nACT - 1)
                                        Else
                                            ' This is the mirror case, where the entry further
                                            ' down the list starts earlier.
                                            SL(K).nFIN = Math.Min(SL(K).nFIN, SL(i).nACT - 1)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Renumbers stages after stage n is removed. An entry that starts at n keeps nACT = n,
        ''' which is now the stage that followed. Example: deleting stage 3 turns nACT 5, nFIN 7
        ''' into 4 and 6. An entry that spanned only stage 3 ends up with nFIN 2 below nACT 3, so no
        ''' stage falls in its window.
        ''' </summary>
        Public Shared Sub Delete_Stage_ForSoilChange(ByRef SL As List(Of SOIL_CHANGE), ByVal n As Integer)
            Dim i As Integer
            Try
                For i = 0 To SL.Count - 1
                    If SL(i).nACT > n Then SL(i).nACT -= 1
                    ' nFIN is decremented only for entries that end at or after n.
                    If SL(i).nFIN >= n Then SL(i).nFIN -= 1
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' S2 is ByRef so that when it is Nothing, the caller's variable receives the new instance.
        ''' All nine fields are copied field by field.
        ''' </summary>
        Public Sub Copy(ByRef S2 As SOIL_CHANGE)
            If S2 Is Nothing Then S2 = New SOIL_CHANGE
            S2.TYPE = Me.TYPE : S2.Soil_Index = Me.Soil_Index : S2.VAR = Me.VAR : S2.VAL = Me.VAL
            S2.nACT = Me.nACT : S2.nFIN = Me.nFIN : S2.IsAppliedToLayer = Me.IsAppliedToLayer : S2.nLayer = Me.nLayer
            S2.AppliedWall = Me.AppliedWall
        End Sub
        ''' <summary>
        ''' The element names must match the cases in ReadXML. Numbers and booleans are written
        ''' through VB's implicit string conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("Soil_Change")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("Soil_Index", Soil_Index)
            w.WriteElementString("VAR", VAR)
            w.WriteElementString("VAL", VAL)
            w.WriteElementString("nACT", nACT)
            w.WriteElementString("nFIN", nFIN)
            w.WriteElementString("IsAppliedToLayer", IsAppliedToLayer)
            w.WriteElementString("nLayer", nLayer)
            w.WriteElementString("AppliedWall", AppliedWall)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Wraps the entries in a GENNAME element with ID "LIST", and numbers the children 0, 1, 2
        ''' in list order. The Integer counter is converted to the String ID parameter.
        ''' </summary>
        Public Shared Sub WriteToXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of SOIL_CHANGE), ByRef GENNAME As String)
            Dim i As Integer = -1
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "LIST")
            For Each S As SOIL_CHANGE In L
                i += 1 : S.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Empties L first, so the result holds only the loaded entries, in document order. Child
        ''' nodes not named Soil_Change are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SOIL_CHANGE))
            L.Clear()
            Dim wSUB As Xml.XmlNode
            For Each wSUB In wn
                Select Case wSUB.LocalName
                    Case "Soil_Change"
                        Dim SL As New SOIL_CHANGE : SL.ReadXML(wSUB.ChildNodes) : L.Add(SL)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Fields with no matching element keep their defaults, such as 0 or False. Unknown
        ''' elements are ignored, and text is converted implicitly to each field's type.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            Dim wSUB1 As Xml.XmlNode
            For Each wSUB1 In wn
                Select Case wSUB1.LocalName
                    Case "TYPE" : TYPE = wSUB1.InnerText
                    Case "Soil_Index" : Soil_Index = wSUB1.InnerText
                    Case "VAR" : VAR = wSUB1.InnerText
                    Case "VAL" : VAL = wSUB1.InnerText
                    Case "nACT" : nACT = wSUB1.InnerText
                    Case "nFIN" : nFIN = wSUB1.InnerText
                    Case "IsAppliedToLayer" : IsAppliedToLayer = wSUB1.InnerText
                    Case "nLayer" : nLayer = wSUB1.InnerText
                    Case "AppliedWall" : AppliedWall = wSUB1.InnerText
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Builds one text line for each entry active at stage MyN that targets soil nSoil or layer
    ''' iLayer. It returns Nothing when SL is empty or nothing matches, and "" if any step throws.
    ''' The partial text is then discarded, as when Soil_Index is outside MySoils.
    ''' </summary>
    Public Function RETURN_SoilChangeString(ByRef SL As List(Of SOIL_CHANGE), ByRef nSoil As Integer, ByRef MyN As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef iLayer As Integer, ByRef MyB As Boring, ByRef MyI As ProjectInformation) As String
        If SL.Count = 0 Then Return Nothing
        Dim i As Integer, s As String
        Dim uF As String = " pcf", uS As String = " ksf", g3 As String = " kcf", Spsf As String = " psf", LS As String = " ft/sec"
        Try
            ' MyU below 2 keeps the pcf, ksf and psf labels. Otherwise the labels come from the
            ' project's unit strings. Permeability is labelled per second in this overload.
            If MyU >= 2 Then Spsf = " " & MyI.UnitC : uF = " " & MyI.UnitDS : uS = " " & MyI.UnitS : g3 = " " & MyI.UnitS & "/m" : LS = " " & MyI.UnitL & "/sec"


            For i = 0 To SL.Count - 1
                s = ""
                If SL(i).IsAppliedToLayer = False Then
                    If SL(i).Soil_Index <> nSoil Then Continue For
                Else
                    ' Layer entries must match iLayer and must not exceed MyB.Nlayers().
                    If Not (SL(i).nLayer = iLayer And SL(i).nLayer <= MyB.Nlayers()) Then Continue For
                    ' This writes into the stored entry, so the list itself keeps the layer's soil
                    ' index after the call.
                    SL(i).Soil_Index = MyB.MyLayers(iLayer).LayerIndx
                End If
                ' The window is inclusive. An entry with nACT 2 and nFIN 4 is listed at stages 2,
                ' 3 and 4.
                If SL(i).nACT > MyN Then Continue For
                If SL(i).nFIN < MyN Then Continue For
                ' Codes 8 to 12 produce text only when SoilType is 1, and code 5 only when it is
                ' not. For SoilType 1, code 6 gives a notice line instead of a value, and code 5
                ' gives nothing, so the entry is skipped.
                Select Case SL(i).VAR
                    Case 0 : s = "gd= " & SL(i).VAL & uF & vbCrLf
                    Case 1 : s = "g'= " & SL(i).VAL & uF & vbCrLf
                    Case 2 : s = "gw= " & SL(i).VAL & uF & vbCrLf
                    Case 3 : s = "c'= " & SL(i).VAL & Spsf & vbCrLf
                    Case 4 : s = "fr= " & SL(i).VAL & " deg" & vbCrLf
                    Case 5
                        If MySoils(SL(i).Soil_Index).SoilType <> 1 Then s = "Non clay Spring KaP= " & SL(i).VAL & vbCrLf
                    Case 6
                        If MySoils(SL(i).Soil_Index).SoilType <> 1 Then s = "Non clay Spring KpP= " & SL(i).VAL & vbCrLf Else s = "Kp Change not applicable for clay type soil. " & vbCrLf
                    Case 7 : s = "Emult= " & SL(i).VAL & vbCrLf
                    Case 8 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Su= " & SL(i).VAL & Spsf & vbCrLf
                    Case 9 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Eu= " & SL(i).VAL & uS & vbCrLf
                    Case 10 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Kwu= " & SL(i).VAL & g3 & vbCrLf
                    Case 11 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Drained" & vbCrLf
                    Case 12 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Undrained" & vbCrLf
                    Case 13 : s = "Perm kZ= " & SL(i).VAL & LS & vbCrLf
                End Select
                ' Codes 2 and up get a side prefix from TYPE; codes 0 and 1 get only "Set:". A
                ' TYPE outside -1 to 1 leaves the line without the soil name.
                If SL(i).VAR >= 2 And s <> "" Then
                    ' The wall tag goes first here. Example: VAR 3, VAL 200, TYPE 0, AppliedWall
                    ' 1, soil "Sand" in US units gives "Both sides, Set: Sand LW: c'= 200 psf".
                    If s <> "" AndAlso SL(i).AppliedWall <> 0 Then
                        Select Case SL(i).AppliedWall
                            Case 1 : s = "LW: " & s
                            Case 2 : s = "RW: " & s
                        End Select
                    End If
                    Select Case SL(i).TYPE
                        Case -1 : s = "Upper sides, Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                        Case 0 : s = "Both sides, Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                        Case 1 : s = "Lower sides, Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                    End Select
                Else
                    If s <> "" Then s = "Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                End If
                RETURN_SoilChangeString = RETURN_SoilChangeString & s
            Next
        Catch ex As Exception
            RETURN_SoilChangeString = ""
        End Try
    End Function

    ''' <summary>
    ''' Same filtering and wording as the Boring overload, with these differences: layers come from
    ''' a SurfaceLine list indexed from 0, permeability is labelled per day, and the wall tag is
    ''' added after the side prefix.
    ''' </summary>
    Public Function RETURN_SoilChangeString(ByRef SL As List(Of SOIL_CHANGE), ByRef nSoil As Integer, ByRef MyN As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef iLayer As Integer, ByRef MyB As List(Of SurfaceLine), ByRef MyI As ProjectInformation) As String
        'Finds all the soil changes for the input soil number or layer and stage
        If SL.Count = 0 Then Return Nothing
        Dim i As Integer, s As String
        Dim uF As String = " pcf", uS As String = " ksf", g3 As String = " kcf", Spsf As String = " psf", LS As String = " ft/day"
        Try
            If MyU >= 2 Then Spsf = " " & MyI.UnitC : uF = " " & MyI.UnitDS : uS = " " & MyI.UnitS : g3 = " " & MyI.UnitS & "/m" : LS = " " & MyI.UnitL & "/day"


            For i = 0 To SL.Count - 1
                s = ""
                If SL(i).IsAppliedToLayer = False Then
                    If SL(i).Soil_Index <> nSoil Then Continue For
                Else
                    ' The bound check follows the match, so MyB(iLayer) is read only when iLayer
                    ' <= MyB.Count - 1.
                    If SL(i).nLayer <> iLayer Then Continue For
                    If SL(i).nLayer > MyB.Count - 1 Then Continue For
                    SL(i).Soil_Index = MyB(iLayer).Index
                End If
                If SL(i).nACT > MyN Then Continue For
                If SL(i).nFIN < MyN Then Continue For
                Select Case SL(i).VAR
                    Case 0 : s = "gd= " & SL(i).VAL & uF & vbCrLf
                    Case 1 : s = "g'= " & SL(i).VAL & uF & vbCrLf
                    Case 2 : s = "gw= " & SL(i).VAL & uF & vbCrLf
                    Case 3 : s = "c'= " & SL(i).VAL & Spsf & vbCrLf
                    Case 4 : s = "fr= " & SL(i).VAL & " deg" & vbCrLf
                    Case 5
                        If MySoils(SL(i).Soil_Index).SoilType <> 1 Then s = "Non clay Spring KaP= " & SL(i).VAL & vbCrLf
                    Case 6
                        If MySoils(SL(i).Soil_Index).SoilType <> 1 Then s = "Non clay Spring KpP= " & SL(i).VAL & vbCrLf Else s = "Kp Change not applicable for clay type soil. " & vbCrLf
                    Case 7 : s = "Emult= " & SL(i).VAL & vbCrLf
                    Case 8 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Su= " & SL(i).VAL & Spsf & vbCrLf
                    Case 9 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Eu= " & SL(i).VAL & uS & vbCrLf
                    Case 10 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Kwu= " & SL(i).VAL & g3 & vbCrLf
                    Case 11 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Drained" & vbCrLf
                    Case 12 : If MySoils(SL(i).Soil_Index).SoilType = 1 Then s = "Undrained" & vbCrLf
                    Case 13 : s = "Perm kZ= " & SL(i).VAL & LS & vbCrLf
                End Select
                ' Example: VAR 4, VAL 30, TYPE -1, soil "Clay A" gives "Upper sides, Set: Clay A
                ' fr= 30 deg" followed by vbCrLf.
                If SL(i).VAR >= 2 And s <> "" Then
                    Select Case SL(i).TYPE
                        Case -1 : s = "Upper sides, Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                        Case 0 : s = "Both sides, Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                        Case 1 : s = "Lower sides, Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                    End Select
                Else
                    If s <> "" Then s = "Set: " & MySoils(SL(i).Soil_Index).Name & " " & s
                End If
                ' The text already ends in vbCrLf, so " LW" or " RW" is added after the line
                ' break.
                If s <> "" AndAlso SL(i).AppliedWall <> 0 Then
                    Select Case SL(i).AppliedWall
                        Case 1 : s = s & " LW"
                        Case 2 : s = s & " RW"
                    End Select
                End If
                RETURN_SoilChangeString = RETURN_SoilChangeString & s
            Next
        Catch ex As Exception
            RETURN_SoilChangeString = ""
        End Try
    End Function


    ''' <summary>
    ''' Formats a single entry. There is no layer handling: the entry must match nSoil directly and
    ''' be active at MyN. Here code 5 on a SoilType 1 soil gives a notice, and the side prefix
    ''' carries no soil name.
    ''' </summary>
    Public Function RETURN_SoilChangeString(ByRef SL As SOIL_CHANGE, ByRef nSoil As Integer, ByRef MyN As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef MyI As ProjectInformation) As String
        Dim s As String
        Dim uF As String = " pcf", uS As String = " ksf", g3 As String = " kcf", Spsf As String = " psf", LS As String = " ft/day"
        Try
            If MyU >= 2 Then Spsf = " " & MyI.UnitC : uF = " " & MyI.UnitDS : uS = " " & MyI.UnitS : g3 = " " & MyI.UnitS & "/m" : LS = " " & MyI.UnitL & "/day"
            s = ""

            ' A skipped entry jumps to the append with s still "", so the function returns an
            ' empty string.
            If SL.Soil_Index <> nSoil Then GoTo LINE
            If SL.nACT > MyN Then GoTo LINE
            If SL.nFIN < MyN Then GoTo LINE
            Select Case SL.VAR
                Case 0 : s = "gd= " & SL.VAL & uF & vbCrLf
                Case 1 : s = "g'= " & SL.VAL & uF & vbCrLf
                Case 2 : s = "gw= " & SL.VAL & uF & vbCrLf
                Case 3 : s = "c'= " & SL.VAL & Spsf & vbCrLf
                Case 4 : s = "fr= " & SL.VAL & " deg" & vbCrLf
                Case 5
                    If MySoils(SL.Soil_Index).SoilType <> 1 Then s = "Non clay Spring KaP= " & SL.VAL & vbCrLf Else s = "Ka Change not applicable for clay type soil. " & vbCrLf
                Case 6
                    If MySoils(SL.Soil_Index).SoilType <> 1 Then s = "Non clay Spring KpP= " & SL.VAL & vbCrLf Else s = "Kp Change not applicable for clay type soil. " & vbCrLf
                Case 7 : s = "Emult= " & SL.VAL & vbCrLf
                Case 8 : If MySoils(SL.Soil_Index).SoilType = 1 Then s = "Su= " & SL.VAL & Spsf & vbCrLf
                Case 9 : If MySoils(SL.Soil_Index).SoilType = 1 Then s = "Eu= " & SL.VAL & uS & vbCrLf
                Case 10 : If MySoils(SL.Soil_Index).SoilType = 1 Then s = "Kwu= " & SL.VAL & g3 & vbCrLf
                Case 11 : If MySoils(SL.Soil_Index).SoilType = 1 Then s = "Drained" & vbCrLf
                Case 12 : If MySoils(SL.Soil_Index).SoilType = 1 Then s = "Undrained" & vbCrLf
                Case 13 : s = "Perm kZ= " & SL.VAL & LS & vbCrLf
            End Select
            If SL.VAR >= 2 And s <> "" Then
                Select Case SL.TYPE
                    Case -1 : s = "Upper sides, Set: " & s
                    Case 0 : s = "Both sides, Set: " & s
                    Case 1 : s = "Lower sides, Set: " & s
                End Select
            Else
                If s <> "" Then s = "Set: " & s
            End If
            If s <> "" AndAlso SL.AppliedWall <> 0 Then
                Select Case SL.AppliedWall
                    Case 1 : s = s & " LW"
                    Case 2 : s = s & " RW"
                End Select
            End If
LINE:
            RETURN_SoilChangeString += s

        Catch ex As Exception
            ' On any exception the function returns "".
            RETURN_SoilChangeString = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns True and writes VAL to MyVAL for the first VAR 4 entry, in list order, that matches
    ''' soil nSL, is active at MyN and applies to side DR_SIDE. Otherwise it returns False and
    ''' leaves MyVAL unchanged. Layer target and AppliedWall are not checked.
    ''' </summary>
    Public Function RETURN_SOilChangeFriction(ByRef SL As List(Of SOIL_CHANGE), ByRef nSL As Integer, ByRef MyN As Integer, ByRef MyVAL As Double, ByRef DR_SIDE As Integer) As Boolean
        Dim i As Integer
        RETURN_SOilChangeFriction = False
        If SL.Count = 0 Then Exit Function
        Try
            For i = 0 To SL.Count - 1
                With SL(i)
                    If .Soil_Index <> nSL Then Continue For
                    If .nACT > MyN Then Continue For
                    If .nFIN < MyN Then Continue For
                    If .VAR <> 4 Then Continue For
                    ' An entry is skipped only when its TYPE differs from DR_SIDE and is not 0.
                    ' Example: with DR_SIDE 1, TYPE 1 and TYPE 0 match, and TYPE -1 is skipped.
                    If DR_SIDE <> .TYPE Then If .TYPE <> 0 Then Continue For
                    MyVAL = .VAL : RETURN_SOilChangeFriction = True : Exit Function
                End With
            Next
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Same search over an array for VAR 3. An empty array has upper bound -1, so it returns False.
    ''' A Nothing element throws inside the Try, which ends the search with False.
    ''' </summary>
    Public Function RETURN_SOilChangeCeff(ByRef SL As SOIL_CHANGE(), ByRef nSL As Integer, ByRef MyN As Integer, ByRef MyVAL As Double, ByRef DR_SIDE As Integer) As Boolean
        Dim i As Integer
        RETURN_SOilChangeCeff = False
        If SL Is Nothing Then Exit Function
        Try
            For i = 0 To SL.GetUpperBound(0)
                With SL(i)
                    If .Soil_Index <> nSL Then Continue For
                    If .nACT > MyN Then Continue For
                    If .nFIN < MyN Then Continue For
                    If .VAR <> 3 Then Continue For
                    If DR_SIDE <> .TYPE Then If .TYPE <> 0 Then Continue For
                    MyVAL = .VAL : RETURN_SOilChangeCeff = True : Exit Function
                End With
            Next
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same search for VAR 8. The first match decides, so an earlier entry in the array hides a
    ''' later one for the same stage.
    ''' </summary>
    Public Function RETURN_SOilChangeSu(ByRef SL As SOIL_CHANGE(), ByRef nSL As Integer, ByRef MyN As Integer, ByRef MyVAL As Double, ByRef DR_SIDE As Integer) As Boolean
        Dim i As Integer
        RETURN_SOilChangeSu = False
        If SL Is Nothing Then Exit Function
        Try
            For i = 0 To SL.GetUpperBound(0)
                With SL(i)
                    If .Soil_Index <> nSL Then Continue For
                    If .nACT > MyN Then Continue For
                    If .nFIN < MyN Then Continue For
                    If .VAR <> 8 Then Continue For
                    If DR_SIDE <> .TYPE Then If .TYPE <> 0 Then Continue For
                    MyVAL = .VAL : RETURN_SOilChangeSu = True : Exit Function
                End With
            Next
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The first active entry with code 11 or 12 decides. Code 11 sets MyVAL False and code 12 sets
    ''' it True; either way the function returns True.
    ''' </summary>
    Public Function RETURN_SOilChangeUND(ByRef SL As SOIL_CHANGE(), ByRef nSL As Integer, ByRef MyN As Integer, ByRef MyVAL As Boolean, ByRef DR_SIDE As Integer) As Boolean
        Dim i As Integer
        RETURN_SOilChangeUND = False
        If SL Is Nothing Then Exit Function
        Try
            For i = 0 To SL.GetUpperBound(0)
                With SL(i)
                    If .Soil_Index <> nSL Then Continue For
                    If .nACT > MyN Then Continue For
                    If .nFIN < MyN Then Continue For
                    If .VAR = 11 Then
                        If DR_SIDE <> .TYPE Then If .TYPE <> 0 Then Continue For
                        MyVAL = False : RETURN_SOilChangeUND = True : Exit Function
                    ElseIf .VAR = 12 Then
                        If DR_SIDE <> .TYPE Then If .TYPE <> 0 Then Continue For
                        MyVAL = True : RETURN_SOilChangeUND = True : Exit Function
                    End If
                End With
            Next
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Writes one record. Fields are separated by DIVS, and VAR ends the line with vbCrLf. The
    ''' layer fields appear only for MyVER above 8.153, and AppliedWall is added on its own line
    ''' from 11.01 on. Example at 12 with ",": "2,5,0,30,1,False,0,4" then "0".
    ''' </summary>
    Public Function SoilChange_ToString(ByRef SL As SOIL_CHANGE, ByVal DIVS As String, ByRef MyVER As Double) As String
        If MyVER <= 8.153 Then
            SoilChange_ToString = SoilChange_ToString & SL.nACT & DIVS & SL.nFIN & DIVS & SL.TYPE & DIVS & SL.VAL & DIVS & SL.Soil_Index & DIVS & SL.VAR & vbCrLf

        Else
            SoilChange_ToString = SoilChange_ToString & SL.nACT & DIVS & SL.nFIN & DIVS & SL.TYPE & DIVS & SL.VAL & DIVS & SL.Soil_Index & DIVS & SL.IsAppliedToLayer & DIVS & SL.nLayer & DIVS & SL.VAR & vbCrLf

        End If
        If MyVER >= 11.01 Then SoilChange_ToString &= SL.AppliedWall & vbCrLf
    End Function

    ''' <summary>
    ''' Reads one record starting at position n. After each field, n moves past the field and its
    ''' separator, or past vbCrLf (two characters), so the caller can read the next record from the
    ''' returned n. A missing separator makes IndexOf return -1, and the exception from Substring is
    ''' passed on to the caller.
    ''' </summary>
    Public Sub String_ToSoilChange(ByRef SL As SOIL_CHANGE, ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
        Dim m As Integer
        Dim s As String
        m = e.IndexOf(DIVS, n) : s = e.Substring(n, m - n) : SL.nACT = CInt(s) : n = n + s.Length + 1
        m = e.IndexOf(DIVS, n) : s = e.Substring(n, m - n) : SL.nFIN = CInt(s) : n = n + s.Length + 1
        m = e.IndexOf(DIVS, n) : s = e.Substring(n, m - n) : SL.TYPE = CInt(s) : n = n + s.Length + 1
        m = e.IndexOf(DIVS, n) : s = e.Substring(n, m - n) : SL.VAL = CDbl(s) : n = n + s.Length + 1
        m = e.IndexOf(DIVS, n) : s = e.Substring(n, m - n) : SL.Soil_Index = CInt(s) : n = n + s.Length + 1
        ' Records from before 8.154 carry no layer fields, so the entry becomes soil-based with
        ' nLayer 1.
        If MyVER >= 8.154 Then
            m = e.IndexOf(DIVS, n) : s = e.Substring(n, m - n) : SL.IsAppliedToLayer = CBool(s) : n = n + s.Length + 1
            m = e.IndexOf(DIVS, n) : s = e.Substring(n, m - n) : SL.nLayer = CInt(s) : n = n + s.Length + 1
        Else : SL.IsAppliedToLayer = False : SL.nLayer = 1
        End If
        ' VAR is the last field on its line, so it ends at vbCrLf rather than at DIVS.
        m = e.IndexOf(vbCrLf, n) : s = e.Substring(n, m - n) : SL.VAR = CInt(s) : n = n + s.Length + 2
        ' From 11.01 on, AppliedWall follows on its own line; older records get 0, meaning all
        ' walls.
        If MyVER >= 11.01 Then
            m = e.IndexOf(vbCrLf, n) : s = e.Substring(n, m - n) : SL.AppliedWall = CInt(s) : n = n + s.Length + 2
        Else
            SL.AppliedWall = 0
        End If
    End Sub

    ''' <summary>
    ''' Multiplies VAL by a factor picked by VAR. Codes 0 to 2 use g, codes 3, 8 and 9 use S, code
    ''' 10 uses S/L and code 13 uses L. Angles, multipliers and the drained or undrained flags are
    ''' left unchanged. A VAR outside 0 to 13 leaves UC at 0, so VAL becomes 0.
    ''' </summary>
    Public Sub ModifyUnits_SoilChange(ByRef S As SOIL_CHANGE, ByVal Utemp As UnitConversion, ByVal DoRound As Boolean)

        Dim UC As Double
        Select Case S.VAR
            Case 0 : UC = Utemp.g
            Case 1 : UC = Utemp.g
            Case 2 : UC = Utemp.g
            Case 3 : UC = Utemp.S
            Case 4 : UC = 1.0#
            Case 5 : UC = 1.0#
            Case 6 : UC = 1.0#
            Case 7 : UC = 1.0#
            Case 8 : UC = Utemp.S
            Case 9 : UC = Utemp.S
            Case 10 : UC = Utemp.S / Utemp.L
            Case 11 : UC = 1.0#
            Case 12 : UC = 1.0#
            Case 13 : UC = Utemp.L
        End Select
        S.VAL *= UC
        ' Rounding keeps six decimals; for example 0.1234567 becomes 0.123457.
        If DoRound Then S.VAL = Math.Round(S.VAL, 6)
    End Sub

End Module
