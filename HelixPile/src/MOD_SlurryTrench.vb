' Holds the settings and per-depth results of stability checks for slurry-supported trench panels,
' and computes their factors of safety. A SlurryCombination gets its values from
' ResetSlurryCombination, from text (FromString / OpenCombsFromString) or from XML (ReadXML /
' ReadXMLarray). SetTrenchElevations then lays out the node elevations and sizes every result
' array. AnalyzeTrenchStabilityT runs either PanelStability, a wedge solved in closed form, or
' PanelStabilitySlopeSolution, a wedge built from SlidingSurface slices, chosen by the custom line
' mode. Both routines walk the depth nodes from the top down and sweep trial wedge angles at each
' node, keeping the smallest factors of safety with their force components. The text and XML
' writers and readers rely on a fixed field order or fixed element names, so each writer and its
' reader must change together.
Imports System.Drawing.Printing
Imports System.Xml
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.MOD_SoilCodes

''' <summary>
''' Module-wide state lives in nSlurryCombs and SLcomb at the end of the module. The array overload
''' of AnalyzeTrenchStabilityT writes its results into SLcomb, and ResetSlurryCombination sets
''' nSlurryCombs to zero.
''' </summary>
Module MOD_SlurryTrench
    Public EnableTrench As Boolean = False
    Public CurrentSLcomb As Integer = 0

    ''' <summary>
    ''' One trench panel case: geometry, slurry and water adjustments, search options, and the
    ''' per-depth results filled by the analysis. Several members take the combination to work on as
    ''' a ByRef argument instead of using Me, so they can be called on any instance to act on
    ''' another.
    ''' </summary>
    Public Class SlurryCombination
        Public name As String
        ''' <summary>
        ''' Number of depth divisions. EL and every result array get nD + 1 entries, with index 0 at
        ''' the ground surface. Both AnalyzeTrenchStabilityT overloads overwrite nD with Dtrench /
        ''' MyMesh before analysing.
        ''' </summary>
        Public nD As Integer = 25
        Public IsActive As Boolean
        Public DSindex As Integer
        Public MyStage As Integer
        Public Windex As Integer
        ''' <summary>
        ''' Target height of one depth division. The analysis divides Dtrench by it to get nD, and a
        ''' value of 0 is replaced by 1 first so the division cannot fail.
        ''' </summary>
        Public MyMesh As Double = 2.0#
        Public MyColor As System.Drawing.Color = System.Drawing.Color.Black
        ''' <summary>
        ''' PanelStabilitySlopeSolution uses this elevation as the search centre height and as the
        ''' reference for the slurry surface, Top - (Dslurry + svDslurry).
        ''' </summary>
        Public Top As Double = 0.0#
        Public SlurryEL As Double
        ''' <summary>
        ''' Used only by PrintSlurryCombinations, as depth to groundwater EL(0) - WaterEL. The
        ''' analysis routines take the water level from MODwater.Water_EL instead.
        ''' </summary>
        Public WaterEL As Double
        ''' <summary>
        ''' X is the station where the ground surface and water level are sampled.
        ''' PanelStabilitySlopeSolution loads slices over the strip from Y - Ls/2 to Y + Ls/2.
        ''' </summary>
        Public X, Y As Double
        Public SLcombIsCalculated As Boolean = False
        Public IncludeFluidFriction As Boolean = False
        Public BoringN As Integer
        ''' <summary>
        ''' svf is added in degrees to each friction angle. svc adds to cohesion, svG to soil unit
        ''' weight and svGSL to slurry unit weight, svW is subtracted from the water elevation, and
        ''' svDslurry is added to Dslurry. For soil layers, svf, svc and svG mostly apply where the
        ''' soil has UseInVariation set.
        ''' </summary>
        Public svf As Double
        Public svc As Double
        Public svW As Double
        Public svG As Double
        Public svGSL As Double
        Public svDslurry As Double
        ''' <summary>
        ''' Trench depth below the ground at X. The bottom node EL(nD) is set to EL(0) - Dtrench.
        ''' </summary>
        Public Dtrench As Double
        ''' <summary>
        ''' Depth of the slurry surface below the top. A negative value puts the slurry above the
        ''' ground, and PanelStability then switches to the trapezoidal slurry force formula.
        ''' </summary>
        Public Dslurry As Double
        Public Gsl As Double
        Public SideCRed As Double
        ''' <summary>
        ''' Uniform surcharge pressure on the ground behind the panel. It is ignored in favour of
        ''' the custom path when UseCustomQ is set, and then Qindex is what PrintSlurryCombinations
        ''' shows.
        ''' </summary>
        Public q As Double
        Public Qindex As Integer
        Public UseCustomQ As Boolean
        ''' <summary>
        ''' Panel length. Every wedge force is multiplied by it. The array analysis also passes it
        ''' as LSlim, the depth below which effective stress is held constant.
        ''' </summary>
        Public Ls As Double = 5.0#
        Public W As Double = 1.0#
        Public GelStrength As Double
        Public UseIncreaseInC_Gel As Boolean
        Public IntelligentSearch As Boolean
        ''' <summary>
        ''' Degrees subtracted below, and added above, the previous node's critical angles to bound
        ''' the next angle sweep when IntelligentSearch is on.
        ''' </summary>
        Public StartAminus As Double
        Public StartAplus As Double
        ''' <summary>
        ''' When True, FSsimpleWedge holds the active-pressure ratio Pf / (RREW + Pwh) instead of
        ''' the minimum base-only wedge factor, and Results2D is filled.
        ''' </summary>
        Public UseActive2D As Boolean
        ''' <summary>
        ''' With UseActive2D, switches the 2D ratio to (Pf - Pwh) / RREW, so water force is taken
        ''' off the slurry force instead of being added to the driving side.
        ''' </summary>
        Public UseFSNoWater As Boolean = False
        Public UseVerticalSlices As Boolean = False
        ''' <summary>
        ''' Percent reduction of side cohesion: the analysis uses ULred = 1 - Cred / 100. The
        ''' default 33.3 gives 0.667.
        ''' </summary>
        Public Cred As Double
        Public Print2D_Detailed As Boolean = True
        Public Print3D_Detailed As Boolean = True
        Public PrintFS_Enlarged As Boolean = True
        Public PrintTH_Enlarged As Boolean = True

        ''' <summary>
        ''' Node elevations, running from the ground (index 0) down to the trench bottom (index nD)
        ''' at equal spacing.
        ''' </summary>
        Public EL() As Double
        Public cCalc() As Double
        Public dPerm() As Double
        ''' <summary>
        ''' Minimum 3D factor of safety at each node. Entries start at 1000, so a node not reached
        ''' keeps 1000, and index 0 is set to 0 when the analysis ends.
        ''' </summary>
        Public FSpanel() As Double
        ''' <summary>
        ''' Per-node 2D value: the minimum base-only wedge factor, or the active-pressure ratio when
        ''' UseActive2D is set. Index 0 is set to 0 when the analysis ends.
        ''' </summary>
        Public FSsimpleWedge() As Double
        ''' <summary>
        ''' Angles (degrees) of the governing 3D wedge (ThetaPanel) and of the governing base-only
        ''' wedge (ThetaPanel2) at each node. Both start at 45.
        ''' </summary>
        Public ThetaPanel(), ThetaPanel2() As Double
        ''' <summary>
        ''' Comma-separated report text, one line per node. Each is reset to a single space before
        ''' analysis and gets a leading blank line when the analysis finishes.
        ''' </summary>
        Public Results2D, Results3D As String
        ''' <summary>
        ''' Force components of the governing 3D wedge at each node, stored at the same moment as
        ''' FSpanel. GenerateFSTHtable lists them as Tc, Tq, cf.bot, Tw.bot, Qn, Pf, Pwbot, Tres3D
        ''' and Freq.
        ''' </summary>
        Public MyTc() As Double
        Public MyCf() As Double
        Public MyTq() As Double
        Public MyTp() As Double
        Public MyTw() As Double
        Public MyQn() As Double
        Public MyPf() As Double
        Public MyPub() As Double
        Public MyTres() As Double
        Public MyFXreq() As Double

        ''' <summary>
        ''' Puts SL back to default geometry and search settings for the project's unit system, then
        ''' lays out its elevations. name, Windex, DSindex and the option flags not assigned below
        ''' keep their current values.
        ''' </summary>
        Public Sub ResetSlurryCombination(ByRef SL As SlurryCombination, ByRef DS As DesignSection, ByRef MyStage As Integer, ByRef DR_Side As Integer, ByRef P3 As Project3D_Deep)

            ' Side effect: the module-wide combination count is zeroed whenever any single
            ' combination is reset.
            MOD_SlurryTrench.nSlurryCombs = 0

            Select Case P3.GeneralInfo.UnitSystem
                Case ProjectUnits.Imperial
                    SL.Dtrench = 50.0#
                    SL.Dslurry = 2.0#
                    SL.Gsl = 70
                    SL.Ls = 18.0#
                    SL.W = 3.0#
                    SL.MyMesh = 2.0#

                ' Covers International and any unit system whose enum value is not below it. The
                ' Imperial branch uses 50 ft depth and 70 pcf slurry, and this branch uses 15 m
                ' and 11.2 kN/m3.
                Case Is >= ProjectUnits.International
                    SL.Dtrench = 15.0#
                    SL.Dslurry = 0.6#
                    SL.Gsl = 11.2
                    SL.Ls = 5.0#
                    SL.W = 1.0#
                    SL.MyMesh = 0.5#
            End Select

            SL.IsActive = True
            SL.BoringN = 1
            SL.svc = 0.0#
            SL.SideCRed = 33.3
            SL.svf = 0.0#
            SL.svG = 0.0#
            SL.svGSL = 0.0#
            SL.svW = 0.0#
            SL.q = 0.0#
            SL.Cred = 33.3
            SL.Qindex = 0
            SL.UseCustomQ = False
            SL.UseActive2D = False
            SL.IntelligentSearch = True
            SL.StartAminus = 8.0#
            SL.StartAplus = 10.0#
            ' MyN is 0, so when DR_Side = 1 the X override reads stage entry 0. The division count
            ' comes from this instance's nD, not SL.nD.
            SetTrenchElevations(SL, 0, nD, DS, MyStage, DR_Side, P3)
        End Sub

        ''' <summary>
        ''' Sets the plan position from wall Windex, samples the ground surface there, and spreads
        ''' nDIV + 1 equally spaced elevations down to Dtrench below it. All result arrays are sized
        ''' to match. The ReDim calls discard any earlier results, so this must run before each
        ''' analysis.
        ''' </summary>
        Public Sub SetTrenchElevations(ByRef MyComb As SlurryCombination, ByVal MyN As Integer, ByVal nDIV As Integer, ByRef DS As DesignSection, ByRef MyStage As Integer, ByRef DR_Side As Integer, ByRef P3 As Project3D_Deep)
            MyComb.X = DS.MyWall(MyComb.Windex).X
            MyComb.Y = DS.MyWall(MyComb.Windex).Y
            ' With DR_Side = 1 and wall 0 or 1, the station is taken from the first right-side
            ' surface point of that wall's staging entry MyN instead of the wall X. Any other
            ' Windex keeps the wall X.
            If DR_Side = 1 Then
                Select Case MyComb.Windex
                    Case 0 : MyComb.X = DS.Staging(0).S(MyN).SurfaceR(0).X
                    Case 1 : MyComb.X = DS.Staging(1).S(MyN).SurfaceR(0).X 'IMPORTANT FOR LINE STATIONS
                End Select
            End If

            ReDim MyComb.EL(nDIV), MyComb.FSpanel(nDIV), MyComb.FSsimpleWedge(nDIV), MyComb.ThetaPanel(nDIV), MyComb.ThetaPanel2(nDIV)
            Dim di As Double
            ReDim MyComb.MyTc(nDIV), MyComb.MyCf(nDIV), MyComb.MyTq(nDIV), MyComb.MyTw(nDIV), MyComb.MyTp(nDIV), MyComb.MyQn(nDIV), MyComb.MyPf(nDIV), MyComb.MyPub(nDIV), MyComb.MyFXreq(nDIV), MyComb.MyTres(nDIV)
            ' The top node is the stage ground surface at X. Every depth in the analysis,
            ' including Gd, is measured from EL(0).
            MyComb.EL(0) = MOD_SVE.Y_SurfaceGeneral(MyStage, MyComb.X, DS, P3)
            MyComb.EL(nDIV) = MyComb.EL(0) - MyComb.Dtrench
            ' Example: EL(0) = 100, Dtrench = 15 and nDIV = 30 give di = 0.5, so EL(1) = 99.5 and
            ' EL(30) = 85. With nDIV = 0, EL(0) itself is overwritten by the bottom elevation.
            di = (MyComb.EL(0) - MyComb.EL(nDIV)) / nDIV
            For i As Integer = 1 To nDIV - 1
                MyComb.EL(i) = MyComb.EL(0) - di * i
            Next

        End Sub
        ''' <summary>
        ''' Copies the scalar settings field by field into an existing S2. name, the four Print
        ''' flags and all array fields (EL and results) are not transferred, so S2 keeps its own.
        ''' </summary>
        Public Sub Copy(ByRef S1 As SlurryCombination, ByRef S2 As SlurryCombination)

            S2.nD = S1.nD
            S2.IsActive = S1.IsActive
            S2.DSindex = S1.DSindex
            S2.MyStage = S1.MyStage
            S2.Windex = S1.Windex
            S2.MyMesh = S1.MyMesh
            S2.Top = S1.Top
            S2.SlurryEL = S1.SlurryEL
            S2.WaterEL = S1.WaterEL
            S2.X = S1.X
            S2.Y = S1.Y
            S2.SLcombIsCalculated = S1.SLcombIsCalculated
            S2.IncludeFluidFriction = S1.IncludeFluidFriction
            S2.BoringN = S1.BoringN
            S2.svf = S1.svf
            S2.svc = S1.svc
            S2.svW = S1.svW
            S2.svG = S1.svG
            S2.svGSL = S1.svGSL
            S2.svDslurry = S1.svDslurry
            S2.Dtrench = S1.Dtrench
            S2.Dslurry = S1.Dslurry
            S2.Gsl = S1.Gsl
            S2.SideCRed = S1.SideCRed
            S2.q = S1.q
            S2.Qindex = S1.Qindex
            S2.UseCustomQ = S1.UseCustomQ
            S2.Ls = S1.Ls
            S2.W = S1.W
            S2.GelStrength = S1.GelStrength
            S2.UseIncreaseInC_Gel = S1.UseIncreaseInC_Gel
            S2.Cred = S1.Cred
            S2.IntelligentSearch = S1.IntelligentSearch
            S2.StartAminus = S1.StartAminus
            S2.StartAplus = S1.StartAplus
            S2.UseActive2D = S1.UseActive2D
            S2.UseFSNoWater = S1.UseFSNoWater
            S2.UseVerticalSlices = S1.UseVerticalSlices
            S2.MyColor = S1.MyColor
        End Sub

        ''' <summary>
        ''' Builds a new array of fresh instances and fills each with the scalar fields of the
        ''' matching source entry. A Nothing source gives a Nothing target. EL and result arrays are
        ''' left unallocated in the copies until SetTrenchElevations runs.
        ''' </summary>
        Public Sub Copy(ByVal S1() As SlurryCombination, ByRef S2() As SlurryCombination)
            Dim N As Integer
            If S1 Is Nothing Then
                S2 = Nothing
                Exit Sub
            End If
            N = S1.GetUpperBound(0)
            ReDim S2(N)
            For i As Integer = 0 To N
                S2(i) = New SlurryCombination()
                ' The single-instance overload is used, so the same field list and omissions apply
                ' to every element.
                S1(i).Copy(S1(i), S2(i))
            Next
        End Sub


        ''' <summary>
        ''' Serialises 43 fields in a fixed order, separated by DIVS and ending with vbNewLine.
        ''' FromString reads them back by position, so adding a field means adding it at the same
        ''' place in both. Numbers and booleans go through VB string conversion, which follows the
        ''' current culture.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ' An empty name is replaced, permanently on this instance, by a single space, so the
            ' first field is never empty text.
            If name = "" Then name = " "
            ToString = "" : ToString = ToString & name & DIVS '1 
            ToString = ToString & nD & DIVS '2 
            ToString = ToString & IsActive & DIVS '3 
            ToString = ToString & DSindex & DIVS '4
            ToString = ToString & MyStage & DIVS '5
            ToString = ToString & Windex & DIVS '6
            ToString = ToString & MyMesh & DIVS '7
            ToString = ToString & Top & DIVS '8
            ToString = ToString & SlurryEL & DIVS '9
            ToString = ToString & WaterEL & DIVS '10
            ToString = ToString & X & DIVS '11
            ToString = ToString & Y & DIVS '12
            ToString = ToString & SLcombIsCalculated & DIVS '13
            ToString = ToString & IncludeFluidFriction & DIVS '14
            ToString = ToString & BoringN & DIVS '15
            ToString = ToString & svf & DIVS '16
            ToString = ToString & svc & DIVS '17
            ToString = ToString & svW & DIVS '18
            ToString = ToString & svG & DIVS '19
            ToString = ToString & svGSL & DIVS '20
            ToString = ToString & svDslurry & DIVS '21
            ToString = ToString & Dtrench & DIVS '22
            ToString = ToString & Dslurry & DIVS '23
            ToString = ToString & Gsl & DIVS '24
            ToString = ToString & SideCRed & DIVS '25
            ToString = ToString & q & DIVS '26
            ToString = ToString & Qindex & DIVS '27
            ToString = ToString & UseCustomQ & DIVS '28
            ToString = ToString & Ls & DIVS '29
            ToString = ToString & W & DIVS '30
            ToString = ToString & GelStrength & DIVS '31
            ToString = ToString & UseIncreaseInC_Gel & DIVS '32
            ToString = ToString & IntelligentSearch & DIVS '33
            ToString = ToString & StartAminus & DIVS '34
            ToString = ToString & StartAplus & DIVS '35
            ToString = ToString & UseActive2D & DIVS '36
            ToString = ToString & UseFSNoWater & DIVS '37
            ToString = ToString & UseVerticalSlices & DIVS '38
            ToString = ToString & Cred & DIVS '39
            ' The color is stored as its packed ARGB integer, and FromString rebuilds it with
            ' Color.FromArgb.
            ToString = ToString & MyColor.ToArgb & DIVS '40
            ToString = ToString & Print2D_Detailed & DIVS '41
            ToString = ToString & Print3D_Detailed & DIVS '42
            ToString = ToString & PrintFS_Enlarged & DIVS '43
            ' The last field ends with vbNewLine instead of DIVS, and FromString reads it up to
            ' vbNewLine to match.
            ToString = ToString & PrintTH_Enlarged & vbNewLine 'Last character
        End Function
        ''' <summary>
        ''' Reads the fields in exactly the order ToString writes them. nC is the read position in
        ''' e, advanced by each GetTextToCharNew call. Each token is assigned through VB's implicit
        ''' conversion, so a malformed number or boolean raises an exception here.
        ''' </summary>
        Public Function FromString(ByRef e As String, ByRef nC As Integer, ByRef D As String, ByRef MyVER As Double) As String
            name = ModMain.GetTextToCharNew(e, nC, D)
            nD = GetTextToCharNew(e, nC, D)
            IsActive = GetTextToCharNew(e, nC, D)
            DSindex = GetTextToCharNew(e, nC, D)
            MyStage = GetTextToCharNew(e, nC, D)
            Windex = GetTextToCharNew(e, nC, D)
            MyMesh = GetTextToCharNew(e, nC, D)
            Top = GetTextToCharNew(e, nC, D)
            SlurryEL = GetTextToCharNew(e, nC, D)
            WaterEL = GetTextToCharNew(e, nC, D)
            X = GetTextToCharNew(e, nC, D)
            Y = GetTextToCharNew(e, nC, D)
            SLcombIsCalculated = GetTextToCharNew(e, nC, D)
            IncludeFluidFriction = GetTextToCharNew(e, nC, D)
            BoringN = GetTextToCharNew(e, nC, D)
            svf = GetTextToCharNew(e, nC, D)
            svc = GetTextToCharNew(e, nC, D)
            svW = GetTextToCharNew(e, nC, D)
            svG = GetTextToCharNew(e, nC, D)

            svGSL = GetTextToCharNew(e, nC, D)
            svDslurry = GetTextToCharNew(e, nC, D)
            Dtrench = GetTextToCharNew(e, nC, D)
            Dslurry = GetTextToCharNew(e, nC, D)
            Gsl = GetTextToCharNew(e, nC, D)
            SideCRed = GetTextToCharNew(e, nC, D)
            q = GetTextToCharNew(e, nC, D)
            Qindex = GetTextToCharNew(e, nC, D)
            UseCustomQ = GetTextToCharNew(e, nC, D)
            Ls = GetTextToCharNew(e, nC, D)
            W = GetTextToCharNew(e, nC, D)
            GelStrength = GetTextToCharNew(e, nC, D)
            UseIncreaseInC_Gel = GetTextToCharNew(e, nC, D)
            IntelligentSearch = GetTextToCharNew(e, nC, D)
            StartAminus = GetTextToCharNew(e, nC, D)
            StartAplus = GetTextToCharNew(e, nC, D)
            UseActive2D = GetTextToCharNew(e, nC, D)
            UseFSNoWater = GetTextToCharNew(e, nC, D)
            UseVerticalSlices = GetTextToCharNew(e, nC, D)
            Cred = GetTextToCharNew(e, nC, D)
            ' The default is set first, and the next two lines then replace it with the stored
            ' ARGB value.
            MyColor = System.Drawing.Color.Black
            Dim nn As Integer
            nn = GetTextToCharNew(e, nC, D)
            MyColor = System.Drawing.Color.FromArgb(nn)
            Print2D_Detailed = GetTextToCharNew(e, nC, D)
            Print3D_Detailed = GetTextToCharNew(e, nC, D)
            PrintFS_Enlarged = GetTextToCharNew(e, nC, D)
            ' Reads the final field up to the line break, leaving nC at the start of the next
            ' line.
            PrintTH_Enlarged = GetTextToCharNew(e, nC, vbNewLine)
        End Function

        ''' <summary>
        ''' Produces a block: a start marker line, the upper bound N (-1 when S is Nothing), then a
        ''' "* Trench combination i" line followed by that entry's ToString line for each entry, and
        ''' an end marker line. Two entries give the upper bound 1, then four lines, then the end
        ''' marker.
        ''' </summary>
        Public Function SaveCombsToString(ByRef S() As SlurryCombination, ByRef MyVER As Double, ByRef DIVS As String) As String

            SaveCombsToString = ""
            SaveCombsToString = SaveCombsToString & "* START SLURRY TRENCH STABILITY ANALYSIS FS" & vbNewLine
            Dim i, N As Integer
            If S Is Nothing Then
                N = -1 : SaveCombsToString = SaveCombsToString & N & vbNewLine
            Else
                N = S.GetUpperBound(0)
                SaveCombsToString = SaveCombsToString & N & vbNewLine
                For i = 0 To S.GetUpperBound(0)
                    SaveCombsToString = SaveCombsToString & "* Trench combination " & i & vbNewLine
                    SaveCombsToString = SaveCombsToString & S(i).ToString(DIVS, MyVER)
                Next
            End If
            SaveCombsToString = SaveCombsToString & "* END START SLURRY TRENCH STABILITY ANALYSIS FS" & vbNewLine
        End Function

        ''' <summary>
        ''' Reads a block written by SaveCombsToString, starting at position nC in e. The upper
        ''' bound must be the next value read. Each entry's label line is read and discarded before
        ''' FromString parses its data line. A negative count leaves S as Nothing.
        ''' </summary>
        Public Sub OpenCombsFromString(ByRef e As String, ByRef nC As String, ByRef S() As SlurryCombination, ByRef MyVER As Double, ByRef DIVS As String)
            Dim i, N As Integer
            Dim sRead As String
            sRead = ModMain.GetTextToCharNew(e, nC, vbNewLine)
            ' The start marker is optional: if the first line read is not the marker, that line
            ' itself is taken as the count.
            Select Case sRead
                Case "* START SLURRY TRENCH STABILITY ANALYSIS FS"
                    sRead = ModMain.GetTextToCharNew(e, nC, vbNewLine)
            End Select
            ' Implicit conversion from text. A line that is not a number raises an exception to
            ' the caller.
            N = sRead
            If N >= 0 Then
                ReDim S(N)
                For i = 0 To N
                    ' Consumes the "* Trench combination i" label. Its index is not checked
                    ' against i.
                    sRead = ModMain.GetTextToCharNew(e, nC, vbNewLine)
                    S(i) = New SlurryCombination()
                    S(i).FromString(e, nC, DIVS, MyVER)
                Next
            Else
                S = Nothing
            End If
            ' Consumes the end marker line so nC points past the block.
            sRead = ModMain.GetTextToCharNew(e, nC, vbNewLine)
        End Sub

        ''' <summary>
        ''' Prepares each SL(i) (mesh, division count, boring, elevations) and runs the analysis
        ''' chosen by its design section's line mode. The analysis routines receive the module array
        ''' entry SLcomb(i), so results, flags and report text land there, and the inputs they read
        ''' come from SLcomb(i) too. A failure in one entry shows the exception text and goes on to
        ''' the next.
        ''' </summary>
        Public Sub AnalyzeTrenchStabilityT(ByRef SL() As SlurryCombination, ByRef DS() As DesignSection, ByRef P3 As Project3D_Deep)
            Dim MyB As New Boring(False, False)
            Dim tempUserCode As New General_SoilCode
            Reset_SoilCode(tempUserCode)
            For i As Integer = 0 To SL.GetUpperBound(0)
                ' Reset to a space before the Try, so a failed entry still has report text that is
                ' not empty.
                SLcomb(i).Results2D = " "
                SLcomb(i).Results3D = " "
                Try

                    ' Guards the next division. A mesh of 0 becomes 1, so nD equals Dtrench.
                    If SL(i).MyMesh = 0 Then SL(i).MyMesh = 1
                    ' The Double result is rounded when assigned to Integer. Dtrench 15 with mesh
                    ' 0.5 gives 30 divisions, and Dtrench 50 with mesh 2 gives 25.
                    SL(i).nD = SL(i).Dtrench / SL(i).MyMesh
                    SL(i).BoringN = DS(SL(i).DSindex).BoringIndex
                    ' The entry index is passed as MyN and DR_Side is 0, so the wall X is used and
                    ' MyN does not affect the result.
                    SL(i).SetTrenchElevations(SL(i), i, SL(i).nD, DS(SL(i).DSindex), SL(i).MyStage, 0, P3)
                    If DS(SL(i).DSindex).UseCustomLineMode = False Then
                        ' SL(i).Ls is passed as LSlim, the depth below which effective stress is
                        ' capped.
                        PanelStability(SLcomb(i), SLcomb(i).Results2D, SLcomb(i).Results3D, SL(i).MyStage, DS(SL(i).DSindex), P3.Borings(DS(SL(i).DSindex).BoringIndex), SL(i).Ls, P3.Soils)
                    Else
                        PanelStabilitySlopeSolution(SLcomb(i), SLcomb(i).Results2D, SLcomb(i).Results3D, SL(i).MyStage, DS(SL(i).DSindex), P3.Borings(DS(SL(i).DSindex).BoringIndex), P3.Soils, tempUserCode, P3)
                    End If
                    SLcomb(i).SLcombIsCalculated = True
                Catch ex As Exception
                    SLcomb(i).SLcombIsCalculated = False
                    MsgBox(ex.ToString)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Single-combination form. Geometry and inputs are prepared on SL, and results and flags
        ''' go to SLcombRES. The caller chooses the line mode, the effective-stress depth limit
        ''' Llimit and DR_Side, which controls the X override in SetTrenchElevations.
        ''' </summary>
        Public Sub AnalyzeTrenchStabilityT(ByRef SL As SlurryCombination, ByRef DS As DesignSection, ByRef SLcombRES As SlurryCombination, ByRef UseCustomLineMode As Boolean, ByVal Llimit As Double, ByRef DR_Side As Integer, ByRef P3 As Project3D_Deep)
            Dim tempUserCode As New General_SoilCode
            Reset_SoilCode(tempUserCode)
            SLcombRES.Results2D = " "
            SLcombRES.Results3D = " "
            Try
                If SL.MyMesh = 0 Then SL.MyMesh = 1
                SL.nD = SL.Dtrench / SL.MyMesh
                SL.BoringN = DS.BoringIndex
                SL.SetTrenchElevations(SL, 0, SL.nD, DS, SL.MyStage, DR_Side, P3)
                If UseCustomLineMode = False Then
                    PanelStability(SLcombRES, SLcombRES.Results2D, SLcombRES.Results3D, SL.MyStage, DS, P3.Borings(DS.BoringIndex), Llimit, P3.Soils)
                Else
                    PanelStabilitySlopeSolution(SLcombRES, SLcombRES.Results2D, SLcombRES.Results3D, SL.MyStage, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, P3)
                End If
                SLcombRES.SLcombIsCalculated = True
            Catch ex As Exception
                SLcombRES.SLcombIsCalculated = False
                MsgBox(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Closed-form wedge check at every node below the surface. It first builds vertical total
        ''' and effective stress profiles and Rankine active pressures from the boring layers. Then,
        ''' for each node depth, it sweeps wedge angles and balances weight, surcharge, water and
        ''' slurry forces, comparing the driving force along the base with side and base
        ''' resistances. Results go into MySLcomb's per-node arrays and into RS2D/RS3D as text. EL
        ''' and nD must already be set by SetTrenchElevations.
        ''' </summary>
        Public Sub PanelStability(ByRef MySLcomb As SlurryCombination, ByRef RS2D As String, ByRef RS3D As String, ByRef MyStage As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef LSlim As Double, ByRef Soils As List(Of Soil))

            Dim nWL As Integer
            Dim Pf, Pwat, Pwh, Pwv, Q_Force As Double 'Pf=SLURRY FORCE, Pwat=WATER FORCE ON WEDGE
            Dim multiLoadoptions As Boolean
            Dim CohesionC, FRbase As Double
            Dim GammaSL As Double = (MySLcomb.Gsl + MySLcomb.svGSL) * DS.ProjectInfo.ConvG
            Dim Lsc As Double = MySLcomb.Ls
            Dim MyBoringN As Integer = MySLcomb.BoringN
            Dim MyWL As Double
            Dim MyLSC, UseInVariation, MySLPANEL As Integer
            Dim AL, FR, Gw, Winc As Double
            Dim Qs, ULtrapz As Double
            Dim IsCustomQ As Boolean
            Dim Ang, KK, III, II, IP, i, JJ As Integer
            Dim Gd, kda, LE, LE2, FA, FB, FC As Double
            Dim ULD As Long
            Dim Wo, Prd, FBw, Rps, Wf As Double
            Dim Pd(), Peff(), ULbot(), ULtop(), ULq(), FRd(), Cd() As Double 'FRd=FRICTION FACTOR, Cd=ACTIVE COEFFICIENT
            Dim RREW, UL, TotalActiveForce, FOSminAtemp, FT, Yf, ZM, Ps, FS, FSp, FoSminAs, FoSminAd, RREWT, Gam, dWSliceLoad As Double
            Dim svfIntF, ULred, dsl, FBf, ho As Double
            Dim UseVerticalSl, InclFluidFr As Boolean
            Dim FRi(), Ci() As Double 'FRICTION ANGLE IN RADIAN, COHESION
            Dim tempY As String
            Dim UseInVar As Integer
            Dim factF, MinAngle, MaxAngle, StartAminus, StartAplus As Double

            ' Water elevation at the trench station for this stage, lowered by svW. A water level
            ' of 95 with svW = 1 gives 94.
            MyWL = MODwater.Water_EL(MyStage, MySLcomb.X, DS, nWL, DS.Staging(0).S(MyStage))
            MyWL = MyWL - MySLcomb.svW
            MyLSC = MySLcomb.nD
            UseInVariation = 0
            ' Water unit weight in analysis units, used for the water force on the wedge. Pore
            ' pressure in the stress loop uses the raw water unit weight times ConvG, which gives
            ' the same product.
            Gw = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            Qs = MySLcomb.q
            ULtrapz = 0.0#
            IsCustomQ = MySLcomb.UseCustomQ
            multiLoadoptions = True
            ReDim Pd(MyLSC), Peff(MyLSC), ULbot(MyLSC), ULtop(MyLSC), ULq(MyLSC)
            ReDim FRd(MyB.Nlayers()), Cd(MyB.Nlayers())
            RREW = 0.0#
            Dim U(MyLSC) As Double
            dsl = MySLcomb.Dslurry + MySLcomb.svDslurry
            UseVerticalSl = MySLcomb.UseVerticalSlices
            InclFluidFr = MySLcomb.IncludeFluidFriction
            FBf = 0.0#
            ReDim FRi(MyLSC), Ci(MyLSC)
            Dim fnt As New Font("Times New Roman", 8)
            Dim drawbrush As New SolidBrush(Color.Black)
            tempY = ""
            UseInVar = 0
            ' Report values are divided by factF, 1000 unless the project is International. It
            ' affects only the text in RS2D/RS3D, not the stored arrays.
            factF = 1000.0# 'KPA TO LB/FT2
            If DS.ProjectInfo.UnitSystem = ProjectUnits.International Then
                factF = 1.0#
            End If
            MinAngle = 1.0#
            MaxAngle = 55.0#
            StartAminus = MySLcomb.StartAminus
            StartAplus = MySLcomb.StartAplus
            ' Side cohesion factor. Cred = 33.3 gives ULred = 0.667, so two-thirds of the side
            ' cohesion counts in FA.
            ULred = 1.0# - MySLcomb.Cred / 100.0#
            svfIntF = 1.0#

            ' Sentinel values. A node the depth loop does not reach keeps FS 1000 and angle 45,
            ' and index 0 is overwritten with zeros at the end.
            For i = 0 To MyLSC
                MySLcomb.FSsimpleWedge(i) = 1000.0#
                MySLcomb.FSpanel(i) = 1000.0#
                MySLcomb.ThetaPanel(i) = 45.0#
                MySLcomb.ThetaPanel2(i) = 45.0#
            Next

            ' Height of the top of boring layer 1 above the water table. A negative value means
            ' water stands above that elevation and adds a ponded-water pressure at the surface.
            kda = MyB.MyLayers(1).EL - MyWL 'Distance to water table
            JJ = MyB.Nlayers()
            ' Per-layer coefficients indexed by boring layer. FRd = 1 - sin(phi) and Cd = (1 -
            ' sin(phi)) / (1 + sin(phi)). phi = 30 gives FRd = 0.5 and Cd = 1/3. Undrained stage
            ' settings set phi to 0 for cohesionless layers, giving FRd = Cd = 1.
            For II = 1 To MyB.Nlayers()
                svfIntF = 1.0#
                UseInVariation = 0
                If Soils(MyB.MyLayers(II).LayerIndx).UseInVariation = True Then UseInVariation = 1
                FR = Soils(MyB.MyLayers(II).LayerIndx).FR
                If Soils(MyB.MyLayers(II).LayerIndx).SoilType = SoilTypeClass.cohesionless Then
                    Select Case DS.Stages(MySLcomb.MyStage).UndrainedAnalysis
                        Case UndrainedModel.UseFR0andCU
                        Case UndrainedModel.UseFRisZeroAndCisSu
                            FR = 0.0#
                        Case UndrainedModel.UseFRandCuWhereDrained
                            If Soils(MyB.MyLayers(II).LayerIndx).IsDrained = False Then FR = 0.0#
                    End Select
                End If
                ' If adding svf would make this layer's angle negative, svfIntF drops svf for the
                ' layer. Otherwise svf is added through svfIntF alone, without the UseInVariation
                ' factor.
                If FR + UseInVariation * MySLcomb.svf < 0.0# Then svfIntF = 0.0#
                FRd(II) = 1.0# - Math.Sin((FR + svfIntF * MySLcomb.svf) * Math.PI / 180.0#)
                Cd(II) = (1.0# - Math.Sin((FR + svfIntF * MySLcomb.svf) * Math.PI / 180.0#)) / (1.0# + Math.Sin((FR + svfIntF * MySLcomb.svf) * Math.PI / 180.0#))
            Next

            'CALCULATE WEIGHT OF WEDGE-------------
            JJ = 1
            Prd = 0.0#
            Pd(0) = 0.0# : ULbot(0) = 0.0# : Pd(1) = 0.0#
            FRi(0) = Soils(MyB.MyLayers(0).LayerIndx).FR * Math.PI / 180.0#
            ' Ponded water (kda < 0) starts the total stress at Gw * |kda|. Peff(0) is not
            ' assigned and stays 0.
            If kda < 0.0# Then Pd(0) = Math.Abs(Gw * kda)
            ' Integrates unit weights node by node from the surface. JJ follows the boring layer
            ' containing the node and moves down when the node passes below the next layer's top.
            For II = 1 To MyLSC
                ' The soil index is read before JJ may advance below. At a layer boundary the node
                ' uses the upper layer's weight and strength while Cd uses the new layer.
                MySLPANEL = MyB.MyLayers(JJ).LayerIndx
                Try
                    ' Past the last boring layer the lookup of JJ + 1 throws. The empty Catch
                    ' keeps JJ on the last layer, and the clamp below enforces the same limit.
                    If MySLcomb.EL(II) < MyB.MyLayers(JJ + 1).EL Then
                        JJ = JJ + 1
                    End If
                Catch ex As Exception
                End Try
                If JJ > MyB.Nlayers() Then JJ = MyB.Nlayers()
                If Soils(MySLPANEL).UseInVariation = True Then
                    UseInVar = 1
                Else
                    UseInVar = 0
                End If
                FRi(II) = Soils(MySLPANEL).FR * Math.PI / 180.0#
                Ci(II) = Soils(MySLPANEL).c * DS.ProjectInfo.ConvC
                If Soils(MySLPANEL).SoilType = SoilTypeClass.cohesionless Then
                    Select Case DS.Stages(MySLcomb.MyStage).UndrainedAnalysis
                        Case UndrainedModel.UseFR0andCU
                        Case UndrainedModel.UseFRisZeroAndCisSu
                            FRi(II) = 0.0#
                            Ci(II) = Soils(MySLPANEL).Su
                        Case UndrainedModel.UseFRandCuWhereDrained
                            If Soils(MySLPANEL).IsDrained = False Then
                                FRi(II) = 0.0#
                                Ci(II) = Soils(MySLPANEL).Su * DS.ProjectInfo.ConvC
                            End If
                    End Select
                End If
                ' Saturated unit weight at or below the water table, dry unit weight above it,
                ' plus svG for layers that opt in. A negative sum is clipped to 0 on the next
                ' line.
                If MySLcomb.EL(II) <= MyWL Then
                    Winc = Soils(MySLPANEL).gt + MySLcomb.svG * UseInVar
                Else
                    Winc = Soils(MySLPANEL).gd + MySLcomb.svG * UseInVar
                End If

                Winc = Math.Max(Winc, 0.0#) * DS.ProjectInfo.ConvG
                ' Cumulative total vertical stress. With weight 18 and spacing 0.5, each division
                ' adds 9 to the stress above.
                Pd(II) = Pd(II - 1) + Winc * (MySLcomb.EL(II - 1) - MySLcomb.EL(II))
                dWSliceLoad = 0.0#
                If MySLcomb.EL(II) <= MyWL Then
                    ' Hydrostatic pore pressure at the node, zero above the water table. Peff and
                    ' ULbot both subtract it from the total stress.
                    dWSliceLoad = DS.Staging(0).Water.g * (MyWL - MySLcomb.EL(II)) * DS.ProjectInfo.ConvG
                End If
                Peff(II) = Pd(II) - dWSliceLoad
                ULbot(II) = Pd(II) - dWSliceLoad
                If Soils(MySLPANEL).UseInVariation = True Then
                    UseInVariation = 1
                Else
                    UseInVariation = 0
                End If
                CohesionC = Soils(MySLPANEL).c
                If Soils(MySLPANEL).SoilType = SoilTypeClass.cohesionless Then
                    Select Case DS.Stages(MySLcomb.MyStage).UndrainedAnalysis
                        Case UndrainedModel.UseFR0andCU
                        Case UndrainedModel.UseFRisZeroAndCisSu
                            FRi(II) = 0.0#
                            Ci(II) = Soils(MySLPANEL).Su
                            CohesionC = Soils(MySLPANEL).Su
                        Case UndrainedModel.UseFRandCuWhereDrained
                            If Soils(MySLPANEL).IsDrained = False Then
                                FRi(II) = 0.0#
                                Ci(II) = Soils(MySLPANEL).Su
                                CohesionC = Soils(MySLPANEL).Su
                            End If
                    End Select
                End If
                ' Rankine active pressure sigma' * Ka - 2c * sqrt(Ka). With sigma' = 50, phi = 30
                ' (Ka = 1/3) and c = 5, this gives 16.67 - 5.77 = 10.9. It is clipped at 0 below,
                ' so tension is not counted.
                ULtop(II) = Peff(II) * Cd(JJ) - 2.0# * (CohesionC + UseInVariation * MySLcomb.svc) * DS.ProjectInfo.ConvC * Cd(JJ) ^ 0.5
                'ADD SURCHARGE--------------------------------------
                If MySLcomb.UseActive2D = True Then
                    ' The surcharge enters the active pressure only in UseActive2D mode. The
                    ' custom-pattern branch adds ULq, which is set to 0.
                    Select Case MySLcomb.UseCustomQ
                        Case False
                            ULtop(II) = ULtop(II) + MySLcomb.q * Cd(JJ)
                            ULq(II) = 0.0#
                        Case True
                            ULq(II) = 0.0#
                            ULtop(II) = ULtop(II) + ULq(II)
                    End Select
                End If
                ULtop(II) = Math.Max(ULtop(II), 0.0#)
                ' Prd ends up as the effective stress at the deepest node whose depth below EL(0)
                ' is less than LSlim. With nodes every 0.5 and LSlim = 5, that is the node at
                ' depth 4.5. If no node qualifies, Prd stays 0.
                If MySLcomb.EL(II) - MySLcomb.EL(MyLSC) > MySLcomb.Dtrench - LSlim Then
                    Prd = Peff(II)
                End If
            Next

            svfIntF = 1.0#
            ' Caps effective stress at Prd everywhere, so side friction below depth LSlim does not
            ' keep growing with depth. If Prd is 0, every positive Peff becomes 0.
            For II = 0 To MyLSC
                If Peff(II) > Prd Then Peff(II) = Prd
            Next

            'CALCULATE FORCES OF SLICE--------------------------
            RREW = 0.0#
            ' Each node IP is the bottom of a trial wedge reaching from the surface, Gd deep. RREW
            ' carries the running active force from the nodes already passed.
            For IP = 1 To MyLSC
                Gd = MySLcomb.EL(0) - MySLcomb.EL(IP)
                ' Slurry thrust on a face Lsc long. For dsl >= 0 the slurry pressure starts at
                ' depth dsl: gamma 11.2, dsl 0.6, Gd 5 and Lsc 5 give 11.2 * 4.4^2 / 2 * 5 =
                ' 542.1. For dsl < 0 the trapezoid includes the head above the ground.
                If dsl >= 0.0# Then
                    Pf = GammaSL * (Gd - dsl) ^ 2.0# / 2.0# * Lsc
                ElseIf dsl < 0.0# Then
                    Pf = GammaSL * Gd * (Gd - 2.0# * dsl) / 2.0# * Lsc
                End If
                ' A wedge no deeper than the slurry surface has no slurry support.
                If Gd <= dsl Then
                    Pf = 0.0#
                End If

                JJ = 1 : KK = 1 : Gam = 0.0#
                ' Gam sums division height times tan(phi + svf) down to the node, ignoring layers
                ' with non-positive angle. Gam / Gd is a depth-weighted average tan(phi), which
                ' feeds the base friction ULD.
                For KK = 1 To IP
                    Try
                        If MySLcomb.EL(KK) < MyB.MyLayers(JJ + 1).EL Then
                            JJ = JJ + 1
                        End If
                    Catch ex As Exception
                    End Try
                    If JJ > MyB.Nlayers() Then JJ = MyB.Nlayers()
                    If Soils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True Then
                        UseInVar = 1
                    Else
                        UseInVar = 0
                    End If
                    FR = Soils(MyB.MyLayers(JJ).LayerIndx).FR + UseInVar * MySLcomb.svf
                    If FR > 0.0# Then Gam = Gam + (MySLcomb.EL(KK - 1) - MySLcomb.EL(KK)) * Math.Tan(FR * Math.PI / 180.0#)
                Next
                FoSminAs = 1001.0
                FoSminAd = 1001.0
                ' Trapezoidal integration of active pressure over this division times panel
                ' length. ULtop values of 10 and 12 over 0.5 with Ls 5 add 27.5 to RREW.
                RREW = RREW + (ULtop(IP) + ULtop(IP - 1)) * (MySLcomb.EL(IP - 1) - MySLcomb.EL(IP)) * MySLcomb.Ls / 2.0#
                UL = 0.0#
                ' Bounds the angle sweep to at most 45..65 degrees. On the first node MinAngle is
                ' 1 and MaxAngle is 55.
                MinAngle = Math.Min(MinAngle, 45.0)
                MaxAngle = Math.Min(MaxAngle, 65.0)

                ' Ang is measured from the vertical: the wedge top width is Gd * tan(Ang). The
                ' smallest factor over the integer angles in the range governs the node.
                For Ang = CInt(MinAngle) To CInt(MaxAngle) 'ACTIVE ANGLE OF SLIDING FOR SOIL WEDGE
                    'REQUIRED FORCES AT SPECIFIC ANGLE---------------------------------------
                    FB = 0.0#
                    FA = 0.0#
                    FC = 0.0#
                    FBw = 0.0#
                    ' Water force on the inclined base, with horizontal and vertical parts. While
                    ' Gd <= kda it is not recomputed. No shallower node can have exceeded kda
                    ' either, so Pwat stays at its initial 0.
                    If Gd > kda Then
                        If kda >= 0.0# Then
                            Pwat = (Gd - kda) ^ 2.0# * Gw / (2.0# * Math.Cos(Ang * Math.PI / 180.0#)) * Lsc
                        End If
                        If kda < 0.0# Then
                            Pwat = (Gd - 2.0# * kda) * Gd * Gw / (2.0# * Math.Cos(Ang * Math.PI / 180.0#)) * Lsc
                        End If
                        Pwv = Pwat * Math.Sin(Ang * Math.PI / 180.0#)
                        Pwh = Pwat * Math.Cos(Ang * Math.PI / 180.0#)
                    End If
                    ' Uniform surcharge over the wedge top. q = 10, Gd = 5, Ang = 30 and Lsc = 5
                    ' give 5 * 0.577 * 5 * 10 = 144.3.
                    If Not IsCustomQ Then
                        Q_Force = Gd * Math.Tan(Ang * Math.PI / 180.0#) * Lsc * Qs
                    End If
                    If IsCustomQ Then
                        Q_Force = VerticalSurcharge(Lsc, 0.0#, Gd * Math.Tan(Ang * Math.PI / 180.0#))
                    End If
                    JJ = 1
                    FT = 0.0#
                    FA = 0.0#
                    FB = 0.0#
                    FC = 0.0#
                    FBw = 0.0#
                    FBf = 0.0#
                    ' Integrates over the divisions from the surface to the node. LE and LE2 are
                    ' the wedge widths at the top and bottom of division III, so (LE + LE2) * AL /
                    ' 2 is the area of that strip of the triangular wedge side.
                    For III = 1 To IP
                        LE = (MySLcomb.EL(III - 1) - MySLcomb.EL(IP)) * Math.Tan(Ang * Math.PI / 180.0#)
                        LE2 = (MySLcomb.EL(III) - MySLcomb.EL(IP)) * Math.Tan(Ang * Math.PI / 180.0#)
                        Try
                            If MySLcomb.EL(III) < MyB.MyLayers(JJ + 1).EL Then
                                JJ = JJ + 1
                            End If
                        Catch ex As Exception
                        End Try
                        If JJ > MyB.Nlayers() Then JJ = MyB.Nlayers()
                        If Soils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True Then
                            UseInVar = 1
                        Else
                            UseInVar = 0
                        End If
                        AL = MySLcomb.EL(III - 1) - MySLcomb.EL(III)
                        CohesionC = Soils(MyB.MyLayers(JJ).LayerIndx).c
                        FRbase = Soils(MyB.MyLayers(JJ).LayerIndx).FR
                        If Soils(MyB.MyLayers(JJ).LayerIndx).SoilType = SoilTypeClass.cohesionless Then
                            Select Case DS.Stages(MySLcomb.MyStage).UndrainedAnalysis
                                Case UndrainedModel.UseFR0andCU
                                    FRbase = 0.0#
                                Case UndrainedModel.UseFRisZeroAndCisSu
                                    FRbase = 0.0#
                                    CohesionC = Soils(MyB.MyLayers(JJ).LayerIndx).Su
                                Case UndrainedModel.UseFRandCuWhereDrained
                                    If Soils(MyB.MyLayers(JJ).LayerIndx).IsDrained = False Then
                                        FRbase = 0.0#
                                        CohesionC = Soils(MyB.MyLayers(JJ).LayerIndx).Su
                                    End If
                            End Select
                        End If
                        ' Cohesion on one triangular side, reduced by ULred and never negative.
                        ' The factor 2 in Wo counts both sides.
                        FA = FA + ULred * Math.Max(0.0#, CohesionC + UseInVar * MySLcomb.svc) * DS.ProjectInfo.ConvC * (LE2 + LE) * AL / 2.0# 'SHEAR ALONG SIDES
                        FR = Math.Max(0.0#, FRbase + UseInVar * MySLcomb.svf)
                        ' Friction on one side from the at-rest normal stress KoNC * Peff, using
                        ' the capped Peff.
                        FB = FB + Soils(MyB.MyLayers(JJ).LayerIndx).KoNC * Peff(III) * (LE2 + LE) * AL / 2.0# * Math.Tan(FR * Math.PI / 180.0#) 'FRICTION ON SIDES
                        ' The surcharge-induced side friction applies only to divisions within Lsc
                        ' of the surface, and it tapers linearly to zero at depth Lsc.
                        If MySLcomb.EL(III) >= MySLcomb.EL(0) - Lsc Then
                            If Not IsCustomQ Then
                                FC = FC + Qs * FRd(JJ) * (LE2 + LE) * AL * (Lsc - (MySLcomb.EL(0) - MySLcomb.EL(III))) / Lsc / 2.0#
                            End If
                            If IsCustomQ Then
                                ULtrapz = Q_Force / (Lsc * Gd * Math.Tan(Ang * Math.PI / 180.0#))
                                FC = FC + ULtrapz * FRd(0) * (LE2 + LE) * (Lsc - (MySLcomb.EL(0) - MySLcomb.EL(III))) / Lsc
                                ' multiLoadoptions is True for this whole routine, so the
                                ' custom-pattern side term is cleared and FC stays 0 whenever
                                ' IsCustomQ is set.
                                If multiLoadoptions = True Then FC = 0.0#
                            End If
                        End If
                        ' Cohesion along the inclined base. Each division contributes c times its
                        ' base length AL / cos(Ang) times Lsc.
                        FBw = FBw + (CohesionC + UseInVar * MySLcomb.svc) * DS.ProjectInfo.ConvC * Lsc * AL / Math.Cos(Ang * Math.PI / 180.0#)
                        svfIntF = 1.0#
                        ' Picks saturated weight for every division once the wedge depth reaches
                        ' the water depth, not per division elevation.
                        If Gd >= kda Then
                            Winc = Soils(MyB.MyLayers(JJ).LayerIndx).gt
                        Else
                            Winc = Soils(MyB.MyLayers(JJ).LayerIndx).gd
                        End If
                        ' Wedge weight, with a floor of 0.1 on the unit weight so an adjusted
                        ' weight of zero or less still gives some weight.
                        FT = FT + Lsc * Math.Max(0.1, Winc + UseInVar * MySLcomb.svG) * DS.ProjectInfo.ConvG * (LE2 + LE) * AL / 2.0#
                        ' Base friction summed division by division, from the base length and the
                        ' average of ULbot at the division ends.
                        If UseVerticalSl Then
                            ho = (MySLcomb.EL(III - 1) - MySLcomb.EL(III)) / Math.Cos(Ang * Math.PI / 180.0#)
                            FBf = FBf + ho * Math.Tan(FRi(III)) * (ULbot(III - 1) + ULbot(III)) / 2.0# * Math.Cos(Ang * Math.PI / 180.0#) * Lsc
                        End If
                    Next
                    ' Rps is the net downward force. Yf is the net horizontal push toward the
                    ' trench, water minus slurry, so a strong slurry makes Yf negative.
                    Rps = FT + Q_Force - Pwv
                    Yf = Pwh - Pf
                    ' The expression simplifies to ZM = Rps * sin(Ang) - Yf * cos(Ang), the force
                    ' normal to the base. With Ang 45, Rps 1000 and Yf -200, ZM = 848.5.
                    ZM = (Rps - Yf / Math.Tan(Ang * Math.PI / 180.0#)) / (Math.Sin(Ang * Math.PI / 180.0#) + Math.Cos(Ang * Math.PI / 180.0#) / Math.Tan(Ang * Math.PI / 180.0#))
                    ' The expression simplifies to Ps = Rps * cos(Ang) + Yf * sin(Ang), the force
                    ' driving the wedge along its base. The same numbers give 565.7.
                    Ps = (Yf + ZM * Math.Cos(Ang * Math.PI / 180.0#)) / Math.Sin(Ang * Math.PI / 180.0#)
                    RREWT = Gam / Math.Cos(Ang * Math.PI / 180.0#)
                    ' Simplifies to ZM * Gam / Gd, the normal force times the average tan(phi).
                    ' ULD is a Long, so the result is rounded: 848.5 * 2.887 / 5 = 489.9 becomes
                    ' 490.
                    ULD = ZM * RREWT / (Gd / Math.Cos(Ang * Math.PI / 180.0#))

                    'WORK FRACTION FOR FLUID DRAG---------------
                    If UseVerticalSl Then
                        ' With vertical slices, base friction comes from the slice sum instead. A
                        ' flag can add the excess of slurry over water force, scaled by the same
                        ' average tan(phi).
                        ULD = FBf
                        If InclFluidFr Then ULD = ULD + Math.Max(Pf - Pwh, 0.0#) / Math.Cos(Ang * Math.PI / 180.0#) * RREWT / (Gd / Math.Cos(Ang * Math.PI / 180.0#))
                    End If
                    ' Wo counts both sides and the base, and Wf only the base terms. Dividing each
                    ' by the same driving force Ps gives the 3D and base-only factors of safety.
                    Wo = 2.0# * FA + 2.0# * FC + 2.0# * FB + ULD + FBw
                    Wf = ULD + FBw
                    FS = Wo / Ps
                    FSp = Wf / Ps
                    ' Keeps the smallest 3D factor over the angles and the force components of
                    ' that wedge, so all stored components belong to the governing angle.
                    If FS < FoSminAs Then
                        MySLcomb.MyCf(IP) = FBw
                        MySLcomb.MyFXreq(IP) = Ps
                        MySLcomb.MyPf(IP) = Pf
                        MySLcomb.MyPub(IP) = Pwat
                        MySLcomb.MyQn(IP) = ZM
                        MySLcomb.MyTc(IP) = FA
                        MySLcomb.MyTq(IP) = FC
                        MySLcomb.MyTp(IP) = FB
                        MySLcomb.MyTres(IP) = Wo
                        MySLcomb.MyTw(IP) = ULD
                        MySLcomb.FSpanel(IP) = FS
                        MySLcomb.ThetaPanel(IP) = Ang
                        FoSminAs = FS
                        ' The report line is rebuilt only when a new minimum is found. If no angle
                        ' beats 1001, the previous node's line is written again.
                        tempY = Math.Round(MySLcomb.EL(IP), 2) & "," & Math.Round(FS, 3) & "," & Math.Round(Ang, 1) & "," & Math.Round(Pf / factF, 1)
                        tempY = tempY & "," & Math.Round(Wo / factF, 1) & "," & Math.Round(ZM / factF, 1) & "," & Math.Round(Q_Force / factF, 1) & "," & Math.Round(Pwat / factF, 1)
                    End If
                    ' Minimum base-only factor and its angle. FSsimpleWedge receives it only when
                    ' the active-pressure mode is off.
                    If FSp < FoSminAd Then
                        If MySLcomb.UseActive2D = False Then MySLcomb.FSsimpleWedge(IP) = FSp
                        FoSminAd = FSp
                        MySLcomb.ThetaPanel2(IP) = Ang
                    End If
                    'FACTOR OF SAFETY WITHOUT WATER----------------
                    If MySLcomb.UseActive2D = True Then
                        If Not MySLcomb.UseFSNoWater Then
                            Try
                                TotalActiveForce = UL + RREW + Pwh
                                TotalActiveForce = Math.Max(TotalActiveForce, 1.0#)
                                FOSminAtemp = Pf / TotalActiveForce
                                FOSminAtemp = Math.Min(FOSminAtemp, 10.0#)
                                MySLcomb.FSsimpleWedge(IP) = FOSminAtemp
                            Catch ex As Exception
                                MySLcomb.FSsimpleWedge(IP) = 10.0#
                            End Try
                        Else
                            Try
                                TotalActiveForce = UL + RREW
                                TotalActiveForce = Math.Max(TotalActiveForce, 1.0#)
                                FOSminAtemp = (Pf - Pwh) / TotalActiveForce
                                FOSminAtemp = Math.Min(FOSminAtemp, 10.0#)
                                MySLcomb.FSsimpleWedge(IP) = FOSminAtemp
                            Catch ex As Exception
                                MySLcomb.FSsimpleWedge(IP) = 10.0#
                            End Try
                        End If
                    End If
                Next
                ' One 3D line per node: elevation, FS, angle, Pf, Wo, ZM, Q_Force and Pwat. Forces
                ' are divided by factF.
                RS3D = RS3D & tempY & vbNewLine
                If MySLcomb.UseActive2D = True Then
                    ' 2D values are given per unit panel length (divided by Ls) and by factF.
                    RS2D = RS2D & Math.Round(MySLcomb.EL(IP), 2) & "," & Math.Round(MySLcomb.FSsimpleWedge(IP), 3) & "," & Math.Round(Pf / (factF * MySLcomb.Ls), 1) & "," & Math.Round(RREW / (factF * MySLcomb.Ls), 1)
                    RS2D = RS2D & "," & Math.Round(Pwh / (factF * MySLcomb.Ls), 1) & "," & Math.Round(ULq(IP) / factF, 3) & vbNewLine
                End If
                ' From the third node on, the sweep narrows around the previous node's critical
                ' angles. Angles 28 and 32 with StartAminus 8 and StartAplus 10 give 20..42, and
                ' MaxAngle is never set below 30.
                If MySLcomb.IntelligentSearch And IP > 1 Then
                    MinAngle = Math.Min(MySLcomb.ThetaPanel(IP), MySLcomb.ThetaPanel2(IP)) - StartAminus
                    MinAngle = Math.Max(1.0#, MinAngle)
                    MaxAngle = Math.Max(MySLcomb.ThetaPanel(IP), MySLcomb.ThetaPanel2(IP)) + StartAplus
                    MaxAngle = Math.Max(30.0#, MaxAngle)
                End If
            Next
            ' A leading blank line is added to both reports.
            RS3D = " " & vbNewLine & RS3D
            RS2D = " " & vbNewLine & RS2D
            ' The surface node has no wedge, so its results are zeroed instead of keeping the
            ' sentinels.
            MySLcomb.FSsimpleWedge(0) = 0.0#
            MySLcomb.FSpanel(0) = 0.0#
            MySLcomb.ThetaPanel(0) = 0.0#
            MySLcomb.ThetaPanel2(0) = 0.0#
        End Sub

        ''' <summary>
        ''' Same stress preprocessing, angle sweep and result bookkeeping as PanelStability. Each
        ''' trial wedge is built as a straight SlidingSurface from the node to the ground, and its
        ''' resistances and driving force come from that surface's slice integrations. Soil
        ''' properties are read from P3.Soils, MySoils is passed on to SetSlices, and DS.SlopeSR(0)
        ''' supplies the search settings.
        ''' </summary>
        Public Sub PanelStabilitySlopeSolution(ByRef MySLcomb As SlurryCombination, ByRef RS2D As String, ByRef RS3D As String, ByRef MyStage As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)

            Dim nWL As Integer
            Dim Pf, Pwat, Pwh, Pwv, FBf, FBr As Double 'Pf=SLURRY FORCE, Pwat=WATER FORCE ON WEDGE
            Dim MySlopePt As SlopePoint
            Dim PtRot1, PtRot2 As MODgraphs.Dpoint
            Dim FSdum, FSdumP As Double
            Dim mySlide_X(), mySlide_Y() As Double
            Dim CohesionC As Double
            Dim GammaSL As Double = (MySLcomb.Gsl + MySLcomb.svGSL) * DS.ProjectInfo.ConvG
            Dim Lsc As Double = MySLcomb.Ls
            Dim MyBoringN As Integer = MySLcomb.BoringN
            Dim MyWL, R As Double
            Dim MyLSC, iStage, UseInVariation, MySLPANEL As Integer
            Dim FR, Gw, Winc, Qs As Double
            Dim Ang, [iS], KK, II, IP, i, JJ As Integer
            Dim Gd, kda, FA, FB, FC, FBw, FBfr, Rps, Prd As Double
            Dim Pd(), Peff(), ULbot(), ULtop(), ULq(), FRd(), Cd() As Double
            Dim RREW, UL, TotalActiveForce, FOSminAtemp, dWSliceLoad, FT, FS, FoSminAs, FSp, FoSminAd, Gam As Double
            Dim svfIntF, dsl, Yslurry, ULred As Double
            Dim FRi(), Ci() As Double
            Dim tempY As String
            Dim UseInVar As Integer
            Dim factF, MinAngle, MaxAngle, StartAminus, StartAplus As Double
            Dim SlidingSurface1 As SlidingSurface
            Dim MyY As ModBorings.SurfaceLine
            Dim MySearchSlope As SlopeSearch
            Dim Dmax, FX, FCr As Double

            ' Everything up to the Prd cap repeats PanelStability. The differences: soils come
            ' from P3.Soils, undrained Su is scaled by ConvC in the first Ci assignment, and the
            ' effective-stress depth limit is Lsc, not a separate parameter.
            MyWL = MODwater.Water_EL(MyStage, MySLcomb.X, DS, nWL, DS.Staging(0).S(MyStage))
            MyWL = MyWL - MySLcomb.svW
            MyLSC = MySLcomb.nD
            iStage = MySLcomb.MyStage
            UseInVariation = 0
            Gw = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            Qs = MySLcomb.q
            Dim IsCustomQ As Boolean = MySLcomb.UseCustomQ
            ReDim Pd(MyLSC), Peff(MyLSC), ULbot(MyLSC), ULtop(MyLSC), ULq(MyLSC)
            ReDim FRd(MyB.Nlayers()), Cd(MyB.Nlayers())
            RREW = 0.0#
            Dim U(MyLSC) As Double
            ' dsl also sets the slurry surface elevation Yslurry = Top - dsl, which each slice
            ' uses for its fluid force.
            dsl = MySLcomb.Dslurry + MySLcomb.svDslurry
            ' Top is taken from MySLcomb, as is the search centre below.
            Yslurry = MySLcomb.Top - dsl
            Dim UseVerticalSl As Boolean = MySLcomb.UseVerticalSlices
            Dim InclFluidFr As Boolean = MySLcomb.IncludeFluidFriction
            ReDim FRi(MyLSC), Ci(MyLSC)
            Dim fnt As New Font("Times New Roman", 8)
            Dim drawbrush As New SolidBrush(Color.Black)
            tempY = ""
            UseInVar = 0
            factF = 1000.0# 'KPA TO LB/FT2
            If DS.ProjectInfo.UnitSystem = ProjectUnits.International Then
                factF = 1.0#
            End If
            MinAngle = 1.0#
            MaxAngle = 55.0#
            StartAminus = MySLcomb.StartAminus
            StartAplus = MySLcomb.StartAplus
            ULred = 1.0# - MySLcomb.Cred / 100.0#
            svfIntF = 1.0#

            'Profile line-----------------------------------------
            SlidingSurface1 = New SlidingSurface
            MyY = New ModBorings.SurfaceLine
            ReDim MyY.PT(1)
            ' Search settings are taken from the section's first slope search and set to a
            ' user-defined surface without tension crack, centred at the trench top. The
            ' assignments act on whatever DS.SlopeSR(0) refers to.
            MySearchSlope = DS.SlopeSR(0)
            MySearchSlope.UseUserSurface = True
            MySearchSlope.UseTensionCrack = False
            MySearchSlope.Xc = MySLcomb.X
            MySearchSlope.Yc = MySLcomb.Top
            MySearchSlope.UseTensionCrack = False
            MySearchSlope.DX = 0.5#
            MySearchSlope.nMIN = 3.0#
            ' Ground surface arrays for the stage. They are passed on to SetSlices for each trial
            ' surface.
            SlidingSurface.SetGroundSurfaceArray(iStage, DS, mySlide_X, mySlide_Y, True)
            ' Slice width limit: the division height, capped at DX. Dtrench 15 over 30 divisions
            ' gives 0.5, equal to DX, so Dmax = 0.5.
            Dmax = MySLcomb.Dtrench / MyLSC
            Dmax = Math.Min(Dmax, MySearchSlope.DX)

            For i = 0 To MyLSC
                MySLcomb.FSsimpleWedge(i) = 1000.0#
                MySLcomb.FSpanel(i) = 1000.0#
                MySLcomb.ThetaPanel(i) = 45.0#
                MySLcomb.ThetaPanel2(i) = 45.0#
            Next
            kda = MyB.MyLayers(1).EL - MyWL 'Distance to water table
            JJ = MyB.Nlayers()
            For II = 1 To MyB.Nlayers()
                svfIntF = 1.0#
                UseInVariation = 0
                If P3.Soils(MyB.MyLayers(II).LayerIndx).UseInVariation = True Then UseInVariation = 1
                FR = P3.Soils(MyB.MyLayers(II).LayerIndx).FR
                If P3.Soils(MyB.MyLayers(II).LayerIndx).SoilType = SoilTypeClass.cohesionless Then
                    Select Case DS.Stages(MySLcomb.MyStage).UndrainedAnalysis
                        Case UndrainedModel.UseFR0andCU
                        Case UndrainedModel.UseFRisZeroAndCisSu
                            FR = 0.0#
                        Case UndrainedModel.UseFRandCuWhereDrained
                            If P3.Soils(MyB.MyLayers(II).LayerIndx).IsDrained = False Then FR = 0.0#
                    End Select
                End If
                If FR + UseInVariation * MySLcomb.svf < 0.0# Then svfIntF = 0.0#
                FRd(II) = 1.0# - Math.Sin((FR + svfIntF * MySLcomb.svf) * Math.PI / 180.0#)
                Cd(II) = (1.0# - Math.Sin((FR + svfIntF * MySLcomb.svf) * Math.PI / 180.0#)) / (1.0# + Math.Sin((FR + svfIntF * MySLcomb.svf) * Math.PI / 180.0#))
            Next

            'CALCULATE WEIGHT OF WEDGE-------------
            JJ = 1
            Prd = 0.0#
            Pd(0) = 0.0# : ULbot(0) = 0.0# : Pd(1) = 0.0#
            FRi(0) = P3.Soils(MyB.MyLayers(0).LayerIndx).FR * Math.PI / 180.0#
            If kda < 0.0# Then Pd(0) = Math.Abs(Gw * kda)
            For II = 1 To MyLSC
                MySLPANEL = MyB.MyLayers(JJ).LayerIndx
                Try
                    If MySLcomb.EL(II) < MyB.MyLayers(JJ + 1).EL Then
                        JJ = JJ + 1
                    End If
                Catch ex As Exception
                End Try
                If JJ > MyB.Nlayers() Then JJ = MyB.Nlayers()
                If P3.Soils(MySLPANEL).UseInVariation = True Then
                    UseInVar = 1
                Else
                    UseInVar = 0
                End If
                FRi(II) = P3.Soils(MySLPANEL).FR * Math.PI / 180.0#
                Ci(II) = P3.Soils(MySLPANEL).c * DS.ProjectInfo.ConvC
                If P3.Soils(MySLPANEL).SoilType = SoilTypeClass.cohesionless Then
                    Select Case DS.Stages(MySLcomb.MyStage).UndrainedAnalysis
                        Case UndrainedModel.UseFR0andCU
                        Case UndrainedModel.UseFRisZeroAndCisSu
                            FRi(II) = 0.0#
                            Ci(II) = P3.Soils(MySLPANEL).Su * DS.ProjectInfo.ConvC
                        Case UndrainedModel.UseFRandCuWhereDrained
                            If P3.Soils(MySLPANEL).IsDrained = False Then
                                FRi(II) = 0.0#
                                Ci(II) = P3.Soils(MySLPANEL).Su * DS.ProjectInfo.ConvC
                            End If
                    End Select
                End If
                If MySLcomb.EL(II) <= MyWL Then
                    Winc = P3.Soils(MySLPANEL).gt + MySLcomb.svG * UseInVar
                Else
                    Winc = P3.Soils(MySLPANEL).gd + MySLcomb.svG * UseInVar
                End If

                Winc = Math.Max(Winc, 0.0#) * DS.ProjectInfo.ConvG
                Pd(II) = Pd(II - 1) + Winc * (MySLcomb.EL(II - 1) - MySLcomb.EL(II))
                dWSliceLoad = 0.0#
                If MySLcomb.EL(II) <= MyWL Then
                    dWSliceLoad = DS.Staging(0).Water.g * (MyWL - MySLcomb.EL(II)) * DS.ProjectInfo.ConvG
                End If
                Peff(II) = Pd(II) - dWSliceLoad
                ULbot(II) = Pd(II) - dWSliceLoad
                If P3.Soils(MySLPANEL).UseInVariation = True Then
                    UseInVariation = 1
                Else
                    UseInVariation = 0
                End If
                CohesionC = P3.Soils(MySLPANEL).c
                If P3.Soils(MySLPANEL).SoilType = SoilTypeClass.cohesionless Then
                    Select Case DS.Stages(MySLcomb.MyStage).UndrainedAnalysis
                        Case UndrainedModel.UseFR0andCU
                        Case UndrainedModel.UseFRisZeroAndCisSu
                            FRi(II) = 0.0#
                            Ci(II) = P3.Soils(MySLPANEL).Su
                            CohesionC = P3.Soils(MySLPANEL).Su
                        Case UndrainedModel.UseFRandCuWhereDrained
                            If P3.Soils(MySLPANEL).IsDrained = False Then
                                FRi(II) = 0.0#
                                Ci(II) = P3.Soils(MySLPANEL).Su
                                CohesionC = P3.Soils(MySLPANEL).Su
                            End If
                    End Select
                End If
                ULtop(II) = Peff(II) * Cd(JJ) - 2.0# * (CohesionC + UseInVariation * MySLcomb.svc) * DS.ProjectInfo.ConvC * Cd(JJ) ^ 0.5
                'ADD SURCHARGE--------------------------------------
                If MySLcomb.UseActive2D = True Then
                    Select Case MySLcomb.UseCustomQ
                        Case False
                            ULtop(II) = ULtop(II) + MySLcomb.q * Cd(JJ)
                            ULq(II) = 0.0#
                        Case True
                            ULq(II) = 0.0#
                            ULtop(II) = ULtop(II) + ULq(II)
                    End Select
                End If
                ULtop(II) = Math.Max(ULtop(II), 0.0#)
                ' The same effective-stress cap as PanelStability, with the panel length as the
                ' depth limit.
                If MySLcomb.EL(II) - MySLcomb.EL(MyLSC) > MySLcomb.Dtrench - Lsc Then
                    Prd = Peff(II)
                End If
            Next

            svfIntF = 1.0#
            For II = 0 To MyLSC
                If Peff(II) > Prd Then Peff(II) = Prd
            Next

            'CALCULATE FORCES OF SLICE--------------------------
            RREW = 0.0#
            ' MyY.PT(1) is the wedge toe on the trench face at the node elevation. PT(0) is
            ' recomputed for each angle.
            For IP = 1 To MyLSC

                MyY.PT(1).Y = MySLcomb.EL(IP) : MyY.PT(1).X = MySLcomb.X

                Gd = MySLcomb.EL(0) - MySLcomb.EL(IP)
                If dsl >= 0.0# Then
                    Pf = GammaSL * (Gd - dsl) ^ 2.0# / 2.0# * Lsc
                ElseIf dsl < 0.0# Then
                    Pf = GammaSL * Gd * (Gd - 2.0# * dsl) / 2.0# * Lsc
                End If
                If Gd <= dsl Then
                    Pf = 0.0#
                End If

                JJ = 1 : KK = 1 : Gam = 0.0#
                For KK = 1 To IP
                    Try
                        If MySLcomb.EL(KK) < MyB.MyLayers(JJ + 1).EL Then
                            JJ = JJ + 1
                        End If
                    Catch ex As Exception
                    End Try
                    If JJ > MyB.Nlayers() Then JJ = MyB.Nlayers()
                    If P3.Soils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True Then
                        UseInVar = 1
                    Else
                        UseInVar = 0
                    End If
                    FR = P3.Soils(MyB.MyLayers(JJ).LayerIndx).FR + UseInVar * MySLcomb.svf
                    If FR > 0.0# Then Gam = Gam + (MySLcomb.EL(KK - 1) - MySLcomb.EL(KK)) * Math.Tan(FR * Math.PI / 180.0#)
                Next
                FoSminAs = 1001.0
                FoSminAd = 1001.0
                RREW = RREW + (ULtop(IP) + ULtop(IP - 1)) * (MySLcomb.EL(IP - 1) - MySLcomb.EL(IP)) * MySLcomb.Ls / 2.0#
                UL = 0.0#
                MinAngle = Math.Min(MinAngle, 45.0)
                MaxAngle = Math.Min(MaxAngle, 65.0)
                ' This solution sweeps no angle below 10 degrees, unlike PanelStability.
                MinAngle = Math.Max(MinAngle, 10.0)

                For Ang = CInt(MinAngle) To CInt(MaxAngle) 'ACTIVE ANGLE OF SLIDING FOR SOIL WEDGE
                    'REQUIRED FORCES AT SPECIFIC ANGLE---------------------------------------
                    FB = 0.0#
                    FA = 0.0#
                    FC = 0.0#
                    FBw = 0.0#
                    If Gd > kda Then
                        If kda >= 0.0# Then
                            Pwat = (Gd - kda) ^ 2.0# * Gw / (2.0# * Math.Cos(Ang * Math.PI / 180.0#)) * Lsc
                        End If
                        If kda < 0.0# Then
                            Pwat = (Gd - 2.0# * kda) * Gd * Gw / (2.0# * Math.Cos(Ang * Math.PI / 180.0#)) * Lsc
                        End If
                        Pwv = Pwat * Math.Sin(Ang * Math.PI / 180.0#)
                        Pwh = Pwat * Math.Cos(Ang * Math.PI / 180.0#)
                    End If
                    'PERFORM SLIDING SURFACE SEARCH---------------
                    R = -1.0# / Math.Tan(Ang * Math.PI / 180.0#)
                    ' Intersects that line with the stage ground surface to find the upper end
                    ' PT(0), closing the two-point sliding line MyY.
                    MOD_Stages.Find_Line_StageIntersection(True, MyY.PT(1).X, MyY.PT(1).Y, R, DS.Staging(0).S(iStage), MyY.PT(0).X, MyY.PT(0).Y)
                    SlidingSurface1.SetSlices(iStage, -1, DS, MyB, MySoils, MySearchSlope, MySlopePt, 5.0#, MySLcomb.Windex, tempUserCode, True, mySlide_X, mySlide_Y, DS.UseCustomLineMode, PtRot1, PtRot2, FSdum, FSdumP, MyY, False, True, Dmax, False, False, P3, False)
                    ' Applies loads over the strip Y - Ls/2 to Y + Ls/2, matching the panel
                    ' length.
                    SlidingSurface1.Qy_Slice(iStage, MySLcomb.Y - MySLcomb.Ls / 2.0#, MySLcomb.Y + MySLcomb.Ls / 2.0#, SlidingSurface1, MySearchSlope, DS, tempUserCode, -1, 0, False, 1.0#, False, MySlopePt, P3)
                    For [iS] = 0 To SlidingSurface1.Slices.GetUpperBound(0)
                        ' Adds the uniform surcharge q times slice width to each slice's vertical
                        ' load, then recomputes the slice's vertical sum so later integrations see
                        ' it.
                        SlidingSurface1.Slices([iS]).QsurY = SlidingSurface1.Slices([iS]).QsurY + SlidingSurface1.Slices([iS]).DX * Qs
                        SlidingSurface1.Slices([iS]).SUM_FY = 0.0# : SlidingSurface1.Slices([iS]).SetSumFy()
                    Next
                    JJ = 1
                    FA = 0.0#
                    FB = 0.0#
                    FC = 0.0#
                    FBw = 0.0#
                    ' FA and FB are passed ByRef together with the cap Prd and the cohesion factor
                    ' ULred, and later enter Rps. FC is not assigned in this solution and stays 0.
                    FX = SlidingSurface1.IntegrateSideResistance(True, Prd, ULred, False, FA, FB)
                    FBw = SlidingSurface1.IntegrateBaseCohesion(Lsc)
                    For [iS] = 0 To SlidingSurface1.Slices.GetUpperBound(0)
                        SlidingSurface1.Slices([iS]).EiL = 0.0#
                        ' Sets the fluid force at each slice from the slurry surface Yslurry
                        ' before the normal reactions are computed. The left-side force is zeroed.
                        SlidingSurface1.Slices([iS]).EiR = SlidingSurface1.Slices([iS]).FluidForceAtBase(Yslurry, GammaSL, Lsc)
                    Next
                    FX = SlidingSurface1.IntergrateAndCalculateNormalReactions(Lsc)
                    FBfr = SlidingSurface1.IntegrateBaseFrictionalResistance(Lsc)
                    FT = SlidingSurface1.IntegrateDrivingForcesInSliceDirection(Lsc)
                    ' Adds the net horizontal water-minus-slurry push, projected with the first
                    ' slice's base angle, to the driving force.
                    FT = FT + (Pwh - Pf) * Math.Cos(SlidingSurface1.Slices(0).an)
                    ' Total resistance counts both sides (factor 2) plus base friction and base
                    ' cohesion. FCr keeps only the base terms for the 2D factor.
                    Rps = 2.0# * FA + 2.0# * FC + 2.0# * FB + FBfr + FBw
                    FCr = FBfr + FBw 'FOR FS WITHOUT WATER IN Rps
                    FS = Rps / FT
                    FSp = FCr / FT

                    ' Stores the governing angle's components. Here MyQn holds the normal-reaction
                    ' result FX, MyTw the base friction and MyFXreq the driving force FT.
                    If FS < FoSminAs Then
                        MySLcomb.MyCf(IP) = FBw
                        MySLcomb.MyFXreq(IP) = FT
                        MySLcomb.MyPf(IP) = Pf
                        MySLcomb.MyPub(IP) = Pwat
                        MySLcomb.MyQn(IP) = FX
                        MySLcomb.MyTc(IP) = FA
                        MySLcomb.MyTq(IP) = FC
                        MySLcomb.MyTp(IP) = FB
                        MySLcomb.MyTres(IP) = Rps
                        MySLcomb.MyTw(IP) = FBfr
                        MySLcomb.FSpanel(IP) = FS
                        MySLcomb.ThetaPanel(IP) = Ang
                        FoSminAs = FS
                        tempY = Math.Round(MySLcomb.EL(IP), 2) & "," & Math.Round(FS, 3) & "," & Math.Round(Ang, 1) & "," & Math.Round(Pf / factF, 1)
                        tempY = tempY & "," & Math.Round(Rps / factF, 1) & "," & Math.Round(FBr / factF, 1) & "," & Math.Round(FBf / factF, 1) & "," & Math.Round(Pwat / factF, 1)
                    End If
                    If FSp < FoSminAd Then
                        If MySLcomb.UseActive2D = False Then MySLcomb.FSsimpleWedge(IP) = FSp
                        FoSminAd = FSp
                        MySLcomb.ThetaPanel2(IP) = Ang
                    End If
                    'FACTOR OF SAFETY WITHOUT WATER----------------
                    If MySLcomb.UseActive2D = True Then
                        If Not MySLcomb.UseFSNoWater Then
                            Try
                                TotalActiveForce = UL + RREW + Pwh
                                TotalActiveForce = Math.Max(TotalActiveForce, 1.0#)
                                FOSminAtemp = Pf / TotalActiveForce
                                FOSminAtemp = Math.Min(FOSminAtemp, 10.0#)
                                MySLcomb.FSsimpleWedge(IP) = FOSminAtemp
                            Catch ex As Exception
                                MySLcomb.FSsimpleWedge(IP) = 10.0#
                            End Try
                        Else
                            Try
                                TotalActiveForce = UL + RREW
                                TotalActiveForce = Math.Max(TotalActiveForce, 1.0#)
                                FOSminAtemp = (Pf - Pwh) / TotalActiveForce
                                FOSminAtemp = Math.Min(FOSminAtemp, 10.0#)
                                MySLcomb.FSsimpleWedge(IP) = FOSminAtemp
                            Catch ex As Exception
                                MySLcomb.FSsimpleWedge(IP) = 10.0#
                            End Try
                        End If
                    End If
                Next
                RS3D = RS3D & tempY & vbNewLine
                If MySLcomb.UseActive2D = True Then
                    RS2D = RS2D & Math.Round(MySLcomb.EL(IP), 2) & "," & Math.Round(MySLcomb.FSsimpleWedge(IP), 3) & "," & Math.Round(Pf / (factF * MySLcomb.Ls), 1) & "," & Math.Round(RREW / (factF * MySLcomb.Ls), 1)
                    RS2D = RS2D & "," & Math.Round(Pwh / (factF * MySLcomb.Ls), 1) & "," & Math.Round(ULq(IP) / factF, 3) & vbNewLine
                End If
                If MySLcomb.IntelligentSearch And IP > 1 Then
                    MinAngle = Math.Min(MySLcomb.ThetaPanel(IP), MySLcomb.ThetaPanel2(IP)) - StartAminus
                    MinAngle = Math.Max(1.0#, MinAngle)
                    MaxAngle = Math.Max(MySLcomb.ThetaPanel(IP), MySLcomb.ThetaPanel2(IP)) + StartAplus
                    MaxAngle = Math.Max(30.0#, MaxAngle)
                End If
            Next
            RS3D = " " & vbNewLine & RS3D
            RS2D = " " & vbNewLine & RS2D

            MySLcomb.FSsimpleWedge(0) = 0.0#
            MySLcomb.FSpanel(0) = 0.0#
            MySLcomb.ThetaPanel(0) = 0.0#
            MySLcomb.ThetaPanel2(0) = 0.0#
        End Sub


        ''' <summary>
        ''' Returns Qv as declared. PanelStability calls it for the custom surcharge pattern.
        ''' </summary>
        Public Function VerticalSurcharge(ByVal MyW As Double, ByVal MyXo As Double, ByVal MyXf As Double)
            Dim Qv As Double
            Return Qv
        End Function

        ''' <summary>
        ''' Arrays use reference equality, so this is True only when both arguments are the same
        ''' array object, or both are Nothing, and False otherwise.
        ''' </summary>
        Public Function CompareSlurryCombs(ByVal MyComb1() As SlurryCombination, ByVal MyComb2() As SlurryCombination) As Boolean
            Return MyComb1.Equals(MyComb2)
        End Function

        ''' <summary>
        ''' Draws "Table 4" of combination inputs on the print page: one column per input, with a
        ''' two-line header (label and unit) and one 20-unit-high row per combination. Returns the
        ''' vertical space used below the title so the caller can place the next item.
        ''' </summary>
        Public Function PrintSlurryCombinations(ByVal MySL() As SlurryCombination, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs, ByRef MyI As ProjectInformation) As Integer
            'COLUMNS
            Dim nCol As Integer = MySL.GetUpperBound(0) + 2
            Dim j As Integer
            Dim TextSize As Integer = 14
            Dim X, Y As Double
            Dim Xp, Yp As Single
            ' X holds the vertical position and Y the horizontal start, taken from MyYo and MyXo
            ' respectively.
            X = MyYo : Y = MyXo
            Dim Ptitle As String
            Dim PFont As New Font("Times New Roman", TextSize, FontStyle.Bold)
            Dim p As New Pen(Color.Black)
            Dim hmax, vmax, vx As Single
            Dim hx As Integer
            Dim drawbrush As New SolidBrush(Color.Black)
            Dim fnt As Font
            Dim drawbrush2 As New SolidBrush(Color.Black)
            ' The first index is the table column (1 to 14). Second index 0 is the label, 1 the
            ' unit, and 2 onward one combination each, so nCol = upper bound + 2 is the last row
            ' index.
            Dim stringList(14, nCol) As String
            Dim n As Integer
            Dim MyWidth(14) As Integer
            Dim t As Integer

            stringList(1, 0) = "No"
            stringList(2, 0) = "Boring"
            stringList(3, 0) = "Length"
            stringList(4, 0) = "Width"
            stringList(5, 0) = "Depth"
            stringList(6, 0) = "Slurry at"
            stringList(7, 0) = "g Slurry"
            stringList(8, 0) = "Surch. q"
            stringList(9, 0) = "q Pattern"
            stringList(10, 0) = "Cside R"
            stringList(11, 0) = "Delta Fr"
            stringList(12, 0) = "Delta c"
            stringList(13, 0) = "Delta g"
            stringList(14, 0) = "Depth to GWT"

            If MyI.UnitSystem = ProjectUnits.Imperial Then
                stringList(1, 1) = "  "
                stringList(2, 1) = "  "
                stringList(3, 1) = "(ft)"
                stringList(4, 1) = "(ft)"
                stringList(5, 1) = "(ft)"
                stringList(6, 1) = "(ft)"
                stringList(7, 1) = "(pcf)"
                stringList(8, 1) = "(psf)"
                stringList(9, 1) = " - "
                stringList(10, 1) = "(%)"
                stringList(11, 1) = "(deg)"
                stringList(12, 1) = "(psf)"
                stringList(13, 1) = "(pcf)"
                stringList(14, 1) = "(ft)"

            ElseIf MyI.UnitSystem = ProjectUnits.International Then
                stringList(1, 1) = "  "
                stringList(2, 1) = "  "
                stringList(3, 1) = "(m)"
                stringList(4, 1) = "(m)"
                stringList(5, 1) = "(m)"
                stringList(6, 1) = "(m)"
                stringList(7, 1) = "(kN/m3)"
                stringList(8, 1) = "(kPa)"
                stringList(9, 1) = " - "
                stringList(10, 1) = "(%)"
                stringList(11, 1) = "(deg)"
                stringList(12, 1) = "(kPa)"
                stringList(13, 1) = "(kN/m3)"
                stringList(14, 1) = "(m)"

            End If

            For j = 2 To nCol
                stringList(1, j) = j - 2
                stringList(2, j) = MySL(j - 2).BoringN
                stringList(3, j) = Math.Round(MySL(j - 2).Ls, 2)
                stringList(4, j) = Math.Round(MySL(j - 2).W, 2)
                stringList(5, j) = Math.Round(MySL(j - 2).Dtrench, 2)
                stringList(6, j) = Math.Round(MySL(j - 2).Dslurry, 2)
                stringList(7, j) = Math.Round(MySL(j - 2).Gsl + MySL(j - 2).svGSL, 2)
                ' Uniform q and the pattern index are shown alternately: whichever does not apply
                ' to the combination prints "N/A".
                If MySL(j - 2).UseCustomQ Then
                    stringList(8, j) = "N/A"
                Else
                    stringList(8, j) = Math.Round(MySL(j - 2).q, 2)
                End If
                If MySL(j - 2).UseCustomQ = True Then
                    stringList(9, j) = Math.Round(MySL(j - 2).Qindex, 0)
                Else
                    stringList(9, j) = "N/A"
                End If
                stringList(10, j) = Math.Round(MySL(j - 2).Cred, 3)
                stringList(11, j) = Math.Round(MySL(j - 2).svf, 2)
                stringList(12, j) = Math.Round(MySL(j - 2).svc, 2)
                stringList(13, j) = Math.Round(MySL(j - 2).svG, 2)
                ' Depth to groundwater uses the stored WaterEL and the first node elevation, so EL
                ' must be allocated for each combination.
                stringList(14, j) = Math.Round(MySL(j - 2).EL(0) - MySL(j - 2).WaterEL, 2)
            Next

            MyWidth(1) = 80
            ' Column width follows the label length and replaces the 80 set above. "Depth to GWT"
            ' (12 characters) gives 12 * 5.2 + 15 = 77.4, stored as 77.
            For n = 1 To 14
                MyWidth(n) = stringList(n, 0).Length * 5.2 + 15
            Next
            ev.Graphics.DrawString("Table 4: Slurry Analysis Combinations", PFont, drawbrush, MyXo, MyYo)
            X = X + 25
            'Draw Title
            Xp = Y : t = Y
            MyWidth(0) = 0
            For n = 1 To 14
                hmax = MyWidth(n) : vmax = 40
                ' Columns are placed side by side: each starts where the previous one ended, and
                ' MyWidth(0) = 0 puts the first at the left margin.
                t = t + MyWidth(n - 1) : Xp = t
                Yp = X
                ev.Graphics.DrawRectangle(p, Xp, Yp, hmax, vmax)
                fnt = New Font("Times New Roman", 8, FontStyle.Italic)
                ' Text is roughly centred by character count: header text at 2.5 units per
                ' character and cell text at 3.
                hx = Xp + hmax / 2 - stringList(n, 0).Length * 2.5
                ev.Graphics.DrawString(stringList(n, 0), fnt, drawbrush, hx, X + 10)
                fnt.Dispose()
                fnt = New Font("Times New Roman", 8, FontStyle.Regular)
                hx = Xp + hmax / 2 - stringList(n, 1).Length * 2.5
                ev.Graphics.DrawString(stringList(n, 1), fnt, drawbrush, hx, X + 25) 'Unit
                For j = 2 To nCol
                    vx = Yp + vmax + 20 * (j - 2)
                    ev.Graphics.DrawRectangle(p, Xp, vx, hmax, 20)
                    hx = Xp + hmax / 2 - stringList(n, j).Length * 3
                    ev.Graphics.DrawString(stringList(n, j), fnt, drawbrush, hx, vx + 5)
                Next
                fnt.Dispose()
            Next
            ' Notes are based on the first combination only. vx still holds the last row's top, so
            ' each note goes 20 below the previous line.
            If MySL(0).UseActive2D = True Then
                fnt = New Font("Times New Roman", 8, FontStyle.Regular)
                Ptitle = "Active pressure method used for 2D-Solutions."
                vx = vx + 20
                ev.Graphics.DrawString(Ptitle, fnt, drawbrush, Y, vx)
            End If
            If MySL(0).UseFSNoWater = True Then
                fnt = New Font("Times New Roman", 8, FontStyle.Regular)
                Ptitle = "NOTE: FACTOR OF SAFETY DEFINITION = (Pfluid-Pwater)/ Pdrive, Pdrive does not include Pwater"
                vx = vx + 20
                ev.Graphics.DrawString(Ptitle, fnt, drawbrush, Y, vx)
                vmax = vmax + 20
            End If
            ' Header height plus 20 per row slot plus 20. Three combinations give nCol = 4 and 40
            ' + 80 + 20 = 140, or 160 when the no-water note is drawn.
            PrintSlurryCombinations = vmax + 20 * nCol + 20
        End Function

        ''' <summary>
        ''' Returns the part of MyS from Nstart up to the first MyChar found at or before Nfin,
        ''' without or with that character. "ab,cd" with Nstart 0, Nfin 4 and "," gives "ab", or
        ''' "ab,". Text not found, or Nfin past the end of the string, returns "".
        ''' </summary>
        Public Function GetTextToChar2(ByVal MyS As String, ByVal Nstart As Integer, ByVal Nfin As Integer, ByVal MyChar As String, ByVal ExcludeLastChar As Boolean) As String
            Dim mychar0, mychar00 As Integer
            Dim i As Integer
            Dim nFound As Integer
            Try
                For i = Nstart To Nfin
                    mychar0 = Asc(MyS.Substring(i, 1))
                    mychar00 = Asc(MyChar)
                    Try
                        MyS.Substring(i, 1)
                        MyS.Substring(i + 1, 1)
                    Catch

                    End Try
                    ' Only the first character of MyChar is compared.
                    If mychar0 = mychar00 Then
                        nFound = i
                        If ExcludeLastChar = True Then
                            GetTextToChar2 = MyS.Substring(Nstart, nFound - Nstart)
                        Else
                            GetTextToChar2 = MyS.Substring(Nstart, (nFound + 1) - Nstart)
                        End If
                        Exit Function
                    End If
                Next
                GetTextToChar2 = ""
            Catch ex As Exception
                GetTextToChar2 = ""
            End Try
        End Function

        ''' <summary>
        ''' Fills S with the per-node results of SC for display: the first index is the column (0
        ''' elevation, 1-2 factors, 3-4 angles, 5-13 force components), and the second is the row.
        ''' Rows 0 and 1 are headers and node i goes to row i + 2. The headers are written only when
        ''' IncludeHeadersB is True.
        ''' </summary>
        Public Sub GenerateFSTHtable(ByRef SC As SlurryCombination, ByRef S(,) As String, ByRef IncludeHeadersB As Boolean, ByRef MyI As ProjectInformation)
            'each row: elevation, safety factors, critical angles, Tc, Tq, cf, Tw, Qn, Pf, Pwbot, Tres, Freq
            Dim nPT, nPT2, i As Integer
            ' A combination that was never laid out has EL = Nothing. nPT becomes -1 and the table
            ' keeps only its two header rows.
            Try
                nPT = SC.EL.GetUpperBound(0)
            Catch ex As Exception
                nPT = -1
            End Try
            nPT2 = nPT + 2
            ' ReDim replaces whatever S held. nD = 30 gives EL upper bound 30 and S sized (13,
            ' 32).
            ReDim S(13, nPT2)
            If IncludeHeadersB = True Then
                S(0, 0) = "Elevation" : S(1, 0) = "Safety factor" : S(2, 0) = "Safety factor" : S(3, 0) = "Critical angle 3D" : S(4, 0) = "Critical angle 2D"
                S(5, 0) = "Tc" : S(6, 0) = "Tq" : S(7, 0) = "cf.bot" : S(8, 0) = "Tw.bot" : S(9, 0) = "Qn" : S(10, 0) = "Pf" : S(11, 0) = "Pwbot" : S(12, 0) = "Tres3D" : S(13, 0) = "Freq"

                S(0, 1) = "(" & MyI.UnitL & ")" : S(1, 1) = "3D Analysis" : S(2, 1) = "2D" : S(3, 1) = "(degrees)" : S(4, 1) = "(degrees)"
                S(5, 1) = "(" & MyI.UnitF & ")" : S(6, 1) = "(" & MyI.UnitF & ")" : S(7, 1) = "(" & MyI.UnitF & ")" : S(8, 1) = "(" & MyI.UnitF & ")" : S(9, 1) = "(" & MyI.UnitF & ")" : S(10, 1) = "(" & MyI.UnitF & ")" : S(11, 1) = "(" & MyI.UnitF & ")"
                S(12, 1) = "(" & MyI.UnitF & ")" : S(13, 1) = "(" & MyI.UnitF & ")"
            End If
            If nPT >= 0 Then
                For i = 0 To nPT
                    nPT2 = i + 2
                    S(0, nPT2) = Math.Round(SC.EL(i), 3)
                    S(1, nPT2) = Math.Round(SC.FSpanel(i), 3)
                    S(2, nPT2) = Math.Round(SC.FSsimpleWedge(i), 3)
                    S(3, nPT2) = Math.Round(SC.ThetaPanel(i), 2)
                    S(4, nPT2) = Math.Round(SC.ThetaPanel2(i), 2)
                    S(5, nPT2) = Math.Round(SC.MyTc(i), 1)
                    S(6, nPT2) = Math.Round(SC.MyTq(i), 1)
                    S(7, nPT2) = Math.Round(SC.MyCf(i), 1)
                    S(8, nPT2) = Math.Round(SC.MyTw(i), 1)
                    S(9, nPT2) = Math.Round(SC.MyQn(i), 1)
                    S(10, nPT2) = Math.Round(SC.MyPf(i), 1)
                    S(11, nPT2) = Math.Round(SC.MyPub(i), 1)
                    S(12, nPT2) = Math.Round(SC.MyTres(i), 1)
                    S(13, nPT2) = Math.Round(SC.MyFXreq(i), 1)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Scales stored lengths by U.L, unit weights by U.g and pressures by U.c, optionally
        ''' rounding them to the decimals in U. svf, Cred and SideCRed are left unchanged.
        ''' </summary>
        Public Sub ModifyUnits_TrenchComb(ByRef T As SlurryCombination, ByVal U As UnitConversion, ByVal DoRound As Boolean)

            T.Dslurry *= U.L
            T.Dtrench *= U.L
            Dim i As Integer
            ' EL can be Nothing before layout; the empty Catch then skips the elevations.
            Try
                For i = 0 To T.EL.GetUpperBound(0)
                    T.EL(i) *= U.L
                Next
            Catch ex As Exception

            End Try
            T.Gsl *= U.g

            T.Ls *= U.L
            T.q *= U.c
            T.svc *= U.c
            T.svG *= U.g
            T.svGSL *= U.g

            T.svW *= U.L
            T.W *= U.L
            T.MyMesh *= U.L
            T.svDslurry *= U.L
            T.WaterEL *= U.L
            T.Top *= U.L

            ' MyMesh, svDslurry, WaterEL and Top are converted above but not rounded here.
            If DoRound = True Then
                T.Dslurry = Math.Round(T.Dslurry, U.rL)
                T.Dtrench = Math.Round(T.Dtrench, U.rL)
                Try
                    For i = 0 To T.EL.GetUpperBound(0)
                        T.EL(i) = Math.Round(T.EL(i), U.rL)
                    Next
                Catch ex As Exception

                End Try
                T.Gsl = Math.Round(T.Gsl, U.rg)

                T.Ls = Math.Round(T.Ls, U.rL)
                T.q = Math.Round(T.q, U.rc)
                T.svc = Math.Round(T.svc, U.rc)
                T.svG = Math.Round(T.svG, U.rg)
                T.svGSL = Math.Round(T.svGSL, U.rg)

                T.svW = Math.Round(T.svW, U.rL)
                T.W = Math.Round(T.W, U.rL)

            End If

        End Sub

        ''' <summary>
        ''' Relabels the vertical graph axis with the new length unit and scales its range and grid
        ''' spacing by U.L, with optional rounding to U.rL decimals.
        ''' </summary>
        Public Sub ModifyUnits_GraphAxis(ByRef G As GraphSetting, ByVal U As UnitConversion, ByVal I As ProjectInformation, ByVal DoRound As Boolean)
            G.Ytitle = "El. " & I.UnitL
            G.Ymax *= U.L
            G.Ymin *= U.L
            G.MajorGridY *= U.L
            G.MinorGridY *= U.L
            If DoRound = True Then
                G.Ymax = Math.Round(G.Ymax, U.rL)
                G.Ymin = Math.Round(G.Ymin, U.rL)
                G.MajorGridY = Math.Round(G.MajorGridY, U.rL)
                G.MinorGridY = Math.Round(G.MinorGridY, U.rL)
            End If
        End Sub


        ''' <summary>
        ''' Removes entry n by copying each later entry's settings one slot down, then dropping the
        ''' last slot. Four entries with n = 1 copy 2 to 1 and 3 to 2, leaving three. Any exception
        ''' inside leaves the array as it was at that moment.
        ''' </summary>
        Public Sub EraseComb(ByRef S1() As SlurryCombination, ByRef n As Integer)
            Dim N1, i As Integer
            Try
                N1 = S1.GetUpperBound(0)
                ' Removing from a one-entry array leaves Nothing, not an empty array.
                If N1 = 0 Then S1 = Nothing : Exit Sub
                If n < N1 Then
                    ' Copy moves settings into the existing objects, so the shifted slots keep
                    ' their own name and result arrays. For n at or past the last index, nothing
                    ' is copied and only the last entry is dropped.
                    For i = n To N1 - 1
                        Copy(S1(i + 1), S1(i))
                    Next
                End If
                ReDim Preserve S1(N1 - 1)
            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Writes a GENNAME element holding a "Number" child with the upper bound (-1 for Nothing)
        ''' and then one "SlurryCombination" element per entry, whose ID is its index.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef SL() As SlurryCombination)
            Dim N As Integer
            Dim i As Integer
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "array")
            N = -1
            If SL IsNot Nothing Then N = SL.GetUpperBound(0)
            wn.WriteElementString("Number", N)
            If N >= 0 Then
                For i = 0 To N
                    SL(i).WriteToXML(wn, "SlurryCombination", i)
                Next
            End If
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads the children of a WriteXMLarray element. "Number" allocates the array and each
        ''' "SlurryCombination" fills the next slot in document order, ignoring its ID. "Number"
        ''' must come before the combinations, because a combination read while SL is Nothing raises
        ''' an exception.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As XmlNodeList, ByRef SL() As SlurryCombination)
            SL = Nothing
            Dim N As Integer
            Dim nC As Integer = -1

            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "Number"
                        N = xNode.InnerText
                        ' A negative count leaves SL as Nothing.
                        If N >= 0 Then
                            ReDim SL(N)
                        End If
                    Case "SlurryCombination" 'TRENCH COMB
                        ' Slots are filled by position, so the combination elements must be in
                        ' index order.
                        nC = nC + 1
                        If SL(nC) Is Nothing Then SL(nC) = New SlurryCombination()
                        SL(nC).ReadXML(xNode.ChildNodes)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes one element per setting, with the color as its ARGB integer. EL and the result
        ''' arrays are not written, so a loaded combination needs SetTrenchElevations and a new
        ''' analysis before its results exist.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("name", name)
            wn.WriteElementString("nD", nD)
            wn.WriteElementString("IsActive", IsActive)
            wn.WriteElementString("DSindex", DSindex)
            wn.WriteElementString("MyStage", MyStage)
            wn.WriteElementString("Windex", Windex)
            wn.WriteElementString("MyMesh", MyMesh)
            wn.WriteElementString("MyColor", MyColor.ToArgb)

            wn.WriteElementString("Top", Top)
            wn.WriteElementString("SlurryEL", SlurryEL)
            wn.WriteElementString("WaterEL", WaterEL)
            wn.WriteElementString("X", X)
            wn.WriteElementString("Y", Y)
            wn.WriteElementString("SLcombIsCalculated", SLcombIsCalculated)
            wn.WriteElementString("IncludeFluidFriction", IncludeFluidFriction)

            wn.WriteElementString("BoringN", BoringN)
            wn.WriteElementString("svf", svf)
            wn.WriteElementString("svc", svc)
            wn.WriteElementString("svW", svW)
            wn.WriteElementString("svG", svG)
            wn.WriteElementString("svGSL", svGSL)
            wn.WriteElementString("svDslurry", svDslurry)
            wn.WriteElementString("Dtrench", Dtrench)
            wn.WriteElementString("Dslurry", Dslurry)

            wn.WriteElementString("Gsl", Gsl)
            wn.WriteElementString("SideCRed", SideCRed)
            wn.WriteElementString("q", q)
            wn.WriteElementString("Qindex", Qindex)
            wn.WriteElementString("UseCustomQ", UseCustomQ)

            wn.WriteElementString("Ls", Ls)
            wn.WriteElementString("W", W)
            wn.WriteElementString("GelStrength", GelStrength)
            wn.WriteElementString("UseIncreaseInC_Gel", UseIncreaseInC_Gel)

            wn.WriteElementString("IntelligentSearch", IntelligentSearch)
            wn.WriteElementString("StartAminus", StartAminus)
            wn.WriteElementString("StartAplus", StartAplus)

            wn.WriteElementString("UseActive2D", UseActive2D)
            wn.WriteElementString("UseFSNoWater", UseFSNoWater)
            wn.WriteElementString("UseVerticalSlices", UseVerticalSlices)
            wn.WriteElementString("Cred", Cred)

            wn.WriteElementString("Print2D_Detailed", Print2D_Detailed)
            wn.WriteElementString("Print3D_Detailed", Print3D_Detailed)
            wn.WriteElementString("PrintFS_Enlarged", PrintFS_Enlarged)
            wn.WriteElementString("PrintTH_Enlarged", PrintTH_Enlarged)

            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Matches child elements by name, so their order does not matter. Missing elements keep
        ''' the instance's current values, and unknown elements are skipped. Text is converted
        ''' implicitly, so a malformed value raises an exception.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "name"
                        name = xNode.InnerText
                    Case "nD"
                        nD = xNode.InnerText
                    Case "IsActive"
                        IsActive = xNode.InnerText
                    Case "DSindex"
                        DSindex = xNode.InnerText
                    Case "MyStage"
                        MyStage = xNode.InnerText
                    Case "Windex"
                        Windex = xNode.InnerText
                    Case "MyMesh"
                        MyMesh = xNode.InnerText
                    Case "MyColor"
                        MyColor = System.Drawing.Color.FromArgb(xNode.InnerText)

                    Case "Top"
                        Top = xNode.InnerText
                    Case "SlurryEL"
                        SlurryEL = xNode.InnerText
                    Case "WaterEL"
                        WaterEL = xNode.InnerText
                    Case "X"
                        X = xNode.InnerText
                    Case "Y"
                        Y = xNode.InnerText
                    Case "SLcombIsCalculated"
                        SLcombIsCalculated = xNode.InnerText
                    Case "IncludeFluidFriction"
                        IncludeFluidFriction = xNode.InnerText

                    Case "BoringN"
                        BoringN = xNode.InnerText
                    Case "svf"
                        svf = xNode.InnerText
                    Case "svc"
                        svc = xNode.InnerText
                    Case "svW"
                        svW = xNode.InnerText
                    Case "svG"
                        svG = xNode.InnerText
                    Case "svGSL"
                        svGSL = xNode.InnerText
                    Case "svDslurry"
                        svDslurry = xNode.InnerText
                    Case "Dtrench"
                        Dtrench = xNode.InnerText
                    Case "Dslurry"
                        Dslurry = xNode.InnerText


                    Case "Gsl"
                        Gsl = xNode.InnerText
                    Case "SideCRed"
                        SideCRed = xNode.InnerText
                    Case "q"
                        q = xNode.InnerText
                    Case "Qindex"
                        Qindex = xNode.InnerText
                    Case "UseCustomQ"
                        UseCustomQ = xNode.InnerText

                    Case "Ls"
                        Ls = xNode.InnerText
                    Case "W"
                        W = xNode.InnerText
                    Case "GelStrength"
                        GelStrength = xNode.InnerText
                    Case "UseIncreaseInC_Gel"
                        UseIncreaseInC_Gel = xNode.InnerText


                    Case "IntelligentSearch"
                        IntelligentSearch = xNode.InnerText
                    Case "StartAminus"
                        StartAminus = xNode.InnerText
                    Case "StartAplus"
                        StartAplus = xNode.InnerText

                    Case "UseActive2D"
                        UseActive2D = xNode.InnerText
                    Case "UseFSNoWater"
                        UseFSNoWater = xNode.InnerText
                    Case "UseVerticalSlices"
                        UseVerticalSlices = xNode.InnerText
                    Case "Cred"
                        Cred = xNode.InnerText

                    Case "Print2D_Detailed"
                        Print2D_Detailed = xNode.InnerText
                    Case "Print3D_Detailed"
                        Print3D_Detailed = xNode.InnerText
                    Case "PrintFS_Enlarged"
                        PrintFS_Enlarged = xNode.InnerText
                    Case "PrintTH_Enlarged"
                        PrintTH_Enlarged = xNode.InnerText

                End Select
            Next

        End Sub


    End Class

    ''' <summary>
    ''' Shared combination count. ResetSlurryCombination sets it to 0.
    ''' </summary>
    Public nSlurryCombs As Integer
    ''' <summary>
    ''' Shared combination list. The array overload of AnalyzeTrenchStabilityT stores results here
    ''' by index, so it needs at least as many entries as the SL array passed in.
    ''' </summary>
    Public SLcomb() As SlurryCombination

End Module
