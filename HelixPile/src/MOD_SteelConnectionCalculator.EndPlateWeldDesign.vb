Imports System.Math

Partial Module MOD_SteelConnectionCalculator
    Partial Public Class SteelConnectionCalculator


        ''' <summary>
        ''' Runs only when a base plate exists. An alignment other than 1 or 2 adds only the note.
        ''' Bolted connections 2 and 3 are handled for alignment 1 only.
        ''' </summary>
        Sub LRFDEndPlateDesign(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad, ByRef IsASD As Boolean)

            Dim MyMxx As Double
            Dim MyMyy As Double

            Dim StrutD As Double
            Dim StrutTf As Double
            Dim StrutBf As Double
            Dim StrutTw As Double

            ' The flag multiplies the angle, so a zero flag gives cos(0)=1 and leaves the size
            ' unchanged. Cosine is even, so the sign flip does not matter. At 30 degrees, D=10
            ' becomes 10/0.866=11.55. Angles near 90 degrees divide by almost zero.
            StrutD = C.Strut.D / (Cos(-(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180))
            StrutTf = C.Strut.tf / (Cos(-(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180))
            StrutBf = C.Strut.bf / (Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180))
            StrutTw = C.Strut.tw / (Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180))

            If C.BasePlateExists = True Then
                RES.TextWarnings.Add("NOTE: Base Plate Connection Calculated with LRFD Requirements.")

                'Design the baseplate and base plate connection for the ultimate design moment Whichever is greatest in Baseplate Bending Direction
                ''For this it is assumed that the bending direction is going to be inherently defined by 1)Bending axis by weak axis bending and 2) Critical bolt positions that maximizes the moment arm and flexural rigidity
                'Thus bending direction is always parallel to the direction of weak-axis


                If C.StrutAlignment = 1 Or C.StrutAlignment = 2 Then
                    ' Alignment 2 swaps the moments so that MyMxx is always about the plate's
                    ' bending axis.
                    Select Case (C.StrutAlignment)
                        Case 1

                            MyMxx = MyL.Mx
                            MyMyy = MyL.Myy
                        Case 2

                            MyMxx = MyL.Myy
                            MyMyy = MyL.Mx
                    End Select

                    ' Connection 1 is welded. DesignMode 1 sizes the plate and DesignMode 2 checks
                    ' the given plate.
                    If C.BasePlate.Connection = 1 Then
                        Select Case (C.BasePlate.DesignMode)
                            Case 1
                                AutoDesignWeldedEndPlateLRFD(C, MyMxx, MyMyy, MyL.Vy, MyL.Vx, MyL.P, C.BasePlate.W, C.BasePlate.B, RES, IsASD)
                            Case 2
                                CheckEndPlateWeldLRFD(C, MyMxx, MyMyy, MyL.Vy, MyL.Vx, MyL.P, C.BasePlate.W, C.BasePlate.B, C.BasePlate.T, C.BasePlate.WeldSize, RES, IsASD)
                        End Select
                    End If


                    If C.BasePlate.Connection = 2 And C.StrutAlignment = 1 Then
                        Select Case (C.BasePlate.DesignMode)
                            Case 1
                                AutoDesign4TensionBasePlateBoltslRFD(C, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.Fy, C.Beam.bf, StrutD, StrutTf, StrutBf, StrutTw, C.tWelds, MyMxx, MyMyy, MyL.Vx, MyL.Vy, MyL.P, C.Strut.Fy, RES)
                            Case 2
                                Check4TensionBasePlateBoltsLRFD(C, C.BasePlate.BoltD, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.T, C.BasePlate.Fy, C.Beam.bf, StrutD, StrutTf, StrutBf, StrutTw, C.tWelds, MyMxx, MyMyy, MyL.Vx, MyL.Vy, MyL.P, C.Strut.Fy, RES)
                        End Select
                    End If

                    If C.BasePlate.Connection = 3 And C.StrutAlignment = 1 Then
                        Select Case (C.BasePlate.DesignMode)
                            Case 1
                                AutoDesign8TensionBasePlateBoltsLRFD(C, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.Fy, C.Beam.bf, StrutD, StrutTf, StrutBf, StrutTw, C.tWelds, MyMxx, MyMyy, MyL.Vx, MyL.Vy, MyL.P, C.Strut.Fy, RES)
                            Case 2
                                Check8TensionBasePlateBoltsLRFD(C, C.BasePlate.BoltD, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.T, C.BasePlate.Fy, C.Beam.bf, StrutD, StrutTf, StrutBf, StrutTw, C.tWelds, MyMxx, MyMyy, MyL.Vx, MyL.Vy, MyL.P, C.Strut.Fy, RES)
                        End Select
                    End If
                End If

            End If

        End Sub
        ''' <summary>
        ''' Two stages: the smallest passing weld size first, then the smallest plate thickness for
        ''' that weld.
        ''' </summary>
        Sub AutoDesignWeldedEndPlateASD(ByRef C As SteelConnection, MyMxx As Double, MyMyy As Double, MyVyy As Double, MyVxx As Double, MyP As Double, MyW As Double, MyB As Double, ByRef RES As SteelConnectionResults)
            Dim MyTweld As Double
            Dim Text As String
            Dim T1 As String
            Dim T2 As String
            Text = ""

            EndPlateSizeLimits(C)

            'Determine Plate Thickness
            'Try different weld sizes until you get a plate that is bigger than 1/16" plus the weld size until failure

            'Try weld sizes from just Column web thickness to Column Flange thickness plus 3/8" 
            ''Or try welds until beam web is more or less lost
            'Start with minimum plate thickness equal to column tf plus 1/2"

            Dim MyMinPlateT As Double
            MyMinPlateT = 0.5
            Dim X As Integer
            For X = 0 To 9

                ' Weld sizes step 1/16 from 0.1875 (0.1875, 0.25, 0.3125...). The plate is held
                ' at least 1/16 thicker than the weld, so a 0.5 weld needs 0.5625.
                MyTweld = 0.1875 + 0.0625 * X
                If MyMinPlateT < MyTweld + 0.0625 Then
                    MyMinPlateT = MyTweld + 0.0625
                End If

                'Determine if welds are adequate within this thickness
                CheckEndPlateWeldASD(C, MyMxx, MyMyy, MyVyy, MyVxx, MyP, MyW, MyB, MyMinPlateT, MyTweld, RES)
                If C.BasePlate.WeldsOK = True Then
                    C.BasePlate.WeldSize = MyTweld
                    T1 = "NOTE: AutoDesign End Plate Welds Adequate. Current End Plate Weld Size=" & Math.Round(C.BasePlate.WeldSize, 3) & " in."
                    T1 = T1 & vbNewLine

                    ' Setting X past the upper bound ends the loop at the next Next. This is the
                    ' only early exit, and it keeps the first passing weld.
                    X = 10
                Else
                    T1 = "WARNING: AutoDesign End Plate Welds Not Successful. Current End Plate Weld Size=" & Math.Round(C.BasePlate.WeldSize, 3) & " in."
                    T1 = T1 & vbNewLine
                    T2 = "WARNING: AutoDesign End Plate Design Failed because Plate Welds Are Not Adequate."
                    T2 = T2 & vbNewLine
                End If
            Next
            ' If no weld size passes, the plate thickness is left at its previous value.
            If C.BasePlate.WeldsOK = True Then
                C.BasePlate.T = MyMinPlateT

                'Determine if Plates are adequate for thickness determined by increasing loop
                For X = 0 To 30
                    ' Thickness starts 1/16 above MyMinPlateT and can grow by up to 31 steps. From
                    ' 0.5 that is 0.5625 through 2.4375.
                    C.BasePlate.T = C.BasePlate.T + 0.0625
                    CheckEndPlateWeldASD(C, MyMxx, MyMyy, MyVyy, MyVxx, MyP, MyW, MyB, C.BasePlate.T, C.BasePlate.WeldSize, RES)

                    ' OK requires both the weld and the plate-stress checks. If no step passes, T
                    ' stays at the last value tried.
                    If C.BasePlate.OK = True Then
                        T2 = "WARNING: AutoDesign End Plate Thickness Adequate. Current End Plate Thickness=" & Math.Round(C.BasePlate.T, 3) & " in."
                        X = 31
                    Else
                        T2 = "WARNING: AutoDesign End Plate Thickness Not Successful. Current End Plate Thickness=" & Math.Round(C.BasePlate.T, 3) & " in."
                    End If
                Next X
            End If

            ' T1 reports only the last weld attempt.
            Text = Text & T1 & T2

            Text = Text & "NOTE: End Plate Size: W=" & Math.Round(C.BasePlate.W, 2) & " in x B= " & Math.Round(C.BasePlate.B, 2) & " in x T= " & Math.Round(C.BasePlate.T, 4) & " in."

            RES.TextWarnings.Add(Text)

        End Sub

        ''' <summary>
        ''' Same search as the ASD routine. IsASD is passed through to switch the resistance
        ''' factors.
        ''' </summary>
        Sub AutoDesignWeldedEndPlateLRFD(ByRef C As SteelConnection, MyMxx As Double, MyMyy As Double, MyVyy As Double, MyVxx As Double, MyP As Double, MyW As Double, MyB As Double, ByRef RES As SteelConnectionResults, ByRef IsASD As Boolean)
            Dim MyTweld As Double
            Dim Text As String
            Dim T1 As String
            Dim T2 As String
            Text = ""
            T1 = ""
            T2 = ""
            EndPlateSizeLimits(C)

            'Determine Plate Thickness
            'Try different weld sizes until you get a plate that is bigger than 1/16" plus the weld size until failure

            'Try weld sizes from just Column web thickness to Column Flange thickness plus 3/8" 
            ''Or try welds until beam web is more or less lost
            'Start with minimum plate thickness equal to column tf plus 1/2"

            Dim MyMinPlateT As Double
            MyMinPlateT = 0.5
            Dim X As Integer
            For X = 0 To 9

                MyTweld = 0.1875 + 0.0625 * X
                If MyMinPlateT < MyTweld + 0.0625 Then
                    MyMinPlateT = MyTweld + 0.0625
                End If

                'Determine if welds are adequate within this thickness
                CheckEndPlateWeldLRFD(C, MyMxx, MyMyy, MyVyy, MyVxx, MyP, MyW, MyB, MyMinPlateT, MyTweld, RES, IsASD)
                If C.BasePlate.WeldsOK = True Then
                    C.BasePlate.WeldSize = MyTweld
                    T1 = "NOTE: AutoDesign End Plate Welds Adequate. Current End Plate Weld Size=" & Math.Round(C.BasePlate.WeldSize, 3) & " in."

                    X = 10
                Else
                    T1 = "WARNING: AutoDesign End Plate Welds Not Successful. Current End Plate Weld Size=" & Math.Round(C.BasePlate.WeldSize, 3) & " in."
                    T2 = "WARNING: AutoDesign End Plate Design Failed because Plate Welds Are Not Adequate."
                End If
            Next
            If C.BasePlate.WeldsOK = True Then
                C.BasePlate.T = MyMinPlateT

                'Determine if Plates are adequate for thickness determined by increasing loop
                For X = 0 To 30
                    C.BasePlate.T = C.BasePlate.T + 0.0625
                    CheckEndPlateWeldLRFD(C, MyMxx, MyMyy, MyVyy, MyVxx, MyP, MyW, MyB, C.BasePlate.T, C.BasePlate.WeldSize, RES, IsASD)

                    If C.BasePlate.OK = True Then
                        T2 = "WARNING: AutoDesign End Plate Thickness Adequate. Current End Plate Thickness=" & Math.Round(C.BasePlate.T, 3) & " in."
                        X = 31
                    Else
                        T2 = "WARNING: AutoDesign End Plate Thickness Not Successful. Current End Plate Thickness=" & Math.Round(C.BasePlate.T, 3) & " in."
                        T2 = T2 & vbNewLine
                    End If
                Next X
            End If

            Text = Text & T1 & T2

            Text = Text & "NOTE: End Plate Size: W=" & Math.Round(C.BasePlate.W, 2) & " in x B= " & Math.Round(C.BasePlate.B, 2) & " in x T= " & Math.Round(C.BasePlate.T, 4) & " in."

            RES.TextWarnings.Add(Text)

        End Sub
        ''' <summary>
        ''' W and B are only ever increased, never reduced. D=8 at zero angle gives at least 10 in.,
        ''' 1 in. each side.
        ''' </summary>
        Sub EndPlateSizeLimits(ByRef C As SteelConnection)
            Dim MyBlimit As Double
            Dim MyWlimit As Double
            Dim StrutD As Double
            'Limit the maximum size of the end plate based on strut size with land area min in both xx and yy direction
            ''Determine Maximum Limits in xx and yy directions

            Dim StrutBf As Double
            StrutBf = C.Strut.bf
            StrutD = C.Strut.D

            ' Types 1 and 5 use D in both directions.
            If C.Strut.Type = 1 Or C.Strut.Type = 5 Then
                StrutBf = StrutD
            End If

            Select Case (C.StrutAlignment)
                Case 1
                    'Compare dimension along Direction yy  with StrutD projected along direction yy
                    MyBlimit = StrutD / (Cos(-C.UseStrutAngleAA * C.StrutAngleAA * PI / 180))
                    MyWlimit = StrutBf / (Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180))
                Case 2
                    'Compare dimension along Direction xx with StrutD projected along direction xx
                    MyBlimit = StrutBf / (Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180))
                    MyWlimit = StrutD / (Cos(-(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180))

            End Select


            'Make sure that the plate dimensions are greater than 1" in every direction beyond the member
            If C.BasePlate.W < MyBlimit + 2 Then
                C.BasePlate.W = MyBlimit + 2
            End If

            If C.BasePlate.B < MyWlimit + 2 Then
                C.BasePlate.B = MyWlimit + 2
            End If

            C.BasePlate.W = Math.Round(C.BasePlate.W, 2)
            C.BasePlate.B = Math.Round(C.BasePlate.B, 2)
        End Sub
        ''' <summary>
        ''' Each call resets OK, sets WeldsOK and OK again, and overwrites the BasePlateRes values.
        ''' It also appends warnings, so every trial in an auto-design loop leaves its own lines in
        ''' RES.TextWarnings.
        ''' </summary>
        Sub CheckEndPlateWeldASD(ByRef C As SteelConnection, MyMxx As Double, MyMyy As Double, MyVyy As Double, MyVxx As Double, MyP As Double, MyW As Double, MyB As Double, MyT As Double, MyTweld As Double, ByRef RES As SteelConnectionResults)
            Dim StrutD As Double
            Dim Pcomp As Double
            Dim fp As Double

            'Check to see if End Plate Welds are adequate
            C.BasePlate.OK = True

            Dim Sxx As Double
            Dim Syy As Double
            Dim fv As Double


            Dim BlimitWeld As Double
            Dim MyWweld As Double
            Dim SLTPFLO As Double
            Dim fbLotsPlateFlangeOnly As Double

            BlimitWeld = C.Beam.bf
            MyWweld = MyW

            ' Several beams lengthen the weld limit and remove the gaps from the width. For
            ' example, bf=6, nBeams=2, clear=1 and W=14 give BlimitWeld=12 and MyWweld=13.
            If C.UseMultipleBeams = True Then
                BlimitWeld = C.Beam.bf * C.nBeams
                MyWweld = MyW - (C.nBeams - 1) * C.ClearBetweenBeams
            End If

            'End the plate to the Beam
            'Determine Maximum Allowable Weld Stress
            Select Case (C.WeldDesignation)
                ' There is no Case Else. Any other designation leaves SLTPFLO at 0, the Min calls
                ' keep it at 0, and the ratio below divides by zero.
                Case WeldTypes.e70xx
                    SLTPFLO = 14.848
                Case WeldTypes.eQ
                    SLTPFLO = 16.96914285714286
            End Select
            ' The weld limit is capped by 0.4*Fy of both the plate and the beam. With Fy=36 the
            ' cap is 14.4, which is below 14.848, so the base metal governs.
            SLTPFLO = Math.Min(SLTPFLO, 0.4 * C.BasePlate.Fy)
            SLTPFLO = Math.Min(SLTPFLO, 0.4 * C.Beam.Fy)
            ''Stresses from weld moments
            Sxx = SxxWeldsEndPlate(MyW, MyWweld, BlimitWeld, MyTweld)
            Syy = SyyWeldsEndPlate(MyW, MyB, BlimitWeld, MyTweld)
            fbLotsPlateFlangeOnly = FBendingPlateWeld(MyMxx, MyMyy, Sxx, Syy)
            fv = FshearPlateWeld(MyVxx, MyVyy, MyW, MyB, BlimitWeld, MyTweld)
            ' Only compression (negative P) adds to the weld stress. Tension contributes nothing
            ' here.
            If MyP < 0 Then
                Pcomp = Math.Abs(MyP)
            Else
                Pcomp = 0
            End If

            ' Bending and shear combine as a vector sum, and compression adds on top. fb=8 and
            ' fv=6 give 10 plus Pcomp.
            fp = (fbLotsPlateFlangeOnly ^ 2 + fv ^ 2) ^ 0.5 + Pcomp

            If fp > SLTPFLO Then
                C.BasePlate.WeldsOK = False
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate Welds (" & Math.Round(MyTweld, 3) & " in) are not adequate. Weld Stress Ratio = " & Math.Round(fp / SLTPFLO, 3))
            Else
                C.BasePlate.WeldsOK = True
                RES.TextWarnings.Add("NOTE: End Plate Welds (" & Math.Round(MyTweld, 3) & " in)are adequate. Weld Stress Ratio = " & Math.Round(fp / SLTPFLO, 3))
            End If

            RES.BasePlateRes.WeldStress = fp
            RES.BasePlateRes.WeldsStressMax = SLTPFLO
            RES.BasePlateRes.WeldStressRatio = fp / SLTPFLO

            'Check that the material thickness is adequate to dev the full strength of the connection
            Dim fb As Double
            fb = 0.75 * C.BasePlate.Fy

            Dim fbLotsPlate As Double

            fbLotsPlate = StressinBasePlateWeld(C, MyB, MyW, MyT, fp, MyTweld, BlimitWeld)

            RES.BasePlateRes.BendingStress = fbLotsPlate
            RES.BasePlateRes.BendingStressMax = fb

            If fbLotsPlate > fb Then
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate Stress is Excessive. Increase Plate Thickness. Current Plate Stress= " & Math.Round(fbLotsPlate, 2) & " ksi > Allowable Stress=" & Math.Round(fb, 2) & " ksi.")
            Else
                ' The plate passes only when the welds also passed in this same call, so OK
                ' implies WeldsOK.
                If C.BasePlate.WeldsOK = True Then
                    C.BasePlate.OK = True
                    RES.TextWarnings.Add("Note: End Plate Design Adequate. Plate Thickness= " & MyT & " in. Current Plate Stress= " & Math.Round(fbLotsPlate, 2) & " ksi < Allowable Stress=" & Math.Round(fb, 2) & " ksi.")
                Else
                    C.BasePlate.OK = False
                    RES.TextWarnings.Add("WARNING: End Plate Design Inadequate Because of Welds. Current Plate Stress= " & Math.Round(fbLotsPlate, 2) & " ksi > Allowable Stress=" & Math.Round(fb, 2) & " ksi.")
                End If
            End If

        End Sub
        ''' <summary>
        ''' Weld and base-metal strengths are scaled by 0.6, or by 0.4 when IsASD is set. For E70xx,
        ''' 70*0.707*0.6=29.7 ksi, and plate Fy=36 caps it at 21.6.
        ''' </summary>
        Sub CheckEndPlateWeldLRFD(ByRef C As SteelConnection, MyMxx As Double, MyMyy As Double, MyVyy As Double, MyVxx As Double, MyP As Double, MyW As Double, MyB As Double, MyT As Double, MyTweld As Double, ByRef RES As SteelConnectionResults, ByRef IsASD As Boolean)
            Dim StrutD As Double
            Dim Pcomp As Double
            Dim fp As Double

            'Check to see if End Plate Welds are adequate
            Dim Sxx As Double
            Dim Syy As Double
            Dim fv As Double

            ''LRFD Factors
            Dim MYFRresistance As Double
            Dim MyFYresistance As Double
            MYFRresistance = 0.6
            MyFYresistance = 0.6
            If IsASD = True Then
                MYFRresistance = 0.4
                MyFYresistance = 0.4
            End If

            C.BasePlate.OK = True

            Dim BlimitWeld As Double
            Dim MyWweld As Double
            Dim MyFRu As Double
            Dim fbLotsPlateFlangeOnly As Double

            'Beam load is given by the user
            'Strut load is also given by the used
            'determine if the connection is adequate

            'Check that the welds are adequate

            BlimitWeld = C.Beam.bf
            ' Under the multiple-beam rule the weld width starts from B here, while the ASD check
            ' starts from W.
            MyWweld = MyB

            If C.UseMultipleBeams = True Then
                BlimitWeld = C.Beam.bf * C.nBeams
                MyWweld = MyB - (C.nBeams - 1) * C.ClearBetweenBeams
            End If

            'End the plate to the Beam
            Select Case (C.WeldDesignation)
                Case WeldTypes.e70xx
                    MyFRu = 70 * 0.707 * MyFYresistance
                Case WeldTypes.eQ
                    MyFRu = 80.0 * 0.707 * MyFYresistance
            End Select
            MyFRu = Math.Min(MyFRu, MYFRresistance * C.BasePlate.Fy)
            MyFRu = Math.Min(MyFRu, MYFRresistance * C.Beam.Fy)
            ''Stresses from weld moments
            Sxx = SxxWeldsEndPlate(MyW, MyWweld, BlimitWeld, MyTweld)
            Syy = SyyWeldsEndPlate(MyW, MyB, BlimitWeld, MyTweld)
            fbLotsPlateFlangeOnly = FBendingPlateWeld(MyMxx, MyMyy, Sxx, Syy)
            fv = FshearPlateWeld(MyVxx, MyVyy, MyW, MyB, BlimitWeld, MyTweld)
            If MyP < 0 Then
                Pcomp = Math.Abs(MyP)
            Else
                Pcomp = 0
            End If

            fp = (fbLotsPlateFlangeOnly ^ 2 + fv ^ 2) ^ 0.5 + Pcomp

            If fp > MyFRu Then
                C.BasePlate.WeldsOK = False
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate Welds (" & Math.Round(MyTweld, 3) & " in) are not adequate. Weld Stress Ratio = " & Math.Round(fp / MyFRu, 3))
            Else
                C.BasePlate.WeldsOK = True
                RES.TextWarnings.Add("NOTE: End Plate Welds (" & Math.Round(MyTweld, 3) & " in)are adequate. Weld Stress Ratio = " & Math.Round(fp / MyFRu, 3))
            End If

            RES.BasePlateRes.WeldStress = fp
            RES.BasePlateRes.WeldsStressMax = MyFRu
            RES.BasePlateRes.WeldStressRatio = fp / MyFRu

            'Check that the material thickness is adequate to dev the full strength of the connection
            Dim fb As Double
            ' Under ASD this becomes 0.6*Fy: for Fy=36, 32.4 under LRFD and 21.6 under ASD.
            fb = 0.9 * C.BasePlate.Fy
            If IsASD = True Then
                fb = fb * (2 / 3)
            End If

            Dim fbLotsPlate As Double

            fbLotsPlate = StressinBasePlateWeld(C, MyB, MyW, MyT, fp, MyTweld, BlimitWeld)

            RES.BasePlateRes.BendingStress = fbLotsPlate
            RES.BasePlateRes.BendingStressMax = fb

            If fbLotsPlate > fb Then
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate Stress is Excessive. Increase Plate Thickness. Current Plate Stress= " & Math.Round(fbLotsPlate, 2) & " ksi > Yield Stress=" & Math.Round(fb, 2) & " ksi.")
            Else
                If C.BasePlate.WeldsOK = True Then
                    C.BasePlate.OK = True
                    RES.TextWarnings.Add("Note: End Plate Design Adequate. Plate Thickness= " & MyT & " in. Current Plate Stress= " & Math.Round(fbLotsPlate, 2) & " ksi < Yield Stress=" & Math.Round(fb, 2) & " ksi.")
                Else
                    C.BasePlate.OK = False

                    RES.TextWarnings.Add("WARNING: End Plate Design Inadequate Because of Welds. Current Plate Stress= " & Math.Round(fbLotsPlate, 2) & " ksi > Yield Stress=" & Math.Round(fb, 2) & " ksi.")
                End If
            End If

        End Sub
        ''' <summary>
        ''' Moments are multiplied by 12 so that kip-ft over in^3 gives ksi. Absolute values mean
        ''' the sign of a moment never reduces the stress. A zero section modulus gives an infinite
        ''' result.
        ''' </summary>
        Function FBendingPlateWeld(MyMxx As Double, MyMyy As Double, MySxx As Double, MySyy As Double) As Double
            'This is used to determine stresses for the stresses for both the base plate longitudinal and transverse welds

            FBendingPlateWeld = Math.Abs(MyMxx * 12) / MySxx + Math.Abs(MyMyy * 12 / MySyy)

        End Function

        ''' <summary>
        ''' MyB is ByVal, so clamping it does not change the caller. With Vx=3, Vy=4, B=6, W=10 and
        ''' a 0.25 weld, Aw=32 and the stress is 5/(32*0.25)=0.625 ksi.
        ''' </summary>
        Function FshearPlateWeld(MyVx As Double, MyVy As Double, MyW As Double, MyB As Double, MyBlimit As Double, MyTweld As Double) As Double
            'This is used to determine stresses for the stresses for both the base plate longitudinal and transverse welds

            Dim Aw As Double

            MyB = Math.Min(MyB, MyBlimit)
            Aw = (MyB + MyW) * 2.0
            FshearPlateWeld = (MyVx ^ 2 + MyVy ^ 2) ^ 0.5 / (Aw * MyTweld)

        End Function

        ''' <summary>
        ''' Two welds of length W are bent about their own axis, plus two lines at W/2, divided by
        ''' W/2. W=10 with a 0.25 weld gives about 33.3 in^3.
        ''' </summary>
        Function SxxWeldsEndPlate(MyW As Double, MyB As Double, MyBlimit As Double, MyTweld As Double) As Double

            Dim Sxx As Double

            MyB = Math.Min(MyB, MyBlimit)
            Sxx = ((1 / 12 * MyTweld * MyW ^ 3) * 2 + (1 / 12 * MyW * MyTweld ^ 3 + (MyW / 2) ^ 2 * MyW * MyTweld) * 2) / (MyW / 2)

            SxxWeldsEndPlate = Sxx

        End Function

        Function SyyWeldsEndPlate(MyW As Double, MyB As Double, MyBlimit As Double, MyTweld As Double) As Double

            Dim Syy As Double

            ' W=10, B=6 with a 0.25 weld gives about 54.0/3=18.0 in^3.
            Syy = (2 * (1 / 12 * MyTweld * MyB ^ 3) + (1 / 12 * MyW * MyTweld ^ 3 + MyW * MyTweld * (MyB / 2) ^ 2) * 2) / (MyB / 2)

            SyyWeldsEndPlate = Syy

        End Function

        ''' <summary>
        ''' Plate bending stress from the weld force cantilevered over L1 and L2, times 1.2. The
        ''' projections come from the beam depth and flange width, not from the strut.
        ''' </summary>
        Function StressinBasePlateWeld(ByRef C As SteelConnection, MyB As Double, MyW As Double, MyT As Double, MyS1 As Double, MyTweld As Double, MyBlimit As Double) As Double
            'Basemetal Stresses in the Base Plate Weld for Strength Design
            Dim S0 As Double
            Dim S1 As Double
            Dim SigmaX As Double
            Dim SigmaY As Double

            Dim CFS As Double


            'Use Projections of Column along Direction xx and yy
            Dim MyStrutD As Double
            Dim MyStrutBf As Double '(column longitudinal direction)

            MyStrutD = C.Beam.D / Cos(-C.UseStrutAngleAA * C.StrutAngleAA * PI / 180)
            MyStrutBf = C.Beam.bf / Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)


            'Use MyStrutD instead as it includes total width of multiple beams
            If C.UseMultipleBeams = True Then
                ' Multiple beams widen the depth by the count plus the gaps. D=10, nBeams=2 and
                ' clear=1 give 21.
                MyStrutD = MyStrutD * C.nBeams + C.ClearBetweenBeams * (C.nBeams - 1)

            End If

            Dim L1 As Double
            Dim L2 As Double

            CFS = 1.2

            ' When B exceeds the limit, alignment 1 takes L2 as 0.1 of the limit. Alignment 2
            ' takes absolute values so the lengths cannot be negative before the floor.
            If MyB <= MyBlimit Then
                'Calculations Based on Plate BxW 
                ' NOTE: TYPE 1 a IS CONTROLING



                '' Scenario 2A.(Checked for Type 1 ) 1P=1A+2L
                Select Case C.StrutAlignment
                    Case 1
                        'L=(W-A)/2
                        L1 = (MyW - MyStrutD) / 2.0
                        'L=(B-0.8Bl)/2
                        L2 = (MyB - 0.8 * MyStrutBf) / 2.0
                    Case 2
                        'L=(B-A)/2
                        L1 = (MyB - MyStrutD) / 2.0
                        'L=(W-0.8Bl)/2
                        L2 = (MyW - 0.8 * MyStrutBf) / 2.0
                End Select

            Else

                'Calculation Based on A and  0.1*CFS_Blimit
                Select Case C.StrutAlignment
                    Case 1
                        'L=(W-A)/2
                        L1 = (MyW - MyStrutD) / 2.0

                        'L=0.1*Blimit
                        L2 = 0.1 * MyBlimit
                    Case 2
                        'L=(Blimit-A)/2
                        L1 = Math.Abs(MyBlimit - MyStrutD) / 2.0

                        'L=(W-0.8Bf)/2
                        L2 = Math.Abs(MyW - 0.8 * MyStrutBf) / 2.0
                End Select
            End If

            ' The 0.5 floor keeps both section moduli above zero. It also covers a plate narrower
            ' than the projected member, where L1 or L2 would otherwise come out negative.
            If L1 < 0.5 Then
                L1 = 0.5
            End If


            If L2 < 0.5 Then
                L2 = 0.5
            End If

            ' S0 and S1 use the same expression, 1.5*fp*tweld*L1*L2. With fp=10, tweld=0.25, L1=2
            ' and L2=1, each is 7.5.
            S0 = MyS1 * MyTweld * L1 * L2 + MyS1 * MyTweld * L1 * L2 / 2.0 '(Tension Stress at Plate-Strut Interface is Constant)

            S1 = MyS1 * MyTweld * L1 * L2 + MyS1 * MyTweld * L1 * L2 / 2.0 '(Tension Stress at Plate-Column Flange Interface is Linear)

            ' Each moment is divided by the plate section modulus T^2*L/6. With T=0.75 and the
            ' numbers above, SigmaX=7.5/(0.5625*1/6)=80 and SigmaY=40. The combined value is
            ' sqrt(80^2+40^2)*1.2, about 107.3.
            SigmaX = S0 / (MyT ^ 2 * L2 / 6.0) 'x direction  is parallel to the strut axis (length-wise direction) 
            SigmaY = S1 / (MyT ^ 2 * L1 / 6.0)  'y direction  is parallel to the flanges of the beam)

            StressinBasePlateWeld = (SigmaX ^ 2 + SigmaY ^ 2) ^ 0.5 * CFS


        End Function

        ''' <summary>
        ''' Alignment 1: projected flange thickness plus 2T. tf=0.5 and T=0.75 give 2.0. Alignment
        ''' 2: a third of the projected flange width plus T. Any other alignment or connection
        ''' returns 0.
        ''' </summary>
        Function NbearBasePlate(ByRef C As SteelConnection, MyT As Double) As Double
            'Depending on the connection type Nbear changes drastically 
            'For All-Around a Small Gamma is Usually Assigned( 2-3 degrees)


            If C.StrutAlignment = 1 Then
                Select Case C.BasePlate.Connection
                    Case 1
                        '2 Welds
                        NbearBasePlate = C.Beam.tf / (Cos(-(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180))

                        NbearBasePlate = NbearBasePlate + 2 * MyT
                    Case 2
                        '4 Welds
                        NbearBasePlate = C.Beam.tf / (Cos(-(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180))
                        NbearBasePlate = NbearBasePlate + 2 * MyT
                    Case 3
                        '8 Welds
                        NbearBasePlate = C.Beam.tf / (Cos(-C.UseStrutAngleAA * C.StrutAngleAA * PI / 180))

                        NbearBasePlate = NbearBasePlate + 2 * MyT
                End Select
            End If


            If C.StrutAlignment = 2 Then
                Select Case C.BasePlate.Connection
                    Case 1
                        '2 Welds
                        NbearBasePlate = C.Beam.bf / (3 * Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180))
                        NbearBasePlate = NbearBasePlate + 1 * MyT

                    Case 2
                        '4 Welds
                        NbearBasePlate = C.Beam.bf / (3 * Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180))
                        NbearBasePlate = NbearBasePlate + 1 * MyT

                    Case 3
                        '8 Welds
                        NbearBasePlate = C.Beam.bf / (3 * Cos(-(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180))
                        NbearBasePlate = NbearBasePlate + 1 * MyT
                End Select
            End If


        End Function
        ''' <summary>
        ''' Bolts are tried from 0.625 to 1.5 in. in 1/8 steps at T=0.5. Thickness is then tried
        ''' from 0.5 to 2.5 in. in 1/4 steps. If no bolt passes, MyBoltD stays at 1.5.
        ''' </summary>
        Sub AutoDesign4TensionBasePlateBoltsASD(ByRef C As SteelConnection, MyBoltType As Integer, MyWBoff As Double, MyBBoff As Double, MyW As Double, MyB As Double, MyPlateFy As Double, MyBlimit As Double,
                                               MyD1 As Double, MyTf1 As Double, MyBf1 As Double, MyTw1 As Double, MyTweld As Double,
                                               MyMxx As Double, MyMyy As Double, MyVxx As Double, MyVyy As Double, MyP As Double, ByRef RES As SteelConnectionResults)

            'Provides assistance in selecting plate and bolt sizes to reduce plate and bolt stresses so that they are not more than 3/4 Fy

            Dim MyBoltD As Double
            Dim MyT As Double
            Dim x As Integer
            Dim Text As String
            Dim T2 As String
            Dim T3 As String

            Text = ""
            T2 = ""
            T3 = ""
            Dim BoltType As String
            BoltType = ""

            Dim x1 As Double
            Dim T5 As String
            Select Case MyBoltType
                Case 1
                    BoltType = "A325X"
                Case 2
                    BoltType = "A490X"
                Case 3
                    BoltType = "A325N"
                Case 4
                    BoltType = "A490N"
            End Select

            ''MyT Starting
            'Start with the smallest plate thickness equal to Connection Flange Thickness
            ''Bolt Size Loop Trimming for ASD Design

            MyT = 0.5
            For x = 0 To 7
                MyBoltD = 0.625 + x * 0.125
                'Check for Adequacy
                Check4TensionBasePlateBoltsASD(C, MyBoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, MyT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                If C.BasePlate.OK = True Then
                    T2 = "NOTE: Autodesign for Base Plate Bolts converged. Bolts " & BoltType & ",Diameter= " & MyBoltD & " in. "
                    T2 = T2 & vbNewLine
                    x = 8
                Else
                    T2 = "WARNING: Autodesign for Baseplate Bolts did not find solution because allowable bolt stresses are exceeded. Bolts " & BoltType & ",Diameter= " & MyBoltD & " in. "
                    T2 = T2 & vbNewLine
                End If
            Next

            ''Plate Thickness Loop Trimming for ASD Design

            For x = 0 To 8
                MyT = 0.5 + 0.25 * x
                Check4TensionBasePlateBoltsASD(C, MyBoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, MyT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                If C.BasePlate.OK = True Then
                    T3 = "NOTE: Autodesign for Baseplate Thickness Converged. Plate Thickness=" & MyT & " in."
                    T3 = T3 & vbNewLine
                    x = 9
                Else
                    T3 = "WARNING: Autodesign for Baseplate Thickness did not find solution because allowable plate stresses are exceeded. Plate Thickness=" & MyT & " in."
                    T3 = T3 & vbNewLine
                End If
            Next


            'Verify that the welds are sufficient to develop the strut yield strength
            x1 = 0.6 * C.Strut.Fy * MyTw1 / (2.0 * RES.WeldStrength.faWelds)
            x1 = x1 / 16.0


            If C.tWelds < x1 Then
                C.tWelds = Math.Round(x1 * 16.0 + 0.5, 0) / 16.0
                ' This note is appended to BoltType, so in the report it falls between T3 and T5.
                BoltType = BoltType & "NOTE: Strut to End-Plate Weld Size Determined by 60% of Strut Web Strength : " & Math.Round(x1, 4) & " in, Selected Welds= " & C.tWelds & " in."
                BoltType = BoltType & vbNewLine
            End If

            'Check the shear stresses in the plate to see if everything is OK
            'Initialize Text

            T5 = ""

            'Increase Plate Thickness Until Base Plate is Good

            If C.BasePlate.ShearOK = False Then
                ' Continues from the last thickness with up to nine more 1/4 in. steps, at most
                ' 2.25 in. added.
                For x = 0 To 8

                    MyT = MyT + 0.25

                    Check4TensionBasePlateBoltsASD(C, MyBoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, MyT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                    If C.BasePlate.ShearOK = True Then
                        T5 = ""

                        x = 9
                    Else
                        T5 = "WARNING: End Plate Autodesign did not find a reasonable plate thickness for shear capacity."
                    End If
                Next

            End If

            ' The stored thickness and bolt are the last ones tried, whether or not they
            ' converged.
            C.BasePlate.T = MyT

            C.BasePlate.BoltD = MyBoltD


            Text = Text & T2 & T3 & BoltType & T5


            'Finally, Write Results for the application given MyT, MyBolt,MyBlimit
            RES.TextWarnings.Add(Text)
            ' This rerun puts the final sizes into RES after the summary text is added. Nbear is
            ' the flange thickness plus the plate thickness.
            Check4TensionBasePlateBoltsASD(C, MyBoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, MyT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
            RES.Nbear = MyTf1 + MyT

        End Sub



    End Class

End Module
