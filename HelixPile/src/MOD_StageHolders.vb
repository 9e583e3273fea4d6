' Groups one wall, a gravity-wall record, groundwater and an ordered list of construction stages
' into a StageHolder, with a slot for wall results. New stages are built by copying the last
' stage. Clone deep-copies each part into a fresh holder. The holder is written to XML and rebuilt
' by dispatching each child element on its local name.
Imports System.Xml

Module MOD_StageHolders
    Public Class StageHolder
        Public MyWall As New WallInstance
        Public RT_Wal As New MOD_RT_WALL.RT_Wall
        Public S As New List(Of Stage)
        Public Wres As New MOD_WallResults.WallResults
        Public Water As GroundWater
        Public LoadTestIndex As Integer = -1
        ''' <summary>
        ''' Copies every part of the last stage into the new one, so a new stage starts identical to
        ''' the one before it; with an empty list nothing is added.
        ''' </summary>
        Public Sub AddStage()
            ' With three stages the new one is named "Stage 3", the index it takes in the list.
            Dim T0 As Integer = S.Count - 1
            Dim NewS As New Stage
            If T0 < 0 Then Exit Sub
            S(T0).Copy(NewS, True, True, True, True)
            NewS.Name = "Stage " & (T0 + 1)
            S.Add(NewS)
        End Sub
        ''' <summary>
        ''' When only one stage is left, the call returns and the list keeps that stage; otherwise
        ''' MyN must be a valid index into S.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            Dim T0 As Integer = S.Count - 1
            If T0 = 0 Then Exit Sub
            S.RemoveAt(MyN)
        End Sub
        ''' <summary>
        ''' Overwrites stage MyN2 with every part of stage MyN1; neither list length nor order
        ''' changes.
        ''' </summary>
        Public Sub CopyStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            S(MyN1).Copy(S(MyN2), True, True, True, True)
        End Sub
        ''' <summary>
        ''' Wres and LoadTestIndex are not copied, so the clone keeps their defaults.
        ''' </summary>
        Public Function Clone() As StageHolder

            Dim SH As New StageHolder
            MyWall.Copy(SH.MyWall, True)
            MOD_RT_WALL.Copy_RT_Wall(RT_Wal, SH.RT_Wal)
            For Each S0 As Stage In S
                Dim S02 As New Stage
                S0.Copy(S02, True, True, True, True)
                SH.S.Add(S02)
            Next

            MODwater.CopyWater(Water, SH.Water, True, False)
            Return SH
        End Function
        ''' <summary>
        ''' The running position (0, 1, 2, …) becomes each holder's ID attribute.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of StageHolder))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim i As Integer = -1
            For Each T0 As StageHolder In L
                i = i + 1
                T0.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("StageHolder")
            w.WriteAttributeString("ID", ID)
            MyWall.WriteToXML(w, "Wall")
            WriteGroundWaterToXML(w, Water, "Water")
            If RT_Wal IsNot Nothing Then
                RT_Wal.WriteToXML(w, "Gravity wall")
            End If
            Stage.WriteXMLlist(w, "Stages", S)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is emptied first, so the result holds only what this node list supplies; children
        ''' named other than StageHolder are skipped.
        ''' </summary>
        Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of StageHolder))
            L.Clear()
            For Each WNN As XmlNode In wn
                Dim wnStr = WNN.LocalName
                If wnStr = "StageHolder" Then
                    Dim T0 As New StageHolder
                    T0.ReadXML(WNN)
                    L.Add(T0)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Child elements with names not listed below are ignored, leaving those members as
        ''' constructed.
        ''' </summary>
        Sub ReadXML(ByRef wn As XmlNode)
            For Each WNN As XmlNode In wn
                Dim wnStr = WNN.LocalName
                Select Case wnStr
                    Case "WallInstance"
                        MyWall.ReadXML(WNN.ChildNodes)
                    Case "GroundWater"
                        ReadGroundWaterXML(WNN.ChildNodes, Water)


                    Case "RT_Wall"
                        RT_Wal.ReadXML(WNN)
                    Case "Stages"
                        Stage.ReadXMLlist(WNN.ChildNodes, S)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The second flag sets UseWallFRP on every stage.
        ''' </summary>
        Public Sub ApplyWallFrictionUse(ByRef UseWallFRA As Boolean, ByRef UseWallFRB As Boolean)
            If S.Count = 0 Then Exit Sub
            For j As Integer = 0 To S.Count - 1
                S(j).UseWallFRA = UseWallFRA
                S(j).UseWallFRP = UseWallFRB
            Next
        End Sub
        ''' <summary>
        ''' Only stages with an active wall count: active heights 2.5 and 4.0 give 4.0, and with
        ''' none active the result is 0.
        ''' </summary>
        Public Function GetMaxExcavationHeight() As Double
            Dim MaxH As Double = 0
            For Each T As Stage In S
                If T.BaseWallIsActive Or T.AnyWallIsActive Then
                    MaxH = Math.Max(MaxH, T.GetExcavationHeight)
                End If
            Next
            Return MaxH
        End Function
    End Class

End Module
