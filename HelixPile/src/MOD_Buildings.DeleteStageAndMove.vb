' Keeps a building's per-stage data consistent when a construction stage is deleted, moves
' connected elements after a footing moves, shifts single elements vertically, copies general
' settings to another building and converts units. DeleteStage shifts later stages down one slot,
' shrinks IsActive, then has each footing, floor, column and beam resize its own per-stage arrays
' to the new upper bound, and finally resizes BaseArea. MoveBuilding_Footing pushes the footing
' position to the column stack, floor joints and beam ends, then rebuilds wall endpoints from the
' floor joints, so walls must come last. ModifyUnits converts general parameters first and then
' each element collection, each collection inside its own Try.
#Region "Imports"

Imports System.Data.SqlTypes
Imports System.Numerics

#End Region


Partial Module MOD_Buildings

    Partial Class Building



#Region "STAGE CONSTRUCTION"

        'ERASE STAGE FOR BUILDING...
        Public Sub DeleteStage(ByRef nDEL As Integer,
                               ByRef DS As DesignSection,
                               ByRef P3 As Project3D_Deep)

            ' IXmax is the upper bound of the stage list. When it is 0 (a single stage) the whole
            ' compression block is skipped, so the last remaining stage is never removed, though
            ' BaseArea below is still resized to the unchanged count.
            Dim IXmax As Integer = IsActive.GetUpperBound(0)
            If IXmax > 0 Then
                'NEED TO COMPRESS LIST DUE TO DELETE:
                For I = nDEL To IXmax - 1
                    ' Stages are copied down in ascending order so each source is read before it
                    ' is overwritten. Example: stages 0..4 with nDEL = 1 copy 2 to 1, 3 to 2 and 4
                    ' to 3; slot 4 is then dropped by the ReDim below.
                    CopyStage(I + 1, I, DS, P3)
                Next I
                IXmax -= 1
                ' ReDim Preserve keeps slots 0..IXmax and discards the now-duplicated last slot.
                ReDim Preserve IsActive(0 To IXmax)

                'COMPRESS FOOTING LIST:
                Try
                    Dim imax As Integer = Foot.GetUpperBound(0)
                    Dim jmax As Integer = Foot.GetUpperBound(1)
                    For I = 0 To imax
                        For j = 0 To jmax
                            ' Footings receive the deleted stage index itself, whereas floors,
                            ' columns and beams below are only given the new stage upper bound.
                            Foot(I, j).Erase_Stage(nDEL, DS)
                        Next j
                    Next I
                Catch ex As Exception
                    ' Footing errors are reported to the user; the floor, column, beam and
                    ' BaseArea blocks swallow their errors silently.
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": ERROR DELETING STAGE FOR BUILDING FOOTINGS")
                End Try

                'COMPRESS FLOOR LIST:
                Try
                    Dim KMAX As Integer
                    Dim imax As Integer = Floors.GetUpperBound(0)
                    Dim jmax As Integer = Floors.GetUpperBound(1)
                    Dim kmaxFL As Integer = Floors.GetUpperBound(2)
                    For K = 0 To kmaxFL
                        For I = 0 To imax
                            For j = 0 To jmax
                                Try
                                    ' KMAX is the upper bound of this floor's joint array; if X
                                    ' cannot be read the fallback 3 is used instead.
                                    KMAX = Floors(I, j, K).X.GetUpperBound(0)
                                Catch ex As Exception
                                    KMAX = 3
                                End Try
                                ' The joint bound is passed through so the floor can resize arrays
                                ' sized by both joint and stage.
                                Floors(I, j, K).Redim_ForStages(IXmax, KMAX)
                            Next j
                        Next I
                    Next K
                Catch ex As Exception

                End Try

                'COMPRESS COLUMN LIST:
                Try
                    Dim imax As Integer = Columns.GetUpperBound(0)
                    Dim jmax As Integer = Columns.GetUpperBound(1)
                    Dim kMAXCOL As Integer = Columns.GetUpperBound(2)
                    For K = 0 To kMAXCOL
                        For I = 0 To imax
                            For j = 0 To jmax
                                ' Columns have no joint dimension, so only the new stage upper
                                ' bound is passed.
                                Columns(I, j, K).Redim_ForStages(IXmax)
                            Next j
                        Next I
                    Next K
                Catch ex As Exception

                End Try

                'COMPRESS BEAMS():
                Try
                    Dim KMAX As Integer
                    Dim imax As Integer = Beams.GetUpperBound(0)
                    For I = 0 To imax
                        Try
                            ' The first dimension of SupportsItems counts the beam's supported
                            ' items; if it cannot be read, 0 is used.
                            KMAX = Beams(I).SupportsItems.GetUpperBound(0)
                        Catch ex As Exception
                            KMAX = 0
                        End Try
                        Beams(I).Redim_ForStages(IXmax, KMAX)
                    Next I
                Catch ex As Exception

                End Try
            End If

            'COMPRESS BASE AREA LOAD
            Try
                ' IsActive is read again here, after any shrink above, so BaseArea's three arrays
                ' follow the current stage count.
                Dim imax As Integer = IsActive.GetUpperBound(0)
                ReDim Preserve BaseArea.IsActive(0 To imax)
                ReDim Preserve BaseArea.qZ(0 To imax)
                ReDim Preserve BaseArea.Z(0 To imax)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Each CopyStage helper copies stage slot N1 into slot N2 for one element, overwriting N2.
        ''' </summary>
        Public Sub CopyStage_BuildingWall(ByRef B As BuildingWall,
                                          ByRef N1 As Integer,
                                          ByRef N2 As Integer)
            B.IsActive(N2) = B.IsActive(N1)
        End Sub
        Public Sub CopyStage_BuildingColumn(ByRef C As BuildingColumn,
                                            ByRef N1 As Integer,
                                            ByRef N2 As Integer)
            C.IsActive(N2) = C.IsActive(N1)
            C.IsSupportedOnCol(N2) = C.IsSupportedOnCol(N1)
            C.IsSupportedOnFooting(N2) = C.IsSupportedOnFooting(N1)
            C.IsSupportingCol(N2) = C.IsSupportingCol(N1)
            C.Pb(N2) = C.Pb(N1)
            C.Pt(N2) = C.Pt(N1)
        End Sub
        Public Sub CopyStage_BuildingBeam(ByRef B As BuildingBeam,
                                          ByRef N1 As Integer,
                                          ByRef N2 As Integer)
            B.IsActive(N2) = B.IsActive(N1)
            B.IsSupportedOnCol(N2) = B.IsSupportedOnCol(N1)
            B.R1z(N2) = B.R1z(N1)
            B.R2z(N2) = B.R2z(N1)
            ' The first dimension of SupFL_I indexes supported items and the second is the stage;
            ' SupFL_J, SupFL_K and SupportsItems are indexed with the same bounds.
            For I = 0 To B.SupFL_I.GetUpperBound(0)
                B.SupFL_I(I, N2) = B.SupFL_I(I, N1)
                B.SupFL_J(I, N2) = B.SupFL_J(I, N1)
                B.SupFL_K(I, N2) = B.SupFL_K(I, N1)
                B.SupportsItems(I, N2) = B.SupportsItems(I, N1)
            Next I
        End Sub


#End Region

#Region "MIRROR"
        ''' <summary>
        ''' Copies the building-wide settings from this building into B2; wall settings go through
        ''' each wall object's Copy method, while the element arrays (Foot, Columns, Floors, Beams,
        ''' Walls) are not touched.
        ''' </summary>
        Public Sub Copy_BuildingGeneralParameters(ByRef B2 As Building)
            BasementWall.Copy(B2.BasementWall)
            B2.BeamDENS = BeamDENS
            B2.BeamSec = BeamSec
            B2.ColDENS = ColDENS
            B2.ColSec = ColSec
            B2.DL = DL
            B2.DLB = DLB
            ExteriorWall.Copy(B2.ExteriorWall)
            B2.FloorT = FloorT
            B2.FloorTB = FloorTB
            B2.FloorTBase = FloorTBase
            B2.FootBx = FootBx
            B2.FootBy = FootBy
            B2.FootT = FootT
            B2.GradeBeam = GradeBeam
            B2.GradeEL = GradeEL
            B2.H = H
            B2.HasBasementWalls = HasBasementWalls
            B2.HasBeams = HasBeams
            B2.HasExteriorWalls = HasExteriorWalls
            B2.HasGradeBeams = HasGradeBeams
            B2.HasInteriorWalls = HasInteriorWalls
            B2.Hb = Hb
            B2.IncludeReliefLoad = IncludeReliefLoad
            InteriorWall.Copy(B2.InteriorWall)
            B2.LL = LL
            B2.LLB = LLB
            B2.Name = Name
            B2.nBasement = nBasement
            B2.nFloors = nFloors
            B2.nXcol = nXcol
            B2.nYcol = nYcol
            B2.ShortVersion = ShortVersion
            B2.ShowName = ShowName
            B2.THETA = THETA
            B2.X0 = X0
            B2.Xwidth = Xwidth
            B2.Y0 = Y0
            B2.Ywidth = Ywidth
        End Sub
        ''' <summary>
        ''' MemberwiseClone makes a shallow copy, so the returned list is new but each clone shares
        ''' arrays and reference-type fields with its original; changing an element inside a clone's
        ''' Foot or Columns array also changes the original.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of Building)) As List(Of Building)
            Dim L2 As New List(Of Building)
            For Each B In L
                Dim B2 As Building = CType(B.MemberwiseClone, Building)
                L2.Add(B2)
            Next
            Return L2
        End Function

#End Region
        ''' <summary>
        ''' i and j index the footing grid, which is the same grid as the first two dimensions of
        ''' Columns and the Sup_ColIndexI/J values stored on floor joints and beam ends.
        ''' </summary>
        Public Sub MoveBuilding_Footing(ByRef i As Integer, ByRef j As Integer)
            'CALLED WHEN FOOTING XF,Yf is modified
            Dim Xtmp As Double = Foot(i, j).x
            Dim Ytmp As Double = Foot(i, j).y
            Dim korig As Integer
            Dim ih As Integer
            Dim Ihmax As Integer

            'MOVE SUPPORT COLUMNS:
            Try
                ' Every level of the column stack at (i, j) gets both base and top set to the
                ' footing's plan position, so the stack stays vertical above the footing.
                For k = 0 To Columns.GetUpperBound(2)
                    Columns(i, j, k).Xb = Xtmp
                    Columns(i, j, k).Yb = Ytmp
                    Columns(i, j, k).Xt = Xtmp
                    Columns(i, j, k).Yt = Ytmp
                Next k
            Catch ex As Exception

            End Try

            'MOVE FLOOR JOINTS SUPPORTED BY i,j column:
            Try
                Dim imaxFL As Integer = Floors.GetUpperBound(0)
                Dim jmaxFL As Integer = Floors.GetUpperBound(1)
                For kFL = 0 To Floors.GetUpperBound(2)
                    For iFL = 0 To imaxFL
                        For jFL = 0 To jmaxFL
                            ' Ihmax is the joint upper bound of this floor; only joints whose
                            ' support indices name column (i, j) are moved.
                            Ihmax = Floors(iFL, jFL, kFL).X.GetUpperBound(0)

                            For ih = 0 To Ihmax
                                If Floors(iFL, jFL, kFL).Sup_ColIndexI(ih) = i And Floors(iFL, jFL, kFL).Sup_ColIndexJ(ih) = j Then
                                    Floors(iFL, jFL, kFL).X(ih) = Xtmp
                                    Floors(iFL, jFL, kFL).Y(ih) = Ytmp
                                End If
                            Next ih
                        Next jFL
                    Next iFL
                Next kFL
            Catch ex As Exception

            End Try

            'MOVE BEAM JOINTS SUPPORTED BY i,j column:
            Try
                For kB = 0 To Beams.GetUpperBound(0)
                    ' Each beam end is tested on its own, so a beam whose ends are both tied to
                    ' (i, j) gets both ends moved.
                    If Beams(kB).Sup_ColIndex1I = i And Beams(kB).Sup_ColIndex1J = j Then
                        Beams(kB).X1 = Xtmp
                        Beams(kB).Y1 = Ytmp
                    End If
                    If Beams(kB).Sup_ColIndex2I = i And Beams(kB).Sup_ColIndex2J = j Then
                        Beams(kB).X2 = Xtmp
                        Beams(kB).Y2 = Ytmp
                    End If
                Next kB
            Catch ex As Exception

            End Try

            'MOVE WALLS
            Try
                Dim IY1 As Integer
                Dim imax As Integer
                imax = Walls.GetUpperBound(0)
                ' Walls are rebuilt only when the wall list has at least one entry; imax is then
                ' reused for the floor bound.
                If imax >= 0 Then
                    imax = Floors.GetUpperBound(0)
                    Dim jmax As Integer = Floors.GetUpperBound(1)
                    Dim kmax As Integer = Floors.GetUpperBound(2)
                    For kFL = 0 To kmax
                        For iFL = 0 To imax
                            For jFL = 0 To jmax

                                ' Wall ih runs from joint ih to joint ih + 1, and the last joint
                                ' wraps to joint 0. Example: with joints 0..3, a wall at joint 3
                                ' runs from joint 3 to joint 0.
                                IY1 = Floors(iFL, jFL, kFL).X.GetUpperBound(0) 'NUMBER OF INPUT ITEMS
                                For ih = 0 To IY1
                                    ' Only column 0 of HasWall is checked; every flagged wall is
                                    ' recomputed from the current floor joints, not just walls
                                    ' touching the moved joints.
                                    If Floors(iFL, jFL, kFL).HasWall(ih, 0) Then
                                        ' WallIndex maps the floor joint to its entry in Walls,
                                        ' whose plan endpoints are overwritten.
                                        korig = Floors(iFL, jFL, kFL).WallIndex(ih)
                                        If ih < IY1 Then
                                            Walls(korig).xb1 = Floors(iFL, jFL, kFL).X(ih)
                                            Walls(korig).yb1 = Floors(iFL, jFL, kFL).Y(ih)
                                            Walls(korig).xb2 = Floors(iFL, jFL, kFL).X(ih + 1)
                                            Walls(korig).yb2 = Floors(iFL, jFL, kFL).Y(ih + 1)
                                        Else
                                            Walls(korig).xb1 = Floors(iFL, jFL, kFL).X(ih)
                                            Walls(korig).yb1 = Floors(iFL, jFL, kFL).Y(ih)
                                            Walls(korig).xb2 = Floors(iFL, jFL, kFL).X(0)
                                            Walls(korig).yb2 = Floors(iFL, jFL, kFL).Y(0)
                                        End If
                                    End If
                                Next ih
                            Next jFL
                        Next iFL
                    Next kFL
                End If
                ih = ih
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' The Move_ helpers shift only elevations by DZ; plan coordinates are left unchanged.
        ''' </summary>
        Public Sub Move_BuildingWall(ByRef BW As BuildingWall, ByRef DZ As Double)
            BW.zb += DZ
        End Sub
        Public Sub Move_BuildingColumn(ByRef BC As BuildingColumn, ByRef DZ As Double)
            BC.Zb += DZ
            BC.Zt += DZ
        End Sub
        Public Sub Move_BuildingFloor(ByRef BF As Floor, ByRef DZ As Double)
            BF.Z += DZ
        End Sub
        ''' <summary>
        ''' Both beam ends are shifted, so the beam's slope is unchanged.
        ''' </summary>
        Public Sub Move_BuildingBeam(ByRef BM As BuildingBeam, ByRef DZ As Double)
            BM.Z2 += DZ
            BM.Z1 += DZ
        End Sub

#Region "UNITS"
        ''' <summary>
        ''' Because each collection has its own Try, an error stops only that collection: it may be
        ''' left partly converted while later collections are still converted.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_BldgGeneralParameters(U, DoRound)

            Try
                Dim imax As Integer = Foot.GetUpperBound(0)
                Dim jmax As Integer = Foot.GetUpperBound(1)
                For I = 0 To imax
                    For j = 0 To jmax
                        Foot(I, j).UnitConvert_Footing(U, DoRound)
                    Next j
                Next I
            Catch ex As Exception

            End Try
            Try
                Dim imax As Integer = Columns.GetUpperBound(0)
                Dim jmax As Integer = Columns.GetUpperBound(1)
                Dim kmax As Integer = Columns.GetUpperBound(2)
                For K = 0 To kmax
                    For I = 0 To imax
                        For j = 0 To jmax
                            Columns(I, j, K).ModifyUnits(U, DoRound)
                        Next j
                    Next I
                Next K
            Catch ex As Exception

            End Try
            Try
                Dim imax As Integer = Beams.GetUpperBound(0)
                For I = 0 To imax
                    Beams(I).ModifyUnits_BuildingBeam(U, DoRound)
                Next I
            Catch ex As Exception

            End Try
            Try
                Dim imax As Integer = Floors.GetUpperBound(0)
                Dim jmax As Integer = Floors.GetUpperBound(1)
                Dim kmax As Integer = Floors.GetUpperBound(2)
                For K = 0 To kmax
                    For I = 0 To imax
                        For j = 0 To jmax
                            Floors(I, j, K).ModifyUnits(U, DoRound)
                        Next j
                    Next I
                Next K
            Catch ex As Exception

            End Try
            Try
                Dim imax As Integer = Walls.GetUpperBound(0)
                For I = 0 To imax
                    Walls(I).ModifyUnits(U, DoRound)
                Next I
            Catch ex As Exception

            End Try
        End Sub
        Public Sub ModifyUnits_BldgGeneralParameters(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ' Densities are scaled by force over length cubed. Example: U.F = 1 and U.L = 2 divide
            ' each density by 8.
            ColDENS *= U.F / U.L ^ 3
            BeamDENS *= U.F / U.L ^ 3

            ' DoRound is passed on only to the section, wall and element converters; the scalar
            ' values in this method are scaled without rounding.
            ModifyUnits_BuildingSection(GradeBeam, U, DoRound)
            ModifyUnits_BuildingSection(BeamSec, U, DoRound)
            ModifyUnits_BuildingSection(ColSec, U, DoRound)

            ' Loads DL, DLB, LL and LLB use the factor U.S, while thicknesses, footing sizes,
            ' heights, elevations and plan extents use U.L.
            DL *= U.S
            DLB *= U.S
            FloorT *= U.L
            FloorTB *= U.L
            FloorTBase *= U.L
            FootBx *= U.L
            FootBy *= U.L
            FootT *= U.L
            GradeEL *= U.L
            H *= U.L
            Hb *= U.L
            LL *= U.S
            LLB *= U.S

            X0 *= U.L
            Y0 *= U.L
            Xwidth *= U.L
            Ywidth *= U.L

            ' Each wall settings object converts its own fields, after the building's scalar
            ' values.
            BasementWall.ModifyUnits(U, DoRound)
            ExteriorWall.ModifyUnits(U, DoRound)
            InteriorWall.ModifyUnits(U, DoRound)
        End Sub

#End Region


    End Class


End Module
