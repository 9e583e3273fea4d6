' Adjusts the rotational toe factor of safety for the wall's bending capacity, and distributes the
' wall's net lateral pressure and line loads to the braces by the tributary area method.
' FS_Toe_Adjust_ForWallCapacityMode reads the wall results for stage MyN and derives a resisting
' moment Mcap at the top support. It returns an increased factor and may also lower ReqToe,
' ToeFSembed and ToeFS on the stage. Multi_DistributeF groups the active supports by wall node,
' splits the wall between them at midpoints, integrates the pressures into per-support forces,
' scales them by the wall spacing S and places them on the supports. The part below the lowest
' support is kept apart; when the passive check is on, it drives ToeFSpas and may raise ReqToe,
' while every step is echoed to EchoString and, if OptRecordXML is set, to the XML record.
Imports HelixPile.Utilities.Enumerations
Imports HelixPile.Utilities.Mechanic

Partial Module MOD_DeepCalculator




#Region "Rotational"

    ''' <summary>
    ''' Returns the rotational toe factor with the wall's bending capacity added to the resisting
    ''' moment, (ToeFSrot_Mres + Mcap) / ToeFSrot_Mdr. For example, Mres = 300, Mcap = 30 and Mdr =
    ''' 200 give 1.65. Every early exit returns ST.ToeFSrot unchanged, and 100 is returned when
    ''' there is no positive driving moment. As a side effect it can tighten ReqToe, ToeFSembed and
    ''' ToeFS on ST.
    ''' </summary>
    Public Function FS_Toe_Adjust_ForWallCapacityMode(ByRef MyN As Int32, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer) As Double
        ' Simple calculation types, and any enum value at or below Simple, get no credit for wall
        ' capacity.
        If ST.ToeFS_CALC_TYPE <= MOD_SupportsQuickAccess.iENUM_ToeFS_CALC_TYPE.Simple Then
            Return ST.ToeFSrot
        End If
        ' An option value of zero returns the plain factor before any support lookup is made.
        If ST.FS_ROT_WALL_CAPACITY_OPTION = 0 Then Return ST.ToeFSrot
        '-------------------------------------------------------------------------------
        'here we need to adron the ToeFSrot because of brace location
        Dim ListSupportsTop As List(Of Int32) = DS.ListOfSupportsAtWall(Windex, MyN, True, True)
        ' Wall capacity is only credited when at least two supports act on this wall in stage MyN;
        ' with zero or one the unadjusted factor is returned.
        If ListSupportsTop.Count < 2 Then Return ST.ToeFSrot
        '-------------------------------------------------------------------------------
        Dim TopSupportID As Int32 = ListSupportsTop.Item(ListSupportsTop.Count - 1)
        Dim Z As Double = DS.Supports.Item(TopSupportID).Z
        Dim Mcap As Double = 0
        Dim Mtop As Double
        Dim iAtTopSupport As Int32
        ' Mcap starts at zero and iAtTopSupport at node 0. An option not listed here therefore
        ' leaves Mcap at zero, and the check after the subtraction returns ToeFSrot.
        Select Case ST.FS_ROT_WALL_CAPACITY_OPTION
            Case = MODsupportsQuickAccess.iENUM_Wall_FS_ROT_WALL_CAPACITY_OPTION.AtTopBrace 'Wall capacity is the wall moment at top brace
                iAtTopSupport = Find_iAtEL(MyW.RES.EL, Z)
                ' The driving side picks the moment envelope: DR_Side of zero or less reads MultL,
                ' a positive side reads MultR, and the absolute value is used either way.
                If ST.DR_Side <= 0 Then
                    Mcap = Math.Abs(MyW.RES.MultL(iAtTopSupport, MyN))
                Else
                    Mcap = Math.Abs(MyW.RES.MultR(iAtTopSupport, MyN))
                End If
            Case = MODsupportsQuickAccess.iENUM_Wall_FS_ROT_WALL_CAPACITY_OPTION.None 'Wall has no capacity and no load is transfered by wall (standard Begemann)
                Return ST.ToeFSrot
            Case = MODsupportsQuickAccess.iENUM_Wall_FS_ROT_WALL_CAPACITY_OPTION.UserDefined 'Wall has a user defined capacity to resist bending
                Mcap = ST.UserWallMCAP  ' input by the user
                ' The node lookup is still needed here so that the acting moment at the top
                ' support can be subtracted below.
                iAtTopSupport = Find_iAtEL(MyW.RES.EL, Z)
        End Select
        'Subtract moment due to accidental and traverse load 
        Dim M_AccTravTop As Double = Math.Max(-MyW.RES.M(iAtTopSupport, MyN) * ST.DR_Side, 0)
        '-------------------------------------------------------------------------------
        Dim Translating As Boolean = False
        ' M_AccTravTop only counts a moment M at the top support that acts against the driving
        ' side. With DR_Side = 1 and M = -20 it is 20, so Mcap = 50 becomes 30; M = +20 gives 0
        ' and leaves Mcap at 50.
        Mcap += -M_AccTravTop
        ' Capacity used up by the acting moment is clipped at zero, and a zero capacity returns
        ' the factor unchanged.
        Mcap = Math.Max(Mcap, 0)
        If Mcap = 0 Then Return ST.ToeFSrot '=============================>
        '-------------------------------------------------------------------------------
        Select Case ST.FS_ROT_SOIL_PASSIVE_ABOVE_SUP_OPTION
            ' With CalculateSoil, the moment of the soil above the top support from
            ' Mtop_about_i_WallResults caps the capacity that can be credited. Ignore leaves Mtop
            ' unused and Mcap as it is.
            Case = iENUM_FS_ROT_SOIL_PASSIVE_ABOVE_SUP_OPTION.CalculateSoil
                Mtop = Mtop_about_i_WallResults(iAtTopSupport, 0, MyW, 0, ST.DR_Side, DS.MyWall(Windex), MyN)
                Translating = True
            Case = iENUM_FS_ROT_SOIL_PASSIVE_ABOVE_SUP_OPTION.Ignore
                'Do nothing
        End Select
        '-------------------------------------------------------------------------------
        If Translating Then Mcap = Math.Min(Mcap, Math.Abs(Mtop))
        ' Else if not translating then not need to subtract additional side effects
        '-------------------------------------------------------------------------------
        Dim FSrotAdj As Double = 0
        ' Without a positive driving moment no ratio is formed, and 100 is returned as the factor.
        If ST.ToeFSrot_Mdr > 0 Then
            Dim dReqTmp As Double = ST.ReqToe
            Dim FSrotTMP As Double = ST.ToeFSrot
            Dim OptImprovereqToeWAllToeFS As Boolean = False
            ' The stage values are only tightened when both the embedment and passive checks are
            ' on and the rotational factor is the lower of the two, that is ToeFSrot < ToeFSpas.
            If ST.Use_FS_Embed And ST.Use_FS_PAS Then
                If ST.ToeFSrot < ST.ToeFSpas Then
                    OptImprovereqToeWAllToeFS = True
                End If
            End If
            FSrotAdj = (ST.ToeFSrot_Mres + Mcap) / ST.ToeFSrot_Mdr
            If OptImprovereqToeWAllToeFS Then
                ' RequiredWallToeRotationFromWallResults gets the same Mcap; a result of zero or
                ' less leaves every stage value untouched.
                Dim ReqTMP As Double = RequiredWallToeRotationFromWallResults(MyW, MyN, Mcap)
                If ReqTMP > 0 Then
                    ' Each update takes a minimum, so these lines can only lower ReqToe,
                    ' ToeFSembed and ToeFS, never raise them. The circular factor is folded in
                    ' only when that check is used.
                    ST.ReqToe = Math.Min(ST.ReqToe, ReqTMP)
                    ST.ToeFSembed = Math.Min(ST.ToeFSembed, FSrotAdj)
                    ST.ToeFS = Math.Min(ST.ToeFS, ST.ToeFSembed)
                    If ST.Use_FS_Circular Then
                        ST.ToeFS = Math.Min(ST.ToeFS, ST.ToeFS_Circular)
                    End If
                End If
            End If
        Else
            FSrotAdj = 100
        End If
        Return FSrotAdj
        '-------------------------------------------------------------------------------
    End Function
#End Region


    ''' <summary>
    ''' Splits the wall pressures of stage MyN between the active supports of wall Windex by
    ''' tributary area and places the resulting forces on the supports, then runs the passive check
    ''' on the load below the lowest support. Forces are first summed per unit length and then
    ''' multiplied by the wall spacing MyW.S. DR_Side selects which side's springs and water
    ''' pressure are summed and sets the sign of surcharges and line loads; the pressure sums are
    ''' written for -1 and 1.
    ''' </summary>
    Public Sub Multi_DistributeF(ByRef MyN As Int32, ByRef MyST As MOD_StageClass.Stage, ByRef MySP As List(Of MOD_Supports.Support), ByRef MyW As MOD_WallResults.WallResults, ByRef MyGWT As MODwater.GroundWaterStageData, ByVal DR_Side As Int32, ByRef MyL As List(Of MOD_LineLoads.LineLoad), ByVal Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, FSeffectActions As Double, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyWi As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        EchoString = EchoString & vbNewLine & _
                                  MySpaceS & "* Support reactions calculated with tributary area method." & vbNewLine
        '----------------------------------------------------------------------------------------------
        'Count the number of active supports
        Dim ActiveSupports As Int32 = -1
        Dim ConsiderNet As Boolean
        ' ConsiderNet is only set for undrained stages with Su given with depth, and is passed on
        ' to the passive toe check at the end.
        If MyST.UndrainedAnalysis = MOD_StageClass.USoilCurveOptions.Given_Su_with_depth Then ConsiderNet = True
        Dim Init_ArrayI() As Int32
        Dim iSPinActiveArray() As Int32
        Dim Init_ArrayZ As Double
        Dim ListStr As String
        Dim MatrixIsInline(,) As Double
        Dim FactorTemp As Double
        Dim i As Int32
        If OptRecordXML Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Calculate support reactions using tributary area method for stage: " & MyST.Name)
        End If
        ' Cos3D is the reciprocal of the value returned for the inclined wall, and it scales every
        ' strip force below.
        Dim Cos3D As Double = 1 / ReturnWallInclinedCosSine(MyWi)
        For i = 0 To MySP.Count - 1
            ' A support is collected when it is active in stage MyN, is attached to this wall at
            ' either end, and lies above the excavation elevation. Init_ArrayI holds its wall node
            ' and iSPinActiveArray its index in MySP, in the same order.
            If MySP(i).IsActive(MyN) AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                If MySP(i).Z > MyW.RES.EL(MyW.RES.iExc(MyN)) Then
                    ActiveSupports += 1
                    ReDim Preserve Init_ArrayI(ActiveSupports)
                    ReDim Preserve iSPinActiveArray(ActiveSupports)
                    Init_ArrayI(ActiveSupports) = Find_iAtEL(MyW, MySP(i).Z)
                    Init_ArrayZ = MyW.RES.EL(Init_ArrayI(ActiveSupports))
                    iSPinActiveArray(ActiveSupports) = i '< This assigns the effect of each active support to the support initially
                    ListStr = ListStr & CStr(i) & " ," & CStr(Init_ArrayI(ActiveSupports)) & vbNewLine
                End If
            End If
        Next
        ' ActiveArray is a copy of the node list that is reduced to distinct nodes; Init_ArrayI
        ' keeps the duplicates for the counting below.
        Dim ActiveArray(ActiveSupports) As Int32
        For i = 0 To ActiveSupports
            ActiveArray(i) = Init_ArrayI(i)
        Next
removedoubles:
        ' Each duplicate is removed by shifting the rest left and shrinking the array by one, and
        ' then the scan restarts from the top. Nodes [5, 8, 5] become [5, 8].
        Dim iUB1 As Int32 = ActiveArray.GetUpperBound(0)
        Dim iUB2 As Int32 = iUB1 - 1
        For i = 0 To iUB2
            For j = i + 1 To iUB1
                If ActiveArray(i) = ActiveArray(j) Then
                    For k = j To iUB1 - 1
                        ActiveArray(k) = ActiveArray(k + 1)
                    Next
                    ReDim Preserve ActiveArray(iUB1 - 1)
                    GoTo removedoubles
                End If
            Next
        Next
        ' After the sort, node indices run upward. The code treats node 0 as the top of the wall
        ' and larger indices as lower elevations, as the strip heights EL(j) - EL(j + 1) assume.
        Array.Sort(ActiveArray)
        Dim UbActive As Int32 = ActiveArray.GetUpperBound(0)
        ' SortedN(i) ends as the number of supports sharing node i minus one. It stays at -1 for
        ' every node when no two supports share a node, which makes the later loop that splits
        ' shared reactions run zero times.
        Dim SortedN(UbActive) As Int32
        For i = 0 To UbActive
            SortedN(i) = -1
        Next
        Dim MaxSupportsAtLine As Int32 = 0
        'If there are common support at line (merged supports) then modify arrays
        If UbActive < ActiveSupports Then
            'step 1 calculate n of each elevation
            For i = 0 To UbActive
                For j = 0 To ActiveSupports
                    If ActiveArray(i) = Init_ArrayI(j) Then
                        SortedN(i) += 1
                    End If
                Next
            Next
            'step 2 find max
            For i = 0 To UbActive
                If SortedN(i) > MaxSupportsAtLine Then
                    MaxSupportsAtLine = SortedN(i)
                End If
            Next
            'step 3 sum up
            ReDim MatrixIsInline(UbActive, MaxSupportsAtLine)
            Dim k As Int32
            For i = 0 To UbActive
                k = 0
                For j = 0 To ActiveSupports
                    If ActiveArray(i) = Init_ArrayI(j) Then
                        ' Row i of MatrixIsInline lists the MySP indices at node i in collection
                        ' order. With supports 2 and 4 on the same node the row reads 2, 4, and
                        ' unused cells stay zero.
                        MatrixIsInline(i, k) = iSPinActiveArray(j)
                        k += 1
                    End If
                Next
            Next
            'step 4  Resorte into init arrays
            ReDim Init_ArrayI(UbActive)
            ReDim iSPinActiveArray(UbActive)
            ' Each distinct node keeps only its first support, which later receives the node's
            ' full reaction.
            For i = 0 To UbActive
                Init_ArrayI(i) = ActiveArray(i)
                iSPinActiveArray(i) = MatrixIsInline(i, 0)
            Next
            ' From here on ActiveSupports counts distinct nodes, not supports.
            ActiveSupports = UbActive
        End If
        Dim ii, jj As Int32
        ' An exchange sort on node index moves iSPinActiveArray along with Init_ArrayI, so each
        ' node stays paired with its support. It is needed when no merge happened, since the list
        ' is then still in MySP order.
        For i = 0 To ActiveSupports
            For j = i To ActiveSupports
                If Init_ArrayI(i) > Init_ArrayI(j) Then
                    ii = Init_ArrayI(i)
                    jj = iSPinActiveArray(i)
                    Init_ArrayI(i) = Init_ArrayI(j)
                    iSPinActiveArray(i) = iSPinActiveArray(j)
                    Init_ArrayI(j) = ii
                    iSPinActiveArray(j) = jj
                End If
            Next
        Next

        '----------------------------------------------------------------------------------------------
        Dim RelevantAreaTOP(ActiveSupports + 1) As Int32
        ' These are the band boundaries: support i takes nodes RelevantAreaTOP(i) to
        ' RelevantAreaTOP(i + 1), with 0 at the top and midpoints between neighbouring supports.
        ' Supports at nodes 10 and 30 with the excavation at node 50 give 0, 20, 40. CInt rounds
        ' half to even, so a midpoint of 12.5 becomes 12.
        RelevantAreaTOP(0) = 0
        For i = 0 To ActiveSupports - 1
            RelevantAreaTOP(i + 1) = CInt((Init_ArrayI(i) + Init_ArrayI(i + 1)) / 2)
            EchoString = EchoString & MySpaceS & "* support " & CStr(i) & " tributary elevations and area taken from El.top= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i)), 3)) & " to El.bot= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i + 1)), 3)) & vbNewLine
            If OptRecordXML Then MyXML.Add_SimpleText("Support " & CStr(i) & _
                                                      " tributary area from EL.top= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i)), 3)) & _
                                                      " to EL.bottom= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i + 1)), 3)))
        Next
        ' The last boundary lies midway between the lowest support node and the excavation node.
        RelevantAreaTOP(ActiveSupports + 1) = CInt((Init_ArrayI(ActiveSupports) + MyW.RES.iExc(MyN)) / 2)
        '----------------------------------------------------------------------------------------------
        If ActiveSupports > 0 Then
            ' The loop above echoes every band except the last support's, so that band is written
            ' here.
            i = ActiveSupports
                EchoString = EchoString & MySpaceS & "* support " & CStr(i) & " tributary elevations and area taken from El.top= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i)), 3)) & " to El.bot= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i + 1)), 3)) & vbNewLine
                If OptRecordXML Then MyXML.Add_SimpleText("Support " & CStr(i) & _
                                                          " tributary area from EL.top= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i)), 3)) & _
                                                          " to EL.bottom= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(i + 1)), 3)))
        End If
        EchoString = EchoString & MySpaceS & "* For load below lowest support to excavation base El.top= " & CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(ActiveSupports + 1)), 3)) & " to El.excavation = " & CStr(Math.Round(MyW.RES.EL(MyW.RES.iExc(MyN)), 3)) & vbNewLine
        If OptRecordXML Then MyXML.Add_SimpleText("Load below lowest support to excavation base taken from El.top= " & _
                                                  CStr(Math.Round(MyW.RES.EL(RelevantAreaTOP(ActiveSupports + 1)), 3)) & _
                                                  " to El.excavation = " & CStr(Math.Round(MyW.RES.EL(MyW.RES.iExc(MyN)), 3)))
        Dim TempDouble As Double = 0
        For i = 0 To ActiveSupports + 1
            TempDouble = MyW.RES.EL(RelevantAreaTOP(i))
        Next
        '----------------------------------------------------------------------------------------------
        'calculate reaction
        Dim TempF(ActiveSupports) As Double
        Dim FMAXwater As Double
        ' Each band is integrated by the trapezoid rule: half the strip height, times Cos3D, times
        ' the sum of the end pressures. The pressures are EQI/EQJ, the spring reaction and water
        ' pressure of the left side for DR_Side = -1 or the right side for 1 minus the other
        ' side's water, and Qpres times -DR_Side.
        For i = 0 To ActiveSupports
            ' The upper bound stops one node short, so consecutive bands share only their boundary
            ' node and no strip is counted twice.
            For j = RelevantAreaTOP(i) To RelevantAreaTOP(i + 1) - 1
                'LEFT ONLY
                If DR_Side = -1 Then
                    TempDouble = 0.5 * Cos3D * (MyW.RES.EL(j) - MyW.RES.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpLJ(j).R(MyN) + MyW.WpresL(j, MyN) - MyW.WpresR(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpLI(j + 1).R(MyN) + MyW.WpresL(j + 1, MyN) - MyW.WpresR(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
                End If
                'RIGHT ONLY
                If DR_Side = 1 Then
                    TempDouble = 0.5 * Cos3D * (MyW.RES.EL(j) - MyW.RES.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpRJ(j).R(MyN) + MyW.WpresR(j, MyN) - MyW.WpresL(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpRI(j + 1).R(MyN) + MyW.WpresR(j + 1, MyN) - MyW.WpresL(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
                End If
                TempF(i) += TempDouble
            Next
        Next
        'here we solve the last mN+1 support
        For j = RelevantAreaTOP(ActiveSupports) To Init_ArrayI(ActiveSupports) - 1
            'LEFT ONLY
            If DR_Side = -1 Then
                TempDouble = 0.5 * Cos3D * (MyW.RES.EL(j) - MyW.RES.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpLJ(j).R(MyN) + MyW.WpresL(j, MyN) - MyW.WpresR(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpLI(j + 1).R(MyN) + MyW.WpresL(j + 1, MyN) - MyW.WpresR(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
            End If
            'RIGHT ONLY
            If DR_Side = 1 Then
                TempDouble = 0.5 * Cos3D * (MyW.RES.EL(j) - MyW.RES.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpRJ(j).R(MyN) + MyW.WpresR(j, MyN) - MyW.WpresL(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpRI(j + 1).R(MyN) + MyW.WpresR(j + 1, MyN) - MyW.WpresL(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
            End If
            FMAXwater += TempDouble
        Next
        '----------------------------------------------------------------------------------------------
        'Loads here are being distributed as line loads.
        Try
            If MyL.Count = 0 Then Exit Try
            'First solve only the affect of loads between supports
            Dim i2 As Integer = MyL.Count - 1
            ' A line load is added to the band it lies strictly inside, times -DR_Side and its
            ' load factor. Loads exactly on a band boundary fail both tests here and are handled
            ' in the next pass. An exception in either pass ends it silently, keeping whatever was
            ' already added to TempF.
            For i1 = 0 To ActiveSupports
                For j = 0 To i2
                    'if the load is active, and it is on wall, then
                    If MyL(j).IsActive(MyN) And MyL(j).IsOnWall Then
                        If MyL(j).WallIndex = Windex Then 'and if support is lower than top EL of wall and above the bottom EL of wall
                            If MyL(j).Z(MyN) < MyW.RES.EL(RelevantAreaTOP(i1)) And MyL(j).Z(MyN) > MyW.RES.EL(RelevantAreaTOP(i1 + 1)) Then
                                'Added this line to carry out load factors.
                                FactorTemp = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                TempF(i1) += MyL(j).Px(MyN) * (-DR_Side) * FactorTemp
                            End If
                        End If
                    End If
                Next
            Next
            '----------------------------------------------------------------------------------------------
            'The next item to do is to divide loads that are exactly on support
            i2 = MyL.Count - 1
            For i1 = 0 To ActiveSupports
                For j = 0 To i2
                    If MyL(j).IsActive(MyN) And MyL(j).IsOnWall Then
                        If MyL(j).WallIndex = Windex Then
                            'Case1 If load is exactly on top support assign all to the top, otherwise the load will double
                            If i1 = 0 AndAlso MyL(j).Z(MyN) = MyW.RES.EL(RelevantAreaTOP(0)) Then
                                'put in loads and multiply also by a factor
                                FactorTemp = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                TempF(i1) += (-DR_Side) * MyL(j).Px(MyN) * FactorTemp
                            End If
                            'Case2 If load is exactly on supports but not top support assignes as average of the supports above an below
                            If RelevantAreaTOP(i1) > 0 And i1 < ActiveSupports AndAlso MyL(j).Z(MyN) = MyW.RES.EL(RelevantAreaTOP(i1)) Then
                                'put in loads and multiply also by a factor
                                'Distribute the force at exactly location equaly between the two supports above and below
                                FactorTemp = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                ' Matching uses exact Double equality with the node elevation, so
                                ' a load only counts as on a boundary when its Z equals that
                                ' elevation exactly. Half of it goes to the support above and half
                                ' to the support below.
                                TempF(i1 - 1) += (-DR_Side) * MyL(j).Px(MyN) / 2 * FactorTemp
                                TempF(i1) += (-DR_Side) * MyL(j).Px(MyN) / 2 * FactorTemp
                            End If
                            'case 3 If load is exactly on the bottom support then assign all load to that support
                            If RelevantAreaTOP(i1) > 0 And i1 = ActiveSupports AndAlso MyL(j).Z(MyN) = MyW.RES.EL(RelevantAreaTOP(i1)) Then
                                ' For the lowest band, a load exactly on its upper boundary goes
                                ' wholly to the lowest support. RelevantAreaTOP(i1) > 0 keeps the
                                ' top node out, since that case is handled by case 1.
                                FactorTemp = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                TempF(i1) += (-DR_Side) * MyL(j).Px(MyN) * FactorTemp
                            End If
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
        'Just add another Catch so there is less to comment.
        'Now solve the load the occure below the lowest supprot down to the bottom of the excavation
        Try
            ' Loads from just below the upper boundary of the lowest band down to the lowest
            ' support node, inclusive, are added to FMAXwater. This is the same range as the strip
            ' sum above.
            If MyL.Count = 0 Then Exit Try
            Dim i1 As Integer = MyL.Count - 1
            For j = 0 To i1
                If MyL(j).IsActive(MyN) And MyL(j).IsOnWall Then
                    If MyL(j).WallIndex = Windex Then
                        If MyL(j).Z(MyN) < MyW.RES.EL(RelevantAreaTOP(ActiveSupports)) And MyL(j).Z(MyN) >= MyW.RES.EL(Init_ArrayI(ActiveSupports)) Then
                            Dim TempFactor As Double
                            TempFactor = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                            FMAXwater += MyL(j).Px(MyN) * (-DR_Side) * TempFactor
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        '---------------------------------------------------------------------------------------------
        If OptRecordXML Then MyXML.Add_SimpleEqual("Horizontal wall spacing S", "wall", CStr(Math.Round(MyW.S, 3)), P3.GeneralInfo.UnitL)
        ' The XML first records the force per unit length and then its product with the spacing
        ' MyW.S; after this loop TempF holds total forces.
        For i = 0 To ActiveSupports
            If OptRecordXML Then MyXML.Add_SimpleEqual("Tributary load for support " & CStr(i) & " F", "h.trib1." & CStr(i), CStr(Math.Round(TempF(i), P3.GeneralInfo.RoundF)), P3.GeneralInfo.UnitF & " per " & P3.GeneralInfo.UnitL)
            TempF(i) *= MyW.S
            If OptRecordXML Then MyXML.Add_TwoParameterMultiply("Tributary load for support " & CStr(i) & " F", "h.trib." & CStr(i), "F", "h.trib1." & CStr(i), "S", "wall", CStr(Math.Round(TempF(i), P3.GeneralInfo.RoundF)), P3.GeneralInfo.UnitF)
        Next
        ' Here i is ActiveSupports + 1, the value a finished For loop leaves, so with two supports
        ' these labels end in .2.
        If OptRecordXML Then MyXML.Add_SimpleEqual("Tributary load to be applied on subgrade " & CStr(i) & " F", "h.bot1." & CStr(i), CStr(Math.Round(FMAXwater, P3.GeneralInfo.RoundF)), P3.GeneralInfo.UnitF & " per " & P3.GeneralInfo.UnitL)
        FMAXwater *= MyW.S
        If OptRecordXML Then MyXML.Add_TwoParameterMultiply("Tributary load to be applied on subgrade " & CStr(i) & " F", "h.bot." & CStr(i), "F", "h.bot1." & CStr(i), "S", "wall", CStr(Math.Round(FMAXwater, P3.GeneralInfo.RoundF)), P3.GeneralInfo.UnitF)
        '-------------------------------------------------------------------------------
        'First apply the affect of the sorted array, here the affect of one support was assigned to other inline support that was merged to the top support
        RedistributeSharedReactions(iSPinActiveArray, MySP, TempF)
        '-------------------------------------------------------------------------------
        For i = 0 To ActiveSupports
            ' The sign flip maps the force to the support convention: DR_Side = 1 turns 60 into
            ' -60, and DR_Side = -1 leaves it at 60. Each reaction is placed on the first support
            ' of its node.
            If Not DR_Side = MOD_GLOBALS.SIDE_ENUM.Zero Then TempF(i) = -TempF(i) * DR_Side
                Place_SupportReaction(MyN, MySP(iSPinActiveArray(i)), MyW.S, TempF(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWi, DS.ProjectInfo)
        Next

        ' UbActive is reset to the distinct node count minus one. ActiveSupports is recounted over
        ' every support active in stage MyN, without the wall or elevation filter used above.
        UbActive = ActiveArray.GetUpperBound(0)
        ActiveSupports = -1
        For i = 0 To MySP.Count - 1
            If MySP(i).IsActive(MyN) Then
                ActiveSupports += 1
            End If
        Next
        'This is to add additional force to those supports that share elevations on the wall
        If ActiveSupports > UbActive Then
            ' Each shared node's signed force is split evenly over all the supports in its
            ' MatrixIsInline row. A force of 60 on two supports places 30 on each, with the first
            ' support of the row included.
            For i = 0 To UbActive
                ' Init_ArrayZ ends as the elevation of the last and lowest node and is passed to
                ' the passive check. When this block is skipped, it keeps the value set in the
                ' collection loop: the node elevation of the last support collected there.
                Init_ArrayZ = MyW.RES.EL(Init_ArrayI(i)) 'since these are alled above we have to convert them again
                For j = 0 To SortedN(i)
                    TempDouble = TempF(i) / (SortedN(i) + 1)
                    If OptRecordXML And SortedN(i) > 0 Then
                        MyXML.Add_SimpleText(CStr(SortedN(i) + 1) & " active supports are encountered at EL. " & CStr(Math.Round(MyW.RES.EL(Init_ArrayI(i)), 3)) & " " & P3.GeneralInfo.UnitL)
                        MyXML.Add_TwoParameterFraction("Tributary load per support F", "h.trib." & CStr(MatrixIsInline(i, j)), CStr(Math.Round(TempF(i), P3.GeneralInfo.RoundF)), "", CStr(SortedN(i) + 1), "", CStr(Math.Round(TempDouble, P3.GeneralInfo.RoundF)), P3.GeneralInfo.UnitF)
                    End If
                    Place_SupportReaction(MyN, MySP(CInt(MatrixIsInline(i, j))), MyW.S, TempDouble, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWi, DS.ProjectInfo)
                Next
            Next
        End If
        '-------------------------------------------------------------------------------
        'Passive check of the load on subgrade below the lowest support
        Try
            ' The passive check runs only when it is enabled and some load lies below the lowest
            ' support; any exception ends the check silently.
            If MyST.Use_FS_PAS And Not FMAXwater = 0 Then
                ' QArray has one entry per node index from 0 to Nd(). Place_LineLoadQ fills it
                ' from the lowest support elevation, and the row is then stored in MyW.QL for
                ' stage MyN.
                Dim QArray(MyW.Nd()) As Double
                Dim iLast As Int32 = Init_ArrayI.GetUpperBound(0)
                TempDouble = MyW.RES.EL(Init_ArrayI(iLast))
                Dim UseNetWater As Boolean = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
                Place_LineLoadQ(MyN, QArray, MyW, MyST, MyGWT, MyB, TempDouble, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
                Array_TransferSingleRowToDoubleArray(QArray, MyW.QL, MyN)
                EchoString = EchoString & MySpaceS & "* Load on subgrade below the lowest support Farea.bottom= " & CStr(Math.Round(FMAXwater, 3)) & vbNewLine
                Dim BaseRes As Double
                ' BaseRes stays zero unless base resistance is to be counted in the toe factor.
                If MyST.UseBaseResistanceInToeFS Then
                    Dim BaseCalc As New MOD_ToeBaseResistance.ToeBaseResistanceCalculator
                    BaseRes = BaseCalc.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, MyWi, P3)
                End If
                MyST.ToeFSpas = FS_Toe_MULTI_PAS_DISTRIBUTED(MyN, MyW, MyST, DR_Side, Init_ArrayI(iLast), QArray, Init_ArrayZ, RelevantAreaTOP(iLast + 1), TempDouble, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, ConsiderNet, BaseRes, MyWi, DS.ProjectInfo)
                ' A negative result is stored as its absolute value and leaves ReqToe alone.
                ' Otherwise ReqToe is raised to TempDouble if that is larger; TempDouble is the
                ' value handed to both calls above and starts as the lowest support elevation.
                If MyST.ToeFSpas < 0 Then
                    MyST.ToeFSpas = Math.Abs(MyST.ToeFSpas)
                Else
                    MyST.ReqToe = Math.Max(MyST.ReqToe, TempDouble)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
