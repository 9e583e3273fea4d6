''' <summary>
''' Holds profiles of cohesive strength against elevation. Each SuProfile owns a list of
''' SuProfilePoint entries with elevation, Su and OCR, and returns an interpolated point at any
''' elevation once Sort has put them in descending elevation order. Profiles and points are saved
''' and loaded as XML through paired list and item writers and readers. The list writers number
''' items from 1 as their ID. A shared CounterNextTag builds TAG strings, is saved with each profile
''' and is raised on load, so new tags don't reuse loaded ones. Tags also map profiles back to list
''' positions.
''' </summary>
Module MOD_SuProfile

    Public Class SuProfile
        Public SoilIndex As Integer = 0 ' l'indice nella soil list classica
        Public Name As String
        Public PT As List(Of SuProfilePoint) = New List(Of SuProfilePoint) ' Profili di resistenza coesiva
        Public TAG As String


        ''' <summary>
        ''' Leaves TAG as Nothing and doesn't touch the counter; Clone and ReadXMLlist use it so
        ''' copies and loaded profiles keep the tag they are given.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(SetTag As Boolean)

            ' The counter advances even when SetTag is False, so numbers can be skipped; with the
            ' counter at 3, New(True) gives "SUPROFILE_4".
            CounterNextTag = CounterNextTag + 1
            If SetTag Then Me.TAG = "SUPROFILE_" & CounterNextTag

        End Sub


        ''' <summary>
        ''' Deep copy of the list; a Nothing list gives Nothing back, not an empty list.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SuProfile)) As List(Of SuProfile)

            If L Is Nothing Then Return Nothing

            Dim myLc As New List(Of SuProfile)

            For Each M In L
                myLc.Add(M.Clone)
            Next

            Return myLc

        End Function

        Public Function Clone() As SuProfile

            Dim SU As New SuProfile()

            SU.SoilIndex = Me.SoilIndex
            SU.Name = Me.Name
            ' Points are cloned so editing the copy leaves the original intact, but TAG is copied
            ' as is, so ReturnFromTag matches whichever of the two comes first in a list.
            SU.PT = SuProfilePoint.CloneList(Me.PT)
            SU.TAG = Me.TAG

            Return SU

        End Function

        Public Sub Move(ByRef dz As Double) ' Shift the profile by a verical quantity dz

            ' Every point moves by the same amount, so the descending order that
            ' ReturnValueAtElevation relies on is kept.
            For Each M In Me.PT
                M.EL += dz
            Next

        End Sub

        ''' <summary>
        ''' Writes an element named GENNAME with ID "List"; each profile's ID is its 1-based
        ''' position, and a Nothing list still writes the empty wrapper element.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of SuProfile), Optional ByRef GENNAME As String = "SuProfileList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")


            Dim I As Integer
            If (Not (L Is Nothing)) Then
                For Each M In L
                    I = I + 1
                    M.WriteToXML(w, I)
                Next
            End If

            w.WriteEndElement()

        End Sub
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("SuProfile")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("SoilIndex", SoilIndex)
            w.WriteElementString("TAG", TAG)
            ' The shared counter is saved with each profile, so every entry carries the value
            ' current when the file was written.
            w.WriteElementString("CounterNextTag", CounterNextTag)

            SuProfilePoint.WriteXMLlist(w, PT, "PT")

            w.WriteEndElement()

        End Sub

        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each e As Xml.XmlNode In wn
                Select Case e.LocalName
                    Case "Name"
                        Me.Name = e.InnerText
                    Case "SoilIndex"
                        ' The text is converted implicitly to Integer; text that is not numeric
                        ' throws instead of being skipped.
                        Me.SoilIndex = e.InnerText
                    Case "PT"
                        SuProfilePoint.ReadXMLlist(e.ChildNodes, Me.PT)
                    Case "TAG"
                        Me.TAG = e.InnerText
                    Case "CounterNextTag"
                        ' Max keeps the counter from going backwards, so after loading several
                        ' profiles it holds the largest saved value.
                        CounterNextTag = Math.Max(CounterNextTag, CInt(e.InnerText))
                End Select
            Next

        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SuProfile))

            ' The caller's variable gets a new list, dropping anything it held; child nodes not
            ' named SuProfile are ignored.
            L = New List(Of SuProfile)

            For Each e As Xml.XmlNode In wn
                Select Case e.LocalName
                    Case "SuProfile"
                        Dim m As New SuProfile()
                        m.ReadXML(e.ChildNodes)
                        L.Add(m)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Pairwise exchange sort into descending elevation, e.g. 0, -5, -2 becomes 0, -2, -5.
        ''' Swaps store clones, so after a swap the list holds new point objects and outside
        ''' references to the old ones no longer point into it.
        ''' </summary>
        Public Sub Sort()
            If PT Is Nothing OrElse PT.Count < 2 Then Exit Sub

            For I As Integer = 0 To Me.PT.Count - 2
                For J As Integer = I + 1 To Me.PT.Count - 1
                    If Me.PT(J).EL > Me.PT(I).EL Then
                        Dim M As New SuProfilePoint
                        M = Me.PT(J).Clone()
                        Me.PT(J) = Me.PT(I).Clone()
                        Me.PT(I) = M.Clone()
                    End If
                Next
            Next
        End Sub

        Public Function ReturnValueAtElevation(ByRef EL As Double) As SuProfilePoint

            ' At least two points are needed, and an elevation above the first or below the last
            ' point gives Nothing.
            If PT Is Nothing OrElse PT.Count <= 1 Then Return Nothing
            If EL > PT(0).EL Then Return Nothing
            If EL < PT(PT.Count - 1).EL Then Return Nothing

            ' i dati sono sottointesi come ordinati in senso decrescente
            ' posso arrivare solo fino alla penultimo
            For I As Integer = 0 To PT.Count - 2
                ' Both bounds are inclusive and the scan starts at the top, so with points at 0,
                ' -5 and -10 an EL of -5 is taken from the segment 0 to -5.
                If EL <= PT(I).EL And EL >= PT(I + 1).EL Then
                    Dim M As New SuProfilePoint
                    M = SuProfilePoint.FindValBetween(PT(I), PT(I + 1), EL)
                    Return M ' trovato il punto
                End If
            Next

            Return Nothing

        End Function


        ''' <summary>
        ''' Returns the first profile whose TAG equals MyTag, or Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef MyTag As String, ByRef L As List(Of SuProfile)) As SuProfile
            If L Is Nothing Then Return Nothing
            For Each M In L
                If M.TAG = MyTag Then Return M
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Gives the 0-based position of the first matching tag, or -1 when the list is Nothing or
        ''' no tag matches.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef MyTag As String, ByRef L As List(Of SuProfile)) As Integer

            If L Is Nothing Then Return -1
            Dim k = -1
            For Each M In L
                k += 1
                If M.TAG = MyTag Then Return k
            Next
            Return -1

        End Function
        Public Shared Function ReturnIndexListAndClear(ByRef LTAGS As List(Of String), ByRef L As List(Of SuProfile)) As List(Of Integer)

            Dim kk As New List(Of Integer)
            If LTAGS.Count > 0 Then
                ' Walks backwards so RemoveAt doesn't shift entries not yet visited. Tags with no
                ' profile are removed from the caller's list. Indices come out in reverse order:
                ' with LTAGS {A,B,C} where C sits at 0, A at 2 and B is missing, LTAGS becomes
                ' {A,C} and the result is {0,2}.
                For I = LTAGS.Count - 1 To 0 Step -1
                    Dim k = ReturnIndexFromTag(LTAGS(I), L)
                    If k < 0 Then
                        LTAGS.RemoveAt(I)
                    Else
                        kk.Add(k)
                    End If
                Next
            End If

            Return kk

        End Function

        ' Changes all unit system
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByRef DoRound As Boolean)

            ' All points are scaled first (Su by u.c, EL by u.L); rounding, when asked, then sets
            ' Su to u.rc and EL to u.rL decimal places.
            For Each SUT In Me.PT
                SUT.Su *= u.c
                SUT.EL *= u.L
            Next

            If DoRound Then

                For Each SUT In Me.PT
                    SUT.Su = Math.Round(SUT.Su, u.rc)
                    SUT.EL = Math.Round(SUT.EL, u.rL)
                Next

            End If


        End Sub

        ''' <summary>
        ''' One counter shared by every profile; it feeds the "SUPROFILE_n" tags.
        ''' </summary>
        Public Shared CounterNextTag As Integer

        ' Maximum cohesive resistance
        Public Function ReturnMaxSu() As Double
            ' tmax starts at 0, so an empty list or one with only negative Su values returns 0.
            Dim tmax As Double
            For Each val As SuProfilePoint In PT
                tmax = Math.Max(val.Su, tmax)
            Next
            Return tmax
        End Function

    End Class

    Public Class SuProfilePoint
        Public EL As Double ' Cordinata, deve essere un numero negativo dentro al terreno
        Public Su As Double ' Coesione totale
        Public OCR As Double = 1 ' Rapporto di sovraconsolidazione

        ''' <summary>
        ''' Callers pass p1 as the upper point and p2 as the lower one. Su and OCR are each found at
        ''' EL through Mod_Math.Find_VALinBetweenX, and the result carries the requested EL.
        ''' </summary>
        Public Shared Function FindValBetween(ByRef p1 As SuProfilePoint, ByRef p2 As SuProfilePoint, ByRef EL As Double) As SuProfilePoint

            Dim M As New SuProfilePoint
            M.Su = Mod_Math.Find_VALinBetweenX(EL, p2.EL, p2.Su, p1.EL, p1.Su)
            M.OCR = Mod_Math.Find_VALinBetweenX(EL, p2.EL, p2.OCR, p1.EL, p1.OCR)
            ' OCR is never returned below 1, whatever the two end points hold.
            M.OCR = Math.Max(1, M.OCR)
            M.EL = EL

            Return M
        End Function


        Public Function Clone() As SuProfilePoint

            Dim p As New SuProfilePoint()

            p.Su = Me.Su
            p.EL = Me.EL
            p.OCR = Me.OCR

            Return p

        End Function


        ''' <summary>
        ''' Same rule as the profile list copy: a Nothing list gives Nothing back.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SuProfilePoint)) As List(Of SuProfilePoint)

            If L Is Nothing Then Return Nothing

            Dim myLc As New List(Of SuProfilePoint)

            For Each M In L
                myLc.Add(M.Clone)
            Next

            Return myLc

        End Function


        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of SuProfilePoint), Optional ByRef GENNAME As String = "SuProfilePointList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")

            Dim I As Integer
            If (Not (L Is Nothing)) Then
                For Each M In L
                    I = I + 1
                    ' Each point's ID is its 1-based position in the list.
                    M.WriteToXML(w, I)
                Next
            End If

            w.WriteEndElement()

        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SuProfilePoint))

            L = New List(Of SuProfilePoint)

            For Each e As Xml.XmlNode In wn
                Select Case e.LocalName
                    Case "SuProfilePoint"
                        Dim m As New SuProfilePoint()
                        m.ReadXML(e.ChildNodes)
                        L.Add(m)
                End Select
            Next

        End Sub
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("SuProfilePoint")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Su", Su)
            w.WriteElementString("EL", EL)
            w.WriteElementString("OCR", OCR)
            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Elements missing from the XML keep the defaults: EL and Su stay 0 and OCR stays 1.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each e As Xml.XmlNode In wn
                Select Case e.LocalName
                    Case "Su"
                        Me.Su = e.InnerText
                    Case "EL"
                        Me.EL = e.InnerText
                    Case "OCR"
                        Me.OCR = e.InnerText
                End Select
            Next

        End Sub

    End Class

End Module
