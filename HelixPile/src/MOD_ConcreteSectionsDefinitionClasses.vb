' Extends the concrete section class with geometric rescaling, short and long text labels,
' bar-area and cover bookkeeping, and elastic formulas for rectangular sections. RescaleSection
' works on a copy and hands each outer round steel beam to RescaleSteelPipe.
' FindNeutralAxisRectSimpleDepth gives the cracked neutral-axis depth that callers pass as nAdepth
' to RECT_IcrackXXSimple and RECT_fsReinforcementSimple; all three read only the first top or
' first bottom layer. RECT_IgrossXX returns the uncracked inertia and writes xU and Aeq back
' through ByRef, which McrackingRECT can then use. The cover setters apply the same stirrup bar
' across the top, bottom, left and right layer arrays.
Partial Module MOD_ConcreteSections
	Partial Public Class ConcreteSection


		'UPDATE v10.0.8.6


    'UPDATE V6.7 

		'UPDATE V12.1.1

		'UPDATE  v12.3.18.2

		'UPDATE V 18.1.12.1
		'UPDATE 2 26.0.2.12

    Public Function RescaleSection(ByVal RatSCL As Double, ByVal optRescaleOnlyCIRC As Boolean) As ConcreteSection
      ' The Section_Type_Timber branch is empty, so a match goes straight to rescaling. A manual
      ' steel section is rescaled only when its first steel beam is round, so SteelBMS must hold
      ' at least one entry. Otherwise, when optRescaleOnlyCIRC is set, only the two circular types
      ' are rescaled.
      If Me.Type = Section_Type_Timber Then
			ElseIf Me.Type = SectionTypeCONC.Generic_Manual_Steel_Section Then
				If Me.SteelBMS(0).BM.Type = mPiles.Section_Type_Round Then
				Else
					' Returns this instance itself, not a copy, so a caller that edits the result
					' also edits this section.
					Return Me
				End If

			ElseIf optRescaleOnlyCIRC = True Then
				If Me.Type = SectionTypeCONC.Circular Or Me.Type = SectionTypeCONC.Circular_ByReinfUser Then

				Else
					Return Me
				End If
			End If

      ' Scaling the copy filled by Copy leaves the original section unchanged.
      Dim s As New ConcreteSection(1)
			Me.Copy(s)
			s.H *= RatSCL
			' Area and inertia use full-circle formulas on the scaled H. For example, H = 0.6 with
			' RatSCL = 1.5 becomes 0.9, so A = 0.81·π/4 ≈ 0.636 and Ixx = 0.6561·π/64 ≈ 0.0322.
			s.A = s.H ^ 2 * Math.PI / 4
			s.Ixx = s.H ^ 4 * Math.PI / 64
      s.Iyy = s.Ixx
			s.Bf *= RatSCL
			s.Tw *= RatSCL
			s.Tf *= RatSCL
      Dim i As Integer
      ' Bar end coordinates are scaled about the origin, so layouts stay proportional: X1 = 0.2
      ' becomes 0.3 at a ratio of 1.5.
      If Not s.UserRebars Is Nothing Then
        If s.UserRebars.Count > 0 Then
          For i = 0 To s.UserRebars.Count - 1
            s.UserRebars(i).X1 *= RatSCL
            s.UserRebars(i).Y1 *= RatSCL
            s.UserRebars(i).X2 *= RatSCL
            s.UserRebars(i).Y2 *= RatSCL
          Next
        End If
      End If
      'UPDATE V12.2
      If SteelBMS.Count > 0 Then
        Dim ist As Integer
        ' Only external round beams are resized. Internal beams and the x and y placements keep
        ' their values.
        For ist = 0 To s.SteelBMS.Count - 1
          If s.SteelBMS(ist).IsInternal = False Then
            If s.SteelBMS(ist).BM.Type = mPiles.Section_Type_Round Then
              RescaleSteelPipe(s.SteelBMS(ist).BM, RatSCL)
            End If
          End If
        Next
      End If

			Return s

    End Function
    ''' <summary>
    ''' Only the outer diameter is scaled and the wall thickness tP is kept. For example, D = 0.5
    ''' becomes 0.75 at a ratio of 1.5 with the same tP. All properties are then recomputed from D
    ''' and tP, and the y-axis values mirror the x-axis ones because the pipe is symmetric.
    ''' </summary>
    Public Sub RescaleSteelPipe(ByRef BM As SteelBeam, ByRef RATscl As Double)
      Dim TipoSEC As Integer = Section_Type_Timber
      BM.D *= RATscl
      BM.A = PipeA(BM.D, BM.tP, TipoSEC)
      BM.Ixx = PipeI(BM.D, BM.tP, TipoSEC)
      BM.Iyy = BM.Ixx
      BM.J = PipeJ(BM.D, BM.tP, TipoSEC)
      BM.Sxx = PipeSxx(BM.D, BM.tP, TipoSEC)
      BM.Syy = BM.Sxx
      BM.Zxx = PipeZ(BM.D, BM.tP, TipoSEC)
      BM.Zyy = BM.Zxx
    End Sub
		Public Sub SetReinforcementLayerAreas()
      SetReinforcementSetAreas(RStop)
      SetReinforcementSetAreas(RSbot)
      SetReinforcementSetAreas(RSleft)
      SetReinforcementSetAreas(RSright)
		End Sub
    ''' <summary>
    ''' A layer's area is its bar count times one bar's area: N = 4 bars with R.Ast = 3.14 gives
    ''' 12.56. A Nothing array is skipped.
    ''' </summary>
    Public Sub SetReinforcementSetAreas(ByRef RR() As ReinforcementSet)
      If Not RR Is Nothing Then
        For ilayer As Integer = 0 To RR.GetUpperBound(0)
          RR(ilayer).Ast = RR(ilayer).N * RR(ilayer).R.Ast
        Next
      End If
    End Sub
		''' <summary>
		''' Gives a compact label, with lengths rounded to RoundDX decimals; a rectangle with Bf =
		''' 30 and H = 50 reads "RE-30x50". A type without a Case returns Nothing.
		''' </summary>
		Public Function ReturnQuickDescribeShape() As String
			Select Case Me.Type
				Case SectionTypeCONC.Rect : Return "RE-" & Math.Round(Me.Bf, Project3D.GeneralInfo.RoundDX) & "x" & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX)
				Case SectionTypeCONC.Circular, SectionTypeCONC.Circular_ByReinfUser : Return Mod_Math.GREEK_PHI & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD
				Case SectionTypeCONC.Circular_PH_IN : Return Mod_Math.GREEK_PHI & ".o" & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD & ", " & Mod_Math.GREEK_PHI & ".in" & Math.Round(Me.Dinside, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD
				Case SectionTypeCONC.Octagonal : Return "Oct. " & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD
				Case SectionTypeCONC.T_section : Return "T- H=" & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & "Bf=" & Math.Round(Me.Bf, Project3D.GeneralInfo.RoundDX) & "" & "Tf=" & Math.Round(Me.Tf, Project3D.GeneralInfo.RoundDX) & ", Tw=" & Math.Round(Me.Tw, Project3D.GeneralInfo.RoundDX)
				Case SectionTypeCONC.Generic_Manual_Steel_Section : Return "Steel section"
			End Select
		End Function

		''' <summary>
		''' Gives the longer form of ReturnQuickDescribeShape's labels. Steel sections add the outer
		''' concrete diameter only when SteelSecHasConc is set.
		''' </summary>
		Public Function ReturnDescribeShape() As String
			Select Case Me.Type
				Case SectionTypeCONC.Rect : Return "Rectangular " & Math.Round(Me.Bf, Project3D.GeneralInfo.RoundDX) & "x" & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX)
				Case SectionTypeCONC.Circular, SectionTypeCONC.Circular_ByReinfUser : Return "Circular " & Mod_Math.GREEK_PHI & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD
				Case SectionTypeCONC.Circular_PH_IN : Return "Circular hollow " & Mod_Math.GREEK_PHI & ".o" & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD & ", " & Mod_Math.GREEK_PHI & ".in" & Math.Round(Me.Dinside, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD
				Case SectionTypeCONC.Octagonal : Return "Octagonal " & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD
				Case SectionTypeCONC.T_section : Return "T section " & " H=" & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & "Bf=" & Math.Round(Me.Bf, Project3D.GeneralInfo.RoundDX) & "" & "Tf=" & Math.Round(Me.Tf, Project3D.GeneralInfo.RoundDX) & ", Tw=" & Math.Round(Me.Tw, Project3D.GeneralInfo.RoundDX)
				Case SectionTypeCONC.Generic_Manual_Steel_Section : Return "Steel section " + If(Me.SteelSecHasConc = True, " with external concrete diameter " & Math.Round(Me.H, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD, "")
			End Select
		End Function




		''' <summary>
		''' Lists each external steel beam as "section, Fy= value unit". The list is empty when
		''' HasSteelBeams is false or there are no beams.
		''' </summary>
		Public Function ReturnExtShapeDescribe() As List(Of String)
			Dim S As String
			Dim L As New List(Of String)
			If Me.HasSteelBeams = True Then
				If Not Me.SteelBMS Is Nothing Then
					If Me.SteelBMS.Count > 0 Then
						For i As Integer = 0 To Me.SteelBMS.Count - 1
							If Me.SteelBMS(i).IsInternal = False Then
								S = Me.SteelBMS(i).BM.Section + ", Fy= " & Math.Round(Me.SteelBMS(i).BM.Fy, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitFy
								L.Add(S)
							End If
						Next
					End If
				End If
			End If
			Return L
		End Function
		''' <summary>
		''' Does the same as ReturnExtShapeDescribe, but for beams flagged IsInternal.
		''' </summary>
		Public Function ReturnIntShapeDescribe() As List(Of String)
			Dim S As String
			Dim L As New List(Of String)
			If Me.HasSteelBeams = True Then
				If Not Me.SteelBMS Is Nothing Then
					If Me.SteelBMS.Count > 0 Then
						For i As Integer = 0 To Me.SteelBMS.Count - 1
							If Me.SteelBMS(i).IsInternal = True Then
								S = Me.SteelBMS(i).BM.Section + ", Fy= " & Math.Round(Me.SteelBMS(i).BM.Fy, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitFy
								L.Add(S)
							End If
						Next
					End If
				End If
			End If
			Return L
		End Function

		''' <summary>
		''' Return effective tension length according to
		''' </summary>
		''' <param name="d">depth of section parallel to direction of earthquake</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Return_ACI_pw(ByRef d As Double) As Double
      Dim tension_Area As Double = ReturnTotalLongBarArea()
      ' Divides the total longitudinal bar area by a reference area that depends on the shape. For
      ' example, 2000 over Bf·d = 300·500 gives 0.0133. Circular sections use a full circle of
      ' diameter d, and unlisted types use the gross area A.
      Select Case Me.Type

        Case SectionTypeCONC.Rect : Return tension_Area / (Bf * d)
        Case SectionTypeCONC.T_T : Return tension_Area / (Tw * d)
        Case SectionTypeCONC.Circular : Return tension_Area / (Math.PI * d ^ 2 / 4)
        Case SectionTypeCONC.Steel_I_Section : Return tension_Area / (Tw * d)
        Case SectionTypeCONC.I_Wide_flange : Return tension_Area / (Tw * d)
        Case SectionTypeCONC.T_section : Return tension_Area / (Tw * d)

        Case Else : Return tension_Area / (Me.A / 1)
      End Select
    End Function
    Public Function Return_Asw(ByVal TreatAsSlab As Boolean) As Double
      Dim numLeg As Double
      ' The stirrup area is the number of legs times one bar's area Rv.Ast. In slab mode the legs
      ' are Bf/Sh, so Bf = 1000 and Sh = 200 give 5 legs. Spirals count one leg, and
      ' Circular_ByReinfUser falls to the default of 2.
      Select Case Me.Type
        Case SectionTypeCONC.Rect
          numLeg = 2
          If TreatAsSlab = True Then
						numLeg = Me.Bf / Me.Sh 'number of legs...
					End If
				Case SectionTypeCONC.T_section
					numLeg = 2
				Case SectionTypeCONC.Circular, SectionTypeCONC.Circular_PH_IN, SectionTypeCONC.Octagonal
					numLeg = 2
					If Me.IsSpiral = True Then numLeg = 1
				Case Else
					numLeg = 2
			End Select
			Return numLeg * Me.Rv.Ast
		End Function

		''' <summary>
		''' Return Depth of bar calculation according to NTC18 and ACI318-08
		''' </summary>
		''' <param name="LookAtBot"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Return_Dv(ByRef LookAtBot As Boolean) As Double
			' The depth is H minus the C of the first top layer, or of the first bottom layer when
			' LookAtBot is set, so index 0 must exist.
			Dim Dv As Double = Me.H - Me.RStop(0).C
			If LookAtBot = True Then Dv = Me.H - Me.RSbot(0).C
			Select Case Me.Type
				Case SectionTypeCONC.Circular, SectionTypeCONC.Circular_ByReinfUser, SectionTypeCONC.Octagonal
					'CASE G'THIS IS ALSO IN use for page 323 of ACI318-08
					'NTC 18, capitolo 5.2.3.8.3
					Dim D As Double = Me.H / 2 + (Me.H - Me.RStop(0).C) / Math.PI
					' Round shapes ignore LookAtBot and always use the top layer. For example, H =
					' 600 and C = 60 give D = 300 + 540/π ≈ 471.9 and Dv ≈ 424.7.
					Dv = 0.9 * D 'REALLY INTERESTING!!!!!
			End Select
			Return Dv
		End Function
		''' <summary>
		''' Same depth as Return_Dv, without the adjustment for round shapes.
		''' </summary>
		Public Function Return_D(ByRef LookAtBot As Boolean) As Double
			Dim D As Double = Me.H - Me.RStop(0).C
			If LookAtBot = True Then D = Me.H - Me.RSbot(0).C
			Return D
		End Function

		''' <summary>
		''' Uses a transformed section where bars add (aE−1) times their area, because the concrete
		''' gross area already covers their space. Top lever arms are C and bottom ones are H−C, so
		''' xU is measured from the top face. The incoming xU and Aeq are overwritten. For example,
		''' Bf = 300 and H = 500 with no bars give Aeq = 150000, xU = 250 and I = 3.125e9.
		''' </summary>
		Public Function RECT_IgrossXX(ByRef aE As Double, ByRef xU As Double, ByRef Aeq As Double) As Double
			Dim Ascp As Double = 0
			Dim Ascn As Double = 0
			Dim SsumP As Double = 0
			Dim SsumN As Double = 0
			For Each LL As ReinforcementSet In Me.RStop
				Ascp += LL.N * LL.R.Ast
				SsumP += LL.N * LL.R.Ast * (aE - 1) * LL.C
			Next
			For Each LL As ReinforcementSet In Me.RSbot
				Ascn += LL.N * LL.R.Ast
				SsumN += LL.N * LL.R.Ast * (aE - 1) * (Me.H - LL.C)
			Next
			Aeq = Me.Bf * Me.H + (aE - 1) * (Ascp + Ascn)
			xU = (Me.Bf * Me.H ^ 2 / 2 + SsumN + SsumP) / Aeq
			Dim SummmP As Double = 0
			Dim SummmN As Double = 0
			For Each LL As ReinforcementSet In Me.RStop
				SummmP += LL.N * LL.R.Ast * (xU - LL.C) ^ 2
			Next
			For Each LL As ReinforcementSet In Me.RSbot
				SummmN += LL.N * LL.R.Ast * (Me.H - LL.C - xU) ^ 2
			Next
			Return Me.Bf * Me.H ^ 3 / 12 + Me.Bf * Me.H * (Me.H / 2 - xU) ^ 2 + (aE - 1) * (SummmP + SummmN)
		End Function

		''' <summary>
		''' Takes the cracking moment as (fctm·ConvFY + Nu/Aeq)·Igross / distance·ConvDX. A positive
		''' Nu raises it.
		''' </summary>
		Public Function McrackingRECT(ByRef fctm As Double, ByRef Igross As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Nu As Double, ByRef Aeq As Double, ByRef distanceToEdgeFromNA As Double) As Double
			Return (fctm * MyI.ConvFY + (Nu / Aeq)) * Igross / distanceToEdgeFromNA * MyI.ConvDX
		End Function


		''' <summary>
		''' Computes the cracked inertia of a rectangle from the compression block above the neutral
		''' axis plus aE·As·(d−x)² for one tension layer. Compression steel is ignored.
		''' </summary>
		Public Function RECT_IcrackXXSimple(ByRef aE As Double, ByRef OptLookAtTop As Boolean, ByRef nAdepth As Double) As Double
			Dim d As Double
      Dim Ast As Double
      Dim hSec As Double = Me.H
      If OptLookAtTop = True Then
        Ast = Me.RStop(0).N * Me.RStop(0).R.Ast
        d = hSec - Me.RStop(0).C
      Else
        Ast = Me.RSbot(0).N * Me.RSbot(0).R.Ast
        d = hSec - Me.RSbot(0).C
      End If
      Return Me.Bf * nAdepth ^ 3 / 3 + aE * Ast * (d - nAdepth) ^ 2 'Icr  Viene ok come testato nell'esercizio 3
    End Function
    Public Function FindNeutralAxisRectSimpleDepth(ByRef aE As Double, ByRef OptLookAtTop As Boolean) As Double
      Dim A As Double
      Dim B As Double
      If OptLookAtTop = True Then
        A = Me.Bf / (aE * Me.RStop(0).N * Me.RStop(0).R.Ast)
        B = Me.H - Me.RStop(0).C
      Else
        A = Me.Bf / (aE * Me.RSbot(0).N * Me.RSbot(0).R.Ast)
        B = Me.H - Me.RSbot(0).C
      End If

      ' Solves Bf·x²/2 = aE·As·(d−x) with A = Bf/(aE·As). For example, Bf = 300, aE = 15, As =
      ' 1500 and d = 450 give A ≈ 0.01333 and x = (√13 − 1)/A ≈ 195.4.
      Return (Math.Sqrt(2 * A * B + 1) - 1) / A
    End Function
    Public Function RECT_fsReinforcementSimple(ByRef aE As Double, ByRef M_dx_forceUnits As Double, ByRef OptLookAtTop As Boolean, ByRef nAdepth As Double) As Double
      Dim d As Double
      Dim Ast As Double
      Dim hSec As Double = Me.H
      If OptLookAtTop = True Then
        Ast = Me.RStop(0).N * Me.RStop(0).R.Ast
        d = hSec - Me.RStop(0).C
      Else
        Ast = Me.RSbot(0).N * Me.RSbot(0).R.Ast
        d = hSec - Me.RSbot(0).C
      End If
      Dim C = nAdepth
      ' Divides the moment by As times the lever arm d − x/3 of a triangular stress block. For
      ' example, M = 1e8, As = 1500, d = 450 and x = 195.4 give about 173.2.
      Return M_dx_forceUnits / (Ast * (d - C / 3))
    End Function
    ''' <summary>
    ''' Recomputes each layer's C from its clear cover using the section's own stirrup Rv. The
    ''' overload below instead passes an explicit clear cover and stirrup bar.
    ''' </summary>
    Public Sub SetCvalueAll()
      ReinforcementSet.SetCvalueFromCclear(RStop, Rv)
      ReinforcementSet.SetCvalueFromCclear(RSbot, Rv)
      ReinforcementSet.SetCvalueFromCclear(RSleft, Rv)
      ReinforcementSet.SetCvalueFromCclear(RSright, Rv)
    End Sub
    Public Sub SetCvalueAll(ByRef Cclear1 As Double, ByRef Rv As Rebar)
      ReinforcementSet.SetCvalueFromCclear(RStop, Rv, Cclear1)
      ReinforcementSet.SetCvalueFromCclear(RSbot, Rv, Cclear1)
      ReinforcementSet.SetCvalueFromCclear(RSleft, Rv, Cclear1)
      ReinforcementSet.SetCvalueFromCclear(RSright, Rv, Cclear1)
    End Sub
    ''' <summary>
    ''' Goes the other way from SetCvalueAll, deriving clear covers from the C values. The overload
    ''' passes C and the stirrup bar explicitly.
    ''' </summary>
    Public Sub SetCclearFromC()
      ReinforcementSet.SetCclearvalueFromC(RStop, Rv)
      ReinforcementSet.SetCclearvalueFromC(RSbot, Rv)
      ReinforcementSet.SetCclearvalueFromC(RSleft, Rv)
      ReinforcementSet.SetCclearvalueFromC(RSright, Rv)
    End Sub
    Public Sub SetCclearFromC(ByRef C As Double, ByRef Rv As Rebar)
      ReinforcementSet.SetCclearvalueFromC(RStop, Rv, C)
      ReinforcementSet.SetCclearvalueFromC(RSbot, Rv, C)
      ReinforcementSet.SetCclearvalueFromC(RSleft, Rv, C)
      ReinforcementSet.SetCclearvalueFromC(RSright, Rv, C)
    End Sub

  End Class
    ''' <summary>
    ''' Holds a steel beam with its x and y placement. IsInternal is what RescaleSection and the
    ''' describe functions use to tell outer beams from embedded ones.
    ''' </summary>
    Public Structure PositionedSteelBeam
        Public BM As SteelBeam
        Public x As Double
        Public y As Double
        Public IsInternal As Boolean
    End Structure


End Module
