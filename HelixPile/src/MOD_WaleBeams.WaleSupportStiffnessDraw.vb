' Part of WaleSupport that loads, defaults and copies a wale support's settings, turns its chosen
' wale or hydraulic-waler section into an equivalent lateral spring stiffness with a printable
' calculation trace, and draws the support on the section plot. Settings arrive through ReadXML or
' SetDefault; Copy duplicates them field by field, for single items, for whole lists, and when
' AddWaleSupport clones the last entry. The stiffness and drawing paths both use
' UseHydraulicWalers to choose the section list and SectionIndex to pick the entry, so that index
' must be valid for whichever list is in use.
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports DeepEx
Imports GeometryLib

Partial Module MOD_WaleBeams
    Partial Public Class WaleSupport

        ''' <summary>
        ''' Walks the child nodes of a saved support and stores each recognised one. Nodes whose
        ''' LocalName matches no case are skipped, and a repeated name overwrites the earlier value.
        ''' </summary>
        Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xn As XmlNode In wn
                Select Case xn.LocalName
                    Case Is = "Name"
                        Name = xn.InnerText
                    Case Is = "Type"
                        Type = xn.InnerText
                    Case Is = "L"
                        ' InnerText is a string, so each assignment relies on VB's implicit
                        ' conversion to the field's type; text that can't convert throws, and
                        ' nothing here catches it.
                        L = xn.InnerText
                    Case Is = "B"
                        B = xn.InnerText
                    Case Is = "Lv"
                        Lv = xn.InnerText
                    Case Is = "BendingType"
                        BendingType = xn.InnerText
                    Case Is = "RadiusType"
                        RadiusType = xn.InnerText
                    Case Is = "R"
                        R = xn.InnerText
                    Case Is = "StiffModifySteel"
                        StiffModifySteel = xn.InnerText
                    Case Is = "StiffModifyConc"
                        StiffModifyConc = xn.InnerText
                    Case Is = "eccPercent"
                        eccPercent = xn.InnerText
                    Case Is = "eccMin"
                        eccMin = xn.InnerText
                    Case Is = "SectionIndex"
                        SectionIndex = xn.InnerText
                    Case Is = "UseHydraulicWalers"
                        UseHydraulicWalers = xn.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Resets the geometry and stiffness options to starting values. Name, R and
        ''' UseHydraulicWalers are left as they were.
        ''' </summary>
        Sub SetDefault(ByRef MyI As MODprojectInfo.ProjectInformation)
            Type = 0
            BendingType = 0
            RadiusType = 0
            L = 5
            ' B takes L's value at this moment, so both start at 5.
            B = L
            Lv = 1
            StiffModifyConc = 50
            StiffModifySteel = 75
            eccPercent = 3
            ' An eccMin default is set only for UnitSystem 1 or higher; a lower value leaves
            ' eccMin untouched.
            Select Case MyI.UnitSystem
                Case Is = 1
                    eccMin = 3
                Case Is >= 2
                    ' For systems above 1, eccMin is 10 scaled by the ratio of UnitConvert(1).Dx
                    ' to the Dx entry one below the current system.
                    eccMin = 10 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End Select
            SectionIndex = 0
        End Sub
        ''' <summary>
        ''' Copies every setting that ReadXML knows into W2, so a new setting added there must be
        ''' added here too.
        ''' </summary>
        Sub Copy(ByRef W2 As WaleSupport)
            ' W2 is ByRef, so when the caller passes Nothing, its variable receives the newly
            ' created object.
            If W2 Is Nothing Then W2 = New WaleSupport
            W2.Name = Name
            W2.Type = Type
            W2.L = L
            W2.Lv = Lv
            W2.B = B
            W2.BendingType = BendingType
            W2.RadiusType = RadiusType
            W2.R = R
            W2.StiffModifySteel = StiffModifySteel
            W2.StiffModifyConc = StiffModifyConc
            W2.eccPercent = eccPercent
            W2.eccMin = eccMin
            W2.SectionIndex = SectionIndex
            W2.UseHydraulicWalers = UseHydraulicWalers
        End Sub
        ''' <summary>
        ''' Rebuilds W2 as an element-by-element copy of W1. It uses no state of the instance it is
        ''' called on.
        ''' </summary>
        Sub Copy(ByRef W1 As List(Of WaleSupport), ByRef W2 As List(Of WaleSupport))
            ' Clearing first means W2 ends with exactly W1's count. i then always equals the index
            ' of the item just added.
            W2.Clear()
            Dim i As Integer = -1
            For Each itmw As WaleSupport In W1
                i += 1
                W2.Add(New WaleSupport)
                ' Each entry is a fresh object filled by the single-item Copy, so later edits to
                ' W2 don't change W1's items.
                itmw.Copy(W2(i))
            Next
        End Sub
        ''' <summary>
        ''' Dispatches on UseHydraulicWalers. SectionIndex indexes HYD in one case and WS in the
        ''' other, and an index outside that list throws.
        ''' </summary>
        Function ReturnEquivalentLateralSpringStiffness(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef WS As List(Of MOD_Wales.WaleSection), ByRef HYD As List(Of MOD_HydraulicWales.HydraulicWale), ByRef tempCalc As String, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            If UseHydraulicWalers Then
                Return ReturnEquivalentLateralSpringStiffness_HYD(MyI, HYD(SectionIndex), tempCalc)
            Else
                Return ReturnEquivalentLateralSpringStiffness_WaleSec(MyI, WS(SectionIndex), tempCalc, P3)
            End If
        End Function
        ''' <summary>
        ''' Gets E, area and inertia from the wale section, converts them, applies the formula
        ''' chosen by this support's Type and BendingType, then scales by the steel or concrete
        ''' modification percentage. tempCalc receives a two-line text trace of the steps.
        ''' </summary>
        Public Function ReturnEquivalentLateralSpringStiffness_WaleSec(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef WS As MOD_Wales.WaleSection, ByRef tempCalc As String, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ReturnEquivalentLateralSpringStiffness_WaleSec = 0
            Dim Anet, E, Ixx, Thickness As Double
            Dim kVal As Double
            ' WS.Type 0 is a steel beam whose material comes from P3.Steel, and 1 is a slab whose
            ' material comes from P3.Concrete. Any other value leaves E, Ixx and Anet at 0, so
            ' kVal ends at 0.
            Select Case WS.Type
                Case Is = 0
                    E = P3.Steel(WS.SteelMatIndex).E
                    Ixx = WS.BM.Ixx
                    Anet = WS.BM.A
                    ' With multiple beams side by side, inertia and area add linearly, so both are
                    ' multiplied by nBeams.
                    If WS.UseMultipleBeams Then
                        Ixx = Ixx * WS.nBeams
                        Anet = Anet * WS.nBeams
                    End If
                Case Is = 1
                    E = P3.Concrete(WS.ConcMatIndex).E
                    Ixx = WS.SL.Ixx
                    Anet = WS.SL.A
            End Select
            ' Converts E by unit system: ConvFY/ConvDX² for systems 1, 3, 5 and 6, ConvE for
            ' system 2, and no change for system 4. An unlisted system also leaves E unchanged.
            Select Case MyI.UnitSystem
                Case Is = 1 'Nevtonmm
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
                Case Is = 2 'Metric
                    E = E * MyI.ConvE
                Case Is = 3 'lbin
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
                Case Is = 4 'kip_ft
                    E = E
                Case Is = 5 'KN-cm
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
                Case Is = 6 'tn_cm
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
            End Select
            ' Area scales with length squared and inertia with length to the fourth, which matches
            ' the stored section values to the converted E.
            Anet = Anet * (MyI.ConvDX ^ 2)
            Ixx = (Ixx) * (MyI.ConvDX ^ 4)
            ' Thickness is fixed at 1, so it drops out of every formula and only appears for a
            ' per-unit-width reading.
            Thickness = 1
            ' This support's Type picks the model. Type 0 uses beam bending over span L, while
            ' types 1 and 2 use axial stiffness of a member of radius R. Any other Type leaves
            ' kVal at 0.
            Select Case Type
                Case Is = 0
                    Select Case BendingType
                        Case Is = 0
                            ' 384EI/(5L⁴) is the uniform load per unit midspan deflection of a
                            ' simply supported span. Example: E=200000, Ixx=1e-4, L=5 gives
                            ' 7680/3125 = 2.4576. The trace caps the Ixx rounding digits at 10.
                            kVal = 384 * E * Ixx * Thickness / (5 * L ^ 4)
                            tempCalc = "* kVal= 384 * E * Ixx / (5 * L^4) = 384 * " _
                                & Math.Round(E, 1) & " * " & Math.Round(Ixx, Math.Min(MyI.RoundIX + 6, 10)) & " /(5 * " _
                                & Math.Round(L, 3) & "^4) = " _
                                & Math.Round(kVal, 8)
                        Case Is = 1
                            ' Without the factor 5, this is the uniform-load deflection stiffness
                            ' for a span with fixed ends, five times the simply supported value.
                            kVal = 384 * E * Ixx * Thickness / (L ^ 4)
                            tempCalc = "* kVal= 384 * E * Ixx /  L^4 = 384 * " _
                                & Math.Round(E, 1) & " * " & Math.Round(Ixx, MyI.RoundIX + 6) & " / " _
                                & Math.Round(L, 3) & "^4 = " _
                                & Math.Round(kVal, 8)
                    End Select
                Case Is = 1, 2
                    Dim tempRadius As Double
                    tempRadius = R
                    ' The stiffness is E·A/R². R = 0 divides by zero, which gives Infinity for
                    ' Doubles instead of throwing.
                    kVal = E * Anet * Thickness / (tempRadius ^ 2)
                    tempCalc = "* kVal=  E * Anet /  R^2 =  " _
                        & Math.Round(E, 1) & " * " & Math.Round(Anet, MyI.RoundIX + 6) & " / " _
                        & Math.Round(tempRadius, 3) & "^2 = " _
                        & Math.Round(kVal, 8)
            End Select
            tempCalc = tempCalc & vbCrLf
            ' The reduction follows the section material, not the support Type. For example,
            ' 2.4576 with the default StiffModifySteel of 75 gives 1.8432.
            Select Case WS.Type
                Case Is = 0
                    tempCalc = tempCalc & "* Kval = Kval * Stiffness modification for steel/100 = " & Math.Round(kVal, 6) & " * " & Math.Round(Me.StiffModifySteel / 100, 2) & "= "
                    kVal = kVal * (Me.StiffModifySteel / 100)
                    tempCalc = tempCalc & "= " & Math.Round(kVal, 8)
                Case Is = 1
                    tempCalc = tempCalc & "* Kval = Kval * Stiffness modification for concrete/100 = " & Math.Round(kVal, 6) & " * " & Math.Round(Me.StiffModifyConc / 100, 2) & "= "
                    kVal = kVal * (Me.StiffModifyConc / 100)
                    tempCalc = tempCalc & Math.Round(kVal, 8)
            End Select
            tempCalc = tempCalc & vbCrLf

            ReturnEquivalentLateralSpringStiffness_WaleSec = kVal
        End Function
        ''' <summary>
        ''' This follows the same steps as the wale-section version, but E comes from the waler's
        ''' own MainSection, not from a project material. The steel modification is always applied.
        ''' </summary>
        Public Function ReturnEquivalentLateralSpringStiffness_HYD(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef WS As MOD_HydraulicWales.HydraulicWale, ByRef tempCalc As String) As Double
            ReturnEquivalentLateralSpringStiffness_HYD = 0
            Dim Anet, E, Ixx, Thickness As Double
            Dim kVal As Double
            E = WS.MainSection.E
            Ixx = WS.MainSection.Ixx
            Anet = WS.MainSection.A
            ' UseMultipleBeams multiplies area and inertia by nBeams, just as it does for steel
            ' wale sections.
            If WS.UseMultipleBeams Then
                Ixx = Ixx * WS.nBeams
                Anet = Anet * WS.nBeams
            End If
            Select Case MyI.UnitSystem
                Case Is = 1 'Nevtonmm
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
                Case Is = 2 'Metric
                    E = E * MyI.ConvE
                Case Is = 3 'lbin
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
                Case Is = 4 'kip_ft
                    E = E
                Case Is = 5 'KN-cm
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
                Case Is = 6 'tn_cm
                    E = E * MyI.ConvFY / (MyI.ConvDX ^ 2)
            End Select
            Anet = Anet * (MyI.ConvDX ^ 2)
            Ixx = (Ixx) * (MyI.ConvDX ^ 4)
            Thickness = 1
            Select Case Type
                Case Is = 0
                    Select Case BendingType
                        Case Is = 0
                            kVal = 384 * E * Ixx * Thickness / (5 * L ^ 4)
                            tempCalc = "* kVal= 384 * E * Ixx / (5 * L^4) = 384 * " _
                                & Math.Round(E, 1) & " * " & Math.Round(Ixx, Math.Min(MyI.RoundIX + 6, 10)) & " /(5 * " _
                                & Math.Round(L, 3) & "^4) = " _
                                & Math.Round(kVal, 8)
                        Case Is = 1
                            kVal = 384 * E * Ixx * Thickness / (L ^ 4)
                            tempCalc = "* kVal= 384 * E * Ixx /  L^4 = 384 * " _
                                & Math.Round(E, 1) & " * " & Math.Round(Ixx, MyI.RoundIX + 6) & " / " _
                                & Math.Round(L, 3) & "^4 = " _
                                & Math.Round(kVal, 8)
                    End Select
                Case Is = 1, 2
                    Dim tempRadius As Double
                    tempRadius = R
                    kVal = E * Anet * Thickness / (tempRadius ^ 2)
                    tempCalc = "* kVal=  E * Anet /  R^2 =  " _
                        & Math.Round(E, 1) & " * " & Math.Round(Anet, MyI.RoundIX + 6) & " / " _
                        & Math.Round(tempRadius, 3) & "^2 = " _
                        & Math.Round(kVal, 8)
            End Select
            tempCalc = tempCalc & vbCrLf

            ' Hydraulic walers are treated as steel, so StiffModifyConc is never used on this
            ' path.
            tempCalc = tempCalc & "* Kval = Kval * Stiffness modification for steel/100 = " & Math.Round(kVal, 6) & " * " & Math.Round(Me.StiffModifySteel / 100, 2) & "= "
            kVal = kVal * (Me.StiffModifySteel / 100)
            tempCalc = tempCalc & "= " & Math.Round(kVal, 8)
            tempCalc = tempCalc & vbCrLf
            ReturnEquivalentLateralSpringStiffness_HYD = kVal
        End Function
        ''' <summary>
        ''' Picks colors from the stage state, reads the section dimensions, places the support
        ''' against the wall, and draws one beam, several offset beams, a tapered beam or a slab. It
        ''' can also add a strength label.
        ''' </summary>
        Sub Draw(ByRef g As Graphics, ByRef MySP As Support, ByRef MyG As MODgraphs.GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef WLS As List(Of WaleSection), ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ShowStressCheckB As Boolean, ByRef ShowSTRmaxB As Boolean, ByRef ShowSTRmaxGlobalB As Boolean, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowAtExactX As Boolean, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef p3 As Project3D_Deep)
            Dim tmpLoadfact As Double
            Dim DoubleBeam As Boolean
            Dim MyW As Double
            ' Any runtime error, such as a bad SectionIndex or stage index, jumps to the end, so
            ' the drawing is silently cut short.
            On Error GoTo err_
            Dim TextColor As New System.Drawing.Color
            Dim BorderColor As New System.Drawing.Color
            ' Default colors are no text and a black outline. Non-hydraulic slab sections (Type 1)
            ' get a light grey outline instead.
            TextColor = Color.Empty
            BorderColor = Color.Black
            If UseHydraulicWalers Then
            Else
                If WLS(SectionIndex).Type = 1 Then
                    TextColor = Color.Empty
                    BorderColor = Color.LightGray
                End If
            End If
            ' An active support is drawn in solid colors, and a slab gets a black outline with
            ' light grey text. Inactive supports are recoloured further below.
            If MySP.IsActive(MyN) Then
                If UseHydraulicWalers Then
                    TextColor = Color.Black
                Else
                    If WLS(SectionIndex).Type = 1 Then
                        TextColor = Color.LightGray
                        BorderColor = Color.Black
                    Else
                        TextColor = Color.Black
                    End If
                End If
                ' Calculation status is read from the first staging entry for stage MyN. When
                ' results exist, either transparency with alpha TranLevel is applied, or the
                ' strength-ratio color replaces both colors.
                If DS.Staging(0).S(MyN).IsCalculated Then
                    If Not ShowStressCheckB Then
                        If ShowTransparentB Then
                            BorderColor = Color.FromArgb(TranLevel, BorderColor.R, BorderColor.G, BorderColor.B)
                            TextColor = Color.FromArgb(TranLevel, TextColor.R, TextColor.G, TextColor.B)
                        End If
                    Else
                        'check strength
                        tmpLoadfact = ReturnMaxSTR(MyN, MySP, ShowSTRmaxB, ShowSTRmaxGlobalB)
                        ' The color is taken from the strength ratio for the support at stage MyN.
                        ' tmpLoadfact keeps that ratio for the label at the end and stays 0 if
                        ' this branch is not reached.
                        TextColor = interpolatedColor(tmpLoadfact)
                        BorderColor = TextColor
                    End If
                End If
            End If
            Dim FirstCalled As Boolean = False
            Dim Xt As Double
            Dim Zt As Double
            Dim tmpSCL As Double
            Dim tmpLoadfactW1 As Double
            Dim tempx10 As Double()
            Dim tempz10 As Double()
            Dim kW As Integer
            Dim tempAngle As Double
            Dim d As Double
            Dim bf As Double, Cc As Double, nBeamsW As Integer
            Dim Lp As Double, Hp As Double
            Dim mX, mZ As Double
            ' Collects beam count, depth d, flange width bf and clear spacing Cc. A slab always
            ' counts as one piece, and nBeams is used only when UseMultipleBeams is set.
            If UseHydraulicWalers Then
                nBeamsW = 1
                d = HydraulicWalers(SectionIndex).MainSection.D
                bf = HydraulicWalers(SectionIndex).MainSection.bf
                Cc = HydraulicWalers(SectionIndex).Cclear
                If HydraulicWalers(SectionIndex).UseMultipleBeams Then
                    nBeamsW = HydraulicWalers(SectionIndex).nBeams
                End If
            Else
                nBeamsW = WLS(SectionIndex).nBeams
                If Not WLS(SectionIndex).UseMultipleBeams Then nBeamsW = 1
                If WLS(SectionIndex).Type = 1 Then nBeamsW = 1
                Cc = WLS(SectionIndex).Cclear
                Select Case WLS(SectionIndex).Type
                    Case Is = 0
                        d = WLS(SectionIndex).BM.D
                        bf = WLS(SectionIndex).BM.bf
                    Case Is = 1
                        d = WLS(SectionIndex).SL.H
                        bf = WLS(SectionIndex).SL.Bf
                End Select
            End If
            ' Cc and d are converted to drawing units here, and bf is converted further down
            ' before the offsets are computed.
            Cc = Cc * DS.ProjectInfo.ConvDX
            d = d * DS.ProjectInfo.ConvDX

            ' An inactive support always ends up with a dark grey outline and no text color. This
            ' overrides the choices above, and FirstCalled is passed on to the section drawers.
            If Not MySP.IsActive(MyN) Then
                TextColor = Color.Empty
                BorderColor = Color.DarkGray
                FirstCalled = True
            End If

            ' Kval here is just a copy of SectionIndex used to index WLS, not a stiffness value.
            Dim Kval As Integer
            Kval = SectionIndex
            Dim Wt As Double = DS.Staging(MySP.WallIndex).MyWall.W
            ' The condition reduces to: pile offset enabled and wall type 0 or 3. When it holds,
            ' the wall width used for placement grows by PileOffset.
            If DS.GetWallSection(MySP.WallIndex, p3).UsePileOffset = True AndAlso ((DS.GetWallSection(MySP.WallIndex, p3).UsePileOffset = True And DS.Staging(MySP.WallIndex).MyWall.WallType = 0) Or DS.Staging(MySP.WallIndex).MyWall.WallType = 3) Then
                Wt += DS.GetWallSection(MySP.WallIndex, p3).PileOffset
            End If
            ' Unless the exact X is requested, X is snapped to the wall. Position −1 puts it half
            ' a depth left of the wall, 0 at mid-width, and 1 half a depth beyond the far face.
            ' The result is written back into MySP.X.
            If ShowAtExactX = False Then
                Select Case MySP.Position
                    Case Is = -1
                        MySP.X = DS.Staging(MySP.WallIndex).MyWall.X - d / 2
                    Case Is = 0
                        MySP.X = DS.Staging(MySP.WallIndex).MyWall.X + Wt / 2
                    Case Is = 1
                        MySP.X = DS.Staging(MySP.WallIndex).MyWall.X + Wt + d / 2
                End Select
            End If
            ' Converts model coordinates to pixels. Z is measured down from Ymax because screen y
            ' grows downward.
            Xt = Xo + (MySP.X - MyG.Xmin) * SCL
            Zt = Zo + (MyG.Ymax - MySP.Z) * MyG.ScaleY
            ReDim tempx10(nBeamsW - 1)
            ReDim tempz10(nBeamsW - 1)
            tempx10(0) = MySP.X
            tempz10(0) = MySP.Z
            tempAngle = (MySP.Angle)
            tmpLoadfactW1 = MySP.Angle * Math.PI / 180
            ' With unequal axis scales, a model angle looks different on screen. Example: 45° with
            ' ScaleY = 2 and SCL = 1 gives atan(2) ≈ 63.4°.
            tmpLoadfactW1 = Math.Atan(MyG.ScaleY * Math.Tan(tmpLoadfactW1) / SCL)
            bf = bf * DS.ProjectInfo.ConvDX
            ' This is half the spread of a beam group, so the group is centered on the support.
            ' Example: 3 beams, bf = 0.3, Cc = 0.1 gives 0.4.
            Dim eXsupports As Double = (nBeamsW - 1) * (bf + Cc) / 2
            mX = eXsupports * Math.Cos(tmpLoadfactW1)
            mZ = eXsupports * Math.Sin(tmpLoadfactW1)
            If UseHydraulicWalers Then
                ' The angle is zeroed before Lp and Hp are computed, so hydraulic walers stack
                ' straight down with pitch Cc + d. mX and mZ were already computed using the
                ' screen angle.
                tmpLoadfactW1 = 0
                If nBeamsW > 1 Then
                    Lp = (Cc + d) * Math.Sin(tmpLoadfactW1)
                    Hp = (Cc + d) * Math.Cos(tmpLoadfactW1)
                    tempx10(0) = MySP.X - mZ
                    tempz10(0) = MySP.Z + mX
                    For kW = 1 To nBeamsW - 1
                        tempx10(kW) = tempx10(kW - 1) + Lp
                        tempz10(kW) = tempz10(kW - 1) - Hp
                    Next
                End If
                For kW = 0 To nBeamsW - 1
                    Xt = Xo + (tempx10(kW) - MyG.Xmin) * SCL
                    Zt = Zo + (MyG.Ymax - tempz10(kW)) * MyG.ScaleY
                    Draw_SteelBeamSection(HydraulicWalers(SectionIndex).MainSection, tmpLoadfactW1, g, SCLP, Xt, Zt, TextColor, TextColor, DoubleBeam, MyW, FirstCalled, BorderColor, Nothing)
                Next
            Else
                ' For steel wales, the beams step by bf + Cc along the tilted direction. In the
                ' example above with angle 0, the beams sit at Z + 0.4, Z and Z − 0.4.
                If WLS(Kval).Type = 0 Then
                    If nBeamsW > 1 Then
                        Lp = (Cc + bf) * Math.Sin(tmpLoadfactW1)
                        Hp = (Cc + bf) * Math.Cos(tmpLoadfactW1)
                        tempx10(0) = MySP.X - mZ
                        tempz10(0) = MySP.Z + mX
                        For kW = 1 To nBeamsW - 1
                            tempx10(kW) = tempx10(kW - 1) + Lp
                            tempz10(kW) = tempz10(kW - 1) - Hp
                        Next
                    End If
                End If
                Select Case WLS(Kval).Type
                    Case Is = 0
                        ' Steel sections are always drawn unrotated, even though their offsets
                        ' above used the angle.
                        tmpLoadfactW1 = 0
                        ' A tapered beam is drawn once at the support point. Exactly two beams
                        ' with UseMultipleBeams turn on the double-beam mode, with MyW set to the
                        ' unconverted Cclear.
                        If WLS(Kval).BM.Type = BeamType.Tapered Then
                            If WLS(Kval).nBeams = 2 And WLS(Kval).UseMultipleBeams = True Then
                                DoubleBeam = True
                                MyW = WLS(Kval).Cclear
                            End If
                            Draw_SteelBeamSection(WLS(Kval).BM, tmpLoadfactW1, g, SCLP, Xt, Zt, TextColor, TextColor, DoubleBeam, MyW, FirstCalled, BorderColor, Nothing)
                        Else
                            ' When there is one beam, tempx10(0) and tempz10(0) are the support
                            ' point itself, so this draws a single section.
                            For kW = 0 To nBeamsW - 1
                                Xt = Xo + (tempx10(kW) - MyG.Xmin) * SCL
                                Zt = Zo + (MyG.Ymax - tempz10(kW)) * MyG.ScaleY
                                Draw_SteelBeamSection(WLS(Kval).BM, tmpLoadfactW1, g, SCLP, Xt, Zt, TextColor, TextColor, DoubleBeam, MyW, FirstCalled, BorderColor, Nothing)
                            Next
                        End If
                    Case Is = 1
                        ' Slabs are drawn with a vertical scale corrected by ScaleY/ScaleX and
                        ' with the raw angle in degrees.
                        tmpSCL = SCLP * MyG.ScaleY / MyG.ScaleX
                        Draw_SlabSectionDistortedScale(g, WLS(Kval).SL, tempAngle, Xt, Zt, SCLP, tmpSCL, TextColor, BorderColor, FirstCalled, DS.ProjectInfo)
                End Select
            End If
            ' The label is placed at the last Xt and Zt set above, which for several beams is the
            ' last drawn beam. Both branches give the same position.
            If DS.Staging(0).S(MyN).IsCalculated Then
                If Show_MinMax And ShowStressCheckB = True Then
                    Dim tempX As Integer
                    Dim tempZ As Integer

                    If Math.Cos(tmpLoadfactW1) > 0 Then
                        tempX = Xt
                        tempZ = Zt
                    Else
                        tempX = Xt
                        tempZ = Zt
                    End If
                    Dim brush As New SolidBrush(TextColor)
                    g.DrawString("STR= " & Math.Round(tmpLoadfact, 3), MyFontSmall, brush, tempX, tempZ)
                    brush.Dispose()
                End If
            End If
' This is the target of the error handler, so the sub just returns.
err_:
        End Sub
        ''' <summary>
        ''' Appends a clone of the last support. Example: with 3 items, the new index 3 copies index
        ''' 2 and is named "Wale support 3". An empty list makes W(n − 1) equal W(−1), which throws.
        ''' </summary>
        Shared Sub AddWaleSupport(ByRef W As List(Of WaleSupport))
            Dim n As Integer
            n = W.Count
            W.Add(New WaleSupport)
            W(n - 1).Copy(W(n))
            W(n).Name = "Wale support " & n

        End Sub
        ''' <summary>
        ''' Removes the support at index n. The error handler swallows an out-of-range index, so
        ''' nothing happens in that case.
        ''' </summary>
        Sub DeleteWaleSupport(ByRef W As List(Of WaleSupport), ByVal n As Integer)
            On Error GoTo err_

            W.RemoveAt(n)

err_:
        End Sub
    End Class
End Module
