' Computes flange forces for a strut, an I-section that may be sloped by two angles, where it
' meets a beam or a base plate, then calls a design routine chosen by DesignCode.
' CalculateConnection converts the SteelConnection and BeamLoad into unit system 1 and runs
' WeldStrength, DetermineNbearing and DeterminePbf. It then dispatches on DesignCode and converts
' the inputs and the results back. DeterminePbf first calls CalculateEffectiveStrutI, which writes
' the effective area, inertias and fibre distances into RES. The four Pbf functions read those RES
' fields, so their values depend on that call having run first. Each Pbf function combines axial
' and bending stresses at several points across a flange, averages them, and multiplies by a
' flange area to get a force.
Option Strict Off
Option Explicit On

Partial Module MOD_SteelConnectionCalculator
    Partial Public Class SteelConnectionCalculator
        ''' <summary>
        ''' The default of 3 makes CalculateConnection call DesignAISC_360_16 with its flag True;
        ''' DeterminePbf also reads this value to pick phiM.
        ''' </summary>
        Public DesignCode As Integer = 3
        Public WeldDesignMode As Integer
        Public ForceFullWidthStiffeners As Boolean = True
        Public ForceFullHeightStiffeners As Boolean = True
        ''' <summary>
        ''' CalculateConnection has branches for codes 0 to 4 and DeterminePbf for codes 1 to 4. A
        ''' value with no branch runs no design routine and, in DeterminePbf, leaves phiM at 0.
        ''' </summary>
        Public Const DesignCode_ASD_1989 As Integer = 0
        Public Const DesignCode_LRFD_2nd As Integer = 1
        Public Const DesignCode_LRFD_13th As Integer = 2
        Public Const DesignCode_AISC_360_16_ALL As Integer = 3
        Public Const DesignCode_AISC_360_16_ULT As Integer = 4
        Public Const DesignCode_BS_EN As Integer = 5

        ''' <summary>
        ''' Appends n to a fixed prefix, so n = 3 gives "ASD K1-3".
        ''' </summary>
        Public Shared Function ASDequationName(ByRef n As Integer) As String
            ASDequationName = "ASD K1-" & n
        End Function

        ''' <summary>
        ''' Values below 5 keep their number, 5 and 6 become K1-5a and K1-5b, and 7 or more shift
        ''' down by one, so n = 7 gives "LRFD K1-6" and n = 8 gives "LRFD K1-7".
        ''' </summary>
        Public Shared Function LRFDequationName(ByRef n As Integer) As String

            If n < 5 Then
                LRFDequationName = "LRFD K1-" & n
            ElseIf n >= 7 Then
                LRFDequationName = "LRFD K1-" & (n - 1)
            Else
                Select Case n
                    Case 5
                        LRFDequationName = "LRFD K1-5a"
                    Case 6
                        LRFDequationName = "LRFD K1-5b"
                    Case Else
                        LRFDequationName = ""
                End Select
            End If
        End Function

        ''' <summary>
        ''' The whole calculation runs in unit system 1. For any project system above 1, C and MyL
        ''' are converted in before the steps and back afterwards. RES is filled in system-1 units
        ''' and is converted out only at the end, and IsCalculated stays False until the design
        ''' routine returns.
        ''' </summary>
        Public Sub CalculateConnection(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByVal MyL As BeamLoad, ByRef MyI As ProjectInformation)

            Dim UC As UnitConversion
            IsCalculated = False
            If MyI.UnitSystem > 1 Then
                UC = DetermineUnitConvertor(MyI.UnitSystem, 1)
                C.ModifyUnits(UC, False)
                ModifyUnits_BeamLoad(MyL, UC, False)
            End If

            ' These three steps fill RES before the design routine runs. They read C and MyL
            ' directly, so they must run after the conversion into system 1.
            WeldStrength(C, RES)
            DetermineNbearing(C, RES)
            DeterminePbf(C, RES, MyL)
            Select Case DesignCode
                Case DesignCode_ASD_1989
                    DesignASD(C, RES, MyL)
                Case DesignCode_LRFD_2nd
                    DesignLRFD(C, RES, MyL)
                Case DesignCode_LRFD_13th
                    DesignLRFD_13(C, RES, MyL)
                Case DesignCode_AISC_360_16_ALL
                    DesignAISC_360_16(C, RES, MyL, True)
                Case DesignCode_AISC_360_16_ULT
                    DesignAISC_360_16(C, RES, MyL, False)
            End Select

            IsCalculated = True

            If MyI.UnitSystem > 1 Then
                ' The reverse convertor returns C and MyL to the caller's units.
                UC = DetermineUnitConvertor(1, MyI.UnitSystem)
                C.ModifyUnits(UC, False)
                ModifyUnits_BeamLoad(MyL, UC, False)
                RES.ModifyUnits(UC, False)
            End If

        End Sub

        ''' <summary>
        ''' Projects the strut's section through the two angles; a zero Use flag makes that angle 0,
        ''' so its cosine is 1 and no projection occurs. It builds gross strong- and weak-axis
        ''' inertias, trims them to the width of the beam depth or plate B, and writes area,
        ''' inertias and fibre distances to RES.
        ''' </summary>
        Public Sub CalculateEffectiveStrutI(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults)
            Dim ang1R As Double = C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0#
            Dim ang2R As Double = C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0#

            ' Widths across BB are divided by cos(BB) and depths along AA by cos(AA); tfC holds
            ' the projected web thickness tw.
            Dim bfC As Double = C.Strut.bf / Math.Cos(ang2R)
            Dim tfC As Double = C.Strut.tw / Math.Cos(ang2R)
            Dim DC As Double = C.Strut.D / Math.Cos(ang1R)
            Dim tflC As Double = C.Strut.tf / Math.Cos(ang1R)
            Dim DwC As Double = DC - 2 * tflC

            ' Strong axis is the full rectangle minus the two voids beside the web; weak axis is
            ' two flanges plus the web. With bf 8, D 10, tf 0.5, tw 0.3 and no angles, DwC = 9 and
            ' strutIeFx = 666.67 − 467.78 ≈ 198.9.
            Dim strutIeFx As Double = bfC * DC ^ 3 / 12.0# - DwC ^ 3 * (bfC - tfC) / 12.0#
            Dim strutIeFz As Double = 2 * tflC * bfC ^ 3 / 12.0# + DwC * tfC ^ 3 / 12.0#

            Dim strutAef As Double = C.Strut.A / (Math.Cos(ang1R) * Math.Cos(ang2R))
            Dim strutAefX As Double
            Dim strutAefZ As Double
            Dim strutAefA As Double

            If Not C.BasePlateExists Then
                Select Case C.StrutAlignment
                    ' Alignments 3 and 4 write nothing, so RES keeps any strut properties it
                    ' already held.
                    Case 3, 4

                    Case 1
                        ' In alignment 1 the flange width is clipped to the beam depth; Cz is half
                        ' the kept width and Cx is half the projected depth.
                        strutAefX = C.Beam.D
                        RES.StrutCz = Math.Min(strutAefX, bfC) / 2.0#
                        RES.StrutCx = DC / 2.0#
                        ' Only the flange overhang beyond the beam depth is removed. For example,
                        ' bfC 8 against a depth of 6 drops 2·tflC·2 of area and the matching
                        ' strips from both inertias.
                        If bfC > strutAefX Then
                            strutAefA = (bfC - strutAefX) * (DC ^ 3 - DwC ^ 3) / 12.0#
                            strutIeFx = strutIeFx - strutAefA
                            strutAefZ = 2 * tflC * (bfC ^ 3 - strutAefX ^ 3) / 12.0#
                            strutIeFz = strutIeFz - strutAefZ
                            strutAefA = 2 * tflC * (bfC - strutAefX)
                            strutAef = strutAef - strutAefA
                        End If

                        ' When IgnoreWeb is False the web strip of depth DwC is subtracted,
                        ' leaving only the flanges. The Pbf functions then add P/4 separately
                        ' instead of spreading P over this area.
                        If Not C.IgnoreWeb Then
                            strutAef = strutAef - tfC * (DC - 2 * tflC)
                            strutIeFx = strutIeFx - tfC * (DC - 2 * tflC) ^ 3 / 12.0#
                            strutIeFz = strutIeFz - (DC - 2 * tflC) * tfC ^ 3 / 12.0#
                        End If

                        RES.StrutIefZ = strutIeFz
                        RES.StrutIefX = strutIeFx
                        RES.StrutAef = strutAef

                    Case 2

                        ' In alignment 2 the projected depth DC, not the flange width, is compared
                        ' with the beam depth, so Cz is half the kept depth and Cx is half the
                        ' projected flange width.
                        strutAefX = C.Beam.D
                        RES.StrutCz = Math.Min(strutAefX, DC) / 2.0#
                        RES.StrutCx = bfC / 2.0#

                        ' This branch runs when the clip falls inside the flanges (DwC < width <
                        ' DC): the depth beyond the width is removed, and the web is removed
                        ' regardless of IgnoreWeb. With DC 10 and tflC 0.5, DwC is 9, so a width
                        ' of 9.5 takes this branch.
                        If DC > strutAefX And DwC < strutAefX Then

                            strutAefA = (DC ^ 3 - strutAefX ^ 3) * bfC / 12.0#
                            strutIeFx = strutIeFx - strutAefA
                            strutAefZ = (DC - strutAefX) * bfC ^ 3 / 12.0#
                            strutIeFz = strutIeFz - strutAefZ
                            strutAef = strutAef - (DC - strutAefX) * bfC
                            strutAef = strutAef - tfC * (DC - 2 * tflC)
                            strutIeFx = strutIeFx - tfC * (DC - 2 * tflC) ^ 3 / 12.0#
                            strutIeFz = strutIeFz - (DC - 2 * tflC) * tfC ^ 3 / 12.0#
                        End If

                        ' When the clip falls inside the clear web, the section becomes a web
                        ' strip of the kept width and thickness tfC, replacing the earlier values
                        ' rather than reducing them; width 8 with DwC 9 lands here. If DC is not
                        ' above the width, neither branch runs and the full section stays.
                        If DC > strutAefX And DwC >= strutAefX Then

                            strutIeFx = tfC * (strutAefX ^ 3) / 12.0#
                            strutIeFz = strutAefX * tfC ^ 3 / 12.0#
                            strutAef = strutAefX * tfC
                            RES.StrutCx = tfC
                            If Not C.IgnoreWeb Then
                                RES.TextWarnings.Add("The Web Can Not Be Ignored in the force Calculations")
                            End If
                        End If

                        ' Strong- and weak-axis values are stored crosswise here. The Strut2 Pbf
                        ' functions read them back with the same swap, pairing the strut's strong
                        ' axis with Myy.
                        RES.StrutIefZ = strutIeFx
                        RES.StrutIefX = strutIeFz
                        RES.StrutAef = strutAef

                End Select
            End If


            ' With a base plate the two alignments are handled by the same formulas, using the
            ' plate dimension B in place of the beam depth.
            If C.BasePlateExists Then
                Select Case C.StrutAlignment
                    Case 3, 4

                    Case 1


                        strutAefX = C.BasePlate.B
                        RES.StrutCz = Math.Min(strutAefX, bfC) / 2.0#
                        RES.StrutCx = DC / 2.0#
                        If bfC > strutAefX Then
                            strutAefA = (bfC - strutAefX) * (DC ^ 3 - DwC ^ 3) / 12.0#
                            strutIeFx = strutIeFx - strutAefA
                            strutAefZ = 2 * tflC * (bfC ^ 3 - strutAefX ^ 3) / 12.0#
                            strutIeFz = strutIeFz - strutAefZ
                            strutAefA = 2 * tflC * (bfC - strutAefX)
                            strutAef = strutAef - strutAefA
                        End If

                        If C.IgnoreWeb = False Then
                            strutAef = strutAef - tfC * (DC - 2 * tflC)
                            strutIeFx = strutIeFx - tfC * (DC - 2 * tflC) ^ 3 / 12.0#
                            strutIeFz = strutIeFz - (DC - 2 * tflC) * tfC ^ 3 / 12.0#
                        End If

                        RES.StrutIefZ = strutIeFz
                        RES.StrutIefX = strutIeFx
                        RES.StrutAef = strutAef


                    Case 2
                        strutAefX = C.BasePlate.B
                        RES.StrutCz = Math.Min(strutAefX, DC) / 2.0#
                        RES.StrutCx = bfC / 2.0#
                        If DC > strutAefX And DwC < strutAefX Then

                            strutAefA = (DC ^ 3 - strutAefX ^ 3) * bfC / 12.0#
                            strutIeFx = strutIeFx - strutAefA
                            strutAefZ = (DC - strutAefX) * bfC ^ 3 / 12.0#
                            strutIeFz = strutIeFz - strutAefZ
                            strutAef = strutAef - (DC - strutAefX) * bfC
                            strutAef = strutAef - tfC * (DC - 2 * tflC)
                            strutIeFx = strutIeFx - tfC * (DC - 2 * tflC) ^ 3 / 12.0#
                            strutIeFz = strutIeFz - (DC - 2 * tflC) * tfC ^ 3 / 12.0#
                        End If

                        If DC > strutAefX And DwC >= strutAefX Then

                            strutIeFx = tfC * (strutAefX) ^ 3 / 12.0#
                            strutIeFz = strutAefX * tfC ^ 3 / 12.0#
                            strutAef = strutAefX * tfC
                            RES.StrutCx = tfC
                            If C.IgnoreWeb = False Then
                                RES.TextWarnings.Add("The Web Can Not Be Ignored in the force Calculations")
                            End If
                        End If
                        ' Stored crosswise, as in the branch without a plate, to match the Strut2
                        ' Pbf functions.
                        RES.StrutIefZ = strutIeFx
                        RES.StrutIefX = strutIeFz
                        RES.StrutAef = strutAef
                End Select
            End If

        End Sub


        ''' <summary>
        ''' Only bearing mode 1 sets Nbear. In the other modes, and without a base plate for
        ''' alignments 3 and 4 or with double web angles, RES.Nbear keeps its previous value.
        ''' </summary>
        Public Sub DetermineNbearing(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults)
            Dim RadAngBB As Double = C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0#
            Dim RadAngAA As Double = C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0#
            If C.BearingMode <> 1 Then
                Exit Sub
            End If

            If Not (C.BasePlateExists) And Not (C.UseDoubleWebAngles) Then

                Select Case C.StrutAlignment

                    Case 3, 4

                    Case 1
                        ' Alignment 1 uses the projected flange thickness; alignment 2 uses a
                        ' third of the projected flange width, so bf 9 with no BB angle gives 3.
                        RES.Nbear = C.Strut.tf / Math.Cos(RadAngAA)
                    Case 2
                        RES.Nbear = C.Strut.bf / (3 * Math.Cos(RadAngBB))

                End Select

            End If


            ' A base plate overrides any value set above, using NbearBasePlate with the plate
            ' thickness.
            If C.BasePlateExists Then
                RES.Nbear = NbearBasePlate(C, C.BasePlate.T)
            End If
        End Sub


        ''' <summary>
        ''' Pbf (compression) and PbfTension are twice a half-flange force. Pflange(1..4) hold the
        ''' half-flange values with the weak-axis moment taken on each side.
        ''' </summary>
        Public Sub DeterminePbf(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)

            Dim phiM As Double

            ' phiM scales Pbf and RES.fasd scales PbfTension. For codes with no case, phiM stays
            ' 0, so Pbf becomes 0, and fasd keeps whatever RES already held.
            Select Case DesignCode

                Case DesignCode_LRFD_2nd
                    phiM = C.ASDPbfMult
                    RES.fasd = C.ASDPbfMult
                Case DesignCode_LRFD_13th, DesignCode_AISC_360_16_ALL, DesignCode_AISC_360_16_ULT
                    RES.fasd = 1.0#
                    phiM = 1.0#
            End Select

            ' CalculateEffectiveStrutI must run first because every Pbf function reads its RES
            ' outputs. Without a base plate, double web angles skip this block and leave the Pbf
            ' fields untouched.
            If Not C.BasePlateExists And Not C.UseDoubleWebAngles Then
                CalculateEffectiveStrutI(C, RES)
                Select Case C.StrutAlignment
                    Case 3, 4

                    Case 1
                        ' The ±1 argument flips the weak-axis term: Pflange(1) and (2) are
                        ' compression with that term added or subtracted, and (3) and (4) are the
                        ' same for tension. Pbf and PbfTension use +1 and double the result, so a
                        ' half-flange compression of 40 with phiM 1 gives Pbf 80.
                        RES.PbfTension = RES.fasd * 2 * PbfTensionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pbf = phiM * 2 * PbfCompressionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(1) = PbfCompressionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(2) = PbfCompressionStrut1NoBasePlate(C, -1.0#, RES, MyL)
                        RES.Pflange(3) = PbfTensionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(4) = PbfTensionStrut1NoBasePlate(C, -1.0#, RES, MyL)

                    Case 2

                        RES.PbfTension = RES.fasd * 2 * PbfTensionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pbf = phiM * 2 * PbfCompressionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(1) = PbfCompressionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(2) = PbfCompressionStrut2NoBasePlate(C, -1.0#, RES, MyL)
                        RES.Pflange(3) = PbfTensionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(4) = PbfTensionStrut2NoBasePlate(C, -1.0#, RES, MyL)

                End Select
            End If


            ' The base-plate path reuses the same functions, relying on CalculateEffectiveStrutI
            ' having trimmed the section to the plate width. It runs whether or not double web
            ' angles are used.
            If C.BasePlateExists Then
                CalculateEffectiveStrutI(C, RES)
                Select Case C.StrutAlignment
                    Case 1
                        RES.PbfTension = RES.fasd * 2 * PbfTensionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pbf = phiM * 2 * PbfCompressionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(1) = PbfCompressionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(2) = PbfCompressionStrut1NoBasePlate(C, -1.0#, RES, MyL)
                        RES.Pflange(3) = PbfTensionStrut1NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(4) = PbfTensionStrut1NoBasePlate(C, -1.0#, RES, MyL)

                    Case 2
                        RES.PbfTension = RES.fasd * 2 * PbfTensionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pbf = phiM * 2 * PbfCompressionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(1) = PbfCompressionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(2) = PbfCompressionStrut2NoBasePlate(C, -1.0#, RES, MyL)
                        RES.Pflange(3) = PbfTensionStrut2NoBasePlate(C, 1.0#, RES, MyL)
                        RES.Pflange(4) = PbfTensionStrut2NoBasePlate(C, -1.0#, RES, MyL)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Computes the tension in half a flange for alignment 1 as P/A minus bending stresses at
        ''' four points: the outer fibre at centre and edge, and the inner flange face at centre and
        ''' edge. Abs drops the moment signs, so only MyyMult sets the weak-axis direction. No
        ''' return type is declared, so the function returns Object, which callers use in Double
        ''' arithmetic.
        ''' </summary>
        Public Function PbfTensionStrut1NoBasePlate(ByRef C As SteelConnection, ByVal MyyMult As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)
            ' Both moments are multiplied by 12 before they are divided by the section properties.
            Dim mx As Double = 12.0# * MyL.Mx
            Dim my As Double = 12.0# * MyL.Myy
            Dim IeFx As Double = RES.StrutIefX
            Dim IeFz As Double = RES.StrutIefZ
            Dim X1 As Double = RES.StrutCx
            Dim Z1 As Double = RES.StrutCz

            Dim ang1R As Double = C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0#

            ' Since Cx is DC/2 in alignment 1, s1 is the distance from the centroid to the inner
            ' flange face.
            Dim s1 As Double = RES.StrutCx - C.Strut.tf / Math.Cos(ang1R)

            Dim stress11 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx - MyyMult * Math.Abs(my) * Z1 / IeFz
            Dim stress21 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx
            Dim stress51 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * s1 / IeFx
            Dim stress61 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * s1 / IeFx - MyyMult * Math.Abs(my) * Z1 / IeFz
            ' When IgnoreWeb is False the axial term is dropped from the stresses, and P/4 is
            ' added to the force below instead. For P 100 that adds 25 here and 50 to the doubled
            ' PbfTension.
            If Not C.IgnoreWeb Then
                stress11 = -Math.Abs(mx) * X1 / IeFx - MyyMult * Math.Abs(my) * Z1 / IeFz
                stress21 = -Math.Abs(mx) * X1 / IeFx
                stress51 = -Math.Abs(mx) * s1 / IeFx
                stress61 = -Math.Abs(mx) * s1 / IeFx - MyyMult * Math.Abs(my) * Z1 / IeFz
            End If


            ' Z1 is half the effective flange width, so this is the force on half a flange;
            ' DeterminePbf doubles it.
            PbfTensionStrut1NoBasePlate = (stress11 + stress21 + stress51 + stress61) / 4 * (C.Strut.tf / Math.Cos(ang1R)) * Z1

            If Not C.IgnoreWeb Then
                PbfTensionStrut1NoBasePlate = MyL.P / 4 + PbfTensionStrut1NoBasePlate
            End If

        End Function

        ''' <summary>
        ''' Mirrors PbfTensionStrut1NoBasePlate with the same four points and IgnoreWeb handling,
        ''' but adds the bending stresses to P/A instead of subtracting them.
        ''' </summary>
        Public Function PbfCompressionStrut1NoBasePlate(ByRef C As SteelConnection, ByVal MYMult As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)
            Dim mx As Double = 12.0# * MyL.Mx
            Dim my As Double = 12.0# * MyL.Myy
            Dim IeFx As Double = RES.StrutIefX
            Dim IeFz As Double = RES.StrutIefZ
            Dim X1 As Double = RES.StrutCx
            Dim Z1 As Double = RES.StrutCz

            Dim ang1R As Double = C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0#
            Dim ang2R As Double = C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0#
            Dim s1 As Double = RES.StrutCx - C.Strut.tf / Math.Cos(ang1R)


            Dim stress12 As Double = MyL.P / RES.StrutAef + Math.Abs(mx) * X1 / IeFx + MYMult * Math.Abs(my) * Z1 / IeFz
            Dim stress22 As Double = MyL.P / RES.StrutAef + Math.Abs(mx) * X1 / IeFx
            Dim stress52 As Double = MyL.P / RES.StrutAef + Math.Abs(mx) * s1 / IeFx
            Dim stress62 As Double = MyL.P / RES.StrutAef + Math.Abs(mx) * s1 / IeFx + MYMult * Math.Abs(my) * Z1 / IeFz

            If Not C.IgnoreWeb Then
                stress12 = Math.Abs(mx) * X1 / IeFx + MYMult * Math.Abs(my) * Z1 / IeFz
                stress22 = Math.Abs(mx) * X1 / IeFx
                stress52 = Math.Abs(mx) * s1 / IeFx
                stress62 = Math.Abs(mx) * s1 / IeFx + MYMult * Math.Abs(my) * Z1 / IeFz
            End If


            PbfCompressionStrut1NoBasePlate = (stress12 + stress22 + stress52 + stress62) / 4 * (C.Strut.tf / Math.Cos(ang1R)) * Z1
            If Not C.IgnoreWeb Then
                PbfCompressionStrut1NoBasePlate = PbfCompressionStrut1NoBasePlate + MyL.P / 4
            End If

        End Function

        ''' <summary>
        ''' For alignment 2 the axes swap: mx is Myy acting on the strut's strong axis (IeFx from
        ''' StrutIefZ), and my is Mx on its weak axis. X2 is the projected distance from the centre
        ''' to the inner flange face, so D 10 and tf 0.5 with no angle give 4.5.
        ''' </summary>
        Public Function PbfTensionStrut2NoBasePlate(ByRef C As SteelConnection, ByVal MyyMULT As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)
            Dim mx As Double = 12.0# * MyL.Myy
            Dim my As Double = 12.0# * MyL.Mx
            Dim IeFx As Double = RES.StrutIefZ
            Dim IeFz As Double = RES.StrutIefX
            Dim X1 As Double = RES.StrutCz
            Dim Z1 As Double = RES.StrutCx
            Dim ang1R As Double = C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0#
            Dim ang2R As Double = C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0#
            Dim X2 As Double = (C.Strut.D / 2.0# - C.Strut.tf) / Math.Cos(ang1R)

            ' When the inner flange face lies within half the beam flange width, two estimates are
            ' formed and the smaller is kept. One is a strip a third of the flange width using
            ' twice the four-point average; the other uses weak-axis stress at Z1/6 plus a
            ' centre-plate force.
            If X2 < C.Beam.bf / 2.0# Then
                Dim stress12 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx - MyyMULT * Math.Abs(my) * Z1 / IeFz
                Dim stress22 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx
                Dim stress13 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X2 / IeFx
                Dim stress23 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X2 / IeFx - MyyMULT * Math.Abs(my) * Z1 / IeFz
                PbfTensionStrut2NoBasePlate = (2.0# * (stress12 + stress22 + stress13 + stress23)) / 4.0# * (C.Strut.tf / Math.Cos(ang1R)) * (C.Strut.bf / Math.Cos(ang2R) / 3.0#)


                stress12 = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx - Math.Abs(my) * (Z1 / 6.0#) / IeFz
                stress22 = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx + Math.Abs(my) * (Z1 / 6.0#) / IeFz
                stress13 = MyL.P / RES.StrutAef - Math.Abs(mx) * X2 / IeFx - Math.Abs(my) * (Z1 / 6.0#) / IeFz
                stress23 = MyL.P / RES.StrutAef - Math.Abs(mx) * X2 / IeFx + Math.Abs(my) * (Z1 / 6.0#) / IeFz
                Dim PbfTension2stiff As Double = (stress12 + stress22 + stress13 + stress23) / 4.0# * (C.Strut.tf / Math.Cos(ang1R)) * (C.Strut.bf / Math.Cos(ang2R) / 3.0#)
                stress12 = MyL.P / RES.StrutAef - Math.Abs(mx) * X2 / IeFx                          ' This calculates the tension in the CenterPlate
                stress22 = MyL.P / RES.StrutAef
                ' The centre-plate force is the mean of the stress at X2 and at the centroid,
                ' times depth X2 and the projected web thickness.
                PbfTension2stiff = PbfTension2stiff + (stress12 + stress22) / 2.0# * X2 * (C.Strut.tw / Math.Cos(ang2R))

                PbfTensionStrut2NoBasePlate = Math.Min(PbfTensionStrut2NoBasePlate, PbfTension2stiff)
            End If


            ' With X2 4.5 against a beam flange width of 8 (half is 4), this branch runs. X2 is
            ' reset to 0 so the inner points sit at the centroid, and the average is multiplied
            ' only by the projected flange thickness.
            If X2 >= C.Beam.bf / 2.0# Then
                X2 = 0
                Dim stress12 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx - MyyMULT * Math.Abs(my) * Z1 / IeFz
                Dim stress22 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X1 / IeFx
                Dim stress13 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X2 / IeFx
                Dim stress23 As Double = MyL.P / RES.StrutAef - Math.Abs(mx) * X2 / IeFx - MyyMULT * Math.Abs(my) * Z1 / IeFz
                PbfTensionStrut2NoBasePlate = (2.0# * (stress12 + stress22 + stress13 + stress23)) / 4.0# * (C.Strut.tf / Math.Cos(ang1R))
            End If

        End Function

        ''' <summary>
        ''' Uses the same axis swap as the tension function, with the two middle points carrying
        ''' only P/A. The result is 0 whenever the inner flange face reaches half the beam flange
        ''' width.
        ''' </summary>
        Public Function PbfCompressionStrut2NoBasePlate(ByRef C As SteelConnection, ByVal MyyMult As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)

            Dim mx As Double = 12.0# * MyL.Myy
            Dim my As Double = 12.0# * MyL.Mx
            Dim IeFx As Double = RES.StrutIefZ
            Dim IeFz As Double = RES.StrutIefX
            Dim X1 As Double = RES.StrutCz
            Dim Z1 As Double = RES.StrutCx
            Dim ang1R As Double = C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0#
            Dim ang2R As Double = C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0#
            Dim X2 As Double = (C.Strut.D / 2.0# - C.Strut.tf) / Math.Cos(ang1R)

            If X2 < C.Beam.bf / 2.0# Then
                Dim stress11 As Double = MyL.P / RES.StrutAef + Math.Abs(mx) * X1 / IeFx + MyyMult * Math.Abs(my) * Z1 / IeFz
                Dim stress21 As Double = MyL.P / RES.StrutAef
                Dim stress51 As Double = MyL.P / RES.StrutAef
                Dim stress61 As Double = MyL.P / RES.StrutAef + Math.Abs(mx) * X2 / IeFx + MyyMult * Math.Abs(my) * Z1 / IeFz
                PbfCompressionStrut2NoBasePlate = (stress11 + stress21 + stress51 + stress61) / 4.0# * (C.Strut.tf / Math.Cos(ang1R)) * Z1
            End If

            If X2 >= C.Beam.bf / 2.0# Then
                PbfCompressionStrut2NoBasePlate = 0
            End If
        End Function

        ''' <summary>
        ''' Sets strut weld values for designations 0 and 1 and derives fyWeldsL as fyWelds × 0.707
        ''' / 16, so 36 gives about 1.591. Any other designation copies whatever the strut weld
        ''' fields already held.
        ''' </summary>
        Public Sub WeldStrength(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults)
            Select Case C.WeldDesignation
                Case 0
                    RES.WeldStrengthStrut.fyWelds = 31.499999999999996
                    RES.WeldStrengthStrut.fyWeldsL = RES.WeldStrengthStrut.fyWelds * 0.707 / 16.0#
                    RES.WeldStrength.faWelds = 0.928
                    RES.WeldStrength.faWelds = 14.848
                Case 1
                    RES.WeldStrengthStrut.fyWelds = 36
                    RES.WeldStrengthStrut.fyWeldsL = RES.WeldStrengthStrut.fyWelds * 0.707 / 16.0#
                    RES.WeldStrength.faWelds = 1.0605714285714287
                    RES.WeldStrength.faWelds = 16.96914285714286

            End Select

            ' These copies run after the Select so both designations share them; faWelds is
            ' written only to RES.WeldStrength above.
            RES.WeldStrength.fyWelds = RES.WeldStrengthStrut.fyWelds
            RES.WeldStrength.fyWeldsL = RES.WeldStrengthStrut.fyWeldsL

        End Sub

    End Class

End Module
