''' <summary>
''' Models a two-node plane frame element whose local stiffness has no rotational stiffness at the
''' first node. It converts point and distributed loads into equivalent nodal forces and adds
''' stiffness and loads into global arrays, with three degrees of freedom per node. Calls must
''' follow this order: inputProperties and the load inputs first, then GlobalKbeam, and GlobalForce
''' or recordLoads. GlobalForce and recordLoads store the load terms in Po, which updateElements
''' later combines with forces from the solved displacements into Pn and D. GetNQM, GetNQMi and GetU
''' read Pn and D, so they give meaningful results only after updateElements. All arrays are used
''' from index 1 upward.
''' </summary>
Public Class Beam2DRi
	Public Sub New()
		Me.Pointloads = New List(Of FemPointLoad)()
		Me.DistributedLoads = New List(Of FemDistributedLoad)()
        Me.U = New Single(6,1) {}
        Me.Pe = New Single(6,1) {}
        Me.Po = New Single(6,1) {}
        Me.Pn = New Single(6,1) {}
        Me.D = New Single(4,1) {}
	End Sub
	Public Function getL() As Object
		Return Me.L
	End Function
	''' <summary>
	''' Node numbers arrive one-based and are stored zero-based, so nodes must be indexable by the
	''' zero-based number and expose x and y. L and theta are fixed here, so later node moves are
	''' not seen until this runs again. With nifem left at its default of 0 it is stored as -1, and
	''' the record output then writes node 0.
	''' </summary>
	Public Sub inputProperties(ByRef nodes As Object, ni As Object, nj As Object, E As Object, I As Object, A As Object, Optional nifem As Object = 0)
		Me.ni = ni - 1
		Me.nj = nj - 1
		Me.E = CSng(E)
		Me.A = CSng(A)
		Me.Iy = CSng(I)
		Me.nifem = nifem - 1
		Me.L = CSng(Math.Sqrt((nodes(Me.nj).x - nodes(Me.ni).x)^2 + (nodes(Me.nj).y - nodes(Me.ni).y)^2))
		' theta comes from Atan2, so it lies between -180 and 180 degrees.
		Me.theta = CSng(Math.Atan2(nodes(Me.nj).y - nodes(Me.ni).y, nodes(Me.nj).x - nodes(Me.ni).x))
	End Sub
	''' <summary>
	''' X is measured from node i along the element axis, giving a0 = X and b = L - X in
	''' GetEquivNodalForcesPoint. Loads accumulate until clearLoads.
	''' </summary>
	Public Sub inputPointLoad(x As Object, P As Object)
		Dim tempload As New FemPointLoad()
		tempload.X = CSng(x)
		tempload.P = CSng(P)
		Me.Pointloads.Add(tempload)
	End Sub
	''' <summary>
	''' Intensity varies linearly from w1 at x1 to w2 at x2. Entries with x1 = x2 stay in the list,
	''' but GlobalForce, recordLoads and GetNQM/GetNQMi skip them, because GetEquivNodalForcesDist
	''' divides by x2 - x1.
	''' </summary>
	Public Sub inputDistributedLoad(x1 As Object, x2 As Object, w1 As Object, w2 As Object)
		Dim tempload As New FemDistributedLoad()
		tempload.x1 = CSng(x1)
		tempload.x2 = CSng(x2)
		tempload.w1 = CSng(w1)
		tempload.w2 = CSng(w2)
		Me.DistributedLoads.Add(tempload)
	End Sub
	Public Sub clearLoads()
		Me.Pointloads.Clear()
		Me.DistributedLoads.Clear()
	End Sub
	Public Sub AddStiffnessToGlobalMatrix(ByRef GlobalK As Object)
		Me.GlobalKbeam(GlobalK)
	End Sub
	Public Sub AddLoadToGlobalLoadMatrix(ByRef GlobalF As Object)
		Me.GlobalForce(GlobalF)
	End Sub
	Public Sub updateElements(ByRef Ug As Single(,))
		' Node n owns rows 3n+1 to 3n+3 of Ug. For example, ni = 2 reads rows 7, 8 and 9.
		Me.U(1,1) = Ug(3*Me.ni+1,1)
		Me.U(2,1) = Ug(3*Me.ni+2,1)
		Me.U(3,1) = Ug(3*Me.ni+3,1)
		Me.U(4,1) = Ug(3*Me.nj+1,1)
		Me.U(5,1) = Ug(3*Me.nj+2,1)
		Me.U(6,1) = Ug(3*Me.nj+3,1)

		' D keeps the transverse displacement and the sign-flipped rotation of each end, in the
		' order GetU's shape functions multiply them.
		Me.D(1,1) = Me.U(2,1)
		Me.D(2,1) = - Me.U(3,1)
		Me.D(3,1) = Me.U(5,1)
		Me.D(4,1) = - Me.U(6,1)

		' Global displacements are rotated into element axes by T, then multiplied by the local
		' stiffness.
		Me.Pe = MatrixMod.multiplyMatrix(Me.getLocalK(), MatrixMod.multiplyMatrix(Me.getLocalT(), Me.U))

		' Rows 1 to 4 add Pe to Po, while rows 5 and 6 subtract it. If GlobalForce or recordLoads
		' has not set Po, Pn holds only displacement forces.
		Me.Pn(1,1) = Me.Po(1,1) + Me.Pe(1,1)
		Me.Pn(2,1) = Me.Po(2,1) + Me.Pe(2,1)
		Me.Pn(3,1) = Me.Po(3,1) + Me.Pe(3,1)
		Me.Pn(4,1) = Me.Po(4,1) + Me.Pe(4,1)
		Me.Pn(5,1) = Me.Po(5,1) - Me.Pe(5,1)
		Me.Pn(6,1) = Me.Po(6,1) - Me.Pe(6,1)
	End Sub
	Public Sub record(ByRef outputfile As Object)
		' Writes nifem, not ni, as the first node.
		outputfile.WriteLine(("Beam2D  " & (Me.nifem + 1) & " " & (Me.nj + 1) & " " & Me.E & " " & Me.A & " " & Me.Iy))
	End Sub
	Public Sub recordLoads(ByRef outputfile As Object)
		' Sums loads exactly as GlobalForce does and also overwrites Po, but writes the rotated
		' result as two pointload lines instead of adding it to a global vector.
		Dim Pquiv As Single(,) = New Single(6,1) {}
		Dim PGquiv As Single(,) = New Single(6,1) {}
		Dim pl As Integer
		For pl = 1 To Me.Pointloads.Count
			Dim P As Single(,) = Me.GetEquivNodalForcesPoint(Me.Pointloads(pl-1).X, Me.Pointloads(pl-1).P)
			PGquiv(2,1) = PGquiv(2,1) - P(2,1)
			PGquiv(3,1) = PGquiv(3,1) - P(3,1)
			PGquiv(5,1) = PGquiv(5,1) - P(5,1)
			PGquiv(6,1) = PGquiv(6,1) - P(6,1)

		Next pl
        For pl = 1 To Me.DistributedLoads.Count
            If Me.DistributedLoads(pl - 1).x1 <> Me.DistributedLoads(pl - 1).x2 Then
                Dim P As Single(,) = Me.GetEquivNodalForcesDist(Me.L, Me.DistributedLoads(pl - 1).x1, Me.DistributedLoads(pl - 1).x2, Me.DistributedLoads(pl - 1).w1, Me.DistributedLoads(pl - 1).w2)
                PGquiv(2, 1) = PGquiv(2, 1) - P(2, 1)
                PGquiv(3, 1) = PGquiv(3, 1) - P(3, 1)
                PGquiv(5, 1) = PGquiv(5, 1) - P(5, 1)
                PGquiv(6, 1) = PGquiv(6, 1) - P(6, 1)
            End If
		Next pl

		' Po is set from the load terms on each call of recordLoads or GlobalForce.
		Me.Po(2,1) = - PGquiv(2,1)
		Me.Po(3,1) = - PGquiv(3,1)
		Me.Po(5,1) = PGquiv(5,1)
		Me.Po(6,1) = PGquiv(6,1)

		If Me.theta <> 0 Then
			Pquiv = MatrixMod.multiplyMatrix(MatrixMod.TransposeMatrix(Me.getLocalT()), PGquiv)
		Else
			Pquiv = PGquiv
		End If
		outputfile.WriteLine(("pointload  " & (Me.nifem + 1) & " " & Pquiv(1,1) & " " & Pquiv(2,1) & " " & Pquiv(3,1)))
		outputfile.WriteLine(("pointload  " & (Me.nj + 1) & " " & Pquiv(4,1) & " " & Pquiv(5,1) & " " & Pquiv(6,1)))
	End Sub
	Public Function GetNQM(x As Object) As Object
		' Row 1 is axial force, row 2 is shear and row 3 is moment. Row 1 stays at Pn(1) because
		' no load here has an axial part.
		Dim G As Single(,) = New Single(4-1,1) {}
		G(1,1) = Me.Pn(1,1)
		G(2,1) = Me.Pn(2,1)
		G(3,1) = CSng(Me.Pn(3,1) + Me.Pn(2,1) * x)
		Dim pl As Integer
		For pl = 1 To Me.Pointloads.Count
			Dim Xp As Single = Me.Pointloads(pl-1).X
			' The strict comparison leaves out a load lying exactly at x.
			If x > Xp Then
				G(2,1) = G(2,1) + Me.Pointloads(pl-1).P
				G(3,1) = CSng(G(3,1) + Me.Pointloads(pl-1).P * (x - Xp))
			End If
		Next pl
		For pl = 1 To Me.DistributedLoads.Count
			If Me.DistributedLoads(pl-1).x1 <> Me.DistributedLoads(pl-1).x2 Then
				Dim lr As Single = Me.DistributedLoads(pl-1).x1
				Dim l2 As Single = Me.DistributedLoads(pl-1).x2
				Dim ar As Single = Me.DistributedLoads(pl-1).w1
				Dim a2 As Single = Me.DistributedLoads(pl-1).w2
				If x < lr Then
					G(2,1) = G(2,1)
					G(3,1) = G(3,1)
				ElseIf (x >= lr And x <= l2) Then
					Dim cl As Single = ar + (a2 - ar) * (x - lr) / (l2 - lr)
					G(2,1) = CSng(G(2,1) + ar * (x - lr) + ((cl - ar) * (x - lr)) / 2)
					G(3,1) = CSng(G(3,1) + (ar * (x - lr) * (x - lr)) / 2 + (((cl - ar) * (x - lr)) / 2 * (x - lr)) / 3)
				ElseIf x > l2 Then
					G(2,1) = G(2,1) + ar * (l2 - lr) + ((a2 - ar) * (l2 - lr)) / 2
					G(3,1) = CSng(G(3,1) + ar * (l2 - lr) * ((l2 - lr) / 2 + (x - l2)) + ((a2 - ar) * (l2 - lr)) / 2 * ((l2 - lr) / 3 + (x - l2)))
				End If
			End If

		Next pl
		Return G
	End Function
	Public Function GetNQMi(x As Object) As Object
		Dim G As Single(,) = New Single(4-1,1) {}
		G(1,1) = Me.Pn(1,1)
		G(2,1) = Me.Pn(2,1)
		G(3,1) = CSng(Me.Pn(3,1) + Me.Pn(2,1) * x)
		Dim pl As Integer
		For pl = 1 To Me.Pointloads.Count
			Dim Xp As Single = Me.Pointloads(pl-1).X
			' Identical to GetNQM apart from this test, which also leaves out loads within 0.01%
			' below x. For x=2 and Xp=1.9999, GetNQM counts the load but this function does not.
			If 0.9999 * x >= Xp Then
				G(2,1) = G(2,1) + Me.Pointloads(pl-1).P
				G(3,1) = CSng(G(3,1) + Me.Pointloads(pl-1).P * (x - Xp))
			End If
		Next pl
		For pl = 1 To Me.DistributedLoads.Count
			If Me.DistributedLoads(pl-1).x1 <> Me.DistributedLoads(pl-1).x2 Then
				Dim lr As Single = Me.DistributedLoads(pl-1).x1
				Dim l2 As Single = Me.DistributedLoads(pl-1).x2
				Dim ar As Single = Me.DistributedLoads(pl-1).w1
				Dim a2 As Single = Me.DistributedLoads(pl-1).w2
				If x < lr Then
					G(2,1) = G(2,1)
					G(3,1) = G(3,1)
				ElseIf (x >= lr And x <= l2) Then
					Dim cl As Single = ar + (a2 - ar) * (x - lr) / (l2 - lr)
					G(2,1) = CSng(G(2,1) + ar * (x - lr) + ((cl - ar) * (x - lr)) / 2)
					G(3,1) = CSng(G(3,1) + (ar * (x - lr) * (x - lr)) / 2 + (((cl - ar) * (x - lr)) / 2 * (x - lr)) / 3)
				ElseIf x > l2 Then
					G(2,1) = G(2,1) + ar * (l2 - lr) + ((a2 - ar) * (l2 - lr)) / 2
					G(3,1) = CSng(G(3,1) + ar * (l2 - lr) * ((l2 - lr) / 2 + (x - l2)) + ((a2 - ar) * (l2 - lr)) / 2 * ((l2 - lr) / 3 + (x - l2)))
				End If
			End If

		Next pl
		Return G
	End Function
	''' <summary>
	''' Combines cubic Hermite shape functions with D to give transverse deflection. At x=0 the
	''' result is D(1), and at x=L it is D(3).
	''' </summary>
	Public Function GetU(x As Object) As Object
		Dim temp1 As Single(,) = New Single(1,4) {}
		temp1(1,1) = CSng((2 * x^3 - 3 * x^2 * Me.L + Math.Pow(Me.L, 3)) / Math.Pow(Me.L, 3))
		temp1(1,2) = CSng((x^3 * Me.L - 2 * x^2 * Math.Pow(Me.L, 2) + x * Math.Pow(Me.L, 3)) / Math.Pow(Me.L, 3))
		temp1(1,3) = CSng((-2 * x^3 + 3 * x^2 * Me.L) / Math.Pow(Me.L, 3))
		temp1(1,4) = CSng((x^3 * Me.L - x^2 * Math.Pow(Me.L, 2)) / Math.Pow(Me.L, 3))
		Dim G2 As Single(,) = MatrixMod.multiplyMatrix(temp1, Me.D)
		Return G2(1,1)
	End Function
	Public Sub GlobalKbeam(ByRef GlobalK As Object)
		Dim Klocal As Single(,) = Me.getLocalK()
		Dim KGlobal As Single(,) = New Single(6,6) {}
		' T^T·K·T rotates the local stiffness into global axes. The product is skipped at theta =
		' 0, where T is the identity.
		If Me.theta <> 0 Then
			KGlobal = MatrixMod.multiplyMatrix(MatrixMod.multiplyMatrix(MatrixMod.TransposeMatrix(Me.getLocalT()), Klocal), Me.getLocalT())
		Else
			KGlobal = Klocal
		End If
		Dim i As Integer
		Dim j As Integer
		Dim ni2 As Integer
		Dim nj2 As Integer
		For i = 1 To 6
			For j = 1 To 6
				' Rows and columns 1 and 2 go to node i, and 4 to 6 go to node j. Row and column 3
				' of KGlobal are zero for any theta, so wherever index 3 lands it adds nothing.
				If i < 3 Then
					ni2 = Me.ni*3 + i
				Else
					ni2 = Me.nj*3 + i - 3
				End If
				If j < 3 Then
					nj2 = Me.ni*3 + j
				Else
					nj2 = Me.nj*3 + j - 3
				End If
				GlobalK(ni2, nj2) = GlobalK(ni2, nj2) + KGlobal(i,j)
			Next j
		Next i
	End Sub
	''' <summary>
	''' PGquiv starts at zero on each call, so Po is replaced rather than accumulated. GlobalF,
	''' however, keeps adding on every call.
	''' </summary>
	Public Sub GlobalForce(ByRef GlobalF As Object)
		Dim Pquiv As Single(,) = New Single(6,1) {}
		Dim PGquiv As Single(,) = New Single(6,1) {}
		Dim pl As Integer
		For pl = 1 To Me.Pointloads.Count
			Dim P As Single(,) = Me.GetEquivNodalForcesPoint(Me.Pointloads(pl-1).X, Me.Pointloads(pl-1).P)

			PGquiv(2,1) = PGquiv(2,1) - P(2,1)

			PGquiv(3,1) = PGquiv(3,1) - P(3,1)

			PGquiv(5,1) = PGquiv(5,1) - P(5,1)

			PGquiv(6,1) = PGquiv(6,1) - P(6,1)

		Next pl
        For pl = 1 To Me.DistributedLoads.Count
            If Me.DistributedLoads(pl - 1).x1 <> Me.DistributedLoads(pl - 1).x2 Then
                Dim P As Single(,) = Me.GetEquivNodalForcesDist(Me.L, Me.DistributedLoads(pl - 1).x1, Me.DistributedLoads(pl - 1).x2, Me.DistributedLoads(pl - 1).w1, Me.DistributedLoads(pl - 1).w2)
                PGquiv(2, 1) = PGquiv(2, 1) - P(2, 1)
                PGquiv(3, 1) = PGquiv(3, 1) - P(3, 1)
                PGquiv(5, 1) = PGquiv(5, 1) - P(5, 1)
                PGquiv(6, 1) = PGquiv(6, 1) - P(6, 1)
            End If
		Next pl

		' Node i rows of Po take the summed equivalent forces, and node j rows take their
		' negation.
		Me.Po(2,1) = - PGquiv(2,1)

		Me.Po(3,1) = - PGquiv(3,1)

		Me.Po(5,1) = PGquiv(5,1)

		Me.Po(6,1) = PGquiv(6,1)

		If Me.theta <> 0 Then
			Pquiv = MatrixMod.multiplyMatrix(MatrixMod.TransposeMatrix(Me.getLocalT()), PGquiv)
		Else
			Pquiv = PGquiv
		End If
		Dim i As Integer
		Dim ni2 As Integer
		For i = 1 To 6
			' Indices 1 to 3 go to node i and 4 to 6 to node j. For example, ni=0 and nj=1 give
			' rows 1 to 6 in order.
			If i <= 3 Then
				ni2 = Me.ni*3 + i
			Else
				ni2 = Me.nj*3 + i - 3
			End If
			GlobalF(ni2,1) = GlobalF(ni2,1) + Pquiv(i,1)
		Next i
	End Sub
	''' <summary>
	''' Row and column 3 are zero, so rotation at node i carries no stiffness. The transverse terms
	''' use 3EI in place of the 12EI and 4EI of a fully fixed element.
	''' </summary>
	Public Function getLocalK() As Object
		Dim KL As Single(,) = New Single(6,6) {}
		KL(1,1) = Me.E*Me.A/Me.L
		KL(2,2) = CSng(3*Me.E*Me.Iy/Math.Pow(Me.L, 3))
		KL(3,3) = 0
		KL(4,4) = Me.E*Me.A/Me.L
		KL(5,5) = CSng(3*Me.E*Me.Iy/Math.Pow(Me.L, 3))
		KL(6,6) = CSng((3*Me.E*Me.Iy/Me.L))
		KL(1,4) = - Me.E*Me.A/Me.L
		KL(4,1) = KL(1,4)
		KL(2,5) = CSng(- 3*Me.E*Me.Iy/Math.Pow(Me.L, 3))
		KL(5,2) = KL(2,5)
		KL(2,6) = CSng(- 3*Me.E*Me.Iy/Math.Pow(Me.L, 2))
		KL(6,2) = KL(2,6)
		KL(5,6) = CSng(3*Me.E*Me.Iy/Math.Pow(Me.L, 2))
		KL(6,5) = KL(5,6)
		Return KL
	End Function
	''' <summary>
	''' Standard plane rotation. At theta = 90°, row 1 is (0, 1) and row 2 is (-1, 0), mapping
	''' global y onto the local axial direction.
	''' </summary>
	Public Function getLocalT() As Object
		Dim TL As Single(,) = New Single(6,6) {}
		TL(1,1) = CSng(Math.Cos(Me.theta))
		TL(2,2) = CSng(Math.Cos(Me.theta))
		TL(1,2) = CSng(Math.Sin(Me.theta))
		TL(2,1) = CSng(- Math.Sin(Me.theta))
		TL(3,3) = 1
		TL(4,4) = TL(1,1)
		TL(5,5) = TL(2,2)
		TL(4,5) = TL(1,2)
		TL(5,4) = TL(2,1)
		TL(6,6) = 1
		Return TL
	End Function
	Public Function GetEquivNodalForcesDist(l As Object, ByRef x1 As Object, ByRef x2 As Object, ByRef w1 As Object, ByRef w2 As Object) As Object
		Dim PEquiv As Single(,) = New Single(6,1) {}
		Dim a0 As Single = x1
		Dim b As Single = 0
		b = CSng(l - a0 - b)
		Dim c As Single = x2 - x1
		' DPextra is minus the load's moment about node i divided by l. The uniform part w1·c acts
		' at a0+c/2 and the triangular part acts at a0+2c/3.
		Dim DPextra As Single = CSng((- ((w1 * c) * (c / 2 + a0) + ((w2 - w1) * c) / 2 * (2 * c / 3 + a0)) / l))
		' Together, R_i and DPextra sum to minus the total load.
		Dim R_i As Single = CSng(- (w1 + (w2 - w1) / 2) * c - DPextra)
		Dim S As Single = 0
		Dim x As Single = a0
		' S, M, mk, Q and Qk accumulate piecewise polynomial integrals over [0,a0], [a0,a0+c] and
		' [a0+c,l]. Each stage adds the term at the upper limit and subtracts it at the lower
		' limit.
		S = CSng(S + R_i * x^3 / (3 * l))
		x = 0
		S = CSng(S - (R_i * x^3) / (3 * l))
		x = a0 + c
		Dim M As Single = CSng(S + (x^2 * ((w1 - w2) * (10 * a0^3 - 20 * a0^2 * x + 15 * a0 * x^2 - 4 * x^3) + 5 * c * (6 * a0^2 * w1 - 8 * a0 * w1 * x + x * (8 * R_i + 3 * w1 * x)))) / (120 * c * l))
		x = a0
		Dim mk As Single = CSng(M - (x^2 * ((w1 - w2) * (10 * a0^3 - 20 * a0^2 * x + 15 * a0 * x^2 - 4 * x^3) + 5 * c * (6 * a0^2 * w1 - 8 * a0 * w1 * x + x * (8 * R_i + 3 * w1 * x)))) / (120 * c * l))
		x = l
		Dim Q As Single = CSng(mk + (- (c * (3 * a0 * (w1 + w2) + c * (w1 + 2 * w2)) * x^2) / 2 + (2 * R_i + c * (w1 + w2)) * x^3) / (6 * l))
		x = a0 + c
		Dim Qk As Single = CSng(Q - (- (c * (3 * a0 * (w1 + w2) + c * (w1 + 2 * w2)) * x^2) / 2 + (2 * R_i + c * (w1 + w2)) * x^3) / (6 * l))
		Dim GR As Single = l / 3
		' Dividing by l/3 turns the integral into the end moment placed in row 6.
		Dim Rk As Single = Qk / GR
		' Rk/l moves from row 2 to row 5, so the two shears still sum to minus the total load.
		PEquiv(2,1) = PEquiv(2,1) + (R_i - Rk / l)
		PEquiv(5,1) = PEquiv(5,1) + (DPextra + Rk / l)
		PEquiv(6,1) = PEquiv(6,1) + Rk
		Return PEquiv
	End Function
	''' <summary>
	''' Point load P at X from node i, where b is the distance to node j. At b = L/2 the rows are
	''' -5P/16, -11P/16 and -3PL/16. At b = L all of -P goes to row 2, and at b = 0 all of it goes to
	''' row 5.
	''' </summary>
	Public Function GetEquivNodalForcesPoint(X As Object, P As Object) As Object
		Dim a0 As Single = X
		Dim b As Single = L - a0
		Dim PEquiv As Single(,) = New Single(6,1) {}
		' Rows 2 and 5 sum to -P for any X, and row 3 stays zero to match the free rotation at
		' node i.
		PEquiv(2,1) = CSng((-1 * P * b^2) / L^2 / 2 * (3 - b / L))
		PEquiv(5,1) = - P / 2 * (2 - 3 * b^2 / L^2 + b^3 / L^3)
		PEquiv(6,1) = - P * a0 * b / 2 * (L + a0) / L^2
		Return PEquiv
	End Function
	Public type As Integer = 1
	''' <summary>
	''' ni and nj are zero-based global node indices.
	''' </summary>
	Public ni As Integer
	Public nj As Integer
	Public nifem As Integer
	Private E As Single
	Private A As Single
	Private Iy As Single
	Private L As Single
	Private theta As Single
	Private Pointloads As List(Of FemPointLoad)
	Private DistributedLoads As List(Of FemDistributedLoad)
	Private U As Single(,)
	Private Pe As Single(,)
	''' <summary>
	''' Po holds the load terms from the last GlobalForce or recordLoads call.
	''' </summary>
	Private Po As Single(,)
	''' <summary>
	''' Pn holds the end forces from the last updateElements call, and GetNQM and GetNQMi read them.
	''' </summary>
	Private Pn As Single(,)
	Private D As Single(,)
End Class
