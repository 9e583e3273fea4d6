' Builds 3D finite-element foundation models for footings carried on piles, then copies analysis
' results back into per-stage pile results. addPilegroup turns the footing outline into a cap slab
' and turns each pile's sections into beam segments shifted to the cap elevation. It ties each
' pile's first segment to the slab with springs, attaches loads and stores the assembly in
' foundations. getPilegroupFESlabforPY builds only the loaded cap slab, with a mesh size taken
' from the cap's extent. The Import routines then read forces and displacements from the first
' stored foundation or pile, matching points by relative position along the pile.
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_HelicalPileResults
Partial Class systematicFEMmodel3D

    Friend Sub addPilegroup(ByRef DS As MOD_DesignSection.DesignSection, ByRef F As MOD_Footings.Footing)
        Dim roundAccuracy As Integer = 2
        Dim X(), Y() As Double
        F.GeneratePathPTS(X, Y, True, False)
        Dim Nodes As New List(Of FEnode3D)
        For i = 0 To X.GetUpperBound(0)
            ' Path points are read from last to first, so the slab outline runs opposite to the
            ' generated path; every node sits at the cap elevation F.z.
            Nodes.Add(New FEnode3D(0, X(X.GetUpperBound(0) - i), Y(X.GetUpperBound(0) - i), F.z, 0))
        Next

        Dim ConvE As Double = GeneralInfo().ConvE
        ' In metric units the modulus factor becomes 1/ConvDX^2, so ConvDX = 1000 gives 1e-6.
        If GeneralInfo().UnitSystem = UnitSystem.metric Then ConvE = 1 / System.Math.Pow(GeneralInfo().ConvDX, 2)


        Dim W As New Plate3Dproperties
        Dim rhoi As Double = 1
        ' A zero factor removes the cap's self-weight while keeping its stiffness.
        If F.IgnorePileCapWeight = True Then rhoi = 0
        ' Default mesh size 6/(refinement+1): a refinement of 2 gives 2; a user mesh size replaces
        ' it.
        Dim defaultDmesh As Double = 6 / (DS.meshrefinement + 1)
        If DS.userMesh = True Then defaultDmesh = DS.meshraftFEM
        Dim capSlab As New FEslab3D(F.TAG + "Cap", Nodes, F.T, ConvE * Concrete(F.ConcMatIndex).E, Concrete(F.ConcMatIndex).v, rhoi * Concrete(F.ConcMatIndex).g, defaultDmesh, F.IsActive, F.TreatAsPileRaft, New Double() {-1, 0, 0}, New Double() {0, -1, 0})

        Dim pileBaseFoundation As New FEfoundation3D(F.TAG, capSlab, True)

        For i = 0 To F.Piles.Count - 1
            Dim BeamList As New List(Of FEgenericBeam3D)

            Dim Sect As New List(Of Graphics3DbeamSection)
            Dim l As List(Of Lsection)
            Dim Elem As List(Of FEbeamEuler3D)
            If F.Piles(i).MyPile.MyPile.IsHelical = True Then
                Dim H = MOD_3D_Project.HelicalAnchors(F.Piles(i).MyPile.MyPile.Index)
                ' Helical piles take their elements, graphic sections and length list from the
                ' helical builder; other piles read them from the pile's Li list below.
                Elem = ListOfPileElementsHelical(H, Sect, F.Piles(i).MyPile.MyPile, l)
            Else
                Elem = ListOfPileElements(F.Piles(i).MyPile.MyPile)
                l = F.Piles(i).MyPile.MyPile.Li
                For s = 0 To Elem.Count - 1
                    Sect.Add(getPileGraphicOjbject(MOD_3D_Project.Project3D.NonHelicalSections(F.Piles(i).MyPile.MyPile.Li(s).NonHelicalIndex), Color.IndianRed))

                Next
            End If

            ' Elem, Sect and l are read at the same index j, so all three must have the same
            ' length and order.
            For j = 0 To Elem.Count - 1
                Dim N1 As FEnode3D = F.Piles(i).MyPile.MyPile.getNodeAtL(l(j).Li)
                Dim N2 As FEnode3D = F.Piles(i).MyPile.MyPile.getNodeAtL(l(j).Lf)
                ' Node elevations move by the cap-to-pile offset so the pile top follows the cap:
                ' F.z = 0 and pile Z = -1 lifts both nodes by 1.
                N1.z = N1.z + (F.z - F.Piles(i).MyPile.MyPile.Z)
                N2.z = N2.z + (F.z - F.Piles(i).MyPile.MyPile.Z)
                Dim Sec As Graphics3DbeamSection = Sect(j)

                ' Coordinates are rounded to two decimals so the shared end of one segment and the
                ' start of the next compare equal despite tiny floating differences.
                Dim sgm As New FEgenericBeam3D("MyPile" & i.ToString & "sec" & j.ToString, 1, System.Math.Round(N1.x, roundAccuracy), System.Math.Round(N1.y, roundAccuracy), System.Math.Round(N1.z, roundAccuracy), System.Math.Round(N2.x, roundAccuracy), System.Math.Round(N2.y, roundAccuracy), System.Math.Round(N2.z, roundAccuracy), F.IsActive, Sec, True)
                ' Stiffness values from the Euler element replace those implied by the graphic
                ' section.
                sgm.ModifyProperties(Elem(j).E, Elem(j).G, Elem(j).A, Elem(j).Iy, Elem(j).Iz, Elem(j).J, 0, 0)
                BeamList.Add(sgm)
            Next

            Dim pile As New FEpile3D("MyPile" & i.ToString, F.IsActive, BeamList)
            pile.ConnectSegment()

            ' Only the first segment is tied to the cap; a fixed head gets 9e7 in all six spring
            ' terms, while a pinned head keeps 9e7 in the first three and only 10 in the last
            ' three.
            If F.Piles(i).PileIsFixed = True Then
                pile.pileSegments(0).addBeamToSlabConnection(pileBaseFoundation.slab.tag, 2, 90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0)
            Else
                pile.pileSegments(0).addBeamToSlabConnection(pileBaseFoundation.slab.tag, 2, 90000000.0, 90000000.0, 90000000.0, 10, 10, 10)
            End If
            pileBaseFoundation.AddPile(pile)

        Next
        ' Loads are attached before the foundation joins the foundations list.
        addPilegroupLoads(F, DS, pileBaseFoundation)
        foundations.Add(pileBaseFoundation)

        DKlegacyRedim(F)

    End Sub
    Friend Function getPilegroupFESlabforPY(ByRef DS As MOD_DesignSection.DesignSection, ByRef F As MOD_Footings.Footing, ByRef stg As Integer) As FEslab3D
        Dim X(), Y() As Double
        F.GeneratePathPTS(X, Y, True, False)
        Dim Nodes As New List(Of FEnode3D)
        For i = 0 To X.GetUpperBound(0)
            Nodes.Add(New FEnode3D(0, X(X.GetUpperBound(0) - i), Y(X.GetUpperBound(0) - i), F.z, 0))
        Next

        Dim ConvE As Double = GeneralInfo().ConvE
        If GeneralInfo().UnitSystem = UnitSystem.metric Then ConvE = 1 / System.Math.Pow(GeneralInfo().ConvDX, 2)


        Dim W As New Plate3Dproperties
        Dim rhoi As Double = 1
        If F.IgnorePileCapWeight = True Then rhoi = 0
        ' Mesh size is the cap's short side halved and divided by refinement+1: a 4 by 2 cap with
        ' refinement 1 gives 2/2/2 = 0.5.
        Dim defaultDmesh As Double = getDmesh(Nodes) / (DS.meshrefinement + 1) / 2
        If DS.userMesh = True Then defaultDmesh = DS.meshraftFEM
        Dim pyCapSlabinPiling As New FEslab3D(F.TAG + "Cap", Nodes, F.T, ConvE * Concrete(F.ConcMatIndex).E, Concrete(F.ConcMatIndex).v, rhoi * Concrete(F.ConcMatIndex).g, defaultDmesh, F.IsActive, F.TreatAsPileRaft, New Double() {-1, 0, 0}, New Double() {0, -1, 0})
        addPilegroupLoadsPY(F, DS, stg, pyCapSlabinPiling)
        getPilegroupFESlabforPY = pyCapSlabinPiling
    End Function


    ''' <summary>
    ''' Takes the bounding box of the perimeter and returns its shorter side, so a 10 by 3 outline
    ''' gives 3; an empty list leaves every bound at 0 and returns 0.
    ''' </summary>
    Function getDmesh(ByRef Perimeter As List(Of FEnode3D)) As Double
        Dim minX, minY As Double
        Dim maxX, maxY As Double
        If Perimeter.Count > 0 Then
            minX = Perimeter(0).x
            maxX = Perimeter(0).x
            minY = Perimeter(0).y
            maxY = Perimeter(0).y
        End If
        For i = 0 To Perimeter.Count - 1
            minX = Math.Min(minX, Perimeter(i).x)
            maxX = Math.Max(maxX, Perimeter(i).x)
            minY = Math.Min(minY, Perimeter(i).y)
            maxY = Math.Max(maxY, Perimeter(i).y)
        Next
        Dim [Long] As Double = Math.Max(maxX - minX, maxY - minY)
        Dim [short] As Double = Math.Min(maxX - minX, maxY - minY)
        Dim meshSize As Double = Math.Min(maxX - minX, maxY - minY)
        'This one below forces the mesh to get inside and elongate the short side... 
        If [short] * 8 < [Long] Then meshSize = Math.Max(meshSize, [short] / 4)
        getDmesh = meshSize
    End Function
    Friend Sub ImportPilegroupProperties(ByRef DS As MOD_DesignSection.DesignSection, ByRef stg As Integer, ByRef F As MOD_Footings.Footing)
        For i = 0 To F.Piles.Count - 1
            ' Pile i of the footing is matched to pile i of the first stored foundation, so both
            ' lists must keep the same order.
            ParsePilePropertiesToStressPoint(F.Piles(i).MyPile.MyRes.StressPoints(stg), foundations(0).piles(i))
        Next
    End Sub


    Friend Sub ImportPileProperties(ByRef DS As MOD_DesignSection.DesignSection, ByRef stg As Integer, ByRef pile As MOD_PileClass.Pile)
        ParsePilePropertiesToStressPoint(pile.MyRes.StressPoints(stg), piles(0))
    End Sub

    ''' <summary>
    ''' Each stress point c gets a relative position Lstar, its distance from the first point over
    ''' the first-to-last distance. Stress points at 0, 5 and 10 along the pile give 0, 0.5 and 1.
    ''' That fraction is placed on the straight line from the first segment's start to the last
    ''' segment's end. The first segment containing the point supplies the results, at distance Ls
    ''' from that segment's start. Points found on no segment keep their previous values.
    ''' </summary>
    Sub ParsePilePropertiesToStressPoint(ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef pile As FEpile3D)
        Dim dx As Double = 0.01
        For c = 0 To stress.X.Count - 1
            Dim Lstar As Double = Math.Sqrt((stress.X(c) - stress.X(0)) ^ 2 + (stress.Y(c) - stress.Y(0)) ^ 2 + (stress.Z(c) - stress.Z(0)) ^ 2) / Math.Sqrt((stress.X.Last() - stress.X(0)) ^ 2 + (stress.Y.Last() - stress.Y(0)) ^ 2 + (stress.Z.Last() - stress.Z(0)) ^ 2)
            Dim xs = pile.pileSegments(0).xs + Lstar * (pile.pileSegments.Last.xf - pile.pileSegments(0).xs)
            Dim ys = pile.pileSegments(0).ys + Lstar * (pile.pileSegments.Last.yf - pile.pileSegments(0).ys)
            Dim zs = pile.pileSegments(0).zs + Lstar * (pile.pileSegments.Last.zf - pile.pileSegments(0).zs)
            For Each E As FEgenericBeam3D In pile.pileSegments
                Dim Ls = Math.Sqrt((xs - E.xs) ^ 2 + (ys - E.ys) ^ 2 + (zs - E.zs) ^ 2)
                If E.Line.isInLineSegment(xs, ys, zs) Then
                    ' Axial force is stored with the sign reversed.
                    stress.PYpileRES(c).Paxial = -E.GetN(Ls)
                    stress.PYpileRES(c).PaxialBot = -E.GetN(Ls)
                    ' Moments and shears are sampled 0.01 after and before the point to give
                    ' bottom and top values either side of any jump there.
                    stress.PYpileRES(c).MBOT_XX = E.GetM1(Ls + dx)
                    stress.PYpileRES(c).MTOP_XX = E.GetM1(Ls - dx)
                    stress.PYpileRES(c).VBOT_XX = E.GetQ2(Ls + dx)
                    stress.PYpileRES(c).VTOP_XX = E.GetQ2(Ls - dx)
                    stress.PYpileRES(c).MBOT_YY = E.GetM2(Ls + dx)
                    stress.PYpileRES(c).MTOP_YY = E.GetM2(Ls - dx)
                    stress.PYpileRES(c).VBOT_YY = E.GetQ1(Ls + dx)
                    stress.PYpileRES(c).VTOP_YY = E.GetQ1(Ls - dx)
                    stress.PYpileRES(c).DX = E.GetDX(Ls)
                    stress.PYpileRES(c).DY = E.GetDY(Ls)
                    stress.PYpileRES(c).DZ = E.GetDZ(Ls)
                    stress.PYpileRES(c).RX = E.GetRX(Ls)
                    stress.PYpileRES(c).RY = E.GetRY(Ls)
                    stress.PYpileRES(c).RZ = E.GetRZ(Ls)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds one Euler beam per length section of the pile, taking area, modulus and inertias from
    ''' the section's elastic properties after unit conversion. End nodes are left unset here;
    ''' addPilegroup places the segments itself.
    ''' </summary>
    Function ListOfPileElements(ByRef p As MOD_Helical.Helical_Pile) As List(Of FEbeamEuler3D)
        ListOfPileElements = New List(Of FEbeamEuler3D)
        Dim eleCount As Integer = -1
        For Each E As Lsection In p.Li
            Dim s As ParentSection = CType(MOD_3D_Project.Project3D.NonHelicalSections(E.NonHelicalIndex), ParentSection)

            Dim ConvI4 As Double = System.Math.Pow(MOD_3D_Project.Project3D.GeneralInfo.ConvDX, 4)
            Dim ConvI2 As Double = System.Math.Pow(MOD_3D_Project.Project3D.GeneralInfo.ConvDX, 2)
            Dim ConvL As Double = MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            Dim ConvE As Double
            ' The modulus factor follows the same metric rule as the cap slab.
            If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = UnitSystem.metric Then ConvE = 1 / System.Math.Pow(MOD_3D_Project.Project3D.GeneralInfo.ConvDX, 2) Else ConvE = MOD_3D_Project.Project3D.GeneralInfo.ConvE
            Dim eX As ElasticSection = CType(s.getElasticSection(0, ConvI2, ConvL, ConvE, ConvI4, False, 0, 0), ElasticSection)
            Dim E1 As Double = eX.getE
            ' Dividing by 2.3 matches G = E/(2(1+v)) with v = 0.15.
            Dim G As Double = E1 / 2.3
            Dim Iy As Double = eX.getIy
            Dim Iz As Double = eX.GetIz
            Dim Ar As Double = eX.getA
            ' Iy = Iz = 1 gives J = 2.
            Dim J As Double = Iy + Iz
            Dim PilePoint1 As FEnode3D
            Dim PilePoint2 As FEnode3D
            Dim B As New FEbeamEuler3D(eleCount, PilePoint1, PilePoint2, Ar, E1, G, Iy, Iz, J, 0, 0)
            ' Mass per length is the section area times the unit weight of concrete material 0,
            ' whichever material the section uses.
            B.Mass = Ar * MOD_3D_Project.Project3D.Concrete(0).g
            ListOfPileElements.Add(B)
        Next
    End Function


End Class
