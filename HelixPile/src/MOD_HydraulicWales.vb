' Holds one hydraulic waler section: a main steel beam (optionally repeated nBeams times), an
' optional transition beam, a jack made of inner and outer steel members with force, stroke and
' moment limits, joint moment and shear capacities, and three sets of joint dimensions. The record
' can be saved three ways: a delimited text layout whose fields are gated by a format version
' number, a shorter database text with a version and unit-system header (either the whole wale or
' only its jack), and XML matched by element name. Text readers must take fields in exactly the
' order the matching writer emitted them, passing one read position along. Database readers then
' rescale with ModifyUnits or ModifyUnitsRam when the stored unit system differs from the
' project's. Wales get TAG strings from a shared counter so lists can be searched by
' ReturnFromTag, and drawing routines turn a beam into plan-view polygons with end plates.
Imports System.Xml

Module MOD_HydraulicWales

    Public Class HydraulicWale

        ''' <summary>
        ''' Integer codes for joint arrangements; the notes on LpinOffset and
        ''' JointDimensions.PinOffset say those offsets only apply under the external pin codes.
        ''' </summary>
        Public Const JOINTTYPE_SINGLEPINONFLANGE = 0
        Public Const JOINTTYPE_SINGLEPINONMAINAXIS = 1
        Public Const JOINTTYPE_DOUBLEPINEXTERNAL = 2 '@V12.46
        Public Const JOINTTYPE_EXTERNALSINGLEPIN = 3 '@V12.47
        Public Const JOINTTYPE_EXTERNALPIN_TO_MAIN = 4 '@V12.48

        ''' <summary>
        ''' Shared by every HydraulicWale and never reset here; it starts at -1 so consecutive
        ''' GetNextTag calls give HYDWALE_0, HYDWALE_1 and so on.
        ''' </summary>
        Public Shared NextItemTagCounter As Integer = -1
        Public Name As String
        Public Manufacturer As String
        ''' <summary>
        ''' Beam used for stiffness in ReturnEI and ReturnI; when UseMultipleBeams is set its Ixx is
        ''' multiplied by nBeams there.
        ''' </summary>
        Public MainSection As MOD_SteelBeams.SteelBeam
        Public UseMultipleBeams As Boolean
        Public nBeams As Integer
        Public Cclear As Double 'CLEARANCE BETWEEN DOUBLE BEAMS
        Public MyColor As Color

        Public HasTransition As Boolean
        Public TRANS As MOD_SteelBeams.SteelBeam
        Public Ltrans As Double

        Public JackDesignation As String
        Public JackType As Integer
        Public HYDinn As MOD_SteelBeams.SteelBeam
        Public HYDinn_IsDoubleMember As Boolean 'Normally, the ram is one beam. Can be a double member in few cases. @V12.52

        Public HYDout As MOD_SteelBeams.SteelBeam
        Public HYD_PmaxULT As Double
        Public HYD_PmaxALL As Double
        Public HYD_Lmax As Double
        Public HYD_Lmin As Double
        Public HYDout_L As Double 'Dimension of the box in the axis of the strut
        Public HYDout_MmaxULT As Double
        Public HYDout_MmaxALL As Double

        Public JointCapMULT As Double
        Public JointCapMALL As Double
        Public JointCapMout_ULT As Double 'Capacity of joint that carry the output reaction from jacking. @V12.47
        Public JointCapMout_ALL As Double 'Capacity of joint that carry the output reaction from jacking. @V12.47
        Public JointMain_Type As Integer 'Main type of stee-in steel joint
        Public STDL As New List(Of Double) 'Tributary length associated to different possible rams in proximities of a waler joint. It is used to determine the span lengths in multi-span waler design
        Public LpinOffset As Double 'Used if the JointMain_Type is DOUBLEPINEXTERNAL. It is he distance of the pin respect to the side side if the left or right endplate @V12.46 (used to determined STDL if JointCapMout_ALL > JointCapMALL)

        'Joint diemnsions
        Public IncludeJointDetails As Boolean
        Public MainJoint As JointDimensions
        Public StartJoint As JointDimensions
        Public EndJointTypeOptionAvailable As Boolean 'if available, the user can choose when designing the sections if the end joint is of the same type of the start joint or different and due to
        Public EndJoint As JointDimensions

        ''' <summary>
        ''' These three fields, like JointMain_Type, travel only in the XML form; ToString and
        ''' FromString leave them out.
        ''' </summary>
        Public SpecifyJointShearCap As Boolean
        Public VCAP_JOINT_ALL As Double
        Public VCAP_JOINT_ULT As Double
        ''' <summary>
        ''' Identifier searched by ReturnFromTag; neither the text nor the XML layout carries it, so
        ''' the list readers give each wale read a tag from the counter.
        ''' </summary>
        Public TAG As String

#Region "Sub"

        '#lISTA SUBROUTINE

        Public Sub New(ByRef MyU As Integer, ByVal OptSetTag As Boolean)

            ' Sets defaults before any reader runs: single-space names, yellow colour, section
            ' type 0 for the main beam and 2 for transition and jack members, flat sections, and
            ' strength and modulus from Project3D.Steel(0), which must therefore exist when a wale
            ' is built.
            Me.Name = " "
            Me.Manufacturer = " "
            Me.MyColor = Color.Yellow
            Me.MainSection.Type = 0
            Me.nBeams = 1
            Me.TRANS.Type = 2

            Me.HYDinn.Type = 2
            Me.HYDout.Type = 2

            Me.MainSection.IsFlat = True
            Me.TRANS.IsFlat = True
            Me.HYDinn.IsFlat = True
            Me.HYDout.IsFlat = True
            Me.HYDinn_IsDoubleMember = False

            Me.MainSection.Fy = Project3D.Steel(0).Fb
            Me.TRANS.Fy = Project3D.Steel(0).Fb
            Me.HYDinn.Fy = Project3D.Steel(0).Fb
            Me.HYDout.Fy = Project3D.Steel(0).Fb

            Me.MainSection.E = Project3D.Steel(0).E
            Me.TRANS.E = Project3D.Steel(0).E
            Me.HYDinn.E = Project3D.Steel(0).E
            Me.HYDout.E = Project3D.Steel(0).E
            ' Seeds STDL with one default entry whose value depends on whether MyU is 1;
            ' FromString clears it only for text of MyVER 12.42 or later, so older text keeps this
            ' entry.
            If MyU = 1 Then 'SI
                STDL.Add(15)
            Else
                STDL.Add(4)
            End If
            ' Pass False when the caller sets TAG itself, as ReadXMLlist does, so no counter value
            ' is used up.
            If OptSetTag = True Then
                Me.TAG = GetNextTag()
            End If

        End Sub

        Public Shared Function GetNextTag() As String
            ' Increments before formatting: with the counter at 4 the result is HYDWALE_5.
            NextItemTagCounter = NextItemTagCounter + 1
            GetNextTag = "HYDWALE_" & NextItemTagCounter
        End Function

        ''' <summary>
        ''' Linear search in list order; returns the first wale whose TAG equals ValTag, or Nothing
        ''' when none matches or the list is empty. Copy with OptCopyTags can make two entries share
        ''' a tag, in which case only the earlier one is found.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of HydraulicWale), ByRef ValTag As String) As HydraulicWale
            For Each BB In ST3
                If BB.TAG = ValTag Then
                    Return BB
                End If
            Next
            Return Nothing
        End Function

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            ' Rescales the stored quantities in place by the factor for their kind: lengths by
            ' U.L, small dimensions such as Cclear and pin diameter by U.Dx, moments by U.M,
            ' forces by U.F. Because it multiplies current values, calling it twice converts
            ' twice; FromDataBaseString calls it once right after parsing.
            ModifyUnits_SteelBeam(MainSection, U, DoRound)
            ModifyUnits_SteelBeam(TRANS, U, DoRound)

            Ltrans *= U.L
            ' Jack forces, strokes, moments and the HYDinn and HYDout beams go through
            ' ModifyUnitsRam, which JackFromDataBaseString also uses on its own.
            ModifyUnitsRam(U, DoRound)
            Cclear *= U.Dx

            JointCapMULT *= U.M
            JointCapMALL *= U.M

            JointCapMout_ULT *= U.M
            JointCapMout_ALL *= U.M
            LpinOffset *= U.L
            VCAP_JOINT_ALL *= U.F
            VCAP_JOINT_ULT *= U.F

            ModifyUnitsJoint(U, MainJoint, DoRound)
            ModifyUnitsJoint(U, StartJoint, DoRound)
            ModifyUnitsJoint(U, EndJoint, DoRound)

            If Me.STDL.Count > 0 Then
                For i = 0 To Me.STDL.Count - 1
                    Me.STDL(i) *= U.L
                Next i
            End If

            ' Rounding comes after all scaling, so each value is rounded once to the decimal count
            ' U gives for its kind.
            If DoRound = True Then
                Ltrans = Math.Round(Ltrans, U.rL)
                Cclear = Math.Round(Cclear, U.rDx)

                JointCapMULT = Math.Round(JointCapMULT, U.rM)
                JointCapMALL = Math.Round(JointCapMALL, U.rM)

                JointCapMout_ULT = Math.Round(JointCapMout_ULT, U.rM)
                JointCapMout_ALL = Math.Round(JointCapMout_ALL, U.rM)
                VCAP_JOINT_ALL = Math.Round(VCAP_JOINT_ALL, U.rF)
                VCAP_JOINT_ULT = Math.Round(VCAP_JOINT_ULT, U.rF)
                LpinOffset = Math.Round(LpinOffset, U.rL)

                If Me.STDL.Count > 0 Then
                    For i = 0 To Me.STDL.Count - 1
                        Me.STDL(i) = Math.Round(Me.STDL(i), U.rM)
                    Next i
                End If
            End If
        End Sub

        ''' <summary>
        ''' JD must stay ByRef: JointDimensions is a structure, so a ByVal parameter would be a copy
        ''' and the caller's joint would keep its old values. Type is a code and is not scaled.
        ''' </summary>
        Public Sub ModifyUnitsJoint(ByRef U As UnitConversion, ByRef JD As JointDimensions, ByRef DoRound As Boolean)
            JD.Width *= U.L
            JD.Louter *= U.L
            JD.LbaseFlange *= U.L
            JD.Linner *= U.L
            JD.Dpin *= U.Dx
            JD.PinOffset *= U.L
            If DoRound = True Then
                JD.Width = Math.Round(JD.Width, U.rL)
                JD.Louter = Math.Round(JD.Louter, U.rL)
                JD.LbaseFlange = Math.Round(JD.LbaseFlange, U.rL)
                JD.Linner = Math.Round(JD.Linner, U.rL)
                JD.Dpin = Math.Round(JD.Dpin, U.rDx)
                JD.PinOffset = Math.Round(JD.PinOffset, U.rL)
            End If
        End Sub

        Public Sub ModifyUnitsRam(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            HYD_PmaxULT *= U.F
            HYD_PmaxALL *= U.F
            HYD_Lmax *= U.L
            HYD_Lmin *= U.L
            HYDout_L *= U.L
            HYDout_MmaxULT *= U.M
            HYDout_MmaxALL *= U.M

            If DoRound = True Then
                HYD_PmaxULT = Math.Round(HYD_PmaxULT, U.rF)
                HYD_PmaxALL = Math.Round(HYD_PmaxALL, U.rF)
                HYD_Lmax = Math.Round(HYD_Lmax, U.rL)
                HYD_Lmin = Math.Round(HYD_Lmin, U.rL)
                HYDout_L = Math.Round(HYDout_L, U.rL)
                HYDout_MmaxULT = Math.Round(HYDout_MmaxULT, U.rM)
                HYDout_MmaxALL = Math.Round(HYDout_MmaxALL, U.rM)
            End If

            ModifyUnits_SteelBeam(HYDinn, U, DoRound)
            ModifyUnits_SteelBeam(HYDout, U, DoRound)
        End Sub

        'Generation and reading of string @V12.39
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String

            ' Builds the delimited text form: DIVS separates fields sharing a line and vbCrLf ends
            ' a line, and FromString must be given the same separator and version. Later fields
            ' are emitted only when MyVER reaches the threshold where they appear, so asking for a
            ' lower MyVER yields the older layout.
            ToString = ""
            ToString += Me.Name & DIVS & Me.Manufacturer & vbCrLf
            ' Colour is stored as its packed ARGB integer, which FromString turns back with
            ' Color.FromArgb.
            ToString += Me.MyColor.ToArgb & vbCrLf
            ' The beam order MainSection, HYDinn, HYDout, TRANS is the order FromString reads them
            ' back in.
            SteelBeamToString(ToString, Me.MainSection, DIVS, MyVER)

            SteelBeamToString(ToString, Me.HYDinn, DIVS, MyVER)
            SteelBeamToString(ToString, Me.HYDout, DIVS, MyVER)
            SteelBeamToString(ToString, Me.TRANS, DIVS, MyVER)

            ToString += Me.UseMultipleBeams & DIVS
            ToString += Me.nBeams & vbCrLf
            ToString += Me.Cclear & vbCrLf
            ToString += Me.HasTransition & DIVS
            ToString += Me.Ltrans & vbCrLf
            ToString += Me.JackType & vbCrLf
            ToString += Me.HYD_PmaxULT & DIVS

            ToString += Me.HYD_PmaxALL & DIVS
            ToString += Me.HYD_Lmax & DIVS
            ToString += Me.HYD_Lmin & DIVS
            ToString += Me.HYDout_L & DIVS
            ToString += Me.HYDout_MmaxULT & DIVS
            ToString += Me.HYDout_MmaxALL & vbCrLf

            If MyVER >= 12.52 Then
                ' An empty designation is replaced on the object itself by a single space before
                ' writing, so this line is never empty.
                If Me.JackDesignation = "" Then Me.JackDesignation = " "
                ToString += Me.JackDesignation & vbCrLf
                ToString += Me.HYDinn_IsDoubleMember & vbCrLf
            End If

            ToString += Me.JointCapMULT & DIVS
            ToString += Me.JointCapMALL & vbCrLf

            If MyVER >= 12.42 Then
                ToString += Me.LpinOffset & vbCrLf
                ' STDL is written as a count line followed by one line per value, e.g. two entries
                ' give a line with 2 and then two value lines; an empty list writes 0 and nothing
                ' more.
                ToString += Me.STDL.Count & vbCrLf
                If STDL.Count > 0 Then
                    For i = 0 To STDL.Count - 1
                        ToString += Me.STDL(i) & vbCrLf
                    Next
                End If
            End If

            If MyVER >= 12.44 Then
                ' IncludeJointDetails ends with DIVS rather than a line break, so it shares its
                ' line with the first joint record.
                ToString += Me.IncludeJointDetails & DIVS
                ToString += JointDimsToString(MainJoint, DIVS, MyVER)
                ToString += JointDimsToString(StartJoint, DIVS, MyVER)
                ToString += JointDimsToString(EndJoint, DIVS, MyVER)
            End If

            If MyVER >= 12.47 Then
                ToString += Me.JointCapMout_ALL & DIVS
                ToString += Me.JointCapMout_ULT & vbCrLf
            End If

            If MyVER >= 12.48 Then
                ToString += Me.EndJointTypeOptionAvailable & vbCrLf
            End If
        End Function

        ''' <summary>
        ''' Reads one wale from e starting at position n, in the same field order and version gates
        ''' as ToString, leaving n just past the record for the next reader. MyVER must be the
        ''' version the text was written with; a mismatch shifts every later field.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)

            Me.Name = GetTextToCharNew(e, n, DIVS)
            Me.Manufacturer = GetTextToCharNew(e, n, vbCr)
            ' Read into an Integer first because the colour was written as a signed ARGB value.
            Dim dummy As Integer = GetTextToCharNew(e, n, vbCr)
            Me.MyColor = Color.FromArgb(dummy)

            n = StringToSteelBeam(e, n, Me.MainSection, DIVS, MyVER)

            n = StringToSteelBeam(e, n, Me.HYDinn, DIVS, MyVER)
            n = StringToSteelBeam(e, n, Me.HYDout, DIVS, MyVER)
            n = StringToSteelBeam(e, n, Me.TRANS, DIVS, MyVER)

            Me.UseMultipleBeams = GetTextToCharNew(e, n, DIVS)
            Me.nBeams = GetTextToCharNew(e, n, vbCr)
            Me.Cclear = GetTextToCharNew(e, n, vbCr)
            Me.HasTransition = GetTextToCharNew(e, n, DIVS)
            Me.Ltrans = GetTextToCharNew(e, n, vbCr)
            Me.JackType = GetTextToCharNew(e, n, vbCr)
            Me.HYD_PmaxULT = GetTextToCharNew(e, n, DIVS)

            Me.HYD_PmaxALL = GetTextToCharNew(e, n, DIVS)
            Me.HYD_Lmax = GetTextToCharNew(e, n, DIVS)
            Me.HYD_Lmin = GetTextToCharNew(e, n, DIVS)
            Me.HYDout_L = GetTextToCharNew(e, n, DIVS)
            Me.HYDout_MmaxULT = GetTextToCharNew(e, n, DIVS)
            Me.HYDout_MmaxALL = GetTextToCharNew(e, n, vbCr)

            ' Text below 12.52 has no jack designation or double-member flag, so defaults are
            ' filled in instead.
            If MyVER >= 12.52 Then
                Me.JackDesignation = GetTextToCharNew(e, n, vbCr)
                Me.HYDinn_IsDoubleMember = GetTextToCharNew(e, n, vbCr)
            Else
                Me.JackDesignation = " "
                Me.HYDinn_IsDoubleMember = False
            End If

            Me.JointCapMULT = GetTextToCharNew(e, n, DIVS)
            Me.JointCapMALL = GetTextToCharNew(e, n, vbCr)

            If MyVER >= 12.42 Then
                Me.LpinOffset = GetTextToCharNew(e, n, vbCr)
                ' c is the STDL count written by ToString; STDL is cleared before refilling so the
                ' constructor's default entry is dropped, and a count of 0 leaves it empty.
                Dim c As Integer = GetTextToCharNew(e, n, vbCr)
                Me.STDL.Clear()
                If c >= 1 Then
                    Dim a As Double
                    For i = 0 To c - 1
                        a = GetTextToCharNew(e, n, vbCr)
                        Me.STDL.Add(a)
                    Next i
                End If
            End If

            If MyVER >= 12.44 Then
                Me.IncludeJointDetails = GetTextToCharNew(e, n, DIVS)
                If MyVER <= 12.46 Then 'Before 12.46, one type of joint were supported, now three. The main joints is extended to other joint designs. The end joint is equal to start joint @V12.47
                    ' Older joint records hold five values and no Type or PinOffset, so those two
                    ' keep whatever MainJoint already held before it is copied into StartJoint and
                    ' EndJoint.
                    Me.MainJoint.Width = GetTextToCharNew(e, n, DIVS)
                    Me.MainJoint.Louter = GetTextToCharNew(e, n, DIVS)
                    Me.MainJoint.LbaseFlange = GetTextToCharNew(e, n, DIVS)
                    Me.MainJoint.Linner = GetTextToCharNew(e, n, DIVS)
                    Me.MainJoint.Dpin = GetTextToCharNew(e, n, vbCr)
                    CopyJointDim(MainJoint, StartJoint)
                    CopyJointDim(MainJoint, EndJoint)
                Else
                    ' Newer records carry three joint lines in Main, Start, End order, each read
                    ' by JointDimsFromString.
                    JointDimsFromString(MainJoint, e, n, DIVS, MyVER)
                    JointDimsFromString(StartJoint, e, n, DIVS, MyVER)
                    JointDimsFromString(EndJoint, e, n, DIVS, MyVER)
                End If
            End If

            If MyVER >= 12.47 Then
                Me.JointCapMout_ALL = GetTextToCharNew(e, n, DIVS)
                Me.JointCapMout_ULT = GetTextToCharNew(e, n, vbCr)
            Else
                ' Without separate output-joint capacities the main joint values are reused, so
                ' both pairs hold the same numbers.
                Me.JointCapMout_ULT = Me.JointCapMULT
                Me.JointCapMout_ALL = Me.JointCapMALL
            End If

            If MyVER >= 12.48 Then
                Me.EndJointTypeOptionAvailable = GetTextToCharNew(e, n, vbCr)
            Else
                Me.EndJointTypeOptionAvailable = False
            End If
        End Sub

        ''' <summary>
        ''' One line per joint with seven fields in the order Type, Width, Louter, LbaseFlange,
        ''' Linner, PinOffset, Dpin; JointDimsFromString reads them in this order, and MyVER is not
        ''' consulted.
        ''' </summary>
        Public Function JointDimsToString(ByRef JD As JointDimensions, ByRef DIVS As String, ByRef MyVER As Double) As String
            JointDimsToString = ""
            JointDimsToString += JD.Type & DIVS
            JointDimsToString += JD.Width & DIVS
            JointDimsToString += JD.Louter & DIVS
            JointDimsToString += JD.LbaseFlange & DIVS
            JointDimsToString += JD.Linner & DIVS
            JointDimsToString += JD.PinOffset & DIVS
            JointDimsToString += JD.Dpin & vbCrLf
        End Function

        Public Sub JointDimsFromString(ByRef JD As JointDimensions, ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            ' Fills JD in place, which relies on ByRef since JointDimensions is a structure.
            JD.Type = GetTextToCharNew(e, n, DIVS)
            JD.Width = GetTextToCharNew(e, n, DIVS)
            JD.Louter = GetTextToCharNew(e, n, DIVS)
            JD.LbaseFlange = GetTextToCharNew(e, n, DIVS)
            JD.Linner = GetTextToCharNew(e, n, DIVS)
            JD.PinOffset = GetTextToCharNew(e, n, DIVS)
            JD.Dpin = GetTextToCharNew(e, n, vbCr)
        End Sub

        Public Sub Copy(ByRef H As HydraulicWale, ByVal OptCopyTags As Boolean)

            ' Copies this wale's settings into an existing object H rather than creating one; TAG
            ' is copied only when OptCopyTags is True, otherwise H keeps its own tag.
            H.Name = Me.Name
            If OptCopyTags Then H.TAG = Me.TAG
            H.Manufacturer = Me.Manufacturer
            H.MainSection = Me.MainSection
            H.UseMultipleBeams = Me.UseMultipleBeams
            H.nBeams = Me.nBeams
            H.Cclear = Me.Cclear
            H.MyColor = Me.MyColor
            H.HasTransition = Me.HasTransition
            H.TRANS = Me.TRANS
            H.Ltrans = Me.Ltrans
            H.JackType = Me.JackType
            H.HYDinn = Me.HYDinn
            H.HYDout = Me.HYDout
            H.HYD_PmaxULT = Me.HYD_PmaxULT
            H.HYD_PmaxALL = Me.HYD_PmaxALL
            H.HYD_Lmax = Me.HYD_Lmax
            H.HYD_Lmin = Me.HYD_Lmin
            H.HYDout_L = Me.HYDout_L
            H.HYDout_MmaxULT = Me.HYDout_MmaxULT
            H.HYDout_MmaxALL = Me.HYDout_MmaxALL
            H.HYDinn_IsDoubleMember = Me.HYDinn_IsDoubleMember
            H.JointCapMULT = Me.JointCapMULT
            H.JointCapMALL = Me.JointCapMALL
            H.JointCapMout_ALL = Me.JointCapMout_ALL
            H.JointCapMout_ULT = Me.JointCapMout_ULT
            H.LpinOffset = Me.LpinOffset
            ' H's STDL is cleared and refilled rather than replaced, so H keeps its own list
            ' object and later edits to either list stay separate.
            H.STDL.Clear()
            H.STDL.AddRange(Me.STDL)
            H.IncludeJointDetails = Me.IncludeJointDetails
            ' Joint dimensions go through CopyJointDim, writing directly into H's structure
            ' fields.
            CopyJointDim(MainJoint, H.MainJoint)
            CopyJointDim(StartJoint, H.StartJoint)
            CopyJointDim(EndJoint, H.EndJoint)
            H.EndJointTypeOptionAvailable = EndJointTypeOptionAvailable
        End Sub

        ''' <summary>
        ''' Field-by-field copy from J1 into J2; J2 must be ByRef for the stored target structure to
        ''' change.
        ''' </summary>
        Public Sub CopyJointDim(ByRef J1 As JointDimensions, ByRef J2 As JointDimensions)
            J2.Type = J1.Type
            J2.Width = J1.Width
            J2.Louter = J1.Louter
            J2.LbaseFlange = J1.LbaseFlange
            J2.Linner = J1.Linner
            J2.Dpin = J1.Dpin
            J2.PinOffset = J1.PinOffset
        End Sub

        '@V12.39 changes
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double, ByRef H As List(Of HydraulicWale)) As String

            ' Serialises the list H, not this instance, framed by a header and a footer comment
            ' line. The count line holds H.Count - 1, the last index: three wales write 2, an
            ' empty list writes -1.
            ToString = ""
            ToString += "* Hydraulic waler sections" & vbCrLf

            Dim C As Integer = H.Count - 1
            ToString += C & vbCrLf

            If C >= 0 Then
                For i = 0 To C
                    ToString += H(i).ToString(DIVS, MyVER)
                Next i
            End If
            ToString += "* End hydraulic wale sections" & vbCrLf

        End Function

        '@V12.39 changes
        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer, ByRef H As List(Of HydraulicWale))

            ' Clears H, then reads the frame written by the list form of ToString.
            H.Clear()

            GetTextToCharNew(e, n, vbCr) 'Skip the first line. This lines contains a comment

            ' C is the last index, so the loop runs C + 1 times; the -1 written for an empty list
            ' skips it.
            Dim C As Integer = GetTextToCharNew(e, n, vbCr)

            Dim BS As HydraulicWale
            If C >= 0 Then
                For i = 0 To C
                    ' Each wale is built with a fresh tag, since the text carries none, and with
                    ' the MyU = 1 default for STDL.
                    BS = New HydraulicWale(1, True)
                    BS.FromString(e, n, DIVS, MyVER)
                    H.Add(BS)
                Next i
            End If

            GetTextToCharNew(e, n, vbCr) 'Skip the last line. This lines contains a comment
        End Sub

        '@V12.37 changes
        Public Function ToDataBaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation) As String
            ' Prefixes the single-wale text with the version and unit system it was written in, so
            ' FromDataBaseString can read older entries and convert units.
            ToDataBaseString = ""
            ToDataBaseString += MyVER & vbCrLf
            ToDataBaseString += MyI.UnitSystem & vbCrLf
            ToDataBaseString += ToString(DIVS, MyVER)
        End Function

        '@V12.37 changes
        Public Function FromDataBaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef e As String, ByRef MyI As ProjectInformation) As Boolean

            ' A runtime error while parsing jumps to L0 and leaves the result False; the record is
            ' read with the version stored in e, MyVER2.
            On Error GoTo L0
            FromDataBaseString = False

            ' n starts at 0, the beginning of e.
            Dim n As Integer

            Dim MyVER2 As Double = GetTextToCharNew(e, n)
            Dim MyUnitSystem As Integer = GetTextToCharNew(e, n)
            FromString(e, n, DIVS, MyVER2)
            FromDataBaseString = True
            If MyUnitSystem <> MyI.UnitSystem Then
                ' UnitConvert is indexed by unit system minus one, so system 1 maps to
                ' UnitConvert(0); the convertor goes from the stored system to the project's, and
                ' ModifyUnits then rescales and rounds the wale.
                Dim U As UnitConversion = DetermineUnitConvertor(UnitConvert(MyUnitSystem - 1), UnitConvert(MyI.UnitSystem - 1))
                ModifyUnits(U, True)
            End If

L0:
        End Function

        '@V12.33 changes
        Public Function JackFromDataBaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef e As String, ByRef MyI As ProjectInformation) As Boolean

            ' Same header handling as FromDataBaseString, but only the jack part is read and only
            ' ModifyUnitsRam is applied, so the main beam, transition and joint values of this
            ' wale are untouched.
            On Error GoTo L0
            JackFromDataBaseString = False

            Dim n As Integer

            Dim MyVER2 As Double = GetTextToCharNew(e, n)
            Dim MyUnitSystem As Integer = GetTextToCharNew(e, n)
            ' Calls the Sub overload of the same name, picked out by its extra n argument.
            JackFromDataBaseString(DIVS, MyVER2, e, n)
            JackFromDataBaseString = True
            If MyUnitSystem <> MyI.UnitSystem Then
                Dim U As UnitConversion = DetermineUnitConvertor(UnitConvert(MyUnitSystem - 1), UnitConvert(MyI.UnitSystem - 1))
                ModifyUnitsRam(U, True)
            End If

L0:
        End Function

        Public Function JackToDatabaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation) As String

            ' Jack-only database text: version, unit system, HYDinn and HYDout beams, then jack
            ' type and limits in the order the Sub JackFromDataBaseString reads them.
            JackToDatabaseString = ""
            JackToDatabaseString += MyVER & vbCrLf
            JackToDatabaseString += MyI.UnitSystem & vbCrLf
            If Me.JackDesignation = "" Then Me.JackDesignation = " "
            SteelBeamToString(JackToDatabaseString, Me.HYDinn, DIVS, MyVER)
            SteelBeamToString(JackToDatabaseString, Me.HYDout, DIVS, MyVER)
            JackToDatabaseString += Me.JackType & vbCrLf
            JackToDatabaseString += Me.HYD_PmaxULT & DIVS
            JackToDatabaseString += Me.HYD_PmaxALL & DIVS
            JackToDatabaseString += Me.HYD_Lmax & DIVS
            JackToDatabaseString += Me.HYD_Lmin & DIVS
            JackToDatabaseString += Me.HYDout_L & DIVS
            JackToDatabaseString += Me.HYDout_MmaxULT & DIVS
            JackToDatabaseString += Me.HYDout_MmaxALL & vbCrLf

            If MyVER >= 12.52 Then
                JackToDatabaseString += Me.JackDesignation & vbCrLf
                JackToDatabaseString += Me.HYDinn_IsDoubleMember & vbCrLf
            End If

        End Function

        '@V12.33 changes
        Public Sub JackFromDataBaseString(ByRef DIVS As String, ByRef MyVER As Double, ByRef e As String, ByRef n As Integer)

            ' Reads jack fields from position n onward; each beam reader returns the new position,
            ' which is stored back into n.
            n = StringToSteelBeam(e, n, Me.HYDinn, DIVS, MyVER)
            n = StringToSteelBeam(e, n, Me.HYDout, DIVS, MyVER)
            Me.JackType = GetTextToCharNew(e, n, vbCr)
            Me.HYD_PmaxULT = GetTextToCharNew(e, n, DIVS)
            Me.HYD_PmaxALL = GetTextToCharNew(e, n, DIVS)
            Me.HYD_Lmax = GetTextToCharNew(e, n, DIVS)
            Me.HYD_Lmin = GetTextToCharNew(e, n, DIVS)
            Me.HYDout_L = GetTextToCharNew(e, n, DIVS)
            Me.HYDout_MmaxULT = GetTextToCharNew(e, n, DIVS)
            Me.HYDout_MmaxALL = GetTextToCharNew(e, n, vbCr)
            If MyVER >= 12.52 Then
                Me.JackDesignation = GetTextToCharNew(e, n, vbCr)
                Me.HYDinn_IsDoubleMember = GetTextToCharNew(e, n, vbCr)
            Else
                Me.JackDesignation = " "
                Me.HYDinn_IsDoubleMember = False
            End If

        End Sub

        '@V12.33 changes
        Public Sub DrawBasicSectionPlanNodes(ByRef g As Graphics, ByRef BM As SteelBeam, ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef C_off As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef MyI As ProjectInformation, ByRef MyGRP As System.Drawing.Drawing2D.GraphicsPath)

            ' The angle from the x-axis and the node distance set the rotation and drawn length;
            ' the node pair goes through Offset_NodePathXYplane with C_off before drawing starts
            ' at NNr(0).
            Dim AngleRAD As Double = FindAnglefromX(NN1, NN2)
            Dim MyL As Double = Node_Distance(NN1, NN2)
            Dim NNr(1), NNr2(1) As NODE

            NNr(0) = NN1
            NNr(1) = NN2
            Offset_NodePathXYplane(NNr, NNr2, C_off, True)
            DrawBasicSectionPlan(g, BM, NNr(0).X, NNr(0).Y, MyL, AngleRAD, MyG, Xo, Yo, MyPEN, MyBR, MyI, MyGRP)
        End Sub

        '@V12.33 changes
        Public Sub DrawBasicSectionPlan(ByRef g As Graphics, ByRef BM As SteelBeam, ByRef X1 As Double, ByRef Z1 As Double, ByRef MyL As Double, ByRef AngleRAD As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef MyI As ProjectInformation, ByRef MyGRP As System.Drawing.Drawing2D.GraphicsPath)

            ' Draws BM in plan as a filled outer rectangle of depth D, an inner outline set in by
            ' the flange or tP thickness on each side, and a plate at each end. Coordinates are
            ' built unrotated from (X1, Z1), rotated about that point when AngleRAD is nonzero,
            ' then mapped to screen points.
            Dim MyGrp2 As New System.Drawing.Drawing2D.GraphicsPath
            Dim X(3), Z(3) As Double
            Dim D As Double = BM.D

            'Draw main section
            X(0) = X1
            ' D is scaled by MyI.ConvDX before being added to the model coordinate Z1; the length
            ' MyL is used as given.
            Z(0) = Z1 + D * 0.5 * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - D * 0.5 * MyI.ConvDX
            X(2) = X1 + Dir() * MyL
            Z(2) = Z(1)
            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0 Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            Dim p(3) As PointF

            'plot
            Dim i As Integer
            For i = 0 To p.GetUpperBound(0)
                ' x grows rightward from MyG.Xmin and y is flipped so larger Z appears higher: Xo
                ' = 10, Xmin = 0, ScaleX = 2, X = 5 give 20; Yo = 10, Ymax = 50, ScaleY = 2, Z =
                ' 40 give 30.
                p(i).X = Xo + (X(i) - MyG.Xmin) * MyG.ScaleX
                p(i).Y = Yo + (MyG.Ymax - Z(i)) * MyG.ScaleY
            Next i
            MyGrp2.AddPolygon(p)
            ' The outer outline is appended to the caller's MyGRP; the inner outline drawn next is
            ' not, while each end plate adds its own polygon there.
            MyGRP.AddPath(MyGrp2, True)

            g.FillPath(MyBR, MyGrp2)
            g.DrawPath(MyPEN, MyGrp2)
            ' Reset empties MyGrp2 so the inner rectangle is not drawn together with the outer
            ' one.
            MyGrp2.Reset()

            ' Inset thickness is tP for Type 1 and tf otherwise; with D = 300 and tf = 20 the
            ' inner lines sit 130 each side of the axis before ConvDX.
            Dim tf As Double = BM.tf
            If BM.Type = 2 Then tf = BM.tf
            If BM.Type = 1 Then tf = BM.tP


            X(0) = X1
            Z(0) = Z1 + (D * 0.5 - tf) * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - (D * 0.5 - tf) * MyI.ConvDX
            X(2) = X1 + Dir() * MyL
            Z(2) = Z(1)
            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0 Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)

            'plot
            For i = 0 To p.GetUpperBound(0)
                p(i).X = Xo + (X(i) - MyG.Xmin) * MyG.ScaleX
                p(i).Y = Yo + (MyG.Ymax - Z(i)) * MyG.ScaleY
            Next i

            MyGrp2.AddPolygon(p)
            Dim MyPEN0 As New Pen(MyPEN.Color)
            ' Types 1 and 2 draw the inner lines dashed, other types solid, in MyPEN's colour.
            If BM.Type = 2 Or BM.Type = 1 Then
                MyPEN0.DashStyle = Drawing2D.DashStyle.Dash
            End If
            g.DrawPath(MyPEN0, MyGrp2)

            'Finally draw connector plates
            Dim OptShowNormal As Boolean = True
            ' Plates are square, BM.D by BM.D, with thickness BM.tf.
            Dim PL As New StrutPlateStiffenerConnection
            PL.Dpl = BM.D
            PL.Bpl = BM.D
            PL.Tplate = BM.tf

            DrawPlateConnector(g, X1, Z1, PL, MyG, Xo, Yo, MyI, OptShowNormal, Dir(), AngleRAD, MyGRP, MyPEN, MyBR, D, Nothing)

            Dim Xm, Zm As Double
            ' Xm, Zm is the midpoint of the inner rectangle's far end after rotation, which lies
            ' on the member axis; the second plate is turned by pi so it faces back along the
            ' member.
            Xm = 0.5 * (X(2) + X(3))
            Zm = 0.5 * (Z(2) + Z(3))

            DrawPlateConnector(g, Xm, Zm, PL, MyG, Xo, Yo, MyI, OptShowNormal, Dir(), AngleRAD + Math.PI, MyGRP, MyPEN, MyBR, D, Nothing)


        End Sub
        '@V12.33 changes
        Public Sub DrawPlateConnector(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double, ByRef PL As StrutPlateStiffenerConnection, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, ByRef OptShowNormal As Boolean, ByRef DIR As Double, ByRef AngleRAD As Double, ByRef MyGRP As System.Drawing.Drawing2D.GraphicsPath, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef ConnectMemberSize As Double, ByVal ConnectMemberAng As Double)

            ' Draws one plate as a filled rectangle of the plate depth centred on (X1, Z1) and
            ' Tplate thick in the DIR direction, rotated about (X1, Z1), and adds it to MyGRP.
            ' Depth is Dpl, or Bpl when ShapeType is 2 and OptShowNormal is True.
            Dim X(3), Z(3) As Double
            Dim p(3) As PointF
            Dim D As Double = PL.Dpl
            If PL.ShapeType = 2 Then
                If OptShowNormal = True Then
                    D = PL.Bpl
                End If
            End If

            X(0) = X1
            Z(0) = Z1 + D * 0.5 * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - D * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * PL.Tplate * MyI.ConvDX
            Z(2) = Z(1)
            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0 Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p, X, Z, Xo, Yo, MyG)
            Dim MyGrp2 As New System.Drawing.Drawing2D.GraphicsPath
            MyGrp2.AddPolygon(p)
            g.FillPath(MyBR, MyGrp2)
            g.DrawPath(MyPEN, MyGrp2)
            MyGRP.AddPath(MyGrp2, True)
        End Sub

        'Return Inerta of a waler
        Public Function ReturnEI(ByRef MyI As ProjectInformation) As Double
            Dim E As Double = Me.MainSection.E
            Dim I As Double = Me.MainSection.Ixx
            Dim A As Double
            If Me.UseMultipleBeams Then
                I *= Me.nBeams
                A *= Me.nBeams
            End If
            Dim EE As Double = E * MyI.ConvFY / MyI.ConvDX ^ 2
            I *= MyI.ConvDX ^ 4
            Return EE * I
        End Function

        ''' <summary>
        ''' Main section modulus scaled by ConvFY / ConvDX^2, the same factor used inside ReturnEI;
        ''' the beam count does not change the result.
        ''' </summary>
        Public Function ReturnE(ByRef MyI As ProjectInformation) As Double
            Dim E As Double = Me.MainSection.E
            Dim A As Double
            If Me.UseMultipleBeams Then
                A *= Me.nBeams
            End If
            Return E * MyI.ConvFY / MyI.ConvDX ^ 2
        End Function

        ''' <summary>
        ''' Same inertia as used by ReturnEI, so ReturnE times ReturnI equals ReturnEI.
        ''' </summary>
        Public Function ReturnI(ByRef MyI As ProjectInformation) As Double
            Dim I As Double = Me.MainSection.Ixx
            Dim A As Double
            If Me.UseMultipleBeams Then
                I *= Me.nBeams
                A *= Me.nBeams
            End If
            I *= MyI.ConvDX ^ 4
            Return I
        End Function

        ''' <summary>
        ''' Writes a GENNAME element with ID list holding one HydraulicWale element per entry, with
        ''' IDs 0, 1, 2 in list order; ReadXMLlist reads those children back.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of HydraulicWale))

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            Dim I As Integer = -1
            For Each p In L
                I = I + 1
                p.WriteToXML(wn, "HydraulicWale", I)
            Next
            wn.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Clears L, then reads only children named HydraulicWale and ignores others; each is built
        ''' without a tag so only those still lacking one after ReadXML draw from the counter.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of HydraulicWale))
            L.Clear()

            For Each W1 As XmlNode In wn
                Dim A = W1.LocalName
                Select Case A
                    Case "HydraulicWale"
                        Dim B As New HydraulicWale(1, False)
                        B.ReadXML(W1.ChildNodes)
                        If B.TAG = "" Then B.TAG = GetNextTag()
                        L.Add(B)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes one wale as child elements named after its fields; ReadXML matches on those
        ''' names, so renaming an element here needs the same change there.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            '####################
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Manufacturer", Manufacturer)
            WriteSteelBeamToXML(MainSection, wn, "bm", "MainSection")
            wn.WriteElementString("UseMultipleBeams", UseMultipleBeams)
            wn.WriteElementString("nBeams", nBeams)
            wn.WriteElementString("Cclear", Cclear)

            wn.WriteElementString("MyColor", MyColor.ToArgb)
            wn.WriteElementString("HasTransition", HasTransition)
            WriteSteelBeamToXML(TRANS, wn, "TRANS", "TRANS")
            wn.WriteElementString("Ltrans", Ltrans)
            wn.WriteElementString("JackDesignation", JackDesignation)
            wn.WriteElementString("JackType", JackType)
            WriteSteelBeamToXML(HYDinn, wn, "HYDin", "HYDinn")
            wn.WriteElementString("HYDinn_IsDoubleMember", HYDinn_IsDoubleMember)

            WriteSteelBeamToXML(HYDout, wn, "HYDout", "HYDout")
            wn.WriteElementString("HYD_PmaxULT", HYD_PmaxULT)
            wn.WriteElementString("HYD_PmaxALL", HYD_PmaxALL)
            wn.WriteElementString("HYD_Lmax", HYD_Lmax)
            wn.WriteElementString("HYD_Lmin", HYD_Lmin)
            wn.WriteElementString("HYDout_L", HYDout_L)
            wn.WriteElementString("HYDout_MmaxULT", HYDout_MmaxULT)
            wn.WriteElementString("HYDout_MmaxALL", HYDout_MmaxALL)

            wn.WriteElementString("JointCapMULT", JointCapMULT)
            wn.WriteElementString("JointCapMALL", JointCapMALL)
            wn.WriteElementString("JointCapMout_ULT", JointCapMout_ULT)
            wn.WriteElementString("JointCapMout_ALL", JointCapMout_ALL)
            wn.WriteElementString("JointMain_Type", JointMain_Type)
            WriteDoubleListToXML(wn, "STDL", STDL, "list")
            wn.WriteElementString("LpinOffset", LpinOffset)

            wn.WriteElementString("IncludeJointDetails", IncludeJointDetails)
            WriteJointDimensionsToXML("MainJoint", MainJoint, wn, "jt")
            WriteJointDimensionsToXML("StartJoint", StartJoint, wn, "jt")
            wn.WriteElementString("EndJointTypeOptionAvailable", EndJointTypeOptionAvailable)
            WriteJointDimensionsToXML("EndJoint", EndJoint, wn, "jt")

            wn.WriteElementString("SpecifyJointShearCap", SpecifyJointShearCap)
            wn.WriteElementString("VCAP_JOINT_ALL", VCAP_JOINT_ALL)
            wn.WriteElementString("VCAP_JOINT_ULT", VCAP_JOINT_ULT)

            wn.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn1 As XmlNodeList)
            ' Order-independent: each child is dispatched by its local name, unknown names are
            ' skipped, and fields with no element keep their constructor defaults. Text values are
            ' converted to each field's type implicitly.
            For Each ND As XmlNode In wn1
                Dim A = ND.LocalName
                Select Case A
                    Case "Name" : Name = ND.InnerText
                    Case "Manufacturer" : Manufacturer = ND.InnerText
                    Case "MainSection" : ReadSteelBeamFromXML(MainSection, ND)
                    Case "UseMultipleBeams" : UseMultipleBeams = ND.InnerText
                    Case "nBeams" : nBeams = ND.InnerText
                    Case "Cclear" : Cclear = ND.InnerText
                    ' MyColor was written with ToArgb, so it comes back through Color.FromArgb.
                    Case "MyColor" : MyColor = Color.FromArgb(ND.InnerText)
                    Case "HasTransition" : HasTransition = ND.InnerText
                    Case "TRANS" : ReadSteelBeamFromXML(TRANS, ND)
                    Case "Ltrans" : Ltrans = ND.InnerText
                    Case "JackDesignation" : JackDesignation = ND.InnerText
                    Case "JackType" : JackType = ND.InnerText
                    Case "HYDinn" : ReadSteelBeamFromXML(HYDinn, ND)
                    Case "HYDinn_IsDoubleMember" : HYDinn_IsDoubleMember = ND.InnerText

                    Case "HYDout" : ReadSteelBeamFromXML(HYDout, ND)
                    Case "HYD_PmaxULT" : HYD_PmaxULT = ND.InnerText
                    Case "HYD_PmaxALL" : HYD_PmaxALL = ND.InnerText
                    Case "HYD_Lmax" : HYD_Lmax = ND.InnerText
                    Case "HYD_Lmin" : HYD_Lmin = ND.InnerText
                    Case "HYDout_L" : HYDout_L = ND.InnerText
                    Case "HYDout_MmaxULT" : HYDout_MmaxULT = ND.InnerText
                    Case "HYDout_MmaxALL" : HYDout_MmaxALL = ND.InnerText

                    Case "JointCapMULT" : JointCapMULT = ND.InnerText
                    Case "JointCapMALL" : JointCapMALL = ND.InnerText
                    Case "JointCapMout_ULT" : JointCapMout_ULT = ND.InnerText
                    Case "JointCapMout_ALL" : JointCapMout_ALL = ND.InnerText
                    Case "JointMain_Type" : JointMain_Type = ND.InnerText
                    Case "STDL" : ReadDoubleListFromXML(ND, STDL)
                    Case "LpinOffset" : LpinOffset = ND.InnerText
                    Case "IncludeJointDetails" : IncludeJointDetails = ND.InnerText


                    Case "MainJoint" : ReadJointDimensionsXML(MainJoint, ND.ChildNodes)
                    Case "StartJoint" : ReadJointDimensionsXML(StartJoint, ND.ChildNodes)
                    Case "EndJointTypeOptionAvailable" : EndJointTypeOptionAvailable = ND.InnerText
                    Case "EndJoint" : ReadJointDimensionsXML(EndJoint, ND.ChildNodes)

                    Case "SpecifyJointShearCap" : SpecifyJointShearCap = ND.InnerText
                    Case "VCAP_JOINT_ALL" : VCAP_JOINT_ALL = ND.InnerText
                    Case "VCAP_JOINT_ULT" : VCAP_JOINT_ULT = ND.InnerText

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Element names here must match the cases in ReadJointDimensionsXML.
        ''' </summary>
        Public Shared Sub WriteJointDimensionsToXML(ByRef GENNAME As String, ByRef p As JointDimensions, ByRef wn As System.Xml.XmlWriter, ByRef ID As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Type", p.Type)
            wn.WriteElementString("Width", p.Width)
            wn.WriteElementString("Louter", p.Louter)
            wn.WriteElementString("LbaseFlange", p.LbaseFlange)
            wn.WriteElementString("Linner", p.Linner)
            wn.WriteElementString("Dpin", p.Dpin)
            wn.WriteElementString("PinOffset", p.PinOffset)
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' p is ByRef because JointDimensions is a structure; missing elements leave the matching
        ''' fields unchanged.
        ''' </summary>
        Public Shared Sub ReadJointDimensionsXML(ByRef p As JointDimensions, ByRef wn As System.Xml.XmlNodeList)
            For Each ND As XmlNode In wn
                Dim A = ND.LocalName
                Select Case A
                    Case "Type" : p.Type = ND.InnerText
                    Case "Width" : p.Width = ND.InnerText
                    Case "Louter" : p.Louter = ND.InnerText
                    Case "LbaseFlange" : p.LbaseFlange = ND.InnerText
                    Case "Linner" : p.Linner = ND.InnerText
                    Case "Dpin" : p.Dpin = ND.InnerText
                    Case "PinOffset" : p.PinOffset = ND.InnerText
                End Select
            Next
        End Sub

        Public Shared Function CloneList(ByRef L As List(Of HydraulicWale)) As List(Of HydraulicWale)
            'Clone a list
            Dim ST As New List(Of HydraulicWale)
            For Each p In L
                ' MemberwiseClone copies field values: structure fields such as MainJoint are
                ' duplicated, but each clone shares its source's STDL list object and keeps its
                ' TAG, so ReturnFromTag finds clones by the source's tags.
                ST.Add(DirectCast(p.MemberwiseClone(), MOD_HydraulicWales.HydraulicWale))
            Next
            Return ST
        End Function

#End Region

    End Class

    '@V12.66: From V12.65, this strucuture is used to store a joint type and dimension instead of just the dimensions.
    Public Structure JointDimensions
        ''' <summary>
        ''' Type is written and read first in each joint record; the lengths after it are converted
        ''' by U.L, except Dpin, which uses U.Dx.
        ''' </summary>
        Public Type As Integer
        Public Width As Double
        Public Louter As Double
        Public LbaseFlange As Double
        Public Linner As Double 'Distance from the center of the pin to the inner waler or strut
        Public Dpin As Double 'Pin diameter
        Public PinOffset As Double 'Only used if the Type = HydraulicWale.JOINTTYPE_DOUBLEPINEXTERNAL or JOINTTYPE_EXTERNALSINGLEPIN

    End Structure

End Module
