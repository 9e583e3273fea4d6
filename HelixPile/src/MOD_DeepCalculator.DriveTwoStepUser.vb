Option Strict Off
Option Explicit On

Imports System.Math


Partial Module MOD_DeepCalculator

    Public Sub Drive_TwoStepUser(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef H As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)

        ' Worked example: RM1 = 0.2, RM2 = 0.3, H = 10 and PERCENT = 25 give S1 = 2, S2 = 3 and
        ' YD1 = 2.5.
        Dim S1 As Double = ST.Drive_TwoStep_RM1 * H
        Dim S2 As Double = ST.Drive_TwoStep_RM2 * H
        Dim YD1 As Double = H * ST.Drive_TwoStep_PERCENT / 100

        tempECHO &= MySpaceS & "* Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram." & vbCrLf
        tempECHO &= MySpaceS & "*     Earth pressures set to s1 = RM1 x H = " & Round(ST.Drive_TwoStep_RM1, 5) & " x " & Round(H, 4) & " = " & Round(S1, 4) & vbCrLf
        tempECHO &= MySpaceS & "*     Earth pressures below depth " & Round(YD1, 3) & " set to s1 = RM2 x H = " & Round(ST.Drive_TwoStep_RM2, 5) & " x " & Round(H, 4) & " = " & Round(S2, 4) & vbCrLf

        MyXML.Add_SimpleText("Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram.")
        MyXML.Add_SimpleEqual("Excavation depth H", "excavation", Round(H, 3), MyI.UnitL)
        MyXML.Add_TwoParameterMultiply("Earth pressure above " & Round(YD1, 3) & " depth " & GREEK_Sigma, "h.1", Round(ST.Drive_TwoStep_RM1, 5), "", "H", "excavation", Round(S1, 4), MyI.UnitS)
        MyXML.Add_TwoParameterMultiply("Earth pressure below " & Round(YD1, 3) & " depth " & GREEK_Sigma, "h.2", Round(ST.Drive_TwoStep_RM2, 5), "", "H", "excavation", Round(S2, 4), MyI.UnitS)

        Dim i As Integer
        Dim ELLimit As Double
        If DR_Side = -1 Then 'DRIVING PRESSURE FROM LEFT
            ' With a left surface at elevation 100 and YD1 = 2.5, the step between S1 and S2 falls
            ' at elevation 97.5.
            ELLimit = ST.GetSurfaceELleft - YD1
            ' Every node from 0 through the surface node iSUR is cleared, and the next loop starts
            ' again at iSUR.
            For i = 0 To MyW.RES.iSUR(MyN)
                MyW.SpLI(i).R(MyN) = 0
                MyW.SpLJ(i).R(MyN) = 0
            Next
            For i = MyW.RES.iSUR(MyN) To MyW.Nd
                If MyW.RES.EL(i) > ELLimit Then
                    MyW.SpLI(i).R(MyN) = S1
                    MyW.SpLJ(i).R(MyN) = S1
                End If
                If MyW.RES.EL(i) = ELLimit Then
                    MyW.SpLI(i).R(MyN) = S1
                    MyW.SpLJ(i).R(MyN) = S2
                End If
                If MyW.RES.EL(i) < ELLimit Then
                    MyW.SpLI(i).R(MyN) = S2
                    MyW.SpLJ(i).R(MyN) = S2
                End If
            Next
            i = MyW.RES.iSUR(MyN)
            MyW.SpLI(i).R(MyN) = 0
            i = MyW.Nd
            MyW.SpLJ(i).R(MyN) = 0

        Else 'DRIVING PRESSURE FROM RIGHT
            ' Mirrors the left-side branch on the SpR arrays, measuring the limit from the right
            ' surface elevation.
            ELLimit = ST.GetSurfaceELright - YD1
            For i = 0 To MyW.RES.iSUR(MyN)
                MyW.SpRI(i).R(MyN) = 0
                MyW.SpRJ(i).R(MyN) = 0
            Next
            For i = MyW.RES.iSUR(MyN) To MyW.Nd
                If MyW.RES.EL(i) > ELLimit Then
                    MyW.SpRI(i).R(MyN) = S1
                    MyW.SpRJ(i).R(MyN) = S1
                End If

                If MyW.RES.EL(i) = ELLimit Then
                    MyW.SpRI(i).R(MyN) = S1
                    MyW.SpRJ(i).R(MyN) = S2
                End If
                If MyW.RES.EL(i) < ELLimit Then
                    MyW.SpRI(i).R(MyN) = S2
                    MyW.SpRJ(i).R(MyN) = S2
                End If
            Next
            i = MyW.RES.iSUR(MyN)
            MyW.SpRI(i).R(MyN) = 0
            i = MyW.Nd
            MyW.SpRJ(i).R(MyN) = 0
        End If
    End Sub

    Public Sub Drive_Ka_BelowSubgrade(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' If Active earth pressure coefficient Ka is activated, then the pressure is
        ' not rised in  both soil sides to the values of driving pressure.
        ' Active earth pressure is preserved also below the subgrade excavation bottom
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim i As Integer
        Dim saveEL As Double
        If DR_Side = -1 Then ' LEFT SIDE -1
            ' Saves the excavation node's I-end pressure before the loop overwrites it with Sa,
            ' and puts it back afterwards.
            saveEL = MyW.SpLI(MyW.RES.iExc(MyN)).R(MyN)
            For i = MyW.RES.iExc(MyN) To MyW.Nd
                MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sa(MyN)
                MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).Sa(MyN)
            Next i
            MyW.SpLI(MyW.RES.iExc(MyN)).R(MyN) = saveEL
            ' The J end at the last node is forced to zero whatever Sa holds there.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0 'always zero
        Else 'RIGHTSIDE +1
            ' Same save, copy and restore as the left branch, applied to the SpR arrays.
            saveEL = MyW.SpRI(MyW.RES.iExc(MyN)).R(MyN)
            For i = MyW.RES.iExc(MyN) To MyW.Nd
                MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sa(MyN)
                MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).Sa(MyN)
            Next i
            MyW.SpRI(MyW.RES.iExc(MyN)).R(MyN) = saveEL
            MyW.SpRJ(MyW.Nd).R(MyN) = 0 'always zero
        End If
    End Sub

End Module
