Imports HelixPile.Mod_Math

Partial Module MOD_Helical


    Partial Public Class Helical_Pile

        ''' <summary>
        ''' The code is trimmed and upper-cased first, so " bod " matches "BOD". sequence2Code must
        ''' not be Nothing, because Trim is called on it.
        ''' </summary>
        Public Shared Function GetDriveSequence2Constant(ByVal sequence2Code As String) As Integer
            Dim myCode As String = sequence2Code.Trim.ToUpper

            ' "UNK" and an empty or blank code both give 0. Any code not listed gives -1, so
            ' callers can tell unknown from unrecognised.
            Select Case myCode
                Case Is = "UNK", Is = ""
                    Return 0
                Case Is = "BOD"
                    Return 1
                Case Is = "BOD2"
                    Return 2
                Case Is = "BOR1"
                    Return 3
                Case Is = "BOR2"
                    Return 4
                Case Is = "BOR3"
                    Return 5
                Case Is = "BOR4"
                    Return 6
                Case Is = "BOR5"
                    Return 7
                Case Is = "BOR6"
                    Return 8
                Case Is = "EOD"
                    Return 9
                Case Is = "EOR1"
                    Return 10
                Case Is = "EOR2"
                    Return 11
                Case Is = "EOR3"
                    Return 12
                Case Is = "EOR4"
                    Return 13

            End Select
            ' Reached for any code not listed above.
            Return -1
        End Function

        ''' <summary>
        '''  Returns the industry standard code associated with pile tip treatment
        ''' </summary>
        ''' <param name="tipTreatmentType">Installation Tip Treatment code. Corresponds to constants: PIL_INSTALLATION_TIP_XXX</param>
        ''' <returns></returns>
        ''' <remarks>Industry standards imply the presence of the following codes:
        '''  SH (screw ahead)
        '''  SPC (spade closed )
        '''  SPO (spade open)
        '''  T (toe)
        ''' </remarks>
        Public Shared Function GetPileTipTreatmentCode(ByVal tipTreatmentType As Integer) As String
            ' Values with no Case here, including the family-specific unknown constants, fall back
            ' to the "TU" code.
            Select Case tipTreatmentType
                Case PIL_INSTALLATION_TIP_UNKNOWN 'Unknown
                    Return PileTipTreatmentCode_T_UNK  'TU
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_DOWN_SINGLE 'Screw ahead, downward, single
                    Return PileTipTreatmentCode_SH_DS 'SHDS
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PARALLEL_TO_PIPE 'Screw ahead, with helix, gusset + helix bottom parallel to pipe
                    Return PileTipTreatmentCode_SH_HPP 'SHHPP
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PERPENDICULAR_TO_PIPE 'Screw ahead, with helix, gusset + helix bottom perpendicular to pipe
                    Return PileTipTreatmentCode_SH_HPT 'SHHPT
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_NONE 'Screw ahead, none
                    Return PileTipTreatmentCode_SH_NONE 'SHN
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_OTHER 'Screw ahead, other
                    Return PileTipTreatmentCode_SH_OTHER 'SHO
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_PERPENDICULAR 'spade closed perpendicular to pipe axis
                    Return PileTipTreatmentCode_SPC_CP 'SPCCP
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_DOWNWARD 'Spade closed, top, downward
                    Return PileTipTreatmentCode_SPC_CTDT 'SPCCTDT
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_PARALLEL 'spade closed top parallel to pipe axis
                    Return PileTipTreatmentCode_SPC_CTTP 'SPCCTTP
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_RADIAL 'spade closed top radial
                    Return PileTipTreatmentCode_SPC_CTTR 'SPCCTTR
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_NONE 'Spade closed, none
                    Return PileTipTreatmentCode_SPC_NONE 'SPCN
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_OTHER 'Spade closed, other
                    Return PileTipTreatmentCode_SPC_OTHER 'SPCO
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_RADIAL_CENTER 'Spade closed, radial, center
                    Return PileTipTreatmentCode_SPC_RC 'SPCRC
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_IN 'spade open bottom closure plate facing in
                    Return PileTipTreatmentCode_SPO_CSI 'SPOCSI
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_OUT 'spade open bottom closure plate facing out
                    Return PileTipTreatmentCode_SPO_CSO 'SPOCSO
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_UNKNOWN 'Spade open, closure unknown
                    Return PileTipTreatmentCode_SPO_CSU 'SPOCSU
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_NONE 'Spade open, none
                    Return PileTipTreatmentCode_SPO_NONE 'SPON
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_OTHER 'Spade open, other
                    Return PileTipTreatmentCode_SPO_OTHER 'SPOO
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_TWO_PLATES_WELDED 'spade open with two plates welded together and bottom spade parallel to pipe axis
                    Return PileTipTreatmentCode_SPO_TWB 'SPXWB
                Case PIL_INSTALLATION_TIP_TOE_NONE 'Toe, none
                    Return PileTipTreatmentCode_T_NONE 'TN
                Case PIL_INSTALLATION_TIP_TOE_OTHER 'Toe, other
                    Return PileTipTreatmentCode_T_OTHER 'TO
                Case PIL_INSTALLATION_TIP_TOE_PLATE_BODY 'Toe, plate on plate body
                    Return PileTipTreatmentCode_T_PB 'TPB
                Case PIL_INSTALLATION_TIP_TOE_PLATE_PIPE 'Toe, plate bottom end of pipe
                    Return PileTipTreatmentCode_T_PP 'TPP
                Case Else
                    Return PileTipTreatmentCode_T_UNK
            End Select

        End Function

        ''' <summary>
        '''  Returns the textual description associated with Pile Tip Treatment
        ''' </summary>
        ''' <param name="tipTreatmentType">Internal code for tip treatment type Corrsponds to constants PIL_INSTALLATION_TIP_XXX</param>
        ''' <returns></returns>
        ''' <remarks>Use language independent strings</remarks>
        Public Shared Function GetPileTipTreatmentDescription(ByVal tipTreatmentType As Integer) As String
            ' The generic none and other cases return the plain words "None" and "Other", so the
            ' description alone does not show which tip family was meant.
            Select Case tipTreatmentType
                Case PIL_INSTALLATION_TIP_UNKNOWN 'Unknown
                    Return "Unknown"  'TU
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_DOWN_SINGLE 'Screw ahead, downward, single
                    Return PileTipTreatmentDesc_SH_DS 'SHDS
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PARALLEL_TO_PIPE 'Screw ahead, with helix, gusset + helix bottom parallel to pipe
                    Return PileTipTreatmentDesc_SH_HPP 'SHHPP
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PERPENDICULAR_TO_PIPE 'Screw ahead, with helix, gusset + helix bottom perpendicular to pipe
                    Return PileTipTreatmentDesc_SH_HPT 'SHHPT
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_NONE 'Screw ahead, none
                    Return "None" 'SHN
                Case PIL_INSTALLATION_TIP_SCREW_AHEAD_OTHER 'Screw ahead, other
                    Return "Other" 'SHO
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_PERPENDICULAR 'spade closed perpendicular to pipe axis
                    Return PileTipTreatmentDesc_SPC_CP 'SPCCP
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_DOWNWARD 'Spade closed, top, downward
                    Return PileTipTreatmentDesc_SPC_CTDT 'SPCCTDT
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_PARALLEL 'spade closed top parallel to pipe axis
                    Return PileTipTreatmentDesc_SPC_CTTP ' SPCCTTP
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_RADIAL 'spade closed top radial
                    Return PileTipTreatmentDesc_SPC_CTTR 'SPCCTTR
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_NONE 'Spade closed, none
                    Return "None" 'SPCN
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_OTHER 'Spade closed, other
                    Return "Other" 'SPCO
                Case PIL_INSTALLATION_TIP_SPADE_CLOSED_RADIAL_CENTER 'Spade closed, radial, center
                    Return PileTipTreatmentDesc_SPC_RC 'SPCRC
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_IN 'spade open bottom closure plate facing in
                    Return PileTipTreatmentDesc_SPO_CSI 'SPOCSI
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_OUT 'spade open bottom closure plate facing out
                    Return PileTipTreatmentDesc_SPO_CSO 'SPOCSO
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_UNKNOWN 'Spade open, closure unknown
                    Return PileTipTreatmentDesc_SPO_CSU 'SPOCSU
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_NONE 'Spade open, none
                    Return "None" 'SPON
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_OTHER 'Spade open, other
                    Return "Other" 'SPOO
                Case PIL_INSTALLATION_TIP_SPADE_OPEN_TWO_PLATES_WELDED 'spade open with two plates welded together and bottom spade parallel to pipe axis
                    Return PileTipTreatmentDesc_SPO_TWB 'SPXWB
                Case PIL_INSTALLATION_TIP_TOE_NONE 'Toe, none
                    Return "None" 'TN
                Case PIL_INSTALLATION_TIP_TOE_OTHER 'Toe, other
                    Return "Other" 'TO
                Case PIL_INSTALLATION_TIP_TOE_PLATE_BODY 'Toe, plate on plate body
                    Return PileTipTreatmentDesc_T_PB 'TPB
                Case PIL_INSTALLATION_TIP_TOE_PLATE_PIPE 'Toe, plate bottom end of pipe
                    Return PileTipTreatmentDesc_T_PP 'TPP
                ' Values with no Case here return "Unknown", the same text as
                ' PIL_INSTALLATION_TIP_UNKNOWN.
                Case Else
                    Return "Unknown"
            End Select

        End Function

        ''' <summary>
        '''  Returns the appropriate constant given a pile tip treatment code.
        ''' </summary>
        ''' <param name="code">Industry standard code.</param>
        ''' <returns>Returns one of the constants: PIL_INSTALLATION_TIP_XXX
        ''' </returns>
        Public Shared Function GetPileTipTreatmentFromCode(ByVal code As String) As Integer

            ' Nothing gives -1, while any unrecognised string falls to Case Else below.
            If code Is Nothing Then Return -1

            ' Only surrounding spaces are removed, and the case of the code is not changed before
            ' matching.
            Select Case code.Trim
                Case PileTipTreatmentCode_SH_DS   'Downward Single -> Screw Ahead, Single Helix
                    Return PIL_INSTALLATION_TIP_SCREW_AHEAD_DOWN_SINGLE  '= 1
                Case PileTipTreatmentCode_SH_HPP  '"SHHPP"   Helix Parallel Pipe -> Screw Ahead, Helix Parallel to Pipe
                    Return PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PARALLEL_TO_PIPE '= 2
                Case PileTipTreatmentCode_SH_HPT '"SHHPT"   Helix Perpendicular to Pipe -> Screw Ahead, Helix Perpendicular to Pipe
                    Return PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PERPENDICULAR_TO_PIPE '= 3
                Case PileTipTreatmentCode_SH_NONE '"SHN"   -> Screw Ahead, None
                    Return PIL_INSTALLATION_TIP_SCREW_AHEAD_NONE '= 4
                Case PileTipTreatmentCode_SH_OTHER '"SHO"   -> Screw Ahead, Other
                    Return PIL_INSTALLATION_TIP_SCREW_AHEAD_OTHER '= 5
                ' The family-specific unknown codes map to their own unknown constants, separately
                ' from the "TU" code.
                Case PileTipTreatmentCode_SH_UNK '"SHU"   -> Screw Ahead, Unknown
                    Return PIL_INSTALLATION_TIP_SCREW_AHEAD_UNKNOWN '= 0

                Case PileTipTreatmentCode_SPC_CP  '"SPCCP"   Perpendicular -> Spade Closed perndicular, gusset perpendicular to pipe axis
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_PERPENDICULAR '= 6
                Case PileTipTreatmentCode_SPC_CTDT  '"SPCCTDT"   Closed Top Downward -> Spade Closed Top Downward End
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_DOWNWARD '= 7
                Case PileTipTreatmentCode_SPC_CTTP  '"SPCCTTP"  Closed Top Towards Pipe-> Spade Closed Top Parallel to Pipe
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_PARALLEL '= 8
                Case PileTipTreatmentCode_SPC_CTTR  '"SPCCTTR"   Closed Top Towards Radial -> Spade Closed Top Radial
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_RADIAL '= 9
                Case PileTipTreatmentCode_SPC_NONE  '"SPCN"   -> Spade Closed None
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_NONE '=10
                Case PileTipTreatmentCode_SPC_OTHER  '"SPCO"   -> Spade Closed Other
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_OTHER '= 11
                Case PileTipTreatmentCode_SPC_RC  '"SPCRC"   Radial Center -> Spade closed radial center
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_RADIAL_CENTER '= 12
                Case PileTipTreatmentCode_SPC_UNK  '"SPCU"   -> Spade Closed Unknown
                    Return PIL_INSTALLATION_TIP_SPADE_CLOSED_UNKNOWN  '= 0;

                Case PileTipTreatmentCode_SPO_CSI '"SPOCSI"   Closure Spade Interior -> Spade open closure spade facing interior
                    Return PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_IN '= 13
                Case PileTipTreatmentCode_SPO_CSO  '"SPOCSO"   Closure Spade Outside -> Spade Open Closure Spade Exterior
                    Return PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_OUT '= 14
                Case PileTipTreatmentCode_SPO_CSU  '"SPOCSU"   Closure Spade Unknown -> Spade Open Unknown Closure
                    Return PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_UNKNOWN  '= 15
                Case PileTipTreatmentCode_SPO_NONE '"SPON"   -> Spade Open None
                    Return PIL_INSTALLATION_TIP_SPADE_OPEN_NONE '= 16
                Case PileTipTreatmentCode_SPO_OTHER  '"SPOO"   -> Spade Open Other
                    Return PIL_INSTALLATION_TIP_SPADE_OPEN_OTHER '= 17
                Case PileTipTreatmentCode_SPO_TWB '"SPXWB"   Plate Welded Parallel to Pipe at Bottom -> Spade open with two plates and bottom spade plate parallel with pipe axis
                    Return PIL_INSTALLATION_TIP_SPADE_OPEN_TWO_PLATES_WELDED '= 18
                Case PileTipTreatmentCode_SPO_UNK '"SPOU" -> Spade Open Unknown
                    Return PIL_INSTALLATION_TIP_SPADE_OPEN_UNKNOWN '= 0;

                Case PileTipTreatmentCode_T_NONE  '"TN"   -> Toe None
                    Return PIL_INSTALLATION_TIP_TOE_NONE '= 19
                Case PileTipTreatmentCode_T_OTHER '"TO"   -> Toe Other
                    Return PIL_INSTALLATION_TIP_TOE_OTHER  ' = 20
                Case PileTipTreatmentCode_T_PB  '"TPB"   Plate on Body -> Toe plate on plate body
                    Return PIL_INSTALLATION_TIP_TOE_PLATE_BODY  '= 21
                Case PileTipTreatmentCode_T_PP  '"TPP"  Plate At Pipe Bottom->Toe bottom of pile with plate
                    Return PIL_INSTALLATION_TIP_TOE_PLATE_PIPE  '= 22
                Case PileTipTreatmentCode_T_UNK  '"TU"   -> Toe Unknown
                    Return PIL_INSTALLATION_TIP_UNKNOWN '= 0

                ' Unrecognised codes resolve to the general unknown constant, not to an error
                ' value.
                Case Else
                    Return PIL_INSTALLATION_TIP_UNKNOWN '= 0
            End Select

        End Function

        ''' <summary>
        '''  Returns the appropriate description associated with Pile Type
        ''' </summary>
        ''' <param name="code">Industry standard name</param>
        ''' <returns></returns>
        Public Shared Function GetPileTipTreatmentDescriptionFromCode(ByVal code As String) As String
            ' An empty or unrecognised code resolves to the unknown constant and so gives
            ' "Unknown".
            Return GetPileTipTreatmentDescription(GetPileTipTreatmentFromCode(code))
        End Function

        ''' <summary>
        ''' MyPileTypeDD is only read. Zero and any value outside 1 to 8 give "Not defined".
        ''' </summary>
        Public Shared Function GetDrilledInDescription(ByRef MyPileTypeDD As Integer) As String
            Select Case MyPileTypeDD
                Case 0
                    Return "Not defined"
                Case 1
                    Return "Atlas"
                Case 2
                    Return "De Waal"
                Case 3
                    Return "Fundex"
                Case 4
                    Return "Franki"
                Case 5
                    Return "Gewi"
                Case 6
                    Return "Prefab"
                Case 7
                    Return "Olivier"
                Case 8
                    Return "Omega"
                Case Else
                    Return "Not defined"
            End Select
        End Function
    End Class


    ''' <summary>
    '''   Holds a single plate set data. I.E. multipliers (bearing/elastic/yield) for deisturbance
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PlateDisturbanceFactors

        ''' <summary>
        '''   Multiplier for bearing
        ''' </summary>
        ''' <remarks></remarks>
        Public m As Double()
        ''' <summary>
        '''   Multiplier to be used for elastic regions
        ''' </summary>
        ''' <remarks></remarks>
        Public mEL As Double()
        ''' <summary>
        '''   Multiplier for capacity to be used for tension regions
        ''' </summary>
        ''' <remarks></remarks>
        Public mTension As Double()

        ''' <summary>
        '''   Multiplier for capacity to be used for tension regions when elastic
        ''' </summary>
        ''' <remarks></remarks>
        Public mEL_Tension As Double()


        ''' <summary>
        ''' A new instance always starts with the four-plate defaults from SetDefault.
        ''' </summary>
        Public Sub New()
            SetDefault()
        End Sub

        ''' <summary>
        ''' Four entries, one per plate index starting at 0. Factors fall with index, and the
        ''' tension defaults are below the bearing defaults at every index. All four arrays must
        ''' stay the same length for WriteToXML and the lookups.
        ''' </summary>
        Public Sub SetDefault()
            ReDim m(4 - 1)
            m(0) = 1
            m(1) = 0.8
            m(2) = 0.7
            m(3) = 0.6

            ReDim Me.mEL(4 - 1)
            Me.mEL(0) = 1
            Me.mEL(1) = 0.8
            Me.mEL(2) = 0.7
            Me.mEL(3) = 0.6


            ReDim mTension(4 - 1)
            mTension(0) = 0.8
            mTension(1) = 0.7
            mTension(2) = 0.6
            mTension(3) = 0.5
            ReDim mEL_Tension(4 - 1)
            mEL_Tension(0) = 0.8
            mEL_Tension(1) = 0.7
            mEL_Tension(2) = 0.6
            mEL_Tension(3) = 0.5

        End Sub
        ''' <summary>
        '''   Return multiplier for bearing when in BEARING limit
        ''' </summary>
        ''' <param name="iPL">Plate index</param>
        Public Function Return_Installation_Distrurbance(ByRef iPL As Integer)
            ' The plate index is clamped into the array, so plates beyond the last entry reuse the
            ' last factor. With the defaults, iPL = 6 gives m(3) = 0.6 and iPL = -2 gives m(0) =
            ' 1. A Nothing array gives 1.
            Dim mDist As Double = 1
            Dim xMax As Integer
            If Not m Is Nothing Then
                xMax = Math.Min(m.GetUpperBound(0), iPL)
                xMax = Math.Max(xMax, 0)
                mDist = m(xMax)
            End If
            Return mDist
        End Function

        ''' <summary>
        '''   Return multiplier for bearing when in ELASTIC limit
        ''' </summary>
        ''' <param name="iPL">Plat index</param>
        Public Function Return_Installation_Distrurbance_EL(ByRef iPL As Integer)

            ' The index is clamped the same way as the bearing lookup. A Nothing mEL gives 1.
            Dim mDist As Double = 1
            Dim xMax As Integer
            If Not Me.mEL Is Nothing Then
                xMax = Math.Min(Me.mEL.GetUpperBound(0), iPL)
                xMax = Math.Max(xMax, 0)
                mDist = Me.mEL(xMax)
            End If
            Return mDist

        End Function
        ''' <summary>
        '''  Return multiplier for capacity when in TENSION limit
        ''' </summary>
        ''' <param name="iPL">Plate index</param>
        Public Function Return_Installation_Distrurbance_Tension(ByRef iPL As Integer)

            ' A Nothing mTension throws here. Otherwise the index is clamped the same way as in
            ' Return_Installation_Distrurbance.
            Dim myTK As Double = 1
            Dim xMax As Integer
            If Not m Is Nothing Then
                xMax = Math.Min(mTension.GetUpperBound(0), iPL)
                xMax = Math.Max(xMax, 0)
                myTK = mTension(xMax)
            End If
            Return myTK

        End Function

        ''' <summary>
        '''   Return multiplier for capacity when in ELASTIC-TENSION limit
        ''' </summary>
        ''' <param name="iPL">Plate index</param>
        Public Function Return_Installation_Distrurbance_EL_Tension(ByRef iPL As Integer)

            ' A Nothing mEL_Tension throws here. Otherwise the index is clamped the same way as in
            ' Return_Installation_Distrurbance.
            Dim myTK As Double = 1
            Dim xMax As Integer
            If Not Me.mEL Is Nothing Then
                xMax = Math.Min(mEL_Tension.GetUpperBound(0), iPL)
                xMax = Math.Max(xMax, 0)
                myTK = mEL_Tension(xMax)
            End If
            Return myTK

        End Function

        Public Function Return_String_Bearing() As String

            ' The factors are joined with "/". The defaults give "1/0.8/0.7/0.6", using the
            ' current culture's decimal separator.
            Dim myvalue As String
            If m Is Nothing Then
                myvalue = "1"
            Else
                myvalue = m(0)
                If m.GetUpperBound(0) > 0 Then
                    For i As Integer = 1 To m.GetUpperBound(0)
                        myvalue = myvalue & "/" & m(i)
                    Next
                End If

            End If
            Return myvalue

        End Function
        Public Function Return_String_Elastic() As String

            ' The elastic factors are joined with "/" like Return_String_Bearing. A Nothing mEL
            ' gives "1".
            Dim myvalue As String
            If Me.mEL Is Nothing Then
                myvalue = "1"
            Else
                myvalue = Me.mEL(0)
                If m.GetUpperBound(0) > 0 Then
                    For i As Integer = 1 To Me.mEL.GetUpperBound(0)
                        myvalue = myvalue & "/" & Me.mEL(i)
                    Next
                End If

            End If
            Return myvalue

        End Function

        ''' <summary>
        '''   Save
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="ID">Disturbance Factor REGION ID</param>
        ''' <remarks></remarks>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)

            ' The ID attribute names the region. ReadFromXML takes a node and does not read this
            ' attribute.
            x.WriteStartElement("DisturbanceFactors")
            x.WriteAttributeString("ID", ID)
            ' MyN is the upper bound of m, and -1 when m is Nothing. ReadFromXML ReDims to exactly
            ' this value, so the sizes match when the file is read back.
            Dim MyN As Integer = -1
            If Not Me.m Is Nothing Then MyN = Me.m.GetUpperBound(0)
            x.WriteElementString("Points", MyN)
            If MyN >= 0 Then
                x.WriteStartElement("PointData")
                x.WriteAttributeString("ID", MyN)
                ' mEL, mTension and mEL_Tension are indexed with the bound of m. All four arrays
                ' must be at least as long as m.
                For i As Integer = 0 To MyN
                    x.WriteStartElement("DisturbanceFactor")
                    x.WriteAttributeString("ID", i)
                    ' Doubles are written through implicit string conversion, which uses the
                    ' current culture's decimal separator. ReadFromXML converts them back the same
                    ' way.
                    x.WriteElementString("m", Me.m(i))
                    x.WriteElementString("mEL", Me.mEL(i))
                    x.WriteElementString("mTension", Me.mTension(i))
                    x.WriteElementString("mEL_Tension", Me.mEL_Tension(i))
                    x.WriteEndElement()
                Next
                x.WriteEndElement()
            End If

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Each "PointData" child must carry an "ID" attribute, and that ID must lie within the
        ''' bounds set by a "Points" element read earlier, or the assignments below throw. Numbers
        ''' are converted from text with the current culture.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As System.Xml.XmlNode)

            Dim I0 As Integer
            Dim iPL As Integer
            Dim bTensionLoaded As Boolean = False
            For Each xNode As System.Xml.XmlNode In XL.ChildNodes
                Select Case xNode.LocalName
                    Case Is = "Points"
                        ' Points holds the upper bound, not the count. A value of 3 gives four
                        ' entries, indexes 0 to 3. A negative value clears all four arrays.
                        I0 = xNode.InnerText
                        If I0 >= 0 Then
                            ReDim m(I0)
                            ReDim Me.mEL(I0)
                            ReDim mTension(I0)
                            ReDim mEL_Tension(I0)
                        Else
                            m = Nothing
                            Me.mEL = Nothing
                            mTension = Nothing
                            mEL_Tension = Nothing
                        End If
                    Case Is = "PointData"
                        For Each xNode2 As System.Xml.XmlNode In xNode
                            iPL = xNode2.Attributes("ID").InnerText
                            Select Case xNode2.LocalName
                                Case Is = "DisturbanceFactor"
                                    For Each xNode3 As Xml.XmlNode In xNode2.ChildNodes
                                        Select Case xNode3.LocalName
                                            Case Is = "m"
                                                Me.m(iPL) = xNode3.InnerText
                                            Case Is = "mEL"
                                                Me.mEL(iPL) = xNode3.InnerText
                                            Case Is = "mTension"
                                                mTension(iPL) = xNode3.InnerText
                                                bTensionLoaded = True
                                            Case Is = "mEL_Tension"
                                                mEL_Tension(iPL) = xNode3.InnerText
                                        End Select
                                    Next
                            End Select
                        Next

                End Select
            Next

            ' When no mTension element was read, the tension arrays are passed to Array_Copy with
            ' m and mEL. Otherwise they would keep the zeros left by ReDim above.
            If Not bTensionLoaded Then

                If Not Me.m Is Nothing Then
                    Array_Copy(m, mTension, -1.0)
                    Array_Copy(Me.mEL, mEL_Tension, -1.0)
                End If
            End If


        End Sub

    End Class

    Partial Public Class TorqueFactorProfile
        ''' <summary>
        ''' Name or ID of this profile
        ''' </summary>
        Public Name As String
        Public DIAM As Double()
        Public FACTOR As Double()

        ''' <summary>
        ''' When false factors are not allowed beyond the larger diameter limit provided
        ''' </summary>
        Public AcceptBeyondLimits As Boolean


        ''' <summary>
        ''' Industry standard AC358-2007
        ''' </summary>
        Public Const PROFILE_AC358 As Integer = 0

        Public Sub New()

        End Sub

        ''' <summary>
        ''' T is replaced by a new two-element array: index 0 is the AC358 profile and index 1 is
        ''' the large diameter profile. Any profiles passed in are discarded.
        ''' </summary>
        Public Sub SetDefault(ByRef T() As TorqueFactorProfile, ByRef MyI As MODprojectInfo.ProjectInformation)
            ReDim T(1)
            T(0) = New TorqueFactorProfile
            T(0).SetDefaultAC358()
            T(1) = New TorqueFactorProfile
            T(1).SetDefaultUserLargeDiameter()

            ' The defaults are written in the units of UnitConvert(0). Unit systems 0 and 1 keep
            ' them unchanged. For higher systems the convertor maps from entry 0 to entry
            ' UnitSystem - 1, so UnitSystem 3 uses UnitConvert(2).
            If MyI.UnitSystem > 1 Then
                Dim U As ModMain.UnitConversion = DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyI.UnitSystem - 1))
                T(0).ModifyUnits(U, True)
                T(1).ModifyUnits(U, True)
            End If
        End Sub

        ''' <summary>
        ''' Builds a profile as required by code AC358-2007
        ''' </summary>
        ''' <remarks>Square Shaft: Diameter of the shaft (Metric: 35.0 mm standard for 3 1/2 inch). 
        ''' Round Shaft: 1.75" (make factor at 1-3/4" equal to that applied at 3")
        ''' </remarks>
        Public Sub SetDefaultAC358()
            ' DIAM rises with index and FACTOR never rises. Entries 0 and 1.75 both carry 10.0.
            Name = "AC358-2007"
            ReDim DIAM(5 - 1)
            ReDim FACTOR(5 - 1)
            DIAM(0) = 0.0 : FACTOR(0) = 10.0
            DIAM(1) = 1.75 : FACTOR(1) = 10.0
            DIAM(2) = 2.875 : FACTOR(2) = 9.0 'According to the AC 358 code the diameter shall be 3 inch
            DIAM(3) = 3.0 : FACTOR(3) = 8.0
            DIAM(4) = 3.5 : FACTOR(4) = 7.0
            AcceptBeyondLimits = False
        End Sub
        ''' <summary>
        ''' The first five pairs match SetDefaultAC358, and the table continues to a diameter of 8.0
        ''' with a factor of 3.0.
        ''' </summary>
        Public Sub SetDefaultUserLargeDiameter()
            Name = "User large diameter"
            ReDim DIAM(8 - 1)
            ReDim FACTOR(8 - 1)
            DIAM(0) = 0.0 : FACTOR(0) = 10.0
            DIAM(1) = 1.75 : FACTOR(1) = 10.0
            DIAM(2) = 2.875 : FACTOR(2) = 9.0 'According to the AC 358 code the diameter shall be 3 inch
            DIAM(3) = 3.0 : FACTOR(3) = 8.0
            DIAM(4) = 3.5 : FACTOR(4) = 7.0
            DIAM(5) = 4.5 : FACTOR(5) = 5.0
            DIAM(6) = 6.0 : FACTOR(6) = 4.0
            DIAM(7) = 8.0 : FACTOR(7) = 3.0
            AcceptBeyondLimits = False
        End Sub

        ''' <summary>
        ''' DIAM is scaled by U.Dx and FACTOR is divided by U.L. Each call compounds on the current
        ''' values, so a profile must be converted only once per change of unit system.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            If DIAM Is Nothing Then Return
            Dim i As Integer
            ' FACTOR is indexed with the bound of DIAM, so it must be at least as long as DIAM. A
            ' Nothing FACTOR with a non-empty DIAM throws.
            Dim N As Integer = DIAM.GetUpperBound(0)
            For i = 0 To N
                DIAM(i) *= U.Dx
                FACTOR(i) *= 1.0 / U.L
            Next
            ' Rounding happens after scaling, to U.rDx digits for diameters and U.rL digits for
            ' factors.
            If DoRound Then
                For i = 0 To N
                    DIAM(i) = Math.Round(DIAM(i), U.rDx)
                    FACTOR(i) = Math.Round(FACTOR(i), U.rL)
                Next
            End If
        End Sub

    End Class

End Module
