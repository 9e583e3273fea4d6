' Gives segmental lining pieces and their joints an XML round trip, plus lookups over lists of
' linings. The lining's WriteToXML and ReadXML match each other by element name, so a renamed
' element must change on both sides. The joint list also saves the shared tag counter, and
' ReadXMLlist restores it, so tags issued after a reload continue past the saved ones. Shared
' functions find linings by TAG, by radius, category and shape, or by a taper pairing, and return
' Nothing, -1 or an empty list when nothing fits. GetOuterRadius feeds GetWeight, which turns the
' lining's annular sector into a weight.
Imports HelixPile.Mod_SegmentalLining
Imports System.Xml
Partial Module MOD_SegmentalLining


    Partial Public Class SegmentalLining

        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child element per
        ''' property. Non-string values are turned into text implicitly. ReadXML expects the
        ''' ChildNodes of this element, so the child names here are the file format.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalLining")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Category", Category)
            w.WriteElementString("HoneyCombOffset", HoneyCombOffset)
            w.WriteElementString("LarcEndIn", LarcEndIn)
            w.WriteElementString("LarcEndOut", LarcEndOut)
            w.WriteElementString("LarcStartOut", LarcStartOut)
            w.WriteElementString("LarcStartIn", LarcStartIn)
            w.WriteElementString("RADIAL_SLANT_TYPE", RADIAL_SLANT_TYPE)
            w.WriteElementString("RADIUS_TYPE", RADIUS_TYPE)
            w.WriteElementString("Shape", Shape)
            w.WriteElementString("T", T)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("taperAngleLeft", taperAngleLeft)
            w.WriteElementString("taperAngleRight", taperAngleRight)
            w.WriteElementString("taperLongEnd", taperLongEnd)
            w.WriteElementString("taperLongStart", taperLongStart)
            w.WriteElementString("taperOffsetLeft", taperOffsetLeft)
            w.WriteElementString("taperOffsetRight", taperOffsetRight)
            w.WriteElementString("taperVerticalEnd", taperVerticalEnd)
            w.WriteElementString("taperVerticalStart", taperVerticalStart)
            w.WriteElementString("TAG_JOINT_LEFT", TAG_JOINT_LEFT)
            w.WriteElementString("TAG_JOINT_RIGHT", TAG_JOINT_RIGHT)
            w.WriteElementString("TAPER_DEFINITION", TAPER_DEFINITION)
            w.WriteElementString("THETA_DEG", THETA_DEG)
            w.WriteElementString("width", width)
            w.WriteElementString("CenterOffsetFromStart", CenterOffsetFromStart)
            w.WriteElementString("r", r)
            w.WriteElementString("ConcMatIndex", ConcMatIndex)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Pass the ChildNodes of an element written by WriteToXML. Each known name sets its
        ''' property from InnerText, relying on implicit conversion for numeric properties. Unknown
        ''' names are skipped, and properties with no element keep their current values, so the
        ''' order of elements does not matter.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xWrite As XmlNode In wn
                Dim xName As String = xWrite.LocalName
                Select Case xName
                    Case "Name"
                        Name = xWrite.InnerText
                    Case "Category"
                        Category = xWrite.InnerText
                    Case "HoneyCombOffset"
                        HoneyCombOffset = xWrite.InnerText
                    Case "LarcEndIn"
                        LarcEndIn = xWrite.InnerText
                    Case "LarcEndOut"
                        LarcEndOut = xWrite.InnerText
                    Case "LarcStartOut"
                        LarcStartOut = xWrite.InnerText
                    Case "LarcStartIn"
                        LarcStartIn = xWrite.InnerText
                    Case "RADIAL_SLANT_TYPE"
                        RADIAL_SLANT_TYPE = xWrite.InnerText
                    Case "RADIUS_TYPE"
                        RADIUS_TYPE = xWrite.InnerText
                    Case "Shape"
                        Shape = xWrite.InnerText
                    Case "T"
                        T = xWrite.InnerText
                    Case "TAG"
                        TAG = xWrite.InnerText
                    Case "taperAngleLeft"
                        taperAngleLeft = xWrite.InnerText
                    Case "taperAngleRight"
                        taperAngleRight = xWrite.InnerText
                    Case "taperLongEnd"
                        taperLongEnd = xWrite.InnerText
                    Case "taperLongStart"
                        taperLongStart = xWrite.InnerText
                    Case "taperOffsetLeft"
                        taperOffsetLeft = xWrite.InnerText
                    Case "taperOffsetRight"
                        taperOffsetRight = xWrite.InnerText
                    Case "taperVerticalEnd"
                        taperVerticalEnd = xWrite.InnerText
                    Case "taperVerticalStart"
                        taperVerticalStart = xWrite.InnerText
                    Case "TAG_JOINT_LEFT"
                        TAG_JOINT_LEFT = xWrite.InnerText
                    Case "TAG_JOINT_RIGHT"
                        TAG_JOINT_RIGHT = xWrite.InnerText
                    Case "TAPER_DEFINITION"
                        TAPER_DEFINITION = xWrite.InnerText
                    Case "THETA_DEG"
                        THETA_DEG = xWrite.InnerText
                    Case "width"
                        width = xWrite.InnerText
                    Case "CenterOffsetFromStart"
                        CenterOffsetFromStart = xWrite.InnerText
                    Case "r"
                        r = xWrite.InnerText
                    Case "ConcMatIndex"
                        ConcMatIndex = xWrite.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Scans in list order and returns the first lining whose TAG equals TAG_TO_MATCH. Returns
        ''' Nothing for a null list, an empty list or no match, so callers must test for Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef L As List(Of SegmentalLining), ByRef TAG_TO_MATCH As String) As SegmentalLining
            If L Is Nothing Then
                Return Nothing
            ElseIf L.Count = 0 Then
                Return Nothing
            End If


            For Each S As SegmentalLining In L
                If S.TAG = TAG_TO_MATCH Then
                    Return S
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Same scan as ReturnFromTag, but returns the position of the first match. Idx is raised
        ''' before the test, so the first element is 0. -1 covers a null list, an empty list and no
        ''' match.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of SegmentalLining), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then
                Return -1
            ElseIf L.Count = 0 Then
                Return -1
            End If
            Dim Idx As Integer = -1
            For Each S As SegmentalLining In L
                Idx += 1
                If S.TAG = TAG_TO_MATCH Then
                    Return Idx
                End If
            Next

            Return -1
        End Function


        ''' <summary>
        ''' Looks for a lining of a different Shape whose Category, T, width, THETA_DEG and
        ''' TAPER_CIRCUMFERANCE_TYPE all equal Seg's. Because Shape must differ, Seg never matches
        ''' itself if it is in L. Returns the first such index, or -1. IsReverseMatch is an output
        ''' through ByRef.
        ''' </summary>
        Public Shared Function FindMatchingSectionForTapers(ByRef Seg As SegmentalLining, ByRef L As List(Of SegmentalLining), ByRef IsReverseMatch As Boolean) As Integer
            Dim II As Integer = -1
            For Each SEG_INLIST As SegmentalLining In L
                II += 1

                ' The Shape test is negated: only candidates whose Shape differs from Seg's go on
                ' to the other checks.
                If Not Seg.Shape = SEG_INLIST.Shape Then
                    If Seg.Category = SEG_INLIST.Category Then
                        If Seg.T = SEG_INLIST.T Then
                            If Seg.width = SEG_INLIST.width Then
                                If Seg.THETA_DEG = SEG_INLIST.THETA_DEG Then

                                    If Seg.TAPER_CIRCUMFERANCE_TYPE = SEG_INLIST.TAPER_CIRCUMFERANCE_TYPE Then
                                        Dim MATCHEDDIM As Boolean = False
                                        ' MATCHEDDIM is set when either this direct test or the
                                        ' swapped test below passes. So a candidate reaches the
                                        ' angle or offset check when its taper lengths equal Seg's
                                        ' directly or mirrored.
                                        If SEG_INLIST.taperLongStart = Seg.taperLongStart And SEG_INLIST.taperLongEnd = Seg.taperLongEnd Then
                                            MATCHEDDIM = True
                                        ElseIf SEG_INLIST.taperLongStart = Seg.taperLongEnd And SEG_INLIST.taperLongEnd = Seg.taperLongStart Then
                                            IsReverseMatch = True
                                            MATCHEDDIM = True
                                        End If

                                        If MATCHEDDIM Then
                                            ' The angle or offset pair is compared directly and
                                            ' then mirrored, left against right. A mirrored hit
                                            ' returns with IsReverseMatch = True. Example: Seg
                                            ' angles (2, 5) against a candidate's (5, 2) take the
                                            ' mirrored branch.
                                            If Seg.TAPER_DEFINITION = SEG_INLIST.TAPER_DEFINITION Then
                                                ' A TAPER_DEFINITION other than 1 or 2 has no case
                                                ' here, so such a candidate is never returned, even
                                                ' when its lengths matched.
                                                Select Case Seg.TAPER_DEFINITION
                                                    Case 1
                                                        If Seg.taperAngleLeft = SEG_INLIST.taperAngleLeft And Seg.taperAngleRight = SEG_INLIST.taperAngleRight Then
                                                            IsReverseMatch = False
                                                            Return II
                                                        ElseIf Seg.taperAngleLeft = SEG_INLIST.taperAngleRight And Seg.taperAngleRight = SEG_INLIST.taperAngleLeft Then
                                                            IsReverseMatch = True
                                                            Return II
                                                        End If

                                                    Case 2
                                                        ' Definition 2 compares taperOffsetLeft and
                                                        ' taperOffsetRight the same way definition 1
                                                        ' compares angles, direct first and then mirrored.
                                                        If Seg.taperOffsetLeft = SEG_INLIST.taperOffsetLeft And Seg.taperOffsetRight = SEG_INLIST.taperOffsetRight Then
                                                            IsReverseMatch = False
                                                            Return II
                                                        ElseIf Seg.taperOffsetLeft = SEG_INLIST.taperOffsetRight And Seg.taperOffsetRight = SEG_INLIST.taperOffsetLeft Then
                                                            IsReverseMatch = True
                                                            Return II
                                                        End If

                                                End Select
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If


            Next
            Return -1
        End Function


        ''' <summary>
        ''' Returns the indices of every lining whose radius r equals half of DtoMatch, and whose
        ''' Category and Shape also match. The optional filters apply only when set: width and
        ''' thickness when above 0, taper type when 0 or more. The defaults of -1 turn each of them
        ''' off. A null or empty list gives an empty result.
        ''' </summary>
        Public Shared Function MatchBasedOnCategoryAndShape(ByRef DtoMatch As Double, ByRef CAT_TO_MATCH As Integer, ByRef SHAPE_TO_MATCH As Integer, ByRef L As List(Of SegmentalLining), Optional TAPER_TO_MATCH As Integer = -1, Optional WidthtoMatch As Double = -1, Optional ThicknessToMatch As Double = -1) As List(Of Integer)
            Dim Result As New List(Of Integer)
            If L Is Nothing Then
                Return Result
            ElseIf L.Count = 0 Then
                Return Result
            End If
            For I As Integer = 0 To L.Count - 1
                ' Both sides are rounded to 3 decimals, so small floating differences still match.
                ' Example: DtoMatch 6.0 gives 3.000, and r = 3.0004 rounds to 3.000 and passes.
                If Math.Round(L(I).r, 3) = Math.Round(0.5 * DtoMatch, 3) Then
                    If L(I).Category = CAT_TO_MATCH Then
                        If L(I).Shape = SHAPE_TO_MATCH Then
                            Dim OK As Boolean = True
                            If WidthtoMatch > 0 Then
                                ' Width and thickness are compared exactly, with no rounding,
                                ' unlike the radius test.
                                If L(I).width <> WidthtoMatch Then OK = False
                            End If
                            If ThicknessToMatch > 0 Then
                                If L(I).T <> ThicknessToMatch Then OK = False
                            End If
                            If TAPER_TO_MATCH >= 0 Then
                                If L(I).TAPER_CIRCUMFERANCE_TYPE <> TAPER_TO_MATCH Then OK = False
                            End If
                            If OK Then
                                Result.Add(I)
                            End If
                        End If
                    End If
                End If


            Next
            Return Result
        End Function


        ''' <summary>
        ''' RADIUS_TYPE says where r sits across the thickness. With 0, r is the outer radius. With
        ''' 2, half the scaled thickness is added, and with 1, the whole scaled thickness is added.
        ''' T is scaled by MyI.ConvDX. Example: r = 3, T = 0.3, ConvDX = 1 and type 2 give 3.15. Any
        ''' other RADIUS_TYPE leaves RO at its default of 0.
        ''' </summary>
        Public Function GetOuterRadius(ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim RO As Double
            Select Case RADIUS_TYPE
                Case 0
                    RO = r
                Case 2
                    RO = r + T * MyI.ConvDX / 2
                Case 1
                    RO = r + T * MyI.ConvDX
            End Select
            Return RO

        End Function

        ''' <summary>
        ''' Weight is the area of an annular sector, 0.5 * THETAR * (RO² − ri²), times width *
        ''' ConvDX, times gCONC. The inner radius is the outer radius minus the scaled thickness.
        ''' Example: RO = 3.15 and ri = 2.85 give RO² − ri² = 1.8. With THETAR = 1.5, the area is
        ''' 1.35. With width 1.5, ConvDX 1 and gCONC 24, the weight is 48.6.
        ''' </summary>
        Public Function GetWeight(ByRef gCONC As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim THETAR As Double = RAD(THETA_DEG)
            Dim RO As Double = GetOuterRadius(MyI)
            Dim ri As Double = RO - T * MyI.ConvDX
            Return 0.5 * THETAR * (RO ^ 2 - ri ^ 2) * gCONC * width * MyI.ConvDX


        End Function

    End Class

    Partial Public Class SegmentalJoint
        ''' <summary>
        ''' Named values for joint profile types. This file only declares them.
        ''' </summary>
        Public Const TYPE_NONE As Integer = 0
        Public Const TYPE_FLAT As Integer = 1
        Public Const TYPE_CONVEX As Integer = 2
        Public Const TYPE_CONVEX_NO_GROOVE As Integer = 3
        Public Const TYPE_CONCAVE_HINGE As Integer = 4

        ''' <summary>
        ''' New joints default to the flat-out internal joint type, value 0.
        ''' </summary>
        Public InternalJointType As Integer = JOINT_TYPE_FLATOUT
        Public Const JOINT_TYPE_FLATOUT As Integer = 0
        Public Const JOINT_TYPE_TILTED_WITH_CAMFER As Integer = 1


        ''' <summary>
        ''' Shared by all joints, so tags are unique across instances. It starts at -1 and
        ''' GetNextTag increments it before use, so the first tag issued is SEGJOINT_0.
        ''' </summary>
        Public Shared CounterNextJoint As Integer = -1
        ''' <summary>
        ''' Only SetTag = True uses up a counter value. The default leaves TAG unset, as Clone does
        ''' for its temporary object.
        ''' </summary>
        Sub New(Optional ByVal SetTag As Boolean = False)
            If SetTag Then
                TAG = GetNextTag()
            End If
        End Sub
        Public Shared Function GetNextTag() As String

            CounterNextJoint += 1
            Return "SEGJOINT_" & CounterNextJoint
        End Function
        ''' <summary>
        ''' MemberwiseClone gives a shallow copy, so reference-type fields are shared with the
        ''' original. Unless CloneTag is True, the copy gets a fresh tag from the shared counter,
        ''' which keeps the copy's tag apart from the original's.
        ''' </summary>
        Public Function Clone(Optional ByVal CloneTag As Boolean = False) As SegmentalJoint
            Dim R As New SegmentalJoint
            R = Me.MemberwiseClone()

            If Not CloneTag Then
                R.TAG = GetNextTag()
            End If

            Return R
        End Function
        ''' <summary>
        ''' Writes CounterNextJoint first and then each joint as a SegmentalJoint element. Each
        ''' joint's ID is its running position, 0, 1, 2 and so on, converted to text.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SegmentalJoint), ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalJointList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CounterNextJoint", CounterNextJoint)
            Dim R As Integer = -1
            For Each JOINT As SegmentalJoint In L
                R += 1
                JOINT.WriteToXML(w, R, "SegmentalJoint")
            Next


            w.WriteEndElement()


        End Sub
        ''' <summary>
        ''' Restores the shared counter and appends a new joint for each SegmentalJoint element. L
        ''' is not cleared first, so pass an empty list to avoid duplicates.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SegmentalJoint))

            For Each xWrite As XmlNode In wn


                Dim xName As String = xWrite.LocalName

                Select Case xName
                    Case "CounterNextJoint"
                        ' Restoring the counter means later calls to GetNextTag continue after the
                        ' highest saved number, so they don't repeat tags that already exist.
                        CounterNextJoint = xWrite.InnerText

                    Case "SegmentalJoint"
                        Dim NJ As New SegmentalJoint
                        NJ.ReadXML(xWrite.ChildNodes)
                        L.Add(NJ)

                End Select
            Next xWrite

        End Sub
        ''' <summary>
        ''' The tag element is written as "Tag" and the name as "NAME", so any reader must use this
        ''' exact casing.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalJoint")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)


            w.WriteElementString("NAME", Name)
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("Joint_L", Joint_L)
            w.WriteElementString("Tag", TAG)

            w.WriteElementString("Internal_hr", Internal_hr)
            w.WriteElementString("Internal_t", Internal_t)
            w.WriteElementString("Internal_slant", Internal_slant)
            w.WriteElementString("Internal_Chamfer", Internal_Chamfer)
            w.WriteElementString("Internal_ChamferT", Internal_ChamferT)
            w.WriteElementString("InternalJointType", InternalJointType)

            w.WriteElementString("External_hr", External_hr)
            w.WriteElementString("External_t", External_t)
            w.WriteElementString("External_slantOut", External_slantOut)
            w.WriteElementString("External_JointIsInternal", External_JointIsInternal)
            w.WriteElementString("External_slantIn", External_slantIn)
            w.WriteElementString("External_hst", External_hst)
            w.WriteElementString("External_tOUT", External_tOUT)
            w.WriteElementString("External_HasSmallInsertStart", External_HasSmallInsertStart)
            w.WriteElementString("External_hInsert", External_hInsert)
            w.WriteElementString("External_tInsert", External_tInsert)
            w.WriteElementString("External_HasChamfer", External_HasChamfer)
            w.WriteElementString("External_Chamfer", External_Chamfer)
            w.WriteElementString("rConvex", rConvex)


            w.WriteEndElement()
        End Sub
    End Class


End Module
