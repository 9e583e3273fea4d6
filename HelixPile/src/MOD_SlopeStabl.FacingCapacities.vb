' Computes structural demands and capacities for a soil-nailed facing in each construction stage
' and tabulates them for display. DetermineCriticalSpacings must run before the moment and shear
' checks, because it fills the per-nail activity flags, horizontal and vertical spacings and
' facing angles that those checks read. CalculateBendingMomentsEtc scales each nail's head force
' by a spacing-based ratio and a pressure correction factor, then keeps per-stage envelopes in
' MyBotLoads, MyTopLoads, VmaxXX and VmaxYY. GenerateResultTable reads those envelopes alongside
' the BM_CheckXX capacities to build a string grid. Mbishop_ResShear turns a stage's shear
' envelope into a resisting moment about a point for the sliding-surface checks.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_SlopeStabl

    Partial Class SoilNailFacing
        '===================================================================================================================
        '================================================================================================================
        '================================================================================================================

        '5/7/2018

        Public Sub CalculateCapacitiesAllStages(ByRef iFacing As Integer, ByRef DSindex As Integer, ByRef MyC As ConcreteCode, ByRef MC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim tempsoilcode As FHWAsoilCode
            Dim SL As ConcreteSection
            Dim MyShear As ShearInput
            Dim BC As Integer = SlabIndex
            ' Sizes the working arrays to one entry per stage, using the upper bound of IsActive,
            ' so stage N maps directly to BM_CheckXX(N) and BM_CheckYY(N).
            Dim UBx As Integer = IsActive.GetUpperBound(0)
            Dim N As Integer
            Dim Nmax As Integer
            Dim ConvertToUn As Double
            Dim tempsection As Concrete_Check
            Dim tempD(UBx) As BeamLoad
            Dim tempC(UBx) As Concrete_Check

            tempD(0).Mx = 1
            tempsection.Lx = 1
            tempsection.Ly = 1
            Nmax = UBx
            For N = 0 To Nmax
                tempC(N).Lx = 1
                tempC(N).Lx = 1
                tempD(UBx).Mx = 1
            Next

            ' Divides by the slab width Bf times the length factor to turn whole-section
            ' capacities into values per unit width. For example, Bf = 2 with ConvDX = 1 gives
            ' 0.5, which halves each capacity.
            ConvertToUn = 1 / (P3.Slabs(BC).Bf * MyI.ConvDX) 'convert to unit strips
            For N = 0 To Nmax
                tempC(N).McapXbot *= ConvertToUn
                tempC(N).McapXtop *= ConvertToUn
                ' The Y-direction capacities are copied from the X-direction values, so the facing
                ' is treated as reinforced the same way in both directions.
                tempC(N).McapYbot = tempC(N).McapXbot
                tempC(N).McapYtop = tempC(N).McapXtop
                tempC(N).VcapX *= ConvertToUn
                tempC(N).VcapY = tempC(N).VcapX

                ' Both check records receive identical capacities. In BM_CheckYY the Y entries are
                ' read from the X fields, which already hold the same numbers because of the copy
                ' above.
                BM_CheckXX(N).McapXbot = tempC(N).McapXbot
                BM_CheckXX(N).McapXtop = tempC(N).McapXtop
                BM_CheckXX(N).McapYbot = tempC(N).McapYbot
                BM_CheckXX(N).McapYtop = tempC(N).McapYtop
                BM_CheckXX(N).VcapX = tempC(N).VcapX
                BM_CheckXX(N).VcapY = tempC(N).VcapY

                BM_CheckYY(N).McapXbot = tempC(N).McapXbot
                BM_CheckYY(N).McapXtop = tempC(N).McapXtop
                BM_CheckYY(N).McapYbot = tempC(N).McapXbot
                BM_CheckYY(N).McapYtop = tempC(N).McapXtop
                BM_CheckYY(N).VcapX = tempC(N).VcapX
                BM_CheckYY(N).VcapY = tempC(N).VcapY
            Next

        End Sub

        ''' <summary>
        ''' Single-stage form of CalculateCapacitiesAllStages. The working arrays have one element,
        ''' and the results go only to index MyN of BM_CheckXX and BM_CheckYY.
        ''' </summary>
        Public Sub CalculateCapacities(ByRef MyN As Integer, ByRef iFacing As Integer, ByRef DSindex As Integer, ByRef MyC As ConcreteCode, ByRef MC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim tempsoilcode As FHWAsoilCode
            Dim SL As ConcreteSection
            Dim MyShear As ShearInput
            Dim BC As Integer = SlabIndex
            Dim UBx As Integer = 0
            Dim N As Integer
            Dim Nmax As Integer
            Dim ConvertToUn As Double
            Dim tempsection As Concrete_Check
            Dim tempD(UBx) As BeamLoad
            Dim tempC(UBx) As Concrete_Check

            tempD(0).Mx = 1
            tempsection.Lx = 1
            tempsection.Ly = 1
            Nmax = UBx
            For N = 0 To Nmax
                tempC(N).Lx = 1
                tempC(N).Lx = 1
                tempD(UBx).Mx = 1
            Next

            ' Same per-unit-width scaling as in the all-stages routine: one over the slab width Bf
            ' times ConvDX.
            ConvertToUn = 1 / (P3.Slabs(BC).Bf * MyI.ConvDX) 'convert to unit strips
            For N = 0 To Nmax
                tempC(N).McapXbot *= ConvertToUn
                tempC(N).McapXtop *= ConvertToUn
                tempC(N).McapYbot = tempC(N).McapXbot
                tempC(N).McapYtop = tempC(N).McapXtop
                tempC(N).VcapX *= ConvertToUn
                tempC(N).VcapY = tempC(N).VcapX

                BM_CheckXX(MyN).McapXbot = tempC(N).McapXbot
                BM_CheckXX(MyN).McapXtop = tempC(N).McapXtop
                BM_CheckXX(MyN).McapYbot = tempC(N).McapYbot
                BM_CheckXX(MyN).McapYtop = tempC(N).McapYtop
                BM_CheckXX(MyN).VcapX = tempC(N).VcapX
                BM_CheckXX(MyN).VcapY = tempC(N).VcapY

                BM_CheckYY(MyN).McapXbot = tempC(N).McapXbot
                BM_CheckYY(MyN).McapXtop = tempC(N).McapXtop
                BM_CheckYY(MyN).McapYbot = tempC(N).McapXbot
                BM_CheckYY(MyN).McapYtop = tempC(N).McapXtop
                BM_CheckYY(MyN).VcapX = tempC(N).VcapX
                BM_CheckYY(MyN).VcapY = tempC(N).VcapY
            Next

        End Sub

        Public Sub CalculateCapacitiesFHWA(ByRef iNail As Integer, ByRef MyN As Integer)

        End Sub
        ''' <summary>
        ''' Pressure correction factor. Permanent facings return 1. Temporary facings return 2 when
        ''' the converted SL.H is 10 or less and 1 when it is 20 or more. Between those limits the
        ''' value comes from Find_VALinBetweenX, given the bracketing points (10, 2) and (20, 1).
        ''' </summary>
        Public Function FHWA_ReturnCF(ByRef SL As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            FHWA_ReturnCF = 1
            If IsPermanent = True Then
                Exit Function
            Else
                Dim H As Double = SL.H
                ' Rescales SL.H from the project unit system (index UnitSystem - 1) to the
                ' UnitConvert(1) basis, so that the 10 and 20 limits are always compared in one
                ' fixed system.
                H *= UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                If H <= 10 Then
                    FHWA_ReturnCF = 2
                ElseIf H >= 20 Then
                    FHWA_ReturnCF = 1
                Else
                    FHWA_ReturnCF = Find_VALinBetweenX(H, 10, 2, 20, 1)
                End If
            End If
        End Function
        ''' <summary>
        ''' Evaluates (CF x (Avn + Avm) / 265) x (Sh1 x h / Sv1) x MyFy after converting the inputs
        ''' with the Utemp factors. Worked case: CF = 2, Avn + Avm = 0.53, Sh1 = Sv1 = 5, h = 0.5,
        ''' MyFy = 60 gives 0.004 x 0.5 x 60 = 0.12. The result is then rescaled to unit system MyU.
        ''' </summary>
        Public Function FHWA_Equation5_42A(ByRef CF As Double, ByVal Sh1 As Double, ByVal Sv1 As Double, ByVal h As Double, ByVal MyFy As Double, ByVal Avn As Double, ByVal Avm As Double, ByRef Utemp As UnitConversion, ByRef MyU As Integer) As Double
            'FHWA Eq5.42a
            'inputs in feet, KSF, aSM
            Sh1 *= Utemp.L
            Sv1 *= Utemp.L
            h *= Utemp.L
            ' Areas per length are converted with A / L and then multiplied by 100 before being
            ' used in the formula.
            Avn *= (Utemp.A / Utemp.L) * 100 'in2/ft
            Avm *= (Utemp.A / Utemp.L) * 100 'in2/ft
            MyFy *= Utemp.fc
            FHWA_Equation5_42A = (CF * (Avn + Avm) / 265) * ((Sh1 * h) / Sv1) * MyFy 'capacity is in SSF"
            ' Converts the force result from the UnitConvert(1) basis back to the caller's unit
            ' system, index MyU - 1.
            FHWA_Equation5_42A *= UnitConvert(1).F / UnitConvert(MyU - 1).F
        End Function

        ''' <summary>
        ''' Uses the same expression and unit handling as FHWA_Equation5_42A, with the pier's
        ''' horizontal and vertical reinforcing areas in place of Avn and Avm.
        ''' </summary>
        Public Function FHWA_Equation5_42b(ByRef CF As Double, ByVal Sh1 As Double, ByVal Sv1 As Double, ByVal h As Double, ByVal MyFy As Double, ByVal Ahn As Double, ByVal Anm As Double, ByRef Utemp As UnitConversion, ByRef MyU As Integer) As Double
            'Ahn=area of horizontal reinforcing in a pier
            ' Anm=area of vertical reinforcing in a pier

            'FHWA Eq5.42a
            'inputs in feet, KSF, aSM
            Sh1 *= Utemp.L
            Sv1 *= Utemp.L
            h *= Utemp.L
            Ahn *= (Utemp.A / Utemp.L) * 100 'in2/ft
            Anm *= (Utemp.A / Utemp.L) * 100 'in2/ft
            MyFy *= Utemp.fc

            ' With equal inputs this returns the same value as FHWA_Equation5_42A, since only the
            ' names of the two area terms differ.
            FHWA_Equation5_42b = (CF * (Ahn + Anm) / 265) * ((Sh1 * h) / Sv1) * MyFy 'capacity is in SSF"
            FHWA_Equation5_42b *= UnitConvert(1).F / UnitConvert(MyU - 1).F

        End Function

        ''' <summary>
        ''' Builds a 12-row table with stage columns. Column 0 holds the row labels, and stage i
        ''' goes in column i + 1, so S is resized to (11, number of stages). Inactive stages show
        ''' "N/A" and active stages not yet calculated show "N/C".
        ''' </summary>
        Public Sub GenerateResultTable(ByRef S(,) As String, ByRef DS As DesignSection)

            Dim i As Integer
            Dim d As String
            Dim N As Integer
            ' Unit suffix shared by the moment and shear rows, formed as mass unit over length
            ' unit from the project settings.
            Dim Us As String = " (" & DS.ProjectInfo.UnitM & "/" & DS.ProjectInfo.UnitL & ")"
            Dim bx As Integer = IsActive.GetUpperBound(0)
            ReDim S(11, bx + 1)

            S(0, 0) = "Stage"
            S(1, 0) = "Lh (" & DS.ProjectInfo.UnitL & ")"
            S(2, 0) = "Lv (" & DS.ProjectInfo.UnitL & ")"
            S(3, 0) = "Mxx.Nail(Bot)" & Us
            S(4, 0) = "Mxx.Span(Top)" & Us
            S(5, 0) = "Myy.Nail(Bot)" & Us
            S(6, 0) = "Myy.Span(Top)" & Us
            S(7, 0) = "Mcap.Nail(Bot)" & Us
            S(8, 0) = "Mcap.Span(Top)" & Us
            S(9, 0) = "Vxx" & Us
            S(10, 0) = "Vyy" & Us
            S(11, 0) = "Vcap" & Us

            For i = 0 To bx
                ' N runs one ahead of i because column 0 is taken by the labels.
                N = N + 1
                S(0, N) = CStr(i)
                If IsActive(i) = False Then
                    d = "N/A"
                Else
                    ' Fills values only when slope stability has been calculated for this stage in
                    ' the first staging entry. Every number is rounded to three decimals.
                    If DS.Staging(0).S(i).SlopeStabIsCalculated = True Then
                        S(1, N) = CStr(Sh(i))
                        S(2, N) = CStr(Sv(i))
                        S(3, N) = CStr(Math.Round(MyBotLoads(i).Mx, 3))
                        S(4, N) = CStr(Math.Round(MyTopLoads(i).Mx, 3))
                        S(5, N) = CStr(Math.Round(MyBotLoads(i).Myy, 3))
                        S(6, N) = CStr(Math.Round(MyTopLoads(i).Myy, 3))
                        ' The capacity rows come only from BM_CheckXX. The YY record holds the
                        ' same capacities after CalculateCapacities.
                        S(7, N) = CStr(Math.Round(BM_CheckXX(i).McapXbot, 3))
                        S(8, N) = CStr(Math.Round(BM_CheckXX(i).McapXtop, 3))
                        S(9, N) = CStr(Math.Round(VmaxXX(i), 3))
                        S(10, N) = CStr(Math.Round(VmaxYY(i), 3))
                        S(11, N) = CStr(Math.Round(BM_CheckXX(i).VcapX, 3))
                        ' Skips the filler block below, which would otherwise overwrite the values
                        ' just written with d.
                        Continue For
                    Else
                        d = "N/C"
                    End If
                End If
                ' Reached only for inactive or uncalculated stages. Every data row gets the same
                ' marker text held in d.
                S(1, N) = d
                S(2, N) = d
                S(3, N) = d
                S(4, N) = d
                S(5, N) = d
                S(6, N) = d
                S(7, N) = d
                S(8, N) = d
                S(9, N) = d
                S(10, N) = d
                S(11, N) = d
            Next i

        End Sub
        ''' <summary>
        ''' Builds the string table for all stages and then hands it to GenerateGridFromString.
        ''' UpdateHeader is passed through unchanged.
        ''' </summary>
        Public Sub GenerateDataGridAllStages(ByRef D As DataGridView, ByRef UpdateHeader As Boolean, ByRef DS As DesignSection)
            Dim S(,) As String
            GenerateResultTable(S, DS)
            GenerateGridFromString(D, S, UpdateHeader)
        End Sub
        ''' <summary>
        ''' Resisting moment from facing shear. For each point where the sliding surface crosses the
        ''' path, it adds VmaxXX(MyN) times the distance from SLP to that point. For example, VmaxXX
        ''' = 2 with crossings 3 and 5 away gives 16. Inactive or excluded stages, and any runtime
        ''' error, return whatever has accumulated, which is 0 before the loop.
        ''' </summary>
        Public Function Mbishop_ResShear(ByRef S As SlidingSurface, ByRef MyN As Integer, ByRef SLP As SlopePoint) As Double
            Dim tempP() As Dpoint
            On Error GoTo exitP
            If IsActive(MyN) = True Then
                If IncludeInShearCap(MyN) = True Then
                    ' tempP is filled with the crossing points, and it stays Nothing when the
                    ' surface and the path do not meet.
                    Call IncludeInSlidingSurface(S, MyN, tempP)
                    If tempP Is Nothing = False Then
                        Dim UBP As Integer = tempP.GetUpperBound(0)
                        Dim q As Integer
                        For q = 0 To UBP
                            ' Uses the straight-line distance in X and Y, so this is the lever arm
                            ' of the stage shear about SLP.
                            Mbishop_ResShear += VmaxXX(MyN) * Math.Sqrt((SLP.X - tempP(q).X) ^ 2 + (SLP.Y - tempP(q).Y) ^ 2)
                        Next
                    End If
                End If
            End If
exitP:
        End Function
        ''' <summary>
        ''' Collects into Pint the points where the slice bases of S intersect the path in L. Pint
        ''' is cleared first and the same array is passed to PathLineIntersections for each slice.
        ''' Runtime errors are suppressed, so a surface with no slices leaves Pint as Nothing.
        ''' </summary>
        Public Sub IncludeInSlidingSurface(ByRef S As SlidingSurface, ByRef MyN As Integer, ByRef Pint() As Dpoint)
            On Error Resume Next
            Dim q As Integer
            Dim UBS As Integer
            Pint = Nothing
            UBS = S.Slices.GetUpperBound(0)
            Dim P1 As Dpoint
            Dim P2 As Dpoint
            P1.X = S.Slices(q).Xs1
            P1.Y = S.Slices(q).Zs1
            P2.X = S.Slices(q).Xs2
            P2.Y = S.Slices(q).Zs2

            ' Each slice base runs from (Xs1, Zs1) to (Xs2, Zs2). The last slice is handled
            ' separately below.
            For q = 0 To UBS - 1
                P1.X = S.Slices(q).Xs1
                P1.Y = S.Slices(q).Zs1
                P2.X = S.Slices(q).Xs2
                P2.Y = S.Slices(q).Zs2
                L.PathLineIntersections(P1, P2, Pint, False)
            Next

            q = UBS
            P1.X = S.Slices(q).Xs1
            P1.Y = S.Slices(q).Zs1
            ' The last slice's end is pushed 0.01 further in X before testing, so a crossing that
            ' lies exactly at the final endpoint can still be picked up.
            P2.X = S.Slices(q).Xs2 + 0.01
            P2.Y = S.Slices(q).Zs2
            L.PathLineIntersections(P1, P2, Pint, False)

            If Pint Is Nothing = False Then
                If Pint.GetUpperBound(0) > 0 Then
                    UBS = Pint.GetUpperBound(0)
                    ' Walks backward so that removing an item does not shift entries not yet
                    ' visited. Only neighbours with equal X are compared, so a duplicate is
                    ' dropped only when it lies next to its twin.
                    For q = UBS To 1 Step -1
                        If Pint(q).X = Pint(q - 1).X Then
                            Array_RemoveItem(Pint, q)
                        End If
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' For stage MyN, marks in Inail which soil nails belong to facing MyIndex. It then derives
        ''' each such nail's vertical spacing from the elevations and records the facing angle at
        ''' each nail. This must run before CalculateBendingMomentsEtc, which reads ShALL, SvALL,
        ''' MyAngV and Inail.
        ''' </summary>
        Public Sub DetermineCriticalSpacings(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyIndex As Integer)
            Dim i, j As Integer
            Dim BC As Integer 'CURRENT INDEX
            ' Inail must already be allocated, with one row per soil nail in DS.SoilNails.
            ' Otherwise nothing is updated.
            If Inail Is Nothing = False Then
                Dim FoundACTIVE As Boolean
                Dim SvNail() As Double
                Dim DH() As Double
                Dim iH() As Integer

                Dim CountActive As Integer = -1

                For BC = 0 To DS.SoilNails.Count - 1
                    FoundACTIVE = False
                    If DS.SoilNails(BC).ConnectToFacing = True Then
                        ' A nail counts only if it connects to the facing, is active in this stage
                        ' and points to this facing by FacingIndex.
                        If DS.SoilNails(BC).IsActive(MyN) = True And DS.SoilNails(BC).FacingIndex = MyIndex Then
                            FoundACTIVE = True
                        End If
                    End If
                    Inail(BC, MyN) = FoundACTIVE
                    If FoundACTIVE = True Then
                        ShALL(BC, MyN) = DS.SoilNails(BC).S
                        CountActive += 1
                        ReDim Preserve iH(CountActive), SvNail(CountActive), DH(CountActive)
                        iH(CountActive) = BC
                        DH(CountActive) = DS.SoilNails(BC).Z
                    Else
                        ' -1 marks a spacing as not applicable for nails outside this facing or
                        ' stage.
                        ShALL(BC, MyN) = -1
                        SvALL(BC, MyN) = -1
                    End If
                Next

                ' Sorts the active nails by elevation Z from highest to lowest. iH is swapped
                ' alongside DH so that each elevation keeps its nail index.
                If CountActive >= 1 Then
                    For i = 0 To CountActive - 1
                        For j = i + 1 To CountActive
                            If DH(i) < DH(j) Then
                                SwapValues(DH(i), DH(j))
                                SwapValues(iH(i), iH(j))
                            End If
                        Next
                    Next

                    ' Spacing of the top nail is the larger of its distance below L.PT(0).Y and
                    ' its gap to the next nail. Middle nails take their gap to the nail below. The
                    ' bottom nail takes the larger of the previous spacing and its height above
                    ' the last path point. Example: top 10, nails at 8, 6, 3, bottom 0 gives 2, 3,
                    ' 3.
                    SvNail(0) = L.PT(0).Y - DH(0)
                    For i = 0 To CountActive - 1
                        SvNail(i) = Math.Max(SvNail(i), DH(i) - DH(i + 1))
                    Next
                    i = CountActive
                    ' The loop above stops one short, so the lowest nail is seeded with the
                    ' spacing of the nail above it.
                    SvNail(i) = SvNail(i - 1)
                    SvNail(i) = Math.Max(SvNail(i), DH(i) - L.PT(L.PT.GetUpperBound(0)).Y)
                ElseIf CountActive = 0 Then
                    ' With a single active nail, its vertical spacing is the full height between
                    ' the first and last path points.
                    SvNail(0) = L.PT(0).Y - L.PT(L.PT.GetUpperBound(0)).Y
                End If

                If CountActive >= 0 Then
                    For i = 0 To CountActive
                        SvALL(iH(i), MyN) = SvNail(i)
                        ' Stores the angle for the elevation of each sorted nail. iH maps the
                        ' result back to the original nail index.
                        MyAngV(iH(i), MyN) = AngleFromVerticalAtEL(DH(i))
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' For stage MyN, computes each connected nail's head force, the normal pressure on the
        ''' facing, and the span and nail moments and shears. It also runs the plate bending and
        ''' punching ratios. The results are kept as stage envelopes, with bottom moments taking the
        ''' most negative value and top moments the most positive. DetermineStressRatios then runs
        ''' on them.
        ''' </summary>
        Public Sub CalculateBendingMomentsEtc(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyIndex As Integer, ByRef tempUserCode As General_SoilCode, ByRef UseSlopeCodeB As Boolean, ByRef SL As SlidingSurface, ByRef SS As SlopeSearch, ByRef UserSoilCase1 As Integer, ByRef OptUseFheadMobilized As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Dim N As Integer
            Dim BC As Integer 'CURRENT INDEX
            Dim UBN As Integer 'UPPER SOIL INDEX

            Dim VF As Double 'vertical spacing
            Dim HF As Double 'horizontal spacing

            Dim MV() As Double
            Dim MH() As Double

            Dim VV() As Double
            Dim VH() As Double


            Dim CONSERV As Double
            Dim UpperIndex As Integer
            Dim Fcal As Boolean
            Dim StrNote1 As String
            Dim PuncLoadUnF As Double
            Dim PUNCdesignLOAD As Double
            Dim PUNCdesignDef As Double
            Dim SoilCodeNailFS As Double
            Dim ItemP As String
            Dim MyTtype As eTsectionType

            ' Must come first: it sets Inail, ShALL, SvALL and MyAngV for this stage, and every
            ' later step reads them.
            Call DetermineCriticalSpacings(MyN, DS, MyIndex)

            Dim FS_for_NailDesign As Double

            'Begin BM Gather
            Me.MyTopLoads(MyN).Mx = 0
            ' Resets the envelopes to zero, so bottom moments can only become more negative and
            ' top moments only more positive as nails are processed.
            Me.MyTopLoads(MyN).Myy = 0
            Me.MyBotLoads(MyN).Mx = 0
            Me.MyBotLoads(MyN).Myy = 0
            Me.BM_CheckXX(MyN).StressCheckM = 0
            Me.BM_CheckYY(MyN).StressCheckM = 0
            VmaxXX(MyN) = 0
            VmaxYY(MyN) = 0
            If Inail Is Nothing = False Then
                'Initialize vars
                UBN = Inail.GetUpperBound(0)
                ReDim MH(UBN) 'UPPER SOIL INDEX
                ReDim MV(UBN) 'UPPER SOIL INDEX
                ReDim VH(UBN) 'UPPER SOIL INDEX
                ReDim VV(UBN) 'UPPER SOIL INDEX

                Dim MyTab As String = vbTab
                Dim NsoilnailM As Integer = 0

                For N = 0 To UBN
                    If Inail(N, MyN) = True Then
                        NsoilnailM += 1
                    End If
                Next

                ' The default design factor comes from the stage's FS_STR_Wall. The blocks below
                ' replace it only when the selected code enables UseFS_STR_SoinNailFacing,
                ' choosing the permanent or temporary value based on IsPermanent.
                FS_for_NailDesign = DS.Staging(0).S(MyN).FS_STR_Wall

                ' UseSlopeCodeB picks between the user's general code and the slope case returned
                ' by ReturnSlopeCodeCase for this stage.
                If UseSlopeCodeB = False Then
                    If tempUserCode.S(0).UseFS_STR_SoinNailFacing = True Then
                        If Me.IsPermanent = True Then
                            FS_for_NailDesign = tempUserCode.S(0).FS_STR_SoilNailFacingPermanent
                            StrNote1 = "Permanent soil nail, from design approach FS = " & Math.Round(FS_for_NailDesign, 3)
                        Else
                            FS_for_NailDesign = tempUserCode.S(0).FS_STR_SoilNailFacing
                            StrNote1 = "Temporary soil nail, from design approach FS = " & Math.Round(FS_for_NailDesign, 3)
                        End If
                    End If
                Else
                    Dim QuerySlopeCase As Integer = 0
                    Dim SlopeCode1 As General_SoilCode = New General_SoilCode(QuerySlopeCase)
                    SlopeCode1.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, UserSoilCase1, DS, SS, Fcal)
                    If SlopeCode1.S(0).UseFS_STR_SoinNailFacing = True Then
                        If Me.IsPermanent = True Then
                            FS_for_NailDesign = SlopeCode1.S(0).FS_STR_SoilNailFacingPermanent
                            StrNote1 = "Permanent soil nail, from slope stability design approach FS = " & Math.Round(FS_for_NailDesign, 3)
                        Else
                            FS_for_NailDesign = SlopeCode1.S(0).FS_STR_SoilNailFacing
                            StrNote1 = "Temporary soil nail, from slope stability design approach FS = " & Math.Round(FS_for_NailDesign, 3)
                        End If
                    End If
                End If

                ' The factor is never allowed below 1, so a zero or unset code value falls back to
                ' 1.
                FS_for_NailDesign = Math.Max(FS_for_NailDesign, 1)

                If MyScratch Is Nothing = False Then
                    ItemP = MyTab & StrNote1
                    MyScratch.WriteMSG(ItemP)
                End If

                FS_STR(MyN) = FS_for_NailDesign

                Dim CFmin As Double
                Dim VspacingH(UBN) As Double 'spacing (for upper bound uniform pressure)
                Dim VspacingV(UBN) As Double 'spacing (for upper bound uniform pressure)
                Dim VtributaryArea(UBN) As Double
                For N = 0 To UBN
                    If Inail(N, MyN) = True Then

                        Dim tempsoilcode As FHWAsoilCode
                        ItemP = MyTab & "* Soil nail " & N & ", bearing capacity and other checks, nail at z= " & Math.Round(DS.SoilNails(N).Z, 3) & P3.GeneralInfo.UnitL & ", stage " & MyN
                        If MyScratch Is Nothing = False Then
                            MyScratch.WriteMSG(ItemP)
                        End If

                        'Review Comment: 08/16/2022: Item 6
                        Dim SpacingM As Double = ReturnNailFacingRatio(ShALL(N, MyN), SvALL(N, MyN), DS.ProjectInfo.UnitSystem)

                        'RAT1 = Actual connection force in the bearing plate / Maximum force in the nail
                        Dim FxMax As Double = DS.SoilNails(N).FxMAX(MyN)

                        ' RAT1 comes from ReturnNailFacingRatio on this nail's spacings. When
                        ' OptUseFheadMobilized is set, the mobilized force from slope stability
                        ' replaces FxMAX and the ratio becomes 1.
                        ItemP = MyTab & " RAT1 = Nail force at head/Max force along nail = " & Math.Round(SpacingM, 3)
                        If OptUseFheadMobilized = True Then
                            FxMax = DS.SoilNails(N).SFdistributeMOB(0, MyN)
                            SpacingM = 1
                            ItemP = MyTab & " RAT1 = 1 because analysis uses mobilized force from slope stability" & vbNewLine
                        End If

                        ItemP &= MyTab & " Design axial force at head FXmaxDesign = " & Math.Round(FxMax, DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitF
                        If MyScratch Is Nothing = False Then
                            MyScratch.WriteMSG(ItemP)
                        End If

                        ' Head force equals design force times RAT1. Example: FxMax 100 with
                        ' larger spacing 2 gives RAT1 0.8 and Fhead 80. The normal force is then
                        ' Fhead x |cos(nail angle in radians - facing angle)|, and PaNail divides
                        ' it by Sv x Sh. For instance, 80 / (2 x 1.5) = 26.67 when the nail is
                        ' normal to the facing.
                        FnailInt(N, MyN) = FxMax * SpacingM

                        'should be maximum on the head of the nail
                        ItemP = MyTab & " Fnail.head = Fnail.max x RAT1 = " & Math.Round(FxMax, 3) & " x " & Math.Round(SpacingM, 3) & " = " & Math.Round(FnailInt(N, MyN), 3) & P3.GeneralInfo.UnitF
                        If MyScratch Is Nothing = False Then
                            MyScratch.WriteMSG(ItemP)
                        End If

                        'we need HF/VF from MAX case, then we scale down back to reported units using FS
                        ItemP = MyTab & "* Soil nail horizontal spacing s.h= " & Math.Round(ShALL(N, MyN), 3) & P3.GeneralInfo.UnitL & " , vertical spacing s.v= " & Math.Round(SvALL(N, MyN), 3) & P3.GeneralInfo.UnitL
                        If MyScratch Is Nothing = False Then
                            MyScratch.WriteMSG(ItemP)
                        End If

                        'Calculate normal force, in direction of facing so we can calculate the soil bearing pressure close to the nail
                        'Review Comment: 08/16/2022: Item 7
                        'ratio between the SF force parallel to the facing and the Opf perpendiuclar to the facing
                        'the cos(theta) uses the angle between the nail and the facing
                        FnailNormal(N, MyN) = FnailInt(N, MyN) * Math.Abs(Math.Cos(DS.SoilNails(N).Angle * Math.PI / 180 - MyAngV(N, MyN)))
                        'here the FnailNormal is a force and the area is the spans integrated
                        PaNail(N, MyN) = FnailNormal(N, MyN) / (SvALL(N, MyN) * ShALL(N, MyN))

                        ' The nail angle is stored in degrees and converted above, while MyAngV is
                        ' already in radians, which is why only the nail angle is scaled in the
                        ' cosine.
                        ItemP = MyTab & "*Calculate normal force, in direction of facing so we can calculate the soil bearing pressure close to the nail" & vbNewLine
                        ItemP &= MyTab & MyTab & " Angle nail Angle= " & Math.Round(DS.SoilNails(N).Angle, 3) & "deg, Plate angle AngVplate= " & Math.Round(MyAngV(N, MyN) * 180 / Math.PI) & "deg" & vbNewLine
                        ItemP &= MyTab & MyTab & " Fnail.normal = Fnail.head x Abs(Cos(Angle - AngVplate)) = " & Math.Round(FnailNormal(N, MyN), 3) & P3.GeneralInfo.UnitF & vbNewLine
                        ItemP &= MyTab & MyTab & " Normal soil pressure Pa.nail= Fnail.normal/ (Vertical spacing s.v x horizontal spacing s.h) = " & Math.Round(PaNail(N, MyN), 3) & P3.GeneralInfo.UnitS & vbNewLine

                        If MyScratch Is Nothing = False Then
                            MyScratch.WriteMSG(ItemP)
                        End If
                        '========================================================================================
                        'Get CF factor from FHWA - THIS CAN BE GENERALIZED IF ANOTHER GUIDELINE IS PROVIDED TO DICTAT THE VALUE OF CF
                        '========================================================================================
                        CF(N, MyN) = FHWA_ReturnCF(P3.Slabs(SlabIndex), DS.ProjectInfo)

                        ' CF depends only on the slab section and whether the facing is permanent,
                        ' so every nail in the stage gets the same value.
                        ItemP = MyTab & "* Pressure correction factor according to FHWA CF= " & Math.Round(CF(N, MyN), 3)
                        If MyScratch Is Nothing = False Then
                            MyScratch.WriteMSG(ItemP)
                        End If

                        '=========================================================================================
                        'Determine Moments
                        '=========================================================================================
                        VtributaryArea(N) = 2 * Math.Min(SvALL(N, MyN), ShALL(N, MyN)) / 4 'FOR UPPER BOUND PRESURE, why: Plate assumed to uniformly restrain loading over 50% of the vertical and horizontal spacing. Does not match FHWA, but close enough... Leave for now for comparisons.
                        ' Clear spans subtract the bearing plate width B, converted with ConvDX,
                        ' from each spacing. The tributary width above is half the smaller
                        ' spacing.
                        VspacingV(N) = SvALL(N, MyN) - (P3.BearingPlates(DS.SoilNails(N).PlateIndex).B * DS.ProjectInfo.ConvDX) 'assuming normal to top\bot of soil nail bearing plate
                        VspacingH(N) = ShALL(N, MyN) - (P3.BearingPlates(DS.SoilNails(N).PlateIndex).B * DS.ProjectInfo.ConvDX) 'assuming normal to top\bot of soil nail bearing plate

                        'note that the final force provided is a differntail (force/area) and since the area is in plan (CF above is already normalized for that), then FnailNormal(N, MyN) is a force (force/area x area), and the CF is adimensional
                        'moments are in simply supported case (for all 4 plenties):
                        'the 1/8 only represents a simply supported case (Oy or Ox)
                        MV(N) = PaNail(N, MyN) * ShALL(N, MyN) * VspacingV(N) ^ 2 / 8 / CF(N, MyN)
                        ' Simply supported strip moments: pressure x other-direction spacing x
                        ' clear span squared / 8, reduced by CF. Example: Pa 26.67, Sh 1.5, clear
                        ' span 1.8, CF 1 gives MV = 16.2.
                        MH(N) = PaNail(N, MyN) * SvALL(N, MyN) * VspacingH(N) ^ 2 / 8 / CF(N, MyN)

                        '=========================================================================================
                        'Determine Shear
                        '=========================================================================================
                        VV(N) = PaNail(N, MyN) * VspacingV(N) / 2 'in kN/m wide strip of wall - shear load per unit width
                        ' Shear per unit width is half the clear-span load. The VV and VH values
                        ' feed the VmaxXX and VmaxYY envelopes below.
                        VH(N) = PaNail(N, MyN) * VspacingH(N) / 2 'in kN/m wide strip of wall - shear load per unit width

                        'store for output
                        VshearH(N, MyN) = VV(N) 'done to plot, not used in math
                        VshearV(N, MyN) = VH(N) 'done to plot, not used in math

                        ' Shear envelopes keep the largest value over all nails in this stage.
                        VmaxXX(MyN) = Math.Max(VV(N), VmaxXX(MyN))
                        VmaxYY(MyN) = Math.Max(VH(N), VmaxYY(MyN))

                        'soilnail
                        'negative moment increased to 0.70 FHWA recommendation
                        MVmaxNail(N, MyN) = -0.7 * MV(N) / VtributaryArea(N) * FS_for_NailDesign
                        'span or facing
                        MVmaxSpan(N, MyN) = 0.52 * MV(N) / VtributaryArea(N) * FS_for_NailDesign

                        ' Nail-head moments are negative at 0.7 of the strip moment and span
                        ' moments positive at 0.52, both divided by the tributary width and
                        ' multiplied by the design factor. With MV 16.2, width 0.75 and factor 1,
                        ' this gives -15.12 and 11.232.
                        MHmaxNail(N, MyN) = -0.7 * MH(N) / VtributaryArea(N) * FS_for_NailDesign
                        'span or facing
                        MHmaxSpan(N, MyN) = 0.52 * MH(N) / VtributaryArea(N) * FS_for_NailDesign

                        '----------------------- ---------------------------------------------------------------
                        If MVmaxNail(N, MyN) < Me.MyBotLoads(MyN).Myy Then
                            ' The bottom envelope keeps the most negative moment, and Sv(MyN)
                            ' records the vertical spacing of the nail that set it.
                            Me.MyBotLoads(MyN).Myy = Math.Min(MVmaxNail(N, MyN), Me.MyBotLoads(MyN).Myy)
                            'make sure to report back to the user the corresponding grid spacing
                            Sv(MyN) = SvALL(N, MyN)
                        End If
                        If MHmaxNail(N, MyN) < Me.MyBotLoads(MyN).Mx Then
                            Me.MyBotLoads(MyN).Mx = Math.Min(MHmaxNail(N, MyN), Me.MyBotLoads(MyN).Mx)
                            Sv(MyN) = SvALL(N, MyN)
                        End If

                        '----------------------- ---------------------------------------------------------------
                        'maxiumum soiln ail bending moment is usually positive (span, between nail head plates)

                        If MVmaxSpan(N, MyN) > Me.MyTopLoads(MyN).Myy Then
                            ' The top envelope keeps the most positive moment, and Sh(MyN) records
                            ' the horizontal spacing of the nail that set it.
                            Me.MyTopLoads(MyN).Myy = Math.Max(MVmaxSpan(N, MyN), Me.MyTopLoads(MyN).Myy)
                            Sh(MyN) = ShALL(N, MyN)
                        End If
                        If MHmaxSpan(N, MyN) > Me.MyTopLoads(MyN).Mx Then
                            Me.MyTopLoads(MyN).Mx = Math.Max(MHmaxSpan(N, MyN), Me.MyTopLoads(MyN).Mx)
                            Sh(MyN) = ShALL(N, MyN)
                        End If

                        ' The head force is stored on the nail so that other code can read it per
                        ' stage.
                        DS.SoilNails(N).Fhead(MyN) = FnailInt(N, MyN)
                        '3) TO check the bending stress on the soil nail bearing plates:
                        If MyScratch Is Nothing = False Then
                            Dim z1 As String = vbTab & "* Calculate bending moment on head plate for nail " & N
                            MyScratch.WriteMSG(z1)
                        End If

                        ' Plate bending uses the head force, is factored by the design factor
                        ' afterwards, and fills ItemP with the calculation text written to the
                        ' scratch log.
                        DS.SoilNails(N).PlateBendingM(MyN) = P3.BearingPlates(DS.SoilNails(N).PlateIndex).PlateBendingFromR(FnailInt(N, MyN), DS.ProjectInfo, ItemP) * FS_for_NailDesign

                        If MyScratch Is Nothing = False Then MyScratch.WriteMSG(ItemP)

                        ' A zero plate strength yields a ratio of 100 instead of a division by
                        ' zero.
                        If DS.SoilNails(N).PlateBendingStrength(MyN) <> 0 Then
                            DS.SoilNails(N).PlateRATM(MyN) = DS.SoilNails(N).PlateBendingM(MyN) / DS.SoilNails(N).PlateBendingStrength(MyN)
                        Else
                            DS.SoilNails(N).PlateRATM(MyN) = 100
                        End If

                        '4) TO check punching shear capacity on soil nail plate:
                        'punching area in bearing plates database
                        If DS.SoilNails(N).PlateBearingStrengthSTR(MyN) <> 0 Then
                            ' Net punching load equals FxMax times the design factor, minus the
                            ' soil pressure CF x PaNail acting over the plate punching area,
                            ' converted by ConvDX squared. It uses FxMax rather than the reduced
                            ' head force.
                            PuncLoadUnF = FxMax * FS_for_NailDesign - CF(N, MyN) * PaNail(N, MyN) * DS.SoilNails(N).PlatePunchingArea(MyN) * ((DS.ProjectInfo.ConvDX) ^ 2)

                            ItemP = MyTab & "* Calculate design factored load on soil nail head for bearing checks, with FS= " & FS_for_NailDesign & vbNewLine
                            ItemP &= MyTab & MyTab & "* Plate punching area = " & Math.Round(DS.SoilNails(N).PlatePunchingArea(MyN), DS.ProjectInfo.RoundA) & DS.ProjectInfo.UnitA & vbNewLine
                            ItemP &= MyTab & MyTab & " Net punching load Fnet.p= FXmaxDESIGN x FS - CF x PaNail * PlatePunchingArea * (unit conversion) ^ 2 = " & Math.Round(PuncLoadUnF, DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitF
                            If MyScratch Is Nothing = False Then
                                MyScratch.WriteMSG(ItemP)
                            End If

                            ' Only runs when the bearing strength is nonzero, so the division is
                            ' always defined. Otherwise PlateRATP keeps its previous value.
                            DS.SoilNails(N).PlateRATP(MyN) = PuncLoadUnF / DS.SoilNails(N).PlateBearingStrengthSTR(MyN)

                            ItemP = MyTab & "* Punching shear capacity ratio RAT.P = Fnet.p / Punching bearing = " & Math.Round(PuncLoadUnF, 3) & "/" & Math.Round(DS.SoilNails(N).PlateBearingStrengthSTR(MyN), 3) & " = " & Math.Round(DS.SoilNails(N).PlateRATP(MyN), 3) & vbNewLine
                            If MyScratch Is Nothing = False Then
                                MyScratch.WriteMSG(ItemP)
                            End If
                        End If

                    End If
                Next N

            End If

            'store ratios (at every stage, this stuff can go back to facing)
            Call DetermineStressRatios(MyN)


        End Sub
        ''' <summary>
        ''' Head-force ratio from the larger of the two spacings. When MyU is 1, that spacing is
        ''' first multiplied by ft_m. At 1 or less the ratio is 0.6, at 3 or more it is 1, and in
        ''' between it follows 0.5 + (TH - 0.5) / 5. Both ends meet the limits, and TH = 2 gives
        ''' 0.8.
        ''' </summary>
        Public Function ReturnNailFacingRatio(ByVal sh1 As Double, ByRef sv1 As Double, ByRef MyU As Integer) As Double
            'Reduction depending on the connection spacing:
            'i) If the max connector spacing perpendicular to the axis of the nail is less than 1.5 m (5 feet), then the maximum demand loading is resisted,
            'ii) If this spacing is greater than 1.5 m, the load connected may be reduced by taking 2/3(lcs - Sc) where lcs is the largest connector spacing, and Sc is the 1.5m reference spacing value.
            'iii) If the maximum connector spacing perpendicular to the axis of the nail is greater than 3 m (10 feet), use connector between the nails only.
            Dim valueIfive As Double
            Dim vaLUEiFTHREE As Double
            Dim TH As Double
            ReturnNailFacingRatio = 1
            valueIfive = 1
            vaLUEiFTHREE = 3
            ' Uses the larger spacing, so a grid of 1.2 by 2.5 is judged at 2.5, which gives a
            ' ratio of 0.9.
            TH = Math.Max(sh1, sv1)
            If MyU = 1 Then TH *= ft_m
            If TH <= valueIfive Then
                ReturnNailFacingRatio = 0.6
            ElseIf TH >= vaLUEiFTHREE Then
                ReturnNailFacingRatio = 1
            Else
                ReturnNailFacingRatio = 0.5 + (TH - 0.5) / 5
            End If

        End Function

        ''' <summary>
        ''' Finds the first pair of L.PT points whose Y values bracket EL1, checking from upper to
        ''' lower point. It takes the angle from FindAnglefromX and subtracts 1.5 pi. It returns 0
        ''' when no pair brackets EL1 or when an exception occurs.
        ''' </summary>
        Public Function AngleFromVerticalAtEL(ByRef EL1 As Double) As Double
            'ITEM 2) from FHWA(DC-08-007), return angle from vertical (so that projection of plate in vertical direction is cos(return)), V-NW facings simplify this calculation
            AngleFromVerticalAtEL = 0
            Try
                Dim q As Integer
                ' The bracket test expects the points to run from higher Y to lower Y. A segment
                ' listed in the other order never matches.
                For q = 0 To L.PT.GetUpperBound(0) - 1
                    If EL1 <= L.PT(q).Y And EL1 >= L.PT(q + 1).Y Then
                        'return angle from horizontal
                        AngleFromVerticalAtEL = FindAnglefromX(L.PT(q + 1).X, L.PT(q + 1).Y, L.PT(q).X, L.PT(q).Y)
                        ' The 1.5 pi offset is applied to the angle returned for the segment.
                        AngleFromVerticalAtEL -= Math.PI * 1.5
                        Exit Function
                    End If
                Next q
            Catch ex As Exception

            End Try
        End Function

    End Class


End Module
