Imports System.Math
Imports Elegant.Ui
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Units
Imports DevExpress.XtraPrinting.Native.WebClientUIControl

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator


        ''' <summary>
        ''' sets the applied pile side shear at the stress point
        ''' sets to Texas Dot with the Texas or Menzenberg Cone
        ''' </summary>
        ''' <param name="MyN">array index for the stress point</param>
        ''' <param name="STRP">the stress point being set</param>
        ''' <param name="DS">the design section</param>
        ''' <param name="HA">HA</param>
        ''' <param name="tempECHO">temporary new word document to write to for debugging</param>
        ''' <param name="HS">Helix Section</param>
        ''' <param name="MyXL">xml results</param>
        ''' <param name="SPT">SPT data record</param>
        Sub SetStressPointDesignShearTexasCone(ByRef MyN As Integer,
                                            ByRef STRP As HelixPile.MOD_HelicalPileResults.StressPoint,
                                            ByRef DS As HelixPile.MOD_DesignSection.DesignSection,
                                            ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                            ByRef tempECHO As String,
                                            ByRef HS As MOD_Helical.Helical_Anchor,
                                            ByRef MyXL As MOD_XmlResults.MyXML_Result,
                                            ByRef HP As MOD_Helical.Helical_Pile, ByRef SPT As MOD_SPT.SPT_Record)
            ' Ground level for this stage, ignoring walls. Depth below ground is this value minus
            ' Z.
            Dim Y_surfaceSUC As Double = Y_SurfaceNoWalls(MyN, HP.X, DS.Stages(MyN))
            MyXL.Add_SimpleText("Texas DOT methods used for shaft resistance in conjunction with Texas Cone SPT.")
            MyXL.Add_SimpleText("These will override previous calculations where an SPT value can be obtained.")


            'stress point
            Dim UC As ModMain.UnitConversion = DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
            ' Driven single-installation piles pass False to the side-shear routine; every other
            ' install method passes True.
            Dim toMPa As Boolean = True
            If HP.PileInstallMethod = MOD_Helical.PileInstallMethod.DrivenPileSingleInstallation Then
                toMPa = False
            End If
            Dim hts As Integer = STRP.tf_shaft.GetUpperBound(0)
            For i As Integer = 0 To hts
                ' Points without positive effective vertical stress keep their earlier shear
                ' values.
                If STRP.SVeff(i) > 0 Then
                    Dim Value As Double = Y_surfaceSUC - STRP.Z(i)
                    ' Only points below the ground surface look up SPT data.
                    If Value > 0 Then
                        Dim NVALUE As Double = SPT.GetSPTatDepth(Value)
                        ' A negative N means no SPT value at this depth. The earlier calculation
                        ' is kept there, as the report text states.
                        If NVALUE >= 0 Then
                            STRP.tf_shaft(i) = MOD_TexasDotPiles.TXDOTpileCap.SideShearULT(STRP.SL(i), NVALUE, UC.S, toMPa, STRP.MyXML(i))
                            ' Torque and cylinder shear are set equal to shaft shear so the three
                            ' arrays stay consistent.
                            STRP.tf_shaftForTorque(i) = STRP.tf_shaft(i)
                            STRP.tf_cylinder(i) = STRP.tf_shaft(i)
                        End If
                    End If
                End If
            Next

            ' This must run after the SPT pass. Points inside the free length are zeroed even
            ' where an SPT value was just assigned.
            For i As Integer = 0 To hts
                If StressPointDistanceFromPileStart(HP, STRP, i) < HP.Lfree Then
                    STRP.q(i) = 0
                    STRP.tf_shaft(i) = 0
                    STRP.tf_shaftForTorque(i) = 0
                    STRP.tf_cylinder(i) = 0
                    STRP.q(i) = 0
                End If
            Next

        End Sub
        ''' <summary>
        ''' sets the applied pile side shear at the stress point
        ''' sets to Texas Dot with the Salman 2021 modification and the Texas or Menzenberg Cone
        ''' </summary>
        ''' <param name="MyN">array index for the stress point</param>
        ''' <param name="STRP">the stress point being set</param>
        ''' <param name="DS">the design section</param>
        ''' <param name="HA">HA</param>
        ''' <param name="tempECHO">temporary new word document to write to for debugging</param>
        ''' <param name="HS">Helix Section</param>
        ''' <param name="MyXL">xml results</param>
        ''' <param name="SPT">SPT data record</param>
        Sub SetStressPointDesignShearTexasConeSalman(ByRef MyN As Integer,
                                            ByRef STRP As HelixPile.MOD_HelicalPileResults.StressPoint,
                                            ByRef DS As HelixPile.MOD_DesignSection.DesignSection,
                                            ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                            ByRef tempECHO As String,
                                            ByRef HS As MOD_Helical.Helical_Anchor,
                                            ByRef MyXL As MOD_XmlResults.MyXML_Result,
                                            ByRef HP As MOD_Helical.Helical_Pile, ByRef SPT As MOD_SPT.SPT_Record)
            Dim Y_surfaceSUC As Double = Y_SurfaceNoWalls(MyN, HP.X, DS.Stages(MyN))
            MyXL.Add_SimpleText("Texas DOT method, modified by Salman 2021 used for shaft resistance in conjunction with Texas Cone SPT.")
            MyXL.Add_SimpleText("These will override previous calculations where an SPT value can be obtained.")


            'stress point
            Dim UC As ModMain.UnitConversion = DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
            ' Driven single-installation piles pass False; all other install methods pass True.
            Dim toMPa As Boolean = True
            If HP.PileInstallMethod = MOD_Helical.PileInstallMethod.DrivenPileSingleInstallation Then
                toMPa = False
            End If
            Dim hts As Integer = STRP.tf_shaft.GetUpperBound(0)
            ' Same filters as the plain Texas Cone method: positive effective stress, below ground
            ' and a non-negative N.
            For i As Integer = 0 To hts
                If STRP.SVeff(i) > 0 Then
                    Dim Value As Double = Y_surfaceSUC - STRP.Z(i)
                    If Value > 0 Then
                        Dim NVALUE As Double = SPT.GetSPTatDepth(Value)
                        If NVALUE >= 0 Then
                            Dim RQD As Double = -1
                            ' RQD at the same depth is passed so the Salman routine can apply
                            ' rock-quality terms, together with the hard-shale setting.
                            RQD = SPT.GetRQDatDepth(Value)

                            STRP.tf_shaft(i) = MOD_TexasDotPiles.TXDOTpileCap.SideShearULT_Salman(STRP.SL(i), NVALUE, UC.S, toMPa, STRP.MyXML(i), RQD, HA.ForceHardShale)
                            STRP.tf_shaftForTorque(i) = STRP.tf_shaft(i)
                            STRP.tf_cylinder(i) = STRP.tf_shaft(i)
                        End If
                    End If
                End If
            Next

            ' Runs after the SPT pass so that the free length always ends with zero shear.
            For i As Integer = 0 To hts
                If StressPointDistanceFromPileStart(HP, STRP, i) < HP.Lfree Then
                    STRP.q(i) = 0
                    STRP.tf_shaft(i) = 0
                    STRP.tf_shaftForTorque(i) = 0
                    STRP.tf_cylinder(i) = 0
                    STRP.q(i) = 0
                End If
            Next

        End Sub


        ''' <summary>
        ''' sets the applied pile side shear at the stress point
        ''' sets to Texas Dot with the Salman 2024 modification and the Texas or Menzenberg Cone
        ''' </summary>
        ''' <param name="MyN">array index for the stress point</param>
        ''' <param name="STRP">the stress point being set</param>
        ''' <param name="DS">the design section</param>
        ''' <param name="HA">HA</param>
        ''' <param name="tempECHO">temporary new word document to write to for debugging</param>
        ''' <param name="HS">Helix Section</param>
        ''' <param name="MyXL">xml results</param>
        ''' <param name="SPT">SPT data record</param>
        Sub SetStressPointDesignShearTexasConeSalman2024(ByRef MyN As Integer, ByRef STRP As HelixPile.MOD_HelicalPileResults.StressPoint, ByRef DS As HelixPile.MOD_DesignSection.DesignSection, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef tempECHO As String, ByRef HS As MOD_Helical.Helical_Anchor, ByRef MyXL As MOD_XmlResults.MyXML_Result, ByRef HP As MOD_Helical.Helical_Pile, ByRef SPT As MOD_SPT.SPT_Record)
            Dim Y_surfaceSUC As Double = Y_SurfaceNoWalls(MyN, HP.X, DS.Stages(MyN))
            MyXL.Add_SimpleText("Texas DOT method, modified by Salman 2021 used for shaft resistance in conjunction with Texas Cone SPT.")
            MyXL.Add_SimpleText("These will override previous calculations where an SPT value can be obtained.")


            'stress point
            Dim UC As ModMain.UnitConversion = DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
            Dim toMPa As Boolean = True
            If HP.PileInstallMethod = MOD_Helical.PileInstallMethod.DrivenPileSingleInstallation Then
                toMPa = False
            End If
            Dim hts As Integer = STRP.tf_shaft.GetUpperBound(0)
            For i As Integer = 0 To hts
                If STRP.SVeff(i) > 0 Then
                    Dim Value As Double = Y_surfaceSUC - STRP.Z(i)
                    If Value > 0 Then
                        Dim NVALUE As Double = SPT.GetSPTatDepth(Value)
                        If NVALUE >= 0 Then
                            Dim RQD As Double = -1
                            RQD = SPT.GetRQDatDepth(Value)

                            ' Core recovery at this depth goes to the 2024 routine along with RQD.
                            Dim REC As Double = SPT.GetRECatDepth(Value)

                            Dim sultcap As Double = MOD_TexasDotPiles.TXDOTpileCap.SideShearULT_Salman2024(STRP.SL(i), NVALUE, UC.S, toMPa, STRP.MyXML(i), RQD, REC, HA.SalmanUseRockQU, DS.ProjectInfo, HA.SalmanDontLimitTCPto2INCH)
                            'skip bocs if it comes back with -1
                            If sultcap >= 0 Then
                                STRP.tf_shaft(i) = sultcap
                            End If
                            ' This runs even when sultcap was -1. In that case torque and cylinder
                            ' shear are overwritten with whatever tf_shaft held before, so all
                            ' three always end up equal.
                            STRP.tf_shaftForTorque(i) = STRP.tf_shaft(i)
                            STRP.tf_cylinder(i) = STRP.tf_shaft(i)
                        End If
                    End If

                End If
            Next

            ' Runs after the SPT pass so that the free length always ends with zero shear.
            For i As Integer = 0 To hts
                If StressPointDistanceFromPileStart(HP, STRP, i) < HP.Lfree Then
                    STRP.q(i) = 0
                    STRP.tf_shaft(i) = 0
                    STRP.tf_shaftForTorque(i) = 0
                    STRP.tf_cylinder(i) = 0
                    STRP.q(i) = 0
                End If
            Next

        End Sub


        ''' <summary>
        ''' Acts only on grouted shafts. By default it clears shaft shear down to Lfree + Lfix from
        ''' pile start.
        ''' </summary>
        Sub SetZeroShearStressHelicalsAboveGroutPlate(ByRef MyN As Integer,
                                            ByRef STRP As HelixPile.MOD_HelicalPileResults.StressPoint, ByRef HP As MOD_Helical.Helical_Pile)
            If HP.ShaftIsGrouted Then

                Dim hts As Integer = STRP.X.GetUpperBound(0)
                'Note, this code handles large rigid grout plan inserts with the length beeing distance from pile start and the ground beeing a minus distance 
                Dim RTOP As Double = HP.Lfree + HP.Lfix
                If HP.ShaftGroutLimitLength Then
                    'get the length to the grout plates bottom section
                    Dim bottom As Integer = HP.MyPlates.GetUpperBound(0)
                    ' With a limited grout length, the top is the straight-line distance from the
                    ' pile head to the last plate, less the offset. For example, head (0,0,0),
                    ' bottom plate (3,0,-4) and offset 0.5 give 5 - 0.5 = 4.5. MyPlates must hold
                    ' at least one plate.
                    RTOP = Sqrt((HP.X - HP.MyPlates(bottom).X) ^ 2 + (HP.Z - HP.MyPlates(bottom).Z) ^ 2 + (HP.Y - HP.MyPlates(bottom).Y) ^ 2) - HP.ShaftGrout_Offset
                End If

                For i As Integer = 0 To hts
                    ' The test uses <=, so a point exactly at RTOP is zeroed. Only tf_shaft and
                    ' tf_shaftForTorque are cleared; tf_cylinder and q keep their values.
                    If StressPointDistanceFromPileStart(HP, STRP, i) <= RTOP Then
                        STRP.tf_shaft(i) = 0
                        STRP.tf_shaftForTorque(i) = 0
                    End If
                Next

            End If
        End Sub
        ''' <summary>
        ''' Returns the first stress point at or below the free length. Both sides are rounded to 4
        ''' decimals, so a distance of 2.99999996 matches an Lfree of 3. If no point reaches Lfree,
        ''' the function returns the Integer default 0.
        ''' </summary>
        Function Return_iLfix(ByRef SP As MOD_HelicalPileResults.StressPoint, ByRef HP As MOD_Helical.Helical_Pile) As Integer
            'get the stress point at the top of fixed length
            For i As Integer = 0 To SP.X.GetUpperBound(0)
                If Math.Round(StressPointDistanceFromPileStart(HP, SP, i), 4) >= Math.Round(HP.Lfree, 4) Then
                    Return i
                End If
            Next
        End Function
        ''' <summary>
        ''' Trapezoidal integral of side shear times perimeter from the top of the fixed length to
        ''' the pile end. Each step is length × mean shear × mean perimeter. For example, 0.5 × (10
        ''' + 20)/2 × (0.3 + 0.5)/2 = 3.
        ''' </summary>
        Function Return_ShaftGEoNH(ByRef DS As HelixPile.MOD_DesignSection.DesignSection,
                                   ByRef SP As MOD_HelicalPileResults.StressPoint, ByRef HP As MOD_Helical.Helical_Pile) As Double
            Dim Loop_i As Integer
            Dim ps As Double
            Dim Dtemp As Double
            Dim Ptemp As Double

            Dim IFIXint As Integer = Return_iLfix(SP, HP)
            ' The first segment's previous diameter and perimeter come from section Li(0),
            ' whichever section holds IFIXint.
            Dim prevD As Double = MOD_3D_Project.NonHelicalSections(HP.Li(0).NonHelicalIndex).getD * DS.ProjectInfo.ConvDX
            Dim prevPer As Double = MOD_3D_Project.NonHelicalSections(HP.Li(0).NonHelicalIndex).getPerimeter * DS.ProjectInfo.ConvDX
            Return_ShaftGEoNH = 0
            If HP.MyFins.Count = 0 Then
                For Loop_i = IFIXint + 1 To SP.X.GetUpperBound(0)

                    Dim sht As Double = StressPointDistanceFromStart(Loop_i, SP)
                    '<--new method
                    Dim mypipe As Double = 0
                    Dim TEMPDIST As Double = 0
                    Dim TEMPLOC As Integer
                    Dim R As Single = 0
                    ' If no segment contains sht, TEMPLOC keeps its value from the previous stress
                    ' point, because a VB local declared in a loop without an initializer is not
                    ' reset each pass. On the first pass it defaults to 0.
                    For j As Integer = 1 To HP.Li.Count
                        If HP.Li(j - 1).isWithIn(sht) Then
                            TEMPLOC = j - 1
                            Exit For
                        End If
                    Next
                    '<--new method end

                    'determine ratio of the base section that is not tampered
                    R = (sht - HP.Li(TEMPLOC).Li) / (HP.Li(TEMPLOC).dL)
                    Dim PT As Integer = TEMPLOC

                    Ptemp = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getD * DS.ProjectInfo.ConvDX
                    ps = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getPerimeter * DS.ProjectInfo.ConvDX

                    ' Tapered segments replace the uniform diameter and perimeter with values
                    ' interpolated at R toward the previous section.
                    If HP.Li(PT).IsTampered Then
                        'find Ptransition and Dtransition, the diameter of the cylinder at the transition point
                        'determine ratio of the base section that is not tampered

                        Ptemp = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getD(R, HP.Li(PT).PreviousSection, True) * DS.ProjectInfo.ConvDX
                        ps = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getPerimeter(R, HP.Li(PT).PreviousSection, True) * DS.ProjectInfo.ConvDX
                    End If

                    Dim DelShearArea As Double = StressPointDistanceFromNodes(Loop_i - 1, Loop_i, SP) * (SP.tf_shaft(Loop_i) + SP.tf_shaft(Loop_i - 1)) * 0.5 * (prevPer + ps) / 2
                    Return_ShaftGEoNH = Return_ShaftGEoNH + DelShearArea
                    prevD = Ptemp
                    prevPer = ps

                Next

            Else
                Dim LSTARTF As New List(Of Double)
                'get the lengths along the pile
                Dim pLength As Double = HP.GetLength
                'create new fin configuration with concrete displacement
                Dim MyFINS As New List(Of PileFinConfiguration)
                ' Fins are kept only if their config tag resolves and their start length is
                ' non-negative. LSTARTF and MyFINS are filled together, so one index addresses
                ' both lists.
                For Each Fin As PileFinArrangement In HP.MyFins
                    Dim Findex As Integer = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, Fin.CONFIG_TAG)
                    If Findex >= 0 Then
                        Dim pLSTART As Double = Fin.GetLstart(pLength, 0)
                        If pLSTART >= 0 Then
                            LSTARTF.Add(pLSTART)
                            MyFINS.Add(Project3D.PileFinConfigs(Findex).Clone(False))
                        End If
                    End If
                Next


                ' The starting perimeter uses the fin state at IFIXint, the first node of the first segment.
                If SP.D_FINS(IFIXint) > 0 Then prevPer = GetPerimeterForDfinsNH(prevPer, LSTARTF, MyFINS, DS.ProjectInfo, SP, IFIXint)
                For i As Integer = IFIXint + 1 To SP.X.GetUpperBound(0)
                    Dim sht As Double = StressPointDistanceFromStart(i, SP)
                    '<--new method
                    Dim mypipe As ParentSection = Nothing
                    Dim TEMPDIST As Double = 0
                    Dim TEMPLOC As Integer
                    Dim R As Single = 0
                    ' As in the non-fin branch, an unmatched sht leaves TEMPLOC at the previous
                    ' point's segment, or 0 on the first pass.
                    For j As Integer = 1 To HP.Li.Count
                        If HP.Li(j - 1).isWithIn(sht) Then
                            TEMPLOC = j - 1
                            Exit For
                        End If
                    Next
                    '<--new method end

                    'determine ratio of the base section that is not tampered
                    R = (sht - HP.Li(TEMPLOC).Li) / (HP.Li(TEMPLOC).dL)
                    Dim PT As Integer = TEMPLOC

                    Ptemp = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getD * DS.ProjectInfo.ConvDX
                    ps = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getPerimeter * DS.ProjectInfo.ConvDX

                    If HP.Li(PT).IsTampered Then
                        'find Ptransition and Dtransition, the diameter of the cylinder at the transition point
                        'determine ratio of the base section that is not tampered
                        Ptemp = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getD(R, HP.Li(PT).PreviousSection, True) * DS.ProjectInfo.ConvDX
                        ps = MOD_3D_Project.NonHelicalSections(HP.Li(PT).NonHelicalIndex).getPerimeter(R, HP.Li(PT).PreviousSection, True) * DS.ProjectInfo.ConvDX

                    End If
                    If SP.D_FINS(i) > 0 Then
                        ps = GetPerimeterForDfinsNH(ps, LSTARTF, MyFINS, DS.ProjectInfo, SP, i)
                    End If
                    ' PER is written only in the fin branch; the plain branch leaves it untouched.
                    SP.PER(i) = ps
                    Dim DelShearArea As Double = StressPointDistanceFromNodes(i - 1, i, SP) * (SP.tf_shaft(i) + SP.tf_shaft(i - 1)) * 0.5 * (prevPer + ps) / 2
                    Return_ShaftGEoNH = Return_ShaftGEoNH + DelShearArea
                    prevD = Ptemp
                    prevPer = ps
                Next

            End If
        End Function
        ''' <summary>
        ''' Picks the fin configuration active at this stress point's length, using the shared
        ''' LSTARTF/MyFINS index. It returns the smaller of the full and between-fin perimeters.
        ''' </summary>
        Public Function GetPerimeterForDfinsNH(ByRef MyPER As Double, ByRef LSTARTF As List(Of Double), ByRef MyFINS As List(Of PileFinConfiguration), ByRef MyI As ProjectInformation, ByRef SP As MOD_HelicalPileResults.StressPoint, ByRef i As Integer)
            Dim sht As Double = StressPointDistanceFromStart(i, SP)
            Dim Findex As Integer = PileFinConfiguration.ReturnFinConfigIndexAtLength(LSTARTF, MyFINS, sht, MyI)
            Dim MyFIN As PileFinConfiguration = MyFINS(Findex)
            Dim D_FIN As Double = MyFIN.ReturnFinAtDepth(sht, MyI.ConvLD, LSTARTF(Findex), True)

            Dim D1 As Double = MyFINS(Findex).ReturnPerimeterFullNH(MyPER, D_FIN, MyI)
            Dim D2 As Double = MyFINS(Findex).ReturnPerimeterArroundFinsNH(MyPER, D_FIN, MyI)
            'FHWA recommends using the perimeter of the areas between fins for design.
            Return Min(D1, D2)
        End Function
        ''' <summary>
        ''' Integrates shaft shear from the top of the fixed length to the pile end. In rigid mode
        ''' one constant perimeter multiplies the summed shear. Otherwise each segment uses the mean
        ''' of the perimeters at its two ends.
        ''' </summary>
        Function Return_ShaftGEO(ByRef H As MOD_Helical.Helical_Anchor,
                                 ByRef DS As HelixPile.MOD_DesignSection.DesignSection,
                                 ByRef SP As MOD_HelicalPileResults.StressPoint, ByRef HP As MOD_Helical.Helical_Pile) As Double
            Dim Loop_i As Integer
            Dim ps As Double
            Dim Dtemp As Double = H.Dp * DS.ProjectInfo.ConvDX
            Dim Ptemp As Double = Dtemp * Pi * DS.ProjectInfo.ConvDX
            Dim pTEMP2 As Double = Dtemp * Pi
            If H.SectionType <> MOD_SectionProperties.SectionType.uniform Then
                Ptemp = H.PerimeterUser * DS.ProjectInfo.ConvDX
            End If


            'Add rigidity factor here for grouted section, and external pipe section
            Dim ADD_RIGIDITY As Boolean = True
            If HP.ShaftIsGrouted = True Then
                If HP.ShaftGroutLimitLength = True Then 'cycle through, grouted only at pile top
                    ADD_RIGIDITY = False
                End If
            End If
            If H.HasExternalPipe = True Then
                ADD_RIGIDITY = False
            End If
            If H.HasExternalRC = True Then
                ADD_RIGIDITY = False
            End If
            Dim Findex As Integer = -1
            If H.HasFins Then
                Findex = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, H.MyFin.CONFIG_TAG)
                If Findex >= 0 Then
                    ADD_RIGIDITY = False
                    'found a system for reinforcing fins
                End If
            End If

            Dim DelShearArea As Double
            Dim sndAREA As Double
            Dim IFIXint As Integer = Return_iLfix(SP, HP)
            Dim i As Integer
            If ADD_RIGIDITY = True Then
                If HP.ShaftIsGrouted = True Then
                    ' Grout only widens the perimeter. For example, Dp 0.1 with grout 0.2 gives π
                    ' × 0.2 ≈ 0.628.
                    Dtemp = Max(Dtemp, HP.ShaftGroutDiameter * DS.ProjectInfo.ConvDX)
                    pTEMP2 = Dtemp * Pi
                ElseIf H.SectionType <> MOD_SectionProperties.SectionType.uniform Then
                    'for a rectangular pile, 
                    'fy = sqrt(area) * pi
                    'fx = area/fy
                    'delta change for the ends is rec based.
                    pTEMP2 = Ptemp

                End If

                'sndArea is the area of the pile from this node, to the next node
                'delshear area is the contribution of this area segment to the composite shear strength
                'skip area above typical shear strength lenght
                For i = IFIXint + 1 To SP.X.GetUpperBound(0)
                    sndAREA = StressPointDistanceFromNodes(i - 1, i, SP) * (SP.tf_shaft(i) + SP.tf_shaft(i - 1)) / 2
                    DelShearArea = DelShearArea + sndAREA
                Next
                ' The perimeter is applied once after summation. For example, a shear-length sum
                ' of 30 with perimeter 0.628 gives about 18.85.
                Return_ShaftGEO = DelShearArea * pTEMP2
            Else 'for external pipe and grouted legths, just add the perimeter of the pipe
                Dim TempPer As Double = 0
                Dim PrevPerr As Double = 0
                Dim SPD As PileFinConfiguration = Nothing
                If Findex >= 0 Then SPD = Project3D.PileFinConfigs(Findex)
                PrevPerr = Return_ShaftGroutPerimeterAtPoint(SP, IFIXint, H, DS, HP, SPD)
                For i = IFIXint + 1 To SP.X.GetUpperBound(0)
                    TempPer = Return_ShaftGroutPerimeterAtPoint(SP, i, H, DS, HP, SPD)

                    ' Length × mean shear × mean perimeter of the two nodes.
                    sndAREA = StressPointDistanceFromNodes(i - 1, i, SP) * (SP.tf_shaft(i) + SP.tf_shaft(i - 1)) / 2 * (TempPer + PrevPerr) / 2
                    PrevPerr = TempPer
                    DelShearArea = DelShearArea + sndAREA
                Next
                Return_ShaftGEO = DelShearArea
            End If
        End Function


    End Class
End Module
