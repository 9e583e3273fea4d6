Module MOD_DownDrag

    'The followin class contains Down Drag Analysis Settings---------------------------------------------------------
    Public Class DownDragAnalysisSettings
        ''' <summary>
        ''' Selects the method in GenerateDownDragLoads by comparison with the three constants
        ''' below. Any other value makes that method fall through to load generation with a depth of
        ''' zero and no neutral-zone index.
        ''' </summary>
        Public ANALYSIS_TYPE As Integer 'I=0 ignored ,1= Assumed Neutral Plane,2= Unified Method (FHWA-NHI-16-009)

        '--------Analysis Types
        Public Const ANALYSIS_INGORED As Integer = 0
        Public Const ANALYSIS_ASSUMED_NEUTRAL_ZONE As Integer = 1
        Public Const ANALYSIS_UNIFIED_METHOD_FELLENIUS As Integer = 2

        ''' <summary>
        ''' Read only when ANALYSIS_TYPE is the assumed-neutral-zone method, where it picks whether
        ''' EL or Depth locates the neutral zone; other values leave the depth at zero.
        ''' </summary>
        Public NeutralZoneDefinition As Integer '0->Elevetio , 1->Depth

        '----------------Neutral Zoen Definition
        Public Const NeutralZone_Elevation As Integer = 0
        Public Const NeutralZone_Depth As Integer = 1
        ''' <summary>
        ''' Compared against stress-point Z values: the first point after index 0 whose Z is at or
        ''' below this elevation becomes the neutral zone.
        ''' </summary>
        Public EL As Double '----if 0
        ''' <summary>
        ''' Used directly as the neutral-zone distance from stress point 0 with no stress-point
        ''' index attached, so shaft springs are never reduced for this choice.
        ''' </summary>
        Public Depth As Double '----if 1

        ''' <summary>
        ''' Only the user-defined value changes anything in SetGlobalSettlement; the calculated
        ''' value leaves the stress point's soil settlement as it was.
        ''' </summary>
        Public SettlementApproach As Integer '0-> USer defined 1-> Analytically Calculated

        '--------------
        Public Const SettlementApproach_UserDefined As Integer = 0
        Public Const SettlementApproach_DesignSectionCalculated As Integer = 1
        ''' <summary>
        ''' User settlement curve: X is the distance from stress point 0 and Y is the soil
        ''' settlement written into dz_soil. It needs at least two points to be used.
        ''' </summary>
        Public DP As New List(Of MODgraphs.Dpoint)

        '-----------FOR UNIFIED IN SITU APRPOACH
        Public InitialDepth As Double
        ''' <summary>
        ''' Percent, not a fraction: UnifiedMethod divides the TOL of HA.DownDragSettings by 100, so
        ''' 5.0 means 0.05. Zero or negative falls back to that same 0.05.
        ''' </summary>
        Public TOL As Double = 5.0 '% of load max calculated

        ''' <summary>
        ''' Returns an independent copy in which each curve point is recreated rather than shared,
        ''' so changing a point on the copy leaves this object's points untouched.
        ''' </summary>
        Public Function Clone() As MOD_DownDrag.DownDragAnalysisSettings
            Dim RES As New MOD_DownDrag.DownDragAnalysisSettings
            RES.ANALYSIS_TYPE = ANALYSIS_TYPE
            RES.NeutralZoneDefinition = NeutralZoneDefinition
            RES.EL = EL
            RES.Depth = Depth
            RES.SettlementApproach = SettlementApproach
            RES.InitialDepth = InitialDepth
            RES.TOL = TOL

            For Each d As MODgraphs.Dpoint In DP
                RES.DP.Add(New MODgraphs.Dpoint With {.X = d.X, .Y = d.Y})
            Next

            Return (RES)
        End Function

#Region "FILE_IO"

        ''' <summary>
        ''' Writes one DownDragAnalysisSettings element tagged with ID. The child element names must
        ''' match the cases in ReadFromXML, and the curve is written through MOD_XML under the name
        ''' DP.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("DownDragAnalysisSettings") 'start user
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("ANALYSIS_TYPE", ANALYSIS_TYPE)
            w.WriteElementString("NeutralZoneDefinition", NeutralZoneDefinition)
            w.WriteElementString("EL", EL)
            w.WriteElementString("Depth", Depth)

            MOD_XML.WriteDpointListToXML(w, DP, "DP", "list")
            w.WriteElementString("InitialDepth", InitialDepth)
            w.WriteElementString("TOL", TOL)

            w.WriteEndElement() '  end 
        End Sub

        ''' <summary>
        ''' Takes the child nodes of a saved settings element. Names it does not know are skipped,
        ''' and any field without a node keeps its current value, so a default such as TOL = 5.0
        ''' stays when that node is absent.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As System.Xml.XmlNodeList)
            For Each x As System.Xml.XmlNode In xl
                Select Case x.LocalName
                    Case "ANALYSIS_TYPE" : ANALYSIS_TYPE = x.InnerText
                    Case "NeutralZoneDefinition" : NeutralZoneDefinition = x.InnerText
                    Case "EL" : EL = x.InnerText
                    Case "Depth" : Depth = x.InnerText
                    Case "DP" : MOD_XML.ReadDpointListFromXML(x, DP)
                    Case "InitialDepth" : InitialDepth = x.InnerText
                    Case "TOL" : TOL = x.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Rescales stored lengths by u.L and curve settlements by u.D, then rounds them if asked.
        ''' For example, Depth 3.456 with u.L = 2 and u.rL = 2 becomes 6.912 and then 6.91.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)

            Depth *= u.L
            EL *= u.L
            InitialDepth *= u.L

            If DoRound = True Then

                Depth = Math.Round(Depth, u.rL)
                InitialDepth = Math.Round(InitialDepth, u.rL)
                EL = Math.Round(EL, u.rL)
            End If

            ' Curve X values are distances, so they take the length factor; Y values are
            ' settlements and take u.D.
            For Each d As Dpoint In DP
                d.X *= u.L
                d.Y *= u.D
            Next

            If DoRound = True Then

                For Each d As Dpoint In DP
                    d.X = Math.Round(d.X, u.rL)
                    d.Y = Math.Round(d.Y, u.rD + 1)

                Next


            End If
        End Sub

#End Region

    End Class

    Public Class DownDragAnalysis

        '-----------------Called at the end of PLA

        Public Shared Sub PassDownDragFromShaftResistance(ByRef STRP As MOD_HelicalPileResults.StressPoint)

            ' Copies the shaft resistance into tf_down and converts it to PdownDrag per stress
            ' point. tf_down, X, Y, Z and PER must have at least as many entries as tf_shaft.
            Dim ITOP As Integer = STRP.tf_shaft.GetUpperBound(0)
            Dim myDist(ITOP) As Double

            For i As Integer = 0 To ITOP

                STRP.tf_down(i) = STRP.tf_shaft(i)

                myDist(i) = Math.Sqrt((STRP.X(i) - STRP.X(0)) ^ 2 +
                                      (STRP.Y(i) - STRP.Y(0)) ^ 2 +
                                       (STRP.Z(i) - STRP.Z(0)) ^ 2)

            Next

            ' ReDim without Preserve zeroes the array, so PdownDrag(0) stays 0 and only segments
            ' ending at index 1 or beyond get a value.
            ReDim STRP.PdownDrag(ITOP)

            For i As Integer = 1 To ITOP

                ' Trapezoidal average of resistance times perimeter at the two ends of the segment
                ' ending at i. For example, tf_down 10 and 20 with PER 1 at both ends gives 15.
                STRP.PdownDrag(i) = 0.5 * (STRP.tf_down(i) * STRP.PER(i) +
                                            STRP.tf_down(i - 1) * STRP.PER(i - 1))


            Next


        End Sub


#Region "DownDragLoad Generation"

        ''' <summary>
        ''' Returns the downdrag loads for the chosen method and reports the neutral-zone
        ''' stress-point index through iNeutralZone, or -1 when there is none. The ignored method
        ''' returns an empty group and leaves iNeutralZone untouched.
        ''' </summary>
        Public Shared Function GenerateDownDragLoads(ByRef DA As MOD_DownDrag.DownDragAnalysisSettings,
                                                     ByRef STRP As MOD_HelicalPileResults.StressPoint,
                                                     ByVal OptAdjustShaftSprings As Boolean,
                                                     ByRef iNeutralZone As Integer,
                                                     ByRef HRES As MOD_HelicalPileResults.HelicalPileResults,
                                                    ByRef MyN As Integer,
                                                    ByRef PA As MOD_PileSettlementAnalysis.PileAnalysisCalculator,
                                                    ByRef DS As MOD_DesignSection.DesignSection,
                                                    ByRef SP As MOD_Helical.Helical_Pile,
                                                    ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                                    ByRef MyAxLoads As MOD_LoadGroup.LoadGroup,
                                                    ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup,
                                                    ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                     ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_DesignSection.TrapLoadGroup

            Dim RES As New MOD_DesignSection.TrapLoadGroup

            Dim MyDepth As Double
            Dim iNZ As Integer = -1

            Select Case DA.ANALYSIS_TYPE
                Case DA.ANALYSIS_INGORED : Return (RES)

                Case DA.ANALYSIS_ASSUMED_NEUTRAL_ZONE

                    Select Case DA.NeutralZoneDefinition
                        Case DA.NeutralZone_Depth : MyDepth = DA.Depth
                        Case DA.NeutralZone_Elevation

                            'Find neutral zone
                            Dim iTEMP As Integer = -1

                            ' Scans from index 1, so the top point never counts as the neutral
                            ' zone, even if it already sits at or below EL.
                            For i As Integer = 1 To STRP.Z.GetUpperBound(0)
                                If STRP.Z(i) <= DA.EL Then iTEMP = i : Exit For
                            Next

                            ' No point reaches the elevation, so an empty group is returned
                            ' without touching iNeutralZone.
                            If iTEMP < 0 Then Return (RES)

                            MyDepth = Math.Sqrt((STRP.X(iTEMP) - STRP.X(0)) ^ 2 + (STRP.Y(iTEMP) - STRP.Y(0)) ^
                                                2 + (STRP.Z(iTEMP) - STRP.Z(0)) ^ 2)
                            iNZ = iTEMP
                    End Select
                Case DA.ANALYSIS_UNIFIED_METHOD_FELLENIUS
                    ' Writes the user settlement curve into STRP.dz_soil before the neutral plane
                    ' is searched for.
                    SetGlobalSettlement(DA, STRP)
                    iNZ = UnifiedMethod(HRES, MyN, DA.InitialDepth, PA, DS, SP, HA, MyAxLoads, MyTrapLoads, tempUserCode, P3)

                    ' UnifiedMethod returns -1 when it does not converge; MyDepth then stays 0 and
                    ' load generation runs with that depth.
                    If iNZ > 0 Then MyDepth = Math.Sqrt((STRP.X(iNZ) - STRP.X(0)) ^ 2 + (STRP.Y(iNZ) - STRP.Y(0)) ^
                                                2 + (STRP.Z(iNZ) - STRP.Z(0)) ^ 2)

            End Select
            iNeutralZone = iNZ
            RES = GenerateTrapezoidalLoadGroupForDownDrag(STRP, MyDepth)

            ' Springs are reduced only when a stress-point index is known, which rules out the
            ' assumed method with a depth definition.
            If OptAdjustShaftSprings = True And iNZ > 0 Then AdjustShaftSpringsForDownDrag(STRP, iNZ)


            'RE GENERATE LOADS----------
            RES = GenerateTrapezoidalLoadGroupForDownDrag(STRP, MyDepth)

            Return (RES)

        End Function


        ''' <summary>
        ''' Changes the springs in place and is not undone here, so a second call on the same stress
        ''' point multiplies by the factor again. Index 0 and points below the neutral zone keep
        ''' their springs.
        ''' </summary>
        Public Shared Sub AdjustShaftSpringsForDownDrag(ByRef STRP As MOD_HelicalPileResults.StressPoint,
                                                        ByRef iNeutralZone As Integer)
            'Lowers Shaft Stiffnesses to a minimum value (otherwise it does not hit down drag peak loads)

            If iNeutralZone <= 0 Then Exit Sub
            ' A factor of 1e-11 on the spring load values leaves them near zero rather than
            ' exactly zero.
            Dim MyRedution = 0.00000000001
            For i As Integer = 1 To iNeutralZone

                Mod_Math.Array_Multiply(STRP.AxialSpring(i).P, MyRedution)
                Mod_Math.Array_Multiply(STRP.AxialSpringTension(i).P, MyRedution)
            Next


        End Sub

        ''' <summary>
        ''' Wraps the load list in a group, adding the same loads to both myLoads and Combinations.
        ''' When no loads come back, the group is empty rather than Nothing.
        ''' </summary>
        Public Shared Function GenerateTrapezoidalLoadGroupForDownDrag(ByRef STRP As MOD_HelicalPileResults.StressPoint,
                                                                       ByRef Lneutral As Double) As MOD_DesignSection.TrapLoadGroup

            Dim RES As New MOD_DesignSection.TrapLoadGroup
            Dim LL As New List(Of MOD_LoadGroup.BasicLoadTrap)

            LL = GenerateTrapezoidalLoadListForDownDrag(STRP, Lneutral)

            If LL IsNot Nothing Then
                RES.myLoads.AddRange(LL)
                RES.Combinations.AddRange(LL)

            End If

            Return (RES)

        End Function

        ''' <summary>
        ''' Builds one trapezoidal load per segment, from point 0 down to the index
        ''' Find_StartPointInX picks for Lneutral. It returns Nothing when that index is 0 or less.
        ''' </summary>
        Public Shared Function GenerateTrapezoidalLoadListForDownDrag(ByRef STRP As MOD_HelicalPileResults.StressPoint,
                                                                      ByRef Lneutral As Double) As List(Of MOD_LoadGroup.BasicLoadTrap)

            Dim ITOP As Integer = STRP.tf_shaft.GetUpperBound(0)
            Dim myDist(ITOP) As Double

            For i = 0 To ITOP
                ' These are straight-line distances from point 0, so they equal the length along
                ' the pile only while the points lie on one straight line.
                myDist(i) = Math.Sqrt((STRP.X(i) - STRP.X(0)) ^ 2 + (STRP.Y(i) - STRP.Y(0)) ^ 2 + (STRP.Z(i) - STRP.Z(0)) ^ 2)

            Next


            Dim StartPoint As Integer = Mod_Math.Find_StartPointInX(myDist, Lneutral)
            If StartPoint <= 0 Then Return (Nothing)

            Dim myList As New List(Of MOD_LoadGroup.BasicLoadTrap)

            For i = 1 To StartPoint
                Dim MyLoad As New MOD_LoadGroup.BasicLoadTrap
                MyLoad.IsSameAllStages = True
                MyLoad.ResetStages(0)
                MyLoad.Li(0) = myDist(i - 1)
                MyLoad.Lf(0) = myDist(i)
                Dim DX As Double = myDist(i) - myDist(i - 1)
                ' PdownDrag is divided by the segment length to give intensities at the two ends.
                ' For example, PdownDrag 0 and 15 over DX 0.5 give 0 and 30.
                MyLoad.Qzs(0) = STRP.PdownDrag(i - 1) / DX
                MyLoad.Qzf(0) = STRP.PdownDrag(i) / DX
                MyLoad.LoadIsULT = True
                MyLoad.name = "DDRAG_PT" & i
                MyLoad.Type = 5

                ' Segments with zero intensity at both ends add no load, so the list can come back
                ' empty and the caller then sees an empty group.
                If MyLoad.Qzs(0) <> 0 Or MyLoad.Qzf(0) <> 0 Then myList.Add(MyLoad)
            Next

            Return (myList)
        End Function


#End Region

        ''' <summary>
        ''' Searches for the neutral-plane index of stress point MyN by repeatedly loading the pile
        ''' with downdrag above a trial depth. It returns the index once the tip load read from the
        ''' tip curve at the combined settlement matches the computed tip load, or -1 otherwise. The
        ''' axial springs present on entry are saved and copied back after every trial and on every
        ''' exit.
        ''' </summary>
        Public Shared Function UnifiedMethod(ByRef HRES As MOD_HelicalPileResults.HelicalPileResults,
                                             ByRef MyN As Integer,
                                             ByRef Depth0 As Double,
                                             ByRef PA As MOD_PileSettlementAnalysis.PileAnalysisCalculator,
                                             ByRef DS As MOD_DesignSection.DesignSection,
                                             ByRef SP As MOD_Helical.Helical_Pile,
                                             ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                             ByRef MyAxLoads As MOD_LoadGroup.LoadGroup,
                                             ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup,
                                             ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                             ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
            '--------------------------------------------------
            '1> Initiliaze with Neutral plane at user defined depth (shaft springs are estimated at ultiate tip plun displacement)
            'HERE IT IS NOT USED AS NUMERICALLY UNSTABLE
            '2>assumend  pile settlement is calculated at tip plun displacemt of initial pass(above)
            '     3> At assumed neutral plane depth DZ_shaft is set equal to DZ_pile and f_Sfale is calculated
            'NOW NEUTRAL PONT IS KNOWN THEREFORE RETURN IT
            '--------------------------------------------------
            '1> INITIALIZE WITH THE INPUT DES[TH FOR THE NETURAL PLANE AND INITIAL SHAFT SPRING STIIFFNESS CALCULATE
            'AT ULTIAMTE TIP PLUNT DISPLACEMENT

            Dim STRP As New MOD_HelicalPileResults.StressPoint
            Dim Qdd As Double

            Dim Depth As Double = Depth0
            ' The trial depth starts at least one length unit below SP.Lfree, whatever Depth0
            ' says.
            Depth = Math.Max(Depth, SP.Lfree + 1)


            'Initial Guss for neutral plane location
            Dim IZ As Integer = FindIatDepth(HRES.StressPoints(MyN), Depth)

            Dim nz As Integer = HRES.StressPoints(MyN).Z.GetUpperBound(0)

            Dim MyDZ_S(nz) As Double
            Dim MyDZ_P(nz) As Double
            Dim MyDist(nz) As Double
            ReDim STRP.AxialSpring(nz)
            ReDim STRP.AxialSpringTension(nz)

            For i As Integer = 0 To nz

                ' Soil settlement is taken relative to the tip point nz, so the tip itself has
                ' zero relative settlement.
                MyDZ_S(i) = HRES.StressPoints(MyN).dz_soil(i) - HRES.StressPoints(MyN).dz_soil(nz)
                MyDZ_P(i) = HRES.StressPoints(MyN).PYpileRES(i).DZ - HRES.StressPoints(MyN).PYpileRES(nz).DZ
                ' Backup of the entry springs, which are copied back into HRES after each trial
                ' analysis and before returning.
                MOD_HelicalPileResults.CopyPYresponse(HRES.StressPoints(MyN).AxialSpring(i), STRP.AxialSpring(i))
                MOD_HelicalPileResults.CopyPYresponse(HRES.StressPoints(MyN).AxialSpringTension(i), STRP.AxialSpringTension(i))

                MyDist(i) = Math.Sqrt((HRES.StressPoints(MyN).X(i) - HRES.StressPoints(MyN).X(0)) ^ 2 + (HRES.StressPoints(MyN).Y(i) - HRES.StressPoints(MyN).Y(0)) ^ 2 + (HRES.StressPoints(MyN).Z(i) - HRES.StressPoints(MyN).Z(0)) ^ 2)
            Next

            Dim ITEMax As Integer = 100
            ' Default tolerance, used when the settings give a TOL of zero or less.
            Dim MyTOL As Double = 0.05

            If HA.DownDragSettings.TOL > 0 Then MyTOL = HA.DownDragSettings.TOL / 100.0
            Dim MyStepChange As Double = 3.0

            ' Step for moving the trial depth: 3 by default, or 1 when the project unit system
            ' value is above 1.
            If MOD_3D_Project.GeneralInfo().UnitSystem > 1 Then MyStepChange = 1
            'Iteratie through depth
            PA.PerformLateralAnalysisOneStage(MyN, 0, True, DS, SP, HA, HRES, MyAxLoads, MyTrapLoads, tempUserCode.S(0).F_RES, Nothing, -1, False, Nothing, P3, True, 0)

            Dim RESF As MOD_HelicalPileResults.PYpileResult = HRES.StressPoints(MyN).PYpileRES(nz - 1)
            ' Allows at most 101 trials (0 to ITEMax); running out leads to the not-converged exit
            ' below.
            For ITE As Integer = 0 To ITEMax

                Dim TEMP_DDRAG_LOADS As New MOD_DesignSection.TrapLoadGroup
                ' Downdrag is rebuilt from the shaft resistance of the latest analysis, so each
                ' trial starts from the result of the one before it, and the first from the
                ' analysis run without downdrag.
                DownDragAnalysis.PassDownDragFromShaftResistance(HRES.StressPoints(MyN))

                TEMP_DDRAG_LOADS = DownDragAnalysis.GenerateTrapezoidalLoadGroupForDownDrag(HRES.StressPoints(MyN), Depth)

                ' No load above the trial depth, so the depth is pushed down one step and tried
                ' again without running an analysis.
                If TEMP_DDRAG_LOADS Is Nothing OrElse TEMP_DDRAG_LOADS.myLoads.Count = 0 Then
                    Depth += MyStepChange
                    IZ = FindIatDepth(HRES.StressPoints(MyN), Depth)
                Else
                    ' Reruns the analysis with the trial downdrag loads, passing the trial index
                    ' IZ.
                    PA.PerformLateralAnalysisOneStage(MyN, 0, True, DS, SP, HA, HRES, MyAxLoads, MyTrapLoads, tempUserCode.S(0).F_RES, TEMP_DDRAG_LOADS, IZ, False, Nothing, P3, True, 0)
                    ' Qdd is the pile displacement at IZ relative to the tip; DDD then adds the
                    ' soil settlement at IZ relative to the tip.
                    Qdd = HRES.StressPoints(MyN).PYpileRES(IZ).DZ - HRES.StressPoints(MyN).PYpileRES(nz).DZ
                    Dim DDD = MyDZ_S(IZ) + Qdd

                    Dim MyD As Double
                    Dim MyP_tip As Double = HRES.StressPoints(MyN).PYpileRES(nz - 1).PaxialBot

                    ' Reads the tip-curve load at displacement DDD. If the curve cannot give a
                    ' value, the search stops and falls to the not-converged exit.
                    If Mod_Math.Find_VALatX(HRES.MyTipPlate.MyPY(MyN).y, HRES.MyTipPlate.MyPY(MyN).P, DDD, MyD, 0) = True Then

                        ' The band passed is MyP_tip times MyTOL, for example 5 for a computed tip
                        ' load of 100 and TOL 5.
                        If Mod_Math.VAL_IsWithinTolerance(MyD, MyP_tip, MyP_tip * MyTOL) Then
                            'Restore shaft springs
                            For ij As Integer = 0 To nz
                                MOD_HelicalPileResults.CopyPYresponse(STRP.AxialSpring(ij), HRES.StressPoints(MyN).AxialSpring(ij))
                                MOD_HelicalPileResults.CopyPYresponse(STRP.AxialSpringTension(ij), HRES.StressPoints(MyN).AxialSpringTension(ij))
                            Next
                            Return (IZ)
                        Else
                            For ij As Integer = 0 To nz
                                MOD_HelicalPileResults.CopyPYresponse(STRP.AxialSpring(ij), HRES.StressPoints(MyN).AxialSpring(ij))
                                MOD_HelicalPileResults.CopyPYresponse(STRP.AxialSpringTension(ij), HRES.StressPoints(MyN).AxialSpringTension(ij))
                            Next
                            ' A curve load above the computed tip load moves the plane down by the
                            ' current step. Otherwise the step is halved and the plane moves up,
                            ' so the step only ever shrinks. For example, from depth 10 with step
                            ' 3 it goes down to 13, then up by 1.5 to 11.5.
                            If MyD > MyP_tip Then
                                Depth += MyStepChange
                            Else
                                MyStepChange *= 0.5
                                Depth += -MyStepChange
                            End If

                            IZ = FindIatDepth(HRES.StressPoints(MyN), Depth)

                        End If

                    Else
                        Exit For
                    End If
                End If
            Next
            '//Not Converegd---
            For ij As Integer = 0 To nz
                ' Not converged, or the curve lookup failed: the entry springs are restored before
                ' -1 is returned.
                MOD_HelicalPileResults.CopyPYresponse(STRP.AxialSpring(ij), HRES.StressPoints(MyN).AxialSpring(ij))
                MOD_HelicalPileResults.CopyPYresponse(STRP.AxialSpringTension(ij), HRES.StressPoints(MyN).AxialSpringTension(ij))
            Next
            Return (-1)


        End Function

        ''' <summary>
        ''' Returns the first index from 1 whose straight-line distance from point 0 is at least
        ''' MyDepth, or -1 when the pile is shorter. A depth of 0 or less gives 1 whenever there are
        ''' at least two points.
        ''' </summary>
        Public Shared Function FindIatDepth(ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef MyDepth As Double) As Integer

            For i As Integer = 1 To STRP.Z.GetUpperBound(0)
                Dim MyDist As Double = Math.Sqrt((STRP.X(i) - STRP.X(0)) ^ 2 + (STRP.Y(i) - STRP.Y(0)) ^ 2 + (STRP.Z(i) - STRP.Z(0)) ^ 2)

                If MyDist >= MyDepth Then Return (i)
            Next
            Return (-1)
        End Function


#Region "SETTLEMENT DEFINITION"
        ''' <summary>
        ''' Only the user-defined approach writes settlements; other approach values leave dz_soil
        ''' as it was.
        ''' </summary>
        Public Shared Sub SetGlobalSettlement(ByRef DA As MOD_DownDrag.DownDragAnalysisSettings,
                                              ByRef STRP As MOD_HelicalPileResults.StressPoint)
            Select Case DA.SettlementApproach
                Case DA.SettlementApproach_UserDefined
                    SetGlobalSettlementUser(DA, STRP)
            End Select

        End Sub

        Public Shared Sub SetGlobalSettlementUser(ByRef DA As MOD_DownDrag.DownDragAnalysisSettings,
                                                  ByRef STRP As MOD_HelicalPileResults.StressPoint)
            If DA.DP IsNot Nothing Then
                ' Fewer than two curve points leave dz_soil unchanged.
                If DA.DP.Count <= 1 Then Exit Sub

                Dim i As Integer
                Dim MyDist(STRP.Z.GetUpperBound(0)) As Double

                For i = 0 To STRP.Z.GetUpperBound(0)
                    MyDist(i) = Math.Sqrt((STRP.X(i) - STRP.X(0)) ^ 2 + (STRP.Y(i) - STRP.Y(0)) ^ 2 + (STRP.Z(i) - STRP.Z(0)) ^ 2)
                Next

                'Copy List to arrays
                Dim MyQ(DA.DP.Count - 1) As Double
                Dim MyDZ(DA.DP.Count - 1) As Double

                ' Curve X becomes the distance axis and Y the settlement axis for the lookup.
                For i = 0 To DA.DP.Count - 1
                    MyQ(i) = DA.DP(i).Y
                    MyDZ(i) = DA.DP(i).X
                Next

                'Find Q(Dz)
                Dim MyDDZ As Double

                For j As Integer = 0 To STRP.Z.GetUpperBound(0)

                    ' Points where Find_VALatX returns False keep their previous dz_soil value.
                    If Mod_Math.Find_VALatX(MyDZ, MyQ, MyDist(j), MyDDZ, 0) Then STRP.dz_soil(j) = MyDDZ
                Next

            End If

        End Sub

#End Region
    End Class


End Module
