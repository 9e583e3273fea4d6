' Extends the CPT log with depth lookups, interval statistics, a pore-pressure (u2) plot, XML
' persistence and two text-file importers. FindIndexAtDepth is the shared lookup.
' AdjustSoilAtDepth and the FindAverage/Findlow functions use it to turn interval ends into sample
' indexes, then reduce the samples between them to one value, returning False when either end has
' no classified sample. WriteToXML and ReadFromXML mirror each other; Number_of_Samples is written
' before the sample list so the reader can size Samples first. The ACS and GEF importers read a
' file opened by number line by line, append samples through AddCPTlogPoint, chain each StartDepth
' to the previous EndDepth, and finish by converting units through HandleACSUnits.
Imports System.Xml
Imports HelixPile.ModMain
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODsoils

Partial Module MOD_ImportCPT

    Partial Public Class CPTlog

        ''' <summary>
        ''' Draws the u2 curve beside the other CPT graphs, sharing their vertical scale SCLy and
        ''' depth range MyGS.Ymin/Ymax. Any runtime error jumps to L0, so the plot is silently left
        ''' incomplete instead of raising.
        ''' </summary>
        Public Sub Draw_u2graphBase(ByRef g As Graphics, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef AddYtittle As Integer, ByRef xpixel As Integer)
            On Error GoTo L0
            Dim MyGSCPT As New GraphSetting


            Dim x As Double = Me.MaxU

            With MyGSCPT

                .MajorGridX = 10
                .MinorGridX = 5
                If Project3D.GeneralInfo.UnitSystem > 1 Then
                    .MajorGridX = 200
                    .MinorGridX = 100
                End If
                ' Xmax and Xmin are snapped to grid multiples with one extra grid step of margin.
                ' Example: MaxU = 37 and grid 10 gives Round(3.7) = 4, so Xmax = 50; MinU = -3
                ' gives Round(-0.3) = 0, so Xmin = -10. Math.Round uses banker's rounding, so
                ' exact halves go to the even multiple.
                .Xmax = Math.Round((x / .MajorGridX), 0) * .MajorGridX + .MajorGridX
                .Xmin = Math.Round((Me.MinU / .MajorGridX), 0) * .MajorGridX - .MajorGridX
                .XaxisPen = New Pen(Color.Black)
                .XaxisPen.Width = 1

                .UseAutoScale = False
                .MajorGridPenX = New Pen(Color.DarkGray)
                .MajorGridPenX.Width = 1
                .MajorGridPenY = New Pen(Color.LightGray)
                .MajorGridPenY.Width = 1
                .MinorGridPenX = New Pen(Color.LightGray)
                .MinorGridPenX.Width = 1
                .MinorGridPenY = New Pen(Color.DarkGray)
                .MinorGridPenY.Width = 1

                .LegendLocate = 3
                .ShowLegend = True
                .TickSizeX = 8
                .TickSizeY = 10
                .UseMajorGridX = True
                .UseMajorGridY = True
                .UseMajorTickX = True
                .UseMajorTickY = True

                .UseMinorGridX = False
                .UseMinorGridY = False
                .UseMinorTickX = True
                .UseMinorTickY = False

                .ReverseY = True
                .Xtitle = "CPT u2 (" & Project3D.GeneralInfo.UnitS & ")"

                .ScaleY = SCLy
                .UseAutoScale = False
                .ReverseX = False
                .Ymax = MyGS.Ymax
                .Ymin = MyGS.Ymin

                .CustomLocateZeroX = True
                Dim xp As Integer = xpixel
                ' Shifts the plot down by the gap between this graph's Ymax and the caller's Ymax,
                ' converted to pixels with the shared vertical scale.
                Dim yp As Integer = Yo + (.Ymax - Ymax) * SCLy

                .CustomLocation.X = xp
                .CustomLocation.Y = yp
                ' Horizontal pixels per unit, e.g. MyWidth 200 over the range -10..50 gives 200 /
                ' 60 ≈ 3.33.
                .ScaleX = MyWidth / (.Xmax - .Xmin)

                DrawXAxis(g, xp, yp - 40 - AddYtittle, MyGSCPT, MyFontTitle, MyFont)

                Dim n As Integer = Me.Samples.GetUpperBound(0)
                Dim CPT() As Double
                Dim Depth() As Double
                ReDim CPT(n)
                ReDim Depth(n)
                Dim i As Integer
                Dim FirstSample As Integer
                ' Finds the first sample with SBTn > 0. If none exists, i ends one past the upper
                ' bound and no u2 values are filled in.
                For i = 0 To Me.Samples.GetUpperBound(0)
                    If Me.Samples(i).SBTn > 0 Then Exit For
                Next i
                FirstSample = i
                For i = 0 To n
                    ' Depth is measured down from Ymax so it plots on the same reversed axis as
                    ' the other graphs. Samples before FirstSample keep u2 = 0 in the plotted
                    ' array.
                    Depth(i) = Ymax - Me.Samples(i).EndDepth
                    If i >= FirstSample Then
                        CPT(i) = Me.Samples(i).MyData.u2
                    End If
                Next i

                ' Moves the custom origin to where x = 0 falls. With Xmin = -10 and ScaleX ≈ 3.33,
                ' the origin shifts about 33 pixels right.
                xp = xp + MyGSCPT.ScaleX * (0 - MyGSCPT.Xmin)
                MyGSCPT.CustomLocation.X = xp
                Draw_NewSingleArrayGraph(g, CPT, Depth, 1, MyGSCPT, DrawResultsSettings(47), MyGSCPT.ScaleX, xp, Xo, Yo, True, "", 0, DrawResultsSettings(47).MyFillBrush, False, MyGSCPT, 2, MyFont)
            End With
L0:
        End Sub
        Public Function FindIndexAtDepth(ByRef MyDepth As Double) As Integer
            'finds the CPT sample at Depth MyDepth
            FindIndexAtDepth = -1
            ' Logs with fewer than two samples (upper bound below 1) never yield an index.
            If Samples.GetUpperBound(0) < 1 Then Exit Function
            For i As Integer = 0 To Samples.GetUpperBound(0)
                ' The first sample whose StartDepth..EndDepth range contains the depth wins. A
                ' depth exactly on a shared boundary therefore resolves to the shallower sample.
                If MyDepth >= Samples(i).StartDepth And MyDepth <= Samples(i).EndDepth Then
                    ' A matching but unclassified sample (SBTn <= 0) gives -1, and the search
                    ' stops there instead of trying the next sample.
                    If Samples(i).SBTn <= 0 Then
                        FindIndexAtDepth = -1
                    Else
                        FindIndexAtDepth = i
                    End If
                    Exit For
                End If
            Next i

        End Function
        Public Function AdjustSoilAtDepth(ByRef MySL As Soil, ByRef MyDepth As Double, ByRef MyI As ProjectInformation, Optional IsRad As Boolean = False, Optional OptAdjustE As Boolean = True, Optional OptAdjustKoOCR As Boolean = True) As Boolean
            'adjust the properties of MySL from the sample that is at the depth MyDepth
            AdjustSoilAtDepth = True
            ' qC is set to -1 before the lookup, so on a False return it still holds -1.
            MySL.qC = -1
            Dim i As Integer = FindIndexAtDepth(MyDepth)
            If i < 0 Then
                AdjustSoilAtDepth = False
                Exit Function
            End If
            Samples(i).AdjustSoilProp(MySL, MyI, IsRad, OptAdjustE, OptAdjustKoOCR)

        End Function
        Public Function FindAveragePHI(ByRef Depth1 As Double, ByRef Depth2 As Double, ByRef MyFR As Double, ByRef IsRad As Boolean, ByRef tempUserCode As General_SoilCode, ByRef UndrainedState As Integer) As Boolean


            ' Both interval ends must land on classified samples; otherwise the function exits
            ' with the default False and MyFR is left untouched.
            Dim i1 As Integer = FindIndexAtDepth(Depth1)
            Dim i2 As Integer = FindIndexAtDepth(Depth2)
            If i1 < 0 Or i2 < 0 Then Exit Function
            If Samples(i1).SBTn <= 0 Or Samples(i2).SBTn <= 0 Then Exit Function
            Dim n As Integer = i2 - i1, m As Integer = -1
            Dim x(n) As Double
            For i As Integer = i1 To i2
                m = m + 1
                x(m) = Samples(i).MeanPhi
                ' Samples of general type 1 stay in the array as zeros when UndrainedState > 0, so
                ' they still count towards the average rather than being skipped.
                If Samples(i).ReturnGeneralSoilType(Samples(i).SBTn) = 1 AndAlso UndrainedState > 0 Then x(m) = 0
            Next
            MyFR = Array_FindAverage(x)

            If tempUserCode.S(0).F_Fr <> 1 Then
                ' The reduction factor divides tan(phi), not phi itself. Example: phi 30° with
                ' F_Fr 1.25 gives atan(0.577 / 1.25) ≈ 24.8°.
                MyFR = Math.Atan(Math.Tan(MyFR * Math.PI / 180) / tempUserCode.S(0).F_Fr) * 180 / Math.PI
            End If

            ' The average is built in degrees and converted to radians only at the end.
            If IsRad Then MyFR = MyFR * (Math.PI / 180)
            Return True
        End Function
        Public Function FindAverageSU(ByRef Depth1 As Double, ByRef Depth2 As Double, ByRef MySU As Double, ByRef tempUserCode As General_SoilCode, ByRef UndrainedState As Integer) As Boolean

            Dim i1 As Integer = FindIndexAtDepth(Depth1)
            Dim i2 As Integer = FindIndexAtDepth(Depth2)
            If i1 < 0 Or i2 < 0 Then Exit Function
            If Samples(i1).SBTn <= 0 Or Samples(i2).SBTn <= 0 Then Exit Function
            Dim n As Integer = i2 - i1, m As Integer = -1
            Dim x(n) As Double
            For i As Integer = i1 To i2
                m = m + 1
                x(m) = Samples(i).MeanSu
                ' The opposite of FindAveragePHI: type-1 samples contribute zero strength when
                ' UndrainedState is 0, and still count in the average.
                If Samples(i).ReturnGeneralSoilType(Samples(i).SBTn) = 1 AndAlso UndrainedState = 0 Then
                    x(m) = 0
                End If

            Next
            MySU = Array_FindAverage(x)

            If tempUserCode.S(0).F_Su <> 1 Then
                ' Example: a mean Su of 50 with F_Su 1.5 becomes about 33.3.
                MySU = MySU / tempUserCode.S(0).F_Su
            End If
            Return True
        End Function
        ''' <summary>
        ''' Averages MeanEs over the samples between the two depths, with the same lookup and False
        ''' return rules as FindAverageSU but no soil-type filtering or factor.
        ''' </summary>
        Public Function FindAverageE(ByRef Depth1 As Double, ByRef Depth2 As Double, ByRef MyE As Double) As Boolean

            Dim i1 As Integer = FindIndexAtDepth(Depth1)
            Dim i2 As Integer = FindIndexAtDepth(Depth2)
            If i1 < 0 Or i2 < 0 Then Exit Function
            If Samples(i1).SBTn <= 0 Or Samples(i2).SBTn <= 0 Then Exit Function
            Dim n As Integer = i2 - i1, m As Integer = -1
            Dim x(n) As Double
            For i As Integer = i1 To i2
                m = m + 1
                x(m) = Samples(i).MeanEs
            Next
            MyE = Array_FindAverage(x)
            Return True
        End Function

        ''' <summary>
        ''' Returns the smallest qt between the two depths, using the same index lookup and False
        ''' return rules as the averaging functions.
        ''' </summary>
        Public Function Findlow_qt(ByRef Depth1 As Double, ByRef Depth2 As Double, ByRef qval As Double) As Boolean

            Dim i1 As Integer = FindIndexAtDepth(Depth1)
            Dim i2 As Integer = FindIndexAtDepth(Depth2)
            If i1 < 0 Or i2 < 0 Then Exit Function
            If Samples(i1).SBTn <= 0 Or Samples(i2).SBTn <= 0 Then Exit Function
            Dim n As Integer = i2 - i1, m As Integer = -1
            Dim x(n) As Double
            For i As Integer = i1 To i2
                m = m + 1
                x(m) = Samples(i).MyData.qt
            Next
            qval = Array_FindMin(x)
            Return True

        End Function
        Public Function Findaverage_qt(ByRef Depth1 As Double, ByRef Depth2 As Double, ByRef qval As Double) As Boolean

            Dim i1 As Integer = FindIndexAtDepth(Depth1)
            Dim i2 As Integer = FindIndexAtDepth(Depth2)
            If i1 < 0 Or i2 < 0 Then Exit Function
            If Samples(i1).SBTn <= 0 Or Samples(i2).SBTn <= 0 Then Exit Function
            Dim n As Integer = i2 - i1, m As Integer = -1
            Dim x(n) As Double
            For i As Integer = i1 To i2
                m = m + 1
                x(m) = Samples(i).MyData.qt
            Next
            qval = Array_FindAverage(x)
            Return True
        End Function

        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            ' Number_of_Samples holds the upper bound (count minus one), which is the value
            ' ReadFromXML passes to ReDim.
            Number_of_Samples = Samples.GetUpperBound(0)
            x.WriteStartElement("CPTlog")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Name)
            Number_of_Samples = Me.Samples.GetUpperBound(0)
            ' Numeric fields are written through implicit string conversion, and ReadFromXML
            ' converts them back with CInt/CDbl.
            x.WriteElementString("Number_of_Samples", Number_of_Samples)
            x.WriteElementString("Test_Depth", Test_Depth)
            x.WriteElementString("WaterDepth", WaterDepth)
            x.WriteElementString("Units", Units)
            x.WriteElementString("nKT", nKT)
            x.WriteElementString("alpha", alpha)
            x.WriteElementString("Maxfs", Maxfs)
            x.WriteElementString("Maxqt", Maxqt)
            x.WriteElementString("MaxU", MaxU)
            x.WriteElementString("MinU", MinU)
            x.WriteElementString("ExplorationTypeCPT", ExplorationTypeCPT)
            x.WriteStartElement("CPTlogSamples")
            ' Each sample is tagged with its array index, which ReadFromXML uses as the slot to
            ' fill.
            For i As Integer = 0 To Samples.GetUpperBound(0)
                Samples(i).WriteToXML(x, i)
            Next
            x.WriteEndElement()

            x.WriteEndElement()
        End Sub
        Public Sub ReadFromXML(ByRef xL As XmlNode)
            Dim xFL As XmlNode
            ' Children are matched by name in any order. The only order dependency is that
            ' Number_of_Samples must come before CPTlogSamples, because it sizes the array.
            For Each xFL In xL.ChildNodes
                Select Case xFL.LocalName
                    Case "Name"
                        Name = xFL.InnerText
                    Case "Number_of_Samples"
                        Number_of_Samples = CInt(xFL.InnerText)
                    Case "Test_Depth"
                        Test_Depth = CDbl(xFL.InnerText)
                    Case "WaterDepth"
                        WaterDepth = CDbl(xFL.InnerText)
                    Case "Units"
                        Units = xFL.InnerText
                    Case "nKT"
                        nKT = CDbl(xFL.InnerText)
                    Case "alpha"
                        alpha = CDbl(xFL.InnerText)
                    Case "Maxfs"
                        Maxfs = CDbl(xFL.InnerText)
                    Case "Maxqt"
                        Maxqt = CDbl(xFL.InnerText)
                    Case "MaxU"
                        MaxU = CDbl(xFL.InnerText)
                    Case "MinU"
                        MinU = CDbl(xFL.InnerText)
                    Case "ExplorationTypeCPT"
                        ExplorationTypeCPT = CInt(xFL.InnerText)
                    Case "CPTlogSamples"
                        ' The array is sized from the stored upper bound, and each sample goes
                        ' into the slot named by its ID attribute. An ID beyond that bound throws,
                        ' and slots without a matching ID stay Nothing.
                        ReDim Samples(Number_of_Samples)
                        For Each xFL2 As XmlNode In xFL.ChildNodes
                            Dim ID As Integer = CInt(xFL2.Attributes("ID").InnerText)
                            Samples(ID) = New CPTlogPoint
                            Samples(ID).ReadFromXML(xFL2)
                        Next
                End Select
            Next

        End Sub

#Region "Acs"

        ''' <summary>
        ''' Works as a state machine over the lines. Header lines set the name and water depth; the
        ''' " Depth" header reads the units line and the column-layout line. Every following line of
        ''' two or more characters is a sample, until a shorter line ends the block.
        ''' </summary>
        Public Sub ImportAcsDrillingRecord(ByRef nFile As Integer, ByRef MyI As ProjectInformation)
            Dim MyString As String
            Dim PrevSample As Integer = -1
            Dim CI, CJ As New List(Of Integer)
            Dim DataStarted As Boolean
            Dim UnitQCS As String
            Dim UnitL As String
            Dim UnitUS As String
            Do Until EOF(nFile)
                MyString = LineInput(nFile)
                If DataStarted Then
                    If MyString.Length < 2 Then
                        DataStarted = False
                    Else
                        Me.AddCPTlogPoint()
                        PrevSample = Samples.GetUpperBound(0)
                        Dim SAtt As New List(Of String)
                        ' Fields are cut at the fixed column positions measured from the layout
                        ' line. Each data line must reach the last column end, or Substring
                        ' throws.
                        SAtt = SplitStringWithCols(MyString, CI, CJ)
                        ReadACDSample(SAtt, Samples(PrevSample))
                        If PrevSample > 0 Then
                            ' Samples are contiguous: each starts where the previous one ended,
                            ' while the first keeps the StartDepth given by AddCPTlogPoint.
                            Samples(PrevSample).StartDepth = Samples(PrevSample - 1).EndDepth
                        End If
                    End If

                ElseIf MyString.StartsWith("Data File") Then
                    Dim strT() As String = MyString.Split(":")
                    ' The name is the text after the last colon, so a name containing a colon
                    ' keeps only its final part.
                    Name = strT(strT.GetUpperBound(0)).TrimStart(" ")
                ElseIf MyString.StartsWith("GW During Test") Then
                    ' Needs at least 10 characters after the colon. Only digit characters and
                    ' the first decimal point after a digit are kept; every other character is
                    ' dropped.
                    Dim str1 As String = MyString.Substring(MyString.IndexOf(":") + 1, 10)
                    str1 = str1.Replace(" ", "")
                    Dim MyR As String = ""
                    ' n runs to str1.Length inclusive. That last Substring throws and lands in the
                    ' catch, where the n < str1.Length guard prevents a second exception. Example:
                    ' " 3.5 ft   " becomes "3.5ft", and MyR becomes "3.5".
                    For n As Integer = 0 To str1.Length
                        Try
                            Dim t As Integer
                            t = CInt(str1.Substring(n, 1))
                            MyR = MyR & t

                        Catch ex As Exception
                            If MyR.Length > 0 AndAlso n < str1.Length AndAlso str1.Substring(n, 1) = "." AndAlso Not MyR.Contains(".") Then MyR = MyR & "."
                        End Try
                    Next
                    If MyR.Length > 0 Then
                        WaterDepth = CDbl(MyR)
                    End If
                ElseIf MyString.StartsWith(" Depth") Then

                    MyString = LineInput(nFile)

                    Dim MyA() As String = MyString.Split(" ")
                    ' Empty tokens come from runs of spaces. Walking backwards keeps removal from
                    ' shifting indexes not yet visited.
                    For m As Integer = MyA.Length - 1 To 0 Step -1
                        If MyA(m) = "" Then Array_RemoveItem(MyA, m)
                    Next
                    ' Positions 0, 1 and 6 of the compacted units line give the length,
                    ' cone-stress and pore-pressure units, so that line needs at least seven
                    ' tokens.
                    MyA(0) = MyA(0).Replace(" ", "")
                    UnitL = MyA(0)
                    MyA(1) = MyA(1).Replace(" ", "")
                    UnitQCS = MyA(1)
                    MyA(6) = MyA(6).Replace(" ", "")
                    UnitUS = MyA(6)
                    MyString = LineInput(nFile)
                    MyString = MyString.TrimStart(" ")


                    Dim MyA1() As String = MyString.Split(" ")
                    Dim st As Integer = 0
                    Dim nd As Integer = 1
                    CI.Clear()
                    CJ.Clear()
                    ' Each token of the layout line adds its length plus one separator. Example:
                    ' "ab cde" gives columns (start 0, end 3) and (start 4, end 7), so the fields
                    ' are s.Substring(0, 3) and s.Substring(4, 3). Runs of spaces give empty
                    ' tokens that still advance the position by one.
                    For j As Integer = 0 To MyA1.GetUpperBound(0)

                        CI.Add(st)
                        nd = nd + MyA1(j).Length
                        CJ.Add(nd)
                        nd = nd + 1
                        st = nd
                    Next

                    DataStarted = True
                End If

            Loop

            ' Units are converted only once, after all samples are read, so every stored value is
            ' still in the file's units until this call.
            Me.HandleACSUnits(UnitQCS, UnitL, UnitUS, MyI)
        End Sub
        ''' <summary>
        ''' Converts every sample's depths and stresses from the file's units to target unit codes
        ''' chosen by the project unit system. UnitSystem 2 switches all targets to code 0, while 3
        ''' to 6 keep the defaults set above. Sleeve friction is assumed to share the
        ''' cone-resistance unit.
        ''' </summary>
        Private Sub HandleACSUnits(ByRef UnitQCS As String, ByRef UnitL As String, ByRef UnitUS As String, ByRef MyI As ProjectInformation)
            Dim UL As Integer = ReturnUnitLength(UnitL)
            Dim UQC As Integer = ReturnUnitStress(UnitQCS)

            Dim UFS As Integer = UQC

            Dim UU2 As Integer = ReturnUnitStress(UnitUS)


            Dim NewUL As Integer = 1
            Dim NewUQC As Integer = 2
            Dim NewUFS As Integer
            Dim NewUU2 As Integer = 2

            Select Case MyI.UnitSystem
                Case 2
                    NewUL = 0
                    NewUQC = 0
                    NewUU2 = 0
                Case Is = 3
                Case Is = 4
                Case Is = 5
                Case Is = 6
            End Select
            NewUFS = NewUQC
            For i As Integer = 0 To Me.Samples.GetUpperBound(0)

                Samples(i).StartDepth = ConvertLength(Samples(i).StartDepth, UL, NewUL)
                Samples(i).EndDepth = ConvertLength(Samples(i).EndDepth, UL, NewUL)

                Samples(i).MyData.qc = ConvertPressure(Samples(i).MyData.qc, UQC, NewUQC)
                Samples(i).MyData.fs = ConvertPressure(Samples(i).MyData.fs, UFS, NewUFS)
                Samples(i).MyData.u2 = ConvertPressure(Samples(i).MyData.u2, UU2, NewUU2)
            Next
        End Sub
        ''' <summary>
        ''' Column 0 is depth, 1 is qc, 6 is u2 and 7 is the friction ratio in percent. Sleeve
        ''' friction is rebuilt from the ratio, e.g. qc 120 with ratio 1.5 gives fs 1.8.
        ''' </summary>
        Private Sub ReadACDSample(ByRef S1 As List(Of String), ByRef C1 As CPTlogPoint)
            C1.EndDepth = CDbl(S1(0))
            C1.MyData.qc = CDbl(S1(1))
            C1.MyData.u2 = CDbl(S1(6))
            Dim Rat As Double = CDbl(S1(7))
            C1.MyData.fs = C1.MyData.qc * Rat / 100
        End Sub
        Private Function SplitStringWithCols(ByRef s As String, ByRef ci As List(Of Integer), ByRef cj As List(Of Integer)) As List(Of String)
            SplitStringWithCols = New List(Of String)
            For i As Integer = 0 To ci.Count - 1
                Dim str As String = s.Substring(ci(i), cj(i) - ci(i))
                SplitStringWithCols.Add(str)
            Next
        End Function
#End Region
#Region "GEF"
        ''' <summary>
        ''' Header lines starting with # define the columns, and every other non-blank line is a
        ''' data row. Here CI holds each quantity's zero-based field position and CJ holds its
        ''' quantity code, not character columns as in the ACS importer.
        ''' </summary>
        Public Sub ImportGEFDrillingRecord(ByRef nFile As Integer, ByRef MyI As ProjectInformation)
            Dim previousSample As Integer = -1
            Dim MyString As String
            Dim SplitResults() As String
            Dim CI, CJ As New List(Of Integer)

            Dim TT As New List(Of String)
            Dim UnitQCS As String
            Dim UnitL As String
            Dim UnitUS As String
            Name = "GEF CPT"
            Do Until EOF(nFile)
                MyString = LineInput(nFile)
                If String.IsNullOrWhiteSpace(MyString) Then GoTo lineNext
                If MyString.StartsWith("#") Then
                    If MyString.StartsWith("#COLUMNINFO") Then
                        SplitResults = MyString.Split(",")
                        ' #COLUMNINFO numbers columns from 1, so one is subtracted to index the
                        ' split data row.
                        Dim m As Integer = SplitResults(0).Split("=")(1)
                        m = m - 1
                        CI.Add(m)
                        SplitResults(1) = SplitResults(1).Replace(" ", "")
                        TT.Add(SplitResults(1))
                        ' Quantity names must match exactly, including the leading space left by
                        ' the comma split. Any other quantity gets code -1 and is read from no
                        ' row.
                        Select Case SplitResults(2)
                            Case " penetration length"
                                CJ.Add(0)
                                UnitL = SplitResults(1)
                            Case " qc"
                                CJ.Add(1)
                                UnitQCS = SplitResults(1)
                            Case " fs"
                                CJ.Add(2)
                            Case " u2"
                                CJ.Add(3)
                                UnitUS = SplitResults(1)
                            Case Else
                                CJ.Add(-1)
                        End Select


                    End If
                Else
                    ' Rows are split on single spaces, so values must be separated by exactly one
                    ' space or the field positions shift.
                    SplitResults = MyString.Split(" ")
                    If SplitResults Is Nothing Then GoTo lineNext

                    Me.AddCPTlogPoint()
                    previousSample = Samples.GetUpperBound(0)
                    For i As Integer = 0 To CJ.Count - 1
                        Select Case CJ(i)
                            Case 0
                                Samples(previousSample).EndDepth = CDbl(SplitResults(CI(i)))
                                If previousSample > 0 Then
                                    Samples(previousSample).StartDepth = Samples(previousSample - 1).EndDepth
                                End If
                            Case 1
                                Samples(previousSample).MyData.qc = CDbl(SplitResults(CI(i)))
                            Case 2
                                Samples(previousSample).MyData.fs = CDbl(SplitResults(CI(i)))
                            Case 3
                                Samples(previousSample).MyData.u2 = CDbl(SplitResults(CI(i)))
                        End Select

                    Next
                    ' A row at depth zero discards every sample read so far.
                    If Samples(previousSample).EndDepth = 0 Then
                        Samples = Nothing
                    ElseIf Samples(previousSample).EndDepth < 0.5 AndAlso Samples(previousSample).MyData.qc < 0 Then
                        'this is first data point of the CPT
                        If previousSample = 0 Then
                            Samples = Nothing
                        Else
                            ReDim Preserve Samples(previousSample - 1)
                        End If

                    End If

                End If
lineNext:
            Loop
            ' Conversion runs before Test_Depth and qt are set, so both end up in the converted
            ' units.
            Me.HandleACSUnits(UnitQCS, UnitL, UnitUS, MyI)
            If previousSample > 0 Then
                Test_Depth = Samples(previousSample).EndDepth

                ' This post-processing runs only when previousSample is above zero, so a file that
                ' yields a single sample leaves Test_Depth and qt unset.
                For i As Integer = 0 To previousSample
                    ' Negative qc is clamped to 0 before qt is formed as qc + u2 * (1 - alpha).
                    Samples(i).MyData.qc = Math.Max(Samples(i).MyData.qc, 0)
                    Samples(i).MyData.qt = CPTlogPoint.Calculate_qt(Samples(i).MyData.qc, Samples(i).MyData.u2, alpha)
                Next
            End If
        End Sub
#End Region
        ''' <summary>
        ''' Maps the stored ExplorationTypeCPT number (0 to 10) to a short code. The IDs line up
        ''' with GetExplorationCPTTypeDescription, and any other number yields an empty string.
        ''' </summary>
        Public Function GetExplorationCPTTypeCode(ByVal typeID As Integer) As String

            Select Case typeID
                Case 0
                    Return "NONE"   ' Default value if not selected
                Case 1
                    Return "UNK"
                Case 2
                    Return "CPT"
                Case 3
                    Return "CPT10M"
                Case 4
                    Return "CPT10S"
                Case 5
                    Return "CPT15"
                Case 6
                    Return "EC"
                Case 7
                    Return "MC"
                Case 8
                    Return "MEC"
                Case 9
                    Return "SPC10"
                Case 10
                    Return "SPC15"
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Returns the external name of the exploration type of CPT based on the identifier number
        ''' </summary>
        Public Function GetExplorationCPTTypeDescription(ByVal typeID As Integer) As String
            ' The IDs and the empty-string fallback match GetExplorationCPTTypeCode, so one stored
            ' number gives both the code and its description.
            Select Case typeID
                Case 0
                    Return "Not Defined"   ' Default value if not selected
                Case 1
                    Return "Unknown"
                Case 2
                    Return "Piezocone, Type Unknown"
                Case 3
                    Return "10-cm2 Type 1 Piezocone (midface porewater pressure)"
                Case 4
                    Return "10-cm2 Type 2 Piezocone (STANDARD) (shoulder porewater pressure)"
                Case 5
                    Return "15-cm2 Type 2 Piezocone (shoulder pore water pressure)"
                Case 6
                    Return "10-cm2 Electric Cone"
                Case 7
                    Return "Miniature Cone"
                Case 8
                    Return "Mechanical Cone (Dutch and Begemann)"
                Case 9
                    Return "10-cm2 Seismic Cone"
                Case 10
                    Return "15-cm2 Seismic Cone"
                Case Else
                    Return ""
            End Select

        End Function

    End Class

End Module
