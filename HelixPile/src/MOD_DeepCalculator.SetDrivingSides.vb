' Works out where the ground water surface meets each wall and places simplified-analysis
' reinforcement forces on supports for the Deep calculator. Find_iSur takes the higher of the two
' water elevations at the wall's two faces and maps it to a wall node index. SetDrivingSides runs
' the driving-side calculation for every stage and wall pair and stores the result as an integer
' in each stage's DR_Side. MSE_PlaceSimplMethodReactions later reads that stored DR_Side to choose
' which supports get their forces, so SetDrivingSides must run first.
Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple


        Public Function Find_iSur(ByRef MyW As WallResults, ByRef MyST As Stage) As Integer
            Dim i As Integer
            Dim Ns As Integer = MyST.SurfaceL.GetUpperBound(0)
            Dim iSurTEMP As Integer = 0
            ' Water elevations at the wall's left edge x and its right edge x + W; the higher one
            ' decides which scan below is used.
            Dim YTemp1 As Double = Y_SurfaceNoWalls(MyW.RES.x, MyST)
            Dim YTemp2 As Double = Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, MyST)

            If YTemp1 >= YTemp2 Then 'water at "front" of wall
                ' If the higher water level is below the tip elevation EL(Nd), the tip node Nd is
                ' the answer. With EL = 10, 8, 6, 4 (Nd = 3) and water at 3, this returns 3.
                If YTemp1 < MyW.RES.EL(MyW.Nd) Then 'water BELOW wall tip
                    iSurTEMP = MyW.Nd
                    Return iSurTEMP
                Else 'water Is ABOVE wall tip
                    ' Otherwise the first node from index 0 whose elevation is at or below the
                    ' water is returned. With the same EL and water at 7, this gives node 2.
                    For i = 0 To MyW.Nd
                        If MyW.RES.EL(i) <= YTemp1 Then
                            iSurTEMP = i
                            Return iSurTEMP
                        End If
                    Next
                End If
            End If

            ' Mirrors the front-side branch, using the right-edge level YTemp2. If neither scan
            ' finds a node, the result stays 0.
            If YTemp1 < YTemp2 Then 'water at "back" of wall
                If YTemp2 < MyW.RES.EL(MyW.Nd) Then 'water BELOW wall tip (GROUND [iSur] BEHIND WALL)
                    iSurTEMP = MyW.Nd
                Else 'water Is ABOVE wall tip (GROUND [iSur] BEHIND WALL)
                    For i = 0 To MyW.Nd
                        If MyW.RES.EL(i) <= YTemp2 Then
                            iSurTEMP = i
                            Exit For
                        End If
                    Next
                End If
            End If
            Return iSurTEMP
        End Function

        Public Shared Sub SetDrivingSides(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Dim Windex As Integer
            Dim StageIndex As Integer
            Dim StageMax As Integer
            Dim WallMax As Integer
            Dim DrivingSideN As Double = 0

            Dim MyBoring As Boring
            Dim MYst As Stage
            Dim ST1 As Stage
            Dim ast As Stage
            Dim i As Integer

            StageMax = DS.GetNumberOfStages()
            WallMax = DS.GetNumberOfWalls()

            ' Both loops include their upper bound, so stage StageMax and wall WallMax are also
            ' processed.
            For StageIndex = 0 To StageMax
                For Windex = 0 To WallMax
                    ' Reset on every pass, so no wall starts from the previous wall's value; a
                    ' calculation that throws is passed on to the caller.
                    DrivingSideN = 0
                    MyBoring = New Boring(False, False)
                    Dim TempSCu As Integer
                    Dim TempSCe As General_SoilCode
                    TempSCu = DS.Return_CurrentUserSoilCode()
                    TempSCe = New General_SoilCode()
                    DS.Return_TempUserCode(StageIndex, TempSCu, TempSCe)

                    ' The boring is taken at the wall's own X for this stage, so walls at
                    ' different positions can see different soil profiles.
                    MyBoring = DS.BoringAtX(DS.Staging(Windex).MyWall.X, StageIndex, P3.Soils, P3.Borings, P3, False)

                    DrivingSideN = DrivingSide(
                            StageIndex,
                            DS.Staging(Windex).Wres,
                            DS.Staging(Windex).S(StageIndex),
                            DS.Staging(0).S(StageIndex),
                            DS.Water(Windex, StageIndex),
                            Myboring,
                            DS.ProjectInfo.UnitSystem,
                            P3.Soils,
                            TempSCe,
                            DS, Windex,
                            DS.UseCustomLineMode,
                            DS.Staging(Windex).MyWall,
                            P3)

                    ' CInt rounds half to even, so 1.5 becomes 2 and 0.5 becomes 0.
                    DS.Staging(Windex).S(StageIndex).DR_Side = CInt(DrivingSideN)
                Next
            Next

        End Sub

        Public Shared Sub MSE_PlaceSimplMethodReactions(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ST As Stage, ByRef Windex As Integer)
            Dim Abzesh As List(Of Integer)

            ' Only runs when the pressure method is 17 and the simplified-analysis force option is
            ' on; any other setting leaves support forces unchanged.
            If ST.Drive_PressureMethod <> 17 OrElse ST.SoilReinforcementOpts.UseForceFromSimplifiedAnalysis = False Then
                Exit Sub
            End If

            Abzesh = New List(Of Integer)
            Dim Adisorat As List(Of Integer)
            Adisorat = New List(Of Integer)
            Adisorat.Add(8)
            Adisorat.Add(9)
            Adisorat.Add(10)
            ' Supports of types 8, 9 and 10 are chosen for this wall and stage, filtered by the
            ' DR_Side value stored by SetDrivingSides.
            Abzesh = DS.ReturnSupportList(Windex, Adisorat, MyN, True, False, DS.Staging(Windex).S(MyN).DR_Side)


            If Abzesh.Count = 0 Then
                Exit Sub
            End If

            Dim Zahal As Integer
            For Each Zahal In Abzesh
                ' Fx and FxST for stage MyN both end up holding the same simplified tension
                ' Tsimple.
                DS.Supports(Zahal).Fx(MyN) = DS.Supports(Zahal).SoilReinfResults(MyN).Tsimple
                DS.Supports(Zahal).FxST(MyN) = DS.Supports(Zahal).Fx(MyN)
            Next

        End Sub

    End Class

End Module
