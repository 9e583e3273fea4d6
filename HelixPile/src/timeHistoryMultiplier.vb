' Holds a time history as two parallel lists of times and multiplier values, paired by index. The
' lists are filled empty, from a name with a zero starting point, from copied lists, or by
' sampling a sine. The history is written out in several forms: as two text files plus a
' timeSeries Path line on file number 1, which the caller must already have open; as blocks on a
' StreamWriter, either raw or integrated once or twice by the trapezoid rule; or as an XML element
' that ReadFromXML loads back.
Option Explicit On
Public Class timeHistoryMultiplier
    Public name As String
    Public m As New List(Of Double)
    Public t As New List(Of Double)
    Public Sub New()
    End Sub
    Public Sub New(name)
        Me.name = name
        m.Add(0)
        t.Add(0)
    End Sub
    ''' <summary>
    ''' Appends 101 samples at times 0, dt, …, 100·dt after any existing points, so a history made
    ''' with New(name) keeps its (0,0) point at the front.
    ''' </summary>
    Public Sub MakeSinsoidal(ByRef dt As Double, ByRef w As Double)
        name = "Sinsoidal"
        For TimI = 0 To 100
            t.Add(TimI * dt)
            m.Add(Math.Sin(w * TimI * dt))
        Next
    End Sub
    ''' <summary>
    ''' The given lists are copied element by element, so later changes to them do not reach this
    ''' object; t must have at least as many entries as m.
    ''' </summary>
    Public Sub New(name As String, m As List(Of Double), t As List(Of Double))
        Me.name = name
        Me.m.Clear()
        Me.t.Clear()
        For i = 0 To m.Count - 1
            Me.m.Add(m(i))
            Me.t.Add(t(i))
        Next
    End Sub
    Public Function copyMe()
        Dim tht As New timeHistoryMultiplier
        tht.name = name
        For i = 0 To m.Count - 1
            tht.m.Add(m(i))
            tht.t.Add(t(i))
        Next
        Return tht
    End Function
    Public Sub record(id As Integer, tclsavedir As String)
        ' Reuses file number 2 for each of the two data files in turn, so each must be closed
        ' before the next FileOpen.
        FileOpen(2, tclsavedir & "timeTH" & id & ".txt", OpenMode.Output)
        For tI = 0 To t.Count - 1
            PrintLine(2, t(tI))
        Next
        FileClose(2)
        'Open an output file.
        FileOpen(2, tclsavedir & "valuesTH" & id & ".txt", OpenMode.Output)
        For tI = 0 To m.Count - 1
            PrintLine(2, m(tI))
        Next
        FileClose(2)
        ' The command names the data files without a directory, so they are looked up relative to
        ' wherever the command is run.
        PrintLine(1, "timeSeries Path " & id & " -fileTime timeTH" & id & ".txt -filePath valuesTH" & id & ".txt")
    End Sub
    Public Sub recordTH(ByRef name As String, ByRef id As Integer, ByRef outputfile As IO.StreamWriter)
        outputfile.WriteLine(name & " " & id & " type " & 1)
        For timeI = 0 To m.Count - 1
            outputfile.WriteLine(t(timeI) & " " & m(timeI))
        Next
    End Sub
    ''' <summary>
    ''' Integrates m twice by the trapezoid rule. For example, m = 0, 2, 2 at t = 0, 1, 2 gives dv =
    ''' 0, 1, 3 and written values 0, 0.5, 2.5.
    ''' </summary>
    Public Sub recordTHdisp(ByRef name As String, ByRef id As Integer, ByRef outputfile As IO.StreamWriter)
        outputfile.WriteLine(name & " " & id & " type " & 1)
        Dim dv As New List(Of Double)
        Dim v As Double = 0
        For timeI = 0 To m.Count - 1
            If timeI = 0 Then
                dv.Add(0)
            Else
                dv.Add(v + (m(timeI) + m(timeI - 1)) / 2 * (t(timeI) - t(timeI - 1)))
                v = v + (m(timeI) + m(timeI - 1)) / 2 * (t(timeI) - t(timeI - 1))
            End If
        Next
        v = 0
        For timeI = 0 To m.Count - 1
            If timeI = 0 Then
                outputfile.WriteLine(t(timeI) & " " & 0)
            Else
                ' Here + binds tighter than &, so the running sum is computed as a number before
                ' it is joined to the time text.
                outputfile.WriteLine(t(timeI) & " " & v + (dv(timeI) + dv(timeI - 1)) / 2 * (t(timeI) - t(timeI - 1)))
                v = v + (dv(timeI) + dv(timeI - 1)) / 2 * (t(timeI) - t(timeI - 1))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Integrates m once by the trapezoid rule, starting at 0. For example, m = 0, 2, 2 at t = 0,
    ''' 1, 2 writes 0, 1, 3.
    ''' </summary>
    Public Sub recordTHvel(ByRef name As String, ByRef id As Integer, ByRef outputfile As IO.StreamWriter)
        outputfile.WriteLine(name & " " & id & " type " & 1)
        Dim v As Double = 0
        For timeI = 0 To m.Count - 1
            If timeI = 0 Then
                outputfile.WriteLine(t(timeI) & " " & 0)
            Else
                outputfile.WriteLine(t(timeI) & " " & v + (m(timeI) + m(timeI - 1)) / 2 * (t(timeI) - t(timeI - 1)))
                v = v + (m(timeI) + m(timeI - 1)) / 2 * (t(timeI) - t(timeI - 1))
            End If
        Next
    End Sub
    Public Sub recordOpensees(id As Integer, tclsavedir As String)
        FileOpen(2, tclsavedir & "timeTH" & id & ".txt", OpenMode.Output)
        For tI = 0 To t.Count - 1
            PrintLine(2, t(tI))
        Next
        FileClose(2)
        'Open an output file.
        FileOpen(2, tclsavedir & "valuesTH" & id & ".txt", OpenMode.Output)
        For tI = 0 To m.Count - 1
            PrintLine(2, m(tI))
        Next
        FileClose(2)
        ' Unlike record, this gives full paths, with backslashes turned into forward slashes for
        ' the Tcl script.
        PrintLine(1, "timeSeries Path " & id & " -fileTime " & tclsavedir.Replace("\", "/") & "timeTH" & id & ".txt -filePath " & tclsavedir.Replace("\", "/") & "valuesTH" & id & ".txt")
    End Sub
    Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)
        x.WriteStartElement("TimeHistory")
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("name", name)
        For wvI = 0 To m.Count - 1
            x.WriteElementString("scaleValue", m(wvI))
        Next
        For wvI = 0 To t.Count - 1
            x.WriteElementString("timeValue", t(wvI))
        Next
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Values are converted from their text implicitly. Times and values are paired only by their
    ''' order in the XML, so the two counts must match.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xL As System.Xml.XmlNode)
        m.Clear()
        t.Clear()
        For Each x1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case x1.LocalName
                Case "name"
                    name = x1.InnerText
                Case "scaleValue"
                    m.Add(x1.InnerText)
                Case "timeValue"
                    t.Add(x1.InnerText)
            End Select
        Next
    End Sub
End Class
