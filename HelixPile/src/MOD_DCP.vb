''' <summary>
''' Keeps DCP records as lists of depth and N10 pairs and turns them into soil parameters and
''' bearing pressures for pile analysis. DCP_Point holds one reading, and DCP_Record owns an ordered
''' list of them plus record metadata. DCP_Record also reads and writes itself as XML, imports
''' columns from a tab-separated file, scales lengths between unit systems and draws the profile.
''' GetN10atDepth is the shared lookup: each estimate takes the N10 of the nearest reading,
''' NSPT_FromDCP maps it to an SPT N, and that value goes to correlations elsewhere in the program.
''' These lookups need a non-empty point list sorted by increasing Z.
''' </summary>
Module MOD_DCP

    ''' <summary>
    ''' One reading: depth Z and its N10 count. Clone builds a new object with both fields copied,
    ''' so a cloned point can be edited without touching the source.
    ''' </summary>
    Public Class DCP_Point
        Public Z As Double
        Public N10 As Integer
        Sub New()

        End Sub
        Public Function Clone() As DCP_Point
            Clone = New DCP_Point() With {.Z = Me.Z, .N10 = Me.N10}
        End Function
        ''' <summary>
        ''' Returns a new list of new point objects, so edits to the copy never reach L. An empty L
        ''' gives an empty list.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of DCP_Point)) As List(Of DCP_Point)
            CloneList = New List(Of DCP_Point)
            For Each vDCP As DCP_Point In L
                CloneList.Add(vDCP.Clone)
            Next
        End Function
        ''' <summary>
        ''' Wraps the points in one element named GENNAME that carries the given ID. Each point gets
        ''' its zero-based position as its own ID, converted from the Integer counter to the String
        ''' parameter. ReadXMLlist ignores these IDs and rebuilds the order from document order.
        ''' </summary>
        Shared Sub WriteXMLLIST(ByRef w As Xml.XmlWriter, ByRef L As List(Of DCP_Point), ByRef ID As String, Optional ByVal GENNAME As String = "DCP_PointList")
            w.WriteStartElement(GENNAME) 'FIRST DIR
            w.WriteAttributeString("ID", ID)
            Dim i As Integer = -1
            For Each bH As DCP_Point In L
                i += 1
                bH.WriteToXML(w, i)
            Next

            w.WriteEndElement() 'closes FIRST DIR
        End Sub
        ''' <summary>
        ''' Z and N10 become element text through Visual Basic's implicit number-to-string
        ''' conversion, and ReadXML parses that text back the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("DCP_Point") 'FIRST DIR
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Z", Me.Z)
            w.WriteElementString("N10", Me.N10)
            w.WriteEndElement() 'closes FIRST DIR
        End Sub
        ''' <summary>
        ''' Sets only the fields whose elements are present and skips any other element, so a
        ''' missing Z or N10 keeps its current value (0 on a new point).
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each nod As Xml.XmlNode In wn
                Select Case nod.LocalName
                    Case "Z" : Me.Z = nod.InnerText
                    Case "N10" : Me.N10 = nod.InnerText

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Appends to P without clearing it, and only DCP_Point children become points. A caller
        ''' that wants a replacement must clear P first, as ReadFromXML does.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef P As List(Of DCP_Point))
            For Each nod As Xml.XmlNode In wn
                Select Case nod.LocalName
                    Case "DCP_Point"
                        Dim v As New DCP_Point
                        v.ReadXML(nod.ChildNodes)
                        P.Add(v)
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' One DCP record: its metadata, the point list DP, and TYPE, which NSPT_FromDCP switches on.
    ''' TYPE defaults to 0, which is TYPE_DHP.
    ''' </summary>
    Public Class DCP_Record
        Public Name As String
        Public MyDate As DateTime
        Public MyOperator As String
        Public MyCompany As String
        Public WaterEL As Double
        ''' <summary>
        ''' Used in SetFrictionAtElevation as NSPT × nEfficiency / 60, so the default 70 turns an N
        ''' of 14 into about 16.33.
        ''' </summary>
        Public nEfficiency As Double
        Public TopEL As Double
        ''' <summary>
        ''' GetN10atDepth and the drawing code read this list by index and assume it is sorted by
        ''' increasing Z.
        ''' </summary>
        Public DP As List(Of DCP_Point) = New List(Of DCP_Point)
        Public TYPE As Integer 'DHP or DHSP
        Public Const TYPE_DHP As Integer = 0
        Public Const TYPE_DHSP As Integer = 1
        ''' <summary>
        ''' Seeds one point (Z 0.1, N10 0) so that depth lookups on a fresh record have data.
        ''' ReadFromXML and ImportFromTabFile clear this seed before loading.
        ''' </summary>
        Sub New()
            Me.MyDate = Today
            Me.MyOperator = ""
            Me.DP.Clear()
            Me.DP.Add(New DCP_Point)
            Me.DP(0).Z = 0.1
            Me.DP(0).N10 = 0

            Me.nEfficiency = 70.0
            Me.TopEL = 0
        End Sub

        ''' <summary>
        ''' S2 is ByRef, so passing Nothing hands back a new record to the caller. On Error Resume
        ''' Next makes any failing assignment be skipped silently, and the copy continues with the
        ''' next field.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As DCP_Record)
            On Error Resume Next
            If S2 Is Nothing Then S2 = New DCP_Record
            S2.Name = Name
            S2.MyDate = MyDate
            S2.MyOperator = MyOperator
            S2.MyCompany = MyCompany
            S2.WaterEL = WaterEL
            S2.nEfficiency = nEfficiency
            S2.TopEL = TopEL
            S2.TYPE = TYPE
            ' S2 always gets its own list. When DP exists, that list is replaced by a deep copy,
            ' so points are never shared between the two records.
            S2.DP = New List(Of DCP_Point)
            If DP IsNot Nothing Then
                Dim iUp As Integer = DP.Count - 1
                S2.DP = DCP_Point.CloneList(DP)
            End If
        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("DCP_Record") 'FIRST DIR
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Me.Name)
            ' Stores the date as an OLE Automation day number of the date part only, so the time
            ' of day is lost. ReadFromXML turns it back with FromOADate.
            w.WriteElementString("MyDate", Me.MyDate.Date.ToOADate)
            w.WriteElementString("MyOperator", Me.MyOperator)
            w.WriteElementString("MyCompany", Me.MyCompany)

            w.WriteElementString("nEfficiency", Me.nEfficiency)
            w.WriteElementString("TopEL", Me.TopEL)
            w.WriteElementString("TYPE", Me.TYPE)


            If DP IsNot Nothing Then
                Dim iUp As Integer = DP.Count - 1

            End If
            ' The point list is always written, under the element name PointData with ID "List".
            ' ReadFromXML looks for exactly this element name.
            DCP_Point.WriteXMLLIST(w, DP, "List", "PointData")

            w.WriteEndElement() 'closes FIRST DIR
        End Sub
        ''' <summary>
        ''' Walks the direct children of XL and matches them by local name. Unknown elements are
        ''' ignored, and absent ones leave the field's current value in place.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)
            For Each xmlKid As Xml.XmlNode In XL.ChildNodes
                Select Case xmlKid.LocalName
                    Case "Name" : Me.Name = xmlKid.InnerText
                    Case "MyDate" : Dim TempD As Double = xmlKid.InnerText : Me.MyDate = DateTime.FromOADate(TempD)

                    Case "MyOperator" : Me.MyOperator = xmlKid.InnerText
                    Case "MyCompany" : Me.MyCompany = xmlKid.InnerText


                    Case "nEfficiency" : Me.nEfficiency = xmlKid.InnerText
                    Case "TopEL" : Me.TopEL = xmlKid.InnerText
                    Case "TYPE" : Me.TYPE = xmlKid.InnerText

                    Case "PointData"
                        ' Points replace whatever DP already holds, including the seed point
                        ' a new record is built with.
                        Me.DP.Clear()
                        DCP_Point.ReadXMLlist(xmlKid.ChildNodes, Me.DP)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' A negative iIns is ignored. An index past DP.Count throws inside Insert, the empty Catch
        ''' swallows it, and nothing is added. A new point keeps N10 = 0; only its depth is set.
        ''' </summary>
        Public Sub InsertPoint(ByRef iIns As Integer, ByRef VALins As Double)
            Try
                If iIns >= 0 Then
                    Dim v As New DCP_Point
                    v.Z = VALins
                    DP.Insert(iIns, v)
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Multiplies TopEL, WaterEL and each point's Z by U.L; N10 counts are left alone. Scaling
        ''' happens before rounding. Depths always round to 3 decimals, while the two elevations
        ''' round to U.rL places.
        ''' </summary>
        Public Sub ConvertUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            TopEL *= U.L
            WaterEL *= U.L
            If DP IsNot Nothing Then
                Dim iUp As Integer = DP.Count - 1
                For i = 0 To iUp
                    DP(i).Z *= U.L
                Next
                If DoRound = True Then
                    Dim iUp2 As Integer = DP.Count - 1
                    For i = 0 To iUp2
                        DP(i).Z = Math.Round(DP(i).Z, 3)
                    Next
                End If
            End If
            If DoRound = True Then
                TopEL = Math.Round(TopEL, U.rL)
                WaterEL = Math.Round(WaterEL, U.rL)
            End If
        End Sub
        ''' <summary>
        ''' Nearest-reading lookup, not interpolation. Depths at or below the last point return its
        ''' N10, and depths above the first point return the first N10. Otherwise the method finds
        ''' the bracketing pair and picks the closer one. DP must hold at least one point, because
        ''' DP(iUp) is read first.
        ''' </summary>
        Function GetN10atDepth(ByRef D As Double) As Double
            Dim iUp As Integer = DP.Count - 1
            If D >= DP(iUp).Z Then Return DP(iUp).N10
            If D < DP(0).Z Then Return DP(0).N10
            If iUp = 0 Then Return DP(0).N10
            Dim zMediumDCP As Double
            For i = 0 To DP.Count - 1
                ' Example: points (1.0, 4) and (2.0, 8) have a midpoint of 1.5. D = 1.4 returns 4,
                ' D = 1.6 returns 8, and D = 1.5 returns 4.
                If D >= DP(i).Z And D <= DP(i + 1).Z Then
                    zMediumDCP = 0.5 * (DP(i).Z + DP(i + 1).Z)
                    If D < zMediumDCP Then
                        Return DP(i).N10
                    ElseIf D > zMediumDCP Then
                        Return DP(i + 1).N10
                    ElseIf D = zMediumDCP Then
                        ' At exactly the midpoint, the smaller of the two counts is taken.
                        Return Math.Min(DP(i + 1).N10, DP(i).N10)
                    End If
                    Exit Function
                End If
            Next

        End Function
        ''' <summary>
        ''' Samples Steps + 1 depths from D to D + Dplus inclusive and passes their N10 values to
        ''' Array_FindMin. Example: D 2, Dplus 1, Steps 4 samples 2, 2.25, 2.5, 2.75 and 3.
        ''' </summary>
        Function GetLowN10(ByRef D As Double, ByRef Dplus As Double, ByRef Steps As Integer) As Double
            Dim iUp As Integer = Steps
            Dim arrN10(iUp) As Double
            Dim arrZ(iUp) As Double
            Dim dStep As Double = Dplus / Steps
            For i As Integer = 0 To iUp
                arrZ(i) = D + i * dStep
                arrN10(i) = GetN10atDepth(arrZ(i))
            Next
            GetLowN10 = Array_FindMin(arrN10)
        End Function
        ''' <summary>
        ''' Steps down from EL in Steps + 1 equal increments over Dplus. At each sample it finds the
        ''' soil and the N10, then builds a bearing value q. It also averages the elastic value, G
        ''' and rEur over the samples and returns them through EsoilAve, GsoilAve and rEURave. The
        ''' return value comes from Array_FindMin over the q values. Each q is logged to MyXL.
        ''' </summary>
        Function GetLowBearingPressure(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef ST As Stage, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef SPA As SPT_Bearing_Analysis, ByRef EL As Double, ByRef X As Double, ByVal Steps As Double, ByVal Dplus As Double, ByRef UseCustomLineMode As Boolean, ByRef OptConsiderSressChanges As Boolean, ByRef EsoilAve As Double, ByRef GsoilAve As Double, ByRef MyNSPT As Double, ByRef MyXL As MyXML_Result, ByRef PILETYPE As Integer, ByRef rEURave As Double, ByRef P3 As Project3D_Deep) As Double
            Dim iUp As Integer = CInt(Steps)
            Dim arrN10(iUp) As Double
            Dim arrZ(iUp) As Double
            Dim arrSPTvalues(iUp) As Double
            Dim arrWeightParameter(iUp) As Double
            Dim dStep As Double = Dplus / Steps
            Dim iStart As Integer = 0
            ' The depth of EL below the boring's top elevation MyB.EL(1). The sample depths grow
            ' from here, while the soil is looked up at EL - i·dStep.
            Dim ZstartTransition As Double = MyB.EL(1) - EL
            Dim MySelectedSoilLayer As New Soil(False)
            Dim tempEsum As Double
            Dim tempeTsum As Double
            Dim tempREURsum As Double
            Dim iWA As Integer = 0
            ' Water level, pore pressure and vertical stress are taken once at EL. They stay fixed
            ' for all samples unless OptConsiderSressChanges recomputes them below.
            Dim Zwater As Double = Water_EL(MyN, X, DS1)
            Dim UwaterAtPointEL As Double = Water_U(MyN, DS1.Stages(MyN).Water, X, EL, DS1.ProjectInfo.UnitSystem, DS1.ProjectInfo, DS1)
            Dim qMySelectedSoilLayer As Double = SVE(MyN, X, EL, Zwater, UwaterAtPointEL, MyB, False, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, tempUserCode, False, P3)
            ' Starts far above any expected q, so the first sample always sets MyNSPT.
            Dim qMinSum As Double = 1.0E+09
            Dim tempPHI As Double
            Dim tempGammaEff As Double
            Dim MyFHWA_CFA As New FHWA_CFA_Methods
            MyNSPT = -1
            tempEsum = 0
            For i As Integer = 0 To iUp
                arrZ(i) = ZstartTransition + i * dStep 'dist from surface
                arrN10(i) = GetN10atDepth(arrZ(i))
                MySelectedSoilLayer = SoilAt_XYZ(MyN, X, EL - i * dStep, ST, MyB, MySoils, tempUserCode, False, DS1, UseCustomLineMode, False, False)
                tempREURsum += MySelectedSoilLayer.rEur
                ' The first sample already has its stress from the calls above, so recomputing
                ' starts at i = 1.
                If OptConsiderSressChanges = True And i > 0 Then
                    UwaterAtPointEL = Water_U(MyN, DS1.Stages(MyN).Water, X, EL - i * dStep, DS1.ProjectInfo.UnitSystem, DS1.ProjectInfo, DS1)
                    qMySelectedSoilLayer = SVE(MyN, X, EL - i * dStep, Zwater, UwaterAtPointEL, MyB, True, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, tempUserCode, False, P3)
                End If
                tempPHI = SoilModel_ReturnE(MySelectedSoilLayer, qMySelectedSoilLayer, False)
                ' When E is estimated from the readings, the depth used is the ground surface at X
                ' minus EL, clamped at 0. It is the same for every sample.
                If ST.HelicalSettings.Soil_EstimateE_FromSPT = True Then
                    Dim tempEL As Double = Y_SurfaceGeneral(0, X, DS1)
                    tempEL -= EL
                    tempEL = Math.Max(tempEL, 0)
                    tempPHI = SetElasticityAtElevation(tempEL, MySelectedSoilLayer, qMySelectedSoilLayer, tempUserCode)
                End If
                ' Shear modulus from G = E / (2(1 + v)). For example, 10000 with v 0.25 gives
                ' 4000.
                tempGammaEff = tempPHI / (2.0 * (1.0 + MySelectedSoilLayer.v))
                tempEsum += tempPHI
                tempeTsum += tempGammaEff

                arrWeightParameter(i) = SPA.Lamda_Ave(MySelectedSoilLayer.SoilType)
                ' q is the soil-type weight times the SPT N estimated from N10 times SPA.Lamda:
                ' weight 1.2, N 10 and Lamda 0.5 give 6.
                Dim tempNSPT As Double = NSPT_FromDCP(MySelectedSoilLayer.SoilType, arrN10(i))
                arrSPTvalues(i) = arrWeightParameter(i) * tempNSPT * SPA.Lamda 'in KSF
                MyXL.Add_ThreeParameterMultiply("q", "depth." & Math.Round(arrZ(i), 3), GREEK_Lamda, "soil", "N", "SPT", GREEK_Lamda, "", Math.Round(arrWeightParameter(i), 3), Math.Round(tempNSPT, 3), Math.Round(SPA.Lamda, 4), Math.Round(arrSPTvalues(i), 3), Project3D.GeneralInfo.UnitS)
                ' If the soil type has a user cap and q exceeds it, q is replaced by Qmax and the
                ' cap is logged.
                If SPA.UseQmax(MySelectedSoilLayer.SoilType) = True Then
                    If SPA.Qmax(MySelectedSoilLayer.SoilType) < arrSPTvalues(i) Then
                        MyXL.Add_SimpleEqual("q", "depth.SOIL", Math.Round(SPA.Qmax(MySelectedSoilLayer.SoilType), 3), Project3D.GeneralInfo.UnitS & " limited by user settings")
                        arrSPTvalues(i) = SPA.Qmax(MySelectedSoilLayer.SoilType)
                    End If
                End If
                ' For PILETYPE 6 in soil types 0 or 2, q is recomputed from the NSPT when both
                ' PercentFines and WellGradedPercent are non-negative. This replaces any capped
                ' value from above.
                If PILETYPE = 6 Then
                    If MySelectedSoilLayer.SoilType = 0 Or MySelectedSoilLayer.SoilType = 2 Then
                        If MySelectedSoilLayer.PercentFines >= 0 And MySelectedSoilLayer.WellGradedPercent >= 0 Then
                            arrSPTvalues(i) = MyFHWA_CFA.FHWA_DDpiles_Qbearing_N60_SandsSilts((tempNSPT), Project3D.GeneralInfo, MySelectedSoilLayer)
                            MyXL.Add_SimpleEqual("q", "depth", Math.Round(arrSPTvalues(i), 3), Project3D.GeneralInfo.UnitS & " set according to FHWA GEC8 - Drilled-in-disp. piles")
                        End If
                    End If
                End If
                ' MyNSPT receives the N10 (not the NSPT) of the sample with the smallest q, and
                ' stays -1 only if no q falls below the starting value.
                If arrSPTvalues(i) < qMinSum Then
                    qMinSum = arrSPTvalues(i)
                    MyNSPT = arrN10(i)
                End If
            Next
            ' Averages divide by the sample count Steps + 1.
            EsoilAve = tempEsum / (1 + iUp)
            GsoilAve = tempeTsum / (1 + iUp)
            rEURave = tempREURsum / (1 + iUp)
            GetLowBearingPressure = Array_FindMin(arrSPTvalues)
        End Function
        ''' <summary>
        ''' Walks the same sample depths as GetLowBearingPressure and returns the same averages of
        ''' the elastic value, G and rEur. Instead of a minimum q, it averages the NSPT values
        ''' through Array_FindAverage and passes that average to ReturnQult. MyNSPT therefore ends
        ''' as the average NSPT.
        ''' </summary>
        Function GetAverageBearingPressure(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef ST As Stage, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef SPA As SPT_Bearing_Analysis, ByRef EL As Double, ByRef X As Double, ByVal Steps As Double, ByVal Dplus As Double, ByRef UseCustomLineMode As Boolean, ByRef OptConsiderSressChanges As Boolean, ByRef EsoilAve As Double, ByRef GsoilAve As Double, ByRef MyNSPT As Double, ByRef MyXL As MyXML_Result, ByRef PILETYPE As Integer, ByRef rEURave As Double, ByRef P3 As Project3D_Deep) As Double
            Dim iUp As Integer = CInt(Steps)
            Dim arrN10(iUp) As Double
            Dim arrZ(iUp) As Double
            Dim arrNSPT(iUp) As Double
            Dim arrN11(iUp) As Double
            Dim arrN12(iUp) As Double
            Dim dStep As Double = Dplus / Steps
            Dim iStart As Integer = 0
            Dim ZstartTransition As Double = MyB.EL(1) - EL
            Dim MySelectedSoilLayer As New Soil(False)
            Dim tempEsum As Double
            Dim tempeTsum As Double
            Dim tempREURsum As Double
            Dim iWA As Integer = 0
            Dim Zwater As Double = Water_EL(MyN, X, DS1)
            Dim UwaterAtPointEL As Double = Water_U(MyN, DS1.Stages(MyN).Water, X, EL, DS1.ProjectInfo.UnitSystem, DS1.ProjectInfo, DS1)
            Dim qMySelectedSoilLayer As Double = SVE(MyN, X, EL, Zwater, UwaterAtPointEL, MyB, False, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, tempUserCode, False, P3)
            ' qMinSum holds the vertical stress at EL from the first SVE call. It is not updated
            ' in the loop and is the last argument to ReturnQult.
            Dim qMinSum As Double = qMySelectedSoilLayer
            Dim tempPHI As Double
            Dim tempGammaEff As Double
            Dim MyCPTq As New DCP_TRM_DuctileN10
            Dim qMax As Double
            Dim tempEL As Double

            MyNSPT = -1
            tempEsum = 0
            For i As Integer = 0 To iUp
                ' arrN12 holds the sample depths below the boring top, the same role arrZ has in
                ' GetLowBearingPressure.
                arrN12(i) = ZstartTransition + i * dStep 'dist from surface
                arrN10(i) = GetN10atDepth(arrN12(i))
                MySelectedSoilLayer = SoilAt_XYZ(MyN, X, EL - i * dStep, ST, MyB, MySoils, tempUserCode, False, DS1, UseCustomLineMode, False, False)
                arrNSPT(i) = NSPT_FromDCP(MySelectedSoilLayer.SoilType, arrN10(i))
                tempREURsum += MySelectedSoilLayer.rEur
                If OptConsiderSressChanges = True And i > 0 Then
                    UwaterAtPointEL = Water_U(MyN, DS1.Stages(MyN).Water, X, EL - i * dStep, DS1.ProjectInfo.UnitSystem, DS1.ProjectInfo, DS1)
                    qMySelectedSoilLayer = SVE(MyN, X, EL - i * dStep, Zwater, UwaterAtPointEL, MyB, True, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, tempUserCode, False, P3)
                End If
                tempPHI = SoilModel_ReturnE(MySelectedSoilLayer, qMySelectedSoilLayer, False)
                ' Computed every pass, but the value does not depend on i. After the loop it is
                ' the depth passed to ReturnQult.
                tempEL = Y_SurfaceGeneral(0, X, DS1)
                tempEL -= EL
                tempEL = Math.Max(tempEL, 0)
                If ST.HelicalSettings.Soil_EstimateE_FromSPT = True Then
                    tempPHI = SetElasticityAtElevation(tempEL, MySelectedSoilLayer, qMySelectedSoilLayer, tempUserCode)
                End If
                tempGammaEff = tempPHI / (2.0 * (1.0 + MySelectedSoilLayer.v))
                tempEsum += tempPHI
                tempeTsum += tempGammaEff
            Next

            EsoilAve = tempEsum / (1 + iUp)
            GsoilAve = tempeTsum / (1 + iUp)
            rEURave = tempREURsum / (1 + iUp)

            MyNSPT = Array_FindAverage(arrNSPT)
            ' The soil type passed here is the one found at the last, deepest sample.
            GetAverageBearingPressure = MyCPTq.ReturnQult(MySelectedSoilLayer.SoilType, MyNSPT, DS1.ProjectInfo, DS1.Stages(MyN).HelicalSettings.CPT_fs_PercentToUpper, tempEL, qMinSum)
        End Function
        ''' <summary>
        ''' Starts from the function's default 0, so an empty list or all-negative counts give 0.
        ''' </summary>
        Function MaxN10() As Double
            For i = 0 To DP.Count - 1
                MaxN10 = Math.Max(MaxN10, DP(i).N10)
            Next
        End Function
        ''' <summary>
        ''' Draws an N10 axis and the profile beside the section drawing. The axis position comes
        ''' from the project's left edge and the graph width from the first pile support. Any error
        ''' jumps to 666 and ends the drawing without a message.
        ''' </summary>
        Public Sub DrawDCPgraph(ByRef g As System.Drawing.Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef AddYtittle As Integer)
            On Error GoTo 666
            Dim MyN10 As Integer = MaxN10()
            ' Rounds the axis maximum up to the next multiple of 10 above the largest count. 23
            ' gives 30, 30 gives 40, and 0 gives 10.
            MyN10 = Int(MyN10 / 10) * 10 + 10
            Dim My_GraphSetting As GraphSetting
            My_GraphSetting.Xmax = MyN10
            My_GraphSetting.Xmin = 0.0
            My_GraphSetting.MajorGridX = 10.0
            My_GraphSetting.MinorGridX = 5.0
            My_GraphSetting.XaxisPen = New Pen(Color.Black, 1)
            My_GraphSetting.UseAutoScale = False
            My_GraphSetting.MajorGridPenX = New Pen(Color.DarkGray, 1)
            My_GraphSetting.MajorGridPenY = New Pen(Color.LightGray, 1)
            My_GraphSetting.MinorGridPenX = New Pen(Color.LightGray, 1)
            My_GraphSetting.MinorGridPenY = New Pen(Color.DarkGray, 1)
            My_GraphSetting.LegendLocate = 3
            My_GraphSetting.ShowLegend = True
            My_GraphSetting.TickSizeX = 8
            My_GraphSetting.TickSizeY = 10
            My_GraphSetting.UseMajorGridX = True 'sign change
            My_GraphSetting.UseMajorGridY = True 'sign change
            My_GraphSetting.UseMajorTickX = True
            My_GraphSetting.UseMajorTickY = True
            My_GraphSetting.UseMinorGridX = False
            My_GraphSetting.UseMinorGridY = False
            My_GraphSetting.UseMinorTickX = True
            My_GraphSetting.UseMinorTickY = False
            My_GraphSetting.ReverseY = True
            ' Unit system 1 labels the axis "DCP N10"; any other system labels it "DCP N/10cm".
            If MyInfo.UnitSystem = 1 Then
                My_GraphSetting.Xtitle = "DCP N10"
            Else
                My_GraphSetting.Xtitle = "DCP N/10cm"
            End If
            My_GraphSetting.ScaleY = SCLy
            My_GraphSetting.UseAutoScale = False
            My_GraphSetting.ReverseX = False
            My_GraphSetting.Ymax = MyGS.Ymax
            My_GraphSetting.Ymin = MyGS.Ymin
            My_GraphSetting.CustomLocateZeroX = True 'sign change
            ' Places the graph 100 pixels to the right of the project's left edge, using the
            ' section's X scale. The vertical position comes from the project top relative to
            ' Ymax.
            Dim iLoc As Integer = Xo + (DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX + 100
            ' A quarter of the space between the left edge and the first pile support, less 100
            ' pixels, with a floor of 70. DS.PileSupports must have an entry at index 0.
            MyWidth = Math.Max(70, 0.25 * ((DS.PileSupports(0).X - DS.ProjectInfo.Left) * MyGS.ScaleX - 100))
            Dim iY As Integer = Yo + (MyInfo.Top - Ymax) * SCLy
            My_GraphSetting.CustomLocation.X = iLoc
            My_GraphSetting.CustomLocation.Y = iY
            My_GraphSetting.ScaleX = MyWidth / (My_GraphSetting.Xmax - My_GraphSetting.Xmin)
            DrawXAxis(g, iLoc, iY - 40 - AddYtittle, My_GraphSetting, MyFontTitle, MyFont)

            ' MyWidth is ByRef, so after the axis is drawn the caller receives 100, not the
            ' computed width.
            MyWidth = 100
            Dim iUP As Integer = DP.Count - 1
            Dim arrValues(iUP) As Double
            Dim arrZvalues(iUP) As Double
            For i = 0 To iUP
                ' Depths are turned into elevations below Ymax so the curve lines up with the
                ' section's reversed Y axis.
                arrZvalues(i) = Ymax - DP(i).Z
                arrValues(i) = DP(i).N10
            Next
            Draw_NewSingleArrayGraph(g, arrValues, arrZvalues, 1.0, My_GraphSetting, DrawResultsSettings(35), My_GraphSetting.ScaleX, iLoc, Xo, Yo, False, "", 0, Brushes.LightBlue, False, My_GraphSetting, 2, MyFont)


666:
        End Sub
        ''' <summary>
        ''' Reads a tab-separated table. The first line has a label in column 0 and one record name
        ''' per further column; every later line has a depth in column 0 and one N10 per record
        ''' column. New records are appended to SPR, which must not be Nothing.
        ''' </summary>
        Sub ImportFromTabFile(ByRef nFile As Integer, ByRef FName As String, ByRef SPR As List(Of DCP_Record))
            ' Closing first releases whatever file is open on nFile so it can be reopened. Any
            ' later error jumps to 666, which closes the file; records and points added before the
            ' error stay in SPR.
            FileClose(nFile)
            On Error GoTo 666
            FileOpen(nFile, FName, OpenMode.Input)

            Dim tempV() As String

            Dim iYcount As Integer = -1
            Dim tempNcolumns As Integer
            Dim iStart As Integer
            Dim iStartRED As Integer = -1
            Dim iCheck As Integer

            If SPR IsNot Nothing Then
                ' The index of the last existing record. Column i then maps to SPR index iStartRED
                ' + i. For example, with 2 existing records, column 1 goes to index 2.
                iStartRED = SPR.Count - 1
            End If

            Do Until EOF(nFile)
                tempV = LineInput(nFile).Split(ControlChars.Tab) ' Get String
                ' The header line fixes the column count. Every later row is read with that count,
                ' so a shorter row throws and ends the import.
                If iYcount = -1 Then
                    tempNcolumns = tempV.Count - 1
                    For i = 1 To tempNcolumns
                        ' Each new record drops the constructor's seed point at Z 0.1 and N10 0,
                        ' so it holds only the imported rows.
                        Dim N As New DCP_Record
                        N.DP.Clear()
                        iCheck = i + iStartRED
                        N.Name = tempV(i)
                        N.nEfficiency = 70.0
                        N.MyDate = Today

                        SPR.Add(N)
                    Next
                Else
                    For i = 1 To tempNcolumns
                        iCheck = i + iStartRED
                        ' A "-" cell means no reading for that record at this depth, so no point
                        ' is added.
                        If tempV(i) <> "-" Then
                            Dim inewDim As Integer = -1
                            If SPR(iCheck).DP IsNot Nothing Then
                                inewDim = SPR(iCheck).DP.Count - 1
                            End If
                            inewDim += 1
                            Dim vDCP As New DCP_Point
                            ' Points are added in file order, so the file must list depths
                            ' increasing to satisfy GetN10atDepth. CDbl and CInt use the current
                            ' culture, and CInt rounds the count.
                            vDCP.Z = CDbl(tempV(0))
                            vDCP.N10 = CInt(tempV(i))
                            SPR(iCheck).DP.Add(vDCP)
                        End If
                    Next


                End If
                iYcount = iYcount + 1
            Loop

666:
            FileClose(nFile)

        End Sub
        ''' <summary>
        ''' Starts from the layer's FR and returns it unchanged when the record has no points, when
        ''' the soil type is 1 or 5, or when MySVE is not positive. Otherwise the equation chosen by
        ''' EQ_TYPE1 estimates the friction angle from the NSPT derived from the N10 at the depth.
        ''' The ByRef N10, N60, NsptUsed and N60_NoDepthCorr return intermediate values.
        ''' </summary>
        Public Function SetFrictionAtElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef MySVE As Double, ByRef tempUserCode As General_SoilCode,
                                      ByRef EQ_TYPE1 As Integer, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result, ByRef N60 As Double, ByRef NsptUsed As Double, ByRef N60_NoDepthCorr As Double, ByRef AnalysisMethodTYP As Integer, ByRef N10 As Double) As Double

            SetFrictionAtElevation = MySL.FR
            If DP.Count = 0 Then Exit Function

            Dim MyEQ As Integer = EQ_TYPE1
            Dim myN10 As Double = GetN10atDepth(MyDepth1)
            N10 = myN10
            ' N10 receives the raw lookup, then the working value is floored at 0.1 before
            ' conversion, so a zero reading still yields a small positive count.
            myN10 = Math.Max(myN10, 0.1)
            MyXL.Add_SimpleEqual("N", "10", Math.Round(myN10, 0), " at depth " & Math.Round(MyDepth1, 3) & GeneralInfo().UnitL)
            myN10 = NSPT_FromDCP(MySL.SoilType, myN10)
            N60 = myN10
            NsptUsed = myN10
            ' For method 7 with cohesionless soil type 4, any chosen equation becomes 7. No Case
            ' below handles 7, so the friction stays at the layer's FR.
            If AnalysisMethodTYP = 7 Then
                If MySL.SoilType = 4 And MySL.c = 0 Then
                    If MyEQ > 0 Then
                        MyEQ = 7
                    End If
                End If
            End If


            ' Scales the NSPT by nEfficiency / 60. An NSPT of 14 with efficiency 70 gives about
            ' 16.33.
            N60_NoDepthCorr = myN10 * nEfficiency / 60.0
            If MySL.SoilType <> 1 And MySL.SoilType <> 5 Then
                MyXL.Add_SimpleEqual("N", "SPT", Math.Round(myN10, 3), " at depth " & Math.Round(MyDepth1, 3) & GeneralInfo().UnitL)
                If MySVE > 0 Then
                    Select Case MyEQ
                        Case 1 '   Liao & Whitman 1986)
                            'Liao-Whitman
                            Dim tempDbl As Double
                            Dim AtmPressure As Double = 100.0
                            ' Only this case rescales the 100 reference pressure between unit
                            ' systems, using the ratio of the two systems' stress factors. Unit
                            ' system 2 keeps 100.
                            If MyI.UnitSystem <> 2 Then AtmPressure = AtmPressure * UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                            tempDbl = Soil_EST_N60_LiaoWhitman(myN10, MySVE, nEfficiency, Project3D.GeneralInfo.UnitSystem, AtmPressure, MyXL)
                            SetFrictionAtElevation = EstimateFrictionFromSPT(tempDbl, MySVE, Project3D.GeneralInfo, IsRad)
                        Case 2 '   Nasrollah Diyaleh (2017)
                            'Nasrollah
                            SetFrictionAtElevation = EstimateFrictionFromSPT_Ftc(myN10, MySVE, Project3D.GeneralInfo, IsRad, MyXL)
                        Case 3 '   Liao & Whitman (1986) + Kullhawy & Chen (2007)
                            Dim tempDbl As Double
                            Dim AtmPressure As Double = 100.0
                            tempDbl = Soil_EST_N60_LiaoWhitman(myN10, MySVE, nEfficiency, Project3D.GeneralInfo.UnitSystem, AtmPressure, MyXL)
                            SetFrictionAtElevation = EstimateFrictionFromSPT_KullhawyChen_2007(tempDbl, IsRad, MyXL)
                        Case 4 '   GITL_50kN/m$2$_to_100kN/m$2$
                            SetFrictionAtElevation = Soil_EST_FR_Sand_Nspt(myN10)
                            If MySL.SoilType = 2 Then
                                SetFrictionAtElevation *= 0.85
                            End If
                            If IsRad = True Then
                                SetFrictionAtElevation *= Math.PI / 180.0
                            End If
                        Case 5 '   COMPLEX Kullhawy & Mayne (1990), Liao & Whitman (1986) & Shioi (1982)
                            Dim tempDbl As Double
                            Dim tempAvePHI As Double
                            Dim tempAvePHIconverted As Double
                            Dim tempDbl2 As Double

                            tempAvePHI = Soil_EST_FR_Sand_Nspt(myN10)
                            If MySL.SoilType = 2 Then
                                tempAvePHI *= 0.85
                            End If
                            If IsRad = True Then
                                tempAvePHI *= Math.PI / 180.0
                            End If

                            Dim tempDbl3 As Double
                            Dim AtmPressure As Double = 100.0
                            tempDbl3 = Soil_EST_N60_LiaoWhitman(myN10, MySVE, nEfficiency, Project3D.GeneralInfo.UnitSystem, AtmPressure, MyXL)
                            tempDbl2 = EstimateFrictionFromSPT_KullhawyChen_2007(tempDbl3, IsRad, MyXL)
                            tempAvePHIconverted = tempDbl2

                            Dim tempKbool As Double = 0.4
                            ' Blends the two estimates by taking the smaller plus 0.4 of their
                            ' difference. Values of 30 and 35 give 32.
                            SetFrictionAtElevation = Math.Min(tempAvePHIconverted, tempAvePHI) + tempKbool * Math.Abs(tempAvePHIconverted - tempAvePHI)
                        Case 6 '   Estimate_IGM_FrictionAngle_FHWA_1999
                            SetFrictionAtElevation = Estimate_IGM_FrictionAngle_FHWA_1999(N60_NoDepthCorr, MySVE, Project3D.GeneralInfo, Not (IsRad))
                    End Select

                    ' A user factor other than 1 and above 0 reduces the angle through atan(tan φ
                    ' / F). The angle is converted to radians first when it is held in degrees.
                    ' For example, 30° with F 1.25 gives about 24.8°.
                    If tempUserCode.S(0).F_Fr <> 1 And tempUserCode.S(0).F_Fr > 0 Then 'User Friction Factor
                        Dim tempPHIrad As Double = SetFrictionAtElevation
                        Dim tempRadUnitFactor As Double = 1.0
                        If IsRad = False Then
                            'CONVERT TO RADIANS FOR CALC
                            tempPHIrad = SetFrictionAtElevation * Math.PI / 180.0
                            tempRadUnitFactor = 180.0 / Math.PI
                        End If
                        SetFrictionAtElevation = Math.Atan(Math.Tan(tempPHIrad) / tempUserCode.S(0).F_Fr) * tempRadUnitFactor
                    End If
                End If
            End If

        End Function
        ''' <summary>
        ''' Only soil type 1 with a positive N10 gets an estimate; every other case returns the
        ''' function default 0. N10 still receives the raw lookup either way.
        ''' </summary>
        Public Function SetUndrainedStrengthAtElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef MySVE As Double, ByRef tempUserCode As General_SoilCode, ByRef MyXL As MyXML_Result, ByRef N10 As Double) As Double
            'you have depth from surface

            Dim myN10 As Double = GetN10atDepth(MyDepth1)
            N10 = myN10
            If MySL.SoilType = 1 And myN10 > 0 Then
                MyXL.Add_SimpleEqual("Calculated N", "10", Math.Round(myN10, 3), " at depth " & Math.Round(MyDepth1, 3) & GeneralInfo().UnitL)
                myN10 = NSPT_FromDCP(MySL.SoilType, myN10)
                MyXL.Add_SimpleEqual("Estimated N", "SPT", Math.Round(myN10, 3), " at depth " & Math.Round(MyDepth1, 3) & GeneralInfo().UnitL)
                SetUndrainedStrengthAtElevation = Soil_EST_Su_Nspt_KSF(myN10, Project3D.GeneralInfo.UnitSystem, MyXL)
                ' A user factor other than 1 divides the base strength, and both values are
                ' logged. For example, 2.0 with F 1.5 gives about 1.33.
                If tempUserCode.S(0).F_Su <> 1 Then
                    Dim tempDbl1 As Double = SetUndrainedStrengthAtElevation
                    SetUndrainedStrengthAtElevation /= tempUserCode.S(0).F_Su
                    MyXL.Add_TwoParameterFractionExtended("S", "u.des", "S", "u.Base", "", "FS", "SU", "", Math.Round(SetUndrainedStrengthAtElevation, 3), Project3D.GeneralInfo.UnitS, Math.Round(tempDbl1, 3), 0, 0, Math.Round(tempUserCode.S(0).F_Su, 3))
                End If
            End If

        End Function
        ''' <summary>
        ''' Starts from the layer's E and replaces it by soil type with a correlation fed the raw
        ''' N10 at the depth, not a converted NSPT. Type 0 takes the smaller of two estimates, and
        ''' type 5 or any unlisted type keeps MySL.E.
        ''' </summary>
        Public Function SetElasticityAtElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef MySVE As Double, ByRef tempUserCode As General_SoilCode) As Double
            SetElasticityAtElevation = MySL.E
            Dim MyN1 As Double = GetN10atDepth(MyDepth1)
            Select Case MySL.SoilType
                Case 0
                    Dim tempE1 As Double = Soil_EST_E_RandolphNSPT(MyN1, 0.35, Project3D.GeneralInfo.UnitSystem)
                    Dim tempE2 As Double = Soil_EST_E_DApollonia1970(MyN1, Project3D.GeneralInfo.UnitSystem)
                    SetElasticityAtElevation = Math.Min(tempE1, tempE2)
                Case 3
                    SetElasticityAtElevation = Soil_EST_E_BowlesSandGravel2(MyN1, Project3D.GeneralInfo.UnitSystem)
                Case 2
                    SetElasticityAtElevation = Soil_EST_E_BowlesSiltySand(MyN1, Project3D.GeneralInfo.UnitSystem)
                    ' When fines lie strictly between 0 and 100 percent, the result blends by
                    ' fines fraction. At 30 % fines it is 0.3 × the silty-sand value plus 0.7 ×
                    ' the first correlation. The second estimate computed here is not used.
                    If MySL.PercentFines > 0 And MySL.PercentFines < 100 Then
                        Dim tempE1 As Double = Soil_EST_E_RandolphNSPT(MyN1, 0.35, Project3D.GeneralInfo.UnitSystem)
                        Dim tempE2 As Double = Soil_EST_E_DApollonia1970(MyN1, Project3D.GeneralInfo.UnitSystem)
                        SetElasticityAtElevation = SetElasticityAtElevation * (MySL.PercentFines / 100) + tempE1 * (1 - MySL.PercentFines / 100)
                    End If
                Case 4
                    SetElasticityAtElevation = Soil_EST_E_BowlesSandGravel1(MyN1, Project3D.GeneralInfo.UnitSystem)
                Case 1
                    SetElasticityAtElevation = Soil_EST_E_RandolphNSPT(MyN1, 0.4, Project3D.GeneralInfo.UnitSystem)
                Case 5
            End Select
        End Function
        ''' <summary>
        ''' The same soil-type mapping as SetElasticityAtElevation, but from a given N value,
        ''' without the fines blend and with 0 instead of the layer's E for type 5 or unlisted
        ''' types.
        ''' </summary>
        Public Function SetElasticityFromSPT(ByRef MySoilType As Integer, ByRef Nvalue As Double, ByRef MyI As ProjectInformation) As Double

            SetElasticityFromSPT = 0

            Dim MyN1 As Double = Nvalue
            Dim t As Integer = MySoilType
            Select Case t
                Case 0
                    Dim tempE1 As Double = Soil_EST_E_RandolphNSPT(MyN1, 0.35, Project3D.GeneralInfo.UnitSystem)
                    Dim tempE2 As Double = Soil_EST_E_DApollonia1970(MyN1, Project3D.GeneralInfo.UnitSystem)
                    SetElasticityFromSPT = Math.Min(tempE1, tempE2)
                Case 3
                    SetElasticityFromSPT = Soil_EST_E_BowlesSandGravel2(MyN1, Project3D.GeneralInfo.UnitSystem)
                Case 2
                    SetElasticityFromSPT = Soil_EST_E_BowlesSiltySand(MyN1, Project3D.GeneralInfo.UnitSystem)
                Case 4
                    SetElasticityFromSPT = Soil_EST_E_BowlesSandGravel1(MyN1, Project3D.GeneralInfo.UnitSystem)
                Case 1
                    SetElasticityFromSPT = Soil_EST_E_RandolphNSPT(MyN1, 0.4, Project3D.GeneralInfo.UnitSystem)
                Case 5
            End Select

        End Function

        ''' <summary>
        ''' Changes MySL in place. Types 0, 2, 3 and 4 get kReese from FR, type 1 gets e50 from Su,
        ''' and type 5 is left as is. FR or Su must hold the value wanted before the call, for
        ''' example from SetFrictionAtElevation or SetUndrainedStrengthAtElevation.
        ''' </summary>
        Public Sub SetLateralAnalysisParametersAtElevation(ByRef MySL As Soil, ByRef MyU As Integer)
            Select Case MySL.SoilType
                Case 0
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case 3
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case 2
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case 4
                    MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0, MyU)
                Case 1
                    MySL.e50 = Estimate_e50_FromSu(MySL.Su, MyU)
                Case 5
            End Select
        End Sub
        ''' <summary>
        ''' Works on the passed SPT_Record array, not on this record. A one-element array becomes
        ''' Nothing whatever iDEL is. Otherwise each later record is copied onto the one before it
        ''' with CopyTo, and the array is shrunk by one. With 4 entries and iDEL 1, indexes 2 and 3
        ''' move to 1 and 2.
        ''' </summary>
        Public Sub RemoveAt(ByRef iDEL As Integer, ByRef T() As SPT_Record)
            If T IsNot Nothing Then
                Dim iUP As Integer = T.GetUpperBound(0)
                If iUP = 0 Then
                    T = Nothing
                Else
                    For i = iDEL To iUP - 1
                        T(i + 1).CopyTo(T(i))
                    Next
                    ReDim Preserve T(iUP - 1)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Estimates OCR from the N converted from the N10 at the depth, then rescales it to the
        ''' current stress. N60 is ByRef and ends holding the SPT_N1_60 result, not the plain NSPT.
        ''' </summary>
        Public Function SetOCRatElevation(ByRef MyDepth1 As Double, ByRef MySL As Soil, ByVal MySVEinitial As Double, ByRef N60 As Double, ByRef MySVEcurrent As Double) As Double

            Dim ZoverB As Double
            Dim myN10 As Double = GetN10atDepth(MyDepth1)
            N60 = NSPT_FromDCP(MySL.SoilType, myN10)

            'ASSUME 1 25 mm to 3 m with 0.5 m of buildup
            Dim tempFtB As Double = 7.5
            ' The floor depth is 7.5 in feet and is converted with ft_m for unit systems above 1.
            ' The initial stress used is at least the layer's gd times that depth.
            If GeneralInfo().UnitSystem > 1 Then tempFtB *= ft_m
            Dim MyVlimit As Double
            MyVlimit = MySVEinitial
            MySVEinitial = Math.Max(MySVEinitial, MySL.gd * GeneralInfo().ConvG * tempFtB)
            SetOCRatElevation = Estimate_OCR_FrictionalSoils_Mayne_SPT(N60, MySL, MySVEinitial, Project3D.GeneralInfo)
            N60 = SPT_N1_60(MySL, N60, MySVEinitial, Project3D.GeneralInfo)
            ' MyVlimit is the initial stress before the floor. When it differs from the current
            ' stress and both are positive, OCR scales by their ratio: OCR 3 with 100 initial and
            ' 150 current gives 2.
            If MySVEcurrent <> MyVlimit Then
                If MySVEcurrent > 0 And MyVlimit > 0 Then
                    SetOCRatElevation = SetOCRatElevation * MyVlimit / MySVEcurrent
                End If
            End If
            ' OCR is never returned below 1.
            SetOCRatElevation = Math.Max(SetOCRatElevation, 1.0)
        End Function
        ''' <summary>
        ''' Averages the N10 at six evenly spaced elevations from EL1 to EL2 inclusive. EL1 10 and
        ''' EL2 5 give 10, 9, 8, 7, 6 and 5. Negative lookups are skipped, and -1 is returned when
        ''' none remain.
        ''' </summary>
        Public Function GetAverageN10from_EL1_To_EL2(ByRef MyB As Boring, ByRef EL1 As Double, ByRef EL2 As Double) As Double

            ' This local hides the TopEL field. Depths are measured from the top of the boring's
            ' first layer, not from the record's own TopEL.
            Dim TopEL As Double = MyB.MyLayers(1).EL

            Dim Zvalue As Double
            Dim iStep As Integer = 5
            Dim EL As Double
            Dim arrEL As New List(Of Double)
            Dim VmyN10 As Double
            For i = 0 To iStep
                EL = EL1 + (EL2 - EL1) * i / iStep
                Zvalue = TopEL - EL
                VmyN10 = GetN10atDepth(Zvalue)

                If VmyN10 >= 0 Then
                    arrEL.Add(VmyN10)
                End If
            Next

            If arrEL.Count = 0 Then GetAverageN10from_EL1_To_EL2 = -1 : Exit Function

            Dim tempDbl As Double
            For i = 0 To arrEL.Count - 1
                tempDbl += arrEL(i)
            Next
            tempDbl /= arrEL.Count
            Return tempDbl
        End Function
        ''' <summary>
        ''' Maps N10 to an SPT N. Soil type 1 adds 3, and other types take 1.4 × N10 rounded by
        ''' CInt: N10 10 gives 13 in type 1 and 14 otherwise. Both TYPE branches currently give the
        ''' same result.
        ''' </summary>
        Public Function NSPT_FromDCP(ByRef SOIL_TYPE As Integer, ByRef N10 As Integer) As Integer
            Select Case TYPE
                Case DCP_Record.TYPE_DHSP
                    If SOIL_TYPE = 1 Then
                        Return N10 + 3
                    Else
                        Return CInt(1.4 * N10)
                    End If
                Case Else
                    If SOIL_TYPE = 1 Then
                        Return N10 + 3
                    Else
                        Return CInt(1.4 * N10)
                    End If
            End Select
        End Function
    End Class

End Module
