' Builds a default set of soil nails along a ground profile and turns per-stage nail results into
' envelopes, plate strengths, force profiles, graphs and XML. DetermineStressRatiosOneStage fills
' the per-stage ratio arrays for one stage. Calculate_Envelopes reduces those arrays over all
' active stages into per-nail maxima. SetInitialGlobalEnvelopes seeds the Global fields, and
' SetGlobalEnvelope then merges further nail lists into them by position.
' DistributeNailForcesAlongNail relies on DetermineCriticalMobFactor, and GenerateEnvelopeGraphs
' plots the profiles it stores. Most arrays are indexed by stage MyN, and the along-nail arrays by
' node then stage.
Imports System.Xml

Partial Module MOD_SlopeStabl
    Partial Public Class SoilNail
        '******************************************************************** Results
        '================================== Stress Checks
        '========================================== Regular Envelopes
        '======================================== Global Envelopes   (max for load anvelope)
        '================================================ Facing Connections
        '==================================================================================================
        Public Shared Sub GenerateNailGroup(ByRef DS As DesignSection, ByRef NL As List(Of SoilNail), ByRef MyN As Integer, ByRef MyX1 As Double, ByRef MyZ1 As Double, ByRef MyX2 As Double, ByRef MyZ2 As Double, ByRef SPaceH As Double, ByRef SpaceV As Double)
            ' Places nails SpaceV apart in elevation between the two given points. Each nail's
            ' head is where a horizontal line at that elevation meets the ground surface of stage
            ' MyN. The nail runs into the soil at a fixed length and inclination. NL is cleared
            ' only after the range check, so an empty range leaves the caller's list as it was.
            Dim SX() As Double, SZ() As Double
            SlidingSurface.SetGroundSurfaceArray(MyN, DS, SX, SZ, True)
            ' ddX trims both ends of the range, and UnitSystem 1 uses 2 instead of 0.5.
            Dim ddX As Double = 0.5
            Dim [iF] As Integer = -1
            If DS.ProjectInfo.UnitSystem = 1 Then
                ddX = 2
            End If
            Dim dH As Double = Math.Tan(15 * Math.PI / 180)

            ' MyZmin is the upper elevation and MyZmax the lower one, so the loop walks downward.
            ' Example: Z1=10, Z2=2, ddX=0.5 gives MyZmin=9.5 and MyZmax=2.375.
            Dim MyZmin As Double = Math.Max(MyZ1, MyZ2) - ddX
            Dim MyZmax As Double = Math.Min(MyZ1, MyZ2) + ddX * 0.75
            Dim dz As Double
            Dim Lfix As Double, xmin As Double
            Dim d0 As Double = 1.2
            ' Nail length is 1.2 times the height difference, rounded to a whole number, with a
            ' floor of 4, or 12 when UnitSystem is 1. Example: heights 10 and 2 give 8*1.2=9.6,
            ' rounded to 10.
            dz = Math.Round((Math.Max(MyZ1, MyZ2) - Math.Min(MyZ1, MyZ2)) * d0, 0)
            If DS.ProjectInfo.UnitSystem = 1 Then
                dz = Math.Max(dz, 12)
            Else
                dz = Math.Max(dz, 4)
            End If
            Dim YesLikeSlope As Boolean = True
            ' Lfix first holds an angle in degrees and is later stored as Angle. At 15 degrees the
            ' end point lies toward -x, and at 165 degrees toward +x. Both slope 15 degrees
            ' downward from the head. The flag tells the surface search which way the ground
            ' falls.
            If MyX1 < MyX2 Then
                xmin = MyX1
                Lfix = 15
            Else
                xmin = MyX2
                Lfix = 165
                YesLikeSlope = False
            End If
            ' The range is empty when the height difference is below 1.75*ddX. Example: max - 0.5
            ' < min + 0.375 when the difference is under 0.875 in metric.
            If MyZmin < MyZmax Then
                Exit Sub
            Else
                MyZmin = Math.Round(MyZmin, 2)
                MyZmax = Math.Round(MyZmax, 2)

                Dim NoStages As Integer = DS.GetNumberOfStages()
                Dim LfixR As Double = Lfix * Math.PI / 180
                NL.Clear()

                Dim X2 As Double, Z2 As Double
                For z As Double = MyZmin To MyZmax Step -SpaceV
                    Dim J As Double = 0
                    ' Elevations with no surface intersection add no nail. [iF] counts only added
                    ' nails, so it always equals the index of the last entry in NL. The names run
                    ' N0, N1 and so on.
                    Dim XY As Boolean = Find_Line_SurfaceIntersection(xmin, z, J, X2, Z2, SX, SZ, YesLikeSlope)
                    If XY Then
                        [iF] = [iF] + 1
                        ' The end point is dz back along the inclination. Example: dz=10 at 15
                        ' degrees gives XE = X2 - 9.66 and ZE = Z2 - 2.59.
                        Dim XE As Double = X2 - dz * Math.Cos(LfixR)
                        Dim ZE As Double = Z2 - dz * Math.Sin(LfixR)
                        ' After construction, Lfix is reset to the length dz and Angle to the
                        ' inclination. The nail is marked active in stage MyN only. The plate sits
                        ' at the head, turned 90 degrees from the nail.
                        NL.Add(New SoilNail(NoStages, MyN, X2, Z2, XE, ZE, 0, DS.ProjectInfo.UnitSystem))
                        NL([iF]).X1 = X2
                        NL([iF]).Z1 = Z2
                        NL([iF]).Lfix = dz
                        NL([iF]).Angle = Lfix
                        NL([iF]).S = SPaceH
                        NL([iF]).IsActive(MyN) = True
                        NL([iF]).Name = "N" & CStr([iF])
                        NL([iF]).PlateConnectPosition.X = X2
                        NL([iF]).PlateConnectPosition.Y = Z2
                        NL([iF]).AnglePlate = Lfix + 90
                    End If
                Next z
            End If

        End Sub
        ''' <summary>
        ''' For stage MyN, stores the tension ratio and the geotechnical ratio. It also stores the
        ''' shear ratio when shear is included, or zero otherwise. StressCheck takes the larger of
        ''' tension and shear, and the geotechnical ratio is kept apart from it. An inactive nail
        ''' gets zeros in every field, so the envelopes are not raised by that stage.
        ''' </summary>
        Public Sub DetermineStressRatiosOneStage(ByRef MyN As Integer, ByRef UseFXdesignB As Boolean)
            Dim MyVmax As Double
            If Me.IsActive(MyN) Then
                Me.StressCheckSTR(MyN) = Me.CalculateTensionSTR(MyN, UseFXdesignB)
                Me.StressCheckGEO(MyN) = Me.CalculateTensionSTRGEO(MyN)
                If Me.IncludeShear Then
                    ' MyVmax comes back ByRef as the largest node shear. It is kept as TshearMax
                    ' for the stage.
                    Me.StressCheckSTRV(MyN) = Me.CalculateShearSTR(MyN, MyVmax)
                    Me.TshearMax(MyN) = MyVmax
                Else
                    Me.StressCheckSTRV(MyN) = 0.0
                    Me.TshearMax(MyN) = 0
                End If
                Me.StressCheck(MyN) = Math.Max(Me.StressCheckSTR(MyN), Me.StressCheckSTRV(MyN))
            Else
                Me.StressCheckSTR(MyN) = 0.0
                Me.StressCheckSTRV(MyN) = 0.0
                Me.StressCheck(MyN) = 0.0
                Me.StressCheckGEO(MyN) = 0
                Me.TshearMax(MyN) = 0
            End If
        End Sub
        ''' <summary>
        ''' Divides the largest T over all nodes of the stage by PultSTRV. Because MyVmax starts at
        ''' 0, negative shears yield 0. Any exception, such as a bad index, returns 100. A zero
        ''' capacity gives an infinite or NaN result instead, since floating-point division does not
        ''' throw.
        ''' </summary>
        Public Function CalculateShearSTR(ByRef MyN As Integer, ByRef MyVmax As Double) As Double
            MyVmax = 0
            Try
                For i As Integer = 0 To Me.T.GetUpperBound(0)
                    MyVmax = System.Math.Max(Me.T(i, MyN), MyVmax)
                Next i
                CalculateShearSTR = MyVmax / Me.PultSTRV(MyN)
            Catch ex As Exception
                CalculateShearSTR = 100.0
            End Try
        End Function
        ''' <summary>
        ''' The capacity is PallSTR when UseFXdesignB is set, otherwise PultSTR. Example: FxMAX 50
        ''' over PultSTR 200 gives 0.25. An exception returns 100.
        ''' </summary>
        Public Function CalculateTensionSTR(ByRef MyN As Integer, ByRef UseFXdesignB As Boolean) As Double
            Try
                If Not UseFXdesignB Then
                    CalculateTensionSTR = Me.FxMAX(MyN) / Me.PultSTR(MyN)
                Else
                    CalculateTensionSTR = Me.FxMAX(MyN) / Me.PallSTR(MyN)
                End If
            Catch ex As Exception
                CalculateTensionSTR = 100.0
            End Try
        End Function
        ''' <summary>
        ''' Geotechnical ratio of the largest axial force to PallGEO, or 100 if an exception occurs.
        ''' </summary>
        Public Function CalculateTensionSTRGEO(ByRef MyN As Integer) As Double
            Try
                CalculateTensionSTRGEO = Me.FxMAX(MyN) / Me.PallGEO(MyN)
            Catch ex As Exception
                CalculateTensionSTRGEO = 100.0
            End Try
        End Function
        ''' <summary>
        ''' Runs on the given list rather than on Me. For each nail it resets the envelope fields,
        ''' then scans stages 0 to nn and keeps maxima over active stages only. Rmax starts at 0, so
        ''' it is never negative, and Rmin is never positive. DS.STRmax is only raised here, never
        ''' reset, so it carries over from earlier calls.
        ''' </summary>
        Public Sub Calculate_Envelopes(ByRef SP As List(Of SoilNail), ByRef DS As DesignSection, ByRef MyScratch As ScratchWriter)
            Dim ns As Integer = SP.Count - 1
            If ns < 0 Then Exit Sub
            For j As Integer = 0 To ns
                SP(j).Rmax = 0.0
                SP(j).Rmin = 0.0
            Next j
            ' The stage count is read from the first nail only, so every nail must have at least
            ' as many stages.
            Dim nn As Integer = SP(0).IsActive.GetUpperBound(0)
            For j As Integer = 0 To ns
                SP(j).StressCheckMax = 0.0
                SP(j).StressCheckMaxGEO = 0.0
                SP(j).StressCheckMaxSTR = 0.0
                SP(j).StressCheckMaxSTRV = 0.0
                SP(j).PlateRATMmax = 0
                SP(j).PlateRATPmax = 0
                SP(j).Rmax = 0.0
                SP(j).Rmin = 0.0
                SP(j).FheadMax = 0.0

                For i As Integer = 0 To nn
                    If SP(j).IsActive(i) Then
                        SP(j).Rmax = System.Math.Max(SP(j).Rmax, SP(j).Fx(i))
                        SP(j).Rmax = System.Math.Max(SP(j).Rmax, SP(j).FxMAX(i))
                        SP(j).Rmin = System.Math.Min(SP(j).Rmin, SP(j).Fx(i))
                        SP(j).FheadMax = System.Math.Max(SP(j).FheadMax, SP(j).Fhead(i))
                        ' Because of >=, a tie records the later stage in iSTmaxCHK. The same
                        ' holds for iSTmaxGEO and iSTmaxSTR.
                        If SP(j).StressCheck(i) >= SP(j).StressCheckMax Then
                            SP(j).StressCheckMax = Math.Max(SP(j).StressCheckMax, SP(j).StressCheck(i))
                            SP(j).iSTmaxCHK = i
                        End If
                        If SP(j).StressCheckGEO(i) >= SP(j).StressCheckMaxGEO Then
                            SP(j).StressCheckMaxGEO = Math.Max(SP(j).StressCheckMaxGEO, SP(j).StressCheckGEO(i))
                            SP(j).iSTmaxGEO = i
                        End If
                        If SP(j).StressCheckSTR(i) >= SP(j).StressCheckMaxSTR Then
                            SP(j).StressCheckMaxSTR = Math.Max(SP(j).StressCheckMaxSTR, SP(j).StressCheckSTR(i))
                            SP(j).iSTmaxSTR = i
                        End If
                        If SP(j).StressCheckSTRV(i) >= SP(j).StressCheckMaxSTRV Then
                            SP(j).StressCheckMaxSTRV = Math.Max(SP(j).StressCheckMaxSTRV, SP(j).StressCheckSTRV(i))
                        End If
                        If SP(j).PlateRATP(i) >= SP(j).PlateRATPmax Then
                            SP(j).PlateRATPmax = SP(j).PlateRATP(i)
                        End If
                        If SP(j).PlateRATM(i) >= SP(j).PlateRATMmax Then
                            SP(j).PlateRATMmax = SP(j).PlateRATM(i)
                        End If
                    End If
                    ' These messages are written for every stage, active or not. They show the
                    ' running maxima up to stage i, not final values.
                    If (Not MyScratch Is Nothing) Then
                        Dim msg As String = "        Nail " & (j) & " :"
                        MyScratch.WriteMSG(msg)
                    End If
                    If (Not MyScratch Is Nothing) Then
                        Dim msg As String = "        Maximum Stress check for stage " & (i) & ": " & (SP(j).StressCheckMax)
                        MyScratch.WriteMSG(msg)
                    End If
                    If (Not MyScratch Is Nothing) Then
                        Dim msg As String = "        Maximum Geotechnical Stress check for stage " & (i) & ": " & (SP(j).StressCheckMaxGEO)
                        MyScratch.WriteMSG(msg)
                    End If
                Next i
                ' Raised once per nail, so after the loop it holds the largest combined check of
                ' all nails.
                DS.STRmax = System.Math.Max(DS.STRmax, SP(j).StressCheckMax)
                If (Not MyScratch Is Nothing) Then
                    Dim msg As String = "        Maximum stress check bending and supports: " & (DS.STRmax)
                    MyScratch.WriteMSG(msg)
                End If
            Next j
        End Sub
        ''' <summary>
        ''' Must run before SetGlobalEnvelope, so the merge starts from the first case's envelopes
        ''' and not from older Global values.
        ''' </summary>
        Public Sub SetInitialGlobalEnvelopes(ByRef S As List(Of SoilNail))
            If S.Count <> 0 Then
                For i As Integer = 0 To S.Count - 1
                    S(i).SetInitialGlobalEnvelope()
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies the current per-nail envelope into the Global fields. StressCheckMaxSTRV has no
        ''' Global counterpart here.
        ''' </summary>
        Public Sub SetInitialGlobalEnvelope()
            Me.StressCheckMaxGlobal = Me.StressCheckMax
            Me.StressCheckMaxGEOGlobal = Me.StressCheckMaxGEO
            Me.StressCheckMaxSTRGlobal = Me.StressCheckMaxSTR
            Me.PlateRATPmaxGlobal = Me.PlateRATPmax
            Me.PlateRATMmaxGlobal = Me.PlateRATMmax
            Me.RmaxGlobal = Me.Rmax
            Me.RminGlobal = Me.Rmin
            Me.FheadMaxGlobal = Me.FheadMax
        End Sub
        ''' <summary>
        ''' Merges W2 into W1 by position, taking the maximum of each envelope except RminGlobal,
        ''' which takes the minimum. Both lists must hold the same nails in the same order. If W2 is
        ''' shorter, the exception ends the loop silently, so only the earlier nails are merged.
        ''' </summary>
        Public Sub SetGlobalEnvelope(ByRef W1 As List(Of SoilNail), ByRef W2 As List(Of SoilNail))
            If W1.Count <> 0 Then
                Try
                    For i As Integer = 0 To W1.Count - 1
                        W1(i).StressCheckMaxGlobal = System.Math.Max(W1(i).StressCheckMaxGlobal, W2(i).StressCheckMax)
                        W1(i).StressCheckMaxGEOGlobal = System.Math.Max(W1(i).StressCheckMaxGEOGlobal, W2(i).StressCheckMaxGEO)
                        W1(i).StressCheckMaxSTRGlobal = System.Math.Max(W1(i).StressCheckMaxSTRGlobal, W2(i).StressCheckMaxSTR)
                        W1(i).PlateRATMmaxGlobal = System.Math.Max(W1(i).PlateRATMmaxGlobal, W2(i).PlateRATMmax)
                        W1(i).PlateRATPmaxGlobal = System.Math.Max(W1(i).PlateRATPmaxGlobal, W2(i).PlateRATPmax)
                        W1(i).RmaxGlobal = System.Math.Max(W1(i).RmaxGlobal, W2(i).Rmax)
                        W1(i).RminGlobal = System.Math.Min(W1(i).RminGlobal, W2(i).Rmin)
                        W1(i).FheadMaxGlobal = System.Math.Max(W1(i).FheadMaxGlobal, W2(i).FheadMax)
                    Next
                Catch ex As Exception
                End Try
            End If
        End Sub
        '=======================================================================================================
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            ' Scales stored values to another unit system. Lengths use U.L, modulus U.E, plate
            ' offset and corroded thickness U.Dx, and custom capacity U.F. Each call scales again,
            ' so calling it twice applies the factors twice. Lfix is scaled as a length, matching
            ' how GenerateNailGroup stores it.
            Dim sz As Integer
            Me.X *= U.L
            Me.Z *= U.L
            Me.X1 *= U.L
            Me.Z1 *= U.L
            Me.X2 *= U.L
            Me.Z2 *= U.L
            Me.Ltotal *= U.L
            Me.Lfree *= U.L
            Me.Lfix *= U.L
            Me.DL *= U.L
            Me.S *= U.L
            Me.Emat *= U.E
            Me.PlateConnectPosition.X *= U.L
            Me.PlateConnectPosition.Y *= U.L
            Me.PlateConnectOffset *= U.Dx
            Try
                ' Per-stage arrays are sized from IsActive. Any failure inside this block stops
                ' the scaling of the remaining stages silently.
                sz = Me.IsActive.GetUpperBound(0)
                For i As Integer = 0 To sz
                    Me.Tcorroded(i) *= U.Dx
                    Me.CustomCap(i) *= U.F
                Next
            Catch ex As Exception

            End Try
            ' Rounding comes after scaling, so values are rounded to the precision digits of the
            ' new units.
            If DoRound Then
                Me.X = Math.Round(Me.X, U.rL)
                Me.Z = Math.Round(Me.Z, U.rL)
                Me.X1 = Math.Round(Me.X1, U.rL)
                Me.Z1 = Math.Round(Me.Z1, U.rL)
                Me.X2 = Math.Round(Me.X2, U.rL)
                Me.Z2 = Math.Round(Me.Z2, U.rL)
                Me.Ltotal = Math.Round(Me.Ltotal, U.rL)
                Me.Lfree = Math.Round(Me.Lfree, U.rL)
                Me.Lfix = Math.Round(Me.Lfix, U.rL)
                Me.DL = Math.Round(Me.DL, U.rL)
                Me.S = Math.Round(Me.S, U.rL)
                Me.Emat = Math.Round(Me.Emat, U.rE)
                Me.PlateConnectOffset = Math.Round(Me.PlateConnectOffset, U.rDx)
                Try
                    For i As Integer = 0 To sz
                        Me.Tcorroded(i) = Math.Round(Me.Tcorroded(i), U.rDx)
                        Me.CustomCap(i) = Math.Round(Me.CustomCap(i), U.rF)
                    Next
                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' For stage MyN, stores plate bending, punching and bearing strengths. Bending is always
        ''' computed. Bearing is computed only for an active nail: punching through the facing slab
        ''' when connected to a facing, otherwise soil bearing. Values not reached keep their
        ''' default zero. For a facing-connected nail the GEO strength is therefore 0.
        ''' </summary>
        Public Sub CalculatePlateBearingStrengths(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef UseSlopeCodeB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Dim bp As BearingPlate = P3.BearingPlates(Me.PlateIndex)
            Dim MIN_dl As Double, dp As Double
            Dim TSB As String
            Dim dF As Double, AreaP As Double, PPerimeter As Double
            Dim Pbearing As Double
            Dim PPP As Double

            '===================== Bending Strength
            Dim qNOT As Boolean = False
            MIN_dl = bp.BendingStrengthPlate(DS, qNOT, TSB, P3.Steel)
            '================================================= bEARING SRTENGTH
            If Me.IsActive(MyN) Then
                Dim MSG As String = vbTab & "* Bearing plate calculations for soil nail at elevation: " & CStr(Math.Round(Me.Z, 3)) & ", and x= " & CStr(Math.Round(Me.X, 3))
                If (Not MyScratch Is Nothing) Then MyScratch.WriteMSG(MSG)
                If (Not MyScratch Is Nothing) Then MyScratch.WriteMSG(TSB)
                If Me.ConnectToFacing Then
                    If Not DS.SoilNailFacings Is Nothing Then
                        MSG = vbTab & "* Bearing plate connected to shotcrete facing, " & CStr(Me.FacingIndex) & ", which is a slab type: " & P3.Slabs(DS.SoilNailFacings(Me.FacingIndex).SlabIndex).Name & ", thick= " & CStr(Math.Round(P3.Slabs(DS.SoilNailFacings(Me.FacingIndex).SlabIndex).H, P3.GeneralInfo.RoundDX)) & P3.GeneralInfo.UnitD
                        If (Not MyScratch Is Nothing) Then MyScratch.WriteMSG(MSG)
                        dF = DS.SoilNailFacings(Me.FacingIndex).AngleFromVerticalAtEL(Z)
                        ' dp is the straight distance from the nail point (X, Z) to the plate
                        ' connection. It is reduced by the cosine of the nail angle minus the
                        ' facing angle, with dF treated as radians. Example: 0.2 at 15 degrees
                        ' with dF=0.1 gives cos(0.1618)=0.987, so dp is about 0.197.
                        dp = Math.Sqrt((Me.PlateConnectPosition.X - Me.X) ^ 2 + (Me.PlateConnectPosition.Y - Me.Z) ^ 2)
                        dp = dp * Math.Abs(Math.Cos(Me.Angle * Math.PI / 180 - dF))

                        Pbearing = P3.BearingPlates(Me.PlateIndex).PunchingStrengthConcrete(P3.Slabs(DS.SoilNailFacings(Me.FacingIndex).SlabIndex), dp, DS, PPerimeter, AreaP, MSG, vbTab, P3.Concrete)
                        If (Not MyScratch Is Nothing) Then MyScratch.WriteMSG(MSG)
                    End If
                Else
                    PPP = PlateBearingGEO(MyN, DS, MySoils, tempUserCode, MyB, UseSlopeCodeB, P3)
                    Pbearing = PPP
                End If
            End If
            ' Area is converted by ConvDX squared and distance by ConvLD. Perimeter and strengths
            ' are stored as returned.
            Me.PlatePunchingArea(MyN) = AreaP * DS.ProjectInfo.ConvDX ^ 2
            Me.PlatePunchingPerimeter(MyN) = PPerimeter
            Me.PlatePunchingDistance(MyN) = dp * DS.ProjectInfo.ConvLD
            Me.PlateBendingStrength(MyN) = MIN_dl
            Me.PlateBearingStrengthGEO(MyN) = PPP
            Me.PlateBearingStrengthSTR(MyN) = Pbearing
        End Sub
        ''' <summary>
        ''' Finds the soil just along the nail from (X1, Z1), 0.1 times cos(Angle) back in x at the
        ''' same elevation. Plate area is the converted plate width squared. For class M soil,
        ''' bearing is 9*c*area: width 0.3 and c 20 gives 9*0.09*20 = 16.2. Otherwise the result
        ''' comes from friction angle FR in radians, unit weight gd and plate angle, times area to
        ''' the power 1.5.
        ''' </summary>
        Public Function PlateBearingGEO(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef tempUsercode As General_SoilCode, ByRef MyB As Boring, ByRef UseSlopeCodeB As Boolean, ByRef p3 As Project3D_Deep) As Double
            Dim MySoil As Soil
            Dim x0 As Double = Me.X1 - 0.1 * Math.Cos(Angle * Math.PI / 180)
            Dim z0 As Double = Me.Z1
            MySoil = SoilAt_XYZ_DS(MyN, x0, z0, DS, MyB, MySoils, tempUsercode, True, DS.UseCustomLineMode, UseSlopeCodeB, False, p3.Slabs, p3, 0)
            Dim MyArea As Double = (p3.BearingPlates(PlateIndex).B * DS.ProjectInfo.ConvDX) ^ 2
            Dim beta As Double = Me.AnglePlate * Math.PI / 180
            Dim PB, Alfa, betaC As Double
            ''CBcos method
            If MySoil.SoilType = SoilClassLetter.M Then
                PB = MyArea * 9.0 * MySoil.c * DS.ProjectInfo.ConvC
            Else
                ' Folds the nail angle into 0 to 90 degrees, so inclinations of 15 and 165 degrees
                ' both give 15 degrees.
                betaC = Math.Acos(Math.Abs(Math.Cos(Angle * Math.PI / 180)))
                Alfa = 3 * (Math.PI / 4 - MySoil.FR / 2 + betaC)
                Dim Nfa As Double = 2 * Math.Cos(Math.PI / 4 + MySoil.FR / 2) * (1 - Math.Sin(MySoil.FR / 2))
                Dim Nfb As Double = MySoil.gd * Math.Tan(beta) * Math.Exp(Alfa) / Nfa
                PB = Math.Pow(MyArea, 1.5) * Nfb
            End If
            Return PB
        End Function
        ''' <summary>
        ''' Works on DS.SoilNails, not on Me. An exception from one nail stops the loop, and the
        ''' remaining nails keep their previous profiles.
        ''' </summary>
        Public Sub DistributeNailForcesAlongAllNails(ByRef MyN As Integer, ByRef DS As DesignSection)
            If DS.SoilNails.Count <> 0 Then
                Try
                    For i As Integer = 0 To DS.SoilNails.Count - 1
                        DS.SoilNails(i).DistributeNailForcesAlongNail(MyN)
                    Next
                Catch ex As Exception
                End Try
            End If

        End Sub
        ''' <summary>
        ''' Builds two force profiles along the nodes for stage MyN: SFdistribute at full force and
        ''' SFdistributeMOB at the critical mobilization. Nodes 0 and 1 carry the head force. Nodes
        ''' from IintShearMAX to the tip follow the cumulative resistance, capped at the peak force.
        ''' Nodes between them rise linearly with distance from (X, Z). Any runtime error leaves
        ''' partly filled arrays.
        ''' </summary>
        Public Sub DistributeNailForcesAlongNail(ByRef MyN As Integer)
            Dim iMOB As Integer
            On Error GoTo Whatever
            Dim dx As Double
            If Me.IsActive(MyN) Then
                ' Denom is the distance from the maximum-shear intersection point to (X2, Z2). If
                ' it is zero the arrays are left untouched.
                Dim Denom As Double = Math.Sqrt((Me.XintShearMAX(MyN) - Me.X2) ^ 2 + (Me.ZintShearMAX(MyN) - Me.Z2) ^ 2)
                If Denom = 0 Then
                    Exit Sub
                Else
                    ' Example: Fhead 20, FxMAX 60 and Denom 5 give slope 12. A node 2.5 from (X,
                    ' Z) gets 20+30 = 50, and a node 4 away gets 68, capped to 60.
                    Dim smean As Double = Me.FxMAX(MyN) / Denom

                    Me.SFdistribute(0, MyN) = Me.Fhead(MyN)
                    For i As Integer = Me.Xi.GetUpperBound(0) To Me.IintShearMAX(MyN) Step -1
                        Me.SFdistribute(i, MyN) = Me.SFu(i, MyN)
                        Me.SFdistribute(i, MyN) = Math.Min(Me.SFdistribute(i, MyN), Me.FxMAX(MyN))
                    Next i
                    For i As Integer = 2 To Me.IintShearMAX(MyN) - 1
                        Me.SFdistribute(i, MyN) = Math.Min(Me.FxMAX(MyN), Me.SFu(i, MyN))
                        dx = Math.Sqrt((Me.X - Me.Xi(i)) ^ 2 + (Me.Z - Me.Zi(i)) ^ 2)
                        Me.SFdistribute(i, MyN) = Me.SFdistribute(0, MyN) + dx * smean
                        Me.SFdistribute(i, MyN) = Math.Min(Me.SFdistribute(i, MyN), Me.FxMAX(MyN))
                    Next i

                    Me.SFdistribute(1, MyN) = Me.SFdistribute(0, MyN)
                    ' If no mobilized force is positive (factor 0) or the factor is 1, the
                    ' intersection node is used and both forces are scaled by the factor. A factor
                    ' of 0 therefore gives an all-zero mobilized profile. Otherwise the peak is
                    ' the mobilized force at row iMOB.
                    Dim MobFactor As Double = Me.DetermineCriticalMobFactor(MyN, iMOB)
                    Dim FxMax2 As Double, Fhead2 As Double
                    If iMOB < 0 Or MobFactor = 1 Then
                        iMOB = Me.IintShearMAX(MyN)
                        FxMax2 = Me.FxMAX(MyN) * MobFactor
                        Fhead2 = Me.Fhead(MyN) * MobFactor
                    Else
                        FxMax2 = Me.FXmobilized(iMOB, MyN)
                        Fhead2 = Me.Fhead(MyN) * MobFactor
                    End If
                    '=========================================================================== MOB loop
                    Me.SFdistributeMOB(0, MyN) = Fhead2
                    smean = FxMax2 / Denom

                    ' Tail nodes from iMOB onward take the full profile times MobFactor, capped at
                    ' FxMax2. The value set by the first assignment is replaced by the second.
                    For i As Integer = Me.Xi.GetUpperBound(0) To iMOB Step -1
                        Me.SFdistributeMOB(i, MyN) = Me.SFu(i, MyN) * MobFactor
                        Me.SFdistributeMOB(i, MyN) = Math.Min(Me.SFdistribute(i, MyN) * MobFactor, FxMax2)
                    Next i
                    For i As Integer = 2 To iMOB - 1
                        Me.SFdistributeMOB(i, MyN) = FxMax2
                        dx = Math.Sqrt((Me.X - Me.Xi(i)) ^ 2 + (Me.Z - Me.Zi(i)) ^ 2)
                        Me.SFdistributeMOB(i, MyN) = Me.SFdistributeMOB(0, MyN) + dx * smean
                        Me.SFdistributeMOB(i, MyN) = Math.Min(Me.SFdistributeMOB(i, MyN), FxMax2)
                    Next i

                    Me.SFdistributeMOB(1, MyN) = Me.SFdistributeMOB(0, MyN)
                End If
            End If
            Exit Sub
Whatever:
        End Sub
        ''' <summary>
        ''' Scans the mobilization rows for the stage and returns the MOB_Factor of the row with the
        ''' largest positive FXmobilized, with its row index in iMOB. Strict &gt; keeps the first of
        ''' equal maxima. With no positive force it returns 0 and iMOB stays -1. On a runtime error
        ''' it returns the best row found so far. The row count comes from MOB_Factor.
        ''' </summary>
        Public Function DetermineCriticalMobFactor(ByRef MyN As Integer, ByRef iMOB As Integer) As Double
            Dim CMF As Double = 0.0
            On Error GoTo Whatever

            iMOB = -1
            Dim MaxFxMob As Double = 0.0
            For i As Integer = 0 To Me.MOB_Factor.GetUpperBound(0)
                If Me.FXmobilized(i, MyN) > MaxFxMob Then
                    MaxFxMob = Me.FXmobilized(i, MyN)
                    iMOB = i
                    CMF = Me.MOB_Factor(i, MyN)
                End If
            Next i
Whatever:
            If iMOB < 0 Then
                CMF = 0.0
            End If

            Return CMF
        End Function
        ''' <summary>
        ''' Plots four curves against the straight distance of each node from (X, Z): node shear T,
        ''' cumulative resistance SFu, SFdistribute and SFdistributeMOB. Node count comes from SFu,
        ''' so Xi, Zi and the other arrays need at least as many rows. Any exception abandons the
        ''' remaining curves silently.
        ''' </summary>
        Public Sub GenerateEnvelopeGraphs(ByRef gr As correlationControl.CorrelationValuePicker, ByRef MyN As Integer, ByRef OptResetTitle As Boolean, ByRef MyI As ProjectInformation)
            Dim i As Integer
            Try

                Dim nsM As Integer = Me.SFu.GetUpperBound(0)
                Dim x(nsM) As Double, cumT(nsM) As Double, cumTult(nsM) As Double
                Dim SDmob(nsM) As Double, SDultmob(nsM) As Double
                For i = 0 To nsM
                    x(i) = Math.Sqrt((Me.X - Me.Xi(i)) ^ 2 + (Me.Z - Me.Zi(i)) ^ 2)
                    cumT(i) = Me.T(i, MyN)
                    cumTult(i) = Me.SFu(i, MyN)
                    SDmob(i) = Me.SFdistribute(i, MyN)
                    SDultmob(i) = Me.SFdistributeMOB(i, MyN)
                Next i
                Dim cr4 As New correlationControl.GraphCurve("Shear at node", Drawing.Color.Red, x, cumT)
                cr4.Symbol = ZedGraph.SymbolType.Diamond
                cr4.Width = 2
                gr.addCurve(cr4, True)

                Dim cr3 As New correlationControl.GraphCurve("Cumulative geotech resistance", Drawing.Color.Black, x, cumTult)
                cr3.Symbol = ZedGraph.SymbolType.Circle
                cr3.Width = 2
                gr.addCurve(cr3, True)

                ' The "ULT Mobilized" curve shows SFdistribute. The next curve shows
                ' SFdistributeMOB.
                Dim cr13 As New correlationControl.GraphCurve("ULT Mobilized force along nail", Drawing.Color.OrangeRed, x, SDmob)
                cr13.Symbol = ZedGraph.SymbolType.XCross
                cr13.Width = 2
                gr.addCurve(cr13, True)

                Dim cr14 As New correlationControl.GraphCurve("Mobilized force along nail", Drawing.Color.DarkGreen, x, SDultmob)
                cr14.Symbol = ZedGraph.SymbolType.Square
                cr14.Width = 2
                gr.addCurve(cr14, True)
                ' Axis titles, with unit suffixes from MyI, are set only on request, so existing
                ' titles survive later calls.
                If OptResetTitle Then
                    gr.XAxisTitle = "Position along nail "
                    gr.YAxisTitle = "Force "
                    gr.XAxisTitle = gr.XAxisTitle & " (" & MyI.UnitL & ")"
                    gr.YAxisTitle = gr.YAxisTitle & " (" & MyI.UnitF & ")"
                End If
                gr.showSelectorOnly(True)
                gr.CurveSelectorVisible = True
                gr.Enabled = True
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Wraps each nail's XML in one element named GENNAME with ID "List". Each nail is passed
        ''' its list position starting at 0. The wrapper is closed at the end, so the writer returns
        ''' to the depth it started at.
        ''' </summary>
        Public Shared Sub WriteToXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SoilNail), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim W1 As Integer = -1
            For Each B As SoilNail In L
                W1 = W1 + 1
                B.WriteToXML(w, W1)
            Next
            w.WriteEndElement()
        End Sub

    End Class

End Module
