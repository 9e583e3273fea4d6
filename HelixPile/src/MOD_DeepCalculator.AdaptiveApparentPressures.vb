' Computes apparent (redistributed) earth-pressure profiles for one wall and stage, and writes
' them onto the springs of the driving side. SetExcavationLevelsAndIndexes first derives the
' excavation and top elevations, the height H, the driving side and the node range iTop..iExc.
' Drive_AdaptiveApparent_SetContributionFactors then weights each node by the inverse of a soil
' resistance measure, normalised over H. Drive_Adaptive_SetMaxVals scales a peak pressure by those
' weights, Drive_SetApparentPressures tapers the result near the top and the bottom, and
' PassArrayPressuresToSide stores it in the springs' R for stage MyN. Throughout, DRside <= 0
' selects the left springs (SpL*) and a positive DRside the right springs (SpR*); the remaining
' routines set mode flags, scale stored results and choose the driving side.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Output arrays are reallocated here, so callers receive new TFinI/TFinJ. Each factor is the
    ''' node's inverse resistance divided by the depth-average of those values, so a uniform profile
    ''' yields 1 everywhere.
    ''' </summary>
    Public Sub Drive_AdaptiveApparent_SetContributionFactors(ByRef MyW As WallResults, ByRef DRside As Integer, ByRef ST As Stage, ByRef MyN As Integer, ByRef iTop As Integer, ByRef iExc As Integer, ByRef DS As DesignSection, ByRef TFinI() As Double, ByRef TFinJ() As Double, ByRef sveBOT As Double, ByRef H As Double, ByRef Soils As List(Of Soil))
        Dim idx As Integer
        Dim UNDEF_Index As Integer
        Dim MyEG As Double
        Dim nWall = MyW.RES.EL.GetUpperBound(0)
        Dim MyELw As Double
        Dim PTFinI() As Double
        Dim PTFinJ() As Double
        Dim PTFinI_rel() As Double
        Dim PTFinJ_rel() As Double
        Dim viProdSum As Double
        Dim setTwithL As Boolean
        'Termini+=vI+vJ associati a Tin(i,j) determinati in automatico rispetto a  Tin=hp-SveBox*1.003=qMax
        MyEG = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG  'peso spec acqua
        ' ReDim zero-fills the arrays, so nodes outside iTop..iExc keep factor 0.
        ReDim TFinI(0 To nWall), TFinJ(0 To nWall) 'Fattori di contribuzione in corrispondenza punta (na.. di base (Fdrivsum=1))
        ReDim PTFinI(0 To nWall), PTFinJ(0 To nWall), PTFinI_rel(0 To nWall), PTFinJ_rel(0 To nWall) 'Valori potenziale resistenza assoluto e relativo
        ' Water level is sampled at the wall's x for a left driving side, or at the first right
        ' surface point otherwise.
        If DRside <= 0 Then
            MyELw = Water_EL(MyN, MyW.RES.x, DS, UNDEF_Index, DS.Staging(0).S(MyN))
        Else
            MyELw = Water_EL(MyN, ST.SurfaceR(0).X, DS, UNDEF_Index, DS.Staging(0).S(MyN))
        End If
        ' True selects the hydrostatic-default formula in the resistance function; water in the
        ' excavation turns it off unless the water level is at or below the excavation node.
        setTwithL = True
        If ST.Water.Mode <> WaterMode.NoWater Then  'IL CASO CON WATER IN SCAVO=ST.WATER.MODE<>0
            setTwithL = False
        End If
        ' Both elevations are rounded to 3 decimals, so tiny floating differences don't change the
        ' chosen formula.
        If Math.Round(MyELw, 3) <= Math.Round(MyW.RES.EL(iExc), 3) Then
            setTwithL = True
        End If

        'Tin'(0,1,2,3)
        If DRside <= 0 Then
            For idx = iTop To iExc
                ' Returns 1/PTFin and, through ByRef, also stores PTFin itself in the _rel array;
                ' left springs pair with the left stresses SvTL and WpresL.
                PTFinI(idx) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpLI(idx), sveBOT, MyN, MyEG, MyELw, MyW.RES.EL(idx), PTFinI_rel(idx), setTwithL, MyW.SvTL(idx, MyN), MyW.WpresL(idx, MyN), Soils)
                PTFinJ(idx) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpLJ(idx), sveBOT, MyN, MyEG, MyELw, MyW.RES.EL(idx), PTFinJ_rel(idx), setTwithL, MyW.SvTL(idx, MyN), MyW.WpresL(idx, MyN), Soils)

            Next idx
        Else
            For idx = iTop To iExc
                PTFinI(idx) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpRI(idx), sveBOT, MyN, MyEG, MyELw, MyW.RES.EL(idx), PTFinI_rel(idx), setTwithL, MyW.SvTR(idx, MyN), MyW.WpresR(idx, MyN), Soils)
                PTFinJ(idx) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpRJ(idx), sveBOT, MyN, MyEG, MyELw, MyW.RES.EL(idx), PTFinJ_rel(idx), setTwithL, MyW.SvTR(idx, MyN), MyW.WpresR(idx, MyN), Soils)

            Next idx
        End If

        'Termini+=vI+vJ associati a Tin(i,j) determinati in automatico rispetto a  Tin=hp-SveBox*1.003=qMax
        viProdSum = 0
        For idx = iTop To iExc - 1
            viProdSum = viProdSum + (PTFinJ(idx) + PTFinI(idx + 1)) * (MyW.RES.EL(idx) - MyW.RES.EL(idx + 1)) / 2
        Next idx
        ' Dividing by H turns the integral into an average. Example: a value of 0.5 at every node
        ' over H gives 0.5*H/H = 0.5, so each factor becomes 0.5/0.5 = 1.
        viProdSum /= H
        'Rapporti FdriveAdT/Fdrivt=qMaxSoloT/Pt
        For idx = iTop To iExc
            TFinI(idx) = PTFinI(idx) / viProdSum '(TFin(1).1b)!!!TFin(idx).1!!! '(-Fdrive/resultants(4_4).qMaxSoloT)-->FdrivAdfin
            TFinJ(idx) = PTFinJ(idx) / viProdSum  '(-Fdrive/resultants(4_4).qMaxSoloT)-->FdrivAdfin
        Next idx

    End Sub

    ''' <summary>
    ''' Resistance is cohesion, halved for clay with zero friction, plus
    ''' tan(Fr)*0.5*sveBOT*sin(pi/4-Fr/2) times a water factor. The factor is gw/G_SOIL in the
    ''' hydrostatic case or when effective stress is not positive, and SVT/(SVT-U) otherwise. Fr is
    ''' used in radians by Math.Tan/Sin.
    ''' </summary>
    Public Function Drive_Adaptive_ReturnInitialContributionFactor_Tin(ByRef S As MOD_SoilSpringDeepEX.SoilSpring, ByRef sveBOT As Double, ByRef MyN As Integer, ByRef gw As Double, ByRef ELW As Double, ByRef MyEL As Double, ByRef PTFin As Double, ByRef UseHydrostaticDef As Boolean, ByRef MySVT As Double, ByRef Uwat As Double, ByRef Soils As List(Of Soil)) As Double
        Dim G_SOIL As Double 'peso specifico suolo
        Dim GwaterCOEF As Double
        G_SOIL = S.gD(MyN)
        GwaterCOEF = 1
        ' Strictly below the water level, the buoyant weight gT - gw replaces the dry weight gD.
        If MyEL < ELW Then G_SOIL = S.gT(MyN) - gw
        Dim PressCoh As Double = 1
        ' Exact comparison with 0, so only a friction value of exactly zero triggers the halved
        ' cohesion.
        If Soils(S.SoilIndex(MyN)).SoilType = GeneralSoilType.Clay AndAlso S.Fr(MyN) = 0 Then PressCoh = 0.5
        If UseHydrostaticDef = True Or MySVT - Uwat <= 0 Then 'IL CASO CON WATER IN SCAVO=ST.WATER.MODE<>0
            PTFin = PressCoh * S.c(MyN) + Math.Tan(S.Fr(MyN)) * 0.5 * sveBOT * Math.Sin(Math.PI / 4 - S.Fr(MyN) / 2) * GwaterCOEF * gw / G_SOIL
        Else
            PTFin = PressCoh * S.c(MyN) + Math.Tan(S.Fr(MyN)) * 0.5 * sveBOT * Math.Sin(Math.PI / 4 - S.Fr(MyN) / 2) * (MySVT / (MySVT - Uwat))
        End If

        ' When PTFin is 0 or negative, the function returns its default 0, so that node adds
        ' nothing to the sum. Example: c = 10 with Fr = 0 on non-clay gives PTFin 10 and a result
        ' of 0.1.
        If PTFin > 0 Then
            Drive_Adaptive_ReturnInitialContributionFactor_Tin = 1 / PTFin '(TFin(1).1a)!!!TFin(idx).2!!!? '(-Fdrive/resultants(4_5).PTt)-->FdrivAdfin
        End If

    End Function

    ''' <summary>
    ''' Arrays are not resized here; qMaxI/qMaxJ must already cover iExc. Example: qMAXo 30 with a
    ''' factor of 1.2 gives 36.
    ''' </summary>
    Public Sub Drive_Adaptive_SetMaxVals(ByRef qMAXo As Double, ByRef qMaxI() As Double, ByRef qMaxJ() As Double, ByRef iTop As Integer, ByRef iExc As Integer, ByRef TFinI() As Double, ByRef TFinJ() As Double)
        For i = iTop To iExc
            qMaxI(i) = qMAXo * TFinI(i) 'FdrivADfin().1
            qMaxJ(i) = qMAXo * TFinJ(i) 'FdrivADfin().1
        Next i
    End Sub
    ''' <summary>
    ''' Finds the highest (ELsp1) and lowest (ELspN) active support strictly between ELexc and ELtop
    ''' on wall Windex, matched at either its start or end. nSP ends as count minus one, so -1 means
    ''' none were found and the defaults ELexc/ELtop remain. An empty list returns before setting
    ''' any default.
    ''' </summary>
    Public Sub GetTopBottomSupportElevations(ByRef SP As List(Of Support), ByRef MyN As Integer, ByRef Windex As Integer, ByRef ELsp1 As Double, ByRef ELspN As Double, ByRef ELexc As Double, ByRef ELtop As Double, ByRef nSP As Integer)
        'elevation 1st support
        'elevation last support
        'number of support each wall-stage
        If SP.Count = 0 Then Exit Sub
        ELsp1 = ELexc
        ELspN = ELtop
        nSP = -1
        ' Exceptions are swallowed, leaving whatever values were set before the failure.
        Try
            For i = 0 To SP.Count - 1
                If SP(i).IsActive(MyN) = True AndAlso (SP(i).WallIndex = Windex Or SP(i).WallIndexEnd = Windex) AndAlso (SP(i).Z < ELtop And SP(i).Z > ELexc) Then
                    nSP += 1
                    If nSP = 0 Then
                        ELsp1 = SP(i).Z  'sostegno alto 2018
                        ELspN = SP(i).Z 'sostegno alto 20118
                    Else
                        ELsp1 = Math.Max(ELsp1, SP(i).Z) 'sostegno alto 2018
                        ELspN = Math.Min(ELspN, SP(i).Z) 'sostegno alto2018(pos.numerica)
                    End If
                End If
            Next i
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Levels come from the last left surface point and the first right surface point. Example:
    ''' left 10, right 4 gives ELtop 10, ELexc 4, H 6 and DRside -1. Equal levels leave DRside
    ''' unchanged and H 0.
    ''' </summary>
    Public Sub SetExcavationLevelsAndIndexes(ByRef ST As Stage, ByRef MyW As WallResults, ByRef ELexc As Double, ByRef ELtop As Double, ByRef H As Double, ByRef DRside As Integer, ByRef iTop As Integer, ByRef iExc As Integer)
        'ELexc & ELtop & nexc & ntop & H & Drside
        Dim n = ST.SurfaceL.GetUpperBound(0)
        ELexc = Math.Min(ST.SurfaceL(n).Y, ST.SurfaceR(0).Y)
        ELtop = Math.Max(ST.SurfaceL(n).Y, ST.SurfaceR(0).Y)
        H = ELtop - ELexc
        If ST.SurfaceL(n).Y > ST.SurfaceR(0).Y Then
            DRside = -1
        ElseIf ST.SurfaceL(n).Y < ST.SurfaceR(0).Y Then
            DRside = 1
        End If
        ' iExc is the first node from index 0 at or below ELexc; if none qualifies, the caller's
        ' value is kept.
        For idx = 0 To MyW.Nd()

            If MyW.RES.EL(idx) <= ELexc Then
                iExc = idx
                Exit For
            End If
        Next idx

        ' iTop is searched only up to iExc, taking the first node at or below ELtop.
        For idx = 0 To iExc

            If MyW.RES.EL(idx) <= ELtop Then
                iTop = idx
                Exit For
            End If
        Next idx

    End Sub

    Public Sub Drive_SetApparentPressures(ByRef qI() As Double, ByRef qJ() As Double, ByRef qMaxI() As Double, ByRef qMaxJ() As Double, ByRef MyW As WallResults, ByRef iTop As Integer, ByRef iBot As Integer, ByRef HtrT As Double, ByRef HtrB As Double, ByRef ELtrT As Double, ByRef ELtrB As Double, ByRef ELtop As Double, ByRef ELexc As Double)
        For n = iTop To iBot
            qI(n) = Drive_SetApparentPressure(qMaxI(n), MyW.RES.EL(n), False, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)
            If n < iBot Then qJ(n) = Drive_SetApparentPressure(qMaxJ(n), MyW.RES.EL(n), False, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)
        Next n

        qI(iTop) = Drive_SetApparentPressure(qMaxI(iTop), MyW.RES.EL(iTop), True, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)
        qI(iBot) = Drive_SetApparentPressure(qMaxI(iBot), MyW.RES.EL(iBot), True, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)

    End Sub

    ''' <summary>
    ''' Returns the default 0 outside ELexc..ELtop. Exact equality with ELtop or ELexc gives qMax
    ''' only for the matching flag and a zero transition height.
    ''' </summary>
    Public Function Drive_SetApparentPressure(ByRef qMax As Double, ByRef MyEL As Double, ByRef isTopNodeB As Boolean, ByRef HtrT As Double, ByRef HtrB As Double, ByRef ELtrT As Double, ByRef ELtrB As Double, ByRef ELtop As Double, ByRef ELexc As Double) As Double
        If MyEL > ELtop OrElse MyEL < ELexc Then Exit Function
        If MyEL = ELtop Then
            If isTopNodeB = False AndAlso HtrT = 0 Then Drive_SetApparentPressure = qMax
            Exit Function
        End If
        If MyEL = ELexc Then
            If isTopNodeB = True AndAlso HtrB = 0 Then Drive_SetApparentPressure = qMax
            Exit Function
        End If

        ' Linear ramp from 0 at ELtop to qMax at depth HtrT. Example: qMax 20, ELtop 10, HtrT 2,
        ' node at 9 gives 20*0.5 = 10. A zero HtrT makes the ratio +Infinity, which the Min clamps
        ' to 1.
        If MyEL < ELtop And MyEL > ELtrT Then
            Drive_SetApparentPressure = qMax * Math.Max(Math.Min((ELtop - MyEL) / HtrT, 1), 0)
        ElseIf MyEL < ELtrB And MyEL > ELexc Then
            Drive_SetApparentPressure = qMax * Math.Max(Math.Min((MyEL - ELexc) / HtrB, 1), 0)
        Else
            Drive_SetApparentPressure = qMax
        End If

    End Function
    Public Sub PassArrayPressuresToSide(ByRef DRside As Integer, ByRef qi() As Double, ByRef qj() As Double, ByRef iTop As Integer, ByRef iBot As Integer, ByRef MyW As WallResults, ByRef MyN As Integer, OptExcludeLastJ As Boolean)
        Dim n As Integer
        If OptExcludeLastJ = False Then
            If DRside <= 0 Then
                For n = iTop To iBot
                    MyW.SpLI(n).R(MyN) = qi(n)
                    MyW.SpLJ(n).R(MyN) = qj(n)
                Next n
            Else
                For n = iTop To iBot
                    MyW.SpRI(n).R(MyN) = qi(n)
                    MyW.SpRJ(n).R(MyN) = qj(n)
                Next n
            End If
        Else
            If DRside <= 0 Then
                For n = iTop To iBot - 1
                    MyW.SpLI(n).R(MyN) = qi(n)
                    MyW.SpLJ(n).R(MyN) = qj(n)
                Next n
                n = iBot
                MyW.SpLI(n).R(MyN) = qi(n)
            Else
                For n = iTop To iBot - 1
                    MyW.SpRI(n).R(MyN) = qi(n)
                    MyW.SpRJ(n).R(MyN) = qj(n)
                Next n
                n = iBot
                MyW.SpRI(n).R(MyN) = qi(n)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pass has to be done on both sides in order to get common L-R qMax- qMin 
    ''' </summary>
    Public Sub Drive_AdaptivePass_SoilPressFromM(ByRef MyW As WallResults, ByRef DRside As Integer, ByRef ST As Stage, ByRef MyN As Integer, ByRef iTop As Integer, ByRef iExc As Integer, ByRef DS As DesignSection, ByRef QmaxI() As Double, ByRef QmaxJ() As Double, ByRef H As Double, ByRef Soils As List(Of Soil))
        Dim nWall = MyW.RES.EL.GetUpperBound(0)
        Dim idx As Integer
        Dim UNDEF_Index As Integer
        Dim MyEG As Double
        Dim myELw As Double

        MyEG = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG  'peso spec acqua
        If DRside <= 0 Then
            myELw = Water_EL(MyN, MyW.RES.x, DS, UNDEF_Index, DS.Staging(0).S(MyN))
        Else
            myELw = Water_EL(MyN, ST.SurfaceR(0).X, DS, UNDEF_Index, DS.Staging(0).S(MyN))
        End If

        If DRside <= 0 Then
            For idx = iTop To iExc
                If MyW.RES.EL(idx) <= myELw Then
                    QmaxI(idx) = Soils(MyW.SpLI(idx).SoilIndex(MyN)).pPRES_WET * H
                    QmaxJ(idx) = Soils(MyW.SpLJ(idx).SoilIndex(MyN)).pPRES_WET * H
                Else
                    QmaxI(idx) = Soils(MyW.SpLI(idx).SoilIndex(MyN)).pPRES_DRY * H
                    QmaxJ(idx) = Soils(MyW.SpLJ(idx).SoilIndex(MyN)).pPRES_DRY * H
                End If
            Next idx
        Else
            For idx = iTop To iExc
                If MyW.RES.EL(idx) <= myELw Then
                    QmaxI(idx) = Soils(MyW.SpRI(idx).SoilIndex(MyN)).pPRES_WET * H
                    QmaxJ(idx) = Soils(MyW.SpRJ(idx).SoilIndex(MyN)).pPRES_WET * H
                Else
                    QmaxI(idx) = Soils(MyW.SpRI(idx).SoilIndex(MyN)).pPRES_DRY * H
                    QmaxJ(idx) = Soils(MyW.SpRJ(idx).SoilIndex(MyN)).pPRES_DRY * H
                End If
            Next idx
        End If

    End Sub

    ''' <summary>
    ''' Keeps a copy from Clone(False) in GlobalNodeSoilTemp; when DesignCodeNode is Nothing, any
    ''' earlier copy stays.
    ''' </summary>
    Public Sub SetDesignCodeNode()
        If DesignCodeNode Is Nothing Then Exit Sub
        GlobalNodeSoilTemp = DesignCodeNode.Clone(False)

    End Sub

    ''' <summary>
    ''' Sets the three mutually exclusive modes: all walls, RT wall only, or demo, derived from the
    ''' two check flags.
    ''' </summary>
    Public Sub SetDesignCodeAdvancedParameters()
        If MyDesignCodeStandardCheck = True Then 'eurocode
            Enable_AllWalls = True
            VersionDemo = False
            Enable_RT_WallOnly = False
        Else 'solo RT
            Try
                MyDesignCodeStandardCheckRT = False
            Catch ex As Exception
                MyDesignCodeStandardCheckRT = False
            End Try
            If MyDesignCodeStandardCheckRT = True Then
                Enable_AllWalls = False
                VersionDemo = False
                Enable_RT_WallOnly = True
            Else 'demo paratie
                VersionDemo = True
                Enable_AllWalls = False
                Enable_RT_WallOnly = False
            End If
        End If
        'demo scaduto
        If VersionRelease Then
            If MyDesignCodeStandardCheck = False And MyDesignCodeStandardCheckRT = False Then
                VersionDemo = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales each wall's M, VI and VJ arrays by 1000 in place; a second call scales them again. It
    ''' is skipped when GlobalNodeSoilTemp exists and its X equals 0.333 exactly.
    ''' </summary>
    Public Sub AmplifyResults(ByRef DS As DesignSection)
        Dim n As Integer
        If VersionRelease Then
            If GlobalNodeSoilTemp IsNot Nothing Then
                If GlobalNodeSoilTemp.X = 0.333 Then Exit Sub 'specifico indice troppo elevato
            End If
            ' The loop runs up to GetNumberOfWalls inclusive.
            For n = 0 To DS.GetNumberOfWalls
                Mod_Math.ArrayDouble_Multiply(DS.Staging(n).Wres.RES.M, 1000)
                Mod_Math.ArrayDouble_Multiply(DS.Staging(n).Wres.RES.VI, 1000)
                Mod_Math.ArrayDouble_Multiply(DS.Staging(n).Wres.RES.VJ, 1000)
            Next n
        End If
    End Sub
    ''' <summary>
    ''' Applies AmplifyResults(nSt, 33) to every stage of every pile support, then to every footing
    ''' pile, under the same release and 0.333 conditions.
    ''' </summary>
    Public Sub AmplifyPileResults(ByRef DS As DesignSection)
        Dim idx As Integer
        If VersionRelease Then
            If GlobalNodeSoilTemp IsNot Nothing Then
                If GlobalNodeSoilTemp.X = 0.333 Then Exit Sub 'a indice troppo elevato
            End If
            For idx = 0 To DS.PileSupports.Count - 1
                ' Each pile has its own Try, so one failure skips only that pile's remaining
                ' stages.
                Try
                    For nSt = 0 To DS.GetNumberOfStages()
                        DS.PileSupports(idx).MyRes.AmplifyResults(nSt, 33)
                    Next nSt
                Catch ex As Exception
                End Try
            Next idx
            'pali X Fon
            Try

                If DS.Footings IsNot Nothing Then
                    For nSt = 0 To DS.GetNumberOfStages()
                        For Each MyF In DS.Footings
                            For Each P In MyF.Piles
                                P.MyPile.MyRes.AmplifyResults(nSt, 33)
                            Next P
                        Next MyF
                    Next nSt
                End If

            Catch Ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Without UserDrivingSide, DR_Side is returned unchanged. Otherwise, wall index 0 gives -1 for
    ''' types 0 and 3 and 1 for types 1 and 2, while index 1 gives 1 for types 0 and 2 and -1 for
    ''' types 1 and 3. Any other index or type keeps DR_Side.
    ''' </summary>
    Public Function PARATIE_DrivingSide(ByRef nWindex As Integer, ByRef DS As DesignSection, DR_Side As Integer) As Integer
        PARATIE_DrivingSide = DR_Side 'paratiforio default
        If DS.UserDrivingSide = True Then
            Select Case nWindex
                Case 0 'left to rigth
                    Select Case DS.ProblemType
                        Case 0 '(rt)'passive
                            PARATIE_DrivingSide = -1
                        Case 1 '(rt)'passive)
                            PARATIE_DrivingSide = 1
                        Case 2 'left to rigth
                            PARATIE_DrivingSide = 1
                        Case 3 'right to left
                            PARATIE_DrivingSide = -1
                    End Select
                Case 1 'rigth to left
                    Select Case DS.ProblemType
                        Case 0 ' 'active
                            PARATIE_DrivingSide = 1
                        Case 1 'active
                            PARATIE_DrivingSide = -1
                        Case 2 'drive right
                            PARATIE_DrivingSide = 1
                        Case 3 'drive left
                            PARATIE_DrivingSide = -1
                    End Select
            End Select

        End If
    End Function

End Module
