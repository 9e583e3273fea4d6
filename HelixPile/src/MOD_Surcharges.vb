''' <summary>
''' Raises lateral surcharge pressures on wall springs to a floor set by a minimum surcharge height
''' of 3 times the unit weight of the soil at the surcharge spring. It finds the surcharge and
''' excavation spring indexes, picks the left or right spring set from the stage's side, and walks
''' the springs between those indexes. At each spring it keeps the larger magnitude of the existing
''' pressure and the floor.
''' </summary>
Module MOD_Surcharges

    Public Sub NYC_DEP_MinSurcharge(ByRef ST As Stage, ByRef MyW As WallResults, ByRef MyN As Integer, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef MyWi As WallInstance)
        Dim DepMinSurcharge As Double
        DepMinSurcharge = 3
        ' For unit systems above 1, the 3 is scaled by ft_m.
        If MyI.UnitSystem > 1 Then
            DepMinSurcharge = DepMinSurcharge * ft_m
        End If
        Dim MyiSur As Integer
        MyiSur = Find_iSur(MyW, ST)
        ' A negative result from Find_iSur is clamped to 0, so the walk starts at the first
        ' spring.
        If MyiSur < 0 Then
            MyiSur = 0
        End If
        Dim MyMinSurcharge As Double
        MyMinSurcharge = 0
        Dim MySoilIndex As Integer
        MySoilIndex = 1
        ' DR_Side of 0 or -1 reads the left springs and 1 reads the right; any other value keeps
        ' soil index 1.
        Select Case ST.DR_Side
            Case 0, -1
                MySoilIndex = MyW.SpLJ(MyiSur).SoilIndex(MyN)
            Case 1
                MySoilIndex = MyW.SpRJ(MyiSur).SoilIndex(MyN)
        End Select
        MyMinSurcharge = MySoils(MySoilIndex).gd * DepMinSurcharge * MyI.ConvG
        Dim MyExc_End As Integer
        MyExc_End = Find_iExc(MyW, ST)
        ' The floor is applied only while the excavation level is at or below the active wall top.
        If ST.GetExcavationLevel <= ST.WallTopActive Then
            If ST.DR_Side <= 0 Then
                MyW.QpresJ(MyiSur, MyN) = Math.Max(MyW.QpresJ(MyiSur, MyN), SurchargeOnSpringFromKaSV(MyW.SpLJ(MyiSur), MyN, MyMinSurcharge, MyWi))
                For I = MyiSur + 1 To MyExc_End - 1
                    MyW.QpresI(I, MyN) = Math.Max(MyW.QpresI(I, MyN), SurchargeOnSpringFromKaSV(MyW.SpLI(I), MyN, MyMinSurcharge, MyWi))
                    MyW.QpresJ(I, MyN) = Math.Max(MyW.QpresJ(I, MyN), SurchargeOnSpringFromKaSV(MyW.SpLJ(I), MyN, MyMinSurcharge, MyWi))
                Next
                MyW.QpresI(MyExc_End, MyN) = Math.Max(MyW.QpresI(MyExc_End, MyN), SurchargeOnSpringFromKaSV(MyW.SpLI(MyExc_End), MyN, MyMinSurcharge, MyWi))
            Else
                ' Right-side pressures are negative, so Math.Min against the negated floor keeps
                ' the larger magnitude. For example, -2 against a floor of 5 gives -5.
                MyW.QpresJ(MyiSur, MyN) = Math.Min(MyW.QpresJ(MyiSur, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRJ(MyiSur), MyN, MyMinSurcharge, MyWi))
                For I = MyiSur + 1 To MyExc_End - 1
                    MyW.QpresI(I, MyN) = Math.Min(MyW.QpresI(I, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRI(I), MyN, MyMinSurcharge, MyWi))
                    MyW.QpresJ(I, MyN) = Math.Min(MyW.QpresJ(I, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRJ(I), MyN, MyMinSurcharge, MyWi))
                Next
                MyW.QpresI(MyExc_End, MyN) = Math.Min(MyW.QpresI(MyExc_End, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRI(MyExc_End), MyN, MyMinSurcharge, MyWi))
            End If
        End If

    End Sub

End Module
