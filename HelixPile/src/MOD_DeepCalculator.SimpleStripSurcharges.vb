' Applies one strip surcharge to the results of one wall stage and adds its effect to the node
' arrays in WallResults. The surcharge first passes through several gates: an inactive surcharge,
' one lying above the ground, or an ignored field surcharge exits early. A load factor is then
' found, and the surcharge is classed as left or right of the wall. From there a single route is
' taken: added vertical stress for a field surcharge, a Ka x qV distribution approach (options 1–5
' and 7), the NORVODEX routine (option 6), or the elastic strip-load solution accumulated into
' QpresI/QpresJ. Diagnostics go to the optional XML record, EchoString and the scratch writer.
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Works on stage MyN and surcharge MyS. MyW's vertical-stress or pressure arrays are
        ''' changed in place, and EchoString grows by the load-factor message. A surcharge flagged
        ''' IsOnWall skips all processing and only reaches the final scratch line.
        ''' </summary>
        Public Shared Sub Calculate_StripSurcharge(ByVal MyN As Integer,
                                    ByRef MyW As WallResults,
                                    ByRef MyST As Stage,
                                    ByRef DS As DesignSection,
                                    ByRef TempUserCode As General_SoilCode,
                                    ByRef SoilCase1 As Integer,
                                    ByRef EchoString As String,
                                    ByRef DR_Side As Integer,
                                    ByRef UseStandardFactorB As Boolean,
                                    ByRef StandardFactor As Double,
                                    ByVal AddFieldSurchargesAsVerticalToWallB As Boolean,
                                    ByVal IgnoreFieldSurcargesB As Boolean,
                                    ByRef UseRigidityEquationsB As Boolean,
                                    ByRef OptRecordXML As Boolean,
                                    ByRef MyXML As MyXML_Result,
                                    ByRef OptUseDistributionApproach As Integer,
                                    ByRef MyB As Boring,
                                    ByRef MySoils As List(Of Soil),
                                    ByRef MyS As Surcharge,
                                    ByRef iSur As Integer,
                                    ByRef mElasticLoads As Double,
                                    ByRef MyScratch As ScratchWriter,
                                    ByRef P3 As Project3D_Deep)
            'v17.9.20: values:
            ' mElasticLoads         Standard   Alternate solution code F(i)
            ' 0                     No L.F.E   Do not calculated elastic loads. Only rigid pressures are considered.
            ' 1                     L.F.E      Usual solution for elastic rock loads without wall rigidity consideration.
            ' 0 < m < 1             L.F.E*m    This solution can be used for socketed walls in rock to obtain 50% of elastic rock loads

            Dim wdu1 As Integer
            ' Ground elevation at the wall face next to the surcharge. Nodes at or below it
            ' receive load. It stays 0 when the surcharge falls in neither side range.
            Dim epl As Double
            ' X of the wall face nearest the surcharge: the wall X for the left side, X+W for the
            ' right side.
            Dim epr As Double
            Dim xS As Double
            ' Side indicator: -1 left, 1 right. It is reset to 0 at the start and stays 0 when
            ' neither side test passes, so the field-surcharge branch then applies nothing.
            Dim wN As Integer = -1
            Dim qij As Double
            Dim qji As Double
            Dim spacing As Double = 0.35         'Page B-4
            Dim YSurface As Double
            Dim LoadFactor As Double = 1
            ' Negative user values are clamped to 0, so e.g. mElasticLoads = -1 behaves like 0 and
            ' the elastic branch adds nothing unless the rigidity override below sets m to 1.
            Dim ElasticLoads As Double = Math.Max(mElasticLoads, 0)

            Dim qD As Double
            ' Multiplies the elastic solution together with LoadFactor. It equals ElasticLoads
            ' unless the surcharge is on the surface and rigidity equations are used.
            Dim m As Double                      ' elastic load factor on surcharge only
            Dim UseRigidityEquationsLoc As Boolean = UseRigidityEquationsB      ' v17.9.24: in case for Vertical Distribution Approach
            Dim qsv As Double
            Dim SZmax As Double
            Dim Zqsh As Double
            Dim TabString As String = vbTab & vbTab
            Dim AsFieldSurcharge As Boolean
            Dim MyP As Dpoint
            Dim qsh As Double
            ' Divisor that standardizes the load factor for vertical field-surcharge stresses. It
            ' stays 1 unless the driving-earth factor differs from 1.
            Dim F As Double = 1                              'v13.1.2: Older versions of Helix, the field surcharge was not factored by F_Drive.Earth for vertical stresses. Keep reminder of that.
            Dim Msg As String

            ' Inactive surcharges for this stage contribute nothing, not even the scratch line.
            If Not MyS.IsActive(MyN) Then Exit Sub
            ' The highest of the two end elevations. Wall nodes above it get no elastic load.
            SZmax = Math.Max(MyS.z(0, MyN), MyS.z(1, MyN))
            wN = 0
            Msg = ""
            ' Surcharges attached to the wall itself skip every calculation here and only reach
            ' the final scratch output.
            If Not MyS.IsOnWall Then
                If OptRecordXML Then
                    MyXML.Add_SimpleText(" ")
                    MyXML.Add_SimpleText("Examine strip surcharge " & iSur & ": " & MyS.Name)
                    'v13.0.8.2
                    MyXML.Add_SimpleEqual("X", "1", Math.Round(MyS.x(0), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("X", "2", Math.Round(MyS.x(1), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("El.", "1", Math.Round(MyS.z(0, MyN), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("El.", "2", Math.Round(MyS.z(1, MyN), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("q", "z.1", Math.Round(MyS.Qz(0, MyN), 3), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on left point)")
                    MyXML.Add_SimpleEqual("q", "z.2", Math.Round(MyS.Qz(1, MyN), 3), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on right point)")
                End If
                ' Msg is filled by the called routine and then echoed to EchoString, the scratch
                ' writer and the XML record.
                LoadFactor = LoadFactor_StripSurcharge(MyN, MyS, iSur, DS, MyST, TempUserCode, SoilCase1, Msg, DR_Side,
                                                       UseStandardFactorB, StandardFactor, TabString,
                                                       OptRecordXML, MyXML)
                m = ElasticLoads
                EchoString = EchoString & Msg
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(TabString & Msg)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(TabString & "Load Factor: LF= " & LoadFactor)
                If OptRecordXML Then MyXML.Add_SimpleEqual("LF", "load." & iSur, Math.Round(LoadFactor, 3), " load factor")
                If Not MyS.IsSurface Then
                    YSurface = Y_SurfaceNoWalls(MyN, MyS.x(0), MyST)
                    ' A buried surcharge whose left end sits more than 0.01 above the ground at
                    ' its own x is dropped. For example, with ground at 5.00, an end at 5.005
                    ' passes and an end at 5.02 exits.
                    If MyS.z(0, MyN) > YSurface + 0.01 Then
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge is above ground surface at " & Math.Round(YSurface, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                        Exit Sub
                    End If
                End If
                ' Same test for the right end, so both ends must lie at or below the ground line.
                If Not MyS.IsSurface Then
                    YSurface = Y_SurfaceNoWalls(MyN, MyS.x(1), MyST)
                    If MyS.z(1, MyN) > YSurface + 0.01 Then
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge is above ground surface at " & Math.Round(YSurface, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                        Exit Sub
                    End If
                End If
                xS = MyS.x(0)
                ' Side classification by the left end. With wall X=10 and W=2: xS=9 is left,
                ' xS=11.5 (10+0.75*2) or more is right, and xS=11 matches neither, leaving qD,
                ' epl, epr and wN at 0.
                If xS <= MyW.RES.X Then  'Surcharge is on the left side of the wall
                    epr = MyW.RES.X
                    wdu1 = MyST.SurfaceL.GetUpperBound(0)
                    ' Ground elevation at the wall face x, used as the upper limit for loaded
                    ' nodes on this side.
                    epl = Y_SurfaceNoWalls(epr, MyST)
                    ' Set only in the two side branches. If neither matches, qD remains 0 and the
                    ' elastic solution below yields zero pressures.
                    qD = 1
                    wN = -1
                    If OptRecordXML Then MyXML.Add_SimpleText("Surcharge located on the left side of the wall.")
                ElseIf xS >= MyW.RES.X + MyW.RES.W * 0.75 Then 'Surcharge is on the right side of the wall
                    epr = MyW.RES.X + MyW.RES.W
                    epl = Y_SurfaceNoWalls(epr, MyST)
                    qD = 1
                    wN = 1
                    If OptRecordXML Then MyXML.Add_SimpleText("Surcharge located on the right side of the wall.")
                End If
                ' Elastic solutions are evaluated along a vertical line at this wall face x.
                MyP.X = epr
                ' Only surface field surcharges can be ignored here. Buried field surcharges
                ' continue on.
                If MyS.IsFieldSurcharge And MyS.IsSurface Then
                    If IgnoreFieldSurcargesB Then
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge defined as field surcharge (ignored in these calculations).")
                        Exit Sub
                    End If
                End If
                ' In this mode a surface field surcharge is added as vertical stress only, and the
                ' routine ends without any horizontal solution.
                If AddFieldSurchargesAsVerticalToWallB Then
                    If MyS.IsFieldSurcharge And MyS.IsSurface Then
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge defined as field surcharge and applied to vertical soil stresses:")
                        F = 1.0
                        ' Standardizes the factor when driving earth pressures are already
                        ' factored. With LF=1.5 and F_DriveEarth=1.5, F=1.5 and the applied stress
                        ' equals Qz unfactored. With LF=0, F stays 1, so qsv becomes 0.
                        If LoadFactor = 0 Then
                            'no action necessary
                        ElseIf TempUserCode.S(0).F_DriveEarth = 1 Then
                            'no action necessary
                        Else
                            F = TempUserCode.S(0).F_DriveEarth
                            If OptRecordXML Then MyXML.Add_SimpleText("Standardize load factor as safety factor is to be included on driving earth pressures:")
                            If OptRecordXML Then MyXML.Add_TwoParameterFractionExtended("LF", "stand", "LF", "load." & iSur, "", "LF", "drive.Earth", "",
                                                                Math.Round(LoadFactor / F, 3), " (standardized load factor)",
                                                                Math.Round(LoadFactor, 3), 1, 1, Math.Round(F, 3))
                        End If
                        If wN = -1 Then 'and surcharge location is on the left side of wall.
                            ' Left-side surcharge: the right-end magnitude Qz(1), the end nearer
                            ' the wall, is used. E.g. Qz(1)=10, LF=1.2, F=1 gives qsv=12.
                            qsv = MyS.Qz(1, MyN) * LoadFactor / F
                            If OptRecordXML Then
                                If F <> 1 Then
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", Math.Round(MyS.Qz(1, MyN), 3), "", Math.Round(qsv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                Else
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, Math.Round(MyS.Qz(1, MyN), 3), "", Math.Round(qsv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                End If
                            End If
                            ' A positive qsv is added to nodes at or below the ground elevation at
                            ' the wall. A negative one goes only to nodes above it. Zero changes
                            ' nothing.
                            If qsv > 0 Then
                                'qsv is negative downward (incompressible soils)
                                If OptRecordXML Then MyXML.Add_SimpleEqual("Apply surcharge on left side below elevation Z", "sur", Math.Round(epl, 3), " ")
                                ' Loops over every wall node 0..Nd, adding to both the SvL and
                                ' SvTL arrays.
                                wdu1 = MyW.Nd
                                For i = 0 To wdu1
                                    If MyW.RES.EL(i) <= epl Then
                                        MyW.SvL(i, MyN) += qsv
                                        MyW.SvTL(i, MyN) += qsv
                                    End If
                                Next
                            ElseIf qsv < 0 Then
                                If OptRecordXML Then MyXML.Add_SimpleEqual("Apply surcharge on left side above elevation Z", "sur", Math.Round(epl, 3), " ")
                                wdu1 = MyW.Nd
                                For i = 0 To wdu1
                                    If MyW.RES.EL(i) > epl Then
                                        MyW.SvL(i, MyN) += qsv
                                        MyW.SvTL(i, MyN) += qsv
                                    End If
                                Next
                            End If
                        ElseIf wN = 1 Then 'and surcharge location is on the right side of wall
                            ' Right-side surcharge: the left-end magnitude Qz(0), the end nearer
                            ' the wall, is used.
                            qsv = MyS.Qz(0, MyN) * LoadFactor / F
                            If OptRecordXML Then
                                If F <> 1 Then
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", Math.Round(MyS.Qz(0, MyN), 3), "", Math.Round(qsv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                Else
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, Math.Round(MyS.Qz(0, MyN), 3), "", Math.Round(qsv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                End If
                            End If
                            ' Same sign rule as the left side, but writing to the right-side
                            ' arrays SvR and SvTR.
                            If qsv > 0 Then
                                If OptRecordXML Then MyXML.Add_SimpleEqual("Apply surcharge on right side below elevation Z", "sur", Math.Round(epl, 3), " ")
                                wdu1 = MyW.Nd
                                For i = 0 To wdu1
                                    If MyW.RES.EL(i) <= epl Then
                                        MyW.SvR(i, MyN) += qsv
                                        MyW.SvTR(i, MyN) += qsv
                                    End If
                                Next
                            ElseIf qsv < 0 Then
                                If OptRecordXML Then MyXML.Add_SimpleEqual("Apply surcharge on right side above elevation Z", "sur", Math.Round(epl, 3), " ")
                                wdu1 = MyW.Nd
                                For i = 0 To wdu1
                                    If MyW.RES.EL(i) > epl Then
                                        MyW.SvR(i, MyN) += qsv
                                        MyW.SvTR(i, MyN) += qsv
                                    End If
                                Next
                            End If
                        End If
                        ' Always exits after the vertical addition, even when wN is 0 and nothing
                        ' was applied.
                        Exit Sub
                    End If
                End If
                ' Options 1–5 distribute Ka x qV with an angle approach. 6 uses NORVODEX, 7 the
                ' NYC DEP one-way chart, and any other value falls through to the elastic
                ' solution.
                If OptUseDistributionApproach > 0 And OptUseDistributionApproach <= 5 Then 'v9.0.6: Ka x qV applied
                    Dim twoWay As Boolean = True 'AA8.4.3.1: 16.5.2 Ka x Q V shall be distributed 26.5.2.2 in two directions at an angle of (45 + beta/2) from the plane of loading 
                    Dim fromRight As Boolean = False
                    ' Flags by option: 1 two-way; 2 one-way; 3 one-way with distortion; 4 two-way
                    ' from the right; 5 one-way.
                    If OptUseDistributionApproach = 2 Or OptUseDistributionApproach = 3 Then twoWay = False
                    If OptUseDistributionApproach = 4 Then
                        fromRight = True
                        twoWay = True
                    End If
                    If OptRecordXML Then
                        If twoWay Then
                            MyXML.Add_SimpleText("Surcharge is applied with two way distribution angle approach as Ka x qV at each wall node.")
                        Else
                            MyXML.Add_SimpleText("Surcharge is applied with one direction distribution angle approach as Ka x qV at each wall node.")
                        End If
                    End If

                    Dim distortionFlag As Boolean = False
                    If OptUseDistributionApproach = 3 Then distortionFlag = True

                    ' Option 5 is switched to one-way only after the XML text above has been
                    ' written.
                    If OptUseDistributionApproach = 5 Then twoWay = False

                    ' The distribution angle is read from stage 0 and SoilCodes(0) is passed, not
                    ' TempUserCode; the computed LoadFactor is passed for scaling inside the
                    ' called routine.
                    StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Stages(0).STRIP_BETA, LoadFactor,
                                                        twoWay,
                                                        distortionFlag,
                                                        SoilCodes(0),  'default for single stage
                        fromRight, MySoils, MyB, OptUseDistributionApproach, P3)

                ElseIf OptUseDistributionApproach = 6 Then
                    If OptRecordXML Then MyXML.Add_SimpleText("Surcharge is applied with NORVODEX methods.")
                    ' The NORVODEX routine receives the load factor and user code and writes its
                    ' own results into MyW.
                    NORVODEX_METHODS.CalculateStripSurcharge(MyS, MyN, DR_Side, MyST, MyW, DS, TempUserCode, SoilCase1, UseStandardFactorB,
                        StandardFactor, LoadFactor, P3)

                ElseIf OptUseDistributionApproach = 7 Then 'v9.0.6: Surcharge according to NYC Dep chart
                    If OptRecordXML Then MyXML.Add_SimpleText("Surcharge with one way distribution angle approach as Ka x qV at each wall node according to NYC DEP chart")
                    Dim twoWay As Boolean = False 'v10.2.3.2 
                    Dim fromRight As Boolean = False
                    ' Option 7 always uses one-way distribution from the left with the distortion
                    ' flag set.
                    StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Stages(0).STRIP_BETA, LoadFactor,
                                                        twoWay,
                                                        True,
                                                        SoilCodes(0),  'default for single stage
                        fromRight, MySoils, MyB, OptUseDistributionApproach, P3)
                Else
                    ' Surface surcharges are evaluated as field surcharges in the elastic
                    ' strip-load solution.
                    AsFieldSurcharge = MyS.IsSurface
                    ' With rigidity equations on a surface surcharge, the user elastic factor is
                    ' overridden to 1, so the rigid-wall equations carry the full load.
                    If MyS.IsSurface And UseRigidityEquationsLoc Then
                        m = 1
                        If OptRecordXML Then
                            MyXML.Add_SimpleText("Surcharge is located on ground surface and equations with wall rigidity are assumed.")
                            MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", ElasticLoads, " set to 1")
                        End If

                    End If
                    If OptRecordXML Then
                        If m <> 1 Then
                            MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", ElasticLoads, " (by user to account for wall rigidity)")
                        End If
                        MyXML.Add_TwoParameterMultiply("m", "loads", "LF", "", "m", "LF.elastic", Math.Round(LoadFactor * m, 3), " (combined load factor for surcharge)") 'v18.4.25.1
                    End If
                    ' qsh and Zqsh track the largest absolute factored pressure and its elevation,
                    ' for reporting only.
                    qsh = 0
                    Zqsh = MyW.RES.EL(0)
                    ' Node elevations drive the evaluation point; MyP.X was fixed at the wall face
                    ' earlier.
                    For i = 0 To MyW.Nd
                        MyP.Y = MyW.RES.EL(i)
                        ' Only nodes at or below both the ground at the wall and the highest
                        ' surcharge elevation are loaded.
                        If MyW.RES.EL(i) <= epl And MyW.RES.EL(i) <= SZmax Then
                            'Changed to Plaxis-2D in v3.3.0 (May 2013)
                            ' Only Strip code is rewritten here, the other are kept as original
                            qij = qD * SH_StripLoad(MyS, MyN, MyP, MyW.nPoissonI(i), AsFieldSurcharge, MyST, MyW, DS, UseRigidityEquationsLoc, MyS.CutOffAboveElevation, P3)
                            qij = qij * LoadFactor * m
                            qji = qD * SH_StripLoad(MyS, MyN, MyP, MyW.nPoissonJ(i), AsFieldSurcharge, MyST, MyW, DS, UseRigidityEquationsLoc, MyS.CutOffAboveElevation, P3)
                            qji = qji * LoadFactor * m 'v6.0: Rechanged back: Assumed from Helix V4 day.
                            ' Keeps the larger magnitude of the two sides. Negative results count
                            ' by their absolute value.
                            If Math.Max(Math.Abs(qji), Math.Abs(qij)) > qsh Then
                                qsh = Math.Max(Math.Abs(qji), Math.Abs(qij))
                                Zqsh = MyW.RES.EL(i)
                            End If
                            ' Added to, not assigned, so several surcharges accumulate into the
                            ' same stage arrays.
                            MyW.QpresI(i, MyN) += qij                          '+= Enwall is a strip strip (over entire width) as given by user. Right or Left side not considered
                            MyW.QpresJ(i, MyN) += qji
                        End If
                    Next
                    If OptRecordXML Then
                        If qsh > 0 Then
                            MyXML.Add_SimpleText("Surcharge " & iSur & ":" & MyS.Name & " is divided into smaller segments where line load solutions is applied:")
                            MyXML.Add_SimpleEqual("q", "h" & iSur & ".max.EL(" & Math.Round(Zqsh, 3) & ")", Math.Round(qsh, 3), P3.GeneralInfo.UnitS & " (maximum factored horizontal surcharge on wall)")
                        End If
                    End If
                End If
            End If

            ' Reached after every route that does not exit early, including on-wall surcharges.
            ' MyP.Y holds the last node elevation visited, and qsv is nonzero only on
            ' field-surcharge paths, which exit before this line.
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(TabString & "Load Position: X" & iSur & "= " & MyP.X & " , Z" & iSur & "= " & MyP.Y & " Load Magnitude: Qv" & iSur & " = " & qsv & vbCrLf)
        End Sub

    End Class
End Module
