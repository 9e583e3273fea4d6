' Turns a helical or conventional pile's geometry and per-point analysis results into
' two-dimensional string tables for reports, and prepares inputs for related checks. These inputs
' are the sketch bounds, the unbraced lengths, steel beam check options, a concrete type code and
' p-y multipliers. Every table fills S(field, position), with the first index choosing the
' quantity. The position is either a heading column or row, or one plate or stress point.
' CalculateUnbracedLengths fills Lunbraced for each stage, and PassBeamCheckOptions later reads it
' for the same stage index, so the first must run before the second.
Option Explicit On
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_3D_Project
Partial Module MOD_Helical

    Partial Public Class Helical_Pile
        ''' <summary>
        ''' Builds the per-plate capacity summary for stage MyN with 11 quantity rows. Columns 0 and
        ''' 1 hold the quantity name and its unit, and one further column holds each plate, plus a
        ''' "Tip" column when tip resistance is on. With no plates, N0 stays -1, so NC is 1, or 2
        ''' with the tip, and only headings plus the tip column are written.
        ''' </summary>
        Public Sub GenerateSummaryTable_IndividualPlates(ByRef S(,) As String, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef RES As HelicalPileResults)
            Dim N0 As Integer = -1
            If Not Me.MyPlates Is Nothing Then N0 = Me.MyPlates.GetUpperBound(0)

            ' Example: three plates give N0 = 2 and NC = 4, covering columns 0 to 4. Tip
            ' resistance raises NC to 5, and the tip is written into that last column.
            Dim NC As Integer = 2 + N0
            If DS.Stages(MyN).HelicalSettings.IncludeTipResistance Then NC += 1
            ReDim S(10, NC)

            S(0, 0) = "Plate" : S(0, 1) = "Number"
            ' This pile's type decides the heading, so a non-helical pile labels the columns as
            ' end bearing.
            If Not Me.IsHelical Then S(0, 0) = "End" : S(0, 1) = "Bearing"
            S(1, 0) = "Area" : S(1, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitL & "2)"
            S(2, 0) = "X" : S(2, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            S(3, 0) = "El." : S(3, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            S(4, 0) = "Nspt" : S(4, 1) = "/ft"
            S(5, 0) = Mod_Math.GREEK_PHI
            S(5, 1) = "(deg)"

            S(6, 0) = "c' or Su" : S(6, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitC & ")"
            S(7, 0) = "Nq" : S(7, 1) = " "
            S(8, 0) = Mod_Math.GREEK_Sigma & "'v" : S(8, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitS & ")"
            S(9, 0) = "Qult" : S(9, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitF & ")"
            S(10, 0) = "QultTension" : S(10, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitF & ")"
            ' Plates are walked from last to first, so the last plate lands in column 2 and plate
            ' 0 in the rightmost plate column. With N0 = 2, plate 2 goes to column 2, plate 1 to
            ' column 3 and plate 0 to column 4. When N0 = -1 the loop body never runs.
            For i As Integer = N0 To 0 Step -1
                Dim iRow As Integer = 2 + N0 - i
                S(0, iRow) = CStr(i + 1)
                S(1, iRow) = CStr(Math.Round(Me.MyPlates(i).Ah, 3))
                S(2, iRow) = CStr(Math.Round(Me.MyPlates(i).X, 3))
                S(3, iRow) = CStr(Math.Round(Me.MyPlates(i).Z, 3))
                ' A negative blow count is treated as missing and printed as "N/A" rather than as
                ' a number.
                If RES.MyPlates(i).MyNSPT(MyN) >= 0 Then S(4, iRow) = CStr(Math.Round(RES.MyPlates(i).MyNSPT(MyN), 2)) Else S(4, iRow) = "N/A"

                S(5, iRow) = CStr(Math.Round(RES.MyPlates(i).MySL(MyN).FR, 2))
                S(6, iRow) = CStr(Math.Round(RES.MyPlates(i).MySL(MyN).c, 3))
                S(7, iRow) = CStr(Math.Round(RES.MyPlates(i).NQ(MyN), 3))
                S(8, iRow) = CStr(Math.Round(RES.MyPlates(i).V_SVE(MyN), 3))
                ' Capacities round to the project's force precision, while geometry and soil
                ' values use fixed decimal counts.
                S(9, iRow) = CStr(Math.Round(RES.MyPlates(i).CAPGEOULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF))
                S(10, iRow) = CStr(Math.Round(RES.MyPlates(i).CAPGEOULT_TENS(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF))
            Next i


            ' Uses index NC, the extra column added above only when this same setting is on, so
            ' the tip never overwrites a plate.
            If DS.Stages(MyN).HelicalSettings.IncludeTipResistance Then
                Dim iRow As Integer = NC
                S(0, iRow) = "Tip"
                S(1, iRow) = CStr(Math.Round(Me.MyTipPlate.Ah, 3))
                S(2, iRow) = CStr(Math.Round(Me.MyTipPlate.X, 3))
                S(3, iRow) = CStr(Math.Round(Me.MyTipPlate.Z, 3))
                If RES.MyTipPlate.MyNSPT(MyN) >= 0 Then S(4, iRow) = CStr(Math.Round(RES.MyTipPlate.MyNSPT(MyN), 2)) Else S(4, iRow) = "N/A"
                S(5, iRow) = CStr(Math.Round(RES.MyTipPlate.MySL(MyN).FR, 2))
                S(6, iRow) = CStr(Math.Round(RES.MyTipPlate.MySL(MyN).c, 3))
                S(7, iRow) = CStr(Math.Round(RES.MyTipPlate.NQ(MyN), 3))
                S(8, iRow) = CStr(Math.Round(RES.MyTipPlate.V_SVE(MyN), 3))
                S(9, iRow) = CStr(Math.Round(RES.MyTipPlate.CAPGEOULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF))
                S(10, iRow) = CStr(Math.Round(RES.MyTipPlate.CAPGEOULT_TENS(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF))
            End If


        End Sub

        ''' <summary>
        ''' Sets the drawing window for the pile's quick sketch. It spans the pile head at (X, Z)
        ''' and the pile tip, reached by running the total length Lfree + Lfix along Angle, with a
        ''' padding margin around both.
        ''' </summary>
        Public Sub SetProjectInfoForPile(ByRef MyI As ProjectInformation, ByRef MyN As Integer, ByRef DS As DesignSection)
            Dim BoxD As Double = 10.0#
            ' The margin is 10 when UnitSystem is 1 or below and 3 otherwise.
            If MOD_3D_Project.GeneralInfo.UnitSystem > 1 Then BoxD = 3.0#

            Dim Bd As Double = BoxD
            MyI.Top = Me.Z + BoxD
            ' Example: Z = 0, length 20 and Angle 90 give sin = 1, so Bottom = 0 - 20 - 10/2 = -25
            ' with the 10 margin. Only half the margin is left below the tip.
            MyI.Bottom = Me.Z - (Me.Lfree + Me.Lfix) * Math.Sin(Me.Angle * PI / 180) - Bd / 2.0#
            ' The tip's X is X - L·cos(Angle). Min and Max take whichever end lies further out, so
            ' a battered pile still fits. At Angle 90 the cosine is about 0 and both ends share X,
            ' giving Left = X - 10 and Right = X + 10.
            MyI.Left = System.Math.Min(Me.X - BoxD, Me.X - (Me.Lfree + Me.Lfix) * Math.Cos(Me.Angle * PI / 180) - BoxD)
            MyI.Right = System.Math.Max(Me.X + BoxD, Me.X - (Me.Lfree + Me.Lfix) * Math.Cos(Me.Angle * PI / 180) + BoxD)

            ' Receives the same margin so the load-drawing scale matches this window.
            DetermineLoadDrawingScaleForQuickSketch(MyN, DS, BoxD, True, False)


        End Sub


        ''' <summary>
        ''' Recomputes Lunbraced for every stage index in IsActive. Each call overwrites that
        ''' stage's entry, so it must run after the surface or pile position changes and before
        ''' PassBeamCheckOptions reads the lengths.
        ''' </summary>
        Public Sub CalculateUnbracedLengths(ByRef DS As DesignSection)
            For i As Integer = 0 To Me.IsActive.GetUpperBound(0)
                Me.DetermineIntersectionpointOfPileWithSurface(DS, i)
            Next i
        End Sub

        ''' <summary>
        ''' Finds the unbraced length for stage MyN. It casts a line from the pile head at the
        ''' pile's slope onto that stage's surface polyline. The distance to the crossing is then
        ''' adjusted by the custom addition and the factor, and stored in Lunbraced(MyN).
        ''' </summary>
        Public Sub DetermineIntersectionpointOfPileWithSurface(ByRef DS As DesignSection, ByRef MyN As Integer)
            Dim Lu As Double
            Dim U(), V() As Double
            Dim Xint, ZInt As Double

            ' Any runtime error jumps to L0, so the result is whatever Lu holds at that point,
            ' which is 0 if no distance was computed yet. Then the custom addition and factor are
            ' applied.
            On Error GoTo L0
            DS.GenerateSurfaceArray(MyN, U, V)

            Dim Mt As Double
            Dim HasSurface As Boolean
            ' Tangent repeats every 180 degrees, so Mt equals the tangent of the pile angle. For
            ' example, 45 degrees gives a slope of 1, and angles near 90 give a very large slope
            ' for a near-vertical line.
            Mt = (Me.Angle + 180) * PI / 180.0#
            Mt = Math.Tan(Mt)

            HasSurface = Find_Line_SurfaceIntersection(Me.X, Me.Z, Mt, Xint, ZInt, U, V, True)
            ' If the first search, with its last argument True, finds nothing, the same line is
            ' tried again with that argument False before giving up.
            If HasSurface = False Then
                HasSurface = Find_Line_SurfaceIntersection(Me.X, Me.Z, Mt, Xint, ZInt, U, V, False)
            End If

            ' Rounding to 8 decimals strips floating-point noise from the crossing point before
            ' the distance is taken.
            Xint = Math.Round(Xint, 8)
            ZInt = Math.Round(ZInt, 8)

            ' With no crossing found, Lu keeps its default of 0, so only the custom addition and
            ' factor contribute.
            If HasSurface Then
                Lu = Math.Sqrt((Me.X - Xint) ^ 2 + (Me.Z - ZInt) ^ 2)
            End If


' Reached both by normal flow and by an error jump, so the adjustments below always run.
L0:
            If UseCustomUnbraced Then Lu += LuV

            ' Example: a distance of 4 with custom LuV = 1 and kUnbraced = 2 gives (4 + 1) × 2 =
            ' 10.
            Lu = Lu * kUnbraced

            Me.Lunbraced(MyN) = Lu
        End Sub

        ''' <summary>
        ''' Scales these eight force and moment components of the load in place by F, including both
        ''' dead-load moment parts. The caller's BeamLoad is changed through ByRef.
        ''' </summary>
        Public Sub MultiplyBeamLoadsByFactor(ByRef L1 As MOD_Loads.BeamLoad, ByRef F As Double)
            L1.Mx *= F
            L1.MxDL *= F
            L1.Myy *= F
            L1.MyDL *= F
            L1.P *= F
            L1.T *= F
            L1.Vx *= F
            L1.Vy *= F

        End Sub


        ''' <summary>
        ''' Sets up a steel member check for stage MyN using the stored unbraced length as the total
        ''' length, the length about both axes and the lateral bracing length.
        ''' </summary>
        Public Sub PassBeamCheckOptions(ByRef BM_Check As Beam_Check, ByRef MyN As Integer, ByRef DS As DesignSection)
            ' Lengths are floored at 0.001, so a zero length, such as when no surface crossing was
            ' found, still passes a positive value on.
            BM_Check.Ltotal = Math.Max(Me.Lunbraced(MyN), 0.001)
            BM_Check.Ly = BM_Check.Ltotal
            BM_Check.Lx = BM_Check.Ltotal
            BM_Check.Lb = BM_Check.Ltotal
            ' Effective length factors, Cb and both Cm factors are all 1, and self-weight is
            ' excluded. Any loads or moments therefore come only from the caller.
            BM_Check.Kx = 1
            BM_Check.Ky = 1
            BM_Check.IncludeWeight = False
            ' The design section's steel code index is passed as its string form.
            BM_Check.SteelCode = CStr(DS.SteelCodeIndex)
            BM_Check.SteelIndex = 0
            BM_Check.UseAngleA = False
            BM_Check.AnA = 0
            BM_Check.AnB = 0
            BM_Check.Cb = 1
            BM_Check.CmX = 1
            BM_Check.CmY = 1


        End Sub

        ''' <summary>
        ''' Maps the install method, rock confinement and casing to a concrete type code. Any
        ''' install method not listed, or method 2 with a PrecastTypeDriven other than 0 or 1,
        ''' returns 0.
        ''' </summary>
        Public Function ReturnPileConcreteType(ByRef IsConfinedByRock As Boolean, ByRef CSEC As ConcreteSection) As Integer
            ReturnPileConcreteType = 0
            Select Case Me.PileInstallMethod
                Case 2
                    Select Case Me.PrecastTypeDriven
                        Case 0
                            ReturnPileConcreteType = 4 'PreDriven
                        Case 1
                            ReturnPileConcreteType = 5 'CIDH Tremie
                    End Select
                ' Methods 1, 3 and 4 share the same rule: rock confinement gives 7. Otherwise the
                ' result is 8, overridden to 6 when the section has an external casing.
                Case 1
                    If IsConfinedByRock Then
                        ReturnPileConcreteType = 7 'CIDH in rock NOT IN TREMIE
                    Else
                        ReturnPileConcreteType = 8 'CIDH NOT IN TREMIE
                        If CSEC.HasExternalCasing Then ReturnPileConcreteType = 6 'CIDH in cased hole
                    End If
                Case 4
                    If IsConfinedByRock Then
                        ReturnPileConcreteType = 7 'CIDH in rock NOT IN TREMIE
                    Else
                        ReturnPileConcreteType = 8 'CIDH NOT IN TREMIE
                        If CSEC.HasExternalCasing Then ReturnPileConcreteType = 6 'CIDH in cased hole
                    End If
                Case 3
                    If IsConfinedByRock Then
                        ReturnPileConcreteType = 7 'CIDH in rock NOT IN TREMIE
                    Else
                        ReturnPileConcreteType = 8 'CIDH NOT IN TREMIE
                        If CSEC.HasExternalCasing Then ReturnPileConcreteType = 6 'CIDH in cased hole
                    End If
                ' Methods 5 and 6 give 8 no matter the rock or casing state.
                Case 5
                    ReturnPileConcreteType = 8 'CIDH NOT IN TREMIE
                Case 6
                    ReturnPileConcreteType = 8 'CIDH NOT IN TREMIE
            End Select

        End Function

        ''' <summary>
        ''' Fills the stress point table, with 14 fields for helical piles and 16 otherwise. Headers
        ''' add two rows, the names and then the units, and push data rows down by tC.
        ''' </summary>
        Public Sub GenerateStressPointTable(ByRef SP As StressPoint, ByRef S(,) As String, ByRef OptIncludeHeaders As Boolean, ByRef MyI As ProjectInformation)
            ' S is reset first, so with no points and no headers the caller receives Nothing
            ' rather than an old table.
            S = Nothing
            Dim N0 As Integer
            If SP.SL Is Nothing Then N0 = -1 Else N0 = SP.SL.GetUpperBound(0)

            Dim N1 As Integer = N0
            Dim i, iRow As Integer
            Dim tC As Integer
            If OptIncludeHeaders Then tC = 2
            ' Example: five points (N0 = 4) with headers give N1 = 6, so rows 0 and 1 hold
            ' headings and rows 2 to 6 hold data. With no points but with headers, N1 = 1 and only
            ' the heading rows exist.
            N1 = N1 + tC
            ' The helical layout includes the torque shaft and cylinder shear columns. The other
            ' layout instead includes OCR, Kh, the pile angle and volume, and the perimeter.
            If Me.IsHelical Then
                If N1 >= 0 Then ReDim S(13, N1)
            Else
                If N1 >= 0 Then ReDim S(15, N1)
            End If

            If OptIncludeHeaders Then

                If Me.IsHelical Then
                    iRow = 0
                    S(0, iRow) = "El." : S(1, iRow) = "X" : S(2, iRow) = GREEK_Sigma & "v.eff" : S(3, iRow) = GREEK_Sigma & "h.eff" : S(4, iRow) = GREEK_Sigma & "v.tot" : S(5, iRow) = "Water u"
                    S(6, iRow) = GREEK_PHI : S(7, iRow) = "Bond q"
                    S(8, iRow) = "c"
                    S(9, iRow) = "t.shaft"
                    S(10, iRow) = "t.shaftTorque"
                    S(11, iRow) = "D_Shaft"
                    S(12, iRow) = "t.cylinder"
                    S(13, iRow) = "D_Cylinder"
                    iRow += 1
                    S(0, iRow) = "(" & MyI.UnitL & ")" : S(1, iRow) = "(" & MyI.UnitL & ")" : S(2, iRow) = "(" & MyI.UnitS & ")" : S(3, iRow) = "(" & MyI.UnitS & ")"
                    S(4, iRow) = "(" & MyI.UnitS & ")" : S(5, iRow) = "(" & MyI.UnitS & ")"
                    S(6, iRow) = "(deg)" : S(7, iRow) = "(" & MyI.UnitQ & ")"
                    S(8, iRow) = "(" & MyI.UnitS & ")"
                    S(9, iRow) = "(" & MyI.UnitS & ")"
                    S(10, iRow) = "(" & MyI.UnitS & ")"
                    S(11, iRow) = "(" & MyI.UnitD & ")"
                    S(12, iRow) = "(" & MyI.UnitS & ")"
                    S(13, iRow) = "(" & MyI.UnitD & ")"
                Else
                    iRow = 0
                    S(0, iRow) = "El." : S(1, iRow) = "X" : S(2, iRow) = GREEK_Sigma & "v.eff" : S(3, iRow) = GREEK_Sigma & "h.eff" : S(4, iRow) = GREEK_Sigma & "v.tot" : S(5, iRow) = "Water u"
                    S(6, iRow) = GREEK_PHI : S(7, iRow) = "OCR" : S(8, iRow) = "Kh" : S(9, iRow) = "Bond q"
                    S(10, iRow) = "c" : S(11, iRow) = GREEK_omega & ".pile"

                    S(12, iRow) = "V.pile"
                    S(13, iRow) = "t.shaft"
                    S(14, iRow) = "D_Shaft"
                    S(15, iRow) = "Perimeter"
                    iRow += 1
                    S(0, iRow) = "(" & MyI.UnitL & ")" : S(1, iRow) = "(" & MyI.UnitL & ")" : S(2, iRow) = "(" & MyI.UnitS & ")" : S(3, iRow) = "(" & MyI.UnitS & ")"
                    S(4, iRow) = "(" & MyI.UnitS & ")" : S(5, iRow) = "(" & MyI.UnitS & ")"
                    S(6, iRow) = "(deg)" : S(7, iRow) = " " : S(8, iRow) = " " : S(9, iRow) = "(" & MyI.UnitQ & ")"
                    S(10, iRow) = "(" & MyI.UnitS & ")"
                    S(11, iRow) = "(deg)"
                    S(12, iRow) = "(" & MyI.UnitL & "3/" & MyI.UnitL & ")"
                    S(13, iRow) = "(" & MyI.UnitS & ")"
                    S(14, iRow) = "(" & MyI.UnitD & ")"
                    S(15, iRow) = "(" & MyI.UnitL & ")"

                End If
            End If

            If N0 >= 0 Then
                If Me.IsHelical Then

                    For i = 0 To N0
                        iRow = i + tC
                        S(0, iRow) = CStr(Math.Round(SP.Z(i), 3))
                        S(1, iRow) = CStr(Math.Round(SP.X(i), 3))
                        S(2, iRow) = CStr(Math.Round(SP.SVeff(i), 3))
                        S(3, iRow) = CStr(Math.Round(SP.SHeff(i), 3))
                        S(4, iRow) = CStr(Math.Round(SP.SVtot(i), 3))
                        S(5, iRow) = CStr(Math.Round(SP.U(i), 3))
                        S(6, iRow) = CStr(Math.Round(SP.fr(i), 3))
                        S(7, iRow) = CStr(Math.Round(SP.q(i), 3))
                        S(8, iRow) = CStr(Math.Round(SP.c(i), 3))
                        S(9, iRow) = CStr(Math.Round(SP.tf_shaft(i), 3))
                        S(10, iRow) = CStr(Math.Round(SP.tf_shaftForTorque(i), 3))
                        ' Diameters round to the project's diameter precision instead of a fixed 3
                        ' decimals.
                        S(11, iRow) = CStr(Math.Round(SP.D_Shaft(i), MyI.RoundDX))
                        S(12, iRow) = CStr(Math.Round(SP.tf_cylinder(i), 3))
                        S(13, iRow) = CStr(Math.Round(SP.D_Cylinder(i), MyI.RoundDX))


                    Next i
                Else

                    For i = 0 To N0
                        iRow = i + tC
                        S(0, iRow) = CStr(Math.Round(SP.Z(i), 3))
                        S(1, iRow) = CStr(Math.Round(SP.X(i), 3))
                        S(2, iRow) = CStr(Math.Round(SP.SVeff(i), 3))
                        S(3, iRow) = CStr(Math.Round(SP.SHeff(i), 3))
                        S(4, iRow) = CStr(Math.Round(SP.SVtot(i), 3))
                        S(5, iRow) = CStr(Math.Round(SP.U(i), 3))
                        S(6, iRow) = CStr(Math.Round(SP.fr(i), 3))
                        S(7, iRow) = CStr(Math.Round(SP.OCR(i), 3))
                        S(8, iRow) = CStr(Math.Round(SP.KhLat(i), 3))
                        S(9, iRow) = CStr(Math.Round(SP.q(i), 3))
                        S(10, iRow) = CStr(Math.Round(SP.c(i), 3))
                        S(11, iRow) = CStr(Math.Round(SP.Omega(i), 3))
                        ' Pile volume per length keeps two more decimals than the diameters.
                        S(12, iRow) = CStr(Math.Round(SP.Vpile(i), MyI.RoundDX + 2))
                        S(13, iRow) = CStr(Math.Round(SP.tf_shaft(i), 3))
                        S(14, iRow) = CStr(Math.Round(SP.D_Shaft(i), MyI.RoundDX))
                        S(15, iRow) = CStr(Math.Round(SP.PER(i), 3))
                    Next i
                End If
            End If


        End Sub


        ''' <summary>
        ''' Fills the lateral soil table with 10 fields per point. Headers take two rows, as in the
        ''' stress point table. The p-y model at each point decides which parameter columns get
        ''' values and which are left blank.
        ''' </summary>
        Public Sub GenerateStressPointTableLateral(ByRef SP As StressPoint, ByRef S(,) As String, ByRef OptIncludeHeaders As Boolean, ByRef MyI As ProjectInformation)
            S = Nothing
            Dim N0 As Integer
            If SP.SL Is Nothing Then N0 = -1 Else N0 = SP.SL.GetUpperBound(0)

            Dim N1 As Integer = N0
            Dim i, iRow As Integer
            Dim tC As Integer
            If OptIncludeHeaders Then tC = 2
            N1 = N1 + tC

            If N1 >= 0 Then ReDim S(9, N1)

            If OptIncludeHeaders Then

                iRow = 0
                S(0, iRow) = "El." : S(1, iRow) = "X" : S(2, iRow) = "Model" : S(3, iRow) = "Ka"
                S(4, iRow) = "Kp" : S(5, iRow) = "Kreese"
                S(6, iRow) = "e50" : S(7, iRow) = "Krm"
                S(8, iRow) = "RQD" : S(9, iRow) = "Qu"
                iRow += 1
                S(0, iRow) = "(" & MyI.UnitL & ")" : S(1, iRow) = "(" & MyI.UnitL & ")" : S(2, iRow) = "Model" : S(3, iRow) = " "
                S(4, iRow) = " " : S(5, iRow) = " "
                S(6, iRow) = "(" & MyI.UnitFSUB & ")" : S(7, iRow) = "Krm"
                S(8, iRow) = "(%)" : S(9, iRow) = "(" & MyI.UnitS & ")"


            End If

            If N0 >= 0 Then
                Dim tVAL As String
                Dim useLS, useSS, useHS As Boolean

                For i = 0 To N0
                    iRow = i + tC
                    S(0, iRow) = CStr(Math.Round(SP.Z(i), 3))
                    S(1, iRow) = CStr(Math.Round(SP.X(i), 3))
                    useLS = False
                    useSS = False
                    useHS = False
                    ' The flags group the models: sand and silt models use Ka, Kp and kReese, clay
                    ' models use e50, and weak rock uses Krm, RQD and rock Qu. A model not listed
                    ' leaves all three flags False, so all of those columns come out blank.
                    Select Case SP.SL(i).PYmodel
                        Case LateralSoilType.Sand_API
                            tVAL = "Sand API" : useLS = True
                        Case LateralSoilType.Sand_Reese
                            tVAL = "Sand Reese" : useLS = True
                        Case LateralSoilType.Silt_Reese
                            tVAL = "Silt Reese" : useLS = True
                        Case LateralSoilType.SoftClay_Matlock
                            tVAL = "Soft clay" : useSS = True
                        Case LateralSoilType.StiffClayNoWater_API
                            tVAL = "Stiff clay NW" : useSS = True
                        Case LateralSoilType.StiffClayWithFreeWater_API
                            tVAL = "Stiff clay FW" : useSS = True
                        Case LateralSoilType.WeakRock_Liang
                            tVAL = "Weak rock" : useHS = True

                    End Select
                    S(2, iRow) = tVAL
                    If useLS Then
                        S(3, iRow) = CStr(Math.Round(SP.KaLat(i), 3))
                        S(4, iRow) = CStr(Math.Round(SP.KpLat(i), 3))
                        S(5, iRow) = CStr(Math.Round(SP.SL(i).kReese, 3))
                    Else
                        S(3, iRow) = " "
                        S(4, iRow) = " "
                        S(5, iRow) = " "
                    End If

                    If useSS Then
                        S(6, iRow) = CStr(Math.Round(SP.SL(i).e50, 3))
                    Else
                        S(6, iRow) = " "
                    End If

                    If useHS Then
                        ' Krm keeps 6 decimals, so its small values do not round to zero.
                        S(7, iRow) = CStr(Math.Round(SP.SL(i).Krm, 6))
                        S(8, iRow) = CStr(Math.Round(SP.SL(i).RQD, 2))
                        S(9, iRow) = CStr(Math.Round(SP.SL(i).RockQu, 3))
                    Else
                        S(7, iRow) = " "
                        S(8, iRow) = " "
                        S(9, iRow) = " "
                    End If

                Next i
            End If


        End Sub

        ''' <summary>
        ''' Fills the lateral analysis results table with 11 fields per point. It reads the
        ''' deflection, moment, shear, slope, stiffness and soil reactions stored for each stress
        ''' point, and headers take two rows as in the other tables.
        ''' </summary>
        Public Sub GenerateLateralAnalysisPointResultsTable(ByRef SP As StressPoint, ByRef S(,) As String, ByRef OptIncludeHeaders As Boolean, ByRef MyI As ProjectInformation, ByRef MyN As Integer)
            S = Nothing
            Dim N0 As Integer
            If SP.SL Is Nothing Then N0 = -1 Else N0 = SP.SL.GetUpperBound(0)

            Dim N1 As Integer = N0
            Dim i, iRow As Integer
            Dim tC As Integer
            If OptIncludeHeaders Then tC = 2
            N1 = N1 + tC

            If N1 >= 0 Then ReDim S(10, N1)

            If OptIncludeHeaders Then

                iRow = 0
                S(0, iRow) = "El." : S(1, iRow) = "X" : S(2, iRow) = GREEK_DELTA & ".hor" : S(3, iRow) = "Moment"
                S(4, iRow) = "Shear" : S(5, iRow) = "Slope"
                S(6, iRow) = GREEK_Sigma & ".v" : S(7, iRow) = "EI"
                S(8, iRow) = "Spring R" : S(9, iRow) = "Spring Pres."
                S(10, iRow) = "Soil Dist. Load"

                iRow += 1
                S(0, iRow) = "(" & MyI.UnitL & ")" : S(1, iRow) = "(" & MyI.UnitL & ")" : S(2, iRow) = "(" & MyI.UnitD & ")" : S(3, iRow) = "(" & MyI.UnitM & ")"
                S(4, iRow) = "(" & MyI.UnitF & ")" : S(5, iRow) = "(rad)"
                S(6, iRow) = "(" & MyI.UnitS & ")" : S(7, iRow) = "(" & MyI.UnitF & " " & MyI.UnitD & "^2)"
                S(8, iRow) = "(" & MyI.UnitF & ")" : S(9, iRow) = "(" & MyI.UnitS & ")"
                S(10, iRow) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"

            End If

            If N0 >= 0 Then
                For i = 0 To N0
                    iRow = i + tC
                    S(0, iRow) = CStr(Math.Round(SP.Z(i), 3))
                    S(1, iRow) = CStr(Math.Round(SP.X(i), 3))
                    S(2, iRow) = CStr(Math.Round(SP.PYpileRES(i).DX, MyI.RoundM))
                    S(3, iRow) = CStr(Math.Round(SP.PYpileRES(i).MBOT_XX, MyI.RoundM))
                    S(4, iRow) = CStr(Math.Round(SP.PYpileRES(i).VBOT_XX, MyI.RoundF))
                    S(5, iRow) = CStr(Math.Round(SP.PYpileRES(i).THETA, 7))
                    S(6, iRow) = CStr(Math.Round(SP.SVtot(i), MyI.RoundF))
                    ' EI is multiplied by the square of ConvLD so it matches the force times
                    ' diameter-unit squared heading.
                    S(7, iRow) = CStr(Math.Round(SP.PYpileRES(i).EI * MyI.ConvLD ^ 2, MyI.RoundDX))
                    S(8, iRow) = CStr(Math.Round(SP.PYpileRES(i).HReaction_XX, MyI.RoundF))
                    ' Spring pressure is the distributed soil reaction divided by the shaft
                    ' diameter. For example, 12 per length on a shaft of diameter 2 gives 6.
                    S(9, iRow) = CStr(Math.Round(SP.PYpileRES(i).FReaction_XX / SP.D_Shaft(i), MyI.RoundF + 1))
                    S(10, iRow) = CStr(Math.Round(SP.PYpileRES(i).FReaction_XX, MyI.RoundF + 1))

                Next i
            End If


        End Sub


        ''' <summary>
        ''' Returns the p-y multipliers for a stress point by converting its index into a distance
        ''' from the pile start. That distance is looked up in the stage's lateral assumptions.
        ''' </summary>
        Public Function ReturnPYmultiliers(ByRef pst As StressPoint, ByRef iP As Integer, ByRef MyN As Integer, ByRef DS As DesignSection) As LateralPYmult
            On Error GoTo L0
            Dim ZZ As Double
            ' Both multipliers start at 1. Any error in the distance or lookup jumps to L0 before
            ' they are replaced, so the caller receives unit multipliers.
            ReturnPYmultiliers.P = 1.0#
            ReturnPYmultiliers.y = 1.0#

            ZZ = StressPointDistanceFromPileStart(Me, pst, iP)
            ReturnPYmultiliers = DS.Stages(MyN).HelicalSettings.LateralAssume.ReturnPYmultsAtDepth(ZZ)
            Return ReturnPYmultiliers


L0:

        End Function


    End Class


End Module
