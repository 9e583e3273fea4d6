' Defines the stored shape of a printed report and the shared counters that track how far a print
' job has got. A PrintReport lists section codes, detail codes and graph groups.
' SetDefaultPrintReports fills in a starting layout. PrintReport_ToString and String_ToPrintReport
' convert a report to and from one text format, and the reader walks a character cursor that
' depends on exactly what the writer emits. The module also draws a fixed text notice on a print
' page and holds a set of equation-inclusion flags that read and write themselves as XML.
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Module MOD_Reports
    ''' <summary>
    ''' Module-level print progress. These values keep their state between calls, so whatever resets
    ''' them for a new job is up to the callers.
    ''' </summary>
    Public PrintStep As Integer
    Public CurrentPage As Integer = 0
    Public PrintingIsDone As Boolean = False
    Public CurrentPrintSection As Integer = 0
    Public CurrentPrintStage As Integer = 0
    Public CurrentPrintGraph As Integer = 0
    Public CurrentPrintPage As Integer = 1
    Public CurrentPrintN1 As Integer = 0
    Public CurrentPrintN2 As Integer = 0
    Public CurrentPrintFooting As Integer = 0
    Public CurrentPrintWall As Integer = 0
    Structure Graph_I
        Dim Line1 As String
        Dim Line2 As String
        'REFERS TO GRAPH INDEX USED PREVIOUSLY At MAIN FORM
        'IT SELECTS GRAPHS TO BE PRINTED
        Dim IncludedGR() As Integer
    End Structure
    Structure PrintReport
        Dim Sections() As Integer
        Dim Detail() As Integer
        Dim nSTEP As Integer
        Dim graph() As Graph_I

        ''' <summary>
        ''' Runs in parallel with graph, one flag per graph. Both arrays are resized together and
        ''' must keep the same upper bound.
        ''' </summary>
        Dim printGraph() As Boolean
        Dim PrintSlopeDetail As Integer
    End Structure
    ''' <summary>
    ''' ReDim Preserve PR(0) keeps only the first report, or creates it when PR is Nothing, and then
    ''' overwrites its layout. Sections gets 18 entries: 30, then 0 through 15, then 22. Detail is
    ''' 0, 2, 3, 4, 5, 6. There are three graphs, and the first overlays indices 0, 1, 2, 3 and 7.
    ''' </summary>
    Public Sub SetDefaultPrintReports(ByRef PR() As PrintReport)
        ReDim Preserve PR(0)
        ReDim Preserve PR(0).Sections(0 To 17)
        PR(0).nSTEP = 2
        PR(0).Sections(0) = 30
        For i As Integer = 1 To 16
            PR(0).Sections(i) = i - 1
        Next
        PR(0).Sections(17) = 22

        ReDim Preserve PR(0).Detail(0 To 5)
        PR(0).Detail(0) = 0
        PR(0).Detail(1) = 2
        PR(0).Detail(2) = 3
        PR(0).Detail(3) = 4
        PR(0).Detail(4) = 5
        PR(0).Detail(5) = 6


        ReDim Preserve PR(0).graph(0 To 2)
        ReDim Preserve PR(0).printGraph(0 To 2)

        ReDim Preserve PR(0).graph(0).IncludedGR(0 To 4)
        PR(0).printGraph(0) = True
        PR(0).graph(0).Line1 = "Lateral Pressures"
        PR(0).graph(0).Line2 = " "
        PR(0).graph(0).IncludedGR(0) = 0
        PR(0).graph(0).IncludedGR(1) = 1
        PR(0).graph(0).IncludedGR(2) = 2
        PR(0).graph(0).IncludedGR(3) = 3
        PR(0).graph(0).IncludedGR(4) = 7

        ReDim Preserve PR(0).graph(1).IncludedGR(0)
        PR(0).printGraph(1) = True
        PR(0).graph(1).Line1 = "Bending Moments"
        PR(0).graph(1).Line2 = " "
        PR(0).graph(1).IncludedGR(0) = 4

        ReDim Preserve PR(0).graph(2).IncludedGR(0)
        PR(0).printGraph(2) = True
        PR(0).graph(2).Line1 = "Lateral Wall Deflections"
        PR(0).graph(2).Line2 = " "
        PR(0).graph(2).IncludedGR(0) = 6

    End Sub
    ''' <summary>
    ''' Appends to e rather than replacing it. Each array is written as its upper bound on its own
    ''' line, followed by its values joined by DIVS and ended with vbNewLine. For the default report
    ''' this gives "17", then the 18 section codes on one line. An empty Detail or IncludedGR array
    ''' writes -1 and no value line.
    ''' </summary>
    Public Sub PrintReport_ToString(ByRef P As PrintReport, ByRef e As String, ByRef DIVS As String)

        Dim upb As Integer
        Dim i As Integer
        Dim j As Integer

        upb = P.Sections.GetUpperBound(0)
        e = e & upb & vbNewLine
        If upb > 0 Then
            For i = 0 To upb - 1
                e = e & P.Sections(i) & DIVS
            Next
        End If
        ' Sections is always written with at least one value, so Sections must not be empty here.
        e = e & P.Sections(upb) & vbNewLine

        upb = P.Detail.GetUpperBound(0)
        e = e & upb & vbNewLine
        e = e & P.nSTEP & vbNewLine
        If upb >= 0 Then
            For i = 0 To upb - 1
                e = e & P.Detail(i) & DIVS
            Next
            e = e & P.Detail(upb) & vbNewLine
        End If

        upb = P.graph.GetUpperBound(0)
        e = e & upb & vbNewLine
        For i = 0 To upb
            ' A Boolean concatenated to a string gives "True" or "False", which CBool reads back.
            e = e & P.printGraph(i) & DIVS
            e = e & P.graph(i).Line1 & DIVS
            e = e & P.graph(i).Line2 & vbNewLine

            Dim upbK As Integer
            upbK = P.graph(i).IncludedGR.GetUpperBound(0)
            e = e & upbK & vbNewLine
            If upbK >= 0 Then
                For j = 0 To upbK - 1
                    e = e & P.graph(i).IncludedGR(j) & DIVS
                Next
                e = e & P.graph(i).IncludedGR(upbK) & vbNewLine
            End If
        Next
    End Sub
    ''' <summary>
    ''' Parses one report starting at index nST of e and returns the cursor just past it, so a
    ''' caller can go on reading the text that follows. The cursor moves forward by the length of
    ''' each value as re-converted to text, plus 1 for DIVS or 2 for vbNewLine. DIVS must therefore
    ''' be a single character, and numbers must be in the plain form the writer produces. For
    ''' example, a stored "17" read as 17 advances the cursor by 2 + 2.
    ''' </summary>
    Public Function String_ToPrintReport(ByRef P As PrintReport, ByVal nST As Integer, ByRef e As String, ByRef DIVS As String) As Integer
        Dim m As String
        Dim L As Integer = e.Length - 1
        Dim cnt As Integer = nST
        m = GetTextToChar(e, cnt, L, vbNewLine, True)

        Dim i As Integer
        Dim j As Integer
        Dim upb As Integer
        Dim upbK As Integer

        upb = CInt(m)
        cnt = cnt + m.Length + 2
        ' ReDim Preserve resizes in place, so entries beyond the new bound are dropped and the
        ' rest are then overwritten.
        ReDim Preserve P.Sections(0 To upb)
        If upb > 0 Then
            For i = 0 To upb - 1
                P.Sections(i) = CInt(GetTextToChar(e, cnt, L, DIVS, True))
                m = P.Sections(i).ToString
                cnt = cnt + m.Length + 1
            Next
        End If
        P.Sections(upb) = CInt(GetTextToChar(e, cnt, L, vbNewLine, True))
        m = P.Sections(upb).ToString
        cnt = cnt + m.Length + 2

        upb = GetTextToChar(e, cnt, L, vbNewLine, True)
        m = upb.ToString
        cnt = cnt + m.Length + 2

        ' nSTEP follows the Detail upper bound, mirroring the order in which PrintReport_ToString
        ' writes them.
        P.nSTEP = GetTextToChar(e, cnt, L, vbNewLine, True)
        m = P.nSTEP.ToString
        cnt = cnt + m.Length + 2

        If upb >= 0 Then
            ReDim Preserve P.Detail(0 To upb)
            For i = 0 To upb - 1
                P.Detail(i) = CInt(GetTextToChar(e, cnt, L, DIVS, True))
                m = P.Detail(i).ToString
                cnt = cnt + m.Length + 1
            Next
            P.Detail(upb) = CInt(GetTextToChar(e, cnt, L, vbNewLine, True))
            m = P.Detail(upb).ToString
            cnt = cnt + m.Length + 2
        End If

        upb = GetTextToChar(e, cnt, L, vbNewLine, True)
        m = upb.ToString
        cnt = cnt + m.Length + 2

        If upb >= 0 Then
            ReDim Preserve P.graph(0 To upb)
            ReDim Preserve P.printGraph(0 To upb)
            ' The last graph is handled after this loop. When the loop exits, i equals upb, which
            ' is why the lines below can index with i.
            For i = 0 To upb - 1
                P.printGraph(i) = CBool(GetTextToChar(e, cnt, L, DIVS, True))
                m = P.printGraph(i).ToString
                cnt = cnt + m.Length + 1

                ' Titles are advanced by their own length, so a title that contains DIVS or a line
                ' break would throw the cursor off.
                P.graph(i).Line1 = GetTextToChar(e, cnt, L, DIVS, True)
                m = P.graph(i).Line1
                cnt = cnt + m.Length + 1

                P.graph(i).Line2 = GetTextToChar(e, cnt, L, vbNewLine, True)
                m = P.graph(i).Line2
                cnt = cnt + m.Length + 2


                upbK = GetTextToChar(e, cnt, L, vbNewLine, True)
                m = upbK.ToString
                cnt = cnt + m.Length + 2

                If upbK >= 0 Then
                    ReDim Preserve P.graph(i).IncludedGR(0 To upbK)
                    For j = 0 To upbK - 1
                        P.graph(i).IncludedGR(j) = CInt(GetTextToChar(e, cnt, L, DIVS, True))
                        m = P.graph(i).IncludedGR(j).ToString
                        cnt = cnt + m.Length + 1
                    Next
                    P.graph(i).IncludedGR(upbK) = CInt(GetTextToChar(e, cnt, L, vbNewLine, True))
                    m = P.graph(i).IncludedGR(upbK).ToString
                    cnt = cnt + m.Length + 2
                End If

            Next

            P.graph(upb).Line1 = GetTextToChar(e, cnt, L, DIVS, True)
            m = P.graph(i).Line1
            cnt = cnt + m.Length + 1

            P.graph(upb).Line2 = GetTextToChar(e, cnt, L, vbNewLine, True)
            m = P.graph(i).Line2
            cnt = cnt + m.Length + 2


            upbK = GetTextToChar(e, cnt, L, vbNewLine, True)
            m = upbK.ToString
            cnt = cnt + m.Length + 2

            If upbK >= 0 Then
                ReDim Preserve P.graph(upb).IncludedGR(0 To upbK)
                For j = 0 To upbK - 1
                    P.graph(upb).IncludedGR(j) = CInt(GetTextToChar(e, cnt, L, DIVS, True))
                    m = P.graph(upb).IncludedGR(j).ToString
                    cnt = cnt + m.Length + 1
                Next
                P.graph(upb).IncludedGR(upbK) = CInt(GetTextToChar(e, cnt, L, vbNewLine, True))
                m = P.graph(i).IncludedGR(upbK).ToString
                cnt = cnt + m.Length + 2
            End If
        End If

        ' The returned value is the position of the first character after this report.
        String_ToPrintReport = cnt
    End Function

    ''' <summary>
    ''' Draws a five-line text block with its top-left corner at (Xo, Yo) using 8-point Arial. The
    ''' text includes the company from the project info and the current project file name. The
    ''' return value is a fixed 60 and does not depend on the text's measured height.
    ''' </summary>
    Public Function PrintShortLicenseNotice(ByVal Xo As Integer, ByVal Yo As Integer, ByRef ev As PrintPageEventArgs)
        Dim MyGraphics As Graphics = ev.Graphics
        Dim MyPen As New Pen(Color.Black)
        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
        Dim MyBrush As New SolidBrush(Color.Black)
        Dim LicText As String = "DEEP 2008: ZALREREL ENGINEERING PROGRAM - OUTPUT COMPLETED. www.zalrerel.com" & vbNewLine
        LicText = LicText & "THIS PROGRAM IS PROTECTED BY U.S. COPYRIGHT LAWS AS DESCRIBED IN THE EULA. UNAUTHORIZED COPYING IS PROHIBITED." & vbNewLine
        LicText = LicText & "LICENSED TO: " & MOD_3D_Project.GeneralInfo.Company & " BY ZALREREL LLC UNDER SPECIFIC LICENCE." & vbNewLine
        LicText = LicText & "File: " & MyProjectFilename & vbNewLine
        LicText = LicText & Today.TimeOfDay.ToString
        MyGraphics.DrawString(LicText, MyFont, MyBrush, CSng(Xo), CSng(Yo))
        'proof of printing
        Return 60
    End Function


    ''' <summary>
    ''' Flags that control which groups of equations are included in the output. Each flag defaults
    ''' to True.
    ''' </summary>
    Public Class DeepEXequationOptions
        Public IncludePreliminaryKaKpEquations As Boolean = True
        'relative to the effective pressures only
        Public IncludeBasalFScalculations As Boolean = True
        Public IncludeCloughEquations As Boolean = True

        Public Function Clone() As DeepEXequationOptions
            Dim o As New DeepEXequationOptions
            o.IncludeBasalFScalculations = Me.IncludeBasalFScalculations
            o.IncludeCloughEquations = Me.IncludeCloughEquations
            o.IncludePreliminaryKaKpEquations = Me.IncludePreliminaryKaKpEquations
            Return o
        End Function
        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child element per flag.
        ''' Each Boolean becomes its text form, "True" or "False".
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "DeepEXequationOptions")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("IncludeBasalFScalculations", Me.IncludeBasalFScalculations)
            w.WriteElementString("IncludeCloughEquations", Me.IncludeCloughEquations)
            w.WriteElementString("IncludePreliminaryKaKpEquations", Me.IncludePreliminaryKaKpEquations)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of an element written by WriteToXML. Each text is converted
        ''' implicitly to Boolean, so text that cannot be converted throws. Names that are not
        ''' recognised are ignored, and a flag whose node is absent keeps its current value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            Dim K As Xml.XmlNode
            For Each K In wn
                Select Case K.LocalName
                    Case "IncludeBasalFScalculations"
                        Me.IncludeBasalFScalculations = K.InnerText
                    Case "IncludeCloughEquations"
                        Me.IncludeCloughEquations = K.InnerText
                    Case "IncludePreliminaryKaKpEquations"
                        Me.IncludePreliminaryKaKpEquations = K.InnerText
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Both fields default to a single space instead of an empty string.
    ''' </summary>
    Public Class TableRow2
        Public Header As String = " "
        Public Text As String = " "
    End Class
End Module
