' Helpers for retaining-wall sections in the MOD_Walls module. They reshape an anchored wall's
' displacement profile below the anchor level, draw a steel pile outline as a polygon, decide
' trimming and passive or active spacing, read lagging thickness and arching angle, and compute a
' section's EI. They also give new IDs to sections that lack one, find sections by tag, and
' compare two sections field by field. SecantPile_2ndReinf_Mcapacity reads MyWsec.SecondaryPile,
' which SetSecondaryPileSection creates and sizes. WallSectionMatches fills missing sub-objects on
' both arguments with defaults, so comparing sections can change them.
Option Strict Off
Option Explicit On
Imports System.Math
Imports MathNet.Numerics
Imports ZedGraph
Imports DevExpress.Utils.About


Partial Module MOD_Walls

    ''' <summary>
    ''' Rewrites column MyN of MyW.dx below the anchor level. The profile is first realigned between
    ''' ToFixHi and iSP, and every entry past ToFixLo is zeroed. If the profile below the anchor
    ''' later crosses zero, the stretch from that crossing to ToFixLo is rebuilt so that it returns
    ''' to zero at ToFixLo.
    ''' </summary>
    Public Sub CALTRANS_AdjustAnchWallDisplacements(ByRef MyST As Stage, ByRef MyW As WallResults, ByRef DR_Side As Integer,
                                                    ByRef iSP As Integer, ByRef MyN As Integer)

        ' FixLoEL is the elevation one required toe length below the anchor level. FixHiEL lies
        ' DoFixDepthPercent of that toe length further up. Example: anchor at 10, ReqToe 6, 30
        ' percent gives FixLoEL 4 and FixHiEL 4 + 6·0.7 = 8.2.
        Dim ToFixLo, ToFixHi As Integer, FixLoEL, FixHiEL As Double

        'Find extents of 0 range
        Dim AnchIndex As Integer = MyW.RES.iExc(MyN)
        ' AnchIndex is the result index stored for stage MyN in RES.iExc, and all searches further
        ' down start just after it.
        Dim ELAnch As Double = MyW.RES.EL(AnchIndex)

        Dim H0 As Double = ELAnch - MyST.ReqToe
        FixLoEL = H0 - 0

        ' Find_iAtEL turns an elevation into the matching index of the result arrays.
        ToFixLo = Find_iAtEL(MyW, FixLoEL)


        FixHiEL = FixLoEL + MyST.ReqToe * (100# - MyST.CALTRANS_Settings.DoFixDepthPercent) / 100
        ToFixHi = Find_iAtEL(MyW, FixHiEL)

        ' Stage MyN's column is copied into a flat array so that the Reallign_ helpers can work on
        ' one vector, and it is written back afterwards.
        Dim wDX(MyW.RES.EL.GetUpperBound(0)) As Double
        Dim i As Integer
        For i = 0 To MyW.RES.EL.GetUpperBound(0)
            wDX(i) = MyW.dx(i, MyN)
        Next
        Reallign_DX_AtTwoPoints(MyN, MyW, ToFixHi, iSP, wDX)

        ' Entries after ToFixLo are set to exactly zero. If ToFixLo is already the last index,
        ' nothing is cleared.
        If ToFixLo < wDX.GetUpperBound(0) Then
            For i = ToFixLo + 1 To wDX.GetUpperBound(0)
                wDX(i) = 0.0#
            Next i
        End If

        For i = 0 To MyW.RES.EL.GetUpperBound(0)
            MyW.dx(i, MyN) = wDX(i)
        Next

        'Move the zero to the 10% of HMREQ
        Dim DXMinMax As Double = 0
        ' DXMINMAXindex stays -1 when no sign change is found. In that case the whole reshaping
        ' block is skipped.
        Dim DXMINMAXindex As Integer = -1
        ' DR_Side picks the sign convention. For values ≤ 0 the search looks for the first point
        ' below the anchor where dx drops from positive to zero or negative. Otherwise it looks
        ' for the reverse change, from negative to zero or positive.
        If DR_Side <= 0 Then


            For i = 0 To AnchIndex
                DXMinMax = System.Math.Max(DXMinMax, MyW.dx(i, MyN))
            Next

            For i = AnchIndex + 1 To MyW.RES.EL.GetUpperBound(0)
                If MyW.dx(i, MyN) <= 0 And MyW.dx(i - 1, MyN) > 0 Then
                    DXMINMAXindex = i
                    Exit For
                End If
            Next i
        Else
            For i = 0 To AnchIndex
                DXMinMax = min(DXMinMax, MyW.dx(i, MyN))
            Next

            For i = AnchIndex + 1 To MyW.RES.EL.GetUpperBound(0)
                If MyW.dx(i, MyN) >= 0 And MyW.dx(i - 1, MyN) < 0 Then
                    DXMINMAXindex = i
                    Exit For
                End If
            Next i


        End If

        ' Runs only when a crossing was found. Here wDX still holds the values written back above.
        If DXMINMAXindex > 0 Then

            ' newZero is the midpoint between the crossing and ToFixLo. CInt rounds halves to
            ' even, so crossing 5 and ToFixLo 8 gives 6.5, which becomes 6.
            Dim newZero As Integer = CInt((DXMINMAXindex + ToFixLo) / 2)


            ' Whatever the first Reallign_DX call leaves at newZero is replaced by the saved value
            ' before the second call uses that point as its start.
            Dim testX = wDX(newZero)
            Reallign_DX(MyN, MyW, newZero, DXMINMAXindex, wDX, 0, 0, False, True, False)
            wDX(newZero) = testX
            Reallign_DX(MyN, MyW, ToFixLo, newZero, wDX, 0, 0, False, False, False)

            Dim iFromZeroToNewToe As Integer

            ' Values from the crossing down to newZero change sign, and newZero itself is then
            ' forced to zero.
            For i = DXMINMAXindex To newZero
                wDX(i) *= -1
            Next i

            iFromZeroToNewToe = DXMINMAXindex

            wDX(newZero) = 0
            ' The part below newZero is filled with negated values read from just after the
            ' crossing onward. Example: crossing 5, ToFixLo 9, newZero 7. Index 8 takes -wDX(6),
            ' and index 9 takes -wDX(7), which is 0, so the profile ends at zero at ToFixLo.
            For i = newZero + 1 To ToFixLo
                iFromZeroToNewToe += 1
                wDX(i) = -wDX(iFromZeroToNewToe)
            Next

            ' Only indices after the crossing are written back, so dx at DXMINMAXindex itself
            ' keeps the value it had before this block.
            For i = DXMINMAXindex + 1 To ToFixLo
                MyW.dx(i, MyN) = wDX(i)
            Next i


        End If

    End Sub


    ''' <summary>
    ''' Resets GRP and adds one eight-point polygon for a soldier pile. Above the ground lines the
    ''' outline is only the beam depth wide, centred in the pile width. Below them it is the full
    ''' width Wsec.W, down to Top - L. Points run clockwise from the top-left beam edge.
    ''' </summary>
    Public Sub SteelPileWall_GenGRP(ByRef GRP As System.Drawing.Drawing2D.GraphicsPath, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef DS As DesignSection, ByRef Xdraw As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Wsec As Wall)

        ' Wflg is the beam depth converted into drawing length units. It is centred within Wpile
        ' by offsetting half the difference on each side.
        Dim Wflg As Double = Wsec.Beam.D * DS.ProjectInfo.ConvDX
        Dim Wpile As Double = Wsec.W

        Dim X(7), Y(7) As Double

        X(0) = Xdraw + 0.5 * (Wpile - Wflg)
        Y(0) = MyW.Top

        X(7) = Xdraw + 0.5 * (Wpile + Wflg)
        Y(7) = MyW.Top

        GRP.Reset()
        Dim YR, YL As Double
        ' The right ground level comes from the first SurfaceR point and the left one from the
        ' last SurfaceL point, which are the points next to the wall.
        YR = ST.SurfaceR(0).Y
        YL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y

        ' Both ground levels are clamped between the pile top and its tip, so the polygon never
        ' goes outside the pile length.
        YR = min(YR, MyW.Top)
        YR = max(YR, MyW.Top - MyW.L)
        YL = min(YL, MyW.Top)
        YL = max(YL, MyW.Top - MyW.L)


        Y(1) = YL
        ' When the ground is below the top, the outline steps in from the beam edge to the full
        ' pile edge at ground level. When the ground is at the top, both points sit on the pile
        ' edge and there is no step.
        If YL < MyW.Top Then
            X(1) = X(0)
        Else
            X(1) = Xdraw
        End If
        X(2) = Xdraw
        Y(2) = YL
        X(3) = Xdraw
        Y(3) = MyW.Top - MyW.L
        X(4) = Xdraw + Wsec.W
        Y(4) = Y(3)
        X(5) = X(4)
        Y(5) = YR

        If YR < MyW.Top Then
            X(6) = X(7)
        Else
            X(6) = X(4)
        End If
        Y(6) = YR

        Dim Pt(7) As PointF
        ' GenPointsF converts the model coordinates to screen points using the origin Xo, Yo and
        ' the graph settings.
        GenPointsF(Pt, X, Y, Xo, Yo, MyG)
        GRP.AddPolygon(Pt)

    End Sub

    ''' <summary>
    ''' True only for soldier or pipe piles that have neither reinforcement nor plain concrete and
    ''' whose width W, rounded to 3 decimals, is greater than the converted beam depth. Soldier
    ''' piles are then always trimmed, and pipe piles follow CutWallFace. Example: W 0.6 with a beam
    ''' depth of 0.5 gives True for a soldier pile.
    ''' </summary>
    Public Function TrimWall(ByRef MyWW As Wall, ByRef MyI As ProjectInformation) As Boolean

        TrimWall = False
        If MyWW.WallType = WallTypeEnum.Soldier_Piles Or MyWW.WallType = WallTypeEnum.Pipe_Piles Then
            If Not MyWW.UseReinforcement And Not MyWW.UsePlainConcrete Then
                If Math.Round(MyWW.W, 3) > Math.Round(MyWW.Beam.D * MyI.ConvDX, 3) Then
                    If MyWW.WallType = WallTypeEnum.Soldier_Piles Then
                        TrimWall = True
                    ElseIf MyWW.WallType = WallTypeEnum.Pipe_Piles Then
                        TrimWall = MyWW.CutWallFace
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the wall spacing S unless the wall is a soldier pile. For soldier piles an effective
    ''' width B is chosen, turned into a spacing, reduced by 10% when B came from the trimmed width,
    ''' and capped at S.
    ''' </summary>
    Public Function SetPassiveWallSpacing_CN_CODE(ByRef MyW As Wall, ByRef MyI As ProjectInformation) As Double
        Dim W As Double
        Dim B As Double
        Dim Trimmed As Boolean
        SetPassiveWallSpacing_CN_CODE = MyW.S
        If MyW.WallType = WallTypeEnum.Soldier_Piles Then
            W = MyW.W
            If MyW.UseReinforcement = False Then
                ' An unreinforced pile whose beam depth is at least W uses the converted flange
                ' width. Otherwise the pile width W is used and the section is treated as trimmed.
                If Math.Round(MyW.Beam.D * MyI.ConvDX, 3) >= Math.Round(W, 3) Then
                    B = MyW.Beam.bf * MyI.ConvDX
                Else
                    B = W
                    Trimmed = True
                End If
            Else
                B = W
                Trimmed = True
            End If

            Dim Bcr As Double = 1
            Dim Bfillet As Double = 5
            ' In UnitSystem 1 both limits are scaled by feet per metre, so Bcr and Bfillet keep
            ' the same physical size in either unit system.
            If MyI.UnitSystem = 1 Then
                Bcr *= 3.280839895013123
                Bfillet *= 3.280839895013123
            End If


            ' Example in metres: B 0.6 is at most Bcr 1, so the spacing is 1.5·0.6 + 5 = 5.9.
            ' Trimmed gives 5.31, and with S = 2 the result is 2.
            If B <= Bcr Then
                SetPassiveWallSpacing_CN_CODE = 1.5 * B + Bfillet
            Else
                SetPassiveWallSpacing_CN_CODE = B + Bfillet
            End If

            If Trimmed = True Then
                SetPassiveWallSpacing_CN_CODE *= 0.9
            End If
            SetPassiveWallSpacing_CN_CODE = min(SetPassiveWallSpacing_CN_CODE, MyW.S)
        End If


    End Function


    ''' <summary>
    ''' The active spacing is always the wall spacing S, without change.
    ''' </summary>
    Public Function SetActiveWallSpacing_CN_CODE(ByRef MyW As Wall, ByRef MyI As ProjectInformation) As Double
        SetActiveWallSpacing_CN_CODE = MyW.S
    End Function

    ''' <summary>
    ''' Looks up the lagging thickness in the project's timber or concrete lagging tables through
    ''' the wall's stored index. Steel lagging uses the wall's own thickness. Any other lagging type
    ''' returns 0.
    ''' </summary>
    Public Function WallLaggingThick(ByRef W As Wall, ByRef P3 As Project3D_Deep) As Double

        WallLaggingThick = 0
        Select Case W.LagType

            Case LaggingType.Timber
                WallLaggingThick = P3.TimberLaggingSections(W.LagIndex_Timber).Thick
            Case LaggingType.Concrete
                WallLaggingThick = P3.ConcreteLaggingSections(W.LagIndex_Conc).MySlab.H
            Case LaggingType.Steel
                WallLaggingThick = W.Lag_SteelT

        End Select


    End Function

    ''' <summary>
    ''' Only concrete lagging has an arching angle, taken from the concrete lagging table. Every
    ''' other lagging type returns 0.
    ''' </summary>
    Public Function WallLaggingArchingAngle(ByRef W As Wall, ByRef ConcreteLaggingSections() As ConcreteLagging) As Double

        WallLaggingArchingAngle = 0
        Select Case W.LagType

            Case LaggingType.Concrete
                WallLaggingArchingAngle = ConcreteLaggingSections(W.LagIndex_Conc).ArchAngle

        End Select


    End Function


    ''' <summary>
    ''' Starts from -1, so an empty array, or one whose IDs are all -1, returns -1.
    ''' </summary>
    Public Function GetMaxWallSectionID(ByRef W() As Wall) As Integer

        GetMaxWallSectionID = -1
        For i = 0 To W.GetUpperBound(0)
            GetMaxWallSectionID = max(GetMaxWallSectionID, W(i).ID)
        Next

    End Function

    ''' <summary>
    ''' Gives each section with ID -1 a new ID above the current maximum, in array order. Example:
    ''' IDs {3, -1, 7, -1} become {3, 8, 7, 9}. If every ID is -1, numbering starts at 0.
    ''' </summary>
    Public Sub ExamineWallSectionIDs(ByRef W() As Wall)

        Dim MaxID As Integer = GetMaxWallSectionID(W)

        For i = 0 To W.GetUpperBound(0)
            If W(i).ID = -1 Then
                MaxID += 1
                W(i).ID = MaxID
            End If
        Next

    End Sub


    ''' <summary>
    ''' Returns a plate-style bending stiffness, modulus × TH³ / 12, scaled by the project's force
    ''' and length conversion factors. DummyS is a local that only the PAR_GEN_WALL_TH call can set.
    ''' In every other branch it stays 0, and so does the result.
    ''' </summary>
    Public Function GetWallEI(ByRef P3 As Project3D_Deep, ByRef MyW As Wall, ByRef Windex As Integer,
                              ByRef MC() As StructuralMaterial, ByRef MST() As StructuralMaterial,
                              ByRef DS As DesignSection, Optional ByRef UseKingPile As Boolean = False) As Double


        Dim IgnoreWallHoopLiner As Boolean

        Dim DummyS As Double
        Dim TH As Double
        Dim Tstr As String
        IgnoreWallHoopLiner = (DS.ShapeType = 2 And DS.IgnoreWallHoopAction)

        Dim D5 As String = "   "
        ' Wall types ordered before CombinedPileWall, and Hybrid, use a unit thickness.
        If MyW.WallType < WallTypeEnum.CombinedPileWall Or MyW.WallType = WallTypeEnum.Hybrid Then
            TH = 1
        ElseIf MyW.WallType = WallTypeEnum.CombinedPileWall Then


        ElseIf MyW.WallType = WallTypeEnum.SheetPileWall Then

        ElseIf MyW.WallType = WallTypeEnum.Diaphragm Then
            TH = PAR_GEN_WALL_TH(MyW, DummyS, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, Tstr, D5, UseKingPile, DS.ShapeType, DS.Staging(Windex).MyWall, P3, DS.IgnoreWallHoopAction)
        End If

        DummyS *= DS.ProjectInfo.ConvFY * (DS.ProjectInfo.ConvLD ^ 2)
        GetWallEI = DummyS * (TH ^ 3) / 12


    End Function


    ''' <summary>
    ''' Creates the secondary pile section if it is missing, then makes it circular with the first
    ''' diaphragm's depth as its diameter. It must run before SecantPile_2ndReinf_Mcapacity, which
    ''' reads this section.
    ''' </summary>
    Public Sub SetSecondaryPileSection(ByRef W As Wall, ByRef MyI As ProjectInformation)

        If W.SecondaryPile Is Nothing Then
            W.SecondaryPile = New ConcreteSection(0)
            W.SecondaryPile.Name = "Secondary pile reinforcement"
        End If

        W.SecondaryPile.Type = ConcreteSectiontype.CircularSect
        W.SecondaryPile.H = W.Diaphragm(0).H

        ' A different empty-pile size overrides the diameter. The value is converted to length
        ' units and rounded to RoundDX decimals.
        If W.Secant_EmptyPile_Different Then
            W.SecondaryPile.H = Math.Round(W.Secant_EmptyPile_Size * MyI.ConvLD, MyI.RoundDX)
        End If

        ' Circular area πD²/4. For example, D = 0.8 gives about 0.503.
        W.SecondaryPile.A = (W.SecondaryPile.H ^ 2) * PI / 4

    End Sub

    ''' <summary>
    ''' Checks each result point of a secant pile wall. The capacity of the main diaphragm sections
    ''' is combined with that of the secondary piles. The moment-only check goes into StressCheckM,
    ''' and the combined check goes into StressCheck. Capacities divided by FS are stored in MultR
    ''' and MultL.
    ''' </summary>
    Public Sub SecantPile_2ndReinf_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults,
                                          ByVal MyP() As Double,
                                            ByRef MCONC() As StructuralMaterial,
                                           ByRef MREB() As StructuralMaterial,
                                           ByRef DS As DesignSection, ByRef CC As ConcreteCode, ByRef FS As Double, ByRef MyWsec As Wall, ByRef PHI_GFRP As Double,
                                           ByRef P3 As Project3D_Deep)

        Dim RC As New RCsolver
        Dim CodeIndex As Integer = DS.ConcCodeIndex
        Dim Code As Integer
        ' Only ACI and EC2 set the solver code. Any other concrete code leaves Code at 0.
        If CC.IsACI Then
            Code = RC.Codes.ACI318_08
        ElseIf CC.IsEC2 Then
            Code = RC.Codes.EC2
        End If
        RC.Code_Selected = Code
        RC.CurrentConcreteCode = CodeIndex
        Dim MyI As Integer


        Dim Ndiaph As Integer = MyWsec.Diaphragm.GetUpperBound(0)

        Dim SectDiaph(Ndiaph) As ConcreteSection
        Dim SectDDiaph(Ndiaph) As ConcreteDetailedSection
        Dim MpDiaph(Ndiaph), NpDiaph(Ndiaph) As Double

        Dim KPR, KPL As Double
        Dim MultL, MultR As Double
        Dim IndexWallStr As Integer

        ' Temporary concrete sections are built from the wall's diaphragm layers, and their
        ' envelopes are filled in the loop further down.
        Set_Dummy_ConcreteSectionsFromWall(RC, MyWsec, SectDiaph, CodeIndex, False, 4, False, DS.ProjectInfo)

        Dim MyDumSectD As New ConcreteDetailedSection
        Dim KT As Double
        KT = RC.Return_kt(P3.GeneralInfo, ConcreteCodes(CodeIndex))
        ' The secondary pile's design strengths must be set before its detailed section and
        ' interaction envelope are generated from it.
        MyWsec.SecondaryPile.Fcd = RC.Return_Fcd(MyWsec.SecondaryPile.Fc, ConcreteCodes(CodeIndex).gConc, ConcreteCodes(CodeIndex).acc, KT)
        MyWsec.SecondaryPile.Fyd = RC.Return_Fyd(ConcreteCodes(CodeIndex), MyWsec.SecondaryPile.Fy, ConcreteCodes(CodeIndex).gSteel, DS.ProjectInfo)


        MyDumSectD.SetFromConcreteSection(MyWsec.SecondaryPile, 0, True, True, True, 0, True, 1, MCONC, MREB, DS.ProjectInfo)
        MyDumSectD.GenerateEnvelope(MREB, MCONC, MyWsec.SecondaryPile, ConcreteCodes(CodeIndex), PHI_GFRP, P3.GeneralInfo, False, False, 0)
        Array_Copy(MyDumSectD.Menv, MyWsec.SecondaryPile.Menv, -1)
        Array_Copy(MyDumSectD.Nenv, MyWsec.SecondaryPile.Nenv, -1)



        ' KPL and KPR are the secondary pile's allowable moments at zero axial load. They are
        ' added to the main section's capacities in the pure-moment check.
        MyWsec.SecondaryPile.DetermineAllowableMomentsFromEnvelope(KPL, KPR, 0, True)
        MultL = 0.5#
        MultR = 0.5#
        Dim Nempty As Integer = 1
        Dim EIE As Double

        Dim EIC As Double = MyWsec.Diaphragm(0).Ixx
        EIC *= P3.Concrete(MyWsec.ConcMatIndex).E


        Dim cmatI As Integer
        cmatI = MyWsec.ConcMatIndex

        If MyWsec.UnreinforcedConcMatIndex >= 0 Then
            cmatI = MyWsec.UnreinforcedConcMatIndex
        End If

        ' Stiffness of one secondary pile: a fixed coefficient × H⁴ × E. The unreinforced concrete
        ' material is used when one is set.
        EIE = 0.03436116964863836 * MyWsec.SecondaryPile.H ^ 4 * P3.Concrete(cmatI).E


        ' Axial and moment loads are split by stiffness: MultL goes to the main section and MultR
        ' to the secondary piles.
        MultL = EIC / (EIC + EIE)
        MultR = 1 - MultL


        ' With several empty piles, their moment capacities are multiplied by the count, and MultR
        ' becomes the share of a single pile. Example: EIC 3, EIE 1, two piles gives MultL 3/5 =
        ' 0.6 and MultR 0.2 each.
        If MyWsec.Secant_MultipleEmptyPiles Then
            Nempty = MyWsec.Secant_NemptyPiles
            KPL *= MyWsec.Secant_NemptyPiles
            KPR *= MyWsec.Secant_NemptyPiles


            MultL = EIC / (EIC + MyWsec.Secant_NemptyPiles * EIE)
            MultR = (1 - MultL) / Nempty
        End If


        For MyI = 0 To Ndiaph
            SectDDiaph(MyI) = New ConcreteDetailedSection
            SectDDiaph(MyI).SetFromConcreteSection(SectDiaph(MyI), 0, True, True, True, 0, True, 1, MCONC, MREB, P3.GeneralInfo)
            SectDDiaph(MyI).GenerateEnvelope(MREB, MCONC, SectDiaph(MyI), ConcreteCodes(CodeIndex), PHI_GFRP, P3.GeneralInfo, False, False, 0)
            Array_Copy(SectDDiaph(MyI).Menv, SectDiaph(MyI).Menv, -1)
            Array_Copy(SectDDiaph(MyI).Nenv, SectDiaph(MyI).Nenv, -1)
            SectDiaph(MyI).DetermineAllowableMomentsFromEnvelope(MpDiaph(MyI), NpDiaph(MyI), 0, True)
        Next

        Dim tM, tP As Double
        Dim tFS As Double

        Dim SL, SR As Double
        Dim MwCap, PwCap, MwAux, PwAux As Double
        Dim MsCap, PsCap, MsAux, PsAux As Double

        ' Points flagged DoNotUseBaseWall keep their earlier check values. Each other point uses
        ' the diaphragm section given by SlabIndex.
        For IndexWallStr = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(IndexWallStr, MyN) = False Then
                SR = MpDiaph(MyW.SlabIndex(IndexWallStr)) + KPL
                SL = NpDiaph(MyW.SlabIndex(IndexWallStr)) + KPR
                ' With user rebars, the check uses different capacities for the two moment
                ' directions. Otherwise SR is used for both.
                If SectDiaph(MyW.SlabIndex(IndexWallStr)).UseUserRebars = True Then
                    MyW.StressCheckM(IndexWallStr, MyN) = WALL_STR_CHECK(MyW.M(IndexWallStr, MyN), SR, SL, FS)
                Else

                    MyW.StressCheckM(IndexWallStr, MyN) = WALL_STR_CHECK(MyW.M(IndexWallStr, MyN), SR, SR, FS)

                End If

                MyW.StressCheck(IndexWallStr, MyN) = MyW.StressCheckM(IndexWallStr, MyN)

                ' A zero axial load keeps the pure-moment result. Otherwise capacities are taken
                ' again at each member's share of the axial load.
                If MyP(IndexWallStr) = 0 Then
                Else
                    SectDiaph(MyW.SlabIndex(IndexWallStr)).DetermineAllowableMomentsFromEnvelope(SR, SL, MultL * MyP(IndexWallStr), True)
                    MyWsec.SecondaryPile.DetermineAllowableMomentsFromEnvelope(tM, tP, MultR * MyP(IndexWallStr), True)

                    SR += tM * Nempty
                    SL += tP * Nempty
                    Dim tR As Double = WALL_STR_CHECK(MyW.M(IndexWallStr, MyN), SR, If(SectDiaph(MyW.SlabIndex(IndexWallStr)).UseUserRebars, SL, SR), FS)
                    MyW.StressCheckM(IndexWallStr, MyN) = tR

                    ' The load-vector capacities give an interaction ratio: FS × |(M, P)| /
                    ' |(Mcap, Pcap)|. If an exception is thrown, the ratio is set to 100.
                    SectDiaph(MyWsec.Diaphragm.GetUpperBound(0)).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(SectDiaph(MyW.SlabIndex(IndexWallStr)), MwCap, PwCap, MwAux, PwAux, MultL * MyW.M(IndexWallStr, MyN), MultL * MyP(IndexWallStr), False)
                    MyWsec.SecondaryPile.DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MyWsec.SecondaryPile, MsCap, PsCap, MsAux, PsAux, MultR * MyW.M(IndexWallStr, MyN), MultR * MyP(IndexWallStr), False)


                    MwCap += MsCap * Nempty
                    PwCap += PsCap * Nempty
                    Try
                        tFS = FS * Math.Sqrt(MyW.M(IndexWallStr, MyN) ^ 2 + MyP(IndexWallStr) ^ 2) / Math.Sqrt(MwCap ^ 2 + PwCap ^ 2)
                    Catch ex As Exception
                        tFS = 100.0#
                    End Try

                    ' The governing value is the larger of the moment-only check and the vector
                    ' ratio.
                    MyW.StressCheck(IndexWallStr, MyN) = max(MyW.StressCheckM(IndexWallStr, MyN), tFS)


                End If

                ' Without user rebars, both stored multipliers use SR.
                If SectDiaph(MyW.SlabIndex(IndexWallStr)).UseUserRebars Then
                    MyW.MultR(IndexWallStr, MyN) = SR / FS
                    MyW.MultL(IndexWallStr, MyN) = SL / FS
                Else
                    MyW.MultR(IndexWallStr, MyN) = SR / FS
                    MyW.MultL(IndexWallStr, MyN) = SR / FS
                End If

            End If
        Next



    End Sub

    ''' <summary>
    ''' Case-insensitive search by tag. Returns the first matching section, or Nothing for a Nothing
    ''' tag or when no section matches.
    ''' </summary>
    Public Function GetWallSectionByTag(ByRef W() As Wall, ByRef tag As String) As Wall

        If tag Is Nothing Then
            Return Nothing
        End If

        For i = 0 To W.GetUpperBound(0)
            If W(i).Tag.ToUpper = tag.ToUpper Then
                Return W(i)
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Same search as GetWallSectionByTag, but returns the position, with -1 for a Nothing tag or
    ''' no match.
    ''' </summary>
    Public Function GetWallSectionIndexByTag(ByRef W() As Wall, ByRef tag As String) As Integer

        If tag Is Nothing Then
            Return -1
        End If

        Dim tI As Integer = -1

        For i = 0 To W.GetUpperBound(0)
            If W(i).Tag.ToUpper = tag.ToUpper Then
                Return i
            End If
        Next

        Return tI

    End Function


    ''' <summary>
    ''' Returns False only when the first section that matches W1 is at index 0. A Nothing array, no
    ''' match, or a first match at a later index all give True.
    ''' </summary>
    Public Function WallSectionMatchingIndex(ByRef W1 As Wall, ByRef W() As Wall) As Boolean

        If W Is Nothing Then
            Return True
        End If

        For i = 0 To W.GetUpperBound(0)
            If WallSectionMatches(W1, W(i)) Then
                Return i <> 0
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Compares two sections field by field with exact equality and returns False at the first
    ''' difference. Doubles must therefore be identical, so values that differ only by rounding
    ''' fail. Nothing sub-objects on both sides are filled with defaults, and a Nothing W2 is
    ''' replaced by a new Wall.
    ''' </summary>
    Public Function WallSectionMatches(ByRef W1 As Wall, ByRef W2 As Wall) As Boolean

        If W2 Is Nothing Then
            W2 = New Wall
        End If

        If W1.Lag_Settings Is Nothing Then
            W1.Lag_Settings = New LaggingAnalysisSettings
        End If

        If W2.Name <> W1.Name Then
            Return False
        End If

        If W2.WallType <> W1.WallType Then
            Return False
        End If

        If W2.PileType <> W1.PileType Then
            Return False
        End If

        If W2.WallTypeClassIndex <> W1.WallTypeClassIndex Then
            Return False
        End If

        If W2.PipeIsCustom <> W1.PipeIsCustom Then
            Return False
        End If

        If W2.PipesIncludeConcreteCap <> W1.PipesIncludeConcreteCap Then
            Return False
        End If

        If W2.Lb <> W1.Lb Then
            Return False
        End If


        If W2.W <> W1.W Then
            Return False
        End If

        If W2.S <> W1.S Then
            Return False
        End If

        If W2.Swater <> W1.Swater Then
            Return False
        End If

        If W2.Fc <> W1.Fc Then
            Return False
        End If

        If W2.Econc <> W1.Econc Then
            Return False
        End If

        If W2.FyRebar <> W1.FyRebar Then
            Return False
        End If

        If W2.Esteel <> W1.Esteel Then
            Return False
        End If

        If W2.FySteel <> W1.FySteel Then
            Return False
        End If


        If W2.vP <> W1.vP Then
            Return False
        End If

        If W2.Spass <> W1.Spass Then
            Return False
        End If

        If W2.Sact <> W1.Sact Then
            Return False
        End If

        If W2.PileOffset <> W1.PileOffset Then
            Return False
        End If

        If W2.PileOffsetRigidBehavior <> W1.PileOffsetRigidBehavior Then
            Return False
        End If

        If W2.PileOffsetStiffnessFactor <> W1.PileOffsetStiffnessFactor Then
            Return False
        End If

        If W2.UsePileOffset <> W1.UsePileOffset Then
            Return False
        End If

        If W2.gSteel <> W1.gSteel Then
            Return False
        End If

        If W2.gConc <> W1.gConc Then
            Return False
        End If


        If W2.UseReinforcement <> W1.UseReinforcement Then
            Return False
        End If

        If W2.UsePlainConcrete <> W1.UsePlainConcrete Then
            Return False
        End If

        If W2.FcTP <> W1.FcTP Then
            Return False
        End If


        If W2.FillWConcrete <> W1.FillWConcrete Then
            Return False
        End If

        If W2.UseCover <> W1.UseCover Then
            Return False
        End If

        If W2.UsePipeThread <> W1.UsePipeThread Then
            Return False
        End If

        If W2.ThreadReduce <> W1.ThreadReduce Then
            Return False
        End If

        If W2.ConcreteEffectI <> W1.ConcreteEffectI Then
            Return False
        End If

        If W2.LxUnbraced_Subgrade <> W1.LxUnbraced_Subgrade Then
            Return False
        End If

        If W2.ConcMatIndex <> W1.ConcMatIndex Then
            Return False
        End If

        If W2.ConcSteelIndex <> W1.ConcSteelIndex Then
            Return False
        End If

        If W2.SteelMatIndex <> W1.SteelMatIndex Then
            Return False
        End If

        If W2.UnreinforcedConcMatIndex <> W1.UnreinforcedConcMatIndex Then
            Return False
        End If

        If W2.TimberMatIndex <> W1.TimberMatIndex Then
            Return False
        End If


        If W2.UseGFRP <> W1.UseGFRP Then
            Return False
        End If

        If W2.GFRPmatIndex <> W1.GFRPmatIndex Then
            Return False
        End If

        If SheetPileMatches(W2.Sheet, W1.Sheet) = False Then
            Return False
        End If

        If SheetPileMatches(W2.CombinedSheet, W1.CombinedSheet) = False Then
            Return False
        End If


        If W1.Sheet.Equals(W1.Sheet) = False Then
            Return False
        End If

        If W1.MyBoxSheet Is Nothing Then
            W1.MyBoxSheet = New BoxSheetPile
        End If

        If W2.MyBoxSheet Is Nothing Then
            W2.MyBoxSheet = New BoxSheetPile
        End If
        If W2.UseDoubleChannel <> W1.UseDoubleChannel Then
            Return False
        End If

        If W2.ChannelOffset <> W1.ChannelOffset Then
            Return False
        End If

        If W2.SP_ClaysIgnore <> W1.SP_ClaysIgnore Then
            Return False
        End If

        If W2.SP_ClaysM <> W1.SP_ClaysM Then
            Return False
        End If


        If W2.Secant_EmptyPile_Different <> W1.Secant_EmptyPile_Different Then
            Return False
        End If

        If W2.Secant_EmptyPile_Size <> W1.Secant_EmptyPile_Size Then
            Return False
        End If

        If W2.Secant_MultipleEmptyPiles <> W1.Secant_MultipleEmptyPiles Then
            Return False
        End If

        If W2.Secant_NemptyPiles <> W1.Secant_NemptyPiles Then
            Return False
        End If

        If SteelBeamMatches(W2.Beam, W1.Beam) = False Then
            Return False
        End If

        If W2.UseMultipleSlabs <> W1.UseMultipleSlabs Then
            Return False
        End If

        ' Both sections must have the same number of diaphragm layers before layer lengths and
        ' sections are compared one by one.
        Dim NUpper As Integer = W1.Diaphragm.GetUpperBound(0)

        If NUpper <> W2.Diaphragm.GetUpperBound(0) Then
            Return False
        End If

        If SteelBeamMatches(W2.Beam, W1.Beam) = False Then
            Return False
        End If

        For i = 0 To NUpper
            If W2.Lslabsection(i) <> W1.Lslabsection(i) Then
                Return False
            End If
            If W2.Diaphragm(i).Matches(W1.Diaphragm(i)) = False Then
                Return False
            End If
        Next



        ' User beams are compared by count first and then field by field.
        NUpper = W1.UserBeams.GetUpperBound(0)
        If W2.UserBeams.GetUpperBound(0) <> NUpper Then
            Return False
        End If

        For i = 0 To NUpper

            If W2.UserBeams(i).t <> W1.UserBeams(i).t Then
                Return False
            End If

            If W2.UserBeams(i).E <> W1.UserBeams(i).E Then
                Return False
            End If

            If W2.UserBeams(i).Ztop <> W1.UserBeams(i).Ztop Then
                Return False
            End If


            If W2.UserBeams(i).Zbot <> W1.UserBeams(i).Zbot Then
                Return False
            End If


            If W2.UserBeams(i).ERC1 <> W1.UserBeams(i).ERC1 Then
                Return False
            End If


            If W2.UserBeams(i).ERC2 <> W1.UserBeams(i).ERC2 Then
                Return False
            End If

        Next


        If W2.LagIndex_Conc <> W1.LagIndex_Conc Then
            Return False
        End If

        If W2.LagIndex_Timber <> W1.LagIndex_Timber Then
            Return False
        End If

        If W2.LagPosition <> W1.LagPosition Then
            Return False
        End If

        If W2.LagType <> W1.LagType Then
            Return False
        End If

        If W2.Lag_SteelFy <> W1.Lag_SteelFy Then
            Return False
        End If


        If W2.Lag_SteelT <> W1.Lag_SteelT Then
            Return False
        End If

        If W2.HasReinforcedSecondaryPile <> W1.HasReinforcedSecondaryPile Then
            Return False
        End If


        If W1.SecondaryPile Is Nothing Then
            W1.SecondaryPile = New ConcreteSection(0)
        End If


        If W2.SecondaryPile Is Nothing Then
            W2.SecondaryPile = New ConcreteSection(0)
        End If


        If W2.MyVinylSheet.E <> W1.MyVinylSheet.E Then
            Return False
        End If


        If W2.MyVinylSheet.Fy <> W1.MyVinylSheet.Fy Then
            Return False
        End If

        If W2.MyVinylSheet.Fcreep <> W1.MyVinylSheet.Fcreep Then
            Return False
        End If

        If W2.MyVinylSheet.Mallow <> W1.MyVinylSheet.Mallow Then
            Return False
        End If

        If W2.MyVinylSheet.Mult <> W1.MyVinylSheet.Mult Then
            Return False
        End If

        ' Lagging settings are compared last, through their Equals method.
        If W2.Lag_Settings.Equals(W1.Lag_Settings) = False Then
            Return False
        End If


        Return True

    End Function

End Module
