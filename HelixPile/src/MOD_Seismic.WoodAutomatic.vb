' Works out the Wood-method seismic earth pressure profile on one side of a wall for one stage and
' writes it into the wall's EQI/EQJ station arrays. It reads effective and total vertical stress
' at the ground station and at the bottom station on the chosen side, then turns each difference
' into a uniform pressure scaled by Ax·(1−Az). Each station at or below ground gets one of the two
' pressures, depending on whether the soil's permeability Kx there is below a fixed limit. The
' profile can then be averaged into one uniform value; negative values are cut to zero and the
' side's sign is applied. Text goes into tempECHO, an optional XML report is filled, and a
' top/bottom summary is stored on ST.
Imports HelixPile.ModMain
Imports Newtonsoft.Json.Linq
Imports Numerics = System.Numerics
Imports System
Partial Module MOD_Seismic


#Region "SeismicWallResultCalculator (from version 2023)"
    Partial Public Class SeismicWallResultCalculator
        'WOOD METHOD
        'WOOD METHOD
        'WOOD METHOD
        'WOOD METHOD
        Public Shared Sub CALC_EQ_Wood_Automatic(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWater, ByRef MyI As MODprojectInfo.ProjectInformation, MyB As MOD_BoringClass.Boring, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, UseAverageEQB As Boolean, ByRef tempECHO As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            ' 1/1000/2 gives 5e-4 m/s. Stations whose soil Kx is below this are treated as
            ' impervious and get the total-stress-based pressure.
            Dim RequiredPermeabilityFactorForImpervious As Double = 1 / 1000 / 2  'meters per second (it makes sense to be at least granular gavel)

            ' Rescales the limit from metres by the ratio of UnitConvert length factors, so that
            ' it compares with Kx in the project's length unit per second, as the XML label shows.
            RequiredPermeabilityFactorForImpervious = RequiredPermeabilityFactorForImpervious * (UnitConvert(1).L / UnitConvert(MyI.UnitSystem - 1).L)

            Dim tempSEISMIC As String

            Dim i As Integer, N_eval As Integer
            Dim iAtTopOfWater As Integer   'locate the top of the Water (or surface if there is no water and there is seepage or water to enter wall)
            Dim dy As Double
            Dim dh As Double
            Dim GeoLayersCount As Integer
            Dim Qp(), Qa() As Double    'distributed loading passive at the right of the wall (P_ and A_ do not matter how many parts there is the seismic load is only one topwater up to bottom of heel Qinc in KN/m is already a factor.
            Dim Kx As Double
            Dim tempTOTAL As Double
            Dim f_eq_0 As Double
            Dim f_eq_1 As Double
            Dim ax As Double, az As Double
            Dim F_EQ As Double
            Dim ESH_Camp As Double
            Dim Hw As Double
            Dim TXT_A As String, xTXT_A() As String
            Dim tempEQ1 As Double, tempEQ2 As Double, tempF As Double

            ' The report opens with the method description and the converted limit, rounded to 8
            ' decimals because the value is very small.
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Seismic pressures according to Wood method with pervious-impervious behavior determined automatically from EC8 limits.")
                MyXML.Add_SimpleEqual("K", "limit", Math.Round(RequiredPermeabilityFactorForImpervious, 8), MyI.UnitL & " per sec (EC8 permeability limit for impervious behavior)")
            End If

            ' In custom layer-line mode, an equivalent boring is built at the face being loaded
            ' before any soil lookup: x for the left side (DR_SIDE <= 0), x + W for the right
            ' side. SoilAt_XYZ below then samples the soil at that face.
            If UseCustomLineMode = True Then
                If DR_SIDE <= 0 Then
                    Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, P3.Soils, P3)
                Else
                    Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x + MyW.RES.W, DS, MyB, P3.Soils, P3)
                End If
            End If

            'get the ground elevations from the left and right
            'get the ground elevations from the left and right

            N_eval = MyW.Nd() 'DesignLayerCount
            ' Default message naming the bottom station EL(N_eval). It is replaced below when
            ' ST.EQ_Hexc is set.
            tempSEISMIC = "Seismic pressures are applied to the wall bottom at EL= " & Math.Round(MyW.RES.EL(N_eval), 3) & MyI.UnitL  'in method wood seismic should be applied along the whole wall if there is no filt        

            ''get the ground elevations here.
            Dim Zsur As Double = MyW.RES.Top
            Dim Lwall As Double = MyW.RES.L

            ' Water elevation at the left and right wall faces. The one for the loaded side is
            ' later copied into ZgsR, which then serves as the water level in the Ztop summary and
            ' in the zeroing test near the end.
            Dim ZwL As Double = MODwater.Y_water(MyN, ST.Water, MyW.RES.x)
            Dim ZwR As Double = MODwater.Y_water(MyN, ST.Water, MyW.RES.x + MyW.RES.W)
            Dim Z_bot_D As Double = MyW.RES.Top - MyW.RES.L
            Dim Y_Bot_D As Double = Z_bot_D
            Dim ZgsL As Double
            Dim ZgsR As Double
            Dim IND As Integer = MyW.Nd()

            'Input seismic code once
            'Input seismic code once
            If 1 = 1 Then
                ' GeoLayersCount has not been assigned yet, so it holds the Integer default 0 and
                ' the reported elevation is EL(0), the top station.
                TXT_A = "Ground surface at EL= " & Math.Round(MyW.RES.EL(GeoLayersCount), 3) & MyI.UnitL
                ' With EQ_Hexc only the message and XML line change. N_eval stays at MyW.Nd()
                ' because IND was taken from the same call.
                If ST.EQ_Hexc = True Then 'if excavation is considered piers are not determined 
                    N_eval = IND
                    tempSEISMIC = "Seismic pressures are applied to the excavation at EL= " & Math.Round(MyW.RES.EL(N_eval), 3) & MyI.UnitL
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Seismic pressures assumed to excavation subgrade at El. " & Math.Round(MyW.RES.EL(N_eval), 3) & MyI.UnitL)
                    End If
                End If

                ' tempECHO is passed ByRef and only ever appended to, so lines from earlier calls
                ' are kept ahead of these.
                tempECHO = tempECHO & MySpaceS & "* " & TXT_A & vbNewLine
                tempECHO = tempECHO & MySpaceS & "* " & tempSEISMIC & vbNewLine

                Call MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x, ST)
                Call MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)

                ''keep the highest surface as the surface of the pit do not over play with anything
                ''keep the highest surface as the surface of the pit do not over play with anything

                N_eval = MyW.Nd() 'DesignLayerCount

                ' Qa and Qp have one slot per station, 0..Nd(). Qa(i) is the pressure just above
                ' station i and Qp(i) the pressure just below it, so a jump at a station can be
                ' represented; the trapezoid sum below pairs Qp(i−1) with Qa(i).
                ReDim Qa(MyW.Nd())
                ReDim Qp(MyW.Nd())

                ' Ax is taken as a magnitude, so the pressure is never negative from the
                ' acceleration's sign; direction comes only from DR_SIDE at the end. Az keeps its
                ' sign: Az = 0.1 gives a factor 0.9 and Az = −0.1 gives 1.1.
                ax = Math.Abs(ST.EQ_ax)
                az = ST.EQ_az

                Kx = ax / (1 - az)
                '============================================================================================================================================================================================
                f_eq_1 = 1
                f_eq_1 = 1 - az

                'in terms of automatic earthquake the full pressure above water should be applied 
                'in terms of automatic earthquake the full pressure above water should be applied 

                tempECHO = tempECHO & MySpaceS & "* Automatic calculation of Wood seismic pressures for wall: " & MyW.x() & " , with Ax= " & ax & "g, Az= " & az & "g" & vbNewLine


                ' DR_SIDE <= 0 loads the left face and 1 loads the right face. Any other value
                ' runs neither branch, leaving dy, dh, ZgsL and ZgsR at zero, so every candidate
                ' pressure is zero.
                If DR_SIDE <= 0 Then  ' the systems at left and right of the wall are empirically different.

                    GeoLayersCount = ST.SurfaceL.GetUpperBound(0)

                    ZgsL = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x, ST)
                    ' Finds the station index at the ground elevation on this side. Max(…, 0)
                    ' keeps the index usable as an array subscript when the lookup returns a
                    ' negative value.
                    iAtTopOfWater = MyW.Find_iAtEL(ZgsL)
                    iAtTopOfWater = Math.Max(iAtTopOfWater, 0)
                    ' Net effective (dy) and total (dh) vertical stress between the ground station
                    ' and the bottom station, taken from MyW's stress arrays for stage MyN.
                    dy = MyW.SvL(N_eval, MyN) - MyW.SvL(iAtTopOfWater, MyN)
                    dh = MyW.SvTL(N_eval, MyN) - MyW.SvTL(iAtTopOfWater, MyN)
                    tempF = dy * ax

                    ' ZgsR holds the water elevation on the loaded side, not a ground level.
                    ZgsR = ZwL

                    ' SV1 is effective and SVT1 total. Both are rounded to 3 decimals for the echo
                    ' only, while the unrounded values feed the pressures.
                    tempECHO = tempECHO & MySpaceS & "* Vertical net effective stress SV1 = sv'.bottom - sv'surface = " & Math.Round(MyW.SvL(N_eval, MyN), 3) & " - " & Math.Round(MyW.SvL(iAtTopOfWater, MyN), 3) & " = " & Math.Round(dy, 3) & vbNewLine
                    tempECHO = tempECHO & MySpaceS & "* Vertical net total stress SVT1 = svt.bottom - svt.surface = " & Math.Round(MyW.SvTL(N_eval, MyN), 3) & " - " & Math.Round(MyW.SvTL(iAtTopOfWater, MyN), 3) & " = " & Math.Round(dh, 3) & vbNewLine

                    ' The XML keys written here (vTot/vEff .Bot/.Top) label the terms in the two
                    ' equations built further down.
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Bot", Math.Round(MyW.SvTL(N_eval, MyN), 3), MyI.UnitS)
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Top." & "(" & Math.Round(ZgsL, 3) & ")", Math.Round(MyW.SvTL(iAtTopOfWater, MyN), 3), MyI.UnitS)
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Bot", Math.Round(MyW.SvL(N_eval, MyN), 3), MyI.UnitS)
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Top." & "(" & Math.Round(ZgsL, 3) & ")", Math.Round(MyW.SvL(iAtTopOfWater, MyN), 3), MyI.UnitS)
                    End If

                ElseIf DR_SIDE = 1 Then
                    'RIGHT SIDE SOIL and WATER PRESSURES

                    GeoLayersCount = 0

                    ' Same steps as the left branch, but using the right-face ground and the
                    ' SvR/SvTR stress arrays.
                    ZgsL = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
                    iAtTopOfWater = MyW.Find_iAtEL(ZgsL)
                    iAtTopOfWater = Math.Max(iAtTopOfWater, 0)
                    ' Stresses come from the right-side arrays at the same two station indices, so
                    ' dy and dh mean the same thing for either face.
                    dy = MyW.SvR(N_eval, MyN) - MyW.SvR(iAtTopOfWater, MyN)              'effective in the right
                    dh = MyW.SvTR(N_eval, MyN) - MyW.SvTR(iAtTopOfWater, MyN)             'total in the right

                    tempF = dy * ax
                    '==============================================================

                    ZgsR = ZwR
                    '==============================================================
                    tempECHO = tempECHO & MySpaceS & "* Vertical net effective stress SV1 = sv'.bottom - sv'surface = " & Math.Round(MyW.SvR(N_eval, MyN), 3) & " - " & Math.Round(MyW.SvR(iAtTopOfWater, MyN), 3) & " = " & Math.Round(dy, 3) & vbNewLine
                    tempECHO = tempECHO & MySpaceS & "* Vertical net total stress SV2 = svt.bottom - svt.surface = " & Math.Round(MyW.SvTR(N_eval, MyN), 3) & " - " & Math.Round(MyW.SvTR(iAtTopOfWater, MyN), 3) & " = " & Math.Round(dh, 3) & vbNewLine

                    If OptRecordXML = True Then

                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Bot", Math.Round(MyW.SvTR(N_eval, MyN), 3), MyI.UnitS)
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Top" & "." & "(" & Math.Round(ZgsL, 3) & ")", Math.Round(MyW.SvTR(iAtTopOfWater, MyN), 3), MyI.UnitS)

                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Bot", Math.Round(MyW.SvR(N_eval, MyN), 3), MyI.UnitS)
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Top" & "." & "(" & Math.Round(ZgsL, 3) & ")", Math.Round(MyW.SvR(iAtTopOfWater, MyN), 3), MyI.UnitS)

                    End If

                End If

                '=================================================================================================== ok

                'now define the seismic loads based on the two periods
                tempEQ1 = dy * ax * f_eq_1
                ' Both candidates share the factor Ax·(1−Az). For example, dy = 100, dh = 150, Ax
                ' = 0.2, Az = 0.1 gives DEQ1 = 100·0.2·0.9 = 18 and DEQ2 = 150·0.2·0.9 = 27.
                tempEQ2 = dh * ax * f_eq_1

                ' The echo prints DEQ1 and DEQ2 unrounded, while their inputs are rounded to 3
                ' decimals.
                tempECHO = tempECHO & MySpaceS & "* For pervious soils seismic load =>   DEQ1 = sv1 x Ax x (1-Az) = " & Math.Round(dy, 3) & " x " & Math.Round(ax, 3) & " x (1 - " & Math.Round(az, 3) & ")= " & tempEQ1 & vbNewLine
                tempECHO = tempECHO & MySpaceS & "* For impervious soils seismic load => DEQ2 = sv2 x Ax x (1-Az) = " & Math.Round(dh, 3) & " x " & Math.Round(ax, 3) & " x (1 - " & Math.Round(az, 3) & ")= " & tempEQ2 & vbNewLine

                If OptRecordXML = True Then

                    ' The four-part text array is filled once per equation and reused, so the
                    ' second equation overwrites every slot of the first before it is written.
                    ReDim xTXT_A(3)
                    xTXT_A(0) = MyXML.Return_OneParameter("(" & Mod_Math.GREEK_Sigma, "vEff.Bot", "")
                    xTXT_A(1) = MyXML.Return_OneParameter(" - " & Mod_Math.GREEK_Sigma, "vEff.El" & "(" & Math.Round(ZgsL, 3) & ")", "")
                    xTXT_A(2) = MyXML.Return_OneParameter(")(1 - A", "z", "")
                    xTXT_A(3) = MyXML.Return_OneParameter(") A", "x", "")
                    MyXML.Add_GenericEquations(Mod_Math.GREEK_DELTA_CAP & "EQ", "1", xTXT_A, Math.Round(tempEQ1, 3), MyI.UnitS & " (Wood earthquake pressure for pervious soils)")

                    xTXT_A(0) = MyXML.Return_OneParameter("(" & Mod_Math.GREEK_Sigma, "vTot.Bot", "")
                    xTXT_A(1) = MyXML.Return_OneParameter(" - " & Mod_Math.GREEK_Sigma, "vTot.El" & "(" & Math.Round(ZgsL, 3) & ")", "")
                    xTXT_A(2) = MyXML.Return_OneParameter(")(1 - A", "z", "")
                    xTXT_A(3) = MyXML.Return_OneParameter(") A", "x", "")
                    MyXML.Add_GenericEquations(Mod_Math.GREEK_DELTA_CAP & "EQ", "2", xTXT_A, Math.Round(tempEQ2, 3), MyI.UnitS & " (Wood earthquake pressure for impervious soils)")


                End If

            End If

            Hw = Math.Max(ZgsR - MyW.RES.EL(N_eval), 0)
            ESH_Camp = Math.Max(Y_Bot_D - Z_bot_D, 0)
            f_eq_0 = 1
            F_EQ = ax * f_eq_0

            dy = dy * F_EQ
            dh = dh * F_EQ


            '=========================================================================================================================
            '=========================================================================================================================
            Dim ilast As Integer
            '=========================================================================================================================
            ilast = -1
            ' Left-face pass over every station from the top down to N_eval. Each station gets a
            ' single pressure in both Qa and Qp, so the profile is piecewise constant, with jumps
            ' only where permeability crosses the limit.
            If DR_SIDE <= 0 Then

                For i = 0 To N_eval
                    ' Stations above the side's ground elevation carry no pressure (tempF = 0 in
                    ' the Else).
                    If MyW.RES.EL(i) <= ZgsL Then
                        ' Kx here is the soil permeability at the station, looked up at the left
                        ' face; the earlier acceleration ratio stored in Kx is replaced.
                        Kx = SoilAt_XYZ(MyN, MyW.RES.x, MyW.RES.EL(i), ST, MyB, P3.Soils, tempUserCode, False, DS, False, False, False, P3).Kx      'all the user defined soil code 2, 3, 4, 5 they are all the same  (here user_100)
                        ' A strict comparison: a soil exactly at the limit counts as pervious and
                        ' gets DEQ1.
                        If Kx < RequiredPermeabilityFactorForImpervious Then
                            tempF = tempEQ2
                        Else
                            tempF = tempEQ1
                        End If

                        ' ilast starts at −1, so the first station below ground is always
                        ' reported. After that a soil is reported only when the index changes, so
                        ' a layer that appears again below another is reported again.
                        If MyW.SpLI(i).SoilIndex(MyN) <> ilast Then
                            ilast = MyW.SpLI(i).SoilIndex(MyN)
                            ' The soil index from the station data also indexes P3.Soils to get
                            ' the name.
                            tempECHO = tempECHO & vbNewLine & MySpaceS & "* Soils type " & ilast & " at EL= " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", name: " & P3.Soils(ilast).Name & vbNewLine
                            If Kx < RequiredPermeabilityFactorForImpervious Then
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx < Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & RequiredPermeabilityFactorForImpervious & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as impervious use DEQ2 = " & Math.Round(tempEQ2, 3) & MyI.UnitS & vbNewLine
                            Else
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx >= Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & RequiredPermeabilityFactorForImpervious & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as pervious use DEQ1 = " & Math.Round(tempEQ1, 3) & MyI.UnitS & vbNewLine
                            End If

                            ' The XML report repeats the per-soil check, with Kx rounded to 10
                            ' decimals so small permeabilities stay visible.
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleText("Seismic pressures for soil type " & P3.Soils(ilast).Name & " at El. " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL)
                                MyXML.Add_SimpleEqual("K", "x", Math.Round(Kx, 10), MyI.UnitL & " per sec")

                                If Kx < RequiredPermeabilityFactorForImpervious Then
                                    MyXML.Add_SimpleEqual("Permeability check Kx smaller than Klimit. Soil is treated as impervious use " & Mod_Math.GREEK_DELTA_CAP & "EQ", "2", Math.Round(tempEQ2, 3), MyI.UnitS)
                                Else
                                    MyXML.Add_SimpleEqual("Permeability check Kx greater than Klimit. Soil is treated as pervious use " & Mod_Math.GREEK_DELTA_CAP & "EQ", "1", Math.Round(tempEQ1, 3), MyI.UnitS)
                                End If
                            End If
                        End If
                    Else
                        ' Above ground the pressure is zero on both sides of the station.
                        tempF = 0
                    End If
                    ' Both arrays take the same value, so no jump appears at a station unless the
                    ' neighbouring station differs.
                    Qa(i) = tempF
                    Qp(i) = tempF
                Next i
                'RIGHT SIDE_______________________________________________________________________________________________________________________________
                'RIGHT SIDE_______________________________________________________________________________________________________________________________
                'RIGHT SIDE_______________________________________________________________________________________________________________________________
            Else

                ' Right-face pass, with the same rules as the left pass, using SpRI for the soil
                ' index.
                For i = 0 To N_eval
                    If MyW.RES.EL(i) <= ZgsL Then
                        ' Soil is sampled at MyW.x() plus the wall width, the right-face position.
                        Kx = SoilAt_XYZ(MyN, MyW.x() + MyW.RES.W, MyW.RES.EL(i), ST, MyB, P3.Soils, tempUserCode, False, DS, False, False, False, P3).Kx
                        If Kx < RequiredPermeabilityFactorForImpervious Then
                            tempF = tempEQ2
                        Else
                            tempF = tempEQ1
                        End If

                        ' The change test uses the right-side station data, so a report happens
                        ' only when the right-face soil index changes.
                        If MyW.SpRI(i).SoilIndex(MyN) <> ilast Then
                            ilast = MyW.SpRI(i).SoilIndex(MyN)
                            tempECHO = tempECHO & vbNewLine & MySpaceS & "* Soils type " & ilast & " at EL= " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", name: " & P3.Soils(ilast).Name & vbNewLine
                            If Kx < RequiredPermeabilityFactorForImpervious Then
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx < Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & RequiredPermeabilityFactorForImpervious & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as impervious use DEQ2 = " & Math.Round(tempEQ2, 3) & MyI.UnitS & vbNewLine
                            Else
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx >= Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & RequiredPermeabilityFactorForImpervious & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as pervious use DEQ1 = " & Math.Round(tempEQ1, 3) & MyI.UnitS & vbNewLine
                            End If

                            If OptRecordXML = True Then
                                MyXML.Add_SimpleText("Seismic pressures for soil type " & P3.Soils(ilast).Name & " at El. " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL)
                                MyXML.Add_SimpleEqual("K", "x", Math.Round(Kx, 10), MyI.UnitL & " per sec")

                                If Kx < RequiredPermeabilityFactorForImpervious Then
                                    MyXML.Add_SimpleEqual("Permeability check Kx smaller than Klimit. Soil is treated as impervious use " & Mod_Math.GREEK_DELTA_CAP & "EQ", "2", Math.Round(tempEQ2, 3), MyI.UnitS)
                                Else
                                    MyXML.Add_SimpleEqual("Permeability check Kx greater than Klimit. Soil is treated as pervious use " & Mod_Math.GREEK_DELTA_CAP & "EQ", "1", Math.Round(tempEQ1, 3), MyI.UnitS)
                                End If
                            End If
                        End If

                    Else
                        tempF = 0
                    End If
                    Qa(i) = tempF
                    Qp(i) = tempF
                Next i
            End If


            'Cut of the  earthquake pressure from the point from Zgs.L to bottom
            If N_eval < MyW.Nd() Then
                For i = N_eval + 1 To MyW.Nd()
                    Qa(i) = 0
                    Qp(i) = 0
                Next
            End If


            ' When the side's ground is above its water level, the pressure just above the ground
            ' station is zeroed, so the profile starts there with a step.
            If ZgsL > ZgsR Then      'in general if the wall is on the side of the water the pressure is zero below water level
                Qa(iAtTopOfWater) = 0
            End If


            'Below the water line it is a trapezium like
            'Below the water line it is a trapezium like
            If UseAverageEQB = True Then


                'AVERAGE EQ
                '=============================================================================================

                For i = 1 To N_eval
                    ' tempTOTAL starts at the Double default 0 and sums trapezoids between
                    ' stations. For example, two 2 m segments at a constant 18 give (18+18)·2/2
                    ' twice, which is 72.
                    tempTOTAL = tempTOTAL + (Qp(i - 1) + Qa(i)) * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2
                Next i
                tempECHO = tempECHO & MySpaceS & "* Seismic force is averaged, total soil horizontal thrust = " & Math.Round(tempTOTAL, 3) & " " & MyI.UnitWL & vbNewLine
                Try
                    ' The total is spread over the height from the ground station to the bottom
                    ' station. Continuing the example, 72 over 4 m gives 18 again, so a uniform
                    ' profile is unchanged by averaging.
                    tempF = tempTOTAL / (MyW.RES.EL(iAtTopOfWater) - MyW.RES.EL(N_eval))
                    tempECHO = tempECHO & MySpaceS & "* Averaged seismic pressure EQK.ave = " & Math.Round(tempTOTAL, 3) & "/H = " & Math.Round(tempF, 3) & MyI.UnitS & vbNewLine
                Catch ex As Exception : tempF = 0
                End Try

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Seismic force is averaged, total seismic thrust F", "eq.h", Math.Round(tempTOTAL, MyI.RoundF), MyI.UnitF)
                    MyXML.Add_FractionOneByTwo(Mod_Math.GREEK_DELTA_CAP & "EQ", "ave", "F", "eq.h", "", "EL", "surface", "", "- EL", "base", "", Math.Round(tempF, 3), MyI.UnitS)
                End If

                ' Writes the average from the ground station down. Qa at that station is 0 so the
                ' load starts there; stations above keep their earlier (zero) values.
                Qa(iAtTopOfWater) = 0
                Qp(iAtTopOfWater) = tempF
                For i = iAtTopOfWater + 1 To N_eval
                    Qa(i) = tempF
                    Qp(i) = tempF
                Next i

            End If

            'prevent tension upon that point
            Qa(0) = 0
            ' Nothing acts above the top station or below the bottom station. This also overrides
            ' the averaged value placed in Qp(N_eval).
            Qp(N_eval) = 0


            'SMALLER OR EQUAL TO ZERO (TENSION)
            'SMALLER OR EQUAL TO ZERO (TENSION)
            For i = 0 To N_eval
                ' Any negative value is raised to zero, so the profile never pulls on the wall.
                Qa(i) = Math.Max(Qa(i), 0)
                Qp(i) = Math.Max(Qp(i), 0)
            Next i

            'FINAL
            'FINAL
            'FINAL for wall stations assign a negative sign in the seismic loading according to the sign convention
            If DR_SIDE = 1 Then
                ' For the right face both arrays are negated to follow the wall's sign convention.
                ' For every other DR_SIDE the values are stored as they are.
                For i = 0 To N_eval
                    MyW.EQI(i, MyN) = -Qa(i)
                    MyW.EQJ(i, MyN) = -Qp(i)
                Next i
            Else
                For i = 0 To N_eval
                    MyW.EQI(i, MyN) = Qa(i)
                    MyW.EQJ(i, MyN) = Qp(i)
                Next i
            End If
            ' With excavation mode, the value just below the bottom station is forced to zero. It
            ' was already zero from Qp(N_eval) above.
            If ST.EQ_Hexc = True Then
                MyW.EQJ(N_eval, MyN) = 0
                For i = N_eval + 1 To MyW.Nd() 'DesignLayerCount
                    If i <= MyW.Nd() Then 'DesignLayerCount
                        MyW.EQI(i, MyN) = 0
                        MyW.EQJ(i, MyN) = 0
                    End If
                Next
            End If
            'STORE SEISMIC FOR LATER USE (PROBABLY IN EVALUATION)
            'STORE SEISMIC FOR LATER USE (PROBABLY IN EVALUATION)

            Try
                ' The top elevation is the higher of the side's ground and water levels; the
                ' bottom is the last evaluated station.
                ST.EQ_Ztop = Math.Round(Math.Max(ZgsL, ZgsR), 3)
                ST.EQ_Zbot = Math.Round(MyW.RES.EL(N_eval), 3)
                ' Utop is whatever tempF last held: the averaged pressure when averaging,
                ' otherwise the pressure chosen for station N_eval. It is never negated.
                ST.EQ_Utop = Math.Round(tempF, 3)
                ' Ubot is read back from EQI, so for the right face it carries the negative sign.
                ST.EQ_Ubot = Math.Round(MyW.EQI(N_eval, MyN), 3)
            Catch ex As Exception
            End Try

            ' The summary is reported from the rounded values just stored on ST.
            If OptRecordXML = True Then
                MyXML.Add_SimpleEqual("EQ", "top", Math.Round(ST.EQ_Utop, 3), MyI.UnitS & " (seismic pressure at Ztop)")
                MyXML.Add_SimpleEqual("Z", "top", Math.Round(ST.EQ_Ztop, 3), MyI.UnitL & " (top elevation for seismic pressures)")
                MyXML.Add_SimpleEqual("EQ", "bot", Math.Round(ST.EQ_Ubot, 3), MyI.UnitS & " (seismic pressure at Zbot)")
                MyXML.Add_SimpleEqual("Z", "bot", Math.Round(ST.EQ_Zbot, 3), MyI.UnitL & " (bottom elevation for seismic pressures)")
            End If

        End Sub
    End Class
#End Region
End Module
