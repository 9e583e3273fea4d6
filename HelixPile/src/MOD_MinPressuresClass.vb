' Holds a stage's minimum driving pressure settings and applies them to the wall spring results.
' SetMinActivePressures picks a rule from the stage's type code, or from a forced code. It passes
' a coefficient to SetToWallActive or to one of the SetToWallalphaTimesDepth overloads, which
' raise each spring's Sa from ground level downward. SetSpringMinR then raises each spring's R to
' at least its Sa, so R only gains a minimum once Sa has been raised. The settings are carried
' through delimited text, XML, copies and unit changes, and two functions build display labels.
Imports System.Math
Imports HelixPile.ModMain

Module MOD_MinPressuresClass

    Public Class MinDrivingPressures

        ''' <summary>
        ''' Type codes stored in Type and in the stage options; SetMinActivePressures acts on codes
        ''' 1, 2, 3, 6 and 7, while 0, 4 and 5 leave Sa unchanged there.
        ''' </summary>
        Public Const TYPE_DO_NOT_USE As Integer = 0
        Public Const TYPE_ACTIVE_KA As Integer = 1
        Public Const TYPE_DEPTH_Z As Integer = 2
        Public Const TYPE_CIRIA As Integer = 3
        Public Const TYPE_NORVODEX_25H As Integer = 4
        Public Const TYPE_NORVODEX_29H As Integer = 5
        Public Const TYPE_AASHTO_LRFD As Integer = 6
        Public Const TYPE_CTA_2017 As Integer = 7


        ''' <summary>
        ''' Selected rule, one of the TYPE_ codes; alphaZ is the pressure per unit depth used by
        ''' TYPE_DEPTH_Z, and minKa and minSh are the coefficient and the floor pressure used by
        ''' TYPE_ACTIVE_KA.
        ''' </summary>
        Public Type As Integer
        Public alphaZ As Double
        Public minKa As Double
        Public minSh As Double

        ''' <summary>
        ''' When set, the Sa and R updates skip every spring whose SoilType is 5.
        ''' </summary>
        Public OptDoNotApplyToRock As Boolean

        ''' <summary>
        ''' Read by SetSpringMinR for apparent-pressure methods on walls with supports: when False,
        ''' R is raised only from the excavation index down. It also shapes the title label.
        ''' </summary>
        Public OptApplyToApparentDiagrams As Boolean
        ''' <summary>
        ''' Within this class it only affects the title label; it is carried through text, XML and
        ''' copies.
        ''' </summary>
        Public OptApplyToActivePressures As Boolean = True

        ''' <summary>
        ''' Repeats the field initializer, so a new instance starts with the active option on.
        ''' </summary>
        Public Sub New()
            OptApplyToActivePressures = True
        End Sub

        ''' <summary>
        ''' Writes the seven fields joined by DIVS in a fixed order, ending with a newline;
        ''' FromString reads them back in the same order, so both must change together. Example with
        ''' DIVS ";": "1;0;0.3;5;False;False;True".
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            ToString = Me.Type & DIVS & Me.alphaZ & DIVS & Me.minKa & DIVS & Me.minSh & DIVS
            ToString = ToString & Me.OptApplyToApparentDiagrams & DIVS & Me.OptDoNotApplyToRock & DIVS & Me.OptApplyToActivePressures & vbNewLine
        End Function
        ''' <summary>
        ''' Parses the layout written by ToString; n is shared ByRef across the reads, so each field
        ''' is taken where the previous one stopped and the caller can carry on after this record.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)

            Me.Type = GetTextToCharNew(e, n, DIVS)
            Me.alphaZ = GetTextToCharNew(e, n, DIVS)
            Me.minKa = GetTextToCharNew(e, n, DIVS)
            Me.minSh = GetTextToCharNew(e, n, DIVS)
            '........................
            Me.OptApplyToApparentDiagrams = GetTextToCharNew(e, n, DIVS)
            Me.OptDoNotApplyToRock = GetTextToCharNew(e, n, DIVS)
            ' The last field ends at the carriage return rather than at DIVS, matching the
            ' vbNewLine that ToString appends.
            Me.OptApplyToActivePressures = GetTextToCharNew(e, n, vbCr)
        End Sub
        ''' <summary>
        ''' Writes one MinDrivingPressures element with each field as a child element; ReadFromXML
        ''' matches children by name, so their order here does not matter to it.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("MinDrivingPressures")
            w.WriteAttributeString("ID", "stage")
            w.WriteElementString("alphaZ", Me.alphaZ)
            w.WriteElementString("minKa", Me.minKa)
            w.WriteElementString("minSh", Me.minSh)
            w.WriteElementString("OptApplyToApparentDiagrams", Me.OptApplyToApparentDiagrams)
            w.WriteElementString("OptDoNotApplyToRock", Me.OptDoNotApplyToRock)
            w.WriteElementString("OptApplyToActivePressures", Me.OptApplyToActivePressures)
            w.WriteElementString("Type", Me.Type)
            '................................................................
            w.WriteEndElement() 'STAGE
        End Sub
        ''' <summary>
        ''' Expects the child nodes of a MinDrivingPressures element; unknown names are ignored, and
        ''' any field without an element keeps its current value.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wl As System.Xml.XmlNodeList)
            For Each f As System.Xml.XmlNode In wl
                Select Case f.LocalName
                    ' InnerText is converted implicitly to Double or Boolean on assignment; only
                    ' Type uses CInt explicitly.
                    Case "alphaZ" : Me.alphaZ = f.InnerText
                    Case "minKa" : Me.minKa = f.InnerText
                    Case "minSh" : Me.minSh = f.InnerText
                    Case "OptApplyToApparentDiagrams" : Me.OptApplyToApparentDiagrams = f.InnerText
                    Case "OptDoNotApplyToRock" : Me.OptDoNotApplyToRock = f.InnerText
                    Case "OptApplyToActivePressures" : Me.OptApplyToActivePressures = f.InnerText
                    Case "Type" : Me.Type = CInt(f.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' M2 is ByRef, so when it is Nothing the caller's variable receives the new instance;
        ''' otherwise the existing object is overwritten field by field.
        ''' </summary>
        Public Sub CopyTo(ByRef M2 As MinDrivingPressures)
            If IsNothing(M2) Then M2 = New MinDrivingPressures

            M2.alphaZ = Me.alphaZ
            M2.minKa = Me.minKa
            M2.minSh = Me.minSh
            M2.OptApplyToApparentDiagrams = Me.OptApplyToApparentDiagrams
            M2.OptDoNotApplyToRock = Me.OptDoNotApplyToRock
            M2.OptApplyToActivePressures = Me.OptApplyToActivePressures
            M2.Type = Me.Type


        End Sub

        ''' <summary>
        ''' alphaZ is a pressure per unit length, so it scales by the stress factor over the length
        ''' factor; minSh is a pressure and scales by the stress factor only; minKa is a ratio and
        ''' is left alone. Example: U.S = 2 and U.L = 0.5 turn an alphaZ of 5 into 20 and a minSh of
        ''' 5 into 10.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion)
            Me.alphaZ *= U.S / U.L
            Me.minSh *= U.S
        End Sub

        ''' <summary>
        ''' Dispatches on the stage's MinPressureOpts.Type, or on ForceType when it is 0 or more,
        ''' and raises Sa on one side of wall MyN. Codes without a case (4 and 5) leave Sa unchanged
        ''' here, and every branch only raises Sa, never lowers it.
        ''' </summary>
        Public Sub SetMinActivePressures(ByRef MyW As WallResults, ByRef MyN As Integer,
                                         ByRef DR_SIDE As Integer,
                                         ByRef ST As Stage, ByRef DS As DesignSection,
                                         ByRef Windex As Integer, Optional ForceType As Integer = -1)

            Dim MinTAH As Integer = ST.MinPressureOpts.Type

            If ForceType >= 0 Then
                MinTAH = ForceType
            End If

            Select Case MinTAH
                Case TYPE_DO_NOT_USE
                    'do nothing

                Case TYPE_ACTIVE_KA
                    Me.SetToWallActive(MyW, MyN, DR_SIDE, ST, DS, Me.minKa, Me.minSh)
                Case TYPE_CIRIA
                    ' CIRIA uses a fixed 5 per unit depth defined in unit system 2; any other
                    ' system is converted by the stress-over-length ratio between UnitConvert(1)
                    ' and that system's entry (index UnitSystem - 1).
                    Dim mKa As Double = 5
                    If DS.ProjectInfo.UnitSystem <> 2 Then
                        Dim myC As UnitConversion = DetermineUnitConvertor(UnitConvert(1),
                                                                           UnitConvert(DS.ProjectInfo.UnitSystem - 1))
                        mKa *= (myC.S / myC.L)
                    End If
                    Me.SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, mKa)
                Case TYPE_DEPTH_Z
                    Me.SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, Me.alphaZ)

                Case TYPE_AASHTO_LRFD

                    ' AASHTO makes two passes: a Ka floor of 0.25 with no pressure floor, then a
                    ' line of 0.035 per unit depth. Each pass keeps the larger value, so Sa ends
                    ' at the greater of the two. Example: Sv 20 at depth 4 gives 5 from Ka and
                    ' 0.14 from depth, so 5 stays.
                    Me.SetToWallActive(MyW, MyN, DR_SIDE, ST, DS, 0.25, 0.0)

                    ' The 0.035 base is in unit system 1 (UnitConvert(0)); other systems are
                    ' converted.
                    Dim mAlpha As Double = 0.035

                    If DS.ProjectInfo.UnitSystem <> 1 Then
                        Dim myC As UnitConversion = DetermineUnitConvertor(UnitConvert(0),
                                                                       UnitConvert(DS.ProjectInfo.UnitSystem - 1))
                        mAlpha *= (myC.S / myC.L)
                    End If

                    Me.SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, mAlpha)

                Case TYPE_CTA_2017
                    ' CTA uses 0.03 per unit depth, defined in unit system 1 and converted for
                    ' higher systems, and applies it only from ground level down to the water
                    ' elevation on the driving side.
                    Dim MinPressure As Double = 0.03
                    If DS.ProjectInfo.UnitSystem > 1 Then
                        Dim myC As UnitConversion = DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
                        MinPressure *= (myC.S / myC.L)
                    End If
                    Dim EL_T As Double, EL_B As Double
                    ' The left side (DR_SIDE <= 0) uses EL_T and the right side uses EL_B, both
                    ' taken at the wall's X.
                    ST.GetLeftRightWaterElev(EL_T, EL_B, DS.Staging(Windex).MyWall.X)
                    Dim ELEV As Double
                    If DR_SIDE <= 0 Then
                        ELEV = EL_T
                    Else
                        ELEV = EL_B
                    End If

                    ' If the water elevation is not found on the elevation grid (-1), no CTA
                    ' minimum is applied.
                    Dim i_end As Integer = Find_iAtEL(MyW.RES.EL, ELEV)
                    If i_end > -1 Then
                        Me.SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, MinPressure, i_end)
                    End If

            End Select
        End Sub
        ''' <summary>
        ''' Raises each spring's R to at least its Sa for this stage, using the Sa values that the
        ''' Set methods leave behind.
        ''' </summary>
        Public Sub SetSpringMinR(ByRef MyW As WallResults, ByRef MyN As Integer,
                                    ByRef DR_SIDE As Integer,
                                    ByRef ST As Stage, ByRef DS As DesignSection,
                                    ByRef Windex As Integer)

            'no min pressures, NORVODEX 25 hC., NORVODEX 29 hC.
            If ST.MinPressureOpts.Type = 0 _
                Or ST.MinPressureOpts.Type = 4 _
                Or ST.MinPressureOpts.Type = 5 Then
                'do nothing 

            Else
                ' The range runs from the grid index at ground level (0 if not found) to the last
                ' elevation index.
                Dim ELEV As Double = DesignSection.GetGroundLevel(ST)

                Dim top_elev_at_i_begin As Integer = Max(Find_iAtEL(MyW.RES.EL, ELEV), 0)
                Dim top_elev_at_i_end As Integer = MyW.RES.EL.GetUpperBound(0)

                Dim i_start As Integer = top_elev_at_i_begin
                ' Drive pressure methods 0, 1, 8 and 9 keep the ground-level start, method 4
                ' leaves R untouched, and every other method is treated as an apparent diagram.
                Select Case ST.Drive_PressureMethod
                    Case 0, 1

                    Case 4
                        Exit Sub

                    Case 8, 9

                    Case Else

                        'for apparent pressures, 
                        Dim LISTSUP As New List(Of Integer)
                        ' When the wall has supports and the option to apply to apparent diagrams
                        ' is off, R is raised only from the excavation index down, and the span
                        ' above is left untouched.
                        LISTSUP = DS.ListOfSupportsAtWall(Windex, MyN, True, True)

                        If LISTSUP.Count > 0 Then
                            If (Me.OptApplyToApparentDiagrams = False) Then
                                Dim i_exc As Integer = Find_iExc(MyW, ST)
                                i_start = i_exc
                            End If
                        End If
                End Select
                ' i_start may be the excavation index, while the end is always the last elevation
                ' index.
                Me.SetMinR(i_start, top_elev_at_i_end, MyW, MyN, DR_SIDE)

            End If
        End Sub

        ''' <summary>
        ''' Sets Sa to at least max(Sv * MinKA1, MinSH1) on the driving side, using SvL and the left
        ''' springs when DR_SIDE &lt;= 0, else SvR and the right springs. Example: Sv 40, MinKA1
        ''' 0.25 and MinSH1 5 give max(10, 5) = 10, which replaces an Sa of 8 but not one of 12.
        ''' </summary>
        Public Sub SetToWallActive(ByRef MyW As WallResults, ByRef MyN As Integer,
                                   ByRef DR_SIDE As Integer,
                                   ByRef ST As Stage, ByRef DS As DesignSection, ByRef MinKA1 As Double, ByRef MinSH1 As Double)

            Dim ELEV As Double = DesignSection.GetGroundLevel(ST)

            ' A not-found result (-1) from Find_iAtEL is clamped to 0, so the range then starts at
            ' the top of the grid.
            Dim top_elev_at_i_begin As Integer = Max(Find_iAtEL(MyW.RES.EL, ELEV), 0)
            Dim top_elev_at_i_end As Integer = MyW.RES.EL.GetUpperBound(0)

            Dim i As Integer
            If OptDoNotApplyToRock Then
                If DR_SIDE <= 0 Then

                    i = top_elev_at_i_begin
                    If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))

                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                    Next
                    i = top_elev_at_i_end
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))

                Else

                    i = top_elev_at_i_begin
                    If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))

                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                    Next

                    i = top_elev_at_i_end
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                End If
            Else

                If DR_SIDE <= 0 Then
                    i = top_elev_at_i_begin
                    MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                        MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                    Next
                    i = top_elev_at_i_end
                    MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))

                Else

                    i = top_elev_at_i_begin
                    MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                        MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                    Next

                    i = top_elev_at_i_end
                    MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))

                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets Sa to at least alpha times the depth below ground level, alpha * (ELEV - EL(i)),
        ''' down to the last grid index. Example: alpha 5, ground 10 and EL(i) 7 give 15.
        ''' </summary>
        Public Sub SetToWallalphaTimesDepth(ByRef MyW As WallResults, ByRef MyN As Integer,
                                       ByRef DR_SIDE As Integer,
                                       ByRef ST As Stage, ByRef DS As DesignSection, ByRef alpha As Double)

            Dim ELEV As Double = DesignSection.GetGroundLevel(ST)

            ' As in SetToWallActive, a not-found ground index is clamped to 0.
            Dim top_elev_at_i_begin As Integer = Max(Find_iAtEL(MyW.RES.EL, ELEV), 0)
            Dim top_elev_at_i_end As Integer = MyW.RES.EL.GetUpperBound(0)

            Dim i As Integer
            If OptDoNotApplyToRock Then
                If DR_SIDE <= 0 Then

                    i = top_elev_at_i_begin
                    If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))

                Else

                    i = top_elev_at_i_begin
                    If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                End If
            Else

                If DR_SIDE <= 0 Then
                    i = top_elev_at_i_begin
                    MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))

                Else

                    i = top_elev_at_i_begin
                    MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))

                End If
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the overload above, but it stops at iEnd instead of the last index; the CTA
        ''' case uses it to limit the minimum to the span between ground and the water elevation.
        ''' </summary>
        Public Sub SetToWallalphaTimesDepth(ByRef MyW As WallResults, ByRef MyN As Integer,
                                       ByRef DR_SIDE As Integer,
                                       ByRef ST As Stage, ByRef DS As DesignSection,
                                       ByRef alpha As Double, ByRef iEnd As Integer)

            Dim ELEV As Double = DesignSection.GetGroundLevel(ST)

            Dim top_elev_at_i_begin As Integer = Max(Find_iAtEL(MyW.RES.EL, ELEV), 0)
            Dim top_elev_at_i_end As Integer = iEnd

            Dim i As Integer
            If OptDoNotApplyToRock Then
                If DR_SIDE <= 0 Then

                    i = top_elev_at_i_begin
                    If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))

                Else

                    i = top_elev_at_i_begin
                    If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))

                End If
            Else

                If DR_SIDE <= 0 Then
                    i = top_elev_at_i_begin
                    MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))

                Else

                    i = top_elev_at_i_begin
                    MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    For i = top_elev_at_i_begin + 1 To top_elev_at_i_end - 1
                        MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                        MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))
                    Next

                    i = top_elev_at_i_end
                    MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), alpha * (ELEV - MyW.RES.EL(i)))

                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises R(MyN) to at least Sa(MyN) for springs from i1 to i2 on the driving side, with
        ''' the same J/I end pattern as the Set methods; with OptDoNotApplyToRock set, springs whose
        ''' SoilType is 5 keep their R.
        ''' </summary>
        Public Sub SetMinR(ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer)

            If Not OptDoNotApplyToRock Then


                Dim i As Integer

                If DR_SIDE <= 0 Then
                    MyW.SpLJ(i1).R(MyN) = Max(MyW.SpLJ(i1).R(MyN), MyW.SpLJ(i1).Sa(MyN))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpLI(i).R(MyN) = Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))
                        MyW.SpLJ(i).R(MyN) = Max(MyW.SpLJ(i).Sa(MyN), MyW.SpLJ(i).R(MyN))
                    Next
                    i = i2
                    MyW.SpLI(i).R(MyN) = Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))

                Else

                    MyW.SpRJ(i1).R(MyN) = Max(MyW.SpRJ(i1).R(MyN), MyW.SpRJ(i1).Sa(MyN))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpRI(i).R(MyN) = Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))
                        MyW.SpRJ(i).R(MyN) = Max(MyW.SpRJ(i).Sa(MyN), MyW.SpRJ(i).R(MyN))
                    Next
                    i = i2
                    MyW.SpRI(i).R(MyN) = Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))

                End If
            Else
                Dim i As Integer
                If DR_SIDE <= 0 Then

                    If MyW.SpLJ(i1).SoilType(MyN) <> 5 Then MyW.SpLJ(i1).R(MyN) = Max(MyW.SpLJ(i1).R(MyN), MyW.SpLJ(i1).Sa(MyN))

                    For i = i1 + 1 To i2 - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).R(MyN) = Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).R(MyN) = Max(MyW.SpLJ(i).Sa(MyN), MyW.SpLJ(i).R(MyN))

                    Next
                    i = i2
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).R(MyN) = Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))

                Else
                    If MyW.SpRJ(i1).SoilType(MyN) <> 5 Then MyW.SpRJ(i1).R(MyN) = Max(MyW.SpRJ(i1).R(MyN), MyW.SpRJ(i1).Sa(MyN))
                    For i = i1 + 1 To i2 - 1

                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).R(MyN) = Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).R(MyN) = Max(MyW.SpRJ(i).Sa(MyN), MyW.SpRJ(i).R(MyN))
                    Next
                    i = i2
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).R(MyN) = Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))

                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the settings label. Only TYPE_ACTIVE_KA and TYPE_DEPTH_Z show the stored values,
        ''' rounding pressures to RoundF + 1 decimals; the other known codes return fixed text, and
        ''' an unknown code returns Nothing.
        ''' </summary>
        Public Function ReturnDescribeString(ByRef MyI As MODprojectInfo.ProjectInformation) As String

            Select Case Me.Type
                Case TYPE_DO_NOT_USE
                    ReturnDescribeString = "N/A"
                Case TYPE_ACTIVE_KA
                    ReturnDescribeString = "Ka.min= " & Math.Round(Me.minKa, 3) _
                        & ", " & GREEK_Sigma & ".h.min= " & Math.Round(Me.minSh, MyI.RoundF + 1) & MyI.UnitS
                Case TYPE_DEPTH_Z
                    ReturnDescribeString = Math.Round(Me.alphaZ, MyI.RoundF + 1) & " x depth"
                Case TYPE_CIRIA
                    ReturnDescribeString = "CIRIA 5z (kPa)"
                Case TYPE_NORVODEX_25H
                    ReturnDescribeString = "NORVODEX 25H (psf)"
                Case TYPE_NORVODEX_29H
                    ReturnDescribeString = "NORVODEX 29H (psf)"
                Case TYPE_AASHTO_LRFD
                    ReturnDescribeString = "AASHTO Ka.min= 0.25, 0.035 z (ksf)"
                Case TYPE_CTA_2017
                    ReturnDescribeString = "CTA-17 (30H psf above GWT)"
            End Select
        End Function

        ''' <summary>
        ''' Builds the column title from the options. Example: both options on gives "Min. on
        ''' active+apparent" and only the active option gives "Min. on active"; codes 4 and 5 always
        ''' give "Min. apparent".
        ''' </summary>
        Public Function ReturnTitleDescribeString() As String
            Dim MyStr As String
            MyStr = "Min. on"
            If Me.Type = 4 Or Me.Type = 5 Then
                ReturnTitleDescribeString = "Min. apparent"
            Else
                If Me.OptApplyToActivePressures Then
                    MyStr = MyStr & " active"
                End If
                If Me.OptApplyToApparentDiagrams Then
                    If Me.OptApplyToActivePressures Then MyStr = MyStr & "+"
                    MyStr = MyStr & "apparent"
                End If

                ' CTA overrides whatever the options produced, so its title is always "Min.
                ' active".
                If Me.Type = TYPE_CTA_2017 Then
                    MyStr = "Min. active"
                End If

                ReturnTitleDescribeString = MyStr

            End If

        End Function
    End Class

End Module
