' Holds point loads at a position, kept per stage, and turns them into factored per-stage totals.
' A LoadGroup owns a list of BasicLoad items, and each BasicLoad keeps one StagePointLoad per
' stage. CalculateAllLoadsAllStages walks the stages of a DesignSection and fetches that stage's
' soil-code factors. It then fills the nine TotalLoad arrays by summing
' BasicLoad.CalculateStageLoad over the non-dynamic loads. The result arrays must be sized by
' ResizeResults before per-stage totals are written, and the read methods of LoadGroup, BasicLoad
' and BasicLoadTrap expect a count element to come before the indexed items it sizes.
' BasicLoadTrap is a separate per-stage load with parallel arrays and its own factoring, drawing
' and table code.
Imports System.Xml
Module MOD_LoadGroup
    ''' <summary>
    ''' A set of loads sharing one position, together with their factored totals per stage. Each
    ''' load keeps its own x, y and z, which the constructor and AddLoad copy from the group's
    ''' position when the load is created.
    ''' </summary>
    Public Class LoadGroup
        Public Name As String
        Public X As Double
        Public Y As Double
        Public Z As Double
        ''' <summary>
        ''' The per-stage totals sum over this list, leaving out entries whose isDynamicExcitation
        ''' is True.
        ''' </summary>
        Public MyLoads As New List(Of BasicLoad)
        ''' <summary>
        ''' Result arrays indexed by stage number; ResizeResults or AddStage sizes all nine
        ''' together, and CalculateAllLoadsForStage fills them. Zcomp and Ztension hold the same FZ
        ''' sum factored for the positive and the negative direction, and the max/min pairs do the
        ''' same for FX and FY.
        ''' </summary>
        Public TotalLoadZcomp() As Double
        Public TotalLoadZtension() As Double
        Public TotalLoadXmax() As Double
        Public TotalLoadXmin() As Double
        Public TotalLoadYmax() As Double
        Public TotalLoadYmin() As Double
        Public TotalLoadMx() As Double
        Public TotalLoadMy() As Double
        Public TotalLoadMz() As Double

        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Builds a group at the pile's position with one default load. ResetStages runs first so
        ''' the load gets S.IsActive.GetUpperBound(0)+1 stage entries. SetActiveState and
        ''' SetLoadsStages loop over VAL.Count, so calling them earlier would act on an empty list.
        ''' Type 1 is not in SetIsPermanent's permanent set, so IsPermanent ends False, and every
        ''' stage gets FX 0 and FZ 1.
        ''' </summary>
        Public Sub New(ByRef S As Helical_Pile)
            Me.X = S.X
            Me.Z = S.Z
            Me.Y = S.Y
            MyLoads = New List(Of BasicLoad)
            MyLoads.Add(New BasicLoad)
            MyLoads(0) = New BasicLoad
            MyLoads(0).ResetStages(S.IsActive.GetUpperBound(0))
            MyLoads(0).Type = 1
            MyLoads(0).Name = "Live load"
            MyLoads(0).SetIsPermanent()
            MyLoads(0).SetActiveState(True)
            MyLoads(0).SetLoadsStages(0, 1)

            MyLoads(0).x = X
            MyLoads(0).y = Y
            MyLoads(0).z = Z

        End Sub
        ''' <summary>
        ''' Writes the list inside an element named GENNAME with ID "list". Nothing entries are
        ''' skipped and k counts only the groups that are written, so IDs stay contiguous: a list of
        ''' A, Nothing, B gets IDs 0 and 1. ReadXMLlist ignores these IDs and relies on element
        ''' order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of LoadGroup))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim k As Integer = -1
            For Each p In L
                If IsNothing(p) = False Then
                    k = k + 1
                    p.WriteToXML(w, k)
                End If
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Empties the caller's list, then adds one new LoadGroup per child named LoadGroup, in
        ''' document order; other children are ignored. The same list object is reused, so any other
        ''' holder of that reference sees the new contents.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of LoadGroup))
            L.Clear()
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "LoadGroup"
                        Dim mL As New LoadGroup
                        mL.ReadFromXML(xN)
                        L.Add(mL)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes the position, then a LoadNumber holding the highest load index (-1 when MyLoads
        ''' is Nothing or empty). Only when that index is at least 0 does it write a MyLoads element
        ''' with one BasicLoad per index. Name and the TotalLoad result arrays are not written, so
        ''' the totals of a group read back must be recalculated before they are drawn or queried.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("LoadGroup")
            x.WriteAttributeString("ID", ID)

            x.WriteElementString("X", Me.X)
            x.WriteElementString("Y", Me.Y)
            x.WriteElementString("Z", Me.Z)

            Dim imax As Integer = -1
            If IsNothing(MyLoads) = False Then
                imax = MyLoads.Count - 1
            End If
            ' LoadNumber has to come before MyLoads, because ReadFromXML uses it to create the
            ' placeholder loads that the MyLoads entries are stored into by ID.
            x.WriteElementString("LoadNumber", imax)
            If imax >= 0 Then
                x.WriteStartElement("MyLoads")
                For i As Integer = 0 To imax
                    MyLoads(i).WriteToXML(x, i)
                Next
                x.WriteEndElement()
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears the existing loads and then reads child elements in document order. Text is
        ''' turned into numbers by implicit conversion and there is no error handler, so malformed
        ''' text raises an exception to the caller. The TotalLoad arrays and Name keep their
        ''' previous values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As XmlNode)
            Dim j As Integer
            MyLoads.Clear()
            For Each xM As XmlNode In xl.ChildNodes
                Select Case xM.LocalName
                    Case "X"
                        X = xM.InnerText
                    Case "Y"
                        Y = xM.InnerText
                    Case "Z"
                        Z = xM.InnerText
                    ' Pre-fills IMAX+1 default loads so the BasicLoad entries below can be
                    ' assigned by index. LoadNumber 2 gives three placeholders at 0, 1 and 2, and
                    ' -1 gives none.
                    Case "LoadNumber"
                        Dim IMAX As Integer = xM.InnerText
                        If IMAX >= 0 Then
                            For i As Integer = 0 To IMAX
                                MyLoads.Add(New BasicLoad)
                            Next
                        End If
                    Case "MyLoads"
                        For Each xMch As XmlNode In xM.ChildNodes
                            Select Case xMch.LocalName
                                Case "BasicLoad"
                                    ' j comes from the ID attribute, so every ID must lie within
                                    ' the range that LoadNumber created; ID 3 with LoadNumber 2
                                    ' throws an out-of-range error. A placeholder with no matching
                                    ' BasicLoad element stays a default BasicLoad with an empty
                                    ' stage list.
                                    j = xMch.Attributes("ID").InnerText
                                    MyLoads.Item(j) = New BasicLoad
                                    MyLoads(j).ReadFromXML(xMch)
                            End Select
                        Next
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Recomputes every per-stage total. MyN is the last stage index to fill:
        ''' DS.GetNumberOfStages, or nST1 when that is 0 or more. On Error Resume Next means a
        ''' failing call is skipped and the loop carries on, so some totals may stay at the 0 that
        ''' ResizeResults set.
        ''' </summary>
        Public Sub CalculateAllLoadsAllStages(ByRef DS As DesignSection, Optional nST1 As Integer = -1)
            On Error Resume Next

            Dim n1 As Integer = DS.Return_UserCodeIndex()
            ' MyU is reset once, then refilled for each stage by Return_TempUserCode using the
            ' index from Return_UserCodeIndex. Only its first case, MyU.S(0), is passed on to the
            ' stage calculation.
            Dim MyU As New General_SoilCode : Reset_SoilCode(MyU)
            Dim MyN As Integer = DS.GetNumberOfStages
            If nST1 >= 0 Then MyN = nST1
            ' The resize has to come before the loop, since CalculateAllLoadsForStage writes slots
            ' 0 to MyN and its error handler would silently drop writes past the old length.
            ResizeResults(MyN)
            For i As Integer = 0 To MyN
                ' N11 limits the stage used for code factors and lateral settings to
                ' DS.GetNumberOfStages. With GetNumberOfStages 2 and nST1 4, stages 3 and 4 are
                ' still computed into the arrays, but they reuse the factors and moment directions
                ' of DS.Stages(2).
                Dim N11 As Integer = Math.Min(DS.GetNumberOfStages, i)
                DS.Return_TempUserCode(N11, n1, MyU)
                ' The XX and YY moment directions come from the stage's LateralAssume settings,
                ' while the ZZ direction is always 1.
                CalculateAllLoadsForStage(i, MyU.S(0), DS.Stages(N11).HelicalSettings.LateralAssume.MomentDirectionXX, DS.Stages(N11).HelicalSettings.LateralAssume.MomentDirectionYY, 1)
            Next

        End Sub
        ''' <summary>
        ''' Fills slot iST of all nine result arrays from the current loads. The arrays must already
        ''' reach index iST; because of On Error Resume Next, an out-of-range or Nothing array just
        ''' skips that assignment with no signal. Compression and tension read the same FZ values
        ''' and differ only in the direction passed to CalculateStageLoad, and the max/min pairs
        ''' work the same way for FX and FY.
        ''' </summary>
        Public Sub CalculateAllLoadsForStage(ByRef iST As Integer,
                                              ByRef S As SoilCodeCase,
                                              Optional PosMomentDirectionXX As Integer = 1,
                                              Optional PosMomentDirectionYY As Integer = 1,
                                              Optional PosMomentDirectionZZ As Integer = 1)
            On Error Resume Next

            TotalLoadZcomp(iST) = CalculateLoadVerticalCompression(iST, S)
            TotalLoadZtension(iST) = CalculateLoadVerticalTension(iST, S)
            TotalLoadXmax(iST) = CalculateLoadHorizontalRight(iST, S)
            TotalLoadXmin(iST) = CalculateLoadHorizontalLeft(iST, S)
            TotalLoadMx(iST) = CalculateLoadMoment(iST, S, PosMomentDirectionXX)
            TotalLoadYmax(iST) = CalculateLoadHorizontalUP(iST, S)
            TotalLoadYmin(iST) = CalculateLoadHorizontalDown(iST, S)
            TotalLoadMy(iST) = CalculateLoadMomentYY(iST, S, PosMomentDirectionYY)
            TotalLoadMz(iST) = CalculateLoadMomentZZ(iST, S, PosMomentDirectionZZ)

        End Sub

        ''' <summary>
        ''' Sums each load's factored FZ for stage iST with direction +1, skipping
        ''' dynamic-excitation loads; a Nothing MyLoads gives 0. Take two loads with FZ 100 and -50,
        ''' plus factor 1.5 and minus factor 0.9: the result is 100*1.5 + (-50)*0.9 = 105. An
        ''' inactive load adds 0 through CalculateStageLoad.
        ''' </summary>
        Public Function CalculateLoadVerticalCompression(ByRef iST As Integer, ByRef s As SoilCodeCase)
            Dim totalVERcomp As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        totalVERcomp = totalVERcomp + MyLoads(i).CalculateStageLoad(MyLoads(i).FZ(iST), s, 1, iST)
                    End If

                Next
            End If
            CalculateLoadVerticalCompression = totalVERcomp
        End Function
        ''' <summary>
        ''' Same sum as the compression total but with direction -1, which swaps the factor each
        ''' load receives. The loads in the compression example give 100*0.9 + (-50)*1.5 = 15.
        ''' </summary>
        Public Function CalculateLoadVerticalTension(ByRef iST As Integer, ByRef s As SoilCodeCase)
            Dim totalVERtension As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        totalVERtension = totalVERtension + MyLoads(i).CalculateStageLoad(MyLoads(i).FZ(iST), s, -1, iST)
                    End If

                Next
            End If
            CalculateLoadVerticalTension = totalVERtension
        End Function
        ''' <summary>
        ''' Factored FX total with direction +1; the left-hand total below applies direction -1 to
        ''' the same FX values.
        ''' </summary>
        Public Function CalculateLoadHorizontalRight(ByRef iST As Integer, ByRef s As SoilCodeCase)
            Dim HLR As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        HLR = HLR + MyLoads(i).CalculateStageLoad(MyLoads(i).FX(iST), s, 1, iST)
                    End If

                Next
            End If
            CalculateLoadHorizontalRight = HLR
        End Function
        ''' <summary>
        ''' Direction -1 on FX, so a positive FX gets the minus factor and a negative FX gets the
        ''' plus factor.
        ''' </summary>
        Public Function CalculateLoadHorizontalLeft(ByRef iST As Integer, ByRef s As SoilCodeCase)
            Dim HLL As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        HLL = HLL + MyLoads(i).CalculateStageLoad(MyLoads(i).FX(iST), s, -1, iST)
                    End If

                Next
            End If
            CalculateLoadHorizontalLeft = HLL

        End Function
        ''' <summary>
        ''' Same pattern on FY: UP uses direction +1 and Down uses -1.
        ''' </summary>
        Public Function CalculateLoadHorizontalUP(ByRef iST As Integer, ByRef s As SoilCodeCase)
            Dim HUP As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        HUP = HUP + MyLoads(i).CalculateStageLoad(MyLoads(i).FY(iST), s, 1, iST)
                    End If

                Next
            End If
            CalculateLoadHorizontalUP = HUP

        End Function
        Public Function CalculateLoadHorizontalDown(ByRef iST As Integer, ByRef s As SoilCodeCase)
            Dim HDOWN As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        HDOWN = HDOWN + MyLoads(i).CalculateStageLoad(MyLoads(i).FY(iST), s, -1, iST)
                    End If

                Next
            End If
            CalculateLoadHorizontalDown = HDOWN

        End Function

        ''' <summary>
        ''' Sums the factored Mx with the caller's PosDirection. With a PosDirection of 0,
        ''' CalculateStageLoad always uses the plus factor whatever the sign. With +1 or -1 it
        ''' chooses the factor by sign, as for the forces.
        ''' </summary>
        Public Function CalculateLoadMoment(ByRef iST As Integer, ByRef s As SoilCodeCase, Optional PosDirection As Integer = 1)
            Dim M As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        M = M + MyLoads(i).CalculateStageLoad(MyLoads(i).Mx(iST), s, PosDirection, iST)
                    End If

                Next
            End If
            CalculateLoadMoment = M
        End Function

        ''' <summary>
        ''' Same as CalculateLoadMoment but on each load's My values; CalculateAllLoadsAllStages
        ''' passes the stage's YY direction.
        ''' </summary>
        Public Function CalculateLoadMomentYY(ByRef iST As Integer, ByRef s As SoilCodeCase, Optional PosDirection As Integer = 1)
            Dim M As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        M = M + MyLoads(i).CalculateStageLoad(MyLoads(i).My(iST), s, PosDirection, iST)
                    End If

                Next
            End If
            CalculateLoadMomentYY = M
        End Function
        ''' <summary>
        ''' Same as CalculateLoadMoment but on Mz; CalculateAllLoadsAllStages always passes 1.
        ''' </summary>
        Public Function CalculateLoadMomentZZ(ByRef iST As Integer, ByRef s As SoilCodeCase, Optional PosDirection As Integer = 1)
            Dim M As Double = 0
            If IsNothing(MyLoads) = False Then
                For i As Integer = 0 To MyLoads.Count - 1

                    If MyLoads(i).isDynamicExcitation = False Then
                        M = M + MyLoads(i).CalculateStageLoad(MyLoads(i).Mz(iST), s, PosDirection, iST)
                    End If

                Next
            End If
            CalculateLoadMomentZZ = M
        End Function
        ''' <summary>
        ''' Returns whichever of the compression and tension totals has the larger magnitude,
        ''' keeping its sign, and ties go to compression. With Zcomp 150 and Ztension -200 it
        ''' returns -200. The arrays must already hold stage iST.
        ''' </summary>
        Public Function ReturnCriticalLoadAxial(ByRef iST As Integer) As Double
            If Math.Abs(TotalLoadZcomp(iST)) >= Math.Abs(TotalLoadZtension(iST)) Then
                Return TotalLoadZcomp(iST)
            Else
                Return TotalLoadZtension(iST)
            End If
        End Function
        ''' <summary>
        ''' Same magnitude test between TotalLoadXmax and TotalLoadXmin, with ties going to Xmax.
        ''' </summary>
        Public Function ReturnCriticalLoadHorizontalxx(ByRef iST As Integer) As Double
            If Math.Abs(TotalLoadXmax(iST)) >= Math.Abs(TotalLoadXmin(iST)) Then
                Return TotalLoadXmax(iST)
            Else
                Return TotalLoadXmin(iST)
            End If
        End Function
        ''' <summary>
        ''' Same magnitude test between TotalLoadYmax and TotalLoadYmin, with ties going to Ymax.
        ''' </summary>
        Public Function ReturnCriticalLoadHorizontalyy(ByRef iST As Integer) As Double
            If Math.Abs(TotalLoadYmax(iST)) >= Math.Abs(TotalLoadYmin(iST)) Then
                Return TotalLoadYmax(iST)
            Else
                Return TotalLoadYmin(iST)
            End If
        End Function
        ''' <summary>
        ''' Sizes the result arrays from the section's stage count by passing it on as the upper
        ''' bound.
        ''' </summary>
        Public Overloads Sub ResizeResults(ByRef DS As DesignSection)
            Me.ResizeResults(DS.GetNumberOfStages)
        End Sub
        ''' <summary>
        ''' ReDim without Preserve gives all nine arrays upper bound n (n+1 entries) and clears
        ''' every earlier total to 0, so the totals must be recalculated after this call.
        ''' </summary>
        Public Overloads Sub ResizeResults(ByRef n As Integer)
            ReDim TotalLoadXmax(n), TotalLoadXmin(n), TotalLoadZcomp(n), TotalLoadZtension(n)
            ReDim TotalLoadMx(n), TotalLoadYmax(n), TotalLoadYmin(n), TotalLoadMy(n), TotalLoadMz(n)
        End Sub
        ''' <summary>
        ''' Returns a new list of deep copies made by Clone, in the same order. Unlike WriteXMLlist
        ''' it does not skip Nothing entries, so every item must be set.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of LoadGroup)) As List(Of LoadGroup)
            CloneList = New List(Of LoadGroup)
            For Each p In L
                CloneList.Add(p.Clone)
            Next
        End Function
        ''' <summary>
        ''' Builds an independent copy: the loads are copied through BasicLoad.CopyTo and the result
        ''' arrays entry by entry, so changes to the copy do not reach this group.
        ''' </summary>
        Public Function Clone() As LoadGroup
            Clone = New LoadGroup
            Clone.Name = Name
            Clone.X = X
            Clone.Y = Y
            Clone.Z = Z
            Dim i, k As Integer
            k = -1
            Clone.MyLoads = New List(Of BasicLoad)
            If IsNothing(MyLoads) = False Then
                k = MyLoads.Count - 1
                For i = 0 To k
                    Clone.MyLoads.Add(New BasicLoad)
                    ' CopyTo assigns a fresh clone to its ByRef argument. Because the argument
                    ' here is a list item, Visual Basic writes the new object back into
                    ' Clone.MyLoads(i), replacing the placeholder added on the line above.
                    MyLoads(i).CopyTo(Clone.MyLoads(i))
                Next
            End If
            Try
                If IsNothing(TotalLoadMx) = True Then Exit Try
                ' All nine arrays are sized from the bound of TotalLoadMx, and the others are read
                ' up to that bound. Any exception while copying is swallowed by the Catch, which
                ' leaves the copied totals only partly filled.
                k = TotalLoadMx.GetUpperBound(0)
                If k >= 0 Then
                    ReDim Clone.TotalLoadXmax(k), Clone.TotalLoadXmin(k), Clone.TotalLoadZcomp(k), Clone.TotalLoadZtension(k)
                    ReDim Clone.TotalLoadMx(k), Clone.TotalLoadYmax(k), Clone.TotalLoadYmin(k), Clone.TotalLoadMy(k), Clone.TotalLoadMz(k)
                    For i = 0 To k
                        Clone.TotalLoadXmax(i) = TotalLoadXmax(i)
                        Clone.TotalLoadXmin(i) = TotalLoadXmin(i)
                        Clone.TotalLoadZcomp(i) = TotalLoadZcomp(i)
                        Clone.TotalLoadZtension(i) = TotalLoadZtension(i)
                        Clone.TotalLoadMx(i) = TotalLoadMx(i)
                        Clone.TotalLoadYmax(i) = TotalLoadYmax(i)
                        Clone.TotalLoadYmin(i) = TotalLoadYmin(i)
                        Clone.TotalLoadMy(i) = TotalLoadMy(i)
                        Clone.TotalLoadMz(i) = TotalLoadMz(i)
                    Next
                Else
                    ' A zero-length source gives the copy Nothing result arrays rather than empty
                    ' ones.
                    Clone.TotalLoadXmax = Nothing
                    Clone.TotalLoadXmin = Nothing
                    Clone.TotalLoadZcomp = Nothing
                    Clone.TotalLoadZtension = Nothing
                    Clone.TotalLoadMx = Nothing
                    Clone.TotalLoadYmax = Nothing
                    Clone.TotalLoadYmin = Nothing
                    Clone.TotalLoadMy = Nothing
                    Clone.TotalLoadMz = Nothing
                End If
            Catch ex As Exception
            End Try


        End Function
        ''' <summary>
        ''' Replaces the caller's variable with a new clone. The object L2 referred to before is not
        ''' changed, so any other reference to it still sees the old values.
        ''' </summary>
        Public Sub CopyTo(ByRef L2 As LoadGroup)
            If L2 Is Nothing Then L2 = New LoadGroup
            L2 = Clone()
        End Sub

        ''' <summary>
        ''' Appends one stage to every load, each copying its own last stage. It then grows the nine
        ''' result arrays with Preserve to match the new stage count of the first load and copies
        ''' the previous totals into the new slot. With three stages, iMax becomes 3 and slot 3
        ''' takes the values of slot 2. On Error Resume Next silently skips a failing step, such as
        ''' reading MyLoads(0) from an empty list.
        ''' </summary>
        Public Sub AddStage()
            On Error Resume Next

            If IsNothing(MyLoads) = False Then
                Dim i, iMax As Integer
                iMax = MyLoads.Count - 1
                For i = 0 To iMax
                    MyLoads(i).AddStage()
                Next
                ' The new length is read from the first load after all loads have been extended,
                ' so the loads are expected to share one stage count.
                iMax = MyLoads(0).VAL.Count - 1
                ReDim Preserve TotalLoadXmax(iMax), TotalLoadXmin(iMax), TotalLoadZcomp(iMax), TotalLoadZtension(iMax)
                ReDim Preserve TotalLoadMx(iMax), TotalLoadYmax(iMax), TotalLoadYmin(iMax), TotalLoadMy(iMax), TotalLoadMz(iMax)
                TotalLoadXmax(iMax) = TotalLoadXmax(iMax - 1)
                TotalLoadXmin(iMax) = TotalLoadXmin(iMax - 1)
                TotalLoadZcomp(iMax) = TotalLoadZcomp(iMax - 1)
                TotalLoadZtension(iMax) = TotalLoadZtension(iMax - 1)
                TotalLoadMx(iMax) = TotalLoadMx(iMax - 1)
                TotalLoadYmax(iMax) = TotalLoadYmax(iMax - 1)
                TotalLoadYmin(iMax) = TotalLoadYmin(iMax - 1)
                TotalLoadMy(iMax) = TotalLoadMy(iMax - 1)
                TotalLoadMz(iMax) = TotalLoadMz(iMax - 1)
            End If
        End Sub
        ''' <summary>
        ''' Removes stage iST from every load. Only the loads change: the TotalLoad arrays keep
        ''' their old length and order until they are recalculated.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            On Error Resume Next
            If IsNothing(MyLoads) = False Then
                Dim i, iMax As Integer
                iMax = MyLoads.Count - 1
                For i = 0 To iMax
                    MyLoads(i).DeleteStage(iST)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Inserts a copy of stage iST at position iST in every load, moving later stages up by
        ''' one; the result arrays are not shifted here.
        ''' </summary>
        Public Sub InsertStage(ByRef iST As Integer)
            On Error Resume Next
            If IsNothing(MyLoads) = False Then
                Dim i, iMax As Integer
                iMax = MyLoads.Count - 1
                For i = 0 To iMax
                    MyLoads(i).InsertStage(iST)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies forces, moments and the active flag from stage i1 to stage i2 in every load.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer)
            On Error Resume Next
            If IsNothing(MyLoads) = False Then
                Dim i, iMax As Integer
                iMax = MyLoads.Count - 1
                For i = 0 To iMax
                    MyLoads(i).CopyStage(i1, i2, True)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Converts the group to new units: lengths by U.L, forces by U.F and moments by U.M. Here
        ''' only the position is rounded, to U.rL decimals; each load rounds its own values, and the
        ''' stored totals are scaled without rounding. For X 10 and U.L 0.3048 the new X is 3.048.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, DoRound As Boolean)
            On Error Resume Next

            X *= U.L : Y *= U.L : Z *= U.L
            Dim i As Integer
            For i = 0 To MyLoads.Count - 1
                MyLoads(i).ModifyUnits(U, DoRound)
            Next
            If DoRound Then
                X = Math.Round(X, U.rL) : Y = Math.Round(Y, U.rL) : Z = Math.Round(Z, U.rL)
            End If
            ' The loop bound comes from TotalLoadZcomp alone, so all nine arrays are expected to
            ' share its length; if it is Nothing, the error handler skips the loop.
            For i = 0 To TotalLoadZcomp.GetUpperBound(0)
                TotalLoadZcomp(i) *= U.F
                TotalLoadZtension(i) *= U.F
                TotalLoadXmax(i) *= U.F
                TotalLoadXmin(i) *= U.F
                TotalLoadMx(i) *= U.M
                TotalLoadYmax(i) *= U.F
                TotalLoadYmin(i) *= U.F
                TotalLoadMy(i) *= U.M
                TotalLoadMz(i) *= U.M
            Next
        End Sub

        ''' <summary>
        ''' Removes the load at index i. An out-of-range index jumps to L0 and leaves the list
        ''' unchanged without raising an error.
        ''' </summary>
        Public Sub DeleteLoad(ByVal i As Integer)
            On Error GoTo L0
            If IsNothing(MyLoads) = False Then MyLoads.RemoveAt(i)
L0:
        End Sub
        ''' <summary>
        ''' Appends a load with nST+1 stages (ResetStages sets the upper index to nST), Type 1,
        ''' active in every stage, FX 0 and FZ 1, placed at the group's position. The name counts
        ''' from 1: with two existing loads ilast is 2 and the new load is named "Load 3". The setup
        ''' order matches the constructor, because the state setters loop over the stage list that
        ''' ResetStages creates.
        ''' </summary>
        Public Sub AddLoad(ByVal nST As Integer)
            Dim ilast As Integer = -1
            If IsNothing(MyLoads) = False Then ilast = MyLoads.Count - 1
            ilast = ilast + 1
            MyLoads.Add(New BasicLoad)
            MyLoads(ilast).ResetStages(nST)
            MyLoads(ilast).Type = 1
            MyLoads(ilast).Name = "Load " & ilast + 1
            MyLoads(ilast).SetIsPermanent()
            MyLoads(ilast).SetActiveState(True)
            MyLoads(ilast).SetLoadsStages(0, 1)
            'assign the correct x/y/z
            MyLoads(ilast).x = X
            MyLoads(ilast).y = Y
            MyLoads(ilast).z = Z
        End Sub
        ''' <summary>
        ''' Draws the factored totals of stage MyStage at the group's position. OptCombineLatAxial
        ''' chooses between one combined arrow (horizontal plus compression) and two arrows (axial
        ''' and horizontal). OptShowY switches the horizontal part from the X totals to the Y
        ''' totals. This overload draws only TotalLoadZcomp for the axial part, and the result
        ''' arrays must already hold MyStage.
        ''' </summary>
        Public Overloads Sub Draw(ByRef g As Graphics,
                                  ByVal MyStage As Integer,
                                  ByVal Xo As Integer,
                                  ByVal Yo As Integer,
                                  ByRef MyG As GraphSetting,
                                  ByVal MyI As ProjectInformation,
                                  ByVal SCLLOAD As Double,
                                  ByRef ShowTransparentB As Boolean,
                                  ByRef TranLevel As Integer,
                                  ByRef MyFont As Font,
                                  ByRef OptCombineLatAxial As Boolean,
                                  ByRef OptShowY As Boolean)
            '  'find scales

            Dim myscl As Double = SCLLOAD
            Dim sARC As Integer = 8

            Dim PEN1 As New Pen(Color.DimGray)
            Dim BR1 As New SolidBrush(Color.Red)

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim iX, iZ As Integer, Xmn As Double, Ymn As Double
            ' Each axis maps as screen = origin + (value - start) * sign * scale; reversing an
            ' axis flips the sign and measures from the other limit. For Xmin 0, X 5, ScaleX 10
            ' and Xo 50, mX is 100. With ReverseX and Xmax 20 it is 50 + (5-20)*-1*10 = 200.
            If MyG.ReverseX = False Then
                iX = 1 : Xmn = MyG.Xmin
            Else
                iX = -1 : Xmn = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                iZ = 1 : Ymn = MyG.Ymin
            Else
                iZ = -1 : Ymn = MyG.Ymax
            End If
            '   'write data
            PEN1.Width = 1
            Dim mX As Integer = Xo + (X - Xmn) * iX * SCLX
            Dim mZ As Integer = Yo + (Z - Ymn) * iZ * SCLY

            PEN1.Color = Color.Red

            Dim theta, Cmag As Double

            ' RES_LOAD_EDGE is the horizontal total for the positive direction and
            ' RES_LOAD_EDGE_Min the one for the negative direction, both from X or both from Y
            ' depending on OptShowY.
            Dim RES_LOAD_EDGE As Double = TotalLoadXmax(MyStage)
            Dim RES_LOAD_EDGE_Min As Double = TotalLoadXmin(MyStage)
            If OptShowY = True Then
                RES_LOAD_EDGE = TotalLoadYmax(MyStage)
                RES_LOAD_EDGE_Min = TotalLoadYmin(MyStage)
            End If
            Dim MySER1 As DataSeriesSettings
            Try
                ' Direction of the combined horizontal and compression vector; if FindAnglefromX
                ' throws, theta keeps 0.
                theta = Mod_Math.FindAnglefromX(RES_LOAD_EDGE, TotalLoadZcomp(MyStage), 0.0, 0.0)
            Catch e1 As Exception
            End Try
            MySER1.MarkSize = 3
            PEN1.Width = 2
            PEN1.Color = Color.Red
            PEN1.DashStyle = Drawing2D.DashStyle.Solid
            MySER1.ForeColor = Color.Red
            MySER1.BackColor = Color.White
            MySER1.UseBackColor = True
            MySER1.MarkSize = 4
            MySER1.MarkStyle = 4
            ' Transparency replaces only the alpha channel with TranLevel, keeping the red, green
            ' and blue of the chosen colours.
            If ShowTransparentB = True Then
                PEN1.Color = Color.FromArgb(TranLevel, PEN1.Color.R, PEN1.Color.G, PEN1.Color.B)
                BR1.Color = Color.FromArgb(TranLevel, BR1.Color.R, BR1.Color.G, BR1.Color.B)
            End If
            If OptCombineLatAxial = True Then
                ' Combined mode: the magnitude is the vector length rounded to 3 decimals, so
                ' horizontal 3 and compression 4 give 5. It is drawn at theta with length Cmag *
                ' SCLLOAD and labelled with the force unit.
                Cmag = Math.Round((RES_LOAD_EDGE ^ 2 + TotalLoadZcomp(MyStage) ^ 2) ^ 0.5, 3)
                MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Cmag & " " & MyI.UnitF, PEN1, MyFont)
            Else
                ' Separate mode: the axial arrow takes the angle of a purely vertical vector with
                ' the compression's sign, and its length comes from the absolute compression.
                theta = Mod_Math.FindAnglefromX(0.0, TotalLoadZcomp(MyStage), 0.0, 0.0)
                Cmag = Math.Round(Math.Abs(TotalLoadZcomp(MyStage)), 3)
                MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Cmag & " " & MyI.UnitF, PEN1, MyFont)
                theta = 0
                ' The horizontal arrow is drawn at angle 0 when either horizontal total is
                ' non-zero. It uses the total with the larger magnitude and keeps its sign, so a
                ' negative total gives a negative length, while the label shows the absolute
                ' value. With Xmax 3 and Xmin -5, Cmag is -5 and the label reads 5.
                If RES_LOAD_EDGE <> 0 Or RES_LOAD_EDGE_Min <> 0 Then
                    If Math.Abs(RES_LOAD_EDGE) >= Math.Abs(RES_LOAD_EDGE_Min) Then
                        Cmag = Math.Round(RES_LOAD_EDGE, 3)
                    Else
                        Cmag = Math.Round(RES_LOAD_EDGE_Min, 3)
                    End If

                    MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Math.Abs(Cmag) & " " & MyI.UnitF, PEN1, MyFont)
                End If
            End If

            '   'draw symbol
            MODgraphs.DrawMark(g, mX, mZ, MySER1)
            PEN1.Dispose()
            BR1.Dispose()
        End Sub
        ''' <summary>
        ''' Drawing for an inclined pile. OptShowTensionB picks the tension totals instead of
        ''' compression, and OptAxisShow above 0 picks the Y horizontal totals. Axial directions are
        ''' rotated by MySP.Angle, and the horizontal arrow is skipped when its rounded magnitude is
        ''' 0.
        ''' </summary>
        Public Overloads Sub Draw(ByRef g As Graphics,
                                   ByVal MyStage As Integer,
                                   ByVal Xo As Integer,
                                   ByVal Yo As Integer,
                                   ByRef MyG As GraphSetting,
                                   ByVal MyI As ProjectInformation,
                                   ByVal SCLLOAD As Double,
                                   ByRef ShowTransparentB As Boolean,
                                   ByRef TranLevel As Integer,
                                   ByRef MyFont As Font,
                                   ByRef MySP As Helical_Pile,
                                   ByRef OptShowTensionB As Boolean,
                                   ByRef OptCombineLatAxial As Boolean,
                                   ByRef OptAxisShow As Integer)
            '  'find scales

            Dim myscl As Double = SCLLOAD
            Dim theta As Double
            Dim sARC As Integer = 8

            Dim PEN1 As New Pen(Color.DimGray)
            Dim BR1 As New SolidBrush(Color.Red)

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim iX, iZ As Integer, Xmn As Double, Ymn As Double
            If MyG.ReverseX = False Then
                iX = 1 : Xmn = MyG.Xmin
            Else
                iX = -1 : Xmn = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                iZ = 1 : Ymn = MyG.Ymin
            Else
                iZ = -1 : Ymn = MyG.Ymax
            End If
            '   'write data
            PEN1.Width = 1
            Dim mX As Integer = Xo + (X - Xmn) * iX * SCLX
            Dim mZ As Integer = Yo + (Z - Ymn) * iZ * SCLY

            PEN1.Color = Color.Red

            Dim Cmag As Double

            Dim RES_LOAD_EDGE As Double = TotalLoadXmax(MyStage)
            Dim RES_LOAD_EDGE_Min As Double = TotalLoadXmin(MyStage)
            If OptAxisShow > 0 Then
                RES_LOAD_EDGE = TotalLoadYmax(MyStage)
                RES_LOAD_EDGE_Min = TotalLoadYmin(MyStage)
            End If
            Dim MySER1 As DataSeriesSettings
            ' OptShowTensionB = 0 holds when the Boolean is False, so False means compression
            ' throughout this method; if the angle calculation throws, theta keeps 0.
            Try
                'calculate the angle theta
                If OptShowTensionB = 0 Then
                    theta = Mod_Math.FindAnglefromX(RES_LOAD_EDGE, TotalLoadZcomp(MyStage), 0.0, 0.0)
                Else
                    theta = Mod_Math.FindAnglefromX(RES_LOAD_EDGE, TotalLoadZtension(MyStage), 0.0, 0.0)
                End If
                ' Adds MySP.Angle as a screen angle: 90 minus the angle in degrees, turned into
                ' radians, with its tangent stretched by ScaleX/ScaleY so that unequal axis scales
                ' keep the drawn slope. For Angle 90 the added term is 0; for Angle 45 with equal
                ' scales it is atan(1) = pi/4.
                theta = theta +
                            Math.Atan(Math.Tan(Math.PI / 2 - MySP.Angle * Math.PI / 180) * MyG.ScaleX / MyG.ScaleY)

            Catch e1 As Exception
            End Try
            MySER1.MarkSize = 3
            PEN1.Width = 2
            PEN1.Color = Color.Red
            PEN1.DashStyle = Drawing2D.DashStyle.Solid
            MySER1.ForeColor = Color.Red
            MySER1.BackColor = Color.White
            MySER1.UseBackColor = True
            MySER1.MarkSize = 4
            MySER1.MarkStyle = 4
            If ShowTransparentB = True Then
                PEN1.Color = Color.FromArgb(TranLevel, PEN1.Color.R, PEN1.Color.G, PEN1.Color.B)
                BR1.Color = Color.FromArgb(TranLevel, BR1.Color.R, BR1.Color.G, BR1.Color.B)
            End If
            If OptCombineLatAxial = True Then
                If OptShowTensionB = 0 Then
                    Cmag = Math.Round((RES_LOAD_EDGE ^ 2 + TotalLoadZcomp(MyStage) ^ 2) ^ 0.5, 3)
                Else
                    Cmag = Math.Round((RES_LOAD_EDGE ^ 2 + TotalLoadZtension(MyStage) ^ 2) ^ 0.5, 3)
                End If
                MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Cmag & " " & MyI.UnitF, PEN1, MyFont)
            Else
                If OptShowTensionB = 0 Then
                    theta = Mod_Math.FindAnglefromX(0.0, TotalLoadZcomp(MyStage), 0.0, 0.0)
                    ' In this branch the axial magnitude is not rounded, so its label can show
                    ' more than 3 decimals.
                    Cmag = Math.Abs(TotalLoadZcomp(MyStage))
                Else
                    theta = Mod_Math.FindAnglefromX(0.0, TotalLoadZtension(MyStage), 0.0, 0.0)
                    Cmag = Math.Abs(TotalLoadZtension(MyStage))
                End If
                theta = theta +
                            Math.Atan(Math.Tan(Math.PI / 2 - MySP.Angle * Math.PI / 180) * MyG.ScaleX / MyG.ScaleY)
                MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Cmag & " " & MyI.UnitF, PEN1, MyFont)
                ' The horizontal arrow is not rotated by the pile angle, because theta is set back
                ' to 0 here.
                theta = 0
                If RES_LOAD_EDGE <> 0 Or RES_LOAD_EDGE_Min <> 0 Then
                    If Math.Abs(RES_LOAD_EDGE) >= Math.Abs(RES_LOAD_EDGE_Min) Then
                        Cmag = Math.Round(RES_LOAD_EDGE, 3)
                    Else
                        Cmag = Math.Round(RES_LOAD_EDGE_Min, 3)
                    End If
                    If Cmag <> 0 Then
                        MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Math.Abs(Cmag) & " " & MyI.UnitF, PEN1, MyFont)
                    End If
                End If
            End If

            '   'draw symbol
            MODgraphs.DrawMark(g, mX, mZ, MySER1)
            PEN1.Dispose()
            BR1.Dispose()

        End Sub

        ''' <summary>
        ''' Returns True to select tension for stage MyN and False otherwise. The result is False
        ''' while DS.IsCalculated is False. Once it is True, ShowTensionB forces True; otherwise
        ''' ShowCriticalB picks tension when SP.StressCheckGEOtension(MyN) is larger than the
        ''' compression check value. Compression 0.6 and tension 0.8 give True, and equal values
        ''' give False.
        ''' </summary>
        Public Function DetermineLoadDirection(ByRef MyN As Integer,
                                               ByRef DS As DesignSection,
                                               ByRef SP As HelicalPileResults,
                                               ByRef ShowCriticalB As Boolean, ByRef ShowTensionB As Boolean) As Boolean
            DetermineLoadDirection = False
            If DS.IsCalculated = True Then
                If ShowTensionB = True Then
                    DetermineLoadDirection = True
                ElseIf ShowCriticalB = True Then
                    If SP.StressCheckGEOcomp(MyN) < SP.StressCheckGEOtension(MyN) Then DetermineLoadDirection = True
                End If
            End If
        End Function

        ''' <summary>
        ''' Draws the Mx total of stage MyN as a small ring, a 20-pixel line to the right and an
        ''' angled leader. The leader is labelled with the value rounded to 3 decimals and the
        ''' moment unit. Nothing is drawn when the total is exactly 0.
        ''' </summary>
        Public Sub DrawMoment(ByRef g As Graphics,
                          ByRef MyN As Integer,
                          ByRef SCLX As Double,
                          ByRef SCLY As Double,
                          ByRef Xo As Double,
                          ByRef Zo As Double,
                          ByRef MyI As ProjectInformation,
                          ByRef SCLP As Double, ByRef MyF As Font)
            If TotalLoadMx(MyN) = 0 Then Exit Sub
            Dim PENC As Color = Color.Red
            Dim PEN1 As New Pen(Color.Red)
            Dim BR2 As New SolidBrush(Color.White)
            Dim MySER1 As New DataSeriesSettings

            MySER1.AutoLine = False
            MySER1.MarkStyle = 1
            MySER1.MyPen = New Pen(Color.DarkGray)
            MySER1.MyPen.Width = 2
            MySER1.UseBackColor = True
            MySER1.BackColor = Color.White
            MySER1.ForeColor = Color.DarkGray
            Dim Cmag As String
            ' Unlike Draw, the position comes from MyI.Left and MyI.Top: mZ = Zo + (MyI.Top - Z) *
            ' SCLY. So Z equal to Top lands at Zo, and a larger Z gives a smaller mZ when SCLY is
            ' positive.
            Dim mX As Double = Xo + SCLX * (X - MyI.Left)
            Dim mZ As Double = Zo + (MyI.Top - Z) * SCLY
            Cmag = Math.Round(TotalLoadMx(MyN), 3) & " " & MyI.UnitM
            PENC = Color.Red
            PEN1.Color = Color.Red
            MySER1.ForeColor = Color.Red
            Dim sx1, sy1, sx2, sy2 As Integer
            sx1 = CInt(mX) : sy1 = CInt(mZ) : sx2 = sx1 + 20 : sy2 = sy1
            Dim PX1, Py1 As Single

            ' The ring is 6 pixels wide, so its top-left corner is set 3 pixels up and 3 pixels
            ' left of the point to centre it there.
            PX1 = mX - 3 : Py1 = mZ - 3


            g.FillEllipse(BR2, PX1, Py1, 6, 6)
            g.DrawEllipse(PEN1, PX1, Py1, 6, 6)
            g.DrawLine(PEN1, sx1, sy1, sx2, sy2)

            ' The leader leans at -pi/4 for a positive moment and at +pi/4 for a negative one, so
            ' the direction shows the sign.
            If TotalLoadMx(MyN) > 0 Then
                MODgraphs.DrawLeaderAngle(g, mX, mZ, 0, -Math.PI / 4, 2, 10.0, 20, Cmag, PENC, MyF)
            ElseIf TotalLoadMx(MyN) < 0 Then
                MODgraphs.DrawLeaderAngle(g, mX, mZ, 0, Math.PI / 4, 2, 10.0, 20, Cmag, PENC, MyF)
            End If

        End Sub

        ''' <summary>
        ''' Sets the active flag on stages i1 to i2 for every load; each load limits i2 to its own
        ''' last stage.
        ''' </summary>
        Public Sub SetActive(ByVal val As Boolean, ByVal i1 As Integer, ByVal i2 As Integer)
            For Each mLoad As BasicLoad In MyLoads
                mLoad.SetActiveState(val, i1, i2)
            Next
        End Sub
    End Class
    ''' <summary>
    ''' One load at a point, with one StagePointLoad per stage in VAL. Type chooses the partial
    ''' factors used by CalculateStageLoad. The stage accessors below limit the index to the last
    ''' entry of VAL, so VAL must keep at least one entry.
    ''' </summary>
    Public Class BasicLoad
        Public Name As String
        ''' <summary>
        ''' New instances start with an empty list, which ResetStages, AddStage or ReadFromXML must
        ''' fill before any stage accessor is called.
        ''' </summary>
        Public VAL As New List(Of StagePointLoad)
        Public x As Double
        Public z As Double
        Public y As Double
        Public Li As Double
        Public IsPermanent As Boolean
        ''' <summary>
        ''' Chooses the factor pair in CalculateStageLoad and decides whether SetIsPermanent marks
        ''' the load as permanent.
        ''' </summary>
        Public Type As Integer
        Public LoadIsULT As Boolean
        Public IsSameAllStages As Boolean = True
        ''' <summary>
        ''' Loads with this flag set are left out of every LoadGroup total.
        ''' </summary>
        Public isDynamicExcitation As Boolean = False
        Public excitationMultiplierId As Integer = 0
        ''' <summary>
        ''' Compared with the tag given to the shared ReturnListMatchingExternalConnectionTag
        ''' functions below.
        ''' </summary>
        Public ExternalLoadConnectionTag As String = ""
        ''' <summary>
        ''' Writes the scalar fields, then a Stages element holding the highest stage index, then
        ''' the stages as a StagePointLoadList with ID "List". An empty or Nothing VAL first gets
        ''' one default entry, so this call changes the load and Stages is never below 0.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("BasicLoad")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("x", x)
            w.WriteElementString("y", y)
            w.WriteElementString("z", z)
            w.WriteElementString("IsPermanent", IsPermanent)
            w.WriteElementString("Type", Type)
            w.WriteElementString("LoadIsULT", LoadIsULT)
            w.WriteElementString("IsSameAllStages", IsSameAllStages)
            w.WriteElementString("isDynamicExcitation", isDynamicExcitation)
            w.WriteElementString("excitationMultiplierId", excitationMultiplierId)
            w.WriteElementString("ExternalLoadConnectionTag", ExternalLoadConnectionTag)

            Dim imax As Integer = -1

            If IsNothing(VAL) Then VAL = New List(Of StagePointLoad)
            If VAL.Count = 0 Then VAL.Add(New StagePointLoad)
            imax = VAL.Count - 1
            w.WriteElementString("Stages", imax)

            StagePointLoad.WriteXMLlist(w, VAL, "List", "StagePointLoadList")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Accepts two stage layouts. In one, a Stages count is followed by StageConditions
        ''' elements filled by index; in the other, a StagePointLoadList replaces VAL outright. VAL
        ''' is not cleared first, so if neither layout appears the existing stages stay. Values are
        ''' converted from text implicitly, with no error handler.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As XmlNode)
            Dim j As Integer
            For Each xM As XmlNode In XL.ChildNodes
                Select Case xM.LocalName
                    Case "Name"
                        Name = xM.InnerText
                    Case "x"
                        x = xM.InnerText
                    Case "y"
                        y = xM.InnerText
                    Case "z"
                        z = xM.InnerText
                    Case "IsPermanent"
                        IsPermanent = xM.InnerText
                    Case "Type"
                        Type = xM.InnerText
                    Case "LoadIsULT"
                        LoadIsULT = xM.InnerText
                    Case "IsSameAllStages"
                        IsSameAllStages = xM.InnerText
                    Case "isDynamicExcitation"
                        isDynamicExcitation = xM.InnerText
                    Case "excitationMultiplierId"
                        excitationMultiplierId = xM.InnerText
                    Case "ExternalLoadConnectionTag"
                        ExternalLoadConnectionTag = xM.InnerText
                    Case "Stages"
                        ' Stages holds the highest index, floored at 0, so the new list always has
                        ' at least one default entry; Stages 2 gives three entries.
                        Dim IMAX As Integer = Math.Max(CInt(xM.InnerText), 0)
                        VAL = New List(Of StagePointLoad)
                        For i As Integer = 0 To IMAX : VAL.Add(New StagePointLoad) : Next
                    ' StageConditions indexes VAL by its ID, so Stages must appear earlier. In
                    ' this layout the element FY is stored in FZ and the element FPLANY in FY,
                    ' while MX and MY go to Mxx and Myy; Mzz is not read.
                    Case "StageConditions"
                        j = xM.Attributes("ID").InnerText
                        For Each xMch As XmlNode In xM.ChildNodes
                            Select Case xMch.LocalName
                                Case "IsActive"
                                    VAL(j).IsActive = xMch.InnerText
                                Case "FX"
                                    VAL(j).FX = xMch.InnerText
                                Case "FY"
                                    VAL(j).FZ = xMch.InnerText
                                Case "FPLANY"
                                    VAL(j).FY = xMch.InnerText
                                Case "MX"
                                    VAL(j).Mxx = xMch.InnerText
                                Case "MY"
                                    VAL(j).Myy = xMch.InnerText
                            End Select
                        Next
                    ' ReadXMLlist assigns a new list to VAL through ByRef, so the length of that
                    ' list, not the Stages count, sets the number of stages.
                    Case "StagePointLoadList"
                        '1)   Fx As Double
                        '2)   Fy As Double
                        '3)   Fz As Double
                        '4)   Mxx As Double
                        '5)   Myy As Double
                        '6)   Mzz As Double

                        StagePointLoad.ReadXMLlist(xM.ChildNodes, VAL)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Marks Type 0 and Types 3 to 11 as permanent, and every other type, including 1 and 2, as
        ''' not permanent. It reads Type, so call it after Type is set, as the constructor and
        ''' AddLoad do.
        ''' </summary>
        Public Sub SetIsPermanent()
            IsPermanent = False
            Select Case Type
                Case 0 : IsPermanent = True
                Case 3
                    IsPermanent = True
                Case 4
                    IsPermanent = True
                Case 5
                    IsPermanent = True
                Case 6
                    IsPermanent = True
                Case 7
                    IsPermanent = True
                Case 8
                    IsPermanent = True
                Case 9
                    IsPermanent = True
                Case 10
                    IsPermanent = True
                Case 11
                    IsPermanent = True
            End Select
        End Sub

        ''' <summary>
        ''' Makes VAL hold exactly nST+1 entries, either by trimming from the end or by appending
        ''' default entries that are inactive and zero. Entries below the new size keep their
        ''' values. A list of 5 with nST 2 loses indices 4 and 3, and a list of 1 with nST 3 gains
        ''' three entries.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)
            Dim imax As Integer = VAL.Count - 1
            If nST = imax Then Exit Sub

            If nST < imax Then
                For i As Integer = imax To nST + 1 Step -1
                    VAL.RemoveAt(i)
                Next
            Else
                For i As Integer = imax + 1 To nST
                    VAL.Add(New StagePointLoad)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Removes stage iST. An out-of-range index is swallowed by On Error Resume Next and leaves
        ''' VAL unchanged.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            On Error Resume Next
            Dim imax As Integer = VAL.Count - 1
            If imax < 0 Then Exit Sub
            VAL.RemoveAt(iST)
        End Sub
        ''' <summary>
        ''' Appends a clone of the last stage; if the list is empty, it adds one default entry
        ''' marked active instead.
        ''' </summary>
        Public Sub AddStage()
            Dim temp As New StagePointLoad, iNloads As Integer = VAL.Count - 1
            If iNloads < 0 Then
                temp.IsActive = True
                VAL.Add(temp)
                Exit Sub
            End If
            temp = VAL(iNloads).Clone
            VAL.Add(temp)
        End Sub
        ''' <summary>
        ''' Replaces the ByRef argument with a deep clone instead of filling in the object that was
        ''' passed.
        ''' </summary>
        Public Sub CopyTo(ByRef B2 As BasicLoad)
            B2 = Clone()
        End Sub
        ''' <summary>
        ''' Deep copy: the scalar fields are copied and each stage is cloned, so the copy's VAL
        ''' shares no StagePointLoad with this load.
        ''' </summary>
        Public Function Clone() As BasicLoad
            'Return new copy of Me
            On Error Resume Next
            Clone = New BasicLoad
            Clone.Name = Name
            Clone.x = x
            Clone.y = y
            Clone.z = z
            Clone.isDynamicExcitation = isDynamicExcitation
            Clone.excitationMultiplierId = excitationMultiplierId
            Clone.Type = Type
            Clone.LoadIsULT = LoadIsULT
            Clone.IsPermanent = IsPermanent
            Clone.IsSameAllStages = IsSameAllStages
            Clone.ExternalLoadConnectionTag = ExternalLoadConnectionTag
            For Each mval In VAL
                Clone.VAL.Add(mval.Clone)
            Next
        End Function
        ''' <summary>
        ''' Copies the forces and moments of stage i1 into stage i2, plus IsActive when
        ''' optCopyActive is set. Values are read through the limited accessors, so an i1 past the
        ''' end copies the last stage. An invalid i2 makes each assignment fail and be skipped.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer, ByVal optCopyActive As Boolean)
            On Error Resume Next


            VAL(i2).FX = FX(i1)
            VAL(i2).FY = FY(i1)
            VAL(i2).FZ = FZ(i1)
            VAL(i2).Mxx = Mx(i1)
            VAL(i2).Myy = Me.My(i1)
            VAL(i2).Mzz = Mz(i1)
            If optCopyActive = True Then VAL(i2).IsActive = IsActive(i1)
        End Sub
        ''' <summary>
        ''' Inserts a clone of stage i1 at position i1, so the old stage moves to i1+1 and both
        ''' indexes hold equal values. i1 must be an existing index, since there is no error handler
        ''' here.
        ''' </summary>
        Public Sub InsertStage(ByRef i1 As Integer)
            Dim T As New StagePointLoad

            T = VAL(i1).Clone
            VAL.Insert(i1, T)
        End Sub

        ''' <summary>
        ''' Writes the same forces and moments into every stage. The arguments come in the order FX,
        ''' FZ, MX, FY, MY, MZ, which differs from the field order.
        ''' </summary>
        Public Sub PassSameLoadToAllStages(ByRef FX1 As Double, ByRef FZ1 As Double, ByRef MX1 As Double, ByRef FY1 As Double, ByRef MY1 As Double, ByRef MZ1 As Double)
            Dim i, imax As Integer

            imax = VAL.Count - 1
            For i = 0 To imax
                VAL(i).FX = FX1
                VAL(i).FZ = FZ1
                VAL(i).Mxx = MX1
                VAL(i).FY = FY1
                VAL(i).Myy = MY1
                VAL(i).Mzz = MZ1
            Next
        End Sub
        ''' <summary>
        ''' Scales the position by U.L, forces by U.F and moments by U.M, then optionally rounds
        ''' them to U.rL, U.rF and U.rM decimals. The rounding step reads values back through the
        ''' accessors, which return VAL(i) exactly because i stays within the list.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, DoRound As Boolean)
            On Error Resume Next
            Dim i As Integer
            Me.x *= U.L : y *= U.L : z *= U.L
            For i = 0 To VAL.Count - 1
                VAL(i).FZ *= U.F : VAL(i).FY *= U.F : VAL(i).FX *= U.F
                VAL(i).Mxx *= U.M : VAL(i).Myy *= U.M : VAL(i).Mzz *= U.M
            Next
            If DoRound = True Then
                Me.x = Math.Round(Me.x, U.rL) : y = Math.Round(y, U.rL) : z = Math.Round(z, U.rL)
                For i = 0 To VAL.Count - 1
                    VAL(i).FZ = Math.Round(FZ(i), U.rF) : VAL(i).FY = Math.Round(FY(i), U.rF) : VAL(i).FX = Math.Round(FX(i), U.rF)
                    VAL(i).Myy = Math.Round(Me.My(i), U.rM) : VAL(i).Mxx = Math.Round(Mx(i), U.rM) : VAL(i).Mzz = Math.Round(Mz(i), U.rM)
                Next
            End If
        End Sub
        Public Sub SetActiveState(ByRef MyVal As Boolean)
            On Error Resume Next
            For i As Integer = 0 To VAL.Count - 1
                VAL(i).IsActive = MyVal
            Next
        End Sub
        ''' <summary>
        ''' Sets the flag on stages i1 through i2, limiting only the upper end to the last index of
        ''' VAL; i2 of 10 on a three-stage load affects stages i1 to 2.
        ''' </summary>
        Public Sub SetActiveState(ByRef MyVal As Boolean, ByRef i1 As Integer, ByRef i2 As Integer)
            On Error Resume Next
            For i As Integer = i1 To Math.Min(i2, VAL.Count - 1)
                VAL(i).IsActive = MyVal
            Next
        End Sub
        ''' <summary>
        ''' Sets FX to MyValX and FZ to MyValY on every stage; the argument named Y goes into FZ.
        ''' </summary>
        Public Sub SetLoadsStages(ByRef MyValX As Double, ByRef MyValY As Double)
            SetLoadsStages(MyValX, MyValY, 0, VAL.Count - 1)
        End Sub
        ''' <summary>
        ''' Ranged form of the setter above, with i2 limited to the last stage.
        ''' </summary>
        Public Sub SetLoadsStages(ByRef MyValX As Double, ByRef MyValY As Double, ByRef i1 As Integer, ByRef i2 As Integer)
            On Error Resume Next
            For i As Integer = i1 To Math.Min(i2, VAL.Count - 1)
                VAL(i).FX = MyValX
                VAL(i).FZ = MyValY
            Next

        End Sub
        ''' <summary>
        ''' Returns MyF multiplied by a partial factor taken from S, chosen by the load's Type and
        ''' by sign. A load that is inactive at stage MyN1 (limited to the last stage) returns 0
        ''' before any factor is looked up. Both factors start at 1, so a Type that no branch below
        ''' handles leaves MyF unchanged.
        ''' </summary>
        Public Function CalculateStageLoad(ByRef MyF As Double, ByRef S As SoilCodeCase, ByRef POS_DIR As Integer, ByRef MyN1 As Integer) As Double
            Dim FvaluePlus As Double = 1, FvalueMinus As Double = 1
            Select Case IsActive(Math.Min(MyN1, VAL.Count - 1))
                Case False : Return 0.0
            End Select
            ' Without the extended AASHTO flag, Types 0 and 3 to 11 use the F_LP pair, and Types 1
            ' and 12 to 26 use the F_LV pair. Type 2 pairs F_EQ with 0, so the opposite-sign part
            ' of a Type 2 load gives 0: MyF 100 with POS_DIR -1 returns 0.
            If S.UseExtendedAASHTOdefinitions = False Then
                Select Case Type
                    Case 0 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 1 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 2 : FvaluePlus = S.F_EQ : FvalueMinus = 0
                    Case 3 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 4 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 5 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 6 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 7 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 8 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 9 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 10 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 11 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 12 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 13 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 14 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 15 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 16 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 17 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 18 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 19 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 20 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 21 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 22 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 23 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 24 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 25 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 26 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                End Select
            Else
                'use extended AASHTO definitions

                Select Case Type
                    ' With the extended flag, each Type from 0 to 26 has its own ValMax/ValMin
                    ' pair, except Type 20, which keeps the F_LV pair.
                    Case 0 : FvaluePlus = S.FS_DeadLoad.ValMax : FvalueMinus = S.FS_DeadLoad.ValMin
                    Case 1 : FvaluePlus = S.FS_LiveLoad.ValMax : FvalueMinus = S.FS_LiveLoad.ValMin
                    Case 2 : FvaluePlus = S.FS_EQ.ValMax : FvalueMinus = S.FS_EQ.ValMin
                    Case 3 : FvaluePlus = S.FS_CR.ValMax : FvalueMinus = S.FS_CR.ValMin
                    Case 4 : FvaluePlus = S.FS_DW.ValMax : FvalueMinus = S.FS_DW.ValMin
                    Case 5 : FvaluePlus = S.FS_DDRAG.ValMax : FvalueMinus = S.FS_DDRAG.ValMin
                    Case 6 : FvaluePlus = S.FS_EH.ValMax : FvalueMinus = S.FS_EH.ValMin
                    Case 7 : FvaluePlus = S.FS_EL.ValMax : FvalueMinus = S.FS_EL.ValMin
                    Case 8 : FvaluePlus = S.FS_ES.ValMax : FvalueMinus = S.FS_ES.ValMin
                    Case 9 : FvaluePlus = S.FS_EV.ValMax : FvalueMinus = S.FS_EV.ValMin
                    Case 10 : FvaluePlus = S.FS_PS.ValMax : FvalueMinus = S.FS_PS.ValMin
                    Case 11 : FvaluePlus = S.FS_SH.ValMax : FvalueMinus = S.FS_SH.ValMin
                    Case 12 : FvaluePlus = S.FS_BR.ValMax : FvalueMinus = S.FS_BR.ValMin
                    Case 13 : FvaluePlus = S.FS_CE.ValMax : FvalueMinus = S.FS_CE.ValMin
                    Case 14 : FvaluePlus = S.FS_CT.ValMax : FvalueMinus = S.FS_CT.ValMin
                    Case 15 : FvaluePlus = S.FS_CV.ValMax : FvalueMinus = S.FS_CV.ValMin
                    Case 16 : FvaluePlus = S.FS_FR.ValMax : FvalueMinus = S.FS_FR.ValMin
                    Case 17 : FvaluePlus = S.FS_IC.ValMax : FvalueMinus = S.FS_IC.ValMin
                    Case 18 : FvaluePlus = S.FS_IM.ValMax : FvalueMinus = S.FS_IM.ValMin
                    Case 19 : FvaluePlus = S.FS_LS.ValMax : FvalueMinus = S.FS_LS.ValMin
                    Case 20 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 21 : FvaluePlus = S.FS_SE.ValMax : FvalueMinus = S.FS_SE.ValMin
                    Case 22 : FvaluePlus = S.FS_TG.ValMax : FvalueMinus = S.FS_TG.ValMin
                    Case 23 : FvaluePlus = S.FS_TU.ValMax : FvalueMinus = S.FS_TU.ValMin
                    Case 24 : FvaluePlus = S.FS_WA.ValMax : FvalueMinus = S.FS_WA.ValMin
                    Case 25 : FvaluePlus = S.FS_WL.ValMax : FvalueMinus = S.FS_WL.ValMin
                    Case 26 : FvaluePlus = S.FS_WS.ValMax : FvalueMinus = S.FS_WS.ValMin
                End Select

            End If
            ' For Types above 26 with HasExtendedBS_6349_definitions set, Types 27 to 39 get their
            ' own pairs. Without that flag, any such Type starts from the live-load pair
            ' (FS_LiveLoad under the extended flag, otherwise F_LV), and only 37 to 39 are
            ' replaced. The later blocks then override Types 40, 41, 42 to 51 and 54 to 58. Type
            ' 52 therefore keeps factors 1 and 1 when the BS 6349 flag is set, and the live-load
            ' pair when it is not.
            If Type > 26 Then
                If S.HasExtendedBS_6349_definitions = True Then
                    Select Case Type
                        Case 27 : FvaluePlus = S.FS_WT.ValMax : FvalueMinus = S.FS_WT.ValMin
                        Case 28 : FvaluePlus = S.FS_WV.ValMax : FvalueMinus = S.FS_WV.ValMin
                        Case 29 : FvaluePlus = S.FS_FA_T.ValMax : FvalueMinus = S.FS_FA_T.ValMin
                        Case 30 : FvaluePlus = S.FS_FA_C.ValMax : FvalueMinus = S.FS_FA_C.ValMin
                        Case 31 : FvaluePlus = S.FS_FA_L.ValMax : FvalueMinus = S.FS_FA_L.ValMin
                        Case 32 : FvaluePlus = S.FS_FA_B.ValMax : FvalueMinus = S.FS_FA_B.ValMin
                        Case 33 : FvaluePlus = S.FS_BT_D.ValMax : FvalueMinus = S.FS_BT_D.ValMin
                        Case 34 : FvaluePlus = S.FS_MR.ValMax : FvalueMinus = S.FS_MR.ValMin
                        Case 35 : FvaluePlus = S.FS_MR_E.ValMax : FvalueMinus = S.FS_MR_E.ValMin
                        Case 36 : FvaluePlus = S.FS_TH.ValMax : FvalueMinus = S.FS_TH.ValMin
                        Case 37
                            FvaluePlus = S.FS_SNOW.ValMax : FvalueMinus = S.FS_SNOW.ValMin
                        Case 38
                            FvaluePlus = S.FS_CRANE_LL.ValMax : FvalueMinus = S.FS_CRANE_LL.ValMin
                        Case 39
                            FvaluePlus = S.FS_CRANE_DL.ValMax : FvalueMinus = S.FS_CRANE_DL.ValMin
                    End Select
                Else
                    If S.UseExtendedAASHTOdefinitions = True Then 'Extended AASHTO but not Extended BS6349 definitions
                        FvaluePlus = S.FS_LiveLoad.ValMax
                        FvalueMinus = S.FS_LiveLoad.ValMin
                    Else
                        FvaluePlus = S.F_LV
                        FvalueMinus = S.F_LVfavor
                    End If
                    Select Case Type
                        Case 37
                            FvaluePlus = S.FS_SNOW.ValMax : FvalueMinus = S.FS_SNOW.ValMin
                        Case 38
                            FvaluePlus = S.FS_CRANE_LL.ValMax : FvalueMinus = S.FS_CRANE_LL.ValMin
                        Case 39
                            FvaluePlus = S.FS_CRANE_DL.ValMax : FvalueMinus = S.FS_CRANE_DL.ValMin
                    End Select
                End If
                Select Case Type
                    Case 40 : FvaluePlus = S.FS_ICA.ValMax : FvalueMinus = S.FS_ICA.ValMin
                    Case 41
                        FvaluePlus = S.FS_BL.ValMax : FvalueMinus = S.FS_BL.ValMin
                        ' For Type 41, HasAccidentalEC7 replaces the FS_BL pair with the
                        ' FS_AccidentalEC7 pair; both assignments belong to the single-line If.
                        If S.HasAccidentalEC7 = True Then FvaluePlus = S.FS_AccidentalEC7.ValMax : FvalueMinus = S.FS_AccidentalEC7.ValMin
                End Select

                ' Types 42 to 51 take their AS1170 pairs when HasAS1170Factors is set, and the
                ' F_LV pair otherwise.
                If Type >= 42 And Type <= 51 Then
                    If S.HasAS1170Factors = True Then
                        Select Case Type
                            Case 42
                                FvaluePlus = S.FS_AS1170_FLOORS_DISTRIBUTED.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_DISTRIBUTED.ValMin
                            Case 43
                                FvaluePlus = S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMin
                            Case 44
                                FvaluePlus = S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMin
                            Case 45
                                FvaluePlus = S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMin
                            Case 46
                                FvaluePlus = S.FS_AS1170_FLOORS_CONCENTRATED.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_CONCENTRATED.ValMin
                            Case 47
                                FvaluePlus = S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMin
                            Case 48
                                FvaluePlus = S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMin
                            Case 49
                                FvaluePlus = S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMin
                            Case 50
                                FvaluePlus = S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMin
                            Case 51
                                FvaluePlus = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMax : FvalueMinus = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMin
                        End Select

                    Else
                        FvalueMinus = S.F_LVfavor
                        FvaluePlus = S.F_LV
                    End If
                End If

                ' Types 54 to 58 take their AS1170 pairs when HasAS1170Factors is set; otherwise
                ' plus is F_WaterRES and minus is F_WaterDR.
                If Type >= 54 And Type <= 58 Then
                    If S.HasAS1170Factors = True Then
                        Select Case Type
                            Case 54
                                FvaluePlus = S.FS_AS1170_Flp_WellDefined.ValMax : FvalueMinus = S.FS_AS1170_Flp_WellDefined.ValMin
                            Case 55
                                FvaluePlus = S.FS_AS1170_Flp_NotWellDefined.ValMax : FvalueMinus = S.FS_AS1170_Flp_NotWellDefined.ValMin
                            Case 56
                                FvaluePlus = S.FS_AS1170_FPND.ValMax : FvalueMinus = S.FS_AS1170_FPND.ValMin
                            Case 57
                                FvaluePlus = S.FS_AS1170_FeU.ValMax : FvalueMinus = S.FS_AS1170_FeU.ValMin
                            Case 58
                                FvaluePlus = S.FS_AS1170_Fe.ValMax : FvalueMinus = S.FS_AS1170_Fe.ValMin
                        End Select
                    Else
                        FvalueMinus = S.F_WaterDR
                        FvaluePlus = S.F_WaterRES
                    End If

                End If
            End If
            ' Sign rule: when POS_DIR is above 0, a non-negative MyF gets the plus factor and a
            ' negative MyF the minus factor. POS_DIR below 0 swaps that choice, and POS_DIR 0
            ' always uses the plus factor. For MyF -50, plus 1.5 and minus 0.9, POS_DIR 1 gives
            ' -45, POS_DIR -1 gives -75 and POS_DIR 0 gives -75.
            Dim Ftemp As Double = 1
            If POS_DIR > 0 Then
                If MyF >= 0 Then
                    Ftemp = FvaluePlus
                Else
                    Ftemp = FvalueMinus
                End If
            ElseIf POS_DIR < 0 Then
                If MyF >= 0 Then
                    Ftemp = FvalueMinus
                Else
                    Ftemp = FvaluePlus
                End If
            Else
                Ftemp = FvaluePlus
            End If
            Return MyF * Ftemp
        End Function

        ''' <summary>
        ''' Draws stage MyStage of this load at its own x and z as one arrow combining FX and FZ; FY
        ''' and the moments are not drawn. Active stages are solid red and inactive ones dashed
        ''' grey. The label is the magnitude alone, without a unit.
        ''' </summary>
        Public Sub DrawLoad(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)
            '    'find scales

            Dim myscl As Double = SCLLOAD
            Dim sARC As Integer = 8

            Dim PEN1 As New Pen(Color.DimGray)
            Dim BR1 As New SolidBrush(Color.Red)

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim iX, iZ As Integer, Xmn As Double, Ymn As Double
            If MyG.ReverseX = False Then
                iX = 1 : Xmn = MyG.Xmin
            Else
                iX = -1 : Xmn = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                iZ = 1 : Ymn = MyG.Ymin
            Else
                iZ = -1 : Ymn = MyG.Ymax
            End If
            '   'write data
            PEN1.Width = 1
            Dim mX As Integer = Xo + (x - Xmn) * iX * SCLX
            Dim mZ As Integer = Yo + (z - Ymn) * iZ * SCLY

            PEN1.Color = Color.Red

            Dim theta, Cmag As Double
            Try
                ' Angle of the FX/FZ vector; it stays 0 if FindAnglefromX throws.
                theta = Mod_Math.FindAnglefromX(FX(MyStage), FZ(MyStage), 0.0, 0.0)
            Catch e1 As Exception
            End Try
            Dim MySER1 As DataSeriesSettings
            MySER1.MarkSize = 3
            If IsActive(MyStage) = True Then
                PEN1.Width = 2
                PEN1.Color = Color.Red
                PEN1.DashStyle = Drawing2D.DashStyle.Solid
                MySER1.ForeColor = Color.Red
                MySER1.BackColor = Color.White
                MySER1.UseBackColor = True
                MySER1.MarkSize = 4
                MySER1.MarkStyle = 4
            Else
                PEN1.Width = 1
                PEN1.Color = Color.DimGray
                PEN1.DashStyle = Drawing2D.DashStyle.Dash
                MySER1.ForeColor = Color.DimGray
                MySER1.BackColor = Color.White
                MySER1.UseBackColor = False
                MySER1.MarkSize = 4
                MySER1.MarkStyle = 4
            End If

            If ShowTransparentB = True Then
                PEN1.Color = Color.FromArgb(TranLevel, PEN1.Color.R, PEN1.Color.G, PEN1.Color.B)
                BR1.Color = Color.FromArgb(TranLevel, BR1.Color.R, BR1.Color.G, BR1.Color.B)
            End If
            ' The length is the FX/FZ vector length rounded to 3 decimals, so FX 6 and FZ 8 give
            ' 10.
            Cmag = Math.Round((FX(MyStage) ^ 2 + FZ(MyStage) ^ 2) ^ 0.5, 3)

            MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Cmag, PEN1, MyFont)
            '   'draw symbol
            MODgraphs.DrawMark(g, mX, mZ, MySER1)

        End Sub
        ''' <summary>
        ''' Fills s with seven rows, one per heading, and one column per stage after two header
        ''' columns. Stage i goes to column i+2, so three stages give s(6, 4). The ByRef ReDim
        ''' replaces the caller's array. An inactive stage shows "No" and then "N/A" in every value
        ''' row, and Mz is not listed.
        ''' </summary>
        Public Sub GenerateTable(ByRef s As String(,), ByRef MyI As ProjectInformation)
            Dim k As Integer = VAL.Count - 1
            ReDim s(6, k + 2)
            s(0, 0) = "Stage"
            s(0, 1) = "Number"
            s(1, 0) = "Load is"
            s(1, 1) = "Active"
            s(2, 0) = "Axial load"
            s(2, 1) = "(" & MyI.UnitF & ")"
            s(3, 0) = "F.xx"
            s(3, 1) = "(" & MyI.UnitF & ")"
            s(4, 0) = "F.yy"
            s(4, 1) = "(" & MyI.UnitF & ")"
            s(5, 0) = "M.xx"
            s(5, 1) = "(" & MyI.UnitM & ")"
            s(6, 0) = "M.yy"
            s(6, 1) = "(" & MyI.UnitM & ")"
            Dim j As Integer
            For i As Integer = 0 To k
                j = i + 2
                s(0, j) = i
                If IsActive(i) = True Then
                    s(1, j) = "Yes"
                    ' Row 2, headed Axial load, takes FZ, and rows 3 and 4 take FX and FY. Forces
                    ' are rounded to MyI.RoundF decimals and moments to MyI.RoundM.
                    s(2, j) = Math.Round(FZ(i), MyI.RoundF)
                    s(3, j) = Math.Round(FX(i), MyI.RoundF)
                    s(4, j) = Math.Round(FY(i), MyI.RoundF)
                    s(5, j) = Math.Round(Mx(i), MyI.RoundM)
                    s(6, j) = Math.Round(Me.My(i), MyI.RoundM)
                Else
                    s(1, j) = "No"
                    s(2, j) = "N/A"
                    s(3, j) = "N/A"
                    s(4, j) = "N/A"
                    s(5, j) = "N/A"
                    s(6, j) = "N/A"
                End If

            Next

        End Sub
        ''' <summary>
        ''' Stage values are read with the index limited to the last entry of VAL, so a stage past
        ''' the end reuses the last one: with three stages, FX(5) returns VAL(2).FX. A negative
        ''' index, or an empty VAL (which limits to -1), throws.
        ''' </summary>
        Public Function FX(ByRef MyN1 As Integer) As Double
            Dim i As Integer = Math.Min(MyN1, VAL.Count - 1)
            FX = VAL(i).FX
        End Function
        Public Function FY(ByRef MyN1 As Integer) As Double
            Dim i As Integer = Math.Min(MyN1, VAL.Count - 1)
            FY = VAL(i).FY
        End Function
        Public Function FZ(ByRef MyN1 As Integer) As Double
            Dim i As Integer = Math.Min(MyN1, VAL.Count - 1)
            FZ = VAL(i).FZ
        End Function
        Public Function Mx(ByRef MyN1 As Integer) As Double
            Dim i As Integer = Math.Min(MyN1, VAL.Count - 1)
            Mx = VAL(i).Mxx
        End Function
        Public Function My(ByRef MyN1 As Integer) As Double
            Dim i As Integer = Math.Min(MyN1, VAL.Count - 1)
            My = VAL(i).Myy
        End Function
        Public Function Mz(ByRef MyN1 As Integer) As Double
            Dim i As Integer = Math.Min(MyN1, VAL.Count - 1)
            Mz = VAL(i).Mzz
        End Function

        ''' <summary>
        ''' Uses the same limit as the force accessors, so CalculateStageLoad treats stages beyond
        ''' the end of VAL by the last entry's active flag.
        ''' </summary>
        Public Function IsActive(ByRef MyN1 As Integer) As Boolean
            Dim i As Integer = Math.Min(MyN1, VAL.Count - 1)
            IsActive = VAL(i).IsActive
        End Function

        ''' <summary>
        ''' Returns the loads whose ExternalLoadConnectionTag equals TAG_TO_MATCH, in list order.
        ''' The new list holds the same BasicLoad objects, not copies, so edits made through it
        ''' change the source loads.
        ''' </summary>
        Public Shared Function ReturnListMatchingExternalConnectionTag(ByRef TAG_TO_MATCH As String, ByRef L As List(Of BasicLoad)) As List(Of BasicLoad)
            ReturnListMatchingExternalConnectionTag = New List(Of BasicLoad)
            Dim LC As BasicLoad
            For Each LC In L
                If LC.ExternalLoadConnectionTag = TAG_TO_MATCH Then
                    ReturnListMatchingExternalConnectionTag.Add(LC)
                End If
            Next
        End Function
        ''' <summary>
        ''' Index form of the match above: returns the matching positions in L in ascending order.
        ''' Removing items from L shifts every later position.
        ''' </summary>
        Public Shared Function ReturnListMatchingExternalConnectionTagIndex(ByRef TAG_TO_MATCH As String, ByRef L As List(Of BasicLoad)) As List(Of Integer)
            ReturnListMatchingExternalConnectionTagIndex = New List(Of Integer)
            For i As Integer = 0 To L.Count - 1
                If L.Item(i).ExternalLoadConnectionTag = TAG_TO_MATCH Then
                    ReturnListMatchingExternalConnectionTagIndex.Add(i)
                End If
            Next
        End Function
    End Class
    ''' <summary>
    ''' A per-stage load given by intensities at Li and at Lf, kept in parallel arrays that all
    ''' share one length. IsSameAllStages makes the table show stage 0 values for every stage and
    ''' makes drawing treat every stage as active.
    ''' </summary>
    Public Class BasicLoadTrap
        Public name As String
        Public Type As Integer
        Public Qxs() As Double
        Public Qxf() As Double
        Public Qys() As Double
        Public Qyf() As Double
        Public Qzs() As Double
        Public Qzf() As Double
        Public Li() As Double
        Public Lf() As Double
        Public IsActive() As Boolean
        Public IsPermanent As Boolean
        Public LoadIsULT As Boolean
        Public IsSameAllStages As Boolean
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath
        ''' <summary>
        ''' Creates Nstages entries in every array (upper bound Nstages-1), all zero and inactive,
        ''' with IsSameAllStages True. Nstages 0 gives zero-length arrays.
        ''' </summary>
        Public Sub New(Nstages)
            IsSameAllStages = True
            ReDim Qxs(Nstages - 1), Qxf(Nstages - 1), Qys(Nstages - 1), Qyf(Nstages - 1), Qzs(Nstages - 1), Qzf(Nstages - 1), Li(Nstages - 1), Lf(Nstages - 1), IsActive(Nstages - 1)
        End Sub
        ''' <summary>
        ''' Leaves every array Nothing; WriteToXML or ReadFromXML allocates them later.
        ''' </summary>
        Public Sub New()
        End Sub
        'Return new copy of Me
        Public Function copyme()
            ' Sizes the copy from Qxs and copies every array entry by entry, so all arrays must be
            ' allocated and at least as long as Qxs.
            Dim B As New BasicLoadTrap(Qxs.GetUpperBound(0) + 1)
            B.name = name
            B.Type = Type
            For i As Integer = 0 To Qxs.GetUpperBound(0)
                B.Qxs(i) = Qxs(i)
                B.Qxf(i) = Qxf(i)
                B.Qys(i) = Qys(i)
                B.Qyf(i) = Qyf(i)
                B.Qzs(i) = Qzs(i)
                B.Qzf(i) = Qzf(i)
                B.Lf(i) = Lf(i)
                B.Li(i) = Li(i)
                B.IsActive(i) = IsActive(i)
            Next
            B.IsPermanent = IsPermanent
            B.LoadIsULT = LoadIsULT
            B.IsSameAllStages = IsSameAllStages
            Return B
        End Function
        ''' <summary>
        ''' Uses the same BasicLoad element name as BasicLoad.WriteToXML but a different layout. It
        ''' writes a Stages upper index followed by one StageConditions element per stage with ID j.
        ''' Arrays that are still Nothing first get one zero entry each, so Stages is at least 0.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("BasicLoad")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", name)
            w.WriteElementString("IsPermanent", IsPermanent)
            w.WriteElementString("Type", Type)
            w.WriteElementString("LoadIsULT", LoadIsULT)
            w.WriteElementString("IsSameAllStages", IsSameAllStages)
            Dim j As Integer, k As Integer = -1
            If IsNothing(IsActive) = True Then
                ReDim Preserve IsActive(0), Qxs(0), Qxf(0), Qys(0), Qyf(0), Qzs(0), Qzf(0), Li(0), Lf(0)
                k = 0
            End If
            k = IsActive.GetUpperBound(0)
            w.WriteElementString("Stages", k)
            For j = 0 To k
                w.WriteStartElement("StageConditions")
                w.WriteAttributeString("ID", j)
                w.WriteElementString("IsActive", IsActive(j))
                w.WriteElementString("Qxs", Qxs(j))
                w.WriteElementString("Qxf", Qxf(j))
                w.WriteElementString("Qys", Qys(j))
                w.WriteElementString("Qyf", Qyf(j))
                w.WriteElementString("Qzs", Qzs(j))
                w.WriteElementString("Qzf", Qzf(j))
                w.WriteElementString("Li", Li(j))
                w.WriteElementString("Lf", Lf(j))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Stages reallocates every array with upper bound max(k, 0), clearing old values.
        ''' StageConditions then fills the entry named by its ID, so Stages must come first, as
        ''' WriteToXML writes it. Per-stage elements that are missing stay 0 or False.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As XmlNode)
            Dim j As Integer, k As Integer
            For Each xM As XmlNode In XL.ChildNodes
                Select Case xM.LocalName
                    Case "Name"
                        name = xM.InnerText
                    Case "IsPermanent"
                        IsPermanent = xM.InnerText
                    Case "Type"
                        Type = xM.InnerText
                    Case "LoadIsULT"
                        LoadIsULT = xM.InnerText
                    Case "IsSameAllStages"
                        IsSameAllStages = xM.InnerText
                    Case "Stages"
                        k = xM.InnerText
                        k = Math.Max(k, 0)
                        ReDim IsActive(k), Qxs(k), Qxf(k), Qys(k), Qyf(k), Qzs(k), Qzf(k), Li(k), Lf(k)
                    Case "StageConditions"
                        j = xM.Attributes("ID").InnerText
                        For Each xMch As XmlNode In xM.ChildNodes
                            Select Case xMch.LocalName
                                Case "IsActive"
                                    IsActive(j) = xMch.InnerText
                                Case "Qxs"
                                    Qxs(j) = xMch.InnerText
                                Case "Qxf"
                                    Qxf(j) = xMch.InnerText
                                Case "Qys"
                                    Qys(j) = xMch.InnerText
                                Case "Qyf"
                                    Qyf(j) = xMch.InnerText
                                Case "Qzs"
                                    Qzs(j) = xMch.InnerText
                                Case "Qzf"
                                    Qzf(j) = xMch.InnerText
                                Case "Li"
                                    Li(j) = xMch.InnerText
                                Case "Lf"
                                    Lf(j) = xMch.InnerText
                            End Select
                        Next
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Resultant over the span: its length times the mean of the two lateral intensities. With
        ''' Li 1, Lf 3, Qxs 2 and Qxf 4 the result is 2 * 6 / 2 = 6.
        ''' </summary>
        Public Function ForceHor(ByVal nstage)
            Return (Lf(nstage) - Li(nstage)) * (Qxf(nstage) + Qxs(nstage)) / 2
        End Function
        ''' <summary>
        ''' Same span-times-mean rule applied to Qzs and Qzf.
        ''' </summary>
        Public Function ForceVer(ByVal nstage)
            Return (Lf(nstage) - Li(nstage)) * (Qzf(nstage) + Qzs(nstage)) / 2
        End Function


        ''' <summary>
        ''' Uses the same factor selection and sign rule as BasicLoad.CalculateStageLoad, but
        ''' without its active-stage check, so an inactive stage does not return 0 here. The
        ''' extended branch also lists Types 37 to 39, with the same pairs that the later BS 6349
        ''' block assigns.
        ''' </summary>
        Public Function CalculateStageLoad(ByRef MyF As Double, ByRef S As SoilCodeCase, ByRef POS_DIR As Integer) As Double
            Dim FvaluePlus As Double = 1, FvalueMinus As Double = 1
            If S.UseExtendedAASHTOdefinitions = False Then
                Select Case Type
                    Case 0 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 1 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 2 : FvaluePlus = S.F_EQ : FvalueMinus = 0
                    Case 3 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 4 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 5 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 6 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 7 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 8 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 9 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 10 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 11 : FvaluePlus = S.F_LP : FvalueMinus = S.F_LPfavor
                    Case 12 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 13 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 14 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 15 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 16 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 17 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 18 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 19 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 20 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 21 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 22 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 23 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 24 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 25 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 26 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                End Select
            Else
                'use extended AASHTO definitions

                Select Case Type
                    Case 0 : FvaluePlus = S.FS_DeadLoad.ValMax : FvalueMinus = S.FS_DeadLoad.ValMin
                    Case 1 : FvaluePlus = S.FS_LiveLoad.ValMax : FvalueMinus = S.FS_LiveLoad.ValMin
                    Case 2 : FvaluePlus = S.FS_EQ.ValMax : FvalueMinus = S.FS_EQ.ValMin
                    Case 3 : FvaluePlus = S.FS_CR.ValMax : FvalueMinus = S.FS_CR.ValMin
                    Case 4 : FvaluePlus = S.FS_DW.ValMax : FvalueMinus = S.FS_DW.ValMin
                    Case 5 : FvaluePlus = S.FS_DDRAG.ValMax : FvalueMinus = S.FS_DDRAG.ValMin
                    Case 6 : FvaluePlus = S.FS_EH.ValMax : FvalueMinus = S.FS_EH.ValMin
                    Case 7 : FvaluePlus = S.FS_EL.ValMax : FvalueMinus = S.FS_EL.ValMin
                    Case 8 : FvaluePlus = S.FS_ES.ValMax : FvalueMinus = S.FS_ES.ValMin
                    Case 9 : FvaluePlus = S.FS_EV.ValMax : FvalueMinus = S.FS_EV.ValMin
                    Case 10 : FvaluePlus = S.FS_PS.ValMax : FvalueMinus = S.FS_PS.ValMin
                    Case 11 : FvaluePlus = S.FS_SH.ValMax : FvalueMinus = S.FS_SH.ValMin
                    Case 12 : FvaluePlus = S.FS_BR.ValMax : FvalueMinus = S.FS_BR.ValMin
                    Case 13 : FvaluePlus = S.FS_CE.ValMax : FvalueMinus = S.FS_CE.ValMin
                    Case 14 : FvaluePlus = S.FS_CT.ValMax : FvalueMinus = S.FS_CT.ValMin
                    Case 15 : FvaluePlus = S.FS_CV.ValMax : FvalueMinus = S.FS_CV.ValMin
                    Case 16 : FvaluePlus = S.FS_FR.ValMax : FvalueMinus = S.FS_FR.ValMin
                    Case 17 : FvaluePlus = S.FS_IC.ValMax : FvalueMinus = S.FS_IC.ValMin
                    Case 18 : FvaluePlus = S.FS_IM.ValMax : FvalueMinus = S.FS_IM.ValMin
                    Case 19 : FvaluePlus = S.FS_LS.ValMax : FvalueMinus = S.FS_LS.ValMin
                    Case 20 : FvaluePlus = S.F_LV : FvalueMinus = S.F_LVfavor
                    Case 21 : FvaluePlus = S.FS_SE.ValMax : FvalueMinus = S.FS_SE.ValMin
                    Case 22 : FvaluePlus = S.FS_TG.ValMax : FvalueMinus = S.FS_TG.ValMin
                    Case 23 : FvaluePlus = S.FS_TU.ValMax : FvalueMinus = S.FS_TU.ValMin
                    Case 24 : FvaluePlus = S.FS_WA.ValMax : FvalueMinus = S.FS_WA.ValMin
                    Case 25 : FvaluePlus = S.FS_WL.ValMax : FvalueMinus = S.FS_WL.ValMin
                    Case 26 : FvaluePlus = S.FS_WS.ValMax : FvalueMinus = S.FS_WS.ValMin
                    Case 37
                        FvaluePlus = S.FS_SNOW.ValMax
                        FvalueMinus = S.FS_SNOW.ValMin
                    Case 38
                        FvaluePlus = S.FS_CRANE_LL.ValMax
                        FvalueMinus = S.FS_CRANE_LL.ValMin
                    Case 39
                        FvaluePlus = S.FS_CRANE_DL.ValMax
                        FvalueMinus = S.FS_CRANE_DL.ValMin
                End Select

            End If
            If Type > 26 Then
                If S.HasExtendedBS_6349_definitions = True Then
                    Select Case Type
                        Case 27 : FvaluePlus = S.FS_WT.ValMax : FvalueMinus = S.FS_WT.ValMin
                        Case 28 : FvaluePlus = S.FS_WV.ValMax : FvalueMinus = S.FS_WV.ValMin
                        Case 29 : FvaluePlus = S.FS_FA_T.ValMax : FvalueMinus = S.FS_FA_T.ValMin
                        Case 30 : FvaluePlus = S.FS_FA_C.ValMax : FvalueMinus = S.FS_FA_C.ValMin
                        Case 31 : FvaluePlus = S.FS_FA_L.ValMax : FvalueMinus = S.FS_FA_L.ValMin
                        Case 32 : FvaluePlus = S.FS_FA_B.ValMax : FvalueMinus = S.FS_FA_B.ValMin
                        Case 33 : FvaluePlus = S.FS_BT_D.ValMax : FvalueMinus = S.FS_BT_D.ValMin
                        Case 34 : FvaluePlus = S.FS_MR.ValMax : FvalueMinus = S.FS_MR.ValMin
                        Case 35 : FvaluePlus = S.FS_MR_E.ValMax : FvalueMinus = S.FS_MR_E.ValMin
                        Case 36 : FvaluePlus = S.FS_TH.ValMax : FvalueMinus = S.FS_TH.ValMin
                        Case 37
                            FvaluePlus = S.FS_SNOW.ValMax : FvalueMinus = S.FS_SNOW.ValMin
                        Case 38
                            FvaluePlus = S.FS_CRANE_LL.ValMax : FvalueMinus = S.FS_CRANE_LL.ValMin
                        Case 39
                            FvaluePlus = S.FS_CRANE_DL.ValMax : FvalueMinus = S.FS_CRANE_DL.ValMin
                    End Select
                Else
                    If S.UseExtendedAASHTOdefinitions = True Then 'Extended AASHTO but not Extended BS6349 definitions
                        FvaluePlus = S.FS_LiveLoad.ValMax
                        FvalueMinus = S.FS_LiveLoad.ValMin
                    Else
                        FvaluePlus = S.F_LV
                        FvalueMinus = S.F_LVfavor
                    End If
                    Select Case Type
                        Case 37
                            FvaluePlus = S.FS_SNOW.ValMax : FvalueMinus = S.FS_SNOW.ValMin
                        Case 38
                            FvaluePlus = S.FS_CRANE_LL.ValMax : FvalueMinus = S.FS_CRANE_LL.ValMin
                        Case 39
                            FvaluePlus = S.FS_CRANE_DL.ValMax : FvalueMinus = S.FS_CRANE_DL.ValMin
                    End Select
                End If
                Select Case Type
                    Case 40 : FvaluePlus = S.FS_ICA.ValMax : FvalueMinus = S.FS_ICA.ValMin
                    Case 41
                        FvaluePlus = S.FS_BL.ValMax : FvalueMinus = S.FS_BL.ValMin
                        If S.HasAccidentalEC7 = True Then FvaluePlus = S.FS_AccidentalEC7.ValMax : FvalueMinus = S.FS_AccidentalEC7.ValMin
                End Select

                If Type >= 42 And Type <= 51 Then
                    If S.HasAS1170Factors = True Then
                        Select Case Type
                            Case 42
                                FvaluePlus = S.FS_AS1170_FLOORS_DISTRIBUTED.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_DISTRIBUTED.ValMin
                            Case 43
                                FvaluePlus = S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMin
                            Case 44
                                FvaluePlus = S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMin
                            Case 45
                                FvaluePlus = S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMin
                            Case 46
                                FvaluePlus = S.FS_AS1170_FLOORS_CONCENTRATED.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_CONCENTRATED.ValMin
                            Case 47
                                FvaluePlus = S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMax : FvalueMinus = S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMin
                            Case 48
                                FvaluePlus = S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMin
                            Case 49
                                FvaluePlus = S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMin
                            Case 50
                                FvaluePlus = S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMax : FvalueMinus = S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMin
                            Case 51
                                FvaluePlus = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMax : FvalueMinus = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMin
                        End Select

                    Else
                        FvalueMinus = S.F_LVfavor
                        FvaluePlus = S.F_LV
                    End If
                End If

                If Type >= 54 And Type <= 58 Then
                    If S.HasAS1170Factors = True Then
                        Select Case Type
                            Case 54
                                FvaluePlus = S.FS_AS1170_Flp_WellDefined.ValMax : FvalueMinus = S.FS_AS1170_Flp_WellDefined.ValMin
                            Case 55
                                FvaluePlus = S.FS_AS1170_Flp_NotWellDefined.ValMax : FvalueMinus = S.FS_AS1170_Flp_NotWellDefined.ValMin
                            Case 56
                                FvaluePlus = S.FS_AS1170_FPND.ValMax : FvalueMinus = S.FS_AS1170_FPND.ValMin
                            Case 57
                                FvaluePlus = S.FS_AS1170_FeU.ValMax : FvalueMinus = S.FS_AS1170_FeU.ValMin
                            Case 58
                                FvaluePlus = S.FS_AS1170_Fe.ValMax : FvalueMinus = S.FS_AS1170_Fe.ValMin
                        End Select
                    Else
                        FvalueMinus = S.F_WaterDR
                        FvaluePlus = S.F_WaterRES
                    End If

                End If
            End If

            Dim Ftemp As Double = 1
            If POS_DIR > 0 Then
                If MyF >= 0 Then
                    Ftemp = FvaluePlus
                Else
                    Ftemp = FvalueMinus
                End If
            ElseIf POS_DIR < 0 Then
                If MyF >= 0 Then
                    Ftemp = FvalueMinus
                Else
                    Ftemp = FvaluePlus
                End If
            Else
                Ftemp = FvaluePlus
            End If
            Return MyF * Ftemp
        End Function

        ''' <summary>
        ''' Draws a marker and a leader of fixed magnitude 100, scaled by SCLLOAD, at the screen
        ''' point of world coordinates (0, 0). The intensities and span are not used, and theta
        ''' stays at 0. The stage is styled as active when IsActive(MyStage) or IsSameAllStages is
        ''' True.
        ''' </summary>
        Public Sub DrawtrapLoad(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)
            '  'find scales

            Dim myscl As Double = SCLLOAD
            Dim sARC As Integer = 8

            Dim PEN1 As New Pen(Color.DimGray)
            Dim BR1 As New SolidBrush(Color.Red)

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY

            Dim iX, iZ As Integer, Xmn As Double, Ymn As Double
            If MyG.ReverseX = False Then
                iX = 1 : Xmn = MyG.Xmin
            Else
                iX = -1 : Xmn = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                iZ = 1 : Ymn = MyG.Ymin
            Else
                iZ = -1 : Ymn = MyG.Ymax
            End If
            '   'write data
            PEN1.Width = 1
            ' Only the origin offset is mapped: with Xmin -2, ScaleX 10 and Xo 50, mX is 50 + 2*10
            ' = 70.
            Dim mX As Integer = Xo + (-Xmn) * iX * SCLX
            Dim mZ As Integer = Yo + (-Ymn) * iZ * SCLY

            PEN1.Color = Color.Red

            Dim theta, Cmag As Double

            Dim MySER1 As DataSeriesSettings
            MySER1.MarkSize = 3
            If IsActive(MyStage) = True Or IsSameAllStages = True Then
                PEN1.Width = 2
                PEN1.Color = Color.Red
                PEN1.DashStyle = Drawing2D.DashStyle.Solid
                MySER1.ForeColor = Color.Red
                MySER1.BackColor = Color.White
                MySER1.UseBackColor = True
                MySER1.MarkSize = 4
                MySER1.MarkStyle = 4
            Else
                PEN1.Width = 1
                PEN1.Color = Color.DimGray
                PEN1.DashStyle = Drawing2D.DashStyle.Dash
                MySER1.ForeColor = Color.DimGray
                MySER1.BackColor = Color.White
                MySER1.UseBackColor = False
                MySER1.MarkSize = 4
                MySER1.MarkStyle = 4
            End If

            If ShowTransparentB = True Then
                PEN1.Color = Color.FromArgb(TranLevel, PEN1.Color.R, PEN1.Color.G, PEN1.Color.B)
                BR1.Color = Color.FromArgb(TranLevel, BR1.Color.R, BR1.Color.G, BR1.Color.B)
            End If
            Cmag = 100

            MODgraphs.DrawLeader(g, mX, mZ, Cmag * myscl, theta, sARC, 0, Cmag, PEN1, MyFont)
            '   'draw symbol
            MODgraphs.DrawMark(g, mX, mZ, MySER1)

        End Sub
        ''' <summary>
        ''' ReDim Preserve gives every array upper bound nST, keeping existing entries and adding
        ''' zero or False ones; a smaller nST drops the tail.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)
            ReDim Preserve Qxs(nST), Qxf(nST), Qys(nST), Qyf(nST), Qzs(nST), Qzf(nST), Li(nST), Lf(nST), IsActive(nST)
        End Sub
        ''' <summary>
        ''' Calls Mod_Math.Array_RemoveItem with iST on each of the nine arrays. Errors are skipped,
        ''' so a failure on one array does not stop the others.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            On Error Resume Next
            Dim imax As Integer = IsActive.GetUpperBound(0)
            If imax < 0 Then Exit Sub
            Mod_Math.Array_RemoveItem(Qxs, iST)
            Mod_Math.Array_RemoveItem(Qxf, iST)
            Mod_Math.Array_RemoveItem(Qys, iST)
            Mod_Math.Array_RemoveItem(Qyf, iST)
            Mod_Math.Array_RemoveItem(Qzs, iST)
            Mod_Math.Array_RemoveItem(Qzf, iST)
            Mod_Math.Array_RemoveItem(Li, iST)
            Mod_Math.Array_RemoveItem(Lf, iST)
            Mod_Math.Array_RemoveItem(IsActive, iST)
        End Sub
        ''' <summary>
        ''' Grows every array by one and copies the previous last stage, including IsActive, into
        ''' the new slot. Three stages (upper bound 2) give nst 3 and a copy of stage 2 into stage
        ''' 3.
        ''' </summary>
        Public Sub AddStage()
            Dim nst As Integer = IsActive.GetUpperBound(0) + 1
            ResetStages(nst) : CopyStage(nst - 1, nst, True)
        End Sub

        ''' <summary>
        ''' Copies the intensities and span of stage i1 into stage i2, plus IsActive when
        ''' optCopyActive is set. An out-of-range index makes each statement fail and be skipped.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer, ByVal optCopyActive As Boolean)
            On Error Resume Next

            Qxs(i2) = Qxs(i1) : Qxf(i2) = Qxf(i1) : Qys(i2) = Qys(i1) : Qyf(i2) = Qyf(i1)
            Qzs(i2) = Qzs(i1) : Qzf(i2) = Qzf(i1) : Li(i2) = Li(i1) : Lf(i2) = Lf(i1)
            If optCopyActive = True Then IsActive(i2) = IsActive(i1)
        End Sub
        ''' <summary>
        ''' Appends a stage, then moves entries up by copying each one from the entry below, from
        ''' the end down to i1+1. Stages A, B, C with i1 1 become A, B, B, C, so stage i1 is
        ''' repeated at i1+1.
        ''' </summary>
        Public Sub InsertStage(ByRef i1 As Integer)
            AddStage()
            For i As Integer = IsActive.GetUpperBound(0) To i1 + 1 Step -1
                CopyStage(i - 1, i, True)
            Next
        End Sub
        ''' <summary>
        ''' The intensities are force per length, so they scale by U.F / U.L, while Li and Lf scale
        ''' by U.L. With U.F 4.448 and U.L 0.3048, each intensity is multiplied by about 14.59.
        ''' Rounding uses U.rF for intensities and U.rL for positions.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, DoRound As Boolean)
            On Error Resume Next
            Dim i As Integer
            For i = 0 To Qxf.GetUpperBound(0)
                Qxf(i) *= (U.F / U.L)
                Qxs(i) *= (U.F / U.L)
                Qyf(i) *= (U.F / U.L)
                Qys(i) *= (U.F / U.L)
                Qzs(i) *= (U.F / U.L)
                Qzf(i) *= (U.F / U.L)
                Li(i) *= U.L
                Lf(i) *= U.L
            Next
            If DoRound = True Then
                For i = 0 To Qxf.GetUpperBound(0)
                    Qxf(i) = Math.Round(Qxf(i), U.rF)
                    Qxs(i) = Math.Round(Qxs(i), U.rF)
                    Qyf(i) = Math.Round(Qyf(i), U.rF)
                    Qys(i) = Math.Round(Qys(i), U.rF)
                    Qzf(i) = Math.Round(Qzf(i), U.rF)
                    Qzs(i) = Math.Round(Qzs(i), U.rF)
                    Li(i) = Math.Round(Li(i), U.rL)
                    Lf(i) = Math.Round(Lf(i), U.rL)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Lays out eight rows with stage columns starting at column 2, like
        ''' BasicLoad.GenerateTable. Unit labels come from MOD_3D_Project.GeneralInfo, and every
        ''' value, lengths included, is rounded with Project3D.GeneralInfo.RoundF. Qys and Qyf are
        ''' not listed.
        ''' </summary>
        Public Sub GenerateTable(ByRef s As String(,))
            Dim k As Integer = IsActive.GetUpperBound(0)
            ReDim s(7, k + 2)
            s(0, 0) = "Stage"
            s(0, 1) = "Number"
            s(1, 0) = "Load is"
            s(1, 1) = "Active"
            s(2, 0) = "depth Li"
            s(2, 1) = "(along pile)(" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            s(3, 0) = "depth Lf"
            s(3, 1) = "(along pile)(" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            s(4, 0) = "lateral Qxs"
            s(4, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitF & "/" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            s(5, 0) = "lateral Qxf"
            s(5, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitF & "/" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            s(6, 0) = "axial force Qzs"
            s(6, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitF & "/" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            s(7, 0) = "axial force Qzf"
            s(7, 1) = "(" & MOD_3D_Project.GeneralInfo.UnitF & "/" & MOD_3D_Project.GeneralInfo.UnitL & ")"
            Dim j As Integer
            For i As Integer = 0 To k
                j = i + 2
                s(0, j) = i
                If IsActive(i) = True Or IsSameAllStages = True Then
                    ' With IsSameAllStages, every stage column shows "Yes" and the stage 0 values,
                    ' whatever that stage's own IsActive flag holds.
                    If IsSameAllStages = True Then
                        s(1, j) = "Yes"
                        s(2, j) = Math.Round(Li(0), Project3D.GeneralInfo.RoundF)
                        s(3, j) = Math.Round(Lf(0), Project3D.GeneralInfo.RoundF)
                        s(4, j) = Math.Round(Qxs(0), Project3D.GeneralInfo.RoundF)
                        s(5, j) = Math.Round(Qxf(0), Project3D.GeneralInfo.RoundF)
                        s(6, j) = Math.Round(Qzs(0), Project3D.GeneralInfo.RoundF)
                        s(7, j) = Math.Round(Qzf(0), Project3D.GeneralInfo.RoundF)
                    Else
                        s(1, j) = "Yes"
                        s(2, j) = Math.Round(Li(i), Project3D.GeneralInfo.RoundF)
                        s(3, j) = Math.Round(Lf(i), Project3D.GeneralInfo.RoundF)
                        s(4, j) = Math.Round(Qxs(i), Project3D.GeneralInfo.RoundF)
                        s(5, j) = Math.Round(Qxf(i), Project3D.GeneralInfo.RoundF)
                        s(6, j) = Math.Round(Qzs(i), Project3D.GeneralInfo.RoundF)
                        s(7, j) = Math.Round(Qzf(i), Project3D.GeneralInfo.RoundF)
                    End If
                Else
                    s(1, j) = "No"
                    s(2, j) = "N/A"
                    s(3, j) = "N/A"
                    s(4, j) = "N/A"
                    s(5, j) = "N/A"
                    s(6, j) = "N/A"
                    s(7, j) = "N/A"
                End If

            Next

        End Sub

    End Class
    ''' <summary>
    ''' Values of one load for one stage, plus three text fields that are cloned and serialized with
    ''' them.
    ''' </summary>
    Public Class StagePointLoad
        Public IsActive As Boolean
        Public FX As Double
        Public FY As Double
        Public FZ As Double
        Public Mxx As Double
        Public Myy As Double
        Public Mzz As Double
        Public OutputCase As String = ""
        Public CaseType As String = ""
        Public StepType As String = ""
        ''' <summary>
        ''' Field-by-field copy; every field is a value or a string, so the copy does not share
        ''' state with this instance.
        ''' </summary>
        Public Function Clone() As StagePointLoad
            Return New StagePointLoad With {.IsActive = IsActive, .FX = FX, .FY = FY, .FZ = FZ, .Mxx = Mxx, .Myy = Myy, .Mzz = Mzz, .OutputCase = OutputCase, .CaseType = CaseType, .StepType = StepType}
        End Function
        ''' <summary>
        ''' Writes each stage as a StagePointLoad element inside a GENNAME wrapper; a Nothing list
        ''' gives an empty wrapper.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of StagePointLoad), ByRef ID As String, Optional GENNAME As String = "StagePointLoadList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' k starts at -1 and is raised before each write, which gives IDs 0, 1, 2 in list
            ' order.
            Dim k As Integer = -1
            If IsNothing(L) = False Then
                For Each p In L
                    k = k + 1
                    p.WriteToXML(w, k, "StagePointLoad")
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Assigns a new list to the ByRef L instead of clearing it, so the caller's variable (such
        ''' as BasicLoad.VAL) points to the new list while other references keep the old one. Only
        ''' StagePointLoad children are read, in document order, and their IDs are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of StagePointLoad))
            L = New List(Of StagePointLoad)
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "StagePointLoad"
                        Dim mL As New StagePointLoad
                        mL.ReadXML(xN.ChildNodes)
                        L.Add(mL)
                End Select
            Next
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional GENNAME As String = "StagePointLoad")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("IsActive", IsActive)
            w.WriteElementString("FX", FX)
            w.WriteElementString("FY", FY)
            w.WriteElementString("FZ", FZ)
            w.WriteElementString("Mxx", Mxx)
            w.WriteElementString("Myy", Myy)
            w.WriteElementString("Mzz", Mzz)
            w.WriteElementString("OutputCase", OutputCase)
            w.WriteElementString("CaseType", CaseType)
            w.WriteElementString("StepType", StepType)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads each known child by name with implicit text conversion. Elements that are missing
        ''' keep their defaults, so a node without Mzz gives Mzz 0.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "IsActive" : IsActive = xN.InnerText
                    Case "FX" : FX = xN.InnerText
                    Case "FY" : FY = xN.InnerText
                    Case "FZ" : FZ = xN.InnerText
                    Case "Mxx" : Mxx = xN.InnerText
                    Case "Myy" : Myy = xN.InnerText
                    Case "Mzz" : Mzz = xN.InnerText
                    Case "OutputCase" : OutputCase = xN.InnerText
                    Case "CaseType" : CaseType = xN.InnerText
                    Case "StepType" : StepType = xN.InnerText
                End Select
            Next
        End Sub
    End Class


End Module
