Partial Friend Module MOD_SlopeStabl

#Region "SOIL NAIL FACING STRUCTURE"


    Partial Public Class SoilNailFacing



        Public Sub DetermineStressRatios(ByRef MyN As Integer)

            Dim myal As Double
            Dim myau As Double

            'First determine the Mmax/Mcap ratio
            Try
                ' Dividing a Double by a zero capacity gives Infinity (NaN for 0/0), not an
                ' exception. So this Catch only covers a missing load or check entry. Example: top
                ' Mx 30 over McapXtop 60 gives 0.5, bottom -45 over McapXbot 50 gives 0.9, so
                ' StressCheckM is 0.9.
                myal = Math.Abs(MyTopLoads(MyN).Mx / BM_CheckXX(MyN).McapXtop)
                myau = Math.Abs(MyBotLoads(MyN).Mx / BM_CheckXX(MyN).McapXbot)
                BM_CheckXX(MyN).StressCheckM = Math.Max(myal, myau)
            Catch ex As Exception
                ' A ratio of 100 is well above 1, so a stage whose ratio could not be computed
                ' shows as failing.
                BM_CheckXX(MyN).StressCheckM = 100
            End Try

            Try
                myal = Math.Abs(MyTopLoads(MyN).Myy / BM_CheckYY(MyN).McapYtop)
                myau = Math.Abs(MyBotLoads(MyN).Myy / BM_CheckYY(MyN).McapYbot)
                BM_CheckYY(MyN).StressCheckM = Math.Max(myal, myau)
            Catch ex As Exception
                BM_CheckYY(MyN).StressCheckM = 100
            End Try

            'Then, Determine the Vmax/Vcap ratio
            Try
                myal = Math.Abs(VmaxXX(MyN) / BM_CheckYY(MyN).VcapX)
                myau = Math.Abs(VmaxYY(MyN) / BM_CheckYY(MyN).VcapX)
                BM_CheckXX(MyN).StressCheckV = Math.Max(myal, myau)
                ' Both directions carry the same shear ratio, taken from the larger of the two
                ' shear components.
                BM_CheckYY(MyN).StressCheckV = BM_CheckXX(MyN).StressCheckV
            Catch ex As Exception
                BM_CheckXX(MyN).StressCheckV = 100
                BM_CheckYY(MyN).StressCheckV = 100
            End Try

            'Finally determine the MAX check value
            BM_CheckXX(MyN).StressCheck = Math.Max(BM_CheckXX(MyN).StressCheckM, BM_CheckXX(MyN).StressCheckV)
            ' Each direction's ratio is the larger of its bending and shear ratios. For example, M
            ' 0.9 and V 0.7 give 0.9.
            BM_CheckYY(MyN).StressCheck = Math.Max(BM_CheckYY(MyN).StressCheckM, BM_CheckYY(MyN).StressCheckV)

        End Sub
        Public Sub CalculateStressChecksEtcAllFacigns(ByRef DS As DesignSection, ByRef MyN As Integer,
                                                      ByRef tempUserCode As General_SoilCode,
                                                      ByRef UseSlopeCodeB As Boolean,
                                                      ByRef SL As SlidingSurface, ByRef SS As SlopeSearch,
                                                      ByRef UserSoilCase1 As Integer,
                                                      ByRef OptUseFheadMobilized As Boolean, ByRef MyScratch As ScratchWriter,
                                                      ByRef P3 As Project3D_Deep)

            'called from PlotExcavation after determination of internal forces 
            If DS.SoilNailFacings.Count = 0 Then Exit Sub
            For I As Integer = 0 To DS.SoilNailFacings.Count - 1
                ' MyN is the construction stage. Facings not active in that stage are not
                ' recalculated.
                If DS.SoilNailFacings(I).IsActive(MyN) Then

                    Try
                        ' A failure in one facing is ignored, and the loop goes on with the next
                        ' facing.
                        DS.SoilNailFacings(I).CalculateBendingMomentsEtc(MyN, DS, I, tempUserCode,
                                                                        UseSlopeCodeB, SL, SS,
                                                                        UserSoilCase1, OptUseFheadMobilized, MyScratch, P3)

                    Catch ex As Exception

                    End Try
                End If
            Next
        End Sub
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            'This is called with U.ConvertTo - so do not have to convert back!
            Try
                L.ModifyUnits(U, DoRound)
                Ldraw.ModifyUnits(U, DoRound)

                Dim I As Integer
                ' The loop bound comes from IsActive but it indexes CustomEL, so CustomEL needs at
                ' least as many entries.
                For I = 0 To IsActive.GetUpperBound(0)
                    ' Example: 10 times U.L of 3.28084 gives 32.8084. With DoRound and U.rL of 2,
                    ' that becomes 32.81.
                    CustomEL(I) *= U.L
                    If DoRound Then
                        CustomEL(I) = Math.Round(CustomEL(I), U.rL)
                    End If
                Next


            Catch ex As Exception

            End Try
        End Sub
        Public Sub SetEnvelope()
            'Setenvelope is called after calculating internal soil forces if and only if a soil nail facing is installed!
            'first reset all

            Me.MmaxXXlocal = 0
            Me.MmaxYYlocal = 0
            Me.VmaxXXlocal = 0
            Me.VmaxYYlocal = 0
            Call Reset_ConcreteCheckResults(BM_CheckXXmax)
            Call Reset_ConcreteCheckResults(BM_CheckYYmax)
            Call Reset_ConcreteCheckResults(BM_CheckMax)

            ' Only stages where the facing is active feed the envelope. Every stage's BM_Check is
            ' reset first, so inactive stages are left holding reset results.
            For IX As Integer = 0 To IsActive.GetUpperBound(0)
                Call Reset_ConcreteCheckResults(BM_Check(IX))
                If IsActive(IX) Then
                    ' The locals start at 0 and use a signed Max, so negative values never raise
                    ' them. For example, MmaxXX of {12, -20, 8} gives 12, not 20.
                    Me.MmaxXXlocal = Math.Max(Me.MmaxXXlocal, MmaxXX(IX))
                    Me.MmaxYYlocal = Math.Max(Me.MmaxYYlocal, MmaxYY(IX))
                    Me.VmaxXXlocal = Math.Max(Me.VmaxXXlocal, VmaxXX(IX))
                    Me.VmaxYYlocal = Math.Max(Me.VmaxYYlocal, VmaxYY(IX))

                    ConcreteCheck_PassMaxChecksToC1(BM_CheckXXmax, BM_CheckXX(IX))
                    ConcreteCheck_PassMaxChecksToC1(BM_CheckYYmax, BM_CheckYY(IX))

                    ' The per-stage check receives both the XX and the YY results, so it combines
                    ' the two directions for that stage.
                    ConcreteCheck_PassMaxChecksToC1(BM_Check(IX), BM_CheckXX(IX))
                    ConcreteCheck_PassMaxChecksToC1(BM_Check(IX), BM_CheckYY(IX))
                    ConcreteCheck_PassMaxChecksToC1(BM_CheckMax, BM_Check(IX))
                End If
            Next
        End Sub
        ''' <summary>
        ''' This runs on the list passed in, not on the facing it is called on.
        ''' </summary>
        Public Sub CalculateEnvelopes(ByRef F As List(Of SoilNailFacing))
            If F.Count = 0 Then Exit Sub
            For I As Integer = 0 To F.Count - 1
                F(I).SetEnvelope()
            Next
        End Sub
        Public Sub SetInitialGlobalEnvelopes(ByRef W1 As List(Of SoilNailFacing))
            If W1.Count = 0 Then Exit Sub

            For I As Integer = 0 To W1.Count - 1
                ' This seeds the global envelope from the current local results. SetGlobalEnvelope
                ' afterwards only merges further results into it, so this has to run first.
                W1(I).BM_CheckXXGlobal = W1(I).BM_CheckXXmax
                W1(I).BM_CheckYYglobal = W1(I).BM_CheckYYmax
                W1(I).BM_CheckGlobal = W1(I).BM_CheckMax
                W1(I).MmaxXXglobal = W1(I).MmaxXXlocal
                W1(I).VmaxXXglobal = W1(I).VmaxXXlocal
                W1(I).MmaxYYglobal = W1(I).MmaxYYlocal
                W1(I).VmaxYYglobal = W1(I).VmaxYYlocal

            Next
        End Sub
        Public Sub SetGlobalEnvelope(ByRef W1 As List(Of SoilNailFacing), ByRef W2 As List(Of SoilNailFacing))

            If W1.Count = 0 Then Exit Sub
            Dim MyMAXINDEX As Integer = W1.Count - 1

            Try
                For I As Integer = 0 To W1.Count - 1
                    ' The XX and YY globals are updated before BM_CheckGlobal takes from them, so
                    ' the combined check sees this round's values.
                    ConcreteCheck_PassMaxChecksToC1(W1(I).BM_CheckXXGlobal, W2(I).BM_CheckXXmax)
                    ConcreteCheck_PassMaxChecksToC1(W1(I).BM_CheckYYglobal, W2(I).BM_CheckYYmax)
                    ConcreteCheck_PassMaxChecksToC1(W1(I).BM_CheckGlobal, W1(I).BM_CheckXXGlobal)
                    ConcreteCheck_PassMaxChecksToC1(W1(I).BM_CheckGlobal, W1(I).BM_CheckYYglobal)

                    ' W2 is indexed with W1's positions. It needs at least as many facings as W1,
                    ' in the same order. An exception stops the merge for all remaining facings
                    ' without notice.
                    W1(I).MmaxXXglobal = Math.Max(W1(I).MmaxXXglobal, W2(I).MmaxXXlocal)
                    W1(I).VmaxXXglobal = Math.Max(W1(I).VmaxXXglobal, W2(I).VmaxXXlocal)
                    W1(I).MmaxYYglobal = Math.Max(W1(I).MmaxYYglobal, W2(I).MmaxYYlocal)
                    W1(I).VmaxYYglobal = Math.Max(W1(I).VmaxYYglobal, W2(I).VmaxYYlocal)

                Next
            Catch ex As Exception

            End Try
        End Sub
        Public Shared Sub WriteXMLlist(ByRef x As Xml.XmlWriter, ByRef SL As List(Of SoilNailFacing), ByRef GENNAME As String)
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", "list") 'don't care much about this attribute since not using it

            Dim MyCount As Integer = -1

            For Each Facing As SoilNailFacing In SL
                ' IDs run 0, 1, 2 in list order. ReadXMLlist does not read them back.
                MyCount += 1
                Facing.WriteToXML(x, MyCount)
            Next
            x.WriteEndElement()
        End Sub
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("SoilNailFacing")
            x.WriteAttributeString("ID", ID)

            x.WriteElementString("Name", Me.Name)
            ' These values go through Visual Basic's implicit string conversion here and again in
            ' ReadFromXML. Writing and reading therefore rely on the same culture formatting for
            ' numbers and Booleans.
            x.WriteElementString("SlabIndex", Me.SlabIndex)
            x.WriteElementString("ReferenceRight", Me.ReferenceRight)
            x.WriteElementString("Type", Me.Type)
            x.WriteElementString("ActivationType", Me.ActivationType)
            x.WriteElementString("IsPermanent", Me.IsPermanent)

            ' Only L is saved. Ldraw and the reinforcement lines are rebuilt from it on load.
            Me.L.WriteToXML(x, "Points", "SurfaceLine")

            Dim L As Integer = Me.IsActive.GetUpperBound(0)

            x.WriteElementString("StagesNumber", L)
            ' StagesNumber holds the upper bound of the stage arrays, not the count. For example,
            ' 5 stages are written as 4, and ReadFromXML passes the same value back to
            ' ResetStages.
            Call Me.ResetStages(L)

            For I As Integer = 0 To L
                x.WriteStartElement("StageData")
                x.WriteAttributeString("Number", I)
                x.WriteElementString("IsActive", Me.IsActive(I))
                x.WriteElementString("CustomEL", Me.CustomEL(I))
                x.WriteElementString("IncludeInShearCap", Me.IncludeInShearCap(I))
                x.WriteEndElement()
            Next

            x.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef x As Xml.XmlNodeList, ByRef SL As List(Of SoilNailFacing))
            ' The list is replaced, not appended to. Nodes other than SoilNailFacing are skipped.
            SL.Clear()
            For Each X1 As Xml.XmlNode In x
                Select Case X1.LocalName
                    Case "SoilNailFacing"
                        Dim Facing As New SoilNailFacing(0)
                        Facing.ReadFromXML(X1)
                        SL.Add(Facing)
                End Select
            Next
        End Sub
        Public Sub ReadFromXML(ByRef x1 As Xml.XmlNode)
            For Each X As Xml.XmlNode In x1.ChildNodes
                Select Case X.LocalName
                    Case "Name"
                        Me.Name = X.InnerText
                    Case "SlabIndex"
                        Me.SlabIndex = X.InnerText
                    Case "ReferenceRight"
                        Me.ReferenceRight = X.InnerText
                    Case "Type"
                        Me.Type = X.InnerText
                    Case "ActivationType"
                        Me.ActivationType = X.InnerText
                    Case "IsPermanent"
                        Me.IsPermanent = X.InnerText
                    Case "SurfaceLine"
                        'ReadSurfaceLine
                        Me.L = New SurfaceLine
                        Me.L.ReadFromXML(X)
                        Try
                            ' The drawing and reinforcement lines are rebuilt from the global
                            ' Project3D. A failure here is ignored so that the facing still loads.
                            Me.GenerateDrawingLine(MOD_3D_Project.Project3D)
                            Me.GenerateReinforcementLines(MOD_3D_Project.Project3D)
                        Catch ex As Exception

                        End Try

                    Case "StagesNumber"
                        ' This must arrive before any StageData, because ResetStages sizes the
                        ' arrays that StageData indexes. WriteToXML emits it first.
                        Dim L As Integer = X.InnerText
                        Call Me.ResetStages(L)

                    Case "StageData"
                        ' The Number attribute indexes the stage arrays directly. A Number above
                        ' the StagesNumber bound raises an exception here, and nothing in this
                        ' method catches it.
                        Dim I As Integer = X.Attributes("Number").Value
                        For Each XX As Xml.XmlNode In X.ChildNodes
                            Select Case XX.LocalName
                                Case "IsActive"
                                    Me.IsActive(I) = XX.InnerText
                                Case "CustomEL"
                                    Me.CustomEL(I) = XX.InnerText
                                Case "IncludeInShearCap"
                                    Me.IncludeInShearCap(I) = XX.InnerText
                            End Select
                        Next
                End Select
            Next
        End Sub

        Public Shared Function SoilNailFacingsToString(ByRef MyVER As Double, ByRef S As List(Of SoilNailFacing), ByRef DIVS As String) As String

            ' For versions below 9.04 nothing is written and the function returns Nothing.
            If MyVER < 9.04 Then
            Else

                SoilNailFacingsToString += "*START SOIL NAIL FACING DATA" & vbNewLine

                'Uses SoilNail
                Dim I As Integer
                Dim II As Integer = S.Count - 1

                ' The count line holds the last index, so an empty list writes -1 and no facing
                ' blocks follow.
                SoilNailFacingsToString += CStr(II) & vbNewLine
                If II >= 0 Then

                    For I = 0 To II
                        SoilNailFacingsToString += S(I).ToString(DIVS, MyVER)
                    Next
                End If

                SoilNailFacingsToString += "*END SOIL NAIL FACIGN DATA" & vbNewLine
            End If

        End Function
        Public Shared Sub SoilNailFacingsFromString(ByRef e As String, ByRef n As Integer, ByRef MyVER As Double, ByRef S As List(Of SoilNailFacing), ByRef DIVS As String)

            S.Clear()
            If MyVER < 9.04 Then
            Else

                'Uses SoilNailFacingData
                Dim Myline As String = GetTextToCharNew(e, n)
                Dim I As Integer
                ' This is the last index as written by SoilNailFacingsToString. A value of -1 adds
                ' no facings.
                Dim II As Integer = GetTextToCharNew(e, n)
                If II >= 0 Then
                    For I = 0 To II
                        S.Add(New SoilNailFacing(0))
                        ' The list was cleared at the start, so S(I) is the facing just added.
                        S(I).FromString(e, DIVS, MyVER, n)
                    Next
                End If
                Myline = GetTextToCharNew(e, n)

            End If
        End Sub
    End Class

#End Region

#Region "Automatic Sliding Surface Search"

    Public Class AutoSlopeSlidingSurfaceSet
        Public MySur As New SlidingSurface
        Public SF As New SlidingSurface

        'NOT COPIED
        Public CustomSL1 As New SurfaceLine 'SL
        Public CustomSL2 As New SurfaceLine 'SL
        Public CustomSLINIT As New SurfaceLine 'SL

        'THE FOLLOWING ONLY CHANGE WHEN NEW MODEL LOADED
        Public MyN As Integer
        Public DS As DesignSection
        Public tempUserCode As General_SoilCode
        Public DR_Side As Integer
        Public MyB As Boring
        Public MySoils As List(Of Soil)
        Public SL As SlopeSearch
        Public Windex As Integer
        Public SLP(,) As SlopePoint 'SLP(X,Y)
        Public UserSoilCase1 As Integer
        Public Xground() As Double
        Public Zground() As Double

        Public UseSlopeCodeB As Boolean

        Public y3Dmin As Double
        Public y3Dmax As Double

        Public MyFRM As FormMainNew

        'These need to get updated for every new surface!
        Public Indx As Integer = 0 'This is the index of the last sucessful run, so 0 is the initial surface
        Public Calculated As Boolean = False 'Flag When the surface has been calculated - when adding new surfaces
        'When thread be rerun


    End Class

#End Region

#Region "Slope Point and Search Nr2 structures"

    Public Structure SlopePoint
        Public X As Double
        Public Y As Double
        ''' <summary>
        ''' An unset Double is 0, so the Exists flags tell whether the matching factor was actually
        ''' computed.
        ''' </summary>
        Public FSslide As Double
        Public FSrot As Double
        Public FSslideExists As Boolean
        Public FSrotExists As Boolean
    End Structure

    ''' <summary>
    ''' Being a Structure, a SlopeSearch assignment copies its fields. Callers pass it ByRef so that
    ''' changes reach the caller's copy.
    ''' </summary>
    Public Structure SlopeSearch
        Public Type As Integer
        Public nIter As Integer
        Public TOL As Double
        Public xL As Double
        Public xR As Double
        Public nX As Integer
        Public yT As Double
        Public yB As Double
        Public nY As Integer
        Public Rotation As Double
        Public Xc As Double
        Public Yc As Double
        Public DXX As Double
        Public DZZ As Double
        Public UseUserSurface As Boolean
        Public UseExactRadius As Boolean
        Public R_StartType As Integer 'Lowest Point, User Longitude
        Public Rs_FromBot As Double 'Distance from lowest point
        Public Rs_FromSub As Double 'Distance from sub
        Public R_Start As Double 'User specified
        Public R_FinType As Integer 'Tangency , Strike Point, User Specified
        Public Rf_StrP As Double 'value offset from strike point
        Public Rf_EL As Double 'If this is extended to infinity, make this very small!
        Public R_Fin As Double
        Public nR As Integer
        Public UseRadiiPoints As Boolean
        Public RPstart As Dpoint
        Public RPfinish As Dpoint
        Public IncludeAct As Boolean
        Public IncludePas As Boolean
        Public A_act As Double
        Public A_pas As Double
        Public Sweep_Act As Double
        Public Sweep_Pas As Double
        Public Sweep_ActUse As Boolean
        Public Sweep_PasUse As Boolean
        Public Sweep_ActN As Integer
        Public Sweep_PasN As Integer
        Public VER_Type As Integer
        Public VER_Ndiv As Integer
        Public SUP_Type As Integer
        Public SOILREINF_TYPE As Integer 'Type - Tieback - 0, Soil Nails - 1, Micropile - Not include
        Public UseWallShear As Boolean
        Public UseWallVult As Boolean
        Public DX As Double
        Public nMIN As Double
        'Type 0 = 2D
        'Type 1 = 3D: Y fixed and Y avg is calculated
        'Type 2 = 3D: Y(d/s>=d) -  Y(demand) and Y avg is calculated for IDS>2
        Public L3D_Type As Integer
        Public L3D_Ymin As Double
        Public L3D_Yplus As Double
        'For 3D, we can make it to do a center search!
        Public CenterSearchMethod As Integer
        'Type 0 - Normal
        'Type 1 - Focal Point
        'Type 2 - Vertical line

        Public UseSingleRadius As Boolean 'always false
        Public rSingle As Double 'always 0

        Public Option_IncreaseBaseShearDueToTiebacks As Boolean 'When true, the base shear in front and back of wall and for IgnoreBarShear tiebacks triangle is modified
        'CONSIDERED OBSOLETE, NOT USED ANY MORE
        Public MP_mEXP As Double 'MP INSERT MEXP
        Public MP_vEXP As Double 'MP INSERT VEXP
        Public MP_FSinitial As Double
        Public MP_LamdaZero As Double
        Public MP_ApplyForceCorrectionsForNails As Boolean
        Public TYPE_MP_INTER_FUNCTION As Integer 'this is actually MOD_BegoGen.MP_TYPE_OF_INTERFACE_FUNCTION 0 - Linear, 1 - Sin

        'DevNote: THIS SHOULD BE SET TO ZERO in AD AUTOMATIC SEARCH
        Public DetectPath As DetectionPath 'IF NOT NOTHING, THIS PATH WILL BE HONORED WHEN EXPANDING FROM LEFT TO RIGHT
        Public DetectPathR As DetectionPath 'IF NOT NOTHING, THIS PATH WILL BE HONORED WHEN EXPANDING FROM LEFT TO RIGHT

        Public DetectPath_AutoL As DetectionPath 'The path for automatic left search - auto expanded bound 
        Public DetectPath_AutoR As DetectionPath 'The path for automatic right search - auto expanded bound 

        Public UseTensionCrack As Boolean
        Public Crack_FillWithWater As Boolean
        Public Crack_Depth As Double

        Public Crack_Auto As Boolean
        Public UseBlockAnalysis As Boolean
        Public BL_PT1 As Dpoint
        Public BL_PT2 As Dpoint
        Public BL_Ndiv As Integer
        Public UseCustomSoilCode As Boolean
        Public SoilCode_Index As Integer
        Public SoilCode_Case As Integer
        Public SoilNails_UseQskinTests As Boolean
        Public SoilNails_CalculateMobilizationFromIteration As Boolean
        Public SoilNails_MobilizationInteractionFactor As Double
        Public SoilsNails_MinMobilizationFactor As Double
        Public IncludeWallPulloutResistance As Boolean
        'these are new
        Public AUTO_Use As Boolean
        Public AUTO_DXi As Double
        Public AUTO_DYi As Double
        Public AUTO_nP As Integer
        Public AUTO_XLmin As Double
        Public AUTO_XLmax As Double
        Public AUTO_XRmin As Double
        Public AUTO_XRmax As Double
        Public AUTO_MaxIter As Integer
        Public ForceTolerance As Double
        Public ExamineForceTol As Boolean
        Public AUTO_MultiSurface As Boolean
        Public AUTO_MultiThread As Boolean

        Public UseFactorForTiebackShear As Boolean
        Public FactorTiebackShear As Double

        Public IgnoreTiebackNormalAtWall As Boolean
        Public UseAvailableNailShearMethod As Boolean

        Public LimitNegativeAngle As Boolean
        Public ForceUltimateWallShear As Boolean
        Public NegAngLim As Double
        Public LimitAngleSmall As Boolean ' limit positive angle slices
        Public PosAngLim As Double ' limit positive angle slices

        Public UseWavePressures As Boolean
        Public UseRu As Boolean
        Public Ru As Double

        Public HoekBrownMode As Integer
        Public AngleConstraintsEnabled As Boolean
        Public MinAngle As Double
        Public MaxAngle As Double

        ' 0 = Grid Search, 1 = Particle Swarm, 2 = Both (Grid Primary)
        Public AutoSearchAlgorithm As Integer

        Public UseSoftLayerExploration As Boolean

        ' Wave Forces
        Public UseWavePressuresOnSurface As Boolean
        Public WaveSurfaceAdjustmentFactor As Double

        ' Driving Side Mode
        ' 0 = Extremes (Lowest Point), 1 = With Respect To Toe, 2 = With Respect To Heel
        Public DrivingSideMode As Integer

    End Structure

#End Region

#Region "SLOPE SURFACE STRUCTURE"
    Public Structure SlopeSurface
        Public DR_Side As Integer 'Which is considered as the driving side?
        Public xs() As Double 'X coordinate of the base MID Point of the slice
        Public ys() As Double 'Y coordinate of the base MID Point of the slice 
        Public c() As Double '[Kg/m2] Cohesion of the base MID Point of the slice 
        Public fr() As Double 'Angle of internal friction of the base MID Point of the slice 
        Public xt() As Double 'X coordinate of the groundsurface 
        Public ytL() As Double 'Y coordinate of the groundsurface ' LEFT SIDE
        Public ytR() As Double 'Y coordinate of the groundsurface ' RIGHT SIDE
        Public r() As Double 'distance from the slope center to the base MID Point of the slice 
        Public ub() As Double 'Water pressure at the BASE of the slice 
        Public ut() As Double 'Water pressure at the TOP of the slice 
        Public st() As Double 'Slice width 
        Public sve() As Double 'Slice height 
        Public Pn() As Double 'Normal Soil force on the base of the slide, based on infinite slope (Bishop's) 
        Public Tn() As Double 'Shear Soil Force on the base of the slide, based on infinite slope           
        Public rs() As Double 'Perpinducilar distance to Soil reinforcement from the center of the slope
        Public Narm() As Double 'normal force exerted by the tiebacks at for the corresponding length - this is force for ONE meter
        Public fra() As Double 'friction angle of the reinforcement!
        Public ca() As Double 'cohesion of the reinforcement
        Public an() As Double 'Angle of each slice, This is along the BASE 
        Public Tr() As Double 'Resisting Shear for each slice
        Public TrSupU() As Double 'Resisting Shear for each slice - Support only!
        Public Nr() As Double 'Moment Resisting Soil force 
        Public Ln() As Double 'effective length of each slice!
        Public Wn() As Double 'weight of the slice
        Public PySUP() As Double 'Normal Support for the slice 
        Public PxSUP() As Double 'Shear along the base for the slice supports
        Public UbF() As Double 'Total Water Force (Normal)
        Public UtF() As Double 'Total Water Pressure (ShearH)
        Public UlF() As Double 'Total Water Pressure on the left side, if applicable
        Public UlR() As Double 'Total Water Pressure on the Right side, if applicable
        Public DT() As Double 'Delta T
        Public DP() As Double 'Delta P
        Public Qy() As Double 'Shear force along the interslice
        Public Qx() As Double 'Normal Force along the interslice
        ''' <summary>
        ''' As in SlopePoint, these flags mark which factor of safety was computed, since both
        ''' default to 0.
        ''' </summary>
        Public FSrotExists As Boolean
        Public FSslideExists As Boolean
        Public FSrot As Double
        Public FSslide As Double
        Public SumForceDP As Double
        Public DetectPath() As DetectionPath 'Array of detection path for tiebacks - 0 is not collision, 1 is column and  line
    End Structure
#End Region

End Module
