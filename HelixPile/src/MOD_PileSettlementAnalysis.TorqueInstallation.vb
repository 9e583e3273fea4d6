' Computes a helical pile's installation torque from its geotechnical capacity, using one of three
' methods chosen by the analysis settings. Two methods divide a push capacity by a torque factor.
' That factor comes either from a stored profile keyed on helix diameter or from a closed-form
' diameter formula. For grouted shafts the push capacity comes from a helper that compares
' individual-plate and cylinder capacities; otherwise it is read from stored results. The third
' method adds up shaft, tip and plate torques directly from soil strength and vertical stress.
Imports HelixPile.MODprojectInfo.ProjectInformation
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_BearingCapacityFactors
Imports HelixPile.MOD_SoilLayering
Imports HelixPile.ModMain
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Sigma
Imports HelixPile.MOD_SoilAndStressProfileModifiers
Imports DeepEx
Imports HelixPile.ModRandom
Imports HelixPile.MOD_GeneralArithmetic
Imports HelixPile.MOD_SigmaCSV
Imports HelixPile.ModWinsorTrimming


Partial Module MOD_PileSettlementAnalysis

	Partial Public Class PileAnalysisCalculator

#Region "Torque Installation Calculations"

		''' <summary>
		''' A TorqueMethod outside 0–2 reaches End Function and returns 0, the Double default. A
		''' capacity mode other than 0 or 1 on an ungrouted shaft leaves the push capacity at 0, so
		''' the result is also 0.
		''' </summary>
		Public Function CalculateTorqueInstallation(ByRef MyN As Integer, ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef SP As StressPoint, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef RES As HelicalPileResults) As Double
			Dim Qt As Double = -1.0
			Dim Pusht As Double
			Select Case HA.TorqueMethod
				Case 0 'Default to Perko 2009
					If HP.ShaftIsGrouted Then
						Pusht = CapacityForTorqueInstallation(MyN, H, DS, SP, RES, HP, HA.TorqueMethodKt_CapacityMode)
					Else
						Select Case HA.TorqueMethodKt_CapacityMode
							Case 0
								Pusht = RES.PultGEO(MyN)
							Case 1
								Pusht = Math.Max(RES.FXcylinderGEO_ULT(MyN), RES.FXindividualPlate_ULT(MyN))
						End Select
					End If
					Qt = -1.0
					' The profile selected in the settings supplies a factor for the helix
					' diameter H.Dp, and torque is capacity divided by that factor.
					Qt = TorqueInstallationProfiles(HA.TorqueFactorProfile).ReturnTorqueInstallationFactor(H.Dp)
					Return Pusht / Qt
				Case 1 'Per APEGGA GDP 2012
					Return InstallationTorqueWithFrictionMethod(MyN, DS, SP, H, RES)
				Case 2 'Perko 2024
					Dim Pushh As Double
					If HP.ShaftIsGrouted Then
						Pushh = CapacityForTorqueInstallation(MyN, H, DS, SP, RES, HP, HA.TorqueMethodKt_CapacityMode)
					Else
						Select Case HA.TorqueMethodKt_CapacityMode
							Case 0
								Pushh = RES.PultGEO(MyN)
							Case 1
								Pushh = Math.Max(RES.FXcylinderGEO_ULT(MyN), RES.FXindividualPlate_ULT(MyN))
						End Select
					End If
					Dim KTh As Double = -1.0
					KTh = TorqueFactorPerko2024(H.Dp, DS.ProjectInfo)
					Return Pushh / KTh
			End Select
		End Function

		''' <summary>
		''' Builds two capacity estimates from the same MyN results and keeps the smaller one, or
		''' the larger one when TorqueCapMaxMode is 1.
		''' </summary>
		Public Function CapacityForTorqueInstallation(ByRef MyN As Integer, ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef SP As StressPoint, ByRef RES As HelicalPileResults, ByRef HP As Helical_Pile, ByVal TorqueCapMaxMode As Integer)
			' Clears the torque flag and the torque/depth data held in RES.
			RES.TorqueIsCalculated = False
			RES.Ztorque = Nothing
			RES.Zdepth = Nothing
			Dim _70pQs As Double = Return_ShaftForTorqueGEO(H, DS, SP)
			Dim _70u_SH As Double
			Dim _70U_PL As Double
			Dim _70PCk As Integer
			Dim _70e As Integer
			Dim FHF As Double

			For _70PCk = 0 To RES.MyPlates.GetUpperBound(0)
				_70U_PL += RES.MyPlates(_70PCk).CAPGEOULT(MyN)
			Next

			' Individual-plate estimate: every plate in MyPlates plus the tip plate plus shaft
			' friction over the whole stress-point length.
			FHF = _70U_PL + _70pQs + RES.MyTipPlate.CAPGEOULT(MyN)

			_70e = RES.MyPlates.GetUpperBound(0)
			' The shaft is counted only from node 0 down to the last plate in MyPlates. The
			' cylinder term covers the zone between the plates.
			Dim LL As Double = StressPointDistanceToHelicalPlate(0, RES.MyPlates(_70e), SP)
			_70u_SH = Return_ShaftForTorqueGEO(H, DS, SP, LL, HP)

			' Cylinder estimate: cylinder capacity plus the first plate, the limited shaft and the
			' tip plate.
			Dim FHi As Double = RES.FXcylinderGEO_ULT(MyN) + RES.MyPlates(0).CAPGEOULT(MyN) + _70u_SH + RES.MyTipPlate.CAPGEOULT(MyN)

			CapacityForTorqueInstallation = Math.Min(FHi, FHF)
			If TorqueCapMaxMode = 1 Then  'Full
				CapacityForTorqueInstallation = Math.Max(FHi, FHF)
			End If
		End Function

		Public Function TorqueFactorPerko2024(ByRef MyD As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
			Dim A As Double = MyD
			' For unit systems above 1, the diameter is scaled by ConvDX and then by 39.37007874
			' inches per metre before the formula is applied.
			If MyI.UnitSystem > 1 Then
				A *= MyI.ConvDX
				A *= 39.37007874015748
			End If
			' Example: A = 12 gives 0.94 × 2 + 0.67 = 2.55, while A = 24 gives 1.61, so larger
			' helices get a smaller factor.
			Return 0.94 * (24 / A) + 0.67
		End Function

		Public Function Return_ShaftForTorqueGEO(ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef SP As StressPoint) As Double
			Dim DT As Double = H.Dp * DS.ProjectInfo.ConvDX
                Dim MyTempForce As Double, MyTorqueForce As Double
                Dim _SHk As Integer
            For _SHk = 1 To SP.X.GetUpperBound(0)
                ' Trapezoidal rule over each node pair times the perimeter π·DT. For example, a
                ' segment of length 2 with end values 10 and 20 adds 2 × 15 × π·DT.
                MyTempForce = StressPointDistanceFromNodes(_SHk - 1, _SHk, SP) * (SP.tf_shaftForTorque(_SHk) + SP.tf_shaftForTorque(_SHk - 1)) * 0.5 * Math.PI * DT
                MyTorqueForce += MyTempForce
            Next
            Return MyTorqueForce
		End Function

		Public Function Return_ShaftForTorqueGEO(ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef SP As StressPoint, ByRef Llimit As Double, ByRef HP As Helical_Pile) As Double
			Dim DT As Double = H.Dp * DS.ProjectInfo.ConvDX
			Dim GroutAllLength As Boolean = True
			' Only a grouted shaft with a limited grout length takes the second branch.
			If HP.ShaftIsGrouted = True AndAlso HP.ShaftGroutLimitLength = True Then
				GroutAllLength = False
			End If

			Dim MyTempForce As Double, MyTorqueForce As Double
			Dim _SHk As Integer
			Dim last_diam As Double
                Dim current_diam As Double
                Dim _Index As Integer
			If GroutAllLength = True Then
				For _SHk = 1 To SP.X.GetUpperBound(0)
                    _Index = 0
                    ' The first node lying farther than Llimit from node 0 ends the sum. The
                    ' segment that crosses the limit is excluded whole, with no partial length.
                    If StressPointDistanceFromNodes(_Index, _SHk, SP) > Llimit Then Exit For

                    _Index = _SHk - 1
                    MyTempForce = StressPointDistanceFromNodes(_Index, _SHk, SP) * (SP.tf_shaftForTorque(_SHk) + SP.tf_shaftForTorque(_SHk - 1)) * 0.5
                    MyTorqueForce += MyTempForce
                Next
                ' The perimeter π·DT is applied once to the summed segment integrals.
                Return MyTorqueForce * DT * Math.PI
            Else
                last_diam = DT
                current_diam = DT
                For _SHk = 1 To SP.X.GetUpperBound(0)
                    _Index = 0
                    If StressPointDistanceFromNodes(_Index, _SHk, SP) > Llimit Then Exit For
                    _Index = _SHk - 1
                    ' The perimeter comes from the mean of the diameters at the two segment ends
                    ' times π.
                    MyTempForce = StressPointDistanceFromNodes(_Index, _SHk, SP) * (SP.tf_shaftForTorque(_SHk) + SP.tf_shaftForTorque(_SHk - 1)) * 0.5 * (current_diam + last_diam) * Math.PI / 2
                    last_diam = current_diam
                    MyTorqueForce += MyTempForce
                Next
                Return MyTorqueForce
            End If
        End Function

        Public Function InstallationTorqueWithFrictionMethod(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef SP As StressPoint, ByRef HA As Helical_Anchor, ByRef HRES As HelicalPileResults) As Double
            'Shaft Torque
            Dim UnitConvertX As Double = DS.ProjectInfo.ConvDX
            Dim Tqs As Double
            Dim ShaftTorque As Double
            Dim ShaftLen As Double, ShaftRadius As Double, ShaftArea As Double
            Dim _Si As Integer
            For _Si = 1 To SP.X.GetUpperBound(0)
                ShaftLen = StressPointDistanceFromNodes(_Si - 1, _Si, SP)
                ' Radius is half the mean of the shaft diameters at both nodes. Each segment's
                ' torque is length × mean unit friction × radius × perimeter.
                ShaftRadius = 0.5 * (SP.D_Shaft(_Si) + SP.D_Shaft(_Si - 1)) * UnitConvertX / 2
                ShaftArea = Math.PI
                ShaftArea *= 0.5 * (SP.D_Shaft(_Si) + SP.D_Shaft(_Si - 1))
                ShaftArea *= UnitConvertX
                ShaftTorque = ShaftLen * (SP.tf_shaftForTorque(_Si) + SP.tf_shaftForTorque(_Si - 1)) * 0.5 * ShaftRadius * ShaftArea
                Tqs += ShaftTorque
            Next
            'Plate 1 Torque
            Dim P1_Fr_Rad As Double = RAD(HRES.MyTipPlate.MySL(MyN).FR)
            Dim P1_Sui As Double = HRES.MyTipPlate.MySL(MyN).c * DS.ProjectInfo.ConvC
            Dim P1_PD As Double = HA.Dp * UnitConvertX
            ' Half of the full circle area of the tip plate diameter.
            Dim P1_Area As Double = Math.PI / 2 * Math.Pow(P1_PD, 2) / 4
            ' Tip friction torque is the tip plate capacity times a lever arm of D/6 times tan of
            ' the friction angle.
            Dim p1_Qf As Double = HRES.MyTipPlate.CAPGEOULT(MyN) * (P1_PD / 6) * Math.Tan(P1_Fr_Rad)
            Dim p1_Nc As Double = 9
            ' Cohesive tip torque uses a fixed Nc of 9 with the converted cohesion, the half area
            ' and the same D/6 arm.
            Dim p1_Qc As Double = p1_Nc * P1_Sui * P1_Area * (P1_PD / 6)

            Dim TorquePi As Double
            Dim TorqueThe3 As Double
            Dim Qcp, Qcx, Qfp, Qfx As Double
            Dim K_Kq As Double = 2.5
            ' The coefficient depends on the plate count: one plate gives 2.5, two give 1.75, and
            ' three or more give 1.25. For example, an upper bound of 2 means 3 plates, which
            ' falls to Case Else.
            Select Case HRES.MyPlates.GetUpperBound(0) + 1
                Case 1
                    K_Kq = 2.5
                Case 2
                    K_Kq = 1.75
                Case Else
                    K_Kq = 1.25
            End Select
            For _Si = 0 To HRES.MyPlates.GetUpperBound(0)
                Qcp = DS.ProjectInfo.ConvC * HRES.MyPlates(_Si).MySL(MyN).c * (Math.Pow(HRES.MyPlates(_Si).D * UnitConvertX, 3) - Math.Pow(P1_PD, 3)) / 6
                ' Both plate terms use (D³ − Dtip³)/6, so a plate equal in size to the tip plate
                ' contributes nothing. Friction uses tan of two-thirds of the friction angle.
                Qcx = HRES.MyPlates(_Si).V_SVE(MyN) * K_Kq * (Math.Tan(RAD(HRES.MyPlates(_Si).MySL(MyN).FR) * 2 / 3) * (Math.Pow(HRES.MyPlates(_Si).D * UnitConvertX, 3) - Math.Pow(P1_PD, 3))) / 6
                TorquePi += Qcp
                TorqueThe3 += Qcx
            Next

            Dim WhoIsNqsp As Double = 2
            Dim PsiC As Double = 100
            ' The 100 reference stress is given in unit system 2 and converted into the project's
            ' stress units for any other system.
            If Not DS.ProjectInfo.UnitSystem = 2 Then
                PsiC *= DetermineUnitConvertorStress(2, DS.ProjectInfo.UnitSystem)
            End If
            Dim DP_P As Double = HRES.MyPlates(0).D * UnitConvertX
            If HRES.MyPlates(0).MySL(MyN).c > 0 Then
                Dim PHIC As Double = Math.Min(0.21 + (0.26 * (PsiC / HRES.MyPlates(0).MySL(MyN).c)), 1)
                ' The cohesion multiplier grows linearly with cohesion relative to the reference
                ' stress. The term stays 0 when the first plate's cohesion is not positive.
                Dim PHIQS As Double = 1 + (HRES.MyPlates(0).MySL(MyN).c * DS.ProjectInfo.ConvC / PsiC)
                Qfp = (1 / 12) * PHIQS * WhoIsNqsp * p1_Nc * DS.ProjectInfo.ConvC * HRES.MyPlates(0).MySL(MyN).c * (DP_P - P1_PD) * (2 * DP_P - P1_PD) * HRES.MyPlates(0).T * UnitConvertX
            End If
            If HRES.MyPlates(0).MySL(MyN).FR > 0 Then
                ' Friction angle is taken in degrees here, so 30° gives 1.8. The term stays 0 when
                ' the friction angle is not positive.
                Dim PHIQ As Double = 0.06 * HRES.MyPlates(0).MySL(MyN).FR
                Dim Nq As Double = BearingCapacityFactors.Vesic_Nq(RAD(HRES.MyPlates(0).MySL(MyN).FR))
                Qfx = (1 / 12) * PHIQ * WhoIsNqsp * Nq * HRES.MyPlates(0).V_SVE(MyN) * (DP_P - P1_PD) * (2 * DP_P - P1_PD) * HRES.MyPlates(0).T * UnitConvertX
            End If
            ' Total torque is the sum of the tip, plate, shaft and first-plate edge terms.
            InstallationTorqueWithFrictionMethod = p1_Qc + p1_Qf + (TorquePi + TorqueThe3) + Tqs + (Qfp + Qfx)
        End Function


#End Region

	End Class

End Module
