' Replaces the active driving pressures on one side of a wall, for one stage, with a trapezoidal
' apparent-pressure diagram running from the surface node to the excavation node. Drive_Ka_Trap
' first prepares the active ordinates: an optional Ka and wall-friction recalculation, clay
' minimums and optional minimum active pressures. It then integrates those ordinates down to the
' excavation level, scales the thrust by M and solves for the peak ordinate Pbot, or takes Pbot as
' factor RM1 times the excavation height. Drive_PlaceTrapezoidalPressures then overwrites the
' per-node ordinates in MyW for stage MyN. Both methods write into the shared WallResults arrays,
' and the first appends text to tempECHO and entries to MyXML, so the order of calls in
' Drive_Ka_Trap decides what the integration sees.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports DeepExCloud
Imports MathNet.Numerics

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MySide selects the wall side: -1 works on the SpLI/SpLJ arrays and 1 on SpRI/SpRJ. Any other
    ''' value skips both the integration and the placement, which leaves Fx at zero. Hptr and HptrB
    ''' arrive as percentages of the excavation height, not as lengths.
    ''' </summary>
    Public Sub Drive_Ka_Trap(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MySide As Integer, ByVal MyMult As Double, ByVal Hptr As Double, ByVal HptrB As Double, ByVal IncludeWallFR As Boolean, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByVal SkipKaCalcs As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance, ByVal OptSetMinKa As Boolean, ByRef Soils As List(Of MODsoils.Soil))

        Dim i As Integer
        Dim Fx As Double
        Dim Hexc As Double
        Dim Htr As Double
        Dim HtrB As Double
        Dim MinOrd As Double
        Dim Pbot As Double
        'The user is assuming a trapezoidal pressure diagram by summing the active soil pressures
        'times a multiplying factor M, above the excavation level
        tempECHO += vbCrLf
        tempECHO += MySpaceS & "* User is assuming a trapezoidal pressure diagram by summing the active soil " & vbCrLf
        tempECHO += MySpaceS & "* pressures times a multiplying factor M, above the excavation level " & vbCrLf
        ' Fx accumulates twice the trapezoid-rule area, so it must start at zero; the halving
        ' happens after the loops.
        Fx = 0.0#
        With MyXML

            ' This is the mode where Pbot comes from RM1 times Hexc instead of from the thrust;
            ' the same test picks the branch further down, so the XML heading matches the
            ' calculation used.
            If MyST.Drive_KaTrap_UseHdefinition = True And MyST.Drive_PressureMethod = 3 Then
                .Add_SimpleText("User defined trapezoid earth pressures from factor x Excavation Height for stage: " & MyST.Name)
            Else
                .Add_SimpleText("Calculate trapezoidal driving earth pressures from active x factor for stage: " & MyST.Name)
                .Add_SimpleEqual("Multiplication factor for active pressures M", "a", CStr(Math.Round(MyMult, 3)), " ")
            End If

        End With
        ' When SkipKaCalcs is True, the active ordinates already held in MyW are used as they
        ' stand, and wall friction is not reapplied either.
        If SkipKaCalcs = False Then
            Drive_Ka(MyN, MyW, MySide)
            If IncludeWallFR = True Then
                Drive_ReCALC_WallFriction(MyN, MySide, MyW, MyST, tempECHO, MySpaceS, False, MyXML, Winst, Soils, DS.ProjectInfo)
            End If
        End If
        ' Clay minimums and optional minimum active pressures are applied before the integration
        ' below, so they raise the thrust that M multiplies.
        Drive_ShMIN_Clays(MyN, MyW, MySide, MyST, MyB, True, MySoils, tempUserCode, tempECHO, MySpaceS, MyXML, DS.ProjectInfo)
        If OptSetMinKa = True Then
            MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, MySide, MyST, DS, Windex, -1)
        End If

        ' Element i runs from node i to node i+1: SpLJ(i) is its top ordinate and SpLI(i+1) its
        ' bottom one, so (top + bottom) × (EL(i) − EL(i+1)) is twice its area. The sum starts at
        ' node 0, not at the surface node.
        If MySide = -1 Then
            For i = 0 To MyW.RES.iExc(MyN) - 1
                Fx = Fx + (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN)) * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))
            Next i
        End If
        If MySide = 1 Then
            For i = 0 To MyW.RES.iExc(MyN) - 1
                Fx = Fx + (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN)) * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))
            Next i
        End If
        '   Original trapezoid thrust
        MinOrd = 0.5 * Fx
        '   MultiplY Force by M
        Fx = 0.5 * Fx * MyMult
        '   Hexcavation
        Hexc = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(MyW.RES.iExc(MyN))
        '   User is assuming fraction Hptr of Hexc is Triangular portion of
        '   trapezoidal pressures at surface
        Htr = Hexc * Hptr / 100.0#
        '   User is assuming fraction HptrB of Hexc is Triangular portion of
        '   trapezoidal pressures at excavation level
        HtrB = Hexc * HptrB / 100.0#
        '   Echo to screen and File
        tempECHO += vbCrLf
        tempECHO += MySpaceS & vbTab & "* Excavation Level: Hexc = " & CStr(Math.Round(Hexc, 3)) & DS.ProjectInfo.UnitL & vbCrLf
        tempECHO += MySpaceS & vbTab & "* Multiplying Factor: M = " & CStr(Math.Round(MyMult, 3)) & vbCrLf
        tempECHO += MySpaceS & vbTab & "* User is assuming Triangular portion at top of Trapezoidal Diagram: " & "Htr.percent = " & CStr(Math.Round(Hptr, 2)) & "% x Hexcavation" & vbCrLf
        tempECHO += MySpaceS & vbTab & "* Triangular portion at top of Trapezoidal Diagram: Htr = " & CStr(Math.Round(Htr, 3)) & DS.ProjectInfo.UnitL & vbCrLf
        tempECHO += MySpaceS & vbTab & "* User is assuming Triangular portion at bottom of Trapezoidal Diagram: " & "Htr.percent = " & CStr(Math.Round(HptrB, 2)) & "% x Hexcavation" & vbCrLf
        tempECHO += MySpaceS & vbTab & "* Triangular portion at bottom of Trapezoidal Diagram: HtrB = " & CStr(Math.Round(HtrB, 3)) & DS.ProjectInfo.UnitL & vbCrLf
        ' MinOrd is the unscaled active thrust and Fx the thrust after multiplying by M; both are
        ' a force per unit length of wall.
        tempECHO += MySpaceS & vbTab & "* Active thrust: Fx.Active = " & CStr(Math.Round(MinOrd, 3)) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
        tempECHO += MySpaceS & vbTab & "* Active thrust multiplied times M: Fx = " & CStr(Math.Round(Fx, 3)) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
        '   Output results to xml file for word printing
        With MyXML

            .Add_SimpleEqual("Excavation depth H", "exc", CStr(Math.Round(Hexc, 3)), DS.ProjectInfo.UnitL)
            .Add_TwoParameterMultiply("User is assuming triangular portion at top H", "top", CStr(Math.Round(Hptr, 2)) & "%", " ", "H", "exc", CStr(Math.Round(Htr, 3)), DS.ProjectInfo.UnitL)
            .Add_TwoParameterMultiply("User is assuming triangular portion at bottom H", "bot", CStr(Math.Round(HptrB, 2)) & "%", " ", "H", "exc", CStr(Math.Round(HtrB, 3)), DS.ProjectInfo.UnitL)

        End With
        '   User may have defined Pmax as a factor of Hexc rather than a
        '   percent or active thrust at toe, so we don't want to calculate
        '   Pbot as with other two options
        If MyST.Drive_KaTrap_UseHdefinition = True And MyST.Drive_PressureMethod = 3 Then
            ' In this mode the integrated thrust and M play no part in Pbot. For example, RM1 =
            ' 0.65 and Hexc = 10 give Pbot = 6.5.
            Pbot = MyST.Drive_TwoStep_RM1 * Hexc
            tempECHO += MySpaceS & vbTab & "* Pressure ordinate defined from factor RM1 x Hexcavation = " &
                MyST.Drive_TwoStep_RM1 & " x " & CStr(Math.Round(Hexc, 3)) & "= " & CStr(Math.Round(Pbot, 3)) & DS.ProjectInfo.UnitS & vbCrLf
            '   Output to xml file for word printing
            With MyXML

                .Add_TwoParameterMultiply("Max. apparent earth pressure " & Mod_Math.GREEK_Sigma, "h.Trap", CStr(Math.Round(MyST.Drive_TwoStep_RM1, 6)), "", "H", "exc", CStr(Math.Round(Pbot, 3)), DS.ProjectInfo.UnitS)

            End With
        Else
            '   Output thrust to xml file for word printing
            With MyXML

                .Add_SimpleEqual("Active thrust to excavation level F", "x.Active", CStr(Math.Round(MinOrd, DS.ProjectInfo.RoundF)), DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL)
                .Add_TwoParameterMultiply("Total trapezoidal thrust F", "x.Trapezoid", "M", "", "F", "x.Active", CStr(Math.Round(Fx, DS.ProjectInfo.RoundF)), DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL)

            End With

            ' Pbot comes from setting the trapezoid's area equal to Fx: a full-height rectangle
            ' less half of each triangle gives Pbot × (Hexc − Htr/2 − HtrB/2) = Fx. For Fx = 100,
            ' Hexc = 10, Htr = 2 and HtrB = 2, this gives Pbot = 200 / 16 = 12.5.
            Try
                'Case of bottom trapezoid extends to Tbot, pressure at base: Pbot
                Pbot = 2.0# * Fx / (2.0# * Hexc - Htr - HtrB)
                ' Floating-point division by zero yields NaN or Infinity rather than raising an
                ' error. This check therefore turns a zero denominator, such as a zero excavation
                ' height with no triangles, into an exception.
                If Double.IsNaN(Pbot) OrElse Double.IsInfinity(Pbot) Then
                    Throw New DivideByZeroException()
                End If
                tempECHO += MySpaceS & vbTab & "* Maximum apparent pressure: Pbot = 2 Fx / (2 x Hexcavation - Htr - HtrB) =" &
                    CStr(Math.Round(Pbot, 3)) & DS.ProjectInfo.UnitS & vbCrLf
                '   Output to xml file for word printing
                With MyXML

                    .Add_TwoParameterFraction("Max. apparent earth pressure " & Mod_Math.GREEK_Sigma, "h.Trap", "2 F", "x.Trapezoid", "2 Hexc - Htop - Hbot", "", CStr(Math.Round(Pbot, 3)), DS.ProjectInfo.UnitS)

                End With
                If Htr > 0.0# Then
                    Hptr = Pbot / Htr
                End If
                If HtrB > 0.0# Then
                    HptrB = Pbot / HtrB
                End If

            Catch ex As Exception
                ' A failed Pbot returns before placement, so the side keeps the active ordinates
                ' prepared above, and no Pbot entry is added to MyXML.
                Pbot = 0.0#
                tempECHO += MySpaceS & " Pressure at Bottom of Trapezoidal Diagram: Pbot = " & CStr(Math.Round(Pbot, 3)) & vbCrLf
                Exit Sub
            End Try

        End If
        '   Calculate trapezoidal pressures
        Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, MyW.RES.iSUR(MyN), MyW.RES.iExc(MyN), Hexc, Htr, HtrB, Pbot)

    End Sub
    Public Sub Drive_PlaceTrapezoidalPressures(ByRef MyN As Integer, ByRef MySide As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef iSur As Integer, ByRef iExc As Integer, ByRef Hexc As Double, ByRef Htr As Double, ByRef HtrB As Double, ByRef Pbot As Double)
        Dim iSoil As Integer
        Dim Y As Double

        ' On the left side, every node from 0 to the surface node is cleared first, so nothing
        ' above the surface carries pressure.
        If MySide = -1 Then
            For iSoil = 0 To MyW.RES.iSUR(MyN)
                MyW.SpLI(iSoil).R(MyN) = 0.0#
                MyW.SpLJ(iSoil).R(MyN) = 0.0#
            Next
            ' With no triangular portions the diagram is a rectangle of height Pbot from the
            ' surface to the excavation.
            If Htr > 0.0# Or HtrB > 0.0# Then
                For iSoil = iSur To iExc
                    ' Y is the depth below the surface node. The top-triangle test runs first, so
                    ' where Htr + HtrB exceeds Hexc, the overlap takes the top slope. The bottom
                    ' branch reduces to Pbot × (Hexc − Y) / HtrB: with Hexc = 10 and HtrB = 2, Y =
                    ' 9 gives Pbot / 2, and the value reaches zero at the excavation node.
                    Y = MyW.RES.EL(iSur) - MyW.RES.EL(iSoil)
                    If Y <= Htr And Htr > 0.0# Then
                        'triangular portion top of trapezoid
                        MyW.SpLI(iSoil).R(MyN) = Pbot * Y / Htr
                    ElseIf Y >= Hexc - HtrB And HtrB > 0.0# Then
                        'triangular portion at bottom of trapezoid
                        MyW.SpLI(iSoil).R(MyN) = Pbot * (HtrB + (Hexc - HtrB - Y)) / HtrB
                    Else
                        'trapezoidal portion
                        MyW.SpLI(iSoil).R(MyN) = Pbot
                    End If
                    ' The excavation node's J end belongs to the element below the excavation, so
                    ' it is left to the block that follows.
                    If iSoil < iExc Then
                        MyW.SpLJ(iSoil).R(MyN) = MyW.SpLI(iSoil).R(MyN)
                    End If
                Next
                MyW.SpLI(MyW.RES.iSUR(MyN)).R(MyN) = 0.0#
            Else
                For iSoil = MyW.RES.iSUR(MyN) To iExc
                    MyW.SpLI(iSoil).R(MyN) = Pbot
                    MyW.SpLJ(iSoil).R(MyN) = MyW.SpLI(iSoil).R(MyN)
                Next
                MyW.SpLI(MyW.RES.iSUR(MyN)).R(MyN) = 0.0#

            End If
            ' Below the excavation, ordinates are raised to at least Pbot but never lowered. This
            ' runs only when at least two nodes lie below the excavation node, and the excavation
            ' node's J end is raised only when iExc > 0.
            If iExc + 1 < MyW.Nd Then
                If MyW.RES.iExc(MyN) > 0 Then
                    MyW.SpLJ(iExc).R(MyN) = Math.Max(Pbot, MyW.SpLJ(iExc).R(MyN))
                End If
                For iSoil = iExc + 1 To MyW.Nd
                    MyW.SpLI(iSoil).R(MyN) = Math.Max(Pbot, MyW.SpLI(iSoil).R(MyN))
                    MyW.SpLJ(iSoil).R(MyN) = Math.Max(Pbot, MyW.SpLJ(iSoil).R(MyN))
                Next
            End If
            ' Node Nd has no element below it, so on the left side its J end is set to zero
            ' unconditionally.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#
        End If
        If MySide = 1 Then
            For iSoil = 0 To iSur
                MyW.SpRI(iSoil).R(MyN) = 0.0#
                MyW.SpRJ(iSoil).R(MyN) = 0.0#
            Next
            If Htr > 0.0# Or HtrB > 0.0# Then
                For iSoil = iSur To iExc
                    Y = MyW.RES.EL(iSur) - MyW.RES.EL(iSoil)
                    If Y <= Htr And Htr > 0.0# Then
                        'triangular portion top of trapezoid
                        MyW.SpRI(iSoil).R(MyN) = Pbot * Y / Htr
                    ElseIf Y >= Hexc - HtrB And HtrB > 0.0# Then
                        'triangular portion at bottom of trapezoid
                        MyW.SpRI(iSoil).R(MyN) = Pbot * (HtrB + (Hexc - HtrB - Y)) / HtrB
                    Else
                        'trapezoidal portion
                        MyW.SpRI(iSoil).R(MyN) = Pbot
                    End If
                    If iSoil < iExc Then
                        MyW.SpRJ(iSoil).R(MyN) = MyW.SpRI(iSoil).R(MyN)
                    End If
                Next
                MyW.SpRI(iSur).R(MyN) = 0.0#
                If HtrB > 0.0# Then
                    MyW.SpRI(iExc).R(MyN) = 0.0#
                End If
            Else
                For iSoil = iSur To iExc
                    MyW.SpRI(iSoil).R(MyN) = Pbot
                    MyW.SpRJ(iSoil).R(MyN) = MyW.SpRI(iSoil).R(MyN)
                Next
                MyW.SpRI(iSur).R(MyN) = 0.0#

            End If
            If iExc + 1 < MyW.Nd Then
                If iExc > 0 Then
                    MyW.SpRJ(iExc).R(MyN) = Math.Max(Pbot, MyW.SpRJ(iExc).R(MyN))
                End If
                For iSoil = iExc To MyW.Nd
                    If iSoil > iExc Then
                        MyW.SpRI(iSoil).R(MyN) = Math.Max(Pbot, MyW.SpRI(iSoil).R(MyN))
                    End If
                    MyW.SpRJ(iSoil).R(MyN) = Math.Max(Pbot, MyW.SpRJ(iSoil).R(MyN))
                Next
                MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
            End If
        End If
    End Sub

End Module
