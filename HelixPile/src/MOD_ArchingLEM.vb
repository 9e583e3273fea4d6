Imports System.Math
Imports System.Xml

Module MOD_ArchingLEM


    ''' <summary>
    ''' Arching settings with their XML and text forms, and the curves that turn them into pressure
    ''' changes on the wall's soil springs. Each field is copied in CopyTo and written and read in
    ''' both formats, so a new field needs all four.
    ''' </summary>
    Public Class ArchingEquationsLEM

        Public ConsiderArching As Boolean = False
        ''' <summary>
        ''' The default is 0.22 × the default yMaxReduce, the same value ResetAlpha gives.
        ''' </summary>
        Public AFactor As Double = 0.055
        Public yMaxReduce As Double = 0.25
        ''' <summary>
        ''' Must lie strictly between 0 and 1, because FactorLowerPart divides by x2 and CenterPart
        ''' by 1 - x2.
        ''' </summary>
        Public x2 As Double = 0.7
        Public y3 As Double = -1
        ''' <summary>
        ''' Used as the exponent 1/Dfactor and to extend the arching zone above the lowest support
        ''' by (Dfactor - 1) times its height. Must not be 0.
        ''' </summary>
        Public Dfactor As Double = 1.3
        Public ArchingRatioBetweenSupports As Double = 0.3
        Public OptionUseStressesAtLowestSupport As Boolean = False
        Public OptionSetAutomaticMode As Boolean = True
        Public OptionUseEABforOneSupport As Boolean

        ''' <summary>
        ''' Element names must match the cases in ReadXML. CStr writes numbers and booleans in the
        ''' current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            '
            ' WRITE THE LINE ATTRIBUTES:
            '
            w.WriteAttributeString("ID", ID)
            '
            ' WRITE TYPE INFO:
            '
            w.WriteElementString("ConsiderArching", CStr(ConsiderArching))
            w.WriteElementString("AFactor", CStr(AFactor))
            w.WriteElementString("yMaxReduce", CStr(yMaxReduce))
            w.WriteElementString("x2", CStr(x2))
            w.WriteElementString("y3", CStr(y3))
            w.WriteElementString("Dfactor", CStr(Dfactor))
            w.WriteElementString("ArchingRatioBetweenSupports", CStr(ArchingRatioBetweenSupports))
            w.WriteElementString("OptionUseStressesAtLowestSupport", CStr(OptionUseStressesAtLowestSupport))
            w.WriteElementString("OptionSetAutomaticMode", CStr(OptionSetAutomaticMode))
            w.WriteElementString("OptionUseEABforOneSupport", CStr(OptionUseEABforOneSupport))
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Each known child sets its field through VB's implicit conversion from text, which also
        ''' follows the current culture. Missing children leave their fields unchanged, and unknown
        ''' ones are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            Dim Child As XmlNode
            For Each Child In wn
                Select Case Child.LocalName
                    Case "ConsiderArching"
                        ConsiderArching = Child.InnerText
                    Case "AFactor"
                        AFactor = Child.InnerText
                    Case "yMaxReduce"
                        yMaxReduce = Child.InnerText
                    Case "x2"
                        x2 = Child.InnerText
                    Case "y3"
                        y3 = Child.InnerText
                    Case "Dfactor"
                        Dfactor = Child.InnerText
                    Case "ArchingRatioBetweenSupports"
                        ArchingRatioBetweenSupports = Child.InnerText
                    Case "OptionUseStressesAtLowestSupport"
                        OptionUseStressesAtLowestSupport = Child.InnerText
                    Case "OptionSetAutomaticMode"
                        OptionSetAutomaticMode = Child.InnerText
                    Case "OptionUseEABforOneSupport"
                        OptionUseEABforOneSupport = Child.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' ByRef, so a new instance created for Nothing reaches the caller.
        ''' </summary>
        Public Sub CopyTo(ByRef A2 As ArchingEquationsLEM)
            If A2 Is Nothing Then A2 = New ArchingEquationsLEM()
            A2.ConsiderArching = ConsiderArching
            A2.AFactor = AFactor
            A2.yMaxReduce = yMaxReduce
            A2.x2 = x2
            A2.y3 = y3
            A2.Dfactor = Dfactor
            A2.ArchingRatioBetweenSupports = ArchingRatioBetweenSupports
            A2.OptionUseStressesAtLowestSupport = OptionUseStressesAtLowestSupport
            A2.OptionSetAutomaticMode = OptionSetAutomaticMode
            A2.OptionUseEABforOneSupport = OptionUseEABforOneSupport
        End Sub

        ''' <summary>
        ''' The field order differs from the XML: Dfactor comes last on the first line, and from
        ''' version 18.16 on OptionUseEABforOneSupport follows on its own line. FromString must read
        ''' in the same order.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String
            Dim MyStr As String = ""
            MyStr = CStr(ConsiderArching) & DIV & CStr(AFactor) & DIV & CStr(yMaxReduce) & DIV & CStr(x2) & DIV & CStr(y3) & DIV & CStr(ArchingRatioBetweenSupports) & DIV & CStr(OptionUseStressesAtLowestSupport) & DIV & CStr(OptionSetAutomaticMode) & DIV & CStr(Dfactor) & vbCrLf
            If MyVER >= 18.16 Then
                MyStr = MyStr & CStr(OptionUseEABforOneSupport) & vbCrLf
            End If

            Return MyStr
        End Function

        ''' <summary>
        ''' n is passed by reference to each read. Files below version 18.16 lack the last flag, so
        ''' it is set to True rather than to the field default.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByRef DIV As String, ByRef MyVER As Double)
            ConsiderArching = CBool(GetTextToCharNew(e, n, DIV))
            AFactor = CDbl(GetTextToCharNew(e, n, DIV))
            yMaxReduce = CDbl(GetTextToCharNew(e, n, DIV))
            x2 = CDbl(GetTextToCharNew(e, n, DIV))
            y3 = CDbl(GetTextToCharNew(e, n, DIV))
            ArchingRatioBetweenSupports = CDbl(GetTextToCharNew(e, n, DIV))
            OptionUseStressesAtLowestSupport = CBool(GetTextToCharNew(e, n, DIV))
            OptionSetAutomaticMode = CBool(GetTextToCharNew(e, n, DIV))
            ' Read up to the line break, matching the vbCrLf written after Dfactor in ToString.
            Dfactor = CDbl(GetTextToCharNew(e, n, Chr(13)))
            If MyVER >= 18.16 Then
                OptionUseEABforOneSupport = CBool(GetTextToCharNew(e, n, Chr(13)))
            Else
                OptionUseEABforOneSupport = True
            End If
        End Sub

        ''' <summary>
        ''' With the default yMaxReduce = 0.25 this gives 0.055, the default AFactor.
        ''' </summary>
        Public Sub ResetAlpha()
            AFactor = yMaxReduce * 0.22
        End Sub
        ''' <summary>
        ''' Piecewise arching factor by x, where x is 0 at the excavation and 1 at the lowest
        ''' support: the lower part up to x2, the center part up to 1, the upper part above. An x
        ''' below 0 matches no branch and returns 0. The pieces meet at 0 at x2 and at -MyY3 at x =
        ''' 1.
        ''' </summary>
        Public Function ReturnArchingReduction(ByRef xR As Double, ByRef MyY3 As Double) As Double
            If 0 <= xR And xR <= x2 Then
                Return FactorLowerPart(xR)
            ElseIf xR > x2 And xR <= 1 Then
                Return CenterPart(xR, MyY3)
            ElseIf xR > 1 Then
                Return UpperPart(xR, MyY3)
            End If

        End Function
        ''' <summary>
        ''' Maps 0..x2 onto 0..π. The term -AFactor·x1²·(π - x1)^(1/Dfactor) is 0 at both ends and
        ''' negative between. With the defaults at X = 0.35, x1 = π/2 and the result is about -0.19.
        ''' An X above x2 would raise a negative base to a fractional power and give NaN; the range
        ''' check in the caller keeps X within 0..x2.
        ''' </summary>
        Private Function FactorLowerPart(ByRef X As Double) As Double

            Dim x1 As Double
            x1 = X * PI / x2
            Return -AFactor * x1 ^ 2 * (PI - x1) ^ (1 / Dfactor)

        End Function
        ''' <summary>
        ''' Quarter sine from 0 at x2 to -MyY3 at x = 1. With the default y3 = -1 that end value is
        ''' +1.
        ''' </summary>
        Private Function CenterPart(ByRef x As Double, ByRef MyY3 As Double) As Double

            Dim Xs As Double
            Xs = ((x - x2) * (PI / 2)) / (1 - x2) + PI
            Return MyY3 * Math.Sin(Xs)

        End Function
        ''' <summary>
        ''' Continues from -MyY3 at x = 1 and returns to 0 at x = 1.3. The width of 0.3 is fixed and
        ''' does not follow x2.
        ''' </summary>
        Private Function UpperPart(ByRef x As Double, ByRef MyY3 As Double) As Double

            Dim Xs As Double
            Xs = ((x - 1) * (PI / 2)) / (1 - 0.7) + (3 * PI / 2)
            Return MyY3 * Math.Sin(Xs)

        End Function
        ''' <summary>
        ''' A linear envelope times cos(2πxR), shifted by Voffset. The result is vLower at xR = 0,
        ''' Vupper at xR = 1 and Voffset at the quarter points. Example with (1, 1, 0.3): 1, 0.3 and
        ''' -0.4 at xR = 0, 0.25 and 0.5.
        ''' </summary>
        Public Function ReturnArchingFactorBetweenSupports(ByRef xR As Double, ByRef vLower As Double, ByRef Vupper As Double, ByRef Voffset As Double) As Double

            Dim Vmulti As Double
            Vmulti = (vLower - Voffset)

            Return ((Vupper - Voffset - Vmulti) * xR + Vmulti) * Math.Cos(xR * 2 * PI) + Voffset

        End Function
        ''' <summary>
        ''' Pressure that the arching factor is applied to. For clay without friction it depends on
        ''' 4c/γH: 1 or more counts as stiff clay and gives 0.1 × γH; less gives (1 - 4c/γH) × 0.5 ×
        ''' γH. For example, c = 20 and γH = 100 give 0.8 and 10. Other soil returns the spring's
        ''' Sa, and clay without friction with γH ≤ 0 returns 0.
        ''' </summary>
        Public Function ReturnArchPressure(ByRef MyS As SoilSpring, ByRef MyN As Integer, ByVal gammaH As Double, Optional ByVal FSbasal As Double = -1) As Double
            If MyS.SoilType(MyN) = SoilType.Cohesive Then
                If MyS.Fr(MyN) = 0 Then 'COHESIVE SOIL
                    If gammaH > 0.0 Then
                        Dim My4CgammaH As Double = 4 * MyS.c(MyN) / gammaH
                        ' A positive FSbasal replaces 4c/γH, so a computed basal stability factor
                        ' decides between stiff and soft clay.
                        If FSbasal > 0 Then My4CgammaH = FSbasal
                        If My4CgammaH >= 1 Then
                            'STIFF CLAY: RETURN A REDUCED EAB
                            Return 0.1 * gammaH
                        Else
                            Return (1 - My4CgammaH) * 0.5 * gammaH

                        End If
                    End If
                Else
                    Return MyS.Sa(MyN)
                End If
            Else
                Return MyS.Sa(MyN)
            End If
        End Function

        ''' <summary>
        ''' Stiff and soft clay pass. γH is the vertical stress at the excavation node on the side
        ''' given by DR_Side (≤ 0 is left, otherwise right) and is used for every node above it.
        ''' </summary>
        Public Sub CheckStiffClayArching(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ELsur As Double, ByRef ELexc As Double, ByRef ELsp() As Double, ByRef Sh_ArchI() As Double, ByRef Sh_ArchJ() As Double, ByRef DR_Side As Integer, ByRef MyI As ProjectInformation)
            'EDITED IN DEEPEX II

            Dim nE As Integer = Find_iAtEL(MyW, ELexc)

            '
            ' GET THE GAMMA*H FOR THE EXCAVATION ELEVATION-- IF THIS VALUE IS
            ' STIFF CLAY, THEN GO THROUGH THE SPRINGS AND SET REACTION STRESS EQUAL TO THIS VALUE
            '
            Dim ValPress As Double 'gamma * h
            If DR_Side <= 0 Then
                ValPress = MyW.SvL(nE, MyN)
            Else
                ValPress = MyW.SvR(nE, MyN)
            End If

            Dim j As Integer
            'Choose whether to use stiff clay on the excavated side of the wall
            If DR_Side <= 0 Then
                ' Sh_ArchI(j) and Sh_ArchJ(j) are passed by reference as VALpress, so
                ' ClayArchingPressure writes its result straight into them. A spring that is not
                ' cohesive, has friction or has no cohesion keeps its earlier value.
                For j = 0 To nE - 1
                    ' JUST LOOP AS HIGH AS EXCAV, WHICH IS n-1, BECAUSE IF EXCAV ELEVATION IS TO THE TOP OF CLAY LAYER,
                    ' THEN THERE WILL BE NO ARCHING AND Pa = EAB
                    If MyW.RES.EL(j) <= ELsur Then
                        '
                        ' CHECK TO SEE IF CLAY PRESSURE EXISTS, AND IF SO, SET VALUE
                        '
                        If MyW.SpLI(j).IsActive(MyN) Then ClayArchingPressure(ELsur, ELexc, ELsp, MyW.RES.EL(j), MyW.SpLI(j), MyN, ValPress, Sh_ArchI(j), DR_Side, MyI)
                        If MyW.SpLJ(j).IsActive(MyN) Then ClayArchingPressure(ELsur, ELexc, ELsp, MyW.RES.EL(j), MyW.SpLJ(j), MyN, ValPress, Sh_ArchJ(j), DR_Side, MyI)
                    End If
                Next j
                j = nE
                If MyW.SpLI(j).IsActive(MyN) Then ClayArchingPressure(ELsur, ELexc, ELsp, MyW.RES.EL(j), MyW.SpLI(j), MyN, ValPress, Sh_ArchI(j), DR_Side, MyI)
            Else
                For j = 0 To nE - 1
                    ' JUST LOOP AS HIGH AS EXCAV, WHICH IS n-1, BECAUSE IF EXCAV ELEVATION IS TO THE TOP OF CLAY LAYER,
                    ' THEN THERE WILL BE NO ARCHING AND EAB = Gamma H
                    If MyW.RES.EL(j) < ELsur Then
                        '
                        ' CHECK TO SEE IF CLAY PRESSURE EXISTS, AND IF SO, SET VALUE
                        '
                        If MyW.SpRI(j).IsActive(MyN) Then ClayArchingPressure(ELsur, ELexc, ELsp, MyW.RES.EL(j), MyW.SpRI(j), MyN, ValPress, Sh_ArchI(j), DR_Side, MyI)
                        If MyW.SpRJ(j).IsActive(MyN) Then ClayArchingPressure(ELsur, ELexc, ELsp, MyW.RES.EL(j), MyW.SpRJ(j), MyN, ValPress, Sh_ArchJ(j), DR_Side, MyI)
                    End If
                Next j
                j = nE
                If MyW.SpRI(j).IsActive(MyN) Then ClayArchingPressure(ELsur, ELexc, ELsp, MyW.RES.EL(j), MyW.SpRI(j), MyN, ValPress, Sh_ArchI(j), DR_Side, MyI) 'Right side
            End If

        End Sub
        ''' <summary>
        ''' The same stiff clay test as in ReturnArchPressure, but without the FSbasal override. γH
        ''' ≤ 0 gives False.
        ''' </summary>
        Private Function UseStiffClay(ByRef MyS As SoilSpring, ByRef MyN As Integer, ByRef GammaH As Double) As Boolean
            '
            ' returns true if there is arching and the springs should not go down as far as the excavation, but only down to +/- Gamma* H/4c = 1
            '
            If MyS.Fr(MyN) = 0 And MyS.SoilType(MyN) = SoilType.Cohesive Then
                If GammaH > 0.0 Then
                    If 4 * MyS.c(MyN) / GammaH >= 1 Then
                        Return True
                    End If
                End If
            End If
            Return False

        End Function
        ''' <summary>
        ''' Returns True for any cohesive spring, even when nothing is written because it has
        ''' friction or no cohesion, and False only for other soil. VALpress is set to 0 at or above
        ''' ELsur.
        ''' </summary>
        Public Function ClayArchingPressure(ByRef ELsur As Double, ByRef ELexc As Double, ByRef ELsp() As Double, ByRef MyEL As Double, ByRef MyS As SoilSpring, ByRef MyN As Integer, ByRef gammaH As Double, ByRef VALpress As Double, ByRef DR_Side As Integer, ByRef MyI As ProjectInformation) As Boolean
            'EDITED IN DEEPEX II

            If MyS.SoilType(MyN) = SoilType.Cohesive Then
                ' Stiff clay keeps MaxR = 0.175 and MaxRedue = 1; the soft clay branch replaces
                ' MaxR.
                Dim MaxR As Double = 0.175
                Dim MaxRedue As Double = 1
                If MyN = 5 Then MyN = MyN
                Dim n As Integer
                Dim yRAT As Double
                Dim yRat0 As Double
                Dim yRatLast As Double
                Dim StiffClay As Boolean
                Dim y4cGammaH As Double
                Dim Ka1 As Double

                'Get the moblization ratio for this point.  yRAT = 0.0 at ELsur and yRAT = 1.0 at ELexc:
                If UseStiffClay(MyS, MyN, gammaH) = True Then
                    If MyS.Fr(MyN) = 0 And MyS.c(MyN) > 0 Then
                        yRat0 = 0
                        StiffClay = True
                    Else
                        Return True
                    End If

                Else
                    If MyS.Fr(MyN) = 0 And MyS.c(MyN) > 0 Then
                        y4cGammaH = MyS.c(MyN) * 4 / gammaH
                        yRat0 = 1 - y4cGammaH
                        Ka1 = yRat0
                        y4cGammaH = KaAdjustSoftClay(y4cGammaH)
                        ' Example: 4c/γH = 0.5 gives Ka1 = 0.5 and KaAdjust = 0.547.
                        ' AdjustAdditionalSoftClayPress clamps that to 0.5 and returns 0.3, so
                        ' MaxR = 0.164. KaAdjustSoftClay never returns less than 0.2, so this
                        ' branch always runs.
                        If y4cGammaH > 0 Then
                            Dim AddProfile As Double = AdjustAdditionalSoftClayPress(y4cGammaH)
                            MaxR = y4cGammaH * AddProfile
                            MaxRedue = 1
                        End If

                        StiffClay = False
                    Else
                        Return True
                    End If

                End If

                Dim MySBound As Integer = ELsp.GetUpperBound(0)
                ' One slot more than ELsp, to hold the closing ratio of 1.
                Dim yRatSP(MySBound + 1) As Double
                For n = 0 To MySBound

                    'Get the moblization ratio for this point.  yRAT = 0.0 at ELsur and yRAT = 1.0 at ELexc:
                    yRatSP(n) = ((ELsur - ELsp(n)) / (ELsur - ELexc))

                Next n
                ' Requires ELsur <> ELexc. GenerateArchingPressures calls in only when the two
                ' differ at three decimals.
                yRAT = (ELsur - MyEL) / (ELsur - ELexc)
                ' This overwrites the yRat0 set above. From here on yRat0 is the ratio at the top
                ' support, and only Ka1 keeps 1 - 4c/γH.
                yRat0 = (ELsur - ELsp(0)) / (ELsur - ELexc)
                yRatLast = (ELsur - ELsp(MySBound)) / (ELsur - ELexc)

                ' The extra last entry is fixed at 1, the excavation, so the span below the lowest
                ' support ends there. Example: ELsur = 10, ELexc = 0 and supports at 7 and 4 give
                ' yRatSP = {0.3, 0.6, 1}.
                yRatSP(MySBound + 1) = 1
                If yRAT <= 0.0 Then
                    VALpress = 0
                Else
                    VALpress = 0
                    If StiffClay = True Then
                        VALpress = ClayArchingPressureStiffClay(yRAT, MaxR, MaxRedue, yRat0, yRatLast, yRatSP, MySBound, MyEL, gammaH, DR_Side, ELsp, MyI)
                    Else
                        VALpress = ClayArchingPressureSoftClay(yRAT, MaxR, MaxRedue, yRat0, yRatLast, yRatSP, MySBound, MyEL, gammaH, DR_Side, ELsp, Ka1)
                    End If
                End If
                Return True
            End If

            Return False

        End Function
        ''' <summary>
        ''' Picks the two ratios that bound the point: above the top support, the span from it to
        ''' the lowest support; below the lowest support, the span to the excavation (1); otherwise
        ''' the support pair around MyEL. The sign is -DR_Side. nSP is the upper bound of ELsp, not
        ''' a count.
        ''' </summary>
        Public Function ClayArchingPressureStiffClay(ByRef yRAT As Double, ByRef MaxR As Double, ByRef AdjustMaxRed As Double, ByRef yRat0 As Double, ByRef yRatLast As Double, ByRef yRatSP() As Double, ByRef nSP As Double, ByRef MyEL As Double, ByRef GammaH As Double, ByRef DR_Side As Integer, ByRef ELsp() As Double, ByRef MyI As ProjectInformation) As Double

            Dim VALpress As Double
            Dim n As Integer
            Dim usen As Integer
            If yRAT < yRat0 Then
                VALpress = ArchPressureStiffClay(yRAT, MaxR, AdjustMaxRed, yRat0, yRatLast, yRatSP(0), yRatLast, GammaH, MyI)
                VALpress = VALpress * -DR_Side
            ElseIf yRAT >= yRatLast Then
                ' passed the end part of the arching.  Should just yield AHp
                VALpress = ArchPressureStiffClay(yRAT, MaxR, AdjustMaxRed, yRat0, yRatLast, yRatSP(nSP), 1, GammaH, MyI)
                VALpress = VALpress * -DR_Side
            Else
                ' Find out which yRatSP value is just higher, and which is just lower here:
                For n = 0 To nSP
                    ' This branch is reached only when MyEL is above the lowest support, so a
                    ' match is found before n + 1 runs past the end of ELsp. ELsp must be sorted
                    ' top down.
                    If MyEL <= ELsp(n) And MyEL > ELsp(n + 1) Then
                        usen = n
                        Exit For
                    End If
                Next n

                VALpress = ArchPressureStiffClay(yRAT, MaxR, AdjustMaxRed, yRat0, yRatLast, yRatSP(usen), yRatSP(usen + 1), GammaH, MyI)
                VALpress = VALpress * -DR_Side
            End If
            If Double.IsNaN(VALpress) Then VALpress = VALpress

            Return VALpress
        End Function

        Function ArchPressureStiffClay(ByRef yRAT As Double, ByRef MaxR As Double, ByRef MaxRed As Double, ByRef yRat0 As Double, ByRef yRatLast As Double, ByRef yRatN1 As Double, ByRef yRatN2 As Double, ByRef gammaH As Double, ByRef MyI As ProjectInformation) As Double
            'do the double consolidation method as described in "EAB Consolidation EN1997.docx"
            'Also just called Gamma99_stiffclay.xlsm

            Dim MaxArchFactor As Double = MaxArchFactorClay(yRAT, MaxR, yRat0, yRatLast)
            Dim MaxArchFactor2 As Double = MaxArchFactorClay(yRatN1, MaxR, yRat0, yRatLast)
            Dim yrATave As Double = 0.5 * (yRatN1 + yRatN2)
            Dim ReduceArchFactorA As Double = ReduceArchPerStiffClay(yrATave)
            Dim ReduceArchFactor As Double
            ' Within the arching zone, the dip depth is ReduceArchPerStiffClay at the span's mid
            ' ratio, times MaxRed and MaxArchFactor at this point.
            If yRAT <= yRatLast Then
                ReduceArchFactor = ReduceArchFactorClay(yRatN1, yRatN2, yRAT, ReduceArchFactorA * MaxRed * MaxArchFactor) 'CHANGED FROM MaxArchFactor2
            Else
                'past end of arching-- prevent output of zero
                Dim AtmPressure As Double = 2.12
                ' For other unit systems the base value 101.4 is scaled by the ratio of the
                ' UnitConvert factors to match MyI.UnitSystem. The value 2.12 is used as it stands
                ' for Imperial.
                If MyI.UnitSystem > UnitSystemType.Imperial Then
                    AtmPressure = 101.4 * UnitConvert(UnitSystemType.Imperial).S / UnitConvert(MyI.UnitSystem - 1).S
                End If
                ReduceArchFactor = ReduceArchFactorClay(yRatN1, yRatN2, yRAT, 0.0212 * gammaH / AtmPressure)
            End If
            ' The result is (MaxArchFactor + ReduceArchFactor) × γH, with MaxR already applied
            ' inside MaxArchFactor.
            Return (MaxArchFactor + ReduceArchFactor) * gammaH

        End Function

        Public Function ArchPressureSoftClay(ByRef yRAT As Double, ByRef MaxR As Double, ByRef MaxRed As Double, ByRef yRat0 As Double, ByRef yRatLast As Double, ByRef yRatN1 As Double, ByRef yRatN2 As Double, ByRef gammaH As Double, ByRef Ka1 As Double) As Double


            If yRAT >= 0.4 And yRAT <= 0.45 Then yRAT = yRAT
            Dim MaxArchFactor As Double = MaxArchFactorSoftClay(yRAT, MaxR, yRat0, yRatLast)
            Dim ReduceArchFactor As Double = ReduceArchFactorSoftClay(yRAT, yRat0, yRatLast, yRatN1, yRatN2, Ka1) 'CHANGED FROM MaxArchFactor2
            ' Unlike the stiff clay path, MaxR is applied to the whole sum here rather than inside
            ' MaxArchFactorSoftClay.
            Return (MaxArchFactor + ReduceArchFactor * MaxRed) * gammaH * MaxR

        End Function


        Public Function ClayArchingPressureSoftClay(ByRef yRAT As Double, ByRef MaxR As Double, ByRef AdjustMaxRed As Double, ByRef yRat0 As Double, ByRef yRatLast As Double, ByRef yRatSP() As Double, ByRef nSP As Double, ByRef MyEL As Double, ByRef GammaH As Double, ByRef DR_Side As Integer, ByRef ELsp() As Double, ByRef Ka1 As Double) As Double

            Dim VALpress As Double
            Dim n As Integer

            Dim usen As Integer
            If yRAT < yRat0 Then
                VALpress = ArchPressureSoftClay(yRAT, MaxR, AdjustMaxRed, yRat0, yRatLast, yRatSP(0), yRatLast, GammaH, Ka1)
                VALpress = VALpress * -DR_Side
            ElseIf yRAT >= yRatLast Then
                ' passed the end part of the arching.  Should just yield AHp
                VALpress = ArchPressureSoftClay(yRAT, MaxR, AdjustMaxRed, yRat0, yRatLast, yRatSP(nSP), 1, GammaH, Ka1)
                VALpress = VALpress * -DR_Side
            Else
                ' Find out which yRatSP value is just higher, and which is just lower here:
                For n = 0 To nSP
                    ' The same bounding search as in ClayArchingPressureStiffClay. It is reached
                    ' only above the lowest support.
                    If MyEL <= ELsp(n) And MyEL > ELsp(n + 1) Then
                        usen = n
                        Exit For
                    End If
                Next n
                VALpress = ArchPressureSoftClay(yRAT, MaxR, AdjustMaxRed, yRat0, yRatLast, yRatSP(usen), yRatSP(usen + 1), GammaH, Ka1)
                VALpress = VALpress * -DR_Side
            End If
            If Double.IsNaN(VALpress) Then VALpress = VALpress
            Return VALpress

        End Function
        ''' <summary>
        ''' Three quadratics in yRAT, scaled by MaxR. The last two meet near 1.0 at yRAT = 0.44, and
        ''' the last is about 0 at yRAT = 1. The first applies only above the top support (yRAT &lt;
        ''' yRat0) and starts at 0.
        ''' </summary>
        Private Function MaxArchFactorClay(ByRef yRAT As Double, ByRef MaxR As Double, ByRef yRat0 As Double, ByRef yRatLast As Double) As Double

            Dim VALreduce As Double

            If yRAT < yRat0 Then
                VALreduce = -7.13 * yRAT ^ 2 + 5.4099 * yRAT
            ElseIf yRAT >= yRat0 And yRAT <= 0.44 Then
                VALreduce = -3.2968 * yRAT ^ 2 + 3.11 * yRAT + 0.2669
            ElseIf yRAT > 0.44 Then
                VALreduce = 5.102 * yRAT ^ 2 - 9.1327 * yRAT + 4.0306
            End If
            VALreduce = VALreduce * MaxR
            Return VALreduce

        End Function
        ''' <summary>
        ''' Dip shaped between two ratios. With t = (yRat - yRATo) / (yRat1 - yRATo), it is 0 at t =
        ''' 0, -1 at t = 0.45 and 0 again at t = 1, then multiplied by MaxRed. yRat1 must differ
        ''' from yRATo.
        ''' </summary>
        Private Function ReduceArchFactorClay(ByRef yRATo As Double, ByRef yRat1 As Double, ByRef yRat As Double, ByRef MaxRed As Double) As Double
            Dim Y99 As Double = 0.45

            Dim VALreduce As Double
            Dim yRATAVE As Double = (yRat - yRATo) / (yRat1 - yRATo)
            If yRATAVE <= Y99 Then
                Dim X99 As Double = yRATAVE / (2 * Y99)
                VALreduce = 4 * X99 ^ 2 - 4 * X99
            Else

                Dim a As Double = yRATo + Y99 * (yRat1 - yRATo)
                Dim E99 As Double
                E99 = 0.5 + 0.5 * (yRat - a) / (yRat1 - a)
                VALreduce = 4 * E99 ^ 2 - 4 * E99
            End If
            VALreduce = VALreduce * MaxRed
            ' Outside the span the parabola turns positive; t = 1.1 gives about 0.40 before
            ' scaling. With a positive MaxRed this clamp keeps only the reduction.
            VALreduce = Math.Min(VALreduce, 0)
            Return VALreduce

        End Function

        ''' <summary>
        ''' Two quadratics split at 0.58. Both are close to 1 there (1.03 below, 1.00 above), and
        ''' the value is 0.0087 at 0.
        ''' </summary>
        Private Function ReduceArchPerStiffClay(ByRef yRatAVE As Double) As Double
            If yRatAVE <= 0.58 Then
                Return 1.9497 * yRatAVE ^ 2 + 0.6276 * yRatAVE + 0.0087
            Else
                Return 21.684 * yRatAVE ^ 2 - 16.939 * yRatAVE + 3.5301
            End If
        End Function

        ''' <summary>
        ''' MaxR is not used here; ArchPressureSoftClay multiplies by it. The main curve is about
        ''' 0.99 at yRAT = 0.44, 1.00 just above it, and 0 at yRAT = 1.
        ''' </summary>
        Private Function MaxArchFactorSoftClay(ByRef yRAT As Double, ByRef MaxR As Double, ByRef yRat0 As Double, ByRef yRatLast As Double) As Double
            'DETERMINES THE MAX REDUCTION OF ARCHING DUE TO THE 'Ka2 of SOFT CLAY CONDITION
            'Multiplied by the VALUEpress to obtain the EARTH ARCHING VALUE pressure

            Dim VALreduce As Double
            If yRAT <= 0.44 Then
                VALreduce = -5.8555 * yRAT ^ 2 + 4.815 * yRAT
                If yRAT <= yRat0 And yRat0 > 0 Then
                    Dim b As Double = yRAT / yRat0
                    ' Above the top support, with b = yRAT / yRat0 from 0 to 1, the curve is
                    ' scaled by 1 + 4 × a cubic: about 0.99 at b = 0, 1.45 at b = 0.5 and 0.98 at
                    ' b = 1.
                    Dim VALmultN As Double = -0.439 * b ^ 3 + 0.1958 * b ^ 2 + 0.2425 * b - 0.0036
                    VALreduce *= 1 + VALmultN * 4
                End If


            ElseIf yRAT > 0.44 Then
                VALreduce = -0.6378 * yRAT ^ 2 - 0.8673 * yRAT + 1.5051
            End If
            Return VALreduce

        End Function

        ''' <summary>
        ''' Zero at and above the top support. Below the lowest support, the last-span curve over
        ''' (yRatLast, 1) is scaled by ArchMultReduceLastSpan(Ka1). The first span uses the
        ''' first-span table × 1.25. Other spans use the last-span curve with Ka1 × 1.2, then × 1.4.
        ''' </summary>
        Private Function ReduceArchFactorSoftClay(ByRef yRAT As Double, ByRef yRat0 As Double, ByRef yRatLast As Double, ByRef yRATn1 As Double, ByRef yRATn2 As Double, ByRef Ka1 As Double) As Double

            If yRAT > yRat0 Then
                Dim MultN1 As Double
                Dim VALreduce As Double
                If yRAT >= yRatLast Then
                    ' IF IT IS THE LAST SPAN, THE MAX VALUE IS DIFFERENT THAN THE OTHER SPANS:
                    MultN1 = ArchMultReduceLastSpan(Ka1)
                    VALreduce = ReduceArchFactorSoftClay_LastSpan(yRAT, yRatLast, 1, Ka1) * MultN1
                Else
                    ' Exact equality holds for the first span because yRat0 and yRatSP(0) come
                    ' from the same expression on ELsp(0). The rounding test keeps the span that
                    ' ends at the excavation (yRATn2 = 1) out of the first-span rule.
                    If yRATn1 = yRat0 And yRAT <= yRATn2 And Math.Round(yRATn2, 5) < 1 Then
                        VALreduce = ReduceArchFactorSoftClay_1stSpan(yRAT, yRATn1, yRATn2) * 1.25
                    Else
                        VALreduce = ReduceArchFactorSoftClay_LastSpan(yRAT, yRATn1, yRATn2, Ka1 * 1.2) * 1.4
                    End If
                End If
                Return VALreduce

            Else
                Return 0
            End If


        End Function
        ''' <summary>
        ''' A quartic that is 0 at yRAT = 0 and about 0.64 at 0.73; from 0.73 on it is held at 0.65.
        ''' </summary>
        Private Function ReduceArchFactorSoftClayMax(ByRef yRAT As Double) As Double
            ' RED TOE
            Dim VALreduce As Double
            Dim yRATAVE As Double = yRAT
            VALreduce = 13.068 * yRATAVE ^ 4 - 22.827 * yRATAVE ^ 3 + 11.508 * yRATAVE ^ 2 - 0.4383 * yRATAVE
            If yRATAVE >= 0.73 Then VALreduce = 0.65

            Return VALreduce

        End Function

        ''' <summary>
        ''' The depth at the point comes from ReduceArchFactorSoftClayMax at the two span ends,
        ''' passed through Find_VALinBetweenX. The shape factor multiplied onto it lies between -1
        ''' and 0.
        ''' </summary>
        Private Function ReduceArchFactorSoftClay_1stSpan(ByRef yRAT As Double, ByRef yRATn1 As Double, ByRef yRATn2 As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay

            ' Equations were derived from plot of 1st span cell source from all 4 previous ones with yRat0 = 0.

            Dim yMax As Double = 0.65

            Dim yEndNext1 As Double = ReduceArchFactorSoftClayMax(yRATn1)
            Dim yEndNext2 As Double = ReduceArchFactorSoftClayMax(yRATn2)
            Dim yEnd As Double = Find_VALinBetweenX(yRAT, yRATn1, yEndNext1, yRATn2, yEndNext2)

            Dim yMult As Double = ReduceArchPressSoftClay_1stSpanEquation(yRAT, yRATn1, yRATn2)

            Return yEnd * yMult

        End Function

        Private Function ReduceArchPressSoftClay_1stSpanEquation(ByRef yRAT As Double, ByRef yRATn1 As Double, ByRef yRATn2 As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay
            '
            ' Equations were derived from plot of 1st span cell source from all 4 previous ones with yRat0 = 0.

            Dim VALOUT As Double

            ' Position within the span: 0 at yRATn1 and 1 at yRATn2. The two must differ.
            Dim xRatX As Double = (yRAT - yRATn1) / (yRATn2 - yRATn1)
            Dim xRat() As Double = New Double() {0, 0.05, 0.075, 0.1, 0.125, 0.175, 0.2, 0.225, 0.3, 0.5, 0.6, 0.7, 0.8, 0.9, 1}
            Dim yRatArr() As Double = New Double() {0, -0.05, -0.1, -0.2, -0.4, -0.8, -0.9, -0.95, -1, -0.9, -0.7, -0.45, -0.25, -0.1, 0}
            ' The table dips from 0 at the span ends to -1 at 0.3 of the span. The clamps below
            ' hold the result within -1 to 0.
            Find_VALatX(xRat, yRatArr, xRatX, VALOUT, Nothing)
            VALOUT = Math.Max(VALOUT, -1) 'just in case-- VALOUT should only be (-1 to 0)
            VALOUT = Math.Min(0, VALOUT) 'just in case-- VALOUT should only be (-1 to 0)
            Return VALOUT

        End Function

        Private Function ReduceArchFactorSoftClay_MidSpan(ByRef yRAT As Double, ByRef yRATn1 As Double, ByRef yRATn2 As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay

            ' Equations were derived from plot of 1st span cell source from all 4 previous ones with yRat0 = 0.

            Dim yMax As Double = 0.65

            Dim yEndNext1 As Double = ReduceArchFactorSoftClayMax(yRATn1)
            Dim yEndNext2 As Double = ReduceArchFactorSoftClayMax(yRATn2)
            Dim yEnd As Double = Find_VALinBetweenX(yRAT, yRATn1, yEndNext1, yRATn2, yEndNext2)

            Dim yMult As Double = ReduceArchPressSoftClay_MidSpanEquation(yRAT, yRATn1, yRATn2)

            Return yEnd * yMult

        End Function

        Private Function ReduceArchPressSoftClay_MidSpanEquation(ByRef yRAT As Double, ByRef yRATn1 As Double, ByRef yRATn2 As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay
            '
            ' Equations were derived from plot of 1st span cell source from all 4 previous ones with yRat0 = 0.
            ' DId NOt USE THIS, USED LASTSPAN_EQUATION INSTEAD

            Dim VALOUT As Double

            Dim xRatX As Double = (yRAT - yRATn1) / (yRATn2 - yRATn1)
            VALOUT = 2E-10 * xRatX ^ 5 + 11.664 * xRatX ^ 4 - 23.329 * xRatX ^ 3 + 18.755 * xRatX ^ 2 - 7.0901 * xRatX + 0.0102
            VALOUT = Math.Min(0, VALOUT) 'just in case-- VALOUT should only be (-1 to 0)
            Return VALOUT

        End Function

        ''' <summary>
        ''' yplast is the fraction of the span at its lower end over which the curve rises from -1
        ''' back to 0.
        ''' </summary>
        Private Function ReduceArchFactorSoftClay_LastSpan(ByRef yRAT As Double, ByRef yRATn1 As Double, ByRef yRATn2 As Double, ByRef Ka1 As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay

            ' Equations were derived from plot of 1st span cell source from all 4 previous ones with yRat0 = 0.

            Dim VALOUT As Double
            Dim VaRAT As Double
            Dim yEndNext1 As Double
            Dim yEndNext2 As Double
            Dim yEnd As Double

            'Find the yplast or the y for which the linear portion begins and the reduce arching pressure becomes a pure Ka1:
            ' yplast_EQUATION
            Dim yplast As Double = 0.3
            ' Example: Ka1 = 0.3 gives 4.2768 × 0.3^2.4314 ≈ 0.23. Ka1 = 0.5 gives about 0.79,
            ' which is cut to 0.45 below.
            yplast = 4.2768 * Ka1 ^ 2.4314

            If Ka1 > 0.28 Then Ka1 = Ka1
            yplast = Math.Max(yplast, 0.05)
            yplast = Math.Min(yplast, 0.45)

            'Find the Max Reduce Arch Press value by interpolating into the equations defined by the first stage:
            yEndNext1 = ReduceArchFactorSoftClayMax(yRATn1)
            yEndNext2 = ReduceArchFactorSoftClayMax(yRATn2)
            yEnd = Find_VALinBetweenX(yRAT, yRATn1, yEndNext1, yRATn2, yEndNext2)
            VaRAT = ReduceArchPressSoftClay_LastSpanEquation(yRAT, yRATn1, yRATn2, yplast)
            VALOUT = yEnd * VaRAT
            Return VALOUT
        End Function

        ''' <summary>
        ''' Piecewise in the span position xRatX: the polynomial up to 0.5 (0.01 at 0, about -1.03
        ''' at 0.5), then -1 up to 1 - xPlast, then the polynomial tail from 0.7 to 1 squeezed into
        ''' the last xPlast. With xPlast ≥ 0.5 the flat part is empty.
        ''' </summary>
        Private Function ReduceArchPressSoftClay_LastSpanEquation(ByRef yRAT As Double, ByRef yRATn1 As Double, ByRef yRATn2 As Double, ByRef xPlast As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay
            '
            ' Equations were derived from plot of last span cell source from all 4 previous ones with yRat0 = 0.
            Dim VALOUT As Double
            Dim x2 As Double
            Dim xRatX As Double = (yRAT - yRATn1) / (yRATn2 - yRATn1)
            ' An xPlast of exactly 0.3 uses the polynomial across the whole span.
            If xRatX <= 0.5 Or xPlast = 0.3 Then
                ' If xPlast = 0.3 then it is the same as the 1stspan equation (i.e. Ka1>=0.25)
                VALOUT = 2E-10 * xRatX ^ 5 + 11.664 * xRatX ^ 4 - 23.329 * xRatX ^ 3 + 18.755 * xRatX ^ 2 - 7.0901 * xRatX + 0.0102
            ElseIf xRatX <= (1 - xPlast) Then
                VALOUT = -1
            Else
                If xPlast > 0.29 Then xPlast = xPlast
                ' The local x2 hides the class field x2, so the shape setting is not changed here.
                ' This step maps xRatX from (1 - xPlast, 1] onto (0.7, 1] of the same polynomial.
                ' For example, xPlast = 0.2 and xRatX = 0.9 give x2 = 0.5 and xRatX = 0.85.
                x2 = (xRatX - (1 - xPlast)) / xPlast
                xRatX = 0.7 + x2 * 0.3
                VALOUT = 2E-10 * xRatX ^ 5 + 11.664 * xRatX ^ 4 - 23.329 * xRatX ^ 3 + 18.755 * xRatX ^ 2 - 7.0901 * xRatX + 0.0102
            End If

            ' Removes the small positive values of about 0.01 near the span ends.
            VALOUT = Math.Min(0, VALOUT) 'just in case-- VALOUT should only be (-1 to 0)
            Return VALOUT

        End Function

        Private Function MaxArchFactorSoftClay_OLD(ByRef yRAT As Double, ByRef MaxR As Double, ByRef yRat0 As Double, ByRef yRatLast As Double) As Double

            Dim VALreduce As Double
            If yRAT < yRat0 Then
                VALreduce = -23.133 * yRAT ^ 2 + 12.351 * yRAT
            ElseIf yRAT >= yRat0 And yRAT <= 0.44 Then
                VALreduce = 1.2755 * yRAT ^ 2 - 2.1939 * yRAT + 1.718
            ElseIf yRAT > 0.44 Then
                VALreduce = 3.6677 * yRAT ^ 2 - 6.0402 * yRAT + 2.9476
            End If
            VALreduce = VALreduce * MaxR
            Return VALreduce

        End Function
        ''' <summary>
        ''' A quadratic in 4c/γH, floored at 0.2. An input of 0.5 gives 0.547; an input of 1 gives
        ''' 0.246.
        ''' </summary>
        Private Function KaAdjustSoftClay(ByRef FourCbyGammaH As Double) As Double
            'GETS KaAdjust Factors just like the Ka2 factor.
            Dim Ka1 As Double = FourCbyGammaH 'FOR SOFT CLAY Ka1= CU/GAMMAZt AT TOP OF LAYER FORMS A GOOD ESTIMATE OF
            'AVERAGE CU/GAMMAZPLASTIC IN BETWEEN TOP AND PLASTIC ARCHING ZONES....... i.e., the ratio 4c/gammaH  = Ka1 below if we use Ka = 4c/gammaH instead of 1-4c/gammaH

            Dim KaAdjust As Double = 1.129 * FourCbyGammaH ^ 2 - 2.2956 * FourCbyGammaH + 1.4127

            Return Math.Max(KaAdjust, 0.2) ' we don't put any less than 0.2 in theMaxR because of required error checking in ReturnArchingPress.. if input < 0.2, then we don't have arching.

        End Function
        ''' <summary>
        ''' The input is clamped to the table range 0.2 to 0.5, and the result falls from 0.8 to 0.3
        ''' along the table.
        ''' </summary>
        Private Function AdjustAdditionalSoftClayPress(ByRef Ka1 As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay  routine MaxArchFactorSoftClay
            '
            Dim xRat() As Double = New Double() {0.2, 0.22, 0.28, 0.3333, 0.4, 0.5}
            Dim yRat() As Double = New Double() {0.8, 0.79, 0.73, 0.66, 0.55, 0.3}
            Dim xPlast As Double = Ka1
            xPlast = Math.Min(Ka1, 0.5)
            xPlast = Math.Max(xPlast, 0.2)
            Dim VaRAT As Double
            Find_VALatX(xRat, yRat, xPlast, VaRAT, Nothing)
            Return VaRAT
        End Function
        ''' <summary>
        ''' The input is clamped to 0 to 0.5, and the multiplier falls from 2.05 to 1.31 along the
        ''' table.
        ''' </summary>
        Private Function ArchMultReduceLastSpan(ByRef Ka1 As Double) As Double
            '
            ' Copied the routine from gamma99_softclay(New).xlsm, WORKSHEET = Gamma99_softclay  routine 
            'Reduce_Arch_multiple_MaxYRAT(yRAT, yRATn1, yRATn2) and last span reduction routine
            'Finds the multiple so that you can get the max value with the first spna equation and then multiple by this final number:
            Dim VaRAT As Double = 1.5
            Dim xPlast As Double = Ka1
            xPlast = Math.Max(Ka1, 0)
            xPlast = Math.Min(xPlast, 0.5)
            Dim xRAT() As Double = New Double() {0, 0.08677, 0.25, 0.3333, 0.4, 0.5}
            Dim yRat() As Double = New Double() {2.05, 1.8, 1.5, 1.4, 1.35, 1.31}
            Find_VALatX(xRAT, yRat, xPlast, VaRAT, Nothing)
            Return VaRAT
        End Function
        ''' <summary>
        ''' Builds the arching pressures for stage MyN into Sh_ArchI and Sh_ArchJ. The steps run in
        ''' order: the zone from GammaHbot down to the excavation, the spans between supports, the
        ''' top support zone, then the clay pass. Nothing is written when the surfaces are level,
        ''' when a support lies above ELsur, or when the excavation and the lowest support fall on
        ''' one node.
        ''' </summary>
        Public Sub GenerateArchingPressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef Sh_ArchI() As Double, ByRef Sh_ArchJ() As Double, ByRef DR_SIDE As Integer)
            'DONE IN DEEPEX II
            Dim nSup As Integer
            Dim iSup() As Integer
            Dim SupEL() As Double

            Dim ELsur As Double
            Dim ELexc As Double
            Dim SufaceElevationDifference As Double
            Dim y3 As Double
            Dim x As Double
            Dim iTopSup As Integer
            Dim iBotSup As Integer

            Dim i As Integer
            Dim j As Integer
            Dim h1 As Double
            Dim hJ As Double
            Dim GammaHbot As Double
            Dim nTop As Integer
            Dim VALreduce_I As Double
            Dim VALreduce_J As Double
            Dim VALpress As Double
            Dim VALpressBasalK0 As Double
            Select Case Windex
                Case -1, 0 'PRESTRESS OR DESIGN STAGE
                    ' Windex values -1 and 0 both read stage 0. The excavation is the lower of the
                    ' last left surface point and the first right surface point, and ELsur is the
                    ' higher.
                    ELexc = Math.Min(DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(0).S(MyN).SurfaceR(0).Y)
                    ELsur = Math.Max(DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(0).S(MyN).SurfaceR(0).Y)
                Case Else
                    ELexc = Math.Min(DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(Windex).S(MyN).SurfaceR(0).Y)
                    ELsur = Math.Max(DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(Windex).S(MyN).SurfaceR(0).Y)
            End Select
            ' Compared at three decimals, so the ratios divided by ELsur - ELexc further on never
            ' see a zero height.
            If Math.Round(ELexc, 3) <> Math.Round(ELsur, 3) Then
                nSup = GetActiveSupportsOnWall(Windex, MyN, DS.Supports, iSup, True, ELexc, SupEL)

                If iSup IsNot Nothing Then

                    If nSup > 0 Then
                        'SORT INTO DESCENDING ORDER
                        For i = 0 To nSup - 1
                            ' Descending sort of SupEL, with iSup kept in step. nSup is the last
                            ' index, so SupEL(0) ends up highest and SupEL(nSup) lowest.
                            For j = i + 1 To nSup
                                If SupEL(j) > SupEL(i) Then
                                    SwapValues(SupEL(j), SupEL(i))
                                    SwapValues(iSup(j), iSup(i))
                                End If
                            Next
                        Next
                    End If
                    'VOID ANY SUPPORTS THAT ARE BELOW A SUPPORT THAT WAS REMOVED.
                    ' THIS POSSIBILITY ARISES IF THE USER HAS INDICATED THE SUPPORT BELOW THE REMOVED SUPPT IS PROP (SINGLE STRUT).
                    ' OR NON-PROP SUPP (CATCH PLATE)

                    If SupEL(nSup) > ELsur Then
                        '   DO NOT ALLOW A SUPPORT ABOVE THE TOP OF WALL.
                        Exit Sub
                    End If
                    ' A lowest support that was not active in the previous stage is dropped before
                    ' the arching shape is built. With no support left, the routine ends.
                    If MyN > 0 Then
                        If DS.Supports(iSup(nSup)).IsActive(MyN - 1) = False Then
                            nSup = nSup - 1
                            If nSup < 0 Then Exit Sub
                            ReDim Preserve SupEL(nSup)
                            ReDim Preserve iSup(nSup)
                        End If
                    End If

                    ' A local copy; the single-support adjustment never changes the field y3.
                    y3 = Me.y3
                    If nSup = 0 Then
                        If OptionUseEABforOneSupport = True Then
                            'ADJUST THE VALUE OF Y3 DEPENDING ON THE VALUE OF DEPTH TO SUPPORT (OR PLATE) DIVIDED BY HEIGHT OF
                            'EXCAVATION TO PLATE
                            SufaceElevationDifference = ELsur - DS.Supports(iSup(0)).Z
                            Dim TotalLength As Double = ELsur - ELexc
                            Dim Hratio As Double = 0
                            ' Hratio stays 0 when the excavation height is 0 or negative.
                            If TotalLength > 0 Then Hratio = SufaceElevationDifference / TotalLength
                            ' From the table: Hratio 0.25 gives -4, 0.4 and above give -1, and
                            ' 0.125 and below give -7.
                            y3 = AdjustArchingRatioY3forSingleSup(Hratio)
                        End If
                    End If
                    ' Despite its name, iTopSup is the node at the excavation; iBotSup is the node
                    ' at the lowest support.
                    iTopSup = Find_iAtEL(MyW, ELexc)
                    iBotSup = Find_iAtEL(MyW, SupEL(nSup))
                    'MAKE SURE THERE ARE AT LEAST TWO EXCAVATION STAGES SO THAT IFAT ANY EDGE OF EXCAVATION  PA WILL BE ZERO
                    If iTopSup <> iBotSup Then
                        'iTotSup IS THE i VALUE OF THE WALL RESULTS THE TOP ELEVATION OF THE EXCAVATION.
                        'iBotSup IS THE i VALUE OF THE WALL RESULTS AT THE ELEVATION OF THE BOTTOM SUPPORT.
                        'y3 IS AT y = 0.3, the plapstic arching portion. Determines the size of the lower arching part.
                        SufaceElevationDifference = SupEL(nSup) - ELexc 'HEIGHT OF ARCHING ZONE (TRUNCATED TO THE SUPPORT WITH DELTA = 1.3)
                        ' ReDim replaces the caller's arrays, passed ByRef, with zeroed ones sized
                        ' to RES.EL.
                        ReDim Sh_ArchI(MyW.RES.EL.GetUpperBound(0))
                        ReDim Sh_ArchJ(MyW.RES.EL.GetUpperBound(0))
                        'EDITED IN DEEPEX II:
                        GammaHbot = (SupEL(nSup) - ELexc) * (Dfactor - 1) + SupEL(nSup) ' NEW GammaH DUE TO DELTA=1.3 for this case

                        ' GammaHbot is an elevation, not a stress: the lowest support raised by
                        ' (Dfactor - 1) times the zone height. With the support at 5, the
                        ' excavation at 0 and Dfactor = 1.3 it is 6.5, where x = 1.3 and UpperPart
                        ' is back to 0. When it reaches ELsur, the zone stops at the lowest
                        ' support (x = 1).
                        nTop = iBotSup
                        If GammaHbot < ELsur Then
                            If nSup >= 0 Then
                                nTop = Find_iAtEL(MyW, GammaHbot)
                            End If
                        End If
                        Dim h2(Sh_ArchI.GetUpperBound(0)) As Double

                        ' A value of -1 means no override in ReturnArchPressure.
                        Dim FS_Basal As Double = -1
                        Dim iStage As Integer = If(Windex = -1, 0, Windex)
                        If DS.Staging(iStage).S(MyN).FS_BasalIsCalculated Then FS_Basal = DS.Staging(iStage).S(MyN).FS_BasalStability


                        'GET THE STRESS AT THE LOWEST SUPPORT AT THIS CROSS SECTION: (This is the method for prestress calculations)
                        'FOR CONSIDERATION OF EARTH ARCHING in DESIGN-PRESTRESS STAGES, THIS  'EAB' IS THE MOBILIZED SOIL STRESS AT
                        'THE PLASTIC ARCHING BOUNDARY. BELOW THIS ELEVATION THE 'Pk' INCREASES UNTIL THE FULL MOBILIZED 'EAB' VALUE IS 
                        'ATTAINED AT THE LOWEST ARCHING BOUNDARY. ABOVE THIS ELEVATION THE PKJ WILL BE A VALUE BASED ON THE LINEAR RELATIONSHIP
                        'BETWEEN THE MOBILIZED VALUE OF 'EAB' AT THE LOWEST SUPPORT AND THE MOBILIZED EAB VALUE AT THE TOP 
                        'ARCHING BOUNDARY (MEASURED FROM THE TOP OF THE EXCAVATION).  THE SHAPE OF 'EAB' FROM TOP TO LOWEST SUPPORT
                        'IS CONTROLLED BY X2 AND Y3. SO FOR A GIVEN Y3, THE VALUE OF x2 controls how constant the PLASTIC ARCHING ZONE
                        'WILL BE AND THUS HOW QUICKLY THE EAB VALUE WILL GO TO ZERO. USE THE DEFAULT DELTA OF 1.3 TO USE EC-7 SOFT CLAY PROCEDURES.
                        'THIS WILL CONTROL ARCHING VALUE FROM LOWEST SUPPORT TO DELTA*GAMMAH BELOW THE LOWEST SUPPORT:

                        If (DR_SIDE <= 0) Then
                            'ON EXCAVATED SIDE-- USE EC-7 formula of 0.3 (Plastic Arch Zone)H if there is not pressure from the lowest support or ka2 in weaker layers
                            'otherwise use the lowest stress found from the layers between the first and second support. 
                            'If the second support is uncoupled, then use it as well.
                            VALpress = MyW.SvL(iTopSup, MyN)
                            ' VALpress is the vertical stress at the excavation node and serves as
                            ' γH for every node in the zone. VALpressBasalK0 is the Sa at the
                            ' lowest support and is used by the stress-based span and top support
                            ' routines.
                            VALpressBasalK0 = MyW.SpLI(iBotSup).Sa(MyN)
                            For i = nTop To iTopSup
                                ' x is 0 at the excavation and 1 at the lowest support; above 1
                                ' UpperPart applies. The loop runs from nTop to iTopSup, so it
                                ' expects RES.EL to be indexed from the top down.
                                x = (MyW.RES.EL(i) - ELexc) / SufaceElevationDifference
                                VALreduce_I = ReturnArchingReduction(x, y3)
                                VALreduce_J = VALreduce_I
                                h2(i) = VALreduce_I
                                h1 = ReturnArchPressure(MyW.SpLI(i), MyN, VALpress, FS_Basal)
                                hJ = ReturnArchPressure(MyW.SpLJ(i), MyN, VALpress, FS_Basal)
                                Sh_ArchI(i) = -DR_SIDE * h1 * VALreduce_I
                                Sh_ArchJ(i) = -DR_SIDE * hJ * VALreduce_J
                            Next
                        Else
                            'ON RETAINED SIDE
                            '(EC-7 formula is the minimum stress between top and lowest)
                            VALpress = MyW.SvR(iTopSup, MyN)
                            VALpressBasalK0 = MyW.SpRI(iBotSup).Sa(MyN)
                            For i = nTop To iTopSup
                                x = (MyW.RES.EL(i) - ELexc) / SufaceElevationDifference
                                VALreduce_I = ReturnArchingReduction(x, y3)
                                VALreduce_J = VALreduce_I
                                h1 = ReturnArchPressure(MyW.SpRI(i), MyN, VALpress, FS_Basal)
                                hJ = ReturnArchPressure(MyW.SpRJ(i), MyN, VALpress, FS_Basal)
                                Sh_ArchI(i) = -DR_SIDE * h1 * VALreduce_I
                                Sh_ArchJ(i) = -DR_SIDE * hJ * VALreduce_J
                            Next
                        End If
                        Sh_ArchI(nTop) = 0
                        Sh_ArchJ(iTopSup) = 0

                        If nSup > 0 Then
                            ' Manual mode applies one rule to all spans. Automatic mode chooses
                            ' per support from its type and prestress.
                            If OptionSetAutomaticMode = False Then
                                If OptionUseStressesAtLowestSupport = False Then
                                    For i = nSup To 1 Step -1
                                        Arching_SetBetweenSupports_FromActive(MyW, MyN, SupEL(i - 1), SupEL(i), ELsur, DR_SIDE, Sh_ArchI, Sh_ArchJ)
                                    Next
                                Else
                                    For i = nSup To 1 Step -1
                                        Arching_SetBetweenSupports_FromValuePress(MyW, MyN, SupEL(i - 1), SupEL(i), ELsur, DR_SIDE, Sh_ArchI, Sh_ArchJ, VALpressBasalK0, y3, FS_Basal)
                                    Next

                                End If
                            Else
                                For i = nSup To 1 Step -1
                                    If SupportArchingMethodKaLowest(MyW, MyN, DS, iSup(i)) = True Then
                                        'SET VALUEpress, BUT SINCE WE ARE USING CATCH PLATES, Ka2 in the SOFT LAYER, or ACTUAL VALUE,
                                        'whichever is larger

                                        Arching_SetBetweenSupports_FromValuePress(MyW, MyN, SupEL(i - 1), SupEL(i), ELsur, DR_SIDE, Sh_ArchI, Sh_ArchJ, VALpressBasalK0, y3, FS_Basal)
                                    Else
                                        Arching_SetBetweenSupports_FromActive(MyW, MyN, SupEL(i - 1), SupEL(i), ELsur, DR_SIDE, Sh_ArchI, Sh_ArchJ)
                                    End If
                                Next

                            End If

                        End If

                        'SET UP ARCHING BETWEEN THE TOP SUPPORT AND THE TOP OF THE EXCAVATION
                        If SupEL(0) < ELsur Then
                            ' In automatic mode the top zone is set only when there are two or
                            ' more supports.
                            If OptionSetAutomaticMode = False Then
                                Arching_SetTopSupport(MyW, MyN, SupEL(0), ELsur, DR_SIDE, Sh_ArchI, Sh_ArchJ, VALpressBasalK0, OptionUseStressesAtLowestSupport)
                            Else
                                If SupEL.GetUpperBound(0) > 0 Then
                                    Dim IsKaLowest As Boolean = SupportArchingMethodKaLowest(MyW, MyN, DS, iSup(0))
                                    Arching_SetTopSupport(MyW, MyN, SupEL(0), ELsur, DR_SIDE, Sh_ArchI, Sh_ArchJ, VALpressBasalK0, IsKaLowest)
                                End If

                            End If
                        End If

                        ' This must stay the last step. For each active cohesive spring down to
                        ' the excavation node it overwrites the value stored above with the stiff
                        ' or soft clay pressure. SupEL is handed over as the support list and is
                        ' already sorted top down.
                        CheckStiffClayArching(MyW, MyN, ELsur, ELexc, SupEL, Sh_ArchI, Sh_ArchJ, DR_SIDE, DS.ProjectInfo)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Uses each spring's own Sa, shaped by the factor (1, 1, 0.3): 1 at both supports, 0.3 at
        ''' the quarter points and -0.4 at mid span. Nothing is done unless ELtop is above ELbot.
        ''' </summary>
        Private Sub Arching_SetBetweenSupports_FromActive(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ELtop As Double, ByRef ELbot As Double, ByRef ELsur As Double, ByRef DR_Side As Integer, ByRef Sh_ArchI() As Double, ByRef Sh_ArchJ() As Double)
            If ELtop > ELbot Then
                Dim nTop As Integer = Find_iAtEL(MyW, ELtop)
                Dim nBot As Integer = Find_iAtEL(MyW, ELbot)
                Dim TotalHeight As Double = ELtop - ELbot
                Dim i As Integer
                Dim x As Double
                Dim VALreduce As Double

                If DR_Side <= 0 Then
                    For i = nTop To nBot
                        x = (MyW.RES.EL(i) - ELbot) / TotalHeight
                        If MyW.RES.EL(i) < ELsur Then
                            VALreduce = ReturnArchingFactorBetweenSupports(x, 1, 1, 0.3)
                            If Math.Round(x, 4) < 1 Then Sh_ArchI(i) = -DR_Side * MyW.SpLI(i).Sa(MyN) * VALreduce
                            If Math.Round(x, 4) > 0 Then Sh_ArchJ(i) = -DR_Side * MyW.SpLJ(i).Sa(MyN) * VALreduce

                        End If
                    Next

                Else
                    For i = nTop To nBot
                        x = (MyW.RES.EL(i) - ELbot) / TotalHeight
                        If MyW.RES.EL(i) < ELsur Then
                            VALreduce = ReturnArchingFactorBetweenSupports(x, 1, 1, 0.3)
                            If Math.Round(x, 4) < 1 Then Sh_ArchI(i) = -DR_Side * MyW.SpRI(i).Sa(MyN) * VALreduce
                            If Math.Round(x, 4) > 0 Then Sh_ArchJ(i) = -DR_Side * MyW.SpRJ(i).Sa(MyN) * VALreduce

                        End If
                    Next

                End If

            End If
        End Sub
        ''' <summary>
        ''' Shapes VALpress, which the caller passes as the Sa at the lowest support, with the
        ''' factor (n3, n3, 0.3) where n3 = -MyY3. At least 0.4 × the spring's Sa is kept. Example:
        ''' VALpress = 50 at mid span with n3 = 1 gives 50 × -0.4 = -20, so for Sa = 30 the value
        ''' 0.4 × 30 = 12 is kept.
        ''' </summary>
        Private Sub Arching_SetBetweenSupports_FromValuePress(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ELtop As Double, ByRef ELbot As Double, ByRef ELsur As Double, ByRef DR_Side As Integer, ByRef Sh_ArchI() As Double, ByRef Sh_ArchJ() As Double, ByRef VALpress As Double, ByRef MyY3 As Double, Optional ByVal FSbasal As Double = -1)
            Dim nTop As Integer
            Dim x As Double
            Dim TotalHeight As Double
            Dim DisCalc As Double
            Dim VALreduce As Double
            Dim SAfact As Double = 0.4
            Dim MyPress As Double
            Dim Sa_at_supp As Double
            Dim n3 As Double = -MyY3

            If ELtop > ELbot Then
                nTop = Find_iAtEL(MyW, ELtop)
                Dim nBot As Integer = Find_iAtEL(MyW, ELbot)

                TotalHeight = ELtop - ELbot
                If DR_Side <= 0 Then
                    Sa_at_supp = MyW.SvL(nBot, MyN)
                Else
                    Sa_at_supp = MyW.SvR(nBot, MyN)
                End If
                Dim i As Integer
                For i = nTop To nBot
                    x = (MyW.RES.EL(i) - ELbot) / TotalHeight
                    If MyW.RES.EL(i) < ELsur Then

                        MyPress = VALpress
                        DisCalc = ReturnArchingFactorBetweenSupports(x, n3, n3, 0.3)
                        If Math.Round(x, 4) < 1 Then
                            If DR_Side <= 0 Then
                                VALreduce = SAfact * MyW.SpLI(i).Sa(MyN)
                                Dim ArchPr As Double = ReturnArchPressure(MyW.SpLI(i), MyN, Sa_at_supp, FSbasal)
                            Else
                                VALreduce = SAfact * MyW.SpRI(i).Sa(MyN)
                                Dim ArchPr As Double = ReturnArchPressure(MyW.SpRI(i), MyN, Sa_at_supp, FSbasal)

                            End If
                            Sh_ArchI(i) = -DR_Side * Math.Max(MyPress * DisCalc, VALreduce)
                        End If
                        If Math.Round(x, 4) > 0 Then
                            If DR_Side <= 0 Then
                                VALreduce = SAfact * MyW.SpLJ(i).Sa(MyN)
                                Dim ArchPr As Double = ReturnArchPressure(MyW.SpLJ(i), MyN, Sa_at_supp, FSbasal)

                            Else
                                VALreduce = SAfact * MyW.SpRJ(i).Sa(MyN)
                                Dim ArchPr As Double = ReturnArchPressure(MyW.SpRJ(i), MyN, Sa_at_supp, FSbasal)

                            End If
                            Sh_ArchJ(i) = -DR_Side * Math.Max(MyPress * DisCalc, VALreduce) 'ORIGINAL EDITED IN DEEPEX II : sh_archI(i) as "i" should be "j"
                        End If
                    End If
                Next i
            End If


        End Sub

        ''' <summary>
        ''' Zone from the top support up one third of the way to ELsur: ELsur = 10 and a support at
        ''' 7 put the limit at 8. The factor (n3, 0, 0.3) equals n3 at the support; with n3 = 1 it
        ''' is about 0.12 at the limit. n3 comes from the field y3, not from the single-support
        ''' value used in GenerateArchingPressures. With the option set, sa_at_supp replaces each
        ''' spring's Sa.
        ''' </summary>
        Private Sub Arching_SetTopSupport(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ELtop As Double, ByRef ELsur As Double, ByRef DR_Side As Integer, ByRef Sh_ArchI() As Double, ByRef Sh_ArchJ() As Double, ByRef sa_at_supp As Double, ByRef OptionUseStressesAtLowestSupportB As Boolean)
            Dim nTop As Integer = Find_iAtEL(MyW, ELtop)
            Dim TotalHeight As Double = ELsur - ELtop
            Dim BelowExcavLimit As Double = ELtop + TotalHeight / 3 'BELOW FIRST SUPPORT
            Dim nBot As Integer = Find_iAtEL(MyW, BelowExcavLimit)
            Dim i As Integer
            Dim x As Double
            Dim VALreduce As Double
            Dim n3 As Double = -y3
            Dim ZeroVAL As Double = 0.0
            ' The limit node must have a lower index than the support node, that is, lie above it.
            If nBot < nTop Then
                If OptionUseStressesAtLowestSupportB = False Then
                    If DR_Side <= 0 Then
                        For i = nBot To nTop
                            If i >= nBot Then
                                x = (MyW.RES.EL(i) - ELtop) / TotalHeight
                                If MyW.RES.EL(i) < ELsur Then
                                    VALreduce = ReturnArchingFactorBetweenSupports(x, n3, ZeroVAL, 0.3) '
                                    'force active earth pressure in the zone below excavation Limit after the top support

                                    If Math.Round(x, 4) < 1 Then Sh_ArchI(i) = -DR_Side * MyW.SpLI(i).Sa(MyN) * VALreduce

                                    If Math.Round(x, 4) > 0 Then Sh_ArchJ(i) = -DR_Side * MyW.SpLJ(i).Sa(MyN) * VALreduce

                                End If
                            End If

                        Next
                    Else
                        For i = nBot To nTop
                            If i > nBot Then
                                x = (MyW.RES.EL(i) - ELtop) / TotalHeight
                                If MyW.RES.EL(i) < ELsur Then

                                    VALreduce = ReturnArchingFactorBetweenSupports(x, n3, ZeroVAL, 0.3) '
                                    'force active earth pressure in the zone below excavation Limit after the top support

                                    If Math.Round(x, 4) < 1 Then Sh_ArchI(i) = -DR_Side * MyW.SpRI(i).Sa(MyN) * VALreduce

                                    If Math.Round(x, 4) > 0 Then Sh_ArchJ(i) = -DR_Side * MyW.SpRJ(i).Sa(MyN) * VALreduce


                                End If
                            End If
                        Next
                    End If
                Else
                    For i = nBot To nTop
                        If i >= nBot Then
                            x = (MyW.RES.EL(i) - ELtop) / TotalHeight
                            If MyW.RES.EL(i) < ELsur Then
                                VALreduce = ReturnArchingFactorBetweenSupports(x, n3, ZeroVAL, 0.3)
                                'force active earth pressure in the zone below excavation Limit after the top support
                                If Math.Round(x, 4) < 1 Then Sh_ArchI(i) = -DR_Side * sa_at_supp * VALreduce
                                If Math.Round(x, 4) > 0 Then Sh_ArchJ(i) = -DR_Side * sa_at_supp * VALreduce
                            End If

                        End If
                    Next
                End If

            End If

        End Sub
        ''' <summary>
        ''' Returns False for an anchor or lateral restraint prestressed with Prestress &gt; 0, and
        ''' for a strut or load-cell anchor prestressed with Prestress &lt; 0. The other cases of
        ''' those types, plus free anchors, free struts and non-prop supports, return True. Types
        ''' not listed return False.
        ''' </summary>
        Private Function SupportArchingMethodKaLowest(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef iSP As Integer) As Boolean
            'RETURN TRUE IF ARCHING CAN BE BETWEEN THE SUPPORT AND THE TOP OF THE STRATA, AND FALSE IF THE ARCHING MUST BE ONLY BETWEEN SUPPORT AND SUPPORT OR SUPPORT TO TOP OF EXCAVATION)
            SupportArchingMethodKaLowest = False
            ' Prestress is read at the first stage in which the support is active.
            Dim k As Integer = SupportFirstActiveStage(DS.Supports(iSP))
            Select Case DS.Supports(iSP).Type
                Case SupportType.Anchor
                    If DS.Supports(iSP).IsPrestressed(k) = True And DS.Supports(iSP).Prestress(k) > 0 Then
                        SupportArchingMethodKaLowest = False
                    Else
                        SupportArchingMethodKaLowest = True
                    End If
                Case SupportType.AnchorWithLoadCell, SupportType.Strut
                    If DS.Supports(iSP).IsPrestressed(k) = True And DS.Supports(iSP).Prestress(k) < 0 Then
                        'OTHERWISE SUPPORTS WITH COMPRESSIVE PRESTRESS, CONSIDERED COMPRESSIVE STRUT, E.G., PROP SUPPORTS, 
                        SupportArchingMethodKaLowest = False
                    Else
                        SupportArchingMethodKaLowest = True
                    End If
                Case SupportType.FreeAnchor
                    'FREE ANCHOR ONLY CARRIES WALL WEIGHT DOES NOT ALLOW FOR ARCHING
                    SupportArchingMethodKaLowest = True
                Case SupportType.FreeStrut
                    'LASS STRUTS ONLY CARRY ADDITIONAL LATEARL LOADING DOES NOT ALLOW FOR ARCHING
                    SupportArchingMethodKaLowest = True
                Case SupportType.LateralRestraint 'Concrete Wall beam connection
                    If DS.Supports(iSP).IsPrestressed(k) = True And DS.Supports(iSP).Prestress(k) > 0 Then
                        'CONSIDER TO BE A STRUT ONLY IF THERE IS A PRESTRESS IN COMPRESSION OTHERWISE ANCHOR
                        SupportArchingMethodKaLowest = False
                    Else
                        SupportArchingMethodKaLowest = True
                    End If
                Case SupportType.NonProp 'PrestressBeam as Retaining system below ground surface
                    SupportArchingMethodKaLowest = True

            End Select

        End Function
        ''' <summary>
        ''' Returns -1 when IsActive is Nothing or never True.
        ''' </summary>
        Private Function SupportFirstActiveStage(ByRef SP As Support) As Integer
            'RETURNS THE INDEX OF THE FIRST STAGE IN WHICH THE SUPPORT IS ACTIVE, OR -1
            Dim i As Integer
            SupportFirstActiveStage = -1
            If SP.IsActive IsNot Nothing Then
                For i = 0 To SP.IsActive.GetUpperBound(0)
                    If SP.IsActive(i) = True Then
                        SupportFirstActiveStage = i
                        Exit For
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Adds with +=, so each call for the same stage adds the arching load again. The right
        ''' side adds the negated values.
        ''' </summary>
        Public Sub PassArchingStressesToSoilSprings(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer)
            '
            ' THIS SUBROUTINE IS PROGRAMMED TO PASS TERZAGHI & PECK ARCHING LOADS TO THE SOIL SPRINGS.
            ' THESE LOADS ARE SAVED IN THE SPRING SYSTEM BEFORE THE NEXT EXCAVATION STAGE.
            ' FOR THIS CONFIGURATION, THEREFORE, NO ITERATION IS AUTOMATICALLY CARRIED OUT
            ' TO CHECK FOR HORIZONTAL EQUILIBRIUM IN THE COMPUTED SURCHARGE.  IF
            ' HORIZONTAL EQUILIBRIUM IS NOT OBTAINED = NO ARCHING CONSIDERATION.
            '
            Dim i As Integer
            Dim nMAX As Integer = MyW.RES.EL.GetUpperBound(0)
            If DR_SIDE <= 0 Then
                '
                ' IF WE ARE HERE, THEN DR_SIDE <= 0, AND WE ARE DEALING WITH THE LEFT SIDE:
                '
                For i = 0 To nMAX
                    MyW.SpLI(i).R(MyN) += MyW.ArchPressI(i, MyN)
                    MyW.SpLJ(i).R(MyN) += MyW.ArchPressJ(i, MyN)
                Next i
            Else
                '
                ' IF WE ARE HERE, THEN DR_SIDE > 0, AND WE ARE DEALING WITH THE RIGHT SIDE:
                '
                For i = 0 To nMAX
                    MyW.SpRI(i).R(MyN) += -MyW.ArchPressI(i, MyN)
                    MyW.SpRJ(i).R(MyN) += -MyW.ArchPressJ(i, MyN)
                Next i
            End If
        End Sub
        ''' <summary>
        ''' A lookup into a fixed table. The end points at -100 and 100 keep any Hratio inside it.
        ''' </summary>
        Public Function AdjustArchingRatioY3forSingleSup(ByRef Hratio As Double) As Double
            'USED TO FIND THE LOCATION OF THE TRIANGULAR PRESSURE VALUE PRESS_ON  WHEN ONLY ONE SUPPORT IS PRESENT
            'AND IT IS LOCATED AT ANY DEPTH BELOW AN ASSUMED POINT OF ZERO PRESSURE.  THIS LOCATION IS BASED ON THE
            'CALCULATIONS OF H BASED ON USING THE 'TRAILING EDGE APPROACH'
            ' NOTE THAT THIS EQUATION WAS DEVELOPED USING THE EXACT SOLUTION RATHER THAN THE N POINT SOLUTION.
            'FROM EXCEL 'EtabsCalcsEABCantBySupportDepth.xlsm ' and equations written on 'Single Support Equations.docx
            'x represents the Y3 value relative to the Gamma_H distance from the top of the excavation.  The top of the
            'wall is assumed to be at the crest of an infinite slope so that GammaH - X at this point is -1. The bottom of the plot is 
            'the defined bottom of wall, NOT the toe of the pile ir passive pressures are present
            Dim X As Double = -1
            Dim HratioX() As Double = New Double() {-100, 0, 0.111, 0.125, 0.143, 0.167, 0.2, 0.25, 0.333, 0.4, 100}
            Dim x3y() As Double = New Double() {-7, -7, -7, -7, -6.5, -6, -5, -4, -3, -1, -1}

            Find_VALatX(HratioX, x3y, Hratio, X, Nothing)
            Return X
        End Function

    End Class

End Module
