' Restores a wale segment's saved settings from XML, and writes and reads the analysis results of
' a whole list of segments. ReadXML walks the child elements of one saved segment and picks a
' target by element name. Plain values are converted straight into fields. Nested elements go to
' helper readers, which fill collections, nodes or the existing start and end points. The shared
' results pair works by position: the writer emits one WalerResults element per segment in list
' order, and the reader hands the n-th WalerResults element back to L(n). The list must therefore
' already hold the segments in the order they were written.
Imports HelixPile.MOD_Propietà_Progetto
Imports HelixPile.MOD_Drilledpile
Imports HelixPile.MOD_3D_GUI
Imports HelixPile.MOD_NodeClass_DrillePile
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_Jet_Grouting
Imports HelixPile.MOD_Predefinite
Imports HelixPile.MOD_FEM
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_SezioneCA
Imports HelixPile.MOD_SezioneAcciaio
Imports HelixPile.MOD_STRANDS
Imports HelixPile.MOD_FESI
Imports HelixPile.MOD_Diaframmi_NEW
Imports HelixPile.MOD_Tiranti
Imports Microsoft.Office.Interop
Imports HelixPile.MOD_Shotcrete
Imports System.Math
Imports HelixPile.MOD_SoldierPile
Imports HelixPile.RipartitoreForm_New
Imports HelixPile.MOD_Drain_Elements
Imports HelixPile.MOD_Perimeters3D
Imports HelixPile.FormSEGMENTI3D

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment


        '<summary>Distanza per la posizione di effettivo contatto tra la faccia laterale di un pilastro e il fianco della piastra trasversale del waler</summary>


        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)


            ' Element names not listed here fall through the Select without effect, and a missing
            ' element leaves its field at its current value. Text that CInt, CDbl or CBool cannot
            ' convert raises an exception, which stops the read partway with earlier fields
            ' already set.
            For Each childnode As Xml.XmlNode In wn
                Select Case childnode.LocalName
                    Case Is = "Name"
                        Name = childnode.InnerText
                    Case Is = "WP_Index"
                        WP_Index = CInt(childnode.InnerText)
                    Case Is = "SP_Index"
                        SP_Index = CInt(childnode.InnerText)
                    Case Is = "WS_Index"
                        WS_Index = CInt(childnode.InnerText)
                    Case Is = "WL_Index"
                        WL_Index = CInt(childnode.InnerText)
                    Case Is = "WalerSectionType"
                        WalerSectionType = CInt(childnode.InnerText)
                    Case Is = "IsCapBeam"
                        IsCapBeam = CBool(childnode.InnerText)
                    Case Is = "HYDlocation"
                        ' Each HYDlocation element appends a new entry and existing entries are
                        ' not cleared, so reading into a segment that already holds locations adds
                        ' to them.
                        Dim HYDlocation As New HYDwaleLocationData
                        ReadHYDwaleLocationDataToXML(childnode.ChildNodes, HYDlocation)
                        HYDlocations.Add(HYDlocation)

                    Case Is = "HYDseg"
                        ' Like HYDlocation, each HYDseg element adds one entry to HYDsegs rather
                        ' than replacing the list.
                        Dim HYDseg As New HYDwaleSEG
                        ReadHYDsegToXML(childnode.ChildNodes, HYDseg)
                        HYDsegs.Add(HYDseg)

                    Case Is = "HYDcomponents"
                        ' The whole component collection is read by the shared helper in one call,
                        ' using the element's children.
                        HYDwaleComponent.ReadXMLlist(childnode.ChildNodes, HYDcomponents)

                    Case Is = "UseWallSegment"
                        UseWallSegment = CBool(childnode.InnerText)
                    Case Is = "Z"
                        Z = CDbl(childnode.InnerText)
                    Case Is = "AutoZ"
                        AutoZ = CBool(childnode.InnerText)
                    Case Is = "StartPT"
                        ' ReadXML is called on the StartPT object already held by the segment, so
                        ' StartPT and EndPT must exist before reading.
                        StartPT.ReadXML(childnode.ChildNodes)
                    Case Is = "EndPT"
                        EndPT.ReadXML(childnode.ChildNodes)
                    ' N1 and N2 both land in the N1 field of the start and end points. For any
                    ' field that both these elements and the StartPT/EndPT elements set, element
                    ' order decides which value stays.
                    Case Is = "N1"
                        StartPT.N1 = CInt(childnode.InnerText)
                    Case Is = "N2"
                        EndPT.N1 = CInt(childnode.InnerText)

                    Case Is = "RM1"
                        RM1 = CInt(childnode.InnerText)
                    Case Is = "RV1"
                        RV1 = CInt(childnode.InnerText)
                    Case Is = "RP1"
                        RP1 = CInt(childnode.InnerText)
                    Case Is = "RM2"
                        RM2 = CInt(childnode.InnerText)
                    Case Is = "RV2"
                        RV2 = CInt(childnode.InnerText)
                    Case Is = "RP2"
                        RP2 = CInt(childnode.InnerText)


                    ' IsVar1 and IsVar2 set IsVAR on the start and end points, not on the segment
                    ' itself.
                    Case Is = "IsVar1"
                        StartPT.IsVAR = CBool(childnode.InnerText)
                    Case Is = "IsVar2"
                        EndPT.IsVAR = CBool(childnode.InnerText)

                    Case Is = "UserActive"
                        UserActive = CBool(childnode.InnerText)
                    Case Is = "IsActive"
                        ' The boolean array is filled by the helper from the element node itself,
                        ' not from its child list.
                        ReadBooleanArrayFromXML(childnode, IsActive)

                    Case Is = "nNodes"
                        nNodes = CInt(childnode.InnerText)

                    Case Is = "StartWalerIndex"
                        StartWalerIndex = CInt(childnode.InnerText)
                    Case Is = "EndWalerIndex"
                        EndWalerIndex = CInt(childnode.InnerText)

                    Case Is = "StartWalerTag"
                        StartWalerTag = childnode.InnerText
                    Case Is = "EndWalerTag"
                        EndWalerTag = childnode.InnerText

                    ' These element names are matched literally, so changing the strings would
                    ' stop values in files saved under these names from loading.
                    Case Is = "UseLoadingPatters"
                        UseLoadingPatters = CBool(childnode.InnerText)
                    Case Is = "LoadingPattens"
                        ReadWaleLoadingPatternsXML(childnode.ChildNodes, LoadingPatterns)

                    Case Is = "VerticalSpacingOption"
                        VerticalSpacingOption = CInt(childnode.InnerText)
                    Case Is = "VerticalSpacingUser"
                        VerticalSpacingUser = CDbl(childnode.InnerText)
                    Case Is = "LpinOffsetStart"
                        LpinOffsetStart = CDbl(childnode.InnerText)
                    Case Is = "LpinOffsetEnd"
                        LpinOffsetEnd = CDbl(childnode.InnerText)
                    Case Is = "MC_L"
                        ' MC_L is filled from the element node by the list helper, like IsActive
                        ' above.
                        ReadDoubleListFromXML(childnode, MC_L)

                    Case Is = "EndJointUseMainType"
                        EndJointUseMainType = CBool(childnode.InnerText)
                    Case Is = "FrictionReductionMode"
                        FrictionReductionMode = CInt(childnode.InnerText)
                    Case Is = "deltaInterface"
                        deltaInterface = CDbl(childnode.InnerText)
                    Case Is = "LoadAnalysisMode"
                        LoadAnalysisMode = CInt(childnode.InnerText)

                    Case Is = "ConnectToBracingLine"
                        ConnectToBracingLine = CBool(childnode.InnerText)
                    Case Is = "ConnectedBracingLineTag"
                        ConnectedBracingLineTag = childnode.InnerText
                    Case Is = "X_START"
                        ' X_START and X_END are read through the node helper, which receives the
                        ' element itself.
                        ReadNodeFromXML(childnode, X_START)
                    Case Is = "X_END"
                        ReadNodeFromXML(childnode, X_END)

                    Case Is = "Tag"
                        Tag = childnode.InnerText
                    Case Is = "UseCustomAngle"
                        UseCustomAngle = CBool(childnode.InnerText)
                    Case Is = "CustomAngle"
                        CustomAngle = CDbl(childnode.InnerText)
                    Case Is = "ConnectionTypeToStartWaler"
                        ConnectionTypeToStartWaler = CInt(childnode.InnerText)
                    Case Is = "ConnectionTypeToEndWaler"
                        ConnectionTypeToEndWaler = CInt(childnode.InnerText)
                    Case Is = "StartFixPointType"
                        StartFixPointType = CInt(childnode.InnerText)
                    Case Is = "EndFixPointType"
                        EndFixPointType = CInt(childnode.InnerText)
                    Case Is = "EndConnectionIsLoadedFromPreviousWaler"
                        EndConnectionIsLoadedFromPreviousWaler = CBool(childnode.InnerText)
                    Case Is = "StartConnectionIsLoadedFromPreviousWaler"
                        StartConnectionIsLoadedFromPreviousWaler = CBool(childnode.InnerText)
                    Case Is = "ExtendEndToWalerTag"
                        ExtendEndToWalerTag = childnode.InnerText
                    Case Is = "ExtendStartToWalerTag"
                        ExtendStartToWalerTag = childnode.InnerText
                    Case Is = "ExtendWalerEndType"
                        ExtendWalerEndType = CInt(childnode.InnerText)
                    Case Is = "ExtendWalerStartType"
                        ExtendWalerStartType = CInt(childnode.InnerText)


                    Case Is = "StrutPositionAnalysis"
                        StrutPositionAnalysis = CInt(childnode.InnerText)
                    Case Is = "ConnectionStartIsFixed"
                        ConnectionStartIsFixed = CBool(childnode.InnerText)
                    Case Is = "ConnectionEndIsFixed"
                        ConnectionEndIsFixed = CBool(childnode.InnerText)

                    Case Is = "OffsetFromWallType"
                        OffsetFromWallType = CInt(childnode.InnerText)
                    Case Is = "OffsetFromWall"
                        OffsetFromWall = CDbl(childnode.InnerText)

                End Select

            Next

            ' Negative WL_Index values are raised to 0 after the loop, so a stored -1 loads as 0.
            ' Because this runs last, it applies whatever the element order and also when the file
            ' had no WL_Index element.
            If WL_Index < 0 Then WL_Index = 0

        End Sub

        ''' <summary>
        ''' Wraps all segments' results in one element named GENNAME, tagged with ID "List", so
        ''' ReadXMLresultsList can later map them back by position.
        ''' </summary>
        Public Shared Sub WriteXMLresultsList(ByRef wn As Xml.XmlWriter,
                                              ByRef L As List(Of WaleSegment),
                                              Optional ByRef GENNAME As String = "WalerResultsList")


            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "List")

            ' Items holds the last index, not the count: three segments write "2", and an empty
            ' list writes "-1".
            Dim IDX = L.Count - 1
            wn.WriteElementString("Items", CStr(IDX))

            ' cnt starts at -1 and is incremented before use, so the first segment gets ID "0",
            ' matching its position in L.
            Dim cnt As Integer = -1

            For Each elem In L
                cnt += 1
                elem.WriteXMLresults(wn, CStr(cnt), "WalerResults")
            Next

            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Items, the ID attributes and any element other than WalerResults are ignored. Only the
        ''' order of WalerResults elements ties each one to a segment.
        ''' </summary>
        Public Shared Sub ReadXMLresultsList(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of WaleSegment))

            Dim IDX As Integer = -1
            For Each elem As Xml.XmlNode In wn

                Select Case elem.LocalName
                    Case Is = "WalerResults"
                        IDX += 1
                        ' A file with more WalerResults elements than L has entries makes L(IDX)
                        ' throw ArgumentOutOfRangeException. With fewer, the trailing segments
                        ' keep their current results.
                        L(IDX).ReadXMLresults(elem.ChildNodes)
                End Select
            Next

        End Sub


    End Class

End Module
