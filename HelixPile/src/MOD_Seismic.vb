' Computes seismic soil and hydrodynamic pressures on one wall for one stage and stores them in
' the wall's per-stage result arrays. The outer routine turns the stage's horizontal acceleration
' toward the wall's axis, skips walls nearly perpendicular to it, runs the base routine, and then
' puts the original accelerations back on the stage. The base routine picks a soil pressure method
' from the stage settings and writes a description to the echo text and, when enabled, to the XML
' log. Every method path then joins one shared hydrodynamic step. That step scales the
' hydrodynamic pressures by the first soil code entry's factor and adds them to the soil seismic
' pressures. On request it also stores the integrated soil and water thrusts on the stage.
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_ScratchWriter
Imports HelixPile.MOD_RC_Slab

Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator
        ''' <summary>
        ''' Changes ST's accelerations in place while it works, so every path past the zero check
        ''' resets them to the values saved on entry.
        ''' </summary>
        Public Shared Sub Calculate_Seismic_Pres(ByRef MyN As Integer, ByRef MyW As WallResults, ByVal ST As Stage, ByRef MyB As Boring, ByRef tempUserCode As General_SoilCode, ByVal IncludeOnlyHydrodynamicB As Boolean, ByRef tempECHO As String, ByRef DS As DesignSection, ByRef MySoils As List(Of MODsoils.Soil), ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            'if EQ_ax or EQ_ay are both zero return to avoid unwanted changes in seismic actions for 3D
            If Math.Sqrt((ST.EQ_ax ^ 2 + ST.EQ_ay ^ 2)) = 0 Then
                Return
            End If

            'added in version 12.2.2 to remove axial seismic pressures for walls perpendicular to translation direction
            'as these pressures behave like active (7/7/2014)
            'added by holding initial EQ_ax and EQ_ay values and temporarily override the local seismic values
            'before calculating seismic pressures
            Dim tEQ_ax As Double = ST.EQ_ax
            ' The originals are kept because the rotation below overwrites ST.EQ_ax and ST.EQ_ay,
            ' and later steps may overwrite ST.EQ_az.
            Dim tEQ_ay As Double = ST.EQ_ay
            Dim tEQ_az As Double = ST.EQ_az
            Dim sigma_d As New Node3D
            ' Direction of the horizontal acceleration measured from x; it is compared below with
            ' the wall axis angle xAxisRAD.
            Dim ST_Axy As Double = Mod_Math.FindAnglefromX(ST.EQ_ax, ST.EQ_ay, 0, 0)
            Dim ST_Wall_Axy As Double = MyW.RES.xAxisRAD
            'reduce the angle Axy-Awall to clock wise
            Mod_Math.Rotate_Coordinates(ST.EQ_ax, ST.EQ_ay, 0, 0, ST_Wall_Axy - ST_Axy)

            ' A cosine of 0.1 or less means the acceleration is more than about 84 degrees off the
            ' wall axis. For example, a wall at 0 with acceleration at 90 degrees gives cos = 0
            ' and is skipped, while 30 degrees gives about 0.87 and is processed.
            If Math.Cos(ST_Wall_Axy - ST_Axy) <= 0.1 Then
                'angle too close to 90 degree, do not apply ax, az for this wall
                ST.EQ_ax = tEQ_ax
                ' Restored before leaving because the rotation above has already changed these
                ' values.
                ST.EQ_ay = tEQ_ay
                Return
            End If

            ' Any exception from the base routine is discarded so that the reset below still runs.
            Try
                ' DR_SIDE of -1 makes the base routine take the DR_SIDE <= 0 branch for the
                ' surface angle. PassSeismicToStageB is True so the thrust totals are written to
                ' ST, and a tab is used as the echo indent.
                Calculate_Seismic_PresBase(MyN, -1, MyW, ST, DS.Water, DS.ProjectInfo, MyB, tempUserCode, IncludeOnlyHydrodynamicB, tempECHO, True, DS, DS.UseCustomLineMode, MySoils, vbTab, OptRecordXML, MyXML, MyScratch, P3)
            Catch ex As Exception

            End Try
            'Reset the seismic forces
            ST.EQ_ax = tEQ_ax
            ST.EQ_ay = tEQ_ay
            ST.EQ_az = tEQ_az
            ' The stage held in DS.Stages(MyN) is also given the saved values, so it matches the
            ' entry state whether or not it is the same object as ST.
            DS.Stages(MyN).EQ_ax = tEQ_ax
            DS.Stages(MyN).EQ_ay = tEQ_ay
            DS.Stages(MyN).EQ_az = tEQ_az

        End Sub

        ''' <summary>
        ''' Results go into column MyN of MyW's EQI/EQJ (soil plus hydrodynamic) and EQIw/EQJw
        ''' (hydrodynamic only). DR_SIDE &lt;= 0 versus &gt; 0 chooses the flag passed to
        ''' SingleStageSurfaceAlpha.
        ''' </summary>
        Public Shared Sub Calculate_Seismic_PresBase(ByRef MyN As Integer, ByRef DR_SIDE As Integer,
                                                         ByRef MyW As WallResults, ByRef ST As Stage,
                                                         ByRef GWT As GroundWater, ByRef MyI As ProjectInformation,
                                                         ByRef MyB As Boring, ByRef tempUserCode As General_SoilCode,
                                                         ByVal IncludeOnlyHydrodynamicB As Boolean, ByRef tempECHO As String,
                                                         ByVal PassSeismicToStageB As Boolean,
                                                         ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean,
                                                         ByRef MySoils As List(Of MODsoils.Soil), ByRef MySpaceS As String,
                                                         ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                                         ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)


            Dim EQTtemp() As Double
            Dim EQWtemp() As Double
            Dim EQWtot, EQTtot As Double 'thrusts due to moving wall only
            Dim EQTLtot As Double
            Dim Keep_kFlag As Double = 1
            Dim I As Integer
            Dim iLast As Integer
            Dim bUseUserCode As Boolean = True

            'Passes Seismic to stage object as it is needed in EC8 permeability calculation
            If PassSeismicToStageB = True Then
                ' Cleared before the EQ_Use check, so a stage with seismic turned off, or one
                ' whose final block fails before storing, reports zero thrusts.
                ST.EQ_FEQsoil = 0
                ST.EQ_FEQwater = 0
            End If
            ' A local copy lets the semirigid path force impervious hydrodynamic behaviour without
            ' changing ST.EQ_kFlag.
            Keep_kFlag = ST.EQ_kFlag
            If ST.EQ_Use = False Then Return
            'Calculate EQ_R pressures
            If ST.EQ_WallIsRigid = False Then
                ' The code-based acceleration overwrites ST.EQ_ax before it is echoed and used.
                If ST.EQ_UseCodeAx = True Then Seismic_BuildingCodeAx(MyW, ST, MyI.UnitSystem, ST.EQ_CodeIndex)
                tempECHO = tempECHO + MySpaceS + "*Stage " & MyN & ", Wall " & MyW.RES.x & ", SEISMIC Ax= " & Math.Round(ST.EQ_ax, 5) & " g, Az= " & Math.Round(ST.EQ_az, 5) & "g" & vbCrLf & vbCrLf
                'log xml
                If OptRecordXML = True Then
                    MyXML.Add_SimpleText(" ")
                    MyXML.Add_SimpleText("Examine seismic pressures for stage: " & ST.Name & " and wall: " & MyW.RES.x)
                    MyXML.Add_SimpleEqual("A", "x", Math.Round(ST.EQ_ax, 5), "g (horizontal acceleration)")
                    'EQ_Az
                    MyXML.Add_SimpleEqual("A", "z", Math.Round(ST.EQ_az, 5), "g (vertical acceleration)")
                End If
                ' Only the soil seismic pressures of this stage are zeroed. The hydrodynamic step
                ' then adds onto these zeros, so the wall carries water pressures alone.
                If IncludeOnlyHydrodynamicB = True Then
                    For I = 0 To MyW.EQI.GetUpperBound(0)
                        MyW.EQI(I, MyN) = 0
                        MyW.EQJ(I, MyN) = 0
                    Next I
                    GoTo MM150
                End If
                ' Method 4 has an empty case, so it leaves the Select and falls into the Wood
                ' section like a rigid wall. Unlisted values, such as 2, add no soil pressures and
                ' go straight to the hydrodynamic step.
                Select Case ST.EQ_Method
                    Case 4 'Wood method (rigid wall behavior)
                    Case 5 'Mononobe-Okabe
                        GoTo MM100
                    Case 6 'ISO - User defined pressures
                        GoTo MM130
                    Case 7 'ISO - user defined custom method
                        GoTo MM140
                    Case 8 'Machairas-Iskander
                        GoTo MM160
                    Case 0 'Semirigid method
                        tempECHO = tempECHO + MySpaceS + "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH SEMIRIGID METHOD" & vbCrLf
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Seismic pressures added as external loads with semirigid method:")
                        End If
                        Seismic_SEMIRIGID(MyN, DR_SIDE, MyW, ST, GWT, MyI, tempECHO, MySpaceS, OptRecordXML, MyXML)
                        'Set keep_kFlag to zero, the seismic computed with semirigid method is always inpervious
                        Keep_kFlag = 0
                        GoTo MM150
                    Case 1 'RIchards-Shi method
                        tempECHO = tempECHO + MySpaceS + "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH RICHARDS-SHI METHOD." & vbCrLf
                        tempECHO = tempECHO + MySpaceS + "*         EQ pressure redistributed as a trapezoid with center as 60% of H." & vbCrLf
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Seismic pressures added as external loads with Richards-Shi method:")
                        End If
                        CALC_EQ_R_SHI(MyN, DR_SIDE, MyW, ST, GWT, MyI, tempECHO, MySpaceS)
                        GoTo MM150
                    Case 3 'User defined in H-Pile
                        tempECHO = tempECHO + MySpaceS + "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH USER DEFINED PRESSURES." & vbCrLf
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Seismic pressures added as external loads with user defined pressures:")
                        End If
                        CALC_EQ_USER(MyN, DR_SIDE, MyW, ST, OptRecordXML, MyXML, MyI)
                        GoTo MM150
                    Case Else
                        GoTo MM150
                End Select
            End If

            'Calculate EQ_I pressures
            tempECHO = tempECHO + MySpaceS + "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH WOOD METHOD (RIGID WALL BEHAVIOR)." & vbCrLf
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Seismic pressures added as external loads according to Wood (rigid wall behavior):")
            End If
            ' bUseUserCode is always True at this call.
            CALC_EQ_Wood(MyN, DR_SIDE, MyW, ST, GWT, MyI, MyB, tempUserCode, bUseUserCode, tempECHO, DS, UseCustomLineMode, MySpaceS, OptRecordXML, MyXML, P3)
            GoTo MM150
MM100: 'SINGLE POINT MONONOBE
            tempECHO = tempECHO + MySpaceS + "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH MONONOBE-OKABE." & vbCrLf
            Dim NoSurfaceAlpha As Boolean
            '
            Dim tSurfaceAlpha As Double
            '
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Seismic pressures added as external loads according to Mononobe-Okabe method:")
            End If
            ' The -1 passed by the outer routine lands in this first branch.
            If DR_SIDE <= 0 Then
                NoSurfaceAlpha = SingleStageSurfaceAlpha(tSurfaceAlpha, ST, True)
            Else
                NoSurfaceAlpha = SingleStageSurfaceAlpha(tSurfaceAlpha, ST, False)
            End If
            If OptRecordXML = True Then
                Select Case ST.EQ_kFlag
                    Case -1 'EC8 automatic detection
                        MyXML.Add_SimpleText("Seismic response for M-O method considers Eurocode 8 permeability limits.")
                    Case 0 'soils impervious
                        MyXML.Add_SimpleText("Seismic response for M-O method considers all soils as impervious.")
                    Case 1 'soils pervious
                        MyXML.Add_SimpleText("Seismic response for M-O method considers all soils as pervious.")
                End Select
            End If
            ' If SingleStageSurfaceAlpha returns False, the angle it produced is replaced by the
            ' averaged angle. The log shows degrees, for example 0.1745 rad becomes 10.0 deg.
            If NoSurfaceAlpha = False Then
                tSurfaceAlpha = CDbl(Seismic_ReturnAverageKaAngle(MyN, ST, MyW, DR_SIDE))
                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Irregular surface approximate surface angle " & GREEK_ALPHA, "sur", Math.Round((tSurfaceAlpha * 180 / Math.PI), 3), " deg")
                End If
            End If
            ' Values other than 0 and 1 add no soil pressures but still continue to the
            ' hydrodynamic step. The Kraemer call receives the wall of the first staging entry,
            ' not MyW.
            Select Case ST.MononobeFormulation
                Case 0 'Eurocode
                    'Eurocode 8
                    CALC_EQ_R_MononobeEC8(MyN, DR_SIDE, MyW, ST, GWT, MyI, ST.EQ_kFlag, tSurfaceAlpha, tempECHO, MySpaceS, OptRecordXML, MyXML, P3.Soils)
                Case 1
                    'Kraemer
                    CALC_EQ_R_MononobeKraemer(MyN, DR_SIDE, MyW, ST, GWT, MyI, ST.EQ_kFlag, tSurfaceAlpha, tempECHO, MySpaceS, OptRecordXML, MyXML, DS.Staging(0).MyWall, P3.Soils)
            End Select
            GoTo MM150
MM130: 'ISO - User defined pressures
            tempECHO = tempECHO + MySpaceS + "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH USER DEFINED PRESSURES." & vbCrLf
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Seismic pressures added as external loads with user defined values:")
            End If
            CALC_EQ_USER(MyN, DR_SIDE, MyW, ST, OptRecordXML, MyXML, MyI)
            GoTo MM150
MM140: 'ISO - user defined custom method
            tempECHO = tempECHO + MySpaceS + "* SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH USER DEFINED PRESSURES (MANY POINTS)." & vbCrLf
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Seismic soil pressures added as external loads with user defined custom values (many points):")
            End If
            Calc_EQ_Custom(MyN, DR_SIDE, MyW, ST)
            GoTo MM150
' This path writes only to the XML log and adds no echo line.
MM160: 'Calculate EQ_R pressures with Machairas-Iskander approach
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Seismic pressures added as external loads with Machairas-Iskander Approach:")
            End If
            Dim NoSurfaceAlpha2 As Boolean
            '
            Dim tSurfaceAlpha2 As Double
            '
            If DR_SIDE <= 0 Then
                NoSurfaceAlpha2 = SingleStageSurfaceAlpha(tSurfaceAlpha2, ST, True)
            Else
                NoSurfaceAlpha2 = SingleStageSurfaceAlpha(tSurfaceAlpha2, ST, False)
            End If
            If NoSurfaceAlpha2 = False Then
                tSurfaceAlpha2 = CDbl(Seismic_ReturnAverageKaAngle(MyN, ST, MyW, DR_SIDE))
                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Irregular surface approximate surface angle " & GREEK_ALPHA, "sur", Math.Round((tSurfaceAlpha2 * 180 / Math.PI), 3), " deg")
                End If
            End If
            ' Has no GoTo after it; execution runs straight into MM150.
            CALC_EQ_R_Machairas_Iskander(MyN, DR_SIDE, MyW, ST, GWT, MyI, tempECHO, MySpaceS, tSurfaceAlpha2, OptRecordXML, MyXML)
MM150:
            If OptRecordXML = True Then
                MyXML.Add_SimpleText(" ")
            End If
            'Calculate hydrodynamic pressures
            Select Case Keep_kFlag 'based on EC8 gw regulations
                ' The semirigid path always arrives here with 0. Flags other than -1, 0 and 1 log
                ' nothing but are still passed to the hydrodynamic calculation.
                Case -1
                    tempECHO = tempECHO + MySpaceS + "* HYDRODYNAMIC SEISMIC PRESSURES ADDED AS EXTERNAL LOADS WITH AUTO DETECTION BASED ON EC8 PERMEABILITY LIMITS." & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Hydrodynamic seismic pressures added as external loads considering Eurocode 8 permeability limits.")
                    End If
                Case 0 'soils impervious
                    tempECHO = tempECHO + MySpaceS + "* HYDRODYNAMIC SEISMIC PRESSURES ADDED AS EXTERNAL LOADS, ALL SOILS TREATED AS IMPERVIOUS." & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Hydrodynamic seismic pressures added as external loads with all soils treated as impervious.")
                    End If
                Case 1 'soils pervious
                    tempECHO = tempECHO + MySpaceS + "* HYDRODYNAMIC SEISMIC PRESSURES ADDED AS EXTERNAL LOADS, ALL SOILS TREATED AS PERVIOUS." & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Hydrodynamic seismic pressures added as external loads with all soils treated as pervious.")
                    End If
            End Select

            ' Fills EQWtemp and EQTtemp with hydrodynamic pressures per elevation row of the wall;
            ' these arrays are only used after this call.
            CALC_EQ_Hydrodynamic(MyN, Keep_kFlag, DR_SIDE, MyW, ST, GWT, MyI, MyB, tempUserCode, EQWtemp, EQTtemp, ST.EQ_HydroDynamic_UsePressures, tempECHO, MySoils, DS, UseCustomLineMode, OptRecordXML, MyXML, P3)
            '
            Dim R_eq As Double = 1

            ' Any exception in this block ends it silently. Pressures already stored in EQI/EQJ
            ' then stay without any hydrodynamic part, and the stage thrusts keep the zeros set at
            ' the start.
            Try
                ' The factor comes only from the first entry of the soil code's S list.
                R_eq = tempUserCode.S(0).F_EQ
                iLast = EQWtemp.GetUpperBound(0)
                ' The last row of EQTtemp is forced to zero before it is integrated or stored, so
                ' the last row of EQJ receives no hydrodynamic increment.
                EQTtemp(iLast) = 0
                If R_eq <> 1 Then
                    tempECHO = tempECHO + MySpaceS + "* SEISMIC SOIL & HYDRODYNAMIC PRESSURES MULTIPLIED BY FACTOR OF " & R_eq & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("Seismic soil and hydrodynamic pressures multiplied by FS", "eq", Math.Round(R_eq, 3), " ")
                    End If
                End If
                ' Writes the whole accumulated echo text, including anything placed in tempECHO
                ' before this call.
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(tempECHO)
                'Here calculate EQTot from EQV and EQPV & hydrodynamic pressures
                If PassSeismicToStageB = True Then
                    For I = 0 To iLast - 1
                        EQTtot = EQTtot + (Math.Abs(EQTtemp(I) + EQWtemp(I + 1))) * R_eq * 0.5 * (MyW.RES.EL(I) - MyW.RES.EL(I + 1))
                        EQWtot = EQWtot + (Math.Abs(MyW.EQJ(I, MyN) + MyW.EQI(I + 1, MyN))) * R_eq * 0.5 * (MyW.RES.EL(I) - MyW.RES.EL(I + 1))
                    Next I
                    ' The soil thrust goes to EQ_FEQsoil and the water thrust to EQ_FEQwater; both
                    ' include R_eq.
                    ST.EQ_FEQsoil = EQWtot
                    ST.EQ_FEQwater = EQTtot
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("F", "eq.Soil", Math.Round(EQWtot, MyI.RoundF), MyI.UnitS & " (total factored seismic thrust due to soil)")
                        MyXML.Add_SimpleEqual("F", "eq.Water", Math.Round(EQTtot, MyI.RoundF), MyI.UnitS & " (total factored hydrodynamic thrust due to soil)")
                    End If
                End If
                ' EQIw/EQJw are overwritten with the factored hydrodynamic values, while EQI/EQJ
                ' are added to. Running this again for the same stage without first resetting
                ' EQI/EQJ therefore adds the hydrodynamic part a second time.
                For I = 0 To iLast
                    MyW.EQIw(I, MyN) = EQWtemp(I) * R_eq
                    MyW.EQJw(I, MyN) = EQTtemp(I) * R_eq
                    MyW.EQI(I, MyN) = MyW.EQI(I, MyN) + EQWtemp(I) * R_eq
                    MyW.EQJ(I, MyN) = MyW.EQJ(I, MyN) + EQTtemp(I) * R_eq
                Next I
            Catch ex As Exception
            End Try

        End Sub

    End Class
End Module
