Imports System.Math
Imports HelixPile.MODsoils

Partial Module MOD_DeepCalculator


    ' Subroutine to calculate Peck apparent earth pressures
    ' acting on excavation support
    Public Sub Drive_Peck(ByVal MyN As Integer,
                          ByRef MyW As MOD_WallResults.WallResults,
                          ByVal MySide As Integer,  ' -1 is left, +1 is right
                          ByRef mClay As Double,
                          ByRef Use50PercentLimit As Boolean,
                          ByRef tempECHO As String,
                          ByRef MySpaceS As String,
                          ByRef UseSingleAlpha As Boolean,
                          ByRef AlphaSurDR As Double,
                          ByRef MyXML As MOD_XmlResults.MyXML_Result,
                          ByRef Soils As List(Of Soil),
                          ByRef MyI As MODprojectInfo.ProjectInformation,
                          ByRef OptSoftClayMethod As Integer)

        ' Variable list
        ' Md     = excavation depth below the retained surface
        ' MyZ    = depth below top of retained soil
        ' VOX    = effective stress at subgrade
        ' VO     = total stress increase from surface to subgrade
        ' MyBeta = pressure factor for sloped ground
        ' tempEcho1 = line for echo file

        Dim iZ As Integer

        Dim VOX As Double ' effective pressure
        ' VO is assigned a difference of total vertical stresses, subgrade minus retained surface,
        ' in each side branch.
        Dim VO As Double ' effective pressure
        ' Node index midway between retained surface and subgrade, used to trigger a sample
        ' calculation. The Integer assignment rounds half to even: surface 2 and subgrade 7 give
        ' 4.5, stored as 4; surface 2 and subgrade 9 give 5.5, stored as 6.
        Dim MyArray As Integer
        Dim D0 As Double

        Dim MyZ As Double
        Dim MyH As Double
        Dim MyE As Double

        Dim MyDummy As Double
        Dim MyDummyGammaZ As Double
        Dim Md As Double

        ' Stays 1 when the single angle is zero, or when the integrated Rankine force is not
        ' positive.
        Dim MyBeta As Double = 1

        Dim MyLastLayer As Integer = -1
        Dim tempEcho1 As String

        tempECHO = tempECHO + MySpaceS & "* Peck pressures: 1st calculate active pressures " + vbCrLf

        ' Active pressures are run before the wedge and Rankine integrations and the Peck loop
        ' below.
        Drive_Ka(MyN, MyW, MySide)

        If UseSingleAlpha And AlphaSurDR <> 0 Then
            ' Sin takes radians, so AlphaSurDR is in radians. For example, an angle of 0.5236
            ' gives sin = 0.5 and a factor of 1.5.
            MyBeta = 1 + Sin(AlphaSurDR)
        End If

        Dim MyFullActiveForce As Double
        Dim mySimpleAngleForce As Double
        ' Both integrations run from node 0, the top of the wall, down to the subgrade node, which
        ' is what the report note states.
        Dim MyLayerLast As Integer = MyW.RES.iExc(MyN)

        If Not UseSingleAlpha Then

            MyFullActiveForce = Integrate_ActivePressures(MyW, MyN, 0,
                                                          MyLayerLast,
                                                          MySide)
            mySimpleAngleForce = IntegrateCalculate_ActiveRankinePressures(MyW,
                                                     MyN, 0, MyLayerLast, MySide)
            If mySimpleAngleForce > 0 Then
                ' The ratio of wedge force to Rankine force becomes the factor; for example, 120 /
                ' 100 gives 1.2. The positive check avoids dividing by zero or by a negative
                ' force.
                MyBeta = MyFullActiveForce / mySimpleAngleForce
            End If
        End If

        ' Elevations fall as the node index rises, so this is the positive excavation height;
        ' retained surface at EL 100 and subgrade at EL 92 give Md = 8.
        Md = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(MyW.RES.iExc(MyN))
        D0 = Md * 25 / 100
        ' SECOND PEK PRESSURES CALCULATIONS  ************************************************************
        ' Update echo file
        MyXML.Add_SimpleText("Peck (1969) pressure calculations for stage: " & MyN)
        ' The factor is reported only when it differs from 1, using the wording that matches how
        ' it was obtained.
        If Not MyBeta = 1 And UseSingleAlpha Then

            Call MyXML.Add_TwoParameterAdd(
                        "Pressure factor for slopped ground m",
                        "slope", "1", "", "sin(" & GREEK_ALPHA & ")", "",
                        Math.Round(MyBeta, 3),
                        " (approximate factor)")
        ElseIf Not UseSingleAlpha And Not MyBeta = 1 Then
            Call MyXML.Add_TwoParameterFractionExtended(
                    "Approximate pressure increase factor m", "slope", "F",
                    "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "",
                    Math.Round(MyBeta, 3), " (approximation)",
                    Math.Round(MyFullActiveForce, 3), 1, 1,
                    Math.Round(mySimpleAngleForce, 3))
            Call MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")

        End If

        tempECHO = tempECHO + MySpaceS & "* Peck pressures calculatio" +
                   "ns follow " & vbCrLf

        ' Left side of the wall
        If MySide = -1 Then

            ' Both stresses are read at this stage's column, at the subgrade node and the
            ' retained-surface node.
            VOX = MyW.SvL(MyW.RES.iExc(MyN), MyN)
            VO = MyW.SvTL(MyW.RES.iExc(MyN), MyN) -
                    MyW.SvTL(MyW.RES.iSUR(MyN), MyN)
            tempECHO = tempECHO + MySpaceS & "*     Effective stress at " &
                "subgrade: gH = " & VOX & vbCrLf

            ' Set spring reactions to zero from top of wall to the retained surface
            ' --------------------------------------------------------------
            For iZ = 0 To MyW.RES.iSUR(MyN)
                ' Both spring ends are zeroed at and above the retained surface. The surface node
                ' is recomputed by the loop below and then zeroed again after it.
                MyW.SpLI(iZ).R(MyN) = 0.0
                MyW.SpLJ(iZ).R(MyN) = 0.0
            Next iZ

            MyArray = MyW.RES.iSUR(MyN) +
                (MyW.RES.iExc(MyN) - MyW.RES.iSUR(MyN)) / 2.0

            For iZ = MyW.RES.iSUR(MyN) To MyW.RES.iExc(MyN)

                tempEcho1 = ""
                ' Depth of the node below the retained surface; surface EL 100 and node EL 96 give
                ' 4.
                MyZ = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(iZ)
                ' Reassigned on every node, so each Ppeck call starts from the excavation height
                ' and zero.
                MyH = Md
                MyE = 0.0

                ' Call without the report flag. Whatever it leaves in tempEcho1 reaches the echo
                ' only if a sample is due at this node; otherwise it is cleared unused.
                MyDummy = Ppeck(MyW.SpLI(iZ), MyN, VOX, MyZ, MyH, MyE, mClay,
                                Use50PercentLimit, tempEcho1,
                                MySpaceS & vbTab, MyBeta, AlphaSurDR,
                                False, MyXML, MyI, VO, OptSoftClayMethod)
                MyW.SpLI(iZ).R(MyN) = MyDummy

                ' Sample calculation on a change of layer, at subgrade and at mid depth
                ' ----------------------------------------------------------------
                If MyLastLayer <> MyW.SpLI(iZ).SoilIndex(MyN) Or
                       iZ = MyW.RES.iExc(MyN) Or iZ = MyArray Then

                    tempECHO = tempECHO + MySpaceS & "* Sample calculation " +
                               "at EL: " & Math.Round(MyW.RES.EL(iZ), 3) & vbCrLf
                    tempECHO = tempECHO + tempEcho1

                    MyLastLayer = MyW.SpLI(iZ).SoilIndex(MyN)

                    MyXML.Add_SimpleText("Sample calculation at El. " &
                        Math.Round(MyW.RES.EL(iZ), 3) & MyI.UnitS &
                        ", soil type: " & Soils(MyW.SpLI(iZ).SoilIndex(MyN)).
                        Name)
                    ' Repeats the calculation with the flag True after the heading, so the report
                    ' detail follows it; the returned value is discarded.
                    Ppeck(MyW.SpLI(iZ), MyN, VOX, MyZ, MyH, MyE, mClay,
                                    Use50PercentLimit, tempEcho1,
                                    MySpaceS & vbTab, MyBeta, AlphaSurDR,
                                    True, MyXML, MyI, VO, OptSoftClayMethod)

                End If
                tempEcho1 = ""

                ' Springs at the J end are calculated only above the subgrade
                If iZ < MyW.RES.iExc(MyN) Then

                    ' The J end at the subgrade node is not computed here, and the loop further
                    ' down copies J values only for nodes strictly below subgrade.
                    MyDummy = Ppeck(MyW.SpLJ(iZ), MyN, VOX, MyZ, MyH, MyE,
                                mClay, Use50PercentLimit, tempEcho1,
                            MySpaceS & vbTab, MyBeta, AlphaSurDR, False, MyXML,
                           MyI, VO, OptSoftClayMethod)
                    MyW.SpLJ(iZ).R(MyN) = MyDummy

                    ' J-end samples are triggered only by a soil change, not by the mid-depth or
                    ' subgrade conditions.
                    If MyLastLayer <> MyW.SpLJ(iZ).SoilIndex(MyN) Then

                        tempECHO = tempECHO + MySpaceS & "* Sample " +
                                   "calculation at EL: " & Math.Round(MyW.RES.
                            EL(iZ), 3) & vbCrLf
                        tempECHO = tempECHO + tempEcho1

                        MyLastLayer = MyW.SpLJ(iZ).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Sample calculation at El. " &
                            Math.Round(MyW.RES.EL(iZ), 3) & MyI.UnitS &
                            ", soil type: " & Soils(MyW.SpLJ(iZ).SoilIndex(MyN)).
                            Name)
                        Ppeck(MyW.SpLJ(iZ), MyN, VOX, MyZ, MyH, MyE,
                                    mClay, Use50PercentLimit, tempEcho1,
                                MySpaceS & vbTab, MyBeta, AlphaSurDR, True, MyXML,
                               MyI, VO, OptSoftClayMethod)

                    End If
                End If
                tempEcho1 = ""

            Next iZ

            ' Add minimum spring stiffness
            Dim IActa As Integer
            IActa = MyW.RES.iSUR(MyN)

            ' Get spring stiffness at the bottom of the excavation on the left
            ' ----------------------------------------------------------------
            MyW.SpLI(IActa).R(MyN) = 0.0 ' no pressure at top of retained soil
            ' Subgrade I-end pressure, used as the floor for every node below.
            MyDummyGammaZ = MyW.SpLI(MyW.RES.iExc(MyN)).R(MyN)

            ' Skipped when subgrade is at the last node Nd, which leaves nothing below to floor.
            If MyW.RES.iExc(MyN) < MyW.Nd() Then
                For iZ = MyW.RES.iExc(MyN) To MyW.Nd()

                    ' Each node below subgrade keeps the larger of its stored value and the
                    ' subgrade value; with a subgrade value of 30, a stored 20 becomes 30 while a
                    ' stored 45 stays 45.
                    MyW.SpLI(iZ).R(MyN) = Max(MyDummyGammaZ, MyW.SpLI(iZ).R(MyN))
                    If iZ > MyW.RES.iExc(MyN) Then

                        MyW.SpLJ(iZ).R(MyN) = MyW.SpLI(iZ).R(MyN)

                    End If

                Next
                MyW.SpLI(MyW.RES.iExc(MyN)).R(MyN) = MyDummyGammaZ
                ' The J end of the bottom node is set to zero after the copy.
                MyW.SpLJ(MyW.Nd()).R(MyN) = 0.0
            End If
        End If

        ' Right side of the wall
        If MySide = 1 Then

            ' Mirrors the left branch using the right-side stress arrays.
            VOX = MyW.SvR(MyW.RES.iExc(MyN), MyN)
            VO = MyW.SvTR(MyW.RES.iExc(MyN), MyN) -
                    MyW.SvTR(MyW.RES.iSUR(MyN), MyN)
            tempECHO = tempECHO + MySpaceS &
                    "*     Effective stress at subgrade: gH = " & VOX & vbCrLf

            ' Set spring reactions to zero from top of wall to the retained surface
            ' --------------------------------------------------------------
            For iZ = 0 To MyW.RES.iSUR(MyN)
                ' Same zeroing as the left side, for the right springs.
                MyW.SpRI(iZ).R(MyN) = 0.0
                MyW.SpRJ(iZ).R(MyN) = 0.0
            Next iZ

            MyArray = MyW.RES.iSUR(MyN) +
                (MyW.RES.iExc(MyN) - MyW.RES.iSUR(MyN)) / 2.0

            For iZ = MyW.RES.iSUR(MyN) To MyW.RES.iExc(MyN)

                MyZ = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(iZ)
                tempEcho1 = ""
                MyH = Md
                MyE = 0.0
                ' The non-reporting result is stored directly; its echo text is kept only if the
                ' sample test below passes.
                MyW.SpRI(iZ).R(MyN) = Ppeck(MyW.SpRI(iZ), MyN, VOX, MyZ, MyH, MyE,
                                             mClay, Use50PercentLimit, tempEcho1,
                                             MySpaceS & vbTab, MyBeta,
                                             AlphaSurDR, False, MyXML, MyI, VO, OptSoftClayMethod)


                ' Sample calculation on a change of layer, at subgrade and at mid depth
                ' -------------------------------------------------------------------
                If MyLastLayer <> MyW.SpRI(iZ).SoilIndex(MyN) Or
                        iZ = MyW.RES.iExc(MyN) Or iZ = MyArray Then

                    tempECHO = tempECHO + MySpaceS & "* Sample calculat" +
                                "ion at EL: " & Math.Round(MyW.RES.EL(iZ), 3) & vbCrLf
                    tempECHO = tempECHO + tempEcho1
                    MyLastLayer = MyW.SpRI(iZ).SoilIndex(MyN)

                    MyXML.Add_SimpleText("Sample calculation at El. " &
                        Math.Round(MyW.RES.EL(iZ), 3) & MyI.UnitS &
                        ", soil type: " & Soils(MyW.SpRI(iZ).SoilIndex(MyN)).
                        Name)
                    ' Report pass with the flag True; the returned value is discarded.
                    Ppeck(MyW.SpRI(iZ), MyN, VOX, MyZ, MyH, MyE, mClay,
                                    Use50PercentLimit, tempEcho1,
                                    MySpaceS & vbTab, MyBeta, AlphaSurDR, True,
                               MyXML, MyI, VO, OptSoftClayMethod)

                End If
                tempEcho1 = ""

                ' Springs at the J end are calculated only above the subgrade
                If iZ < MyW.RES.iExc(MyN) Then


                    ' J ends are computed above subgrade only, mirroring the left side.
                    MyW.SpRJ(iZ).R(MyN) = Ppeck(MyW.SpRJ(iZ), MyN, VOX, MyZ, MyH, MyE,
                                                 mClay, Use50PercentLimit,
                                                 tempEcho1, MySpaceS & vbTab, MyBeta,
                                                 AlphaSurDR, False, MyXML, MyI,
                                                 VO, OptSoftClayMethod)

                    ' As on the left, J samples occur only on a soil change.
                    If MyLastLayer <> MyW.SpRJ(iZ).SoilIndex(MyN) Then

                        tempECHO = tempECHO + MySpaceS & "* Sample calcul" +
                               "ation at EL: " & Math.Round(MyW.RES.EL(iZ), 3) &
                               vbCrLf
                        tempECHO = tempECHO + tempEcho1

                        MyLastLayer = MyW.SpRJ(iZ).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Sample calculation at El. " &
                            Math.Round(MyW.RES.EL(iZ), 3) & MyI.UnitS &
                            ", soil type: " & Soils(MyW.SpRJ(iZ).SoilIndex(MyN)).
                            Name)
                        Ppeck(MyW.SpRJ(iZ), MyN, VOX, MyZ, MyH, MyE,
                                        mClay, Use50PercentLimit, tempEcho1,
                                        MySpaceS & vbTab, MyBeta, AlphaSurDR, True,
                                   MyXML, MyI, VO, OptSoftClayMethod)
                    End If
                    tempEcho1 = ""
                End If
            Next iZ

            ' Add minimum spring stiffness
            Dim IActa As Integer
            IActa = MyW.RES.iSUR(MyN)
            ' Zeroes the surface node after the loop, as on the left.
            MyW.SpRI(IActa).R(MyN) = 0.0 ' no pressure at top of retained soil
            ' Subgrade right I-end value, used as the floor below subgrade.
            MyDummyGammaZ = MyW.SpRI(MyW.RES.iExc(MyN)).R(MyN)
            If MyW.RES.iExc(MyN) < MyW.Nd() Then
                For iZ = MyW.RES.iExc(MyN) To MyW.Nd()

                    ' Raises any node below subgrade that holds less than the subgrade value up to
                    ' that value.
                    MyW.SpRI(iZ).R(MyN) = Max(MyDummyGammaZ, MyW.SpRI(iZ).R(MyN))
                    If iZ > MyW.RES.iExc(MyN) Then

                        MyW.SpRJ(iZ).R(MyN) = MyW.SpRI(iZ).R(MyN)

                    End If

                Next iZ

                MyW.SpRI(MyW.RES.iExc(MyN)).R(MyN) = MyDummyGammaZ

                ' The bottom node's J end is zeroed, matching the left side.
                MyW.SpRJ(MyW.Nd()).R(MyN) = 0.0
            End If
        End If

    End Sub

End Module
