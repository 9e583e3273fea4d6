''' <summary>
''' Models a line load between two plan points, with a list of per-stage start and end intensities,
''' and provides the stage lookup, design factoring, geometry and XML persistence for it. Stage
''' lookups clamp the requested index to the last stored stage and, when IsSameAllStages is set,
''' take the intensities from stage 0 while still reading the activity flag of the clamped stage.
''' ReturnDesignLoadQ1/Q2 feed those intensities into CalculateStageLoad, which picks a factor pair
''' by Type and by sign. Copy, Clone and the XML readers all rebuild the stage list after clearing
''' the entry the constructor adds.
''' </summary>
Module MOD_LineLoading

    Public Class LinearLoad

        Public Name As String 'Description
        Public IsPermanent As Boolean ' if true this permanent load is being adjusted between construction stages (adding/subtracting loads when adding/subtracting elements through time)
        Public Type As Integer 'Type of loading (DL, LL...)
        Public ForceType As Integer ' 0-FZ | 1-FY | 2-FX | 3-Mxx | 4-Myy | 5-Mzz
        Public Const ForceType_FZ As Integer = 0
        Public Const ForceType_FY As Integer = 1
        Public Const ForceType_FX As Integer = 2
        Public Const ForceType_Mxx As Integer = 3
        Public Const ForceType_Myy As Integer = 4
        Public Const ForceType_Mzz As Integer = 5
        Public LoadIsULT As Boolean 'Flag if the load is entered in ULT
        Public IsSameAllStages As Boolean
        ''' <summary>
        ''' One entry per stage; the constructors and AdjustForNumberOfStages keep stage indices 0
        ''' to n, so n stages need n+1 entries.
        ''' </summary>
        Public Load As New List(Of StageLinearLoadParameters)
        Public x1, x2, y1, y2 As Double
        Public z1, z2 As Double
        ''' <summary>
        ''' Spacing is not scaled by ModifyUnits.
        ''' </summary>
        Public Spacing As Double = 0 ' if spacing > 0 then the load points must be adjusted to a defined spacing!
        Public isDynamicExcitation As Boolean = False ' Makes possible to define its dynamic loading through an excitation multiplier id
        Public excitationMultiplierId As Integer = 0  ' The identifier of the LoadCase->Dynamic Excitation->Multipliers table index

        ''' <summary>
        ''' Default load has one active stage with zero intensities, spanning from y=-1 to y=1 at
        ''' x=0 (length 2).
        ''' </summary>
        Public Sub New()
            'Set Defaults
            Name = "New linear load"
            IsSameAllStages = True
            Load.Add(New StageLinearLoadParameters)
            y1 = -1
            y2 = 1
            ForceType = 0
            Load(0).IsActive = True

        End Sub
        ''' <summary>
        ''' The loop is inclusive of nstages, so New(3) creates four active stages, indices 0 to 3,
        ''' each with zero intensities.
        ''' </summary>
        Public Sub New(nstages As Integer)
            'Set Defaults
            Name = "New linear load"
            IsSameAllStages = True
            For i = 0 To nstages
                Load.Add(New StageLinearLoadParameters)
                Load(i).IsActive = True
            Next
            y1 = -1
            y2 = 1
            z1 = 0
            z2 = 0
            ForceType = 0

        End Sub
        ''' <summary>
        ''' Each element goes through Clone, so stage entries are new objects and editing the result
        ''' leaves the source list untouched.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of LinearLoad)) As List(Of LinearLoad)
            Dim MyTable As New List(Of LinearLoad)
            For Each l0 In L
                MyTable.Add(l0.Clone)
            Next
            Return MyTable
        End Function
        ''' <summary>
        ''' L2 is ByRef and replaced by a new object, so the caller's variable ends up pointing at a
        ''' fresh copy rather than having its old object changed; the default stage of that new
        ''' object is cleared before the stages are copied in.
        ''' </summary>
        Public Sub Copy(ByRef L2 As LinearLoad)
            L2 = New LinearLoad
            L2.Name = Name
            L2.IsPermanent = IsPermanent
            L2.LoadIsULT = LoadIsULT
            L2.IsSameAllStages = IsSameAllStages
            L2.Type = Type
            L2.ForceType = ForceType
            L2.x1 = x1
            L2.x2 = x2
            L2.y1 = y1
            L2.y2 = y2
            L2.z1 = z1
            L2.z2 = z2
            L2.Load.Clear()
            For Each l In Load
                Dim S As New StageLinearLoadParameters
                l.Copy(S)
                L2.Load.Add(S)
            Next
            L2.isDynamicExcitation = isDynamicExcitation
            L2.excitationMultiplierId = excitationMultiplierId
        End Sub
        ''' <summary>
        ''' Same field copying as Copy but returned as a value; the constructor's default stage is
        ''' cleared first so the clone has exactly as many stages as the source.
        ''' </summary>
        Public Function Clone() As LinearLoad
            Dim tmpDl As New LinearLoad
            tmpDl.Name = Name
            tmpDl.IsPermanent = IsPermanent
            tmpDl.LoadIsULT = LoadIsULT
            tmpDl.IsSameAllStages = IsSameAllStages
            tmpDl.Type = Type
            tmpDl.ForceType = ForceType
            tmpDl.x1 = x1
            tmpDl.x2 = x2
            tmpDl.y1 = y1
            tmpDl.y2 = y2
            tmpDl.z1 = z1
            tmpDl.z2 = z2
            tmpDl.Load.Clear()
            For Each l In Load
                Dim S As New StageLinearLoadParameters
                l.Copy(S)
                tmpDl.Load.Add(S)
            Next
            tmpDl.isDynamicExcitation = isDynamicExcitation
            tmpDl.excitationMultiplierId = excitationMultiplierId
            Return tmpDl
        End Function

        ''' <summary>
        ''' The q1 = q2 = 1 defaults only last when the list was empty; otherwise CopyStage
        ''' overwrites the new entry with the previous last stage, so adding a stage repeats the
        ''' latest values and activity.
        ''' </summary>
        Public Sub AddStage()
            Dim n As New StageLinearLoadParameters
            n.IsActive = True
            n.q1 = 1
            n.q2 = 1
            Load.Add(n)
            If Load.Count > 1 Then
                CopyStage(Load.Count - 2, Load.Count - 1)
            End If

        End Sub
        Public Sub DeleteStage(ByRef MyN As Integer)
            ' The last remaining entry is never removed, so q1, q2 and IsActive keep a stage to
            ' read after deletions.
            If Load.Count > 1 Then
                Load.RemoveAt(MyN)
            End If
        End Sub
        ''' <summary>
        ''' Load(i2) is a list property passed ByRef to Copy, so Visual Basic writes the newly
        ''' created object back into slot i2: the target entry is replaced, not modified.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer)
            Call Load(i1).Copy(Load(i2))
        End Sub
        ''' <summary>
        ''' Example: with three stages and MyN = 5, the index is clamped to 2; if stage 2 is active
        ''' and IsSameAllStages is True, Load(0).q1 is returned. An empty list or an inactive stage
        ''' gives 0.
        ''' </summary>
        Function q1(ByRef MyN As Integer) As Double
            If Load.Count = 0 Then
                Return 0
            Else
                Dim l As Integer = MyN
                l = Math.Min(Load.Count - 1, l)
                ' Activity is checked on the clamped stage before the stage-0 substitution, so a
                ' shared load can still be switched off stage by stage.
                If Load(l).IsActive = False Then
                    Return 0.0
                Else
                    If IsSameAllStages = True Then
                        l = 0
                    End If
                    Return Load(l).q1
                End If
            End If
        End Function
        ''' <summary>
        ''' Mirrors q1 for the end intensity, with the same clamping, activity check and stage-0
        ''' substitution.
        ''' </summary>
        Function q2(ByRef MyN As Integer) As Double
            If Load.Count = 0 Then
                Return 0
            Else
                Dim l As Integer = MyN
                l = Math.Min(Load.Count - 1, l)
                If Load(l).IsActive = False Then
                    Return 0.0
                Else
                    If IsSameAllStages = True Then
                        l = 0
                    End If
                    Return Load(l).q2
                End If
            End If
        End Function
        ''' <summary>
        ''' Plan length times mean intensity, the area of a trapezoid; z is ignored. Example: from
        ''' (0,0) to (3,4) the length is 5, and q1 = 2, q2 = 4 gives 5 * 0.5 * 6 = 15. An inactive
        ''' stage gives 0.
        ''' </summary>
        Function GetTotalLoad(ByRef MyN As Integer) As Double
            Dim G1 = q1(MyN)
            Dim G2 = q2(MyN)
            Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2) * 0.5 * (G1 + G2)
        End Function
        ''' <summary>
        ''' The factor set is always taken from the first entry of tempUserCode.S.
        ''' </summary>
        Function ReturnDesignLoadQ1(ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef POS_DIR As Integer) As Double
            Dim G1 = q1(MyN)
            Return CalculateStageLoad(G1, tempUserCode.S(0), POS_DIR)
        End Function
        Function ReturnDesignLoadQ2(ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef POS_DIR As Integer) As Double
            Dim G1 = q2(MyN)
            Return CalculateStageLoad(G1, tempUserCode.S(0), POS_DIR)
        End Function
        ''' <summary>
        ''' Uses the same index clamping as q1 but never substitutes stage 0, so it reports the flag
        ''' of the requested or last stage.
        ''' </summary>
        Function IsActive(ByRef MyN As Integer) As Boolean
            If Load.Count = 0 Then
                Return False
            Else
                Dim l As Integer = MyN
                l = Math.Min(Load.Count - 1, l)
                Return Load(l).IsActive
            End If

        End Function
        ''' <summary>
        ''' Nothing entries are skipped and do not use up an ID, so the written IDs run 0, 1, 2
        ''' without gaps.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of LinearLoad))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim idmn As Integer = -1
            For Each item In L
                If item IsNot Nothing Then
                    idmn += 1
                    item.WriteToXml(w, idmn)
                End If
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is ByRef and replaced by a new list, so any entries the caller had are dropped; child
        ''' nodes other than LinearLoad are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of LinearLoad))
            L = New List(Of LinearLoad)
            L.Clear()
            For Each xn0 As Xml.XmlNode In wn
                Dim elementName As String = xn0.LocalName
                Select Case elementName
                    Case "LinearLoad"
                        Dim s As New LinearLoad
                        s.ReadFromXML(xn0)
                        L.Add(s)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Booleans and numbers rely on Visual Basic's implicit string conversion here, and
        ''' ReadFromXML converts them back the same way.
        ''' </summary>
        Public Sub WriteToXml(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("LinearLoad")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("IsPermanent", IsPermanent)
            w.WriteElementString("Type", Type)
            w.WriteElementString("ForceType", ForceType)
            w.WriteElementString("x1", x1)
            w.WriteElementString("x2", x2)
            w.WriteElementString("y1", y1)
            w.WriteElementString("y2", y2)
            w.WriteElementString("z1", z1)
            w.WriteElementString("z2", z2)
            w.WriteElementString("LoadIsULT", LoadIsULT)
            w.WriteElementString("IsSameAllStages", IsSameAllStages)
            w.WriteElementString("isDynamicExcitation", isDynamicExcitation)
            w.WriteElementString("excitationMultiplierId", excitationMultiplierId)
            ' Stage entries are written in list order with IDs starting at 0; ReadFromXML rebuilds
            ' the list in document order and does not read the ID.
            Dim idmn As Integer = -1
            For Each l In Load
                idmn += 1
                l.WriteToXML(w, idmn)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The parameter is named x2, which hides the field of that name, so the field is assigned
        ''' through Me.x2 below.
        ''' </summary>
        Public Sub ReadFromXML(ByRef x2 As System.Xml.XmlNode)
            ' Removes the constructor's default stage so only stages found in the XML remain; with
            ' none, the list stays empty, q1/q2 return 0 and IsActive returns False.
            Load.Clear()
            ' Elements not present in the node keep their current values and unknown elements are
            ' ignored.
            For Each xn0 As Xml.XmlNode In x2.ChildNodes
                Select Case xn0.LocalName
                    Case "Name"
                        Name = xn0.InnerText
                    Case "IsPermanent"
                        IsPermanent = xn0.InnerText
                    Case "Type"
                        Type = xn0.InnerText
                    Case "LoadIsULT"
                        LoadIsULT = xn0.InnerText
                    Case "IsSameAllStages"
                        IsSameAllStages = xn0.InnerText
                    Case "ForceType"
                        ForceType = xn0.InnerText
                    Case "x1"
                        x1 = xn0.InnerText
                    Case "x2"
                        Me.x2 = xn0.InnerText
                    Case "y1"
                        y1 = xn0.InnerText
                    Case "y2"
                        y2 = xn0.InnerText
                    Case "z1"
                        z1 = xn0.InnerText
                    Case "z2"
                        z2 = xn0.InnerText
                    Case "isDynamicExcitation"
                        isDynamicExcitation = xn0.InnerText
                    Case "excitationMultiplierId"
                        excitationMultiplierId = xn0.InnerText
                    Case "StageLinearLoadParameters"
                        Dim n As New StageLinearLoadParameters
                        n.ReadFromXML(xn0)
                        Load.Add(n)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Picks a maximum and minimum factor for Type from S, using one of two tables chosen by
        ''' S.UseExtendedAASHTOdefinitions; a Type outside 0 to 26 leaves both at 1 so the load
        ''' passes through unfactored.
        ''' </summary>
        Public Function CalculateStageLoad(ByRef MyF As Double, ByRef S As SoilCodeCase, ByRef POS_DIR As Integer) As Double
            Dim MyFMax As Double = 1
            Dim MyFMin As Double = 1
            If S.UseExtendedAASHTOdefinitions = False Then
                Select Case Type
                    Case 0 'DC
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 1 'LL
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 2 'EQ
                        MyFMax = S.F_EQ
                        ' In this table the earthquake type has a minimum of 0, so the favourable
                        ' case removes it completely.
                        MyFMin = 0
                    Case 3 'CR
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                        'NEW LOADS
                    Case 4 'dw
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 5 'ddrag
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 6 'eh
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 7 'el
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 8 'es
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 9 'ev
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 10 'ps
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 11 'sh
                        MyFMax = S.F_LP
                        MyFMin = S.F_LPfavor
                    Case 12 'br
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 13 'ce
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 14 'ct
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 15 'cv
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 16 'fr
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 17 'ic
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 18 'im
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 19 'ls
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 20 'LV
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 21 'SE
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 22 'tg
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 23 'tu
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 24 'wa
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 25 'wl
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 26 'ws
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                End Select
            Else
                Select Case Type
                    Case 0 'DC
                        MyFMax = S.FS_DeadLoad.ValMax
                        MyFMin = S.FS_DeadLoad.ValMin
                    Case 1 'LL
                        MyFMax = S.FS_LiveLoad.ValMax
                        MyFMin = S.FS_LiveLoad.ValMin
                    Case 2 'EQ
                        MyFMax = S.FS_EQ.ValMax
                        MyFMin = S.FS_EQ.ValMin
                    Case 3 'CR
                        MyFMax = S.FS_CR.ValMax
                        MyFMin = S.FS_CR.ValMin
                        'NEW LOADS
                    Case 4
                        MyFMax = S.FS_DW.ValMax
                        MyFMin = S.FS_DW.ValMin
                    Case 5
                        MyFMax = S.FS_DDRAG.ValMax
                        MyFMin = S.FS_DDRAG.ValMin
                    Case 6
                        MyFMax = S.FS_EH.ValMax
                        MyFMin = S.FS_EH.ValMin
                    Case 7
                        MyFMax = S.FS_EL.ValMax
                        MyFMin = S.FS_EL.ValMin
                    Case 8
                        MyFMax = S.FS_ES.ValMax
                        MyFMin = S.FS_ES.ValMin
                    Case 9
                        MyFMax = S.FS_EV.ValMax
                        MyFMin = S.FS_EV.ValMin
                    Case 10
                        MyFMax = S.FS_PS.ValMax
                        MyFMin = S.FS_PS.ValMin
                    Case 11
                        MyFMax = S.FS_SH.ValMax
                        MyFMin = S.FS_SH.ValMin
                    Case 12
                        MyFMax = S.FS_BR.ValMax
                        MyFMin = S.FS_BR.ValMin
                    Case 13
                        MyFMax = S.FS_CE.ValMax
                        MyFMin = S.FS_CE.ValMin
                    Case 14
                        MyFMax = S.FS_CT.ValMax
                        MyFMin = S.FS_CT.ValMin
                    Case 15
                        MyFMax = S.FS_CV.ValMax
                        MyFMin = S.FS_CV.ValMin
                    Case 16
                        MyFMax = S.FS_FR.ValMax
                        MyFMin = S.FS_FR.ValMin
                    Case 17
                        MyFMax = S.FS_IC.ValMax
                        MyFMin = S.FS_IC.ValMin
                    Case 18
                        MyFMax = S.FS_IM.ValMax
                        MyFMin = S.FS_IM.ValMin
                    Case 19
                        MyFMax = S.FS_LS.ValMax
                        MyFMin = S.FS_LS.ValMin
                    Case 20 'LV
                        ' Type 20 uses the same F_LV and F_LVfavor pair in both tables.
                        MyFMax = S.F_LV
                        MyFMin = S.F_LVfavor
                    Case 21
                        MyFMax = S.FS_SE.ValMax
                        MyFMin = S.FS_SE.ValMin
                    Case 22
                        MyFMax = S.FS_TG.ValMax
                        MyFMin = S.FS_TG.ValMin
                    Case 23
                        MyFMax = S.FS_TU.ValMax
                        MyFMin = S.FS_TU.ValMin
                    Case 24
                        MyFMax = S.FS_WA.ValMax
                        MyFMin = S.FS_WA.ValMin
                    Case 25
                        MyFMax = S.FS_WL.ValMax
                        MyFMin = S.FS_WL.ValMin
                    Case 26
                        MyFMax = S.FS_WS.ValMax
                        MyFMin = S.FS_WS.ValMin
                End Select
            End If
            ' The maximum factor is used when the load acts in the direction given by POS_DIR and
            ' the minimum when it opposes it. Example: with MyFMax = 1.5 and MyFMin = 0.9, MyF =
            ' 10 gives 15 for POS_DIR = 1 and 9 for POS_DIR = -1; MyF = -10 gives -9 and -15. Zero
            ' counts as positive but yields 0 either way.
            Dim MYF0 As Double = 1
            If POS_DIR > 0 Then
                If MyF >= 0 Then
                    MYF0 = MyFMax
                Else
                    MYF0 = MyFMin
                End If
            Else
                If MyF >= 0 Then
                    MYF0 = MyFMin
                Else
                    MYF0 = MyFMax
                End If
            End If
            Return MyF * MYF0
        End Function
        ''' <summary>
        ''' X1 and Y1 are ByRef and reallocated to two points (indices 0 and 1), so the caller gets
        ''' the load's end points in the footing's placement; z is not included.
        ''' </summary>
        Public Sub GetLinePTS(ByRef X1() As Double, ByRef Y1() As Double, ByRef F As Footing)
            Dim nlines As Integer = 1
            ReDim X1(nlines)
            ReDim Y1(nlines)
            X1(0) = Me.x1
            Y1(0) = Me.y1
            X1(1) = x2
            Y1(1) = y2

            ' The points are first passed to Move_Coordinates with F.x and F.y and then to
            ' Rotate_CoordinatesMult with F.x, F.y and RAD(F.THETA).
            Move_Coordinates(X1, Y1, F.x, F.y)
            Rotate_CoordinatesMult(X1, Y1, F.x, F.y, RAD(F.THETA))
        End Sub
        ''' <summary>
        ''' Coordinates are scaled by U.L but never rounded; only the stage intensities are rounded,
        ''' and only when DoRound is True.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            x1 *= U.L
            y1 *= U.L
            x2 *= U.L
            y2 *= U.L
            z1 *= U.L
            z2 *= U.L
            For Each l In Load
                l.ModifyUnits(U, DoRound)
            Next
        End Sub

        ''' <summary>
        ''' Brings the list to nST+1 entries (stages 0 to nST) only for loads with separate stage
        ''' values; a load with IsSameAllStages set is left as it is.
        ''' </summary>
        Public Sub AdjustForNumberOfStages(ByRef nST As Integer)
            If IsSameAllStages = True Then
            Else
                Dim nLoads As Integer = Load.Count - 1

                If nLoads > nST Then
                    ' Removes from the end downward so the indices still to be removed stay valid.
                    ' Example: six entries and nST = 3 removes indices 5 and 4, leaving four.
                    For i = nLoads To nST + 1 Step -1
                        Load.RemoveAt(i)
                    Next

                ElseIf nLoads < nST Then
                    ' New entries come from AddStage, so each repeats the current last stage; from
                    ' an empty list (nLoads = -1) the first entry gets q1 = q2 = 1.
                    For i = nLoads + 1 To nST
                        AddStage()
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Unlike AdjustForNumberOfStages this ignores IsSameAllStages and can lengthen the list.
        ''' The range i1 to i2 is inclusive; if i1 &gt; i2, no flag changes.
        ''' </summary>
        Public Sub SetActive(ByVal val As Boolean, ByVal i1 As Integer, ByVal i2 As Integer)
            Dim nLoads As Integer = Load.Count - 1
            If i2 > nLoads Then
                ' New entries are added up to index i2, each copying the previous stage, which
                ' makes Load(i2) the final one.
                For j = nLoads + 1 To i2
                    AddStage()
                Next
            End If
            For i = i1 To i2
                Load(i).IsActive = val
            Next
        End Sub
    End Class


    ''' <summary>
    ''' Holds one stage's start and end intensities and whether the load acts in that stage;
    ''' defaults are inactive with zero intensities.
    ''' </summary>
    Public Class StageLinearLoadParameters
        Public IsActive As Boolean
        Public q1, q2 As Double
        Public Sub New()

        End Sub
        ''' <summary>
        ''' q1, q2 and IsActive are written through implicit string conversion, and ReadFromXML
        ''' reads the same element names.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("StageLinearLoadParameters")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("q1", q1)
            w.WriteElementString("q2", q2)
            w.WriteElementString("IsActive", IsActive)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' S2 is ByRef and replaced by a new object; CopyStage relies on this to put the copy into
        ''' the list slot it passes.
        ''' </summary>
        Public Sub Copy(ByRef S2 As StageLinearLoadParameters)
            S2 = New StageLinearLoadParameters
            S2.IsActive = IsActive
            S2.q1 = q1
            S2.q2 = q2
        End Sub
        ''' <summary>
        ''' Nothing is reset first, so a missing element keeps its current value, which for a new
        ''' object is 0 or False.
        ''' </summary>
        Sub ReadFromXML(ByRef x2 As System.Xml.XmlNode)
            For Each xn0 As Xml.XmlNode In x2.ChildNodes
                Select Case xn0.LocalName
                    Case "q1"
                        q1 = xn0.InnerText
                    Case "q2"
                        q2 = xn0.InnerText
                    Case "IsActive"
                        IsActive = xn0.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Both intensities are scaled by u.S and, when DoRound is True, rounded to u.rS decimal
        ''' places.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByRef DoRound As Boolean)
            q1 *= u.S
            q2 *= u.S
            If DoRound = True Then
                q1 = Math.Round(q1, u.rS)
                q2 = Math.Round(q2, u.rS)
            End If
        End Sub
    End Class

End Module
