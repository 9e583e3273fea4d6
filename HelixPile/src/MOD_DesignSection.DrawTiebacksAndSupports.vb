' Draws one design-section support on a GDI+ Graphics: piles (helical or not) with their lateral
' result diagrams, and tiebacks split into free and fixed lengths. It also supplies the
' stress-ratio colour used for supports, a zoom helper and per-unit conversion of a Support's
' stored values. DrawTieback calls SupportStressColor for each segment when stress checking is
' shown. Diagram scaling comes from each result's min and max over the stage and the requested
' graph width. Module-level flags such as OptionDrawPaperStyle, Show_Dimensions, Show_Envelopes
' and Show_GlobalEnvelopes are read here and set elsewhere.
Imports HelixPile.ModMain
Imports System.Drawing
Imports System.Windows.Forms
Imports System
Imports netDxf
Imports netDxf.Header
Imports netDxf.Tables
Imports netDxf.Entities
Imports netDxf.Objects
Imports clipper2lib
Imports DI = System.Drawing.Imaging

Partial Module MOD_DesignSection

    ''' <summary>
    ''' Draws the pile, then one result diagram picked by OptResultIntg (0 displacements, 1 moments,
    ''' 2 shears, 3 soil reactions), then dimensions if enabled. Each diagram uses the stress points
    ''' of StageCur, and any other OptResultIntg value draws the pile alone.
    ''' </summary>
    Public Sub DrawPileAndLateralResult(ByRef g As Graphics, ByRef MyPIL As Pile, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef OptShowOnlyCriticalFailureB As Boolean, ByRef OptShow_AllGEOvalues As Boolean, ByRef OptResultIntg As Integer, ByRef myGRAPHwidth As Integer, ByRef OptAxisType As Integer, ByRef OptShowCapacityV As Boolean)

        Dim xmin, xMax, ZmaxLoad, ZminLoad, TEMPO As Double
        Dim ContLoad As Integer
        Dim Ntt As Integer
        Dim TmpTrans As Double

        ContLoad = 0
        'DRAW PILE and SOIL REACTIONS
        'MAX TRANSPARENCY LEVEL OF DESIGN SUPPORTS
        TmpTrans = Math.Max(ShowTransparentMinSupports, TranLevel1)
        ' The pile is never drawn more transparent than ShowTransparentMinSupports allows; paper
        ' style overrides this with a fixed alpha of 150.
        If (OptionDrawPaperStyle) Then
            TmpTrans = 150
            ' Inactive piles are skipped only in paper style; otherwise they are still drawn for
            ' the current stage.
            If (MyPIL.MyPile.IsActive(StageCur) = False) Then Exit Sub
        End If


        ' Helical piles take their anchor definition from HelicalAnchors by the pile's index; all
        ' others share the NonHelicalSections collection.
        If MyPIL.IsHelical Then
            'DRAW SUPPORT
            MyPIL.Draw(g, MOD_3D_Project.HelicalAnchors(MyPIL.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TmpTrans, ShowStressCheckB, ResultOptionB, MyFont, False)
        Else
            MyPIL.MyPile.drawNH(g, MOD_3D_Project.NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TmpTrans, ShowStressCheckB, ResultOptionB, MyFont, False)
        End If

        'DRAW SOIL REACTIONS

        Select Case OptResultIntg

            Case 0  'DRAW PILE and LATERAL DISPLCEMENTS
                Dim MyDXmax, MyDXmin, FACTORscaleLoad As Double
                MyPIL.ReturnMaxMinDX(StageCur, MyDXmin, MyDXmax, MyPIL.MyRes.StressPoints(StageCur))
                ' Negative scale so the widest range fills myGRAPHwidth pixels in the screen
                ' direction used by these diagrams; e.g. width 200 and displacements from -10 to
                ' 40 give -200/50 = -4 pixels per unit.
                If MyDXmax - MyDXmin <> 0 Then
                    FACTORscaleLoad = -myGRAPHwidth / (MyDXmax - MyDXmin)
                Else
                    ' A zero range (all values equal, or no values) avoids dividing by zero;
                    ' displacements fall back to +1 while the other diagrams use -1.
                    FACTORscaleLoad = 1
                End If
                ' DrawResultsSettings slots in use here are 10 for displacements, 8 for moments, 9
                ' for shears and 0 for soil reactions.
                MyPIL.Draw_Pile_LateralDisplacements(g, StageCur, MyPIL.MyRes.StressPoints(StageCur), MyG, FACTORscaleLoad, MyXo, MyYo, ModMain.DrawResultsSettings(10).MyFillBrush, ContLoad, OptAxisType)

            Case 1   'DRAW PILE and MOMENTS
                Dim MyMmax, MyMmin, FACTORscaleLoad As Double
                ' Whether moment capacity joins the min/max depends on the global Show_CapacityM,
                ' while shear uses the OptShowCapacityV argument.
                MyPIL.ReturnMaxMinMomentXXbase(StageCur, MyMmin, MyMmax, MyPIL.MyRes.StressPoints(StageCur), Show_CapacityM)
                If MyMmax - MyMmin <> 0 Then
                    FACTORscaleLoad = -myGRAPHwidth / (MyMmax - MyMmin)
                Else
                    FACTORscaleLoad = -1
                End If
                MyPIL.Draw_Pile_Moments(g, StageCur, MyPIL.MyRes.StressPoints(StageCur), MyG, FACTORscaleLoad, MyXo, MyYo, ModMain.DrawResultsSettings(8).MyFillBrush, ContLoad, OptAxisType)

            Case 2   'DRAW PILE and SHEARS
                Dim MyVmax, MyVmin, FACTORscaleLoad As Double
                MyPIL.ReturnMaxMinShear(StageCur, MyVmin, MyVmax, MyPIL.MyRes.StressPoints(StageCur), OptShowCapacityV)
                If MyVmax - MyVmin <> 0 Then
                    FACTORscaleLoad = -myGRAPHwidth / (MyVmax - MyVmin)
                Else
                    FACTORscaleLoad = -1
                End If
                MyPIL.Draw_Pile_Shears(g, StageCur, MyPIL.MyRes.StressPoints(StageCur), MyG, FACTORscaleLoad, MyXo, MyYo, ModMain.DrawResultsSettings(9).MyFillBrush, ContLoad, OptAxisType)

            Case 3   'DRAW PILE and SOIL REACTIONS
                Dim MyRmax, MyRmin, FACTORscaleLoad As Double
                MyPIL.ReturnMaxMinHreact(StageCur, MyRmin, MyRmax, MyPIL.MyRes.StressPoints(StageCur))
                If MyRmax - MyRmin <> 0 Then
                    FACTORscaleLoad = -myGRAPHwidth / (MyRmax - MyRmin)
                Else
                    FACTORscaleLoad = -1
                End If
                MyPIL.Draw_Pile_LateralSoilReactions(g, StageCur, MyPIL.MyRes.StressPoints(StageCur), MyG, FACTORscaleLoad, MyXo, MyYo, ModMain.DrawResultsSettings(0).MyFillBrush, ContLoad, OptAxisType)

        End Select

        ' Dimensions branch on MyPile.IsHelical and are drawn with the same transparency as the
        ' pile.
        If Show_Dimensions Then
            If (MyPIL.MyPile.IsHelical) Then
                'DRAW SUPPORT
                MyPIL.MyPile.drawdimensions(g, MOD_3D_Project.HelicalAnchors(MyPIL.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TmpTrans, ShowStressCheckB, ResultOptionB, MyFont)
            Else
                MyPIL.MyPile.drawdimensionsNH(g, MOD_3D_Project.NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TmpTrans, ShowStressCheckB, ResultOptionB, MyFont)
            End If
        End If

esci:

    End Sub


    ''' <summary>
    ''' Draws a pile support alone, with no result diagram, using TranLevel as given rather than the
    ''' minimum-transparency clamp.
    ''' </summary>
    Public Sub DrawSupport(ByRef g As Graphics, MySP As Pile, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection)


        ' Any runtime error in the draw calls is ignored, so a failed draw leaves whatever was
        ' already painted.
        On Error Resume Next

        'DRAW SUPPORT
        If MySP.IsHelical Then
            MySP.Draw(g, MOD_3D_Project.HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, False)
        Else
            MySP.MyPile.drawNH(g, MOD_3D_Project.NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, False)
        End If

    End Sub


    ''' <summary>
    ''' Draws a tieback as a thick fixed (bonded) length and a thin strand, with optional prestress
    ''' and GEO/STR ratio labels. Inactive tiebacks at MyStage are drawn as a dashed grey outline
    ''' only.
    ''' </summary>
    Public Sub DrawTieback(ByRef g As Graphics, MySP As Support, MyTB As Tieback, MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font)

        Dim Zo, XX0, XXfix, Zf, XXf, YYfix As Integer        'ELementI component of Supports
        Dim Myp As Pen = New Pen(Color.DimGray)      'pen to draw members
        Dim XXp, YYp As Single                            'location of joint names
        Dim myBR As SolidBrush = New SolidBrush(Color.Black)
        Dim SX, SY As Double, [XOR], YOR As Integer, XMIN, ZMIN As Double, Cf As Double
        Dim TempS As String, TempS1 As String, TempS2 As String
        Dim FACTOR As Double

        'SCALING FACTORS
        SX = MyG.ScaleX
        SY = MyG.ScaleY

        'WHAT REFERENCE SYSTEM I USE????
        If MyG.ReverseX = False Then
            ' With a reversed axis, world coordinates are measured from the opposite limit and the
            ' pixel direction flips.
            [XOR] = 1
            XMIN = MyG.Xmin
        Else
            [XOR] = -1
            XMIN = MyG.Xmax
        End If
        If MyG.ReverseY = False Then
            YOR = 1
            ZMIN = MyG.Ymin
        Else
            YOR = -1
            ZMIN = MyG.Ymax
        End If

        'JOINT TOE POSITION
        XX0 = Xo + (MySP.X - XMIN) * [XOR] * SX
        ' The support point (X, Z) is the tieback head where it meets the wall.
        Zo = Yo + (MySP.Z - ZMIN) * YOR * SY

        'JOINT TOP POSITION
        XXf = Xo + (MySP.X - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - XMIN) * [XOR] * SX
        ' The tendon runs back from the head opposite its angle in degrees; e.g. Angle 0 and Lfree
        ' 5 put the free-length end 5 units toward smaller X.
        Zf = Yo + (MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) - ZMIN) * YOR * SY

        ' End of the bonded zone, Lfree + Lfix from the head.
        XXfix = Xo + (MySP.X - (MySP.Lfree + MySP.Lfix) * Math.Cos(MySP.Angle * Math.PI / 180) - XMIN) * [XOR] * SX
        YYfix = Yo + (MySP.Z - (MySP.Lfree + MySP.Lfix) * Math.Sin(MySP.Angle * Math.PI / 180) - ZMIN) * YOR * SY
        '

        Myp.Color = Color.DimGray
        ' Default look for an inactive tieback: dashed, grey, 6 pixels.
        Myp.DashStyle = Drawing2D.DashStyle.Dash
        Myp.Width = 6

        If MySP.IsActive(MyStage) Then

            'CAPACITY
            Myp.DashStyle = Drawing2D.DashStyle.Solid
            Myp.Color = Color.Black
            Myp.Width = 8

            'DRAW STRAND
            If OptionDrawPaperStyle Then Myp.Width = 4
            ' Width is never less than the fixed-anchorage diameter converted to pixels, so large
            ' bonds keep true scale.
            Myp.Width = Math.Max(Myp.Width, MyTB.Dfix * MyI.ConvDX * SX)

            'TRANSPARENCY
            If ShowTransparentB Then Myp.Color = Color.FromArgb(TranLevel, CInt(Myp.Color.R), CInt(Myp.Color.G), CInt(Myp.Color.B))

            'scolorino
            g.DrawLine(Myp, XXfix, YYfix, XXf, Zf)

            'DRAW FIXED ANCHORAGE
            Myp.Color = MyTB.FixColor
            ' The black line just drawn stays as a 1-pixel border on each side once the narrower
            ' FixColor line goes over it.
            Myp.Width = Myp.Width - 2
        End If

        'TRANSPARENCY
        If ShowTransparentB Then Myp.Color = Color.FromArgb(TranLevel, CInt(Myp.Color.R), CInt(Myp.Color.G), CInt(Myp.Color.B))

        ' The fixed length is coloured by the GEO ratio (type 2); a failure keeps the current
        ' colour.
        Try
            'STRESS CHECK
            If ShowStressCheckB And MySP.IsActive(MyStage) Then Myp.Color = SupportStressColor(MySP, MyStage, 2, ResultOptionB)
        Catch ex As Exception
        End Try

        'DRAW FIXED ANCHORAGE
        g.DrawLine(Myp, XXfix, YYfix, XXf, Zf)

        ' The thin strand is drawn from the bond end to the head, so it runs over the fixed zone
        ' as well as the free length.
        Myp.Width = 2 'THIN LINE
        Myp.Color = Color.DimGray
        If MySP.IsActive(MyStage) Then Myp.Color = MyTB.StrandColor

        'TRANSPARENCY
        If ShowTransparentB Then Myp.Color = Color.FromArgb(TranLevel, CInt(Myp.Color.R), CInt(Myp.Color.G), CInt(Myp.Color.B))

        'STRESS CHECK
        If MySP.IsActive(MyStage) And ShowStressCheckB = True Then Myp.Color = SupportStressColor(MySP, MyStage, 1, ResultOptionB)

        'DRAW FREE ANCHORAGE
        g.DrawLine(Myp, XXfix, YYfix, XX0, Zo)

        'PRESTRESS
        If (MySP.IsPrestressed(MyStage) And MySP.IsActive(MyStage)) Then
            ' Prestress is shown per unit length by dividing by spacing S; e.g. 300 over S = 2
            ' prints "p 150" with the project force and length units.
            TempS = "p " & CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) & " " & MyI.UnitF & "/" & MyI.UnitL
            ' Label centred on the fixed zone, using an estimate of 5 pixels per half character.
            XXp = (XXfix + XXf) / 2 - (TempS.Length * 5)
            YYp = (YYfix + Zf) / 2 - 6
            g.DrawString(TempS, MyFont, myBR, XXp, YYp)
        End If

        If MySP.IsActive(MyStage) And ShowStressCheckB And Show_MinMax Then

            ' Stage values are replaced by the envelope maxima, and global envelopes win when both
            ' flags are on.
            TempS1 = Math.Round(MySP.StressCheckGEO(MyStage), 3)

            If Show_Envelopes Then
                TempS1 = Math.Round(MySP.StressCheckMaxGEO, 3)
            End If

            If Show_GlobalEnvelopes Then
                TempS1 = Math.Round(MySP.StressCheckMaxGEOGlobal, 3)
            End If

            TempS1 = "GEO= " & TempS1

            TempS2 = Math.Round(MySP.StressCheckSTR(MyStage), 3)

            If Show_Envelopes Then
                TempS2 = Math.Round(MySP.StressCheckMaxSTR, 3)
            End If

            If Show_GlobalEnvelopes Then
                TempS2 = Math.Round(MySP.StressCheckMaxSTRGlobal, 3)
            End If

            TempS2 = "STR= " & TempS2

            TempS = TempS1 & vbCrLf & TempS2
            ' Cf is the sign of cos(Angle), clamped to 0 for negatives: when cos is positive the
            ' text ends at the bond end, otherwise it starts there.
            Cf = Math.Cos(MySP.Angle * Math.PI / 180) / Math.Abs(Math.Cos(MySP.Angle * Math.PI / 180))
            If Cf < 0 Then Cf = 0
            ' Text is measured with a 200-pixel wrap width and centred vertically on the bond end.
            XXp = XXfix - g.MeasureString(TempS, MyFont, 200).ToSize.Width * Cf
            YYp = YYfix - 0.5 * g.MeasureString(TempS, MyFont, 200).ToSize.Height
            g.DrawString(TempS, MyFont, myBR, XXp, YYp)

        End If

        ' Only the locally created pen and brush are disposed; the font and Graphics belong to the
        ' caller.
        Myp.Dispose()
        myBR.Dispose()

    End Sub



    ''' <summary>
    ''' Maps a support's stress ratio to a colour through interpolatedColor. Type picks normal (0),
    ''' STR (1) or GEO (2); StressResultB picks the stage MyN (0), the envelope maximum (1) or the
    ''' global maximum (2).
    ''' </summary>
    Public Function SupportStressColor(ByRef MySP As Support, ByRef MyN As Integer, ByRef Type As Integer, ByRef StressResultB As Integer) As Color

        Dim MyValue As Double

        Try

            Select Case Type

                Case 0   'NORMAL STATE OF STRESS
                    Select Case StressResultB
                        Case 0
                            MyValue = MySP.StressCheck(MyN)
                        Case 1
                            MyValue = MySP.StressCheckMax
                        Case 2
                            MyValue = MySP.StressCheckMaxGlobal
                    End Select

                Case 1   'STR STATE OF STRESS
                    Select Case StressResultB
                        Case 0
                            MyValue = MySP.StressCheckSTR(MyN)
                        Case 1
                            MyValue = MySP.StressCheckMaxSTR
                        Case 2
                            MyValue = MySP.StressCheckMaxSTRGlobal
                    End Select

                Case 2   'GEO STATE OF STRESS
                    Select Case StressResultB
                        Case 0
                            MyValue = MySP.StressCheckGEO(MyN)
                        Case 1
                            MyValue = MySP.StressCheckMaxGEO
                        Case 2
                            MyValue = MySP.StressCheckMaxGEOGlobal
                    End Select

            End Select

            ' Unmatched Type or StressResultB values leave MyValue at 0; any exception returns the
            ' default Color value.
            SupportStressColor = interpolatedColor(MyValue)

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Scales the view limits about their centre by factor Z; values below 1 zoom in and values
    ''' above 1 zoom out.
    ''' </summary>
    Public Sub Zoom_InOut(ByRef MyI As ProjectInformation, ByRef Z As Double, ByRef DS As DesignSection)
        'zom in design section

        Dim MyValue As Double, X As Double, Y As Double, XZ As Double
        MyValue = Z
        X = 0.5 * (MyI.Left + MyI.Right)
        ' E.g. Left 0, Right 10, Z 0.5: centre 5, new Left 2.5, new Right 7.5.
        XZ = X - (X - MyI.Left) * MyValue

        'SCALING FACTOR
        Y = X + (MyI.Right - X) * MyValue
        ' Horizontal limits are written to DS.MyInfo, while the vertical ones below are written to
        ' MyI.
        DS.MyInfo.Left = XZ
        DS.MyInfo.Right = Y

        X = 0.5 * (MyI.Top + MyI.Bottom)
        XZ = X - (X - MyI.Bottom) * MyValue
        Y = X + (MyI.Top - X) * MyValue
        MyI.Bottom = XZ
        MyI.Top = Y

    End Sub


    ''' <summary>
    ''' Converts one Support's stored values in place by the factors in U, optionally rounding, for
    ''' stages 0 to nST inclusive. Temperatures change between Fahrenheit and Celsius only when
    ''' ConvertTemp is set.
    ''' </summary>
    Public Sub ModifyUnits_Supports(ByRef S As Support, ByVal U As UnitConversion, ByVal DoRound As Boolean, ByRef nST As Integer, ByRef ConvertTemp As Boolean, ByRef ConvertToC As Boolean)

        Dim N, NStages As Integer

        S.Z *= U.L
        S.X *= U.L 'STARTING DEPTH

        S.Lfix *= U.L
        S.Lfree *= U.L

        S.LuH *= U.L
        S.LuV *= U.L

        S.S *= U.L

        ' Stiffnesses combine factors: Kx and kT are force per displacement per length, and kROT
        ' is force per length.
        S.Kx *= U.F / (U.Dx * U.L)
        S.kROT *= U.F / U.L
        S.kT *= U.F / (U.Dx * U.L)

        S.EA *= U.F
        ' EI scales by the modulus factor times the inertia factor; the rounding below uses rE +
        ' rI digits to match.
        S.EI *= U.E * U.I

        S.FSP_MAX *= U.F
        S.FSP_MIN *= U.F


        ' A subgrade modulus is force per cubed length.
        S.BaseSubgradeReaction *= U.F / (U.L ^ 3)

        'WHEN CONVERTING UNITS SMALLEST MINIMUM ECCENTRICITY IS ZERO
        S.MinEccentricity *= U.D
        S.MinEccentricityY *= U.D

        If DoRound Then
            S.MinEccentricity = Math.Round(S.MinEccentricity, U.rD)
            S.MinEccentricityY = Math.Round(S.MinEccentricityY, U.rD)
        End If

        Try
            NStages = nST
            ' Per-stage arrays are indexed 0 to nST; an exception stops the loop, leaving later
            ' stages and later fields of that stage unconverted.
            For N = 0 To NStages
                S.Prestress(N) *= U.F
                S.Pall(N) *= U.F
                S.Pthermal(N) *= U.F
                S.PallGEO(N) *= U.F
                S.PallSTR(N) *= U.F

                S.Pult(N) *= U.F
                S.PultGEO(N) *= U.F
                S.PultSTR(N) *= U.F

                S.Fx(N) *= U.F
                S.FxBasic(N) *= U.F

                S.wL(N) *= U.S

                S.PaccidentH(N) *= U.F
                S.PaccidentY(N) *= U.F
            Next N
        Catch ex As Exception
        End Try

        'TEMPERATURE
        If ConvertTemp Then
            ' Temperatures are mapped by function, not scaled, because the conversion has an
            ' offset.
            If ConvertToC = True Then
                For N = 0 To NStages
                    S.Temperature(N) = Temperature_ConvertFtoC(S.Temperature(N))
                Next N
            Else
                For N = 0 To NStages
                    S.Temperature(N) = Temperature_ConvertCtoF(S.Temperature(N))
                Next N
            End If
            If DoRound Then
                For N = 0 To NStages
                    S.Temperature(N) = Math.Round(S.Temperature(N), 2)
                Next N
            End If
        End If

        ' Rounding follows conversion so digit counts apply to the new units; the U.r* values are
        ' decimal places for each quantity.
        If DoRound Then
            S.Z = Math.Round(S.Z, U.rL)
            S.X = Math.Round(S.X, U.rL)

            S.Lfix = Math.Round(S.Lfix, U.rL)
            S.Lfree = Math.Round(S.Lfree, U.rL)

            S.LuH = Math.Round(S.LuH, U.rL)
            S.LuV = Math.Round(S.LuV, U.rL)

            S.S = Math.Round(S.S, U.rL)

            'SUBGRADE REACTION
            S.Kx = Math.Round(S.Kx, 3)
            ' Kx, kROT and kT use fixed decimal counts (3, 5, 8) whatever the unit system.
            S.kROT = Math.Round(S.kROT, 5)
            S.kT = Math.Round(S.kT, 8)


            S.EA = Math.Round(S.EA, U.rF)
            S.EI = Math.Round(S.EI, U.rE + U.rI)

            S.FSP_MAX = Math.Round(S.FSP_MAX, U.rF)
            S.FSP_MIN = Math.Round(S.FSP_MIN, U.rF)

            ' Two extra decimals are kept for the subgrade modulus, whose values tend to be small
            ' after conversion.
            S.BaseSubgradeReaction = Math.Round(S.BaseSubgradeReaction, U.rF + 2)

            Try
                NStages = nST
                ' Same inclusive stage range as the conversion loop; a failure here also stops
                ' rounding at that stage.
                For N = 0 To NStages

                    S.Prestress(N) = Math.Round(S.Prestress(N), U.rF)
                    S.Pall(N) = Math.Round(S.Pall(N), U.rF)
                    S.Pthermal(N) = Math.Round(S.Pthermal(N), U.rF)
                    S.PallSTR(N) = Math.Round(S.PallSTR(N), U.rF)
                    S.PallGEO(N) = Math.Round(S.PallGEO(N), U.rF)

                    S.Pult(N) = Math.Round(S.Pult(N), U.rF)
                    S.PultGEO(N) = Math.Round(S.PultGEO(N), U.rF)
                    S.PultSTR(N) = Math.Round(S.PultSTR(N), U.rF)

                    S.Fx(N) = Math.Round(S.Fx(N), U.rF)
                    S.FxBasic(N) = Math.Round(S.FxBasic(N), U.rF)

                    S.wL(N) = Math.Round(S.wL(N), 3)

                    S.PaccidentH(N) = Math.Round(S.PaccidentH(N), U.rF)
                    S.PaccidentY(N) = Math.Round(S.PaccidentY(N), U.rF)

                Next N

            Catch ex As Exception
            End Try

        End If
    End Sub


End Module
