' Defines a staged area load on a footing, together with the per-stage intensity records it holds.
' Each AreaLoad keeps one StageAreaLoadParameters entry per stage in Load. Stage lookups clamp the
' requested stage to the last entry, so callers can ask for stages past the end of the list.
' Design pressure comes from q, which picks the stage value and zeroes inactive stages, passed to
' CalculateStageLoad, which multiplies it by a factor chosen from the soil code case by Type and
' by the sign of the load relative to POS_DIR. Geometry comes either from the footing's generated
' path or from the user perimeter moved and rotated into the footing's position, and both classes
' round-trip through XML and unit conversion.
Imports vb = Microsoft.VisualBasic
Imports HelixPile.ModEnums
Imports HelixPile.ModBorings
Imports DeepEx
Imports System.Math

Module MOD_AreaLoad

    Public Class AreaLoad

        Public Name As String
        Public IsPermanent As Boolean
        ''' <summary>
        ''' Selects the factor pair used in CalculateStageLoad; values outside 0 to 26 leave both
        ''' factors at 1.0.
        ''' </summary>
        Public Type As Integer
        Public LoadIsULT As Boolean
        ''' <summary>
        ''' The list index is the stage number; q and IsActive clamp indexes past the end to the
        ''' last entry, and DeleteStage never lets the list drop below one entry.
        ''' </summary>
        Public Load As New List(Of StageAreaLoadParameters) ' for every stage
        '------------
        Public Perim As New SurfaceLine    'perimeter of the area load
        Public LoadIsNormal As Boolean = True      'true if normal to the plane of the facing
        Public LoadVector As New Node3D    'load vector if not normal
        '------------
        Public IsSameAllStages As Boolean
        Public IsFullAreaLoad As Boolean        'true if the load applies to the full diapraghm area
        '----------------------
        Public Direction As Integer

        ''' <summary>
        ''' Starts with a single active entry, which q and IsActive then use for any stage number.
        ''' </summary>
        Public Sub New()
            Name = "New area load"
            IsSameAllStages = True

            Call Load.Add(New StageAreaLoadParameters)
            Load(0).IsActive = True
            IsFullAreaLoad = True
            '--------------------------------------
            Perim.MyName = "UserPTS"
            LoadIsNormal = True
        End Sub

        ''' <summary>
        ''' Builds Nstages + 1 active entries with indexes 0 through Nstages; for example, Nstages =
        ''' 3 gives four entries.
        ''' </summary>
        Public Sub New(Nstages As Integer)
            Name = "New area load"
            IsSameAllStages = True

            For i = 0 To Nstages
                Call Load.Add(New StageAreaLoadParameters)         'one entry
                Load(i).IsActive = True
            Next i
            IsFullAreaLoad = True
            '--------------------------------------
            Perim.MyName = "UserPTS"
        End Sub

        ''' <summary>
        ''' The new AreaLoad starts with the default stage from the parameterless constructor, so
        ''' its list is cleared before each stage is copied into a fresh object; editing the clone's
        ''' stages leaves this load unchanged.
        ''' </summary>
        Public Function Clone() As AreaLoad
            Dim L2 As New AreaLoad
            '==================================
            L2.Name = Name
            L2.Direction = Direction
            L2.IsPermanent = IsPermanent
            L2.LoadIsULT = LoadIsULT
            L2.IsSameAllStages = IsSameAllStages
            L2.IsFullAreaLoad = IsFullAreaLoad
            L2.Type = Type
            L2.LoadIsNormal = LoadIsNormal
            '=========================================
            L2.Load.Clear()
            For Each L In Load
                Dim X As New StageAreaLoadParameters
                ' Copy assigns a new object to its ByRef argument, which replaces X here before it
                ' is added.
                L.Copy(X)
                L2.Load.Add(X)
            Next L

            Perim.Copy(Perim, L2.Perim)
            L2.LoadVector = LoadVector.Clone

            Return L2
        End Function

        ''' <summary>
        ''' Replaces the caller's variable with a fresh clone instead of writing into the object it
        ''' pointed to, so other references to that old object keep their values.
        ''' </summary>
        Public Sub Copy(ByRef L2 As AreaLoad)
            L2 = Clone()
        End Sub

        ''' <summary>
        ''' Appends a stage that takes the values of the stage before it, so the q of 1.0 set here
        ''' is overwritten by that copy when a stage before it exists.
        ''' </summary>
        Public Sub AddStage()
            Dim S As New StageAreaLoadParameters
            S.IsActive = True      'if not active then that stage it does not apply -> stage is deactivated
            S.q = 1.0#
            Call Load.Add(S)
            '==============================
            If Load.Count() > 1 Then            'copy the load of the previous stage
                CopyStage(Load.Count() - 2, Load.Count() - 1)
            End If
        End Sub

        ''' <summary>
        ''' Keeps at least one stage: with a single entry the call does nothing, and an index
        ''' outside the list makes RemoveAt throw.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            If Load.Count > 1 Then
                Call Load.RemoveAt(MyN)
            End If
        End Sub

        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer)
            ' Load(i2) is passed ByRef to Copy, so VB writes the new object that Copy creates back
            ' into slot i2; the old object at i2 is dropped from the list, not modified.
            Call Load(i1).Copy(Load(i2))
        End Sub

        ''' <summary>
        ''' Returns the intensity for stage MyN. For example, with three entries, IsSameAllStages
        ''' True and MyN = 5, i clamps to 2; if entry 2 is active the result is Load(0).q, otherwise
        ''' 0.
        ''' </summary>
        Public Function q(ByRef MyN As Integer) As Double
            '----------------------------
            If Load.Count = 0 Then
                q = 0.0#
                Exit Function

            End If
            '---------
            Dim i = Min(Load.Count - 1, MyN)
            If Load(i).IsActive = False Then    'if inactive will not contribute
                q = 0.0#
                Exit Function

            End If
            '-----------------
            If IsSameAllStages Then
                i = 0       'take values of 1rst row
            End If
            q = Load(i).q
        End Function

        ''' <summary>
        ''' Factors the q of stage MyN using only the first case, S(0), of the supplied soil code.
        ''' </summary>
        Public Function ReturnDesignPressure(ByRef MyN As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef POS_DIR As Integer) As Double
            Dim MyF = q(MyN)
            ReturnDesignPressure = CalculateStageLoad(MyF, tempUserCode.S(0), POS_DIR)
        End Function

        ''' <summary>
        ''' Uses the same clamping as q but always reads the requested stage, even when
        ''' IsSameAllStages is set; an empty list counts as inactive.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean
            If Load.Count = 0 Then
                Return False

            End If
            '----------------------
            Dim i = Min(Load.Count - 1, MyN)
            IsActive = Load(i).IsActive
        End Function

        ''' <summary>
        ''' Stages are written in list order with IDs 0, 1, 2 and so on, and ReadFromXML rebuilds
        ''' Load in document order from those elements.
        ''' </summary>
        Public Sub WriteToXml(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("AreaLoad")
            w.WriteAttributeString("ID", ID)
            '---------------------------
            w.WriteElementString("Name", Name)
            w.WriteElementString("IsPermanent", CStr(IsPermanent))
            w.WriteElementString("IsFullAreaLoad", CStr(IsFullAreaLoad))
            w.WriteElementString("Direction", CStr(Direction))
            w.WriteElementString("Type", CStr(Type))
            w.WriteElementString("LoadIsULT", CStr(LoadIsULT))
            w.WriteElementString("IsSameAllStages", CStr(IsSameAllStages))
            w.WriteElementString("LoadIsNormal", CStr(LoadIsNormal))
            LoadVector.WriteXML(w, "LoadVector", "DIR")
            Perim.WriteToXML(w, "Perimeter", "SurfaceLine")
            '---------------------------
            Dim i As Integer = -1
            For Each S In Load
                i += 1
                S.WriteToXML(w, i)
            Next S
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Load is cleared first, so the stages come only from the node; scalar fields missing from
        ''' the node keep their current values, and LoadVector is read into the existing object.
        ''' </summary>
        Public Sub ReadFromXML(ByRef x2 As Xml.XmlNode)
            Load.Clear()
            For Each x3 As Xml.XmlNode In x2.ChildNodes
                Select Case x3.LocalName
                    Case "Name" : Name = x3.InnerText
                    Case "IsPermanent" : IsPermanent = CBool(x3.InnerText)
                    Case "IsFullAreaLoad" : IsFullAreaLoad = CBool(x3.InnerText)
                    Case "Direction" : Direction = CInt(x3.InnerText)
                    Case "Type" : Type = CInt(x3.InnerText)
                    Case "LoadIsULT" : LoadIsULT = CBool(x3.InnerText)
                    Case "IsSameAllStages" : IsSameAllStages = CBool(x3.InnerText)
                    Case "SurfaceLine"
                        ' A new SurfaceLine is created before reading, so no points from the old
                        ' perimeter remain.
                        Perim = New SurfaceLine
                        Perim.ReadFromXML(x3)

                    Case "StageAreaLoadParameters"
                        Dim S As New StageAreaLoadParameters
                        S.ReadFromXML(x3)
                        Load.Add(S)

                    Case "LoadIsNormal" : LoadIsNormal = CBool(x3.InnerText)
                    Case "LoadVector" : LoadVector.ReadFromXML(x3)

                End Select
            Next x3
        End Sub


        ''' <summary>
        ''' Area of the polygon returned by GetPerimeterPTS, in the footing's position.
        ''' </summary>
        Public Function GetArea(ByRef F As Footing)
            Dim X1(), Y1() As Double

            Call GetPerimeterPTS(X1, Y1, F)

            Return Region_Area(X1, Y1, True)
        End Function

        ''' <summary>
        ''' Gives the footing's own path when the load covers the full area; otherwise gives the
        ''' user perimeter points shifted by the footing point and rotated about it.
        ''' </summary>
        Public Sub GetPerimeterPTS(ByRef X1() As Double, ByRef Y1() As Double, ByRef F As Footing)
            '---------------------------
            If IsFullAreaLoad Then
                Call F.GeneratePathPTS(X1, Y1, True, False)
                Exit Sub

            End If
            '-------------------------
            X1 = Nothing
            Y1 = Nothing
            '-------------------------
            'pointer to start and last
            '    1 ---0    ===> Row 0 is last
            '      |
            '    0 ---1    ===> is Row 0 FIRST
            '-------------------------
            Dim F1 = Perim.PT.GetUpperBound(0)
            If F1 < 0 Then
                Exit Sub

            End If
            ReDim X1(F1)
            ReDim Y1(F1)
            '----------------
            For h = 0 To F1
                X1(h) = Perim.PT(h).X
                Y1(h) = Perim.PT(h).Y
            Next h
            '-------------------
            Call Move_Coordinates(X1, Y1, F.x, F.y)
            Call Rotate_CoordinatesMult(X1, Y1, F.x, F.y, RAD(F.THETA))

        End Sub

        ''' <summary>
        ''' Without extended definitions, Types 0 and 3 to 11 use the F_LP pair, Types 1 and 12 to
        ''' 26 use the F_LV pair, and Type 2 uses F_EQ with a minimum of 0. With extended
        ''' definitions each Type has its own FS pair, except Type 20, which uses the F_LV pair.
        ''' </summary>
        Public Function CalculateStageLoad(ByRef MyF As Double, ByRef S As MOD_SoilCodes.SoilCodeCase, ByRef POS_DIR As Integer) As Double
            Dim MaxCoeff = 1.0#
            Dim MinCoeff = 1.0#
            If S.UseExtendedAASHTOdefinitions = False Then
                Select Case Type
                    Case 0 : MaxCoeff = S.F_LP : MinCoeff = S.F_LPfavor
                    Case 1 : MaxCoeff = S.F_LV : MinCoeff = S.F_LVfavor
                    Case 2 : MaxCoeff = S.F_EQ : MinCoeff = 0.0#
                    Case 3, 4, 5, 6, 7, 8, 9, 10, 11 : MaxCoeff = S.F_LP : MinCoeff = S.F_LPfavor
                    Case 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26 : MaxCoeff = S.F_LV : MinCoeff = S.F_LVfavor
                End Select
            Else
                Select Case Type
                    Case 0
                        MaxCoeff = S.FS_DeadLoad.ValMax() : MinCoeff = S.FS_DeadLoad.ValMin()
                    Case 1
                        MaxCoeff = S.FS_LiveLoad.ValMax() : MinCoeff = S.FS_LiveLoad.ValMin()
                    Case 2 'EARTHQUAKE
                        MaxCoeff = S.FS_EQ.ValMax : MinCoeff = S.FS_EQ.ValMin()
                    Case 3 'CREEP
                        MaxCoeff = S.FS_CR.ValMax : MinCoeff = S.FS_CR.ValMin()
                    Case 4
                        MaxCoeff = S.FS_DW.ValMax : MinCoeff = S.FS_DW.ValMin()
                    Case 5 'DOWN DRAG
                        MaxCoeff = S.FS_DDRAG.ValMax : MinCoeff = S.FS_DDRAG.ValMin()
                    Case 6 'HORIZONTAL ACITVE AND PASSIVE SOIL PRESSURE
                        MaxCoeff = S.FS_EH.ValMax : MinCoeff = S.FS_EH.ValMin()
                    Case 7 'LOCKED IN LOADS
                        MaxCoeff = S.FS_EL.ValMax : MinCoeff = S.FS_EL.ValMin()
                    Case 8 'EERTICAL LOAD SURCHARGE
                        MaxCoeff = S.FS_ES.ValMax : MinCoeff = S.FS_ES.ValMin()
                    Case 9 'EERTICAL EARTH PRESSURE 
                        MaxCoeff = S.FS_EV.ValMax : MinCoeff = S.FS_EV.ValMin()
                    Case 10 'SECONDARY FORCE SECONDARY STRESS
                        MaxCoeff = S.FS_PS.ValMax : MinCoeff = S.FS_PS.ValMin()
                    Case 11 'SHRINKAG
                        MaxCoeff = S.FS_SH.ValMax : MinCoeff = S.FS_SH.ValMin()
                    Case 12 'BREAKING FORCE
                        MaxCoeff = S.FS_BR.ValMax : MinCoeff = S.FS_BR.ValMin()
                    Case 13 'CENTRIFUGAL FORCE
                        MaxCoeff = S.FS_CE.ValMax : MinCoeff = S.FS_CE.ValMin()
                    Case 14 'VEHICLE COLLISION FORCE
                        MaxCoeff = S.FS_CT.ValMax : MinCoeff = S.FS_CT.ValMin()
                    Case 15 'VESSEL COLLISION FORCE
                        MaxCoeff = S.FS_CV.ValMax : MinCoeff = S.FS_CV.ValMin()
                    Case 16 'FRICTION LOAD
                        MaxCoeff = S.FS_FR.ValMax : MinCoeff = S.FS_FR.ValMin()
                    Case 17 'ICE LOADS
                        MaxCoeff = S.FS_IC.ValMax : MinCoeff = S.FS_IC.ValMin()
                    Case 18 'IMPACT LOADS
                        MaxCoeff = S.FS_IM.ValMax : MinCoeff = S.FS_IM.ValMin()
                    Case 19 'LIVE LOAD SURCHARGE
                        MaxCoeff = S.FS_LS.ValMax : MinCoeff = S.FS_LS.ValMin()
                    Case 20 'VEHICULAR LIVE LOAD
                        MaxCoeff = S.F_LV : MinCoeff = S.F_LVfavor
                    Case 21 'SETTLEMENT
                        MaxCoeff = S.FS_SE.ValMax : MinCoeff = S.FS_SE.ValMin()
                    Case 22 'TEMPERATURE GRADIENT
                        MaxCoeff = S.FS_TG.ValMax : MinCoeff = S.FS_TG.ValMin()
                    Case 23 'UNIFORM TEMPERATURE
                        MaxCoeff = S.FS_TU.ValMax : MinCoeff = S.FS_TU.ValMin()
                    Case 24 'WATER LOAD
                        MaxCoeff = S.FS_WA.ValMax : MinCoeff = S.FS_WA.ValMin()
                    Case 25 'WIND ON LIVE LOAD
                        MaxCoeff = S.FS_WL.ValMax : MinCoeff = S.FS_WL.ValMin()
                    Case 26 'WIND ON STRUCTURE
                        MaxCoeff = S.FS_WS.ValMax : MinCoeff = S.FS_WS.ValMin()
                End Select
            End If
            '---------------
            Dim MyM = 1.0#
            If POS_DIR > 0 Then
                If MyF >= 0 Then
                    MyM = MaxCoeff
                Else
                    MyM = MinCoeff
                End If
            Else
                If MyF >= 0 Then
                    MyM = MinCoeff
                Else
                    MyM = MaxCoeff
                End If
            End If
            Return MyF * MyM
        End Function

        ''' <summary>
        ''' Converts every stage intensity with the same conversion object and rounding choice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            For Each S In Load
                S.ModifyUnits(u, DoRound)
            Next S

        End Sub

        ''' <summary>
        ''' nST is the last stage index, so the target count is nST + 1. For example, two entries
        ''' with nST = 3 call AddStage twice, each new entry copying the one before it; five entries
        ''' with nST = 2 remove indexes 4 and 3.
        ''' </summary>
        Public Sub AdjustForNumberOfStages(ByRef nST As Integer)
            If IsSameAllStages Then         'no action since same load for ALL stages
                Exit Sub

            End If
            '----------------------
            Dim DeltaN = Load.Count - 1
            If DeltaN > nST Then        'need to remove stages
                For i = Load.Count - 1 To nST + 1 Step -1
                    Load.RemoveAt(i)
                Next i
                '--------------------
            ElseIf DeltaN < nST Then        'need to add stages
                For i = DeltaN + 1 To nST
                    Call AddStage()
                Next i
            End If
            '---------------
        End Sub

    End Class

    '------------------------------------------------------------------------
    Public Class StageAreaLoadParameters
        ''' <summary>
        ''' A stage whose entry is inactive contributes zero in AreaLoad.q.
        ''' </summary>
        Public IsActive As Boolean
        Public q As Double      '[user_unit_current/user_unit_current^2]
        '---------------------------------
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            ' ID carries the stage index from AreaLoad.WriteToXml; ReadFromXML does not read it
            ' back.
            w.WriteStartElement("StageAreaLoadParameters")
            w.WriteAttributeString("ID", ID)
            '->
            w.WriteElementString("q", CStr(q))
            w.WriteElementString("IsActive", CStr(IsActive))

            w.WriteEndElement()
        End Sub

        Public Function Clone() As StageAreaLoadParameters
            Dim L2 As New StageAreaLoadParameters
            L2.IsActive = IsActive
            '----------------------------------
            L2.q = q
            Return L2
        End Function

        ''' <summary>
        ''' Assigns a new object to S2 instead of changing the one passed in, so the copy only takes
        ''' effect where the caller's variable or list slot receives that new object.
        ''' </summary>
        Public Sub Copy(ByRef S2 As StageAreaLoadParameters)
            S2 = New StageAreaLoadParameters
            S2.IsActive = IsActive
            S2.q = q
        End Sub

        Public Sub ReadFromXML(ByRef x2 As Xml.XmlNode)
            ' Only q and IsActive are recognised; a missing element leaves its field unchanged,
            ' which for a new object means 0 and False.
            For Each X3 As Xml.XmlNode In x2.ChildNodes
                Select Case X3.LocalName
                    Case "q" : q = CDbl(X3.InnerText)
                    Case "IsActive" : IsActive = CBool(X3.InnerText)
                End Select
            Next X3
        End Sub

        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            q *= u.S    'likely stress and not force
            ' Rounding to u.rS decimal places happens after the conversion.
            If DoRound Then q = Math.Round(q, u.rS)

        End Sub

    End Class

End Module
