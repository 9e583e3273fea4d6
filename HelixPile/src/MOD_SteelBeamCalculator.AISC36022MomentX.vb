' Computes the nominal X-X bending strength of a steel beam section and returns the factored value
' in k-ft, choosing formulas from the section's Type and the slenderness of its flange and web.
' For each step it appends a report row to MyXML.MyRow and records the governing equation label in
' MyEQ. Each limit state that is checked lowers the running result with Math.Min or a guarded
' assignment, so the order of checks only decides which label is kept. Every branch ends at label
' L0, where the resistance factor MyC.RbX is applied and inches are converted to feet.
Imports OpenTK.Graphics
Imports ZedGraph
Partial Module MOD_SteelBeamCalculator
	Partial Public Class SteelBeamCalculator

		''' <summary>
		''' MyS supplies the geometry and material, MyB supplies the unbraced length Lb (in feet)
		''' and Cb, and MyC supplies RbX. MyEQ and MyXML are outputs written through ByRef. Lengths
		''' are in inches, except that Lp, Lr and Lb are compared in feet. Stresses are in ksi and
		''' moments are in k-in until the final line. If a Type matches no branch, the function's
		''' implicit return value keeps its default of 0 until the final scaling.
		''' </summary>
		Public Function MuX_AISC_360_22(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyXML As MyXML_Result) As Double
			Dim FlPb As Double
			Dim rts As Double
			Dim LrX As Double
			Dim LpX As Double
			Dim FLX As Double
			Dim MnXX As Double
			Dim MpXX As Double
			Dim MyStr As String
			Dim LamdaF As Double
			Dim LamdaPF As Double
			Dim LamdaRF As Double
			Dim LamdaW As Double
			Dim LamdaPW As Double
			Dim LamdaRW As Double

			Dim BCaseXX As Integer = 0
			Dim BCaseF As Integer = 0
			Dim MyYY As Double
			Dim MnF As Double
			Dim MnW As Double
			Dim OMEGA_W As Double
			Dim FcrX As Double
			Dim KC As Double
			Dim BFCorrectedY As Double
			Dim AwHalfR As Double
			Dim rpw As Double
			Dim rt As Double
			Dim LTBFCR As Double
			' Mp = Zxx·Fy and My = Sxx·Fy are the upper bounds that the later branches interpolate
			' from or clamp to. For example, Zxx = 20 in³ and Fy = 50 ksi give Mp = 1000 k-in.
			MpXX = MyS.Zxx * MyS.Fy
			MyYY = MyS.Sxx * MyS.Fy
			MyStr = "Plastic moment capacity in X-X Mp.x= Zxx x Fy= " & Math.Round(MpXX, 2) & "k-in"
			' Each row is markup built by string concatenation, with the text placed inside a
			' single-quoted v attribute. Rows are printed in the order they are added, so the
			' order of Add calls is the order of the report.
			MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
			MyStr = "Yield moment capacity in X-X My.x= Sxx x Fy= " & Math.Round(MyYY, 2) & "k-in"
			MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
			' This branch handles I-type shapes. The flange ratio halves bf unless Type is 3. With
			' bf = 8 and tf = 0.5 this gives 8 for Type 0 and 16 for Type 3.
			If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Then
				Dim FlangeC As Double = 0.5
				If MyS.Type = 3 Then
					FlangeC = 1.0
				End If
				BFCorrectedY = (FlangeC * MyS.bf) / MyS.tf
				' Rolled shapes use λr = 1.0√(E/Fy). Welded or custom shapes use the reduced
				' 0.95√(kc·E/Fy) limit.
				If MyS.IsWelded = False And MyS.IsCustom = False Then
					LamdaPF = 0.38 * ((MyS.E / MyS.Fy) ^ 0.5)
					LamdaRF = 1.0 * ((MyS.E / MyS.Fy) ^ 0.5)
					MyStr = GREEK_Lamda & "f= " & Math.Round(FlangeC, 3) & "bf/tf= " & Math.Round(BFCorrectedY, 2)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = GREEK_Lamda & "p= 0.38(E/Fy)^0.5= " & Math.Round(LamdaPF, 2)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = GREEK_Lamda & "r= 1.0(E/Fy)^0.5= " & Math.Round(LamdaRF, 2)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
				Else
					' Kc depends only on T/tw. With T/tw = 100, Kc = 4/10 = 0.4, which is inside
					' the clamp. With T/tw = 16 the raw value is 1.0, and the clamp reduces it to
					' 0.76.
					KC = 4.0 / Math.Sqrt(MyS.T / MyS.tw)
					KC = Math.Min(Math.Max(KC, 0.35), 0.76)
					MyStr = "Kc = 4/ (T/tw)^0.5= " & Math.Round(KC, 3) & ", but must be greater than 0.35 and smaller than 0.76"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					LamdaPF = 0.38 * ((MyS.E / MyS.Fy) ^ 0.5)
					LamdaRF = 0.95 * ((KC * MyS.E / MyS.Fy) ^ 0.5)
					MyStr = GREEK_Lamda & "f= " & Math.Round(FlangeC, 3) & "bf/tf= " & Math.Round(BFCorrectedY, 2)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = GREEK_Lamda & "p= 0.38(E/Fy)^0.5= " & Math.Round(LamdaPF, 2)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = GREEK_Lamda & "r= 0.95(Kc E/Fy)^0.5= " & Math.Round(LamdaRF, 2)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
				End If


				' The three-way test gives BCaseF = 0, 1 or 2, and every later branch selects on
				' that value. With E = 29000 and Fy = 50, √(E/Fy) ≈ 24.08, so for a rolled shape
				' λp ≈ 9.15 and λr ≈ 24.08. A ratio of 12 is then non-compact.
				If BFCorrectedY > LamdaPF And BFCorrectedY <= LamdaRF Then
					BCaseF = 1
					MyStr = "Flange is non-compact, " & GREEK_Lamda & "f, between " & GREEK_Lamda & "p and " & GREEK_Lamda & "r"
				ElseIf BFCorrectedY > LamdaRF Then
					BCaseF = 2
					MyStr = "Flange is slender, " & GREEK_Lamda & "f, greater than " & GREEK_Lamda & "r"
				Else
					MyStr = "Flange is compact, " & GREEK_Lamda & "f, smaller equal than " & GREEK_Lamda & "p"
				End If
				MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
				' Web slenderness uses T/tw against 3.76√(E/Fy) and 5.7√(E/Fy), which are about
				' 90.6 and 137.3 for E/Fy = 580. BCaseXX then picks section F2/F3, F4 or F5 below.
				LamdaW = MyS.T / MyS.tw
				LamdaPW = 3.76 * Math.Sqrt(MyS.E / MyS.Fy)
				LamdaRW = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)

				If LamdaW > LamdaPW And LamdaW <= LamdaRW Then
					BCaseXX = 1
					MyStr = "Web is non-compact."
				ElseIf LamdaW > LamdaRW Then
					BCaseXX = 2
					MyStr = "Web is slender."
				Else
					MyStr = "Web is compact."
				End If
				MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
				' ho = D − tf is used by the Lr and Fcr formulas of F2 and F4.
				Dim ho As Double = MyS.D - MyS.tf
				' BCaseF is always 0, 1 or 2, so this block runs for every compact web. The flange
				' class only matters after the Lb ≤ Lp test.
				If BCaseXX = 0 And BCaseF >= 0 Then
					'Section F2 applies doubly symmetric compact I -Shaped members and channels
					MyStr = "Section F2 applies: Doubly symmetric compact I-Shaped members and channels with compact webs."
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = "Examine lateral torsional buckling."
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' Lp is computed in inches and then divided by 12, so that it can be compared
					' with Lb in feet. For example, ry = 2 in with √(E/Fy) = 24.08 gives 84.8 in,
					' which is 7.06 ft.
					LpX = 1.76 * MyS.rY * Math.Sqrt(MyS.E / MyS.Fy)
					LpX = LpX * (1 / 12)
					MyXML.MyRow.Add("<row><c><x v='L'/><s v='p'/><x v='= 1.76 r'/><s v='y'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v=' = " & Math.Round(LpX, 2) & "ft'/></c></row>")
					' When Lb ≤ Lp the result is Mp.
					If MyB.Lb <= LpX Then
						MuX_AISC_360_22 = MpXX
						MyEQ = "AISC 360-22: F2-1"
						MyStr = "Lb is smaller than Lp, lateral torsional buckling is not applicable."
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						MyStr = "Mnx= Mpx= " & Math.Round(MuX_AISC_360_22, 2) & "k-in"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						' Only a compact flange leaves here. For a non-compact or slender flange,
						' execution continues through the Lr computation and into the F3 block,
						' which still needs the F2 result as its starting minimum.
						If BCaseF = 0 Then GoTo L0
					End If
					'RTS
					rts = Math.Sqrt(Math.Sqrt(MyS.Iyy * MyS.Cw) / MyS.Sxx)
					MyStr = "rts= (Iyy x Cw)^0.25/Sxx^0.5=" & Math.Round(rts, 3) & ", Eq. F2-7"
					MyXML.MyRow.Add("<row><c><x v='r'/><s v='ts'/><e v='2'/><x v='='/></c><f v='2'><n><x v='(I'/><s v='yy'/><x v=' C'/><s v='w'/><x v=')'/></n><d><x v='S'/><s v='xx'/></d></f><c><x v=' = " & Math.Round(rts ^ 2, 2) & ", Eq. F2-7'/></c></row>")

					MyXML.MyRow.Add("<row><c><x v='r'/><s v='ts'/><x v='= " & Math.Round(rts, 2) & "'/></c></row>")
					' Co stays 1 for every Type except 3. For Type 3 it becomes 0.5·ho·√(Iyy/Cw),
					' and it scales J in both Lr and Fcr.
					Dim Co As Double = 1
					If MyS.Type = 3 Then
						Co = ho * 0.5 * Math.Sqrt(MyS.Iyy / MyS.Cw)
						MyStr = "Co= 0.5 Ho (Iyy/Cw)^0.5, Eq. F2-8B"
						MyXML.MyRow.Add("<row><c><x v='c'/><x v='= 0.5 h'/><s v='o'/></c><f v='1'><n><x v='I'/><s v='xx'/></n><d><x v='C'/><s v='w'/></d></f><c><x v=' = " & Math.Round(Co, 2) & ", Eq. F2-8b'/></c></row>")
					Else
						MyStr = "c= 1, Eq. F2-8A"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					End If
					' The bracketed term of Lr is built in two stages. The first line forms 1 +
					' 6.76(0.7·Fy·Sxx·ho/(E·J·Co))², and the second line takes √(1 + √ of that).
					FlPb = 1 + 6.76 * ((0.7 * MyS.Fy * MyS.Sxx * ho) / (MyS.E * MyS.J * Co)) ^ 2
					FlPb = Math.Sqrt(1 + Math.Sqrt(FlPb))
					LrX = 1.95 * rts * (MyS.E / (0.7 * MyS.Fy)) * Math.Sqrt((MyS.J * Co) / (MyS.Sxx * ho)) * FlPb

					' Lr is converted from inches to feet, to match Lp and Lb.
					LrX = LrX * (1 / 12)
					MyXML.MyRow.Add("<row><c><x v='L'/><s v='r'/><x v='= 1.95 r'/><s v='ts'/></c><f v='0'><n><x v='E'/><s v='steel'/></n><d><x v='0.7 F'/><s v='y'/></d></f><f v='1'><n><x v='        J c'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='[1+(1+6.76'/></c><f v='0'><n><x v='0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></n><d><x v='E'/><s v='steel'/><x v='J c'/></d></f><c><x v=')'/><e v='0.5'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(LrX, 2) & "ft, Eq. F2-6'/></c></row>")

					' This is linear interpolation from Mp down to 0.7·Fy·Sxx, scaled by Cb. For
					' example, Mp = 1000, 0.7·Fy·Sxx = 600, Lp = 7, Lr = 21 and Lb = 14 give 1000
					' − 400·0.5 = 800, times Cb. When Lb ≤ Lp, neither branch runs and the Mp set
					' earlier is kept.
					If MyB.Lb > LpX And MyB.Lb <= LrX Then
						MyStr = "Lb is greater than Lp and smaller than Lr, Eq. F2-2 applies."
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						MuX_AISC_360_22 = MyB.Cb * (MpXX - ((MpXX - 0.7 * MyS.Fy * MyS.Sxx) * ((MyB.Lb - LpX) / (LrX - LpX))))
						MyXML.MyRow.Add("<row><c><x v='M'/><s v='n'/><x v='= Cb [M'/><s v='p'/><x v=' - (M'/><s v='p'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='L'/><s v='b'/><x v=' - L'/><s v='p'/></n><d><x v='L'/><s v='r'/><x v='- L'/><s v='p'/></d></f><c><x v=']= " & Math.Round(MuX_AISC_360_22, 2) & "k-in, Eq. F2-2'/></c></row>")

						MyEQ = "AISC 360-22: F2-2,  Lp<Lb<=Lr"

					ElseIf MyB.Lb > LrX Then
						MyStr = "Lb is greater than Lr, Eq. F2-4 applies."
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						' Lb·12 turns feet back into inches, so that Lb/rts is dimensionless
						' before it is squared.
						FcrX = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rts) ^ 2 * Math.Sqrt(1 + 0.078 * MyS.J * Co / (MyS.Sxx * ho) * (MyB.Lb * 12 / rts) ^ 2)

						MyXML.MyRow.Add("<row><c><x v='F'/><s v='cr'/><x v='='/></c><f v='0'><n><x v='C'/><s v='b'/><x v='" & GREEK_PI & "'/><e v='2'/><x v='E'/></n><d><x v='(L'/><s v='b'/><x v='/r'/><s v='ts'/><x v=')'/><e v='2'/></d></f><c><x v='[1 + 0.078'/></c><f v='0'><n><x v='J c'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='('/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='ts'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(FcrX, 2) & "ksi, Eq. F2-4'/></c></row>")
						MuX_AISC_360_22 = FcrX * MyS.Sxx
						MyXML.MyRow.Add("<row><c><x v='M'/><s v='n'/><x v='= F'/><s v='cr'/><x v='S'/><s v='xx'/></c><c><x v='= " & Math.Round(MuX_AISC_360_22, 2) & "k-in, Eq. F2-3'/></c></row>")

						MyEQ = "AISC 360-22: F2-4, Lb>Lr"
					End If
					' Cb can push either formula above Mp. This clamp keeps the lateral-torsional
					' result at or below the plastic moment.
					MuX_AISC_360_22 = Math.Min(MuX_AISC_360_22, MpXX)
					MyXML.MyRow.Add("<row><c><x v='However M'/><s v='nx'/><x v=' must be  smaller than M'/><s v='p'/><x v=', thus '/><x v=' M'/><s v='nx'/></c><c><x v='= " & Math.Round(MuX_AISC_360_22, 2) & "k-in'/></c></row>")

				End If
				' END OF SECTION F2
				If BCaseXX = 0 And BCaseF >= 1 Then
					'Start of section F3 compact web with nocompact or slander flnges
					MyStr = "Examine compression flange local buckling per section F3 for compact web and non-compact or slender flanges."

					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' The flange ratio computed earlier is reused as λ, so for Type 3 the value is
					' bf/tf even though the row's label shows bf/(2 tf).
					LamdaF = BFCorrectedY
					MyStr = GREEK_Lamda & "= bf/(2 tf)= " & Math.Round(LamdaF, 2)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='2 t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(LamdaF, 3) & "'/>"
					MyXML.MyRow.Add("<row><c>" & MyStr & "</c></row>")
					Select Case BCaseF
						Case 1
							' Equation F3-1 interpolates linearly between Mp at λp and 0.7·Fy·Sxx
							' at λr, using the flange ratio in place of length. For example, λ =
							' 12, λp = 9.15 and λr = 24.08 give a fraction of 0.19.
							MnF = (MpXX - ((MpXX - 0.7 * MyS.Fy * MyS.Sxx) * ((LamdaF - LamdaPF) / (LamdaRF - LamdaPF))))
							MyStr = "Non-compact flange, EQ. F3-1 applies."
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							MyStr = "Mn2=  Mpx - (Mpx - 0.7 Fy Sxx)  (" & GREEK_Lamda & " - " & GREEK_Lamda & "pf/(" & GREEK_Lamda & "rf - " & GREEK_Lamda & "pf)= " & Math.Round(MnF, 2) & "k-in,  EQ. F3-1"
							MyXML.MyRow.Add("<row><c><x v='M'/><s v='n2'/><x v='= [M'/><s v='p'/><x v=' - (M'/><s v='p'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='pf'/></n><d><x v='" & GREEK_Lamda & "'/><s v='rf'/><x v='- " & GREEK_Lamda & "'/><s v='pf'/></d></f><c><x v=']= " & Math.Round(MnF, 2) & "k-in, Eq. F3-1'/></c></row>")
							MyEQ = "AISC 360-22: F3-1"
						Case 2
							MyStr = "Flange is slender, EQ. F3-2 applies."
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							' Kc is recomputed and clamped to the range 0.36–0.76 before the
							' slender-flange formula divides by λ².
							KC = 4.0 / Math.Sqrt(MyS.T / MyS.tw)
							MyXML.MyRow.Add("<row><c><x v='k'/><s v='c'/><x v='= '/></c><f v='0'><n><x v='4'/></n><d><x v='(h'/><x v='t'/><s v='w'/><x v=')'/><e v='0.5'/></d></f><c><x v='= " & Math.Round(KC, 3) & ", but greater than 0.36 and smaller than 0.76'/></c></row>")
							KC = Math.Max(KC, 0.36)
							KC = Math.Min(KC, 0.76)
							MyXML.MyRow.Add("<row><c><x v='k'/><s v='c'/></c><c><x v='= " & Math.Round(KC, 3) & "'/></c></row>")
							MnF = 0.9 * MyS.E * KC * MyS.Sxx / (LamdaF ^ 2)
							MyXML.MyRow.Add("<row><c><x v='M'/><s v='n2'/><x v='='/></c><f v='0'><n><x v='0.9 E '/><x v='k'/><s v='c'/><x v='S'/><s v='xx'/></n><d><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v='= " & Math.Round(MnF, 2) & "k-in, Eq. F3-2'/></c></row>")
							MyEQ = "AISC 360-22: F3-2"
					End Select
					' The flange strength is compared with the lateral-torsional value left by the
					' F2 block. Whichever is smaller becomes the result.
					MuX_AISC_360_22 = Math.Min(MuX_AISC_360_22, MnF)
					MyXML.MyRow.Add("<row><c><x v='However M'/><s v='nx'/><x v=' must be  smaller than M'/><s v='p'/><x v=', thus '/><x v=' M'/><s v='nx'/></c><c><x v='= " & Math.Round(MuX_AISC_360_22, 2) & "k-in'/></c></row>")
					MyEQ = MyEQ & ", Lateral torsional also examined according to F2"
					' This jumps straight to the final factoring and skips every remaining block.
					GoTo L0
				End If
				If BCaseXX = 1 And BCaseF >= 0 Then
					'F4  section for non compact webs
					MyStr = "Non-compact webs, examine compression flange yielding according to section F4"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					Dim RPC As Double = 1
					' m is compared with 0.23 to choose how Rpc is computed. It stays 1 when m ≤
					' 0.23.
					Dim mFactorF4 As Double = MOD_SteelBeams.RectIxx(MyS.tf, MyS.bf) / MyS.Iyy
					MyStr = "m= Iyc/Iyy = " & Math.Round(mFactorF4, 3)
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

					If mFactorF4 > 0.23 Then
						MyXML.MyRow.Add("<row><c><x v='Ratio exceeds 0.23 use F4-9a or F4-9b'/></c></row>")
						If MyS.T / MyS.tw > LamdaPW Then

							' Equation F4-9b interpolates Rpc between Mp/My at λpw and 1 at λrw.
							' For example, Mp/My = 1.12, λw = 110, λpw = 90.6 and λrw = 137.3 give
							' 1.12 − 0.12·0.415 ≈ 1.07.
							RPC = MpXX / MyYY - (MpXX / MyYY - 1) * (LamdaW - LamdaPW) / (LamdaRW - LamdaPW)
							MyStr = "Rpc = [Mp / Myc - (Mp / Myc - 1) * (" & GREEK_Lamda & "- " & GREEK_Lamda & "pw)/(" & GREEK_Lamda & "rw - " & GREEK_Lamda & "pw)]= " & Math.Round(RPC, 3) & " Eq. F4-9b"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							MyXML.MyRow.Add("<row><c><x v='R'/><s v='pc'/><x v='='/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='-('/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='-1)('/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=')= " & Math.Round(RPC, 2) & " Eq. F4-9b'/></c></row>")

							' Rpc is capped at Mp/My, so Rpc·Fy·Sxx can never exceed Mp.
							RPC = Math.Min(RPC, MpXX / MyYY)
							MyStr = "Rpc must be smaller than Mp/Myc= " & Math.Round(MpXX / MyYY, 3) & ", Rpc= " & Math.Round(RPC, 3)

							MyXML.MyRow.Add("<row><c><x v='R'/><s v='pc'/><x v=' must be smaller than '/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v=')= " & Math.Round(RPC, 2) & " Eq. F4-9b'/></c></row>")
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

						Else
							' With a web ratio at or below λpw, Rpc takes its full value Mp/My.
							RPC = MpXX / MyYY
							MyStr = "Rpc= Mp/My.x = " & Math.Round(RPC, 3) & " EQ. F4-9a for hc/tw smaller than " & GREEK_Lamda & "pweb"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							MyXML.MyRow.Add("<row><c><x v='R'/><s v='pc'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='= " & Math.Round(RPC, 2) & " Eq. F4-9a'/></c></row>")

						End If
					Else
						MyStr = "Rpc= 1 because m is smaller than 0.23 Eq. F4-10"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					End If

					' Compression-flange yielding sets the starting value. The lateral-torsional
					' and flange-buckling checks that follow can only lower it.
					MuX_AISC_360_22 = RPC * MyS.Fy * MyS.Sxx
					MyEQ = "AISC 360-22: F4-1"
					MyStr = "Mnx= Rpc x Fy x Sxx= " & Math.Round(MuX_AISC_360_22, 2) & "k-in, Eq. F4-1"
					MyXML.MyRow.Add("<row><c><x v='M'/><s v='n'/><x v='= R'/><s v='pc'/></c><x v=' F'/><s v='y'/><x v=' S'/><s v='xx'/><c><x v='= " & Math.Round(MuX_AISC_360_22, 2) & "k-in, Eq. F4-1'/></c></row>")
					MyStr = "Examine lateral torsional buckling"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' FL is fixed at 0.7·Fy. It is used both as the lower end of the Lb
					' interpolation and as the lower end of the flange interpolation.
					FLX = 0.7 * MyS.Fy
					MyStr = "FL= 0.7 Fy= " & Math.Round(FLX, 2) & "ksi, EQ. F4-6a"
					MyXML.MyRow.Add("<row><c><x v='F'/><s v='L'/><x v='= 0.7'/></c><x v=' F'/><s v='y'/><c><x v='= " & Math.Round(FLX, 2) & "ksi, Eq. F4-6a'/></c></row>")
					' aw is the web area T·tw divided by half of the remaining area. For example,
					' T = 20, tw = 0.3 and A = 16 give 6/5 = 1.2. This value feeds rt.
					Dim AwHalf As Double = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
					MyStr = Mod_Math.GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(AwHalf, 3) & " approximated."
					MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_ALPHA & "'/><s v='w'/><x v='= '/></c><f v='0'><n><x v='T x t'/><s v='w'/></n><d><x v='0.5 (A - T x t'/><s v='w'/><x v=')'/></d></f><c><x v='= " & Math.Round(AwHalf, 3) & " Eq. F4-12'/></c></row>")
					' With bf = 8 and aw = 1.2, rt = 8/√14.4 ≈ 2.11 in.
					rt = MyS.bf / Math.Sqrt(12 * (1 + AwHalf / 6))


					MyXML.MyRow.Add("<row><c><x v='R'/><s v='t'/><x v='= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='[12 (1 + " & Mod_Math.GREEK_ALPHA & "'/><s v='w'/><x v='/6)]'/><e v='0.5'/></d></f><c><x v='= " & Math.Round(rt, 3) & "in, Eq. F4-11'/></c></row>")


					' Lp uses rt and 1.1 in place of ry and 1.76, and it is converted to feet like
					' the F2 value.
					LpX = 1.1 * rt * Math.Sqrt(MyS.E / MyS.Fy)
					LpX = LpX * (1 / 12)
					MyXML.MyRow.Add("<row><c><x v='L'/><s v='p'/><x v='= 1.1 R'/><s v='t'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v='= " & Math.Round(LpX, 3) & "ft, Eq. F4-7'/></c></row>")

					' The Lr term here has the same shape as in F2, but it uses FL and J without
					' Co.
					FlPb = 1 + 6.76 * (FLX * MyS.Sxx * ho / (MyS.E * MyS.J)) ^ 2
					FlPb = Math.Sqrt(1 + Math.Sqrt(FlPb))

					LrX = 1.95 * rt * (MyS.E / FLX) * Math.Sqrt(MyS.J / (MyS.Sxx * ho)) * FlPb
					LrX = LrX * (1 / 12)

					MyXML.MyRow.Add("<row><c><x v='L'/><s v='r'/><x v='= 1.95 R'/><s v='t'/></c><f v='0'><n><x v='E'/><s v='steel'/></n><d><x v='0.7 F'/><s v='L'/></d></f><f v='1'><n><x v='          J'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='[1+(1+6.76('/></c><f v='0'><n><x v='F'/><s v='L'/><x v=' S'/><s v='xx'/><x v='h'/><s v='o'/></n><d><x v='E'/><s v='steel'/><x v='J'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=')'/><e v='0.5'/></c><c><x v=']'/><e v='0.5'/></c><c><x v='= " & Math.Round(LrX, 3) & "ft, Eq. F4-8'/></c></row>")

					' When Lb ≤ Lp, neither branch runs and the flange-yielding value from above
					' stands.
					If MyB.Lb > LpX And MyB.Lb <= LrX Then
						MyStr = "Case b) Lb greater than Lp, and smaller than Lr, Eq. F4-2 applies"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						' This interpolates from Rpc·My down to FL·Sxx over the Lp–Lr range,
						' scaled by Cb. Unlike F2, it has no clamp after the Cb scaling, and the
						' smaller value is then kept.
						MnXX = MyB.Cb * (RPC * MyYY - ((RPC * MyYY - FLX * MyS.Sxx) * (MyB.Lb - LpX) / (LrX - LpX)))
						MyStr = "Mn2= Cb (Rpc x Myc - (Rpc x Myc - FL x Sxx) x (Lb - Lp)/(Lr - Lp))= " & Math.Round(MnXX, 2) & "ksi, Eq. F4-2"
						MyXML.MyRow.Add("<row><c><x v='M'/><s v='n2'/><x v='= Cb [R'/><s v='pc'/><x v='M'/><s v='yc'/><x v=' - (R'/><s v='pc'/><x v=' M'/><s v='yc'/><x v=' - F'/><s v='L'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='L'/><s v='b'/><x v=' - L'/><s v='p'/></n><d><x v='L'/><s v='r'/><x v='- L'/><s v='p'/></d></f><c><x v=']= " & Math.Round(MnXX, 2) & "k-in, Eq. F4-2'/></c></row>")
						' MyEQ changes only when the new value is lower than the current one, so
						' the label always names the limit state that governs.
						If MnXX < MuX_AISC_360_22 Then
							MyEQ = "AISC 360-22: EQ. F4-2"
						End If
						MuX_AISC_360_22 = Math.Min(MnXX, MuX_AISC_360_22)

						MyStr = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(MuX_AISC_360_22, 2) & "ksi "
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

					ElseIf MyB.Lb > LrX Then
						MyStr = "Case c) Lb greater than Lr, Eq. F4-4 applies"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						Dim J_AISC_360_10 As Double = MyS.J
						' When m ≤ 0.23, J is set to zero. The square-root term in Fcr then
						' becomes 1, and Fcr reduces to Cb·π²·E/(Lb/rt)².
						If mFactorF4 <= 0.23 Then
							J_AISC_360_10 = 0
							MyStr = "Iyc/Iy smaller equal to 0.23 use J=0 in Eq. F4-5"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						End If
						FcrX = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rt) ^ 2 * Math.Sqrt(1 + 0.078 * J_AISC_360_10 / (MyS.Sxx * ho) * (MyB.Lb * 12 / rt) ^ 2)
						MyXML.MyRow.Add("<row><c><x v='F'/><s v='cr'/><x v='='/></c><f v='0'><n><x v='C'/><s v='b'/><x v='" & GREEK_PI & "'/><e v='2'/><x v='E'/></n><d><x v='(L'/><s v='b'/><x v='/r'/><s v='t'/><x v=')'/><e v='2'/></d></f><c><x v='[1 + 0.078'/></c><f v='0'><n><x v='J'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='('/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='t'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(FcrX, 2) & "ksi, Eq. F4-5'/></c></row>")

						MnXX = FcrX * MyS.Sxx
						MyXML.MyRow.Add("<row><c><x v='M'/><s v='n2'/><x v='= F'/><s v='cr'/><x v='S'/><s v='xx'/></c><c><x v='= " & Math.Round(MnXX, 2) & "k-in, Eq. F4-4'/></c></row>")

						If MnXX < MuX_AISC_360_22 Then
							MyEQ = "AISC 360-22: EQ. F4-4"
						End If
						MuX_AISC_360_22 = Math.Min(MnXX, MuX_AISC_360_22)
						MyStr = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(MuX_AISC_360_22, 2) & "ksi "
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

					End If
					'END OF LATERAL TORSIONAL BUCKLING
					MyStr = "Examine compression flange local buckling"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' Flange local buckling reuses BFCorrectedY, λp and λr from the
					' classification, and Rpc and FL from above. A compact flange adds only a
					' report row.
					If BCaseF = 1 Then 'FLANGE is non-compact
						MyStr = "Flange is non-compact, examine equation F4-13"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						' This interpolates from Rpc·My at λp down to FL·Sxx at λr, using the
						' flange ratio.
						MnF = RPC * MyYY - ((RPC * MyYY - FLX * MyS.Sxx) * (BFCorrectedY - LamdaPF) / (LamdaRF - LamdaPF))
						MyXML.MyRow.Add("<row><c><x v='M'/><s v='n3'/><x v='= R'/><s v='pc'/><x v='M'/><s v='yc'/><x v=' - (R'/><s v='pc'/><x v=' M'/><s v='yc'/><x v=' - F'/><s v='L'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v='= " & Math.Round(MnF, 2) & "k-in, Eq. F4-12'/></c></row>")
						If MnF < MuX_AISC_360_22 Then
							MyEQ = "AISC 360-22: EQ. F4-13"
						End If
						MuX_AISC_360_22 = Math.Min(MuX_AISC_360_22, MnF)
						MyStr = "Mnx= minimum from Mn and Mn3 = " & Math.Round(MuX_AISC_360_22, 2) & "k-in"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					ElseIf BCaseF = 2 Then
						'FLANGE SLENDER
						MyStr = "Compression flange local for slender flange, examine Eq. F4-14"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						' Kc is recomputed here from T/tw and clamped to the range 0.35–0.76.
						KC = 4.0 / Math.Sqrt(MyS.T / MyS.tw)
						MyStr = "Kc = 4/ (T/tw)^0.5= " & Math.Round(KC, 3) & ", but must be greater than 0.35 and smaller than 0.76"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						KC = Math.Max(0.35, KC)
						KC = Math.Min(KC, 0.76)
						MyStr = "Kc = " & Math.Round(KC, 3)
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						' The slender-flange strength 0.9·E·Sxx·Kc/λ² falls with the square of the
						' flange ratio. Doubling the ratio cuts the strength to a quarter.
						MnF = 0.9 * MyS.E * MyS.Sxx * KC / (BFCorrectedY ^ 2)
						MyStr = "Mn3= 0.9 E Sxx Kc/" & GREEK_Lamda & "^2= " & Math.Round(MnF, 2) & "k-in, Eq. F4-13"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						If MnF < MuX_AISC_360_22 Then
							MyEQ = "AISC 360-22: EQ. F4-14"
						End If
						MuX_AISC_360_22 = Math.Min(MuX_AISC_360_22, MnF)
						MyStr = "Mnx= minimum from Mn and Mn3 = " & Math.Round(MuX_AISC_360_22, 2) & "k-in"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					Else
						MyStr = "Compression flange local buckling does not apply for compact flanges."
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

					End If
				End If
				' A slender web (BCaseXX = 2) leads to the F5 checks: compression-flange yielding
				' first, then lateral-torsional buckling, then flange local buckling. Each check
				' can only lower the result.
				If BCaseXX >= 2 And BCaseF >= 0 Then
					MyStr = "Section has slender web sections, examine loading according to Section F5"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = "Examine compression flange yielding first."
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' aw is the same ratio as in F4, and rt is computed before the cap at 10 is
					' applied on the following lines. Only rpg uses the capped value.
					AwHalfR = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
					rt = MyS.bf / Math.Sqrt(12 * (1 + AwHalfR / 6))
					MyStr = Mod_Math.GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(AwHalfR, 3) & " approximated."
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					AwHalfR = Math.Min(AwHalfR, 10)
					MyStr = Mod_Math.GREEK_ALPHA & "w must be smaller than 10, " & Mod_Math.GREEK_ALPHA & "w= " & Math.Round(AwHalfR, 3) & " EQ. F4-12"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyStr = "Rt= bf/[12 (1 + " & Mod_Math.GREEK_ALPHA & "w/6)]^0.5 = " & Math.Round(rt, 3) & "Eq. F4-11"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' rpg reduces strength in proportion to how far T/tw exceeds 5.7√(E/Fy). For
					' example, aw = 1.2, T/tw = 160 and 5.7√(E/Fy) = 137.3 give 1 −
					' (1.2/1560)·22.7 ≈ 0.982.
					rpw = 1.0 - (AwHalfR / (1200 + 300 * AwHalfR)) * ((MyS.T / MyS.tw) - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
					MyStr = "rpg= 1 - " & Mod_Math.GREEK_ALPHA & "W/(1200 + 300 " & Mod_Math.GREEK_ALPHA & "W) (T/tw - 5.7 (E/Fy)^0.5)= " & Math.Round(rpw, 3) & ",Eq. F5-6"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MuX_AISC_360_22 = rpw * MyS.Fy * MyS.Sxx
					MyEQ = "AISC 360-22: F5-1"
					MyStr = "Mn= rpg x Fy x Sxx = " & Math.Round(MuX_AISC_360_22, 2) & "k-in, Eq. F5-1"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

					MyStr = "Examine lateral torsional buckling."
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' Lp is divided by 12 inline, so it is in feet.
					LpX = 1.1 * rt * Math.Sqrt(MyS.E / MyS.Fy) / 12
					MyStr = "Lp= 1.1 Rt (E/Fy)^0.5= " & Math.Round(LpX, 3) & "ft, Eq. F4-7"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					' Lr and MnXX are computed only when Lb exceeds Lp. Otherwise the F5-1 value
					' stands unchanged.
					If MyB.Lb > LpX Then
						' This Lr has no torsion term. It depends only on rt, E and Fy.
						LrX = Math.PI * rt * Math.Sqrt(MyS.E / (0.7 * MyS.Fy)) / 12
						MyStr = "Lr= " & GREEK_PI & " Rt [E/(0.7 Fy)]^0.5] = " & Math.Round(LrX, 3) & "ft"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						If MyB.Lb > LpX And MyB.Lb <= LrX Then
							MyStr = "Lb between Lp and Lr, Eq. F5-3 applies."
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							' Fcr falls linearly from Fy at Lp to 0.7·Fy at Lr, then is scaled by
							' Cb and clamped at Fy.
							FcrX = MyB.Cb * (MyS.Fy - 0.3 * MyS.Fy * (MyB.Lb - LpX) / (LrX - LpX))
							MyStr = "Fcr= Cb (Fy - 0.3Fy (Lb-Lp)/(Lr-Lp))= " & Math.Round(FcrX, 2) & "ksi, Eq. F5-3"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							FcrX = Math.Min(FcrX, MyS.Fy)
							MyStr = "Fcr must be smaller than Fy, Fcr= " & Math.Round(FcrX, 2) & "ksi"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

							MnXX = rpw * FcrX * MyS.Sxx
							MyStr = "Mn2= rpg Fcr Sxx = " & Math.Round(MnXX, 2) & "k-in, Eq. F5-2"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							If MnXX < MuX_AISC_360_22 Then
								MyEQ = "AISC 360-22: F5-2, F5-3"
							End If

						ElseIf MyB.Lb > LrX Then
							MyStr = "Lb is greater than Lr Eq. F5-4 applies."
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							' Beyond Lr, Fcr is elastic buckling stress, with Lb converted back to
							' inches. It is also clamped at Fy.
							FcrX = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rt) ^ 2
							MyStr = "Fcr= Cb " & GREEK_PI & "^2 E/(Lb/Rt)^2 = " & Math.Round(FcrX, 2) & "k-in, Eq. F5-4"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
							FcrX = Math.Min(FcrX, MyS.Fy)
							MyStr = "Fcr must be smaller than Fy, Fcr= " & Math.Round(FcrX, 2) & "ksi"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

							MnXX = rpw * FcrX * MyS.Sxx
							MyStr = "Mn2= rpg Fcr Sxx = " & Math.Round(MnXX, 2) & "k-in, Eq. F5-2"
							MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

							If MnXX < MuX_AISC_360_22 Then
								MyEQ = "AISC 360-22: F5-2, F5-4"
							End If

						End If
						' Both Lb ranges above set MnXX, so this minimum compares the
						' flange-yielding value with the lateral-torsional one.
						MuX_AISC_360_22 = Math.Min(MnXX, MuX_AISC_360_22)
						MyStr = "Mnx set as smaller of Mn and Mn2, Mnx= " & Math.Round(MuX_AISC_360_22, 2) & "k-in"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					Else
						MyStr = "Lateral torsional buckling does not apply for Lb<Lp"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					End If


					' For non-compact or slender flanges, aw, rt, rpg and a clamped Kc are
					' recomputed in the same way as above, before flange local buckling is
					' checked.
					If BCaseF > 0 Then
						MyStr = Mod_Math.GREEK_ALPHA & "Examine compression flange yielding for non-compact or slender flanges."
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						AwHalfR = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
						rt = MyS.bf / Math.Sqrt(12 * (1 + AwHalfR / 6))
						AwHalfR = Math.Min(AwHalfR, 10)
						rpw = 1.0 - (AwHalfR / (1200 + 300 * AwHalfR)) * ((MyS.T / MyS.tw) - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
						KC = 4.0 / Math.Sqrt(MyS.T / MyS.tw)
						MyStr = "Kc= 4/(T/tw)^0.5= " & Math.Round(KC, 3)
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						KC = Math.Max(KC, 0.35)
						KC = Math.Min(KC, 0.76)
						MyStr = "Kc must be between 0.35 and 0.76, Kc= " & Math.Round(KC, 3)
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						Select Case BCaseF
							Case 1
								' Equation F5-8 lowers Fcr linearly from Fy at λp to 0.7·Fy at λr,
								' using the flange ratio.
								FcrX = MyS.Fy - ((0.3 * MyS.Fy) * (BFCorrectedY - LamdaPF) / (LamdaRF - LamdaPF))
								MyStr = "Fcr= Fy - 0.3 Fy(" & GREEK_Lamda & "f - " & GREEK_Lamda & "p)/(" & GREEK_Lamda & "r - " & GREEK_Lamda & "p)=" & Math.Round(FcrX, 2) & "ksi, Eq. F5-8"
								MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
								MnF = rpw * FcrX * MyS.Sxx
								MyStr = "Mn3= rpg x Fcr x Sxx= " & Math.Round(MnF, 2) & "k-in, Eq. F5-7"
								MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
								If MnF < MuX_AISC_360_22 Then
									MyEQ = "AISC 360-22: F5-7, F5-8"
								End If
							Case 2
								' Equation F5-9 uses 0.5·bf/tf directly, not the Type-dependent
								' flange ratio.
								FcrX = (0.9 * MyS.E * KC) / ((0.5 * MyS.bf / MyS.tf) ^ 2)
								MyStr = "Fcr= 0.9 E Kc/(0.5 bf/tf)^2 =" & Math.Round(FcrX, 2) & "ksi, Eq. F5-9"
								MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
								MnF = rpw * FcrX * MyS.Sxx
								MyStr = "Mn3= rpg x Fcr x Sxx= " & Math.Round(MnF, 2) & "k-in, Eq. F5-7"
								MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

								If MnF < MuX_AISC_360_22 Then
									MyEQ = "AISC 360-22: F5-7, F5-9"
								End If



						End Select
						' The result keeps the smaller of the running value and the flange
						' strength MnF.
						MuX_AISC_360_22 = Math.Min(MuX_AISC_360_22, MnF)
						MyStr = "Mnx set as smaller of Mn and Mn3, Mnx= " & Math.Round(MuX_AISC_360_22, 2) & "k-in"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					End If

				End If
			End If
			' Types 1 and 9 are treated as round pipe. Their slenderness D/tP is compared with
			' multiples of E/Fy itself, without a square root. With E/Fy = 580 the limits are λp =
			' 40.6, λr = 179.8 and a maximum of 261.
			If MyS.Type = 1 Or MyS.Type = 9 Then
				'new section based on AISC 360-22 SECTION F8 cylindrical tubes
				' Table 4.1
				MyStr = "Examine steel pipe section, according to Section F8"
				MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

				LamdaF = MyS.D / MyS.tP
				LamdaPF = 0.07 * MyS.E / MyS.Fy
				LamdaRF = 0.31 * MyS.E / MyS.Fy
				Dim LamdaRFmax As Double = 0.45 * MyS.E / MyS.Fy 'Table 4.1 1.c
				MyStr = GREEK_Lamda & "= D/tp= " & Math.Round(LamdaF, 3)
				MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

				MyStr = GREEK_Lamda & "p= 0.07 E/Fy= " & Math.Round(LamdaPF, 3)
				MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

				MyStr = GREEK_Lamda & "r= 0.31 E/Fy= " & Math.Round(LamdaRF, 3)
				MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

				MyStr = "Max. permitted " & GREEK_Lamda & "r= 0.45 E/Fy= " & Math.Round(LamdaRFmax, 3)
				MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
				' A ratio above the maximum gives zero strength. Execution then jumps to the final
				' factoring, so the result is 0.
				If LamdaF > LamdaRFmax Then 'Table 4.1 1.c
					MuX_AISC_360_22 = 0
					MyEQ = "Pipe Section Lamda>limit Lamda Table 4.1"
					MyStr = GREEK_Lamda & " is greater than permissible limit 0.45 E/Fy= " & Math.Round(LamdaRFmax, 3) & "moment strength set to zero."
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					GoTo L0
				End If
				If LamdaF <= LamdaPF Then
					MuX_AISC_360_22 = MyS.Fy * MyS.Zxx
					MyEQ = "AISC 360-22: Mnx Lamda < LamdaP Eq F8.1"
					MyStr = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, Eq. F8-1 applies"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")

					MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= F'/><s v='y'/><x v='Z'/><s v='xx'/></c><c><x v='= " & Math.Round(MuX_AISC_360_22, 2) & "k-in, Eq. F8.1'/></c></row>")

				ElseIf LamdaF > LamdaPF And LamdaF <= LamdaRF Then
					' For example, with E = 29000 and D/t = 50, (0.021·29000/50 + 50)·Sxx ≈
					' 62.2·Sxx. This is then clamped at the Mp from the start of the method.
					MuX_AISC_360_22 = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Sxx
					MyEQ = "AISC 360-16: Mnx LamdaP < Lamda < LamdaR Eq F8-2"
					MyStr = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r, but greater than " & GREEK_Lamda & "p, Eq. F8.2 applies"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= ('/></c><f v='0'><n><x v='0.021 E'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='+ F'/><s v='y'/><x v=') S'/><s v='xx'/><x v='= " & Math.Round(MuX_AISC_360_22, 3) & "k-in, Eq. F8-2'/></c></row>")

					If MuX_AISC_360_22 > MpXX Then
						MuX_AISC_360_22 = Math.Min(MuX_AISC_360_22, MpXX)
						MyStr = "But smaller than Mp, Mn= " & Math.Round(MuX_AISC_360_22, 3) & "k-in"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					End If
				ElseIf LamdaF > LamdaRF And LamdaF <= LamdaRFmax Then
					' Equation F8-4 makes strength inversely proportional to D/t. The MyEQ set two
					' lines below replaces this label.
					MuX_AISC_360_22 = (0.33 * MyS.E * MyS.Sxx) / (MyS.D / MyS.tP)
					MyEQ = "AISC 360-22: Mnx Lamda > LamdaR Eq F8-3, F8-4"
					MyStr = GREEK_Lamda & " greater than " & GREEK_Lamda & "r, Eq. F8-4 applies7"
					MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					MyEQ = "AISC 360-22: Mnx, " & GREEK_Lamda & "greater than Limit maximum " & GREEK_Lamda & " Eq F8-3, F8-4"
					MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= 0.33'/></c><f v='0'><n><x v='E S'/><s v='xx'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='= " & Math.Round(MuX_AISC_360_22, 3) & "k-in, Eq. F8-4'/></c></row>")

					If MuX_AISC_360_22 > MpXX Then
						MuX_AISC_360_22 = Math.Min(MuX_AISC_360_22, MpXX)
						MyStr = "But smaller than Mp, Mn= " & Math.Round(MuX_AISC_360_22, 3) & "k-in"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
					End If
				End If
			End If

			If MyS.Type = 2 Then
				' moment capacity for rectangular tubes
				MuX_AISC_360_22 = MyS.Fy * MyS.Zxx
				' The HSS branch starts from the plastic moment and updates Mp to match it.
				' Flange, web and lateral-torsional checks then lower the result.
				MpXX = MuX_AISC_360_22
				MyEQ = "AISC 360-22: EQ. F7-1"
				' The flat flange width is b = bf − 2·tw, and the flange slenderness is b/tf. For
				' example, bf = 8, tw = 0.5 and tf = 0.5 give 14, which is compact because it is
				' at or below 1.12·24.08 = 26.97.
				LamdaF = MyS.bf - 2 * MyS.tw
				LamdaPF = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
				LamdaRF = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
				LamdaW = LamdaF / MyS.tf
				If LamdaW <= LamdaPF Then
					BCaseF = 0 'Compact.
				ElseIf LamdaW > LamdaPF And LamdaW <= LamdaRF Then
					BCaseF = 1 'non-compact.
				ElseIf LamdaW > LamdaRF Then
					BCaseF = 2 'Slender
				End If
				Select Case BCaseF
					Case 1
						' For a non-compact flange, strength is interpolated between Mp and
						' Fy·Sxx, then clamped at Mp.
						MnXX = MpXX - ((MpXX - MyS.Fy * MyS.Sxx) * (LamdaW - LamdaPF) / (LamdaRF - LamdaPF))
						MyStr = "Mn2= Mp - (Mp - Fy Sxx) * (Lamda - LamdaP) / (LamdaR - LamdaP) = " & Math.Round(MnXX, 3) & " EQ. F7-2"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						MnXX = Math.Min(MpXX, MnXX)
						If MnXX < MuX_AISC_360_22 Then
							MyEQ = "AISC 360-22: EQ. F7-2 controls"
						End If
						MuX_AISC_360_22 = Math.Min(MnXX, MuX_AISC_360_22)
					Case 2
						' The effective width be shrinks as the flange slenderness grows, and it
						' is capped at the flat width b.
						Dim be As Double = 1.92 * MyS.tf * Math.Sqrt(MyS.E / MyS.Fy) * (1 - 0.38 / LamdaW * Math.Sqrt(MyS.E / MyS.Fy))
						be = Math.Min(be, LamdaF)
						MyStr = "be= 1.92 tf Sqrt(E/Fy)(1 - (0.38 / Lamda) Sqrt(E / MyS.Fy)) = " & Math.Round(be, 3) & " inch Eq. F7-4 not greater b Table 4.1"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						' The lost flange strip, tf·(bf − be), is multiplied by the square of its
						' distance from the axis and subtracted from Ixx. Dividing by D/2 gives
						' the reduced section modulus.
						Dim ImChange As Double = MyS.tf * (MyS.bf - be) * (0.5 * (MyS.D - 0.5 * MyS.tf)) ^ 2
						MyStr = "reduction in compression flange Ixx.m = tf (bf - be)(0.5 * (D - 0.5tf)) ^ 2= " & Math.Round(ImChange, 3) & " in4"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						Dim SeXX1 As Double = (MyS.Ixx - ImChange) / (0.5 * MyS.D)
						MyStr = "Se.xx= (Ixx - Ixx.m)/0.5D = " & Math.Round(SeXX1, 3) & " in3 approximate"
						MnXX = MyS.Fy * SeXX1
						' The effective-width strength is capped at the yield moment Fy·Sxx.
						MnXX = Math.Min(MnXX, MyYY)
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						If MnXX < MuX_AISC_360_22 Then
							MyEQ = "AISC 360-22: EQ. F7-3, F7-4"
						End If
						MuX_AISC_360_22 = Math.Min(MnXX, MuX_AISC_360_22)
					Case 0
						'Continue compact: no reduction
				End Select

				' The web slenderness is h/tw, with h = D − 2·tf. The limits are 2.42√(E/Fy) and
				' 5.7√(E/Fy), which are about 58.3 and 137.3 for E/Fy = 580.
				LamdaW = MyS.D - 2 * MyS.tf
				OMEGA_W = LamdaW / MyS.tw
				LamdaPW = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
				LamdaRW = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)
				If OMEGA_W <= LamdaPW Then
					BCaseXX = 0 'Continue compact
				ElseIf OMEGA_W > LamdaPW And OMEGA_W <= LamdaRW Then
					BCaseXX = 1 'INCOMPACT
				ElseIf OMEGA_W > LamdaRW Then
					BCaseXX = 2 ' SLENDER Section F7-8
				End If
				Select Case BCaseXX
					Case 1
						' This interpolates between Mp and Fy·Sxx over the web slenderness range.
						' The result is replaced only if the new value is lower.
						MnW = MpXX - ((MpXX - MyYY) * (OMEGA_W - LamdaPW) / (LamdaRW - LamdaPW))
						MyStr = "Mn3= Mp - (Mp - Fy Sxx) * (Lamdaw - LamdaPW) / (LamdaRW - LamdaPW) = " & Math.Round(MnW, 3) & " EQ. F7-3"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						MnW = Math.Min(MnW, MpXX)
						If MnW < MuX_AISC_360_22 Then
							MyEQ = "AISC 360-22: F7-6 web local buckling controls"
							MuX_AISC_360_22 = MnW
						End If
					Case 2
						' For a slender web, the result is set to the rpg·Fy·Sxx value computed
						' below, whatever the flange checks produced.
						MuX_AISC_360_22 = 0 'slendern section F7.8
						'rpg
						Dim AwHalfF7 As Double
						' For this case aw is taken as 2·T·tw/(bf·tf).
						AwHalfF7 = 2 * MyS.T * MyS.tw / (MyS.bf * MyS.tf)
						MyStr = Mod_Math.GREEK_ALPHA & "w= 2 h tw / (bf tf) = " & Math.Round(AwHalfF7, 3) & " for slender HSS"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						rpw = 1.0 - (AwHalfF7 / (1200 + 300 * AwHalfF7)) * ((MyS.T / MyS.tw) - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
						MyStr = "rpg= 1 - " & Mod_Math.GREEK_ALPHA & "W/(1200 + 300 " & Mod_Math.GREEK_ALPHA & "W) (T/tw - 5.7 (E/Fy)^0.5)= " & Math.Round(rpw, 3) & ",Eq. F5-6"
						MyXML.MyRow.Add("<row><c><x v='" & MyStr & "'/></c></row>")
						MuX_AISC_360_22 = rpw * MyS.Fy * MyS.Sxx
						MyStr = "Mn = Rpg Fy Sxx = " & Math.Round(MuX_AISC_360_22, 3) & " k-in"
						MyEQ = "AISC 360-22: EQ F7-7"
					Case 0
						'Continue compact
				End Select
				' examine lateral torsional buckling

				'L bar RHS SECTION
				Dim MyLimit As Double = 0.13 * MyS.E * MyS.rY * Math.Sqrt(MyS.J * MyS.A) / MpXX
				' Lb is converted to inches. MyLimit is the length in inches below which
				' lateral-torsional buckling is not checked for the HSS.
				Dim L_Section As Double = MyB.Lb * 12 'in
				' MnXX is reused here to hold a second limiting length, in inches, not a moment.
				' The length is compared against that limit to choose between F7-11 and F7-10.
				If L_Section > MyLimit Then
					'the system may fail LTB other than FLB
					MnXX = 2 * MyS.E * MyS.rY * Math.Sqrt(MyS.J * MyS.A) / (0.7 * MyS.Fy * MyS.Sxx)
					If L_Section > MnXX Then
						'Eq. F7-11
						LTBFCR = 2 * MyS.E * MyB.Cb * Math.Sqrt(MyS.J * MyS.A) / (L_Section / MyS.rY)
						If LTBFCR < MuX_AISC_360_22 Then
							MuX_AISC_360_22 = LTBFCR
							MyEQ = "AISC 360-22: EQ F7-11"
						End If
					Else
						'Eq. F7-10
						LTBFCR = MyB.Cb * (MpXX - (MpXX - 0.7 * MyYY) * (L_Section - MyLimit) / (MnXX - MyLimit))
						LTBFCR = Math.Min(LTBFCR, MpXX)
						If LTBFCR < MuX_AISC_360_22 Then
							MuX_AISC_360_22 = LTBFCR
							MyEQ = "AISC 360-22: EQ F7-10"
						End If
					End If
				End If

			End If

			' For Types 5 and 6, the result is the yield moment, which replaces any value set
			' earlier.
			If MyS.Type = 6 Or MyS.Type = 5 Then
				MuX_AISC_360_22 = MyS.Fy * MyS.Sxx
			End If
L0:

			' At L0 the report row shows the φ·Mn computation. For example, RbX = 0.9 and Mn =
			' 6000 k-in give 0.9·6000/12 = 450 k-ft.
			MyXML.MyRow.Add("<row><c><x v='" & GREEK_PHI & "M'/><s v='n.x'/><x v='= " & Math.Round(MyC.RbX, 3) & " x " & Math.Round(MuX_AISC_360_22, 2) & "k-in/12 in/ft'/></c><c><x v='= " & Math.Round(MyC.RbX * MuX_AISC_360_22 / 12, 2) & "k-ft'/></c></row>")
			' The returned value is the factored strength in k-ft. The unfactored k-in value
			' appears only in the report rows.
			MuX_AISC_360_22 = MyC.RbX * MuX_AISC_360_22 / 12
		End Function
	End Class
End Module
