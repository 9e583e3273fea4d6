' Builds the per-node, per-stage bending stiffness (EI) of a retaining wall into the EI table of a
' WallResults object, and also assembles the axial load profile for a stage. SetUpWallEI decides
' between two paths. One path fills the whole wall from one section through SetUpWallEI_BASE. The
' other overwrites the base wall's depth range and then adds the stiffness of each active attached
' wall element through SetUpWallEI_WithAddition. Each wall-type setter works out one EI value,
' scales it by a unit factor when the unit index is 2 or more, and writes it over a node range
' through SetOrAddToEI; secant and tangent walls instead build a moment-dependent effective
' inertia. Calc_AxialWallLoad fills stage column MyN of the results' P table from supports, wall
' self-weight, surcharges and line loads.
Imports HelixPile.MOD_Concrete
Imports HelixPile.ModMain
Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.Mod_Math


Partial Module MOD_Walls
    ''' <summary>
    ''' Single-section path: dispatches on the wall type and lets each setter fill EI column n over
    ''' its default range, which spans the whole wall.
    ''' </summary>
    Public Sub SetUpWallEI_BASE(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByRef M() As Double, ByRef MyU As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Wsec As Wall, ByRef UseRT_Wall As Boolean, ByRef Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' When the RT flag is set, nothing is written here, and column n keeps whatever values it
        ' already held.
        If UseRT_Wall = False Then
            Select Case Wsec.WallType
                Case Enums.enumWallType.Soldier_Pile
                    SetUpSoldierPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, P3)
                Case Enums.enumWallType.Sheet_Pile
                    SetUpSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.Secant
                    ' Secant and tangent walls get an explicit range from node 0 to MyW.Nd, so M()
                    ' must hold a moment for each of those nodes.
                    SetUpSecantPileEI(MyW, n, M, 0, MyW.Nd, MyU, DS.ProjectInfo, Wsec, P3.Concrete)
                Case Enums.enumWallType.Tangent
                    SetUpSecantPileEI(MyW, n, M, 0, MyW.Nd, MyU, DS.ProjectInfo, Wsec, P3.Concrete)
                Case Enums.enumWallType.Diaphragm
                    SetUpSlurryWallEI(MyW, n, M, 0, MyW.Nd, MyU, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.SPTC
                    SetUpSPTCwallEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.CustomEI
                    SetUpCustomWallEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.Combined_Sheet_Pile
                    ' The unit system is passed in the slot the other setters use for MyU, and
                    ' this setter takes no moment array.
                    SetUpCombinedSheetPileEI(MyW, n, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.BoxSheet_Pile
                    SetUpBoxSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.TimberSheetPile
                    SetUpTimberSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, P3)
                Case Enums.enumWallType.VinylSheetPile
                    SetUpVinylSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.CorrugatedSheetPile
                    SetUpCorrugatedSheetPileEI(MyW, DS.ProjectInfo, Wsec, n)
                ' No EI is written for this wall type, so the column is left as it was.
                Case Enums.enumWallType.RTWall

            End Select
        End If
    End Sub
    ''' <summary>
    ''' Sets EI column n for wall Windex. If any wall element is attached to this wall, stiffness is
    ''' built piece by piece over elevation ranges; otherwise the single-section path is used.
    ''' </summary>
    Public Sub SetUpWallEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByRef M() As Double, ByRef MyU As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Wsec As Wall, ByRef UseRT_Wall As Boolean, ByRef Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        'SET UP STIFFNESS IN LOWER PART:
        Dim Use_Multi As Boolean = False
        ' Use_Multi becomes True only when at least one element in DS.WallElements has a WallIndex
        ' equal to Windex.
        If DS.WallElements.Count = 0 Then
            Use_Multi = False
        Else
            For Each EL In DS.WallElements
                If EL.WallIndex = Windex Then
                    Use_Multi = True
                    Exit For
                End If
            Next
        End If

        ' The RT flag forces the single-section path even when elements are attached.
        If Use_Multi = False Or UseRT_Wall = True Then
            'USE OLD SINGLE I FACTOR FOR EACH STAGE AND WALL ATTACK ONLY TO BASEWALL
            SetUpWallEI_BASE(MyW, n, M, MyU, DS, Wsec, UseRT_Wall, Windex, P3)
            Exit Sub
        End If
        Dim IndexTop, IndexBot, nD As Integer
        'NOW WE ARE DONE WITH ORIGINAL EI, WE UPDATE WITH THE ATTACHMED WALLELEMENTS
        'LOOP THROUGH ALL WALLELEMENTS THAT ARE ACTIVE, ASSING VALUE TO INDEX
        ' ON TOP OF EACH OTHER
        nD = MyW.GetNd
        'NEED TO SET EI TO EACH ELEMENT INDIVUDALLY. START WITH THE BASE WALL ONLY
        Dim MINEI As Double
        Dim FoundOne As Boolean
        ' The base wall's own section is written only in stages where it is flagged active;
        ' otherwise the attached elements alone supply the stiffness.
        If DS.Staging(Windex).S(n).BaseWallIsActive Then
            IndexTop = Find_iAtEL(MyW.RES.EL, DS.Staging(Windex).MyWall.Top)
            ' The bottom elevation is the top minus the wall length, so the range runs from the
            ' node at Top down to the node at Top − L.
            IndexBot = Find_iAtEL(MyW.RES.EL, DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L)
            IndexTop = Math.Max(IndexTop, 0)
            ' A negative lookup result at the bottom is taken to mean the full depth, and both
            ' indices are then clamped into 0..nD.
            If IndexBot < 0 Then IndexBot = nD
            IndexBot = Math.Min(IndexBot, nD)
            ' AddToValue is False here, so the base wall overwrites its range. Elements added
            ' afterwards then stack on top of this value instead of on stale numbers.
            SetUpWallEI_WithAddition(MyW, n, M, MyU, DS, Wsec, False, Windex, P3, IndexTop, IndexBot, False)
        End If

        'NOW ADD ALL EXTRA WALL ELEMENT I VALUE (MORE ELEMTS CAN BE ACTIVE)
        For Each WE In DS.WallElements
            ' Only elements attached to this wall contribute. Several can be active in the same
            ' stage, and overlapping ranges sum.
            If WE.WallIndex = Windex Then
                '------------THIS HAVE TO BE ALIGE WITH RESULT OBJECTS NODES------------
                'WE.WallIndex="windex-number" is to find all the wallelements that we are interested in to apply I factor on base wall

                Dim iStart As Integer = n
                ' Stages past the end of the element's IsActive array reuse its last entry. For
                ' example, with IsActive(0..3) and n = 5, stage 3 decides both activity and
                ' section.
                iStart = Math.Min(iStart, WE.IsActive.GetUpperBound(0))
                If WE.IsActive(iStart) = True Then
                    Dim myWsec As MOD_Walls.Wall
                    ' Each element can carry a different section per stage, looked up by index in
                    ' the project's wall-section list.
                    myWsec = P3.WallSections(WE.WallProperty(iStart))
                    IndexTop = Find_iAtEL(MyW.RES.EL, WE.Top)
                    IndexBot = Find_iAtEL(MyW.RES.EL, WE.Bottom)
                    IndexTop = Math.Max(IndexTop, 0)
                    If IndexBot < 0 Then IndexBot = nD
                    IndexBot = Math.Min(IndexBot, nD)
                    ' AddToValue is True, so this element's EI is added to whatever its node range
                    ' already holds.
                    SetUpWallEI_WithAddition(MyW, n, M, MyU, DS, myWsec, False, Windex, P3, IndexTop, IndexBot, True)
                End If
            End If
        Next

        ' Finds the smallest positive EI in the column. If no value is positive, 10000 is used
        ' instead.
        MINEI = 1.0E+15
        FoundOne = False
        For i = 0 To MyW.Nd
            If MyW.EI(i, n) > 0 Then
                MINEI = Math.Min(MINEI, MyW.EI(i, n))
                FoundOne = True
            End If
        Next

        If FoundOne = False Then
            MINEI = 10000.0
        End If

        ' Every node still at exactly zero gets that minimum, so no node is left without bending
        ' stiffness. For example, a column of 0, 5e4, 3e4, 0 becomes 3e4, 5e4, 3e4, 3e4.
        For i = 0 To MyW.Nd
            If MyW.EI(i, n) = 0 Then MyW.EI(i, n) = MINEI
        Next
    End Sub

    ''' <summary>
    ''' Range-aware dispatcher: it writes the section's EI from node nStart to nFIN, overwriting or
    ''' adding according to AddToValue.
    ''' </summary>
    Public Sub SetUpWallEI_WithAddition(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByRef M() As Double, ByRef MyU As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Wsec As Wall, ByRef UseRT_Wall As Boolean, ByRef Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal nStart As Integer, ByRef nFIN As Integer, ByVal AddToValue As Boolean)
        If UseRT_Wall = False Then
            Select Case Wsec.WallType
                Case Enums.enumWallType.Soldier_Pile
                    SetUpSoldierPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, P3, nStart, nFIN, AddToValue)
                Case Enums.enumWallType.Sheet_Pile
                    SetUpSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, nStart, nFIN, AddToValue)
                Case Enums.enumWallType.Secant
                    SetUpSecantPileEI(MyW, n, M, nStart, nFIN, MyU, DS.ProjectInfo, Wsec, P3.Concrete, AddToValue)
                Case Enums.enumWallType.Tangent
                    SetUpSecantPileEI(MyW, n, M, nStart, nFIN, MyU, DS.ProjectInfo, Wsec, P3.Concrete, AddToValue)
                Case Enums.enumWallType.Diaphragm
                    SetUpSlurryWallEI(MyW, n, M, nStart, nFIN, MyU, DS.ProjectInfo, Wsec, AddToValue)
                Case Enums.enumWallType.SPTC
                    SetUpSPTCwallEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, nStart, nFIN, AddToValue)
                Case Enums.enumWallType.CustomEI
                    ' The custom and combined-sheet setters receive no range or add flag. Custom
                    ' always overwrites nodes 0..MyW.Nd, and combined uses its defaults (0 to
                    ' GetNd, overwrite).
                    SetUpCustomWallEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.Combined_Sheet_Pile
                    SetUpCombinedSheetPileEI(MyW, n, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, Wsec)
                Case Enums.enumWallType.BoxSheet_Pile
                    SetUpBoxSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, nStart, nFIN, AddToValue)
                Case Enums.enumWallType.TimberSheetPile
                    SetUpTimberSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, P3, nStart, nFIN, AddToValue)
                Case Enums.enumWallType.VinylSheetPile
                    SetUpVinylSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, nStart, nFIN, AddToValue)
                Case Enums.enumWallType.CorrugatedSheetPile
                    SetUpCorrugatedSheetPileEI(MyW, DS.ProjectInfo, Wsec, n, nStart, nFIN, AddToValue)
                Case Enums.enumWallType.RTWall


            End Select
        End If
    End Sub
    ''' <summary>
    ''' Diaphragm wall: EI is the concrete modulus times the Ixx of the first diaphragm entry, and
    ''' it is constant over the range.
    ''' </summary>
    Public Sub SetUpSlurryWallEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByVal nSt As Integer, ByVal nFin As Integer, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, Optional ByVal AddToValue As Boolean = False)
        Dim ConvF As Double
        Dim FinishIndex As Integer
        ConvF = 1.0#
        FinishIndex = nFin
        ' Only a negative end index means "to the last node"; an end index of 0 writes node nSt
        ' through node 0.
        If nFin < 0 Then
            FinishIndex = MyW.GetNd()
        End If

        DetermineUnitConvertor(ModMain.UnitConvert(MyU - 1), ModMain.UnitConvert(MyU - 1))
        If MyU >= 2 Then
            ' Unit factor used throughout this module: 1 for unit index 0 or 1, otherwise
            ' ConvE/ConvEA from the project information.
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        Dim Ic, My_Ixx As Double
        Ic = 0.0#
        My_Ixx = Wsec.Diaphragm(0).Ixx
        Ic = Wsec.Econc * My_Ixx * ConvF 'EIcon = Econc * I
        SetOrAddToEI(MyW, Ic, n, nSt, FinishIndex, AddToValue)
    End Sub
    ''' <summary>
    ''' Soldier pile: EI comes either from a circular or square solid section with a timber modulus,
    ''' from the steel beam, or from reinforced concrete.
    ''' </summary>
    Public Sub SetUpSoldierPileEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef myWsec As Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal nStart As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Boolean = False)
        Dim FIN As Integer = MyW.GetNd()
        ' Unlike the slurry setter, an end index of 0 is treated like the default and spans to
        ' GetNd.
        If nFIN > 0 Then FIN = nFIN
        Dim ConvF, Ix, EIsteel, ConvL As Double
        ConvF = 1.0#
        ' The width is multiplied by 12 when the unit index is below 2, and by ConvLD otherwise.
        ConvL = 12.0
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
            ConvL = MyI.ConvLD
        End If

        If myWsec.WallTypeClassIndex = 33 Then 'wooden pile
            ' W⁴/64 is multiplied by π on the next line, which gives the solid circular inertia
            ' πd⁴/64.
            Ix = (myWsec.W * ConvL) ^ 4 / 64
            EIsteel = System.Math.PI * Ix * P3.Timber(myWsec.TimberMatIndex).E * ConvF
        ElseIf myWsec.WallTypeClassIndex = 42 Then 'amsterdam pole
            ' Solid square section, W⁴/12.
            Ix = (myWsec.W * ConvL) ^ 4 / 12
            EIsteel = Ix * P3.Timber(myWsec.TimberMatIndex).E * ConvF
        Else
            If myWsec.UseReinforcement = False Then
                EIsteel = myWsec.Beam.Ixx * myWsec.Esteel * ConvF
                ' For the two double-channel profile types the steel EI is doubled. Each If tests
                ' a different type, so at most one of them applies.
                If myWsec.Beam.Type = Enums.enumSteelProfileType.UKB_Kilcote_pos And
               myWsec.UseDoubleChannel = True Then EIsteel *= 2.0#
                If myWsec.Beam.Type = Enums.enumSteelProfileType.UKB_Lokalt_kilopos And
                    myWsec.UseDoubleChannel = True Then EIsteel *= 2.0#
            ElseIf myWsec.UseReinforcement = True Then
                ' With reinforcement on, the diaphragm Ixx is multiplied by π and the concrete
                ' modulus instead of using the steel beam.
                EIsteel = myWsec.Econc * System.Math.PI * myWsec.Diaphragm(0).Ixx * ConvF
            End If
        End If
        SetOrAddToEI(MyW, EIsteel, n, nStart, FIN, AddToValue)
    End Sub
    ''' <summary>
    ''' SPTC wall: steel beam EI plus a percentage of the gross rectangular concrete EI, both scaled
    ''' by the unit factor.
    ''' </summary>
    Public Sub SetUpSPTCwallEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, Optional ByVal nST As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Boolean = False)
        Dim ConvF, EIsteel, EIcon As Double
        Dim FIN As Integer = MyW.GetNd()
        If nFIN > 0 Then FIN = nFIN
        ConvF = 1.0#
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        Dim dnum As Integer = 1
        If Wsec.Beam.Type = Enums.enumSteelProfileType.UKB_Kilcote_pos And Wsec.UseDoubleChannel = True Then dnum = 2
        EIsteel = dnum * Wsec.Beam.Ixx * Wsec.Esteel
        ' ConcreteEffectI is a percentage. For example, 50 with Bf = 1 and H = 0.6 gives 0.5 ×
        ' 0.018 = 0.009 times Econc.
        EIcon = Wsec.ConcreteEffectI / 100.0 * (Wsec.Diaphragm(0).Bf * (Wsec.Diaphragm(0).H) ^ 3 / 12) * Wsec.Econc
        EIsteel = ConvF * (EIsteel + EIcon)
        SetOrAddToEI(MyW, EIsteel, n, nST, FIN, AddToValue)
    End Sub
    Public Sub SetUpCustomWallEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall)
        Dim EIsteel, ConvF As Double
        Dim i As Integer
        ConvF = 1.0#
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        EIsteel = Wsec.UserBeams(0).I * Wsec.UserBeams(0).E * ConvF
        For i = 0 To MyW.Nd
            MyW.EI(i, n) = EIsteel
        Next
    End Sub

    ''' <summary>
    ''' Steel sheet pile: section Ixx times Esteel, scaled by the results object's S.
    ''' </summary>
    Public Sub SetUpSheetPileEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, Optional ByVal nStart As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Boolean = False)
        Dim EIsteel, ConvF As Double
        Dim FIN As Integer = MyW.GetNd()
        If nFIN > 0 Then FIN = nFIN
        ConvF = 1.0
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If

        EIsteel = Wsec.Sheet.Ixx * Wsec.Esteel * MyW.S * ConvF
        SetOrAddToEI(MyW, EIsteel, n, nStart, FIN, AddToValue)
    End Sub
    Public Sub SetUpTimberSheetPileEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef myWsec As Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal nSTART As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Boolean = False)
        Dim ConvF, Ix, EIsteel, ConvL As Double
        Dim FIN As Integer
        ConvF = 1.0#
        ConvL = 12.0
        FIN = MyW.GetNd
        If nFIN > 0 Then FIN = nFIN
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
            ConvL = MyI.ConvLD
        End If
        ' Rectangular inertia of thickness W, multiplied on the next line by a width of S·ConvL,
        ' so the pair gives the EI of an S-by-W timber rectangle.
        Ix = (myWsec.W * ConvL) ^ 3 / 12.0
        EIsteel = myWsec.S * ConvL * Ix * P3.Timber(myWsec.TimberMatIndex).E * ConvF

        SetOrAddToEI(MyW, EIsteel, n, nSTART, FIN, AddToValue)
    End Sub
    Public Sub SetUpBoxSheetPileEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, Optional ByVal nST As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Boolean = False)
        Dim EIsteel, ConvF As Double
        Dim FIN As Integer = MyW.GetNd()
        If nFIN > 0 Then FIN = nFIN
        ConvF = 1.0
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        ' Box sheet pile uses the Ixx of its equivalent sheet, scaled by S in the same way as a
        ' plain sheet pile.
        EIsteel = Wsec.MyBoxSheet.SheetEquivalent.Ixx * Wsec.Esteel * MyW.S * ConvF
        SetOrAddToEI(MyW, EIsteel, n, nST, FIN, AddToValue)
    End Sub
    ''' <summary>
    ''' Secant or tangent pile wall. Each node's EI depends on that node's moment M(i) through a
    ''' cracked/uncracked effective inertia; secondary piles are then added, and the range is
    ''' finally averaged so one value covers it.
    ''' </summary>
    Public Sub SetUpSecantPileEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByVal nST As Integer, ByVal nFin1 As Integer, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, ByRef Concrete() As MOD_Materials.StructuralMaterial, Optional ByVal AddToValue As Boolean = False)
        Dim i As Integer
        Dim ConvF, EIcon, b, ax, Alpha, Ieff As Double
        Dim FINuse As Integer = nFin1
        ' Here an end index of 0 or less means the last node, so the range always has at least one
        ' node when nST is 0.
        If nFin1 <= 0 Then FINuse = MyW.GetNd()
        ConvF = 1.0#
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        If Wsec.UseReinforcement = False Then
            If Wsec.Beam.Type <> Enums.enumSteelProfileType.Square_cut_pos Then
                If Wsec.WallType = Enums.enumWallType.Secant Then
                    b = 0.0#
                    ax = Wsec.Beam.D * MyI.ConvDX
                    If ax < Wsec.W Then
                        Alpha = System.Math.Acos(ax / Wsec.W)
                        b = System.Math.Sin(Alpha) * Wsec.W * MyI.ConvLD
                    Else
                        b = 0.0#
                    End If
                    ' The effective concrete width used is the smaller of bf + 2·D and the spacing
                    ' S. For example, bf = 0.3, D = 0.5 and S = 2 give b = 1.3.
                    b = MyW.S 'I assume is the full length beeing the tangent at the surface
                    Dim D1, D2 As Double
                    D1 = Wsec.Beam.bf + 2 * Wsec.Beam.D
                    D2 = b 'THE SECANT LENTH FOR SOLDIERPILE IS 2xflg +2*D
                    b = Math.Min(D1, D2)
                Else
                    b = 0.0#
                    ax = Wsec.Beam.D * MyI.ConvDX
                    ' sin(acos(ax/W))·W equals √(W² − ax²). For W = 1 and ax = 0.6 that is 0.8,
                    ' scaled by ConvLD and then capped at the flange width bf.
                    If ax < Wsec.W Then
                        Alpha = System.Math.Acos(ax / Wsec.W)
                        b = System.Math.Sin(Alpha) * Wsec.W * MyI.ConvLD
                        b = Math.Min(Wsec.Beam.bf, b)   'must be as large as the diameter or flang2*To+W
                    Else
                        b = 0.0#
                    End If
                End If
                Dim dnum As Integer = 1

                ' For the double-channel types, the Ixx and area sent to the inertia routine are
                ' doubled.
                If Wsec.Beam.Type = Enums.enumSteelProfileType.UKB_Kilcote_pos And Wsec.UseDoubleChannel = True Then dnum *= 2
                If Wsec.Beam.Type = Enums.enumSteelProfileType.UKB_Lokalt_kilopos And Wsec.UseDoubleChannel = True Then dnum *= 2
                For i = nST To FINuse
                    'This is the effective I that may have crack beacuse the moemnt is bigger than C_frac = ((2/3)*fc'^1/2)*(I/y)
                    'thus this sub is called for each stage and I is udpated during each iteration stage
                    Ieff = Ieff_SecantWall(b, Wsec.Beam.D, Wsec.Beam.tf, Wsec.Beam.bf, dnum * Wsec.Beam.Ixx, dnum * Wsec.Beam.A, Wsec.Beam.tw, Wsec.Beam.E, Wsec.Econc, Wsec.Fc, M(i), MyU, Wsec.ConcreteEffectI, Wsec.UseCover, Wsec.W * MyI.ConvLD)
                    ' Ieff_SecantWall returns an inertia in steel terms, so it is multiplied by
                    ' Esteel rather than by Econc.
                    MyW.EI(i, n) = Wsec.Esteel * Ieff * ConvF
                Next
            Else
                ' With this profile type, EI is the bare steel beam and no moment dependence
                ' applies.
                For i = nST To FINuse
                    'THIS IS FAILT AS WE DONT ACCOUNT FOR Ixx at the neutral axis, located at the top beam location the lower part
                    'is filled with concrete. 
                    MyW.EI(i, n) = Wsec.Esteel * Wsec.Beam.Ixx * ConvF
                Next
            End If
        ElseIf Wsec.UseReinforcement = True Then
            If Wsec.UsePlainConcrete = False Then
                For i = nST To FINuse
                    ' Both concrete branches give the same value: π times the diaphragm Ixx times
                    ' Econc.
                    MyW.EI(i, n) = Wsec.Econc * System.Math.PI * Wsec.Diaphragm(0).Ixx * ConvF
                Next
            Else
                For i = nST To FINuse
                    MyW.EI(i, n) = Wsec.Econc * System.Math.PI * Wsec.Diaphragm(0).Ixx * ConvF
                Next
            End If
        End If

        ' A reinforced secondary pile adds a constant circular-concrete EI, 0.7·E·πH⁴/64, to every
        ' node in the range.
        If Wsec.HasReinforcedSecondaryPile Then
            Dim ConcIndex As Integer = Wsec.ConcMatIndex
            ' The unreinforced concrete material is used when its index is 0 or more; otherwise
            ' the wall's main concrete index is used.
            If Wsec.UnreinforcedConcMatIndex >= 0 Then ConcIndex = Wsec.UnreinforcedConcMatIndex
            Dim sEc As Double = Concrete(ConcIndex).E
            Dim EIConc As Double = 0.7 * sEc * System.Math.PI * Wsec.SecondaryPile.H ^ 4 / 64 * ConvF
            ' When several empty piles are flagged, the added EI is multiplied by their count.
            If Wsec.Secant_MultipleEmptyPiles Then EIConc *= Wsec.Secant_NemptyPiles
            For i = nST To FINuse
                MyW.EI(i, n) += EIConc
            Next
        End If

        EIcon = 0.0#
        For i = nST To FINuse
            EIcon += MyW.EI(i, n)
        Next
        ' The moment-dependent values are replaced by their arithmetic mean over the range. For
        ' example, 10, 20 and 30 become 20 at all three nodes.
        EIcon = EIcon / (FINuse - nST + 1)
        For i = nST To FINuse
            MyW.EI(i, n) = EIcon
        Next
    End Sub
    ''' <summary>
    ''' Combined sheet pile: the sheet Ixx times Esteel is scaled by the section's own S, not by the
    ''' results object's S.
    ''' </summary>
    Public Sub SetUpCombinedSheetPileEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, Optional ByVal nST As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Boolean = False)
        Dim EIsteel, ConvF As Double
        Dim FIN As Integer = MyW.GetNd()
        If nFIN > 0 Then FIN = nFIN
        ConvF = 1.0
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        EIsteel = Wsec.CombinedSheet.Ixx * Wsec.Esteel * Wsec.S * ConvF
        ' Wall class 46 adds a circular concrete core, πH⁴/64·Econc, reduced by the
        ' ConcreteEffectI percentage.
        If Wsec.WallTypeClassIndex = 46 Then
            'SecantX_InputEffConc
            EIsteel += (Wsec.Diaphragm(0).H) ^ 4 * Math.PI / 64 * Wsec.Econc * Wsec.ConcreteEffectI / 100.0 * ConvF
        End If
        SetOrAddToEI(MyW, EIsteel, n, nST, FIN, AddToValue)
    End Sub
    Public Sub SetUpVinylSheetPileEI(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, Optional ByVal nST As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Integer = 0)
        Dim EIsteel, ConvF As Double
        Dim FIN As Integer = MyW.GetNd()
        If nFIN > 0 Then FIN = nFIN
        ConvF = 1.0
        If MyU >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        ' Vinyl sheet pile uses the vinyl material's modulus with the sheet's Ixx, scaled by the
        ' results object's S.
        EIsteel = Wsec.Sheet.Ixx * Wsec.MyVinylSheet.E * MyW.S * ConvF
        SetOrAddToEI(MyW, EIsteel, n, nST, FIN, AddToValue)
    End Sub
    Public Sub SetUpCorrugatedSheetPileEI(ByRef MyW As MOD_WallResults.WallResults, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As Wall, ByRef n As Integer, Optional ByVal nST As Integer = 0, Optional ByVal nFIN As Integer = -1, Optional ByVal AddToValue As Boolean = False)
        Dim EIsteel, ConvF As Double
        Dim FIN As Integer = MyW.GetNd()
        If nFIN > 0 Then FIN = nFIN
        ConvF = 1.0
        ' The unit index is read from the project information, not from a separate argument.
        If MyI.UnitSystem >= 2 Then
            ConvF = MyI.ConvE / MyI.ConvEA
        End If
        EIsteel = Wsec.CorrugatedSheet.Ixx * Wsec.CorrugatedSheet.E * MyW.S * ConvF
        SetOrAddToEI(MyW, EIsteel, n, nST, FIN, AddToValue)
    End Sub

    ''' <summary>
    ''' Writes or adds val to EI(i, MyN) for every i from nSTART to nD inclusive; nothing happens
    ''' when nD &lt; nSTART. For example, with nSTART = 2, nD = 4 and AddToValue set, nodes 2, 3 and
    ''' 4 each gain val.
    ''' </summary>
    Public Sub SetOrAddToEI(ByRef myw As MOD_WallResults.WallResults, ByRef val As Double, ByRef MyN As Integer, ByRef nSTART As Integer, ByRef nD As Integer, ByRef AddToValue As Boolean)
        If AddToValue = True Then
            For i = nSTART To nD
                myw.EI(i, MyN) += val
            Next
        Else
            For i = nSTART To nD
                myw.EI(i, MyN) = val
            Next
        End If
    End Sub

    ''' <summary>
    ''' Effective inertia of a steel beam cast into a concrete strip of width Beff. It is computed
    ''' in the first unit system and returned in the caller's units, expressed in steel terms and
    ''' never below the beam's own Ixx.
    ''' </summary>
    Public Function Ieff_SecantWall(ByVal Beff As Double, ByVal D As Double, ByVal tf As Double, ByVal bf As Double, ByVal Ixx As Double, ByVal Ast As Double, ByVal Tw As Double, ByVal Esteel As Double, ByVal Econc As Double, ByVal Fc As Double, ByVal M As Double, ByRef MyU As Integer, ByRef concIE As Double, ByRef OptUseFULLPILE As Boolean, ByVal DiamDX As Double) As Double
        'After cracking, tensile stresses are ignored, and the neutral axis moves below the
        'centroid of the combined section, thus making the gross section concrete Moment of Area unconservative.
        Dim ConvR, ConvI, ConvArea, ConvFC, ConvE, ConM As Double
        Dim E_Ratio As Double
        ' ConcreteEffectI arrives as a percentage and is turned into a factor, so 70 becomes 0.7.
        Dim correctionConc As Double = concIE / 100.0
        ConvR = 1.0
        If MyU >= 2 Then
            ' For unit index 2 or more, every length, area, inertia, modulus, strength and moment
            ' is rescaled by the ratio of the active unit table entry to entry 0, so the formulas
            ' below always run in entry 0's units.
            ConvR = UnitConvert(MyU - 1).Dx / UnitConvert(0).Dx 'in 2.540 cm = 1 INCH convert to INCH
            ConvI = UnitConvert(MyU - 1).I / UnitConvert(0).I
            ConvArea = UnitConvert(MyU - 1).A / UnitConvert(0).A
            ConvE = UnitConvert(MyU - 1).E / UnitConvert(0).E
            ConvFC = UnitConvert(MyU - 1).fc / UnitConvert(0).fc
            ConM = UnitConvert(MyU - 1).M / UnitConvert(0).M
            Beff = Beff * ConvR
            D = D * ConvR
            tf = tf * ConvR
            bf = bf * ConvR
            Ixx = Ixx * ConvI
            Ast = Ast * ConvArea
            Tw = Tw * ConvR
            Esteel = Esteel * ConvE
            Econc = Econc * ConvE
            Fc = Fc * ConvFC
            M = M * ConM
            DiamDX = DiamDX * ConvR
        End If
        ' Modular ratio used to transform steel into equivalent concrete.
        E_Ratio = Esteel / Econc

        Dim I_eff, Mcr_kN_m, I_cracked As Double
        If OptUseFULLPILE Then
            ' The full-pile option uses the gross circular area plus the steel's excess stiffness;
            ' otherwise a rectangle Beff × D is combined with the transformed steel.
            I_eff = Math.PI * (DiamDX) ^ 4 / 64.0 + Ixx * (E_Ratio - 1)
        Else
            I_eff = I_rect(Beff, D) + Ixx * E_Ratio   ' Modify if Secant drill is other then 
        End If                         ' the code target that is for 0.1 to 0.2 diameter overlap is about 15 deg in one end
        ' The cracking moment is the gross inertia times a 7.5·√(1000·Fc) rupture stress, divided
        ' by 1000 and by the half-depth D/2.
        Mcr_kN_m = I_eff * System.Math.Sqrt(Fc * 1000) * 7.5 / (1000.0 * (D / 2))
        ' Dividing by the modular ratio converts the concrete-based inertia into steel terms.
        I_eff /= E_Ratio
        ' Below the cracking moment, the same section is used again with the concrete part reduced
        ' by the ConcreteEffectI factor.
        If System.Math.Abs(M) <= Mcr_kN_m Then
            If OptUseFULLPILE Then
                I_eff = Math.PI * (DiamDX) ^ 4 / 64.0 * correctionConc + Ixx * (E_Ratio - 1)
            Else
                I_eff = I_rect(Beff, D) * correctionConc + Ixx * E_Ratio   ' Modify if Secant drill is other then 
            End If                         ' the code target that is for 0.1 to 0.2 diameter overlap is about 15 deg in one end
            Mcr_kN_m = I_eff * System.Math.Sqrt(Fc * 1000) * 7.5 / (1000.0 * (D / 2))
            I_eff /= E_Ratio
            Ieff_SecantWall = I_eff
        Else
            Try
                'CALCULATE CRACKED SECTION
                I_cracked = ICrack_SecantWall(Beff, D, tf, bf, Ixx, Ast, Tw, Esteel, Econc)
                ' Above the cracking moment, gross and cracked inertias are blended by the cube of
                ' Mcr/|M|. For example, at M = 2·Mcr the weights are 0.125 on the gross value and
                ' 0.875 on the cracked value, and the result is capped at the gross value.
                Ieff_SecantWall = (Mcr_kN_m / (System.Math.Abs(M))) ^ 3 * I_eff + (1.0 - (Mcr_kN_m / (System.Math.Abs(M))) ^ 3) * I_cracked
                Ieff_SecantWall = Math.Min(Ieff_SecantWall, I_eff)
            Catch ex As Exception
                ' Any exception in the cracked-section calculation gives 0, and the final Max then
                ' returns the bare Ixx.
                Ieff_SecantWall = 0.0#
            End Try
        End If
        If MyU >= 2 Then
            ' The result and Ixx go back to the caller's units by dividing by the inertia ratio.
            Ieff_SecantWall *= 1.0 / ConvI
            Ixx *= 1.0 / ConvI
        End If
        Return Math.Max(Ieff_SecantWall, Ixx)
    End Function
    ''' <summary>
    ''' Cracked-section inertia: solves a quadratic for the depth of the compression zone, then sums
    ''' the steel about that axis and the compressed concrete block.
    ''' </summary>
    Public Function ICrack_SecantWall(ByVal Beff As Double, ByVal D As Double, ByVal tf As Double, ByVal bf As Double, ByVal Ixx As Double, ByVal Ast As Double, ByVal Tw As Double, ByVal Esteel As Double, ByVal Econc As Double) As Double
        Dim bf_Sec, H_Sec As Double
        Dim E_Ratio As Double
        Dim A_st, A_conc As Double
        Dim Root1, root2 As Double
        E_Ratio = Esteel / Econc

        ' The web thickness is subtracted from the flange width, and the flange thickness from the
        ' depth, to give the inner clear dimensions used in the coefficients below.
        bf_Sec = bf - Tw
        H_Sec = D - tf
        ' Finding the neutral axis again depth:
        ' The compressed conc. + the tensile steel stress is zero so:
        'The compressed concrete + the effective compressed steel =Tensile steel
        A_st = bf_Sec * tf + 2 * bf * D - 2 * bf_Sec * H_Sec

        'teh distance frome the neytral axis and the effective opening concrete area
        A_conc = -bf_Sec * tf ^ 2 - bf * D ^ 2 + bf_Sec * D ^ 2

        'This is a general equation on the form ax^2+bx+c=0
        ' a = beff/(Esteel/Econc) b = A_st c = A_conc
        Dim Ay, Iy As Double
        ' The coefficients are a = Beff/E_Ratio, b = A_st and c = A_conc. If no real root is
        ' found, the bare steel Ixx is returned.
        If Solve_Quadratic(Root1, root2, Beff / E_Ratio, A_st, A_conc) Then
            ' The larger root is taken as the neutral-axis depth. A negative depth also falls back
            ' to Ixx.
            Root1 = Math.Max(Root1, root2) 'The root we need is the highest of the two values. 

            'Calculating the inertia about the neutral axis:
            If Root1 >= 0.0# Then
                ' Parallel-axis term: steel Ixx plus area times the squared distance from the
                ' section mid-depth to the neutral axis, then plus the compressed concrete block
                ' Beff·x³/3.
                Ay = Ixx + Ast * (D / 2 - Root1) ^ 2
                Iy = Beff * Root1 ^ 3 / 3
                ICrack_SecantWall = Ay + Iy
            Else
                ICrack_SecantWall = Ixx
            End If
        Else
            'This should NOT happen
            ICrack_SecantWall = Ixx
        End If
    End Function

    ''' <summary>
    ''' Builds the axial load profile for stage MyN. MyP is resized to the wall's node count, so
    ''' values held in it before this call are lost.
    ''' </summary>
    Public Sub Calc_AxialWallLoad(ByVal MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef MyP() As Double, ByRef UseWallAxialB As Boolean, ByRef WSEC() As Wall, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim i As Integer
        ReDim MyP(DS.Staging(Windex).MyWall.Nd)
        If UseWallAxialB = True Then
            Calc_AxialWallLoadBase(MyN, DS, Windex, MyP, UseWallAxialB, WSEC, MSTL, MCONC, MREB, P3)
            Try
                ' Spreads the base wall moments onto the attached elements. Any exception here is
                ' swallowed, so the axial results above still stand.
                DS.WallElements(0).DistributeBaseWallMomentsToElements(DS.Staging(Windex).Wres, Windex, DS.WallElements, WSEC, MyN, DS.ProjectInfo, False, True, DS, P3)
            Catch ex As Exception
            End Try
        Else
            ' With axial loading switched off, the stage's P column is zeroed instead.
            For i = 0 To DS.Staging(Windex).MyWall.Nd
                DS.Staging(Windex).Wres.RES.P(i, MyN) = 0.0#
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sums the support loads and, when the stage includes wall weight, the wall's dead weight into
    ''' MyP, then copies MyP into P column MyN before adding surcharges and line loads.
    ''' </summary>
    Public Sub Calc_AxialWallLoadBase(ByVal MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef MyP() As Double, ByRef UseWallAxialB As Boolean, ByRef WSEC() As Wall, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim i As Integer
        Try
            ' MyP is sized here only when the caller passes Nothing; Calc_AxialWallLoad always
            ' sizes it beforehand.
            If MyP Is Nothing = True Then ReDim MyP(DS.Staging(Windex).Wres.RES.P.GetUpperBound(0))
            Calc_AxialWallLoadSupports(MyN, DS.Staging(Windex).Wres, MyP, DS.Supports, Windex, P3)
            If DS.Staging(Windex).S(MyN).IncludeWallWeight Then
                Calc_DeadWeightWallToAxial(MyN, DS, WSEC, Windex, MyP, MSTL, MCONC, MREB, P3)
            End If
            ' Copying into the results table happens after both contributions have been added to
            ' MyP. If either step throws, the copy is skipped and the column keeps its previous
            ' values.
            For i = 0 To DS.Staging(Windex).MyWall.Nd
                DS.Staging(Windex).Wres.RES.P(i, MyN) = MyP(i)
            Next
        Catch ex As Exception
        End Try
        ' Surcharges and line loads each run in their own Try, so a failure in one does not
        ' prevent the other from being applied.
        Try
            PAXIAL_VerticalSurcharge(DS.Surcharges, MyN, DS.Staging(Windex).Wres, Windex)
        Catch ex As Exception
        End Try
        Try
            PAXIAL_VerticalLineLoads(DS.LineLoads, DS.Staging(Windex).Wres, Windex, MyN)
        Catch ex As Exception
        End Try
    End Sub

End Module
