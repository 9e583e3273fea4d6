''' <summary>
''' Holds the input description of each wall instance and the per-node, per-stage result arrays that
''' a wall calculation fills, together with the arithmetic that turns those node values into
''' thrusts, resultant levels and envelopes. WallInstance reads its section data by index from the
''' shared Project3D.WallSections list, copies selected groups of its fields into another instance,
''' rescales its lengths for a unit change and round-trips itself through XML elements whose names
''' must match on both sides. WallResults must be sized by RedimWallResults and the other Redim
''' methods before results are written into it. Most loops walk nodes 0 to the upper bound of RES.EL
''' and treat those values as descending, so each interval runs from node i down to node i+1. The
''' thrust and moment-centre helpers integrate node values over these intervals with the trapezoid
''' rule, and the smoothing routines rewrite spring profiles in place.
''' </summary>
Module MOD_WallResults


''' <summary>
''' class that describes a vertical instance of a wall (or multiple walls)
''' </summary>
''' <remarks></remarks>
Public Class WallInstance


    ''' <summary>
    ''' unique name to recognize the instance (eg. the name of the obecjt in AutoCAD)
    ''' </summary>
    ''' <remarks></remarks>
    Public Name As String


    ''' <summary>
    ''' Refers to "WallSections" index of the wall
    ''' </summary>
    ''' <remarks></remarks>
    Public MyWallIndex As Integer


    ''' <summary>
    ''' tag option to search for in "WallSections" wall index
    ''' </summary>
    ''' <remarks></remarks>
    Public MyWallIndexTag As String

  
    ''' <summary>
    ''' Refers to "WallSections" index of the wall, that is not used almost always
    ''' </summary>
    ''' <remarks></remarks>
    Public MyRT_WallIndex As Integer

    ''' <summary>
    ''' When True, WallType returns 7 without consulting WallSections; MyRT_WallIndex is copied and
    ''' serialized alongside this flag.
    ''' </summary>
    Public UseRT_Wall As Boolean

    ''' <summary>
    ''' Reference level for inclination: xAtElev measures the face offset downward from Top, and
    ''' ModifyUnits scales it by the length factor.
    ''' </summary>
    Public Top As Double


    Public X As Double


    Public Y As Double


    Public Nd As Integer

  
    Public L As Double


    ''' <summary>
    ''' Paired with ELpass; both are copied only with the dimensions group, and ELpass is converted
    ''' by the length factor in ModifyUnits.
    ''' </summary>
    Public UseElPass As Boolean


    Public ELpass As Double


    ''' <summary>
    ''' Neither Copy nor WriteToXML/ReadXML touches DetectPath or GlobalXY, so neither is carried
    ''' into copies or saved files.
    ''' </summary>
    Public DetectPath As DetectionPath

    Public GlobalXY As New List(Of NODE)

    ''' <summary>
    ''' Friction group: Copy transfers DFrictionType through adhesionPerSu together, and only when
    ''' OptCopyFriction is set; SetDefault resets only DFrictionType, DFR and adhesionPer.
    ''' </summary>
    Public DFrictionType As Integer
    Public DFR As Double
    Public DFRP As Double

    Public OptUseDifferentActiveDelta As Boolean

    Public DFR_A As Double
    Public DFR_AP As Double

    Public adhesionPer As Double
    Public BaseDeltaPercent As Double
    Public adhesionPerSu As Double

    ''' <summary>
    ''' Copied with the dimensions group, not with the restraint group.
    ''' </summary>
    Public IsSlave As Boolean

    ''' <summary>
    ''' When True, xAtElev shifts both faces with depth below Top and projects the far-face width
    ''' through the cosine of BetaWall.
    ''' </summary>
    Public WallIsInclined As Boolean
    Public BetaWall As Double

    ''' <summary>
    ''' Four end restraint flags; SetDefault sets all four True and Copy transfers them only when
    ''' OptCopyRestrains is set.
    ''' </summary>
    Public FIX_ROT_top As Boolean
    Public FIX_ROT_bot As Boolean
    Public FIX_TR_top As Boolean
    Public FIX_TR_bot As Boolean

    ''' <summary>
    ''' Copy builds a fresh ToleranceLimits for the target; ModifyUnits converts TOL_MIN with the
    ''' factor U.Dx and rounding digits U.rDx rather than the length factor.
    ''' </summary>
    Public CIRC_TOL As ToleranceLimits

    ''' <summary>
    ''' Copy transfers HasBaseFooting and BaseFoot regardless of any of its option flags.
    ''' </summary>
    Public HasBaseFooting As Boolean
    ''' <summary>
    ''' Created with the instance so that ReadXML can fill it in place when a BaseFoot element is
    ''' met.
    ''' </summary>
    Public BaseFoot As New BaseFooting

    ''' <summary>
    ''' Only Name is set here; numeric fields start at zero and Booleans at False until SetDefault,
    ''' Copy or ReadXML assigns them.
    ''' </summary>
    Public Sub New()
        Me.Name = "Wall"
    End Sub

    ''' <summary>
    ''' Any exception during the lookup, such as MyWallIndex outside WallSections or the list not
    ''' yet existing, is swallowed and 0.5 is returned instead.
    ''' </summary>
    Public Function W() As Double

        Try
            Return Project3D.WallSections(MyWallIndex).W
        Catch ex As Exception
            Return 0.5
        End Try

    End Function
    ''' <summary>
    ''' Same lookup as W, falling back to 1.0 when the section cannot be read.
    ''' </summary>
    Public Function S() As Double

        Try
            Return Project3D.WallSections(MyWallIndex).S
        Catch ex As Exception
            Return 1.0
        End Try

    End Function

    ''' <summary>
    ''' Convenience overload that passes True for every group flag; note that the argument w is the
    ''' target and receives this instance's values.
    ''' </summary>
    Public Sub Copy(ByRef w As WallInstance, OptCopyName As Boolean)

        Me.Copy(w, OptCopyName, True, True, True, True)

    End Sub

    ''' <summary>
    ''' A regular wall takes its type from the section at MyWallIndex, so that index must be valid;
    ''' UseRT_Wall short-circuits to 7 and never reads WallSections.
    ''' </summary>
    Public Function WallType() As Integer

        If Me.UseRT_Wall = False Then
            Return Project3D.WallSections(Me.MyWallIndex).WallType
        Else
            Return 7
        End If

    End Function

    ''' <summary>
    ''' Pushes this instance's data into w in groups chosen by the flags: Name only on request,
    ''' section indices, tag and RT flags every time, then dimensions, friction and restraints each
    ''' under its own flag, and the footing every time.
    ''' </summary>
    Public Sub Copy(ByRef w As WallInstance, ByVal OptCopyName As Boolean, ByVal OptCopyRestrains As Boolean, ByVal OptCopyTag As Boolean, ByRef OptCopyDimensions As Boolean, ByVal OptCopyFriction As Boolean)

        If OptCopyName Then
            w.Name = Me.Name
        End If

        ' Section references are copied so the target resolves the same W, S and WallType as the
        ' source.
        w.MyWallIndex = Me.MyWallIndex
        w.MyWallIndexTag = Me.MyWallIndexTag

        w.MyRT_WallIndex = Me.MyRT_WallIndex
        w.UseRT_Wall = Me.UseRT_Wall

        If OptCopyDimensions Then
            w.Top = Me.Top
            w.X = Me.X
            w.Y = Me.Y
            w.L = Me.L

            w.UseElPass = Me.UseElPass
            w.ELpass = Me.ELpass

            w.WallIsInclined = Me.WallIsInclined
            w.BetaWall = Me.BetaWall
            w.IsSlave = Me.IsSlave

            w.Nd = Me.Nd

            ' The tolerance is rebuilt field by field into a new object, so the target does not
            ' hold this instance's CIRC_TOL reference afterwards.
            w.CIRC_TOL = New ToleranceLimits
            w.CIRC_TOL.TOL_MIN = Me.CIRC_TOL.TOL_MIN
            w.CIRC_TOL.TOL_PERCENT = Me.CIRC_TOL.TOL_PERCENT
            w.CIRC_TOL.TOL_TYPE = Me.CIRC_TOL.TOL_TYPE

        End If

        If OptCopyFriction Then

            w.DFrictionType = Me.DFrictionType
            w.DFR = Me.DFR
            w.DFRP = Me.DFRP
            w.OptUseDifferentActiveDelta = Me.OptUseDifferentActiveDelta
            w.DFR_A = Me.DFR_A
            w.DFR_AP = Me.DFR_AP
            w.adhesionPer = Me.adhesionPer
            w.BaseDeltaPercent = Me.BaseDeltaPercent
            w.adhesionPerSu = Me.adhesionPerSu


        End If

        If OptCopyRestrains Then

            w.FIX_ROT_top = Me.FIX_ROT_top
            w.FIX_ROT_bot = Me.FIX_ROT_bot

            w.FIX_TR_top = Me.FIX_TR_top
            w.FIX_TR_bot = Me.FIX_TR_bot

        End If

        w.HasBaseFooting = Me.HasBaseFooting
        ' The target receives the result of BaseFoot.Clone rather than this instance's BaseFoot
        ' reference.
        w.BaseFoot = Me.BaseFoot.Clone

    End Sub

    ''' <summary>
    ''' Returns the horizontal position of one wall face at level z1: MySide -1 gives the face at X,
    ''' any other value the face one section width beyond it. For an inclined wall the offset grows
    ''' with depth below Top; with Top 10, z1 4 and a tangent of 0.1 the face moves by 0.6.
    ''' </summary>
    Public Function xAtElev(ByRef z1 As Double, ByRef MySide As Double, ByRef Wsec As Wall) As Double


        If MySide = -1 Then
            xAtElev = Me.X

            If Me.WallIsInclined Then
                ' Each unit of depth below Top moves the face by the tangent of BetaWall passed
                ' through RAD; at z1 equal to Top there is no shift.
                xAtElev = Me.X + (Me.Top - z1) * Math.Tan(RAD(Me.BetaWall))
            End If
        Else
            ' MySide = 1
            xAtElev = Me.X + Wsec.GetSectionWidth()
            If Me.WallIsInclined Then
                ' The width term is multiplied by the cosine of the inclination so the tilted
                ' section contributes only its horizontal projection.
                xAtElev = Me.X + Wsec.GetSectionWidth() * Math.Cos(RAD(Me.BetaWall)) + (Me.Top - z1) * Math.Tan(RAD(Me.BetaWall))
            End If
        End If

    End Function
    ''' <summary>
    ''' Resets only a subset of fields; Y, Name, section indices, friction values other than
    ''' DFrictionType, DFR and adhesionPer, and the footing keep whatever they held.
    ''' </summary>
    Public Sub SetDefault()

        Me.Nd = 200
        Me.X = 0
        Me.IsSlave = False
        Me.Top = 100
        Me.L = 60
        Me.DFrictionType = 0
        Me.DFR = 0.0
        Me.adhesionPer = 0.66
        Me.FIX_ROT_bot = True
        Me.FIX_ROT_top = True
        Me.FIX_TR_bot = True
        Me.FIX_TR_top = True

    End Sub

    ''' <summary>
    ''' Multiplies every stored length by U.L and the tolerance minimum by U.Dx, then optionally
    ''' rounds to U.rL and U.rDx digits. BetaWall is left unchanged. Calling it twice applies the
    ''' factors twice, so each unit change must run it exactly once.
    ''' </summary>
    Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

        Me.Top *= U.L
        Me.L *= U.L
        Me.X *= U.L
        Me.Y *= U.L
        Me.ELpass *= U.L
        Me.CIRC_TOL.TOL_MIN *= U.Dx
        ' Rounding happens after scaling, so the digit counts apply to the new units.
        If DoRound Then
            Me.Top = Math.Round(Me.Top, U.rL)
            Me.L = Math.Round(Me.L, U.rL)
            Me.CIRC_TOL.TOL_MIN = Math.Round(Me.CIRC_TOL.TOL_MIN, U.rDx)
            Me.X = Math.Round(Me.X, U.rL)
            Me.Y = Math.Round(Me.Y, U.rL)
            Me.ELpass = Math.Round(Me.ELpass, U.rL)
        End If

        ' Footing Width and T are scaled only when a footing object exists.
        If Me.BaseFoot IsNot Nothing Then

            Me.BaseFoot.Width *= U.L
            Me.BaseFoot.T *= U.L
            If DoRound Then
                Me.BaseFoot.Width = Math.Round(Me.BaseFoot.Width, U.rL)
                Me.BaseFoot.T = Math.Round(Me.BaseFoot.T, U.rL)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Writes one WallInstance element with an ID attribute and one child element per field.
    ''' Numbers and Booleans are passed where strings are expected and converted implicitly, so the
    ''' text follows the current culture. Element names must stay identical to the Case labels in
    ''' ReadXML, or the value is silently skipped on load.
    ''' </summary>
    Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)

        w.WriteStartElement("WallInstance")
        w.WriteAttributeString("ID", ID)

        w.WriteElementString("Name", Me.Name)
        w.WriteElementString("MyWallIndex", Me.MyWallIndex)
        w.WriteElementString("MyWallIndexTag", Me.MyWallIndexTag)

        w.WriteElementString("MyRT_WallIndex", Me.MyRT_WallIndex)
        w.WriteElementString("UseRT_Wall", Me.UseRT_Wall)

        w.WriteElementString("Top", Me.Top)
        w.WriteElementString("X", Me.X)
        w.WriteElementString("Y", Me.Y)

        w.WriteElementString("L", Me.L)

        w.WriteElementString("UseElPass", Me.UseElPass)
        w.WriteElementString("ELpass", Me.ELpass)

        w.WriteElementString("WallIsInclined", Me.WallIsInclined)
        w.WriteElementString("BetaWall", Me.BetaWall)


        w.WriteElementString("IsSlave", Me.IsSlave)

        w.WriteElementString("Nd", Me.Nd)
        ' Dotted names are matched literally by ReadXML.
        w.WriteElementString("CIRC_TOL.TOL_MIN", Me.CIRC_TOL.TOL_MIN)
        w.WriteElementString("CIRC_TOL.TOL_PERCENT", Me.CIRC_TOL.TOL_PERCENT)
        w.WriteElementString("CIRC_TOL.TOL_TYPE", Me.CIRC_TOL.TOL_TYPE)

        w.WriteElementString("DFrictionType", Me.DFrictionType)
        w.WriteElementString("DFR", Me.DFR)
        w.WriteElementString("DFRP", Me.DFRP)

        w.WriteElementString("OptUseDifferentActiveDelta", Me.OptUseDifferentActiveDelta)
        w.WriteElementString("DFR_A", Me.DFR_A)
        w.WriteElementString("DFR_AP", Me.DFR_AP)

        w.WriteElementString("adhesionPer", Me.adhesionPer)
        w.WriteElementString("BaseDeltaPercent", Me.BaseDeltaPercent)
        w.WriteElementString("adhesionPerSu", Me.adhesionPerSu)


        w.WriteElementString("FIX_ROT_top", Me.FIX_ROT_top)
        w.WriteElementString("FIX_ROT_bot", Me.FIX_ROT_bot)

        w.WriteElementString("FIX_TR_top", Me.FIX_TR_top)
        w.WriteElementString("FIX_TR_bot", Me.FIX_TR_bot)

        w.WriteElementString("HasBaseFooting", Me.HasBaseFooting)

        ' The footing writes its own child element named BaseFoot, which ReadXML later hands to
        ' BaseFoot.ReadXML.
        If Me.BaseFoot IsNot Nothing Then Me.BaseFoot.WriteToXML(w, "BaseFoot", "BaseFoot")

        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Expects the child nodes of a WallInstance element. Each recognised name overwrites one field
    ''' through implicit conversion of InnerText; unknown names are ignored and absent ones keep
    ''' their current values, so element order does not matter. Text that cannot be converted raises
    ''' an exception that is not caught here.
    ''' </summary>
    Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

        For Each node As System.Xml.XmlNode In wn
            Select Case node.LocalName

                Case "Name" : Me.Name = node.InnerText()
                Case "MyWallIndex" : Me.MyWallIndex = node.InnerText()
                Case "MyWallIndexTag" : Me.MyWallIndexTag = node.InnerText()

                Case "MyRT_WallIndex" : Me.MyRT_WallIndex = node.InnerText()
                Case "UseRT_Wall" : Me.UseRT_Wall = node.InnerText()

                Case "Top" : Me.Top = node.InnerText()
                Case "X" : Me.X = node.InnerText()
                Case "Y" : Me.Y = node.InnerText()

                Case "L" : Me.L = node.InnerText()

                Case "UseElPass" : Me.UseElPass = node.InnerText()
                Case "ELpass" : Me.ELpass = node.InnerText()

                Case "WallIsInclined" : Me.WallIsInclined = node.InnerText()
                Case "BetaWall" : Me.BetaWall = node.InnerText()

                Case "IsSlave" : Me.IsSlave = node.InnerText()
                Case "Nd" : Me.Nd = node.InnerText()
                ' These write into the existing CIRC_TOL object, so CIRC_TOL must already be set
                ' before reading.
                Case "CIRC_TOL.TOL_MIN" : Me.CIRC_TOL.TOL_MIN = node.InnerText()
                Case "CIRC_TOL.TOL_PERCENT" : Me.CIRC_TOL.TOL_PERCENT = node.InnerText()
                Case "CIRC_TOL.TOL_TYPE" : Me.CIRC_TOL.TOL_TYPE = node.InnerText()

                Case "DFrictionType" : Me.DFrictionType = node.InnerText()
                Case "DFR" : Me.DFR = node.InnerText()
                Case "DFRP" : Me.DFRP = node.InnerText()

                Case "OptUseDifferentActiveDelta" : Me.OptUseDifferentActiveDelta = node.InnerText()
                Case "DFR_A" : Me.DFR_A = node.InnerText()
                Case "DFR_AP" : Me.DFR_AP = node.InnerText()

                Case "adhesionPer" : Me.adhesionPer = node.InnerText()
                Case "BaseDeltaPercent" : Me.BaseDeltaPercent = node.InnerText()
                Case "adhesionPerSu" : Me.adhesionPerSu = node.InnerText()

                Case "FIX_ROT_top" : Me.FIX_ROT_top = node.InnerText()
                Case "FIX_ROT_bot" : Me.FIX_ROT_bot = node.InnerText()

                Case "FIX_TR_top" : Me.FIX_TR_top = node.InnerText()
                Case "FIX_TR_bot" : Me.FIX_TR_bot = node.InnerText()

                Case "HasBaseFooting" : Me.HasBaseFooting = node.InnerText()

                ' Reads into the existing BaseFoot object; HasBaseFooting comes from its own
                ' element.
                Case "BaseFoot" : Me.BaseFoot.ReadXML(node.ChildNodes)

            End Select

        Next


    End Sub

End Class

''' <summary>
''' contains all the wall results produced from the calculations
''' </summary>
''' <remarks></remarks>
Public Class WallResults


    Public S As Double     'variable that corresponds to the spacing of the wall instance
    Public Sact As Double  'variable that corresponds to the "active side" spacing of the wall
    Public Spass As Double  'variable that corresponds to the "passive side" spacing of the wall

    Public Swater As Double

    ''' <summary>
    ''' Indexed by stage; RedimWallResults resizes it with Preserve, so existing stage flags survive
    ''' a resize.
    ''' </summary>
    Public BaseWallIsActive() As Boolean    'variable that shows the status of the walls at the end of each calculation stage 

    ''' <summary>
    ''' CopyTo transfers this only with coordinates.
    ''' </summary>
    Public iPass As Integer     ' variable that corresponds to which node is the top node in contact with the passive soil


    ''' <summary>
    ''' Sized (node, stage) like the other two-dimensional result arrays in this class.
    ''' </summary>
    Public EI(,) As Double 'array hat corresponds to EI values for the wall sectins per node and calculation stage


    Public BMSTL_Check As Beam_Check

    ''' <summary>
    ''' CopyTo transfers this last, and only when BL exists.
    ''' </summary>
    Public RT_Istem As Integer


    '[PRESSURE OBJECTS]
    Public WI(,) As Double
    Public WJ(,) As Double

    Public WIL(,) As Double  'used for the 1st iteration of "at rest" calculations
    Public WJL(,) As Double

    Public TpresI(,) As Double 'total vertical stress[kN/m2] on the left side of the wall per node
    Public TpresJ(,) As Double 'total vertical stress[kN/m2] on the right side of the wall per node

    Public QpresI(,) As Double 'total vertical stress[kN/m2] generated by traffic or other surface loads on the left side of the wall per node 
    Public QpresJ(,) As Double 'total vertical stress[kN/m2] generated by traffic or other surface loads on the right side of the wall per node 

    Public ArchPressI(,) As Double 'total vertical stress[kN/m2] due to the "arch effect" on the left side of the wall per node
    Public ArchPressJ(,) As Double ' total vertical stress[kN/m2] due to the "arch effect" on the right side of the wall per node

    Public WpresL(,) As Double 'sum of internal and external water pressure on the left side of the wall per node
    Public WpresR(,) As Double 'sum of internal and external water pressure on the right side of the wall per node

    Public HTL(,) As Double 'total stress[kN/m2] at rest
    Public HTR(,) As Double '[kN/m2]

    Public Wnet(,) As Double  ' weight of wall section [kN/m2]
    Public SvTL(,) As Double 'vertical at-rest total stress [kN/m2] on the left side of the wall per node
    Public SvTR(,) As Double 'vertical at-rest total stress [kN/m2] on the right side of the wall per node

    Public SvL(,) As Double 'vertical at-rest stress [kN/m2] on the left side of the wall per node
    Public SvR(,) As Double 'vertical at-rest stress [kN/m2] on the right side of the wall per node

    Public Sur(,,) As Double '[0]:Active ,[1]:At-Rest ,[2]:Passive ,[3]: surcharge  & [4] Earthquake  & type Acrive, AtRest or Passive
    Public uWaveL(,) As Double ' wave force on LEFT side of wall section (x line loads)  [kN/m etc]
    Public uWaveR(,) As Double  ' wave force on RIGHT side of wall section (x line loads)  [kN/m etc]

    Public uFlowL(,) As Double ' flood force on LEFT side of wall section (x line loads)  [kN/m etc]
    Public uFlowR(,) As Double  ' flood force on RIGHT side of wall section (x line loads)  [kN/m etc]





    ''' <summary>
    ''' EarthquakeLinearPressureThrust and TotalStressAtNode add the water part EQIw or EQJw to
    ''' these.
    ''' </summary>
    Public EQI(,) As Double 'initial earthquake pressures on the left side of the wall per node
    Public EQJ(,) As Double '[kN/m2]


    Public EQIw(,) As Double  'initial earthquake WATER pressures on the left side of the wall per node
    Public EQJw(,) As Double


    ' needed to find the global off min and max statge


    ' most negative and positive deltaX stages
    Public DXmax As Double
    Public DXmin As Double

    ' relevant indexes
    Public iST_DXmax As Integer
    Public iST_DXmin As Integer


    Public SpLI() As SoilSpring ' *******************'One instance Per Node  (LEFT side)
    Public SpLJ() As SoilSpring '******************* 'One instance Per Node  (LEFT side)


    Public SpRI() As SoilSpring '******************* 'One instance Per Node  (RIGHT side)
    Public SpRJ() As SoilSpring '******************* 'One instance Per Node  (RIGHT side)

    '****************[NODE RESULTS]********************
    '[NODE RESULT Calculated using the deflection method]


    '********

    Public EIeff(,) As Double 'effectic EI

    '********
    '[NODE RESULTS CALCULATED AT THE END OF EACH CONSTRUCTION STAGE]

    Public dx(,) As Double
    Public dz(,) As Double
    Public dxSlave(,) As Double

    Public an(,) As Double


    ''' <summary>
    ''' Stage-indexed; RedimPreserveEnvelopeResults grows them with Preserve.
    ''' </summary>
    Public DXenvP(), DXenvN() As Double     'array of positive and negative delta values
    Public nPoissonI() As Double
    Public nPoissonJ() As Double

    Public QL(,) As Double  'active pressures at wall node[kN/m2]  (indexes: node,calculation stage)    

    Public BL(), BR() As Double 'active side below & above node (LEFT SIDE) 
    '****New remaining wall variables per hydraulic stage (used for water pressures)
    Public DXenvPglobal(), DXenvNglobal() As Double


    '***************************OUTPUT**************************
    Public iHydL(,) As Double
    Public iHydR(,) As Double

    Public PaxialCapCompressionGEO(,) As Double 'maximum vertical loading that is possible in GEOTECHNICAL MODE CALCULATION (indexes: node,calculation stage)
    Public PaxialCapCompressionGEO_DES(,) As Double

    Public PaxialCapTensionGEO(,) As Double 'maximum vertical tension  that is possible GEOTECHNICAL MODE CALCULATION (indexes: node,calculation stage)
    Public PaxialCapTensionGEO_DES(,) As Double


    Public PaxialBearingCap() As Double
    Public PaxialBearingCap_DES() As Double

    Public PdesignComp(,) As Double
    Public PdesignTension(,) As Double


    Public PileCapIsCalculated() As Boolean

    Public PileCap_Comp() As Double  'Maximum  vertical support CAPACITY (per calculation stage)
    Public PileCap_Tension() As Double  'Maximum  vertical support CAPACITY (per calculation stage)

    Public PileCap_CompMIN As Double  'Maximum  vertical support MIN CAPACITY (global off all calculation stages)
    Public PileCap_TensionMIN As Double  'Maximum  vertical support MIN CAPACITY (global off all calculation stages)

    Public PileCap_CompGlobal As Double
    Public PileCap_TensionGlobal As Double

    Public RAT_PileComp() As Double
    Public RAT_PileTension() As Double

    Public RAT_PileCompENV As Double
    Public RAT_PileTensionENV As Double

    Public RAT_PileCompGlobal As Double
    Public RAT_PileTensionGlobal As Double

    ''' <summary>
    ''' One envelope object per stage, created in RedimWallResults, so no entry is Nothing after it
    ''' runs.
    ''' </summary>
    Public TotalApparentEnv() As ApparentPressureEnvelope

    Public ConcreteLaggingMinMaxR As ConcreteLagging_MinMaxReinforcement

    Public FEMinterTleft(,), FEMinterNleft(,) As Double  'left  side FEM INTERACTION FORCES
    Public FEMinterTright(,), FEMinterNright(,) As Double 'right  side FEM INTERACTION FORCES

    Public pu_wave_baseL(), pu_wave_baseR() As Double
    Public q_overtop() As Double
    Public overTopEQ() As Integer

    'WAVE SPECIFIC results
    Public RunupHeight() As Double
    Public RunupPoint() As Dpoint
    Public WaveSetupPoint() As Dpoint
    Public WaveSurfaceProfile() As SurfaceLine
    Public WaveSaturationLine() As SurfaceLine
    Public WaveTranmissionCT() As Double
    Public waveFlowThroughQ() As Double
    Public WaveDamageStabilityNumber() As Double
    Public WaveReflectionCr() As Double
    Public WaveDamageResultLine() As HydraulicDamageResultLine

    'mechanically stabilized Earth walls
    Public MSE_HasLines As New List(Of Integer)

    Public MSE_BackLine As New List(Of RT_Line)

    Public MSE_BaseLine As New List(Of RT_Line)


    Public MSE_HasLinesBearing As New List(Of Integer)

    Public MSE_BackLine_Bearing As New List(Of RT_Line)

    Public MSE_BaseLine_Bearing As New List(Of RT_Line)


    'SMOOTHING TEST
    Public SmoothingBoolean As Boolean = Nothing ' boolean that indicates if there is a extreme SpL or SpR values
    'gravity structures
    Public GRV_BackLine As New List(Of RT_Line)

    ''' <summary>
    ''' GetNd, Nd and nearly every node loop take their bounds from RES.EL, so RES must have EL set
    ''' before those are called.
    ''' </summary>
    Public RES As New WallBeamResults

    ''' <summary>
    ''' Allocates the per-node, per-stage arrays as (nD, n), giving nD + 1 nodes and n + 1 stages
    ''' because VB array bounds are inclusive. Plain ReDim discards contents, so calling this after
    ''' a calculation wipes its results. Note that the stage count comes first in the argument list.
    ''' </summary>
    Public Sub RedimWallResults(ByRef n As Integer, ByRef nD As Integer)
        '** (1st index = MAX # of stages, 2nd index = # of nodes)  **
        'these quantities are calculated "per node"

        RES.RedimResults(n, nD)

        ReDim EI(nD, n)
        ReDim Preserve EI(nD, n)
        ' Preserve keeps stage flags already set when the stage count changes.
        ReDim Preserve BaseWallIsActive(n)
        ReDim RES.DoNotUseBaseWall(nD, n)

        ReDim TpresI(nD, n)
        ReDim TpresJ(nD, n)

        ReDim WpresL(nD, n)
        ReDim WpresR(nD, n)


        ReDim uWaveL(nD, n)
        ReDim uWaveR(nD, n)

        ReDim uFlowL(nD, n)
        ReDim uFlowR(nD, n)

        ReDim QpresI(nD, n)
        ReDim QpresJ(nD, n)

        ReDim ArchPressI(nD, n)
        ReDim ArchPressJ(nD, n)


        ReDim SvL(nD, n)
        ReDim SvR(nD, n)


        ReDim SvTL(nD, n)
        ReDim SvTR(nD, n)


        ReDim HTL(nD, n)
        ReDim HTR(nD, n)


        ReDim an(nD, n)
        ReDim EIeff(nD, n)


        ReDim EQI(nD, n)
        ReDim EQJ(nD, n)
        ReDim EQIw(nD, n)
        ReDim EQJw(nD, n)

        ReDim WI(nD, n)
        ReDim WJ(nD, n)


        ReDim WIL(nD, n)
        ReDim WJL(nD, n)


        ReDim Wnet(nD, n)
        ReDim nPoissonI(nD)
        ReDim nPoissonJ(nD)

        ReDim BL(nD)
        ReDim BR(nD)


        ' Each node's four springs are then passed to Redim_SoilSpringStages with the stage count.
        ReDim SpLI(nD)
        ReDim SpLJ(nD)
        ReDim SpRI(nD)
        ReDim SpRJ(nD)
        For i As Integer = 0 To nD
            Redim_SoilSpringStages(SpLI(i), n)
            Redim_SoilSpringStages(SpLJ(i), n)
            Redim_SoilSpringStages(SpRI(i), n)
            Redim_SoilSpringStages(SpRJ(i), n)
        Next


        ReDim dx(nD, n)
        ReDim dz(nD, n)

        ReDim dxSlave(nD, n)


        '([node,st])
        ReDim an(nD, n)


        ReDim HTL(nD, n)
        ReDim HTR(nD, n)
        ReDim WpresL(nD, n)
        ReDim WpresR(nD, n)


        ReDim iHydL(nD, n)
        ReDim iHydR(nD, n)


        ReDim EIeff(nD, n)


        ReDim PaxialCapCompressionGEO(nD, n)
        ReDim PaxialCapCompressionGEO_DES(nD, n)

        ReDim PaxialCapTensionGEO(nD, n)
        ReDim PaxialCapTensionGEO_DES(nD, n)

        ' The per-stage capacity arrays take only the stage bound.
        ReDim PaxialBearingCap(n)
        ReDim PaxialBearingCap_DES(n)

        ReDim PdesignComp(nD, n)
        ReDim PdesignTension(nD, n)

        ReDim PileCapIsCalculated(n)


        ReDim PileCap_Comp(n)
        ReDim PileCap_Tension(n)

        ReDim RAT_PileComp(n)
        ReDim RAT_PileTension(n)

        ' Each stage gets a new envelope object.
        ReDim TotalApparentEnv(n)
        For i As Integer = 0 To n
            TotalApparentEnv(i) = New ApparentPressureEnvelope
        Next


        ReDim FEMinterTleft(nD, n)
        ReDim FEMinterNleft(nD, n)
        ReDim FEMinterTright(nD, n)
        ReDim FEMinterNright(nD, n)


        '******WAVE SPECIFIC Vatiables
        ReDim pu_wave_baseL(n)
        ReDim pu_wave_baseR(n)
        ReDim q_overtop(n)
        ReDim overTopEQ(n)


        'mechanically stabilized Earth walls
        MSE_HasLines.Clear()
        ' The MSE line lists are emptied rather than resized.
        MSE_BackLine.Clear()
        MSE_BaseLine.Clear()

        MSE_HasLinesBearing.Clear()
        MSE_BackLine_Bearing.Clear()
        MSE_BaseLine_Bearing.Clear()

    End Sub


    ''' <summary>
    ''' Reallocates the Poisson arrays and the four earthquake arrays for n1 + 1 nodes and nST + 1
    ''' stages, clearing their contents.
    ''' </summary>
    Public Sub RedimPoissonEtc(ByRef n1 As Integer, ByRef nST As Integer)

        ReDim nPoissonI(n1)
        ReDim nPoissonJ(n1)

        ReDim SpLI(n1).IsActive(nST)
        ReDim SpLJ(n1).IsActive(nST)
        ReDim SpRI(n1).IsActive(nST)
        ReDim SpRJ(n1).IsActive(nST)
        ReDim EQI(n1, nST)
        ReDim EQJ(n1, nST)
        ReDim EQIw(n1, nST)
        ReDim EQJw(n1, nST)



    End Sub

    ''' <summary>
    ''' Rebuilds RES.MyXML as (nD, n) and fills every cell with a new MyXML_Result, so later code
    ''' can write into any cell without a Nothing check. Here the node bound comes first, unlike
    ''' RedimWallResults.
    ''' </summary>
    Public Sub Reset_Wall_XMLresults(ByRef nD As Integer, ByRef n As Integer)

        ReDim RES.MyXML(nD, n)

        For i As Integer = 0 To nD
            For j As Integer = 0 To n
                RES.MyXML(i, j) = New MyXML_Result
            Next
        Next


    End Sub
    ''' <summary>
    ''' Resizes the per-stage envelope arrays to n + 1 entries while keeping the values of the
    ''' stages that remain.
    ''' </summary>
    Public Sub RedimPreserveEnvelopeResults(ByRef n As Integer)


        '*****DO NOT ERASE*******
        '*******************************[For every wall]*********************************************************

        '*******************Envelope results MAX & MIN per stage [Whole wall]
        '(index = calculation stage)
        ReDim Preserve RES.MenvN(n)
        ReDim Preserve RES.MenvP(n)
        ReDim Preserve RES.VIenvN(n)
        ReDim Preserve RES.VJenvN(n)
        ReDim Preserve RES.VIenvP(n)
        ReDim Preserve RES.VJenvP(n)
        ReDim Preserve DXenvP(n)
        ReDim Preserve DXenvN(n)


    End Sub

    ''' <summary>
    ''' Clears the ultimate and stress-check arrays for n + 1 nodes and nStages + 1 stages. FIC and
    ''' FIS are sized by Nd(), the upper bound of RES.EL, rather than by n, so RES.EL must already
    ''' exist.
    ''' </summary>
    Public Sub RedimCapacityAndStressCheckResults(ByRef n As Integer, ByRef nStages As Integer, ByVal OptResetAxial As Boolean)

        '*****DO NOT ERASE******


        '[ULTIMATE CALCULATIONS]
        ' nD used in most like previous = 0, 2nd index = calculation stage 
        ReDim RES.DoNotUseBaseWall(n, nStages)


        'envelope solutions
        ReDim RES.MultL(n, nStages)
        ReDim RES.MultR(n, nStages)
        ReDim RES.VultL(n, nStages)
        ReDim RES.VultR(n, nStages)

        ' Without OptResetAxial the axial array RES.P keeps its contents across this reset.
        If OptResetAxial Then
            '(axial capacity is constant for every case - it resets when we have a new stage)
            ReDim RES.P(n, nStages)
        End If

        ' Only the geotechnical capacity arrays are cleared here; their _DES companions keep their
        ' contents.
        ReDim PaxialCapCompressionGEO(n, nStages)
        ReDim PaxialCapTensionGEO(n, nStages)

        ReDim PaxialBearingCap(nStages)

        '[STRESSCHECKS per node instance]
        ReDim RES.StressCheck(n, nStages)
        ReDim RES.StressCheckV(n, nStages)
        ReDim RES.StressCheckM(n, nStages)


        ReDim RES.STRmaxMST(nStages)
        ReDim RES.STRmaxVST(nStages)


        ReDim RES.FIC(Nd, nStages)
        ReDim RES.FIS(Nd, nStages)

    End Sub


    ''' <summary>
    ''' Both GetNd and Nd return the last node index, not the node count: with 11 RES.EL entries
    ''' they return 10. A Nothing RES.EL throws.
    ''' </summary>
    Public Function GetNd() As Integer

        Return Me.RES.EL.GetUpperBound(0)

    End Function

    Public Function Nd() As Integer

        Return Me.RES.EL.GetUpperBound(0)

    End Function

    ''' <summary>
    ''' These accessors return the values held in RES.
    ''' </summary>
    Public Function Top() As Double

        Return RES.Top

    End Function
    Public Function x() As Double

        Return RES.x

    End Function
    Public Function y() As Double

        Return RES.y

    End Function
    Public Function w() As Double

        Return RES.W

    End Function
    Public Function L() As Double
        Return RES.L
    End Function

    ''' <summary>
    ''' Top minus L; e.g. Top 100 and L 60 give 40.
    ''' </summary>
    Public Function ReturnBottom() As Double
        Return RES.Top - RES.L
    End Function

    ''' <summary>
    ''' Returns the index of the node nearest ELtemp, treating RES.EL as descending. It finds the
    ''' first interval with EL(i) &gt;= ELtemp &gt;= EL(i+1) and picks the closer end. With RES.EL
    ''' 10, 9, 8 and ELtemp 8.7, the interval 9..8 matches, p = 0.3 and p2 = 0.7, so 1 is returned.
    ''' A value outside the whole range leaves -1.
    ''' </summary>
    Public Function Find_iAtEL(ByVal ELtemp As Double) As Integer

        Dim p As Double
        Dim p2 As Double

        Dim id As Integer = -1

        For i As Integer = 0 To RES.EL.GetUpperBound(0) - 1

            If ELtemp <= RES.EL(i) And ELtemp >= RES.EL(i + 1) Then

                p = RES.EL(i) - ELtemp
                p2 = ELtemp - RES.EL(i + 1)

                ' Ties go to the upper node i.
                If p <= p2 Then
                    id = i
                Else
                    id = i + 1
                End If

                Exit For

            End If

        Next


        Return id

    End Function

    ''' <summary>
    ''' Fills Mneg and Mpos with the smallest and largest of -M at each node over the chosen stages.
    ''' The arrays are reallocated to zeros first, so Mpos is never below 0 and Mneg never above 0.
    ''' With OptSetUltimate each stage is first scaled by its FS_STR_Wall from DS. E.g. M of 30 and
    ''' -50 with factor 1 give Mpos 50 and Mneg -30.
    ''' </summary>
    Public Sub SetEnvelopeMoments(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef Mneg() As Double, ByRef Mpos() As Double, ByVal OptPerUnitLength As Boolean, ByRef OptSetUltimate As Boolean, ByRef DS As DesignSection)


        Dim iStart As Integer = 0
        Dim iEnd As Integer = RES.M.GetUpperBound(1)
        Dim FS As Double

        ' A negative stage bound selects the first or the last stage.
        If iST2 >= 0 Then iEnd = iST2
        If iST1 >= 0 Then iStart = iST1

        ' The node count comes from the first dimension of RES.M, not from RES.EL.
        Dim nNodes As Integer = RES.M.GetUpperBound(0)
        '***********NEW VARIABLES SET FOR s
        ReDim Mneg(nNodes)
        ReDim Mpos(nNodes)

        For st As Integer = iStart To iEnd
            FS = 1.0
            If OptSetUltimate Then
                FS = DS.Stages(st).FS_STR_Wall
            End If

            For i As Integer = 0 To nNodes

                '>>>>change to 'POSITIVE SIDE"
                Mpos(i) = Math.Max(Mpos(i), -RES.M(i, st) * FS)
                Mneg(i) = Math.Min(Mneg(i), -RES.M(i, st) * FS)

            Next
        Next


        ' When per-unit-length output is requested each value is divided by S; e.g. 50 with S 2.5
        ' becomes 20.
        If OptPerUnitLength Then
            For i As Integer = 0 To nNodes
                Mpos(i) *= 1 / S
                Mneg(i) *= 1 / S
            Next
        End If


    End Sub
    ''' <summary>
    ''' Shear envelope: the largest absolute VI or VJ at each node over the chosen stages, times the
    ''' stage FS_STR_Wall when OptSetUltimate is set. It starts at zero, so it is never negative.
    ''' </summary>
    Public Sub SetEnvelopeShears(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef Vshear() As Double, ByVal OptPerUnitLength As Boolean, ByRef OptSetUltimate As Boolean, ByRef DS As DesignSection)

        ' As in the moment envelope, negative stage bounds select the full range and the node
        ' count comes from RES.M.
        Dim iStart As Integer = 0
        Dim iEnd As Integer = RES.M.GetUpperBound(1)
        Dim FS As Double


        If iST2 >= 0 Then iEnd = iST2
        If iST1 >= 0 Then iStart = iST1

        Dim nNodes As Integer = RES.M.GetUpperBound(0)
        '***********NEW VARIABLES SET FOR s
        ReDim Vshear(nNodes)

        For st As Integer = iStart To iEnd
            FS = 1.0
            If OptSetUltimate Then
                FS = DS.Stages(st).FS_STR_Wall
            End If

            ' Both VI and VJ at a node are compared, so the larger magnitude from either side of
            ' the node wins.
            For i As Integer = 0 To nNodes
                'ATTENTION: DT NOT USE SceneUNITS SINCE THE MULTIPLICATION DOES NOT INFLUENCE THE FINAL RESULT
                Vshear(i) = Math.Max(Vshear(i), Math.Abs(RES.VI(i, st)) * FS)
                Vshear(i) = Math.Max(Vshear(i), Math.Abs(RES.VJ(i, st)) * FS)
            Next
        Next

        ' Same division by S as the moment envelope.
        If OptPerUnitLength Then
            For i As Integer = 0 To nNodes
                Vshear(i) *= 1 / S
            Next
        End If

    End Sub


    ''' <summary>
    ''' Builds a string table of 4 columns by n + 2 rows: row 0 holds headers with unit labels, rows
    ''' 1 to n + 1 hold RES.EL, negative moment, positive moment and shear per node from the two
    ''' envelope methods. RES.EL is rounded to 3 places, moments and shears to the project's RoundM
    ''' and RoundF digits. When RES.EL is Nothing only the header row is filled.
    ''' </summary>
    Public Function GenerateEnvelopeCustomTable(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef MyI As ProjectInformation, ByVal OptPerUnitL As Boolean, ByVal OptGenUltimate As Boolean, ByRef DS As DesignSection) As String(,)

        Dim n As Integer = -1
        If Not RES.EL Is Nothing Then n = RES.EL.GetUpperBound(0)
        Dim nn As Integer = 1 + n
        Dim bar As String

        ' Without per-length output, bar stays Nothing, which VB concatenates as an empty string,
        ' so headers show only the plain unit.
        If OptPerUnitL Then

            bar = "/" & MyI.UnitL
        End If

        Dim tbl(3, nn) As String

        '******************HEADERS****************************
        tbl(0, 0) = "Elevation (" & MyI.UnitL & ")"
        tbl(1, 0) = "Neg. Moment (" & MyI.UnitM & bar & ")"
        tbl(2, 0) = "Pos. Moment (" & MyI.UnitM & bar & ")"
        tbl(3, 0) = "Shear (" & MyI.UnitF & bar & ")"


        If n >= 0 Then
            Dim Mneg(n) As Double
            Dim Mpos(n) As Double
            Dim Vshear(n) As Double

            ' Both envelope calls replace the local arrays with ones sized by RES.M's node count.
            SetEnvelopeMoments(iST1, iST2, Mneg, Mpos, OptPerUnitL, OptGenUltimate, DS)
            SetEnvelopeShears(iST1, iST2, Vshear, OptPerUnitL, OptGenUltimate, DS)

            Dim ii As Integer


            For i As Integer = 0 To n
                ii = i + 1
                ' Rounded Doubles are stored in string cells through implicit conversion.
                tbl(0, ii) = Math.Round(RES.EL(i), 3)
                tbl(1, ii) = Math.Round(Mneg(i), MyI.RoundM)
                tbl(2, ii) = Math.Round(Mpos(i), MyI.RoundM)
                tbl(3, ii) = Math.Round(Vshear(i), MyI.RoundF)

            Next


        End If

        Return tbl

    End Function
    ''' <summary>
    ''' Scans intervals from the last node upward and, at the first one whose RES.EL values bracket
    ''' myEL, passes both ends and their column-MyN values of r to Find_VALinBetweenX. If no
    ''' interval brackets it, the function ends without a Return and yields 0.
    ''' </summary>
    Public Function FindValAtEL(ByRef MyN As Integer, ByRef r(,) As Double, ByRef myEL As Double) As Double

        Dim id As Integer = GetNd()
        Dim P As Double

        For i As Integer = id To 1 Step -1

            ' Both bounds are inclusive, so a value equal to an inner node matches the interval
            ' below that node first in this bottom-up scan.
            If myEL >= RES.EL(i) And myEL <= RES.EL(i - 1) Then
                P = Find_VALinBetweenX(myEL, RES.EL(i), r(i, MyN), RES.EL(i - 1), r(i - 1, MyN))
                Return P
            End If
        Next

    End Function

    ''' <summary>
    ''' Integrates column MyN of val over each interval whose upper node is at or above ELcut,
    ''' returning the force and writing the resultant's level into ELave. Each interval is split
    ''' into a rectangle of val(i) at mid-height and a triangle of the difference to val(i+1)
    ''' centred a third of the height above the lower node. E.g. EL 10, 8 with val 0, 20 and ELcut
    ''' 8: force 20, moment 13.33, ELave 8.67.
    ''' </summary>
    Public Shared Function ForceAndLocation(ByRef val(,) As Double, ByRef EL() As Double, ByRef MyN As Integer, ByRef ELcut As Double, ByRef ELave As Double) As Double

        Dim b As Double
        Dim DeltaW As Double
        Dim DeltaB As Double

        If val Is Nothing Then Return 0

        ' EL needs at least as many entries as val's first dimension, because EL(i + 1) is read
        ' for each interval.
        For i As Integer = 0 To val.GetUpperBound(0) - 1

            If EL(i) >= ELcut Then

                '******************************************************************
                'DO NOT ERASE DO NOT COMMENT
                'THIS IS HOW IT IS IN THE ACTUAL DEEPEX

                DeltaB = EL(i) - EL(i + 1)

                ' Trapezoid area of the interval.
                b += DeltaB * (val(i, MyN) + val(i + 1, MyN)) * 0.5

                ' Moment about ELcut: the rectangle term acts at half the height above EL(i + 1),
                ' the triangle term at one third of the height above it.
                DeltaW += val(i, MyN) * DeltaB * (0.5 * DeltaB + EL(i + 1) - ELcut) + 0.5 * (val(i + 1, MyN) - val(i, MyN)) * DeltaB * (DeltaB / 3 + EL(i + 1) - ELcut)

                '******************************************************************

            End If
        Next

        ' With zero force ELave keeps whatever the caller passed in.
        If b <> 0 Then

            ELave = ELcut + DeltaW / b

        End If

        Return b

    End Function

    ''' <summary>
    ''' Copies this wall's data into W2 in groups chosen by the four flags. The S values and
    ''' BMSTL_Check are always copied; then coordinates, RES through its own CopyTo, node results,
    ''' pressures, springs and finally BL/BR follow. Errors in the results and pressures blocks are
    ''' shown in a message box and the copy continues; errors in the last block are ignored.
    ''' </summary>
    Public Sub CopyTo(ByRef W2 As WallResults, ByRef DoCopyResults As Boolean, ByRef DoCopyCoordinates As Boolean, ByRef DoCopyPressures As Boolean, ByRef DoCopySprings As Boolean)

        W2.RES.x = Me.RES.x

        W2.S = Me.S
        W2.Spass = Me.Spass
        W2.Sact = Me.Sact
        W2.BMSTL_Check = Me.BMSTL_Check

        If DoCopyCoordinates Then
            W2.RES.Top = Me.RES.Top
            W2.RES.x = Me.RES.x
            W2.RES.y = Me.RES.y
            W2.RES.L = Me.RES.L
            W2.iPass = Me.iPass
        End If


        ' RES copies its own data before the node loops below write into W2.RES.
        Me.RES.CopyTo(W2.RES, DoCopyResults, DoCopyCoordinates)

        Dim nStages As Integer

        If DoCopyResults Then

            Try

                ' Node and stage bounds come from this wall: Nd() is the last node index and
                ' iExc's upper bound the last stage.
                Dim n As Integer = Me.Nd
                nStages = Me.RES.iExc.GetUpperBound(0)
                '*******DO NOT ERASE/COMMENT*********

                Dim i, ist As Integer
                W2.Swater = Me.Swater
                ' W2's arrays are reallocated to match, which clears anything W2 held; the stage
                ' bound is passed first, then the node bound.
                W2.RedimWallResults(nStages, n)

                For i = 0 To n
                    W2.RES.EL(i) = Me.RES.EL(i)
                Next i

                For ist = 0 To nStages
                    W2.RES.iExc(ist) = Me.RES.iExc(ist)
                    W2.RES.iSUR(ist) = Me.RES.iSUR(ist)
                Next

                Dim st As Integer

                For i = 0 To n

                    W2.RES.MenvP(i) = Me.RES.MenvP(i)
                    W2.RES.MenvN(i) = Me.RES.MenvN(i)
                    W2.RES.Mcrack(i) = Me.RES.Mcrack(i)


                    For st = 0 To nStages

                        W2.RES.DoNotUseBaseWall(i, st) = Me.RES.DoNotUseBaseWall(i, st)

                        W2.RES.P(i, st) = Me.RES.P(i, st)
                        W2.RES.M(i, st) = Me.RES.M(i, st)


                        W2.RES.VI(i, st) = Me.RES.VI(i, st)
                        W2.RES.VJ(i, st) = Me.RES.VJ(i, st)


                        W2.dx(i, st) = Me.dx(i, st)
                        W2.dz(i, st) = Me.dz(i, st)

                        W2.an(i, st) = Me.an(i, st)
                        W2.EI(i, st) = Me.EI(i, st)


                        W2.WIL(i, st) = Me.WIL(i, st)
                        W2.WJL(i, st) = Me.WJL(i, st)

                        W2.WI(i, st) = Me.WI(i, st)
                        W2.WJ(i, st) = Me.WJ(i, st)

                        'ultimate
                        W2.RES.MultL(i, st) = Me.RES.MultL(i, st)
                        W2.RES.MultR(i, st) = Me.RES.MultR(i, st)
                        W2.RES.VultL(i, st) = Me.RES.VultL(i, st)
                        W2.RES.VultR(i, st) = Me.RES.VultR(i, st)

                        W2.EIeff(i, st) = Me.EIeff(i, st)


                    Next
                Next
                W2.RES.MmaxP = Me.RES.MmaxP
                W2.RES.MmaxN = Me.RES.MmaxN
                W2.RES.iMaxP = Me.RES.iMaxP
                W2.RES.iMaxN = Me.RES.iMaxN

            Catch ex As Exception
                MsgBox(ex.ToString, , "ERROR COPYING WALL RESULTS")
            End Try

        End If


        ' This block writes straight into W2's pressure arrays, so they must already be at least
        ' this wall's size, as the results block ensures when it runs; an out-of-range index is
        ' caught and shown.
        If DoCopyPressures Then

            nStages = Me.RES.iExc.GetUpperBound(0)

            Try
                Dim i, ist As Integer

                ' Poisson values are per node only; the others are per node and stage.
                For i = 0 To Me.Nd
                    W2.nPoissonI(i) = Me.nPoissonI(i)
                    W2.nPoissonJ(i) = Me.nPoissonJ(i)
                    For ist = 0 To nStages

                        W2.TpresI(i, ist) = Me.TpresI(i, ist)
                        W2.TpresJ(i, ist) = Me.TpresJ(i, ist)


                        W2.ArchPressI(i, ist) = Me.ArchPressI(i, ist)
                        W2.ArchPressJ(i, ist) = Me.ArchPressJ(i, ist)

                        W2.QpresI(i, ist) = Me.QpresI(i, ist)
                        W2.QpresJ(i, ist) = Me.QpresJ(i, ist)

                        W2.WpresL(i, ist) = Me.WpresL(i, ist)
                        W2.WpresR(i, ist) = Me.WpresR(i, ist)

                        W2.HTL(i, ist) = Me.HTL(i, ist)
                        W2.HTR(i, ist) = Me.HTR(i, ist)

                        W2.SvTL(i, ist) = Me.SvTL(i, ist)
                        W2.SvTR(i, ist) = Me.SvTR(i, ist)


                        W2.SvL(i, ist) = Me.SvL(i, ist)
                        W2.SvR(i, ist) = Me.SvR(i, ist)

                        W2.Wnet(i, ist) = Me.Wnet(i, ist)

                        W2.EQI(i, ist) = Me.EQI(i, ist)
                        W2.EQJ(i, ist) = Me.EQJ(i, ist)

                    Next
                Next
            Catch ex As Exception
                MsgBox(ex.ToString, , "ERROR COPYING WALL PRESSURES")
            End Try
        End If

        If DoCopySprings Then
            ' Preserve keeps W2's existing spring entries while matching this wall's node count;
            ' each entry is then resized to the stage count.
            ReDim Preserve W2.SpLI(Me.Nd), W2.SpLJ(Me.Nd), W2.SpRI(Me.Nd), W2.SpRJ(Me.Nd)

            nStages = Me.RES.iExc.GetUpperBound(0)
            '**[SOIL SPRINGGS]


            For i As Integer = 0 To Me.Nd
                Redim_SoilSpringStages(W2.SpLI(i), nStages)
                Redim_SoilSpringStages(W2.SpLJ(i), nStages)
                Redim_SoilSpringStages(W2.SpRI(i), nStages)
                Redim_SoilSpringStages(W2.SpRJ(i), nStages)

                For st As Integer = 0 To nStages
                    W2.SpLI(i).R(st) = Me.SpLI(i).R(st)
                    W2.SpLJ(i).R(st) = Me.SpLJ(i).R(st)
                    W2.SpRI(i).R(st) = Me.SpRI(i).R(st)
                    W2.SpRJ(i).R(st) = Me.SpRJ(i).R(st)
                    W2.SpLI(i).Sp(st) = Me.SpLI(i).Sp(st)
                    W2.SpLJ(i).Sp(st) = Me.SpLJ(i).Sp(st)
                    W2.SpRI(i).Sp(st) = Me.SpRI(i).Sp(st)
                    W2.SpRJ(i).Sp(st) = Me.SpRJ(i).Sp(st)

                    ' IsActive, Fr and c are copied as whole arrays by Array_Copy; these calls sit
                    ' inside the stage loop and so run once per stage.
                    Array_Copy(Me.SpLI(i).IsActive, W2.SpLI(i).IsActive, -1)
                    Array_Copy(Me.SpLJ(i).IsActive, W2.SpLJ(i).IsActive, -1)
                    Array_Copy(Me.SpRI(i).IsActive, W2.SpRI(i).IsActive, -1)
                    Array_Copy(Me.SpRJ(i).IsActive, W2.SpRJ(i).IsActive, -1)

                    Array_Copy(Me.SpLI(i).Fr, W2.SpLI(i).Fr, -1)
                    Array_Copy(Me.SpLJ(i).Fr, W2.SpLJ(i).Fr, -1)
                    Array_Copy(Me.SpRI(i).Fr, W2.SpRI(i).Fr, -1)
                    Array_Copy(Me.SpRJ(i).Fr, W2.SpRJ(i).Fr, -1)

                    Array_Copy(Me.SpLI(i).c, W2.SpLI(i).c, -1)
                    Array_Copy(Me.SpLJ(i).c, W2.SpLJ(i).c, -1)
                    Array_Copy(Me.SpRI(i).c, W2.SpRI(i).c, -1)
                    Array_Copy(Me.SpRJ(i).c, W2.SpRJ(i).c, -1)


                Next
            Next
        End If
        Dim g, j As Integer

        Try

            ' Without BL the method returns here, so RT_Istem is not copied either.
            If Me.BL Is Nothing Then Return
            j = Me.BL.GetUpperBound(0)
            '*******DO NOT ERASE/COMMENT*********
            nStages = Me.RES.iExc.GetUpperBound(0)
            ' BL and BR are reallocated to this wall's own bounds.
            ReDim W2.BL(j)

            For g = 0 To j
                W2.BL(g) = Me.BL(g)
            Next g
            Dim K As Integer = Me.BR.GetUpperBound(0)
            ReDim W2.BR(K)

            For i As Integer = 0 To K
                W2.BR(i) = Me.BR(i)

            Next i

            W2.RT_Istem = Me.RT_Istem

        Catch ex As Exception

        End Try


    End Sub


    Public Sub MultiplySoilReaction(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer, ByRef m As Double)

        If MySide <= 0 Then

            For i As Integer = i1 To i2 - 1
                SpLJ(i).R(MyN) *= m
            Next

            For i As Integer = i1 + 1 To i2
                SpLI(i).R(MyN) *= m

                If SpLI(i).R(MyN) > 1.0 Then i = i

            Next

            If i1 = 0 Then
                SpLI(i1).R(MyN) *= m
            End If

            ' i2 equal to Nd() means the range reaches the last node, whose J spring has no
            ' interval below it.
            If i2 = Me.Nd Then SpLJ(i2).R(MyN) *= m

        Else

            For i As Integer = i1 To i2 - 1
                SpRJ(i).R(MyN) *= m
            Next

            For i As Integer = i1 + 1 To i2
                SpRI(i).R(MyN) *= m
            Next

            If i1 = 0 Then SpRI(i1).R(MyN) *= m
            If i2 = Me.Nd Then SpRJ(i2).R(MyN) *= m

        End If


    End Sub

    Public Function ActiveLinearPressureThrust(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer) As Double

        ' MySide 0 or negative selects the left springs.
        If MySide <= 0 Then
            For i As Integer = i1 To i2 - 1
                ActiveLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs((SpLJ(i).Sa(MyN) * -If(SpLJ(i).IsActive(MyN), 1, 0)) + (SpLI(i + 1).Sa(MyN) * -If(SpLI(i + 1).IsActive(MyN), 1, 0)))
            Next
        Else
            For i As Integer = i1 To i2 - 1
                ActiveLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs(SpRJ(i).Sa(MyN) * -If(SpRJ(i).IsActive(MyN), 1, 0) + (SpRI(i + 1).Sa(MyN) * -If(SpRI(i + 1).IsActive(MyN), 1, 0)))
            Next
        End If


    End Function

    ''' <summary>
    ''' Same integration and IsActive masking as the Sa version, applied to the Sp values.
    ''' </summary>
    Public Function PassiveLinearPressureThrust(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer) As Double

        If MySide <= 0 Then
            For i As Integer = i1 To i2 - 1
                PassiveLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs((SpLJ(i).Sp(MyN) * -If(SpLJ(i).IsActive(MyN), 1, 0)) + SpLI(i + 1).Sp(MyN) * -If(SpLI(i + 1).IsActive(MyN), 1, 0))
            Next
        Else
            For i As Integer = i1 To i2 - 1
                PassiveLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs((SpRJ(i).Sp(MyN) * -If(SpRJ(i).IsActive(MyN), 1, 0)) + SpRI(i + 1).Sp(MyN) * -If(SpRI(i + 1).IsActive(MyN), 1, 0))
            Next
        End If


    End Function

    ''' <summary>
    ''' Same integration applied to the So values; CalculateTotalForceXY uses it for the left side.
    ''' </summary>
    Public Function AtRestLinearPressureThrust(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer) As Double

        If MySide <= 0 Then
            For i As Integer = i1 To i2 - 1
                AtRestLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs((SpLJ(i).So(MyN) * -If(SpLJ(i).IsActive(MyN), 1, 0)) + SpLI(i + 1).So(MyN) * -If(SpLI(i + 1).IsActive(MyN), 1, 0))
            Next
        Else
            For i As Integer = i1 To i2 - 1
                AtRestLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs((SpRJ(i).So(MyN) * -If(SpRJ(i).IsActive(MyN), 1, 0)) + SpRI(i + 1).So(MyN) * -If(SpRI(i + 1).IsActive(MyN), 1, 0))
            Next
        End If


    End Function


    ''' <summary>
    ''' Trapezoid integral of WpresL or WpresR; it has no I/J split and no activity mask, so one
    ''' node value serves both neighbouring intervals.
    ''' </summary>
    Public Function WaterLinearPressureThrust(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer) As Double

        If MySide <= 0 Then
            For i As Integer = i1 To i2 - 1
                WaterLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs(WpresL(i, MyN) + WpresL(i + 1, MyN))
            Next
        Else
            For i As Integer = i1 To i2 - 1
                WaterLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs(WpresR(i, MyN) + WpresR(i + 1, MyN))
            Next
        End If


    End Function

    ''' <summary>
    ''' Takes no side argument and pairs QpresJ of the upper node with QpresI of the lower node, the
    ''' same convention as the spring thrusts.
    ''' </summary>
    Public Function SurchargeLinearPressureThrust(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer) As Double

        For i As Integer = i1 To i2 - 1  'for each interval
            SurchargeLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs(QpresJ(i, MyN) + QpresI(i + 1, MyN))
        Next

    End Function

    ''' <summary>
    ''' Integrates EQI plus EQIw at both ends of each interval; the J arrays are not read.
    ''' </summary>
    Public Function EarthquakeLinearPressureThrust(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer) As Double

        For i As Integer = i1 To i2 - 1  'for each interval
            EarthquakeLinearPressureThrust += (RES.EL(i) - RES.EL(i + 1)) * 0.5 * Math.Abs(EQI(i, MyN) + EQIw(i, MyN) + EQI(i + 1, MyN) + EQIw(i + 1, MyN))
        Next

    End Function

    ''' <summary>
    ''' Height-weighted average of E over the intervals in i1 to i2 whose upper-node J spring is
    ''' active for stage MyN, with each soil found through that spring's SoilIndex. E.g. active
    ''' intervals of height 1 with E 20000 and height 2 with E 50000 give 120000 / 3 = 40000.
    ''' ExposedH receives the summed active height; with none active both it and the result are 0.
    ''' </summary>
    Public Function AverageEval(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer, ByRef MySL As List(Of Soil), ByRef ExposedH As Double) As Double

        Dim H As Double

        If MySide <= 0 Then
            For i As Integer = i1 To i2 - 1
                ' Only the J spring of the upper node decides whether an interval counts.
                If SpLJ(i).IsActive(MyN) Then
                    AverageEval += (RES.EL(i) - RES.EL(i + 1)) * MySL(SpLJ(i).SoilIndex(MyN)).E
                    H += (RES.EL(i) - RES.EL(i + 1))
                End If
            Next
        Else
            For i As Integer = i1 To i2 - 1
                If SpRJ(i).IsActive(MyN) Then
                    AverageEval += (RES.EL(i) - RES.EL(i + 1)) * MySL(SpRJ(i).SoilIndex(MyN)).E
                    H += (RES.EL(i) - RES.EL(i + 1))
                End If
            Next
        End If

        If H > 0 Then
            AverageEval *= 1 / H
        End If

        ExposedH = H


    End Function

    ''' <summary>
    ''' Like AverageEval but weights E × rEur; its loop includes i2 itself and reads RES.EL(i2 + 1),
    ''' so i2 must be below the last node index. No height is returned.
    ''' </summary>
    Public Function AverageEur(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer, ByRef MySL As List(Of Soil)) As Double

        Dim H As Double

        If MySide <= 0 Then
            For i As Integer = i1 To i2
                If SpLJ(i).IsActive(MyN) Then
                    AverageEur += (RES.EL(i) - RES.EL(i + 1)) * MySL(SpLJ(i).SoilIndex(MyN)).E * MySL(SpLJ(i).SoilIndex(MyN)).rEur
                    H += (RES.EL(i) - RES.EL(i + 1))
                End If
            Next

        Else

            For i As Integer = i1 To i2
                If SpRJ(i).IsActive(MyN) Then
                    AverageEur += (RES.EL(i) - RES.EL(i + 1)) * MySL(SpRJ(i).SoilIndex(MyN)).E * MySL(SpRJ(i).SoilIndex(MyN)).rEur
                    H += (RES.EL(i) - RES.EL(i + 1))
                End If
            Next
        End If


        If H > 0 Then
            AverageEur *= 1 / H
        End If


    End Function
    Public Sub Smooth_SPLI_l(ByRef MyN As Integer, Optional I1 As Integer = -1, Optional I2 As Integer = -1, Optional RemoveextremeValues As Boolean = False, Optional errorparameter As Double = 1)

        ' SmoothingBoolean is a field of the object, so its value is visible to other members; it
        ' is False when this method returns.
        SmoothingBoolean = True

        Dim FoundTop As Integer = -1
        Dim FoundEnd As Integer = 0
        Dim averageSpl As Double = 0.0#
        Dim errorAverage As Boolean = False

        If I1 = -1 And I2 = -1 Then
            For i As Integer = 0 To SpLI.Length - 1

                ' FoundEnd tracks the last positive node; non-positive nodes between the first and
                ' last positive ones stay in range but add nothing to the sum.
                If FoundTop = -1 And SpLI(i).Sa(MyN) > 0.0 Then
                    FoundTop = i
                    averageSpl = averageSpl + SpLI(i).Sa(MyN)
                ElseIf FoundTop > -1 And SpLI(i).Sa(MyN) > 0.0 Then
                    FoundEnd = i
                    averageSpl = averageSpl + SpLI(i).Sa(MyN)

                End If
            Next
        Else
            ' With explicit bounds every node from I1 to I2 is summed, including non-positive
            ' ones.
            For i As Integer = I1 To I2
                averageSpl = averageSpl + SpLI(i).Sa(MyN)
            Next
            FoundTop = I1
            FoundEnd = I2
        End If
        ' The sum is divided by FoundEnd - FoundTop; e.g. a sum of 50 over nodes 3 to 7 gives
        ' 12.5.
        averageSpl = averageSpl / (FoundEnd - FoundTop)

        If RemoveextremeValues Then
            For j As Integer = FoundTop + 1 To FoundEnd - 1
                If j > 0 Then
                    ' A node is clipped when it exceeds the previous node by more than average ×
                    ' errorparameter, and is then set to average × errorparameter. E.g. average
                    ' 12.5, factor 1 and previous 5: a value of 30 exceeds 17.5 and becomes 12.5.
                    If SpLI(j).Sa(MyN) > averageSpl * errorparameter + SpLI(j - 1).Sa(MyN) Then
                        errorAverage = True
                        Do Until errorAverage = False
                            If SpLI(j).Sa(MyN) > averageSpl * errorparameter + SpLI(j - 1).Sa(MyN) Then
                                SpLI(j).Sa(MyN) = averageSpl * errorparameter
                            Else
                                errorAverage = False
                            End If
                        Loop
                        ' The J spring takes the clipped value so both entries at the node agree.
                        SpLJ(j).Sa(MyN) = SpLI(j).Sa(MyN)
                    End If
                End If
            Next
        End If

' Each pass starts with a spike check; the flag set here decides whether another pass follows the
' smoothing below.
block:  SmoothingBoolean = False
        For i As Integer = FoundTop + 2 To FoundEnd - 2
            If i > 1 Then
                ' A spike is a node that differs from each neighbour by more than twice the
                ' difference between the two neighbours; e.g. 10, 40, 12 qualifies because 30 and
                ' 28 both exceed 4.
                If ((Math.Abs(SpLI(i).Sa(MyN) - SpLI(i - 1).Sa(MyN)) > Math.Abs(SpLI(i + 1).Sa(MyN) - SpLI(i - 1).Sa(MyN)) * 2) And (Math.Abs(SpLI(i).Sa(MyN) - SpLI(i + 1).Sa(MyN)) > Math.Abs(SpLI(i + 1).Sa(MyN) - SpLI(i - 1).Sa(MyN)) * 2)) Then
                    SmoothingBoolean = True
                End If
            End If
        Next
        ' Every interior node from index 2 on is smoothed with its neighbours; the windows
        ' overlap, so each step sees neighbour values already changed earlier in the same pass.
        For i As Integer = FoundTop + 1 To FoundEnd - 1
            If i > 1 Then
                Dim sm As List(Of Double)
                ' ExponentialSmoothing keeps the outer two values and replaces only the middle
                ' one.
                sm = ExponentialSmoothing(SpLI(i - 1).Sa(MyN), SpLI(i).Sa(MyN), SpLI(i + 1).Sa(MyN))
                SpLI(i - 1).Sa(MyN) = sm(0)
                SpLI(i).Sa(MyN) = sm(1)
                SpLI(i + 1).Sa(MyN) = sm(2)
                SpLJ(i).Sa(MyN) = SpLI(i).Sa(MyN)
                SpLJ(i - 1).Sa(MyN) = SpLI(i - 1).Sa(MyN)
                SpLJ(i + 1).Sa(MyN) = SpLI(i + 1).Sa(MyN)

            End If
        Next
        ' Another pass runs whenever the check at the start of this pass found a spike.
        If SmoothingBoolean Then GoTo block

    End Sub
    Public Sub Smooth_SPRI_R(ByRef MyN As Integer, Optional I1 As Integer = -1, Optional I2 As Integer = -1, Optional RemoveextremeValues As Boolean = False, Optional errorparameter As Double = 1)


        SmoothingBoolean = True

        Dim FoundTop As Integer = -1
        Dim FoundEnd As Integer = 0
        Dim averageSpl As Double = 0.0#
        Dim errorAverage As Boolean = False

        If I1 = -1 And I2 = -1 Then
            For i As Integer = 0 To SpRI.Length - 1

                If FoundTop = -1 And SpRI(i).Sa(MyN) > 0.0 Then
                    FoundTop = i
                    averageSpl = averageSpl + SpRI(i).Sa(MyN)
                ElseIf FoundTop > -1 And SpRI(i).Sa(MyN) > 0.0 Then
                    FoundEnd = i
                    averageSpl = averageSpl + SpRI(i).Sa(MyN)

                End If
            Next
        Else
            For i As Integer = I1 To I2
                averageSpl = averageSpl + SpRI(i).Sa(MyN)
            Next
            FoundTop = I1
            FoundEnd = I2
        End If
        averageSpl = averageSpl / (FoundEnd - FoundTop)

        If RemoveextremeValues Then
            For j As Integer = FoundTop + 1 To FoundEnd - 1
                If j > 0 Then
                    If SpRI(j).Sa(MyN) > averageSpl * errorparameter + SpRI(j - 1).Sa(MyN) Then
                        errorAverage = True
                        Do Until errorAverage = False
                            If SpRI(j).Sa(MyN) > averageSpl * errorparameter + SpRI(j - 1).Sa(MyN) Then
                                SpRI(j).Sa(MyN) = averageSpl * errorparameter
                            Else
                                errorAverage = False
                            End If
                        Loop
                        SpRJ(j).Sa(MyN) = SpRI(j).Sa(MyN)
                    End If
                End If
            Next
        End If

block:  SmoothingBoolean = False

        For i As Integer = FoundTop + 2 To FoundEnd - 2
            If i > 1 Then
                If ((Math.Abs(SpRI(i).Sa(MyN) - SpRI(i - 1).Sa(MyN)) > Math.Abs(SpRI(i + 1).Sa(MyN) - SpRI(i - 1).Sa(MyN)) * 2) And (Math.Abs(SpRI(i).Sa(MyN) - SpRI(i + 1).Sa(MyN)) > Math.Abs(SpRI(i + 1).Sa(MyN) - SpRI(i - 1).Sa(MyN)) * 2)) Then
                    SmoothingBoolean = True
                End If
            End If
        Next

        For i As Integer = FoundTop + 1 To FoundEnd - 1
            If i > 1 Then
                Dim sm As List(Of Double)
                sm = ExponentialSmoothing(SpRI(i - 1).Sa(MyN), SpRI(i).Sa(MyN), SpRI(i + 1).Sa(MyN))
                SpRI(i - 1).Sa(MyN) = sm(0)
                SpRI(i).Sa(MyN) = sm(1)
                SpRI(i + 1).Sa(MyN) = sm(2)
                SpRJ(i).Sa(MyN) = SpRI(i).Sa(MyN)
                SpRJ(i - 1).Sa(MyN) = SpRI(i - 1).Sa(MyN)
                SpRJ(i + 1).Sa(MyN) = SpRI(i + 1).Sa(MyN)

            End If
        Next
        If SmoothingBoolean Then GoTo block


    End Sub
    ''' <summary>
    ''' Same procedure as Smooth_SPLI_l applied to the Sp values of the left springs.
    ''' </summary>
    Public Sub Smooth_SPLI_l_pass(ByRef MyN As Integer, Optional I1 As Integer = -1, Optional I2 As Integer = -1, Optional RemoveextremeValues As Boolean = False, Optional errorparameter As Double = 1)

        SmoothingBoolean = True

        Dim FoundTop As Integer = -1
        Dim FoundEnd As Integer = 0
        Dim averageSpl As Double = 0.0#
        Dim errorAverage As Boolean = False

        If I1 = -1 And I2 = -1 Then
            For i As Integer = 0 To SpLI.Length - 1

                If FoundTop = -1 And SpLI(i).Sp(MyN) > 0.0 Then
                    FoundTop = i
                    averageSpl = averageSpl + SpLI(i).Sp(MyN)
                ElseIf FoundTop > -1 And SpLI(i).Sp(MyN) > 0.0 Then
                    FoundEnd = i
                    averageSpl = averageSpl + SpLI(i).Sp(MyN)

                End If
            Next
        Else
            For i As Integer = I1 To I2
                averageSpl = averageSpl + SpLI(i).Sp(MyN)
            Next
            FoundTop = I1
            FoundEnd = I2
        End If
        averageSpl = averageSpl / (FoundEnd - FoundTop)

        If RemoveextremeValues Then
            For j As Integer = FoundTop + 1 To FoundEnd - 1
                If j > 0 Then
                    If SpLI(j).Sp(MyN) > averageSpl * errorparameter + SpLI(j - 1).Sp(MyN) Then
                        errorAverage = True
                        Do Until errorAverage = False
                            If SpLI(j).Sp(MyN) > averageSpl * errorparameter + SpLI(j - 1).Sp(MyN) Then
                                SpLI(j).Sp(MyN) = averageSpl * errorparameter
                            Else
                                errorAverage = False
                            End If
                        Loop
                        SpLJ(j).Sp(MyN) = SpLI(j).Sp(MyN)
                    End If
                End If
            Next
        End If

block:  SmoothingBoolean = False

        For i As Integer = FoundTop + 2 To FoundEnd - 2
            If i > 1 Then
                If ((Math.Abs(SpLI(i).Sp(MyN) - SpLI(i - 1).Sp(MyN)) > Math.Abs(SpLI(i + 1).Sp(MyN) - SpLI(i - 1).Sp(MyN)) * 2) And (Math.Abs(SpLI(i).Sp(MyN) - SpLI(i + 1).Sp(MyN)) > Math.Abs(SpLI(i + 1).Sp(MyN) - SpLI(i - 1).Sp(MyN)) * 2)) Then
                    SmoothingBoolean = True
                End If

            End If
        Next
        For i As Integer = FoundTop + 1 To FoundEnd - 1
            If i > 1 Then
                Dim sm As List(Of Double)
                sm = ExponentialSmoothing(SpLI(i - 1).Sp(MyN), SpLI(i).Sp(MyN), SpLI(i + 1).Sp(MyN))
                SpLI(i - 1).Sp(MyN) = sm(0)
                SpLI(i).Sp(MyN) = sm(1)
                SpLI(i + 1).Sp(MyN) = sm(2)
                SpLJ(i).Sp(MyN) = SpLI(i).Sp(MyN)
                SpLJ(i - 1).Sp(MyN) = SpLI(i - 1).Sp(MyN)
                SpLJ(i + 1).Sp(MyN) = SpLI(i + 1).Sp(MyN)

            End If
        Next
        If SmoothingBoolean Then GoTo block
    End Sub
    ''' <summary>
    ''' Same procedure as Smooth_SPLI_l applied to the Sp values of the right springs.
    ''' </summary>
    Public Sub Smooth_SPRI_R_pass(ByRef MyN As Integer, Optional I1 As Integer = -1, Optional I2 As Integer = -1, Optional RemoveextremeValues As Boolean = False, Optional errorparameter As Double = 1)

        SmoothingBoolean = True

        Dim FoundTop As Integer = -1
        Dim FoundEnd As Integer = 0
        Dim averageSpl As Double = 0.0#
        Dim errorAverage As Boolean = False

        If I1 = -1 And I2 = -1 Then
            For i As Integer = 0 To SpRI.Length - 1

                If FoundTop = -1 And SpRI(i).Sp(MyN) > 0.0 Then
                    FoundTop = i
                    averageSpl = averageSpl + SpRI(i).Sp(MyN)
                ElseIf FoundTop > -1 And SpRI(i).Sp(MyN) > 0.0 Then
                    FoundEnd = i
                    averageSpl = averageSpl + SpRI(i).Sp(MyN)

                End If
            Next
        Else
            For i As Integer = I1 To I2
                averageSpl = averageSpl + SpRI(i).Sp(MyN)
            Next
            FoundTop = I1
            FoundEnd = I2
        End If
        averageSpl = averageSpl / (FoundEnd - FoundTop)

        If RemoveextremeValues Then
            For j As Integer = FoundTop + 1 To FoundEnd - 1
                If j > 0 Then
                    If SpRI(j).Sp(MyN) > averageSpl * errorparameter + SpRI(j - 1).Sp(MyN) Then
                        errorAverage = True
                        Do Until errorAverage = False
                            If SpRI(j).Sp(MyN) > averageSpl * errorparameter + SpRI(j - 1).Sp(MyN) Then
                                SpRI(j).Sp(MyN) = averageSpl * errorparameter
                            Else
                                errorAverage = False
                            End If
                        Loop
                        SpRJ(j).Sp(MyN) = SpRI(j).Sp(MyN)
                    End If
                End If
            Next
        End If

block:  SmoothingBoolean = False

        For i As Integer = FoundTop + 2 To FoundEnd - 2
            If i > 1 Then

                If ((Math.Abs(SpRI(i).Sp(MyN) - SpRI(i - 1).Sp(MyN)) > Math.Abs(SpRI(i + 1).Sp(MyN) - SpRI(i - 1).Sp(MyN)) * 2) And (Math.Abs(SpRI(i).Sp(MyN) - SpRI(i + 1).Sp(MyN)) > Math.Abs(SpRI(i + 1).Sp(MyN) - SpRI(i - 1).Sp(MyN)) * 2)) Then
                    SmoothingBoolean = True
                End If
            End If
        Next
        For i As Integer = FoundTop + 1 To FoundEnd - 1
            If i > 1 Then
                Dim sm As List(Of Double)
                sm = ExponentialSmoothing(SpRI(i - 1).Sp(MyN), SpRI(i).Sp(MyN), SpRI(i + 1).Sp(MyN))
                SpRI(i - 1).Sp(MyN) = sm(0)
                SpRI(i).Sp(MyN) = sm(1)
                SpRI(i + 1).Sp(MyN) = sm(2)
                SpRJ(i).Sp(MyN) = SpRI(i).Sp(MyN)
                SpRJ(i - 1).Sp(MyN) = SpRI(i - 1).Sp(MyN)
                SpRJ(i + 1).Sp(MyN) = SpRI(i + 1).Sp(MyN)

            End If
        Next
        If SmoothingBoolean Then GoTo block


    End Sub
    ''' <summary>
    ''' Three-point rule that replaces the middle value with the plain mean of its neighbours; e.g.
    ''' 10, 40, 20 gives 10, 15, 20.
    ''' </summary>
    Public Function SmoothingDiference2(ByRef Sp1 As Double, ByRef Sp2 As Double, ByRef Sp3 As Double)
        Dim sm As New List(Of Double) From {Sp1, (Sp1 + Sp3) / 2, Sp3}

        Return sm
    End Function
    ''' <summary>
    ''' Returns the outer two values unchanged and a middle value built only from them, weighted 0.7
    ''' toward the larger neighbour and 0.3 toward the smaller, or 0.5 each when equal; Sp2 itself
    ''' is discarded. E.g. 10, 40, 20 gives 10, 17, 20.
    ''' </summary>
    Public Function ExponentialSmoothing(ByRef Sp1 As Double, ByRef Sp2 As Double, ByRef Sp3 As Double)
        Dim sm As New List(Of Double)
        sm.Add(Sp1)
        If Sp1 > Sp3 Then
            sm.Add(Sp1 * 0.7 + Sp3 * 0.3)
        ElseIf Sp1 < Sp3 Then
            sm.Add(Sp1 * 0.3 + Sp3 * 0.7)
        Else
            sm.Add(Sp1 * 0.5 + Sp3 * 0.5)
        End If
        sm.Add(Sp3)

        Return sm
    End Function
    ''' <summary>
    ''' Cosine of the angle between RES.xAxisRAD and the reference angle, both in radians: 1 when
    ''' aligned, -1 when opposite.
    ''' </summary>
    Public Function GlobalAxisXdirection(ByRef AngREFrad As Double) As Double

        Return Math.Cos(Me.RES.xAxisRAD - AngREFrad)
    End Function

    ''' <summary>
    ''' Reduces that cosine to its sign; e.g. an axis at 0 against a reference of π gives -1, and
    ''' only an exactly zero cosine returns 0.
    ''' </summary>
    Public Function DrawScaleSimple(ByRef AngREFrad As Double) As Double

        Dim dirX As Double = GlobalAxisXdirection(AngREFrad)

        If dirX > 0 Then

            Return 1

        ElseIf dirX < 0 Then

            Return -1

        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Trapezoid integral of the left wave and flood line loads over every interval of RES.EL for
    ''' stage MyN; the right-side arrays are not read.
    ''' </summary>
    Public Function WaveAndFloodForcesLineLoad(ByRef MyN As Integer) As Double

        'DO NOT CHANGE
        '*******************
        For i As Integer = 0 To Me.RES.EL.GetUpperBound(0) - 1  'for each interval

            WaveAndFloodForcesLineLoad += 0.5 * (uWaveL(i, MyN) + uWaveL(i + 1, MyN)) * (Me.RES.EL(i) - Me.RES.EL(i + 1))
            WaveAndFloodForcesLineLoad += 0.5 * (uFlowL(i, MyN) + uFlowL(i + 1, MyN)) * (Me.RES.EL(i) - Me.RES.EL(i + 1))

        Next

    End Function
    ''' <summary>
    ''' Returns the RES.EL level of the resultant of the combined left wave and flood loads, taking
    ''' moments about the last node U with the same rectangle-plus-triangle split as
    ''' ForceAndLocation. E.g. RES.EL 10, 8 with loads 0 and 20 give force 20 and moment 13.33 about
    ''' 8, hence 8.67.
    ''' </summary>
    Public Function WaveFloodForceMomentCenter(ByRef MyN As Integer) As Double
        Dim WxDL, WxDM As Double
        Dim iU As Integer = Me.RES.EL.GetUpperBound(0)
        Dim U As Double = Me.RES.EL(iU)
        WaveFloodForceMomentCenter = U
        Dim U1, U2 As Double
        For i As Integer = 0 To Me.RES.EL.GetUpperBound(0) - 1

            U1 = uWaveL(i, MyN) + uFlowL(i, MyN)
            U2 = (uWaveL(i + 1, MyN) + uFlowL(i + 1, MyN))
            WxDL += (0.5 * (U1 + U2) * (Me.RES.EL(i) - Me.RES.EL(i + 1)))  '  force [N/m]*m = k.m : Unit for force and U
            WxDM += U1 * (Me.RES.EL(i) - Me.RES.EL(i + 1)) * (0.5 * (Me.RES.EL(i) - Me.RES.EL(i + 1)) + Me.RES.EL(i + 1) - U) + (0.5 * (U2 - U1) * (Me.RES.EL(i) - Me.RES.EL(i + 1)) * (((Me.RES.EL(i) - Me.RES.EL(i + 1)) / 3) + Me.RES.EL(i + 1) - U))
        Next
        ' If either the force or the moment is exactly zero the result stays at U.
        If WxDL <> 0 And WxDM <> 0 Then
            WaveFloodForceMomentCenter = WxDM / WxDL
            WaveFloodForceMomentCenter += U
        End If

    End Function

    'Returns a the total stress that acts a wall node (i) either on the i or on the j side
    Public Function TotalStressAtNode(ByRef i As Integer, ByRef MyN As Integer, ByVal IsInode As Boolean, ByVal IncludeWaveB As Boolean, ByVal SOIL_PRESSURE_TYPE As Integer) As Double

        'DO NOT CHANGE
        '*******************

        If IncludeWaveB = True Then
            TotalStressAtNode += uWaveL(i, MyN) + uFlowL(i, MyN)
        End If

        If IsInode = True Then

            TotalStressAtNode += EQI(i, MyN) + EQIw(i, MyN) + QpresI(i, MyN)
            ' SOIL_PRESSURE_TYPE -1 adds no spring term, 1 adds So and any other value adds Sa,
            ' always from the left springs.
            Select Case SOIL_PRESSURE_TYPE
                Case -1
                Case 1 : TotalStressAtNode += SpLI(i).So(MyN)
                Case Else : TotalStressAtNode += SpLI(i).Sa(MyN)
            End Select


        Else

            TotalStressAtNode += EQJ(i, MyN) + EQJw(i, MyN) + QpresJ(i, MyN)

            Select Case SOIL_PRESSURE_TYPE
                Case -1
                Case 1 : TotalStressAtNode += SpLJ(i).So(MyN)
                Case Else : TotalStressAtNode += SpLJ(i).Sa(MyN)
            End Select

        End If


        TotalStressAtNode += WpresL(i, MyN)


    End Function

    ''' <summary>
    ''' Returns the RES.EL level of the resultant of TotalStressAtNode over the whole wall for stage
    ''' MyN, taking moments about the last node U. When the summed force or moment is zero the
    ''' result is U itself.
    ''' </summary>
    Public Function TotalForceMomentCenter(ByRef MyN As Integer, ByVal IncludeWaveB As Boolean, ByVal SOIL_PRESSURE_TYPE As Integer) As Double
        'DO NOT CHANGE
        '*******************
        'ATTENTION: SceneUNITS must be set
        'MOMENT CENTER CALCULATION
        'return result is given in base units
        'THE RESULT IS OFF "YES" SCENE UNITS
        Dim FxDL, FxDM As Double
        Dim iU As Integer = Me.RES.EL.GetUpperBound(0)
        Dim U As Double = Me.RES.EL(iU)
        TotalForceMomentCenter = U
        Dim U1, U2 As Double
        For i As Integer = 0 To Me.RES.EL.GetUpperBound(0) - 1


            U1 = TotalStressAtNode(i, MyN, False, IncludeWaveB, SOIL_PRESSURE_TYPE)
            U2 = TotalStressAtNode(i + 1, MyN, True, IncludeWaveB, SOIL_PRESSURE_TYPE)

            FxDL += 0.5 * (U1 + U2) * (Me.RES.EL(i) - Me.RES.EL(i + 1))
            ' Rectangle of U1 at half the interval height plus triangle of U2 - U1 at a third of
            ' the height above the lower node, both measured from U.
            FxDM += U1 * (Me.RES.EL(i) - Me.RES.EL(i + 1)) * (0.5 * (Me.RES.EL(i) - Me.RES.EL(i + 1)) + Me.RES.EL(i + 1) - U) + 0.5 * (U2 - U1) * (Me.RES.EL(i) - Me.RES.EL(i + 1)) * (((Me.RES.EL(i) - Me.RES.EL(i + 1)) / 3) + Me.RES.EL(i + 1) - U)


            'FOR THE ABOVE FORMULA THERE IS NO NEED TO SET THE UNITS
            'SINCE IN THE MOMENT CENTER CALCULATION DOSEN'T AFFECT IN ANY WAY
            'THE RESULT SO IT SHOULD BE ALLWAYS DEALT AS

        Next

        If FxDL <> 0 And FxDM <> 0 Then

            TotalForceMomentCenter = FxDM / FxDL

            TotalForceMomentCenter += U

        End If
    End Function
    ''' <summary>
    ''' Sums the left-side So thrust, left water, surcharge, earthquake and wave and flood line
    ''' loads over all nodes, multiplies each by S, and returns the total as X and Y components
    ''' along RES.xAxisRAD. E.g. a total of 100 with xAxisRAD 0 gives X 100 and Y 0.
    ''' </summary>
    Public Function CalculateTotalForceXY(ByRef MyN As Integer, ByVal TYPE_SOIL_PRESSURE As Integer) As NODE


        ' A missing RES.EL gives an empty NODE(False) rather than Nothing.
        If RES.EL Is Nothing Then Return New NODE(False)

        Dim f, F_active, f_rest, f_water, f_surch, f_earthq, f_overton, f_WaveFlood, CX, Sy As Double


        ' Each thrust spans node 0 to the last node; the spring and water terms use the left side.
        F_active = AtRestLinearPressureThrust(MyN, 0, RES.EL.GetUpperBound(0), -1) * S
        f_water = WaterLinearPressureThrust(MyN, 0, RES.EL.GetUpperBound(0), -1) * S
        f_surch = SurchargeLinearPressureThrust(MyN, 0, RES.EL.GetUpperBound(0)) * S
        f_earthq = EarthquakeLinearPressureThrust(MyN, 0, RES.EL.GetUpperBound(0)) * S
        f_WaveFlood = WaveAndFloodForcesLineLoad(MyN) * S


        f = F_active + (f_water + f_surch + f_earthq + f_WaveFlood)

        ' A total of zero or less returns Nothing, so callers must check before reading X or Y.
        If f <= 0.0 Then Return Nothing

        CX = Math.Cos(RES.xAxisRAD)

        Sy = Math.Sin(RES.xAxisRAD)

        Return New NODE(False) With {.X = f * CX, .Y = f * Sy}


    End Function
    ''' <summary>
    ''' Scans column MyN of RES.P over all nodes. Both extremes start at 0, so PmaxST is never
    ''' negative and PminST never positive; with values 5 and 12 the minimum stays 0.
    ''' </summary>
    Public Sub SetMaxMinAxialForces(ByRef MyN As Integer)

        RES.PmaxST(MyN) = 0
        RES.PminST(MyN) = 0
        For i As Integer = 0 To RES.EL.GetUpperBound(0)
            RES.PmaxST(MyN) = Math.Max(RES.P(i, MyN), RES.PmaxST(MyN))
            RES.PminST(MyN) = Math.Min(RES.P(i, MyN), RES.PminST(MyN))
        Next


    End Sub


End Class

End Module
