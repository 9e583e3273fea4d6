' Computes two checks on an excavation wall at a construction stage: a unitless system stiffness,
' and a basal stability factor of safety. The stiffness routine takes the largest vertical gap
' between active supports, bounded by the ground levels, and divides the wall's bending stiffness
' by the wall spacing, the water unit weight and that gap to the fourth power. The basal routines
' run each method listed on the stage through a dispatcher that selects an equation by integer
' code, store each result on its method record and return the smallest. Both append their working
' to the shared tempECHO text and, when OptRecordXML is set, to the MyXML report.
Partial Module MOD_BasalFS
    'BasalFS_Equation = 0 : Calculate_BasalFSIndex_Basic
    'BasalFS_Equation = 1 : Calculate_BasalFSIndex_ChineseCode
    'BasalFS_Equation = 2 : Calculate_BasalFSIndex_CircularSlope
    'BasalFS_Equation = 3 : Calculate_BasalFSIndex_Prandtl

    Public Function Calculate_SystemStiffness(ByRef MyN As Integer,
                                              ByRef MyW As Wall,
                                              ByRef SP As List(Of Support),
                                              ByRef ST As Stage,
                                              ByRef MyI As ProjectInformation,
                                              ByRef Windex As Integer,
                                              ByRef tempECHO As String,
                                              ByRef MySpaceS As String,
                                              ByRef OptRecordXML As Boolean,
                                              ByRef MyXML As MyXML_Result,
                                              ByRef MyWi As WallInstance,
                                              ByRef P3 As Project3D_Deep) As Double


        ' LowerBound becomes the lower of two elevations: the last point of the left surface and
        ' the first point of the right surface. Supports at or below it are ignored, and it is
        ' appended later as the bottom level.
        Dim UpperBound As Integer = ST.SurfaceL.GetUpperBound(0)
        Dim LowerBound As Double = ST.SurfaceL(UpperBound).Y

        LowerBound = Math.Min(LowerBound, ST.SurfaceR(0).Y)

        Dim i, j As Integer
        Dim NS As Integer = SP.Count - 1
        Dim Hmax, HH, Hs(), EI, SS As Double, Emat, zT, t, m, d_W, d_H As Double
        Dim tempType As String = ""
        Dim Case1 As Integer = -1
        Dim ShoreTop As Double = ST.WallTopActive
        Dim EtopX As Double, SysS As Double

        ' Collects the elevations of supports active at stage MyN that attach to wall Windex at
        ' either end and sit above LowerBound. Case1 is the last filled index of Hs, so it stays
        ' -1 when no support qualifies.
        For i = 0 To NS
            If SP(i).IsActive(MyN) AndAlso (SP(i).WallIndex = Windex Or SP(i).WallIndexEnd = Windex) AndAlso SP(i).Z > LowerBound Then
                Case1 = Case1 + 1
                ReDim Preserve Hs(Case1)

                Hs(Case1) = SP(i).Z
            End If
        Next i

        ' This pre-ordering does not decide the result, because Hs is sorted again by Array_Sort
        ' before any gaps are taken.
        If Case1 >= 1 Then
            Dim k, l As Integer

            For i = 0 To Case1 - 1
                l = i + 1

                For k = l To Case1 - 1
                    If Hs(k) > Hs(i) Then
                        Call SwapValues(Hs(k), Hs(i))
                    End If
                Next k
            Next i
        End If

        ' With no qualifying support, a single top level stands in for the supports: the higher of
        ' the two surface elevations, capped at the stage's active wall top.
        If Case1 = -1 Then
            Case1 = Case1 + 1
            ReDim Preserve Hs(Case1)

            Dim temp_Hs As Double

            temp_Hs = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)

            Hs(Case1) = Math.Min(ShoreTop, temp_Hs)

        End If

        ' Case1 is at least 0 here in every path, so the bottom level LowerBound is always
        ' appended as the last entry.
        If Case1 >= 0 Then

            Case1 = Case1 + 1
            ReDim Preserve Hs(Case1)

            Hs(Case1) = LowerBound

        End If

        'Identify Y diff ======================================================================================
        ' System stiffness: Cf = EI/(s*wfl*He^4)
        ' Max(Y-He) sorting
        ' identify He         
        '======================================================================================================
        If Case1 >= 0 Then

            ' Hmax starts at 0, and only positive gaps Hs(i) - Hs(i+1) can raise it, so the sort
            ' must leave levels from highest to lowest. Example: supports at 10 and 7 with bottom
            ' 2 give gaps 3 and 5, so Hmax = 5.
            Call Array_Sort(Hs, True)
            For i = 0 To Case1 - 1
                Hmax = Math.Max(Hmax, Hs(i) - Hs(i + 1))
            Next i
        End If

        tempECHO = tempECHO & vbNewLine

        ' Fills Emat (and tempType) with the wall's default material modulus from the project's
        ' material sets; zT is then the equivalent wall thickness derived with that modulus.
        Call WINPARA_SetDefaultWallMaterial(MyW, Windex, tempType, Emat, P3.Concrete, P3.Steel, 0, P3.Timber, P3.RebarSteel)

        zT = PAR_GEN_WALL_TH(MyW, Emat, MyI.UnitSystem, MyI, tempECHO, MySpaceS, False, 0, MyWi, P3, False)

        'Emat is MPa (not L*f/L^2)

        If MyI.UnitSystem = 1 Then
            Emat = Emat * 144
        Else
            Emat = Emat * MyI.ConvE
        End If


        ' Bending stiffness per wall, E x spacing x t^3 / 12. Example: E = 30000, S = 1, t = 0.5
        ' gives 30000 x 0.125 / 12 = 312.5.
        EtopX = Emat * (MyW.S * (zT ^ 3)) / 12

        tempECHO = tempECHO & MySpaceS & "* Calculate EI = Emat x wall spacing x wall equiv. thick^3/12 = " & Math.Round(Emat, 3) & " x " & Math.Round(MyW.S, 3) & " x (" & Math.Round(zT, 3) & ")^3 /12 = " & Math.Round(EtopX, 3) & vbNewLine


        Dim wfl As Double

        'Water density gamma_w
        Select Case MyI.UnitSystem
            ' Systems 1 and 2 use fixed water unit weights. Systems 3 and up scale 10 by the ratio
            ' of the force factors of UnitConvert(1) and UnitConvert(MyI.UnitSystem - 1). Any
            ' other value leaves wfl at 0.
            Case 1  'kips-ft
                wfl = 0.0624
            Case 2  't-m
                wfl = 10.0
            Case Is >= 3  'si n-m..
                wfl = 10 * UnitConvert(1).F / UnitConvert(MyI.UnitSystem - 1).F
        End Select

        ' These report lines are written only when OptRecordXML is set, and they show the values
        ' rounded. The unrounded values are the ones used below.
        If OptRecordXML Then
            MyXML.Add_SimpleEqual("Equivalent wall thickness t", "eq", Math.Round(zT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("Wall material E", "wall", Math.Round(Emat, MyI.RoundF), MyI.UnitS)
            MyXML.Add_FractionTwoByOne("EI", "wall", "s E", "mat", "", "t", "eq", "3", "12", "", "", Math.Round(EtopX, 3), " ")
            MyXML.Add_SimpleEqual("Water density " & GREEK_GAMMA & "w", "w", Math.Round(wfl, 4), MyI.UnitS)

        End If


        If Hmax > 0 Then

            ' Example continuing the numbers above: 312.5 / (1 x 10 x 5^4) = 312.5 / 6250 = 0.05.
            ' The fourth power makes the result very sensitive to the largest support gap.
            SysS = EtopX / (MyW.S * wfl * (Hmax ^ 4))

            tempECHO = tempECHO & MySpaceS & "* System stiffness = EI/(wall spacing x gamma water x H^4) = " & Math.Round(EtopX, 3) & "/[" & Math.Round(MyW.S, 3) & " x " & Math.Round(wfl, 3) & " x " & Math.Round(Hmax, 3) & ")^4] = " & Math.Round(SysS, 1) & vbNewLine

            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Wall spacing s", "", Math.Round(MyW.S, 3), MyI.UnitL)
                MyXML.Add_SimpleEqual("H", "supports", Math.Round(Hmax, 3), MyI.UnitL & " (critical vertical spacing between supports).")
                MyXML.Add_FractionOneByTwo("System stiffness", "", "EI", "wall", "", "s " & GREEK_GAMMA, "w", "", "H", "supports", "4", Math.Round(SysS, 2), " (unitless).")

            End If


        Else
            ' -1 is the sentinel for "not applicable". It is returned when no gap between
            ' consecutive levels is positive, for example when LowerBound is not below the top
            ' level.
            SysS = -1
            tempECHO = tempECHO & MySpaceS & "* System stiffness is not applicable because excavation height is zero "

            ' Unlike the other report lines, this text is added to MyXML whether or not
            ' OptRecordXML is set.
            MyXML.Add_SimpleText("System stiffness is not applicable because excavation height is zero.")
        End If

        Calculate_SystemStiffness = SysS

    End Function

    ''' <summary>
    ''' Runs every basal method configured on the stage and stores each factor of safety in that
    ''' method's FSbasal field. It returns the smallest, so the governing method decides the stage
    ''' result.
    ''' </summary>
    Public Function Calculate_BasalFSIndex(ByRef MyN As Integer,
                                               ByRef MyW As WallResults,
                                               ByVal MyB As Boring,
                                               ByRef ST As Stage,
                                               ByRef STF As Stage,
                                               ByRef MyGWT As GroundWaterStageData,
                                               ByRef MyI As ProjectInformation,
                                               ByRef MySoils As List(Of Soil),
                                               ByRef tempUserCode As General_SoilCode,
                                               ByRef DS As DesignSection,
                                               ByRef Dbase As Double,
                                               ByRef UseCustomLineMode As Boolean,
                                               ByRef tempECHO As String,
                                               ByRef MySpaceS As String,
                                               ByRef OptRecordXML As Boolean,
                                               ByRef MyXML As MyXML_Result,
                                               ByRef Windex As Integer,
                                               ByRef Winst As WallInstance,
                                               ByRef P3 As Project3D_Deep) As Double

        ' The minimum starts at this large value, so a stage with an empty BasalFS_Methods list
        ' returns 1.0000010012E+11 rather than a real factor.
        Dim MinFS As Double = 1.0000010012E+11

        For i As Integer = 0 To ST.BasalFS_Methods.Count - 1

            ' The extra BasalFS_equation argument, placed before Winst, makes this call resolve to
            ' the dispatching overload below, not back to this one.
            ST.BasalFS_Methods(i).FSbasal = Calculate_BasalFSIndex(MyN,
                                                        MyW,
                                                        MyB,
                                                        ST,
                                                        STF,
                                                        MyGWT,
                                                        MyI,
                                                        MySoils,
                                                        tempUserCode,
                                                        DS,
                                                        Dbase,
                                                        UseCustomLineMode,
                                                        tempECHO,
                                                        MySpaceS,
                                                        OptRecordXML,
                                                        MyXML,
                                                        Windex,
                                                        ST.BasalFS_Methods(i).BasalFS_equation,
                                                        Winst,
                                                        P3)

            MinFS = Math.Min(MinFS, ST.BasalFS_Methods(i).FSbasal)

        Next i

        Return MinFS


    End Function

    ''' <summary>
    ''' Dispatches one basal factor-of-safety calculation by equation code 0 to 3, as listed at the
    ''' top of the module, and returns that method's result.
    ''' </summary>
    Public Function Calculate_BasalFSIndex(ByRef MyN As Integer,
                                               ByRef MyW As WallResults,
                                               ByVal MyB1 As Boring,
                                               ByRef ST As Stage,
                                               ByRef STF As Stage,
                                               ByRef MyGWT As GroundWaterStageData,
                                               ByRef MyI As ProjectInformation,
                                               ByRef MySoils As List(Of Soil),
                                               ByRef tempUserCode As General_SoilCode,
                                               ByRef DS As DesignSection,
                                               ByRef Dbase As Double,
                                               ByRef UseCustomLineMode As Boolean,
                                               ByRef tempECHO As String,
                                               ByRef MySpaceS As String,
                                               ByRef OptRecordXML As Boolean,
                                               ByRef MyXML As MyXML_Result,
                                               ByRef Windex As Integer,
                                               ByRef BasalFS_Equation As Integer,
                                               ByRef Winst As WallInstance,
                                               ByRef P3 As Project3D_Deep) As Double

        ' FSb starts at 1, which is what is returned for any equation code outside 0 to 3.
        Dim FSb As Double = 1
        ' The equation routines receive MyB, a new Boring filled from MyB1 by CopyTo, rather than
        ' the MyB1 passed in.
        Dim MyB As New Boring(False, False)
        MyB1.CopyTo(MyB, False, False)

        Select Case BasalFS_Equation

            Case 0
                ' Code 0 is the only branch that passes Windex in the last position.
                FSb = Calculate_BasalFSIndex_Basic(MyN,
                                                   MyW,
                                                   MyB,
                                                   ST,
                                                   STF,
                                                   MyGWT,
                                                   MyI,
                                                   MySoils,
                                                   tempUserCode,
                                                   DS,
                                                   Dbase,
                                                   UseCustomLineMode,
                                                   tempECHO,
                                                   MySpaceS,
                                                   OptRecordXML,
                                                   MyXML,
                                                   Winst,
                                                   P3,
                                                   Windex)

            Case 1
                ' Code 1 receives the same arguments as code 0, except for Windex.
                FSb = Calculate_BasalFSIndex_ChineseCode(MyN,
                                                   MyW,
                                                   MyB,
                                                   ST,
                                                   STF,
                                                   MyGWT,
                                                   MyI,
                                                   MySoils,
                                                   tempUserCode,
                                                   DS,
                                                   Dbase,
                                                   UseCustomLineMode,
                                                   tempECHO,
                                                   MySpaceS,
                                                   OptRecordXML,
                                                   MyXML,
                                                   Winst,
                                                   P3)

            Case 3
                ' Code 3 is listed before code 2; Select Case matches by value, so the order of
                ' the branches does not change which routine runs.
                FSb = Calculate_BasalFSIndex_Prandtl(MyN,
                                                   MyW,
                                                   MyB,
                                                   ST,
                                                   STF,
                                                   MyGWT,
                                                   MyI,
                                                   MySoils,
                                                   tempUserCode,
                                                   DS,
                                                   Dbase,
                                                   UseCustomLineMode,
                                                   tempECHO,
                                                   MySpaceS,
                                                   OptRecordXML,
                                                   MyXML,
                                                   Winst,
                                                   P3)
            Case 2
                ' Code 2 takes P3 first and Windex followed by a True flag at the end, and it
                ' receives no WallInstance.
                FSb = Calculate_BasalFSIndex_CircularSlope(P3,
                                                           MyN,
                                                   MyW,
                                                   MyB,
                                                   ST,
                                                   STF,
                                                   MyGWT,
                                                   MyI,
                                                   MySoils,
                                                   tempUserCode,
                                                   DS,
                                                   Dbase,
                                                   UseCustomLineMode,
                                                   tempECHO,
                                                   MySpaceS,
                                                   OptRecordXML,
                                                   MyXML,
                                                   Windex,
                                                   True)

        End Select

        Return FSb


    End Function


End Module
