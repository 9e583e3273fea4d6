' Keeps the display settings of one axis of a borehole column and carries them through copying and
' an XML round trip, and rescales adjustable text by separate horizontal and vertical factors.
' Clone gives an independent copy whose two fonts are new Font objects, while numbers, flags and
' colors are copied as values. WriteToXML emits one element with a child element per setting, and
' ReadFromXml takes the child nodes of such an element and matches each by local name, so child
' order does not matter and unknown names are skipped.
Partial Module MOD_BoreholeLogTemplate
    ''' <summary>
    ''' class for storing settings of individual axis of individual column
    ''' </summary>
    Public Class BoreholeColumnAxisSetting
        Public Type As Integer
        Public SubType As Integer
        Public AutoScale As Boolean
        Public ValMin As Double
        Public ValMax As Double
        Public MajorStep As Double
        Public MinorStepVisible As Boolean
        Public MinorStep As Double
        Public HeaderTitle As String
        ''' <summary>
        ''' Each instance creates its own fonts, so two settings never share a Font unless one is
        ''' assigned to the other afterwards.
        ''' </summary>
        Public HeaderFont As New Font("Arial", 8)
        Public ValueFont As New Font("Arial", 6)
        Public MarkerStyle As Integer   'index of markerstyle
        Public MarkerSize As Integer
        Public UseBackColor As Boolean = True
        Public BackColor As Color = Color.Black
        Public FrontColor As Color = Color.Black
        Public LineIsVisible As Boolean = False
        Public ShowValue As Boolean   'switch for showing data value


        Public Function Clone() As BoreholeColumnAxisSetting
            ' Strings are immutable, so sharing HeaderTitle is harmless, but the fonts are cloned
            ' so the copy does not hold the same Font objects as the source.
            Return New BoreholeColumnAxisSetting With {.Type = Type, .SubType = SubType, .AutoScale = AutoScale, .ValMin = ValMin, .ValMax = ValMax,
                .MajorStep = MajorStep, .MinorStepVisible = MinorStepVisible, .MinorStep = MinorStep, .HeaderTitle = HeaderTitle, .HeaderFont = CType(HeaderFont.Clone, Font),
                .ValueFont = CType(ValueFont.Clone, Font), .MarkerStyle = MarkerStyle, .MarkerSize = MarkerSize, .UseBackColor = UseBackColor, .BackColor = BackColor, .FrontColor = FrontColor,
                .LineIsVisible = LineIsVisible, .ShowValue = ShowValue}
        End Function
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("BoreholeColumnAxisSetting")

            w.WriteStartAttribute("ID", ID)
            ' CStr and the later CDbl/CBool both use the current culture, so a file must be read
            ' under the same decimal and boolean formatting it was written with.
            w.WriteElementString("Type", CStr(Type))
            w.WriteElementString("SubType", CStr(SubType))
            w.WriteElementString("AutoScale", CStr(AutoScale))
            w.WriteElementString("ValMin", CStr(ValMin))
            w.WriteElementString("ValMax", CStr(ValMax))
            w.WriteElementString("MajorStep", CStr(MajorStep))
            w.WriteElementString("HeaderTitle", HeaderTitle)
            w.WriteElementString("MinorStepVisible", CStr(MinorStepVisible))
            w.WriteElementString("MinorStep", CStr(MinorStep))
            ' The read side hands this element's child nodes to FontFromXML, so each font is one
            ' nested element named HeaderFont or ValueFont.
            FontToXML(HeaderFont, w, "HeaderFont")
            FontToXML(ValueFont, w, "ValueFont")
            w.WriteElementString("MarkerStyle", CStr(MarkerStyle))
            w.WriteElementString("MarkerSize", CStr(MarkerSize))
            w.WriteElementString("UseBackColor", CStr(UseBackColor))
            ' ToArgb packs alpha and RGB into one signed Integer, e.g. opaque black becomes
            ' -16777216, which FromArgb turns back into the same ARGB value.
            w.WriteElementString("BackColor", CStr(BackColor.ToArgb))
            w.WriteElementString("FrontColor", CStr(FrontColor.ToArgb))
            w.WriteElementString("LineIsVisible", CStr(LineIsVisible))
            w.WriteElementString("ShowValue", CStr(ShowValue))


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of one setting element; a missing child leaves the current
        ''' value, a repeated child keeps the last one, and text that cannot be converted throws.
        ''' </summary>
        Public Sub ReadFromXml(ByRef xl As Xml.XmlNodeList)
            For Each xn As Xml.XmlNode In xl
                Select Case xn.LocalName
                    Case "Type"
                        Me.Type = CInt(xn.InnerText)
                    Case "SubType"
                        Me.SubType = CInt(xn.InnerText)
                    Case "AutoScale"
                        Me.AutoScale = CBool(xn.InnerText)
                    Case "ValMin"
                        Me.ValMin = CDbl(xn.InnerText)
                    Case "ValMax"
                        Me.ValMax = CDbl(xn.InnerText)
                    Case "MajorStep"
                        Me.MajorStep = CDbl(xn.InnerText)
                    Case "MinorStepVisible"
                        Me.MinorStepVisible = CBool(xn.InnerText)
                    Case "MinorStep"
                        Me.MinorStep = CDbl(xn.InnerText)
                    Case "HeaderTitle"
                        Me.HeaderTitle = xn.InnerText
                    Case "HeaderFont"
                        FontFromXML(Me.HeaderFont, xn.ChildNodes)
                    Case "MarkerStyle"
                        Me.MarkerStyle = CInt(xn.InnerText)
                    Case "MarkerSize"
                        Me.MarkerSize = CInt(xn.InnerText)
                    Case "BackColor"
                        Dim arg As Integer = CInt(xn.InnerText)
                        ' FromArgb yields an unnamed color, so it compares unequal to Color.Black
                        ' even with the same ARGB value.
                        Me.BackColor = Color.FromArgb(arg)
                    Case "UseBackColor"
                        Me.UseBackColor = CBool(xn.InnerText)
                    Case "FrontColor"
                        Dim arg As Integer = CInt(xn.InnerText)
                        Me.FrontColor = Color.FromArgb(arg)
                    Case "ValueFont"
                        FontFromXML(Me.ValueFont, xn.ChildNodes)
                    Case "LineIsVisible"
                        Me.LineIsVisible = CBool(xn.InnerText)
                    Case "ShowValue"
                        Me.ShowValue = CBool(xn.InnerText)
                End Select
            Next
        End Sub
    End Class
    Partial Public Class AdjustableText
        ''' <summary>
        ''' With xf = 2 and yf = 0.5, X = 10 and Y = 40 both become 20; CInt rounds halves to even,
        ''' so 1.25 * 2 = 2.5 becomes 2.
        ''' </summary>
        Public Sub Rescale(ByRef xf As Double, ByRef yf As Double, ByVal RescaleText As Boolean)
            X = CInt(X * xf)
            Y = CInt(Y * yf)
            ' A Width or Height of zero or less is left as is, so only positive sizes are scaled.
            If Width > 0 Then Width = CInt(Width * xf)
            If Height > 0 Then Height = CInt(Height * yf)
            If RescaleText Then
                ' Using the smaller factor keeps text inside the more shrunken direction: size 10
                ' with factors 2 and 0.5 becomes 5.
                Dim s = Math.Min(xf, yf)
                Dim fs = CSng(MyFont.Size * s)
                MyFont = New Font(MyFont.FontFamily, fs, MyFont.Style)
            End If
        End Sub

    End Class

End Module
