' Turns a wall's T-section or inverted T-section reinforcement inputs into the list of positioned
' rebar layers held in ConcreteSection.UserRebars, rebuilding that list from scratch on each call.
' Other routines compare a signed moment against a left or right capacity to give a factored
' utilisation ratio, optionally writing the steps to an XML report, and pick the elevation with
' the highest such ratio for a stage. The remaining routines fill a Wall with default material,
' beam, sheet and diaphragm values scaled to the active unit system, decide whether a wall type
' counts as reinforced concrete and derive a shear reinforcement area from stirrup area and
' spacing, and rework a stage's cantilever displacement profile below excavation under the
' CALTRANS settings.
Partial Module MOD_Walls


    ''' <summary>
    ''' Coordinates put Y from the section bottom, with the flange top at Y = H, and X about the
    ''' centreline, so each layer is a line from (X1,Y1) to (X2,Y2). List positions follow insertion
    ''' order: RStop layers first (0..nLT), then RSbot layers (nLT+1..nLT+nLS+1), then the optional
    ''' inner-flange, side and second web layers. Clearing the list first is what keeps the loop
    ''' indices equal to list positions.
    ''' </summary>
    Public Sub ConcreteTsection_DetermineUserBarsFromWall(ByRef SL As ConcreteSection)


        Dim iL, i2, nLT, nLS As Integer


        ' GetUpperBound returns the last index, so an array holding one layer gives 0; both counts
        ' are one less than the number of layers.
        nLT = SL.RStop.GetUpperBound(0)


        nLS = SL.RSbot.GetUpperBound(0)


        SL.UserRebars.Clear()


        'BARRAS SUPERIOR  (see comments in SP_2_PILE_TSECTION)


        For iL = 0 To nLT


            ' Each top layer spans the flange width Bf, inset at both ends by the cover of layer 0
            ' rather than its own, and sits C below the top face; e.g. H = 40 and C = 3 give Y =
            ' 37.
            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(iL).C = SL.RStop(iL).C


            SL.UserRebars(iL).nBars = SL.RStop(iL).N


            SL.UserRebars(iL).R = SL.RStop(iL).R


            SL.UserRebars(iL).Y1 = SL.H - SL.RStop(iL).C


            SL.UserRebars(iL).Y2 = SL.UserRebars(iL).Y1


            SL.UserRebars(iL).X1 = -SL.Bf / 2 + SL.RStop(0).C


            SL.UserRebars(iL).X2 = SL.Bf / 2 - SL.RStop(0).C


        Next


        '----------------


        ' RS = RSbot


        ' RI = RStop


        '----------------


        ' RS = RSbot


        ' RI = RStop


        'BARRAS VERTICAL


        iL = -1


        ' i2 continues the list position after the top layers while iL restarts at 0 to read
        ' RSbot; bottom layers sit C above the bottom face and span only the web width Tw.
        For i2 = nLT + 1 To nLS + nLT + 1


            iL = iL + 1


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.RSbot(iL).C


            SL.UserRebars(i2).nBars = SL.RSbot(iL).N


            SL.UserRebars(i2).R = SL.RSbot(iL).R


            SL.UserRebars(i2).Y1 = SL.RSbot(iL).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = -SL.Tw / 2 + SL.RSbot(0).C


            SL.UserRebars(i2).X2 = SL.Tw / 2 - SL.RSbot(0).C


        Next i2


        ' From here on i2 is the last used list position, and each later block increments it
        ' before its Add, so i2 equals Count - 1 after every Add.
        i2 = SL.UserRebars.Count - 1


        '-----------------


        'Inner barras for T-section falnge


        'Barras inner de mesa superior


        'Barras inner de mesa superior


        If SL.Tsection_HasInnerFlangeReinf = True Then


            'left side


            i2 = i2 + 1


            ' The two inner-flange layers sit one cover above the flange underside (Y = H - Tf +
            ' C) and each run from the flange edge inside cover to the web face at -Tw/2 or +Tw/2,
            ' giving one layer per flange overhang.
            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.RStop(0).C


            'numero de barras en el layer es 1/2 de las barras inner flange (por eso el /2)


            SL.UserRebars(i2).nBars = SL.Tsection_InnerFlange.nBars / 2


            SL.UserRebars(i2).R = SL.Tsection_InnerFlange.R


            SL.UserRebars(i2).Y1 = SL.H - SL.Tf + SL.RStop(0).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = -SL.Bf / 2 + SL.RStop(0).C


            SL.UserRebars(i2).X2 = -SL.Tw / 2


            'Right side


            i2 = i2 + 1


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.RStop(0).C


            'numero de barras en el layer es 1/2 de las barras inner flange (por eso el /2)


            SL.UserRebars(i2).nBars = SL.Tsection_InnerFlange.nBars / 2


            SL.UserRebars(i2).R = SL.Tsection_InnerFlange.R


            SL.UserRebars(i2).Y1 = SL.H - SL.Tf + SL.RStop(0).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = SL.Bf / 2 - SL.RStop(0).C


            SL.UserRebars(i2).X2 = SL.Tw / 2


        End If


        ' Side bars are generated only when requested with a positive spacing, which also keeps
        ' the division by Tsection_RBspace below from being by zero.
        If SL.Tsection_DefineSideBars = True And SL.Tsection_RBspace > 0 Then


            'NOW SIDEBARS


            Dim Hdisponible, Hin As Double


            Dim nb, iR1 As Integer


            iR1 = SL.RSbot.GetUpperBound(0)


            ' YN is the level of the uppermost bottom layer, the lower limit of the web height
            ' that the side bars fill.
            Dim YN As Double = SL.RSbot(iR1).C


            If iR1 = 0 Then


                ' With a single bottom layer and a second web layer, YN is raised by the stirrup
                ' diameter plus half of each bar diameter, the same sum used for the second web
                ' layer's C below except for its Tsection_Web2ndLayer.C term.
                If SL.Tsection_UseWeb2ndLayer = True Then


                    'need to compute bars


                    YN = SL.RSbot(0).C + SL.Rv.D + SL.RSbot(0).R.D / 2 + SL.Tsection_Web2ndLayer.R.D / 2


                End If


            End If


            Hdisponible = SL.H - SL.Tf - YN


            ' Int floors the ratio and Math.Abs keeps the count non-negative; e.g. H = 40, Tf = 8,
            ' YN = 3 give Hdisponible = 29, and a spacing of 12 gives nb = 2 and Hin = 14.5.
            nb = Math.Abs(Int(Hdisponible / SL.Tsection_RBspace))


            ' When nb is 0 this Double division yields infinity rather than an exception, and Hin
            ' is then not used because of the check that follows.
            Hin = Hdisponible / nb


            If nb > 0 Then


                'barras left side


                i2 = i2 + 1


                ' Each side layer holds nb bars running vertically from the flange underside (Y1 =
                ' H - Tf) down to one spacing above YN (Y2 = YN + Hin) at a fixed X just inside a
                ' web face; with the numbers above, from 32 down to 17.5. This first one is at
                ' +Tw/2 and the next at -Tw/2.
                SL.UserRebars.Add(New ReinforcementLayer())


                SL.UserRebars(i2).C = SL.RSbot(0).C


                SL.UserRebars(i2).nBars = nb 'barras de este lado


                SL.UserRebars(i2).R = SL.Tsection_RBside


                SL.UserRebars(i2).Y1 = SL.H - SL.Tf


                SL.UserRebars(i2).Y2 = YN + Hin


                SL.UserRebars(i2).X1 = SL.Tw / 2 - SL.RSbot(0).C


                SL.UserRebars(i2).X2 = SL.Tw / 2 - SL.RSbot(0).C


                '********************Y, TO SEE


                'barras right side


                i2 = i2 + 1


                SL.UserRebars.Add(New ReinforcementLayer())


                SL.UserRebars(i2).C = SL.RSbot(0).C


                SL.UserRebars(i2).nBars = nb


                SL.UserRebars(i2).R = SL.Tsection_RBside


                SL.UserRebars(i2).Y1 = SL.H - SL.Tf


                SL.UserRebars(i2).Y2 = YN + Hin


                SL.UserRebars(i2).X1 = -SL.Tw / 2 + SL.RSbot(0).C


                SL.UserRebars(i2).X2 = -SL.Tw / 2 + SL.RSbot(0).C


            End If


        End If


        ' The second web layer is added only when there is a single bottom layer; its C stacks the
        ' layer's own offset, the bottom cover, half of each bar diameter and the stirrup
        ' diameter, and its Y equals that C measured from the bottom face.
        If SL.Tsection_UseWeb2ndLayer = True And nLS = 0 Then


            i2 = i2 + 1


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.Tsection_Web2ndLayer.C + SL.RSbot(0).C + SL.RSbot(0).R.D / 2 + SL.Rv.D + SL.Tsection_Web2ndLayer.R.D / 2


            SL.UserRebars(i2).nBars = SL.Tsection_Web2ndLayer.nBars


            SL.UserRebars(i2).R = SL.Tsection_Web2ndLayer.R


            SL.UserRebars(i2).Y1 = SL.UserRebars(i2).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = -SL.Tw / 2 + SL.RSbot(0).C


            SL.UserRebars(i2).X2 = SL.Tw / 2 - SL.RSbot(0).C


        End If


    End Sub
    ''' <summary>
    ''' Same procedure for a section whose flange is at the bottom: top layers span the web width
    ''' Tw, bottom layers span the flange width Bf, and inner-flange bars sit one cover below the
    ''' upper face of the bottom flange at Y = Tf - C. List order and i2 bookkeeping match the
    ''' T-section routine.
    ''' </summary>
    Public Sub ConcreteInvertedTsection_DetermineUserBarsFromWall(ByRef SL As ConcreteSection)


        Dim iL, i2, nLT, nLS As Integer


        nLT = SL.RStop.GetUpperBound(0)


        nLS = SL.RSbot.GetUpperBound(0)


        SL.UserRebars.Clear()


        'BARRAS SUPERIOR  (see comments in SP_2_PILE_TSECTION)


        For iL = 0 To nLT


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(iL).C = SL.RStop(iL).C


            SL.UserRebars(iL).nBars = SL.RStop(iL).N


            SL.UserRebars(iL).R = SL.RStop(iL).R


            SL.UserRebars(iL).Y1 = SL.H - SL.RStop(iL).C


            SL.UserRebars(iL).Y2 = SL.UserRebars(iL).Y1


            SL.UserRebars(iL).X1 = -SL.Tw / 2 + SL.RStop(0).C


            SL.UserRebars(iL).X2 = SL.Tw / 2 - SL.RStop(0).C


        Next


        'RS= RStop


        'RI = RSbot


        'RS= RStop


        'RI = RSbot


        'BARRAS VERTICAL


        iL = -1


        For i2 = nLT + 1 To nLS + nLT + 1


            iL = iL + 1


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.RSbot(iL).C


            SL.UserRebars(i2).nBars = SL.RSbot(iL).N


            SL.UserRebars(i2).R = SL.RSbot(iL).R


            SL.UserRebars(i2).Y1 = SL.RSbot(iL).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = -SL.Bf / 2 + SL.RSbot(0).C


            SL.UserRebars(i2).X2 = SL.Bf / 2 - SL.RSbot(0).C


        Next i2


        i2 = SL.UserRebars.Count - 1


        '-----------------


        'Inner barras for T-section falnge


        'Barras inner de mesa superior


        'Barras inner de mesa superior


        If SL.Tsection_HasInnerFlangeReinf = True Then


            'left side


            i2 = i2 + 1


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.RStop(0).C


            'numero de barras en el layer es 1/2 de las barras inner flange (por eso el /2)


            SL.UserRebars(i2).nBars = SL.Tsection_InnerFlange.nBars / 2


            SL.UserRebars(i2).R = SL.Tsection_InnerFlange.R


            SL.UserRebars(i2).Y1 = SL.Tf - SL.RSbot(0).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = -SL.Bf / 2 + SL.RSbot(0).C


            SL.UserRebars(i2).X2 = -SL.Tw / 2


            'Right side


            i2 = i2 + 1


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.RStop(0).C


            'numero de barras en el layer es 1/2 de las barras inner flange (por eso el /2)


            SL.UserRebars(i2).nBars = SL.Tsection_InnerFlange.nBars / 2


            SL.UserRebars(i2).R = SL.Tsection_InnerFlange.R


            SL.UserRebars(i2).Y1 = SL.Tf - SL.RSbot(0).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = SL.Bf / 2 - SL.RSbot(0).C


            SL.UserRebars(i2).X2 = SL.Tw / 2


        End If


        If SL.Tsection_DefineSideBars = True And SL.Tsection_RBspace > 0 Then


            'NOW SIDEBARS


            Dim Hdisponible, Hin As Double


            Dim nb, iR1 As Integer


            iR1 = SL.RStop.GetUpperBound(0)


            ' YN starts at the lowest top layer, expressed from the bottom as H - C; with a single
            ' top layer and a second web layer it drops further by the stirrup diameter and half
            ' of each bar diameter.
            Dim YN As Double = SL.H - SL.RStop(iR1).C


            If iR1 = 0 Then


                If SL.Tsection_UseWeb2ndLayer = True Then


                    'need to compute bars


                    YN = SL.H - SL.RStop(0).C - SL.Rv.D - SL.RStop(0).R.D / 2 - SL.Tsection_Web2ndLayer.R.D / 2


                End If


            End If


            Hdisponible = SL.H - SL.Tf - YN


            nb = Math.Abs(Int(Hdisponible / SL.Tsection_RBspace))


            Hin = Hdisponible / nb


            If nb > 0 Then


                'barras left side


                i2 = i2 + 1


                SL.UserRebars.Add(New ReinforcementLayer())


                SL.UserRebars(i2).C = SL.RSbot(0).C


                SL.UserRebars(i2).nBars = nb 'barras de este lado


                SL.UserRebars(i2).R = SL.Tsection_RBside


                ' Side layers here run from the top face of the bottom flange (Y1 = Tf) to YN +
                ' Hin, at X just inside the web faces using the top cover.
                SL.UserRebars(i2).Y1 = SL.Tf


                SL.UserRebars(i2).Y2 = YN + Hin


                SL.UserRebars(i2).X1 = SL.Tw / 2 - SL.RStop(0).C


                SL.UserRebars(i2).X2 = SL.Tw / 2 - SL.RStop(0).C


                '********************Y, TO SEE


                'barras right side


                i2 = i2 + 1


                SL.UserRebars.Add(New ReinforcementLayer())


                SL.UserRebars(i2).C = SL.RSbot(0).C


                SL.UserRebars(i2).nBars = nb


                SL.UserRebars(i2).R = SL.Tsection_RBside


                SL.UserRebars(i2).Y1 = SL.Tf


                SL.UserRebars(i2).Y2 = YN + Hin


                SL.UserRebars(i2).X1 = -SL.Tw / 2 + SL.RStop(0).C


                SL.UserRebars(i2).X2 = -SL.Tw / 2 + SL.RStop(0).C


            End If


        End If


        ' Added only with a single top layer; C stacks the top cover, half of each bar diameter
        ' and the stirrup diameter, and Y1 = H - C measures it down from the top face.
        If SL.Tsection_UseWeb2ndLayer = True And nLT = 0 Then


            i2 = i2 + 1


            SL.UserRebars.Add(New ReinforcementLayer())


            SL.UserRebars(i2).C = SL.RStop(0).C + SL.RStop(0).R.D / 2 + SL.Rv.D + SL.Tsection_Web2ndLayer.R.D / 2


            SL.UserRebars(i2).nBars = SL.Tsection_Web2ndLayer.nBars


            SL.UserRebars(i2).R = SL.Tsection_Web2ndLayer.R


            SL.UserRebars(i2).Y1 = SL.H - SL.UserRebars(i2).C


            SL.UserRebars(i2).Y2 = SL.UserRebars(i2).Y1


            SL.UserRebars(i2).X1 = -SL.Tw / 2 + SL.RStop(0).C


            SL.UserRebars(i2).X2 = SL.Tw / 2 - SL.RStop(0).C


        End If


    End Sub


    ''' <summary>
    ''' A non-negative moment is compared with McapL and a negative one with McapR, giving
    ''' FS·|M|/capacity; e.g. M = -50, McapR = 200, FS = 1.5 gives 0.375. A capacity of zero or less
    ''' returns the fixed value 100 instead of dividing.
    ''' </summary>
    Function WALL_STR_CHECK(ByRef M As Double, ByRef McapL As Double, ByRef McapR As Double, ByRef FS As Double) As Double


        Dim FM As Double


        Dim MCapF As Double


        If M >= 0 Then


            MCapF = McapL


        Else


            MCapF = McapR


        End If


        If MCapF > 0 Then


            FM = FS * Math.Abs(M / MCapF)


        Else


            FM = 100.0#


        End If


        WALL_STR_CHECK = FM


    End Function
    ''' <summary>
    ''' Computes the same ratio as the four-argument overload and also adds report lines to MyXML:
    ''' the moment rounded to MyI.RoundM places with its unit, then the ratio rounded to three
    ''' places, labelled for the left or right capacity.
    ''' </summary>
    Function WALL_STR_CHECK(ByRef M As Double, ByRef McapL As Double, ByRef McapR As Double, ByRef FS As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double


        Dim FM As Double


        Dim MCapF As Double


        If M >= 0 Then


            MCapF = McapL


        Else


            MCapF = McapR


        End If


        If MCapF > 0 Then


            FM = FS * Math.Abs(M / MCapF)


            If M >= 0 Then


                MyXML.Add_SimpleEqual("M", "left", Math.Round(M, MyI.RoundM), MyI.UnitM)


                MyXML.Add_FractionTwoByOne("RAT", "M", "FS", "STR", "", "M", "left", "", "M", "CAP.ULT.L", "", Math.Round(FM, 3), " stress check")


            Else


                MyXML.Add_SimpleEqual("M", "right", Math.Round(M, MyI.RoundM), MyI.UnitM)


                MyXML.Add_FractionTwoByOne("RAT", "M", "FS", "STR", "", "M", "right", "", "M", "CAP.ULT.R", "", Math.Round(FM, 3), " stress check")


            End If


        Else


            FM = 100.0#


            ' The zero-capacity case records only the value 100 and its reason, with no moment
            ' line.
            MyXML.Add_SimpleEqual("RAT", "M", "100", " set to this value because section has zero capacity")


        End If


        WALL_STR_CHECK = FM


    End Function


    ''' <summary>
    ''' Returns the index of the largest ratio at stage MyN, taking both StressCheck and
    ''' StressCheckM at every elevation not flagged by DoNotUseBaseWall. Strict &gt; keeps the first
    ''' of equal maxima, and since FSMT starts at 0, the result is 0 when no ratio is positive.
    ''' </summary>
    Function GetCriticalSTR_MomentPoint(ByRef W As WallResults, ByRef MyN As Integer) As Integer


        Dim FSMT As Double
        Dim iSt As Integer = 0
        Dim i As Integer


        For i = 0 To W.RES.EL.GetUpperBound(0)
            If W.RES.DoNotUseBaseWall(i, MyN) = False Then


                If W.RES.StressCheck(i, MyN) > FSMT Then


                    iSt = i
                    FSMT = W.RES.StressCheck(i, MyN)


                End If


                If W.RES.StressCheckM(i, MyN) > FSMT Then


                    iSt = i
                    FSMT = W.RES.StressCheckM(i, MyN)


                End If


            End If
        Next
        GetCriticalSTR_MomentPoint = iSt


    End Function


    ''' <summary>
    ''' Fills MyW with starting values, creating it when it is Nothing. Lengths and dimensions are
    ''' scaled from unit system 0 to the active one through RatioL and RatioD, which stay 1 for
    ''' UnitSystem 0 or 1.
    ''' </summary>
    Sub SetUpDefaultWall(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByVal nST As Integer, ByRef P3 As Project3D_Deep)


        'set up a default fwall


        Dim RatioL As Double = 1.0#


        Dim RatioD As Double = 1.0#


        If MyW Is Nothing Then


            MyW = New Wall()


        End If


        MyW.W = 1.0#


        If MyI.UnitSystem >= 2 Then


            ' UnitConvert is indexed by UnitSystem - 1, so system 2 reads entry 1; the defaults
            ' are written in entry 0's units, and areas are scaled by RatioD squared.
            RatioL = UnitConvert(0).L / UnitConvert(MyI.UnitSystem - 1).L


            RatioD = UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx


            MyW.W = 0.5


        End If


        MyW.Name = "Wall 1"


        MyW.WallType = 1


        MyW.WallTypeClassIndex = 7


        MyW.S = 1.0#


        MyW.Sact = 1.0#


        MyW.Spass = 1.0#


        MyW.Swater = 1.0#


        MyW.UsePileOffset = False


        MyW.PileOffset = 0.0#


        MyW.PileOffsetStiffnessFactor = 0.0#


        MyW.PileOffsetRigidBehavior = False


        MyW.Secant_NemptyPiles = 1


        ' Material values come from the first concrete, rebar steel and steel entries of P3, so
        ' each of those collections needs at least one element.
        MyW.Econc = P3.Concrete(0).E


        MyW.Fc = P3.Concrete(0).Fc


        MyW.FcTP = P3.Concrete(0).FcTP


        MyW.FyRebar = P3.RebarSteel(0).Ft(0)


        MyW.FySteel = P3.Steel(0).Ft(0)


        MyW.Esteel = P3.Steel(0).E


        MyW.Beam.A = 1.0#


        MyW.Beam.bf = MyI.ConvLD


        MyW.Beam.D = 12.0# * RatioD


        MyW.Beam.DES = "CUSTOM"


        MyW.Beam.Ixx = 1.0#


        MyW.Beam.Iyy = 1.0#


        MyW.Beam.k = 2.0#


        MyW.Beam.Sxx = 1.0#


        MyW.Beam.Syy = 1.0#


        MyW.Beam.T = 10.0#


        MyW.Beam.tf = 1.0#


        MyW.Beam.tw = 1.0#


        MyW.Beam.Type = 0


        MyW.Beam.IsComposite = False


        MyW.Beam.IsCustom = False


        MyW.Beam.IsFlat = False


        MyW.Beam.E = MyW.Esteel


        MyW.Beam.Fy = MyW.FySteel


        MyW.LxUnbraced_Subgrade = 5


        MyW.Lb = Math.Round(3 * RatioL, 1)


        MyW.Sheet.A = Math.Round(10 * RatioD ^ 2, 1)


        MyW.Sheet.b = Math.Round(24 * RatioD, 2)


        MyW.Sheet.Country = "USA"


        MyW.Sheet.Designation = "CUSTOM"


        MyW.Sheet.h = Math.Round(24 * RatioD, 2)


        MyW.Sheet.HotRolled = "HR"


        MyW.Sheet.Interlock = " "


        MyW.Sheet.Ixx = 100.0#


        MyW.Sheet.Manufacturer = " "


        MyW.Sheet.Shape = "Z"


        MyW.Sheet.Sxx = 50.0#


        MyW.Sheet.Sxx = 50.0#


        MyW.Sheet.Tf = Math.Round(0.5 * RatioD, 2)


        MyW.Sheet.Tw = Math.Round(0.5 * RatioD, 2)


        MyW.Sheet.W = 1.0#


        MyW.Sheet.Alpha = 45.0#


        'initialize diaphragm


        ReDim MyW.Diaphragm(0)


        MyW.Diaphragm(0) = New ConcreteSection(0)


        ' Runs before the RSbot(0) and RStop(0) assignments below, which index layer 0 of both
        ' arrays.
        Call SlabResetReinforcementLayers(MyW.Diaphragm(0), 0, 0)


        MyW.Diaphragm(0).nLtop = 0


        MyW.Diaphragm(0).nLbot = 0


        MyW.Diaphragm(0).UseMultipleLayers = False


        MyW.UnreinforcedConcMatIndex = -1


        MyW.UseMultipleSlabs = False


        ReDim MyW.Lslabsection(0)


        MyW.Lslabsection(0) = 20.0#


        MyW.Diaphragm(0).H = Math.Round(24 * RatioD, 2)


        MyW.Diaphragm(0).Bf = MyI.ConvLD


        ' Area and Ixx are derived from H and Bf, so both must be assigned before these lines.
        MyW.Diaphragm(0).A = Math.Round(MyW.Diaphragm(0).H * MyW.Diaphragm(0).Bf, 2)


        MyW.Diaphragm(0).RSbot(0).Ast = 1.0#


        MyW.Diaphragm(0).RStop(0).Ast = 1.0#


        MyW.Diaphragm(0).Tw = MyI.ConvLD


        MyW.Diaphragm(0).RSbot(0).C = Math.Round(3.0# * RatioD, 2)


        MyW.Diaphragm(0).RStop(0).C = Math.Round(3.0# * RatioD, 2)


        MyW.Diaphragm(0).E = P3.Concrete(0).E


        MyW.Diaphragm(0).Fall = 0.0#


        MyW.Diaphragm(0).Fc = P3.Concrete(0).Fc


        MyW.Diaphragm(0).Fmax = 0.0#


        MyW.Diaphragm(0).Fy = P3.RebarSteel(0).Ft(0)


        MyW.Diaphragm(0).Type = 0


        MyW.Diaphragm(0).Ixx = Math.Round(I_rect(MyW.Diaphragm(0).Bf, MyW.Diaphragm(0).H), 0)


        MyW.Diaphragm(0).Iyy = Math.Round(I_rect(24.0#, 12.0#), 0)


        MyW.Diaphragm(0).Mmax = 0.0#


        MyW.Diaphragm(0).Name = "CUSTOM"


        MyW.Diaphragm(0).RSbot(0).N = 2


        MyW.Diaphragm(0).RStop(0).N = 2


        MyW.Diaphragm(0).RSbot(0).R = Rebars(6)


        MyW.Diaphragm(0).RStop(0).R = Rebars(6)


        MyW.Diaphragm(0).Section = "CUSTOM"


        MyW.Diaphragm(0).Tf = Math.Round(24 * RatioD, 1)


        MyW.Diaphragm(0).Tw = 0.0#


        MyW.Diaphragm(0).W = 0.3


        MyW.gConc = P3.Concrete(0).g


        MyW.gSteel = P3.Steel(0).g


        MyW.FcTP = P3.Concrete(0).FcTP


        MyW.UseReinforcement = False


        MyW.UsePlainConcrete = False


        MyW.LagPositionUser = 0.0#


        MyW.LagIndex_Conc = 0


        MyW.LagIndex_Timber = 0


        MyW.LagType = 0


        MyW.LagPosition = 0


        MyW.Lag_Settings = New LaggingAnalysisSettings


        MyW.MyBoxSheet = New MOD_BoxSheetPiles.BoxSheetPile


    End Sub
    ''' <summary>
    ''' Types 0, 2 and 3 count as reinforced only with UseReinforcement on and UsePlainConcrete off,
    ''' type 4 always does, and types 1, 5 or any other value return False; IsRect is False only in
    ''' the reinforced 0/2/3 cases. Ashear is twice the Rv bar area per Sv spacing over ConvDX, e.g.
    ''' Ast = 0.2, Sv = 10, ConvDX = 1 gives 0.04.
    ''' </summary>
    Function WallUsesRConcrete(ByRef MyW As Wall, ByRef IsRect As Boolean, ByRef Ashear As Double, ByRef MyI As ProjectInformation) As Boolean


        Dim b As Boolean = False


        Dim br As Boolean = True


        Ashear = 0


        Select Case MyW.WallType


            Case 0


                If MyW.UseReinforcement = True And MyW.UsePlainConcrete = False Then


                    b = True


                    br = False


                    'need to define for this case!


                    Try


                        Ashear = 2 * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)


                    Catch ex As Exception


                        ' Only thrown exceptions land here; a zero Sv divides as Double to
                        ' infinity without throwing.
                        Ashear = 0


                    End Try


                End If


            Case 1


                b = False


            Case 2


                If MyW.UseReinforcement = True And MyW.UsePlainConcrete = False Then


                    b = True


                    br = False


                    Try


                        Ashear = 2 * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)


                    Catch ex As Exception


                        Ashear = 0


                    End Try


                End If


            Case 3


                If MyW.UseReinforcement = True And MyW.UsePlainConcrete = False Then


                    b = True


                    br = False


                    Try


                        Ashear = 2 * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)


                    Catch ex As Exception


                        Ashear = 0


                    End Try


                End If


            Case 4


                b = True


                br = True


                'need to define for this case!


                Try


                    ' Type 4 replaces the factor 2 with Bf / Sh, the number of Sh spacings across
                    ' the diaphragm width; e.g. Bf = 12 and Sh = 6 give 2.
                    Ashear = MyW.Diaphragm(0).Bf / MyW.Diaphragm(0).Sh * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)


                Catch ex As Exception


                    Ashear = 0


                End Try


            Case 5


                b = False


        End Select


        IsRect = br


        WallUsesRConcrete = b


    End Function


    ''' <summary>
    ''' Same rules as the overload above but reading Diaphragm(iSLB) instead of the first diaphragm;
    ''' an invalid iSLB is caught by the Try, so Ashear falls back to 0 while the return value and
    ''' IsRect are still set by type.
    ''' </summary>
    Function WallUsesRConcrete(ByRef MyW As Wall, ByRef IsRect As Boolean, ByRef Ashear As Double, ByRef MyI As ProjectInformation, ByRef iSLB As Integer) As Boolean


        Dim b As Boolean = False


        Dim br As Boolean = True


        Ashear = 0


        Select Case MyW.WallType


            Case 0


                If MyW.UseReinforcement = True And MyW.UsePlainConcrete = False Then


                    b = True


                    br = False


                    'need to define for this case!


                    Try


                        Ashear = 2 * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)


                    Catch ex As Exception


                        Ashear = 0


                    End Try


                End If


            Case 1


                b = False


            Case 2


                If MyW.UseReinforcement = True And MyW.UsePlainConcrete = False Then


                    b = True


                    br = False


                    Try


                        Ashear = 2 * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)


                    Catch ex As Exception


                        Ashear = 0


                    End Try


                End If


            Case 3


                If MyW.UseReinforcement = True And MyW.UsePlainConcrete = False Then


                    b = True


                    br = False


                    Try


                        Ashear = 2 * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)


                    Catch ex As Exception


                        Ashear = 0


                    End Try


                End If


            Case 4


                b = True


                br = True


                'need to define for this case!


                Try


                    Ashear = MyW.Diaphragm(iSLB).Bf / MyW.Diaphragm(iSLB).Sh * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)


                Catch ex As Exception


                    Ashear = 0


                End Try


            Case 5


                b = False


        End Select


        IsRect = br


        WallUsesRConcrete = b


    End Function
    ''' <summary>
    ''' ElExc lies ReqToe below the excavation elevation, ELFix sits (100 - DoFixDepthPercent)% of
    ''' ReqToe above ElExc, and ELZero is midway between them; e.g. excavation at 0, ReqToe = 20 and
    ''' 30% give ElExc = -20, ELFix = -6 and ELZero = -13.
    ''' </summary>
    Sub CALTRANS_AdjustCantileverWallDisplacements(ByRef MyST As Stage, ByRef MyW As WallResults, ByRef DR_Side As Integer, ByRef MyN As Integer)




        Dim iExc As Integer = MyW.RES.iExc(MyN)
        Dim DEL As Double = MyW.RES.EL(iExc)
        Dim ElExc As Double = DEL - MyST.ReqToe
        Dim iExc2 As Integer = Find_iAtEL(MyW, ElExc)
        ' Nothing changes when no element is found at the toe elevation.
        If iExc2 < 0 Then Exit Sub

        Dim ELFix As Double = ElExc + MyST.ReqToe * (100 - MyST.CALTRANS_Settings.DoFixDepthPercent) / 100
        Dim iFix As Integer = Find_iAtEL(MyW, ELFix)

        Dim ELZero As Double = (ELFix + ElExc) / 2
        Dim iZero As Integer = Find_iAtEL(MyW, ELZero)


        Dim i As Integer

        ' Displacements are edited in a local copy, and this routine writes MyW.dx only in the
        ' final loop, after both realignments and the sign flip.
        Dim dxE(MyW.RES.EL.GetUpperBound(0)) As Double

        For i = 0 To MyW.RES.EL.GetUpperBound(0)
            dxE(i) = MyW.dx(i, MyN)
        Next i

        ' The value at iZero is saved before the realignment between iZero and iFix and restored
        ' after it, so the realignment from iExc2 to iZero starts from the original displacement
        ' at iZero.
        Dim iZero_dx As Double = dxE(iZero)
        Reallign_DX(MyN, MyW, iZero, iFix, dxE, 0, 0, False, True, False)
        dxE(iZero) = iZero_dx
        Reallign_DX(MyN, MyW, iExc2, iZero, dxE, 0, 0, False, False, False)

        ' Displacements from iZero through iExc2 change sign; if iZero is greater than iExc2 the
        ' loop does not run.
        For i = iZero To iExc2
            dxE(i) *= -1
        Next

        For i = 0 To MyW.RES.EL.GetUpperBound(0)
            MyW.dx(i, MyN) = dxE(i)
        Next i


    End Sub


End Module
