' Builds an axial force profile along a wall's result nodes and then works out the wall's moment
' capacity for stage MyN. Calc_AxialWallLoadSupports adds inclined support forces to P, and
' Calc_DeadWeightWallToAxial adds self-weight by passing each active wall segment to
' Calc_DeadWeightWallToAxialBase. None of these clears P, so every call adds on top of what the
' array already holds. Update_WallCapacity_M takes an axial array MyP and chooses a capacity
' routine by wall type. It applies the structural factor of safety either inside that routine or
' afterwards through Mcap_DIVIDE.
Partial Module MOD_Walls
    'note
    'FOR BEAMS and WALLS positive moment is distance based on local left support as X=0  (-eVERYTHING IS LOCAL)


    Public Sub Calc_AxialWallLoadSupports(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef P() As Double, ByRef MySP As System.Collections.Generic.List(Of MOD_Supports.Support), ByRef Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim F, W_Force As Double
        ' With no supports, or an empty list, P is returned unchanged.
        If MySP IsNot Nothing AndAlso MySP.Count <> 0 Then
            Dim max As Integer = MySP.Count - 1
            ' Every node is checked against every support, so one node can collect force from
            ' several supports.
            For i = 0 To MyW.Nd
                For j = 0 To max
                    If MySP(j).IsActive(MyN) Then
                        ' A support counts once, even when both its start and end wall indices
                        ' match this wall.
                        If Windex = MySP(j).WallIndex Or Windex = MySP(j).WallIndexEnd Then
                            ' The force is added to each node at or below the support's Z
                            ' elevation, and nodes above it get nothing.
                            If MyW.RES.EL(i) <= MySP(j).Z Then
                                Select Case MySP(j).Type
                                    Case MOD_Supports.SupportType.Type1_SingleForce
                                        Dim Tet As Double
                                        ' The angle is stored in degrees, so it is converted to
                                        ' radians for Math.Sin.
                                        Tet = MySP(j).Angle * Math.PI / 180
                                        F = MySP(j).Fx(MyN)
                                        Dim Fr As Double
                                        Dim s As Double = MySP(j).S
                                        Fr = F * Math.Sin(Tet)
                                        ' The share of the support force along the wall axis is
                                        ' rescaled from the support spacing s to the wall spacing.
                                        ' Example: Fx=100 at 30° gives Fr=50; with MyW.S=1 and
                                        ' s=2, 25 is added to each qualifying node.
                                        P(i) = P(i) + Fr * MyW.S / s

                                    Case MOD_Supports.SupportType.Type3_Negative_SingleForce
                                        Dim Tet As Double
                                        Tet = MySP(j).Angle * Math.PI / 180
                                        F = MySP(j).Fx(MyN)
                                        Dim Fr As Double
                                        Dim s As Double = MySP(j).S
                                        Fr = F * Math.Sin(Tet)
                                        ' Type3 uses the same formula but subtracts, so its
                                        ' component reduces axial compression.
                                        P(i) = P(i) - Fr * MyW.S / s
                                    Case MOD_Supports.SupportType.Type8_SlabSupportInverted
                                        ' This support type takes its vertical reaction from the
                                        ' slab calculation rather than from Fx and an angle, and
                                        ' it is scaled by spacing in the same way. Support types
                                        ' not listed in this Select add nothing.
                                        F = MOD_Supports.SlabSupportVerticalReaction(MySP(j), MyN, 1.0#, 1.0#, P3.DesignSections(0).ProjectInfo, P3.Slabs, P3.Concrete)
                                        Dim s As Double = MySP(j).S
                                        P(i) = P(i) + F * MyW.S / s
                                    Case MOD_Supports.SupportType.Type10_LateralSingle 'APPLY AS AXIAL FROM HORIZONTAL PILES 

                                        Dim Tet As Double
                                        Tet = MySP(j).Angle * Math.PI / 180
                                        F = MySP(j).Fx(MyN)

                                        Dim Fr As Double
                                        Dim s As Double = MySP(j).S
                                        Fr = F * Math.Sin(Tet)
                                        P(i) = P(i) + Fr * MyW.S / s

                                End Select
                            End If
                        End If
                    End If
                Next

            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds self-weight for the base wall and for each wall element on wall Windex, each over its
    ''' own elevation range. Where ranges overlap, the weights add up in P.
    ''' </summary>
    Public Sub Calc_DeadWeightWallToAxial(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef WSEC() As Wall, ByRef Windex As Integer, ByRef P() As Double, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i1, i2, j As Integer
        Dim MyW As Wall

        ' The base wall's weight is included only when it is active in this stage.
        If DS.BaseWallIsActive(Windex, MyN) = True Then
            ' The node range runs from the wall's top elevation down to Top minus L, so nodes
            ' above an offset top or below the wall bottom get no base-wall weight.
            i1 = Find_iAtEL(DS.Staging(Windex).Wres.RES.EL, DS.Staging(Windex).MyWall.Top) ' don't start at zero if the wall is offset
            i2 = Find_iAtEL(DS.Staging(Windex).Wres.RES.EL, DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L) ' lets not calculate the bottom portion of sheets beyond the wall bottom 'in case of offsets

            Calc_DeadWeightWallToAxialBase(MyN, i1, i2, DS.GetWallSection(Windex, P3), P, DS.ProjectInfo, MSTL, MCONC, MREB, DS.Staging(Windex).MyWall.S(), DS.Staging(Windex).Wres, P3.Timber)
        End If


        If DS.WallElements.Count <> 0 Then
            For j = 0 To DS.WallElements.Count - 1
                ' Each element has to be active in stage MyN and belong to this wall. Its section
                ' is picked per stage through WallProperty(MyN).
                If DS.WallElements(j).IsActive(MyN) AndAlso DS.WallElements(j).WallIndex = Windex Then
                    i1 = Find_iAtEL(DS.Staging(Windex).Wres.RES.EL, DS.WallElements(j).Top)
                    i2 = Find_iAtEL(DS.Staging(Windex).Wres.RES.EL, DS.WallElements(j).Bottom)
                    ' Node indices are found on the staged wall's elevation array, so element Top
                    ' and Bottom are located on the same node grid as the base wall.
                    Calc_DeadWeightWallToAxialBase(MyN, i1, i2, WSEC(DS.WallElements(j).WallProperty(MyN)), P, DS.ProjectInfo, MSTL, MCONC, MREB, DS.Staging(Windex).MyWall.S(), DS.Staging(Windex).Wres, P3.Timber)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Adds cumulative self-weight to P: each node from i1+1 to i2 receives the weight of every
    ''' segment between i1 and that node. Node i1 itself receives nothing.
    ''' </summary>
    Public Sub Calc_DeadWeightWallToAxialBase(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As Wall, ByRef P() As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef SpaceH As Double, ByRef MyWres As MOD_WallResults.WallResults, ByRef MTIMB() As MOD_Materials.StructuralMaterial)

        'CANNOT BE INCREMENTAL BECAUSE WALL LENGTH (y) CAN CHANGE EACH STAGE 

        Dim W, Lin_Wt, H As Double

        Dim i As Integer

        ' If there is no node below i1 inside P, nothing is added.
        If i1 + 1 > P.GetUpperBound(0) Then Exit Sub

        Lin_Wt = MOD_Seismic.SeismicWallResultCalculator.Calculate_WallLinearWeight(MyW, MyI, MSTL, MCONC, MREB, MTIMB)
        ' Weight per unit length of the wall, multiplied by the spacing, gives the weight per unit
        ' of elevation for one spacing width.
        H = Lin_Wt * SpaceH
        Dim UB As Integer = P.GetUpperBound(0)

        ' i2 is clamped to P's upper bound so that the writes stay in range. If i2 ≤ i1 the loop
        ' does not run.
        For i = i1 + 1 To Math.Min(i2, UB)

            ' The segment weight is taken from the elevation drop between nodes i-1 and i, so
            ' elevations are expected to decrease with index.
            W = H * (MyWres.RES.EL(i - 1) - MyWres.RES.EL(i))
            ' The segment's weight is carried down to every lower node up to i2. Example: with H=5
            ' and elevations 10, 9, 7 from i1=0 to i2=2, P(1) gains 5 and P(2) gains 5+10=15.
            ' Nodes below i2 get nothing.
            For j = i To Math.Min(i2, UB)
                P(j) += W
            Next
        Next

    End Sub

#Region "WallCapacity_M"
    ''' <summary>
    ''' Fills the moment capacity in MyW for stage MyN by wall type. WallType values with no Case
    ''' here, such as 6, leave the capacity unchanged.
    ''' </summary>
    Public Sub Update_WallCapacity_M(ByRef MyW As MOD_WallBeamResults.WallBeamResults, ByRef MyP() As Double, ByVal MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSection.DesignSection, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef UseWallFS As Boolean, ByRef FS_STR_Wall As Double, ByRef MyWsec As Wall, ByRef UseRT_Wall As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef UNB As WallUnbracedLengthTemporary, ByRef Windex As Integer)

        Dim GFRP_OK As Boolean
        Dim MyC As MOD_SoilCodes.General_SoilCode

        Dim MIN, temp As Double


        ' temp is the factor handed to most capacity routines. It is 1 unless UseWallFS is set.
        temp = 1
        If UseWallFS Then temp = FS_STR_Wall


        If UseRT_Wall = False Then
            ' When the caller passes no axial array, one is built from column MyN of the stored
            ' axial results. Because MyP is ByRef, the caller receives this new array.
            If MyP Is Nothing Then
                ReDim MyP(MyW.P.GetUpperBound(0))
                For i = 0 To MyW.Nd
                    MyP(i) = MyW.P(i, MyN)
                Next
            End If

            MyC = New MOD_SoilCodes.General_SoilCode
            ' The stage-specific code is loaded into MyC, and its first entry decides GFRP_OK. In
            ' the retaining-wall branch below this lookup is skipped, so GFRP_OK stays False
            ' there.
            DS.Return_TempUserCode(MyN, MyC)

            GFRP_OK = MyC.S(0).IsService
            ' MIN is the material resistance factor returned for this code mode, and it is passed
            ' to the concrete-based routines.
            MIN = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(GFRP_OK, True)

            Select Case MyWsec.WallType
                Case 0

                    ' WallType 0 is split by section class index: 33 and 42 go to the timber
                    ' routine with different flags, and all other classes go to steel or concrete.
                    If MyWsec.WallTypeClassIndex = 33 Then
                        SPWALLtimber_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MyWsec, P3, False, UNB)
                        If UseWallFS = True Then
                            If MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex).IsService = False Then
                                ' The capacity is divided by FS afterwards only when the timber
                                ' code is not a service-type code and FS is not 1.
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If

                        End If
                    ElseIf MyWsec.WallTypeClassIndex = 42 Then
                        SPWALLtimber_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MyWsec, P3, True, UNB)
                        If UseWallFS = True Then
                            If MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex).IsService = False Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    Else

                        If MyWsec.UseReinforcement = False Then
                            SPWALL_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MyWsec, MyI, MyC.S(0), UNB)
                            If UseWallFS = True Then
                                If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then 'THIS CHECKS IS STEEL=LSD
                                    If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                                End If
                            End If
                        Else
                            ' For reinforced sections the factor is adjusted through
                            ' FS_Wall_Moment_GFRP and applied inside the concrete routine, so no
                            ' Mcap_DIVIDE follows.
                            Dim mytemp As Double
                            mytemp = temp

                            If MyWsec.UsePlainConcrete = False Then
                                mytemp = FS_Wall_Moment_GFRP(MyWsec, mytemp, GFRP_OK)
                                ' Is3D decides between the 2D and the 3D concrete capacity
                                ' routine. Both receive the same arguments.
                                If MyW.Is3D = False Then
                                    Concrete_Pile_Mcapacity(MyN, MyW, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, GFRP_OK, DS.ProjectInfo)
                                Else
                                    Concrete_Pile_Mcapacity3D(MyN, MyW, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, GFRP_OK, DS.ProjectInfo)
                                End If
                            Else
                                ' Plain concrete is divided by FS afterwards without checking any
                                ' design code, unlike the steel and timber branches.
                                Mcapacity_PlainWall(MyN, MyW, MyI.UnitSystem, MyI, MyWsec, ST.MyXML)
                                If UseWallFS = True Then
                                    If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                                End If
                            End If
                        End If
                    End If
                Case 1
                    ' This sheet routine receives FS_STR_Wall directly rather than temp.
                    SHEETWALL_Mcapacity(MyN, MyW, ST, MyP, DS, FS_STR_Wall, MyWsec, MyC.S(0), UNB, MyWinst)
                    If UseWallFS = True Then
                        If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If
                Case 2
                    If MyWsec.UseReinforcement = False Then
                        If MyWsec.HasReinforcedSecondaryPile = False Then
                            SPTC_WALL_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MyWsec, MyC.S(0), UNB)
                            If UseWallFS = True Then
                                If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                                    If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                                End If
                            End If
                        Else
                            ' Unreinforced walls with a reinforced secondary pile use the secant
                            ' beam routine, which takes temp and is not followed by Mcap_DIVIDE.
                            SECANT_BEAM_REINF_WALL_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MCONC, MREB, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MyWsec, MIN, P3, UNB)
                        End If
                    Else
                        Dim mytemp As Double
                        mytemp = temp
                        If MyWsec.UsePlainConcrete = False Then
                            mytemp = FS_Wall_Moment_GFRP(MyWsec, mytemp, GFRP_OK)
                            If MyWsec.HasReinforcedSecondaryPile = True Then
                                ' Reinforced walls with a reinforced secondary pile use the secant
                                ' routine instead of the general concrete pile routine.
                                SecantPile_2ndReinf_Mcapacity(MyN, MyW, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, P3)
                            Else
                                If MyW.Is3D = False Then
                                    Concrete_Pile_Mcapacity(MyN, MyW, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, GFRP_OK, DS.ProjectInfo)
                                Else
                                    Concrete_Pile_Mcapacity3D(MyN, MyW, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, GFRP_OK, DS.ProjectInfo)
                                End If
                            End If
                        Else
                            Mcapacity_PlainWall(MyN, MyW, MyI.UnitSystem, MyI, MyWsec, ST.MyXML)
                            If UseWallFS = True Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    End If
                Case 3
                    If MyWsec.UseReinforcement = False Then
                        SPTC_WALL_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MyWsec, MyC.S(0), UNB)
                        If UseWallFS = True Then
                            If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    Else
                        Dim mytemp As Double
                        mytemp = temp
                        If MyWsec.UsePlainConcrete = False Then
                            mytemp = FS_Wall_Moment_GFRP(MyWsec, mytemp, GFRP_OK)
                            If MyW.Is3D = False Then
                                Concrete_Pile_Mcapacity(MyN, MyW, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, GFRP_OK, DS.ProjectInfo)
                            Else
                                Concrete_Pile_Mcapacity3D(MyN, MyW, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, GFRP_OK, DS.ProjectInfo)
                            End If
                        Else
                            Mcapacity_PlainWall(MyN, MyW, MyI.UnitSystem, MyI, MyWsec, ST.MyXML)
                            If UseWallFS = True Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    End If
                Case 4
                    Dim mytemp As Double
                    mytemp = temp
                    mytemp = FS_Wall_Moment_GFRP(MyWsec, mytemp, GFRP_OK)
                    ' The diaphragm wall takes the GFRP-adjusted factor inside the routine and has
                    ' no later division.
                    DiaphragmWall_Mcapacity(MyN, MyWsec, MyP, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyW, MIN, GFRP_OK)
                Case 5
                    SPTC_WALL_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MyWsec, MyC.S(0), UNB)
                    If UseWallFS = True Then
                        If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If
                Case 7
                    Dim mytemp As Double
                    mytemp = temp
                    mytemp = FS_Wall_Moment_GFRP(MyWsec, mytemp, GFRP_OK)
                    ' The retaining wall's rebar sets must match its RL array, one set per entry.
                    ' If the counts differ, both the staged copy and the project's RT wall section
                    ' are resized to TempUB before the capacity is computed.
                    Dim TempUB As Integer = DS.Staging(Windex).RT_Wal.RL.GetUpperBound(0)
                    If DS.Staging(Windex).RT_Wal.RebarSets.Count - 1 <> TempUB Then
                        MOD_RT_WALL.RT_Wall_RedimREB(DS.Staging(Windex).RT_Wal, TempUB)
                        MOD_RT_WALL.RT_Wall_RedimREB(P3.RT_WallSections(DS.Staging(Windex).MyWall.MyRT_WallIndex), TempUB) 'RT walls are calculated in the stage wall 
                    End If
                    MOD_RT_WALL.Mcapacity_RetainingWall(MyW, MyP, MyN, MyI.UnitSystem, DS, DS.Staging(Windex).RT_Wal, MyWsec)
                    If UseWallFS = True Then
                        ' The division uses the GFRP-adjusted factor mytemp and applies whether or
                        ' not any code is a service-type code.
                        If mytemp <> 1 Then Mcap_DIVIDE(MyN, MyW, mytemp, True, MyI)
                    End If
                Case 8

                    ' Section class 46 is the filled variant: it uses the composite routine when
                    ' the steel code has a composite check, and otherwise the RC solver with the
                    ' GFRP-adjusted factor.
                    If MyWsec.WallTypeClassIndex <> 46 Then
                        COMBINEDSHEETWALL_Mcapacity(MyN, MyWsec, ST, MyP, DS, temp, MyW, MyC.S(0), UNB, MyWinst)

                    ElseIf MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex).HasCompositeCheck Then
                        COMBINEDSHEETWALL_FILLED_RC_Mcapacity(MyN, MyWsec, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, temp, MyW, MyC.S(0), P3.Concrete, P3.RebarSteel)
                    Else
                        Dim mytemp As Double
                        mytemp = temp
                        mytemp = FS_Wall_Moment_GFRP(MyWsec, mytemp, GFRP_OK)
                        COMBINEDSHEETWALL_FILLED_RC_Mcapacity_RCSOLVER(MyN, MyW, MyP, Windex, MCONC, MREB, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), mytemp, MyWsec, MIN, GFRP_OK, DS.ProjectInfo, P3.Steel)
                    End If

                    ' This division follows all three Case 8 routines, including the RC solver
                    ' branch that was already given mytemp.
                    If UseWallFS = True Then
                        If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If
                Case 9
                    ' This assignment writes the box's equivalent sheet into the ByRef section, so
                    ' the change remains after the call. The sheet routine then works on that
                    ' equivalent.
                    MyWsec.Sheet = MyWsec.MyBoxSheet.SheetEquivalent 'always set to equivalent
                    SHEETWALL_Mcapacity(MyN, MyW, ST, MyP, DS, FS_STR_Wall, MyWsec, MyC.S(0), UNB, MyWinst)
                    If UseWallFS = True Then
                        If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If
                Case 10
                    ' Class 48 uses the steel plate routine and steel code check. Other Case 10
                    ' sections are treated as timber sheet walls and checked against the timber
                    ' code.
                    If MyWsec.WallTypeClassIndex = 48 Then
                        STEELPLATEWALL_Mcapacity(MyN, MyW, ST, MyP, DS, FS_STR_Wall, MyWsec, MyC.S(0), UNB, MyWinst)
                        If UseWallFS = True Then
                            If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    Else
                        TIMBERSHEETWALL_Mcapacity(MyN, MyW, ST, MyP, DS, temp, MyWsec, P3, UNB)
                        If UseWallFS = True Then
                            If MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex).IsService = False Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    End If
                Case 11
                    ' The vinyl routine receives FS_STR_Wall directly. Its later division depends
                    ' on the steel code's IsService flag.
                    VinylSHEETWALL_Mcapacity(MyN, MyW, ST.UseWallAxial, MyP, MyI.UnitSystem, DS, FS_STR_Wall, MyWsec, UNB)
                    If UseWallFS = True Then
                        If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If
                Case 12
                    ' The corrugated sheet routine receives FS_STR_Wall and is not followed by
                    ' Mcap_DIVIDE.
                    CorrugatedSheet_Mcapacity(MyN, MyW, DS, FS_STR_Wall, MyWsec)
            End Select
        Else 'even RT walls will have their moment reduced by gff if required
            ' With UseRT_Wall set, every wall type goes through the retaining-wall routine,
            ' whatever its WallType.
            Dim mytemp As Double
            mytemp = temp
            mytemp = FS_Wall_Moment_GFRP(MyWsec, mytemp, GFRP_OK)

            Dim TempUB As Integer = DS.Staging(Windex).RT_Wal.RL.GetUpperBound(0)
            If DS.Staging(Windex).RT_Wal.RebarSets.Count - 1 <> TempUB Then
                MOD_RT_WALL.RT_Wall_RedimREB(DS.Staging(Windex).RT_Wal, TempUB)
                MOD_RT_WALL.RT_Wall_RedimREB(P3.RT_WallSections(DS.Staging(Windex).MyWall.MyRT_WallIndex), TempUB) 'RT walls are calculated in the stage wall 
            End If


            ' MyP is passed as given, since no array is built here when it is Nothing.
            MOD_RT_WALL.Mcapacity_RetainingWall(MyW, MyP, MyN, MyI.UnitSystem, DS, DS.Staging(Windex).RT_Wal, MyWsec)

            If UseWallFS Then 'Need to apply it here since shape is always equal with GFRP or (GFRP SHEetpile type combined)
                If mytemp <> 1 Then Mcap_DIVIDE(MyN, MyW, mytemp, True, MyI)
            End If

        End If

    End Sub
#End Region

End Module
