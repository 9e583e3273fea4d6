' Builds the analysis model of a concrete cross-section and provides the point, unit and report
' helpers it uses. The sNode and sNodeCl helpers test where a point lies relative to a line
' through a node at a given angle. In ConcreteDetailedSection, SetFromConcreteSection and
' SetFromSlabSection first clear the bar lists and store Incline. They then call one shape
' builder, which creates MyPoly through classPolygonSlice and may add longitudinal and shear bars
' to MyRB and MyRV. User-line bars, prestress bars and prestress stirrups are added after that,
' and ResetRebarConnections, SectionInfo and the plastic centroid PL come last. Incline must be
' set before a builder runs, because every builder passes Me.Incline and a slice step derived from
' Me.Divisions to classPolygonSlice.
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_ConcreteElements
Imports HelixPile.MOD_Materials
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_PrestressedReinforcement
Imports HelixPile.MOD_RC_Slab

Partial Module MOD_ConcreteDetailSection

    Public MyHighlightPen As New Pen(Color.Orange, 2)

    Public Function Snode_FindProjectionPointToLine(ByRef S0 As sNode, ByRef angle As Double, ByRef S As sNode, ByRef Sp As sNode) As Boolean
        ' Forwards the line through S0 at the given angle, together with the coordinates of S and
        ' Sp, to FindProjectionPointToLine, and returns its Boolean unchanged.
        Return FindProjectionPointToLine(S0.y, S0.x, angle, S.x, S.y, Sp.x, Sp.y)
    End Function

    Public Function Snode_IsLeftFromLine(ByRef S0 As sNode, ByRef angle As Double, ByRef S As sNode) As Boolean
        ' Any runtime error, including one from FindAnglefromX, jumps to label 100, so this
        ' returns False.
        On Error GoTo 100
        ' The result is True when the sine of (direction angle minus line angle) is zero or
        ' positive, that is, when the difference lies in 0..π modulo 2π. For example, a line angle
        ' of 0 and a direction angle of π/2 give sin = 1 and True. A difference of exactly 0 also
        ' gives True, so a point on the line counts as left.
        If Math.Sin(FindAnglefromX(S.x, S.y, S0.x, S0.y) - angle) >= 0 Then Return True
100:
        Return False
    End Function


    ''' <summary>
    ''' Same forwarding as the sNode overload, for class-typed nodes.
    ''' </summary>
    Public Function Snode_FindProjectionPointToLine(ByRef S0 As sNodeCl, ByRef angle As Double, ByRef S As sNodeCl, ByRef Sp As sNodeCl) As Boolean
        Return FindProjectionPointToLine(S0.y, S0.x, angle, S.x, S.y, Sp.x, Sp.y)
    End Function

    Public Function Snode_IsLeftFromLine(ByRef S0 As sNodeCl, ByRef angle As Double, ByRef S As sNodeCl) As Boolean
        ' If any argument is Nothing, reading .x raises an error that lands on label 100, so the
        ' function returns False instead of throwing.
        On Error GoTo 100
        If Math.Sin(FindAnglefromX(S.x, S.y, S0.x, S0.y) - angle) >= 0 Then Return True
100:
        Return False
    End Function



    ''' <summary>
    ''' Scales the rebar data first, then the positions along the bar by U.L and the in-section
    ''' coordinates X and Y by U.Dmm.
    ''' </summary>
    Public Sub ModifyUnits_LongBar(ByRef L As LongBar, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        Call ModifyUnits_Rebar(L.RB, U, DoRound)
        L.POS1 *= U.L
        L.POS2 *= U.L
        L.X *= U.Dmm
        L.Y *= U.Dmm
        ' Only POS1 and POS2 are rounded, to 3 decimals (1.23456 becomes 1.235), while X and Y
        ' keep full precision.
        If DoRound Then
            L.POS1 = Math.Round(L.POS1, 3)
            L.POS2 = Math.Round(L.POS2, 3)
        End If


    End Sub

    ''' <summary>
    ''' Clears the text and adds one PictureBox per image as a child control of the RichTextBox. An
    ''' empty list gives p(-1), an empty array, so the loop adds nothing.
    ''' </summary>
    Public Sub PopulateRichTextMathReport(ByRef R As RichTextBox, ByRef img1 As List(Of Drawing.Image))
        R.Text = ""
        Dim p(img1.Count - 1) As PictureBox
        For i = 0 To img1.Count - 1
            p(i) = New PictureBox
            p(i).Image = img1(i)
            R.Controls.Add(p(i))
        Next
    End Sub



    Partial Public Class ConcreteDetailedSection
        ''' <summary>
        ''' Sliced concrete outline, replaced by whichever shape builder runs.
        ''' </summary>
        Public MyPoly As classPolygonSlice
        ''' <summary>
        ''' Cleared at every concrete-section setup before SetPolyAllSteelBeams is called.
        ''' </summary>
        Public PolyBeams As New List(Of classPolygonSlice)
        ''' <summary>
        ''' Positioned longitudinal bars. Setup sets this to Nothing so the builders start from an
        ''' empty set.
        ''' </summary>
        Public MyRB() As RebarPositioned
        ''' <summary>
        ''' Shear and secondary bars. Builders and AddPrestressShearBars append to it, and the slab
        ''' builder replaces its contents.
        ''' </summary>
        Public MyRV As New List(Of RebarShear)
        Public MyRBprestress() As RebarPositioned
        Public Menv() As Double
        Public Nenv() As Double
        Public eC() As Double, eT() As Double, PHI() As Double, Mload() As Double, Nload() As Double
        Public MyChecks() As Concrete_Check
        Public sNA() As sNodeCl
        Public NAexists() As Boolean

        ''' <summary>
        ''' Plastic centroid, recomputed as the last step of each setup.
        ''' </summary>
        Public PL As New sNodeCl

        ''' <summary>
        ''' Angle handed to every classPolygonSlice built here.
        ''' </summary>
        Public Incline As Double

        ''' <summary>
        ''' Divisor for the slice step. For a 0.30 x 0.50 rectangle the step is 2*0.15/200 = 0.0015.
        ''' Builders read it before setup reassigns it at the end, so each call slices with the
        ''' value left by the previous setup.
        ''' </summary>
        Public Divisions As Integer = 200

        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer

        ''' <summary>
        ''' Copied from the source section and selects the shape builder.
        ''' </summary>
        Public Type As Integer

        Public GRP As GraphicsPath
        Public IsSelected As Boolean

        Public Describe As String
        Public SectionInfo As String

        Public IsBeam As Boolean


        ''' <summary>
        ''' Only returns the angle from ReturnMomentIncline with False as first argument. It does
        ''' not store that angle in Incline.
        ''' </summary>
        Public Function SetInclinationFromLoad(ByRef P As PointLoading, ByRef P_Type As Integer) As Double
            Return P.ReturnMomentIncline(False, P_Type)
        End Function

        Public Sub SetFromConcreteSection(ByRef S As ConcreteSection, ByRef ang As Double, ByRef OptSetReinforcement1 As Boolean, ByRef OptReSlice As Boolean, ByRef OptConsiderSectionPlacements As Boolean, ByRef SEC_POS As Integer, ByRef isBeam1 As Boolean, ByRef GeneralMode As Integer, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            ' The flag is copied to a local because the parameter is ByRef, and the overrides
            ' below must not reach the caller's variable.
            Dim OptSetReinforcement = OptSetReinforcement1
            Dim OK_set_Shear As Boolean = True
            ' User-defined bars take the place of automatic reinforcement, so every builder below
            ' receives False.
            If S.UseUserRebars Then OptSetReinforcement = False

            IsBeam = isBeam1
            Incline = ang
            ' UC = 1 makes every dimension pass through unscaled.
            Const UC As Double = 1
            RebarMatIndex = S.RebarMatIndex
            ConcMatIndex = S.ConcMatIndex

            ' Resets beam outlines and every bar list so nothing from a previous setup survives.
            ' MyPoly is not reset here.
            Me.PolyBeams.Clear()
            MyRB = Nothing
            Me.MyRV.Clear()
            MyRBprestress = Nothing
            Type = S.Type

            Dim DoPrestress As Boolean = True
            ' PrestressType is consulted only for types other than 9 and 10. Value 0 disables
            ' prestress, value 1 blocks automatic bars and the user-bar step, and any other value
            ' keeps both prestress and normal bars.
            If S.Type <> 9 And S.Type <> 10 Then
                Select Case S.PRS.PrestressType
                    Case 0 : DoPrestress = False
                    Case 1 : OptSetReinforcement = False : OK_set_Shear = False
                End Select
            End If

            ' Type 0 is a rectangle whose width is the larger of Bf and Tw. Types 4, 9 and 10 are
            ' 36-vertex circles, 1 to 3 are flanged shapes, 7 is a hollow circle and 8 an octagon.
            ' Any other type runs no builder and leaves MyPoly as it was.
            Select Case S.Type
                Case 0
                    Call Me.SetFromRectangle(S, S.H * UC, Math.Max(S.Bf, S.Tw) * UC, OptSetReinforcement, OptReSlice, S.UseSingleLayer)
                Case 4
                    Call Me.SetFromCircle(S, S.H * UC, 36, 0, 0, OptSetReinforcement, OptReSlice)
                Case 3
                    Call Me.SetFromGammaSection(S, S.Bf * UC, S.Tf * UC, S.H * UC, S.Tw * UC, False, OptSetReinforcement, OptReSlice)
                Case 2
                    Call Me.SetFromReverseTsection(S, S.Bf * UC, S.Tf * UC, S.H * UC, S.Tw * UC, OptSetReinforcement, OptReSlice)
                Case 1
                    Call Me.SetFromTsection(S, S.Bf * UC, S.Tf * UC, S.H * UC, S.Tw * UC, OptSetReinforcement, OptReSlice)
                Case 7
                    Call Me.SetFromCircleHollow(S, S.H * UC, 36, 0, 0, OptSetReinforcement, OptReSlice, S.Dinside * UC)
                Case 8
                    Call Me.SetFromOctagon(S, S.H * UC, 0, 0, OptSetReinforcement, OptReSlice)
                Case 9
                    Dim d As Double
                    ' Without concrete the diameter is 0, so all 36 vertices sit at the origin.
                    ' Types 9 and 10 never get automatic bars or prestress.
                    If S.SteelSecHasConc Then
                        d = S.H * UC
                    Else
                        d = 0
                    End If
                    Call Me.SetFromCircle(S, d, 36, 0, 0, False, OptReSlice)
                    DoPrestress = False
                Case 10
                    Call Me.SetFromCircle(S, S.H * UC, 36, 0, 0, False, OptReSlice)
                    DoPrestress = False
            End Select


            ' Steel beam outlines are added after the concrete outline has been built.
            If S.HasSteelBeams Then Call Me.SetPolyAllSteelBeams(S, OptReSlice)

            ' Runs only when prestress type 1 has not blocked it, GeneralMode is 1 or 2 and
            ' UseUserRebars is set. Because UseUserRebars already forced OptSetReinforcement to
            ' False, the shear call always receives False here.
            If OK_set_Shear AndAlso (GeneralMode = 1 Or GeneralMode = 2) AndAlso S.UseUserRebars Then
                Call Me.SetBarsFromUserLines(S, OptConsiderSectionPlacements, SEC_POS)

                Call Me.SetGeneralShearReinforcementWithUserRebars(S, ang, OptSetReinforcement, OptConsiderSectionPlacements, SEC_POS, IsBeam)
            End If

            If DoPrestress Then


                ' Layout 0 places bars on a circle of radius PrestressBar_D/2. Layout 1 uses a
                ' square with NbarsX bars along X and NbarsX-2 (never below 0) along Y, so 4 gives
                ' 2. Layout 2 is a rectangle of PrestressBar_D by PrestressBar_B. Layout 3 takes
                ' bars from user lines. Any other value places no prestress bars, but stirrups are
                ' still attempted.
                Select Case S.PRS.PrestressBarLayout
                    Case 0
                        Call Me.SetPRSReinforcement_Circular(S, S.PRS.PrestressBar_D / 2, 0, 0)
                    Case 1
                        Dim B As Double = S.PRS.PrestressBar_D / 2
                        Call Me.SetReinforcement_PrestressSquare(S, B, B, S.PRS.PrestressSet_NbarsX, Math.Max(S.PRS.PrestressSet_NbarsX - 2, 0), P3.PrestressedReinforcements(S.PRS.PrestressBarIndex))
                    Case 2
                        Dim BX As Double = S.PRS.PrestressBar_D / 2
                        Dim BY As Double = S.PRS.PrestressBar_B / 2
                        Call Me.SetReinforcement_PrestressSquare(S, BX, BY, S.PRS.PrestressSet_NbarsX, S.PRS.PrestressSet_NbarsY, P3.PrestressedReinforcements(S.PRS.PrestressBarIndex))
                    Case 3
                        Call Me.SetBarsFromPrestressedUserLines(S, OptConsiderSectionPlacements, SEC_POS, P3)
                End Select


                ' Adds the stirrups around the prestress bars. It leaves immediately for
                ' S.PrestressType 0 or layout 3.
                Call Me.AddPrestressShearBars(S)
            End If

            ' Runs once every bar list has been filled.
            Call Me.ResetRebarConnections()
            Me.SectionInfo = Me.ReturnSectionInfo(SEC_POS, P3)

            ' Applies to the next setup, since the builders above have already used the old value.
            Divisions = 200
            Me.PL = Me.ReturnPlasticCentroid(S.Fcd, S.Fyd)



        End Sub

        ''' <summary>
        ''' Same sequence as the P3 overload, except that it reads prestressed bars from Project3D,
        ''' builds SectionInfo from the material arrays and MyI, and leaves Divisions at 300.
        ''' </summary>
        Public Sub SetFromConcreteSection(ByRef S As ConcreteSection, ByRef ang As Double, ByRef OptSetReinforcement1 As Boolean, ByRef OptReSlice As Boolean, ByRef OptConsiderSectionPlacements As Boolean, ByRef SEC_POS As Integer, ByRef isBeam1 As Boolean, ByRef GeneralMode As Integer, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation)
            Dim OptSetReinforcement = OptSetReinforcement1
            Dim OK_set_Shear As Boolean = True
            If S.UseUserRebars Then OptSetReinforcement = False

            IsBeam = isBeam1
            Incline = ang
            Const UC As Double = 1
            RebarMatIndex = S.RebarMatIndex
            ConcMatIndex = S.ConcMatIndex

            Me.PolyBeams.Clear()
            MyRB = Nothing
            Me.MyRV.Clear()
            MyRBprestress = Nothing
            Type = S.Type

            Dim DoPrestress As Boolean = True
            If S.Type <> 9 And S.Type <> 10 Then
                Select Case S.PRS.PrestressType
                    Case 0 : DoPrestress = False
                    Case 1 : OptSetReinforcement = False : OK_set_Shear = False
                End Select
            End If

            Select Case S.Type
                Case 0
                    Call Me.SetFromRectangle(S, S.H * UC, Math.Max(S.Bf, S.Tw) * UC, OptSetReinforcement, OptReSlice, S.UseSingleLayer)
                Case 4
                    Call Me.SetFromCircle(S, S.H * UC, 36, 0, 0, OptSetReinforcement, OptReSlice)
                Case 3
                    Call Me.SetFromGammaSection(S, S.Bf * UC, S.Tf * UC, S.H * UC, S.Tw * UC, False, OptSetReinforcement, OptReSlice)
                Case 2
                    Call Me.SetFromReverseTsection(S, S.Bf * UC, S.Tf * UC, S.H * UC, S.Tw * UC, OptSetReinforcement, OptReSlice)
                Case 1
                    Call Me.SetFromTsection(S, S.Bf * UC, S.Tf * UC, S.H * UC, S.Tw * UC, OptSetReinforcement, OptReSlice)
                Case 7
                    Call Me.SetFromCircleHollow(S, S.H * UC, 36, 0, 0, OptSetReinforcement, OptReSlice, S.Dinside * UC)
                Case 8
                    Call Me.SetFromOctagon(S, S.H * UC, 0, 0, OptSetReinforcement, OptReSlice)
                Case 9
                    ' Both branches give the same result as the P3 overload: a circle of diameter
                    ' H with concrete, or a zero-diameter circle without it.
                    If S.SteelSecHasConc Then
                        Dim d As Double = S.H * UC
                        Call Me.SetFromCircle(S, d, 36, 0, 0, False, OptReSlice)
                    Else
                        Call Me.SetFromCircle(S, 0, 36, 0, 0, False, OptReSlice)
                    End If
                    DoPrestress = False
                Case 10
                    Call Me.SetFromCircle(S, S.H * UC, 36, 0, 0, False, OptReSlice)
                    DoPrestress = False
            End Select


            If S.HasSteelBeams Then Call Me.SetPolyAllSteelBeams(S, OptReSlice)

            If OK_set_Shear AndAlso (GeneralMode = 1 Or GeneralMode = 2) AndAlso S.UseUserRebars Then
                Call Me.SetBarsFromUserLines(S, OptConsiderSectionPlacements, SEC_POS)

                Call Me.SetGeneralShearReinforcementWithUserRebars(S, ang, OptSetReinforcement, OptConsiderSectionPlacements, SEC_POS, IsBeam)
            End If

            If DoPrestress Then


                Select Case S.PRS.PrestressBarLayout
                    Case 0
                        Call Me.SetPRSReinforcement_Circular(S, S.PRS.PrestressBar_D / 2, 0, 0)
                    Case 1
                        Dim B As Double = S.PRS.PrestressBar_D / 2
                        Call Me.SetReinforcement_PrestressSquare(S, B, B, S.PRS.PrestressSet_NbarsX, Math.Max(S.PRS.PrestressSet_NbarsX - 2, 0), Project3D.PrestressedReinforcements(S.PRS.PrestressBarIndex))
                    Case 2
                        Dim BX As Double = S.PRS.PrestressBar_D / 2
                        Dim BY As Double = S.PRS.PrestressBar_B / 2
                        Call Me.SetReinforcement_PrestressSquare(S, BX, BY, S.PRS.PrestressSet_NbarsX, S.PRS.PrestressSet_NbarsY, Project3D.PrestressedReinforcements(S.PRS.PrestressBarIndex))
                    Case 3
                        Call Me.SetBarsFromPrestressedUserLines(S, OptConsiderSectionPlacements, SEC_POS, Project3D)
                End Select


                Call Me.AddPrestressShearBars(S)
            End If

            Call Me.ResetRebarConnections()
            Me.SectionInfo = Me.ReturnSectionInfo(SEC_POS, Concrete, RebarSteel, MyI)

            ' Later setups through this overload will slice more finely than the 200 set by the
            ' other setups.
            Divisions = 300
            Me.PL = Me.ReturnPlasticCentroid(S.Fcd, S.Fyd)



        End Sub
        ''' <summary>
        ''' Models a strip of slab as a rectangle h deep, with one main bar line along the chosen
        ''' direction and one secondary bar line across it. SEC_POS decides whether X or Y spacing
        ''' governs.
        ''' </summary>
        Public Sub SetFromSlabSection(ByRef S As Slab_Section, ByRef ang As Double, ByRef OptSetReinforcement1 As Boolean, ByRef OptReSlice As Boolean, ByRef OptConsiderSectionPlacements As Boolean, ByRef SEC_POS As Integer, ByRef GeneralMode As Integer, ByRef P3 As Project3D_Deep)
            Dim OptSetReinforcement = OptSetReinforcement1

            Incline = ang
            Const UC As Double = 1
            RebarMatIndex = S.RebarMatIndex
            ConcMatIndex = S.ConcMatIndex
            MyRB = Nothing
            Me.MyRV.Clear()
            Type = S.Type
            ' The nominal strip width, later rounded up to whole bar spacings.
            Dim Theta As Double = 1 / GeneralInfo.ConvDX

            Dim d As Double
            Dim s1 As Double
            Dim Space As Double
            Dim Gx As Boolean
            Dim Gy As Boolean
            ' SEC_POS 0, 3 and 4 use X bars, and 1 and 2 use Y bars. Any other value sets neither
            ' flag, so Space stays 0.
            Select Case SEC_POS
                Case 0
                    Gx = True
                Case 1
                    Gy = True
                Case 2
                    Gy = True
                Case 3
                    Gx = True
                Case 4
                    Gx = True
            End Select

            'Slice 
            Dim un As Double = UC
            ' Fallback spacing. It is scaled by the ratio of UnitConvert Dx factors when
            ' UnitSystem is not 2, rounded to RoundDX-3 decimals (never below 0), and forced to 6
            ' when UnitSystem is 1.
            Dim DefaultCm As Double = 15

            If GeneralInfo.UnitSystem <> 2 Then
                DefaultCm *= ModMain.UnitConvert(1).Dx / ModMain.UnitConvert(GeneralInfo.UnitSystem - 1).Dx
            End If
            DefaultCm = Math.Round(DefaultCm, Math.Max(GeneralInfo.RoundDX - 3, 0))
            If GeneralInfo.UnitSystem = 1 Then DefaultCm = 6
            If Gx Then
                'space
                If S.S_x IsNot Nothing Then
                    ' Spacing is the first entry, or the gap between the first two entries when
                    ' there are several. For example, {0.10, 0.25} gives 0.15. A result of 0 falls
                    ' back to DefaultCm.
                    d = S.S_x(0)
                    If S.S_x.GetUpperBound(0) > 0 Then d = S.S_x(1) - S.S_x(0)
                    If S.S_add IsNot Nothing Then
                        If S.S_add(0) > 0 Then d = d
                    End If
                Else
                    d = DefaultCm
                End If
                If d = 0 Then d = DefaultCm
                d *= un
                Space = d
            End If

            If Gy Then
                'space
                If S.S_y IsNot Nothing Then
                    s1 = S.S_y(0)
                    If S.S_y.GetUpperBound(0) > 0 Then s1 = S.S_y(1) - S.S_y(0)
                Else
                    s1 = DefaultCm
                End If
                If s1 = 0 Then s1 = DefaultCm
                s1 *= un
                Space = s1

            End If
            ' The spacing of the crossing direction, taken the same way from the other array and
            ' defaulting to DefaultCm.
            Dim SecondSpace As Double = DefaultCm
            If Gx AndAlso S.S_y IsNot Nothing Then
                SecondSpace = S.S_y(0)
                If S.S_y.GetUpperBound(0) > 0 Then SecondSpace = S.S_y(1) - S.S_y(0)

            End If
            If Gy AndAlso S.S_x IsNot Nothing Then
                SecondSpace = S.S_x(0)
                If S.S_x.GetUpperBound(0) > 0 Then SecondSpace = S.S_x(1) - S.S_x(0)
                If S.S_add IsNot Nothing Then
                    If S.S_add(0) > 0 Then SecondSpace = SecondSpace
                End If
            End If
            If SecondSpace = 0 Then SecondSpace = DefaultCm

            SecondSpace *= un


            ' Number of whole spacings within the nominal width. Theta 1 with Space 0.15 gives
            ' Int(6.67) = 6.
            Dim NumberOfVariations As Integer = CInt(Int(Theta / Space))

            ' Widens the strip to one spacing past the last whole one, so the same example gives
            ' 6*0.15 + 0.15 = 1.05.
            Theta = Int(Theta / Space) * Space + Space

            Dim R As Rebar
            Dim COVER As Double
            Dim GenName As String = " "
            Dim Rsec As Rebar
            ' Bars, cover and the label are set only when reinforcement is requested. Otherwise
            ' their defaults are passed on and SetFromRectangle_slab ignores them. The Y direction
            ' keeps the blank label.
            If OptSetReinforcement Then
                If Gx Then
                    R = S.Rx(0)
                    COVER = S.C * UC
                    Rsec = S.Ry(0)
                    GenName = "X-direction"
                End If
                If Gy Then
                    R = S.Ry(0)
                    Rsec = S.Rx(0)
                    COVER = S.C * UC
                End If
            End If
            ' The strip depth is h and its width is the widened Theta. The cover becomes the main
            ' bar height, and NumberOfVariations becomes the bar count.
            Call Me.SetFromRectangle_slab(S, S.h * UC, Theta, OptSetReinforcement, OptReSlice, COVER, NumberOfVariations, R, Space, GenName, Rsec, True, SecondSpace)

            Call Me.ResetRebarConnections()
            Me.SectionInfo = Me.ReturnSectionInfo(SEC_POS, P3)

            Divisions = 200
            Me.PL = Me.ReturnPlasticCentroid(S.Fcd, S.Fyd)


        End Sub

        ''' <summary>
        ''' Builds a centred DX by DY rectangle outline, optionally adding one main bar line near
        ''' the bottom face and one secondary line directly on top of it.
        ''' </summary>
        Public Sub SetFromRectangle_slab(ByRef S As Slab_Section, ByRef DY As Double, ByRef DX As Double, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean, ByRef Yreb As Double, ByRef Nr As Integer, ByRef MyR As Rebar, ByRef Sreb As Double, ByRef GenName As String, ByRef Rsec As Rebar, ByVal OptSetRsec As Boolean, ByRef SecondSpace1 As Double)
            Dim BX As Double = DX / 2.0#
            Dim BY As Double = DY / 2.0#
            Dim SliceTick As Double = 2 * Math.Min(BX, BY) / Me.Divisions
            Dim Vx() As Double = {-BX, BX, BX, -BX}
            Dim Vy() As Double = {BY, BY, -BY, -BY}
            Dim IM As Integer = Vx.GetUpperBound(0)
            Dim UC As Double = 1.0#
            Me.MyPoly = New classPolygonSlice(Vx, Vy, Me.Incline, SliceTick, OptReSlice)

            If OptSetReinforcement Then

                ' The main line runs at height cover above the bottom, inset half a spacing from
                ' each side. With DX 1.05 and Sreb 0.15 it spans from -0.45 to 0.45.
                Call Add_ReinforcementLine(-BX + Sreb / 2, BX - Sreb / 2, -BY + Yreb, -BY + Yreb, MyR, Nr, GenName, MyRB, 0) 'Istruction to set reinforcement dimension for Rectangular sections 
                If OptSetRsec Then
                    'second Reinforcement
                    Me.MyRV.Clear()
                    Dim racc As New RebarShear
                    racc.RB = Rsec
                    racc.Spacing = SecondSpace1
                    Me.MyRV.Add(racc)
                    Dim dist As Double
                    ' Places the secondary line on top of the main bars: bottom plus cover plus
                    ' half of each diameter. BY 0.1, cover 0.03 and diameters 0.012 and 0.010 give
                    ' -0.1 + 0.03 + 0.011 = -0.059.
                    dist = -BY + Yreb + (0.5 * (MyR.D + Rsec.D)) * UC
                    ' Creates the two end nodes of the line.
                    Call Me.ResetSnodesCL(racc.POS, 1)
                    ' Storing racc again makes the list entry hold the POS array that was created
                    ' after the Add.
                    Me.MyRV(0) = racc
                    Me.MyRV(0).POS(0).x = -BX
                    Me.MyRV(0).POS(0).y = dist
                    Me.MyRV(0).POS(1).x = BX
                    Me.MyRV(0).POS(1).y = dist
                End If

            End If

        End Sub

        ''' <summary>
        ''' An n of 0 or more gives n+1 fresh nodes, so n = 1 makes the two ends of a line. A
        ''' negative n clears the array to Nothing.
        ''' </summary>
        Public Sub ResetSnodesCL(ByRef SL() As sNodeCl, ByRef n As Integer)
            Dim i As Integer
            If n >= 0 Then
                ReDim SL(n)
                For i = 0 To n
                    SL(i) = New sNodeCl
                Next
            Else
                SL = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Builds a centred DX by DY rectangle, with vertices listed from the top-left corner going
        ''' clockwise.
        ''' </summary>
        Public Sub SetFromRectangle(ByRef S As ConcreteSection, ByRef DY As Double, ByRef DX As Double, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean, ByVal UseSingleLayer As Boolean)
            Dim BX As Double = DX / 2.0#
            Dim BY As Double = DY / 2.0#
            Dim SliceTick As Double = 2 * Math.Min(BX, BY) / Me.Divisions
            Dim Vx() As Double = {-BX, BX, BX, -BX}
            Dim Vy() As Double = {BY, BY, -BY, -BY}
            Const UC As Double = 1.0#
            Dim IM As Integer = Vx.GetUpperBound(0)

            Me.MyPoly = New classPolygonSlice(Vx, Vy, Me.Incline, SliceTick, OptReSlice)

            If OptSetReinforcement Then
                ' Full layout: main bars, minimum bars and a perimeter stirrup set at the bottom
                ' cover RSbot(0).C. Four-leg stirrups add inner vertical legs, and non-beams also
                ' get inner horizontal legs.
                If Not UseSingleLayer Then
                    Call SetReinforcement_Rectangle(S, BX, BY)
                    Call Me.PlaceMinimumReinforcement_Rectangle(S, BX, BY)
                    Call Me.AddNewShearReinforcementRectVertical(-BX, BX, BY, -BY, S.Rv, S.RSbot(0).C * UC)

                    If Me.IsBeam And S.N_stirrup_legs = 4 Then
                        'costruzione armatura aperta
                        Call Me.PositionInternalShearReinforcementLegs(S, S.RSbot(0).C * UC, -BX, BX, BY, -BY)
                    End If
                    If Me.IsBeam = False And S.N_stirrup_legs = 4 Then
                        'costruzione armatura aperta
                        Call Me.PositionInternalShearReinforcementLegs(S, S.RSbot(0).C * UC, -BX, BX, BY, -BY)
                        Call Me.PositionInternalHorizontalShearReinforcementLegs(S, S.RSbot(0).C * UC, -BX, BX, BY, -BY)

                    End If
                Else
                    ' Single layer: one line of RStop(0).N bars along y = 0 across the full width,
                    ' added only when there is at least one bar.
                    If (S.RStop IsNot Nothing) Then
                        Dim Nr As Integer = S.RStop(0).N
                        If Nr >= 1 Then
                            Call Add_ReinforcementLine(-BX, BX, 0, 0, S.RStop(0).R, Nr, "Top", Me.MyRB, 0) 'Istruction to set reinforcement dimension for Rectangular sections 
                        End If
                    End If

                End If

            End If


        End Sub

        Public Sub SetFromCircle(ByRef S As ConcreteSection, ByRef DIAM As Double, ByRef nDIV As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean)
            ' The slice step is the diameter divided by Divisions. For example, 0.6/200 = 0.003.
            Dim STP As Double = DIAM / Me.Divisions
            Dim i As Integer
            Dim R As Double = DIAM / 2.0#
            STP = DIAM / Me.Divisions
            Dim d As Double
            Dim Vx(nDIV - 1) As Double, Vy(nDIV - 1) As Double
            ' Vertices sit at equal angles of 2π/nDIV, so 36 vertices give 10° steps, starting at
            ' (Xo+R, Yo). The resulting polygon is inscribed in the circle.
            For i = 0 To nDIV - 1
                d = i * 2 * Math.PI / nDIV
                Vx(i) = Xo + R * Math.Cos(d)
                Vy(i) = Yo + R * Math.Sin(d)
            Next
            Const UC As Double = 1.0#
            Dim IM As Integer = Vx.GetUpperBound(0)

            Me.MyPoly = New classPolygonSlice(Vx, Vy, Me.Incline, STP, OptReSlice)
            If OptSetReinforcement Then

                Call Me.SetReinforcement_Circular(S, R, Xo, Yo)
                Dim RV As Double
                Dim copr As Double = 1
                ' Diameter passed for the stirrup: DIAM - 2*cover + bar D + stirrup D. For
                ' example, 0.6 - 0.08 + 0.016 + 0.008 = 0.544. The stirrup is centred at 0,0
                ' whatever Xo and Yo are.
                RV = DIAM - S.RSbot(0).C * 2 * UC + S.RStop(0).R.D * UC + S.Rv.D * UC 'Armatura spessore longitudinale
                Call Me.AddNewShearReinforcementCircular(RV, 0, 0, S.Rv) 'calcola il Raggio al centro della staffa
            End If
        End Sub

        Public Sub AddPrestressShearBars(ByRef S As ConcreteSection)
            ' This check reads S.PrestressType, not the S.PRS.PrestressType used during setup.
            If S.PrestressType = 0 Then Exit Sub
            Dim prDIAM As Double = S.PRS.PrestressBar_D
            Dim PRDd As Double = 0
            ' The diameter of the selected prestressed bar is read for every layout, although only
            ' layout 0 uses it.
            PRDd = Project3D.PrestressedReinforcements(S.PRS.PrestressBarIndex).R.D
            Select Case S.PRS.PrestressBarLayout
                Case 3 'user barSystem
                    Exit Sub
                Case 0 'DIAMETRAL
                    ' The circle through the bar centres is enlarged by one bar diameter and one
                    ' stirrup diameter. For example, 0.40 + 0.02 + 0.01 = 0.43.
                    prDIAM += PRDd + S.Rv.D
                    Call AddNewShearReinforcementCircular(prDIAM, 0, 0, S.Rv)
                Case 2  'square
                    ' Opposite corners of the stirrup rectangle are the bar rectangle half-sides
                    ' plus half a stirrup diameter.
                    Dim x As Double = S.PRS.PrestressBar_D / 2 + S.Rv.D / 2
                    Dim y As Double = S.PRS.PrestressBar_B / 2 + S.Rv.D / 2

                    Dim P1 As New sNodeCl With {.x = x, .y = y}
                    Dim P2 As New sNodeCl With {.x = -x, .y = -y}
                    Dim Rv1 As New RebarShear

                    Call Me.SetShearReinforcementRect(Rv1, P1, P2, S.Rv, 0, 0)
                    Me.MyRV.Add(Rv1)
                Case 1  'octagonal as for standard prestress


                    ' Half-widths here differ by axis: X adds a full stirrup diameter and Y adds
                    ' half of one. With D 0.4 and Rv.D 0.01 this gives x = 0.21 and y = 0.205.
                    Dim x As Double = S.PRS.PrestressBar_D / 2 + S.Rv.D
                    prDIAM = prDIAM / 2 + S.Rv.D / 2
                    Dim P1 As New sNodeCl With {.x = x, .y = prDIAM}
                    Dim P2 As New sNodeCl With {.x = -x, .y = -prDIAM}
                    Dim Rv1 As New RebarShear
                    Call Me.SetShearReinforcementRect(Rv1, P1, P2, S.Rv, 0, 0)
                    Me.MyRV.Add(Rv1)
            End Select

        End Sub

    End Class

End Module
