' Estimates the maximum horizontal wall movement for a stage with the empirical Clough
' relationship, which combines system stiffness and a basal safety factor, and plots the stage
' results against reference curves. Calculate_CloughDX calls CloughDX, which gets the stiffness
' and basal factor from other calculation routines, evaluates CloughEQ as a percent of excavation
' height and converts it to a length. The results are stored on the Stage (EI_Stiff, FS_Clouph,
' DX_Clough, DX_CloughP, Clough_IsCalculated), and -1 marks a result that could not be computed.
' Draw_Clough later reads those fields for every stage and plots them on a log-stiffness chart,
' using DrawCloughFS for the fixed FS 1.1, 1.4 and 2.0 curves.
Imports HelixPile.MODsettings
Imports HelixPile.MODgraphs
Imports HelixPile.MODsoils
Imports HelixPile.MODwater
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_WallClass
Imports HelixPile.MODmyConvert
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODmyClass
Imports HelixPile.MODmyString
Imports HelixPile.MOD_WallChart
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.Mod_Math
Partial Module MOD_BasalFS

#Region "Clough-Tomlinson relationship between Dx/H and Basal Failure"
    ''' <summary>
    ''' Returns True only when a displacement was produced, passing it back through MyDX (length
    ''' units of the surface coordinates) and MyDXP (percent of excavation height). Report text is
    ''' appended to tempECHO, and XML is also written when OptRecordXML is set.
    ''' </summary>
    Public Function CloughDX(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyB As Boring, ByRef ST As Stage, ByRef STF As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MySP As List(Of Support), ByRef myI As ProjectInformation, ByRef MyDX As Double, ByRef MyDXP As Double, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef Winst As WallInstance, ByRef Wsec As Wall, ByRef P3 As Project3D_Deep) As Boolean
        Dim MyFS As Double
        Dim Sstiff As Double
        Dim MyH As Double
        Dim MyHmax As Double
        ' These sentinels are what the caller sees whenever an early Exit Function is taken, so a
        ' failure always leaves -1 in both outputs.
        CloughDX = False
        MyDX = -1
        MyDXP = -1
        If OptRecordXML Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Estimate horizontal wall movements according to system stiffness and basal stability (Clough 1991).")
        End If

        Try
            Sstiff = Calculate_SystemStiffness(MyN, Wsec, MySP, ST, myI, Windex, tempECHO, MySpaceS, OptRecordXML, MyXML, Winst, P3)
            tempECHO = tempECHO + vbCrLf
            ' The stiffness is stored on the stage before the basal factor is attempted, so
            ' EI_Stiff stays set even if the next step throws.
            ST.EI_Stiff = Sstiff
        Catch ex As Exception
            Exit Function
        End Try

        ' This runs first even when the slope stability factor later replaces its value.
        Try
            MyFS = Calculate_BasalFSIndex(MyN, MyW, MyB, ST, STF, MyGWT, myI, MySoils, tempUserCode, DS, MyH, UseCustomLineMode,
                                                  tempECHO, MySpaceS, OptRecordXML, MyXML, Windex, Winst, P3)

        Catch ex As Exception
            Exit Function
        End Try
        ' The override takes the rotational factor from the first staging set at the same stage
        ' index, and only when that slope analysis has been calculated.
        If DS.UseSlopeFSforClough AndAlso DS.Staging(0).S(MyN).SlopeStabIsCalculated Then
            Try
                Dim myFSS As Double =  DS.Staging(0).S(MyN).SLPcrit.FSrot
                tempECHO = tempECHO + MySpaceS + "* User has selected to use the slope stability safety factor for Clough method, with FS= " & math.Round(myFSS,3 ) & vbCrLf
                MyFS=myFSS
                If OptRecordXML Then MyXML.Add_SimpleEqual("FS", "basal", CStr(math.Round(MyFS,3)),  " set equal to slope stability safety factor." )
            Catch ex As Exception
                ' If reading the slope result throws, the factor falls to 0.2. With a stiffness of
                ' 100 this gives 1.25 × 0.2^-1.7 ≈ 1.25 × 15.4 ≈ 19 % of the height.
                MyFS = 0.2
            End Try
        End If
        tempECHO = tempECHO + vbCrLf
        ST.FS_Clouph = MyFS
        ' Excavation height is the vertical gap between the last point of the left surface and the
        ' first point of the right surface, taken as max minus min so that the side order does not
        ' matter. For example, Y values 0 and -8 give H = 8.
        Dim countL As Integer = ST.SurfaceL.GetUpperBound(0)
        Dim MyMax As Double = Math.Max(ST.SurfaceL(countL).Y, ST.SurfaceR(0).Y)
        Dim MyMin As Double = Math.Min(ST.SurfaceL(countL).Y, ST.SurfaceR(0).Y)
        Dim MyTot As Double = MyMax - MyMin
        Try
            MyHmax = CloughEQ(Sstiff, MyFS, OptRecordXML, MyXML)
            tempECHO = tempECHO + MySpaceS + "* From Clough chart (with back figured equations), max horizontal predicted displacement= " & Math.Round(MyHmax, 2) & "% of excavation height." & vbCrLf
            ' Math.Pow returns NaN for a negative stiffness or factor, and NaN fails this test.
            ' The function then returns False with the -1 outputs, although the percentage line
            ' was already added to the echo text.
            If MyHmax >= 0 Then
                ' The percent is scaled by the height. For example, stiffness 100 and FS 1 give
                ' 8.5 × 0.1 + 0.4 = 1.25 %, so H = 10 gives dx = 0.125.
                MyDX = MyHmax * MyTot / 100
                MyDXP = MyHmax
                CloughDX = True
                tempECHO = tempECHO + MySpaceS + "* Thus max horizontal predicted displacement dx.max= " & Math.Round(MyDX, 4) & " " & P3.GeneralInfo.UnitL & " = " & Math.Round(MyDX * P3.GeneralInfo.ConvLD, 2) & " " & P3.GeneralInfo.UnitD & vbCrLf
                If OptRecordXML Then
                    MyXML.Add_FractionTwoByOne("Estimated max. horizontal displacement " & GREEK_DELTA, "x.Max", GREEK_DELTA, "x.Max.Percent", "", "H", "excavation", "", "100", "", "", CStr(Math.Round(MyDX * P3.GeneralInfo.ConvLD, 2)), myI.UnitD)
                    MyXML.Add_SimpleText("Notes: 1) The estimated maximum horizontal displacements may be later modified according to Boone et. al.")
                    MyXML.Add_SimpleText("       2) The Clouph method may produce unrealistic estimates for larger vertical spans between supports.")
                End If
            End If
        Catch ex As Exception
            tempECHO = tempECHO + MySpaceS + "* Clough equation not applicable or other error." & vbCrLf
            CloughDX = False
            If OptRecordXML Then
                MyXML.Add_SimpleText("Clough equation not applicable or other error.")
            End If
            Exit Function
        End Try


    End Function
    ''' <summary>
    ''' Gives displacement as a percent of excavation height: (8.5·S^-0.5 + 0.4)·FS^-1.7. Higher
    ''' stiffness or a higher safety factor both lower it. For example, S = 100 and FS = 2 give 1.25
    ''' × 0.308 ≈ 0.385 %. This overload also writes the equation and its value to the XML result.
    ''' </summary>
    Public Function CloughEQ(ByRef MySS As Double, ByRef MyFS As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double
        Dim B As Double = 0.22
        CloughEQ = (8.5 * (MySS ^ (-0.5)) + 0.4) * (MyFS ^ (-1.7))
        If OptRecordXML Then MyXML.Add_ThreeParameterMerge(GREEK_DELTA & "x", "Clough", "(8.5 System", "stiff", "-0.5", "+", "", "0.4)", "", "", "", "FS", "basal", "-1.7", "", CStr(Math.Round(CloughEQ, 3)), " % of excavation height.")

    End Function
    ''' <summary>
    ''' Same formula without XML output, used by the chart code to trace the reference curves and
    ''' place their labels.
    ''' </summary>
    Public Function CloughEQ(ByRef MySS As Double, ByRef MyFS As Double) As Double
        Dim B As Double = 0.22
        CloughEQ = (8.5 * (MySS ^ (-0.5)) + 0.4) * (MyFS ^ (-1.7))

    End Function
    ''' <summary>
    ''' Stores the outcome on the stage: the percent goes to DX_CloughP unchanged, and the length
    ''' goes to DX_Clough in the display unit. Any failure, returned or thrown, sets both to -1 and
    ''' clears Clough_IsCalculated.
    ''' </summary>
    Public Sub Calculate_CloughDX(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef STF As Stage, ByRef myGWT As GroundWaterStageData, ByRef MyB As Boring, ByRef SP As List(Of Support), ByRef myI As ProjectInformation, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef Winst As WallInstance, ByRef Wsec As Wall, ByRef P3 As Project3D_Deep)
        Dim MyDXP As Double
        Dim MyDX As Double
        Dim IsFine As Boolean = False
        Try

            IsFine = CloughDX(MyN, MyW, MyB, ST, STF, myGWT, SP, myI, MyDX, MyDXP, Windex, MySoils, tempUserCode, DS, UseCustomLineMode, tempECHO, MySpaceS, OptRecordXML, MyXML, Winst, Wsec, P3)
            ST.Clough_IsCalculated = IsFine
            If IsFine Then
                ST.DX_CloughP = MyDXP
                ' Unit system 1 multiplies by 12, which matches the "dx (in)" axis title the chart
                ' uses for that system. Systems 2 and above use ConvLD. Any other value stores the
                ' length unconverted.
                Select Case myI.UnitSystem
                    Case 1
                        MyDX = MyDX * 12
                    Case Is >= 2
                        MyDX = MyDX * myI.ConvLD
                End Select
                ST.DX_Clough = MyDX
            Else
                ST.DX_CloughP = -1
                ST.DX_Clough = -1
            End If

        Catch ex As Exception
            ST.Clough_IsCalculated = False
            ST.DX_Clough = -1
            ST.DX_CloughP = -1
        End Try
    End Sub
#End Region

#Region "Drawing Basal Stability, Clough Relationship"
    ''' <summary>
    ''' Plots each calculated stage as a point of displacement against system stiffness on a log X
    ''' axis. When DrawMyAxes is set, it also builds the axes and draws the FS 1.1, 1.4 and 2.0
    ''' reference curves. DrawDXP selects percent of height or length in display units for the Y
    ''' values.
    ''' </summary>
    Public Sub Draw_Clough(ByRef g As Drawing.Graphics, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef mywidth As Integer, ByRef myheight As Integer,
                      ByRef ST As List(Of Stage), ByRef MyI As ProjectInformation, ByRef DrawDXP As Boolean, ByRef GR1 As GraphSetting, ByRef DrawMyAxes As Boolean,
                      ByRef myBackCol As Drawing.Color, ByRef MyInfo As ProjectInformation,
                      ByVal MyFontTitle As Drawing.Font, ByVal MyFont As Drawing.Font)
        Dim CountS As Integer
        Dim CountD As Integer
        Dim CountL As Integer
        Dim MaxXc As Double
        Dim MaxYc As Double
        Dim TitleText As String
        Dim DS As DataSeriesSettings
        Dim MyXtemp As Integer
        Dim MyYtemp As Double
        Dim MyYpos As Integer
        Dim ScaleXp As Double = GR1.ScaleX
        Dim ScaleYp As Double = GR1.ScaleY
        Dim MyDXmax() As Double
        Dim MyDXPmax() As Double
        Dim MySSmax() As Double
        Dim MyFSmax() As Double
        Dim DX_Max As Double
        ' DX_Max is the largest excavation height over all stages. It scales the reference curves
        ' from percent to length when DrawDXP is False.
        CountL = ST.Count - 1
        For CountS = 0 To CountL
            CountD = ST(CountS).SurfaceL.GetUpperBound(0)
            DX_Max = Math.Max(DX_Max, Math.Abs(ST(CountS).SurfaceL(CountD).Y - ST(CountS).SurfaceR(0).Y))    'in this case dx = height (H) - scenario where wall moves back a single depth =H
        Next
        ' Only stages that were requested, succeeded and have a positive stiffness are copied into
        ' these parallel arrays. A non-positive stiffness could not be placed on the log axis.
        Dim CountM As Integer = -1
        For CountS = 0 To ST.Count - 1
            If ST(CountS).Clough_Calculate AndAlso ST(CountS).Clough_IsCalculated AndAlso ST(CountS).EI_Stiff > 0 Then
                CountM += 1
                ReDim Preserve MyDXmax(0 To CountM), MyDXPmax(0 To CountM), MySSmax(0 To CountM), MyFSmax(0 To CountM)
                MyDXmax(CountM) = ST(CountS).DX_Clough
                MyDXPmax(CountM) = ST(CountS).DX_CloughP
                MySSmax(CountM) = ST(CountS).EI_Stiff
                MyFSmax(CountM) = ST(CountS).FS_Clouph
            End If
        Next
        ' With no qualifying stage, nothing is drawn, not even the title or axes.
        If CountM >= 0 Then
            DS.Title = "Clough Dx"
            Call DefaultSingleDataSeriesSettings(DS, Drawing.Color.Black)
            DS.UseLine = False
            DS.ForeColor = Drawing.Color.Black
            DS.BackColor = myBackCol
            DS.ShowXvalues = True
            DS.ShowYvalues = True
            DS.UseBackColor = True
            DS.MarkSize = 10
            If DrawMyAxes Then
                Call DefaultSlurryFSGraphSettings(GR1, 0, CountM)
                GR1.Xtitle = "System Stiffness"
                GR1.LogScaleX = True
                GR1.ReverseY = True
                GR1.UseMinorGridY = False
                MaxXc = MySSmax(0)
                If DrawDXP Then
                    MaxYc = MyDXPmax(0)
                Else
                    MaxYc = MyDXmax(0)
                End If
                For CountD = 0 To CountM
                    MaxXc = Math.Max(MaxXc, MySSmax(CountD))
                    If DrawDXP Then
                        MaxYc = Math.Max(MaxYc, MyDXPmax(CountD))
                    Else
                        MaxYc = Math.Max(MyDXmax(CountD), MaxYc)
                    End If
                Next
                GR1.Xmax = MaxXc
                GR1.Xmin = 0
                GR1.Ymin = 0
                If DrawDXP Then
                    ' Percent mode rounds the top up to the next whole percent, with a minimum of
                    ' 1. For example, a largest value of 2.3 gives Ymax 3, which falls in the 2–5
                    ' band with grids of 1 and 0.2.
                    GR1.Ymax = Int(MaxYc / 1) * 1 + 1
                    GR1.Ymax = Math.Max(GR1.Ymax, 1)
                    GR1.Ytitle = "Dx/H (%)"
                    GR1.MajorGridY = 0.1
                    GR1.MinorGridY = 0.05
                    If GR1.Ymax > 5 Then
                        GR1.MajorGridY = 1
                        GR1.MinorGridY = 0.5
                    End If
                    If GR1.Ymax < 5 And GR1.Ymax > 2 Then
                        GR1.MajorGridY = 1
                        GR1.MinorGridY = 0.2
                    End If
                Else
                    Select Case MyInfo.UnitSystem
                        Case 1
                            GR1.Ytitle = "dx (in)"
                            GR1.MajorGridY = 1
                            GR1.MinorGridY = 0.25
                            If MaxYc > 10 Then
                                GR1.MajorGridY = 5
                                GR1.MinorGridY = 1
                            End If
                        Case Is >= 2
                            GR1.Ytitle = "dx (" & MyI.UnitD & ")"
                            GR1.MajorGridY = 2
                            GR1.MinorGridY = 0.5
                            If MaxYc > 20 Then
                                GR1.MajorGridY = 10
                                GR1.MinorGridY = 2
                            End If
                    End Select
                    ' Length mode rounds up to the next major grid line. For example, 7.3 in with
                    ' grid 1 gives 8, and 12 in with grid 5 gives Int(2.4) × 5 + 5 = 15.
                    GR1.Ymax = Int(MaxYc / GR1.MajorGridY) * GR1.MajorGridY + GR1.MajorGridY
                End If
                GR1.Ymin = 0
                GR1.MajorGridPenX = Drawing.Pens.Black
                GR1.MinorGridPenX = Drawing.Pens.Gray
                GR1.MinorGridPenY = Drawing.Pens.Gray
                GR1.MajorGridPenY = Drawing.Pens.Black
                GR1.UseMajorGridX = True
                GR1.UseMinorGridX = True
                GR1.UseMajorGridY = True
                GR1.UseMinorGridY = False
                GR1.UseAutoScaleX = True
                GR1.UseAutoScaleY = True
                GR1.ReverseY = True
                GR1.YaxisPen = Drawing.Pens.Black
                GR1.XaxisPen = Drawing.Pens.Black
                If Not DrawDXP Then
                    GR1.UseMinorGridY = True
                End If
                ' These replace the 0 and data-maximum set above. A log axis cannot start at 0, so
                ' the range always spans at least 10 to 10000.
                GR1.Xmax = Math.Max(GR1.Xmax, 10000)
                GR1.Xmin = 10
                Call DrawAxes_Xlog(g, ScaleXp, ScaleYp, MyXo, MyYo, GR1, mywidth, myheight, 40, 120)
            End If
            Dim MyBrush As Drawing.Brush = New Drawing.SolidBrush(Drawing.Color.Black)
            Dim MyPen As New Drawing.Pen(Drawing.Color.Black)
            TitleText = "Predicted Displacements vs System Stiffness (Clough 1989)"
            Call DrawStringRectangle(g, TitleText, MyXo, 0, 25, mywidth - MyXo - 40, 0, 0, False, MyFontTitle, MyBrush, MyPen, False, Nothing)

            If DrawMyAxes Then
                Try
                    ' Each reference curve is drawn in its own Try, so an error in one still lets
                    ' the others and the data points draw.
                    Call DrawCloughFS(g, mywidth, myheight, GR1, 1.1, MyI, DX_Max, DrawDXP, MyXo, MyYo, 40, 120, MyFont)
                    TitleText = "FS= 1.1"
                    ' Each label sits 60 px left of the right end of the log axis, at the curve's
                    ' value at Xmax. For Xmin 10 and Xmax 10000, that is three decades times the X
                    ' scale, from MyXo.
                    MyXtemp = CInt(MyXo + (Math.Log(GR1.Xmax, 10) - Math.Log(GR1.Xmin, 10)) * ScaleXp - 60)
                    MyYtemp = CloughEQ(GR1.Xmax, 1.1)
                    ' The label's Y uses the same percent-to-length scaling as DrawCloughFS, so it
                    ' lines up with its curve.
                    If DrawDXP = False Then
                        MyYtemp = MyYtemp * (DX_Max / 100)
                        Select Case MyI.UnitSystem
                            Case 1
                                MyYtemp = MyYtemp * 12
                            Case Is >= 2
                                MyYtemp = MyYtemp * MyI.ConvLD
                        End Select
                    End If
                    ' The pixel offsets differ between the three labels to separate them. A label
                    ' is drawn only when its value lies within the Y range.
                    MyYpos = CInt(MyYo + (GR1.Ymax - MyYtemp) * ScaleYp - 28)
                    If MyYtemp <= GR1.Ymax And MyYtemp >= GR1.Ymin Then
                        g.DrawString(TitleText, MyFont, MyBrush, CSng(MyXtemp), CSng(MyYpos))
                    End If
                Catch ex As Exception

                End Try
                Try
                    Call DrawCloughFS(g, mywidth, myheight, GR1, 1.4, MyI, DX_Max, DrawDXP, MyXo, MyYo, 40, 120, MyFont)
                    TitleText = "FS= 1.4"
                    MyXtemp = CInt(MyXo + (Math.Log(GR1.Xmax, 10) - Math.Log(GR1.Xmin, 10)) * ScaleXp - 60)
                    MyYtemp = CloughEQ(GR1.Xmax, 1.4)
                    If DrawDXP = False Then
                        MyYtemp = MyYtemp * (DX_Max / 100)
                        Select Case MyI.UnitSystem
                            Case 1
                                MyYtemp = MyYtemp * 12
                            Case Is >= 2
                                MyYtemp = MyYtemp * MyI.ConvLD
                        End Select
                    End If
                    MyYpos = CInt(MyYo + (GR1.Ymax - MyYtemp) * ScaleYp - 20)
                    If MyYtemp <= GR1.Ymax And MyYtemp >= GR1.Ymin Then
                        g.DrawString(TitleText, MyFont, MyBrush, CSng(MyXtemp), CSng(MyYpos))
                    End If
                Catch ex As Exception

                End Try
                Try
                    Call DrawCloughFS(g, mywidth, myheight, GR1, 2, MyI, DX_Max, DrawDXP, MyXo, MyYo, 40, 120, MyFont)
                    TitleText = "FS= 2.0"
                    MyXtemp = CInt(MyXo + (Math.Log(GR1.Xmax, 10) - Math.Log(GR1.Xmin, 10)) * ScaleXp - 60)
                    MyYtemp = CloughEQ(GR1.Xmax, 2)
                    If DrawDXP = False Then
                        MyYtemp = MyYtemp * (DX_Max / 100)
                        Select Case MyI.UnitSystem
                            Case 1
                                MyYtemp = MyYtemp * 12
                            Case Is >= 2
                                MyYtemp = MyYtemp * MyI.ConvLD
                        End Select
                    End If
                    MyYpos = CInt(MyYo + (GR1.Ymax - MyYtemp) * ScaleYp - 19)
                    If MyYtemp <= GR1.Ymax And MyYtemp >= GR1.Ymin Then
                        g.DrawString(TitleText, MyFont, MyBrush, CSng(MyXtemp), CSng(MyYpos))
                    End If
                Catch ex As Exception

                End Try
            End If
            ' Stage points are drawn in red without a connecting line, from the parallel arrays
            ' filled above.
            Try
                DS.MyPen.Color = Drawing.Color.Red
                If DrawDXP Then
                    Call DrawDataSeriesGR(g, mywidth, myheight, MyXo, MyYo, DS, GR1, MySSmax, MyDXPmax, CountM, 40, 120, MyFont)
                Else
                    Call DrawDataSeriesGR(g, mywidth, myheight, MyXo, MyYo, DS, GR1, MySSmax, MyDXmax, CountM, 40, 120, MyFont)
                End If
            Catch ex As Exception
            End Try

            Dim BoldFont As Drawing.Font = Nothing
            Try
                BoldFont = New Drawing.Font("Arial", 10, Drawing.FontStyle.Bold)
                ' The black brush is disposed before being replaced, so only the red brush is left
                ' to dispose after the loop.
                MyBrush.Dispose()
                MyBrush = New Drawing.SolidBrush(Drawing.Color.Red)
                For CountS = 0 To CountM
                    TitleText = "FS= 2.0"
                    ' Each point gets its own basal factor, rounded to 3 decimals, in bold red 80
                    ' px left of the point, using the same log-X and linear-Y mapping as the
                    ' labels.
                    MyXtemp = CInt(MyXo + (Math.Log(MySSmax(CountS), 10) - Math.Log(GR1.Xmin, 10)) * ScaleXp - 80)
                    If DrawDXP = False Then
                        MyYtemp = MyDXmax(CountS)
                    Else
                        MyYtemp = MyDXPmax(CountS)
                    End If
                    TitleText = "FS= " & Math.Round(MyFSmax(CountS), 3)
                    MyYpos = CInt(MyYo + (GR1.Ymax - MyYtemp) * ScaleYp - 10)
                    If MyYtemp <= GR1.Ymax And MyYtemp >= GR1.Ymin Then
                        g.DrawString(TitleText, BoldFont, MyBrush, CSng(MyXtemp), CSng(MyYpos))
                    End If
                Next
            Catch ex As Exception

            End Try
            If BoldFont IsNot Nothing Then BoldFont.Dispose()
            MyBrush.Dispose()
            MyPen.Dispose()

        End If
    End Sub
    ''' <summary>
    ''' Traces one FS curve by sampling CloughEQ at 1–9 times each power of ten (10, 20 … 90, 100,
    ''' 200 …) up to the axis maximum. It keeps only values inside the Y range and draws the curve
    ''' when at least two points survive.
    ''' </summary>
    Public Sub DrawCloughFS(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyG As GraphSetting, ByRef FS As Double, ByRef MyI As ProjectInformation, ByRef Htemp As Double, ByRef DrawDXP As Boolean, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xsp As Integer, ByRef Ysp As Integer, ByRef MyFont As Drawing.Font)
        Dim CountI As Integer
        Dim MyStart As Double
        Dim MyDX As Double
        Dim MyX() As Double
        Dim MyY() As Double
        Dim CountA, countb As Integer
        Dim DS As DataSeriesSettings
        Dim ScaleYp As Double = 1.0#, Delta As Double = 10

        ' In length mode each percent is multiplied by Htemp/100 and then converted with the same
        ' unit rule as Calculate_CloughDX. For example, H = 20 ft in unit system 1 gives a factor
        ' of 0.2 × 12 = 2.4.
        If DrawDXP = False Then
            ScaleYp = Htemp / 100
            Select Case MyI.UnitSystem
                Case 1
                    ScaleYp = ScaleYp * 12
                Case Is >= 2
                    ScaleYp = ScaleYp * MyI.ConvLD
            End Select
        End If
        CountA = -1
        MyStart = 10
        Delta = 10
        countb = 1

        ' With a 1 % axis, the FS 1.4 and 1.1 curves get one extra start point so that they begin
        ' close to the axis top. Select Case tests exact Double equality, which the literals
        ' passed by Draw_Clough meet.
        If DrawDXP Then
            Select Case FS
                ' CloughEQ(43, 1.4) ≈ 1.70 × 0.564 ≈ 0.96 %. Sampling then resumes at 50, 60 … 90
                ' because countb is 5.
                Case 1.4
                    If MyG.Ymax = 1 Then
                        CountA += 1
                        MyStart = 43
                        MyDX = CloughEQ(MyStart, FS) * ScaleYp
                        ReDim Preserve MyX(0 To CountA), MyY(0 To CountA)
                        MyX(CountA) = MyStart
                        MyY(CountA) = MyDX
                        MyStart = 50
                        Delta = 10
                        countb = 5
                    End If
                Case 1.1
                    ' CloughEQ(202, 1.1) ≈ 1.00 × 0.85 ≈ 0.85 %. Sampling then resumes at 300 …
                    ' 900 in steps of 100 because countb is 3 and Delta is 100.
                    If MyG.Ymax = 1 Then
                        CountA += 1
                        MyStart = 202
                        MyDX = CloughEQ(MyStart, FS) * ScaleYp
                        ReDim Preserve MyX(0 To CountA), MyY(0 To CountA)
                        MyX(CountA) = MyStart
                        MyY(CountA) = MyDX
                        MyStart = 300
                        Delta = 100
                        countb = 3
                    End If
            End Select

        End If

        ' Each pass of the For ends with MyStart at the next power of ten. For example, 10 + 9 ×
        ' 10 = 100, after which Delta grows tenfold and countb goes back to 1.
        Do While MyStart <= MyG.Xmax
            For CountI = countb To 9
                If MyStart > MyG.Xmax Then Exit Do
                MyDX = CloughEQ(MyStart, FS) * ScaleYp
                ' Points outside the Y range are skipped rather than clipped, so the curve starts
                ' at the first sample that fits.
                If MyDX <= MyG.Ymax And MyDX >= MyG.Ymin Then
                    CountA += 1
                    ReDim Preserve MyX(0 To CountA), MyY(0 To CountA)
                    MyX(CountA) = MyStart
                    MyY(CountA) = MyDX
                End If
                MyStart = MyStart + Delta
            Next
            Delta = Delta * 10
            countb = 1
        Loop
        Try
            ' Fewer than two points cannot form a line, so the curve is silently left out.
            If CountA >= 1 Then
                Call DefaultSingleDataSeriesSettings(DS, Drawing.Color.Black)
                DS.Title = "FS " & CStr(Math.Round(FS, 2))
                DS.MarkStyle = 0
                DS.ForeColor = Drawing.Color.Black
                DS.UseBackColor = False
                Call DrawDataSeriesGR(g, MyWidth, MyHeight, MyXo, MyYo, DS, MyG, MyX, MyY, CountA, Xsp, Ysp, MyFont)
            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region

End Module
