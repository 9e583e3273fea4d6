Option Explicit On
Imports Microsoft.VisualBasic.Information
Imports System.Math
Imports HelixPile.ModMain

Imports g3


Partial Module MOD_ConcreteSections

    Partial Class ConcreteSection

        '*** Auxiliary Boolean variables

        '   True if section is beam
        '   True if section is column

        '*** Section constants
        '   Youngs modulus
        '   ... for rectangular sections (b*h^3/12)
        '   ... for rectangular sections (h*b^3/12)
        '   area
        '   flange thickness (for T-sections)
        '   base width
        '   flange width (for T-sections)
        '   Distance between center of bottom and top reinforcements, used for slender T-sections
        '   total height


        '*** Reinforcement parameters

        '*** Reinforcement is organized in a layer-like fashion. Each layer (if present) has a definite number of bars, with a given center-to-center space among the bars. Each layer is positioned in the hollow at a given center-to-center distance (C in meters) from the outer boundary.

        'Each layer is positioned in the hollow at a given center-to-center distance (C in meters) from the outer boundary. For a rectangular section, it is assumed that the spacing of the reinforcement bars in each set is the same, even if the diameter differs. This spacing is redundant, which is exactly determined by C(the fixed distance of the axes from the outer edges of the section), the number of bars (N)and the width of the section(the space is the same along the entire width, depending on the number of bars placed in the set).
        '   top
        '   bottom
        '   left
        '   right
        '   number of legs for shear reinforcement
        '   beam shear resistant area inclination: angle in sexagesimal degrees between the compression field axis and the beam axis
        '   beam shear resistance: angle in sexagesimal DEGREES between the stirrup plane and the beam axis
        '   reinforcement positioning macro-inclusion
        '   reinforcement positioning micro-inclusion
        '   True if reinforcement is defined


        'Reinforcement is freely defined for an arbitrary section. The section is determined by the outer boundary polygon. Within it, reinforcement is a collection of reinforcement bars arranged in free lines. For each line it is possible to define reinforcement location, bar diameter, number of bars
        'True if used multiple layers
        '   Number of layers along top
        '   Number of layers along bottom


        '*** Structural material parameters
        '   Section weight
        '   Concrete characteristic compressive strength
        '   Concrete design compressive strength
        '   Reinforcement characteristic yield strength
        '   Reinforcement design yield strength

        '*** Structural resistance parameters
        '   Total tensile strength
        '   Maximum compression strength
        '   Maximum bending moment (to improve the convergence of the DEEPEX algorithm, can be set to a lower value with respect to Fmax capacities).

        '*** Shear reinforcement parameters
        '   shear rebar
        '   vertical shear reinforcement areas per unit length
        '   horizontal shear reinforcement areas per unit length
        '   vertical shear reinforcement areas per unit length: value for risk stagnations
        '   horizontal shear reinforcement areas per unit length: value for risk stagnations
        '   True if reinforcement is a spiral (SAP2000, ETABS)

        '   ** LINEAR BEAMS/COLUMNS **
        '   The beam-column option applies to section modeling with linear beam elements / columns (b_ltLinearBeam=True). It creates a correlation condition between shear and bending behaviour. The shear capacity applies to both directions (1-1 and 2-2), while the moments are always calculated with respect to the 3-3 (major) axis, regardless of its section orientation.
        '   shear spacing
        '   shear spacing CRITICAL
        '   concrete code combination indexes
        '   reinforcement steel code combination indexes
        '*** User-defined reinforcement lines
        '   reinforcement bar (when used as simple model, only for TBeam)
        '   reinforcement bar row space
        '   Steel beam ids for encased beams

        '   Prestressing reinforcement
        ''' <summary>
        ''' Rebuilds UserRebars from the standard top, bottom and side sets and the bounding box of
        ''' the polygon at index 1 of DS. Any lines the user added or edited by hand are lost.
        ''' </summary>
        Public Sub ResetUserBarLinesFromGeneral(ByRef DS As ConcreteDetailedSection)
            Dim Rcov As Double
            Dim Smin As New sNodeCl
            Dim Smax As New sNodeCl
            '
            Rcov = RStop(0).C * GeneralInfo.ConvDC / GeneralInfo.ConvDX
            ' Smin and Smax start as the min and max corners of that polygon. Only their x values
            ' are narrowed below for the flanged types, so y always spans the full section height.
            Smax = DS.MyPoly.armax(DS.MyPoly.polygons(1).vertex)
            Smin = DS.MyPoly.armin(DS.MyPoly.polygons(1).vertex)
            ' The list is emptied first, so calling this twice does not duplicate lines.
            Me.UserRebars.Clear()
            Select Case Me.Type
                Case 0 ' rectangular beam
                    AddReinforcementLinesFromRect(Smin, Smax)
                Case 1 ' T-beam
                    ' For T and reversed T, the top and bottom lines span between the x of
                    ' vertices 5 and 6 instead of the full flange width. The polygon must have at
                    ' least seven vertices.
                    Smax.x = DS.MyPoly.polygons(1).vertex(5).x
                    Smin.x = DS.MyPoly.polygons(1).vertex(6).x
                    AddReinforcementLinesFromRect(Smin, Smax)
                Case 2 ' reversed T-beam
                    Smax.x = DS.MyPoly.polygons(1).vertex(5).x
                    Smin.x = DS.MyPoly.polygons(1).vertex(6).x
                    AddReinforcementLinesFromRect(Smin, Smax)
                Case 3 ' G-beam
                    ' Min and Max are used because vertex 1 may lie on either side of vertex 5.
                    ' The narrower box is the same whichever way round they are.
                    Smax.x = Max(DS.MyPoly.polygons(1).vertex(1).x, DS.MyPoly.polygons(1).vertex(5).x)
                    Smin.x = Min(DS.MyPoly.polygons(1).vertex(1).x, DS.MyPoly.polygons(1).vertex(5).x)
                    AddReinforcementLinesFromRect(Smin, Smax)
                Case 4 ' circular column
                    Dim DIAM As Double
                    '
                    Smax.x = 0.0
                    Smax.y = 0.0
                    ' The ring diameter is taken between bar axes. For example, H = 65 and C = 5
                    ' give DIAM = 55 and a ring radius of 27.5.
                    DIAM = Me.H - 2 * Me.RStop(0).C
                    ' Only the first top set defines the ring. CInt rounds its bar count to the
                    ' nearest integer, with halves going to the even one.
                    AddCircularUserBars(DIAM, Smax, Me.RStop(0).R, CInt(RStop(0).N))
            End Select

        End Sub
        ''' <summary>
        ''' Appends a line with a D16 bar as a placeholder. Every caller in this class overwrites R
        ''' right after, using the last index of the list.
        ''' </summary>
        Public Sub AddReinforcementLine()
            Dim NewRL As New ReinforcementLayer
            NewRL.R = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), "D16")
            UserRebars.Add(NewRL)
        End Sub
        ''' <summary>
        ''' Turns each standard set with at least one bar into one straight user line. RStop(0).C is
        ''' used as the cover step for every side and every layer; the C of the other sets is not
        ''' read.
        ''' </summary>
        Public Sub AddReinforcementLinesFromRect(ByRef Smin As sNodeCl, ByRef Smax As sNodeCl)
            Dim R As Double
            Dim i As Integer
            Dim nu As Integer
            Dim SpBars As Double
            '
            R = Me.RStop(0).C
            '
            If Me.RStop IsNot Nothing Then
                For i = 0 To Me.RStop.GetUpperBound(0)
                    ' Sets with N = 0, such as the default side sets, produce no line.
                    If Me.RStop(i).N > 0 Then
                        AddReinforcementLine()
                        nu = UserRebars.Count - 1
                        UserRebars(nu).R = Me.RStop(i).R
                        UserRebars(nu).IsCircular = False
                        ' Top and bottom lines are inset by one cover step at both ends, whatever
                        ' their layer index.
                        UserRebars(nu).X1 = Smin.x + R
                        UserRebars(nu).X2 = Smax.x - R
                        ' Layer i sits (i + 1) cover steps below the top. For example, with Smax.y
                        ' = 65 and C = 5, layer 0 lies at 60 and layer 1 at 55.
                        UserRebars(nu).Y1 = Smax.y - R * (i + 1)
                        UserRebars(nu).Y2 = UserRebars(nu).Y1
                        UserRebars(nu).nBars = CInt(Me.RStop(i).N)
                    End If
                Next i
            End If
            If Me.RSbot IsNot Nothing Then
                For i = 0 To Me.RSbot.GetUpperBound(0)
                    If Me.RSbot(i).N > 0 Then
                        AddReinforcementLine()
                        nu = UserRebars.Count - 1
                        UserRebars(nu).R = Me.RSbot(i).R
                        UserRebars(nu).IsCircular = False
                        UserRebars(nu).X1 = Smin.x + R
                        UserRebars(nu).X2 = Smax.x - R
                        ' Bottom layers step upward from Smin.y in the same way as the top ones
                        ' step down.
                        UserRebars(nu).Y1 = Smin.y + R * (i + 1)
                        UserRebars(nu).Y2 = UserRebars(nu).Y1
                        UserRebars(nu).nBars = CInt(Me.RSbot(i).N)
                    End If
                Next i
            End If
            If Me.RSleft IsNot Nothing Then
                For i = 0 To Me.RSleft.GetUpperBound(0)
                    If Me.RSleft(i).N > 0 Then
                        AddReinforcementLine()
                        nu = UserRebars.Count - 1
                        ' The spacing divides the full box height, not the height inside the
                        ' cover. For example, a height of 65 with N = 2 gives SpBars of about
                        ' 21.67.
                        SpBars = (Smax.y - Smin.y) / (Me.RSleft(i).N + 1)
                        UserRebars(nu).R = Me.RSleft(i).R
                        UserRebars(nu).IsCircular = False
                        ' Left layer i sits (i + 1) cover steps right of Smin.x, and the line is
                        ' vertical (X1 = X2).
                        UserRebars(nu).X1 = Smin.x + R * (i + 1)
                        UserRebars(nu).X2 = Smin.x + R * (i + 1)
                        ' The line runs from one spacing below the top to one spacing above the
                        ' bottom.
                        UserRebars(nu).Y1 = Smax.y - SpBars
                        UserRebars(nu).Y2 = Smin.y + SpBars
                        UserRebars(nu).nBars = CInt(Me.RSleft(i).N)
                    End If
                Next i
            End If
            If Me.RSright IsNot Nothing Then
                For i = 0 To Me.RSright.GetUpperBound(0)
                    If Me.RSright(i).N > 0 Then
                        AddReinforcementLine()
                        nu = UserRebars.Count - 1
                        SpBars = (Smax.y - Smin.y) / (Me.RSright(i).N + 1)
                        UserRebars(nu).R = Me.RSright(i).R
                        UserRebars(nu).IsCircular = False
                        ' Right layers mirror the left ones, stepping inward from Smax.x.
                        UserRebars(nu).X1 = Smax.x - R * (i + 1)
                        UserRebars(nu).X2 = Smax.x - R * (i + 1)
                        UserRebars(nu).Y1 = Smax.y - SpBars
                        UserRebars(nu).Y2 = Smin.y + SpBars
                        UserRebars(nu).nBars = CInt(Me.RSright(i).N)
                    End If
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Adds one full ring of nBars bars, centred on Scent, with radius DIAM / 2. DIAM and Scent
        ''' are only read here.
        ''' </summary>
        Public Sub AddCircularUserBars(ByRef DIAM As Double, ByRef Scent As sNodeCl, ByRef MyR As MOD_Concrete.Rebar, ByVal nBars As Integer)
            Dim R As Double
            Dim nu As Integer
            '
            R = DIAM / 2
            AddReinforcementLine()
            nu = UserRebars.Count - 1
            UserRebars(nu).R = MyR
            ' RA holds the radius, not the diameter. ModifyUnits scales it as a length.
            UserRebars(nu).RA = R
            UserRebars(nu).IsCircular = True
            UserRebars(nu).nBars = nBars
            UserRebars(nu).X1 = Scent.x
            UserRebars(nu).Y1 = Scent.y
            ' The angles are in degrees, and 0 to 360 closes the ring.
            UserRebars(nu).ang1 = 0.0#
            UserRebars(nu).ang2 = 360.0#
        End Sub
        ''' <summary>
        ''' An index outside the list is ignored: the exception from RemoveAt is swallowed and
        ''' nothing is removed.
        ''' </summary>
        Public Sub DeleteUserReinforcementLayer(ByRef iL As Integer)
            On Error GoTo L0
            UserRebars.RemoveAt(iL)
L0:
        End Sub
        ''' <summary>
        ''' Multiplies every dimensional value by its factor from U. The values change in place, so
        ''' this must run exactly once per change of units; a second call scales them again. For
        ''' example, if U.D is 100, H = 0.65 becomes 65. Fy and Fyd use the same stress factor U.fc
        ''' as Fc, and W uses force per length. N_stirrup_legs, Theta, Alpha, Position and reinf_pos
        ''' are counts, angles or flags and are left unchanged.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, Optional ByRef DoRound As Boolean = False)
            '
            Dim j As Integer
            '
            E *= U.E
            Ixx *= U.I
            Iyy *= U.I
            A *= U.A
            Tf *= U.D
            Tw *= U.D
            Bf *= U.D
            H *= U.D
            Tsection_RBspace *= U.D
            Dinside *= U.D
            ' Rounding is applied after scaling, so the digit counts in U refer to the new units.
            If DoRound Then
                E = Round(E, U.rE)
                Ixx = Round(Ixx, U.rI)
                Iyy = Round(Iyy, U.rI)
                A = Round(A, U.rA)
                Tf = Round(Tf, U.rD)
                Tw = Round(Tw, U.rD)
                Bf = Round(Bf, U.rD)
                H = Round(H, U.rD)
                Tsection_RBspace = Round(Tsection_RBspace, U.rD)
                Dinside = Round(Dinside, U.rD)
            End If
            '   impergets
            ModifyUnits_Rebar(Tsection_RBside, U, DoRound)
            '
            ModifyUnits_ReinforcementSet(RSbot, U, DoRound)
            ' Each side set goes through the array overload, which skips arrays that are Nothing.
            ModifyUnits_ReinforcementSet(RStop, U, DoRound)
            ModifyUnits_ReinforcementSet(RSleft, U, DoRound)
            ModifyUnits_ReinforcementSet(RSright, U, DoRound)
            'N_stirrup_legs
            'Theta
            'Alpha
            'Position
            'reinf_pos
            'W
            W *= (U.F / U.L)
            'Fc
            Fc *= U.fc
            'Fcd
            Fcd *= U.fc
            'Fy
            Fy *= U.fc
            'Fyd
            Fyd *= U.fc
            ' Fall and Fmax are forces and Mmax is a moment, so they take different factors.
            Fall *= U.F
            Fmax *= U.F
            Mmax *= U.M
            '
            ModifyUnits_Rebar(Rv, U, DoRound)
            '
            Sv *= U.D
            Sh *= U.D
            Sv_crit *= U.D
            Sh_crit *= U.D
            'N_stirrup_legs
            Shear_Spacing *= U.D
            Shear_Spacing_Critical *= U.D

            ' Only Sv and Sh are rounded here. The critical values, the shear spacings and VcapX
            ' and VcapY keep full precision.
            If DoRound Then
                Sv = Round(Sv, U.rD)
                Sh = Round(Sh, U.rD)
                'N_stirrup_legs
            End If

            ' The envelopes take their own rounding digit counts, U.rM for moments and U.rF for
            ' forces.
            UnitsConvertArray(Menv, U.M, U.rM, DoRound)
            UnitsConvertArray(Nenv, U.F, U.rF, DoRound)
            VcapX *= U.F
            VcapY *= U.F
            'TreatAsSlab
            If UserRebars IsNot Nothing Then
                ' Every user line has its bar converted and all of its positions and its ring
                ' radius scaled as lengths.
                For j = 0 To UserRebars.Count - 1
                    ModifyUnits_Rebar(UserRebars(j).R, U, DoRound)
                    UserRebars(j).RA *= U.D
                    UserRebars(j).c *= U.D
                    UserRebars(j).cIsToOuter *= U.D
                    UserRebars(j).X1 *= U.D
                    UserRebars(j).X2 *= U.D
                    UserRebars(j).Y1 *= U.D
                    UserRebars(j).Y2 *= U.D
                Next j
            End If
            ' A missing or empty list of encased steel beams is skipped.
            If Not SteelBMS Is Nothing AndAlso SteelBMS.Count > 0 Then
                For j = 0 To SteelBMS.Count - 1
                    ModifyUnits_SteelPositioned(SteelBMS(j), U, DoRound)
                Next j
            End If
            ' PRS is converted last and is not checked for Nothing here.
            PRS.ModifyUnits(U, DoRound)

        End Sub

        ''' <summary>
        ''' Converts one set in place. The ByRef parameter makes the changes reach the caller's
        ''' array element.
        ''' </summary>
        Public Sub ModifyUnits_ReinforcementSet(ByRef RS As ReinforcementSet, ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_Rebar(RS.R, U, DoRound)
            RS.Ast *= U.A
            RS.C *= U.D
            RS.Space *= U.D
            If DoRound Then
                RS.Ast = Round(RS.Ast, U.rA)
                RS.C = Round(RS.C, U.rD)
                RS.Space = Round(RS.Space, U.rD)
            End If
        End Sub

        ''' <summary>
        ''' This overload accepts Nothing and does nothing in that case. Otherwise each element is
        ''' converted in place.
        ''' </summary>
        Public Sub ModifyUnits_ReinforcementSet(ByRef RS() As ReinforcementSet, ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Dim n As Integer
            If RS IsNot Nothing Then
                For n = 0 To RS.GetUpperBound(0)
                    ModifyUnits_ReinforcementSet(RS(n), U, DoRound)
                Next n
            End If
        End Sub
        ''' <summary>
        ''' The position is scaled as a length before the nested steel beam is converted.
        ''' </summary>
        Public Sub ModifyUnits_SteelPositioned(ByRef RS As PositionedSteelBeam, ByRef U As UnitConversion, ByRef DoRound As Boolean)
            RS.x *= U.D
            RS.y *= U.D
            If DoRound Then
                RS.x = Round(RS.x, U.rD)
                RS.y = Round(RS.y, U.rD)
            End If
            ModifyUnits_SteelBeam(RS.BM, U, DoRound)
        End Sub

        ''' <summary>
        ''' Builds the four default beam sections, with array index equal to Type (0 to 3), and
        ''' replaces whatever CS held. Concrete must have index 1 and RebarSteel index 2, because E,
        ''' Fc and Fy are read from those slots. The rectangular default area of 1625 equals 25 ×
        ''' 65, base width times height.
        ''' </summary>
        Public Sub SetDefaultConcreteSections_for_Beams(ByRef CS() As ConcreteSection,
                                                         ByRef Concrete() As StructuralMaterial,
                                                         ByRef RebarSteel() As StructuralMaterial)
            Dim i As Integer

            ' ReDim without Preserve discards any sections passed in.
            ReDim CS(3)
            For i = 0 To 3
                CS(i) = New ConcreteSection(0)
                ' This value is overwritten with 2 for each section and clamped again at the end.
                CS(i).RebarMatIndex = 1
            Next
            'NA:
            'basic materials - simply default.....
            '

            '=========================
            ' RECTANGULAR BEAM
            ' ================================
            CS(0).Name = "Rectangular Section" ' anything - to be used in code
            CS(0).Type = 0
            '   True if section is beam
            CS(0).IsBeam = True
            '   True if section is column
            CS(0).IsColumn = False
            ' The concrete and steel indexes are set before E, Fc and Fy are read, because those
            ' reads use them.
            CS(0).ConcMatIndex = 1
            CS(0).RebarMatIndex = 2
            'Youngs modulus
            CS(0).E = Concrete(CS(0).ConcMatIndex).E ' concrete basic material data should have the same index value
            '   ... for rectangular sections (b*h^3/12)
            CS(0).Ixx = 0.0#
            '   ... for rectangular sections (h*b^3/12)
            CS(0).Iyy = 0.0#
            '   flange thickness (for T-sections)
            CS(0).Tf = 0.0#
            '   base width
            CS(0).Tw = 25.0#
            '   flange width (for T-sections)
            CS(0).Bf = 0.0#
            CS(0).Tw = 0.0#
            '   total height
            CS(0).H = 65.0#
            '   area
            CS(0).A = 1625.0#
            '   reinforcement positioning macro-inclusion
            CS(0).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(0).reinf_pos = 0
            ' Each side gets one set at cover 5, the value AddReinforcementLinesFromRect later
            ' reads from RStop(0).C.
            ReDim CS(0).RStop(0)
            CS(0).RStop(0) = New ReinforcementSet
            CS(0).RStop(0).C = 5
            ReDim CS(0).RSbot(0)
            CS(0).RSbot(0) = New ReinforcementSet
            CS(0).RSbot(0).C = 5
            ReDim CS(0).RSleft(0)
            CS(0).RSleft(0) = New ReinforcementSet
            CS(0).RSleft(0).C = 5
            ReDim CS(0).RSright(0)
            CS(0).RSright(0) = New ReinforcementSet
            CS(0).RSright(0).C = 5

            '   number of bars
            CS(0).RStop(0).N = 2.0#
            CS(0).RSbot(0).N = 2.0#
            ' Side sets have no bars, so a reset of the user lines creates only a top line and a
            ' bottom line.
            CS(0).RSleft(0).N = 0.0#
            CS(0).RSright(0).N = 0.0#
            'NA--
            CS(0).RStop(0).R = MOD_3D_Project.Rebars(14)
            CS(0).RSbot(0).R = MOD_3D_Project.Rebars(14)
            CS(0).RSleft(0).R = MOD_3D_Project.Rebars(14)
            CS(0).RSright(0).R = MOD_3D_Project.Rebars(14)

            '   shear rebar
            CS(0).Rv = New Rebar
            ' This shear bar is also replaced by the final loop.
            CS(0).Rv = MOD_3D_Project.Rebars(12)
            '   reinforcement positioning macro-inclusion
            CS(0).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(0).reinf_pos = 0
            '   True if reinforcement is defined
            CS(0).ReinforcementIsDefined = False

            'Reinforcement is freely defined for an arbitrary section. The section is determined by the outer boundary polygon. Within it, reinforcement is a collection of reinforcement bars arranged in free lines. For each line it is possible to define reinforcement location, bar diameter, number of bars
            'True if used multiple layers
            CS(0).UseMultipleLayers = False
            '   Number of layers along top
            CS(0).nLtop = 0
            '   Number of layers along bottom
            CS(0).nLbot = 0

            '   Section weight
            CS(0).W = 0.0#
            '   Concrete characteristic compressive strength
            CS(0).Fc = Concrete(CS(0).ConcMatIndex).Fc
            '   Concrete design compressive strength
            CS(0).Fcd = 0.0#
            '   Reinforcement characteristic yield strength
            CS(0).Fy = RebarSteel(CS(0).RebarMatIndex).Ft(0)
            '   Reinforcement design yield strength
            CS(0).Fyd = 0.0#
            '   Total tensile strength
            CS(0).Fall = 0.0#
            '   Maximum compression strength
            CS(0).Fmax = 0.0#
            '   Maximum bending moment (to improve the convergence of the DEEPEX algorithm, can be set to a lower value with respect to Fmax capacities).
            CS(0).Mmax = 0.0#
            '   vertical shear reinforcement areas per unit length
            CS(0).Sv = 10
            '   horizontal shear reinforcement areas per unit length
            CS(0).Sh = 10
            '   vertical shear reinforcement areas per unit length: value for risk stagnations
            CS(0).Sv_crit = 10
            '   horizontal shear reinforcement areas per unit length: value for risk stagnations
            CS(0).Sh_crit = 10
            '   True if reinforcement is a spiral (SAP2000, ETABS)
            CS(0).IsSpiral = False
            '   number of legs for shear reinforcement
            CS(0).N_stirrup_legs = 2.0#
            '   beam shear resistant area inclination: angle in sexagesimal degrees between the compression field axis and the beam axis
            CS(0).Theta = 21.8
            '   beam shear resistance: angle in sexagesimal DEGREES between the stirrup plane and the beam axis
            CS(0).Alpha = 90.0#

            ' LINEAR BEAMS/COLUMNS

            CS(0).TreatAsSlab = False
            '   shear spacing
            CS(0).Shear_Spacing = 10
            '   shear spacing CRITICAL
            CS(0).Shear_Spacing_Critical = 10


            '=========================
            ' T-BEAM
            ' ================================
            CS(1).Name = "T-Beam Section" ' anything - to be used in code
            ' The T, reversed T and G defaults differ from each other mainly in Type and in flange
            ' width: 100 for T and G, 25 for reversed T.
            CS(1).Type = 1
            CS(1).IsBeam = True
            CS(1).IsColumn = False
            CS(1).ConcMatIndex = 1
            CS(1).RebarMatIndex = 2

            'Youngs modulus
            CS(1).E = Concrete(CS(1).ConcMatIndex).E ' concrete basic material data should have the same index value
            '   ... for rectangular sections (b*h^3/12)
            CS(1).Ixx = 0.0#
            '   ... for rectangular sections (h*b^3/12)
            CS(1).Iyy = 0.0#
            '   flange thickness (for T-sections)
            CS(1).Tf = 20
            '   base width
            CS(1).Tw = 25.0#
            '   flange width (for T-sections)
            CS(1).Bf = 100
            CS(1).Tw = 0.0#
            '   total height
            CS(1).H = 65.0#
            '   area
            CS(1).A = 0.0#
            '   reinforcement positioning macro-inclusion
            CS(1).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(1).reinf_pos = 0
            ReDim CS(1).RStop(0)
            CS(1).RStop(0) = New ReinforcementSet
            CS(1).RStop(0).C = 5
            ReDim CS(1).RSbot(0)
            CS(1).RSbot(0) = New ReinforcementSet
            CS(1).RSbot(0).C = 5
            ReDim CS(1).RSleft(0)
            CS(1).RSleft(0) = New ReinforcementSet
            CS(1).RSleft(0).C = 5
            ReDim CS(1).RSright(0)
            CS(1).RSright(0) = New ReinforcementSet
            CS(1).RSright(0).C = 5
            '   number of bars
            CS(1).RStop(0).N = 2.0#
            CS(1).RSbot(0).N = 2.0#
            CS(1).RSleft(0).N = 0.0#
            CS(1).RSright(0).N = 0.0#
            'NA--
            CS(1).RStop(0).R = MOD_3D_Project.Rebars(14)
            CS(1).RSbot(0).R = MOD_3D_Project.Rebars(14)
            CS(1).RSleft(0).R = MOD_3D_Project.Rebars(14)
            CS(1).RSright(0).R = MOD_3D_Project.Rebars(14)
            '   shear rebar
            CS(1).Rv = New Rebar
            CS(1).Rv = MOD_3D_Project.Rebars(12)
            '   reinforcement positioning macro-inclusion
            CS(1).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(1).reinf_pos = 0
            '   True if reinforcement is defined
            CS(1).ReinforcementIsDefined = False

            'Reinforcement is freely defined for an arbitrary section. The section is determined by the outer boundary polygon. Within it, reinforcement is a collection of reinforcement bars arranged in free lines. For each line it is possible to define reinforcement location, bar diameter, number of bars
            'True if used multiple layers
            CS(1).UseMultipleLayers = False
            '   Number of layers along top
            CS(1).nLtop = 0
            '   Number of layers along bottom
            CS(1).nLbot = 0

            '   Section weight
            CS(1).W = 0.0#
            '   Concrete characteristic compressive strength
            CS(1).Fc = Concrete(CS(1).ConcMatIndex).Fc
            '   Concrete design compressive strength
            CS(1).Fcd = 0.0#
            '   Reinforcement characteristic yield strength
            CS(1).Fy = RebarSteel(CS(1).RebarMatIndex).Ft(0)
            '   Reinforcement design yield strength
            CS(1).Fyd = 0.0#
            '   Total tensile strength
            CS(1).Fall = 0.0#
            '   Maximum compression strength
            CS(1).Fmax = 0.0#
            '   Maximum bending moment (to improve the convergence of the DEEPEX algorithm, can be set to a lower value with respect to Fmax capacities).
            CS(1).Mmax = 0.0#
            '   vertical shear reinforcement areas per unit length
            CS(1).Sv = 0.0#
            '   horizontal shear reinforcement areas per unit length
            CS(1).Sh = 0.0#
            '   vertical shear reinforcement areas per unit length: value for risk stagnations
            CS(1).Sv_crit = 0.0#
            '   horizontal shear reinforcement areas per unit length: value for risk stagnations
            CS(1).Sh_crit = 0.0#
            '   True if reinforcement is a spiral (SAP2000, ETABS)
            CS(1).IsSpiral = False
            '   number of legs for shear reinforcement
            CS(1).N_stirrup_legs = 2.0#
            '   beam shear resistant area inclination: angle in sexagesimal degrees between the compression field axis and the beam axis
            CS(1).Theta = 21.8
            '   beam shear resistance: angle in sexagesimal DEGREES between the stirrup plane and the beam axis
            CS(1).Alpha = 90.0#

            ' LINEAR BEAMS/COLUMNS

            CS(1).TreatAsSlab = False
            '   shear spacing
            CS(1).Shear_Spacing = 10
            '   shear spacing CRITICAL
            CS(1).Shear_Spacing_Critical = 10


            '=========================
            ' REVERSED T-BEAM
            ' ================================
            CS(2).Name = "Reversed T-Beam Section" ' anything - to be used in code
            ' Type 2 makes the user line reset use vertices 5 and 6 to bound the top and bottom
            ' lines.
            CS(2).Type = 2
            CS(2).IsBeam = True
            CS(2).IsColumn = False
            CS(2).ConcMatIndex = 1
            CS(2).RebarMatIndex = 2
            'Youngs modulus
            CS(2).E = Concrete(CS(2).ConcMatIndex).E ' concrete basic material data should have the same index value
            '   ... for rectangular sections (b*h^3/12)
            CS(2).Ixx = 0.0#
            '   ... for rectangular sections (h*b^3/12)
            CS(2).Iyy = 0.0#
            '   flange thickness (for T-sections)
            CS(2).Tf = 20
            '   base width
            CS(2).Tw = 25.0#
            '   flange width (for T-sections)
            CS(2).Bf = 25
            CS(2).Tw = 0.0#
            '   total height
            CS(2).H = 65.0#
            '   area
            CS(2).A = 0.0#
            '   reinforcement positioning macro-inclusion
            CS(2).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(2).reinf_pos = 0
            ReDim CS(2).RStop(0)
            CS(2).RStop(0) = New ReinforcementSet
            CS(2).RStop(0).C = 5
            ReDim CS(2).RSbot(0)
            CS(2).RSbot(0) = New ReinforcementSet
            CS(2).RSbot(0).C = 5
            ReDim CS(2).RSleft(0)
            CS(2).RSleft(0) = New ReinforcementSet
            CS(2).RSleft(0).C = 5
            ReDim CS(2).RSright(0)
            CS(2).RSright(0) = New ReinforcementSet
            CS(2).RSright(0).C = 5
            '   number of bars
            CS(2).RStop(0).N = 2.0#
            CS(2).RSbot(0).N = 2.0#
            CS(2).RSleft(0).N = 0.0#
            CS(2).RSright(0).N = 0.0#
            'NA--
            CS(2).RStop(0).R = MOD_3D_Project.Rebars(14)
            CS(2).RSbot(0).R = MOD_3D_Project.Rebars(14)
            CS(2).RSleft(0).R = MOD_3D_Project.Rebars(14)
            CS(2).RSright(0).R = MOD_3D_Project.Rebars(14)
            '   shear rebar
            CS(2).Rv = New Rebar
            CS(2).Rv = MOD_3D_Project.Rebars(12)
            '   reinforcement positioning macro-inclusion
            CS(2).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(2).reinf_pos = 0
            '   True if reinforcement is defined
            CS(2).ReinforcementIsDefined = False

            'Reinforcement is freely defined for an arbitrary section. The section is determined by the outer boundary polygon. Within it, reinforcement is a collection of reinforcement bars arranged in free lines. For each line it is possible to define reinforcement location, bar diameter, number of bars
            'True if used multiple layers
            CS(2).UseMultipleLayers = False
            '   Number of layers along top
            CS(2).nLtop = 0
            '   Number of layers along bottom
            CS(2).nLbot = 0

            '   Section weight
            CS(2).W = 0.0#
            '   Concrete characteristic compressive strength
            CS(2).Fc = Concrete(CS(2).ConcMatIndex).Fc
            '   Concrete design compressive strength
            CS(2).Fcd = 0.0#
            '   Reinforcement characteristic yield strength
            CS(2).Fy = RebarSteel(CS(2).RebarMatIndex).Ft(0)
            '   Reinforcement design yield strength
            CS(2).Fyd = 0.0#
            '   Total tensile strength
            CS(2).Fall = 0.0#
            '   Maximum compression strength
            CS(2).Fmax = 0.0#
            '   Maximum bending moment (to improve the convergence of the DEEPEX algorithm, can be set to a lower value with respect to Fmax capacities).
            CS(2).Mmax = 0.0#
            '   vertical shear reinforcement areas per unit length
            CS(2).Sv = 0.0#
            '   horizontal shear reinforcement areas per unit length
            CS(2).Sh = 0.0#
            '   vertical shear reinforcement areas per unit length: value for risk stagnations
            CS(2).Sv_crit = 0.0#
            '   horizontal shear reinforcement areas per unit length: value for risk stagnations
            CS(2).Sh_crit = 0.0#
            '   True if reinforcement is a spiral (SAP2000, ETABS)
            CS(2).IsSpiral = False
            '   number of legs for shear reinforcement
            CS(2).N_stirrup_legs = 2.0#
            '   beam shear resistant area inclination: angle in sexagesimal degrees between the compression field axis and the beam axis
            CS(2).Theta = 21.8
            '   beam shear resistance: angle in sexagesimal DEGREES between the stirrup plane and the beam axis
            CS(2).Alpha = 90.0#

            ' LINEAR BEAMS/COLUMNS

            CS(2).TreatAsSlab = False
            '   shear spacing
            CS(2).Shear_Spacing = 10
            '   shear spacing CRITICAL
            CS(2).Shear_Spacing_Critical = 10


            '=========================
            ' G-BEAM
            ' ================================
            CS(3).Name = "G-Beam Section" ' anything - to be used in code
            ' Type 3 makes the user line reset use vertices 1 and 5 to bound the top and bottom
            ' lines.
            CS(3).Type = 3
            CS(3).IsBeam = True
            CS(3).IsColumn = False
            CS(3).ConcMatIndex = 1
            CS(3).RebarMatIndex = 2
            'Youngs modulus
            CS(3).E = Concrete(CS(3).ConcMatIndex).E ' concrete basic material data should have the same index value
            '   ... for rectangular sections (b*h^3/12)
            CS(3).Ixx = 0.0#
            '   ... for rectangular sections (h*b^3/12)
            CS(3).Iyy = 0.0#
            '   flange thickness (for T-sections)
            CS(3).Tf = 20
            '   base width
            CS(3).Tw = 25.0#
            '   flange width (for T-sections)
            CS(3).Bf = 100
            CS(3).Tw = 0.0#
            '   total height
            CS(3).H = 65.0#
            '   area
            CS(3).A = 0.0#
            '   reinforcement positioning macro-inclusion
            CS(3).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(3).reinf_pos = 0
            ReDim CS(3).RStop(0)
            CS(3).RStop(0) = New ReinforcementSet
            CS(3).RStop(0).C = 5
            ReDim CS(3).RSbot(0)
            CS(3).RSbot(0) = New ReinforcementSet
            CS(3).RSbot(0).C = 5
            ReDim CS(3).RSleft(0)
            CS(3).RSleft(0).C = 5
            ReDim CS(3).RSright(0)
            CS(3).RSright(0).C = 5
            '   number of bars
            CS(3).RStop(0).N = 2.0#
            CS(3).RSbot(0).N = 2.0#
            CS(3).RSleft(0).N = 0.0#
            CS(3).RSright(0).N = 0.0#
            'NA--
            CS(3).RStop(0).R = MOD_3D_Project.Rebars(14)
            CS(3).RSbot(0).R = MOD_3D_Project.Rebars(14)
            CS(3).RSleft(0).R = MOD_3D_Project.Rebars(14)
            CS(3).RSright(0).R = MOD_3D_Project.Rebars(14)
            '   shear rebar
            CS(3).Rv = New Rebar
            CS(3).Rv = MOD_3D_Project.Rebars(12)
            '   reinforcement positioning macro-inclusion
            CS(3).Position = 0
            '   reinforcement positioning micro-inclusion
            CS(3).reinf_pos = 0
            '   True if reinforcement is defined
            CS(3).ReinforcementIsDefined = False

            'Reinforcement is freely defined for an arbitrary section. The section is determined by the outer boundary polygon. Within it, reinforcement is a collection of reinforcement bars arranged in free lines. For each line it is possible to define reinforcement location, bar diameter, number of bars
            'True if used multiple layers
            CS(3).UseMultipleLayers = False
            '   Number of layers along top
            CS(3).nLtop = 0
            '   Number of layers along bottom
            CS(3).nLbot = 0

            '   Section weight
            CS(3).W = 0.0#
            '   Concrete characteristic compressive strength
            CS(3).Fc = Concrete(CS(3).ConcMatIndex).Fc
            '   Concrete design compressive strength
            CS(3).Fcd = 0.0#
            '   Reinforcement characteristic yield strength
            CS(3).Fy = RebarSteel(CS(3).RebarMatIndex).Ft(0)
            '   Reinforcement design yield strength
            CS(3).Fyd = 0.0#
            '   Total tensile strength
            CS(3).Fall = 0.0#
            '   Maximum compression strength
            CS(3).Fmax = 0.0#
            '   Maximum bending moment (to improve the convergence of the DEEPEX algorithm, can be set to a lower value with respect to Fmax capacities).
            CS(3).Mmax = 0.0#
            '   vertical shear reinforcement areas per unit length
            CS(3).Sv = 0.0#
            '   horizontal shear reinforcement areas per unit length
            CS(3).Sh = 0.0#

            '   vertical shear reinforcement areas per unit length: value for risk stagnations
            CS(3).Sv_crit = 0.0#
            '   horizontal shear reinforcement areas per unit length: value for risk stagnations
            CS(3).Sh_crit = 0.0#
            '   True if reinforcement is a spiral (SAP2000, ETABS)
            CS(3).IsSpiral = False
            '   number of legs for shear reinforcement
            CS(3).N_stirrup_legs = 2.0#
            '   beam shear resistant area inclination: angle in sexagesimal degrees between the compression field axis and the beam axis
            CS(3).Theta = 21.8
            '   beam shear resistance: angle in sexagesimal DEGREES between the stirrup plane and the beam axis
            CS(3).Alpha = 90.0#

            ' LINEAR BEAMS/COLUMNS

            CS(3).TreatAsSlab = False
            '   shear spacing
            CS(3).Shear_Spacing = 10
            '   shear spacing CRITICAL
            CS(3).Shear_Spacing_Critical = 10
            '=========================

            Dim tmp_rebar_lon As String = Chr(216) + "12"
            Dim tmp_rebar_shr As String = Chr(216) + "8"
            ' This runs after all four sections are filled, so its choices override the
            ' per-section bar assignments above.
            For i = 0 To CS.GetUpperBound(0)
                CS(i).RStop(0).R = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), tmp_rebar_lon)
                CS(i).RSbot(0).R = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), tmp_rebar_lon)
                CS(i).Rv = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), tmp_rebar_shr)
                ' The index becomes 2, or the last available index when RebarSteel has fewer
                ' entries. Fy was already read from index 2 above and is not read again here.
                CS(i).RebarMatIndex = Min(2, RebarSteel.GetUpperBound(0))
            Next i

            '=========================

        End Sub '(ByRef CS() As ConcreteSection)

    End Class 'ConcreteSection

End Module
