' Holds the program's shared state as module-level fields, along with small helpers for checking
' text boxes, reading and writing values against a limit, saving user beams to XML, setting up
' default graphs and copying load data between construction stages. A VB Module's members are
' shared, so each field has one copy for the whole process that any code can read or change
' without qualification, and its initializer runs once before first use. The validators report
' problems by throwing exceptions with a message meant for the user. GetTextBox and WriteTextBox
' work as a pair: a value that GetTextBox rejects is written back as Omitted by WriteTextBox when
' both use the same limit and comparison.
Imports System.IO.Path
Imports System.Drawing.Drawing2D
Imports RenveVo.UnitConversion
Imports MOD_Eurocode
Imports RenveVo
Imports DevExpress.XtraEditors



Partial Module ModMain
    ''' <summary>
    ''' The edition and feature switches below are plain Boolean fields with fixed initial values,
    ''' so only assignments made at run time change them.
    ''' </summary>
    Public VersionRelease As Boolean = True
    Public VersionNonHelical As Boolean = False
    Public VersionEnableHelicals As Boolean = True
    Public EstablishedDX As Boolean = False
    Public RunsDX As Integer = 0
    Public TimeDX As DateTime
    Public VersionIsLimitedToLEMfixed As Boolean
    Public ParentDirectory As String
    ''' <summary>
    ''' Declared without a size, so it stays Nothing until some code assigns an array.
    ''' </summary>
    Public UnitConvert() As UnitConversion
    Public VersionDemo As Boolean = False
    Public VersionBeta As Boolean = False
    Public VersionIsExtendedDEMO As Boolean = False
    Public IsFixedLanguageCN As Boolean = False
    Public MyProgName As String = "HelixPile"
    Public VerDes As Double = 26.0
    Public VersionIsQuayWallOnly As Boolean = False
    Public VersionIsMSEWALLOnly As Boolean = False
    Public SkipExistingFileRead As Boolean = False
    Public CalculationsAreBeingPerformed As Boolean = False
    Public ExeLocation As String = ""
    ''' <summary>
    ''' Created once when the module initializes, and shared by every caller.
    ''' </summary>
    Public FEMresultPlotter As New FEM_Plotter
    Public MyVersion As Double = 2.01
    Public EnableLimitedVersion As Boolean = False
    Public SetReleaseNumber As Integer = 91
    Public EnablePiles As Boolean = False
    Public EnablePileGroups As Boolean = False
    Public EnablePileRafts As Boolean = False
    Public Enable_RT_Wall As Boolean = False
    Public EnableMSE As Boolean = False
    Public Enable2019 As Boolean = True
    Public EnableFEM As Boolean = True
    Public EnablePileCapDesign As Boolean = True
    Public Enable_FEM As Boolean = False
    Public Enable_FEM3D As Boolean = False
    Public Enable_HDD As Boolean = True
    Public Enable_DXF As Boolean = False
    Public Enable_HOLO As Boolean = True
    Public Enable_PILE_ABUTMENTS As Boolean = False
    Public Enable2008Parameters As Boolean = True
    Public VersionEducational As Boolean = False
    Public Enable_AllWalls As Boolean = False
    Public Enable_RT_WallOnly As Boolean = False
    Public Allow_RT_Wall As Boolean = True
    Public EDUCATIONAL As String = "University "
    Public EnableWallFrictionAdjust As Boolean = True
    Public EnableSlopeAngleAdjust As Boolean = True
    Public EnableEqKpChanges As Boolean = True
    Public VersionIsNetwork As Boolean = False
    Public debugLateralAnalysis As Boolean = False
    Public PierComponents As PierComponentList = New PierComponentList
    Public SnapOn As Boolean = False
    Public ShowAxes As Boolean = False
    Public ShowGrid As Boolean = False
    Public GridOn As Boolean = False
    Public Snap As Double = 0.5
    Public CopyStage As Integer = -1
    Public LangIsUpdating As Boolean = False
    Public LangNumber As Integer = 0
    Public OpenSeesDIR As String
    Public graphics3dDIR As String
    'keep track of what to draw on image model. 
    Public DrawMyResults(52) As Boolean
    Public ShowBoringOnSide As Boolean = True
    Public Show_MinMax As Boolean = True  'Keep track of what results to show on images
    Public Show_WaterElevations As Boolean = True
    Public Show_LinkedWarning As Boolean = True
    Public Show_SoilTestData As Boolean = False
    Public Show_Assumptions As Boolean = True
    Public Show_Dimensions As Boolean = True
    Public ShowDebugMsg As Boolean = False
    Public ShowResultLegend As Boolean = True
    Public Show_InfoOnSide As Boolean = True
    Public Show_InfoOnSideInPrint As Boolean = False
    Public Show_SpringNONLEVEL As Boolean = True
    Public Show_SpringFiles As Boolean = False
    Public Show_Ratio_Combined As Boolean = False
    Public Show_Ratio_Moment As Boolean = False
    Public Show_Ratio_Shear As Boolean = False
    Public Show_Envelopes As Boolean
    Public Show_GlobalEnvelopes As Boolean
    Public Show_Soil_CF As Boolean
    Public ShowAllFactors As Boolean
    Public CurrentLanguage As Lang.Language
    ''' <summary>
    ''' Starts with a single element at index 0.
    ''' </summary>
    Public Springs(0) As Spring 'Access spring properties.
    Public Soil30DegreeFriction As New NODE(False) With {.X = 0.333, .Y = 1.0, .Z = 2.0} 'corresponds to 30 degree friction angle
    Public Show_XY As Boolean = False 'show location of selected point in model
    Public Show_CapacityM As Boolean = True       'Keep track of what results to show on images
    Public Show_CapacityV As Boolean = False        'Keep track of what results to show on images
    Public Show_ToeFS As Boolean = False          'Keep track of what results to show on images
    Public Show_WallRatiosAsDiagrams As Boolean = False
    Public ShowInfoOnSideInReports As Boolean = False
    Public ShowAssumptionsOnBottomReports As Boolean = True
    'generate a mesh Xo*Zo
    Public XoGen As Integer = 60
    Public ZoGen As Integer = 120

    Public ShowTransparentModel As Boolean = True
    Public ShowTransparentLevel As Double = 50
    Public ShowTransparentMinWalls As Double = 50
    Public ShowTransparentMinSupports As Double = 30

    ''' <summary>
    ''' These fonts are created once and shared, so disposing one affects every user of that field.
    ''' </summary>
    Public MyFontSmall As New Font("Calibri", 7)
    Public MyFontMedium As New Font("Calibri", 8)
    Public MyFontLarge As New Font("Calibri", 10, FontStyle.Bold)
    Public EnableSoilSpringParameters As Boolean = True
    Public EnableStructuralDesign As Boolean = True
    Public EnableSlopeItems As Boolean = False
    Public EnableCostItems As Boolean = False
    Public EnableSensitivityAnalysis As Boolean = False
    Public EnableFrame3Dcalcs As Boolean = False

    Public UseFullFileRead As Boolean = False
    Public Global_IncludeResultsBatchB As Boolean = False
    Public EnableThreading As Boolean = False
    Public EnableMonitoring As Boolean = True
    Public EnableTunnelSettlement As Boolean = True
    Public msgFEM3 As String = "3D FEM module not enabled. Please visit www.vendor.example to purchase."
    Public CancelCalculationNow As Boolean = False
    Public ShowLanguageEditor As Boolean = False
    Public Auto_SoilKP As Boolean = True
    Public Auto_SoilKP_Caquot As Boolean = False
    Public ZoomMoveButton As Boolean = False
    Public Show_AnalysisSummary As Boolean = True
    Public CalculationPhase As Integer = -1
    Public FileIsBeingOpened As Boolean = False
    Public UpdateTabViewsNow As Boolean = False
    Public UpdateGenTreeNow As Boolean = False
    Public tempEX10001 As String = "Ex"
    Public tempEX10001IT As String = "it"
    Public tempOT10001 As String = "Ot"
    Public tempOT10001HER As String = "her"
    ''' <summary>
    ''' Holds four flags, at indexes 0 to 3.
    ''' </summary>
    Public KpCustom33(3) As Boolean

#Region "USERS"
    Public ActualUserScale As Double = 500
    Public CustomResultUserScale As Double = 2
    '--AUTOSAVE
    Public AutoSave As Boolean = False
    Public AutoSaveTime As Integer = 10
    '--DEFAULT User
    Public DefaultEngineer As String = "New Engineer"
    Public DefaultCompany As String = "New Company"
    Public ResetDefault As Boolean = False
    '--database after install
    Public WriteTemporaryFilesInMyDocuments As Boolean = True
    ''' <summary>
    ''' Each directory name ends in a backslash, so a file name can be appended directly without
    ''' adding a separator.
    ''' </summary>
    Public TemporaryFilesDirectory As String = "HelixPileTemporaryFiles\"
    Public FEMsolverDirectory As String = "FEMsolver\"
    Public ReadMetricSteelMemberDatabase As Boolean = False 'MDBmetric
    Public ReadCanadianSteelMemberDatabase As Boolean = False
    Public SkipRedesignRoutines As Boolean = True
    Public SaveParatieFilesInWorkDirectory As Boolean = False
    Public UseWorkDirectory As Boolean = False
    Public SoilFEMresults As Integer = -1
    Public MaxMeshPile As Integer = 70
    Public minmeshPile As Integer = 30
    Public FEMsolutionsDirectory As String = "FEM\"
    Public GMSHdirectory As String = "GMSH\" 'GMSH 2D
    Public GMSH3Ddirectory As String = "GMSH3D\" 'GMSH 3D
    Public FEMengineDirectory As String = "FEMsolver\"
    Public Graphics3Ddirectory As String = "3dgraphics\"
    Public Pythondirectory As String = "Python\"
    Public PythonDataDirectory As String = "Python\Data\"
#End Region

    Public Arial14 As New font3D(0)
    Public Arial20 As New font3D(1)
    Public Use_GlobalKaKpMethod As Boolean = False
    Public HoloDeepEXnotEnabledS As String = "HoloRenveVo module is not active. Please contact us to purchased HoloRenveVo so you can generate models in VR and AR!"
    Public SoilEstModEnableS As String = "Soil estimation module is not active. Please contact us at sales@vendor.example to obtain your license."
    Public WarnDaysLeft As String = "Please contact your admininstrator for renewing subcription. Days remaining on your license: "

    ''' <summary>
    ''' These arrays have no size until assigned, so they are Nothing before first use.
    ''' </summary>
    Public ClickedX() As Double
    Public ClickedY() As Double
    Public UseClickedXY As Boolean
    Public ClickXY As Integer
    Public Calc_Message As String
    Public Anal_Msg As String
    Public UpdateTreeItem As Integer
    Public UpdateTreeAll As Boolean
    Public OptionSetActualScale As Boolean
    Public OptionSetCustomResultScale As Boolean
    Public OptionUseCustomResultPositions As Boolean
    Public PositionLeftWallResultsX As Double
    Public PositionRightWallResultsX As Double
    Public Codes() As DesignCode
    Public BackUp_Directory As String
    Public FullTemporaryFilesDirectory As String
    Public WorkDirectory As String
    Public nDesignSection As Integer
    Public SLabFEMresults As Integer
    Public SlabDeformedMeshIsVisible As Boolean
    Public ThrustModeAuto As Boolean
    Public ThrustUserMode As Integer
    Public Global_KaMethod As Integer
    Public Global_KpMethod As Integer
    Public Show_EuropeanBeamDimensions As Boolean
    Public MyDesignCodeStandardCheck As Boolean
    Public MyDesignCodeStandardCheckRT As Boolean
    Public DesignCodeNode As NODE
    Public GlobalNodeSoilTemp As NODE
    Public XMLcalcDirectory As String
    Public DrawResultsSettings() As DataSeriesSettings
    Public OptionDrawPaperStyle As Boolean
    Public Global_IncludeResultsB As Boolean
    Public Global_IgnoreResultsB As Boolean
    Public IsCalculated As Boolean
    Public PushSelect As Boolean
    Public PushDraw As Boolean
    Public PushErase As Boolean
    Public PushSplit As Boolean
    Public PushAddWall As Boolean
    Public PushAddTieback As Boolean
    Public PushAddStrut As Boolean
    Public PushAddRaker As Boolean
    Public PushAddSlab As Boolean
    Public PushAddFixity As Boolean
    Public PushAddSpring As Boolean
    Public PushAddSurcharge As Boolean
    Public PushAddPointLoad As Boolean
    Public PushAddWallSurcharge As Boolean
    Public PushAddWallLineLoad As Boolean
    Public PushExcavate As Boolean
    Public PushBackfill As Boolean
    Public PushAutodesign As Boolean
    Public PushAddFooting As Boolean
    Public PushAddBuilding As Boolean
    Public PushAddPrescribed As Boolean
    Public ResetClicks As Boolean


    ''' <summary>
    ''' Checks a control or value for a non-negative number and signals failure by throwing, so
    ''' nothing is returned. When the sender's ToString form is not numeric (for example, a WinForms
    ''' TextBox, whose ToString includes the type name), the late-bound Text property is checked
    ''' instead. The checks run in order: empty text first, then non-numeric text, then sign. The
    ''' ArgumentException from the numeric branch is let through by the When filter. Zero passes,
    ''' because only values below 0 are rejected.
    ''' </summary>
    Public Sub ValidatePositiveNumber(ByVal sender As Object)
        Dim test As Double
        Try
            ' When the sender's ToString form is numeric, the sub returns here and none of the
            ' text checks below run. Apart from the positive value check, anything thrown inside
            ' this block is swallowed.
            If IsNumeric(sender.ToString) Then
                test = CDbl(sender.ToString)
                If test < 0 Then
                    Throw New ArgumentException("Enter a positive value")
                End If
                Exit Sub
            End If
        Catch ex As Exception When Not TypeOf ex Is ArgumentException

        End Try

        ' Text is read late-bound, so the sender must expose a Text property or this line throws.
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If

        ' Reaching this point means the text is non-empty.
        Dim isnum As Boolean = IsNumeric(CStr(sender.Text))

        If Not isnum Then
            Throw New Exception("Enter a numeric value")
        End If

        If isnum Then
            ' Text converts to Double here, so decimals keep their sign for the test. For
            ' example, "-0.4" stays below 0 and is rejected.
            test = sender.Text
            If test < 0 Then
                Throw New Exception("Enter a positive value")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike ValidatePositiveNumber, empty text is not an error here. It is replaced by "0" and
    ''' accepted. Any numeric text passes, including negative values, because no range is checked.
    ''' </summary>
    Public Sub ValidateNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then
            sender.Text = "0"
            Exit Sub
        End If

        Dim isnum As Boolean = IsNumeric(CStr(sender.Text))

        If Not isnum Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub
    ''' <summary>
    ''' Works on FormattedValue, the text the cell displays, rather than the stored Value. An empty
    ''' display sets Value to the string "0" and returns, so the cell ends up holding a string
    ''' whatever its value type.
    ''' </summary>
    Public Sub ValidateNumberDataGridViewCell(ByVal sender As DataGridViewCell)
        If sender.FormattedValue.ToString.Length = 0 Then
            sender.Value = "0"
            Exit Sub
        End If

        Dim isnum As Boolean = IsNumeric(CStr(sender.FormattedValue))

        If Not isnum Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub


    ''' <summary>
    ''' Range-checked form of ValidateNumber, with inclusive bounds. For example, with LimitMin 1,
    ''' LimitMax 10 and unit "m", "12" throws "Value must be &lt;= 10 m", "0.5" throws "Value must
    ''' be &gt;= 1 m", and "10" passes. Empty text becomes "0" and returns before the limits are
    ''' tested. MyUnitS is only read, to build the message.
    ''' </summary>
    Public Sub ValidateNumber(ByVal sender As Object, ByVal LimitMin As Double, ByVal LimitMax As Double, ByRef MyUnitS As String)
        If sender.Text.Length = 0 Then
            sender.Text = "0"
            Exit Sub
        End If

        Dim s As String = sender.Text
        Dim isnum As Boolean = IsNumeric(CStr(s))

        If Not isnum Then
            Throw New Exception("Enter a numeric value")
        End If

        If CDbl(s) < LimitMin Then
            Throw New Exception("Value must be >= " & LimitMin & " " & MyUnitS)
        End If

        If CDbl(s) > LimitMax Then
            Throw New Exception("Value must be <= " & LimitMax & " " & MyUnitS)
        End If
    End Sub

    ''' <summary>
    ''' Reads the selected curve from a late-bound control (it needs selectedCurveXValues and
    ''' selectedCurveYValues) and asks Find_VALatX for the Y value at MyXval. Only when that call
    ''' returns True are outputs written. MyYval gets the value rounded to RoundDigits, while TXT
    ''' shows MyY as returned. For example, with RoundDigits 2 and MyY 12.3456, MyYval becomes 12.35
    ''' and the text shows 12.3456. Any exception leaves both MyYval and TXT unchanged.
    ''' </summary>
    Public Sub InterpolateValuesFromCorrelationControl(ByRef sender As Object, ByRef MyXval As Double, ByRef MyYval As Double, ByRef TXT As Object, ByVal RoundDigits As Integer)
        Try
            Dim Xa() As Double = sender.selectedCurveXValues
            Dim Ya() As Double = sender.selectedCurveYValues
            Dim MyY As Double
            If Find_VALatX(Xa, Ya, MyXval, MyY, 0) Then
                MyYval = Math.Round(MyY, RoundDigits)
                TXT.Text = MyY
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Shows Value in target only when it passes the limit, otherwise shows "Omitted". GreaterEqual
    ''' picks &gt;= or &gt;. For example, with limValue 0, Value 0 shows "0" when GreaterEqual is
    ''' True but "Omitted" when it is False.
    ''' </summary>
    Public Sub WriteTextBox(ByRef Value As Double, ByRef target As Object, ByRef limValue As Double, ByRef GreaterEqual As Boolean)
        Dim s As String = "Omitted"
        If GreaterEqual Then
            If Value >= limValue Then
                s = Value
            End If
        Else
            If Value > limValue Then
                s = Value
            End If
        End If
        ' Value reaches the string through implicit conversion, so the text follows the current
        ' culture's number format.
        target.text = s
    End Sub

    ''' <summary>
    ''' Reads a Double from sender.text and stores it in Parameter if it passes the limit (&gt;= or
    ''' &gt;, chosen by GreaterEqual). A failing value is replaced by limValue when
    ''' ReplaceWithLimValue is True. Otherwise the thrown exception is caught, and Parameter becomes
    ''' limValue - 1 while the box shows "Omitted". Text that cannot convert takes the same catch
    ''' path. For example, with limValue 0, GreaterEqual True, text "-2" and no replacement,
    ''' Parameter is -1 and the box shows "Omitted".
    ''' </summary>
    Public Sub GetTextBox(ByRef sender As Object, ByRef limValue As Double, ByRef GreaterEqual As Boolean, ByRef Parameter As Double, ByRef ReplaceWithLimValue As Boolean)
        Dim s As String = "Omitted"
        Try
            Dim MyValue As Double = sender.text
            If GreaterEqual Then
                If MyValue >= limValue Then
                    Parameter = MyValue
                    s = MyValue
                Else
                    If ReplaceWithLimValue Then
                        Parameter = limValue
                        s = Parameter
                    Else
                        Throw New Exception("")
                    End If
                End If
            Else
                If MyValue > limValue Then
                    Parameter = MyValue
                    s = MyValue
                Else
                    If ReplaceWithLimValue Then
                        Parameter = limValue
                        s = Parameter
                    Else
                        Throw New Exception("")
                    End If
                End If
            End If
        Catch ex As Exception
            ' limValue - 1 always fails both comparisons, so passing Parameter back to
            ' WriteTextBox with the same limit shows "Omitted" again, and reading "Omitted" once
            ' more gives the same result.
            Parameter = limValue - 1
        End Try
        sender.text = s
    End Sub


    ''' <summary>
    ''' Writes one element named GENNAME with an ID attribute and eight child elements. Numeric
    ''' fields become text through implicit conversion. ReadUserBeamXML reads the children back.
    ''' </summary>
    Public Sub WriteUserBeamToXML(ByRef w As Xml.XmlWriter, ByRef u As UserBeam, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME) 'write info
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Ztop", u.Ztop)
        w.WriteElementString("Zbot", u.Zbot)
        w.WriteElementString("I", u.I)
        w.WriteElementString("t", u.t)
        w.WriteElementString("UserMatIndex", u.UserMatIndex)
        w.WriteElementString("E", u.E)
        w.WriteElementString("ERC1", u.ERC1)
        w.WriteElementString("ERC2", u.ERC2)
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Matches children by LocalName, so their order does not matter and unknown names are skipped.
    ''' A missing child leaves that field of u unchanged. The ID attribute is not read here. Each
    ''' InnerText is converted implicitly to the field's type, so text that does not convert throws
    ''' out of this sub.
    ''' </summary>
    Public Sub ReadUserBeamXML(ByRef wn As Xml.XmlNode, ByRef u As UserBeam)
        For Each mm As Xml.XmlNode In wn.ChildNodes
            Select Case mm.LocalName
                Case "Ztop"
                    u.Ztop = mm.InnerText
                Case "Zbot"
                    u.Zbot = mm.InnerText
                Case "I"
                    u.I = mm.InnerText
                Case "t"
                    u.t = mm.InnerText
                Case "UserMatIndex"
                    u.UserMatIndex = mm.InnerText
                Case "E"
                    u.E = mm.InnerText
                Case "ERC1"
                    u.ERC1 = mm.InnerText
                Case "ERC2"
                    u.ERC2 = mm.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Fits a graph to the project extents, with Y reversed and auto-scale on. The fixed grid and
    ''' tick values set first are then overwritten by values derived from the extents.
    ''' </summary>
    Public Sub SetDefaultGlobal(ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation)
        MyG.Xmin = MyI.Left
        MyG.Xmax = MyI.Right
        MyG.UseAutoScale = True
        MyG.UseAutoScaleX = True
        MyG.UseAutoScaleY = True
        MyG.Ymax = MyI.Top
        MyG.Ymin = MyI.Bottom
        MyG.XaxisPen = New Pen(Color.Black)
        MyG.YaxisPen = New Pen(Color.Black)
        MyG.XaxisPen.Width = 1
        MyG.YaxisPen.Width = 1
        MyG.UseAutoScale = True
        MyG.ScaleX = 50
        MyG.ScaleY = 50
        MyG.UseMajorTickX = True
        MyG.UseMinorTickX = True
        MyG.TickSizeX = 10
        MyG.UseMajorTickY = True
        MyG.UseMinorTickY = True
        MyG.TickSizeY = 10
        MyG.UseMajorGridX = False
        MyG.UseMinorGridX = False
        MyG.MajorGridX = 10
        MyG.MinorGridX = 2.5
        MyG.UseMajorGridY = False
        MyG.UseMinorGridY = False
        MyG.MajorGridY = 10
        MyG.MinorGridY = 2.5
        MyG.ReverseX = False
        MyG.ReverseY = True
        MyG.MajorGridPenX = New Pen(Color.DarkGray)   'https://www.w3schools.com/colors/colors_names.asp
        MyG.MinorGridPenX = New Pen(Color.Gray)
        MyG.MajorGridPenX.Width = 1
        MyG.MinorGridPenX.Width = 1
        MyG.MajorGridPenY = New Pen(Color.DarkGray)
        MyG.MinorGridPenY = New Pen(Color.Gray)
        MyG.MajorGridPenY.Width = 1
        MyG.MinorGridPenY.Width = 1

        MyG.Xtitle = "X (" & MyI.UnitL & ")"
        MyG.Ytitle = "Z (" & MyI.UnitL & ")"

        ' The major grid is one tenth of the extent, rounded to 3 decimals. For example, Left -5
        ' and Right 15 give a major X grid of 2 and a minor of 1. Top 0 and Bottom -30 give a
        ' major Y grid of 3 and a minor of 1.5. Equal extents give 0.
        MyG.MajorGridX = Math.Round((MyI.Right - MyI.Left) / 10, 3)
        MyG.MajorGridY = Math.Round((MyI.Top - MyI.Bottom) / 10, 3)
        'minor grid is half major
        MyG.MinorGridX = Math.Round(MyG.MajorGridX / 2, 3)
        MyG.MinorGridY = Math.Round(MyG.MajorGridY / 2, 3)

        ' These final tick sizes are 10 for major ticks and 5 for minor ticks. The grids stay
        ' hidden, because the UseMajorGrid and UseMinorGrid flags were set False above.
        MyG.TickSizeX = 10
        MyG.TickSizeY = 10
        MyG.TickSizeXmin = 5
        MyG.TickSizeYmin = 5

        MyG.ShowLegend = True
        MyG.LegendLocate = 3
    End Sub

    ''' <summary>
    ''' Leaves the copying to each Surcharge's own CopyStage, passing the source stage MyN1 and the
    ''' target stage MyN2. An empty list does nothing.
    ''' </summary>
    Public Sub CopyStage_Surcharges(ByRef S As List(Of Surcharge), ByVal MyN1 As Integer, ByVal MyN2 As Integer)
        'MyN1 from stage  MyN2 to stage
        Dim i As Integer
        For i = 0 To S.Count - 1
            S(i).CopyStage(MyN1, MyN2)
        Next
    End Sub

    ''' <summary>
    ''' Copies each line load's activity, Px, Pz and Z from stage MyN1 into stage MyN2, overwriting
    ''' the target stage. Both indexes must lie within every load's per-stage arrays. An empty array
    ''' has an upper bound of -1, so the loop is skipped. L must not be Nothing, because
    ''' GetUpperBound is called on it.
    ''' </summary>
    Public Sub CopyStage_LineLoads(ByRef L() As LineLoad, ByVal MyN1 As Integer, ByVal MyN2 As Integer)
        Dim k As Integer = L.GetUpperBound(0)
        Dim kk As Integer
        Dim I1 As Integer = MyN1
        Dim I2 As Integer = MyN2
        For kk = 0 To k
            L(kk).IsActive(I2) = L(kk).IsActive(I1)
            L(kk).Px(I2) = L(kk).Px(I1)
            L(kk).Pz(I2) = L(kk).Pz(I1)
            L(kk).Z(I2) = L(kk).Z(I1)
        Next
    End Sub

End Module
