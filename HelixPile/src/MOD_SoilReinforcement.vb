''' <summary>
''' Models soil reinforcements (steel strips, geogrids and geotextiles) in a design section. It
''' creates and names them, saves and restores them as delimited text and XML, keeps their per-stage
''' input arrays aligned as stages are added or removed, and computes their capacities.
''' SoilrEINF_SetElementsAll splits each reinforcement into nodes and fills its structural capacity
''' for each stage. SoilReinf_SetUltSkin then fills the node pullout resistance for one stage, and
''' SoilReinf_FxFyMXY uses both to find the force each active reinforcement carries across a trial
''' sliding surface and the moment it adds. SetSoilReinfElements must run before the pullout and
''' crossing calculations, because it sizes and clears the node-by-stage and per-stage result
''' arrays. Calculate_Envelopes and the global envelope routines reduce the stage results, and the
''' drawing methods show them on screen.
''' </summary>
Module MOD_SoilReinforcement

    ''' <summary>
    ''' Adds a reinforcement whose head is (X1, Z1) and whose end is (X2, Z2), active from stage MyN
    ''' through the last stage, with type 0 and section index 0 as the constructor arguments give.
    ''' The name uses the 1-based position, so a list that already holds two entries gets
    ''' "Reinforcement 3". The head point goes into the X and Z fields, not the X1 and Z1 fields,
    ''' which SetSoilReinfElements fills later.
    ''' </summary>
    Public Sub AddSoilReinforcement(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef X1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Z2 As Double)
        Dim n As Integer
        DS.SoilReinforcements.Add(New SoilReinforcement(DS.GetNumberOfStages, MyN, X1, Z1, X2, Z2, 0, 0, DS.ProjectInfo.UnitSystem))
        n = DS.SoilReinforcements.Count - 1
        DS.SoilReinforcements(n).Name = "Reinforcement " & n + 1
    End Sub

    ''' <summary>
    ''' Removes the entry at zero-based position MyN. An index outside the list throws inside the
    ''' Try and is swallowed, so the list stays unchanged and the caller gets no signal.
    ''' </summary>
    Public Sub DeleteSoilReinforcement(ByRef SL As Generic.List(Of SoilReinforcement), ByRef MyN As Integer)
        Try
            SL.RemoveAt(MyN)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces one section library of P3 with a single default entry: MyType 0 fills SteelStrips,
    ''' 1 fills GeoGrids and 2 fills GeoTextiles, and other values change nothing. The literal
    ''' defaults are in unit system 1. When the project uses a system above 1, they are converted in
    ''' place afterwards with the converter from system 1 to the project system.
    ''' </summary>
    Public Sub CreateStructuralSections(ByRef MyType As Integer, ByRef P3 As Project3D_Deep)
        Dim U As UnitConversion
        Select Case MyType
            Case 0 'steel strips
                P3.SteelStrips.Clear()
                P3.SteelStrips.Add(New SteelStrip)
                P3.SteelStrips(0).Name = "SteelStrip 0"
                P3.SteelStrips(0).b = 2
                P3.SteelStrips(0).Ec = 0.25
                P3.SteelStrips(0).SteelStripType = 2
                P3.SteelStrips(0).Rebar_mat_index = 0
                ' The cross-section area is width times thickness, 2 × 0.25 = 0.5 in the default
                ' units, computed before any unit conversion below.
                P3.SteelStrips(0).Ac = P3.SteelStrips(0).b * P3.SteelStrips(0).Ec
                ' Yield strength and modulus come from the first steel material, so P3.Steel needs
                ' at least one entry with at least one Ft value.
                P3.SteelStrips(0).Fy = P3.Steel(0).Ft(0)
                P3.SteelStrips(0).E = P3.Steel(0).E
                If P3.GeneralInfo.UnitSystem > 1 Then
                    U = DetermineUnitConvertor(1, P3.GeneralInfo.UnitSystem)
                    For Each St As SteelStrip In P3.SteelStrips
                        St.ModifyUnits_SteelStrip(U, True)
                    Next
                End If

            Case 1 'geogrids
                P3.GeoGrids.Clear()
                P3.GeoGrids.Add(New GeoGrid)
                P3.GeoGrids(0).Name = "Geogrid 0"
                P3.GeoGrids(0).Is_Unixial = False
                P3.GeoGrids(0).LL = 70
                P3.GeoGrids(0).LW = 8
                P3.GeoGrids(0).Polymer = "PP"
                P3.GeoGrids(0).TJ = 0.5
                P3.GeoGrids(0).TLR = 0.22
                P3.GeoGrids(0).TTR = 0.13
                P3.GeoGrids(0).Uweight = 0.22
                P3.GeoGrids(0).AL = 3.9
                P3.GeoGrids(0).AT = 3.9
                P3.GeoGrids(0).WLR = 0.23
                P3.GeoGrids(0).WTR = 0.28
                P3.GeoGrids(0).carbon = 2
                P3.GeoGrids(0).ULS = 30
                P3.GeoGrids(0).J = 250
                If P3.GeneralInfo.UnitSystem > 1 Then
                    U = DetermineUnitConvertor(1, P3.GeneralInfo.UnitSystem)
                    For Each Gg As GeoGrid In P3.GeoGrids
                        Gg.ModifyUnits_GeoGrid(U, True)
                    Next
                End If

            Case 2 'geotextiles
                P3.GeoTextiles.Clear()
                P3.GeoTextiles.Add(New Geotextile(False))
                P3.GeoTextiles(0).Name = "Geotextile 0"
                P3.GeoTextiles(0).LL = 100
                P3.GeoTextiles(0).LW = 4.4
                P3.GeoTextiles(0).LTS = 200
                P3.GeoTextiles(0).TTS = 50
                P3.GeoTextiles(0).Strain = 10
                P3.GeoTextiles(0).Creep = 127
                P3.GeoTextiles(0).Polymer = "high tenacity polyester"
                P3.GeoTextiles(0).Uweight = 0.48
                P3.GeoTextiles(0).J = 250
                If P3.GeneralInfo.UnitSystem > 1 Then
                    U = DetermineUnitConvertor(1, P3.GeneralInfo.UnitSystem)
                    For Each Gt As Geotextile In P3.GeoTextiles
                        Gt.ModifyUnits_Geotextile(U, True)
                    Next
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Resets all three section libraries, in the order strips, geogrids, geotextiles, to one
    ''' default section each, discarding any sections already there.
    ''' </summary>
    Public Sub SetDefaultSoilreinforcement(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
        CreateStructuralSections(0, P3)
        CreateStructuralSections(1, P3)
        CreateStructuralSections(2, P3)
    End Sub

    ''' <summary>
    ''' Prepares all reinforcements of the section for analysis. For each one it rebuilds the node
    ''' layout, which also clears and resizes the per-stage result arrays, and then recomputes the
    ''' structural capacity for stages 0 to the stage count. Nothing happens when the list is
    ''' Nothing. An exception stops the loop and is swallowed, so later reinforcements keep their
    ''' previous nodes and capacities.
    ''' </summary>
    Public Sub SoilrEINF_SetElementsAll(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef UserSoilCode As Integer, ByRef P3 As Project3D_Deep)
        If Not DS.SoilReinforcements Is Nothing Then
            Try
                Dim i As Integer
                Dim n As Integer
                Dim nST As Integer
                n = DS.SoilReinforcements.Count - 1
                nST = DS.GetNumberOfStages
                For i = 0 To n
                    ' This call must come first: ResetResults inside it allocates PultSTR and
                    ' PallSTR, which the next call writes for stages 0 to nST.
                    DS.SoilReinforcements(i).SetSoilReinfElements(nST, DS.SoilReinforcements(i).nDIV, DS.SoilReinforcements(i).DL)
                    ' The reinforcement is passed to its own method as SP, so the results land on
                    ' the same object.
                    DS.SoilReinforcements(i).CalculateSTR_AllStages_OneSoilReinf(DS, DS.SoilReinforcements(i), tempUserCode, UserSoilCode, P3)
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Fills the node pullout resistances and the geotechnical capacity for stage MyN, but only for
    ''' reinforcements active in that stage; inactive ones keep whatever values they had. The node
    ''' arrays must already exist from SoilrEINF_SetElementsAll, and the factor of safety comes from
    ''' wall index 0. Errors stop the loop silently.
    ''' </summary>
    Public Sub SoilReinf_SetUltSkin(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As Generic.List(Of Soil), ByRef MyB As Boring, ByRef UseCustomlineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep)
        If Not DS.SoilReinforcements Is Nothing Then
            Try
                Dim i As Integer
                Dim n As Integer
                n = DS.SoilReinforcements.Count - 1
                DS.GetNumberOfStages()
                For i = 0 To n
                    If DS.SoilReinforcements(i).IsActive(MyN) Then
                        DS.SoilReinforcements(i).SetSoilReinfSkinFrictionsAtEachNode(MyN, DS, MyB, MySoils, tempUserCode, UseCustomlineMode, UseSlopeCodeB, P3, 0)
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Appends the reinforcement block to E. The block is a start marker line, a line with the
    ''' highest index (count minus one), each reinforcement's own text, and an end marker line.
    ''' Three reinforcements write 2; an empty list writes -1 and no entries. SoilReinfFromString
    ''' reads the same layout back.
    ''' </summary>
    Public Sub SoilReinfToString(ByRef DS As DesignSection, ByRef DIVS As String, ByRef E As String, ByRef MyVER As Double)
        Dim i, n As Integer
        Dim T As String
        Try
            ' A list that is Nothing throws here and is recorded as -1, so only the two marker
            ' lines and -1 are written.
            n = DS.SoilReinforcements.Count - 1
        Catch ex As Exception
            n = -1
        End Try
        E = E & "*SOIL REINFORCEMENT DATA*" & vbNewLine
        E = E & n & vbNewLine
        If n >= 0 Then
            For i = 0 To n
                T = DS.SoilReinforcements(i).ToString(DIVS, MyVER)
                E = E & T
            Next
        End If
        E = E & "*END SOIL REINFORCEMENT DATA*" & vbNewLine
    End Sub

    ''' <summary>
    ''' Reads the block written by SoilReinfToString, advancing the cursor n through E. The list is
    ''' cleared first. For MyVer at or below 9.02 nothing more is read, so the list stays empty and
    ''' the cursor does not move. A stored index of 2 rebuilds three reinforcements.
    ''' </summary>
    Public Sub SoilReinfFromString(ByRef E As String, ByRef n As Integer, ByRef DS As DesignSection, ByRef DIVS As String, ByRef MyVer As Double)
        DS.SoilReinforcements.Clear()
        If MyVer > 9.02 Then
            Dim i, nSR As Integer
            ' Skips the start marker line.
            GetTextToCharNew(E, n, ControlChars.Cr)
            nSR = GetTextToCharNew(E, n, ControlChars.Cr)
            If nSR >= 0 Then
                For i = 0 To nSR
                    ' Each entry starts as a zero-stage placeholder, and FromString then resizes
                    ' its per-stage arrays to the stored stage count. The placeholder's head and
                    ' end coincide, so the length and angle computed by its constructor mean
                    ' nothing until FromString overwrites them.
                    DS.SoilReinforcements.Add(New SoilReinforcement(0, 0, 0, 0, 0, 0, 0, 0, 0))
                    DS.SoilReinforcements(i).FromString(n, E, DIVS, MyVer)
                Next
            End If
            ' Consumes the end marker line with the reader's default delimiter.
            GetTextToCharNew(E, n)
        End If
    End Sub

    ''' <summary>
    ''' One reinforcement line running from its head (X, Z) toward its end (X2, Z2) at Angle. It is
    ''' split into a free length from the head and a bonded length Lfix, whose start is (X1, Z1).
    ''' Type selects which P3 library Index points into. Input arrays are indexed by stage and share
    ''' the length of IsActive; result arrays are indexed by stage, and node arrays by node and then
    ''' stage.
    ''' </summary>
    Public Class SoilReinforcement
        Public Name As String
        ''' <summary>
        ''' 0 is a steel strip, 1 a geogrid and 2 a geotextile. The value picks the library
        ''' (SteelStrips, GeoGrids or GeoTextiles) that Index refers to, and the interaction factors
        ''' used in the pullout calculation.
        ''' </summary>
        Public Type As Integer
        ''' <summary>
        ''' Length from the head to the start of the bonded part; nodes on this part carry no
        ''' pullout resistance.
        ''' </summary>
        Public Lfree As Double
        ''' <summary>
        ''' Bonded length over which pullout resistance is integrated; the constructor sets it to
        ''' the full head-to-end distance.
        ''' </summary>
        Public Lfix As Double
        ''' <summary>
        ''' Direction in degrees: points further along the reinforcement lie at X − L·cos(Angle) and
        ''' Z − L·sin(Angle), so 0 runs toward smaller X and 180 toward larger X.
        ''' </summary>
        Public Angle As Double
        ''' <summary>
        ''' Spacing along the wall between reinforcements in the same row. Forces are divided by it
        ''' to give values per unit wall width, and it caps the effective width.
        ''' </summary>
        Public S As Double
        ''' <summary>
        ''' A and C multiply the pullout resistance. SetSoilReinfSkinFrictionsAtEachNode resets both
        ''' by type before each use, so stored values do not reach that calculation.
        ''' </summary>
        Public A As Double
        ''' <summary>
        ''' Position of the section in the library chosen by Type.
        ''' </summary>
        Public Index As Integer
        Public IsPermanent As Boolean
        Public IncludeCohesion As Boolean
        Public AdhesionF As Double
        Public C As Double
        ''' <summary>
        ''' Added, after division by S, to the head-side pullout in ReturnReinfCapTN.
        ''' </summary>
        Public FacingStrength As Double

        ''' <summary>
        ''' Activation per stage; its upper bound sets the stage count that the other per-stage
        ''' input arrays are resized to.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' When set, C becomes 1, the effective width becomes S, and reinforcements above are
        ''' deducted from the vertical stress.
        ''' </summary>
        Public IsContinuous As Boolean
        Public UseCapacityLoss() As Boolean
        ''' <summary>
        ''' Percentage of capacity lost; 20 leaves 80% when UseCapacityLoss is set for the stage.
        ''' </summary>
        Public CapLoss() As Double
        Public UseCustomCap() As Boolean
        ''' <summary>
        ''' Custom capacity per stage, scaled as a force in ModifyUnits.
        ''' </summary>
        Public CustomCap() As Double
        Public UsePercentageLoss As Boolean
        ''' <summary>
        ''' Width stored for geosynthetics; ReturnReinfCapTN overwrites it with the effective width.
        ''' </summary>
        Public b_Geo As Double
        Public X As Double
        Public Z As Double
        ''' <summary>
        ''' Start of the bonded part, recomputed from X, Z, Lfree and Angle by SetSoilReinfElements.
        ''' </summary>
        Public X1 As Double
        Public Z1 As Double
        ''' <summary>
        ''' End point of the reinforcement.
        ''' </summary>
        Public X2 As Double
        Public Z2 As Double
        ''' <summary>
        ''' Minimum element count and target element length used by SetSoilReinfElements.
        ''' </summary>
        Public nDIV As Double
        Public DL As Double


        ''' <summary>
        ''' Force per stage, and the largest force found across the trial surfaces checked in that
        ''' stage.
        ''' </summary>
        Public Fx() As Double
        Public FxMAX() As Double
        Public Fq() As Double
        Public Le() As Double
        ''' <summary>
        ''' Node-by-stage arrays: the first index is the node from 0 to the last, the second the
        ''' stage.
        ''' </summary>
        Public qU(,) As Double
        Public fr(,) As Double
        Public coh(,) As Double
        ''' <summary>
        ''' Cumulative pullout capacity from the end back to each node.
        ''' </summary>
        Public sFu(,) As Double
        Public Cu(,) As Double
        Public TmaxSTR(,) As Double
        Public Fstar(,) As Double

        ''' <summary>
        ''' Node coordinates built by SetSoilReinfElements.
        ''' </summary>
        Public Xi() As Double
        Public Zi() As Double
        Public Sv(,) As Double


        ''' <summary>
        ''' Point where the current surface crosses the reinforcement in each stage; the MAX arrays
        ''' hold the crossing of the surface that produced FxMAX.
        ''' </summary>
        Public XintShear() As Double
        Public ZintShear() As Double
        Public IintShear() As Double


        Public XintShearMAX() As Double
        Public ZintShearMAX() As Double
        Public IintShearMAX() As Double

        Public DRside() As Integer

        ''' <summary>
        ''' Utilization per stage, overall, structural and geotechnical. The Max fields are
        ''' envelopes over stages, and the Global fields combine two result sets.
        ''' </summary>
        Public StressCheck() As Double
        Public StressCheckGEO() As Double
        Public StressCheckSTR() As Double

        Public StressCheckMax As Double
        Public StressCheckMaxSTR As Double
        Public StressCheckMaxGEO As Double

        ''' <summary>
        ''' Allowable and ultimate capacities per stage; STR values are structural and GEO values
        ''' are pullout.
        ''' </summary>
        Public Pall() As Double
        Public Pult() As Double
        Public PallSTR() As Double
        Public PallGEO() As Double
        Public PultSTR() As Double

        ''' <summary>
        ''' Reduction factors per stage that divide geosynthetic strength; zero or less is treated
        ''' as 1.
        ''' </summary>
        Public RF_I() As Double
        Public RF_C() As Double
        Public RF_D() As Double
        Public PultGEO() As Double

        ''' <summary>
        ''' Envelope of the force over active stages.
        ''' </summary>
        Public Rmax As Double
        Public Rmin As Double


        Public RmaxGlobal As Double
        Public RminGlobal As Double

        Public StressCheckMaxGlobal As Double
        Public StressCheckMaxSTRGlobal As Double
        Public StressCheckMaxGEOGlobal As Double

        ''' <summary>
        ''' Stage index where each envelope maximum was reached.
        ''' </summary>
        Public iSTmaxCHK As Integer
        Public iSTmaxSTR As Integer
        Public iSTmaxGEO As Integer

        ''' <summary>
        ''' Factor of safety used for PallGEO in each stage.
        ''' </summary>
        Public FS_STR() As Double
        Public FS_GEO() As Double
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>
        ''' Builds a reinforcement from head (MyX, MyZ) to end (MyX2, MyZ2), with per-stage arrays
        ''' for stages 0 to nST, active from nACT to nST. Head (0, 0) and end (−4, 0) give Lfix 4
        ''' and Angle acos(4 / 4) = 0. MyU = 1 picks the feet defaults, and other values pick the
        ''' metric ones.
        ''' </summary>
        Public Sub New(ByRef nST As Integer, ByRef nACT As Integer, ByRef MyX As Double, ByRef MyZ As Double, ByRef MyX2 As Double, ByRef MyZ2 As Double, ByRef MyIndex As Integer, ByRef MyType As Integer, ByRef MyU As Integer)
            FacingStrength = 0
            X = MyX
            Z = MyZ
            X2 = MyX2
            Z2 = MyZ2
            Index = 0
            IsContinuous = False
            IsPermanent = False
            IncludeCohesion = False
            AdhesionF = 0.0
            Type = 0
            b_Geo = 0

            ' Needs X, Z, X2 and Z2 assigned first. Coincident points give length 0, and SetAngle
            ' then yields NaN.
            Lfix = CalcLtotal()
            Lfix = Math.Round(Lfix, 3)
            Lfree = 0
            SetAngle()
            ' Type is set to 0 above and then replaced by MyType; the factors below follow MyType.
            Type = MyType
            Select Case Type
                Case 0 'steel strips
                    A = 1
                    C = 2

                Case 1 'geogrids
                    A = 0.8
                    C = 2

                Case 2 'geotextiles
                    A = 0.0
                    C = 2

            End Select

            ' The arrays must exist before the defaults loop writes indices 0 to nST.
            RedimInputParameters(nST)

            For i = 0 To nST
                ' The default capacity loss is 1 percent; it applies only when UseCapacityLoss is
                ' set for the stage.
                CapLoss(i) = 1.0

                RF_I(i) = 1.4 '(DIN 1054:2013-02), SoilNaik 2019, EAU2012, GERS2020
                RF_D(i) = 4.0 'not provided (2GO says one could check)
                RF_C(i) = 2.0 'not provided (SoilNaik says 2-10)

            Next
            nDIV = 10
            ' Stages from nACT to nST become active. If nACT exceeds nST none do, and indices past
            ' the array end are ignored.
            SetActiveFrom(nACT, nST, True, False)

            If MyU = 1 Then
                'english
                S = 7 'ft
                DL = 0.5 'element size (ft)
            Else
                'Metric
                S = 1.8 'm
                DL = 0.25 'element size (m)
            End If


        End Sub
        ''' <summary>
        ''' Leaves every array unallocated; ReadXML or RedimInputParameters must size the per-stage
        ''' arrays before IsActive or any result is used.
        ''' </summary>
        Public Sub New()
            FacingStrength = 0
        End Sub
        ''' <summary>
        ''' Restores the default reduction factors and capacity loss for the existing stages, plus
        ''' the unit-based spacing and element size. IsActive must already be allocated, because it
        ''' gives the stage count.
        ''' </summary>
        Public Sub SetDefaultRFs(ByRef MyU As Integer)
            For i = 0 To IsActive.GetUpperBound(0)
                CapLoss(i) = 1.0

                RF_I(i) = 1.4 '(DIN 1054:2013-02), SoilNaik 2019, EAU2012, GERS2020
                RF_D(i) = 4.0 'not provided (2GO says one could check)
                RF_C(i) = 2.0 'not provided (SoilNaik says 2-10)

            Next

            If MyU = 1 Then
                'english
                S = 7 'ft
                DL = 0.5 'element size (ft)
            Else
                'Metric
                S = 1.8 'm
                DL = 0.25 'element size (m)
            End If

        End Sub

        ''' <summary>
        ''' Writes the text record that FromString reads. It is the name on its own line, a line of
        ''' scalars joined by DIVS, a line with the highest stage index, then one line per stage
        ''' with activation, loss flag, loss, custom flag and custom capacity. Reduction factors,
        ''' FacingStrength and results are not in this record. IsActive must be allocated.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim i As Integer
            Dim n As Integer
            ' An empty name is replaced by one space on the object itself, so the name line is
            ' never blank when read back.
            If Name = "" Then Name = " "
            ToString = Name & vbNewLine
            ToString = ToString & Type & DIVS & Lfree & DIVS & Lfix & DIVS & Angle & DIVS & S & DIVS & IsContinuous & DIVS & IsPermanent & DIVS & Index & DIVS & A & DIVS & C & DIVS & UsePercentageLoss & DIVS & IncludeCohesion & DIVS & AdhesionF & DIVS & b_Geo & DIVS
            ToString = ToString & X & DIVS & Z & DIVS & X1 & DIVS & Z1 & DIVS & X2 & DIVS & Z2 & DIVS & nDIV & DIVS & DL & vbNewLine
            n = IsActive.GetUpperBound(0)
            ToString = ToString & n & vbNewLine
            For i = 0 To n
                ToString = ToString & IsActive(i) & DIVS & UseCapacityLoss(i) & DIVS & CapLoss(i) & DIVS & UseCustomCap(i) & DIVS & CustomCap(i) & vbNewLine
            Next

        End Function

        ''' <summary>
        ''' Reads the record in exactly the order ToString writes it, with n as the shared cursor
        ''' into E. Strings are converted to the field types implicitly, so booleans rely on the
        ''' True and False text that ToString produced. Reduction factor entries added by the resize
        ''' are zero, which the structural calculation reads as 1.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef E As String, ByRef DIVS As String, ByRef MyVER As Double)
            Dim i As Integer
            Dim nST As Integer
            Name = GetTextToCharNew(E, n, ControlChars.Cr)
            Type = GetTextToCharNew(E, n, DIVS)
            Lfree = GetTextToCharNew(E, n, DIVS)
            Lfix = GetTextToCharNew(E, n, DIVS)
            Angle = GetTextToCharNew(E, n, DIVS)
            S = GetTextToCharNew(E, n, DIVS)
            IsContinuous = GetTextToCharNew(E, n, DIVS)
            IsPermanent = GetTextToCharNew(E, n, DIVS)
            Index = GetTextToCharNew(E, n, DIVS)
            A = GetTextToCharNew(E, n, DIVS)
            C = GetTextToCharNew(E, n, DIVS)
            UsePercentageLoss = GetTextToCharNew(E, n, DIVS)
            IncludeCohesion = GetTextToCharNew(E, n, DIVS)
            AdhesionF = GetTextToCharNew(E, n, DIVS)
            b_Geo = GetTextToCharNew(E, n, DIVS)
            X = GetTextToCharNew(E, n, DIVS)
            Z = GetTextToCharNew(E, n, DIVS)
            X1 = GetTextToCharNew(E, n, DIVS)
            Z1 = GetTextToCharNew(E, n, DIVS)
            X2 = GetTextToCharNew(E, n, DIVS)
            Z2 = GetTextToCharNew(E, n, DIVS)
            nDIV = GetTextToCharNew(E, n, DIVS)
            ' DL ends the scalar line, so it is read up to the line break.
            DL = GetTextToCharNew(E, n, ControlChars.Cr)
            nST = GetTextToCharNew(E, n, ControlChars.Cr)
            ' Sizes the per-stage arrays to the stored stage count before the per-stage lines are
            ' read.
            RedimInputParameters(nST)
            For i = 0 To nST
                IsActive(i) = GetTextToCharNew(E, n, DIVS)
                UseCapacityLoss(i) = GetTextToCharNew(E, n, DIVS)
                CapLoss(i) = GetTextToCharNew(E, n, DIVS)
                UseCustomCap(i) = GetTextToCharNew(E, n, DIVS)
                CustomCap(i) = GetTextToCharNew(E, n, ControlChars.Cr)
            Next
        End Sub
        ''' <summary>
        ''' Copies inputs from S1 to S2, resizes S2's per-stage inputs and results to S1's stage
        ''' count, then copies the per-stage values. Results and node arrays are not copied. S2's
        ''' results start at zero, and S2 needs SetSoilReinfElements before any pullout calculation.
        ''' When S1 has no stage arrays, S2 keeps its own.
        ''' </summary>
        Public Sub Copy(ByRef S1 As SoilReinforcement, ByRef S2 As SoilReinforcement)
            S2.Name = S1.Name
            S2.Type = S1.Type
            S2.Lfree = S1.Lfree
            S2.Lfix = S1.Lfix
            S2.Angle = S1.Angle
            S2.IsContinuous = S1.IsContinuous
            S2.IsPermanent = S1.IsPermanent
            S2.UsePercentageLoss = S1.UsePercentageLoss
            S2.IncludeCohesion = S1.IncludeCohesion
            S2.AdhesionF = S1.AdhesionF
            S2.Index = S1.Index
            S2.A = S1.Type
            S2.C = S1.Lfree
            S2.b_Geo = S1.b_Geo
            S2.X = S1.X
            S2.Z = S1.Z
            S2.X1 = S1.X1
            S2.Z1 = S1.Z1
            S2.X2 = S1.X2
            S2.Z2 = S1.Z2
            S2.nDIV = S1.nDIV
            S2.DL = S1.DL
            S2.S = S1.S

            S2.FacingStrength = S1.FacingStrength
            If Not S1.IsActive Is Nothing Then
                Dim i As Integer = 0
                Dim n As Integer
                n = S1.IsActive.GetUpperBound(0)
                ' Resizing before the loop lets S2 take S1's indices 0 to n.
                S2.RedimInputParameters(n)
                S2.ResetResults(n)
                For i = 0 To n
                    S2.IsActive(i) = S1.IsActive(i)
                    S2.RF_I(i) = S1.RF_I(i)
                    S2.RF_C(i) = S1.RF_C(i)
                    S2.RF_D(i) = S1.RF_D(i)

                    S2.UseCapacityLoss(i) = S1.UseCapacityLoss(i)
                    S2.CapLoss(i) = S1.CapLoss(i)
                    S2.UseCustomCap(i) = S1.UseCustomCap(i)
                    S2.CustomCap(i) = S1.CustomCap(i)

                Next
            End If

        End Sub

        ''' <summary>
        ''' Copies an array element by element into new objects; Nothing in gives Nothing out. Each
        ''' placeholder is built with head (0, 0) and end (1, 1), so its constructor gets length √2
        ''' and angle 135 instead of dividing by zero. Copy then overwrites those fields.
        ''' </summary>
        Public Sub Copy(ByRef S1() As SoilReinforcement, ByRef S2() As SoilReinforcement)
            Dim i As Integer = 0
            Dim n As Integer
            If S1 Is Nothing Then
                S2 = Nothing
            Else
                n = S1.GetUpperBound(0)
                ReDim S2(n)
                For i = 0 To n
                    S2(i) = New MOD_SoilReinforcement.SoilReinforcement(0, 0, 0, 0, 1, 1, 0, 0, 1)
                    Copy(S1(i), S2(i))
                Next
            End If

        End Sub


        ''' <summary>
        ''' Writes one GENNAME element holding a SOILREINFORCEMENT child for each item, passing the
        ''' item's zero-based position as its ID. A list that is Nothing produces the wrapper
        ''' element with no children.
        ''' </summary>
        Public Shared Sub WriteXMLLIST(ByRef w As Xml.XmlWriter, ByRef L As Generic.List(Of SoilReinforcement), ByRef ID As String, Optional ByVal GENNAME As String = "SOILREINFORCEMENTLIST")

            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", ID)
            Dim i As Integer
            Dim C As SoilReinforcement

            If Not L Is Nothing Then
                i = -1
                For Each C In L
                    i += 1
                    C.WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Replaces L with a new list built only from SOILREINFORCEMENT children; other elements
        ''' are skipped. Each item starts from the parameterless constructor, so its per-stage
        ''' arrays exist only if the XML carries them.
        ''' </summary>
        Public Shared Sub ReadXMLLIST(ByRef wn As Xml.XmlNodeList, ByRef L As Generic.List(Of SoilReinforcement))

            L = New Generic.List(Of SoilReinforcement)

            For Each xmlN As Xml.XmlNode In wn
                Select Case xmlN.LocalName
                    Case "SOILREINFORCEMENT"
                        Dim obj As SoilReinforcement = New SoilReinforcement
                        obj.ReadXML(xmlN.ChildNodes)
                        L.Add(obj)


                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes the scalar inputs as child elements, then the per-stage input arrays when
        ''' IsActive is allocated. Results, node arrays and Sv are not written, so a reinforcement
        ''' read back needs SetSoilReinfElements before analysis.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "SOILREINFORCEMENT")

            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Type", Type)
            w.WriteElementString("Lfree", Lfree)
            w.WriteElementString("Lfix", Lfix)
            w.WriteElementString("Angle", Angle)
            w.WriteElementString("IsContinuous", IsContinuous)
            w.WriteElementString("IsPermanent", IsPermanent)
            w.WriteElementString("UsePercentageLoss", UsePercentageLoss)
            w.WriteElementString("IncludeCohesion", IncludeCohesion)
            w.WriteElementString("AdhesionF", AdhesionF)
            w.WriteElementString("Index", Index)
            w.WriteElementString("A", Type)
            w.WriteElementString("C", Lfree)
            w.WriteElementString("b_Geo", b_Geo)
            w.WriteElementString("X", X)
            w.WriteElementString("Z", Z)
            w.WriteElementString("X1", X1)
            w.WriteElementString("Z1", Z1)
            w.WriteElementString("X2", X2)
            w.WriteElementString("Z2", Z2)
            w.WriteElementString("nDIV", nDIV)
            w.WriteElementString("DL", DL)
            w.WriteElementString("S", S)
            w.WriteElementString("FacingStrength", FacingStrength)
            If Not IsActive Is Nothing Then

                MOD_XML.WriteBooleanArrayToXM(w, "IsActive", IsActive, "IsActive")
                MOD_XML.WriteDoubleArrayToXM(w, "RF_I", RF_I, "RF_I")
                MOD_XML.WriteDoubleArrayToXM(w, "RF_C", RF_C, "RF_C")
                MOD_XML.WriteDoubleArrayToXM(w, "RF_D", RF_D, "RF_D")
                MOD_XML.WriteBooleanArrayToXM(w, "UseCapacityLoss", UseCapacityLoss, "UseCapL")
                MOD_XML.WriteDoubleArrayToXM(w, "CapLoss", CapLoss, "CapL")
                MOD_XML.WriteBooleanArrayToXM(w, "UseCustomCap", UseCustomCap, "UseCustomCap")
                MOD_XML.WriteDoubleArrayToXM(w, "CustomCap", CustomCap, "CustomCap")

            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Sets fields by element name, so element order does not matter. Missing elements leave
        ''' the current value, and unknown ones are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xmlN As Xml.XmlNode In wn

                Select Case xmlN.LocalName
                    Case "Name" : Name = xmlN.InnerText
                    Case "Type" : Type = CInt(xmlN.InnerText)
                    Case "Lfree" : Lfree = CDbl(xmlN.InnerText)
                    Case "Lfix" : Lfix = CDbl(xmlN.InnerText)
                    Case "Angle" : Angle = CDbl(xmlN.InnerText)
                    Case "IsContinuous" : IsContinuous = CBool(xmlN.InnerText)
                    Case "IsPermanent" : IsPermanent = CBool(xmlN.InnerText)
                    Case "UsePercentageLoss" : UsePercentageLoss = CBool(xmlN.InnerText)
                    Case "IncludeCohesion" : IncludeCohesion = CBool(xmlN.InnerText)
                    Case "AdhesionF" : AdhesionF = CDbl(xmlN.InnerText)
                    Case "Index" : Index = CInt(xmlN.InnerText)
                    Case "A" : Type = CInt(xmlN.InnerText)
                    Case "C" : Lfree = CDbl(xmlN.InnerText)
                    Case "b_Geo" : b_Geo = CDbl(xmlN.InnerText)
                    Case "X" : X = CDbl(xmlN.InnerText)
                    Case "Z" : Z = CDbl(xmlN.InnerText)
                    Case "X1" : X1 = CDbl(xmlN.InnerText)
                    Case "Z1" : Z1 = CDbl(xmlN.InnerText)
                    Case "X2" : X2 = CDbl(xmlN.InnerText)
                    Case "Z2" : Z2 = CDbl(xmlN.InnerText)
                    Case "nDIV" : nDIV = CDbl(xmlN.InnerText)
                    Case "DL" : DL = CDbl(xmlN.InnerText)
                    Case "S" : S = CDbl(xmlN.InnerText)
                    Case "FacingStrength" : FacingStrength = CDbl(xmlN.InnerText)
                    Case "IsActive"
                        MOD_XML.ReadBooleanArrayFromXML(xmlN, IsActive)
                    Case "RF_I"
                        MOD_XML.ReadDoubleArrayFromXML(xmlN, RF_I)
                    Case "RF_C"
                        MOD_XML.ReadDoubleArrayFromXML(xmlN, RF_C)
                    Case "RF_D"
                        MOD_XML.ReadDoubleArrayFromXML(xmlN, RF_D)
                    Case "UseCapacityLoss"
                        MOD_XML.ReadBooleanArrayFromXML(xmlN, UseCapacityLoss)
                    Case "CapLoss"
                        MOD_XML.ReadDoubleArrayFromXML(xmlN, CapLoss)
                    Case "UseCustomCap"
                        MOD_XML.ReadBooleanArrayFromXML(xmlN, UseCustomCap)
                    Case "CustomCap"
                        MOD_XML.ReadDoubleArrayFromXML(xmlN, CustomCap)

                End Select

            Next
        End Sub

        ''' <summary>
        ''' ReDim Preserve keeps the existing entries 0 to nST and zeroes new ones. With three
        ''' stages (0 to 2) and nST 4, entries 3 and 4 become False or 0. Shrinking drops the
        ''' trailing entries.
        ''' </summary>
        Public Sub RedimInputParameters(ByVal nST As Integer)
            'resize input parameters per stage
            ReDim Preserve IsActive(nST)
            ReDim Preserve CustomCap(nST)
            ReDim Preserve CapLoss(nST)

            ReDim Preserve RF_I(nST)
            ReDim Preserve RF_C(nST)
            ReDim Preserve RF_D(nST)
            ReDim Preserve UseCapacityLoss(nST)
            ReDim Preserve UseCustomCap(nST)
        End Sub


        ''' <summary>
        ''' Allocates fresh zeroed node-by-stage arrays with nodes 0 to nDIV1, clearing the results
        ''' of all stages, not only the current one.
        ''' </summary>
        Public Sub ResetSkinElementResults(ByRef nST As Integer, ByRef nDIV1 As Integer)
            ReDim qU(nDIV1, nST)
            ReDim sFu(nDIV1, nST)
            ReDim Fstar(nDIV1, nST)
            ReDim TmaxSTR(nDIV1, nST)
            ReDim Sv(nDIV1, nST)
            ReDim fr(nDIV1, nST)
            ReDim coh(nDIV1, nST)
            ReDim Cu(nDIV1, nST)
        End Sub

        ''' <summary>
        ''' Allocates fresh zeroed per-stage results for stages 0 to Nst, including PultSTR and
        ''' PallSTR, so the structural capacity must be recomputed afterwards. Only Fq keeps its
        ''' existing values.
        ''' </summary>
        Public Sub ResetResults(ByVal Nst As Integer)
            'resize internal forces
            ReDim Fx(Nst)
            ReDim FxMAX(Nst)
            ReDim Preserve Fq(Nst)

            ReDim XintShear(Nst)
            ReDim ZintShear(Nst)
            ReDim IintShear(Nst)

            ReDim XintShearMAX(Nst)
            ReDim ZintShearMAX(Nst)
            ReDim IintShearMAX(Nst)

            ReDim DRside(Nst)
            ReDim StressCheck(Nst)
            ReDim StressCheckGEO(Nst)
            ReDim StressCheckSTR(Nst)

            ReDim Pall(Nst)
            ReDim Pult(Nst)
            ReDim PallSTR(Nst)
            ReDim PallGEO(Nst)
            ReDim PultSTR(Nst)

            ReDim PultGEO(Nst)
            ReDim FS_GEO(Nst)
        End Sub

        ''' <summary>
        ''' Sets IsActive to StateB from MyN1 to MyN2, or over all stages when OptionSetAllB is
        ''' True. With stages 0 to 4 and the range 3 to 9, stages 3 and 4 change, and the exception
        ''' at 5 is swallowed.
        ''' </summary>
        Public Sub SetActiveFrom(ByVal MyN1 As Integer, ByVal MyN2 As Integer, ByRef StateB As Boolean, ByVal OptionSetAllB As Boolean)
            Dim i As Integer
            If OptionSetAllB = True Then
                MyN1 = 0
                MyN2 = IsActive.GetUpperBound(0)
            End If
            Try


                For i = MyN1 To MyN2
                    IsActive(i) = StateB

                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Appends one stage whose activation, custom capacity and loss settings copy the previous
        ''' last stage. Its reduction factors stay 0, which the structural calculation reads as 1.
        ''' Results are not resized here.
        ''' </summary>
        Public Sub AddStage()
            Dim n As Integer
            n = IsActive.GetUpperBound(0) + 1
            RedimInputParameters(n)
            CopyStageInput((n - 1), n)

        End Sub
        ''' <summary>
        ''' Removes stage nDEL from the eight per-stage input arrays; the result arrays keep their
        ''' old length until ResetResults runs.
        ''' </summary>
        Public Sub DeleteStage(ByRef nDEL As Integer)
            Array_RemoveItem(IsActive, nDEL)
            Array_RemoveItem(CustomCap, nDEL)
            Array_RemoveItem(RF_I, nDEL)
            Array_RemoveItem(RF_C, nDEL)
            Array_RemoveItem(RF_D, nDEL)
            Array_RemoveItem(CapLoss, nDEL)
            Array_RemoveItem(UseCapacityLoss, nDEL)
            Array_RemoveItem(UseCustomCap, nDEL)

        End Sub
        ''' <summary>
        ''' Inserts a stage after iST by appending one and shifting inputs up from the end. With
        ''' stages 0 to 3 and iST 1, stage 4 is added as a copy of 3, then 4←3, 3←2 and 2←1. That
        ''' leaves stages 1 and 2 equal, and the old stages 2 and 3 moved up by one.
        ''' </summary>
        Public Sub InsertStage(ByRef iST)
            Dim i As Integer
            Dim n As Integer
            AddStage()
            n = IsActive.GetUpperBound(0)
            Try
                For i = n To iST + 1 Step -1
                    CopyStageInput(i - 1, i)

                Next
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Copies activation, custom capacity and loss settings only; reduction factors are not
        ''' copied.
        ''' </summary>
        Public Sub CopyStageInput(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            IsActive(MyN2) = IsActive(MyN1)
            CustomCap(MyN2) = CustomCap(MyN1)
            CapLoss(MyN2) = CapLoss(MyN1)
            UseCapacityLoss(MyN2) = UseCapacityLoss(MyN1)
            UseCustomCap(MyN2) = UseCustomCap(MyN1)
        End Sub
        ''' <summary>
        ''' Angle is the acos of the horizontal projection over Lfix, rounded to 3 decimals. Head
        ''' (5, 2) and end (1, −1) give Lfix 5 and acos(4 / 5) = 36.87°, and SetEndPoint then
        ''' reproduces Z2 = 2 − 5·sin = −1. Acos returns only 0 to 180, so an end above the head
        ''' yields the same angle as its mirror below. Lfix must be non-zero.
        ''' </summary>
        Public Sub SetAngle()
            Angle = Math.Acos((X - X2) / Lfix)
            Angle *= 180 / Math.PI
            Angle = Math.Round(Angle, 3)
        End Sub

        ''' <summary>
        ''' Straight distance from the head to the end point.
        ''' </summary>
        Public Function CalcLtotal() As Double
            CalcLtotal = Math.Sqrt((X - X2) ^ 2 + (Z - Z2) ^ 2)

        End Function
        ''' <summary>
        ''' Draws the reinforcement for MyStage. World points map to the screen as origin plus the
        ''' offset from the graph minimum (or maximum when the axis is reversed), times scale and
        ''' sign. When active, it draws the bonded body in the style of its type, then redraws the
        ''' full line in a stress color if asked, marks the head with a short green segment, and can
        ''' label the GEO and STR utilizations. The locals X1, Z1, X2 and Z2 hide the fields, hence
        ''' Me.X2 and Me.Z2 for the end.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, MyTB As Tieback, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim X1, Z1, X2, Z2 As Integer
            Dim X2H, X2V As Integer
            Dim dH, dV As Double


            Dim MyPen As New Pen(Color.DimGray)
            Dim xx As Single
            Dim yy As Single
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim scaleX As Double
            Dim ScaleY As Double

            scaleX = MyG.ScaleX
            ScaleY = MyG.ScaleY

            Dim SignX, SignY As Integer
            Dim REFX, REFY As Double


            'set real Ref.Points
            If MyG.ReverseX = False Then
                SignX = 1
                REFX = MyG.Xmin
            Else
                SignX = -1
                REFX = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                SignY = 1
                REFY = MyG.Ymin
            Else
                SignY = -1
                REFY = MyG.Ymax
            End If


            ' With Xmin 0, ScaleX 10, Xo 50 and X = 3, the head lands at pixel 80.
            X1 = Xo + (X - REFX) * SignX * ScaleX
            Z1 = Yo + (Z - REFY) * SignY * ScaleY


            ' Screen point at the end of the free length, which is the start of the bonded part.
            X2 = Xo + (X - Lfree * Math.Cos(Angle * Math.PI / 180) - REFX) * SignX * ScaleX
            Z2 = Yo + (Z - Lfree * Math.Sin(Angle * Math.PI / 180) - REFY) * SignY * ScaleY


            ' Screen point of the reinforcement end; X2V is its vertical pixel.
            X2H = Xo + (Me.X2 - REFX) * SignX * ScaleX
            X2V = Yo + (Me.Z2 - REFY) * SignY * ScaleY


            MyPen.Color = Color.DimGray
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
            MyPen.Width = 3


            If IsActive(MyStage) Then
                Select Case Type

                    Case 0
                        If P3.SteelStrips(Index).Is_SteelGrid = False Then
                            MyPen.DashStyle = Drawing2D.DashStyle.Solid
                            MyPen.Color = Color.Crimson
                            MyPen.Width = 3
                            ' The line is at least 3 pixels wide, and wider when the strip
                            ' thickness scaled to pixels is larger.
                            MyPen.Width = Math.Max(MyPen.Width, P3.SteelStrips(Index).Ec * MyI.ConvDX * ScaleX)
                            If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                            g.DrawLine(MyPen, X2H, X2V, X2, Z2)
                        Else
                            'if it is a steel grid
                            Dim dX, dZ As Double
                            Dim XP(), ZP() As Single
                            Const nDIV As Integer = 10
                            dX = X2 - X2H
                            dZ = Z2 - X2V
                            ReDim XP(nDIV)
                            ReDim ZP(nDIV)
                            XP(0) = X2H
                            ZP(0) = X2V
                            ' Eleven equally spaced points from the end to the bonded start, drawn
                            ' as small circles.
                            For i = 1 To nDIV
                                XP(i) = XP(0) + dX * i / nDIV
                                ZP(i) = ZP(0) + dZ * i / nDIV
                            Next
                            'draw horizontal bars
                            MyPen.DashStyle = Drawing2D.DashStyle.Solid
                            MyPen.Color = Color.Crimson
                            MyPen.Width = 2
                            MyPen.Width = Math.Max(MyPen.Width, P3.SteelStrips(Index).R.D * MyI.ConvDX * ScaleX)
                            If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                            g.DrawLine(MyPen, X2H, X2V, X2, Z2)
                            'draw vertical bars
                            MyPen.Color = Color.Black

                            For i = 0 To nDIV
                                g.DrawEllipse(MyPen, XP(i), ZP(i), 3, 3)
                            Next

                            MyPen.Color = Color.Crimson
                        End If


                    Case 1 'geogrids
                        Dim dX, dZ As Double
                        Dim XP(), ZP() As Single
                        Const nDIV As Integer = 10
                        dX = X2 - X2H
                        dZ = Z2 - X2V
                        ReDim XP(nDIV)
                        ReDim ZP(nDIV)
                        XP(0) = X2H
                        ZP(0) = X2V
                        For i = 1 To nDIV
                            XP(i) = XP(0) + dX * i / nDIV
                            ZP(i) = ZP(0) + dZ * i / nDIV
                        Next
                        'draw horizontal bars
                        MyPen.DashStyle = Drawing2D.DashStyle.Solid
                        MyPen.Color = Color.DarkGray
                        MyPen.Width = 2
                        MyPen.Width = Math.Max(MyPen.Width, P3.SteelStrips(Index).R.D * MyI.ConvDX * ScaleX)
                        If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                        g.DrawLine(MyPen, X2H, X2V, X2, Z2)
                        'draw vertical bars
                        MyPen.Color = Color.Black

                        For i = 0 To nDIV
                            g.DrawEllipse(MyPen, XP(i), ZP(i), 3, 3)
                        Next

                        MyPen.Color = Color.DarkGray

                    Case 2 'geotextiles
                        MyPen.DashStyle = Drawing2D.DashStyle.Solid
                        MyPen.Color = Color.DarkGreen
                        MyPen.Width = 2
                        If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                        g.DrawLine(MyPen, X2H, X2V, X2, Z2)

                End Select

            End If


            ' Transparency is applied again after each color change, because a new color replaces
            ' the alpha.
            If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)

            Try
                ' The geotechnical color comes first; if that call fails, the previous color
                ' stays.
                If ShowStressCheckB And IsActive(MyStage) = True Then MyPen.Color = SupportStressColor(MyStage, 2, ResultOptionB)

            Catch ex As Exception

            End Try


            If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)

            ' The structural color, when shown, replaces the geotechnical one.
            If IsActive(MyStage) And ShowStressCheckB = True Then MyPen.Color = SupportStressColor(MyStage, 1, ResultOptionB)

            ' Draws the whole line from end to head, even when inactive, in the dashed gray or the
            ' last chosen color.
            g.DrawLine(MyPen, X2H, X2V, X1, Z1)

            'now draw free-fixed portions

            Dim dimX As Double

            ' The half-length of the head mark is 1.25 times the tieback's Dfix in drawing units;
            ' the mark runs along the reinforcement direction, centered on the head.
            dimX = MyTB.Dfix * MyI.ConvDX * 1.25

            dH = dimX * Math.Cos(Angle * Math.PI / 180)
            dV = dimX * Math.Sin(Angle * Math.PI / 180)

            Dim X3H, X3V, X4H, X4V As Integer

            X3H = Xo + (X + dH - REFX) * SignX * ScaleX
            X4H = Xo + (X - dH - REFX) * SignX * ScaleX
            X3V = Yo + (Z + dV - REFY) * SignY * ScaleY
            X4V = Yo + (Z - dV - REFY) * SignY * ScaleY

            MyPen.Width = 3
            MyPen.Color = Color.DarkGreen
            g.DrawLine(MyPen, X3H, X3V, X4H, X4V)

            ' Show_MinMax, Show_Envelopes and Show_GlobalEnvelopes choose the values shown; the
            ' global envelope wins because it is assigned last.
            If IsActive(MyStage) = True And ShowStressCheckB = True And Show_MinMax Then
                Dim Tstring1, Tstring2, Tstring As String
                Dim ac As Double


                Tstring1 = Math.Round(StressCheckGEO(MyStage), 3)
                If Show_Envelopes Then
                    Tstring1 = Math.Round(StressCheckMaxGEO, 3)
                End If
                If Show_GlobalEnvelopes Then
                    Tstring1 = Math.Round(StressCheckMaxGEOGlobal, 3)
                End If
                Tstring1 = "GEO= " & Tstring1

                Tstring2 = Math.Round(StressCheckSTR(MyStage), 3)
                If Show_Envelopes Then
                    Tstring2 = Math.Round(StressCheckMaxSTR, 3)
                End If
                If Show_GlobalEnvelopes Then
                    Tstring2 = Math.Round(StressCheckMaxSTRGlobal, 3)
                End If
                Tstring2 = "STR= " & Tstring2
                Tstring = Tstring1 & vbNewLine & Tstring2

                ' ac is the sign of cos(Angle). A value of 1 moves the label left by its width so
                ' it ends at the end point; −1 is clamped to 0, so the label starts there. For
                ' Angle 0 the end lies left of the head, so the label sits beyond it.
                ac = Math.Cos(Angle * Math.PI / 180) / Math.Abs(Math.Cos(Angle * Math.PI / 180))

                If ac < 0 Then ac = 0
                xx = X2H - g.MeasureString(Tstring, MyFont, 200).ToSize.Width * ac
                yy = X2V - 0.5 * g.MeasureString(Tstring, MyFont, 200).ToSize.Height
                g.DrawString(Tstring, MyFont, MyBrush, xx, yy)
            End If
            MyPen.Dispose()
            MyBrush.Dispose()

        End Sub
        ''' <summary>
        ''' Draws a leader at the crossing point whose length and label give the force per unit
        ''' width. That force is Fx / S for the stage, FxMAX / S for the envelope, or Rmax / S for
        ''' the global envelope. A zero force draws nothing. The Finally block disposes the pen and
        ''' brush on every exit, including Exit Sub.
        ''' </summary>
        Public Sub DrawResult(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef MyFont As Font, ByRef SCLdraw As Double)
            If IsActive(MyStage) Then
                Dim X1, Z1 As Integer
                Dim MyPen As New Pen(Color.DarkGreen)
                Dim MyBrush As New SolidBrush(Color.Black)
                Try
                Dim scaleX As Double
                Dim ScaleY As Double
                Dim vx As Double
                Dim vy As Double
                Dim SignX, SignY As Integer
                Dim REFX, REFY As Double

                scaleX = MyG.ScaleX
                ScaleY = MyG.ScaleY

                If MyG.ReverseX = False Then
                    SignX = 1
                    REFX = MyG.Xmin
                Else
                    SignX = -1
                    REFX = MyG.Xmax
                End If
                If MyG.ReverseY = False Then
                    SignY = 1
                    REFY = MyG.Ymin
                Else
                    SignY = -1
                    REFY = MyG.Ymax
                End If

                X1 = Xo + (X - REFX) * SignX * ScaleX
                Z1 = Yo + (Z - REFY) * SignY * ScaleY

                Dim Tstring As String
                Dim RGlobal As Double
                Dim Ang As Double
                Ang = Angle * Math.PI / 180

                Try
                    If Ang <> 0 And Angle <> 180 And Angle <> -180 Then
                        Dim ax As Double
                        ax = Ang
                        ' Converts the world angle to a screen angle under unequal scales: Angle
                        ' 45 with ScaleX 10 and ScaleY 5 becomes atan(0.5) = 26.57°. Atan loses
                        ' the half with negative cosine, so π is added back when the original
                        ' pointed that way.
                        Ang = Math.Atan(ScaleY * Math.Tan(Ang) / scaleX)

                        If Math.Cos(ax) < 0 And Math.Cos(Ang) > 0 Then Ang += Math.PI
                    End If

                Catch ex As Exception

                End Try

                If Not Show_GlobalEnvelopes And Not Show_Envelopes Then
                    vx = Fx(MyStage) / S
                    If vx = 0 Then Exit Sub

                    X1 = Xo + (XintShear(MyStage) - REFX) * SignX * scaleX
                    Z1 = Yo + (ZintShear(MyStage) - REFY) * SignY * ScaleY

                ElseIf Not Show_GlobalEnvelopes Then

                    ' Envelope mode uses the crossing of the surface that produced FxMAX.
                    vx = FxMAX(MyStage) / S
                    If vx = 0 Then Exit Sub
                    X1 = Xo + (XintShearMAX(MyStage) - REFX) * SignX * scaleX
                    Z1 = Yo + (ZintShearMAX(MyStage) - REFY) * SignY * ScaleY

                Else
                    ' Global mode draws this set's Rmax, and appends RmaxGlobal in parentheses
                    ' when the two differ.
                    vx = Rmax / S
                    If vx = 0 Then Exit Sub
                    X1 = Xo + (XintShearMAX(MyStage) - REFX) * SignX * scaleX
                    Z1 = Yo + (ZintShearMAX(MyStage) - REFY) * SignY * ScaleY
                End If

                ' With vy = −2π, the direction passed is −π − Ang, which is the same angle as π −
                ' Ang.
                vy = -2 * Math.PI

                RGlobal = vx

                Tstring = Math.Round(Math.Abs(RGlobal), 2) & " " & MyI.UnitWL
                If Show_GlobalEnvelopes Then
                    If Not Rmax = RmaxGlobal Then
                        Tstring = Tstring & " (" & Math.Round(Math.Abs(RmaxGlobal), 2) & " " & MyI.UnitWL & ")"
                    End If
                End If

                ' SCLdraw converts the force per unit width into a drawing length.
                DrawLeader(g, X1, Z1, RGlobal * SCLdraw, vy + Math.PI - Ang, 10, 0, Tstring, MyPen, MyFont, True)
                Finally
                    MyPen.Dispose()
                    MyBrush.Dispose()
                End Try


            End If
        End Sub


        ''' <summary>
        ''' Returns a color for the utilization chosen by Type (0 overall, 1 structural, 2
        ''' geotechnical) and StressResultB (0 this stage, 1 stage envelope, 2 global envelope).
        ''' Unlisted codes leave the value at 0. An exception returns the default empty Color. The
        ''' Type parameter hides the field of the same name.
        ''' </summary>
        Public Function SupportStressColor(ByRef MyN As Integer, ByRef Type As Integer, ByRef StressResultB As Integer) As Color
            Dim SCR As Double
            Try

                Select Case Type
                    Case 0
                        Select Case StressResultB
                            Case Is = 0
                                SCR = StressCheck(MyN)
                            Case Is = 1
                                SCR = StressCheckMax
                            Case Is = 2
                                SCR = StressCheckMaxGlobal
                        End Select

                    Case 1
                        Select Case StressResultB
                            Case Is = 0
                                SCR = StressCheckSTR(MyN)
                            Case Is = 1
                                SCR = StressCheckMaxSTR
                            Case Is = 2
                                SCR = StressCheckMaxSTRGlobal
                        End Select
                    Case 2 'geotechnical
                        Select Case StressResultB
                            Case Is = 0
                                SCR = StressCheckGEO(MyN)
                            Case Is = 1
                                SCR = StressCheckMaxGEO
                            Case Is = 2
                                SCR = StressCheckMaxGEOGlobal
                        End Select
                End Select

                SupportStressColor = interpolatedColor(SCR)
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Builds the ground surface of stage MyN once and moves the head of each reinforcement in
        ''' NL onto it.
        ''' </summary>
        Public Sub RepositionReinforcement(ByRef NL() As SoilReinforcement, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ExtendDim As Double)

            Dim i As Integer
            Dim Xground(), Zground() As Double

            If Not NL Is Nothing Then
                SlidingSurface.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
                For i = 0 To NL.GetUpperBound(0)
                    RepositionReinforcement(NL(i), Xground, Zground, ExtendDim)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Same repositioning for a single reinforcement, building the ground surface of stage MyN
        ''' first.
        ''' </summary>
        Public Sub RepositionReinforcement(ByRef NL As SoilReinforcement, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ExtendDim As Double)

            Dim Xground(), Zground() As Double

            SlidingSurface.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
            RepositionReinforcement(NL, Xground, Zground, ExtendDim)

        End Sub

        ''' <summary>
        ''' Extends the line through the current head at the reinforcement's slope until it meets
        ''' the ground, then sets the head ExtendDim beyond the crossing, in the direction away from
        ''' the end. Only X and Z change; Lfix, Angle and the end point stay as they were. If no
        ''' crossing is found, nothing moves.
        ''' </summary>
        Public Sub RepositionReinforcement(ByRef NL As SoilReinforcement, ByRef Xground() As Double, ByRef Zground() As Double, ByRef ExtendDim As Double)
            Dim C As Double
            Dim ind, ind2 As Integer
            Dim Xint, Yint As Double

            C = NL.Angle * Math.PI / 180
            ind = -1
            ind2 = -1

            If Find_Line_SurfaceIntersection(NL.X, NL.Z, Math.Tan(C), Xint, Yint, Xground, Zground, True, ind, ind2) Then
                NL.X = Xint + ExtendDim * Math.Cos(C)
                NL.Z = Yint + ExtendDim * Math.Sin(C)
            End If
        End Sub


        ''' <summary>
        ''' Appends a copy of each reinforcement in NL to SL and names it by its 1-based position in
        ''' SL, so with four already present the first one added is "NR5". The placeholder's head
        ''' (0, 0) and end (1, 1) keep its constructor from dividing by zero before Copy overwrites
        ''' it.
        ''' </summary>
        Public Sub AddSoilReiforcementGroup(ByRef SL As Generic.List(Of SoilReinforcement), ByRef NL As Generic.List(Of SoilReinforcement), ByRef MyU As Integer)
            Dim i As Integer
            Dim READI As Integer


            For i = 0 To NL.Count - 1
                SL.Add(New SoilReinforcement(0, 0, 0, 0, 1, 1, 0, 0, MyU))
                READI = SL.Count - 1
                Copy(NL(i), SL(READI))
                SL(READI).Name = "NR" & READI + 1
            Next

        End Sub


        ''' <summary>
        ''' Builds horizontal reinforcements row by row from the top. Rows run from the higher Z
        ''' less DistGrid (0.3, or 1 for unit system 1) down to the lower Z plus 0.75·DistGrid, in
        ''' steps of SpaceV. Each row starts where a horizontal line at that level meets the ground.
        ''' With Z 10 and 4 in metric and SpaceV 1.5, rows sit at 9.7, 8.2, 6.7 and 5.2 (ZT rounds
        ''' to 4.23). SpaceV must be positive, since a zero step never ends the loop. NL is cleared
        ''' only when ZTOP is not below ZT.
        ''' </summary>
        Public Sub GenerateSoilReinforcementGroup(ByRef DS As DesignSection, ByRef NL As Generic.List(Of SoilReinforcement), ByRef MyN As Integer, ByRef MyX1 As Double, ByRef MyZ1 As Double, ByRef MyX2 As Double, ByRef MyZ2 As Double, ByRef SPaceH As Double, ByRef SpaceV As Double, Optional ByVal MyTyp As Integer = 0, Optional ByVal CustomLength As Double = -1, Optional ByRef MySectionIndx As Integer = -1)
            'NAIL LENGTH IS RECOMMENDED TO BE 0.8H, WHERE H IS THE EXCAVATION HEIGHT

            Dim XL As Double
            Dim Xground(), Zground() As Double
            SlidingSurface.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
            Dim NMAX As Integer
            Dim ZIT As Double
            Dim DistGrid As Double
            Dim XTOP, ZTOP As Double
            Dim ZT, Z As Double

            Dim iCustomLength As Double
            Dim iStageLimit As Integer
            Dim XX, ZZ As Double
            Dim bLeft As Boolean
            Dim iANGL, ANGL1 As Double

            DistGrid = 0.3
            NMAX = -1
            If DS.ProjectInfo.UnitSystem = 1 Then DistGrid = 1
            ZTOP = Math.Max(MyZ1, MyZ2) - DistGrid
            ZT = Math.Min(MyZ1, MyZ2) + DistGrid * 0.75

            ' The length is 0.8 of the height rounded to whole units, at least 4 metric or 12 for
            ' unit system 1, unless CustomLength is positive; a height of 6 gives round(4.8) = 5.
            iCustomLength = Math.Round((Math.Max(MyZ1, MyZ2) - Math.Min(MyZ1, MyZ2)) * 0.8, 0)
            If DS.ProjectInfo.UnitSystem = 1 Then
                iCustomLength = Math.Max(iCustomLength, 12)
            Else
                iCustomLength = Math.Max(iCustomLength, 4)
            End If
            If CustomLength > 0 Then iCustomLength = CustomLength

            bLeft = True
            ' Angle is 0 when MyX1 < MyX2, so the reinforcements run from the ground crossing
            ' toward smaller X; otherwise it is 180, and they run toward larger X from MyX2.
            If MyX1 < MyX2 Then
                XTOP = MyX1
                iANGL = 0
            Else
                XTOP = MyX2
                iANGL = 180
                bLeft = False
            End If

            If ZTOP >= ZT Then

                ZTOP = Math.Round(ZTOP, 2)
                ZT = Math.Round(ZT, 2)
                iStageLimit = DS.GetNumberOfStages

                ANGL1 = iANGL * System.Math.PI / 180
                NL.Clear()


                'try to find intersetion with ground
                For Z = ZTOP To ZT Step -SpaceV

                    If Find_Line_SurfaceIntersection(XTOP, Z, 0, XX, ZZ, Xground, Zground, bLeft) Then
                        NMAX += 1
                        ' The end point is the ground crossing moved back by the length along the
                        ' angle; for Angle 0 that is XX − length at the same Z.
                        XL = XX - iCustomLength * Math.Cos(ANGL1)
                        ZIT = ZZ - iCustomLength * System.Math.Sin(ANGL1)
                        ' Active from stage MyN through the last stage.
                        NL.Add(New SoilReinforcement(iStageLimit, MyN, XX, ZZ, XL, ZIT, 0, 0, DS.ProjectInfo.UnitSystem))
                        NMAX = NL.Count - 1

                        NL(NMAX).X1 = XX
                        NL(NMAX).Z1 = ZZ
                        NL(NMAX).Lfix = iCustomLength
                        NL(NMAX).Angle = iANGL
                        NL(NMAX).S = SPaceH
                        NL(NMAX).IsActive(MyN) = True
                        ' Names use the zero-based index here, unlike AddSoilReiforcementGroup.
                        NL(NMAX).Name = "NR" & NMAX
                        ' Type and section index are set only when the optional arguments are
                        ' non-negative; otherwise the constructor's 0 stays.
                        If MyTyp >= 0 Then NL(NMAX).Type = MyTyp
                        If MySectionIndx >= 0 Then NL(NMAX).Index = MySectionIndx

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Works like GenerateSoilReinforcementGroup, but rows run upward from the lower Z (with no
        ''' offset) to the higher Z less DistGrid. The side choice is mirrored: MyX1 ≥ MyX2 gives
        ''' Angle 0 from MyX1, otherwise 180 from MyX2. With Z 10 and 4 in metric and SpaceV 1.5,
        ''' rows sit at 4, 5.5, 7 and 8.5.
        ''' </summary>
        Public Sub GenerateSoilReinforcementGroupFromBottom(ByRef DS As DesignSection, ByRef NL As Generic.List(Of SoilReinforcement), ByRef MyN As Integer, ByRef MyX1 As Double, ByRef MyZ1 As Double, ByRef MyX2 As Double, ByRef MyZ2 As Double, ByRef SPaceH As Double, ByRef SpaceV As Double, Optional ByVal MyTyp As Integer = 0, Optional ByVal CustomLength As Double = -1, Optional ByRef MySectionIndx As Integer = -1)
            'NAIL LENGTH IS RECOMMENDED TO BE 0.8H, WHERE H IS THE EXCAVATION HEIGHT

            Dim XL As Double
            Dim Xground(), Zground() As Double
            SlidingSurface.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
            Dim NMAX As Integer
            Dim ZIT As Double
            Dim DistGrid As Double
            Dim XTOP, ZTOP As Double
            Dim ZT, Z As Double

            Dim iCustomLength As Double
            Dim iStageLimit As Integer
            Dim XX, ZZ As Double
            Dim bLeft As Boolean
            Dim iANGL, ANGL1 As Double

            DistGrid = 0.3
            NMAX = -1
            If DS.ProjectInfo.UnitSystem = 1 Then DistGrid = 1
            ZTOP = Math.Max(MyZ1, MyZ2) - DistGrid
            ZT = Math.Min(MyZ1, MyZ2)

            iCustomLength = Math.Round((Math.Max(MyZ1, MyZ2) - Math.Min(MyZ1, MyZ2)) * 0.8, 0)
            If DS.ProjectInfo.UnitSystem = 1 Then
                iCustomLength = Math.Max(iCustomLength, 12)
            Else
                iCustomLength = Math.Max(iCustomLength, 4)
            End If
            If CustomLength > 0 Then iCustomLength = CustomLength

            bLeft = True
            If MyX1 >= MyX2 Then
                XTOP = MyX1
                iANGL = 0
                bLeft = False
            Else
                XTOP = MyX2
                iANGL = 180
                bLeft = True
            End If

            If ZTOP >= ZT Then

                ZTOP = Math.Round(ZTOP, 2)
                ZT = Math.Round(ZT, 2)
                iStageLimit = DS.GetNumberOfStages

                ANGL1 = iANGL * System.Math.PI / 180
                NL.Clear()


                'try to find intersetion with ground
                For Z = ZT To ZTOP Step SpaceV

                    If Find_Line_SurfaceIntersection(XTOP, Z, 0, XX, ZZ, Xground, Zground, bLeft) Then
                        NMAX += 1
                        XL = XX - iCustomLength * Math.Cos(ANGL1)
                        ZIT = ZZ - iCustomLength * System.Math.Sin(ANGL1)
                        NL.Add(New SoilReinforcement(iStageLimit, MyN, XX, ZZ, XL, ZIT, 0, 0, DS.ProjectInfo.UnitSystem))
                        NMAX = NL.Count - 1

                        NL(NMAX).X1 = XX
                        NL(NMAX).Z1 = ZZ
                        NL(NMAX).Lfix = iCustomLength
                        NL(NMAX).Angle = iANGL
                        NL(NMAX).S = SPaceH
                        NL(NMAX).IsActive(MyN) = True
                        NL(NMAX).Name = "NR" & NMAX
                        If MyTyp >= 0 Then NL(NMAX).Type = MyTyp
                        If MySectionIndx >= 0 Then NL(NMAX).Index = MySectionIndx

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Lays out the nodes: node 0 at the head, nodes 1 and 2 both at the bonded start, nodes 3
        ''' to NN − 1 evenly along Lfix, and node NN at the end. NN is the larger of round(Lfree /
        ''' DX1) and iDIV, plus one, and at least 4. With Lfree 0, iDIV 10 and Lfix 5, NN is 11 and
        ''' the bonded spacing is 5 / 9 ≈ 0.556. The duplicated node 2 gives a zero-length step from
        ''' the free part into the bonded part.
        ''' </summary>
        Public Sub SetSoilReinfElements(ByVal nST As Integer, ByRef iDIV As Integer, ByRef DX1 As Double)
            'discretize the reinforcement to target number of elements
            Dim i As Integer
            Dim NN As Integer
            NN = Math.Round(Lfree / DX1)
            NN = Math.Max(NN, iDIV)
            NN += 1

            NN = Math.Max(NN, 4)



            ReDim Xi(NN)
            ReDim Zi(NN)

            X1 = X - Lfree * Math.Cos(Angle * Math.PI / 180)
            Z1 = Z - Lfree * Math.Sin(Angle * Math.PI / 180)
            Xi(0) = X
            Zi(0) = Z

            Xi(1) = X1
            Zi(1) = Z1

            Xi(2) = X1
            Zi(2) = Z1


            ' The last node takes the stored end point; it lines up with the even spacing only
            ' when X2, Z2 lie Lfree + Lfix from the head along Angle.
            Xi(NN) = X2
            Zi(NN) = Z2

            Dim DX, DZ As Double
            DX = -Lfix / (NN - 2) * Math.Cos(Angle * Math.PI / 180)
            DZ = -Lfix / (NN - 2) * Math.Sin(Angle * Math.PI / 180)
            For i = 3 To NN - 1
                Xi(i) = X1 + DX * (i - 2)
                Zi(i) = Z1 + DZ * (i - 2)
            Next

            ' Clears the node results of every stage and all per-stage results, so capacities must
            ' be recomputed after this call.
            ResetSkinElementResults(nST, NN)
            ResetResults(nST)


        End Sub

        ''' <summary>
        ''' For stage MyN, computes the unit pullout resistance qU = C·F*·A·(σv − σv at an
        ''' overlapping reinforcement above) at nodes 2 to the last. It then integrates from the end
        ''' back to the head into the cumulative capacity sFu. sFu(0) is the ultimate pullout, and
        ''' that value divided by the stage factor of safety is the allowable. Needs the node arrays
        ''' from SetSoilReinfElements.
        ''' </summary>
        Public Sub SetSoilReinfSkinFrictionsAtEachNode(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As Generic.List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep, ByRef nWindex As Integer)
            'pullout resistance at each node and cumulative pullout capacity from the free end
            Dim i, j, n As Integer
            Dim Xwall As Double
            Dim MySoil As Soil
            Dim FS As Double = 1
            Dim Uw, Ytop, bGeo, SvAbove, dLen As Double
            Dim iAbove As Generic.List(Of Integer)
            Dim ZAbove As Generic.List(Of Double)
            Dim CheckAboveB As Boolean

            n = Xi.GetUpperBound(0)
            DS.GetNumberOfStages()
            ' Nodes 0 and 1 lie on the free part and resist nothing.
            qU(0, MyN) = 0
            qU(1, MyN) = 0
            ' Custom line mode first builds an equivalent boring at the bonded start.
            If UseCustomLineMode Then
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X1, DS, MyB, MySoils, P3)
            End If
            FS = Return_FS_GEO(DS, nWindex, MyN, tempUserCode, UseSlopeCodeB)

            ' Overwrites the stored A and C by type: strips 1 and 2, geogrids 0.8 and 2,
            ' geotextiles 0.6 and 2.
            Select Case Type
                Case 0 'steel strips
                    A = 1
                    C = 2
                Case 1 'geogrids
                    A = 0.8
                    C = 2
                Case 2 'geotextiles
                    A = 0.6
                    C = 2
            End Select

            Xwall = DS.Staging(0).MyWall.X
            ' A zero width is treated as 1.
            bGeo = Return_b_Geo(Me, DS, P3)
            If bGeo = 0 Then bGeo = 1
            ' C drops to 1 when the width covers more than 65% of the spacing or the layer is
            ' continuous. A width of 0.05 with S 0.75 covers 6.7% and keeps C = 2.
            If bGeo / S > 0.65 Or IsContinuous Then C = 1

            'active reinforcements above this one that overlap it in plan
            iAbove = New Generic.List(Of Integer)
            ZAbove = New Generic.List(Of Double)
            ' Collects reinforcements active in this stage whose head is higher than this one's
            ' and whose bonded X range overlaps it.
            For i = 0 To DS.SoilReinforcements.Count - 1
                If DS.SoilReinforcements(i).IsActive(MyN) AndAlso DS.SoilReinforcements(i).Z > Z Then
                    If ReinforcementR2Overlaps(DS.SoilReinforcements(i)) Then
                        iAbove.Add(i)
                        ZAbove.Add(DS.SoilReinforcements(i).Z)
                    End If
                End If
            Next

            'sort them by elevation
            If iAbove.Count > 1 Then
                ' Exchange sort by head elevation, ascending, swapping indices together with
                ' elevations so the pairs stay aligned.
                For i = 0 To iAbove.Count - 2
                    For j = i + 1 To iAbove.Count - 1
                        If ZAbove(i) > ZAbove(j) Then
                            SwapValues(ZAbove(i), ZAbove(j))
                            SwapValues(iAbove(i), iAbove(j))
                        End If
                    Next
                Next
            End If

            ' The deduction applies to strips only when the spacing is no wider than the strip, to
            ' other types whenever an overlap exists, and to continuous layers always.
            CheckAboveB = False
            If iAbove.Count > 0 Then
                If Type = 0 Then
                    If S <= P3.SteelStrips(Index).b * DS.ProjectInfo.ConvDX Then CheckAboveB = True
                Else
                    CheckAboveB = True
                End If
                If IsContinuous Then CheckAboveB = True
            End If

            For i = 2 To n
                Water_EL(MyN, Xi(i), DS, Xwall, DS.Staging(0).S(MyN))
                Uw = Water_UatXYZ(MyN, DS, Xi(i), Zi(i), 0, DS.ProjectInfo)
                MySoil = SoilAt_XYZ_DS(MyN, Xi(i), Zi(i), DS, MyB, MySoils, tempUserCode, False, UseCustomLineMode, UseSlopeCodeB, True, P3.Slabs, P3, 0)
                Ytop = Y_SurfaceGeneral(MyN, Xi(i), DS, P3)
                fr(i, MyN) = MySoil.FR
                coh(i, MyN) = MySoil.c
                Cu(i, MyN) = MySoil.Cu
                ' A zero undrained strength is replaced by 4, so for strips of type 2 the top F*
                ' is 1.2 + log10(4) ≈ 1.80 rather than the log of zero.
                If Cu(i, MyN) = 0 Then Cu(i, MyN) = 4

                SvAbove = 0
                ' Strips use the depth-dependent F*; geosynthetics use 2/3·tan φ, which is 0.385
                ' for φ = 30°.
                If Type = 0 Then
                    Fstar(i, MyN) = Fstar_Calc(P3.SteelStrips(Index), Zi(i), fr(i, MyN), Ytop, Cu(i, MyN), False)
                Else
                    Fstar(i, MyN) = Fstar_Calc(fr(i, MyN), False)
                End If

                Sv(i, MyN) = SVE(P3.Slabs, MyN, Xi(i), Zi(i), Uw, 0, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

                ' SvAbove is overwritten for each qualifying reinforcement, and they are visited
                ' lowest first, so the highest one above the node sets the deduction.
                If CheckAboveB Then
                    'vertical stress at an overlapping reinforcement above
                    For Each iR As Integer In iAbove
                        If DS.SoilReinforcements(iR).PointXisWithinLimits(Xi(i)) Then
                            Dim R2 As SoilReinforcement = DS.SoilReinforcements(iR)
                            ' Elevation of that reinforcement at this node's X, interpolated along
                            ' its bonded part.
                            Dim Zr As Double = Find_VALinBetweenX(Xi(i), R2.X2, R2.Z2, R2.X1, R2.Z1)
                            If Zr > Zi(i) Then
                                Uw = Water_UatXYZ(MyN, DS, Xi(i), Zr, 0, DS.ProjectInfo)
                                SvAbove = SVE(P3.Slabs, MyN, Xi(i), Zr, Uw, 0, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)
                            End If
                        End If
                    Next
                End If

                ' C 2, F* 0.385, A 0.8 and a net σv of 100 give qU = 61.6.
                qU(i, MyN) = C * Fstar(i, MyN) * A * (Sv(i, MyN) - SvAbove)
                If MySoil.PL < 0 Then MySoil.PL = 0
            Next

            ' Trapezoid sums from the free end: sFu(i) = sFu(i+1) + length·(qU(i) +
            ' qU(i+1))/2·width. Nodes 0.5 apart with qU 60 and 62 and width 0.05 add 1.525.
            sFu(n, MyN) = 0
            For i = n - 1 To 0 Step -1
                dLen = Math.Sqrt((Xi(i) - Xi(i + 1)) ^ 2 + (Zi(i) - Zi(i + 1)) ^ 2)
                sFu(i, MyN) = sFu(i + 1, MyN) + dLen * (qU(i + 1, MyN) + qU(i, MyN)) * bGeo / 2
            Next

            PultGEO(MyN) = sFu(0, MyN)
            ' An FS of 2 turns an ultimate of 10 into an allowable of 5.
            PallGEO(MyN) = PultGEO(MyN) / FS
            FS_GEO(MyN) = FS
        End Sub

        ''' <summary>
        ''' For each reinforcement active in stage MyN, finds the tension it carries across sliding
        ''' surface S and stores the force and crossing on S under the reinforcement's index. It
        ''' also keeps FxMAX and its crossing, and sums the absolute moment (F /
        ''' spacing)·cos(Angle)·(SLP.Y − Zint). Returns 0 when the list is Nothing or SL.SUP_Type is
        ''' 3. An exception ends the loop, and the partial sum is returned. S.SoilRForces and its
        ''' companion arrays need an entry for each reinforcement.
        ''' </summary>
        Public Function SoilReinf_FxFyMXY(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As Generic.List(Of Soil), ByRef MyB As Boring, ByRef SL As SlopeSearch, ByRef SLP As SlopePoint, ByRef Dr_Side As Integer, ByRef P3 As Project3D_Deep, ByRef UseSlopeCodeB As Boolean) As Double
            Dim MomentSum As Double
            Dim Mi As Double
            Dim i As Integer
            Dim iSliceInt, InterVertFace As Integer
            Dim Rall, Rult, Xint, Zint As Double

            If Not DS.SoilReinforcements Is Nothing AndAlso SL.SUP_Type <> 3 Then
                Try
                    Dim Ang, F As Double
                    Dim iInt As Integer
                    For i = 0 To DS.SoilReinforcements.Count - 1
                        If DS.SoilReinforcements(i).XintShearMAX Is Nothing Then
                            ' Allocates the envelope crossing arrays on first use, for stages 0 to
                            ' the stage count.
                            ReDim DS.SoilReinforcements(i).XintShearMAX(DS.GetNumberOfStages)
                            ReDim DS.SoilReinforcements(i).ZintShearMAX(DS.GetNumberOfStages)
                            ReDim DS.SoilReinforcements(i).IintShearMAX(DS.GetNumberOfStages)
                        End If
                        If DS.SoilReinforcements(i).IsActive(MyN) Then
                            iInt = -1
                            F = DS.SoilReinforcements(i).CAP_SoilReinf_Tension(MyN, DS.SoilReinforcements(i), S, MyB, Rall, Rult, Dr_Side, DS.MyInfo.UnitSystem, MySoils, tempUserCode, DS, Xint, Zint, iSliceInt, InterVertFace, iInt, P3, UseSlopeCodeB, SL.SOILREINF_TYPE)
                            S.SoilRForces(i) = F
                            S.SoilRXint(i) = Xint
                            S.SoilRZint(i) = Zint
                            S.SoilRIint(i) = iInt
                            ' FxMAX is updated before the check below, so a force equal to the
                            ' previous maximum also moves the recorded crossing.
                            DS.SoilReinforcements(i).FxMAX(MyN) = Math.Max(F, DS.SoilReinforcements(i).FxMAX(MyN))
                            If F > 0 Then
                                If DS.SoilReinforcements(i).FxMAX(MyN) = F Then
                                    DS.SoilReinforcements(i).XintShearMAX(MyN) = Xint
                                    DS.SoilReinforcements(i).ZintShearMAX(MyN) = Zint
                                    DS.SoilReinforcements(i).IintShearMAX(MyN) = iInt
                                End If
                                F /= DS.SoilReinforcements(i).S
                                Ang = DS.SoilReinforcements(i).Angle * Math.PI / 180
                                ' F 30 with spacing 1.5 is 20 per unit width; with Angle 0, SLP.Y
                                ' 15 and Zint 5, the moment is 200.
                                Mi = F * Math.Cos(Ang) * (SLP.Y - Zint)
                                MomentSum += Math.Abs(Mi)
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
            Return MomentSum
        End Function

        ''' <summary>
        ''' Chooses the pullout factor of safety. By default it is the stage option FS_GEO. With the
        ''' soil code in use, it is the code's skin factor, replaced by the reinforcement
        ''' geotechnical factor when that is enabled, and by its earthquake variant in earthquake
        ''' stages. With UseSlopeCodeB, the slope code's values replace these by the same rules,
        ''' keyed on its UseSoilReinf_FS flag, and that branch is reached only when the soil code is
        ''' in use.
        ''' </summary>
        Public Function Return_FS_GEO(ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByVal UseSlopeCodeB As Boolean) As Double
            Dim FS As Double = DS.Staging(Windex).S(MyN).SoilReinforcementOpts.FS_GEO
            If DS.Staging(Windex).S(MyN).SoilCode_Use Then
                FS = tempUserCode.S(0).F_QskinNails
                If tempUserCode.S(0).UseSoilReinf_FS_GEO Then
                    FS = tempUserCode.S(0).FS_SoilReinforcementGeo
                    If DS.Staging(Windex).S(MyN).EQ_Use Then
                        FS = tempUserCode.S(0).FS_SoilReinforcementGeo_EQ
                    End If
                End If
                If UseSlopeCodeB Then
                    FS = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_QskinNails
                    If MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).UseSoilReinf_FS Then
                        FS = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).FS_SoilReinforcementGeo
                        If DS.Staging(Windex).S(MyN).EQ_Use Then
                            FS = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).FS_SoilReinforcementGeo_EQ
                        End If
                    End If
                End If
            End If
            Return FS
        End Function

        ''' <summary>
        ''' Tension limit at the crossing: the smaller of the geotechnical capacity there and the
        ''' ultimate structural capacity for the stage. With TYP_FORCE 1 it is also capped by the
        ''' allowable geotechnical and structural values. Geo 40, PultSTR 30 and RgeoALL 20 give 30,
        ''' or 20 with TYP_FORCE 1. PultSTR and PallSTR must already be computed for MyN.
        ''' </summary>
        Public Function CAP_SoilReinf_Tension(ByRef MyN As Integer, ByRef SP As SoilReinforcement, ByRef S As SlidingSurface, ByRef MyB As Boring, ByRef RgeoALL As Double, ByRef RgeoULT As Double, ByRef DR_Side As Integer, ByRef MyU As Integer, ByRef MySoils As Generic.List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef Xint As Double, ByRef Yint As Double, ByRef iSliceInt As Integer, ByRef InterVertFaceB As Boolean, ByRef iIntSoilR As Integer, ByRef P3 As Project3D_Deep, ByVal UseSlopeCodeB As Boolean, ByRef TYP_FORCE As Integer) As Double
            Dim T As Double
            iIntSoilR = -1
            T = Math.Min(CAP_SoilReinf_GEO(MyN, SP, S, MyB, RgeoALL, RgeoULT, DR_Side, MyU, MySoils, tempUserCode, DS, Xint, Yint, iSliceInt, InterVertFaceB, iIntSoilR, P3, UseSlopeCodeB), PultSTR(MyN))
            If TYP_FORCE = 1 Then
                T = Math.Min(T, RgeoALL)
                T = Math.Min(T, PallSTR(MyN))
            End If
            Return T
        End Function

        ''' <summary>
        ''' Classifies the bonded part (X1, Z1) to (X2, Z2) against the base of sliding surface S
        ''' and finds where the reinforcement crosses it. Both ends inside the surface span and at
        ''' or above its base give zero. A bonded start at or below the base with the end outside
        ''' the span, or both ends at or below the base, puts full pullout capacity in RgeoALL and
        ''' RgeoULT. Otherwise the capacity comes from the crossing point through ReturnReinfCapTN.
        ''' A bonded start outside the span makes the search segment start at the head.
        ''' </summary>
        Public Function CAP_SoilReinf_GEO(ByRef MyN As Integer, ByRef SP As SoilReinforcement, ByRef S As SlidingSurface, ByRef MyB As Boring, ByRef RgeoALL As Double, ByRef RgeoULT As Double, ByRef DR_Side As Integer, ByRef MyU As Integer, ByRef MySoils As Generic.List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef Xint As Double, ByRef Yint As Double, ByRef iSliceInt As Integer, ByRef InterVertFaceB As Boolean, ByRef iIntSoilR As Integer, ByRef P3 As Project3D_Deep, ByVal UseSlopeCodeB As Boolean) As Double
            Dim Cap As Double
            Dim XX, ZZ As Double
            Dim Ybase1, Ybase2 As Double
            Dim Xa, Za, Xb, Zb As Double
            Dim i, nSlices As Integer
            Dim iFirst, iLast, iStep As Integer
            Dim Intersects As Boolean = False
            Dim FullCapacityB As Boolean = False
            Dim FoundB As Boolean = False
            Dim In1, In2 As Boolean

            iSliceInt = -1
            InterVertFaceB = False
            Xa = SP.X1
            Za = SP.Z1
            Xb = SP.X2
            Zb = SP.Z2
            In1 = S.Y_SlidingSurfaceBase(S, Xa, Ybase1)
            In2 = S.Y_SlidingSurfaceBase(S, Xb, Ybase2)
            If Not In1 Then
                Cap = 0
                Xa = SP.X
                Za = SP.Z
            Else
                If (In1 And In2) AndAlso (Za >= Ybase1 And Zb >= Ybase2) Then
                    Cap = 0
                    RgeoALL = 0
                    RgeoULT = 0
                    Return Cap
                End If
                If (In1 And Not In2) AndAlso Za <= Ybase1 Then
                    Cap = 1
                    RgeoALL = SP.PallGEO(MyN)
                    RgeoULT = SP.PultGEO(MyN)
                    FullCapacityB = True
                    ' The crossing is still searched from the head, so the location outputs are
                    ' filled.
                    Xa = SP.X
                    Za = SP.Z
                ElseIf (In1 And In2) AndAlso (Za <= Ybase1 And Zb <= Ybase2) Then
                    Cap = 1
                    RgeoALL = SP.PallGEO(MyN)
                    RgeoULT = SP.PultGEO(MyN)
                    FullCapacityB = True
                    Xa = SP.X
                    Za = SP.Z
                End If
            End If

            ' nSlices is the highest slice index. The side faces of the end slices are checked
            ' first: the first slice's face only when the surface side is −1 and its top is above
            ' its base, and the last slice's face only for side 1.
            nSlices = S.Slices.GetUpperBound(0)

            'vertical face of the first slice
            If S.Slices(0).ZT1 > S.Slices(0).Zs1 And S.DR_Side = -1 Then
                Intersects = LineSegmentsIntesect(S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).Xs1, S.Slices(0).ZT1, Xa, Za, Xb, Zb, XX, ZZ)
                If Intersects Then
                    Xint = XX
                    Yint = ZZ
                    iSliceInt = 0
                    InterVertFaceB = True
                    FoundB = True
                End If
            End If

            'vertical face of the last slice
            If Not FoundB Then
                If S.Slices(nSlices).ZT2 > S.Slices(nSlices).Zs2 And S.DR_Side = 1 Then
                    Intersects = LineSegmentsIntesect(S.Slices(nSlices).Xs2, S.Slices(nSlices).Zs2, S.Slices(nSlices).Xs2, S.Slices(nSlices).ZT2, Xa, Za, Xb, Zb, XX, ZZ)
                    If Intersects Then
                        Xint = XX
                        Yint = ZZ
                        iSliceInt = nSlices
                        InterVertFaceB = True
                        FoundB = True
                    End If
                End If
            End If

            'slice bases
            If Not FoundB Then
                iFirst = 0
                iLast = nSlices
                iStep = 1
                ' Bases are scanned starting from the side the mass moves toward, so for side 1
                ' the last slice is tried first, and the first crossing found wins.
                If S.DR_Side = 1 Then
                    iFirst = nSlices
                    iLast = 0
                    iStep = -1
                End If
                For i = iFirst To iLast Step iStep
                    Intersects = LineSegmentsIntesect(S.Slices(i).Xs1, S.Slices(i).Zs1, S.Slices(i).Xs2, S.Slices(i).Zs2, Xa, Za, Xb, Zb, XX, ZZ)
                    If Intersects Then
                        Xint = XX
                        Yint = ZZ
                        iSliceInt = i
                        FoundB = True
                        Exit For
                    End If
                Next
                ' When no face or base is crossed the capacity is zero, even in the full-capacity
                ' cases above.
                If Not Intersects Then
                    Cap = 0
                    RgeoALL = 0
                    RgeoULT = 0
                    Return Cap
                End If
            End If

            If Not FullCapacityB Then
                Cap = ReturnReinfCapTN(MyN, DR_Side, Xint, Yint, FullCapacityB, DS.MyInfo, iIntSoilR, DS, SP, P3)
                RgeoULT = Cap
                ' The allowable value uses the factor of safety of wall index 0 for this stage.
                RgeoALL = Cap / Return_FS_GEO(DS, 0, MyN, tempUserCode, UseSlopeCodeB)
            End If
            Return Cap
        End Function

        ''' <summary>
        ''' With NoIntersectFixB, it sums the bonded segments from node 2 onward. Otherwise it
        ''' interpolates the cumulative capacity vaL at the crossing X, which is the resistance on
        ''' the end side. It then caps vaL by the head side, FacingStrength / S + sFu(0) − vaL. For
        ''' example, sFu(0) 10, vaL 6, facing 3 and S 1.5 give min(6, 6) = 6. If the interpolation
        ''' fails, 0 is returned; iIntSoilR receives the node index found.
        ''' </summary>
        Public Function ReturnReinfCapTN(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef Xi1 As Double, ByRef Zi1 As Double, ByRef NoIntersectFixB As Boolean, ByRef MyI As ProjectInformation, ByRef iIntSoilR As Integer, ByRef DS As DesignSection, ByRef MySPT As SoilReinforcement, ByRef P3 As Project3D_Deep) As Double
            Dim i, n As Integer
            Dim Cap As Double
            Dim bGeo As Double
            Dim vaL As Double

            n = MySPT.Xi.GetUpperBound(0)
            bGeo = Return_b_Geo(MySPT, DS, P3)
            ' The effective width is stored back; running Return_b_Geo again on the stored value
            ' gives the same width.
            MySPT.b_Geo = bGeo

            If NoIntersectFixB Then
                For i = 3 To n
                    DL = Math.Sqrt((MySPT.Xi(i) - MySPT.Xi(i - 1)) ^ 2 + (MySPT.Zi(i) - MySPT.Zi(i - 1)) ^ 2)
                    Cap += DL * (MySPT.qU(i - 1, MyN) + MySPT.qU(i, MyN)) * bGeo
                Next
            Else
                n = Xi.GetUpperBound(0)
                If Find_VALatX(MySPT.Xi, MySPT.sFu, MyN, Xi1, vaL, iIntSoilR) Then
                    Dim CapFace As Double = MySPT.FacingStrength / MySPT.S + MySPT.sFu(0, MyN) - vaL
                    Cap = Math.Min(vaL, CapFace)
                End If
            End If
            Return Cap
        End Function

        ''' <summary>
        ''' True when the X ranges of the two bonded parts overlap by more than a point. This one at
        ''' 0 to 5 against r2 at 3 to 8 is True, and r2 at −1 to 6 enclosing it is True. r2 at 5 to
        ''' 8, touching only at 5, is False.
        ''' </summary>
        Public Function ReinforcementR2Overlaps(ByRef r2 As SoilReinforcement) As Boolean
            Dim MaxR2, MinR2, MaxR1, MinR1 As Double
            MaxR2 = Math.Max(r2.X1, r2.X2)
            MinR2 = Math.Min(r2.X1, r2.X2)
            MaxR1 = Math.Max(X1, X2)
            MinR1 = Math.Min(X1, X2)
            If MaxR2 <= MaxR1 And MaxR2 > MinR1 Then
                ReinforcementR2Overlaps = True
            ElseIf MinR2 >= MinR1 And MinR2 < MaxR1 Then
                ReinforcementR2Overlaps = True
            ElseIf MaxR2 < MinR1 Then
                ReinforcementR2Overlaps = False
            ElseIf MinR2 > MaxR1 Then
                ReinforcementR2Overlaps = False
            ElseIf MaxR2 >= MaxR1 And MinR2 < MinR1 Then
                ReinforcementR2Overlaps = True
            Else
                ReinforcementR2Overlaps = False
            End If
        End Function

        ''' <summary>
        ''' Inclusive test of an X value against the bonded part's range.
        ''' </summary>
        Public Function PointXisWithinLimits(ByRef xtest As Double) As Boolean
            If xtest >= Math.Min(X1, X2) And xtest <= Math.Max(X1, X2) Then
                PointXisWithinLimits = True
            Else
                PointXisWithinLimits = False
            End If
        End Function

        ''' <summary>
        ''' Turns a percentage of area lost into a factor that divides the capacity: 20 gives 1 /
        ''' 0.8 = 1.25. At 100 the Double division gives positive infinity rather than reaching the
        ''' Catch.
        ''' </summary>
        Public Shared Function Return_RF_From_Caploss_Percentage(ByRef cap As Double) As Double
            'The percentage of the area lost is translated to a reduction factor
            'on the available area

            Try
                Return 1 / ((100 - cap) / 100)
            Catch ex As Exception
                Return 1
            End Try
        End Function
        ''' <summary>
        ''' Scales FULTstr by the share left after the CapLoss of stage MyN: 15 keeps 85%.
        ''' </summary>
        Public Function CapacityWithLoss(ByRef MyN As Integer, ByRef S As SoilReinforcement, ByRef FULTstr As Double) As Double
            'returns the available capacity of a soil reinforcement
            'reduced by the percentage loss CapLoss(MyN)

            Dim L As Double

            L = 0
            L = CapLoss(MyN)

            Return FULTstr * (1 - L / 100)

        End Function

        Public Function ReturnTlossFromPercentage(ByRef S As SoilReinforcement, ByRef PercentageLoss1 As Double) As Double
            'given a percentage of area loss
            'This function will return the thickness loss of the bar xsection that would result in an area loss
            'of PeRcentageLoss1

            Dim A, B, C As Double
            Dim a2 As Double

            'Percentage loss is translated into
            'a steel strip thickness loss that would result in the final considered available area

            A = Math.Sqrt(4 * C / Math.PI)

            a2 = C * (1 - PercentageLoss1 / 100)
            a2 = Math.Max(a2, 0)

            B = Math.Sqrt(4 * a2 / Math.PI)

            Return 0.5 * (A - B)


        End Function

        Public Function CalculatePercentageLoss(ByRef S As SoilReinforcement, ByRef tLoss As Double) As Double
            'given a  thickness loss tloss
            'Calculate a percentage lost
            'that will scale the available area of the steel strip bar
            'after corrosion

            Dim A As Double

            CalculatePercentageLoss = (1 - A) * 100

        End Function

        ''' <summary>
        ''' Rebuilds the stage envelopes of each reinforcement. Over active stages, Rmax takes the
        ''' largest Fx or FxMAX, Rmin the smallest Fx starting from 0, and each utilization maximum
        ''' records its stage. The stage range comes from the first reinforcement's IsActive, so all
        ''' reinforcements must share that count. DS.STRmax only grows here and is not reset.
        ''' Scratch messages are written for each stage, active or not.
        ''' </summary>
        Public Sub Calculate_Envelopes(ByRef SR As Generic.List(Of SoilReinforcement), ByRef DS As DesignSection, ByRef MyScratch As ScratchWriter)
            Dim i As Integer
            Dim n As Integer
            Dim j As Integer
            Dim k As Integer
            n = SR.Count - 1
            If n >= 0 Then

                For i = 0 To n
                    SR(i).Rmax = 0
                    SR(i).Rmin = 0
                Next

                k = SR(0).IsActive.GetUpperBound(0)
                For i = 0 To n
                    SR(i).StressCheckMax = 0
                    SR(i).StressCheckMaxGEO = 0
                    SR(i).StressCheckMaxSTR = 0
                    SR(i).Rmax = 0
                    SR(i).Rmin = 0
                    For j = 0 To k
                        If SR(i).IsActive(j) Then
                            SR(i).Rmax = Math.Max(SR(i).Rmax, SR(i).Fx(j))
                            SR(i).Rmax = Math.Max(SR(i).Rmax, SR(i).FxMAX(j))
                            SR(i).Rmin = Math.Min(SR(i).Rmin, SR(i).Fx(j))
                            ' Using >= lets a later stage win a tie, so with all-zero checks the
                            ' index is the last active stage; with no active stage, the index
                            ' keeps its earlier value.
                            If SR(i).StressCheck(j) >= SR(i).StressCheckMax Then
                                SR(i).StressCheckMax = Math.Max(SR(i).StressCheckMax, SR(i).StressCheck(j))
                                SR(i).iSTmaxCHK = j

                            End If
                            If SR(i).StressCheckGEO(j) >= SR(i).StressCheckMaxGEO Then
                                SR(i).StressCheckMaxGEO = Math.Max(SR(i).StressCheckMaxGEO, SR(i).StressCheckGEO(j))
                                SR(i).iSTmaxGEO = j

                            End If


                            If SR(i).StressCheckSTR(j) >= SR(i).StressCheckMaxSTR Then
                                SR(i).StressCheckMaxSTR = Math.Max(SR(i).StressCheckMaxSTR, SR(i).StressCheckSTR(j))

                                SR(i).iSTmaxSTR = j
                            End If

                        End If
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG("        Reinforcement " & i & " :")
                        End If

                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG("        Maximum Stress check for stage " & j & ": " & SR(i).StressCheckMax)
                        End If
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG("        Maximum Geotechnical Stress check for stage " & j & ": " & SR(i).StressCheckMaxGEO)
                        End If

                    Next
                    DS.STRmax = Math.Max(DS.STRmax, SR(i).StressCheckMax)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG("        Maximum stress check bending and supports: " & DS.STRmax)
                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Starts the global envelope of each reinforcement from its own stage envelope.
        ''' </summary>
        Public Sub SetInitialGlobalEnvelopes(ByRef S As Generic.List(Of SoilReinforcement))
            Dim i As Integer = 0
            Dim n As Integer
            n = S.Count - 1
            For i = 0 To n
                S(i).SetInitialGlobalEnvelope()
            Next

        End Sub

        Public Sub SetInitialGlobalEnvelope()

            StressCheckMaxGlobal = StressCheckMax
            StressCheckMaxGEOGlobal = StressCheckMaxGEO
            StressCheckMaxSTRGlobal = StressCheckMaxSTR

            RmaxGlobal = Rmax
            RminGlobal = Rmin

        End Sub

        ''' <summary>
        ''' Merges two result sets position by position into W1. W2 must be at least as long, and an
        ''' exception stops the merge silently. Rmin combines by minimum and the others by maximum.
        ''' </summary>
        Public Sub SetGlobalEnvelope(ByRef W1() As SoilReinforcement, ByRef W2() As SoilReinforcement)

            Try
                Dim i As Integer
                For i = 0 To W1.GetUpperBound(0)

                    W1(i).StressCheckMaxGlobal = Math.Max(W1(i).StressCheckMax, W2(i).StressCheckMax)
                    W1(i).StressCheckMaxGEOGlobal = Math.Max(W1(i).StressCheckMaxGEO, W2(i).StressCheckMaxGEO)
                    W1(i).StressCheckMaxSTRGlobal = Math.Max(W1(i).StressCheckMaxSTR, W2(i).StressCheckMaxSTR)

                    W1(i).RmaxGlobal = Math.Max(W1(i).Rmax, W2(i).Rmax)
                    W1(i).RminGlobal = Math.Min(W1(i).Rmin, W2(i).Rmin)

                Next
            Catch ex As Exception

            End Try

        End Sub


        ''' <summary>
        ''' Recomputes the end from the head, total length and angle: head (10, 5), Lfree 1, Lfix 4
        ''' and Angle 0 give (5, 5).
        ''' </summary>
        Public Sub SetEndPoint()
            X2 = X - (Lfree + Lfix) * Math.Cos(Angle * Math.PI / 180)
            Z2 = Z - (Lfree + Lfix) * Math.Sin(Angle * Math.PI / 180)
        End Sub

        ''' <summary>
        ''' Pullout factor F* for a steel strip section, by its SteelStripType, at depth ztop − z1.
        ''' Type 0 goes from 20·D/St at the top to 10·D/St at ZLIM. Type 2 goes from 1.2 +
        ''' log10(Cu), capped at 2, to tan φ. In between, Find_VALinBetweenX interpolates by depth,
        ''' and the deep value holds below ZLIM. Type 1 is 0.4, and other types give 0. ZLIM is 20,
        ''' multiplied by ft_m when the Project3D unit system is above 1. For type 2 with Cu 4, φ
        ''' 30° and depth 10 of 20, F* ≈ (1.80 + 0.577) / 2 ≈ 1.19.
        ''' </summary>
        Public Shared Function Fstar_Calc(ByRef S As SteelStrip, ByRef z1 As Double, ByVal phi As Double, ByRef ztop As Double, ByRef Cu As Double, Optional ByVal isRad As Boolean = False) As Double
            Dim MyL, ZLIM As Double
            Dim y2, y1 As Double
            If isRad = False Then phi = phi * Math.PI / 180
            MyL = ztop - z1

            ZLIM = 20
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                ZLIM = ZLIM * ft_m
            End If


            Select Case S.SteelStripType
                Case 0
                    If MyL < ZLIM Then
                        Fstar_Calc = 20 * (S.R.D / S.St)

                        y2 = 10 * (S.R.D / S.St)
                        y1 = 0
                        Fstar_Calc = Find_VALinBetweenX(MyL, y1, Fstar_Calc, ZLIM, y2)

                    Else
                        Fstar_Calc = 10 * (S.R.D / S.St)
                    End If

                Case 1
                    Fstar_Calc = 0.4
                Case 2
                    If MyL < ZLIM Then
                        Fstar_Calc = 1.2 + Math.Log10(Cu)
                        Fstar_Calc = Math.Min(Fstar_Calc, 2)
                        Fstar_Calc = Math.Min(Fstar_Calc, 2)
                        y2 = Math.Tan(phi)
                        y1 = 0
                        Fstar_Calc = Find_VALinBetweenX(MyL, y1, Fstar_Calc, ZLIM, y2)

                    Else
                        Fstar_Calc = Math.Tan(phi)
                    End If

            End Select

            Return Fstar_Calc
        End Function
        ''' <summary>
        ''' Computes the same F* as Fstar_Calc and records each step, rounded to 3 decimals, in
        ''' MyXML for the calculation report. The length unit label is ft for unit system 1 and m
        ''' otherwise.
        ''' </summary>
        Public Shared Function Fstar_CalcWithCalc(ByRef S As SteelStrip, ByRef z1 As Double, phi As Double, ByRef ztop As Double, ByRef Cu As Double, ByVal isRad As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim MyL, ZLIM As Double
            Dim ys1 As Double
            Dim Und As String
            If isRad = False Then phi = phi * Math.PI / 180

            MyL = ztop - z1
            MyXML.Add_TwoParameterSubtract("m", "", "z", "top", "z", "1", Math.Round(MyL, 3), " depth")

            Und = "m"
            If Project3D.GeneralInfo.UnitSystem = 1 Then Und = "ft"

            ZLIM = 20

            If Project3D.GeneralInfo.UnitSystem > 1 Then
                ZLIM = ZLIM * ft_m
            End If

            Select Case S.SteelStripType
                Case 0
                    If MyL < ZLIM Then
                        ys1 = 20 * (S.R.D / S.St)
                        MyXML.Add_FractionSimple("F*", "calc.top", "20 D", "bar", "", "", "", "S", "t", "", "", Math.Round(ys1, 3), " at top for steel bar grids")

                        Dim y2 As Double
                        y2 = 10 * (S.R.D / S.St)
                        MyXML.Add_FractionSimple("F*", "calc.20ft", "10 D", "bar", "", "", "", "S", "t", "", "", Math.Round(y2, 3), " at 20ft or greater and steel bar grids")

                        Dim y1 As Double = 0
                        ys1 = Find_VALinBetweenX(MyL, y1, ys1, ZLIM, y2)
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F*", "calc", "F*", "calc.top", "-", "d (F*.calc.top - F*.calc.20ft)", "", Math.Round(ZLIM, 3) & Und, "", Math.Round(ys1, 3), " LRFD Fig. 11.10.6.3.2.-1")
                    Else
                        ys1 = 10 * (S.R.D / S.St)
                        MyXML.Add_FractionSimple("F*", "calc", "10 D", "bar", "", "", "", "S", "t", "", "", Math.Round(ys1, 3), " for m 20ft or greater and steel bar grids")
                    End If

                Case 1
                    ys1 = 0.4
                    MyXML.Add_SimpleEqual("F*", "calc", "0.4", " for smooth steel strips")
                Case 2
                    If MyL < ZLIM Then
                        ys1 = 1.2 + Math.Log10(Cu)
                        MyXML.Add_SimpleText("Depth is 20ft or smaller, interpolate betweem top ")
                        MyXML.Add_SimpleEqual("C", "u", Math.Round(Cu, 3), " coefficient of uniformity")

                        MyXML.Add_ThreeParameterAdd("F*", "calc.top", "1.2", "", "", "+", "log(C", "u", "", "", ")", "", "", Math.Round(ys1, 3), " at top and steel strip")
                        If ys1 > 2 Then
                            ys1 = 2
                            MyXML.Add_SimpleEqual("F*", "calc.top", "2", " max. permitted value at top")
                        End If
                        Dim y2 As Double = Math.Tan(phi)
                        MyXML.Add_SimpleEqual("F*", "calc.20ft", "tan(" & GREEK_PHI & ") = " & Math.Round(y2, 3), " for 20ft or greater and steel strips")

                        Dim y1 As Double = 0

                        ys1 = Find_VALinBetweenX(MyL, y1, ys1, ZLIM, y2)
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F*", "calc", "F*", "calc.top", "-", "d (F*.calc.top - F*.calc.20ft)", "", Math.Round(ZLIM, 3) & Und, "", Math.Round(ys1, 3), " LRFD Fig. 11.10.6.3.2.-1")

                    Else
                        ys1 = Math.Tan(phi)
                        MyXML.Add_SimpleEqual(GREEK_PHI, "soil", Math.Round(DEG(phi), 3), " deg")
                        MyXML.Add_SimpleEqual("F*", "calc", "tan(" & GREEK_PHI & ") = " & Math.Round(ys1, 3), " for 20ft or greater and steel strips")
                    End If

            End Select

            Return ys1


        End Function


        ''' <summary>
        ''' F* for geosynthetics is 2/3·tan φ, with φ in degrees unless isRad is set; φ 30° gives
        ''' 0.385.
        ''' </summary>
        Public Shared Function Fstar_Calc(ByVal phi As Double, Optional ByVal isRad As Boolean = False) As Double
            If isRad = False Then phi = phi * Math.PI / 180
            Return 2 * Math.Tan(phi) / 3
        End Function
        ''' <summary>
        ''' Same value as the overload above, also recorded in MyXML.
        ''' </summary>
        Public Shared Function Fstar_CalcWithCalc(ByVal phi As Double, ByVal isRad As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            If isRad = False Then phi = phi * Math.PI / 180
            Fstar_CalcWithCalc = 2 * Math.Tan(phi) / 3
            MyXML.Add_FractionSimple("F*", "calc", "", "2 tan(" & GREEK_PHI & ")", "", "", "", "3", "", "", "", Math.Round(Fstar_CalcWithCalc, 3), " for geogrids and geotextiles")

        End Function

        ''' <summary>
        ''' Structural capacity of SP for stage MyN. For strips it is resistance factor × Fy × area
        ''' × unit factors, with the area reduced by corrosion when the stage examines corrosion.
        ''' For geogrids and geotextiles it is factor × strength × effective width /
        ''' (RF_C·RF_D·RF_I). The result is then scaled by the share of capacity kept when
        ''' UseCapacityLoss is set. A geogrid with ULS 30, width 1, factor 1 and reduction factors
        ''' 2, 4 and 1.4 gives 30 / 11.2 ≈ 2.68.
        ''' </summary>
        Public Function CalculateSTR_OneStage_OneSoilReinf(ByRef MyN As Integer, ByRef SP As SoilReinforcement, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep) As Double

            Dim Lie As Double
            Dim PHI_STR As Double 'structural resistance factor
            Dim cr, RFD, RFI, Rfc, RF_CorLoss As Double

            Lie = Return_b_Geo(SP, DS, P3)

            PHI_STR = Return_PHI_STR(DS, TempUserCode, MyN, P3)

            'RF_I (inventory damage factor), Rfc (credible damage factor +uncertainty factor), RFD (design-durability factor)
            'applied to geosynthetics

            If SP.RF_C(MyN) <= 0 Then
                Rfc = 1
            Else
                Rfc = SP.RF_C(MyN)
            End If


            If SP.RF_D(MyN) <= 0 Then
                RFD = 1
            Else
                RFD = SP.RF_D(MyN)
            End If

            If SP.RF_I(MyN) <= 0 Then '(DIN 1054:2013-02), SoilNaik 2019, EAU2012, GERS2020
                RFI = 1
            Else
                RFI = SP.RF_I(MyN)
            End If

            If SP.CapLoss(MyN) <= 0 Then
                RF_CorLoss = 1
            Else
                ' CapLoss is read here as the percentage lost. For example, 20 keeps 0.8 of the
                ' capacity, and zero or less keeps it all.
                RF_CorLoss = 1 - SP.CapLoss(MyN) / 100
            End If


            CalculateSTR_OneStage_OneSoilReinf = 0

            Select Case SP.Type
                Case 0 'steel strips
                    If DS.Staging(0).S(MyN).SheetPileCorrosionSettings.ExamineCorrosion Then
                        Dim zi As Double = 0
                        With DS.Staging(0).S(MyN).SoilReinforcementOpts
                            If .UseZincProtection Then
                                zi = .ZincDesignLife
                            End If
                        End With
                        ' Corrosion time is the design life less the zinc life when zinc
                        ' protection is used. Lives of 75 and 16 with rate 0.012 give 59 × 0.012 =
                        ' 0.708, which is passed to GetAreaWithLoss.
                        cr = (DS.Staging(0).S(MyN).SheetPileCorrosionSettings.DesignLife - zi) * DS.Staging(0).S(MyN).SheetPileCorrosionSettings.CorrosionRateSoil

                        Dim AvailArea As Double
                        AvailArea = P3.SteelStrips(Index).GetAreaWithLoss(cr)
                        'soil reinforcement capacity with the area reduced by corrosion
                        CalculateSTR_OneStage_OneSoilReinf = PHI_STR * P3.SteelStrips(SP.Index).Fy * AvailArea * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE
                    Else
                        'Check for yielding if corrosion ignored
                        CalculateSTR_OneStage_OneSoilReinf = PHI_STR * P3.SteelStrips(SP.Index).Fy * P3.SteelStrips(SP.Index).GetArea() * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE
                    End If
                Case 1 'geogrids
                    CalculateSTR_OneStage_OneSoilReinf = PHI_STR * P3.GeoGrids(SP.Index).ULS * Lie / (Rfc * RFD * RFI)
                Case 2 'geotextiles
                    CalculateSTR_OneStage_OneSoilReinf = PHI_STR * P3.GeoTextiles(SP.Index).LTS * Lie / (Rfc * RFD * RFI)

            End Select
            ' The loss applies only when UseCapacityLoss is set for this stage, independently of
            ' the corrosion reduction above.
            If SP.UseCapacityLoss(MyN) Then CalculateSTR_OneStage_OneSoilReinf = CalculateSTR_OneStage_OneSoilReinf * RF_CorLoss


        End Function

        ''' <summary>
        ''' Recomputes the structural capacity for stages 0 to the stage count. For each stage the
        ''' code case is refreshed for that stage and its slope code case is copied into a local
        ''' code. PultSTR and PallSTR are then set to the same value. PultSTR must already be sized,
        ''' which SetSoilReinfElements ensures.
        ''' </summary>
        Public Sub CalculateSTR_AllStages_OneSoilReinf(ByRef DS As DesignSection, SP As SoilReinforcement, ByVal tempUserCode As General_SoilCode, ByRef UserSoilCase1 As Integer, ByRef P3 As Project3D_Deep)
            Dim TempUserCodeGeo As General_SoilCode
            Dim tempBIoMSE As Boolean
            Dim Stage As Integer
            TempUserCodeGeo = New General_SoilCode(0)
            Dim nstages As Integer


            ' Clears the code's cases before the stage loop refills them through
            ' Return_TempUserCode.
            tempUserCode.ResetCases(0)
            nstages = DS.GetNumberOfStages()

            For Stage = 0 To nstages
                DS.Return_TempUserCode(Stage, UserSoilCase1, tempUserCode)
                TempUserCodeGeo.S(0) = ReturnSlopeCodeCase(Stage, tempUserCode, UserSoilCase1, DS, DS.SlopeSR(0), tempBIoMSE)

                SP.PultSTR(Stage) = CalculateSTR_OneStage_OneSoilReinf(Stage, SP, DS, TempUserCodeGeo, P3)
                SP.PallSTR(Stage) = SP.PultSTR(Stage)

            Next

        End Sub
        ''' <summary>
        ''' Applies the single-reinforcement version to every reinforcement in the section.
        ''' </summary>
        Public Sub CalculateSTR_AllStages_AllSoilReinfs(ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef UserSoilCase1 As Integer, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            For i = 0 To DS.SoilReinforcements.Count - 1
                CalculateSTR_AllStages_OneSoilReinf(DS, DS.SoilReinforcements(i), TempUserCode, UserSoilCase1, P3)
            Next
        End Sub
        ''' <summary>
        ''' Effective width per unit spacing. For example, a width of 0.05 with S 0.75 gives 0.05,
        ''' and a width of 0 gives 0.75. Strips take the width from their section, others from
        ''' b_Geo. Types outside 0 to 2 return 0.
        ''' </summary>
        Public Function Return_b_Geo(ByRef MySPT As SoilReinforcement, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Double
            Select Case MySPT.Type
                Case 0 'Strips Soil Reinforcement
                    ' Strip width is the section width converted by ConvDX.
                    Return_b_Geo = P3.SteelStrips(MySPT.Index).b * DS.ProjectInfo.ConvDX
                    Return_b_Geo = Math.Min(Return_b_Geo, MySPT.S)
                    If Return_b_Geo = 0 Then Return_b_Geo = MySPT.S

                Case 1, 2 'Geotextiles and Georeinforcement
                    If Not MySPT.IsContinuous Then
                        Return_b_Geo = Math.Min(MySPT.b_Geo, MySPT.S)

                        If Return_b_Geo = 0 Then
                            Return_b_Geo = MySPT.S
                        End If
                    Else
                        Return_b_Geo = MySPT.S
                    End If
            End Select


        End Function

        ''' <summary>
        ''' Converts lengths by U.L, and facing strength and custom capacities by U.F, optionally
        ''' rounding to U.rL and U.rF decimals. Angle, b_Geo, A and C are left unchanged. A missing
        ''' IsActive array skips the per-stage part.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Dim i As Integer
            Dim n As Integer
            X *= U.L
            Z *= U.L
            X1 *= U.L
            Z1 *= U.L
            X2 *= U.L
            Z2 *= U.L


            Lfree *= U.L
            Lfix *= U.L
            DL *= U.L
            S *= U.L
            FacingStrength *= U.F
            Try
                n = IsActive.GetUpperBound(0)
                For i = 0 To n
                    CustomCap(i) *= U.F
                Next
            Catch ex As Exception

            End Try

            If DoRound Then
                X = Math.Round(X, U.rL)
                Z = Math.Round(Z, U.rL)
                X1 = Math.Round(X1, U.rL)
                Z1 = Math.Round(Z1, U.rL)
                X2 = Math.Round(X2, U.rL)
                Z2 = Math.Round(Z2, U.rL)
                Lfree = Math.Round(Lfree, U.rL)
                Lfix = Math.Round(Lfix, U.rL)
                DL = Math.Round(DL, U.rL)
                S = Math.Round(S, U.rL)

                Try
                    For i = 0 To n
                        CustomCap(i) = Math.Round(CustomCap(i), U.rF)
                    Next
                Catch ex As Exception

                End Try

            End If


        End Sub

        ''' <summary>
        ''' Returns the structural resistance factor (or factor of safety) of the soil reinforcement for stage MyN
        ''' </summary>
        Public Function Return_PHI_STR(ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Double

            Return_PHI_STR = 1
            ' The code path uses factors of safety chosen by type and by static or earthquake
            ' stage. Otherwise strips take the tieback structural factor from the stage, using
            ' IsPermanent and the strip's Fy, and geosynthetics take the stage's MSE factor. Types
            ' outside 0 to 2 return 1.
            If TempUserCode.S(0).UseSoilReinf_FS Then 'use  FS
                Select Case Type
                    Case 0 'strips

                        If Not P3.SteelStrips(Index).Is_SteelGrid Then 'steel strips
                            If DS.Staging(0).S(MyN).EQ_Use = False Then
                                Return_PHI_STR = TempUserCode.S(0).FS_SteelStrip_Static
                            Else
                                Return_PHI_STR = TempUserCode.S(0).FS_SteelStrip_Eq
                            End If
                        Else
                            If DS.Staging(0).S(MyN).EQ_Use = False Then
                                Return_PHI_STR = TempUserCode.S(0).FS_SteelGrid_Static
                            Else
                                Return_PHI_STR = TempUserCode.S(0).FS_SteelGrid_Eq
                            End If
                        End If

                    Case 1, 2 'geosynthetics
                        If DS.Staging(0).S(MyN).EQ_Use = False Then
                            Return_PHI_STR = TempUserCode.S(0).FS_Geosynthetics_Static
                        Else
                            Return_PHI_STR = TempUserCode.S(0).FS_Geosynthetics_Eq
                        End If
                End Select
            Else

                Select Case Type
                    Case 0 'strips
                        Return_PHI_STR = MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeULT).Rtb
                        Return_PHI_STR = DS.Staging(0).S(MyN).ReturnTiebackSTRfactor(IsPermanent, MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), 1, P3.SteelStrips(Index).Fy, DS.ProjectInfo)
                    Case 1, 2 'geosynthetics
                        Return_PHI_STR = DS.Staging(0).S(MyN).PHI_MSE_REINF_STR
                End Select
            End If

        End Function

    End Class

    ''' <summary>
    ''' Holds stage-wide reinforcement options with defaults, cloning and XML persistence; Mode
    ''' records where an instance is used.
    ''' </summary>
    Public Class SoilReinforcementStageParameters

        Public Mode As Integer 'accessed in stageS(MyN) option class as instance of globe
        Public Const MODE_STAGE_OPT As Integer = 0 'accessed in StageClass
        Public Const MODE_SOIL_REINF As Integer = 1 'accessed in soil reinforcement dialog (main, shared, option)

        Public nDIV As Double
        Public DL As Double
        Public A As Double
        Public IsPermanent As Boolean
        Public IncludeCohesion As Boolean
        Public AdhesionF As Double
        Public C As Double
        Public CustomCap As Double
        Public CapLoss As Double
        Public RF_I As Double
        Public RF_C As Double
        Public RF_D As Double
        Public UseCapacityLoss As Boolean
        Public UseCustomCap As Boolean


        Public FS_GEO As Double
        Public UseForceFromSimplifiedAnalysis As Boolean
        Public UseZincProtection As Boolean
        Public ZincDesignLife As Double
        'Calculation Options
        Public STIFFNESS_PRESS_OPTION As Integer
        Public Const STIFFNESS_PRESSURES_ALLEN_ZB As Integer = 0
        Public Const STIFFNESS_PRESSURES_ALLEN_ORIGINAL As Integer = 1

        ''' <summary>
        ''' Flags default to False, and CustomCap and CapLoss default to 0.
        ''' </summary>
        Public Sub New()
            Mode = 0
            nDIV = 10
            DL = 1
            A = 2
            AdhesionF = 0.0
            C = 2
            RF_I = 1.4 'Naik et al 2019
            RF_C = 1.4
            RF_D = 1.7 'Naik et al 2019
            FS_GEO = 2
            ZincDesignLife = 16
            STIFFNESS_PRESS_OPTION = STIFFNESS_PRESSURES_ALLEN_ZB
        End Sub

        ''' <summary>
        ''' All fields are value types, so the clone does not share state with the original.
        ''' </summary>
        Public Function Clone() As SoilReinforcementStageParameters
            Return New SoilReinforcementStageParameters With {.Mode = Mode,
                .nDIV = nDIV,
                .DL = DL,
                .A = A,
                .IsPermanent = IsPermanent,
                .IncludeCohesion = IncludeCohesion,
                .AdhesionF = AdhesionF,
                .C = C,
                .CustomCap = CustomCap,
                .CapLoss = CapLoss,
                .RF_I = RF_I,
                .RF_C = RF_C,
                .RF_D = RF_D,
                .UseCapacityLoss = UseCapacityLoss,
                .UseCustomCap = UseCustomCap,
                .FS_GEO = FS_GEO,
                .UseForceFromSimplifiedAnalysis = UseForceFromSimplifiedAnalysis,
               .UseZincProtection = UseZincProtection,
                .ZincDesignLife = ZincDesignLife,
                .STIFFNESS_PRESS_OPTION = STIFFNESS_PRESS_OPTION}

        End Function

        ''' <summary>
        ''' Writes each field as a child element under GENNAME, with ID as an attribute; ReadXML
        ''' matches by name, so order does not matter.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByVal ID As String, Optional GENNAME As String = "SoilReinforcementStageParameters")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Mode", Mode)
            w.WriteElementString("nDIV", nDIV)
            w.WriteElementString("DL", DL)
            w.WriteElementString("A", A)
            w.WriteElementString("IsPermanent", IsPermanent)
            w.WriteElementString("IncludeCohesion", IncludeCohesion)
            w.WriteElementString("AdhesionF", AdhesionF)
            w.WriteElementString("C", C)
            w.WriteElementString("CustomCap", CustomCap)
            w.WriteElementString("CapLoss", CapLoss)
            w.WriteElementString("RF_I", RF_I)
            w.WriteElementString("RF_C", RF_C)
            w.WriteElementString("RF_D", RF_D)
            w.WriteElementString("UseCapacityLoss", UseCapacityLoss)
            w.WriteElementString("UseCustomCap", UseCustomCap)
            w.WriteElementString("FS_GEO", FS_GEO)
            w.WriteElementString("UseForceFromSimplifiedAnalysis", UseForceFromSimplifiedAnalysis)
            w.WriteElementString("ZincDesignLife", ZincDesignLife)
            w.WriteElementString("UseZincProtection", UseZincProtection)
            w.WriteElementString("STIFFNESS_PRESS_OPTION", STIFFNESS_PRESS_OPTION)


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Unknown elements fall to Case Else and are ignored; missing ones keep the constructor
        ''' defaults when read into a fresh instance.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xmlN As Xml.XmlNode In wn

                Select Case xmlN.LocalName
                    Case "Mode" : Mode = CInt(xmlN.InnerText)
                    Case "nDIV" : nDIV = CDbl(xmlN.InnerText)
                    Case "DL" : DL = CDbl(xmlN.InnerText)
                    Case "A" : A = CDbl(xmlN.InnerText)
                    Case "IsPermanent" : IsPermanent = CBool(xmlN.InnerText)
                    Case "IncludeCohesion" : IncludeCohesion = CBool(xmlN.InnerText)
                    Case "AdhesionF" : AdhesionF = CDbl(xmlN.InnerText)
                    Case "C" : C = CDbl(xmlN.InnerText)
                    Case "CustomCap" : CustomCap = CDbl(xmlN.InnerText)
                    Case "CapLoss" : CapLoss = CDbl(xmlN.InnerText)

                    Case "RF_I" : RF_I = CDbl(xmlN.InnerText)
                    Case "RF_C" : RF_C = CDbl(xmlN.InnerText)
                    Case "RF_D" : RF_D = CDbl(xmlN.InnerText)

                    Case "UseCapacityLoss" : UseCapacityLoss = CBool(xmlN.InnerText)
                    Case "UseCustomCap" : UseCustomCap = CBool(xmlN.InnerText)
                    Case "FS_GEO" : FS_GEO = CDbl(xmlN.InnerText)
                    Case "UseForceFromSimplifiedAnalysis" : UseForceFromSimplifiedAnalysis = CBool(xmlN.InnerText)
                    Case "ZincDesignLife" : ZincDesignLife = CDbl(xmlN.InnerText)
                    Case "UseZincProtection" : UseZincProtection = CBool(xmlN.InnerText)
                    Case "STIFFNESS_PRESS_OPTION" : STIFFNESS_PRESS_OPTION = CInt(xmlN.InnerText)
                    Case Else

                End Select

            Next
        End Sub


    End Class

    ''' <summary>
    ''' Per-node results of one reinforcement for one stage, held as one-dimensional arrays, plus
    ''' stage scalars. ConnectionStrengthDES starts at −1 and Tsimple at −0.01.
    ''' </summary>
    Public Class SoilReinforcementStageResult
        Public ConnectionStrengthDES As Double
        Public Fq() As Double
        Public Le() As Double
        Public qU() As Double
        Public fr() As Double
        Public coh() As Double
        Public sFu() As Double
        Public Cu() As Double
        Public TmaxSTR() As Double
        Public Fstar() As Double
        Public Xi() As Double
        Public Zi() As Double
        Public Sv() As Double
        Public Qy() As Double
        Public QLy() As Double
        Public Linteresect As Double 'one for all elements
        Public Tsimple As Double
        Public Jstiffness As Double 'FE based
        Public eStrain As Double
        Public TmaxFE As Double
        Public MobLE() As Double
        Public MobLEmax As Double

        Public Sub New()
            ConnectionStrengthDES = -1
            Tsimple = -0.01
            Jstiffness = 0
            eStrain = 0
            TmaxFE = 0
            MobLEmax = 0
        End Sub

        ''' <summary>
        ''' Allocates fresh zeroed arrays for nodes 0 to n; only MobLE keeps its existing entries.
        ''' </summary>
        Public Sub Resize(ByRef n As Integer)

            ReDim Fq(n)
            ReDim Le(n)
            ReDim qU(n)

            ReDim fr(n)
            ReDim coh(n)

            ReDim sFu(n)
            ReDim Cu(n)
            ReDim TmaxSTR(n)
            ReDim Fstar(n)
            ReDim Xi(n)
            ReDim Zi(n)


            ReDim Sv(n)

            ReDim Qy(n)
            ReDim QLy(n)
            ReDim Preserve MobLE(n)

        End Sub

        ''' <summary>
        ''' Returns 0 when Fstar has not been allocated.
        ''' </summary>
        Public Function ReturnFstarMax() As Double
            If Fstar Is Nothing Then
                Return 0
            Else
                Return Array_FindMax(Fstar)
            End If
        End Function
        Public Function ReturnFstarMin() As Double
            If Fstar Is Nothing Then
                Return 0
            Else
                Return Array_FindMin(Fstar, 2)
            End If
        End Function
        ''' <summary>
        ''' Capacity at crossing X Xi1. With NoIntersectFixB it returns the full cumulative capacity
        ''' sFu(0) when there are at least four nodes, and otherwise 0. Else vaL is interpolated at
        ''' the crossing and the side is chosen by direction. When Xi(0) ≥ the last node's X,
        ''' DR_Side ≤ 0 returns vaL and DR_Side &gt; 0 returns sFu(0) − vaL; the other direction
        ''' swaps these. With ExamineInternal it returns the smaller of the two, or 0 for the first
        ''' direction with DR_Side &gt; 0. For example, sFu(0) 10 and vaL 6 give 6, 4 or 4.
        ''' </summary>
        Public Function ReturnIntersectionGeoCap(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef Xi1 As Double, ByRef Zi1 As Double, ByRef NoIntersectFixB As Boolean, ByRef MyI As ProjectInformation, ByRef iIntNail As Double, ByVal ExamineInternal As Boolean) As Double
            Dim i As Integer
            Dim dimLbmax As Integer

            dimLbmax = Xi.GetUpperBound(0)


            If NoIntersectFixB Then
                'Fix rupture alternative
                For i = 3 To dimLbmax
                    ReturnIntersectionGeoCap = sFu(0)
                Next

            Else
                dimLbmax = Xi.GetUpperBound(0)

                Dim vaL As Double = 0
                Dim YminWithCohesion As Double = 0
                'Find VAL at the intersection of the rupture circle
                Dim iRES As Boolean

                ' The result stays 0 when the interpolation fails or the node index is negative.
                iRES = Find_VALatX(Xi, sFu, Xi1, vaL, iIntNail)
                If iRES = True AndAlso Not iIntNail < 0 Then
                    If Not ExamineInternal Then
                        If Xi(0) >= Xi(dimLbmax) Then
                            'Direction is right
                            If DR_Side <= 0 Then
                                ReturnIntersectionGeoCap = vaL
                            Else
                                ReturnIntersectionGeoCap = sFu(0) - vaL
                            End If
                        Else
                            'Direction is left
                            If DR_Side <= 0 Then
                                ReturnIntersectionGeoCap = sFu(0) - vaL
                            Else
                                ReturnIntersectionGeoCap = vaL
                            End If

                        End If

                    Else
                        'Calculate internal capacity considering the pullout cap
                        If Xi(0) >= Xi(dimLbmax) Then
                            'Direction is right
                            If DR_Side <= 0 Then
                                ReturnIntersectionGeoCap = Math.Min(vaL, YminWithCohesion + sFu(0) - vaL)
                            End If
                        Else
                            'Direction is left
                            ReturnIntersectionGeoCap = Math.Min(vaL, YminWithCohesion + sFu(0) - vaL)
                        End If

                    End If

                End If
            End If

        End Function


    End Class
    ''' <summary>
    ''' Pressure coefficient profile that starts at a top factor times Ko at the surface, varies
    ''' linearly to a factor times Ka at DepthToKa, and stays constant below. The constants choose
    ''' between this Ko-to-Ka profile and one that uses Ka at both ends.
    ''' </summary>
    Public Class MSEcoherentMethodPressureEnvelope
        Public TopFactorOnKo As Double 'top factor on Ko (ie pressures from static at soil surface)
        Public DepthToKa As Double 'depth to Ka
        Public FactorOnKa As Double 'factor on Ka at depth to Ka

        Public Const MSE_CoherentKoKa As Integer = 0
        Public Const MSE_CoherentKaOnlyAASHTO As Integer = 1

        Public Sub New()
            TopFactorOnKo = 2.5
            DepthToKa = 20
            FactorOnKa = 1.2

        End Sub


        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "MSEcoherentMethodPressureEnvelope")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TopFactorOnKo", TopFactorOnKo)
            w.WriteElementString("DepthToKa", DepthToKa)
            w.WriteElementString("FactorOnKa", FactorOnKa)
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xmlN As Xml.XmlNode In wn

                Select Case xmlN.LocalName
                    Case "TopFactorOnKo" : TopFactorOnKo = CDbl(xmlN.InnerText)
                    Case "DepthToKa" : DepthToKa = CDbl(xmlN.InnerText)
                    Case "FactorOnKa" : FactorOnKa = CDbl(xmlN.InnerText)

                End Select


            Next
        End Sub

        ''' <summary>
        ''' With the defaults, Ko 0.5 and Ka 0.3 at depth 5 give m = 0.75, a top value of 1.25 and a
        ''' deep value of 0.36, so 0.36 + 0.75 × 0.89 = 1.0275.
        ''' </summary>
        Public Function ReturnFromDepth(ByRef depth As Double, ByRef Ko As Double, ByRef Ka As Double) As Double
            'returns the pressure coefficient at depth

            If depth <= 0 Then
                'based on K0
                Return Me.TopFactorOnKo * Ko
            ElseIf depth >= Me.DepthToKa Then
                'based on axKa
                Return Me.FactorOnKa * Ka
            Else

                Dim m As Double
                'linear interpolation between the top and the reference depth
                m = 1 - depth / Me.DepthToKa
                Return Me.FactorOnKa * Ka + m * (Me.TopFactorOnKo * Ko - Me.FactorOnKa * Ka)

            End If

        End Function
        ''' <summary>
        ''' Same profile, with each step recorded in MyXML; method 1 scales Ka at the top instead of
        ''' Ko. With the defaults, Ka 0.3 at depth 5 gives 0.36 + 0.75 × 1.3 × 0.3 = 0.6525. Unknown
        ''' methods return 0.
        ''' </summary>
        Public Function ReturnFromDepth(ByRef depth As Double, ByRef Ko As Double, ByRef Ka As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyMethod As Integer, ByRef UnitL As String) As Double
            'returns the pressure coefficient at depth

            Select Case MyMethod

                Case Is = MSE_CoherentKoKa

                    MyXML.Add_SimpleText("Coherent pressures interpolated between Ko at top and Ka based which is more conservative vs. traditional AASHTO approach.")

                    If depth <= 0 Then
                        'based on K0
                        Dim Kr As Double
                        Kr = Me.TopFactorOnKo * Ko
                        MyXML.Add_TwoParameterMultiply("K", "r", "Top factor on m", "k.top", "K", "o", Math.Round(Kr, 3), " at zero depth", Math.Round(Me.TopFactorOnKo, 3), Math.Round(Ko, 3))

                        Return Kr
                    Else

                        MyXML.Add_SimpleEqual("Depth", "ref", Math.Round(Me.DepthToKa, 3) & UnitL, " reference depth")
                        If depth >= Me.DepthToKa Then
                            'based on axKa
                            Dim Kr As Double
                            Kr = Me.FactorOnKa * Ka
                            MyXML.Add_TwoParameterMultiply("K", "r", "Factor on m", "k.a", "K", "a", Math.Round(Kr, 3), " at zero depth below ref.", Math.Round(Me.FactorOnKa, 3), Math.Round(Ka, 3))
                            Return Kr
                        Else

                            Dim m As Double
                            m = 1 - depth / Me.DepthToKa

                            MyXML.Add_OneParameterMergeTwoParameterFraction("m", "1", "1", "", "-", "Depth", "", "Depth", "ref", Math.Round(m, 3), " down to reference depth.")
                            Dim Kr As Double
                            'linear interpolation between the top and the reference depth
                            Kr = Me.FactorOnKa * Ka + m * (Me.TopFactorOnKo * Ko - Me.FactorOnKa * Ka)
                            MyXML.Add_SimpleEqual("m", "k.top", Math.Round(Me.TopFactorOnKo, 3), " kr pressure factor at zero depth on Ko")
                            MyXML.Add_SimpleEqual("m", "k.a", Math.Round(Me.FactorOnKa, 3), " kr pressure factor at and below reference depth on Ka")
                            MyXML.Add_FiveParameterAdd("K", "r", "Ka m", "k.a", "", "+", "(m", "k.top", "", "", "K", "o", "", "-", "m", "k.a", "", "", "Ka)", "", "", Math.Round(Kr, 3), "")
                            Return Kr
                        End If
                    End If

                Case Is = MSE_CoherentKaOnlyAASHTO


                    MyXML.Add_SimpleText("Coherent pressures interpolated between Ka x mK.top at top and Ka x mka below reference depth (AASHTO)")


                    If depth <= 0 Then
                        Dim Kr As Double
                        Kr = Me.TopFactorOnKo * Ka
                        MyXML.Add_TwoParameterMultiply("K", "r", "Top factor on m", "k.top", "K", "a", Math.Round(Kr, 3), " at zero depth", Math.Round(Me.TopFactorOnKo, 3), Math.Round(Ka, 3))

                        Return Kr
                    Else

                        MyXML.Add_SimpleEqual("Depth", "ref", Math.Round(Me.DepthToKa, 3) & UnitL, " reference depth")
                        If depth >= Me.DepthToKa Then
                            'based on axKa
                            Dim Kr As Double
                            Kr = Me.FactorOnKa * Ka
                            MyXML.Add_TwoParameterMultiply("K", "r", "Factor on m", "k.a", "K", "a", Math.Round(Kr, 3), " at zero depth below ref.", Math.Round(Me.FactorOnKa, 3), Math.Round(Ka, 3))
                            Return Kr
                        Else

                            Dim m As Double
                            m = 1 - depth / Me.DepthToKa

                            MyXML.Add_OneParameterMergeTwoParameterFraction("m", "1", "1", "", "-", "Depth", "", "Depth", "ref", Math.Round(m, 3), " down to reference depth.")
                            Dim Kr As Double
                            'linear interpolation between the top and the reference depth
                            Kr = Me.FactorOnKa * Ka + m * (Me.TopFactorOnKo - Me.FactorOnKa) * Ka

                            MyXML.Add_SimpleEqual("m", "k.top", Math.Round(Me.TopFactorOnKo, 3), " kr pressure factor at zero depth on Ka")
                            MyXML.Add_SimpleEqual("m", "k.a", Math.Round(Me.FactorOnKa, 3), " kr pressure factor at and below reference depth on Ka")

                            MyXML.Add_FiveParameterAdd("K", "r", "Ka m", "k.a", "", "+", "Ka m", "1", "", "", "(m", "k.top", "", "-", "m", "k.a", "", "", ")", "", "", Math.Round(Kr, 3), "")
                            Return Kr
                        End If

                    End If


            End Select


            Return 0

        End Function

        Public Function Clone() As MSEcoherentMethodPressureEnvelope
            Return New MSEcoherentMethodPressureEnvelope With {.TopFactorOnKo = Me.TopFactorOnKo, .DepthToKa = Me.DepthToKa, .FactorOnKa = Me.FactorOnKa}
        End Function

        ''' <summary>
        ''' Only DepthToKa is a length; the two factors are ratios and stay as they are.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            DepthToKa *= U.L

            If DoRound Then
                DepthToKa = Math.Round(DepthToKa, U.rL)
            End If

        End Sub
    End Class


End Module
