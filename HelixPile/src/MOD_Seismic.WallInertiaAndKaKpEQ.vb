' Works out the seismic inertia load of a wall from its weight per unit length and adds it to the
' wall result load arrays. It also returns seismic active and passive earth pressure coefficients.
' Both inertia subs call Calculate_WallLinearWeight, scale the weight by the horizontal
' acceleration, set the sign from the wall side, and add the result over a range of node indices
' found with Find_iAtEL. Return_KaEQ and Return_KpEQ decide permeability and wall friction, then
' call Mononobe_Kae, Coulomb_KpEQ or Lancellota_KpEQ; the last two get the seismic angle from
' ReturnThetaEQ. The echo strings, the XML recorder and the EQ arrays are passed ByRef and only
' ever appended or added to, so repeated calls accumulate.
Imports System.Math
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_Walls
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_1Dsoils
Imports HelixPile.MOD_WallElements
Imports HelixPile.MOD_XmlResults
Imports vb = Microsoft.VisualBasic
Imports DeepEx
Imports DeepEx.DeepExcavationCalculations
Imports DeepEx.SoilMaterialRelationships


Partial Module MOD_Seismic
    Partial Public Class SeismicWallResultCalculator

        ''' <summary>
        ''' Adds the inertia of a whole wall section to column MyN of the EQ arrays. The load runs
        ''' from the node at the wall top down to node Nd, or down to the dredge line when the stage
        ''' has one.
        ''' </summary>
        Public Shared Sub Seismic_AddWallInertiaEffects(ByRef MyN As Integer, ByRef aX As Double, ByRef DR_SIDE As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ST As MOD_StageClass.Stage, ByRef ECHOstring As String, ByRef AddToHydrodynamicB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Wsec As MOD_Walls.Wall, ByRef MyWi As MOD_WallResults.WallInstance, ByRef P3 As Project3D_Deep)

            Dim WL, FEQwL As Double
            ' Direction multiplier: +1 by default, -1 when the driving side is positive, so the
            ' same load magnitude can act toward either side.
            Dim ACTWSIDE As Double = 1
            Dim b As Integer
            Dim DINDEX As Integer

            Dim TempELi As Integer

            Try
                'Calculate parameters and effects if requested
                WL = Calculate_WallLinearWeight(Wsec, MyI, P3.Steel, P3.Concrete, P3.RebarSteel, P3.Timber)
                ' Inertia line load = linear weight × horizontal acceleration, e.g. WL = 12 and aX
                ' = 0.15 give FEQwL = 1.8. The echo and XML record this value before the side sign
                ' is applied.
                FEQwL = WL * aX
                ECHOstring = ECHOstring & "* Wall seismic inertia effects included, wall weight WL=" & Math.Round(WL, 5) & " " & MyI.UnitWL & vbCrLf
                ECHOstring = ECHOstring & "*      seismic inertia  EQwl= WL x ax " & Math.Round(FEQwL, 5) & " " & MyI.UnitWL & vbCrLf
                ' XML is written only when recording is on; the echo text is always appended.
                If OptRecordXML Then

                    MyXML.Add_SimpleEqual("Wall seismic inertia effects included for wall " & MyWi.Name & " with weight WL", "elem." & MyWi.Name, Math.Round(WL, 3), MyI.UnitWL)
                    MyXML.Add_TwoParameterMultiply(GREEK_DELTA_CAP & "EQ", "wall." & MyWi.Name, "WL", "elem." & MyWi.Name, "A", "x", Math.Round(FEQwL, 3), MyI.UnitS)

                End If

                ' The sign is applied after logging, so the reports always show a positive
                ' magnitude while the arrays receive the signed value.
                If DR_SIDE > 0 Then
                    ACTWSIDE = -1
                End If
                FEQwL = FEQwL * ACTWSIDE
                ' With no dredging, the load extends down to node index Nd.
                DINDEX = MyW.Nd

                ' The dredge level d0 is the lower of two elevations: the last point of the left
                ' surface and the first point of the right surface, i.e. the two surface ends that
                ' meet at the wall.
                If ST.EQ_Hexc Then
                    'dredging is present
                    Dim dL, dR, d0 As Double
                    dL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
                    dR = ST.SurfaceR(0).Y
                    d0 = Math.Min(dL, dR)
                    ' The end node is moved to the dredge level only when d0 lies between the wall
                    ' top and top minus length; otherwise DINDEX stays at Nd.
                    If d0 <= MyW.RES.Top And d0 >= MyW.RES.Top - MyW.RES.L Then
                        DINDEX = Find_iAtEL(MyW, d0)
                    Else
                        DINDEX = DINDEX
                    End If
                    ' The end index is clamped to at least 0, so that a negative index from the
                    ' elevation search cannot be used in the loop.
                    DINDEX = Math.Max(DINDEX, 0)

                End If

                ' TempELi stays 0 when the first result elevation matches the wall top to 4
                ' decimals. Otherwise the start node is looked up at the top elevation, also
                ' clamped to 0.
                If Math.Round(MyW.RES.EL(0), 4) <> Math.Round(MyW.RES.Top, 4) Then
                    TempELi = Find_iAtEL(MyW, MyW.RES.Top)
                    TempELi = Math.Max(TempELi, 0)
                End If

                ' Every node from TempELi to DINDEX gets the load once from each adjacent segment.
                ' For TempELi = 2 and DINDEX = 5, EQI is added at 3, 4, 5 and EQJ at 2, 3, 4, so
                ' the end nodes carry one side only. When TempELi equals DINDEX, nothing is added.
                ' Loads use +=, so they stack on what earlier calls stored.
                If Not AddToHydrodynamicB Then
                    For b = TempELi To DINDEX
                        If b > TempELi Then
                            MyW.EQI(b, MyN) += FEQwL
                        End If
                        If b < DINDEX Then
                            MyW.EQJ(b, MyN) += FEQwL
                        End If
                    Next b

                Else
                    ' Same node pattern, but the load goes into the hydrodynamic arrays EQIw/EQJw
                    ' instead of EQI/EQJ.
                    For b = TempELi To DINDEX
                        If b > TempELi Then
                            MyW.EQIw(b, MyN) += FEQwL
                        End If
                        If b < DINDEX Then
                            MyW.EQJw(b, MyN) += FEQwL
                        End If
                    Next

                End If
            Catch ex As Exception
                ' Any exception, such as a material index out of range while computing the weight,
                ' becomes a warning line in the echo, and the sub returns normally.
                ECHOstring = ECHOstring & "* WARNING: wall seismic inertia effects could not be added: " & ex.Message & vbCrLf

            End Try

        End Sub


        ''' <summary>
        ''' Element version of the wall inertia sub. The section is chosen per stage through
        ''' WEL.WallProperty(MyN), and the load spans only from the element top to its bottom (or to
        ''' the dredge line below the top).
        ''' </summary>
        Public Shared Sub Seismic_AddWallElementInertiaEffects(ByRef WEL As MOD_WallElements.WallElement,
                                                               ByRef MyN As Integer,
                                                               ByRef aX As Double,
                                                               ByRef DR_SIDE As Integer,
                                                               ByRef MyW As MOD_WallResults.WallResults,
                                                               ByRef MyI As MODprojectInfo.ProjectInformation,
                                                               ByRef ST As MOD_StageClass.Stage,
                                                               ByRef ECHOstring As String,
                                                               ByRef AddToHydrodynamicB As Boolean,
                                                               ByRef Windex As Integer,
                                                               ByRef WSEC() As MOD_Walls.Wall,
                                                               ByRef OptRecordXML As Boolean,
                                                               ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                               ByRef P3 As Project3D_Deep)

            Dim WL, FEQwL As Double
            Dim ACTWSIDE As Double = 1
            Dim b As Integer
            Dim DINDEX As Integer

            Dim TempELi As Integer

            ' The weight comes from the section that the element uses at stage MyN, which the XML
            ' text also reports.
            Try
                'Calculate parameters and effects if requested
                WL = Calculate_WallLinearWeight(WSEC(WEL.WallProperty(MyN)), MyI, P3.Steel, P3.Concrete, P3.RebarSteel, P3.Timber)
                FEQwL = WL * aX
                ECHOstring = ECHOstring & "* Wall seismic inertia effects included, for wall element " & WEL.Name & " weight WL=" & Math.Round(WL, 5) & " " & MyI.UnitWL & vbCrLf
                ECHOstring = ECHOstring & "*      seismic inertia  EQwl= WL x ax " & Math.Round(FEQwL, 5) & " " & MyI.UnitWL & vbCrLf
                If OptRecordXML Then
                    Dim result As MOD_XmlResults.MyXML_Result = MyXML

                    ' Links the element to its section and stage name in the XML output, so that
                    ' the weight shown can be traced.
                    result.Add_SimpleText("Wall element " & WEL.Name & " uses wall section: " & WSEC(WEL.WallProperty(MyN)).Name & " for stage: " & ST.Name)

                    result.Add_SimpleEqual("Wall seismic inertia effects included for wall element " & WEL.Name & " with weight WL", "elem." & WEL.Name, Math.Round(WL, 3), MyI.UnitWL)
                    result.Add_TwoParameterMultiply(GREEK_DELTA_CAP & "EQ", "wel." & WEL.Name, "WL", "elem." & WEL.Name, "A", "x", Math.Round(FEQwL, 3), MyI.UnitS)
                End If

                If DR_SIDE > 0 Then
                    ACTWSIDE = -1
                End If

                FEQwL = FEQwL * ACTWSIDE
                ' The end node is found from the element bottom and capped at the last index of
                ' RES.EL, so an element reaching below the results cannot index past the arrays.
                DINDEX = Find_iAtEL(MyW, WEL.Bottom)
                DINDEX = Math.Min(DINDEX, MyW.RES.EL.GetUpperBound(0))

                If ST.EQ_Hexc Then
                    'dredging is present
                    Dim dL, dR, d0 As Double
                    dL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
                    dR = ST.SurfaceR(0).Y
                    d0 = Math.Min(dL, dR)
                    ' The dredge level is raised to at least the element bottom, so dredging never
                    ' extends the load below the element.
                    d0 = Math.Max(d0, WEL.Bottom)
                    ' Unlike the whole-wall sub, the upper bound here is the first result
                    ' elevation EL(0), not RES.Top.
                    If d0 <= MyW.RES.EL(0) And d0 >= MyW.RES.Top - MyW.RES.L Then
                        DINDEX = Find_iAtEL(MyW, d0)
                    Else
                        DINDEX = DINDEX
                    End If
                    DINDEX = Math.Max(DINDEX, 0)

                End If

                ' The start node is always searched at the element top, clamped to 0.
                TempELi = Find_iAtEL(MyW, WEL.Top)
                TempELi = Math.Max(TempELi, 0)

                ' Same accumulation pattern as the whole-wall sub: interior nodes get both EQI and
                ' EQJ, the end nodes get one each.
                If Not AddToHydrodynamicB Then
                    For b = TempELi To DINDEX
                        If b > TempELi Then
                            MyW.EQI(b, MyN) += FEQwL
                        End If
                        If b < DINDEX Then
                            MyW.EQJ(b, MyN) += FEQwL
                        End If
                    Next b

                Else
                    For b = TempELi To DINDEX
                        If b > TempELi Then
                            MyW.EQIw(b, MyN) += FEQwL
                        End If
                        If b < DINDEX Then
                            MyW.EQJw(b, MyN) += FEQwL
                        End If
                    Next

                End If

            Catch ex As Exception
                ' Failures are only reported in the echo; loads already added in this call are
                ' kept.
                ECHOstring = ECHOstring & "* WARNING: wall element seismic inertia effects could not be added: " & ex.Message & vbCrLf

            End Try

        End Sub

        ''' <summary>
        ''' Returns the wall weight per unit length along the wall: total section weight over one
        ''' spacing S, divided by S. Unit weights come from the g field of each material.
        ''' </summary>
        Public Shared Function Calculate_WallLinearWeight(ByRef MyW As Wall, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MSTL() As StructuralMaterial, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MTIMB() As StructuralMaterial) As Double
            ' All four material lookups run for every wall type, so each index must be valid in
            ' its array even when that material is not used; otherwise an exception goes to the
            ' caller.
            Dim WconcY As Double = MCONC(MyW.ConcMatIndex).g
            Dim WreinfY As Double = MREB(MyW.ConcSteelIndex).g
            Dim WsteelY As Double = MSTL(MyW.SteelMatIndex).g
            Dim WtimberY As Double = MTIMB(MyW.TimberMatIndex).g

            Dim SectionArea As Double
            ' The squared length factor converts section areas into the unit system of the unit
            ' weights, e.g. ConvLD = 100 divides areas by 10000.
            Dim ConvFACTOsq As Double = MyI.ConvLD ^ 2

            Dim WTOT As Double
            ' Wall types not listed leave WTOT at 0, so the function returns 0 and no inertia load
            ' is added.
            Select Case MyW.WallType
                Case 0 'single pile
                    Select Case MyW.WallTypeClassIndex
                        Case 33 'library timber pile

                            ' Round timber pile: the area of a circle of diameter W times the
                            ' timber unit weight, with no unit conversion applied.
                            WTOT = Math.PI * MyW.W ^ 2 / 4 * WtimberY

                        Case 42 'square timber pile
                            WTOT = MyW.W ^ 2 * WtimberY
                        Case Else
                            ' Three material cases: a steel beam section alone when there is
                            ' neither reinforcement nor plain concrete; concrete only when
                            ' UsePlainConcrete is set; otherwise reinforced concrete.
                            If Not (MyW.UseReinforcement) And Not (MyW.UsePlainConcrete) Then
                                SectionArea = MyW.Beam.A
                                WTOT = SectionArea * WsteelY / ConvFACTOsq
                            ElseIf MyW.UsePlainConcrete Then
                                SectionArea = MyW.Diaphragm(0).A
                                WTOT = SectionArea * WconcY / ConvFACTOsq
                            Else
                                ' The bar area is taken out of the concrete and weighed with the
                                ' rebar unit weight. E.g. A = 0.5, 10 bars of Ast = 0.0005 give
                                ' concrete 0.495 × WconcY plus 0.005 × WreinfY.
                                SectionArea = MyW.Diaphragm(0).A - MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast
                                WTOT = (SectionArea * WconcY + MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast * WreinfY) / ConvFACTOsq
                            End If
                    End Select
                Case 1 'Sheet pile
                    ' S multiplies here and divides again at the return, so a sheet pile yields
                    ' Sheet.A × WsteelY / ConvLD².
                    WTOT = MyW.Sheet.A * WsteelY * MyW.S / ConvFACTOsq
                Case 2 'Secant wall
                    Dim EmptyPileLength_m As Double
                    Dim FullPileLength_m As Double
                    Dim EmptyPileDiameter_m As Double
                    Dim MyNempty As Integer
                    Dim SectionArea_m2 As Double

                    ' Secant section area: with several empty piles, SecantWall_Area gets the
                    ' empty pile length and diameter, the spacing and the empty pile count. The
                    ' single-pile branches below use a count of 1, or intersecting circles when
                    ' all piles are equal.
                    If MyW.Secant_MultipleEmptyPiles Then

                        EmptyPileLength_m = MyW.W * MyI.ConvLD
                        EmptyPileDiameter_m = EmptyPileLength_m
                        MyNempty = MyW.Secant_NemptyPiles
                        If MyW.Secant_EmptyPile_Different Then
                            EmptyPileDiameter_m = MyW.Secant_EmptyPile_Size * MyI.ConvLD
                        End If
                        FullPileLength_m = MyW.S * MyI.ConvLD
                        SectionArea_m2 = SecantWall_Area(EmptyPileLength_m, EmptyPileDiameter_m, FullPileLength_m, MyNempty)
                    Else
                        If MyW.Secant_EmptyPile_Different Then
                            EmptyPileLength_m = MyW.W * MyI.ConvLD
                            EmptyPileDiameter_m = MyW.Secant_EmptyPile_Size * MyI.ConvLD
                            FullPileLength_m = MyW.S * MyI.ConvLD
                            SectionArea_m2 = SecantWall_Area(EmptyPileLength_m, EmptyPileDiameter_m, FullPileLength_m, 1)
                        Else
                            ' Equal piles use half the spacing, and the intersecting-circle area
                            ' is doubled.
                            FullPileLength_m = 0.5 * MyW.S * MyI.ConvLD
                            SectionArea_m2 = Area_InteresectingCircles(MyW.Diaphragm(0).H, FullPileLength_m) * 2
                        End If

                    End If

                    ' Like the single-pile case, but the concrete area is what remains after the
                    ' steel beam or the bar area is removed.
                    If Not (MyW.UseReinforcement) And Not (MyW.UsePlainConcrete) Then
                        WTOT = ((SectionArea_m2 - MyW.Beam.A) * WconcY + MyW.Beam.A * WsteelY) / ConvFACTOsq
                    ElseIf MyW.UsePlainConcrete Then
                        WTOT = (SectionArea_m2 * WconcY) / ConvFACTOsq
                    Else
                        WTOT = ((SectionArea_m2 - MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast) * WconcY + MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast * WreinfY) / ConvFACTOsq
                    End If
                Case 3 'slurry Wall
                    If Not (MyW.UseReinforcement) And Not (MyW.UsePlainConcrete) Then
                        SectionArea = MyW.Beam.A
                        WTOT = SectionArea * WsteelY / ConvFACTOsq
                    ElseIf MyW.UsePlainConcrete Then
                        SectionArea = MyW.Diaphragm(0).A
                        WTOT = SectionArea * WconcY / ConvFACTOsq
                    Else
                        SectionArea = MyW.Diaphragm(0).A - MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast
                        WTOT = (SectionArea * WconcY + MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast * WreinfY) / ConvFACTOsq
                    End If

                Case 4 'Diaphragm
                    ' Diaphragm walls always count both top and bottom bar layers: both are
                    ' removed from the concrete and weighed as rebar.
                    SectionArea = MyW.Diaphragm(0).A - MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast _
                        - MyW.Diaphragm(0).RSbot(0).N * MyW.Diaphragm(0).RSbot(0).R.Ast
                    WTOT = (SectionArea * WconcY + (MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast + MyW.Diaphragm(0).RSbot(0).N * MyW.Diaphragm(0).RSbot(0).R.Ast) * WreinfY) / ConvFACTOsq
                Case 5 'Gravity Wall
                    SectionArea = MyW.Diaphragm(0).A - MyW.Beam.A
                    WTOT = (SectionArea * WconcY + MyW.Diaphragm(0).RStop(0).N * MyW.Beam.A * WsteelY) / ConvFACTOsq
                Case 8 'Concrete sheetpile wall
                    WTOT = MyW.CombinedSheet.A * WsteelY * MyW.S / ConvFACTOsq
                Case 9 'box sheetpile wall
                    WTOT = MyW.MyBoxSheet.SheetEquivalent.A * WsteelY * MyW.S / ConvFACTOsq
                Case 10 'Wood Sheetpile Wall
                    WTOT = MyW.W * MyW.S * WtimberY
                Case 11 'Steel ripcap plate wall
                    WTOT = MyW.Sheet.A * WsteelY * MyW.S / ConvFACTOsq / 10
            End Select
            ' Dividing by S turns the per-spacing weight into a weight per unit wall length.
            Return WTOT / MyW.S

        End Function

        Public Shared Function SeismicParatieDoNotUse(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef SL As List(Of MODsoils.Soil)) As Boolean
            Dim res As Boolean = False
            Dim hasRock As Boolean = False
            If DS.UseSprings Then
                For i = 1 To MyB.Nlayers
                    If SL(MyB.MyLayers(i).LayerIndx).SoilType = 1 Then
                        hasRock = True
                        Exit For
                    End If
                Next

            End If

            Return res
        End Function


        ''' <summary>
        ''' Returns the seismic active coefficient from Mononobe_Kae and appends one echo line
        ''' describing the inputs. EQisVALID is ByRef and tells the caller whether the value can be
        ''' used.
        ''' </summary>
        Public Shared Function Return_KaEQ(ByVal FR As Double,
                                    ByRef FRisRAD As Boolean,
                                    ByRef KxPerm As Double,
                                    ByRef GT As Double,
                                    ByRef GD As Double,
                                    ByRef GW As Double,
                                    UseWallFrictionB As Boolean,
                                    ByRef ax As Double,
                                    ByRef ay As Double,
                                    ByRef MyI As MODprojectInfo.ProjectInformation,
                                    ByRef IsSubmerged As Boolean,
                                    ByRef MyPermeabilityCheck As Integer,
                                    BetaWall As Double,
                                    ByRef AlphaSurface As Double,
                                    ByRef EQisVALID As Boolean,
                                    ByRef echo As String,
                                    ByRef tempSpace As String,
                                    ByRef OptRecordXML As Boolean,
                                    ByRef MyXML As MOD_XmlResults.MyXML_Result,
                           ByRef Winst As MOD_WallResults.WallInstance, ByRef ST As MOD_StageClass.Stage) As Double

            Dim resKa As Double
            Dim MyFR As Double = FR
            Dim Ispervious As Boolean
            Dim DeltaWall As Double = 0

            If FRisRAD = False Then
                MyFR = MyFR * Math.PI / 180
            End If

            ' -1 decides permeability from KxPerm with the EC8 check; 1 forces pervious, 0 forces
            ' impervious. Any other value leaves Ispervious False.
            Select Case MyPermeabilityCheck
                Case -1 'auto
                    Ispervious = SoilIsDynamicallyPerviousEC8(KxPerm, MyI)
                Case 1
                    Ispervious = True
                Case 0
                    Ispervious = False
            End Select

            ' Wall friction for the active side comes from the stage, based on the friction angle
            ' in radians.
            If UseWallFrictionB Then
                DeltaWall = ST.Return_ActiveWallFrictionDeltaRAD(MyFR)
            Else
                DeltaWall = 0
            End If

            echo = echo & tempSpace
            If Ispervious Then
                echo = echo & "*Layer treated as pervious. "
            Else
                echo = echo & "*Layer treated as impervious. "
            End If
            echo = echo & "Ka Mononobe-Okabe: Friction = " & Math.Round(MyFR * 180 / Math.PI, 5) & "deg, "
            echo = echo & " Alpha surface: " & Math.Round(AlphaSurface * 180 / Math.PI, 5) & "deg, "
            echo = echo & " Ax= " & Math.Round(ax, 5) & "g, Az= " & Math.Round(ay, 5) & " g. "

            If IsSubmerged Then
                echo = echo & ", assumed submerged (below water)"
            Else
                echo = echo & ", assumed dry (above water)"
            End If

            ' A thrown exception makes the result 1 and marks the equation invalid, so the caller
            ' still gets a finite coefficient.
            Try
                resKa = Mononobe_Kae(ax, ay, Ispervious, IsSubmerged, GT, GD, GW, BetaWall, MyFR, DeltaWall, AlphaSurface, True, True, EQisVALID, OptRecordXML, MyXML)
            Catch ex As Exception
                EQisVALID = False
                resKa = 1
            End Try

            ' The echo shows the value only when the equation is valid; otherwise it shows 1 with
            ' a warning.
            If Not (EQisVALID) Then
                echo = echo & " KaEQ= 1, WARNING: EQUATION IS NOT VALID" & vbCrLf
            Else
                echo = echo & " KaEQ = " & Math.Round(resKa, 4) & vbCrLf
            End If


            Return resKa
        End Function
        ''' <summary>
        ''' Returns the seismic passive coefficient by Coulomb or Lancellotta and appends a
        ''' descriptive echo line, including any note the chosen equation returns.
        ''' </summary>
        Public Shared Function Return_KpEQ(ByVal FR As Double,
                                    ByRef FRisRAD As Boolean,
                                    ByRef KxPerm As Double,
                                    ByRef GT As Double,
                                    ByRef GD As Double,
                                    ByRef GW As Double,
                                    UseWallFrictionB As Boolean,
                                    ByRef ax As Double,
                                    ByRef ay As Double,
                                    ByRef MyI As MODprojectInfo.ProjectInformation,
                                    ByRef IsSubmerged As Boolean,
                                    ByRef MyPermeabilityCheck As Integer,
                                    BetaWall As Double,
                                    ByRef AlphaSurface As Double,
                                    ByRef EQisVALID As Boolean,
                                    ByRef UseLancellotaB As Boolean,
                                    ByRef echo As String,
                                    ByRef tempSpace As String,
                                    ByRef Winst As MOD_WallResults.WallInstance) As Double

            Dim resKa As Double
            Dim MyFR As Double = FR
            Dim Ispervious As Boolean

            If FRisRAD = False Then
                MyFR = MyFR * Math.PI / 180
            End If

            Select Case MyPermeabilityCheck
                Case -1 'auto
                    Ispervious = SoilIsDynamicallyPerviousEC8(KxPerm, MyI)
                Case 1
                    Ispervious = True
                Case 0
                    Ispervious = False
            End Select

            Dim DeltaWall As Double = 0
            If UseWallFrictionB Then
                ' Type 1 takes wall friction as a percent of soil friction, e.g. DFRP = 50 with
                ' 30° (0.5236 rad) gives 0.2618 rad. Type 2 converts an absolute angle in degrees.
                ' Other types, or wall friction switched off, leave 0.
                Select Case Winst.DFrictionType
                    Case 0
                        DeltaWall = 0
                    Case 1
                        DeltaWall = Winst.DFRP * MyFR / 100
                    Case 2
                        DeltaWall = Winst.DFR * Math.PI / 180

                End Select
            End If

            Dim Equation As String

            ' Coulomb re-evaluates permeability from MyPermeabilityCheck itself, while Lancellotta
            ' gets Ispervious from here. A NaN fallback inside either one does not throw, so
            ' EQisVALID stays True with a value of 0.01.
            Try
                If Not (UseLancellotaB) Then
                    resKa = Coulomb_KpEQ(MyFR, AlphaSurface, BetaWall, DeltaWall, True, True, ax, ay, IsSubmerged, MyPermeabilityCheck, KxPerm, GT, GD, GW, MyI, Equation)
                Else
                    resKa = Lancellota_KpEQ(MyFR, AlphaSurface, DeltaWall, True, True, ax, ay, IsSubmerged, MyPermeabilityCheck, KxPerm, GT, GD, GW, MyI, Ispervious, Equation)
                End If
                EQisVALID = True
            Catch ex As Exception
                EQisVALID = False
                resKa = 0.0
            End Try

            echo = echo & tempSpace
            If Ispervious Then
                echo = echo & "*Layer treated as pervious. "
            Else
                echo = echo & "*Layer treated as impervious. "
            End If
            If Not (UseLancellotaB) Then
                echo = echo & "Kp Mononobe-Okabe: Friction = " & Math.Round(MyFR * 180 / Math.PI, 5) & "deg, "
            Else
                echo = echo & "Kp Lancellotta: Friction = " & Math.Round(MyFR * 180 / Math.PI, 5) & "deg, "
            End If

            echo = echo & " Alpha surface: " & Math.Round(AlphaSurface * 180 / Math.PI, 5) & "deg, "
            echo = echo & " Ax= " & Math.Round(ax, 5) & "g, Az= " & Math.Round(ay, 5) & " g. "

            If IsSubmerged Then
                echo = echo & ", assumed submerged (below water)"
            Else
                echo = echo & ", assumed dry (above water)"
            End If

            ' The echo is built after the calculation so it can include the note that the
            ' calculation wrote into Equation.
            If Not (EQisVALID) Then
                echo = echo & " KpEQ= 1, WARNING: EQUATION IS NOT VALID" & vbCrLf
            Else
                ' The note is set only by the NaN fallback; a leading space separates it from the
                ' value.
                If Equation <> "" Then
                    Equation = " " & Equation
                End If
                echo = echo & " KpEQ = " & Math.Round(resKa, 4) & Equation & vbCrLf
            End If


            Return resKa
        End Function
        ''' <summary>
        ''' Coulomb-type seismic passive coefficient with the seismic angle theta_eq. The vertical
        ''' acceleration reduces the result by (1 − Ay), and it can be turned into its horizontal
        ''' component.
        ''' </summary>
        Public Shared Function Coulomb_KpEQ(ByRef MyFR As Double,
                                     ByRef Asur As Double,
                                     ByRef Awall As Double,
                                     ByRef DFR As Double,
                                     ByRef IsRad As Boolean,
                                     ByRef GetToHorizontal As Boolean,
                                     ByRef Ax As Double,
                                     ByRef Ay As Double,
                                     ByRef IsSubmerged As Boolean,
                                     ByRef MyPermeabilityCheck As Integer,
                                     ByRef KxPerm As Double,
                                     ByRef GT As Double,
                                     ByRef GD As Double,
                                     ByRef GW As Double,
                                     MyI As MODprojectInfo.ProjectInformation,
                                     ByRef tempECHO As String) As Double
            Dim resKp, theta_eq As Double
            Dim myFRradLOCAL As Double = MyFR
            Dim myAsurLOCAL As Double = Asur
            Dim myDFR As Double = DFR
            Dim beta As Double
            ' Permeability is decided again here, in the same way as in Return_KpEQ.
            Dim Ispervious As Boolean = True
            Select Case MyPermeabilityCheck
                Case -1 'auto
                    Ispervious = SoilIsDynamicallyPerviousEC8(KxPerm, MyI)
                Case 1
                    Ispervious = True
                Case 0
                    Ispervious = False
            End Select

            ' If the seismic angle cannot be computed, it falls back to 0, which gives the static
            ' Coulomb coefficient.
            Try
                theta_eq = ReturnThetaEQ(IsSubmerged, Ispervious, Ax, Ay, GT, GD, GW)

            Catch ex As Exception
                theta_eq = 0
            End Try


            'modify the angle for directrix deviation
            beta = Math.PI / 2 - Awall

            ' Only in the degree path is Awall converted before beta is recomputed. In the radian
            ' path, Awall is taken as already in radians.
            If Not (IsRad) Then 'fin ora tutto in radianti
                beta = Math.PI / 2 - Awall * Math.PI / 180
                myFRradLOCAL *= Math.PI / 180
                myAsurLOCAL *= Math.PI / 180
                myDFR *= Math.PI / 180
            End If

            ' The surface slope is clamped to ±φ and wall friction to at most φ, to keep the sine
            ' terms under the square root within the range the formula is written for.
            If myAsurLOCAL < 0 Then
                myAsurLOCAL = Math.Max(myAsurLOCAL, -myFRradLOCAL)
            Else
                myAsurLOCAL = Math.Min(myAsurLOCAL, myFRradLOCAL)
            End If

            'limit friction angle 
            myDFR = Math.Min(myDFR, myFRradLOCAL)

            ' Check: vertical wall (beta = 0) with theta, delta and slope all 0 reduces to
            ' cos²φ/(1 − sinφ)², i.e. (1 + sinφ)/(1 − sinφ); φ = 30° gives 3.0.
            resKp = (Math.Cos(beta + myFRradLOCAL - theta_eq) ^ 2) /
                ((Math.Cos(beta) ^ 2) * Math.Cos(theta_eq) * Math.Cos(myDFR - beta + theta_eq) * (1 - Math.Sqrt(Math.Sin(myFRradLOCAL + myDFR) * Math.Sin(myFRradLOCAL + myAsurLOCAL - theta_eq) / (Math.Cos(myDFR - beta + theta_eq) * Math.Cos(myAsurLOCAL - beta)))) ^ 2)

            ' A NaN result is replaced with 0.01, and a note is passed back through tempECHO.
            If Double.IsNaN(resKp) Then
                resKp = 0.01
                tempECHO = "* Seismic acceleration or other parameters result in a non-numeric value. Coulomb Kp equation may not be applicable"
            End If

            'correction factor (1-kv) for considering the effects of the vertical acceleration
            If Ay <> 0 Then
                resKp *= (1 - Ay)
            End If
            ' Multiplying by cos(δ − beta) keeps only the horizontal component of the inclined
            ' passive thrust.
            If GetToHorizontal Then resKp = resKp * Math.Cos(-beta + myDFR)

            Return resKp
        End Function


        ''' <summary>
        ''' Lancellotta-type seismic passive coefficient. A closed-form ratio is multiplied by an
        ''' exponential factor (AlphaPohlen), then scaled by the resultant acceleration factor and
        ''' cos(slope − theta).
        ''' </summary>
        Public Shared Function Lancellota_KpEQ(ByRef MyFR As Double,
                                     ByRef Asur As Double,
                                     ByRef DFR As Double,
                                     ByRef IsRad As Boolean,
                                     ByRef GetToHorizontal As Boolean,
                                     ByRef Ax As Double,
                                     ByRef Ay As Double,
                                     ByRef IsSubmerged As Boolean,
                                     ByRef MyPermeabilityCheck As Integer,
                                     ByRef KxPerm As Double,
                                     ByRef GT As Double,
                                     ByRef GD As Double,
                                     ByRef GW As Double,
                                     MyI As MODprojectInfo.ProjectInformation,
                                     ByRef IsPervious As Boolean,
                                            ByRef tempECHO As String) As Double

            Dim resKp, beta, theta_eq, AlphaPohlen As Double
            Dim LOCAL_MyFR As Double = MyFR
            Dim LOCAL_Asur As Double = Asur
            Dim LOCAL_DFR As Double = DFR

            ' Uses the caller's permeability flag directly; if theta cannot be computed, it falls
            ' back to 0.
            Try
                theta_eq = ReturnThetaEQ(IsSubmerged, IsPervious, Ax, Ay, GT, GD, GW)
            Catch ex As Exception
                theta_eq = 0
            End Try

            If Not (IsRad) Then 'fin ora tutto in radianti
                LOCAL_MyFR *= Math.PI / 180
                LOCAL_Asur *= Math.PI / 180
                LOCAL_DFR *= Math.PI / 180
            End If

            'limit both friction angle to sur angle
            If LOCAL_Asur < 0 Then
                ' The slope is clamped to ±φ and wall friction to at most φ, so sin(δ)/sin(φ)
                ' stays a valid arcsine argument.
                LOCAL_Asur = Math.Max(LOCAL_Asur, -LOCAL_MyFR)
            Else
                LOCAL_Asur = Math.Min(LOCAL_Asur, LOCAL_MyFR)
            End If

            'limit friction angle 
            LOCAL_DFR = Math.Min(LOCAL_DFR, LOCAL_MyFR)


            ' Exponential factor from the two arcsine terms, the angle sum and tanφ. When (slope −
            ' theta) exceeds φ, the arcsine gives NaN.
            AlphaPohlen = Math.Exp((Math.Asin(Math.Sin(LOCAL_DFR) / Math.Sin(LOCAL_MyFR)) + Math.Asin(Math.Sin(LOCAL_Asur - theta_eq) / Math.Sin(LOCAL_MyFR)) + (LOCAL_DFR + (LOCAL_Asur - theta_eq) + 2 * theta_eq)) * Math.Tan(LOCAL_MyFR))

            ' A NaN factor is replaced with 1, so the result falls back to the closed-form ratio
            ' alone.
            If Double.IsNaN(AlphaPohlen) Then
                AlphaPohlen = 1
            End If


            ' Check: δ = 0, slope = 0, theta = 0 gives AlphaPohlen = 1 and (1 + sinφ)/(1 − sinφ),
            ' i.e. 3.0 for φ = 30°, the same as Coulomb in that case.
            resKp = Math.Cos(LOCAL_DFR) * (Math.Cos(LOCAL_DFR) +
                Math.Sqrt((Math.Sin(LOCAL_MyFR)) ^ 2 - (Math.Sin(LOCAL_DFR)) ^ 2)) /
                (Math.Cos(LOCAL_Asur - theta_eq) - Math.Sqrt((Math.Sin(LOCAL_MyFR)) ^ 2 - (Math.Sin(LOCAL_Asur - theta_eq)) ^ 2)) *
                AlphaPohlen

            If Double.IsNaN(resKp) Then
                resKp = 0.01
                tempECHO = "* Seismic acceleration or other parameters result in a non-numeric value. Lancellota Kp equation may not be applicable"
            End If


            ' Scales by the magnitude of the combined acceleration, e.g. Ax = 0.2, Ay = 0 gives
            ' √1.04 ≈ 1.02.
            resKp *= Math.Sqrt((1 - Ay) ^ 2 + Ax ^ 2)

            'correction factor KDW for the wall friction
            resKp *= Math.Cos(LOCAL_Asur - theta_eq)
            If Not (GetToHorizontal) Then resKp *= 1 / Math.Cos(-beta + LOCAL_DFR)
            Return resKp

        End Function

        ''' <summary>
        ''' Seismic inertia angle from kh and kv, with the dry, impervious submerged and pervious
        ''' submerged cases.
        ''' </summary>
        Public Shared Function ReturnThetaEQ(IsBelowWaterB As Boolean, ByRef IsPervious As Boolean, ByRef Kh As Double, ByRef Kv As Double, ByRef gammaTotal As Double, ByRef gammaDry As Double, ByRef gammaW As Double) As Double
            Dim MyTanThetaEQ As Double
            ' Dry: tanθ = kh/(1 − kv), e.g. kh = 0.2, kv = 0 gives θ ≈ 11.3°. Submerged scales
            ' this by γ/(γ − γw), or by γdry/(γ − γw) when pervious; γ = 20, γw = 10 doubles it to
            ' tanθ = 0.4 (θ ≈ 21.8°).
            If Not (IsBelowWaterB) Then ' DRY
                MyTanThetaEQ = Kh / (1 - Kv)
            Else 'SUBMERGED
                If Not (IsPervious) Then
                    'saturated WT cohesion
                    MyTanThetaEQ = (gammaTotal / (gammaTotal - gammaW)) * (Kh / (1 - Kv))
                Else
                    'saturated WT granular material
                    MyTanThetaEQ = (gammaDry / (gammaTotal - gammaW)) * (Kh / (1 - Kv))
                End If
            End If
            ' The angle is returned in radians. kv = 1 with positive kh gives an infinite tangent,
            ' so Atan returns π/2.
            Return Math.Atan(MyTanThetaEQ)
        End Function
    End Class
End Module
