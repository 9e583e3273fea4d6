' Computes passive embedment safety factors for a wall stage and re-evaluates rotation safety
' factors across a design section. Each FS_Toe function fills per-node side-pressure arrays
' through Place_SidePres and Place_SidePresRES. It integrates them downward from the driving index
' iFXdrive to the active wall bottom into two running force totals. It divides one total, plus
' TipResFX, by the other to get FS, then scans from the excavation node for the embedment where FS
' first reaches one. Results leave through ByRef arguments (FXRdrive, FXRresist, ReqToe, tempECHO)
' and, when OptRecordXML is set, through MyXML.
Imports System.Math
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MyMath
Imports HelixPile.MSTS
Imports HelixPile.MOD_Walls
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_XmlResults

Partial Module MOD_DeepCalculator

#Region "Toe: Multi Stage: Passive calculation methods"

    ''' <summary>
    ''' Returns the passive FS at the active wall bottom, with TipResFX counted in both FS and
    ''' FXRresist. ReqToe is computed against the driving total at the active bottom, not at each
    ''' node. i_SP is not read. QL must hold at least i_Act_Bot+1 entries, because it is read up to
    ''' that index.
    ''' </summary>
    Public Function FS_Toe_MULTI_PAS_TOTAL(ByVal MyN As Integer,
                                           ByRef MyW As MOD_WallResults.WallResults,
                                           ByRef ST As Stage,
                                           ByVal DR_Side As Integer,          'side selection
                                           ByVal i_SP As Integer,             'surcharge selection
                                           ByRef QL() As Double,
                                           ByVal Elpass1 As Double,
                                           ByVal iFXdrive As Integer,         'index of driving force elevation
                                           ByRef ReqToe As Double,
                                           ByRef WaterFDR As Double,
                                           ByRef WaterFRES As Double,
                                           ByRef UseNetWaterMethodB As Boolean,
                                           ByRef FXRdrive As Double,
                                           ByRef FXRresist As Double,
                                           ByRef tempECHO As String,
                                           ByRef MySpaceS As String,
                                           ByRef OptRecordXML As Boolean,
                                           ByRef MyXML As MyXML_Result,
                                           ByRef UseTotalStressB As Boolean,
                                           ByRef TipResFX As Double,
                                           ByRef MyWi As MOD_WallResults.WallInstance,
                                           ByRef MyI As ProjectInformation) As Double

        ' Caps the pressure elevation when the wall instance overrides it, for example Elpass1 =
        ' 12 and ELpass = 10 gives EL_Max = 10. Place_SidePres and Place_SidePresRES receive this
        ' cap.
        Dim EL_Max As Double = Elpass1 : If MyWi.UseElPass = True Then EL_Max = Min(EL_Max, MyWi.ELpass)
        Dim i As Integer
        Dim i_Last As Integer = MyW.Nd
        ' Index of the node at the stage's active wall bottom; every total and the FS are read at
        ' this index.
        Dim i_Act_Bot As Integer = Find_iAtEL(MyW, ST.WallBottomActive)
        Dim PAS_W_R() As Double = New Double(i_Last) {}
        Dim PAS_W_L() As Double = New Double(i_Last) {}
        Dim PAS_RES_R() As Double = New Double(i_Last) {}
        Dim PAS_RES_L() As Double = New Double(i_Last) {}
        Dim FS As Double
        Dim PRESw_R() As Double = New Double(i_Last) {}
        Dim PRESRES_L() As Double = New Double(i_Last) {}
        Dim FQpos() As Double = New Double(i_Last) {}
        Dim FQneg() As Double = New Double(i_Last) {}

        ' Every elevation difference below, in the force sums and in ReqToe, is multiplied by the
        ' reciprocal of ReturnWallInclinedCosSine, so a return value of 1 leaves lengths
        ' unchanged.
        Dim WallCosSine As Double = 1.0 / ReturnWallInclinedCosSine(MyWi)

        tempECHO += vbCrLf + MySpaceS + "* Wall embedment factor for passive resistance for stage " & MyN & vbCrLf

        If OptRecordXML = True Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Wall embedment safety factor for passive resistance for stage: " & ST.Name)
            MyXML.Add_SimpleEqual("Calculations performed for wall spacing S", "wall", Math.Round(MyW.S, 3), MyI.UnitL)
        End If

        '1. Forces per unit area on distal and proximal side of walls
        If DR_Side = -1 Then

            'Driving pressures from left
            '_______________________________________
            Place_SidePres(MyN, MyW, PAS_W_L, PAS_W_R, EL_Max, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            ' The resisting-pressure call gets side 1 here and -1 in the other branch, always the
            ' opposite of the driving side passed to Place_SidePres in that branch.
            Place_SidePresRES(MyN, MyW, PAS_RES_L, PAS_RES_R, EL_Max, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB) ' RES water only at toe depth!

            For i = 0 To i_Act_Bot
                FQpos(i) = Max(QL(i), 0)
                FQneg(i) = Min(QL(i), 0)
            Next

            'Driving total forces (levels i_Fq1 to i)
            '__________________________________________
            'Driving Pressure Force

            For i = iFXdrive + 1 To i_Act_Bot
                ' Trapezoidal running sum of the PAS_RES pressures plus any positive QL at node i;
                ' in the FS below this total is the resisting force. Example: EL 10 to 9,
                ' PAS_RES_R(i) = 30, PAS_RES_L(i-1) = 20, WallCosSine = 1 adds (30+20)*1*1/2 = 25
                ' plus Max(QL(i),0). Indexes up to iFXdrive stay zero, so the sum starts at the
                ' driving elevation.
                PRESw_R(i) = PRESw_R(i - 1) + (PAS_RES_R(i) + PAS_RES_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Max(QL(i), 0)
            Next

            'Resisting Pressure Force
            For i = iFXdrive + 1 To i_Act_Bot
                ' Same trapezoidal sum over the PAS_W pressures plus any negative QL; this total
                ' becomes FXRdrive and the FS denominator. If iFXdrive >= i_Act_Bot, neither loop
                ' runs and both totals stay zero.
                PRESRES_L(i) = PRESRES_L(i - 1) + (PAS_W_R(i) + PAS_W_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Min(QL(i), 0)
            Next
        Else
            'Driving pressures from Right
            '_______________________________________
            Place_SidePres(MyN, MyW, PAS_W_L, PAS_W_R, EL_Max, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)       'PRESDR
            ' Apart from the side value passed here, this branch repeats the left-driving branch
            ' line for line, so a change to one formula must be made in both branches.
            Place_SidePresRES(MyN, MyW, PAS_RES_L, PAS_RES_R, EL_Max, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)   'Presconc

            For i = 0 To i_Act_Bot
                FQpos(i) = Max(QL(i), 0)
                FQneg(i) = Min(QL(i), 0)
            Next

            'Driving total forces (levels i_Fq1 to i)
            '__________________________________________
            'Driving Pressure Force

            'Driving Pressure Force
            For i = iFXdrive + 1 To i_Act_Bot
                PRESw_R(i) = PRESw_R(i - 1) + (PAS_RES_R(i) + PAS_RES_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Max(QL(i), 0)
            Next

            'Resisting Pressure Force
            For i = iFXdrive + 1 To i_Act_Bot
                PRESRES_L(i) = PRESRES_L(i - 1) + (PAS_W_R(i) + PAS_W_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Min(QL(i), 0)
            Next

        End If

        'Overall Safety Factor at active height
        '___________________________________
        Try

            ' Reset before branching so the zero-total paths leave no value from an earlier call
            ' in these ByRef outputs.
            FXRdrive = 0
            FXRresist = 0

            If PRESRES_L(i_Act_Bot) <> 0 Then
                ' Example: resisting total 300, TipResFX 50, driving total 175 gives FS = 350/175
                ' = 2.0.
                FS = (PRESw_R(i_Act_Bot) + TipResFX) / PRESRES_L(i_Act_Bot)
                FXRdrive = PRESRES_L(i_Act_Bot)
                ' In this function the reported resistance includes the tip term, matching the FS
                ' numerator.
                FXRresist = PRESw_R(i_Act_Bot) + TipResFX

                'record echo
                '_______________
                tempECHO += MySpaceS + "* Safety factor calculated at active wall bottom Elevation " & Math.Round(MyW.RES.EL(i_Act_Bot), 3) & vbCrLf
                ' The tip line is echoed only when a tip force exists, so the plain FS line alone
                ' covers the common case.
                If TipResFX <> 0 Then tempECHO += MySpaceS + "* Fres= Fres.Base + Fres.tip = " & Math.Round(FXRresist, 3) & MyI.UnitF & vbCrLf
                tempECHO += MySpaceS & "* FS.passive = Fres / FxDrive = " & Math.Round(FXRresist, 3) & "/" & Math.Round(FXRdrive, 3) & " = " & Math.Round(FS, 3) & vbCrLf

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", Math.Round(MyW.RES.EL(i_Act_Bot), 3), MyI.UnitL)
                    MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & Math.Round(MyW.S, 3) & MyI.UnitL)
                    ' Forces are rounded to MyI.RoundF digits and elevations to 3; the elevation
                    ' label is the driving start node iFXdrive.
                    MyXML.Add_SimpleEqual("F", "xDrive", Math.Round(FXRdrive, MyI.RoundF), MyI.UnitF & " (driving force below El. " & Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                    If TipResFX <> 0 Then
                        MyXML.Add_SimpleEqual("F", "xRes.Base", Math.Round(PRESw_R(i_Act_Bot), MyI.RoundF), MyI.UnitF & " (resisting force below El. " & Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                        MyXML.Add_SimpleEqual("F", "tip.res", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                        MyXML.Add_TwoParameterAdd("F", "xRes", "F", "res.tip", "F", "x.Res.Base", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF)
                    Else
                        MyXML.Add_SimpleEqual("F", "xRes", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF & " (resisting force below El. " & Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                    End If
                    MyXML.Add_TwoParameterFraction("FS", "passive", "F", "x.Res", "F", "xDrive", Math.Round(FS, 3), " ")
                End If

            ElseIf PRESRES_L(i_Act_Bot) = 0 And PRESw_R(i_Act_Bot) <> 0 Then

                ' Reached when the driving total is zero but resistance is not. FS is forced to
                ' 1000 instead of dividing by zero, and FXRdrive stays 0.
                tempECHO += MySpaceS + "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & Math.Round(MyW.RES.EL(i_Act_Bot), 3) & vbCrLf
                tempECHO += MySpaceS + "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf
                FS = 1000
                FXRresist = PRESw_R(i_Act_Bot)

                If OptRecordXML = True Then
                    MyXML.Add_SimpleText("Safety factor cannot be calculated because driving force is zero or wall is not active.")
                    MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " so that calculations are not critical.")
                End If

            Else
                ' Both totals zero: FS is 1000, both force outputs stay 0, and nothing is echoed.
                FS = 1000
            End If

        Catch ex As Exception
        End Try

        ' FS is 1000 in both fallback paths, so the scan runs there too. When FS is not positive,
        ' ReqToe keeps whatever value the caller passed in.
        If FS > 0 Then
            For i = MyW.RES.iExc(MyN) To i_Act_Bot
                ' Finds the first node below the excavation whose cumulative resistance reaches
                ' the full driving total at the active bottom.
                If PRESw_R(i) >= PRESRES_L(i_Act_Bot) Then
                    ' Example: excavation at EL 5 and matching node at EL 1 with WallCosSine = 1
                    ' gives ReqToe = 4.
                    ReqToe = WallCosSine * (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i))
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("L", "pass.FS=1.0", Math.Round(ReqToe, 3), MyI.UnitL & " (required wall embedment to safety factor one)")
                    End If
                    Return FS
                End If
            Next
            ' No node reached the driving total, so ReqToe is reported as zero. The early return
            ' above skips this assignment.
            ReqToe = 0
        End If

        Return FS

    End Function
    ''' <summary>
    ''' Same integration as FS_Toe_MULTI_PAS_TOTAL, but FXRresist excludes TipResFX while FS
    ''' includes it. ReqToe compares both running totals node by node. The XML output also records
    ''' the water-factor settings.
    ''' </summary>
    Public Function FS_Toe_MULTI_PAS_DISTRIBUTED(ByVal MyN As Integer,
                                           ByRef MyW As MOD_WallResults.WallResults,
                                           ByRef ST As Stage,
                                           ByVal DR_Side As Integer,          'side selection
                                           ByVal i_SP As Integer,             'surcharge selection
                                           ByRef QL() As Double,
                                           ByVal Elpass1 As Double,
                                           ByVal iFXdrive As Integer,         'index of driving force elevation
                                           ByRef ReqToe As Double,
                                           ByRef WaterFDR As Double,
                                           ByRef WaterFRES As Double,
                                           ByRef UseNetWaterMethodB As Boolean,
                                           ByRef FXRdrive As Double,
                                           ByRef FXRresist As Double,
                                           ByRef tempECHO As String,
                                           ByRef MySpaceS As String,
                                           ByRef OptRecordXML As Boolean,
                                           ByRef MyXML As MyXML_Result,
                                           ByRef UseTotalStressB As Boolean,
                                           ByRef TipResFX As Double,
                                           ByRef MyWi As MOD_WallResults.WallInstance,
                                           ByRef MyI As ProjectInformation) As Double

        ' Example: Elpass1 = 12 with an instance ELpass of 10 limits the pressure calculations to
        ' EL 10.
        Dim EL_Max As Double = Elpass1 : If MyWi.UseElPass = True Then EL_Max = Min(EL_Max, MyWi.ELpass) 'adjust EL_Max for pile specifics
        Dim i As Integer                   'index
        Dim i_Last As Integer = MyW.Nd
        Dim PAS_W_R() As Double = New Double(i_Last) {}       'Passive pressure Water or Surcharge  Dright
        Dim PAS_W_L() As Double = New Double(i_Last) {}       'Passive pressure Water or Surcharge  Dleft
        Dim PAS_RES_R() As Double = New Double(i_Last) {}       'Passive pressure Water or Surcharge  Dright
        Dim PAS_RES_L() As Double = New Double(i_Last) {}
        Dim FS As Double

        Dim WallCosSine As Double = 1.0 / ReturnWallInclinedCosSine(MyWi)

        Dim PRESw_R() As Double = New Double(i_Last) {}

        Dim PRESRES_L() As Double = New Double(i_Last) {}

        Dim FQpos() As Double = New Double(i_Last) {}       'Total positive excess surcharge load on wall
        Dim FQneg() As Double = New Double(i_Last) {}       'Total negative excess surcharge load on wall

        '2. Check wall active height
        '____________________________________________________
        Dim i_Act_Bot As Integer
        ' Both force totals and the FS are evaluated at this node, so nodes below the active
        ' bottom never contribute.
        i_Act_Bot = Find_iAtEL(MyW, ST.WallBottomActive)

        tempECHO += vbCrLf & MySpaceS + "* Wall embedment factor with distributed area method for stage " & MyN & vbCrLf
        If OptRecordXML = True Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Calculate wall embedement safety factor with distributed area method for stage: " & ST.Name)
            MyXML.Add_SimpleEqual("Horizontal forces calculated over wall spacing S", "wall", Math.Round(MyW.S, 3), MyI.UnitL)

            ' Water factors equal to 1 are left out of the XML, so only non-unit factors appear in
            ' the record.
            If WaterFDR <> 1 Then
                MyXML.Add_SimpleEqual("Load factor on driving water pressures is FS", "water.DR", Math.Round(WaterFDR, 3), "")
            End If
            If WaterFRES <> 1 Then
                MyXML.Add_SimpleEqual("Safety factor on resisting water pressures is FS", "water.RES", Math.Round(WaterFRES, 3), "")
            End If

            ' The net-water note is written only when the driving water factor differs from 1; it
            ' is not written for UseNetWaterMethodB alone.
            If UseNetWaterMethodB = True And WaterFDR <> 1 Then
                MyXML.Add_SimpleText("Safety factors on water pressures applied on net water pressure (u.left - u.right).")
                MyXML.Add_SimpleText("Such an approach typically ensures that reasonable water loading is produced.")
                MyXML.Add_SimpleText("Otherwise unrealistically large factored pressures on each wall side might be produced.")
            End If

        End If

        '4. Forces per unit area on distal and proximal side of walls
        '___________________________________________________________
        If DR_Side = -1 Then

            'Driving pressures from left
            '_______________________________________
            Place_SidePres(MyN, MyW, PAS_W_L, PAS_W_R, EL_Max, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)       'PRESDR
            ' Side 1 is passed for resisting pressures because driving comes from the left
            ' (DR_Side = -1).
            Place_SidePresRES(MyN, MyW, PAS_RES_L, PAS_RES_R, EL_Max, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)   'Presconc

            For i = 0 To i_Act_Bot
                FQpos(i) = Max(QL(i), 0)
                FQneg(i) = Min(QL(i), 0)
            Next

            'Driving total forces (levels i_Fq1 to i)
            '__________________________________________
            'Driving Pressure Force
            For i = iFXdrive + 1 To i_Act_Bot
                ' Running resisting force: each step adds half the sum of PAS_RES_R(i) and
                ' PAS_RES_L(i-1), times WallCosSine and the elevation drop, plus positive QL(i).
                PRESw_R(i) = PRESw_R(i - 1) + (PAS_RES_R(i) + PAS_RES_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Max(QL(i), 0)
            Next

            'Resisiting Pressure Force
            For i = iFXdrive + 1 To i_Act_Bot
                ' Running driving force from the PAS_W pressures plus negative QL(i); its value at
                ' i_Act_Bot is the FS denominator.
                PRESRES_L(i) = PRESRES_L(i - 1) + (PAS_W_R(i) + PAS_W_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Min(QL(i), 0)
            Next

        Else
            'Driving pressures from Right
            '_______________________________________
            Place_SidePres(MyN, MyW, PAS_W_L, PAS_W_R, EL_Max, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)       'PRESDR
            ' Any DR_Side other than -1 takes this branch and passes side -1 for the resisting
            ' pressures.
            Place_SidePresRES(MyN, MyW, PAS_RES_L, PAS_RES_R, EL_Max, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)   'Presconc

            For i = 0 To i_Act_Bot
                FQpos(i) = Max(QL(i), 0)
                FQneg(i) = Min(QL(i), 0)
            Next

            'Driving total forces (levels i_Fq1 to i)
            '__________________________________________
            'Driving Pressure Force
            For i = iFXdrive + 1 To i_Act_Bot
                PRESw_R(i) = PRESw_R(i - 1) + (PAS_RES_R(i) + PAS_RES_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Max(QL(i), 0)
            Next

            'Resisiting Pressure Force
            For i = iFXdrive + 1 To i_Act_Bot
                PRESRES_L(i) = PRESRES_L(i - 1) + (PAS_W_R(i) + PAS_W_L(i - 1)) * WallCosSine * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + Min(QL(i), 0)
            Next

        End If


        '5. Overall Safety Factor at active height
        '___________________________________
        Try
            FXRdrive = 0
            FXRresist = 0

            If PRESRES_L(i_Act_Bot) <> 0 Then
                ' Tip resistance adds to the numerator only, for example base 200, tip 40 and
                ' driving 120 give FS = 240/120 = 2.0.
                FS = (PRESw_R(i_Act_Bot) + TipResFX) / PRESRES_L(i_Act_Bot)
                FXRdrive = PRESRES_L(i_Act_Bot)
                ' FXRresist here is the base resistance only, so the echoed Fres/FxDrive line
                ' shows the base value while FS includes the tip.
                FXRresist = PRESw_R(i_Act_Bot)

                tempECHO += MySpaceS + "* Safety factor calculated at active wall bottom Elevation " & Math.Round(MyW.RES.EL(i_Act_Bot), 3) & vbCrLf
                tempECHO += MySpaceS & "* FS.passive = Fres / FxDrive = " & Math.Round(FXRresist, 3) & "/" & Math.Round(FXRdrive, 3) & " = " & Math.Round(FS, 3) & vbCrLf

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Loads calculated from " & Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & " to El", "base", Math.Round(MyW.RES.EL(i_Act_Bot), 3), MyI.UnitL)

                    If TipResFX <> 0 Then
                        MyXML.Add_SimpleEqual("F", "h.res.base", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF)
                        MyXML.Add_SimpleEqual("F", "tip.res", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF & " available tip resistance")
                        ' The tip-inclusive total is rebuilt here because FXRresist excludes the
                        ' tip in this function.
                        MyXML.Add_TwoParameterAdd("F", "h.resisting", "F", "tip.base", "F", "h.res.base", Math.Round(PRESw_R(i_Act_Bot) + TipResFX, MyI.RoundF), MyI.UnitF)
                    Else
                        MyXML.Add_SimpleEqual("F", "h.resisting", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF)
                    End If

                    ' The extended fraction prints the base resistance over the driving force; FS
                    ' itself still carries the tip term.
                    MyXML.Add_TwoParameterFractionExtended("FS", "passive", "F", "h.resisting", "", "F", "h.driving", "", Math.Round(FS, 3), " ", Math.Round(FXRresist, 3), 1, 1, Math.Round(FXRdrive, 3))
                End If

            ElseIf PRESRES_L(i_Act_Bot) = 0 And PRESw_R(i_Act_Bot) <> 0 Then
                tempECHO += MySpaceS + "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & Math.Round(MyW.RES.EL(i_Act_Bot), 3) & vbCrLf
                tempECHO += MySpaceS + "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf
                FS = 1000
                FXRresist = PRESw_R(i_Act_Bot)

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Loads calculated from " & Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & " to El", "base", Math.Round(MyW.RES.EL(i_Act_Bot), 3), MyI.UnitL)

                    If TipResFX <> 0 Then
                        MyXML.Add_SimpleEqual("F", "h.res.base", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF)
                        MyXML.Add_SimpleEqual("F", "tip.res", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF & " available tip resistance")
                    Else
                        MyXML.Add_SimpleEqual("F", "h.resisting", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF)
                    End If

                    MyXML.Add_SimpleEqual("F", "h.driving", Math.Round(FXRdrive, MyI.RoundF), MyI.UnitF)
                    MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " because horizontal driving force is zero.")
                End If

            Else
                ' Both totals zero; FS is 1000 and both force outputs remain at their reset value
                ' of 0.
                FS = 1000
                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " because both horizontal driving and resisting forces are zero.")
                End If
            End If

        Catch ex As Exception
        End Try


        If FS > 0 Then
            For i = MyW.RES.iExc(MyN) To i_Act_Bot
                ' Unlike the total method, the comparison uses the driving total at the same node,
                ' giving the shallowest depth where the local ratio reaches one.
                If PRESw_R(i) >= PRESRES_L(i) Then
                    ' Embedment is measured from the excavation node iExc(MyN) down to the first
                    ' matching node, scaled by WallCosSine.
                    ReqToe = WallCosSine * (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i))

                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("L", "toe.FS=1.0", Math.Round(ReqToe, 3), MyI.UnitL & " required embedment for FS.passive=1.0")
                        MyXML.Add_SimpleEqual("Achieved at El", "toe.FS=1.0", Math.Round(MyW.RES.EL(i), 3), MyI.UnitL)
                        MyXML.Add_SimpleEqual("Where available resisting force is F", "res.1", Math.Round(PRESw_R(i), MyI.RoundF), MyI.UnitF)
                        MyXML.Add_SimpleEqual("and driving horizontal force is F", "h.drive", Math.Round(PRESRES_L(i), MyI.RoundF), MyI.UnitF)
                    End If

                    Return FS
                End If
            Next
            ' Reached only when no node between the excavation and the active bottom balances;
            ' ReqToe is then zero.
            ReqToe = 0
        End If

        Return FS

    End Function
#End Region


#Region "VERTICALLY INCLINED WALLS"
    ''' <summary>
    ''' Returns True at the first stage and wall pair that is active and has
    ''' FS_ROT_WALL_CAPACITY_OPTION above zero, and False otherwise.
    ''' </summary>
    Public Function DesignSectionUsesWallCapacityForFSrotLEM(ByRef DS As DesignSection) As Boolean
        ' Both loops run from 0 through the count returned, inclusive, and index Staging by wall
        ' (i) and S by stage (j).
        For j = 0 To DS.GetNumberOfStages()
            For i = 0 To DS.GetNumberOfWalls()
                If DS.Staging(i).S(j).AnyWallIsActive = True AndAlso
                    DS.Staging(i).S(j).FS_ROT_WALL_CAPACITY_OPTION > 0 Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function


    ''' <summary>
    ''' Overwrites ToeFSrot for every stage and wall entry marked calculated, passing the stage
    ''' index j and wall index i to FS_Toe_Adjust_ForWallCapacityMode.
    ''' </summary>
    Public Sub Recalculate_ToeFS_Rotation_LEM(ByRef DS As MOD_DesignSection.DesignSection)
        For j = 0 To DS.GetNumberOfStages()
            For i = 0 To DS.GetNumberOfWalls()
                ' Entries not yet calculated keep their existing ToeFSrot, so this pass only
                ' revises results that already exist.
                If DS.Staging(i).S(j).IsCalculated = True Then
                    DS.Staging(i).S(j).ToeFSrot =
                    FS_Toe_Adjust_ForWallCapacityMode(j, DS.Staging(i).Wres, DS.Staging(i).S(j), DS.Staging(i).S(j).MyXML, DS, i)
                End If
            Next
        Next
    End Sub


#End Region


End Module
