' Copies one ConcreteSection into another, reads bar data from XML, reads allowable moments and
' axial loads off a section's N-M envelope (Menv/Nenv), and shows or sums slab reinforcement.
' CopySections calls ConcElResetReinforcementLayers to size the target's top and bottom arrays
' before cloning each set into them. UpdateMultipleSlabsGrid fills one grid row per section
' through UpdateDataGridRowFromSlab. The XML reader and the grid-row writer touch only the first
' set of each side, while the area and summary functions walk every top and bottom set. Several
' routines swallow exceptions, leaving zeros or earlier values in their outputs.
Imports System.Xml

Imports netDxf.Tables

Partial Module MOD_ConcreteSections
    Partial Public Class ReinforcementLayer
        Public IsCircular As Boolean
        Public R As MOD_Concrete.Rebar
        Public c As Double
        Public cCLEAR As Double
        Public nBars As Integer
        Public cIsToOuter As Boolean
        Public X1 As Double
        Public Y1 As Double
        Public X2 As Double
        Public Y2 As Double
        Public RA As Double
        Public ang1 As Double
        Public ang2 As Double
        Public Placement As Integer
        ''' <summary>
        ''' Named placement codes 0 to 6; ToString writes Placement out as a plain integer.
        ''' </summary>
        Public Const PLACEMENT_ALWAYS = 0
        Public Const PLACEMENT_MIDDLE = 1
        Public Const PLACEMENT_END = 2
        Public Const PLACEMENT_USER = 3 'placed according to the properties of this specific rebar layer: depth and side!
        Public Const PLACEMENT_USERL1 = 4
        Public Const PLACEMENT_USERL2 = 5
        Public Const PLACEMENT_USER_MID = 6
        Public L1 As Double
        Public L2 As Double

        ''' <summary>
        ''' Builds one record of sixteen values in a fixed order (IsCircular, the rebar's Name, Ast,
        ''' D and Standard, c, nBars, cIsToOuter, X1, Y1, X2, Y2, RA, ang1, ang2, Placement), each
        ''' followed by DIVS except the last, which ends the line. A reader must split in this same
        ''' order. cCLEAR, L1 and L2 are not written. CStr formats numbers with the current culture,
        ''' so the decimal separator follows the locale.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            'this function outputs to a string all of the information of a rebar layers (DIVS is the separator for the outputted string)
            Dim s As String

            s = s & CStr(Me.IsCircular) & DIVS

            ' An empty rebar name is replaced by a space on the layer itself, not only in the
            ' output, so the name field never comes out empty between two separators.
            If Me.R.Name = "" Then Me.R.Name = " "
            s = s & Me.R.Name & DIVS
            s = s & CStr(Me.R.Ast) & DIVS
            s = s & CStr(Me.R.D) & DIVS
            s = s & CStr(Me.R.Standard) & DIVS

            s = s & CStr(Me.c) & DIVS
            s = s & CStr(Me.nBars) & DIVS
            s = s & CStr(Me.cIsToOuter) & DIVS

            s = s & CStr(Me.X1) & DIVS
            s = s & CStr(Me.Y1) & DIVS

            s = s & CStr(Me.X2) & DIVS
            s = s & CStr(Me.Y2) & DIVS

            s = s & CStr(Me.RA) & DIVS
            s = s & CStr(Me.ang1) & DIVS
            s = s & CStr(Me.ang2) & DIVS
            s = s & CStr(Me.Placement) & vbNewLine

            ToString = s

        End Function

    End Class

    ''' <summary>
    ''' Copies S1 into S2. Top and bottom sets, side sets, user bars and steel beams are cloned one
    ''' by one rather than shared. S1 is also changed: its nLtop/nLbot are overwritten, and a
    ''' missing RSbot or RStop array is created on it.
    ''' </summary>
    Sub CopySections(ByVal S1 As ConcreteSection, ByRef S2 As ConcreteSection)
        Dim i0 As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim i4 As Integer
        Dim intTemp As Integer

        S2.TreatAsSlab = S1.TreatAsSlab

        ' A missing or empty side array gives -1, which later makes the target's side array
        ' Nothing.
        If S1.RSleft IsNot Nothing Then i3 = S1.RSleft.GetUpperBound(0) Else i3 = -1
        If S1.RSright IsNot Nothing Then i4 = S1.RSright.GetUpperBound(0) Else i4 = -1

        ' If RStop exists but RSbot does not, i1 already holds RStop's upper bound. The handler
        ' then gives S1 a single new bottom set.
        Try
            i1 = S1.RStop.GetUpperBound(0)
            i2 = S1.RSbot.GetUpperBound(0)

        Catch ex As Exception
            If S1.RStop IsNot Nothing Then
                i2 = 0
                ReDim S1.RSbot(0)
                S1.RSbot(0) = New ReinforcementSet
            Else
                ' With no RStop at all, both of S1's arrays are resized to one slot each through
                ' the reset routine.
                i1 = 0
                i2 = 0
                i0 = 0
                intTemp = 0
                ConcElResetReinforcementLayers(S1, i0, intTemp)
            End If
        End Try
        ' nLtop/nLbot hold upper bounds, not counts: two top sets give nLtop = 1.
        S1.nLtop = i1
        S1.nLbot = i2

        S2.ClearanceType = S1.ClearanceType

        ' Sizes S2's arrays to S1's upper bounds. Because i1 and i2 are passed ByRef, they also
        ' come back clamped to at least 0 for the cloning loops below.
        ConcElResetReinforcementLayers(S2, i1, i2)

        S2.Name = S1.Name
        S2.Section = S1.Section
        S2.IsBeam = S1.IsBeam

        S2.Type = S1.Type
        S2.MyColor = S1.MyColor

        S2.E = S1.E
        S2.Ixx = S1.Ixx
        S2.Iyy = S1.Iyy

        S2.A = S1.A
        S2.Tf = S1.Tf
        S2.Tw = S1.Tw
        S2.Bf = S1.Bf
        S2.H = S1.H
        S2.Dinside = S1.Dinside

        S2.UseMultipleLayers = S1.UseMultipleLayers
        S2.nLtop = S1.nLtop
        S2.nLbot = S1.nLbot
        S2.W = S1.W

        S2.Fc = S1.Fc
        S2.Fcd = S1.Fcd
        S2.Fy = S1.Fy
        S2.Fyd = S1.Fyd
        S2.Fall = S1.Fall
        S2.Fmax = S1.Fmax
        S2.Mmax = S1.Mmax

        S2.Rv = S1.Rv
        S2.Sv = S1.Sv
        S2.Sh_crit = S1.Sh_crit
        S2.Sv_crit = S1.Sv_crit
        S2.Sh = S1.Sh

        S2.IsSpiral = S1.IsSpiral
        S2.omega = S1.omega
        S2.ConcMatIndex = S1.ConcMatIndex
        S2.RebarMatIndex = S1.RebarMatIndex
        S2.TimberMatIndex = S1.TimberMatIndex
        S2.N_stirrup_legs = S1.N_stirrup_legs

        S2.Alpha = S1.Alpha
        S2.Theta = S1.Theta
        S2.Shear_Spacing = S1.Shear_Spacing
        S2.Shear_Spacing_Critical = S1.Shear_Spacing_Critical

        For i0 = 0 To i1 Step 1
            S2.RStop(i0) = S1.RStop(i0).clone
        Next
        For i0 = 0 To i2 Step 1
            S2.RSbot(i0) = S1.RSbot(i0).clone
        Next
        ' Side arrays are rebuilt with a fresh ReDim, so nothing from S2's old side sets survives.
        If i3 >= 0 Then
            ReDim S2.RSleft(i3)
            For i0 = 0 To i3 Step 1
                S2.RSleft(i0) = S1.RSleft(i0).clone
            Next
        Else
            S2.RSleft = Nothing
        End If
        If i4 >= 0 Then
            ReDim S2.RSright(i4)
            For i0 = 0 To i4 Step 1
                S2.RSright(i0) = S1.RSright(i0).clone
            Next
        Else
            S2.RSright = Nothing
        End If

        S2.UseUserRebars = S1.UseUserRebars
        ' S2.UserRebars is cleared even when S1 has no user bars, so the target ends up empty in
        ' that case.
        S2.UserRebars.Clear()
        If S1.UserRebars IsNot Nothing Then
            i0 = S1.UserRebars.Count - 1
            S2.UserRebars.Clear()
            For i1 = 0 To i0 Step 1
                S2.UserRebars.Add(copyReinforcmentLayer(S1.UserRebars(i1)))
            Next
        End If

        S2.Tsection_DefineSideBars = S1.Tsection_DefineSideBars
        S2.Tsection_HasInnerFlangeReinf = S1.Tsection_HasInnerFlangeReinf
        S2.Tsection_InnerFlange = S1.Tsection_InnerFlange
        S2.Tsection_RBside = S1.Tsection_RBside
        S2.Tsection_RBspace = S1.Tsection_RBspace
        S2.Tsection_UseWeb2ndLayer = S1.Tsection_UseWeb2ndLayer
        S2.Tsection_Web2ndLayer = S1.Tsection_Web2ndLayer

        S2.SteelSecHasConc = S1.SteelSecHasConc
        S2.HasSteelBeams = S1.HasSteelBeams
        S2.SteelBMS.Clear()
        S2.UseGFRP = S1.UseGFRP
        S2.GFRPmatIndex = S1.GFRPmatIndex
        If S1.SteelBMS.Count > 0 Then
            i0 = S1.SteelBMS.Count - 1
            For i1 = 0 To i0 Step 1
                ' The copy helper returns Object, so each result is cast back to
                ' PositionedSteelBeam before it is stored.
                Dim po As Object = InterfaceAdditionalFunctions.copyPositionedSteelBeam(S1.SteelBMS(i1))

                Dim m As PositionedSteelBeam = CType(po, PositionedSteelBeam)

                S2.SteelBMS.Add(m)
            Next
        End If

        ' PRS is copied through its own Copy method, called on the source with the target's PRS as
        ' the argument.
        S1.PRS.Copy(S2.PRS)

    End Sub

    ''' <summary>
    ''' Clamps both bounds to at least 0, writing them back to the caller, and resizes RStop and
    ''' RSbot to those upper bounds.
    ''' </summary>
    Sub ConcElResetReinforcementLayers(ByRef S As ConcreteSection, ByRef nT As Integer, ByRef nB As Integer) 'ReinforcementSet
        'this sub is used to reset the layers of a rectangular section (top reinforcement - "RStop", bottom reinforcement - "RSbot")

        nT = Math.Max(nT, 0)
        nB = Math.Max(nB, 0)

        ' Preserve keeps the existing sets up to the new bound. Slots added beyond the old bound
        ' stay Nothing until filled. Example: nT = -1 becomes 0 and leaves RStop with one slot.
        ReDim Preserve S.RStop(nT)
        ReDim Preserve S.RSbot(nB)

    End Sub

    ''' <summary>
    ''' Walks the children of xL and dispatches on LocalName, ignoring unknown names. Only set 0 of
    ''' each side is written, so RStop, RSbot and, where their tags appear, RSleft and RSright must
    ''' already hold element 0.
    ''' </summary>
    Sub ReadSectionRebarsXML(ByRef xL As XmlNode, ByRef SC As ConcreteSection)

        For Each xe As XmlNode In xL.ChildNodes
            Select Case xe.LocalName
                Case "RebarNumbers"
                    ' Bar counts sit one level deeper. CInt on non-numeric text throws, and
                    ' nothing here catches it, so the exception reaches the caller.
                    For i1 As Integer = 0 To xe.ChildNodes.Count - 1 Step 1
                        Select Case xe.ChildNodes(i1).LocalName
                            Case "NRtop"
                                Dim inr As Integer = CInt(xe.ChildNodes(i1).InnerText)
                                SC.RStop(0).N = inr
                            Case "NRbot"
                                Dim inr As Integer = CInt(xe.ChildNodes(i1).InnerText)
                                SC.RSbot(0).N = inr
                            Case "NRleft"
                                Dim inr As Integer = CInt(xe.ChildNodes(i1).InnerText)
                                SC.RSleft(0).N = inr
                            Case "NRright"
                                Dim inr As Integer = CInt(xe.ChildNodes(i1).InnerText)
                                SC.RSright(0).N = inr

                        End Select

                    Next
                ' Tag matching is case-sensitive, so "Rtop" and "RBot" must be spelled exactly as
                ' written here.
                Case "Rtop"
                    ReadRebarsXML(xe, SC.RStop(0).R)
                Case "RBot"
                    ReadRebarsXML(xe, SC.RSbot(0).R)
                Case "RLeft"
                    ReadRebarsXML(xe, SC.RSleft(0).R)
                Case "RRight"
                    ReadRebarsXML(xe, SC.RSright(0).R)
                Case "Rv"
                    ReadRebarsXML(xe, SC.Rv)
                Case "N_stirrup_legs"
                    ' InnerText is assigned straight to the property through an implicit
                    ' conversion.
                    SC.N_stirrup_legs = xe.InnerText
                Case "UserBarSettings"
                    SC.ReadUserBarSettingsXML(xe)


            End Select

        Next

    End Sub

    ''' <summary>
    ''' Looks up the envelope at the axial level Paxial and returns the two moments found there.
    ''' Both are 0 when the helper reports no result or throws.
    ''' </summary>
    Sub DetermineAllowableMomentsFromEnvelope(ByRef SL As ConcreteSection, ByRef MallowBot As Double, ByRef MallowTop As Double, ByRef Paxial As Double, ByRef TurnToABS As Boolean)
        'this function returns the maximum and minimum moment of a rectangular(or circular) section in its N-M domein;
        'oputput similar to MOD_Math.Inter_ClosedPath_X (this function gives the allowable moments corresponding to a specific axial load)

        Dim MixB As Boolean
        Dim Mtop As Double
        Dim Mbot As Double
        Try
            ' MixB stays False if this call throws, which also blocks the absolute-value step
            ' below.
            MixB = Mod_Math.Inter_ClosedPath_Y(SL.Menv, SL.Nenv, Mtop, Mbot, Paxial)
            If MixB = True Then
                MallowBot = Mbot
                MallowTop = Mtop
            Else
                MallowBot = 0
                MallowTop = 0
            End If

        Catch ex As Exception
            MallowBot = 0
            MallowTop = 0
        End Try

        ' Signs are only stripped from real results; the zero fallbacks are left as they are.
        If TurnToABS = True And MixB = True Then
            MallowBot = Math.Abs(MallowBot)
            MallowTop = Math.Abs(MallowTop)
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the moment lookup: it looks up the envelope at moment M and returns the
    ''' compression and tension loads, falling back to 0 on no result or an error.
    ''' </summary>
    Sub DetermineAllowableAxialLoadFromEnvelope(ByRef SL As ConcreteSection, ByRef PallowComp As Double, ByRef PallowTen As Double, ByRef M As Double, ByRef TurnToABS As Boolean)
        'this function returns the maximum and minimum axial load of a rectangular(or circular) section in its N-M domein;
        'oputput similar to MOD_Math.Inter_ClosedPath_y (this function gives the allowable moments corresponding to a specific axial load)


        Dim MixB As Boolean
        Dim Pcomp As Double
        Dim Pten As Double
        Try
            MixB = Mod_Math.Inter_ClosedPath_X(SL.Menv, SL.Nenv, Pcomp, Pten, M)
            If MixB = True Then
                PallowTen = Pten
                PallowComp = Pcomp
            Else
                PallowComp = 0
                PallowTen = 0
            End If
        Catch ex As Exception
            PallowComp = 0
            PallowTen = 0
        End Try

        If TurnToABS = True And MixB = True Then
            PallowComp = Math.Abs(PallowComp)
            PallowTen = Math.Abs(PallowTen)
        End If


    End Sub

    ''' <summary>
    ''' Finds where the direction of the load point (M, P), taken from the origin, meets the
    ''' envelope, and returns that point as MallowP/PallowP. When asked, it does the same in the
    ''' opposite direction for MallowN/PallowN.
    ''' </summary>
    Sub DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ByRef SL As ConcreteSection, ByRef PallowP As Double, ByRef MallowP As Double, ByRef PallowN As Double, ByRef MallowN As Double, ByRef M As Double, ByRef P As Double, ByRef GetNegativeValuesAlso As Boolean)
        '(this function gives the allowable axial load and moment corresponding to a specific direction in the N-M domein)

        Dim Alfa As Double
        Dim MixB As Boolean
        Dim kn As Integer
        Dim i As Integer
        Dim xA() As Double
        Dim yA() As Double
        Dim Mdum As Double
        Dim Vdum As Double

        Try
            ' The envelope is copied into plain arrays for the path helper. If Menv is Nothing
            ' this throws, and the positive results fall back to 0.
            kn = SL.Menv.GetUpperBound(0)
            ReDim xA(kn)
            ReDim yA(kn)
            For i = 0 To kn Step 1
                xA(i) = SL.Menv(i)
                yA(i) = SL.Nenv(i)
            Next

            ' The direction is measured from the origin (0, 0), the same origin passed to the
            ' intersection call.
            Alfa = FindAnglefromX(M, P, 0, 0)

            MixB = Path_Vector_Intesect(xA, yA, Mdum, Vdum, Alfa, 0, 0)
            If MixB = True Then
                MallowP = Mdum
                PallowP = Vdum
            Else
                PallowP = 0
                MallowP = 0
            End If
        Catch ex As Exception
            PallowP = 0
            MallowP = 0
        End Try


        ' Adding π points the search the opposite way. If the first search failed or was not
        ' requested, PallowN and MallowN keep whatever the caller passed in.
        If GetNegativeValuesAlso = True And MixB = True Then
            Alfa = Alfa + Math.PI
            Try
                MixB = Path_Vector_Intesect(xA, yA, Mdum, Vdum, Alfa, 0, 0)
                If MixB = True Then
                    MallowN = Mdum
                    PallowN = Vdum
                Else
                    PallowN = 0
                    MallowN = 0
                End If
            Catch ex As Exception
                PallowN = 0
                MallowN = 0
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Adds one grid row per section and fills it. Column 0 gets Lsect(i) and the rest comes from
    ''' the section, so Lsect needs at least as many entries as SL.
    ''' </summary>
    Sub UpdateMultipleSlabsGrid(ByRef D As DataGridView, ByRef SL() As ConcreteSection, ByRef Lsect() As Double, ByRef ResetRowsB As Boolean) 'automatic slab GridView!!!!
        'this sub is used to update the datagridview with the slab sections
        Dim i As Integer
        Dim intS As Integer
        Dim intB As Integer
        Dim intR As Integer

        ' When resetting, writing starts at row 0. Otherwise it starts after the last existing
        ' row: with 3 rows present, intS = 2, so 2 sections go to rows 3 and 4.
        If ResetRowsB = True Then
            Try
                D.Rows.Clear()
                intS = -1
            Catch ex As Exception
                intS = -1
            End Try

        Else
            Try
                intS = D.Rows.Count - 1
            Catch ex As Exception
                intS = -1
            End Try
        End If

        Try
            intB = SL.GetUpperBound(0)
            ' All rows are added before any are filled. If filling fails partway, the later added
            ' rows stay blank, because the error is swallowed.
            For i = 0 To intB Step 1
                D.Rows.Add()
            Next
            For i = 0 To intB Step 1
                intR = intS + i + 1
                D(0, intR).Value = Lsect(i)
                UpdateDataGridRowFromSlab(D, intR, SL(i))
            Next

        Catch ex As Exception 'it might be that there is no section on the table
            'Handled (i hope)
        End Try

    End Sub

    ''' <summary>
    ''' Writes fourteen cells from column iC on (columns 1 to 14 by default): the top set 0's name,
    ''' count, area and cover, the same four for bottom set 0, a stirrup flag, Rv's name and area,
    ''' Sh, Sv, and a multiple-layer flag.
    ''' </summary>
    Sub UpdateDataGridRowFromSlab(ByRef D As DataGridView, ByRef iR As Integer, ByRef SL As ConcreteSection, Optional ByRef iC As Integer = 1)
        'this sub is used to update a slab section's datagridview row

        Dim i As Integer
        i = iC

        D(i, iR).Value = SL.RStop(0).R.Name
        i = i + 1
        D(i, iR).Value = SL.RStop(0).N.ToString
        i = i + 1
        D(i, iR).Value = SL.RStop(0).Ast.ToString
        i = i + 1
        D(i, iR).Value = SL.RStop(0).C.ToString

        i = i + 1
        D(i, iR).Value = SL.RSbot(0).R.Name
        i = i + 1
        D(i, iR).Value = SL.RSbot(0).N.ToString
        i = i + 1
        D(i, iR).Value = SL.RSbot(0).Ast.ToString
        i = i + 1
        D(i, iR).Value = SL.RSbot(0).C.ToString

        i = i + 1
        ' The flag is 1 whenever Rv has a nonzero area, else 0.
        If SL.Rv.Ast = 0 Then
            D(i, iR).Value = 0
        Else
            D(i, iR).Value = 1
        End If

        i = i + 1
        D(i, iR).Value = SL.Rv.Name
        i = i + 1
        D(i, iR).Value = SL.Rv.Ast.ToString
        i = i + 1
        D(i, iR).Value = SL.Sh.ToString
        i = i + 1
        D(i, iR).Value = SL.Sv.ToString

        i = i + 1
        If SL.UseMultipleLayers Then
            D(i, iR).Value = 1
        Else
            D(i, iR).Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Sums bar area times bar count over every top set and, for non-circular sections, every
    ''' bottom set. Example: two top sets of 5 bars at Ast 2.0 plus one bottom set of 4 bars at Ast
    ''' 3.0 give 10 + 10 + 12 = 32.
    ''' </summary>
    Function Slab_LongArea(ByRef S As ConcreteSection, ByRef IsCircular As Boolean) As Double
        'this function returns the area of the longitudal reinforcement of a slab section

        Dim a1 As Double
        Dim a2 As Double
        Dim i As Integer
        Try
            For i = 0 To S.RStop.GetUpperBound(0) Step 1
                a1 = a1 + S.RStop(i).R.Ast * S.RStop(i).N
            Next
        Catch ex As Exception
            'Handled
        End Try

        ' Circular sections count only RStop. A failure partway through the top loop keeps the sum
        ' so far, whereas the bottom loop's handler drops its partial sum.
        If IsCircular = False Then
            Try
                For i = 0 To S.RSbot.GetUpperBound(0) Step 1
                    a2 = a2 + S.RSbot(i).R.Ast * S.RSbot(i).N
                Next
            Catch ex As Exception
                a2 = 0
            End Try
        End If
        Slab_LongArea = a1 + a2

    End Function

    ''' <summary>
    ''' Builds one line per set, each starting with tempSpace, such as "Top layer 1: 5 bars, "
    ''' followed by the bar name. Numbering starts at 1. Bottom lines are skipped for circular
    ''' sections. The result is Nothing when no line was written.
    ''' </summary>
    Function Slab_ReturnReinforcementString(ByRef S As ConcreteSection, ByRef tempSpace As String, ByRef IsCircularB As Boolean) As String
        'this returns a string containing the information about a slab's reinforcement layers
        Dim s0 As String
        Dim i As Integer

        Try
            For i = 0 To S.RStop.GetUpperBound(0) Step 1
                s0 = s0 & tempSpace & "Top layer " & CStr(i + 1) & ": " & CStr(S.RStop(i).N) & " bars, " & S.RStop(i).R.Name & vbNewLine
            Next
        Catch ex As Exception
            'Handled
        End Try

        If IsCircularB = False Then
            Try
                For i = 0 To S.RSbot.GetUpperBound(0) Step 1
                    s0 = s0 & tempSpace & "Bot layer " & CStr(i + 1) & ": " & CStr(S.RSbot(i).N) & " bars, " & S.RSbot(i).R.Name & vbNewLine
                Next
            Catch ex As Exception
                'Handled
            End Try
        End If

        Slab_ReturnReinforcementString = s0

    End Function

    ''' <summary>
    ''' Parses text such as "RE50X30" into H and Bf on S. The function always returns Nothing, so
    ''' the result lives only in S, and e itself is upper-cased for the caller.
    ''' </summary>
    Function Slab_GetFromREString_RC(ByRef S As ConcreteSection, ByRef e As String, ByRef MyI As ProjectInformation)
        'this function creates a rectangular section from a string such as "REhXb" (h = height, b = width)
        Try
            e = e.ToUpper
            Dim inT As Integer
            Dim s1 As String

            If e.StartsWith("RE") Then


                ' The search starts at index 1, and the height is read from index 2 up to the X.
                ' For "RE50X30", X is at index 4, the height is "50" and the width is "30".
                inT = e.IndexOf("X", 1)
                s1 = e.Substring(2, inT - 2) 'height!

                ' Values are scaled from the units of UnitConvert(0) to those of the project's
                ' unit system (UnitSystem - 1 indexes the table) and rounded to two decimals. With
                ' a factor of 1, "RE50X30" gives H = 50, Bf = 30, A = 1500 and Ixx = 30·50³/12 =
                ' 312500.
                S.H = UnitConvert(0).Dx * CDbl(s1) / UnitConvert(MOD_3D_Project.GeneralInfo().UnitSystem - 1).Dx
                S.H = Math.Round(S.H, 2)

                s1 = e.Substring(inT + 1, e.Length - inT - 1)
                S.Bf = UnitConvert(0).Dx * CDbl(s1) / UnitConvert(MOD_3D_Project.GeneralInfo().UnitSystem - 1).Dx
                S.Bf = Math.Round(S.Bf, 2)
                S.Tw = S.Bf

                S.A = S.Bf * S.H
                S.Ixx = S.Bf * S.H ^ 3.0# / 12.0#


            Else
                ' Any other prefix is also assumed to be two characters long, but its values are
                ' read in the units of UnitConvert(1).
                inT = e.IndexOf("X", 1)
                ' A missing X makes the Substring call throw. The empty handler then leaves S with
                ' whichever fields were already set, for example a new H with the old Bf.
                s1 = e.Substring(2, inT - 2) 'height!

                S.H = UnitConvert(1).Dx * CDbl(s1) / UnitConvert(MOD_3D_Project.GeneralInfo().UnitSystem - 1).Dx
                S.H = Math.Round(S.H, 2)

                s1 = e.Substring(inT + 1, e.Length - inT - 1)
                S.Bf = UnitConvert(1).Dx * CDbl(s1) / UnitConvert(MOD_3D_Project.GeneralInfo().UnitSystem - 1).Dx
                S.Bf = Math.Round(S.Bf, 2)

                S.Tw = S.Bf

                S.A = S.Bf * S.H
                S.Ixx = S.Bf * S.H ^ 3.0# / 12.0#


            End If
        Catch ex As Exception

        End Try

        Return Nothing

    End Function

End Module
