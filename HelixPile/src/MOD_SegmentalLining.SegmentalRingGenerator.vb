' Holds the joint data and the helpers that build a default tunnel ring from segments, inside the
' segmental-lining module. SegmentalJoint reads its dimensions from XML child elements, reports
' how far a segment must be extended or shortened at the joint, and rescales its lengths with a
' unit factor. The generator builds one main segment and, when the preferred angle leaves a
' remainder, a key segment and two counter segments whose tapers balance the key's extra arc. It
' then writes the tag of the last joint in the section onto both sides of every segment. A final
' routine finds the generated segments by category and shape and builds a start ring template from
' their tags, scaling its length by the project's conversion factor.
Partial Module MOD_SegmentalLining

    Partial Public Class SegmentalJoint
        Public Name As String
        ''' <summary>
        ''' Key used by ReturnIndexFromTag and ReturnFromTag, and copied into each ring's left and
        ''' right joint tags by GenerateSegmentalRingsAndJoints.
        ''' </summary>
        Public TAG As String
        ''' <summary>
        ''' Selects the offset formula: 0 gives no offset, 1 and 2 share the same formulas, and any
        ''' other value also gives zero.
        ''' </summary>
        Public TYPE As Integer
        Public Joint_L As Double
        Public Internal_hr As Double
        Public Internal_t As Double
        Public Internal_slant As Double
        Public Internal_Chamfer As Double
        Public Internal_ChamferT As Double
        Public External_hr As Double
        Public External_t As Double
        Public External_slantOut As Double
        ''' <summary>
        ''' Chooses the outer-offset formula: True adds every external height term, False adds only
        ''' the inner slant and External_hr.
        ''' </summary>
        Public External_JointIsInternal As Boolean
        Public External_slantIn As Double
        Public External_hst As Double
        Public External_tOUT As Double
        Public External_HasSmallInsertStart As Boolean
        Public External_hInsert As Double
        Public External_tInsert As Double
        Public External_HasChamfer As Boolean
        Public External_Chamfer As Double
        Public rConvex As Double
        ''' <summary>
        ''' Each child node is matched by its LocalName, and the match is case-sensitive. The
        ''' element is "Tag" while the field is TAG, and "NAME" fills Name. Unrecognised elements
        ''' are skipped, and any field with no element keeps its current value, so the same object
        ''' can be filled from several lists.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each xNod As Xml.XmlNode In wn
                Dim LM As String = xNod.LocalName
                Select Case LM
                    Case "NAME"
                        Name = xNod.InnerText
                    Case "TYPE"
                        ' CType on a string throws InvalidCastException when the text cannot be
                        ' parsed, which stops reading partway through the list.
                        TYPE = CType(xNod.InnerText, Integer)
                    Case "Joint_L"
                        Joint_L = CType(xNod.InnerText, Double)
                    Case "Tag"
                        TAG = xNod.InnerText
                    Case "Internal_hr"
                        Internal_hr = CType(xNod.InnerText, Double)
                    Case "Internal_t"
                        Internal_t = CType(xNod.InnerText, Double)
                    Case "Internal_slant"
                        Internal_slant = CType(xNod.InnerText, Double)
                    Case "Internal_Chamfer"
                        Internal_Chamfer = CType(xNod.InnerText, Double)
                    Case "Internal_ChamferT"
                        Internal_ChamferT = CType(xNod.InnerText, Double)
                    Case "InternalJointType"
                        ' InternalJointType is read here and later selects the
                        ' ReturnInternalOffset formula; it is not a field declared in this part of
                        ' the class.
                        InternalJointType = CType(xNod.InnerText, Integer)
                    Case "External_hr"
                        External_hr = CType(xNod.InnerText, Double)
                    Case "External_t"
                        External_t = CType(xNod.InnerText, Double)
                    Case "External_slantOut"
                        External_slantOut = CType(xNod.InnerText, Double)
                    Case "External_JointIsInternal"
                        External_JointIsInternal = CType(xNod.InnerText, Boolean)
                    Case "External_slantIn"
                        External_slantIn = CType(xNod.InnerText, Double)
                    Case "External_hst"
                        External_hst = CType(xNod.InnerText, Double)
                    Case "External_tOUT"
                        External_tOUT = CType(xNod.InnerText, Double)
                    Case "External_HasSmallInsertStart"
                        External_HasSmallInsertStart = CType(xNod.InnerText, Boolean)
                    Case "External_hInsert"
                        External_hInsert = CType(xNod.InnerText, Double)
                    Case "External_tInsert"
                        External_tInsert = CType(xNod.InnerText, Double)
                    Case "External_HasChamfer"
                        External_HasChamfer = CType(xNod.InnerText, Boolean)
                    Case "External_Chamfer"
                        External_Chamfer = CType(xNod.InnerText, Double)
                    Case "rConvex"
                        rConvex = CType(xNod.InnerText, Double)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns the index of the item in the list that has a tag identical to that provided.
        ''' </summary>
        ''' <param name="L">The reference list to search.</param>
        ''' <param name="TAG_TO_MATCH">The tag to search for.</param>
        ''' <returns>The index of the element with the specified tag or -1 if no match can be found.</returns>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of SegmentalJoint), ByRef TAG_TO_MATCH As String) As Integer
            ' A missing or empty list gives -1 rather than throwing, so callers must check for -1
            ' before indexing.
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            Dim i As Integer = -1
            ' The counter is advanced before the comparison so that it equals the zero-based
            ' position of l1. With duplicate tags, the first match wins.
            For Each l1 As SegmentalJoint In L
                i = i + 1
                If l1.TAG = TAG_TO_MATCH Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Returns a joint with a tag identical to that provided.
        ''' </summary>
        ''' <param name="L">The reference list to search.</param>
        ''' <param name="TAG_TO_MATCH">The tag to search for.</param>
        ''' <returns>The Joint with the specified tag or Nothing if no match can be found.</returns>
        Public Shared Function ReturnFromTag(ByRef L As List(Of SegmentalJoint), ByRef TAG_TO_MATCH As String) As SegmentalJoint
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each l1 As SegmentalJoint In L
                ' Returns the first joint whose tag matches, so if tags are duplicated, later
                ' joints with the same tag are never returned.
                If l1.TAG = TAG_TO_MATCH Then Return l1
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the vertical distance that should be added to a segment to account for this joint.
        ''' </summary>
        Public Function ReturnOuterOffset() As Double
            ' Any TYPE other than 1 or 2 adds nothing to the segment.
            Select Case TYPE
                Case 0
                    Return 0.0#
                Case 1, 2
                    If External_JointIsInternal = True Then
                        ' Example: slantOut 2, slantIn 3, hr 5, hst 1, hInsert 4, tInsert 1 gives
                        ' 2+3+5+1+4+1 = 16.
                        Return Me.External_slantOut + Me.External_slantIn + Me.External_hr + Me.External_hst + Me.External_hInsert + Me.External_tInsert
                    Else
                        ' With the same values this branch gives only slantIn + hr = 3 + 5 = 8.
                        Return Me.External_slantIn + Me.External_hr
                    End If
                Case Else
                    Return 0.0#
            End Select
        End Function

        ''' <summary>
        ''' Returns the vertical distance that should be subtracted from a prev segment to account for this joint.
        ''' </summary>
        Public Function ReturnInternalOffset() As Double
            Select Case TYPE
                Case 0
                    Return 0.0#
                Case 1, 2
                    ' Type 1 adds the chamfer on top of type 0. For example, hr 5, slant 2 and
                    ' Chamfer 1 give 7 for type 0 and 8 for type 1.
                    Select Case InternalJointType
                        Case 0
                            Return Internal_hr + Internal_slant
                        Case 1
                            Return Internal_hr + Internal_slant + Internal_Chamfer
                    End Select
                Case Else
                    Return 0.0#
            End Select
            ' Reached only when InternalJointType is neither 0 nor 1; Nothing converted to Double
            ' is 0.
            Return Nothing
        End Function

        ''' <summary>
        ''' Every length field is multiplied by U.D before rounding, so rounding applies to the
        ''' converted value. For example, Joint_L = 2 with U.D = 25.4 becomes 50.8, then is rounded
        ''' to U.rD decimals. TYPE and the Boolean flags are left unchanged, and calling this twice
        ''' scales the lengths twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            Me.Joint_L *= U.D
            Me.Internal_hr *= U.D
            Me.Internal_t *= U.D
            Me.Internal_slant *= U.D
            Me.Internal_Chamfer *= U.D
            Me.Internal_ChamferT *= U.D
            Me.External_hr *= U.D
            Me.External_t *= U.D
            Me.External_slantOut *= U.D
            Me.External_slantIn *= U.D
            Me.External_hst *= U.D
            Me.External_tOUT *= U.D
            Me.External_hInsert *= U.D
            Me.External_tInsert *= U.D
            Me.External_Chamfer *= U.D
            Me.rConvex *= U.D
            If DoRound = True Then
                Me.Joint_L = Math.Round(Me.Joint_L, U.rD)
                Me.Internal_hr = Math.Round(Me.Internal_hr, U.rD)
                Me.Internal_t = Math.Round(Me.Internal_t, U.rD)
                Me.Internal_slant = Math.Round(Me.Internal_slant, U.rD)
                Me.Internal_Chamfer = Math.Round(Me.Internal_Chamfer, U.rD)
                Me.Internal_ChamferT = Math.Round(Me.Internal_ChamferT, U.rD)
                Me.External_hr = Math.Round(Me.External_hr, U.rD)
                Me.External_t = Math.Round(Me.External_t, U.rD)
                Me.External_slantOut = Math.Round(Me.External_slantOut, U.rD)
                Me.External_slantIn = Math.Round(Me.External_slantIn, U.rD)
                Me.External_hst = Math.Round(Me.External_hst, U.rD)
                Me.External_tOUT = Math.Round(Me.External_tOUT, U.rD)
                Me.External_hInsert = Math.Round(Me.External_hInsert, U.rD)
                Me.External_tInsert = Math.Round(Me.External_tInsert, U.rD)
                Me.External_Chamfer = Math.Round(Me.External_Chamfer, U.rD)
                Me.rConvex = Math.Round(Me.rConvex, U.rD)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A helper class that can be used to assist with segmental ring generation.
    ''' </summary>
    Partial Public Class SegmentalRingGenerator

        ''' <summary>
        ''' Creates a list of segmental rings based on the provided tunnel crosssection information.
        ''' </summary>
        ''' <param name="s">The tunnel cross-section data.</param>
        ''' <param name="ArrangementOption">The segmental lining arrangement option.</param>
        ''' <param name="D">The diameter of the tunnel.</param>
        ''' <returns>A list of segmental rings.</returns>
        Public Shared Function GenerateSegmentalRingsAndJoints(ByRef s As TunnelSegmentSectionHolder, ArrangementOption As Integer, ByRef D As Double, ByRef t As Double, ByRef MyI As ProjectInformation, Optional ByRef angPreffered As Double = 67.5, Optional Ldx As Double = -1) As List(Of SegmentalLining)
            ' Changes the caller's section: a section with no joints receives a default flat
            ' joint, which then becomes the joint used below.
            If s.JOINTS.Count = 0 Then
                Dim j As SegmentalJoint = GenerateDefaultFlatJoint(MyI)
                s.JOINTS.Add(j)
            End If

            ' Options other than 0 give Nothing. In that case no tags are set, but a default joint
            ' added above stays in s.JOINTS.
            Dim SG As List(Of SegmentalLining) = GenerateSegmentalRings(ArrangementOption, D, t, MyI, angPreffered, Ldx)
            If SG IsNot Nothing Then
                ' Only the last joint in the list is used. Both faces of every segment get its
                ' tag, whatever other joints the section holds.
                Dim j As SegmentalJoint = s.JOINTS(s.JOINTS.Count - 1)
                For Each sgi As SegmentalLining In SG
                    sgi.TAG_JOINT_LEFT = j.TAG
                    sgi.TAG_JOINT_RIGHT = j.TAG
                Next
            End If
            Return SG
        End Function

        ''' <summary>
        ''' Creates a list of segmental rings.
        ''' </summary>
        ''' <param name="ArrangementOption">The segmental lining arrangement option.</param>
        ''' <param name="D">The diameter of the tunnel.</param>
        Public Shared Function GenerateSegmentalRings(ArrangementOption As Integer, ByRef D As Double, ByRef t As Double, ByRef MyI As ProjectInformation, Optional ByRef angPreffered As Double = 67.5, Optional Ldx As Double = -1) As List(Of SegmentalLining)
            Select Case ArrangementOption
                Case 0
                    Return GenerateSegmentalRingsRectTyp(D, t, MyI, angPreffered, Ldx)
                ' Option 1 has no body and falls through to Return Nothing, like any unlisted
                ' option.
                Case 1
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Generates rectangular-type segmental rings.
        ''' </summary>
        ''' <param name="D">The diameter of the lining.</param>
        ''' <param name="t">The thickness of the lining.</param>
        ''' <param name="MyI">The project information.</param>
        ''' <returns>A list of segmental rings.</returns>
        Public Shared Function GenerateSegmentalRingsRectTyp(ByRef D As Double, ByRef t As Double, ByRef MyI As ProjectInformation, AngPreferred As Double, Optional Ldx As Double = -1) As List(Of SegmentalLining)
            Dim SG As New List(Of SegmentalLining)
            ' The quotient is truncated to a whole number of segments. At 67.5 degrees,
            ' 360 / 67.5 = 5.33 gives n = 5, and at 65 degrees, 5.54 also gives n = 5. A zero
            ' angle makes the quotient infinite, and the conversion throws an OverflowException.
            Dim n As Integer = CType(Math.Floor(360.0R / AngPreferred), Integer)
            ' This is the leftover angle given to the key. At 67.5 degrees, kA = 360 - 5 * 67.5 =
            ' 22.5. When the quotient is whole, kA is zero, and only the A segment is returned.
            Dim kA As Double = 360.0R - AngPreferred * n
            ' The segment created here is replaced by the result of GenerateRectSegment on the
            ' next line.
            Dim Asg As New SegmentalLining(True)
            Asg = GenerateRectSegment(D, t, MyI, AngPreferred, Ldx)
            Asg.Category = 0
            Asg.Name = "A"
            ' The list holds one segment of each kind, not n copies of A; n is only used to find
            ' the key angle kA.
            SG.Add(Asg)
            If kA > 0 Then
                Dim Csg As New SegmentalLining(False)
                ' The key taper passed on is twice this width: 50 in metric and 16 in US imperial.
                Dim Cwidth As Double = 25
                If MyI.UnitSystem = eUnitSystem.US_Imperial Then Cwidth = 8.0#
                ' With the metric default, TaperDX = 50, so Csg.taperOffsetRight = 25. That value
                ' is passed to both counter segments below.
                Csg = GenerateKeySegment(D, t, MyI, kA, Cwidth * 2.0#, Ldx)
                Csg.Name = "C"

                Dim CounterSegmentL As New SegmentalLining(False)
                ' Each counter's outer end arc is shortened by 25, so the two together take off
                ' the 50 the key adds to its end arc.
                CounterSegmentL = GenerateCounterSegmentOneSide(D, t, MyI, AngPreferred, Csg.taperOffsetRight, Ldx)
                CounterSegmentL.Name = "BL"
                Dim CounterSegmentR As New SegmentalLining(False)
                CounterSegmentR = GenerateCounterSegmentOneSideMirror(D, t, MyI, AngPreferred, Csg.taperOffsetRight, Ldx)
                CounterSegmentR.Name = "BR"

                ' Order in the returned list: A, BL, BR, C.
                SG.Add(CounterSegmentL)
                SG.Add(CounterSegmentR)
                SG.Add(Csg)
            End If
            Return SG
        End Function

        ''' <summary>
        ''' Builds a segment with no taper. Its start and end outer arcs are both theta in radians
        ''' times r times MyI.ConvDX. Example: D = 6000, theta 67.5 gives r = 3000 and an arc of
        ''' 1.1781 * 3000 = 3534.3 before ConvDX.
        ''' </summary>
        Public Shared Function GenerateRectSegment(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngDEG As Double, Optional Ldx As Double = -1) As SegmentalLining
            Dim A As New SegmentalLining(True)
            A.RADIUS_TYPE = 0
            A.r = D / 2.0#
            A.T = tdx
            A.Shape = 0
            A.THETA_DEG = AngDEG
            ' The default Ldx of -1, or any value that is zero or less, selects the standard
            ' width: 145.7 in metric or 54 in US imperial.
            If Ldx > 0.0# Then
                A.width = Ldx
            Else
                Dim width0 As Double = 145.7
                If MyI.UnitSystem = eUnitSystem.US_Imperial Then width0 = 54.0#
                A.width = width0
            End If
            A.LarcStartOut = RAD(A.THETA_DEG) * A.r * MyI.ConvDX
            A.LarcEndOut = A.LarcStartOut
            A.CenterOffsetFromStart = A.width / 2.0#
            A.Category = 0
            Return A
        End Function

        ''' <summary>
        ''' Counter segment tapered on the left only. Its end arc is TaperDX shorter than its start
        ''' arc, and its left offset is -TaperDX.
        ''' </summary>
        Public Shared Function GenerateCounterSegmentOneSide(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngDEG As Double, ByRef TaperDX As Double, Optional Ldx As Double = -1) As SegmentalLining
            Dim A As New SegmentalLining(True)
            A.RADIUS_TYPE = 0
            A.r = D / 2.0#
            A.T = tdx
            A.Shape = 1
            A.THETA_DEG = AngDEG
            If Ldx > 0.0# Then
                A.width = Ldx
            Else
                Dim width0 As Double = 145.7
                If MyI.UnitSystem = eUnitSystem.US_Imperial Then width0 = 54.0#
                A.width = width0
            End If
            A.LarcStartOut = RAD(A.THETA_DEG) * A.r * MyI.ConvDX
            A.LarcEndOut = A.LarcStartOut - TaperDX
            A.taperOffsetLeft = -TaperDX
            A.TAPER_DEFINITION = 1
            ' Example: TaperDX 25 and width 145.7 give atan(-0.1716) = -9.74 degrees. Only the
            ' left angle is set.
            A.taperAngleLeft = DEG(Math.Atan(-TaperDX / A.width))
            A.Category = 2
            A.CenterOffsetFromStart = A.width / 2.0#
            Return A
        End Function

        ''' <summary>
        ''' Mirror of GenerateCounterSegmentOneSide: the same shortening of the end arc, but applied
        ''' as the right offset and angle, with Category 3 in place of 2.
        ''' </summary>
        Public Shared Function GenerateCounterSegmentOneSideMirror(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngDEG As Double, ByRef TaperDX As Double, Optional Ldx As Double = -1) As SegmentalLining
            Dim A As New SegmentalLining(True)
            A.RADIUS_TYPE = 0
            A.r = D / 2.0#
            A.T = tdx
            A.Shape = 1
            A.THETA_DEG = AngDEG
            If Ldx > 0.0# Then
                A.width = Ldx
            Else
                Dim width0 As Double = 145.7
                If MyI.UnitSystem = eUnitSystem.US_Imperial Then width0 = 54.0#
                A.width = width0
            End If
            A.LarcStartOut = RAD(A.THETA_DEG) * A.r * MyI.ConvDX
            A.LarcEndOut = A.LarcStartOut - TaperDX
            A.taperOffsetRight = -TaperDX
            A.TAPER_DEFINITION = 1
            A.taperAngleRight = DEG(Math.Atan(-TaperDX / A.width))
            A.Category = 3
            A.CenterOffsetFromStart = A.width / 2.0#
            Return A
        End Function

        ''' <summary>
        ''' Key segment tapered on both sides. Each side takes half of TaperDX, and its end arc is
        ''' TaperDX longer than its start arc.
        ''' </summary>
        Public Shared Function GenerateKeySegment(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngDEG As Double, ByRef TaperDX As Double, Optional Ldx As Double = -1) As SegmentalLining
            Dim A As New SegmentalLining(True)
            A.RADIUS_TYPE = 0
            A.r = D / 2.0#
            A.T = tdx
            A.Shape = 1
            A.THETA_DEG = AngDEG
            If Ldx > 0.0# Then
                A.width = Ldx
            Else
                Dim width0 As Double = 145.7
                If MyI.UnitSystem = eUnitSystem.US_Imperial Then width0 = 54.0#
                A.width = width0
            End If
            ' Example: kA = 22.5 with r = 3000 gives a start arc of 0.3927 * 3000 = 1178.1 before
            ' ConvDX.
            A.LarcStartOut = RAD(A.THETA_DEG) * A.r * MyI.ConvDX
            A.taperOffsetRight = TaperDX / 2.0#
            A.taperOffsetLeft = TaperDX / 2.0#
            A.LarcEndOut = A.LarcStartOut + TaperDX
            A.TAPER_DEFINITION = 1
            ' Example: TaperDX 50 and width 145.7 give atan(25 / 145.7) = 9.74 degrees on each
            ' side, matching in size the counters' -9.74.
            A.taperAngleRight = DEG(Math.Atan(TaperDX / 2.0# / A.width))
            A.taperAngleLeft = A.taperAngleRight
            A.Category = 1
            A.CenterOffsetFromStart = A.width / 2.0#
            Return A
        End Function

        ''' <summary>
        ''' Has no As clause, so it returns Object. It builds the same key "C" that
        ''' GenerateSegmentalRingsRectTyp builds, using the unit-dependent taper width.
        ''' </summary>
        Public Shared Function GenerateKeySegmentQuick(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngKey As Double, Optional Ldx As Double = -1)
            Dim Csg As New SegmentalLining(False)
            Dim Cwidth As Double = 25
            If MyI.UnitSystem = eUnitSystem.US_Imperial Then Cwidth = 8.0#
            Csg = SegmentalRingGenerator.GenerateKeySegment(D, tdx, MyI, AngKey, Cwidth * 2.0#, Ldx)
            Csg.Name = "C"
            Return Csg
        End Function

        ''' <summary>
        ''' Returns Object. Produces the same main "A" segment as the first entry from
        ''' GenerateSegmentalRingsRectTyp.
        ''' </summary>
        Public Shared Function GeneraterMainSegmentQuick(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngPreferred As Double, Optional Ldx As Double = -1)
            Dim Asg As New SegmentalLining(False)
            Asg = GenerateRectSegment(D, tdx, MyI, AngPreferred, Ldx)
            Asg.Category = 0
            Asg.Name = "A"
            Return Asg
        End Function

        ''' <summary>
        ''' Returns Object. Wraps GenerateRhombusSegmentOneSide and names the result "A".
        ''' </summary>
        Public Shared Function GenerateRhombusSegmentOneSideQuick(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngPreferred As Double, ByRef TaperDX As Double, Optional Ldx As Double = -1)

            Dim Asg As New SegmentalLining(False)

            Asg = GenerateRhombusSegmentOneSide(D, tdx, MyI, AngPreferred, TaperDX, Ldx)
            Asg.Category = 0
            Asg.Name = "A"

            Return Asg
        End Function

        ''' <summary>
        ''' Tapered on both sides in opposite directions. The left offset is -TaperDX and the right
        ''' is +TaperDX, and the end arc is TaperDX shorter than the start arc.
        ''' </summary>
        Public Shared Function GenerateRhombusSegmentOneSide(ByRef D As Double, ByRef tdx As Double, ByRef MyI As ProjectInformation, ByRef AngDEG As Double, ByRef TaperDX As Double, Optional Ldx As Double = -1) As SegmentalLining
            Dim Asg As New SegmentalLining(True)

            Asg.RADIUS_TYPE = 0
            Asg.r = D / 2.0#
            Asg.T = tdx
            Asg.Shape = 1
            Asg.THETA_DEG = AngDEG
            If Ldx > 0.0# Then
                Asg.width = Ldx
            Else
                Dim width0 As Double = 145.7
                If MyI.UnitSystem = eUnitSystem.US_Imperial Then width0 = 54.0#
                Asg.width = width0
            End If
            Asg.LarcStartOut = RAD(Asg.THETA_DEG) * Asg.r * MyI.ConvDX
            Asg.LarcEndOut = Asg.LarcStartOut - TaperDX
            Asg.taperOffsetLeft = -TaperDX
            Asg.taperOffsetRight = TaperDX
            Asg.TAPER_DEFINITION = 1
            Asg.taperAngleLeft = DEG(Math.Atan(-TaperDX / Asg.width))
            ' The right angle is the negative of the left. For TaperDX 25 and width 145.7 the
            ' angles are -9.74 and +9.74 degrees.
            Asg.taperAngleRight = -Asg.taperAngleLeft
            Asg.Category = 0
            Asg.CenterOffsetFromStart = Asg.width / 2.0#
            Return Asg
        End Function

        ''' <summary>
        ''' Only the match held in IX_BL is required. If the other three lookups also match, a ring
        ''' with four sections is built from their tags; otherwise the ring has that one section. In
        ''' both cases the first match of each lookup is used.
        ''' </summary>
        Public Shared Function GenerateStartRingRectWithOneKeyTwoCountersQuick(ByRef SG As List(Of SegmentalLining), ByRef D As Double, ByRef Tdx As Double, ByRef WidthDX As Double, ByRef MyI As ProjectInformation) As TunnelRingTemplate
            ' Each lookup passes a different pair of category and shape values, and all use the
            ' same diameter, width and thickness.
            Dim IX_AMain As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 1, 1, SG, 0, WidthDX, Tdx)
            Dim IX_BL As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 0, 0, SG, 0, WidthDX, Tdx)
            Dim IX_C As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 2, 1, SG, 0, WidthDX, Tdx)
            Dim IX_BR As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 3, 1, SG, 0, WidthDX, Tdx)

            Dim ringTemplate0 As TunnelRingTemplate

            ' Returns Nothing before any template is built when nothing matches the IX_BL lookup.
            If IX_BL.Count = 0 Then Return Nothing

            Dim TAG_AmainS As String = ""
            Dim TAG_BLS As String = SG(IX_BL(0)).TAG
            Dim TAG_BRS As String = ""
            Dim TAG_CS As String = ""

            ' And evaluates all three counts; each must be above zero for the four-section ring.
            If IX_AMain.Count > 0 And IX_C.Count > 0 And IX_BR.Count > 0 Then
                TAG_AmainS = SG(IX_AMain(0)).TAG
                TAG_BRS = SG(IX_BR(0)).TAG
                TAG_CS = SG(IX_C(0)).TAG

                ringTemplate0 = GenerateStartRingRectWithOneKeyTwoCounters(SG, D, TAG_AmainS, TAG_BLS, TAG_CS, TAG_BRS)
                ringTemplate0.D = D
                ringTemplate0.T = Tdx
                ringTemplate0.Length = WidthDX
                ' A negative WidthDX means "use the matched segment's width". The value is then
                ' scaled by ConvDX and rounded to 4 decimals, so a WidthDX of 0 stays 0.
                If WidthDX < 0.0# Then ringTemplate0.Length = SG(IX_BL(0)).width
                ringTemplate0.Length = Math.Round(ringTemplate0.Length * MyI.ConvDX, 4)
            Else
                ' Fallback ring that uses only the segment matched into IX_BL; its length is set
                ' by the same rules as the four-section branch.
                ringTemplate0 = GenerateStartRingRectWithOnlyOneSection(SG, D, TAG_BLS)
                ringTemplate0.D = D
                ringTemplate0.T = Tdx
                ringTemplate0.Length = WidthDX
                If WidthDX < 0.0# Then ringTemplate0.Length = SG(IX_BL(0)).width
                ringTemplate0.Length = Math.Round(ringTemplate0.Length * MyI.ConvDX, 4)
            End If

            Return ringTemplate0


        End Function

    End Class

End Module
