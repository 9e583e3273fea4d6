' Works out the shear capacity and shear utilisation of a wall for one stage or load case, MyN,
' and stores them in the WallBeamResults object. Update_WallCapacity_V picks a capacity routine by
' wall type and reduces its result by the wall factor of safety through Vcap_DIVIDE. It can also
' run minimum-reinforcement and spacing checks, and it fills StressCheckV node by node from the
' end shears VI and VJ. For secant walls it can raise those ratios further using the lagging
' capacity. FS_Wall_Shear_GFRP sets the factor used for GFRP walls, and Vcapacity_SlurryWall finds
' slab-style capacities section by section along the wall.
Partial Module MOD_Walls
    Public Sub Update_WallCapacity_V(ByRef MyW As Wall, ByRef MyP() As Double, ByVal MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByVal Windex As Integer, ByRef UseWallFS As Boolean, ByVal FSwall As Double, ByRef ConcCodeIndex1 As Integer, ByRef Wres As MOD_WallBeamResults.WallBeamResults, ByRef UseRT_Wall As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef walLRes As MOD_WallResults.WallResults)
        Dim ComputedSecantPileShear As Boolean
        Dim VcapFinal As Double
        Dim MyI As Integer
        Dim SpacingTooClose As Boolean = False
        Dim ComputeSecantShearCap As Boolean = False
        Dim lSLS As Boolean
        Dim CC As New MOD_SoilCodes.General_SoilCode
        ' Caps the stage index at the number of design stages, so a load case numbered past the
        ' last stage still reads the last stage's code and staging data.
        Dim Ci As Integer = System.Math.Min(MyN, DS.GetNumberOfStages)
        Call DS.Return_TempUserCode(Ci, CC)
        ' The first entry of the temporary code decides serviceability mode, and that choice is
        ' passed to the concrete capacity routines and the GFRP factor rule.
        lSLS = CC.S(0).IsService
        Dim MyU As Integer = DS.ProjectInfo.UnitSystem
        If UseRT_Wall = False Then
            'Get Wall Capacity (Wall Beam Results are Transmitted ByRef
            ComputedSecantPileShear = False
            ' The high-seismic test only sets the starting value of the flag. Cases 8 and 4 and
            ' the reinforced-concrete branches overwrite it, and the other cases keep this value.
            ComputeSecantShearCap = ConcreteCodes(ConcCodeIndex1).ExamineIfHighSeismicApplies(DS, DS.Staging(Windex).S(Ci))
            Wres.Shear_ReinforcementIsChecked = False
            ' Each case fills Wres through its own capacity routine. The factor of safety is
            ' applied afterwards only when UseWallFS is set. Steel and timber walls are also
            ' skipped when the matching code is a service code. A factor of exactly 1 is never
            ' divided, so no XML factor entry is added for it.
            Select Case MyW.WallType
                Case 7
                    'retaining wall block
                    Dim TempFS As Double = FSwall
                    ' A GFRP wall without steel beams gets a factor of 1, so the division below is
                    ' skipped for it.
                    TempFS = FS_Wall_Shear_GFRP(MyW, TempFS, lSLS)
                    Call Vcapacity_RetainingWall(Wres, MyP, MyN, MyU, DS, DS.Staging(Windex).RT_Wal, ConcreteCodes(DS.ConcCodeIndex), P3)
                    If UseWallFS = True Then
                        If TempFS <> 1 Then Call Vcap_DIVIDE(MyN, Wres, TempFS, True, P3.GeneralInfo)
                    End If
                Case 8
                    'use combi wall spec
                    VCombinedSheetPile_Wall(MyW, MyN, MyU, DS, Wres, DS.Staging(Windex).MyWall)
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                        End If
                    End If
                    ' Only combi walls of class index 46 go on to the minimum-reinforcement and
                    ' spacing checks.
                    If MyW.WallTypeClassIndex = 46 Then
                        ComputeSecantShearCap = True
                    Else
                        ComputeSecantShearCap = False
                    End If
                Case 9
                    'use code ICE
                    Call VBoxSheetPile_Wall(MyW, MyN, MyU, DS, Wres)
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                        End If
                    End If
                Case 10 'pile plate
                    ' Class index 48 is designed as a steel plate under the steel code, and any
                    ' other class is designed as timber.
                    If MyW.WallTypeClassIndex = 48 Then
                        Call VSPsteelPlate_Wall(P3, Wres, MyN, MyU, DS, False, MyW, True)
                        If UseWallFS = True Then
                            If SteelCodes(DS.SteelCodeIndex).IsService = False Then
                                If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    Else
                        'timber design
                        Call VSPtimber_Wall(P3, Wres, MyN, MyU, DS, False, MyW, True)
                        If UseWallFS = True Then
                            If TimberCodes(DS.TimberCodeIndex).IsService = False Then
                                If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                Case 12 'corrugated pile
                    ' Corrugated and vinyl sheet piles pass the factor into their routines instead
                    ' of dividing afterwards. The factor stays 1 unless UseWallFS is set and the
                    ' steel code is not a service code.
                    Dim FSq As Double = 1
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            FSq = FSwall
                        End If
                    End If
                    Call VcorrugatedSheetPile_Wall(MyW, MyN, DS, Wres, FSq)
                Case 11 'vinyl sheetpile
                    Dim UseStaticCheck As Boolean = True
                    Dim vFS_User As Double = 1
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            vFS_User = FSwall
                        End If
                    End If
                    Call VvinylSheetPile_Wall(MyW, MyN, MyU, DS, Wres, UseStaticCheck, vFS_User)
                Case 0 'casing
                    ' Class index 33 is designed as timber. Any other casing is steel when it has
                    ' no reinforcement, and reinforced or plain concrete when it does.
                    If MyW.WallTypeClassIndex = 33 Then
                        Call VSPtimber_Wall(P3, Wres, MyN, MyU, DS, False, MyW, False)
                        If UseWallFS = True Then
                            If TimberCodes(DS.TimberCodeIndex).IsService = False Then
                                If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    Else
                        If MyW.UseReinforcement = False Then
                            Call VSP_Wall(Wres, MyN, MyU, DS, False, MyW, DS.ReturnSteelCheckASDOverstress(CC.S(0)))
                            If UseWallFS = True Then
                                If SteelCodes(DS.MySteelCode).IsService = False Then
                                    If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                                End If
                            End If
                        Else
                            Dim TempFS As Double = FSwall
                            If MyW.UsePlainConcrete = False Then
                                Call VSP_CIRCOL_NEW(Wres, MyN, DS.ProjectInfo, ConcreteCodes(DS.ConcCodeIndex), DS.Staging(0).S(Ci).UseWallAxial, MyW, lSLS)
                                ' Turning the flag on makes the checks after the Select run on
                                ' this reinforced section.
                                ComputeSecantShearCap = True 'so as to compute capacity based on pct of Ag * fv
                                TempFS = FS_Wall_Shear_GFRP(MyW, TempFS, lSLS)
                            Else
                                Call Vcapacity_PlainPileWall(MyN, MyW, MyU, DS.ProjectInfo, Wres, True)
                            End If
                            If UseWallFS = True Then
                                If TempFS <> 1 Then Call Vcap_DIVIDE(MyN, Wres, TempFS, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                Case 1 'steel sheet  pile
                    Call VSheetPile_Wall(MyW, MyN, MyU, DS, Wres, DS.ReturnSteelCheckASDOverstress(CC.S(0)))
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                        End If
                    End If
                Case 2 'secant shear
                    If MyW.UseReinforcement = False Then
                        Call VSP_Wall(Wres, MyN, MyU, DS, False, MyW, DS.ReturnSteelCheckASDOverstress(CC.S(0)))
                        If MyW.HasReinforcedSecondaryPile = True Then
                            Call VSP_SECANT_SECONDARY(MyW, MyN, DS.ProjectInfo, ConcreteCodes(DS.ConcCodeIndex), False, Wres, lSLS)
                        End If

                        If UseWallFS = True Then
                            If SteelCodes(DS.MySteelCode).IsService = False Then
                                If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                        ' With the steel-only option, lagging capacity is not computed and
                        ' ComputedSecantPileShear stays False, so the secant loop at the end is
                        ' skipped.
                        If DS.UseOnlySteelForSecantPileShearCheck = True Then
                        Else
                            ' The lagging check gets the raw FSwall, not the GFRP-adjusted factor.
                            Call Vcapacity_SecantCheckLagging(MyN, MyW, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, FSwall, DS.ConcCodeIndex, Wres, P3)
                            ComputedSecantPileShear = True
                        End If

                    Else
                        Dim TempFS As Double = FSwall
                        If MyW.UsePlainConcrete = False Then
                            Call VSP_CIRCOL_NEW(Wres, MyN, DS.ProjectInfo, ConcreteCodes(DS.ConcCodeIndex), DS.Staging(0).S(Ci).UseWallAxial, MyW, lSLS)
                            ComputeSecantShearCap = True 'so as to compute capacity based on pct of Ag * fv
                            TempFS = FS_Wall_Shear_GFRP(MyW, TempFS, lSLS)
                            ' A reinforced secondary pile takes priority. The lagging check runs
                            ' only when there is no such pile and an unreinforced concrete
                            ' material index is set, meaning the index is zero or above.
                            If MyW.HasReinforcedSecondaryPile = True Then
                                Call VSP_SECANT_SECONDARY(MyW, MyN, DS.ProjectInfo, ConcreteCodes(DS.ConcCodeIndex), False, Wres, lSLS)
                            ElseIf MyW.UnreinforcedConcMatIndex >= 0 Then
                                If DS.UseOnlySteelForSecantPileShearCheck = True Then
                                    'do nothing
                                Else
                                    Call Vcapacity_SecantCheckLagging(MyN, MyW, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, FSwall, DS.ConcCodeIndex, Wres, P3)
                                    ComputedSecantPileShear = True
                                End If
                            End If
                        Else
                            Call Vcapacity_PlainPileWall(MyN, MyW, MyU, DS.ProjectInfo, Wres, True)
                        End If
                        If UseWallFS = True Then
                            If TempFS <> 1 Then Call Vcap_DIVIDE(MyN, Wres, TempFS, True, P3.GeneralInfo)
                        End If
                    End If
                Case 3 'diaphragm circle
                    If MyW.UseReinforcement = False Then
                        Call VSP_Wall(Wres, MyN, MyU, DS, False, MyW, DS.ReturnSteelCheckASDOverstress(CC.S(0)))
                        If UseWallFS = True Then
                            If SteelCodes(DS.MySteelCode).IsService = False Then
                                If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    Else
                        Dim TempFS As Double = FSwall
                        If MyW.UsePlainConcrete = False Then
                            Call VSP_CIRCOL_NEW(Wres, MyN, DS.ProjectInfo, ConcreteCodes(DS.ConcCodeIndex), DS.Staging(0).S(Ci).UseWallAxial, MyW, lSLS)
                            TempFS = FS_Wall_Shear_GFRP(MyW, TempFS, lSLS)
                            ComputeSecantShearCap = True 'so as to compute capacity based on pct of Ag * fv
                        Else
                            Call Vcapacity_PlainPileWall(MyN, MyW, MyU, DS.ProjectInfo, Wres, True)
                        End If
                        If UseWallFS = True Then
                            If TempFS <> 1 Then Call Vcap_DIVIDE(MyN, Wres, TempFS, True, P3.GeneralInfo)
                        End If
                    End If
                Case 4
                    'user input
                    Dim TempFS As Double = FSwall
                    TempFS = FS_Wall_Shear_GFRP(MyW, TempFS, lSLS)
                    Call VSP_DIAPHRAGM_RECT(MyW, MyN, DS.ProjectInfo, ConcreteCodes(DS.ConcCodeIndex), DS.Staging(0).S(Ci).UseWallAxial, Wres, lSLS)
                    If UseWallFS = True Then
                        If TempFS <> 1 Then Call Vcap_DIVIDE(MyN, Wres, TempFS, True, P3.GeneralInfo)
                    End If
                    ComputeSecantShearCap = True
                Case 5
                    'diaphragm rectangular AZ Profile ?
                    Call VSP_Wall(Wres, MyN, MyU, DS, False, MyW, DS.ReturnSteelCheckASDOverstress(CC.S(0)))
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FSwall <> 1 Then Call Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                        End If
                    End If
            End Select
        Else
            ' Retaining-wall capacity is used whatever the wall type, with the same GFRP factor
            ' rule as the retaining-wall block in case 7.
            Dim TempFS As Double = FSwall
            TempFS = FS_Wall_Shear_GFRP(MyW, TempFS, lSLS)
            Call Vcapacity_RetainingWall(Wres, MyP, MyN, MyU, DS, DS.Staging(Windex).RT_Wal, ConcreteCodes(DS.ConcCodeIndex), P3)
            If UseWallFS = True Then
                If TempFS <> 1 Then Call Vcap_DIVIDE(MyN, Wres, TempFS, True, P3.GeneralInfo)
            End If
        End If

        'compute global shear ratio
        Try
            If ComputeSecantShearCap = True Then
                Call ShearCap_ExamineMinReinforcement(MyW, VcapFinal, DS.ProjectInfo, Wres)
                ConcreteCalcsDeepEX.ExamineWallShearSpacing(MyW, DS.ProjectInfo, SpacingTooClose, ConcreteCodes(DS.ConcCodeIndex), Wres)
            End If
        Catch ex As Exception

        End Try
        Try
            ' The ratio at each node is the larger of its two end ratios. A negative or zero shear
            ' is divided by VultL and a positive one by VultR. For example, VI = -30 with VultL =
            ' 60 gives 0.5, and VJ = 40 with VultR = 50 gives 0.8, so StressCheckV is 0.8.
            For MyI = 0 To Wres.Nd()
                Dim STL, STR As Double
                ' -1 marks an end that has no valid ratio. Because VI and VJ always fall in one
                ' branch or the other, an end is left invalid only when its ratio is NaN, for
                ' example zero shear over zero capacity. A nonzero shear over zero capacity gives
                ' infinity, which counts as valid.
                STL = -1
                STR = -1
                Try
                    If Wres.VI(MyI, MyN) <= 0 Then 'V is negative in left bottom corner
                        STL = System.Math.Abs(Wres.VI(MyI, MyN) / Wres.VultL(MyI, MyN))
                    ElseIf Wres.VI(MyI, MyN) > 0 Then 'Vmax
                        STL = System.Math.Abs(Wres.VI(MyI, MyN) / Wres.VultR(MyI, MyN))
                    End If
                    If Wres.VJ(MyI, MyN) <= 0 Then 'V is negative in left bottom corner
                        STR = System.Math.Abs(Wres.VJ(MyI, MyN) / Wres.VultL(MyI, MyN))
                    ElseIf Wres.VJ(MyI, MyN) > 0 Then 'Vmax
                        STR = System.Math.Abs(Wres.VJ(MyI, MyN) / Wres.VultR(MyI, MyN))
                    End If
                    If STR >= 0 And STL >= 0 Then
                        Wres.StressCheckV(MyI, MyN) = System.Math.Max(STL, STR)
                    ElseIf STR >= 0 Then
                        Wres.StressCheckV(MyI, MyN) = STR
                    ElseIf STL >= 0 Then
                        Wres.StressCheckV(MyI, MyN) = STL
                    Else
                        ' With neither end valid, the node is flagged with 100. A node above the
                        ' wall top or below top minus L is reset to 0, because it lies off the
                        ' wall.
                        Wres.StressCheckV(MyI, MyN) = 100
                        If Wres.EL(MyI) > DS.Staging(Windex).MyWall.Top Or Wres.EL(MyI) < DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L Then
                            Wres.StressCheckV(MyI, MyN) = 0
                        End If
                    End If
                Catch ex As Exception
                    ' An exception on one node flags that node with 100 and lets the loop go on to
                    ' the next node.
                    Wres.StressCheckV(MyI, MyN) = 100
                End Try
            Next MyI
        Catch ex As Exception

        End Try

        Try
            ' The extra secant check needs the wall results object, so nothing happens when none
            ' is passed in.
            If walLRes Is Nothing = False Then
                If MyW.WallType = 2 And DS.UseOnlySteelForSecantPileShearCheck = False And ComputedSecantPileShear = True Then
                    For MyI = 0 To Wres.Nd()
                        If Wres.DoNotUseBaseWall(MyI, MyN) = False Then
                            ' Takes the larger end magnitude of WI and WJ and scales it by
                            ' SecantSpan / S. For example, WI = 10, WJ = -12, span 0.6 and S 1.2
                            ' give 6. With SecantVcap 20 the ratio is 0.3, and it only replaces
                            ' StressCheckV if it is larger.
                            Dim vNow As Double = System.Math.Max(System.Math.Abs(walLRes.WI(MyI, MyN)), System.Math.Abs(walLRes.WJ(MyI, MyN))) * Wres.SecantSpan(MyI, MyN) / MyW.S
                            If Wres.SecantVcap(MyI, MyN) > 0 Then
                                Dim vdiv As Double = vNow / Wres.SecantVcap(MyI, MyN)
                                Wres.StressCheckV(MyI, MyN) = System.Math.Max(Wres.StressCheckV(MyI, MyN), vdiv)
                            Else
                                ' A missing or zero secant capacity flags the node as failing.
                                Wres.StressCheckV(MyI, MyN) = 100
                            End If
                        End If
                    Next MyI
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the starting factor unchanged, except that a GFRP wall whose first diaphragm has no
    ''' steel beams gets 1. IsSLS does not change the result.
    ''' </summary>
    Public Function FS_Wall_Shear_GFRP(ByRef MyW As Wall, ByRef FS_WALL_INITIAL As Double, ByRef IsSLS As Double) As Double
        Dim FSFin As Double = FS_WALL_INITIAL
        If MyW.Diaphragm(0).HasSteelBeams = False And MyW.UseGFRP = True Then
            FSFin = 1
        End If
        Return FSFin
    End Function
    ''' <summary>
    ''' For GFRP walls the factor is 1.33 when IsSLS is 0 and 1 otherwise. Any other wall keeps the
    ''' starting factor.
    ''' </summary>
    Public Function FS_Wall_Moment_GFRP(ByRef MyW As Wall, ByRef FS_WALL_INITIAL As Double, ByRef IsSLS As Double) As Double
        Dim FSFin As Double = FS_WALL_INITIAL
        If MyW.UseGFRP = True Then
            FSFin = 1
            If IsSLS = 0 Then FSFin = 1.33
        End If
        Return FSFin
    End Function

    ''' <summary>
    ''' Divides both capacity sides of every node for load case MyN in place. Calling it twice
    ''' divides twice, so callers apply it once per capacity computation.
    ''' </summary>
    Public Sub Vcap_DIVIDE(ByVal MyN As Integer, ByRef MyW As MOD_WallBeamResults.WallBeamResults, ByVal FS As Double)
        Dim MyI As Integer
        For MyI = 0 To MyW.Nd
            MyW.VultL(MyI, MyN) = MyW.VultL(MyI, MyN) / FS
            MyW.VultR(MyI, MyN) = MyW.VultR(MyI, MyN) / FS
        Next MyI
    End Sub
    ''' <summary>
    ''' When OptUseXML is set, each node's report also gets a fraction entry showing the undivided
    ''' VultL, the factor and the divided value. The values are rounded to the project's rounding
    ''' setting and use its unit label. Otherwise it falls through to the plain overload.
    ''' </summary>
    Public Sub Vcap_DIVIDE(ByVal MyN As Integer, ByRef MyW As MOD_WallBeamResults.WallBeamResults, ByVal FS As Double, ByRef OptUseXML As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
        'add v 4.816- option to include XML report which is computed in this stage
        If OptUseXML = True Then
            Dim vT As Integer = MyW.VultL.GetUpperBound(0)
            Dim I As Integer, vB As Double
            For I = 0 To MyW.Nd
                ' Keeps the undivided left capacity so the report can show the value before
                ' division.
                vB = MyW.VultL(I, MyN)
                MyW.VultL(I, MyN) = MyW.VultL(I, MyN) / FS
                MyW.VultR(I, MyN) = MyW.VultR(I, MyN) / FS
                ' Only the left capacity is reported, although both sides are divided.
                MyW.MyXML(I, MyN).Add_TwoParameterFractionExtended _
                      ("Design shear capacity V",
                      "cap.des",
                    "V",
                     "cap.ult",
                    "",
                    "FS",
                    "",
                    "",
                    CStr(Math.Round(MyW.VultL(I, MyN), MyI.RoundF)),
                    MyI.UnitF,
                    Math.Round(vB, MyI.RoundF), 1, 1, Math.Round(FS, 3))
            Next I
        Else
            Call Vcap_DIVIDE(MyN, MyW, FS)
        End If
    End Sub
    ''' <summary>
    ''' Computes concrete shear capacity for every wall node that is in use and writes the same
    ''' value to VultL and VultR. VP, the code's Fv, multiplies the capacity. The section properties
    ''' come from the diaphragm slab assigned to each node.
    ''' </summary>
    Public Sub Vcapacity_SlurryWall(ByRef MyW As MOD_WallResults.WallResults, ByVal MyP() As Double, ByVal MyN As Integer, ByVal FS As Double, ByVal MyU As Integer, ByVal IncludeAxialB As Boolean, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef MyWsec As MOD_Walls.Wall)
        Dim I As Integer
        Dim MyM, Mp, Mb, VP, rebTot As Double
        Dim conU As ModMain.UnitConversion
        Dim Rmin, SS, CFV, UC1, BW, VX As Double
        Dim MyMX As Double
        Dim MyIndex As Integer
        ' Working copy of the diaphragm section, so unit conversion does not change the wall's own
        ' section data.
        Dim _S As New MOD_ConcreteSections.ConcreteSection(0)
        BW = 1
        MyMX = 1.0
        MyIndex = 1
        'depth to top reinf
        Mp = 1
        UC1 = 1 'unit conversion
        VP = CC.Fv
        ' Starts with the slab of node 0. The loop reloads the section whenever a node's slab
        ' index differs from the current one.
        MyWsec.Diaphragm(MyW.RES.SlabIndex(0)).Copy(_S)

        ' For unit systems 2 and above, the section is converted into project units, and shear and
        ' moment are scaled by F and M on the way in. The result is multiplied by 1/F (MyMX) to
        ' bring it back.
        If MyU >= 2 Then
            conU = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0)) 'convert values (that are in MyU (reinforcement design) units to project units
            _S.ModifyUnits(conU, False)
            MyMX = 1 / conU.F
            UC1 = conU.F
            Mp = conU.M
        End If
        'yes= reinforced section
        rebTot = 0
        If _S.Sh > 0 Then
            ' Reinforcement total is bar area times width over spacing, for example Ast 2, Bf 100
            ' and Sh 20 give 10. When Sh is zero or negative it stays 0, which avoids dividing by
            ' zero.
            rebTot = (_S.Rv.Ast * _S.Bf) / _S.Sh
        End If
        MyM = _S.Sv
        MyIndex = MyW.RES.SlabIndex(0)
        For I = 0 To MyW.Nd
            If MyW.RES.DoNotUseBaseWall(I, MyN) = False Then
                ' BW becomes the signed shear of the end with the larger magnitude, with VI
                ' winning a tie. For example, VI = -8 and VJ = 5 give VX = 8 and VI1 = 1, so BW =
                ' -8. Zero shear at both ends gives BW = 0.
                VX = System.Math.Max(System.Math.Abs(MyW.RES.VI(I, MyN)), System.Math.Abs(MyW.RES.VJ(I, MyN)))
                If VX > 0 Then
                    Dim VI1, VJ1 As Double
                    VI1 = System.Math.Abs(MyW.RES.VI(I, MyN)) / VX
                    VJ1 = System.Math.Abs(MyW.RES.VJ(I, MyN)) / VX
                    If VI1 = 1 Then
                        BW = MyW.RES.VI(I, MyN)
                    Else
                        BW = MyW.RES.VJ(I, MyN)
                    End If
                Else
                    BW = 0
                End If
                Mb = MyW.RES.M(I, MyN)
                CFV = MyW.RES.P(I, MyN)
                ' Reloading happens only on a change of slab index, so nodes that run along the
                ' same slab reuse the converted section and its reinforcement total.
                If MyW.RES.SlabIndex(I) <> MyIndex Then
                    MyIndex = MyW.RES.SlabIndex(I)
                    MyWsec.Diaphragm(MyIndex).Copy(_S)
                    ' conU is only used here when it was set in the same MyU >= 2 case above.
                    If MyU >= 2 Then _S.ModifyUnits(conU, False)
                    rebTot = 0
                    If _S.Sh > 0 Then
                        rebTot = (_S.Rv.Ast * _S.Bf) / _S.Sh
                    End If
                    MyM = _S.Sv
                End If
                ' Without axial effects the slab formula uses shear alone. With them, the
                ' rectangular formula also takes the node moment and axial force, both converted
                ' to project units.
                If IncludeAxialB = False Then
                    MyW.RES.VultL(I, MyN) = VP * MyMX * MOD_Concrete.Vconc_Cap_Slab(_S, rebTot, MyM, BW * UC1)
                    MyW.RES.VultR(I, MyN) = VP * MyMX * MOD_Concrete.Vconc_Cap_Slab(_S, rebTot, MyM, BW * UC1)
                Else
                    MyW.RES.VultL(I, MyN) = VP * MyMX * MOD_Concrete.Vconc_Cap_Rect(_S, rebTot, MyM, Mb * Mp, BW * UC1, CFV * UC1, True, False)
                    MyW.RES.VultR(I, MyN) = VP * MyMX * MOD_Concrete.Vconc_Cap_Rect(_S, rebTot, MyM, Mb * Mp, BW * UC1, CFV * UC1, True, False)
                End If
            End If
        Next I
    End Sub

End Module
