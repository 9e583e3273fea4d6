' Computes the seismic earth and hydrodynamic pressures on one wall for one stage and writes them
' into the wall result arrays EQI, EQJ, EQIw and EQJw at stage column MyN. Calculate_Seismic_Pres
' picks a pressure method from the stage settings and calls the routine for it. It then adds
' factored hydrodynamic pressures, optionally integrates total thrusts into the stage, and adds
' wall and wall-element inertia. The two Seismic_ReturnAverageKaAngle overloads give an equivalent
' surface slope for methods that need one when the ground surface is irregular. The Richards-Shi
' helpers return active and incremental earth pressure coefficients, while report text accumulates
' in tempECHO and XML lines are added only when OptRecordXML is True.
Imports HelixPile.clsMo
Imports HelixPile.Mod_Math

Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator


        ''' <summary>
        ''' Order matters: the selected method writes soil pressures into MyW.EQI and MyW.EQJ for
        ''' column MyN first, the thrust integration reads those soil-only values, and only
        ''' afterwards are hydrodynamic pressures added on top. DR_SIDE at or below zero selects the
        ''' left side and above zero the right side in every test of it. When ST.EQ_Use is False
        ''' nothing runs after the stage thrust reset.
        ''' </summary>
        Public Shared Sub Calculate_Seismic_Pres(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As MOD_WallResults.WallResults,
                             ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWater, ByRef MyI As MODprojectInfo.ProjectInformation,
                                          ByRef MyB As MOD_BoringClass.Boring, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                          ByVal IncludeOnlyHydrodynamicB As Boolean, ByRef tempECHO As String, ByVal PassSeismicToStageB As Boolean,
                                          ByVal AddInertiaToHydrodynamicB As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef MySoils As List(Of MODsoils.Soil), ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            'This module was created to encapsule the code responsible to process seismic pressures.

            Dim I As Integer
            Dim tempSi(), tempSJ() As Double
            Dim tempFL_EQ_Soil, tempFL_EQ_Water As Double
            Dim j As Integer
            ' Starts at 1 but is replaced by ST.EQ_kFlag before use; it selects how the
            ' hydrodynamic step treats soil permeability (-1, 0 or 1, matching the messages
            ' further down).
            Dim tempMUL_FS As Double = 1
            Dim EQ_R_WOOD As Boolean
            Dim Code As Double

            ' EQ_R_WOOD is always True here and is passed to both CALC_EQ_Wood calls.
            EQ_R_WOOD = True

            ' Stage thrusts are cleared first, so if EQ_Use is False or the Try block below fails
            ' before storing them, the stage holds zero rather than a value from an earlier call.
            If PassSeismicToStageB = True Then
                ST.EQ_FEQsoil = 0
                ST.EQ_FEQwater = 0
            End If
            ' FE_WALL is the staged wall instance for Windex, passed to most method routines;
            ' myWall, the section from the 3D project, is used only by the wall inertia step.
            Dim FE_WALL As MOD_WallResults.WallInstance = DS.Staging(Windex).MyWall

            Dim myWall As MOD_Walls.Wall = DS.GetWallSection(Windex, P3)

            tempMUL_FS = ST.EQ_kFlag

            If ST.EQ_Use = True Then
                If ST.EQ_WallIsRigid = False Then
                    ' When building-code acceleration is enabled, that routine is called before Ax
                    ' and Az are written to the report.
                    If ST.EQ_UseCodeAx = True Then Seismic_BuildingCodeAx(MyW, ST, MyI.UnitSystem, ST.EQ_CodeIndex)
                    '-----------------------------

                    tempECHO = tempECHO & MySpaceS & "*Stage " & MyN & ", Wall " & Windex & ", SEISMIC Ax= " & Math.Round(ST.EQ_ax, 5) & " g, Az= " & Math.Round(ST.EQ_ay, 5) & "g" & vbCrLf & vbCrLf

                    '====================================================
                    'EXAMINE IF SEISMIC RESPONSE IS NOT CALCULATED IN ORDER TO WRITE EXPLANATORY VARIABLES TO REPORT ADDED AT 22 JUL 2020
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText(" ")
                        MyXML.Add_SimpleText("Examine seismic pressures for stage: " & ST.Name & " and wall: " & FE_WALL.Name)
                        MyXML.Add_SimpleEqual("A", "x", CStr(Math.Round(ST.EQ_ax, 5)), "g (horizontal acceleration)")
                        MyXML.Add_SimpleEqual("A", "z", CStr(Math.Round(ST.EQ_ay, 5)), "g (vertical acceleration)")
                    End If
                    '====================================================

                    If IncludeOnlyHydrodynamicB = True Then
                        ' Only hydrodynamic pressure is wanted, so every row of the soil arrays
                        ' for column MyN is zeroed; the hydrodynamic step then adds water
                        ' pressures onto zeros.
                        For I = 0 To MyW.EQI.GetUpperBound(0)
                            MyW.EQI(I, MyN) = 0
                            MyW.EQJ(I, MyN) = 0
                        Next I
                    Else
                        ' Codes 3 and 6 both call CALC_EQ_USER and differ only in report text; any
                        ' code not listed leaves the soil arrays untouched.
                        Select Case ST.EQ_Method

                            Case 3 'USER DEFINED PRESSURES
                                tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH USER DEFINED PRESSURES." & vbCrLf
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic pressures added as external loads with user defined pressures:")
                                End If
                                CALC_EQ_USER(MyN, DR_SIDE, MyW, ST, OptRecordXML, MyXML, MyI)
                            Case 7 'SEISMIC PRESSURES ADDED AS EXTORNAL PRESSURES FROM USER DEFINED VALUES (MATRIX)  
                                tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH USER DEFINED PRESSURES (MANY POINTS)." & vbCrLf
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic soil pressures added as external loads with user defined custom values (many points):")
                                End If
                                Calc_EQ_Custom(MyN, DR_SIDE, MyW, ST)

                            Case 6 'SEISMIC PRESSURES ADDED AS EXTORNAL PRESSURES WITH FIXED VALUES (USER DEFINED)
                                tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH USER DEFINED PRESSURES." & vbCrLf
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic pressures added as external loads with user defined values:")
                                End If
                                CALC_EQ_USER(MyN, DR_SIDE, MyW, ST, OptRecordXML, MyXML, MyI)
                            Case 5 'SEISMIC PRESSURES ADDED AS EXTORNAL PRESSURES CALCULATED WITH MONONOBE OKABE METHOD
                                tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH MONONOBE-OKABE." & vbCrLf
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic pressures added as external loads according to Mononobe-Okabe method:")
                                End If
                                ' A True result means the auto-search routine has set the
                                ' pressures, and Exit Select skips the surface-angle step and both
                                ' formulations.
                                If CALC_EQ_FX_FromAutoSearch(MyN, DR_SIDE, MyW, ST, tempECHO, MySpaceS, MyI, OptRecordXML, MyXML) = True Then Exit Select
                                ' The call reports whether the driving-side surface is regular;
                                ' Code is the surface angle handed to the formulation, replaced by
                                ' the averaged wedge angle when the surface is irregular.
                                Dim SurfaceRegular As Boolean = SingleStageSurfaceAlpha(Code, ST, DR_SIDE <= 0)

                                If OptRecordXML = True Then
                                    Select Case ST.EQ_kFlag
                                        Case -1
                                            MyXML.Add_SimpleText("Seismic response for M-O method considers Eurocode 8 permeability limits.")
                                        Case 0
                                            MyXML.Add_SimpleText("Seismic response for M-O method considers all soils as impervious.")
                                        Case 1
                                            MyXML.Add_SimpleText("Seismic response for M-O method considers all soils as pervious.")
                                    End Select
                                End If
                                If SurfaceRegular = False Then 'has irregular surface
                                    'the surface is an irregular line, get average values
                                    Code = Seismic_ReturnAverageKaAngle(MyN, ST, MyW, DR_SIDE, FE_WALL, P3)

                                    If OptRecordXML = True Then
                                        ' Code is in radians and is converted to degrees for the
                                        ' report, e.g. 0.2618 prints as 15 deg.
                                        MyXML.Add_SimpleEqual("Irregular surface approximate surface angle " & GREEK_ALPHA, "sur", Math.Round(Code * 180 / Math.PI, 3), " deg")
                                    End If
                                End If

                                ' A MononobeFormulation other than 0 or 1 runs neither routine, so
                                ' no Mononobe-Okabe soil pressure is written.
                                Select Case ST.MononobeFormulation
                                    Case 0 'EC8 Method
                                        CALC_EQ_R_MononobeEC8(MyN, DR_SIDE, MyW, ST, GWT, MyI, ST.EQ_kFlag, Code, tempECHO, MySpaceS, OptRecordXML, MyXML, FE_WALL, P3.Soils)

                                    Case 1 'kraemer Method
                                        CALC_EQ_R_MononobeKraemer(MyN, DR_SIDE, MyW, ST, GWT, MyI, ST.EQ_kFlag, Code, tempECHO, MySpaceS, OptRecordXML, MyXML, FE_WALL, P3.Soils)

                                End Select

                            Case 0 'SEISMIC PRESSURES ADDED AS EXTORNAL PRESSURES WITH SEMIRIGID METHOD
                                tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH SEMIRIGID METHOD" & vbCrLf
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic pressures added as external loads with semirigid method:")
                                End If
                                Seismic_SEMIRIGID(MyN, DR_SIDE, MyW, ST, GWT, MyI, tempECHO, MySpaceS, OptRecordXML, MyXML)
                                ' Forcing tempMUL_FS to 0 makes the hydrodynamic step and its
                                ' message treat all soils as impervious for the semirigid method,
                                ' whatever EQ_kFlag holds.
                                tempMUL_FS = 0

                            Case 4 'Wood method (rigid wall behavior)
                                tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH WOOD METHOD (RIGID WALL BEHAVIOR)." & vbCrLf
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic pressures added as external loads according to Wood (rigid wall behavior):")
                                End If
                                CALC_EQ_Wood(MyN, DR_SIDE, MyW, ST, GWT, MyI, MyB, tempUserCode, EQ_R_WOOD, tempECHO, DS, UseCustomLineMode, MySpaceS, OptRecordXML, MyXML, FE_WALL, P3)

                            Case 8 'machairs Iskander
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic pressures added as external loads with Machairas-Iskander Approach:")
                                End If

                                ' Same surface-angle handling as the Mononobe-Okabe case, but with
                                ' no auto-search shortcut and no tempECHO line.
                                If SingleStageSurfaceAlpha(Code, ST, DR_SIDE <= 0) = False Then 'has irregular surface
                                    Code = Seismic_ReturnAverageKaAngle(MyN, ST, MyW, DR_SIDE, FE_WALL, P3)
                                    If OptRecordXML = True Then
                                        MyXML.Add_SimpleEqual("Irregular surface approximate surface angle " & GREEK_ALPHA, "sur", Math.Round(Code * 180 / Math.PI, 3), " deg")
                                    End If
                                End If
                                CALC_EQ_R_Machairas_Iskander(MyN, DR_SIDE, MyW, ST, GWT, MyI, tempECHO, MySpaceS, Code, OptRecordXML, MyXML)
                            Case 1 'SEISMIC PRESSURES ADDED AS EXTORNAL PRESSURES WITH RICHARDS-SHI METHOD 
                                tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH RICHARDS-SHI METHOD." & vbCrLf
                                tempECHO = tempECHO & MySpaceS & "*         EQ pressure redistributed as a trapezoid with center as 60% of H." & vbCrLf
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Seismic pressures added as external loads with Richards-Shi method:")
                                End If
                                CALC_EQ_R_SHI(MyN, DR_SIDE, MyW, ST, GWT, MyI, tempECHO, MySpaceS)
                        End Select
                    End If

                Else 'Wall Is Rigid, use Wood method
                    ' A rigid wall always uses Wood, regardless of EQ_Method and
                    ' IncludeOnlyHydrodynamicB, so the soil arrays are not zeroed in this branch.
                    tempECHO = tempECHO & MySpaceS & "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH WOOD METHOD (RIGID WALL BEHAVIOR)." & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Seismic pressures added as external loads according to Wood (rigid wall behavior):")
                    End If
                    CALC_EQ_Wood(MyN, DR_SIDE, MyW, ST, GWT, MyI, MyB, tempUserCode, EQ_R_WOOD, tempECHO, DS, UseCustomLineMode, MySpaceS, OptRecordXML, MyXML, FE_WALL, P3)
                End If


                If OptRecordXML = True Then
                    MyXML.Add_SimpleText(" ")
                End If


                ' Message only: a tempMUL_FS outside -1, 0 and 1 adds no text, but the
                ' hydrodynamic call still runs with that value.
                Select Case tempMUL_FS
                    Case -1
                        tempECHO = tempECHO & MySpaceS & "* HYDRODYNAMIC SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH AUTO DETECTION BASED ON EC8 PERMEABILITY LIMITS." & vbCrLf

                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Hydrodynamic seismic pressures added as external loads considering Eurocode 8 permeability limits.")
                        End If

                    Case 0
                        tempECHO = tempECHO & MySpaceS & "* HYDRODYNAMIC SEISMIC PRESSURES ADDED AS EXTERNAL LOADS, ALL SOILS TREATED AS IMPERVIOUS." & vbCrLf
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Hydrodynamic seismic pressures added as external loads with all soils treated as impervious.")
                        End If

                    Case 1
                        tempECHO = tempECHO & MySpaceS & "* HYDRODYNAMIC SEISMIC PRESSURES ADDED AS EXTERNAL LOADS, ALL SOILS TREATED AS PERVIOUS." & vbCrLf
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Hydrodynamic seismic pressures added as external loads with all soils treated as pervious.")
                        End If
                End Select

                ' tempSi and tempSJ are declared without a size and the block below reads them as
                ' hydrodynamic pressures per result row; if they are left empty, the first access
                ' throws inside the Try and no water pressure or thrust is stored.
                CALC_EQ_Hydrodynamic(MyN, tempMUL_FS, DR_SIDE, MyW, ST, GWT, MyI, MyB, tempUserCode, tempSi, tempSJ, ST.EQ_HydroDynamic_UsePressures, tempECHO, MySoils, DS, UseCustomLineMode, OptRecordXML, MyXML, FE_WALL, P3)
                ' The 1S literal is a Short widened to 1.0, so the factor defaults to no scaling.
                Dim tempFmul As Double = 1S
                '****
                'NOW APPLY ALL PRESSURES WITH FOS_EQ
                '************************************************
                'APPLY FOS_EQ
                Try
                    ' The factor comes from the first entry of tempUserCode.S and scales the
                    ' stored water pressures and both thrusts.
                    tempFmul = tempUserCode.S(0).F_EQ

                    ' j is the last row index; the J value on that row is zeroed before scaling,
                    ' so the bottom row carries no hydrodynamic pressure on its lower end.
                    j = tempSi.GetUpperBound(0)
                    tempSJ(j) = 0
                    If tempFmul <> 1 Then
                        tempECHO = tempECHO & MySpaceS & "* SEISMIC SOIL & HYDRODYNAMIC PRESSURES MULTIPLIED BY FACTOR OF " & tempFmul & vbCrLf

                        If OptRecordXML = True Then
                            MyXML.Add_SimpleEqual("Seismic soil and hydrodynamic pressures multiplied by FS", "eq", Math.Round(tempFmul, 3), " ")
                        End If

                    End If
                    ' The report text gathered so far is written here, so text the inertia
                    ' routines add later is not part of this write.
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG(tempECHO)
                    End If
                    If PassSeismicToStageB = True Then
                        For I = 0 To j - 1
                            tempFL_EQ_Water = tempFL_EQ_Water + Math.Abs(tempSJ(I) + tempSi(I + 1)) * tempFmul * 0.5 * (MyW.RES.EL(I) - MyW.RES.EL(I + 1))
                            tempFL_EQ_Soil = tempFL_EQ_Soil + Math.Abs(MyW.EQJ(I, MyN) + MyW.EQI(I + 1, MyN)) * tempFmul * 0.5 * (MyW.RES.EL(I) - MyW.RES.EL(I + 1))
                        Next I
                        ST.EQ_FEQsoil = tempFL_EQ_Soil
                        ST.EQ_FEQwater = tempFL_EQ_Water
                        '---------------------------------
                        'ADD TO EXPLANATORY TEXT
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleEqual("F", "eq.Soil", Math.Round(tempFL_EQ_Soil, MyI.RoundF), MyI.UnitS & " (total factored seismic thrust due to soil)")
                            MyXML.Add_SimpleEqual("F", "eq.Water", Math.Round(tempFL_EQ_Water, MyI.RoundF), MyI.UnitS & " (total factored hydrodynamic thrust due to soil)")

                        End If
                        '---------------------------------
                    End If

                    ' EQIw and EQJw are overwritten with factored water pressure alone; EQI and
                    ' EQJ get the same factored water added to what the method wrote. The soil
                    ' values already in EQI and EQJ are not multiplied here.
                    For I = 0 To j
                        MyW.EQIw(I, MyN) = tempSi(I) * tempFmul
                        MyW.EQJw(I, MyN) = tempSJ(I) * tempFmul

                        MyW.EQI(I, MyN) = MyW.EQI(I, MyN) + tempSi(I) * tempFmul
                        MyW.EQJ(I, MyN) = MyW.EQJ(I, MyN) + tempSJ(I) * tempFmul
                    Next I
                Catch ex As Exception
                    I = I
                End Try
                ' Inertia of the wall itself is added first, then of each wall element active at
                ' stage MyN whose WallIndex equals Windex; an exception stops the remaining
                ' elements without a message.
                If ST.EQ_UseWallInertia = True Then
                    Seismic_AddWallInertiaEffects(MyN, ST.EQ_ax, DR_SIDE, MyW, MyI, ST, tempECHO, AddInertiaToHydrodynamicB, OptRecordXML, MyXML, myWall, FE_WALL, P3)
                    Try
                        For I = 0 To DS.WallElements.Count - 1
                            If DS.WallElements(I).IsActive(MyN) = True And DS.WallElements(I).WallIndex = Windex Then
                                Seismic_AddWallElementInertiaEffects(DS.WallElements(I), MyN, ST.EQ_ax, DR_SIDE, MyW, MyI, ST, tempECHO, AddInertiaToHydrodynamicB, Windex, P3.WallSections, OptRecordXML, MyXML, P3)
                            End If
                        Next I
                    Catch ex As Exception
                    End Try
                End If

            End If

        End Sub
        ''' <summary>
        ''' Returns the surface angle at the wall face on the driving side: x of the wall when
        ''' DR_Side is at or below zero, x plus width otherwise. Having no As clause, the function
        ''' returns Object, which callers convert.
        ''' </summary>
        Public Shared Function Seismic_ReturnAverageKaAngle(ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage,
                                                            ByRef MyW As MOD_WallResults.WallResults, ByVal DR_Side As Integer)

            Dim FixedY, Av, S2, SurfaceHeight, AverageEL As Double

            FixedY = Math.Max(Math.Abs(Y_SurfaceNoWalls(MyW.DXmax, ST) - (MyW.RES.Top - MyW.RES.L)), 0.1)
            SurfaceHeight = MyW.RES.Top
            AverageEL = MyW.RES.L
            Dim tempi As Integer = MyW.RES.Nd
            If DR_Side <= 0 Then
                S2 = MyW.SpLI(tempi).Fr(MyN)
            Else
                S2 = MyW.SpRI(tempi).Fr(MyN)
            End If
            Av = S2 / 2
            Dim MyXM As Double
            If DR_Side <= 0 Then
                MyXM = MyW.RES.x
            Else
                MyXM = MyW.RES.x + MyW.RES.W
            End If
            Return SurfaceAngle_AtX(MyN, ST, DR_Side <= 0, MyXM, MOD_3D_Project.Project3D)

        End Function

        ''' <summary>
        ''' Estimates one slope for an irregular driving-side surface by stepping back from the wall
        ''' along the active wedge and sampling the surface angle there. Returns Object, since no As
        ''' clause is given.
        ''' </summary>
        Public Shared Function Seismic_ReturnAverageKaAngle(ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage,
                                                            ByRef MyW As MOD_WallResults.WallResults, ByVal DR_Side As Integer, ByRef MyWi As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            'Redifines the surface based on passive area.

            Dim FixedY, S2, Av, MySurfaceYBest As Double

            ' Vertical gap between the last left-surface point and the first right-surface point,
            ' floored at 0.1 so the wedge reach is never zero; Y values 12 and 6 give 6, equal
            ' values give 0.1.
            FixedY = Math.Max(Math.Abs(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y - ST.SurfaceR(0).Y), 0.1)

            ' The lower of those two points picks the result row whose friction angle sets the
            ' wedge.
            MySurfaceYBest = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)

            Dim TempI As Integer = MOD_Walls.Find_iAtEL(MyW, MySurfaceYBest)

            If DR_Side <= 0 Then
                S2 = MyW.SpLI(TempI).Fr(MyN)
            Else
                S2 = MyW.SpRI(TempI).Fr(MyN)
            End If
            ' Av is 45 degrees minus half the friction angle in radians, the active failure plane
            ' angle from vertical; a friction angle of 30 degrees gives 30 degrees.
            Av = Math.PI / 4 - S2 / 2

            Dim AlphaXAppx As Double
            Dim MySurfaceL As Boolean
            If DR_Side <= 0 Then
                MySurfaceL = True
                ' The wedge reach is FixedY times tan(Av): with FixedY 6 and Av 30 degrees the
                ' reach is 3.46, so a left surface ending at X 10 is sampled at 6.54. The right
                ' side steps in the positive X direction.
                AlphaXAppx = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - FixedY * Math.Tan(Av)
            Else
                MySurfaceL = False
                AlphaXAppx = ST.SurfaceR(0).X + FixedY * Math.Tan(Av)
            End If

            Return SurfaceAngle_AtX(MyN, MyWi, ST, MySurfaceL, AlphaXAppx, P3)

        End Function


        ''' <summary>
        ''' Richards-Shi active coefficient with cohesion: F and the result use radians, aX and aY
        ''' are accelerations in g, C is cohesion and GZ1 the vertical stress. It returns 0 with
        ''' isVALID False when the inertia angle reaches the friction angle, except that both being
        ''' zero returns 1.
        ''' </summary>
        Public Shared Function KAE_R_SHI(ByRef F As Double, ByRef C As Double,
                                      ByRef aX As Double, ByRef aY As Double, ByRef GZ1 As Double,
                                      ByRef isVALID As Boolean) As Double

            Dim TH, GZ_1AZ, Gen_Call, K1 As Double
            isVALID = False

            Try


                ' Inertia angle TH; aX 0.2 and aY 0 give 0.197 rad (11.3 deg). With aY equal to 1
                ' the Double division gives Infinity and TH becomes pi/2 for positive aX, rather
                ' than raising an exception.
                TH = Math.Atan(aX / (1 - aY)) 'Eq. 4 Richards 1990
                ' Requiring TH below F keeps the square-root argument positive when C is not
                ' negative and the stress is positive, since tan(F) plus C/gz is then at least
                ' tan(F), which exceeds tan(TH).
                If TH < F Then
                    isVALID = True
                Else
                    If TH = 0 And F = 0 Then
                        isVALID = True
                        Return 1
                    End If
                    ' Exit Function returns the Double default of 0 with isVALID still False.
                    Exit Function
                End If
                ' Vertical stress reduced by vertical acceleration, e.g. GZ1 100 with aY 0.1 gives
                ' 90.
                GZ_1AZ = (1 - aY) * GZ1


                Gen_Call = 2 / Math.Cos(F) * (Math.Sqrt((Math.Tan(F) + C / GZ_1AZ) ^ 2 - (Math.Tan(TH)) ^ 2))
                ' Example with F 30 deg, C 0, aX 0.2, aY 0: Gen_Call is 2/0.866 times
                ' sqrt(0.3333-0.04), about 1.251, the first term is 1.667, so K1 is about 0.416.
                ' With aX 0 it gives 0.333, the Rankine active value.
                K1 = (1 + Math.Sin(F) ^ 2) / (Math.Cos(F)) ^ 2 + C * 2 * Math.Tan(F) / GZ_1AZ - Gen_Call
                Return K1
            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' Returns the dynamic increment: K1 as in KAE_R_SHI minus K1Ghost, the same expression
        ''' with no acceleration. The example above gives 0.416 - 0.333 = 0.083. There is no check
        ''' of TH against F here, and isVALID is cleared and not set again.
        ''' </summary>
        Public Shared Function KEFF_R_SHI(ByRef F As Double, ByRef C As Double,
                              ByRef aX As Double, ByRef aY As Double, ByRef GZ1 As Double,
                              ByRef isVALID As Boolean) As Double

            Dim TH, GZ_1AZ, Gen_Call, K1, K1Ghost As Double
            isVALID = False
            Try
                TH = Math.Atan(aX / (1 - aY)) 'Eq. 4 Richards 1990

                GZ_1AZ = (1 - aY) * GZ1
                ' If tan(TH) exceeds tan(F) plus C/gz, Math.Sqrt gets a negative argument and
                ' returns NaN, which passes into the result without an exception, so the Catch
                ' does not see it.
                Gen_Call = 2 / Math.Cos(F) * (Math.Sqrt((Math.Tan(F) + C / GZ_1AZ) ^ 2 - (Math.Tan(TH)) ^ 2))

                K1 = (1 + Math.Sin(F) ^ 2) / (Math.Cos(F)) ^ 2 + C * 2 * Math.Tan(F) / GZ_1AZ - Gen_Call

                ' With TH 0 the square root reduces to tan(F) + C/GZ1 for a non-negative sum, so
                ' at aX and aY of zero K1 equals K1Ghost and the increment is zero.
                K1Ghost = (1 + Math.Sin(F) ^ 2) / (Math.Cos(F)) ^ 2 + C * 2 * Math.Tan(F) / GZ1 - 2 * (Math.Tan(F) + C / GZ1) / Math.Cos(F)

                'eqative if GZ is high
                'positive if gz is low
                Return K1 - K1Ghost
            Catch ex As Exception

            End Try

        End Function


        ''' <summary>
        ''' Same computation as the shorter KEFF_R_SHI, giving the same result for the same inputs,
        ''' but it appends each intermediate value to tempECHO with angles in degrees.
        ''' </summary>
        Public Shared Function KEFF_R_SHI(ByRef F As Double, ByRef C As Double,
                                     ByRef aX As Double, ByRef aY As Double, ByRef GZ1 As Double,
                                     ByRef isVALID As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim TH, GZ_1AZ, Gen_Call, K1, K1Ghost As Double
            isVALID = False
            Try
                TH = Math.Atan(aX / (1 - aY)) 'Eq. 4 Richards 1990

                GZ_1AZ = (1 - aY) * GZ1

                Gen_Call = 2 / Math.Cos(F) * (Math.Sqrt((Math.Tan(F) + C / GZ_1AZ) ^ 2 - (Math.Tan(TH)) ^ 2))

                K1 = (1 + Math.Sin(F) ^ 2) / (Math.Cos(F)) ^ 2 + C * 2 * Math.Tan(F) / GZ_1AZ - Gen_Call
                tempECHO = tempECHO & MySpaceS & "* Acceleration angle TH= " & Math.Round(TH * 180 / Math.PI, 2) & " deg" & vbCrLf
                tempECHO = tempECHO & MySpaceS & "*     friction    = " & Math.Round(F * 180 / Math.PI, 2) & " deg" & ", cohesion= " & Math.Round(C, 3) & " " & MyI.UnitS & vbCrLf
                tempECHO = tempECHO & MySpaceS & "*     gz          = (1-aZ) x SV = (1 - " & Math.Round(aY, 3) & " x " & Math.Round(GZ1, 3) & MyI.UnitS & ") = " & Math.Round(GZ_1AZ, 3) & MyI.UnitS & vbCrLf
                tempECHO = tempECHO & MySpaceS & "*     temp.factor = 2 x [tan(fr) + (c /gz)^2 - tan(TH)^2] /cos(fr) = " & Math.Round(Gen_Call, 3) & vbCrLf

                tempECHO = tempECHO & MySpaceS & "*     Kae         = (1+sin(fr)^2)/Cos(fr))^2 + 2 x c x tan(fr)/gz - temp.factor = " & Math.Round(K1, 4) & " (equation 13, Richards Shi 1994) " & vbCrLf
                ' Same static expression as K1 with TH 0 and unreduced stress GZ1; its value is
                ' echoed below and subtracted from K1.
                K1Ghost = (1 + Math.Sin(F) ^ 2) / (Math.Cos(F)) ^ 2 + 2 * C * Math.Tan(F) / GZ1 - 2 * (Math.Tan(F) + C / GZ1) / Math.Cos(F)

                tempECHO = tempECHO & MySpaceS & "*     Kzero.g     = (1+Sin(fr)^2)/(Cos(fr)) ^ 2 + 2 x c x tan(fr) / (SV) - 2 * (Tan(fr) + c / SV) / Cos(fr) = " & Math.Round(K1Ghost, 3) & vbCrLf

                tempECHO = tempECHO & MySpaceS & "*     Keffective  = Kae - Kzero.g = " & Math.Round(K1 - K1Ghost, 4) & vbCrLf

                Return K1 - K1Ghost

            Catch ex As Exception

            End Try

        End Function

    End Class

End Module
