''' <summary>
''' Holds triaxial test records, reads them from instrument text exports and from XML, turns raw
''' channel readings into stresses and strains, picks a failure point, and prepares graph and
''' statistics settings across a list of tests. A TriaxialTest owns a list of
''' TriaxialInstrumentReading rows. An import routine fills each row's raw READ_ values,
''' Calculate_Test_Results converts them with the test's zero, calibration and excitation values,
''' and AutoStrengthEstimate copies one row's values into the failure fields. The graph and
''' statistics routines then work over many tests, honouring each test's Include_InGraphs or
''' Include_InStats flag. The unit routines rescale stored values in place, so each must be applied
''' once per change of units. TriaxialStrengthEstimateSettings and TriaxialAverageTestStrength are
''' separate holders, and the first has its own XML form.
''' </summary>
Module MOD_Triaxial

    ''' <summary>
    ''' Module-wide settings instance shared by every caller. It is built with the default flag
    ''' True, so its TestTypes list starts with the single entry 0 (Test_Triaxial).
    ''' </summary>
    Public TriaxialEstimateSettings As TriaxialStrengthEstimateSettings = New TriaxialStrengthEstimateSettings(True)

    ''' <summary>
    ''' One test holds header data from an import, the calibration, zero and limit values for each
    ''' channel, the list of readings, and the failure values chosen from those readings. Readings
    ''' is created along with the object, so code here never meets a Nothing list, though the list
    ''' may be empty.
    ''' </summary>
    Public Class TriaxialTest
        Public Name As String

        Public Specimen As String
        ''' <summary>
        ''' Scaled by ModifyUnits, Convert_TestUnits and Convert_TestUnitsStress along with the
        ''' other stresses.
        ''' </summary>
        Public SpecimenInitialStress As Double 'F/L^2 (ksf or ksi or kPa, MPa)
        Public Diameter As Double
        Public Piston_Correction As Double
        Public StartTime As Date
        Public SampleNo As String
        Public Depth As Double
        Public Height As Double
        Public Comments As String
        ''' <summary>
        ''' Stored, cloned and saved with the test, but no routine here reads it, and the unit
        ''' conversions do not change it.
        ''' </summary>
        Public UnitSystem As Integer = 0 '0=English; 1-metric

        ''' <summary>
        ''' SetDefault_TestGraphSettings checks Include_InGraphs and
        ''' Calculate_StatisticsForTriaxialTests checks Include_InStats; a test with the flag False
        ''' is left out of that axis range or sample. Include_InReports and Include_InAll are only
        ''' stored, cloned and saved here.
        ''' </summary>
        Public Include_InGraphs As Boolean
        Public Include_InStats As Boolean
        Public Include_InReports As Boolean
        Public Include_InAll As Boolean

        ''' <summary>
        ''' Instrument identifiers kept as text. The fixed-order import assigns them by column
        ''' position, and the flexible import assigns them by the name in each column header.
        ''' </summary>
        Public ID_LoadCell As String
        Public ID_DCDT As String
        Public ID_PorePress As String
        Public ID_CellPress As String
        Public ID_LoadFrameEncoder As String

        ''' <summary>
        ''' Calibration factor for each channel. Calculate_Test_Results multiplies the
        ''' zero-corrected load, DCDT, pore and cell readings by CAL/EX and divides the encoder
        ''' reading by CAL_LoadFrameEncoder, so a zero EX value or a zero encoder CAL value gives
        ''' infinite or NaN results instead of an exception.
        ''' </summary>
        Public CAL_LoadCell As Double
        Public CAL_DCDT As Double
        Public CAL_PorePress As Double
        Public CAL_CellPress As Double
        Public CAL_LoadFrameEncoder As Double

        ''' <summary>
        ''' Divisor paired with the matching CAL_ value. There is no encoder entry, and the flexible
        ''' import drops the encoder column of this row.
        ''' </summary>
        Public EX_LoadCell As Double
        Public EX_DCDT As Double
        Public EX_PorePress As Double
        Public EX_CellPress As Double

        ''' <summary>
        ''' Raw-reading offsets, subtracted before scaling. The encoder has no offset, so PLATEN is
        ''' never zero-corrected.
        ''' </summary>
        Public Zero_LoadCell As Double
        Public Zero_DCDT As Double
        Public Zero_PorePress As Double
        Public Zero_CellPress As Double

        ''' <summary>
        ''' Lower limits that Inteli_Check compares with the computed values (s3t, DCDT, LOAD, u,
        ''' PLATEN), not with the raw READ_ values. The MAX_ fields below are the matching upper
        ''' limits.
        ''' </summary>
        Public MIN_LoadCell As Double
        Public MIN_DCDT As Double
        Public MIN_PorePress As Double
        Public MIN_CellPress As Double
        Public MIN_LoadFrame As Double

        Public MAX_LoadCell As Double
        Public MAX_DCDT As Double
        Public MAX_PorePress As Double
        Public MAX_CellPress As Double
        Public MAX_LoadFrame As Double

        ''' <summary>
        ''' Kept in time order. Index 0 is the reference that Calculate_Test_Results uses for
        ''' strain, elapsed time, excess pore pressure and eEncoder, so inserting or sorting rows
        ''' changes every derived value.
        ''' </summary>
        Public Readings As List(Of TriaxialInstrumentReading) = New List(Of TriaxialInstrumentReading)

        ''' <summary>
        ''' Failure values, which AutoStrengthEstimate copies from a single reading. nF holds that
        ''' reading's index as a Double; Calculate_StatisticsForTriaxialTests converts it back with
        ''' CInt to read the obliquity or time of that reading.
        ''' </summary>
        Public nF As Double
        Public qf As Double
        Public pf As Double
        Public s1ef As Double
        Public s3ef As Double
        Public uf As Double
        Public uEf As Double
        Public s1tf As Double
        Public s3tf As Double
        Public e1f As Double

        ''' <summary>
        ''' Density, water content and weight fields are only stored, cloned and saved; none of the
        ''' calculations here read them.
        ''' </summary>
        Public Wet_Density As Double
        Public Dry_Density As Double
        Public Water_Content As Double

        Public Wt_Spec_tare As Double
        Public Wt_Tare As Double
        ''' <summary>
        ''' Declared without a type, so these are Object. WriteToXML skips them while they are
        ''' Nothing, and ReadFromXML stores them back as strings.
        ''' </summary>
        Public WC_Wt_Wet
        Public WC_Wt_Dry
        Public Wc_Wt_Tare
        Public SaturationInitial As Double 'percent

        ''' <summary>
        ''' Kept when a saved file has no Gs element, because ReadFromXML only overwrites fields
        ''' that appear in the file.
        ''' </summary>
        Public Gs As Double = 2.7
        ''' <summary>
        ''' Also an untyped Object; ReadFromXML stores its element text as a string, not as a
        ''' number.
        ''' </summary>
        Public eo

        'settings for strength estimate algoritm
        Public AutoEstimate As Boolean = True
        ''' <summary>
        ''' Upper cap, counted in readings, on the window width that AutoStrengthEstimate uses when
        ''' UseGreatestValue is False.
        ''' </summary>
        Public nStep As Integer = 20
        ''' <summary>
        ''' AutoStrengthEstimate divides the last reading index by this value to get the window
        ''' width, so more readings widen the window until the nStep cap is reached.
        ''' </summary>
        Public nDIVmax As Integer = 15 'number of division to use for cutoff of the slope line
        ''' <summary>
        ''' Not initialised here, so it is 0 unless it is set or loaded. At 0 the estimate accepts
        ''' only a window where q stays level or falls as e1 rises.
        ''' </summary>
        Public LIM_Slope As Double '0.01 used as limit to slope line
        ''' <summary>
        ''' When True, AutoStrengthEstimate takes the reading with the greatest q instead of
        ''' searching for the first flat window.
        ''' </summary>
        Public UseGreatestValue As Boolean

#Region "unit conversions"
        ''' <summary>
        ''' Rescales a test and its readings in place: stresses by U.S, displacement calibrations
        ''' and specimen lengths by U.D, load by U.F, depth by U.L and area by U.A. Calling it twice
        ''' applies the factors twice. Strains, times, obliquity, raw READ_ values and the zero,
        ''' excitation and limit values are left unchanged.
        ''' </summary>
        Public Shared Sub ModifyUnits(ByRef T As TriaxialTest, ByRef U As UnitConversion) 'to english
            With T
                .CAL_CellPress *= U.S
                .CAL_PorePress *= U.S
                .CAL_DCDT *= U.D
                .CAL_LoadCell *= U.F
                .CAL_LoadFrameEncoder *= U.D
                .Depth *= U.L
                .Diameter *= U.D
                .Height *= U.D
                .SpecimenInitialStress *= U.S


                ' Only the derived values of each reading change. The raw READ_ values keep their
                ' imported units, so a later Calculate_Test_Results starts again from them.
                For Each R As TriaxialInstrumentReading In .Readings
                    R.AA *= U.A
                    R.DCDT *= U.D
                    R.LOAD *= U.F
                    R.p *= U.S
                    R.PLATEN *= U.D
                    R.pT *= U.S
                    R.q *= U.S
                    R.s1e *= U.S
                    R.s1t *= U.S
                    R.s3e *= U.S
                    R.s3t *= U.S
                    R.u *= U.S
                    R.uExcess *= U.S
                Next
                ' The failure values were copied from a reading, so they get the same stress
                ' factor and stay equal to the values of Readings(nF).
                .pf *= U.S
                .qf *= U.S
                .s1ef *= U.S
                .s1tf *= U.S
                .s3ef *= U.S
                .s3tf *= U.S
                .uEf *= U.S
                .uf *= U.S

            End With

        End Sub

        ''' <summary>
        ''' Replaces the caller's reference with the deep copy made by Clone; the object that t2
        ''' pointed to before is not modified.
        ''' </summary>
        Public Sub CopyTo(ByRef t2 As TriaxialTest)
            t2 = New TriaxialTest
            t2 = Clone()
        End Sub
        ''' <summary>
        ''' Builds a new test and copies every field. Readings are copied one by one through
        ''' TriaxialInstrumentReading.Clone, so editing the copy's readings leaves the original's
        ''' untouched. A field added to the class must also be added here, in WriteToXML and in
        ''' ReadFromXML, or it will be lost on copy or save.
        ''' </summary>
        Public Function Clone() As TriaxialTest

            With Me
                Clone = New TriaxialTest

                Clone.Name = .Name

                Clone.Specimen = .Specimen
                Clone.SpecimenInitialStress = .SpecimenInitialStress
                Clone.Diameter = .Diameter
                Clone.Piston_Correction = .Piston_Correction
                Clone.StartTime = .StartTime
                Clone.SampleNo = .SampleNo
                Clone.Depth = .Depth
                Clone.Height = .Height
                Clone.Comments = .Comments
                Clone.UnitSystem = .UnitSystem

                Clone.Include_InGraphs = .Include_InGraphs
                Clone.Include_InStats = .Include_InStats
                Clone.Include_InReports = .Include_InReports
                Clone.Include_InAll = .Include_InAll
                Clone.ID_LoadCell = .ID_LoadCell
                Clone.ID_DCDT = .ID_DCDT
                Clone.ID_PorePress = .ID_PorePress
                Clone.ID_CellPress = .ID_CellPress
                Clone.ID_LoadFrameEncoder = .ID_LoadFrameEncoder

                Clone.CAL_LoadCell = .CAL_LoadCell
                Clone.CAL_DCDT = .CAL_DCDT
                Clone.CAL_PorePress = .CAL_PorePress
                Clone.CAL_CellPress = .CAL_CellPress
                Clone.CAL_LoadFrameEncoder = .CAL_LoadFrameEncoder

                Clone.EX_LoadCell = .EX_LoadCell
                Clone.EX_DCDT = .EX_DCDT
                Clone.EX_PorePress = .EX_PorePress
                Clone.EX_CellPress = .EX_CellPress

                Clone.Zero_LoadCell = .Zero_LoadCell
                Clone.Zero_DCDT = .Zero_DCDT
                Clone.Zero_PorePress = .Zero_PorePress
                Clone.Zero_CellPress = .Zero_CellPress

                Clone.MIN_LoadCell = .MIN_LoadCell
                Clone.MIN_DCDT = .MIN_DCDT
                Clone.MIN_PorePress = .MIN_PorePress
                Clone.MIN_CellPress = .MIN_CellPress
                Clone.MIN_LoadFrame = .MIN_LoadFrame

                Clone.MAX_LoadCell = .MAX_LoadCell
                Clone.MAX_DCDT = .MAX_DCDT
                Clone.MAX_PorePress = .MAX_PorePress
                Clone.MAX_CellPress = .MAX_CellPress
                Clone.MAX_LoadFrame = .MAX_LoadFrame

                ' The new test's list starts empty; clearing it keeps the copy to exactly the
                ' source's readings, in the same order.
                Clone.Readings.Clear()
                For Each R As TriaxialInstrumentReading In .Readings
                    Clone.Readings.Add(R.Clone)
                Next

                Clone.nF = .nF
                Clone.qf = .qf
                Clone.pf = .pf
                Clone.s1ef = .s1ef
                Clone.s3ef = .s3ef
                Clone.uf = .uf
                Clone.uEf = .uEf
                Clone.s1tf = .s1tf
                Clone.s3tf = .s3tf
                Clone.e1f = .e1f

                Clone.Wet_Density = .Wet_Density
                Clone.Dry_Density = .Dry_Density
                Clone.Water_Content = .Water_Content
                Clone.Wt_Spec_tare = .Wt_Spec_tare
                Clone.Wt_Tare = .Wt_Tare
                Clone.WC_Wt_Wet = .WC_Wt_Wet
                Clone.WC_Wt_Dry = .WC_Wt_Dry
                Clone.Wc_Wt_Tare = .Wc_Wt_Tare

                Clone.SaturationInitial = .SaturationInitial


                Clone.Gs = .Gs
                Clone.eo = .eo

                Clone.AutoEstimate = .AutoEstimate
                Clone.nStep = .nStep
                Clone.nDIVmax = .nDIVmax
                Clone.LIM_Slope = .LIM_Slope
                Clone.UseGreatestValue = .UseGreatestValue

            End With
        End Function
#End Region
#Region "Save and read XML data"
        ''' <summary>
        ''' Writes the test as one TriaxialTestData element: one child element per field, followed
        ''' by one TriaxialInstrumentReading element per reading. Numbers, dates and booleans reach
        ''' WriteElementString through implicit VB conversion to string, which follows the current
        ''' culture. A file therefore reads back through CDbl, CDate and CBool in ReadFromXML only
        ''' under matching regional settings.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            With Me
                w.WriteStartElement("TriaxialTestData")
                w.WriteStartAttribute("ID", ID)
                Dim def As New TriaxialTest 'list out all default values so we don't store them in the file

                w.WriteElementString("Name", .Name)

                w.WriteElementString("Specimen", .Specimen)
                w.WriteElementString("SpecimenInitialStress", .SpecimenInitialStress)
                w.WriteElementString("Diameter", .Diameter)
                w.WriteElementString("Piston_Correction", .Piston_Correction)
                w.WriteElementString("StartTime", .StartTime)
                w.WriteElementString("SampleNo", .SampleNo)
                w.WriteElementString("Depth", .Depth)
                w.WriteElementString("Height", .Height)
                w.WriteElementString("Comments", .Comments)
                w.WriteElementString("UnitSystem", .UnitSystem)
                w.WriteElementString("Include_InGraphs", .Include_InGraphs)
                w.WriteElementString("Include_InStats", .Include_InStats)
                w.WriteElementString("Include_InReports", .Include_InReports)
                w.WriteElementString("Include_InAll", .Include_InAll)
                w.WriteElementString("ID_LoadCell", .ID_LoadCell)
                w.WriteElementString("ID_DCDT", .ID_DCDT)
                w.WriteElementString("ID_PorePress", .ID_PorePress)
                w.WriteElementString("ID_CellPress", .ID_CellPress)
                w.WriteElementString("ID_LoadFrameEncoder", .ID_LoadFrameEncoder)

                w.WriteElementString("CAL_LoadCell", .CAL_LoadCell)
                w.WriteElementString("CAL_DCDT", .CAL_DCDT)
                w.WriteElementString("CAL_PorePress", .CAL_PorePress)
                w.WriteElementString("CAL_CellPress", .CAL_CellPress)
                w.WriteElementString("CAL_LoadFrameEncoder", .CAL_LoadFrameEncoder)

                w.WriteElementString("EX_LoadCell", .EX_LoadCell)
                w.WriteElementString("EX_DCDT", .EX_DCDT)
                w.WriteElementString("EX_PorePress", .EX_PorePress)
                w.WriteElementString("EX_CellPress", .EX_CellPress)

                w.WriteElementString("Zero_LoadCell", .Zero_LoadCell)
                w.WriteElementString("Zero_DCDT", .Zero_DCDT)
                w.WriteElementString("Zero_PorePress", .Zero_PorePress)
                w.WriteElementString("Zero_CellPress", .Zero_CellPress)

                w.WriteElementString("MIN_LoadCell", .MIN_LoadCell)
                w.WriteElementString("MIN_DCDT", .MIN_DCDT)
                w.WriteElementString("MIN_PorePress", .MIN_PorePress)
                w.WriteElementString("MIN_CellPress", .MIN_CellPress)
                w.WriteElementString("MIN_LoadFrame", .MIN_LoadFrame)

                w.WriteElementString("MAX_LoadCell", .MAX_LoadCell)
                w.WriteElementString("MAX_DCDT", .MAX_DCDT)
                w.WriteElementString("MAX_PorePress", .MAX_PorePress)
                w.WriteElementString("MAX_CellPress", .MAX_CellPress)
                w.WriteElementString("MAX_LoadFrame", .MAX_LoadFrame)

                w.WriteElementString("nF", .nF)
                w.WriteElementString("qf", .qf)
                w.WriteElementString("pf", .pf)
                w.WriteElementString("s1ef", .s1ef)
                w.WriteElementString("s3ef", .s3ef)
                w.WriteElementString("uf", .uf)
                w.WriteElementString("uEf", .uEf)
                w.WriteElementString("s1tf", .s1tf)
                w.WriteElementString("s3tf", .s3tf)
                w.WriteElementString("e1f", .e1f)

                w.WriteElementString("Wet_Density", .Wet_Density)
                w.WriteElementString("Dry_Density", .Dry_Density)
                w.WriteElementString("Water_Content", .Water_Content)
                w.WriteElementString("Wt_Spec_tare", .Wt_Spec_tare)
                w.WriteElementString("Wt_Tare", .Wt_Tare)
                ' These three are written only when they are set, so a test loaded without them
                ' still holds Nothing after a save and reload.
                If .WC_Wt_Wet IsNot Nothing Then w.WriteElementString("WC_Wt_Wet", .WC_Wt_Wet)
                If .WC_Wt_Dry IsNot Nothing Then w.WriteElementString("WC_Wt_Dry", .WC_Wt_Dry)
                If .Wc_Wt_Tare IsNot Nothing Then w.WriteElementString("Wc_Wt_Tare", .Wc_Wt_Tare)
                w.WriteElementString("SaturationInitial", .SaturationInitial)

                w.WriteElementString("Gs", .Gs)
                w.WriteElementString("eo", .eo)

                w.WriteElementString("AutoEstimate", .AutoEstimate)
                w.WriteElementString("nStep", .nStep)
                w.WriteElementString("nDIVmax", .nDIVmax)
                w.WriteElementString("LIM_Slope", .LIM_Slope)
                w.WriteElementString("UseGreatestValue", .UseGreatestValue)

                ' Readings are numbered from 0 in list order, and that number is the ID passed to
                ' each reading's WriteToXML.
                Dim cnt As Integer = -1
                For Each R As TriaxialInstrumentReading In .Readings

                    cnt += 1
                    ' The ID parameter is ByRef String, so the counter goes through a string and
                    ' is read back after the call.
                    Dim stemp As String = cnt
                    R.WriteToXML(w, stemp)
                    cnt = CInt(stemp)
                Next

                ' Closes TriaxialTestData after the readings, which makes the readings children of
                ' the test element; ReadFromXML looks for them there.
                w.WriteEndElement()

            End With
        End Sub
        ''' <summary>
        ''' Fills this test from the child nodes of a TriaxialTestData element, matching each node
        ''' by its local name. Unknown names are ignored, and fields with no node keep their current
        ''' values, such as the constructor defaults. A value that fails to convert throws out of
        ''' the method and leaves the test partly filled.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As System.Xml.XmlNodeList)

            ' Readings are rebuilt from the file alone. Without the clear, reading into an
            ' existing test would append to its old rows.
            Readings.Clear()

            ' Nodes are handled in document order, so a field that appears twice keeps the last
            ' value.
            For Each N As Xml.XmlNode In xl

                Select Case N.LocalName
                    Case "Name"
                        Name = N.InnerText
                    Case "Specimen"
                        Specimen = N.InnerText
                    Case "SpecimenInitialStress"
                        SpecimenInitialStress = CDbl(N.InnerText)
                    Case "Diameter"
                        Diameter = CDbl(N.InnerText)
                    Case "Piston_Correction"
                        Piston_Correction = CDbl(N.InnerText)
                    Case "StartTime"
                        StartTime = CDate(N.InnerText)
                    Case "SampleNo"
                        SampleNo = N.InnerText
                    Case "Depth"
                        Depth = CDbl(N.InnerText)
                    Case "Height"
                        Height = CDbl(N.InnerText)
                    Case "Comments"
                        Comments = N.InnerText
                    Case "UnitSystem"
                        UnitSystem = CInt(N.InnerText)
                    Case "Include_InGraphs"
                        Include_InGraphs = CBool(N.InnerText)
                    Case "Include_InStats"
                        Include_InStats = CBool(N.InnerText)
                    Case "Include_InReports"
                        Include_InReports = CBool(N.InnerText)
                    Case "Include_InAll"
                        Include_InAll = CBool(N.InnerText)
                    Case "ID_LoadCell"
                        ID_LoadCell = N.InnerText
                    Case "ID_DCDT"
                        ID_DCDT = N.InnerText
                    Case "ID_PorePress"
                        ID_PorePress = N.InnerText
                    Case "ID_CellPress"
                        ID_CellPress = N.InnerText
                    Case "ID_LoadFrameEncoder"
                        ID_LoadFrameEncoder = N.InnerText

                    Case "CAL_LoadCell"
                        CAL_LoadCell = CDbl(N.InnerText)
                    Case "CAL_DCDT"
                        CAL_DCDT = CDbl(N.InnerText)
                    Case "CAL_PorePress"
                        CAL_PorePress = CDbl(N.InnerText)
                    Case "CAL_CellPress"
                        CAL_CellPress = CDbl(N.InnerText)
                    Case "CAL_LoadFrameEncoder"
                        CAL_LoadFrameEncoder = CDbl(N.InnerText)

                    Case "EX_LoadCell"
                        EX_LoadCell = CDbl(N.InnerText)
                    Case "EX_DCDT"
                        EX_DCDT = CDbl(N.InnerText)
                    Case "EX_PorePress"
                        EX_PorePress = CDbl(N.InnerText)
                    Case "EX_CellPress"
                        EX_CellPress = CDbl(N.InnerText)

                    Case "Zero_LoadCell"
                        Zero_LoadCell = CDbl(N.InnerText)
                    Case "Zero_DCDT"
                        Zero_DCDT = CDbl(N.InnerText)
                    Case "Zero_PorePress"
                        Zero_PorePress = CDbl(N.InnerText)
                    Case "Zero_CellPress"
                        Zero_CellPress = CDbl(N.InnerText)

                    Case "MIN_LoadCell"
                        MIN_LoadCell = CDbl(N.InnerText)
                    Case "MIN_DCDT"
                        MIN_DCDT = CDbl(N.InnerText)
                    Case "MIN_PorePress"
                        MIN_PorePress = CDbl(N.InnerText)
                    Case "MIN_CellPress"
                        MIN_CellPress = CDbl(N.InnerText)
                    Case "MIN_LoadFrame"
                        MIN_LoadFrame = CDbl(N.InnerText)

                    Case "MAX_LoadCell"
                        MAX_LoadCell = CDbl(N.InnerText)
                    Case "MAX_DCDT"
                        MAX_DCDT = CDbl(N.InnerText)
                    Case "MAX_PorePress"
                        MAX_PorePress = CDbl(N.InnerText)
                    Case "MAX_CellPress"
                        MAX_CellPress = CDbl(N.InnerText)
                    Case "MAX_LoadFrame"
                        MAX_LoadFrame = CDbl(N.InnerText)

                    Case "nF"
                        nF = CDbl(N.InnerText)
                    Case "qf"
                        qf = CDbl(N.InnerText)
                    Case "pf"
                        pf = CDbl(N.InnerText)
                    Case "s1ef"
                        s1ef = CDbl(N.InnerText)
                    Case "s3ef"
                        s3ef = CDbl(N.InnerText)
                    Case "uf"
                        uf = CDbl(N.InnerText)
                    Case "uEf"
                        uEf = CDbl(N.InnerText)
                    Case "s1tf"
                        s1tf = CDbl(N.InnerText)
                    Case "s3tf"
                        s3tf = CDbl(N.InnerText)
                    Case "e1f"
                        e1f = CDbl(N.InnerText)

                    Case "Wet_Density"
                        Wet_Density = CDbl(N.InnerText)
                    Case "Dry_Density"
                        Dry_Density = CDbl(N.InnerText)
                    Case "Water_Content"
                        Water_Content = CDbl(N.InnerText)
                    Case "Wt_Spec_tare"
                        Wt_Spec_tare = CDbl(N.InnerText)
                    Case "Wt_Tare"
                        Wt_Tare = CDbl(N.InnerText)
                    Case "WC_Wt_Wet"
                        ' Stored as plain strings taken from the element text.
                        WC_Wt_Wet = N.InnerText
                    Case "WC_Wt_Dry"
                        WC_Wt_Dry = N.InnerText
                    Case "Wc_Wt_Tare"
                        Wc_Wt_Tare = N.InnerText
                    Case "SaturationInitial"
                        SaturationInitial = CDbl(N.InnerText)

                    Case "Gs"
                        Gs = CDbl(N.InnerText)
                    Case "eo"
                        eo = N.InnerText

                    Case "AutoEstimate"
                        AutoEstimate = CBool(N.InnerText)
                    Case "nStep"
                        nStep = CInt(N.InnerText)
                    Case "nDIVmax"
                        nDIVmax = CInt(N.InnerText)
                    Case "LIM_Slope"
                        LIM_Slope = CDbl(N.InnerText)
                    Case "UseGreatestValue"
                        UseGreatestValue = CBool(N.InnerText)

                    ' Each reading element is parsed from its own children and appended. File
                    ' order becomes list order, so index 0 stays the reference reading.
                    Case "TriaxialInstrumentReading"
                        Dim t7 As New TriaxialInstrumentReading
                        t7.ReadFromXML(N.ChildNodes)

                        Readings.Add(t7)

                End Select
            Next
        End Sub
#End Region
#Region "Import data Routines"
        ''' <summary>
        ''' Parses a tab- and CrLf-delimited export with a fixed channel order, starting at position
        ''' n of e, into T. n is ByRef and ends past the last row read; nFIN is the position where
        ''' row reading stops. Header fields are located by counting lines, tabs and colons, so the
        ''' layout must match exactly. A missing delimiter makes IndexOf return -1 and Substring
        ''' throw, and nothing here catches it. In each imported row only TestTime and the READ_
        ''' values are set.
        ''' </summary>
        Public Shared Sub Import_Geotac_Test(ByRef T As TriaxialTest, ByRef e As String, ByRef n As Integer, ByRef nFIN As Integer)

            Dim nL As Integer
            Dim strtemp As String
            ' The first two lines are read and discarded; each step moves n past the CrLf pair.
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            n = nL + 2

            'second line
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            n = nL + 2

            'operator line
            n = e.IndexOf(ControlChars.Tab, n) + 1
            ' The text after the first tab of the operator line is read but not stored.
            nL = e.IndexOf(ControlChars.CrLf, n)
            ' The length stops one character before the CrLf, so the last character of the line is
            ' left out.
            strtemp = e.Substring(n, nL - 1 - n) 'operator, not used
            If strtemp = "" Then strtemp = " "

            ' On the date line, the date field is read but not kept. The two tab searches that
            ' follow skip past the date and one more field to reach the time text.
            n = nL + 2
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n) 'date
            n = e.IndexOf(ControlChars.Tab, n) + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n) 'time
            If strtemp = "" Then strtemp = " "
            ' StartTime comes from the time text alone. If CDate fails, StartTime keeps its
            ' earlier value and parsing continues.
            Try
                T.StartTime = CDate(strtemp)
            Catch
                strtemp = strtemp
            End Try

            n = nL + 2
            ' The material field starts two characters after the first colon and ends seven
            ' characters before the next colon, which cuts off the sample label on the same line.
            ' This text is not stored.
            n = e.IndexOf(":", n) + 2
            nL = e.IndexOf(":", n) - 7


            strtemp = e.Substring(n, nL - n) 'material type on boring log
            If strtemp = "" Then strtemp = " "

            ' The sample number runs from two characters after that second colon to the end of the
            ' line.
            n = nL + 1
            n = e.IndexOf(":", n) + 2
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n) 'sample
            If strtemp = "" Then strtemp = " "
            T.SampleNo = strtemp

            ' On the specimen line, the specimen ID follows the first tab. After it one more field
            ' is skipped, and the depth runs from there to the line end.
            n = nL + 2
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n) 'specimen ID
            If strtemp = "" Then strtemp = " "
            T.Specimen = strtemp
            n = nL + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n) 'depth
            If strtemp = "" Then strtemp = " "
            ' An empty depth becomes " " and non-numeric text stays as it is; in both cases CDbl
            ' throws and Depth is set to 0.
            Try
                T.Depth = CDbl(strtemp)
            Catch
                T.Depth = 0
            End Try

            'diameter
            n = n + 2
            ' n still points at the depth field, so this colon search lands on the diameter line;
            ' the depth text must contain no colon. The diameter is the field after the next tab,
            ' and the height comes after one more field.
            n = e.IndexOf(":", n) + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            ' An empty diameter is replaced with "0" by implicit conversion, giving Diameter 0.
            ' Other non-numeric text throws, because unlike height and depth this step has no Try.
            If strtemp = "" Then strtemp = 0
            T.Diameter = CDbl(strtemp)
            n = nL + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)    'height
            If strtemp = "" Then strtemp = 0
            Try
                T.Height = CDbl(strtemp)
            Catch
                T.Height = 0
            End Try

            'piston correction
            n = n + 2
            ' Same pattern as the diameter line: after the colon and a tab, the rest of the line
            ' is the piston correction, and empty text is read as 0.
            n = e.IndexOf(":", n) + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)    'piston correction
            If strtemp = "" Then strtemp = 0
            T.Piston_Correction = CDbl(strtemp)

            'comments
            n = nL + 2
            ' The comment text follows the first tab of the next line and runs to the line end; an
            ' empty comment is stored as a single space.
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            T.Comments = strtemp


            ' Three more lines are skipped to reach the instrument ID row, and the tab search
            ' below drops that row's leading label.
            n = nL + 2
            n = e.IndexOf(ControlChars.CrLf, n) + 2
            n = e.IndexOf(ControlChars.CrLf, n) + 2
            n = e.IndexOf(ControlChars.CrLf, n) + 2


            ' Five IDs in fixed order: load cell, DCDT, pore pressure, cell pressure and encoder,
            ' with the last one running to the line end. Empty IDs are stored as a single space.
            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            T.ID_LoadCell = strtemp

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "

            T.ID_DCDT = strtemp
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            T.ID_PorePress = strtemp
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            T.ID_CellPress = strtemp
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            T.ID_LoadFrameEncoder = strtemp
            ' n moves only from the start of the last field, not past the line end. The first CrLf
            ' search below therefore finds the end of this same row when that field has two or
            ' more characters, and the line counts that follow depend on it.
            n = n + 2 'end of line

            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'prev line line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line

            ' Calibration row, with the same five columns in the same order as the IDs, each
            ' converted with CDbl; text that does not convert throws.
            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.CAL_LoadCell = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.CAL_DCDT = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.CAL_PorePress = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.CAL_CellPress = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            T.CAL_LoadFrameEncoder = CDbl(strtemp)
            ' n stays inside this row's last field, so the next tab search skips the rest of this
            ' row and the next row's label, and lands on that row's first value.
            n = n + 2 'end of line

            '-------------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.EX_LoadCell = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.EX_DCDT = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.EX_PorePress = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.EX_CellPress = CDbl(strtemp)
            ' The fifth column of the excitation row is read but not stored, because there is no
            ' encoder excitation field.
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.Zero_LoadCell = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.Zero_DCDT = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.Zero_PorePress = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.Zero_CellPress = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            ' n stays on the zero row, so the tab search below moves on to the first value of the
            ' MIN row.
            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            ' Lower limits in the same five columns; the fifth goes to MIN_LoadFrame.
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MIN_LoadCell = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MIN_DCDT = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MIN_PorePress = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MIN_CellPress = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            T.MIN_LoadFrame = CDbl(strtemp)
            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            ' Upper limits in the same column order as the lower limits.
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MAX_LoadCell = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MAX_DCDT = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MAX_PorePress = CDbl(strtemp)
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            T.MAX_CellPress = CDbl(strtemp)

            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            T.MAX_LoadFrame = CDbl(strtemp)
            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf("]", n) + 2 'units at end of line

            ' The limit row ends with unit text closed by "]". Skipping two characters past it and
            ' then two more lines passes the blank line and the column header, leaving n at the
            ' first data row.
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'column header


            ' A row counter that nothing reads.
            Dim cntr As Integer = -1

            ' Old readings are discarded, so a re-import replaces the test's data instead of
            ' adding to it.
            T.Readings.Clear()

            ' nL starts from the header parse, which lies below nFIN in a normal file. The loop
            ' actually ends through the n >= nFIN check once the last row has been consumed.
            While nL < nFIN


                cntr += 1

                Dim R As New TriaxialInstrumentReading

                n = n
                If n >= nFIN Then Exit While    'exit the while loop

                ' The first field of a row, up to the first tab, must be a date or time.
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)

                ' A line whose first field is not a date, such as a blank or comment line, makes
                ' CDate throw. n then skips to the next line and no reading is added.
                Try
                    R.TestTime = Now
                    R.TestTime = CDate(strtemp)
                Catch ex As Exception
                    n = e.IndexOf(ControlChars.CrLf, n) + 2
                    Continue While
                End Try

                ' After the time come five numbers in fixed order: load, DCDT, pore, cell and
                ' encoder, with the last ended by CrLf. A row missing any of them, or holding text
                ' that does not convert, throws out of the method.
                n = e.IndexOf(ControlChars.Tab, n) + 1


                nL = e.IndexOf(ControlChars.Tab, n)

                strtemp = e.Substring(n, nL - n)
                R.READ_LOAD = CDbl(strtemp)

                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_DCDT = CDbl(strtemp)
                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_PORE = CDbl(strtemp)
                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_CELL = CDbl(strtemp)
                n = nL + 1
                nL = e.IndexOf(ControlChars.CrLf, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_PLATTEN = CDbl(strtemp)
                ' n now points at the next row; if that position has reached nFIN, the next pass
                ' exits.
                n = nL + 2 'end of line
                '-----------------

                T.Readings.Add(R)

            End While

        End Sub

        ''' <summary>
        ''' Uses the same header and row layout as Import_Geotac_Test, except that the channel order
        ''' comes from a row of names, so the five columns may appear in any order. The U argument
        ''' is not read here.
        ''' </summary>
        Public Sub Import_Geotac_TestFLEX(ByRef T As TriaxialTest, ByRef e As String, ByRef n As Integer, ByRef nFIN As Integer, ByRef U As UnitConversion)

            Dim nL As Integer
            Dim strtemp As String
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            n = nL + 2

            'second line
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            n = nL + 2

            'operator line
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - 1 - n) 'operator, not used
            If strtemp = "" Then strtemp = " "

            n = nL + 2
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n) 'date
            n = e.IndexOf(ControlChars.Tab, n) + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n) 'time
            If strtemp = "" Then strtemp = " "
            Try
                T.StartTime = CDate(strtemp)
            Catch
                strtemp = strtemp
            End Try

            n = nL + 2
            n = e.IndexOf(":", n) + 2
            nL = e.IndexOf(":", n) - 7


            strtemp = e.Substring(n, nL - n) 'material type on boring log
            If strtemp = "" Then strtemp = " "

            n = nL + 1
            n = e.IndexOf(":", n) + 2
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n) 'sample
            If strtemp = "" Then strtemp = " "
            T.SampleNo = strtemp

            n = nL + 2
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n) 'specimen ID
            If strtemp = "" Then strtemp = " "
            T.Specimen = strtemp
            n = nL + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n) 'depth
            If strtemp = "" Then strtemp = " "
            Try
                T.Depth = CDbl(strtemp)
            Catch
                T.Depth = 0
            End Try

            'diameter
            n = n + 2
            n = e.IndexOf(":", n) + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = 0
            T.Diameter = CDbl(strtemp)
            n = nL + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)    'height
            If strtemp = "" Then strtemp = 0
            Try
                T.Height = CDbl(strtemp)
            Catch
                T.Height = 0
            End Try

            'piston correction
            n = n + 2
            n = e.IndexOf(":", n) + 1
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)    'piston correction
            If strtemp = "" Then strtemp = 0
            T.Piston_Correction = CDbl(strtemp)

            'comments
            n = nL + 2
            n = e.IndexOf(ControlChars.Tab, n) + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            T.Comments = strtemp


            'calibration and zero values
            n = nL + 2
            ' Skips two lines to reach the row of channel names.
            n = e.IndexOf(ControlChars.CrLf, n) + 2
            n = e.IndexOf(ControlChars.CrLf, n) + 2

            ' aOrder gives the channel index for each name: 0 load cell, 1 DCDT, 2 pore, 3 cell, 4
            ' encoder. nOrder(k) gets the channel index of column k by a case-insensitive exact
            ' match, and a name that matches none leaves nOrder(k) at 0, so that column is treated
            ' as the load cell. For the header "DCDT, External Load Cell, Pore Pressure, Cell
            ' Pressure, Load Frame Encoder", nOrder becomes {1, 0, 2, 3, 4}.
            Dim aOrder() As String = {"External Load Cell", "DCDT", "Pore Pressure", "Cell Pressure", "Load Frame Encoder"}
            'order of calibrations depenging upon what we used
            Dim nOrder(4) As Integer '0=loadcell,1=dcdt,2=porepress,3=cell,4=platen
            Dim strOrder As String
            Dim cntr As Integer


            ' Unlike the other rows, n is left on the tab itself, and the first name is taken from
            ' n + 1 to the next tab.
            n = e.IndexOf(ControlChars.Tab, n)
            nL = e.IndexOf(ControlChars.Tab, n + 1)
            strOrder = e.Substring(n + 1, nL - n - 1)
            For cntr = 0 To 4
                If strOrder.ToUpper = aOrder(cntr).ToUpper Then
                    nOrder(0) = cntr
                End If
            Next
            n = nL + 1

            nL = e.IndexOf(ControlChars.Tab, n)
            strOrder = e.Substring(n, nL - n)
            For cntr = 0 To 4
                If strOrder.ToUpper = aOrder(cntr).ToUpper Then nOrder(1) = cntr
            Next
            n = nL + 1

            nL = e.IndexOf(ControlChars.Tab, n)
            strOrder = e.Substring(n, nL - n)
            For cntr = 0 To 4
                If strOrder.ToUpper = aOrder(cntr).ToUpper Then
                    nOrder(2) = cntr
                End If
            Next
            n = nL + 1

            nL = e.IndexOf(ControlChars.Tab, n)
            strOrder = e.Substring(n, nL - n)
            For cntr = 0 To 4
                If strOrder.ToUpper = aOrder(cntr).ToUpper Then
                    nOrder(3) = cntr
                End If
            Next
            n = nL + 1

            nL = e.IndexOf(ControlChars.CrLf, n)
            strOrder = e.Substring(n, nL - n)
            For cntr = 0 To 4
                If strOrder.ToUpper = aOrder(cntr).ToUpper Then nOrder(4) = cntr
            Next
            n = nL + 2

            ' ID row: each column's text goes to the ID field of the channel named in its header.
            ' If two columns map to the same channel, the later column's value remains.
            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n) 'spec id
            If strtemp = "" Then strtemp = " "
            Select Case nOrder(0)
                Case 0
                    T.ID_LoadCell = strtemp
                Case 1
                    T.ID_DCDT = strtemp
                Case 2
                    T.ID_PorePress = strtemp
                Case 3
                    T.ID_CellPress = strtemp
                Case 4
                    T.ID_LoadFrameEncoder = strtemp
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            Select Case nOrder(1)
                Case 0
                    T.ID_LoadCell = strtemp
                Case 1
                    T.ID_DCDT = strtemp
                Case 2
                    T.ID_PorePress = strtemp
                Case 3
                    T.ID_CellPress = strtemp
                Case 4
                    T.ID_LoadFrameEncoder = strtemp
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            Select Case nOrder(2)
                Case 0
                    T.ID_LoadCell = strtemp
                Case 1
                    T.ID_DCDT = strtemp
                Case 2
                    T.ID_PorePress = strtemp
                Case 3
                    T.ID_CellPress = strtemp
                Case 4
                    T.ID_LoadFrameEncoder = strtemp
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            Select Case nOrder(3)
                Case 0
                    T.ID_LoadCell = strtemp
                Case 1
                    T.ID_DCDT = strtemp
                Case 2
                    T.ID_PorePress = strtemp
                Case 3
                    T.ID_CellPress = strtemp
                Case 4
                    T.ID_LoadFrameEncoder = strtemp
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            If strtemp = "" Then strtemp = " "
            Select Case nOrder(4)
                Case 0
                    T.ID_LoadCell = strtemp
                Case 1
                    T.ID_DCDT = strtemp
                Case 2
                    T.ID_PorePress = strtemp
                Case 3
                    T.ID_CellPress = strtemp
                Case 4
                    T.ID_LoadFrameEncoder = strtemp
            End Select
            ' n stays in the ID row's last field, so the four CrLf searches that follow count from
            ' there, as in Import_Geotac_Test.
            n = n + 2 'end of line

            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'prev line line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line

            ' Calibration row, routed through nOrder like the IDs; each value must convert or CDbl
            ' throws.
            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(0)
                Case 0
                    T.CAL_LoadCell = CDbl(strtemp)
                Case 1
                    T.CAL_DCDT = CDbl(strtemp)
                Case 2
                    T.CAL_PorePress = CDbl(strtemp)
                Case 3
                    T.CAL_CellPress = CDbl(strtemp)
                Case 4
                    T.CAL_LoadFrameEncoder = CDbl(strtemp)
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(1)
                Case 0
                    T.CAL_LoadCell = CDbl(strtemp)
                Case 1
                    T.CAL_DCDT = CDbl(strtemp)
                Case 2
                    T.CAL_PorePress = CDbl(strtemp)
                Case 3
                    T.CAL_CellPress = CDbl(strtemp)
                Case 4
                    T.CAL_LoadFrameEncoder = CDbl(strtemp)
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(2)
                Case 0
                    T.CAL_LoadCell = CDbl(strtemp)
                Case 1
                    T.CAL_DCDT = CDbl(strtemp)
                Case 2
                    T.CAL_PorePress = CDbl(strtemp)
                Case 3
                    T.CAL_CellPress = CDbl(strtemp)
                Case 4
                    T.CAL_LoadFrameEncoder = CDbl(strtemp)
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(3)
                Case 0
                    T.CAL_LoadCell = CDbl(strtemp)
                Case 1
                    T.CAL_DCDT = CDbl(strtemp)
                Case 2
                    T.CAL_PorePress = CDbl(strtemp)
                Case 3
                    T.CAL_CellPress = CDbl(strtemp)
                Case 4
                    T.CAL_LoadFrameEncoder = CDbl(strtemp)
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(4)
                Case 0
                    T.CAL_LoadCell = CDbl(strtemp)
                Case 1
                    T.CAL_DCDT = CDbl(strtemp)
                Case 2
                    T.CAL_PorePress = CDbl(strtemp)
                Case 3
                    T.CAL_CellPress = CDbl(strtemp)
                Case 4
                    T.CAL_LoadFrameEncoder = CDbl(strtemp)
            End Select

            n = n + 2 'end of line
            '-------------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            ' Excitation row: the encoder channel (4) has no field, so its value is dropped in the
            ' Case 4 branch.
            Select Case nOrder(0)
                Case 0
                    T.EX_LoadCell = CDbl(strtemp)
                Case 1
                    T.EX_DCDT = CDbl(strtemp)
                Case 2
                    T.EX_PorePress = CDbl(strtemp)
                Case 3
                    T.EX_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(1)
                Case 0
                    T.EX_LoadCell = CDbl(strtemp)
                Case 1
                    T.EX_DCDT = CDbl(strtemp)
                Case 2
                    T.EX_PorePress = CDbl(strtemp)
                Case 3
                    T.EX_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(2)
                Case 0
                    T.EX_LoadCell = CDbl(strtemp)
                Case 1
                    T.EX_DCDT = CDbl(strtemp)
                Case 2
                    T.EX_PorePress = CDbl(strtemp)
                Case 3
                    T.EX_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(3)
                Case 0
                    T.EX_LoadCell = CDbl(strtemp)
                Case 1
                    T.EX_DCDT = CDbl(strtemp)
                Case 2
                    T.EX_PorePress = CDbl(strtemp)
                Case 3
                    T.EX_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(4)
                Case 0
                    T.EX_LoadCell = CDbl(strtemp)
                Case 1
                    T.EX_DCDT = CDbl(strtemp)
                Case 2
                    T.EX_PorePress = CDbl(strtemp)
                Case 3
                    T.EX_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select
            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            ' Zero row, which likewise has no field for the encoder.
            Select Case nOrder(0)
                Case 0
                    T.Zero_LoadCell = CDbl(strtemp)
                Case 1
                    T.Zero_DCDT = CDbl(strtemp)
                Case 2
                    T.Zero_PorePress = CDbl(strtemp)
                Case 3
                    T.Zero_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(1)
                Case 0
                    T.Zero_LoadCell = CDbl(strtemp)
                Case 1
                    T.Zero_DCDT = CDbl(strtemp)
                Case 2
                    T.Zero_PorePress = CDbl(strtemp)
                Case 3
                    T.Zero_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(2)
                Case 0
                    T.Zero_LoadCell = CDbl(strtemp)
                Case 1
                    T.Zero_DCDT = CDbl(strtemp)
                Case 2
                    T.Zero_PorePress = CDbl(strtemp)
                Case 3
                    T.Zero_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(3)
                Case 0
                    T.Zero_LoadCell = CDbl(strtemp)
                Case 1
                    T.Zero_DCDT = CDbl(strtemp)
                Case 2
                    T.Zero_PorePress = CDbl(strtemp)
                Case 3
                    T.Zero_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(4)
                Case 0
                    T.Zero_LoadCell = CDbl(strtemp)
                Case 1
                    T.Zero_DCDT = CDbl(strtemp)
                Case 2
                    T.Zero_PorePress = CDbl(strtemp)
                Case 3
                    T.Zero_CellPress = CDbl(strtemp)
                Case 4
                    strtemp = strtemp
            End Select

            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            ' The MIN row and the MAX row below do include the encoder, through MIN_LoadFrame and
            ' MAX_LoadFrame.
            Select Case nOrder(0)
                Case 0
                    T.MIN_LoadCell = CDbl(strtemp)
                Case 1
                    T.MIN_DCDT = CDbl(strtemp)
                Case 2
                    T.MIN_PorePress = CDbl(strtemp)
                Case 3
                    T.MIN_CellPress = CDbl(strtemp)
                Case 4
                    T.MIN_LoadFrame = CDbl(strtemp)
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(1)
                Case 0
                    T.MIN_LoadCell = CDbl(strtemp)
                Case 1
                    T.MIN_DCDT = CDbl(strtemp)
                Case 2
                    T.MIN_PorePress = CDbl(strtemp)
                Case 3
                    T.MIN_CellPress = CDbl(strtemp)
                Case 4
                    T.MIN_LoadFrame = CDbl(strtemp)
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(2)
                Case 0
                    T.MIN_LoadCell = CDbl(strtemp)
                Case 1
                    T.MIN_DCDT = CDbl(strtemp)
                Case 2
                    T.MIN_PorePress = CDbl(strtemp)
                Case 3
                    T.MIN_CellPress = CDbl(strtemp)
                Case 4
                    T.MIN_LoadFrame = CDbl(strtemp)
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(3)
                Case 0
                    T.MIN_LoadCell = CDbl(strtemp)
                Case 1
                    T.MIN_DCDT = CDbl(strtemp)
                Case 2
                    T.MIN_PorePress = CDbl(strtemp)
                Case 3
                    T.MIN_CellPress = CDbl(strtemp)
                Case 4
                    T.MIN_LoadFrame = CDbl(strtemp)
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(4)
                Case 0
                    T.MIN_LoadCell = CDbl(strtemp)
                Case 1
                    T.MIN_DCDT = CDbl(strtemp)
                Case 2
                    T.MIN_PorePress = CDbl(strtemp)
                Case 3
                    T.MIN_CellPress = CDbl(strtemp)
                Case 4
                    T.MIN_LoadFrame = CDbl(strtemp)
            End Select

            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf(ControlChars.Tab, n) + 1 'first word
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(0)
                Case 0
                    T.MAX_LoadCell = CDbl(strtemp)
                Case 1
                    T.MAX_DCDT = CDbl(strtemp)
                Case 2
                    T.MAX_PorePress = CDbl(strtemp)
                Case 3
                    T.MAX_CellPress = CDbl(strtemp)
                Case 4
                    T.MAX_LoadFrame = CDbl(strtemp)
            End Select

            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(1)
                Case 0
                    T.MAX_LoadCell = CDbl(strtemp)
                Case 1
                    T.MAX_DCDT = CDbl(strtemp)
                Case 2
                    T.MAX_PorePress = CDbl(strtemp)
                Case 3
                    T.MAX_CellPress = CDbl(strtemp)
                Case 4
                    T.MAX_LoadFrame = CDbl(strtemp)
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(2)
                Case 0
                    T.MAX_LoadCell = CDbl(strtemp)
                Case 1
                    T.MAX_DCDT = CDbl(strtemp)
                Case 2
                    T.MAX_PorePress = CDbl(strtemp)
                Case 3
                    T.MAX_CellPress = CDbl(strtemp)
                Case 4
                    T.MAX_LoadFrame = CDbl(strtemp)
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.Tab, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(3)
                Case 0
                    T.MAX_LoadCell = CDbl(strtemp)
                Case 1
                    T.MAX_DCDT = CDbl(strtemp)
                Case 2
                    T.MAX_PorePress = CDbl(strtemp)
                Case 3
                    T.MAX_CellPress = CDbl(strtemp)
                Case 4
                    T.MAX_LoadFrame = CDbl(strtemp)
            End Select
            n = nL + 1
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            Select Case nOrder(4)
                Case 0
                    T.MAX_LoadCell = CDbl(strtemp)
                Case 1
                    T.MAX_DCDT = CDbl(strtemp)
                Case 2
                    T.MAX_PorePress = CDbl(strtemp)
                Case 3
                    T.MAX_CellPress = CDbl(strtemp)
                Case 4
                    T.MAX_LoadFrame = CDbl(strtemp)
            End Select

            n = n + 2 'end of line
            '-----------------

            n = e.IndexOf("]", n) + 2 'units at end of line

            ' Skips the blank line and the column header, leaving n on the first data row.
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'blank line
            n = e.IndexOf(ControlChars.CrLf, n) + 2 'column header

            'now the reading data
            T.Readings.Clear()


            ' Counts rows read and rows skipped; nothing else reads it.
            Dim cntr2 As Integer = -1
            ' Ends by the same rule as Import_Geotac_Test: the n >= nFIN check after the last row.
            Do While nL < nFIN


                cntr2 += 1

                Dim R As New TriaxialInstrumentReading

                n = n
                If n >= nFIN Then Exit Do    'exit the while loop

                ' Rows are parsed as in the fixed-order import, except that each of the five
                ' values is routed to a READ_ field through nOrder.
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)

                ' A first field that is not a date skips the whole line.
                Try
                    R.TestTime = Now
                    R.TestTime = CDate(strtemp)
                Catch ex As Exception
                    cntr2 += 1
                    n = e.IndexOf(ControlChars.CrLf, n) + 2
                    Continue Do
                End Try

                n = e.IndexOf(ControlChars.Tab, n) + 1


                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                Select Case nOrder(0)
                    Case 0
                        R.READ_LOAD = CDbl(strtemp)
                    Case 1
                        R.READ_DCDT = CDbl(strtemp)
                    Case 2
                        R.READ_PORE = CDbl(strtemp)
                    Case 3
                        R.READ_CELL = CDbl(strtemp)
                    Case 4
                        R.READ_PLATTEN = CDbl(strtemp)
                End Select

                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                Select Case nOrder(1)
                    Case 0
                        R.READ_LOAD = CDbl(strtemp)
                    Case 1
                        R.READ_DCDT = CDbl(strtemp)
                    Case 2
                        R.READ_PORE = CDbl(strtemp)
                    Case 3
                        R.READ_CELL = CDbl(strtemp)
                    Case 4
                        R.READ_PLATTEN = CDbl(strtemp)
                End Select
                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                Select Case nOrder(2)
                    Case 0
                        R.READ_LOAD = CDbl(strtemp)
                    Case 1
                        R.READ_DCDT = CDbl(strtemp)
                    Case 2
                        R.READ_PORE = CDbl(strtemp)
                    Case 3
                        R.READ_CELL = CDbl(strtemp)
                    Case 4
                        R.READ_PLATTEN = CDbl(strtemp)
                End Select
                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                Select Case nOrder(3)
                    Case 0
                        R.READ_LOAD = CDbl(strtemp)
                    Case 1
                        R.READ_DCDT = CDbl(strtemp)
                    Case 2
                        R.READ_PORE = CDbl(strtemp)
                    Case 3
                        R.READ_CELL = CDbl(strtemp)
                    Case 4
                        R.READ_PLATTEN = CDbl(strtemp)
                End Select
                n = nL + 1
                nL = e.IndexOf(ControlChars.CrLf, n)
                strtemp = e.Substring(n, nL - n)

                Select Case nOrder(4)
                    Case 0
                        R.READ_LOAD = CDbl(strtemp)
                    Case 1
                        R.READ_DCDT = CDbl(strtemp)
                    Case 2
                        R.READ_PORE = CDbl(strtemp)
                    Case 3
                        R.READ_CELL = CDbl(strtemp)
                    Case 4
                        R.READ_PLATTEN = CDbl(strtemp)
                End Select

                T.Readings.Add(R)

                ' The reading is added only after all five values have converted. A row that
                ' throws part-way therefore leaves no partial reading, but it ends the import with
                ' an exception.
                n = nL + 2 'end of line
                '-----------------

            Loop

        End Sub

        ''' <summary>
        ''' Parses a plain text block: one header line, then rows of a date or time followed by five
        ''' numbers in the fixed order load, DCDT, pore, cell and encoder. It sets no header or
        ''' calibration fields, only T.Readings, and it skips rows whose first field is not a date.
        ''' </summary>
        Public Sub Import_Text(ByRef T As TriaxialTest, ByRef e As String, ByRef n As Integer, ByRef nFIN As Integer)

            Dim nL As Integer
            Dim strtemp As String
            ' The first line, a column header, is read and dropped.
            nL = e.IndexOf(ControlChars.CrLf, n)
            strtemp = e.Substring(n, nL - n)
            n = nL + 2

            Dim cntr As Integer = -1

            ' The test's existing readings are replaced.
            T.Readings.Clear()
            ' Ends through the n >= nFIN check, as in the export imports.
            While nL < nFIN
                cntr += 1

                Dim R As New TriaxialInstrumentReading

                n = n
                If n >= nFIN Then Exit While    'exit the while loop

                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)

                Try
                    R.TestTime = Now
                    R.TestTime = CDate(strtemp)
                Catch ex As Exception
                    cntr += 1
                    n = e.IndexOf(ControlChars.CrLf, n) + 2
                    Continue While
                End Try

                ' Same five fixed columns as Import_Geotac_Test; a row with fewer fields or with
                ' bad numbers throws out of the method.
                n = e.IndexOf(ControlChars.Tab, n) + 1


                nL = e.IndexOf(ControlChars.Tab, n)

                strtemp = e.Substring(n, nL - n)
                R.READ_LOAD = CDbl(strtemp)

                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_DCDT = CDbl(strtemp)
                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_PORE = CDbl(strtemp)
                n = nL + 1
                nL = e.IndexOf(ControlChars.Tab, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_CELL = CDbl(strtemp)
                n = nL + 1
                nL = e.IndexOf(ControlChars.CrLf, n)
                strtemp = e.Substring(n, nL - n)
                R.READ_PLATTEN = CDbl(strtemp)
                n = nL + 2 'end of line
                '-----------------

                T.Readings.Add(R)

            End While
            cntr = cntr

        End Sub

#End Region

#Region "Inteli-MEDs"
        ''' <summary>
        ''' Checks every computed reading against the test's MIN_ and MAX_ limits. If any value is
        ''' out of range, one message box lists each failing channel and side once. It reads LOAD,
        ''' DCDT, u, s3t and PLATEN, so Calculate_Test_Results must run first; on readings that hold
        ''' only raw values those fields are 0. The comparisons are strict, so a value equal to a
        ''' limit passes.
        ''' </summary>
        Public Sub Inteli_Check()

            Dim bcellmax As Boolean = False
            Dim bcellmin As Boolean = False
            Dim bDCDTmax As Boolean = False
            Dim bDCDTmin As Boolean = False
            Dim bPoreMax As Boolean = False
            Dim bPoreMin As Boolean = False
            Dim bLoadCellMax As Boolean = False
            Dim bLoadCellMin As Boolean = False
            Dim bPlattenMax As Boolean = False
            Dim bPlattenMin As Boolean = False

            ' Counts every out-of-range value across all readings; only whether it ends above zero
            ' matters.
            Dim nCount As Integer


            ' Every reading is checked, reading 0 included.
            For Each R As TriaxialInstrumentReading In Me.Readings

                ' The cell limits are compared with s3t, the calibrated total cell pressure.
                If R.s3t > MAX_CellPress Then
                    bcellmax = True
                    nCount += 1
                End If

                If R.s3t < MIN_CellPress Then
                    bcellmin = True
                    nCount += 1
                End If

                If R.DCDT > MAX_DCDT Then
                    bDCDTmax = True
                    nCount += 1
                End If

                If R.DCDT < MIN_DCDT Then
                    bDCDTmin = True
                    nCount += 1
                End If

                If R.LOAD > MAX_LoadCell Then
                    bLoadCellMax = True
                    nCount += 1
                End If

                If R.LOAD < MIN_LoadCell Then
                    bLoadCellMin = True
                    nCount += 1
                End If

                If R.u > MAX_PorePress Then
                    bPoreMax = True
                    nCount += 1
                End If


                If R.u < MIN_PorePress Then
                    bPoreMin = True
                    nCount += 1
                End If

                If R.PLATEN > MAX_LoadFrame Then
                    bPlattenMax = True
                    nCount += 1
                End If

                If R.PLATEN < MIN_LoadFrame Then
                    bPlattenMin = True
                    nCount += 1
                End If

            Next

            ' When every value is inside its limits, no message appears at all.
            If nCount > 0 Then
                ' Starts as Nothing; VB string concatenation treats Nothing as empty, so the first
                ' += yields just the appended text.
                Dim ttext As String

                If bcellmax Then
                    ttext += "Cell pressure reading outside max limit" & ChrW(13) & ChrW(10)
                End If
                If bcellmin Then
                    ttext += "Cell pressure reading outside min limit" & ChrW(13) & ChrW(10)
                End If

                If bDCDTmax Then
                    ttext += "DCDT reading outside max limit" & ChrW(13) & ChrW(10)
                End If
                If bDCDTmin Then
                    ttext += "DCTD reading outside min limit" & ChrW(13) & ChrW(10)
                End If

                If bPoreMax Then
                    ttext += "Pore pressure reading outside max limit" & ChrW(13) & ChrW(10)
                End If
                If bPoreMin Then
                    ttext += "Pore pressure reading outside min limit" & ChrW(13) & ChrW(10)
                End If

                If bLoadCellMax Then
                    ttext += "Load cell reading outside max limit" & ChrW(13) & ChrW(10)
                End If
                If bLoadCellMin Then
                    ttext += "Load cell reading outside min limit" & ChrW(13) & ChrW(10)
                End If

                If bPlattenMax Then
                    ttext += "Load frame encoder reading outside max limit" & ChrW(13) & ChrW(10)
                End If
                If bPlattenMin Then
                    ttext += "Load frame encoder reading outside min limit" & ChrW(13) & ChrW(10)
                End If

                ' Every listed line ends in CrLf, so this closing sentence sits on a line of its
                ' own.
                ttext += "You should consider ignoring this test as invalid."

                ' The message box is modal, so the method waits until the user closes it, and
                ' nothing here marks the test as excluded.
                MsgBox(ttext, , "TriAxial Pro: Readings out of limits")

            End If

        End Sub
#End Region
#Region "Test Results"
        ''' <summary>
        ''' Fills four UnitConversion entries, so the caller's array must have indexes 0 to 3. The
        ''' index order matches StressUnit: 0 psi, 1 psf, 2 kPa, 3 MPa. Every factor is set
        ''' explicitly, and Dx always equals D.
        ''' </summary>
        Public Sub SetUnitConversions(ByRef U() As UnitConversion)

            U(0).A = 1.0
            U(0).c = 144.0
            U(0).D = 1.0
            U(0).Dx = U(0).D
            U(0).F = 0.001
            U(0).L = 1.0
            U(0).S = 0.144

            ' Entry 1 is all ones, so applying it leaves values unchanged.
            U(1).A = 1.0
            U(1).c = 1.0
            U(1).D = 1.0
            U(1).Dx = U(1).D
            U(1).F = 1.0
            U(1).L = 1.0
            U(1).S = 1.0

            ' Entries 2 and 3 share A, D, L and Dx, while their F, S and c differ by a factor of
            ' 1000; for example, S is 0.0208768 in one and 0.0000208768 in the other.
            U(2).A = 0.15500031000062
            U(2).c = 0.020876826722338204
            U(2).D = 0.39370078740157477
            U(2).F = 0.2247191011235955
            U(2).L = 3.280839895013123
            U(2).S = 0.020876826722338204
            U(2).Dx = U(2).D

            U(3).A = 0.15500031000062
            U(3).c = 2.0876826722338206E-05
            U(3).D = 0.39370078740157477
            U(3).F = 0.00022471910112359551
            U(3).L = 3.280839895013123
            U(3).S = 2.0876826722338206E-05
            U(3).Dx = U(3).D

        End Sub

        ''' <summary>
        ''' Converts each reading's raw READ_ values into engineering values and derived stresses,
        ''' then picks the failure point when AutoEstimate is True. Later readings use reference
        ''' values from Readings(0), which the first pass has already computed, so reading 0 must
        ''' stay first and the loop must run in index order. Any exception stops the loop where it
        ''' is and shows a message box instead of propagating, and later readings keep their
        ''' previous values.
        ''' </summary>
        Public Sub Calculate_Test_Results(ByRef EST As TriaxialStrengthEstimateSettings, ByRef U As UnitConversion)
            ' This outer handler covers the per-reading loop; estimation below has its own
            ' handler.
            Try
                For Each R As TriaxialInstrumentReading In Readings
                    ' Load is (raw − zero) × CAL / EX. With raw 2.5, zero 0.5, CAL 100 and EX 10,
                    ' LOAD = 2.0 × 10 = 20. DCDT, pore and cell follow the same form with their
                    ' own constants.
                    R.LOAD = R.READ_LOAD
                    R.LOAD += -Zero_LoadCell
                    R.LOAD *= CAL_LoadCell / EX_LoadCell

                    R.DCDT = R.READ_DCDT
                    R.DCDT += -Zero_DCDT
                    R.DCDT *= CAL_DCDT / EX_DCDT

                    R.u = R.READ_PORE
                    R.u += -Zero_PorePress
                    R.u *= CAL_PorePress / EX_PorePress

                    ' The cell pressure is taken as the total minor stress s3t, and the effective
                    ' minor stress below is s3t − u.
                    R.s3t = R.READ_CELL
                    R.s3t += -Zero_CellPress
                    R.s3t *= CAL_CellPress / EX_CellPress

                    ' The encoder value is only divided by its calibration; no zero offset is
                    ' removed.
                    R.PLATEN = R.READ_PLATTEN
                    R.PLATEN *= 1.0# / CAL_LoadFrameEncoder

                    Dim dtemp As Double

                    ' Elapsed time since reading 0, in OLE Automation days, times 1440 to get
                    ' minutes, rounded to three places. A reading 90 seconds after the first gives
                    ' 0.00104167 × 1440 = 1.5.
                    dtemp = R.TestTime.ToOADate - Readings.Item(0).TestTime.ToOADate
                    dtemp = System.Math.Round((dtemp * 1440.0), 3) 'time in minutes
                    R.TestTimeMin = dtemp

                    ' Axial strain, in percent, from the change in DCDT since reading 0. With DCDT
                    ' 0.10 at the start, 0.30 now and Height 4, e1 = 0.20 × 100 / 4 = 5. Reading 0
                    ' gets 0, and a Height of 0 gives infinite or NaN strain.
                    R.e1 = (R.DCDT - Readings.Item(0).DCDT) * 100.0 / Height

                    dtemp = R.e1

                    ' The area grows as the specimen shortens: πD²/4 divided by (1 − e1/100). With
                    ' D = 2 and e1 = 10, AA = 3.1416 / 0.9 = 3.4907. A strain of 100 % gives a
                    ' zero divisor.
                    R.AA = System.Math.PI * System.Math.Pow(Diameter, 2) / (4.0 * (1.0 - R.e1 / 100.0))
                    R.s3e = R.s3t - R.u
                    ' The major effective stress adds the net axial force over the area AA × Dx²
                    ' to the effective cell pressure. With s3e 10, LOAD 120, Piston_Correction 20,
                    ' AA 5 and Dx 1, s1e = 10 + 100 / 5 = 30, and the obliquity below is 30 / 10 =
                    ' 3.
                    R.s1e = R.s3e + (R.LOAD - Piston_Correction) / (R.AA * System.Math.Pow(U.Dx, 2))
                    Try
                        R.OBLIQUITY = R.s1e / R.s3e
                    Catch ex As Exception
                        R.OBLIQUITY = 0
                    End Try
                    ' Continuing the example: q = 0.5 × (30 − 10) = 10 and p = 0.5 × (30 + 10) =
                    ' 20.
                    R.q = 0.5 * (R.s1e - R.s3e)
                    R.p = 0.5 * (R.s1e + R.s3e)
                    ' Excess pore pressure is measured from reading 0, so reading 0 itself has 0.
                    R.uExcess = R.u - Me.Readings.Item(0).u

                    ' Encoder strain uses the raw READ_PLATTEN values rather than PLATEN, and is
                    ' expressed in percent of Height.
                    R.eEncoder = 100.0 * (R.READ_PLATTEN - Readings(0).READ_PLATTEN) / (CAL_LoadFrameEncoder * Height)

                    'total stress variables
                    R.s1t = R.s1e + R.u
                    ' The deviator is the same in total and effective terms, because adding u to
                    ' both principal stresses cancels in their difference; in the same way pT
                    ' works out to p + u.
                    R.qT = R.q
                    R.pT = 0.5 * (R.s1t + R.s3t)

                Next

                ' Estimation has its own handler, so a failure there still leaves every reading
                ' computed. With no readings, AutoStrengthEstimate ends up reading index −1, and
                ' this handler shows that error.
                Try
                    If AutoEstimate Then
                        Me.AutoStrengthEstimate(EST)
                    End If
                Catch ex As Exception
                    MsgBox(ex.ToString, , "Geobase: Error with Strength AutoEstimation")
                End Try

            Catch ex As Exception
                MsgBox(ex.ToString, , "Geobase: Error Calculating Test Results")
            End Try
        End Sub

        ''' <summary>
        ''' Picks the failure reading and copies its values into nF and the failure fields. By
        ''' default it slides a window of divnum readings along the curve of q against e1 and stops
        ''' at the first window whose slope is at or below LIM_Slope, taking the highest q inside
        ''' it. If no window qualifies, the last reading is used. With UseGreatestValue it takes the
        ''' first reading with the greatest q. The settings argument is not read here.
        ''' </summary>
        Public Sub AutoStrengthEstimate(ByRef E As TriaxialStrengthEstimateSettings)
            Dim FinalNum As Integer
            Dim divnum As Integer
            Dim cntr, cntr2 As Integer

            ' Index of the last reading. It is −1 for an empty list, which makes the copy step at
            ' the end throw.
            FinalNum = Me.Readings.Count - 1

            Dim Slope As Double

            Dim n As Integer
            Dim x1, y1 As Double

            If Not Me.UseGreatestValue Then

                ' Window width: the last index divided by nDIVmax, rounded by CInt (banker's
                ' rounding), capped at nStep and raised to at least 1. With 101 readings, 100 / 15
                ' = 6.67 rounds to 7; with 301 readings, 300 / 15 = 20, which the cap of 20 leaves
                ' at 20.
                divnum = System.Math.Min(CInt(FinalNum / Me.nDIVmax), Me.nStep)
                divnum = System.Math.Max(divnum, 1)

                ' Fallback when no window is flat enough: the last reading.
                n = FinalNum
                ' The window start runs only as far as keeps cntr + divnum a valid index.
                For cntr = 0 To FinalNum - divnum
                    Try
                        ' Secant slope of q over e1 across the window. When e1 is equal at both
                        ' ends the slope is infinite or NaN, which fails the test below, so that
                        ' window is passed over.
                        Slope = (Readings.Item(cntr + divnum).q - Readings.Item(cntr).q) / (Readings.Item(cntr + divnum).e1 - Readings.Item(cntr).e1)
                        ' With LIM_Slope 0 and rising e1, a window qualifies only when q at its
                        ' end is no higher than at its start.
                        If Slope <= Me.LIM_Slope Then
                            y1 = Readings.Item(cntr).q

                            ' Within the first accepted window, the reading with the highest q
                            ' wins, and >= lets a later equal value replace an earlier one. For q
                            ' values 50, 52, 52, 51 the third reading is chosen.
                            For cntr2 = cntr To cntr + divnum
                                If Readings.Item(cntr2).q >= y1 Then
                                    n = cntr2
                                    y1 = Readings.Item(cntr2).q
                                End If
                            Next
                            ' Only the first qualifying window is used.
                            Exit For
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Else
                ' Greatest-value search: n starts at 0 from its declaration and moves only on a
                ' strictly greater q, so a tie keeps the earliest reading.
                y1 = Readings.Item(0).q
                For cntr = 0 To FinalNum
                    If Readings.Item(cntr).q > y1 Then
                        n = cntr
                        y1 = Readings.Item(cntr).q
                    End If
                Next
            End If

            ' Every failure field comes from the same reading, so they stay consistent with
            ' Readings(nF) until the readings are recomputed or reordered.
            Me.nF = n
            Me.s1ef = Me.Readings.Item(n).s1e
            Me.qf = Me.Readings.Item(n).q
            Me.pf = Me.Readings.Item(n).p
            Me.s1tf = Me.Readings.Item(n).s1t
            Me.s3ef = Me.Readings.Item(n).s3e
            Me.s3tf = Me.Readings.Item(n).s3t
            Me.e1f = Me.Readings.Item(n).e1
            Me.uf = Me.Readings.Item(n).u
            Me.uEf = Me.Readings.Item(n).uExcess


        End Sub

        ''' <summary>
        ''' Widens the caller's valmin and valmax to cover every reading's e1. The caller must seed
        ''' both values, because they are only extended and never reset. The routines below do the
        ''' same for the other reading fields.
        ''' </summary>
        Public Sub FindMaxMin_e1(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.e1)
                valmin = System.Math.Min(valmin, R.e1)
            Next
        End Sub

        Public Sub FindMaxMin_s1e(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.s1e)
                valmin = System.Math.Min(valmin, R.s1e)
            Next
        End Sub
        Public Sub FindMaxMin_s1t(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.s1t)
                valmin = System.Math.Min(valmin, R.s1t)
            Next
        End Sub
        Public Sub FindMaxMin_s3e(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.s3e)
                valmin = System.Math.Min(valmin, R.s3e)
            Next
        End Sub
        Public Sub FindMaxMin_s3t(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.s3t)
                valmin = System.Math.Min(valmin, R.s3t)
            Next
        End Sub
        Public Sub FindMaxMin_u(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.u)
                valmin = System.Math.Min(valmin, R.u)
            Next
        End Sub
        Public Sub FindMaxMin_uExcess(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.uExcess)
                valmin = System.Math.Min(valmin, R.uExcess)
            Next
        End Sub

        Public Sub FindMaxMin_p(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.p)
                valmin = System.Math.Min(valmin, R.p)
            Next
        End Sub
        Public Sub FindMaxMin_q(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.q)
                valmin = System.Math.Min(valmin, R.q)
            Next
        End Sub
        Public Sub FindMaxMin_qt(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.qT)
                valmin = System.Math.Min(valmin, R.qT)
            Next
        End Sub

        Public Sub FindMaxMin_pt(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.pT)
                valmin = System.Math.Min(valmin, R.pT)
            Next
        End Sub

        Public Sub FindMaxMin_Obliquity(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.OBLIQUITY)
                valmin = System.Math.Min(valmin, R.OBLIQUITY)
            Next
        End Sub

        Public Sub FindMaxMin_TestMin(ByRef valmin As Double, ByRef valmax As Double)
            For Each R As TriaxialInstrumentReading In Readings
                valmax = System.Math.Max(valmax, R.TestTimeMin)
                valmin = System.Math.Min(valmin, R.TestTimeMin)
            Next
        End Sub
#End Region
#Region "Graphs"

        ''' <summary>
        ''' Sets the axis titles, ranges and grid spacing of g for plotting field nIX against field
        ''' nIY over the tests in T whose Include_InGraphs is True. Field codes are 0 e1, 1 s1e, 2
        ''' s1t, 3 s3e, 4 s3t, 5 u, 6 uExcess, 7 p, 8 pT, 9 q, 10 obliquity and 11 time. Each range
        ''' starts at 0 to 1 and the included tests only widen it, so it always contains 0. DIV_X
        ''' and DIV_Y are the starting grid spacings and must be positive.
        ''' </summary>
        Public Shared Sub SetDefault_TestGraphSettings(ByRef T As List(Of TriaxialTest), ByRef g As MODgraphs.GraphSetting, ByVal nIX As Integer, ByVal nIY As Integer, ByVal DIV_X As Double, ByVal DIV_Y As Double, ByVal SetColors As Boolean, ByVal MyU As Integer)

            Dim nFinal As Integer
            Dim valmax, valmin, ymax, ymin, dtemp1, dtemp2 As Double
            Dim strXtitle, strYtitle As String
            Dim cntr3 As Integer

            ' With an empty list the loops do nothing, so the ranges stay at 0 to 1.
            nFinal = T.Count - 1

            ' For a code outside 0 to 11 nothing is set: the range stays at 0 to 0 and the title
            ' at Nothing.
            Select Case nIX    'set the x axis
                Case 0  'as no Test type as no y axis data
                    valmax = 1.0
                    valmin = 0.0
                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            ' dtemp1 and dtemp2 start at 0 and carry over from test to test, so
                            ' they only widen, and the combined range includes 0 as well.
                            T.Item(cntr3).FindMaxMin_e1(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next
                    strXtitle = "Axial Strain e1 (%)"

                Case 1  's1e
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s1e(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "s1e " & StressUnit(MyU)

                Case 2  's1t
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s1t(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "s1t " & StressUnit(MyU)
                Case 3  's3e
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s3e(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "s3e " & StressUnit(MyU)

                Case 4   's3t
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s3t(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next
                    strXtitle = "s3t " & StressUnit(MyU)

                Case 5  'u
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_u(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "u " & StressUnit(MyU)
                Case 6  'uExcess
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_uExcess(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "uExc " & StressUnit(MyU)
                Case 7  'p
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_p(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "p " & StressUnit(MyU)
                Case 8  'pT
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_pt(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next
                    strXtitle = "pT " & StressUnit(MyU)
                Case 9  'q
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_q(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "q " & StressUnit(MyU)
                Case 10  'oblique
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_Obliquity(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "Obliq"
                Case 11  'time
                    valmax = 1.0
                    valmin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_TestMin(dtemp2, dtemp1)
                            valmax = System.Math.Max(valmax, dtemp1)
                            valmin = System.Math.Min(valmin, dtemp2)
                        End If
                    Next

                    strXtitle = "Time (min)"
            End Select
            'now fix division condition
            Do
                ' Adjusts the spacing until the range spans between 4 and 10 divisions. Doubling
                ' the spacing halves the count and halving doubles it, so the loop cannot bounce
                ' between branches. For a range of 0 to 1 with DIV_X 10, the spacing goes 5, 2.5,
                ' 1.25, 0.625, 0.3125, 0.15625, which gives 6.4 divisions.
                If (valmax - valmin) / DIV_X > 10.0 Then
                    DIV_X = DIV_X * 2
                ElseIf (valmax - valmin) / DIV_X < 4.0 Then
                    DIV_X = DIV_X / 2
                Else
                    Exit Do
                End If
            Loop
            ' The title is set once the spacing is settled.
            g.Xtitle = strXtitle
            'now do y axis settings
            dtemp1 = 0.0
            ' The y search starts again from zero instead of from the x results.
            dtemp2 = 0.0
            Select Case nIY
                Case 0  'as no Test type as no y axis data
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_e1(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next

                    strYtitle = "e1 (%)"

                Case 1  's1e
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s1e(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next

                    strYtitle = GREEK_Sigma & ".1e " & StressUnit(MyU)
                Case 2  's1t
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal
                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s1t(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next

                    strYtitle = GREEK_Sigma & ".1t " & StressUnit(MyU)
                Case 3  's3e
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s3e(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next

                    strYtitle = GREEK_Sigma & ".3e " & StressUnit(MyU)

                Case 4   's3t
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_s3t(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = GREEK_Sigma & ".3t " & StressUnit(MyU)
                Case 5  'u
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_u(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = "u " & StressUnit(MyU)
                Case 6  'uExcess
                    ymax = 1.0
                    ymin = 0.0
                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_uExcess(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = "uExcess " & StressUnit(MyU)
                Case 7  'p
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_p(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = "p " & StressUnit(MyU)
                Case 8  'pT
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_pt(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = "pT " & StressUnit(MyU)
                Case 9  'q
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_q(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = "q " & StressUnit(MyU)
                Case 10  'oblique
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_Obliquity(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = "Obliq."
                Case 11  'time
                    ymax = 1.0
                    ymin = 0.0

                    For cntr3 = 0 To nFinal

                        If T.Item(cntr3).Include_InGraphs Then
                            T.Item(cntr3).FindMaxMin_TestMin(dtemp2, dtemp1)
                            ymax = System.Math.Max(ymax, dtemp1)
                            ymin = System.Math.Min(ymin, dtemp2)
                        End If
                    Next
                    strYtitle = "Time (min)"
            End Select

            'now fix division condition
            Do
                ' Same adjustment for the y spacing, with the same bounds of 4 and 10 divisions.
                If (ymax - ymin) / DIV_Y > 10.0 Then
                    DIV_Y = DIV_Y * 2
                ElseIf (ymax - ymin) / DIV_Y < 4.0 Then
                    DIV_Y = DIV_Y / 2
                Else
                    Exit Do
                End If
            Loop

            g.Ytitle = strYtitle

            ' The axis ends snap outward to whole divisions: a negative x minimum moves one step
            ' beyond its floor, and the maximum always gains one step. For x from −3 to 10 with
            ' DIV_X 2, Int(−1.5) = −2, so Xmin = −6, and Xmax = (1 + 5) × 2 = 12.
            If valmin < 0 Then valmin = (-1.0 + Int(valmin / DIV_X)) * DIV_X
            valmax = (1.0 + Int(valmax / DIV_X)) * DIV_X
            ' The y minimum snaps only when it is below −1 % of a division, so a slightly negative
            ' value such as −0.001 with DIV_Y 1 is kept as it is.
            If ymin < -0.01 * DIV_Y Then ymin = (-1.0 + Int(ymin / DIV_Y)) * DIV_Y
            ymax = (1.0 + Int(ymax / DIV_Y)) * DIV_Y

            g.Xmax = valmax
            g.Xmin = valmin
            g.Ymax = ymax
            g.Ymin = ymin

            ' Styling is applied only when requested; the ranges and titles are set either way.
            If SetColors Then
                g.XaxisPen = New Pen(Color.Black)
                g.YaxisPen = New Pen(Color.Black)
                g.XaxisPen.Width = 1
                g.YaxisPen.Width = 1

                g.MajorGridPenX = New Pen(Color.Gray)
                g.MajorGridPenY = New Pen(Color.Gray)
                g.MinorGridPenX = New Pen(Color.LightGray)
                g.MinorGridPenY = New Pen(Color.LightGray)
                g.TickSizeX = 10
                g.TickSizeY = 10
                g.UseAutoScale = True
                g.UseAutoScaleX = True
                g.UseAutoScaleY = True
                g.UseMajorGridX = True
                g.UseMajorGridY = True

                g.UseMinorGridX = False
                g.UseMinorTickY = False

                ' The spacing from the adjustment loops goes to the grid, so grid lines fall on
                ' the snapped axis ends; the minor spacing is half the major.
                g.MajorGridX = DIV_X
                g.MajorGridY = DIV_Y
                g.MinorGridX = DIV_X * 0.5
                g.MinorGridY = DIV_Y * 0.5

            End If
        End Sub
        ''' <summary>
        ''' Unit label for unit index 0 to 3, in the order used by SetUnitConversions; any other
        ''' index gives a single space.
        ''' </summary>
        Public Shared Function StressUnit(ByRef i As Integer) As String
            StressUnit = " "
            Select Case i
                Case 0
                    StressUnit = "(psi)"
                Case 1
                    StressUnit = "(psf)"
                Case 2
                    StressUnit = "(kPa)"
                Case 3
                    StressUnit = "(MPa)"
            End Select
        End Function
        ''' <summary>
        ''' Default grid spacing by quantity type and unit index. Type 0 gives 1; types 1 to 9 give
        ''' 10, 1, 50 or 1 for unit index 0 to 3; type 10 gives 1 and type 11 gives 20. A type or
        ''' unit index outside these leaves DIV as it was.
        ''' </summary>
        Public Shared Sub GetDefaultUnitDivisions(ByVal myType As Integer, ByRef DIV As Double, ByRef myU As Integer)
            Select Case myType
                Case 0 'no units
                    DIV = 1
                Case 1 'stress
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select
                Case 2 'force
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select
                Case 3 'area
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select
                Case 4 'strain
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select


                Case 5   'length
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select


                Case 6 'velocity
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select
                Case 7      'time
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select
                Case 8
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select
                Case 9
                    Select Case myU
                        Case 0  'english
                            DIV = 10
                        Case 1 'english
                            DIV = 1
                        Case 2  'metric
                            DIV = 50.0
                        Case 3 'metric
                            DIV = 1
                    End Select
                Case 10
                    DIV = 1.0
                Case 11
                    DIV = 20.0
            End Select
        End Sub


        ''' <summary>
        ''' Collects one failure value for each test with Include_InStats True, using the same field
        ''' codes as the graph settings. It then passes the values and a unit division to
        ''' MOD_Statistics routines together with LIML, LIMU and PR. It reads only stored failure
        ''' fields, so each test needs AutoStrengthEstimate results first.
        ''' </summary>
        Public Sub Calculate_StatisticsForTriaxialTests(ByRef T As List(Of TriaxialTest), ByRef VAL() As Double, ByRef PR() As Double, ByRef LIML() As Double, ByRef LIMU() As Double, ByRef MyU As Integer, ByRef nXI As Integer)

            Dim FINALtestnum As Integer
            Dim cntr As Integer

            ' −1 for an empty list, in which case the loop does nothing.
            FINALtestnum = T.Count - 1

            'get all the values for X
            Dim nCount As Integer = -1
            Dim dtemp As Double

            For cntr = 0 To FINALtestnum
                If T.Item(cntr).Include_InStats Then

                    Select Case nXI
                        Case 0
                            dtemp = T.Item(cntr).e1f
                        Case 1
                            dtemp = T.Item(cntr).s1ef
                        Case 2
                            dtemp = T.Item(cntr).s1tf
                        Case 3
                            dtemp = T.Item(cntr).s3ef
                        Case 4
                            dtemp = T.Item(cntr).s3tf
                        Case 5
                            dtemp = T.Item(cntr).uf
                        Case 6
                            dtemp = T.Item(cntr).uEf
                        Case 7
                            dtemp = T.Item(cntr).pf
                        Case 8
                            ' Total mean stress at failure. Since pT = 0.5 × (s1t + s3t) and each
                            ' total stress is its effective stress plus u, pT equals p + u; for p
                            ' 20 and u 5 that is 25.
                            dtemp = T.Item(cntr).pf + T.Item(cntr).uf
                        Case 9
                            dtemp = T.Item(cntr).qf
                        Case 10
                            ' Obliquity and time have no failure field, so they are read from the
                            ' reading at index nF, which must be a valid index for that test.
                            dtemp = T.Item(cntr).Readings.Item(CInt(T.Item(cntr).nF)).OBLIQUITY
                        Case 11
                            dtemp = T.Item(cntr).Readings.Item(CInt(T.Item(cntr).nF)).TestTimeMin
                    End Select

                    ' The first included test resizes VAL to one element, so VAL ends with exactly
                    ' as many entries as there are included tests, whatever it held before.
                    nCount += 1
                    ReDim Preserve VAL(nCount)
                    VAL(nCount) = dtemp

                End If
            Next

            ' Runs only when at least one value was collected; otherwise LIML, LIMU and PR are
            ' left as given.
            If nCount >= 0 Then
                Dim GU As Double    'unit division
                ' The division depends on the field code and the unit index; see
                ' GetUnitDivision_TestParameter.
                GU = Me.GetUnitDivision_TestParameter(nXI, MyU)

                MOD_Statistics.SetStandardPercentageLimits(VAL, GU, 2, 10, LIML, LIMU)
                MOD_Statistics.GetRangePercentages(VAL, LIML, LIMU, PR)

            End If


        End Sub
        ''' <summary>
        ''' Default statistics bin width for a field code and unit index: 0.25 for strain; 10, 0.5,
        ''' 25 or 1 for codes 1 to 9 by unit index 0 to 3; 1 for obliquity; 5 for time. Any other
        ''' code or unit index returns 0.
        ''' </summary>
        Public Function GetUnitDivision_TestParameter(ByRef nXI As Integer, ByRef MyU As Integer) As Double
            Select Case nXI
                Case 0
                    GetUnitDivision_TestParameter = 0.25

                Case 1
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select


                Case 2
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select


                Case 3
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select

                Case 4
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select

                Case 5
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select

                Case 6
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select

                Case 7
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select

                Case 8
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select
                Case 9
                    Select Case MyU
                        Case 0  'english
                            GetUnitDivision_TestParameter = 10.0
                        Case 1  'english
                            GetUnitDivision_TestParameter = 0.5
                        Case 2
                            GetUnitDivision_TestParameter = 25.0
                        Case 3  'metric
                            GetUnitDivision_TestParameter = 1.0
                    End Select

                Case 10
                    GetUnitDivision_TestParameter = 1.0
                Case 11
                    GetUnitDivision_TestParameter = 5.0

            End Select
        End Function


        ''' <summary>
        ''' Sets titles, ranges and grids for a bar graph of percentage against failure value. LIML,
        ''' LIMU and PR must be non-empty, and PR must be at least as long as LIML.
        ''' </summary>
        Public Sub SetDefault_StatisticsGraphSettings(ByVal PR() As Double, ByVal LIML() As Double, ByVal LIMU() As Double, ByVal DIVX As Double, ByVal DIVY As Double, ByRef g As MODgraphs.GraphSetting, ByVal nIX As Integer, ByVal SetColors As Boolean, ByVal MyU As Integer)

            Select Case nIX
                Case 0
                    g.Xtitle = "e1 at Failure (%)"
                Case 1
                    g.Xtitle = "s1e at Failure " & StressUnit(MyU)
                Case 2
                    g.Xtitle = "s1t at Failure " & StressUnit(MyU)
                Case 3
                    g.Xtitle = "s3e at Failure " & StressUnit(MyU)
                Case 4
                    g.Xtitle = "s3t at Failure " & StressUnit(MyU)
                Case 5
                    g.Xtitle = "u  at Failure " & StressUnit(MyU)
                Case 6
                    g.Xtitle = "uExcess at Failure " & StressUnit(MyU)
                Case 7
                    g.Xtitle = "p at Failure " & StressUnit(MyU)
                Case 8
                    g.Xtitle = "pT  at Failure " & StressUnit(MyU)
                Case 9
                    g.Xtitle = "q  at Failure " & StressUnit(MyU)
                Case 10
                    g.Xtitle = "Obliquity  at Failure "
                Case 11
                    g.Xtitle = "Time to Reach Failure (min)"
            End Select

            g.Ytitle = "(%)"

            Dim cnt As Integer
            Dim dx1, dx2, dy1, dy2 As Double
            ' The x range runs from one DIVX below the first element of LIML to one DIVX above the
            ' last element of LIMU.
            dx1 = LIML(0) - DIVX

            cnt = LIML.GetUpperBound(0)

            dx2 = LIMU(cnt) + DIVX
            dy2 = 0.0

            For cnt = 0 To LIML.GetUpperBound(0)
                dy2 = System.Math.Max(PR(cnt), dy2)
            Next
            ' The largest percentage is rounded up to the next whole DIVY above it and capped at
            ' 100: 37 with DIVY 10 gives 40, and an exact 40 gives 50.
            dy2 = (Int(dy2 / DIVY)) * DIVY + DIVY
            dy2 = System.Math.Min(100.0, dy2)

            g.Xmax = dx2
            g.Xmin = dx1
            g.Ymax = dy2
            ' dy1 is never assigned, so Ymin is always 0.
            g.Ymin = dy1

            If SetColors Then
                g.XaxisPen = New Pen(Color.Black)
                g.YaxisPen = New Pen(Color.Black)
                g.XaxisPen.Width = 1
                g.YaxisPen.Width = 1

                g.MajorGridPenX = New Pen(Color.Gray)
                g.MajorGridPenY = New Pen(Color.Gray)
                g.MinorGridPenX = New Pen(Color.LightGray)
                g.MinorGridPenY = New Pen(Color.LightGray)
                g.TickSizeX = 10
                g.TickSizeY = 10
                g.UseAutoScale = True
                g.UseAutoScaleX = True
                g.UseAutoScaleY = True
                g.UseMajorGridX = True
                g.UseMajorGridY = True

                g.UseMinorGridX = False
                g.UseMinorTickY = False

                g.MajorGridX = DIVX
                g.MajorGridY = DIVY
                g.MinorGridX = DIVX * 0.5
                g.MinorGridY = DIVY * 0.5

            End If
        End Sub


        ''' <summary>
        ''' Returns a new array of e1 values in reading order, or Nothing when there are no
        ''' readings, so callers must check for Nothing. The functions below do the same for other
        ''' reading fields.
        ''' </summary>
        Public Function e1() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).e1
            Next
            Return out
        End Function


        Public Function s1e() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).s1e
            Next
            Return out
        End Function

        Public Function s3e() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).s3e
            Next
            Return out
        End Function

        Public Function s1t() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).s1t
            Next
            Return out
        End Function

        Public Function s3t() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).s3t
            Next
            Return out
        End Function
        Public Function q() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).q
            Next
            Return out
        End Function
        Public Function p() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).p
            Next
            Return out
        End Function
        Public Function pt() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).pT
            Next
            Return out
        End Function
        Public Function OBLIQUITY() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).OBLIQUITY
            Next
            Return out
        End Function
        Public Function u() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).u
            Next
            Return out
        End Function
        Public Function uExcess() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).uExcess
            Next
            Return out
        End Function
        Public Function TestTimeMin() As Double()

            If Readings.Count = 0 Then
                Return Nothing
            End If

            Dim out((Readings.Count - 1)) As Double

            For i As Integer = 0 To Readings.Count - 1
                out(i) = Readings(i).TestTimeMin
            Next
            Return out
        End Function


#End Region
#Region "handle English-metric conversions"
        ''' <summary>
        ''' Rescales the test in place like ModifyUnits, but uses U.c instead of U.S for stresses
        ''' and stress calibrations. Raw READ_ values, zero, excitation and limit values, strains,
        ''' times and obliquity are not changed, and a second call scales again.
        ''' </summary>
        Public Sub Convert_TestUnits(ByRef U As UnitConversion)
            'This routine will convert the data and settings for the triaxial test and readings 
            'it converts from N/m2 and psi into the new units d=display unit, as a factor from SI units

            'calibration values
            With Me
                ' CAL_LoadCell, CAL_DCDT, CAL_PorePress and CAL_CellPress get the same factors as
                ' LOAD, DCDT, u and s3t. Recomputing those four values from the raw readings
                ' afterwards therefore gives the converted results.
                .CAL_CellPress *= U.c
                .CAL_PorePress *= U.c
                .CAL_DCDT *= U.D
                .CAL_LoadCell *= U.F
                .CAL_LoadFrameEncoder *= U.D

                .Depth *= U.L
                .Diameter *= U.D
                .Height *= U.D
                .SpecimenInitialStress *= U.c

                ' Reading values are multiplied in place, while the raw READ_ values stay as
                ' imported.
                For Each R As TriaxialInstrumentReading In .Readings
                    R.AA *= U.A
                    R.DCDT *= U.D
                    R.LOAD *= U.F
                    R.p *= U.c
                    R.PLATEN *= U.D
                    R.pT *= U.c
                    R.q *= U.c
                    R.s1e *= U.c
                    R.s1t *= U.c
                    R.s3e *= U.c
                    R.s3t *= U.c
                    R.u *= U.c
                    R.uExcess *= U.c
                Next
                ' The failure fields get the stress factor, so they still match Readings(nF).
                .pf *= U.c
                .qf *= U.c
                .s1ef *= U.c
                .s1tf *= U.c
                .s3ef *= U.c
                .s3tf *= U.c
                .uEf *= U.c
                .uf *= U.c

            End With
        End Sub


        ''' <summary>
        ''' Stress-focused variant: scales the initial stress, the reading stresses and the failure
        ''' stresses by U.c, and area, DCDT and encoder values by U.A and U.D. Calibration, load,
        ''' depth, diameter and height are left untouched, so a later Calculate_Test_Results
        ''' produces stresses in the earlier units again.
        ''' </summary>
        Public Sub Convert_TestUnitsStress(ByRef U As UnitConversion)

            'This routine will convert the data and settings for the triaxial test and readings 
            'it converts from N/m2 and psi into the new units d=display unit, as a factor from SI units

            'calibration values
            With Me

                .SpecimenInitialStress *= U.c


                For Each R As TriaxialInstrumentReading In .Readings
                    R.AA *= U.A
                    R.DCDT *= U.D
                    R.p *= U.c
                    R.PLATEN *= U.D
                    R.pT *= U.c
                    R.q *= U.c
                    R.s1e *= U.c
                    R.s1t *= U.c
                    R.s3e *= U.c
                    R.s3t *= U.c
                    R.u *= U.c
                    R.uExcess *= U.c
                Next
                .pf *= U.c
                .qf *= U.c
                .s1ef *= U.c
                .s1tf *= U.c
                .s3ef *= U.c
                .s3tf *= U.c
                .uEf *= U.c
                .uf *= U.c

            End With
        End Sub


#End Region
    End Class 'test data for an individual test

    ''' <summary>
    ''' One row of test data: the raw READ_ values from an import, plus the values that
    ''' Calculate_Test_Results derives from them.
    ''' </summary>
    Public Class TriaxialInstrumentReading
        Public TestTime As Date
        ''' <summary>
        ''' Rounded to three decimals when it is computed.
        ''' </summary>
        Public TestTimeMin As Double 'time for the test in min reading 1 at t=0, stored to save processign time
        Public DCDT As Double 'Axial displacement in (with zero sic)
        Public LOAD As Double 'load cell in N (zero corrected)
        Public PLATEN As Double 'Axial displacement of encoder in N (zero corrected)

        Public s1e As Double 'axial effective stress
        Public s3e As Double 'minor effective, assume cell pressure = p = effective stress ^H = effective axial stress (N/m2 or psi)
        Public s1t As Double 'total major stress
        Public s3t As Double 'total minor stress, assume cell pressure
        Public pT As Double 'total mean stress
        Public qT As Double 'total deviator stress

        Public p As Double 'Mean stress (N/m2 or psi) 0.5(s1e + s3e)
        Public q As Double 'deviator stress (s1e - s3e)
        Public u As Double 'total pore pressure
        Public uExcess As Double 'excess pore pressure
        Public e1 As Double 'Axial strain (%)
        ''' <summary>
        ''' Encoder-based axial strain in percent, computed from the raw encoder readings.
        ''' </summary>
        Public eEncoder As Double
        Public AA As Double 'Corrected Area for diameter correction (m2 or in2)

        Public OBLIQUITY As Double  's1e/s3e =q/p


        ''' <summary>
        ''' Raw channel readings exactly as imported. Only the import routines and ReadFromXML set
        ''' them, and Calculate_Test_Results always starts from them.
        ''' </summary>
        Public READ_LOAD As Double        'raw reading
        Public READ_DCDT As Double        'raw reading
        Public READ_CELL As Double        'raw reading
        Public READ_PORE As Double        'raw reading
        Public READ_PLATTEN As Double        'raw reading

        Public Sub New()
            'default constructor
        End Sub

        ''' <summary>
        ''' Copies every field into a new reading. All fields are Date or Double values, so the copy
        ''' is fully separate from the source.
        ''' </summary>
        Public Function Clone() As TriaxialInstrumentReading

            Clone = New TriaxialInstrumentReading

            Clone.TestTime = TestTime
            Clone.TestTimeMin = TestTimeMin
            Clone.DCDT = DCDT
            Clone.LOAD = LOAD
            Clone.PLATEN = PLATEN
            Clone.s1e = s1e
            Clone.s3e = s3e
            Clone.s1t = s1t
            Clone.s3t = s3t
            Clone.pT = pT
            Clone.qT = qT
            Clone.p = p
            Clone.q = q
            Clone.u = u
            Clone.uExcess = uExcess
            Clone.e1 = e1
            Clone.eEncoder = eEncoder
            Clone.AA = AA
            Clone.OBLIQUITY = OBLIQUITY

            Clone.READ_LOAD = READ_LOAD
            Clone.READ_DCDT = READ_DCDT
            Clone.READ_CELL = READ_CELL
            Clone.READ_PORE = READ_PORE
            Clone.READ_PLATTEN = READ_PLATTEN


        End Function

        ''' <summary>
        ''' Writes one element with a child per field, each named exactly as ReadFromXML expects.
        ''' Values pass through implicit string conversion under the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            With Me
                w.WriteStartElement("TriaxialInstrumentReading", ID)
                w.WriteElementString("TestTime", .TestTime)
                w.WriteElementString("TestTimeMin", .TestTimeMin)
                w.WriteElementString("DCDT", .DCDT)
                w.WriteElementString("LOAD", .LOAD)
                w.WriteElementString("PLATEN", .PLATEN)
                w.WriteElementString("s1e", .s1e)
                w.WriteElementString("s3e", .s3e)

                w.WriteElementString("s1t", .s1t)
                w.WriteElementString("s3t", .s3t)
                w.WriteElementString("pT", .pT)
                w.WriteElementString("qT", .qT)

                w.WriteElementString("p", .p)
                w.WriteElementString("q", .q)
                w.WriteElementString("u", .u)
                w.WriteElementString("uExcess", .uExcess)
                w.WriteElementString("e1", .e1)
                w.WriteElementString("eEncoder", .eEncoder)
                w.WriteElementString("AA", .AA)
                w.WriteElementString("OBLIQUITY", .OBLIQUITY)

                w.WriteElementString("READ_LOAD", .READ_LOAD)
                w.WriteElementString("READ_DCDT", .READ_DCDT)
                w.WriteElementString("READ_CELL", .READ_CELL)
                w.WriteElementString("READ_PORE", .READ_PORE)
                w.WriteElementString("READ_PLATTEN", .READ_PLATTEN)


                w.WriteEndElement()
            End With
        End Sub
        ''' <summary>
        ''' Sets each field whose element name matches; unknown names are ignored, and fields with
        ''' no element keep their defaults.
        ''' </summary>
        Public Sub ReadFromXML(ByRef w As System.Xml.XmlNodeList)
            For Each N As Xml.XmlNode In w

                Select Case N.LocalName
                    Case "TestTime"
                        TestTime = CDate(N.InnerText)
                    Case "TestTimeMin"
                        TestTimeMin = CDbl(N.InnerText)
                    Case "DCDT"
                        DCDT = CDbl(N.InnerText)
                    Case "LOAD"
                        LOAD = CDbl(N.InnerText)
                    Case "PLATEN"
                        PLATEN = CDbl(N.InnerText)
                    Case "s1e"
                        s1e = CDbl(N.InnerText)
                    Case "s3e"
                        s3e = CDbl(N.InnerText)
                    Case "s1t"
                        s1t = CDbl(N.InnerText)
                    Case "s3t"
                        s3t = CDbl(N.InnerText)
                    Case "pT"
                        pT = CDbl(N.InnerText)
                    Case "qT"
                        qT = CDbl(N.InnerText)
                    Case "p"
                        p = CDbl(N.InnerText)
                    Case "q"
                        q = CDbl(N.InnerText)
                    Case "u"
                        u = CDbl(N.InnerText)
                    Case "uExcess"
                        uExcess = CDbl(N.InnerText)
                    Case "e1"
                        e1 = CDbl(N.InnerText)
                    Case "eEncoder"
                        eEncoder = CDbl(N.InnerText)
                    Case "AA"
                        AA = CDbl(N.InnerText)
                    Case "OBLIQUITY"
                        OBLIQUITY = CDbl(N.InnerText)

                    Case "READ_LOAD"
                        READ_LOAD = CDbl(N.InnerText)
                    Case "READ_DCDT"
                        READ_DCDT = CDbl(N.InnerText)
                    Case "READ_CELL"
                        READ_CELL = CDbl(N.InnerText)
                    Case "READ_PORE"
                        READ_PORE = CDbl(N.InnerText)
                    Case "READ_PLATTEN"
                        READ_PLATTEN = CDbl(N.InnerText)

                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Options for strength estimation, kept in lists and saved as XML. Only the constructor, Clone
    ''' and the XML routines act on it here; AutoStrengthEstimate receives an instance but does not
    ''' read it.
    ''' </summary>
    Public Class TriaxialStrengthEstimateSettings
        Public Name As String
        Public CF_Type As Integer   'type of cohesion fricitonangle correlaiotn to use
        Public CF_ForceZero As Boolean 'force c = 0
        Public CF_UseConly As Boolean 'use the cohesion (or apparent cohesion only)
        Public c_user As Double 'user estimate of the cohesion
        Public FR_User As Double 'user estimate of the friction angle
        ''' <summary>
        ''' Both start at −1 and are saved and loaded as plain integers.
        ''' </summary>
        Public BoringIndex As Integer = -1
        Public SoilIndex As Integer = -1

        ''' <summary>
        ''' Holds codes such as Test_Triaxial and Test_DirectShear; duplicate codes are allowed.
        ''' </summary>
        Public TestTypes As List(Of Integer) = New List(Of Integer)
        Public Const Test_Triaxial As Integer = 0
        Public Const Test_DirectShear As Integer = 1


        ''' <summary>
        ''' With the default True, the new object runs SetDefaultStrength_EstimateSettings, so
        ''' TestTypes starts with 0; with False it starts empty.
        ''' </summary>
        Public Sub New(Optional ByVal ResetDefault As Boolean = True)
            Me.Name = "Set"
            If ResetDefault Then
                Me.SetDefaultStrength_EstimateSettings()
            End If
        End Sub

        Public Function Clone() As TriaxialStrengthEstimateSettings
            ' Built with False so that TestTypes is empty before the source's list is copied; with
            ' the defaults, the copy would gain an extra 0.
            Clone = New TriaxialStrengthEstimateSettings(False)

            Clone.Name = Me.Name
            Clone.CF_Type = Me.CF_Type   'type of cohesion fricitonangle correlaiotn to use
            Clone.CF_ForceZero = Me.CF_ForceZero 'force c = 0
            Clone.CF_UseConly = Me.CF_UseConly 'use the cohesion (or apparent cohesion only)
            Clone.c_user = Me.c_user 'user estimate of the cohesion
            Clone.FR_User = Me.FR_User 'user estimate of the friction angle
            Clone.BoringIndex = Me.BoringIndex
            Clone.SoilIndex = Me.SoilIndex

            Clone.TestTypes.Clear()
            Clone.TestTypes.AddRange(Me.TestTypes)
        End Function

        ''' <summary>
        ''' Appends 0 to TestTypes without clearing it, so each call adds another 0.
        ''' </summary>
        Public Sub SetDefaultStrength_EstimateSettings()
            Me.CF_ForceZero = False
            Me.CF_Type = 0
            Me.CF_UseConly = False
            Me.TestTypes.Add(0)
        End Sub

#Region "Read and write XML"

        ''' <summary>
        ''' Writes a whole list as a TriaxialStrengthEstimateSettings element that holds one
        ''' TriaxialStrengthEstimateSetting child per entry, numbered from 0 in list order.
        ''' </summary>
        Public Shared Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, ByRef TL As List(Of TriaxialStrengthEstimateSettings))
            w.WriteStartElement("TriaxialStrengthEstimateSettings")
            w.WriteStartAttribute("ID", ID)

            Dim cnt As Integer = -1

            For Each t In TL
                cnt += 1
                ' Same ByRef string counter pattern as in TriaxialTest.WriteToXML.
                Dim st As String = cnt
                t.WriteToXML(w, st)
                cnt = CInt(st)
            Next

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the contents of TL with one entry for each TriaxialStrengthEstimateSetting
        ''' child, and skips other names. Entries are built with False, so their TestTypes come only
        ''' from the file.
        ''' </summary>
        Public Shared Sub ReadFromXML(ByRef w As System.Xml.XmlNodeList, ByRef TL As List(Of TriaxialStrengthEstimateSettings))

            TL.Clear()

            For Each et3 As Xml.XmlNode In w
                Select Case et3.LocalName
                    ' The child name is the singular form written by the instance WriteToXML, not
                    ' the plural name of the wrapper.
                    Case "TriaxialStrengthEstimateSetting"
                        Dim t As New TriaxialStrengthEstimateSettings(False)
                        t.ReadFromXML(et3.ChildNodes)
                        TL.Add(t)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Writes one entry: the scalar fields, then one TestType element for each list item, in
        ''' list order.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("TriaxialStrengthEstimateSetting")
            w.WriteStartAttribute("ID", ID)

            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("CF_Type", Me.CF_Type)
            w.WriteElementString("CF_ForceZero", Me.CF_ForceZero)
            w.WriteElementString("CF_UseConly", Me.CF_UseConly)
            w.WriteElementString("c_user", Me.c_user)
            w.WriteElementString("FR_User", Me.FR_User)
            w.WriteElementString("BoringIndex", Me.BoringIndex)
            w.WriteElementString("SoilIndex", Me.SoilIndex)

            For Each i As Integer In Me.TestTypes
                w.WriteElementString("TestType", i)
            Next

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Clears TestTypes and refills it from every TestType element in file order; other fields
        ''' with no element keep their current values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As System.Xml.XmlNodeList)

            Me.TestTypes.Clear()
            For Each et As System.Xml.XmlNode In xl
                Select Case et.LocalName
                    Case "Name"
                        Me.Name = et.InnerText
                    Case "CF_Type"
                        Me.CF_Type = CInt(et.InnerText)
                    Case "CF_ForceZero"
                        Me.CF_ForceZero = CBool(et.InnerText)
                    Case "CF_UseConly"
                        Me.CF_UseConly = CBool(et.InnerText)
                    Case "c_user"
                        Me.c_user = CDbl(et.InnerText)
                    Case "FR_User"
                        Me.FR_User = CDbl(et.InnerText)
                    Case "BoringIndex"
                        Me.BoringIndex = CInt(et.InnerText)
                    Case "SoilIndex"
                        Me.SoilIndex = CInt(et.InnerText)

                    ' Each TestType element appends one code, and CInt throws on non-numeric text.
                    Case "TestType"
                        Dim i As Integer = CInt(et.InnerText)
                        Me.TestTypes.Add(i)
                End Select

            Next
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' A data holder with no methods. ListOfTests is created along with the object, so it is empty
    ''' rather than Nothing.
    ''' </summary>
    Public Class TriaxialAverageTestStrength
        Public Name As String
        Public c As Double
        Public a As Double
        Public FR As Double
        Public CF_Ln_a As Double
        Public CF_Ln_c As Double
        Public IsCalculated As Boolean
        Public AVE_e1f As Double
        Public AVE_qF As Double
        Public AVE_pF As Double

        Public STD_e1f As Double
        Public STD_qF As Double
        Public STD_pF As Double

        Public ListOfTests As List(Of MOD_GeotechTest.GeotechTest) = New List(Of MOD_GeotechTest.GeotechTest)
    End Class

End Module
