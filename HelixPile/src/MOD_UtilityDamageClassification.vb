' Defines damage criteria and repair-cost profiles for buried utilities and reads and writes them
' as XML. A UtilityDamageClassification holds one material's UtilityDamageProfile objects, each
' tied to a diameter range or to all diameters. Each profile is made of banded
' UtilityDamageProfileSet objects whose alert limits turn a measured strain, rotation, pullout,
' settlement or horizontal movement into a fractional damage category. Callers pick profiles with
' ReturnApplicableProfile and take the largest category over their sets; UtilityDamageCost then
' turns a category, diameter and depth into a cost through lookup tables. The default factories
' write their numbers in unit system 1 and then convert through ModifyUnits, and both top-level
' classes issue tags from shared counters that the XML list methods save and restore.
Imports System.Xml
Module MOD_UtilityDamageClassification
    ''' <summary>
    ''' One material's damage criteria: a name, a tag, a material code and the profiles in PROFS.
    ''' Instances come from the SetDefault methods, from ReadXML or from Clone, and the Shared
    ''' helpers find them by tag or by material inside a caller's list.
    ''' </summary>
    Public Class UtilityDamageClassification
        Public Name As String
        Public TAG As String
        ''' <summary>
        ''' Holds one of the MAT_ constants below; each SetDefault method sets it and
        ''' ReturnFromMaterialType compares against it.
        ''' </summary>
        Public MAT_TYPE As Integer
        ''' <summary>
        ''' Passing False skips the tag, so objects that will take their tag from XML or from Clone
        ''' do not advance the shared counter.
        ''' </summary>
        Public Sub New(Optional ByVal SetTag As Boolean = True)
            If SetTag Then TAG = GetNextTag()
        End Sub
        ''' <summary>
        ''' Increments the shared counter before formatting, so the first tag in a session is
        ''' UTILDMGP_1 and each later call gives the next number; ReadXMLlist restores the counter
        ''' so new tags continue after the loaded ones.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            CounterNextItem += 1
            Return "UTILDMGP_" & CStr(CounterNextItem)
        End Function
        ''' <summary>
        ''' Linear search that returns the first item whose TAG equals the given one, or Nothing
        ''' when the list is Nothing, empty or has no match; if tags repeat, the earliest entry
        ''' wins.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef L As List(Of UtilityDamageClassification), ByRef TAG_TO_MATCH As String) As UtilityDamageClassification
            If L Is Nothing Then Return Nothing
            For Each T In L
                If T.TAG = TAG_TO_MATCH Then Return T
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Collects every item with the given material code in list order; when nothing matches,
        ''' the result is an empty list rather than Nothing.
        ''' </summary>
        Public Shared Function ReturnFromMaterialType(ByRef L As List(Of UtilityDamageClassification), ByRef MAT_TYPE_TO_MATCH As Integer) As List(Of UtilityDamageClassification)

            Dim M As New List(Of UtilityDamageClassification)
            For Each T In L
                If T.MAT_TYPE = MAT_TYPE_TO_MATCH Then M.Add(T)
            Next
            Return M
        End Function
        ''' <summary>
        ''' Material codes stored in MAT_TYPE. GenerateStandard switches on them, and MAT_PVC has no
        ''' default profile there.
        ''' </summary>
        Public Const MAT_TYPE_UNDEFINED As Integer = -1
        Public Const MAT_RCP As Integer = 0
        Public Const MAT_BRICK As Integer = 1
        Public Const MAT_WELDED_STEEL_PILE As Integer = 2
        Public Const MAT_CIP As Integer = 3
        Public Const MAT_TERRA_COTTA_PIPE As Integer = 4
        Public Const MAT_VCP As Integer = 5
        Public Const MAT_DIP As Integer = 6
        Public Const MAT_CAST_IRON As Integer = 7
        Public Const MAT_PVC As Integer = 8
        ''' <summary>
        ''' Profiles for this material. A profile with DiamLim below zero applies to every diameter;
        ''' positive DiamLim values have to be in ascending order for ReturnApplicableProfile to
        ''' pick the right one.
        ''' </summary>
        Public PROFS As New List(Of UtilityDamageProfile)
        ''' <summary>
        ''' Shared by all instances, so tags are numbered across every classification list in the
        ''' process rather than per list.
        ''' </summary>
        Public Shared CounterNextItem As Integer = 0
        ''' <summary>
        ''' Returns every diameter-independent profile plus at most one sized profile, the one with
        ''' the largest DiamLim that DIAM strictly exceeds.
        ''' </summary>
        Public Function ReturnApplicableProfile(ByRef DIAM As Double) As List(Of UtilityDamageProfile)
            Dim RET As New List(Of UtilityDamageProfile)
            For Each D In PROFS
                If D.DiamLim < 0 Then RET.Add(D)
            Next
            ' A zero or negative diameter skips the sized profiles and leaves only the ones
            ' collected above.
            If DIAM > 0 Then
                ' Walking from the end makes the first hit the largest threshold below DIAM, given
                ' ascending order. With the cast iron table, DIAM 18 passes over 40, 30, 24 and 20
                ' and takes the 16 profile. DIAM 6 matches none because 6 > 6 is false, and for
                ' cast iron the result is then empty.
                For II = PROFS.Count - 1 To 0 Step -1
                    If PROFS(II).DiamLim > 0 Then
                        If DIAM > PROFS(II).DiamLim Then
                            RET.Add(PROFS(II))
                            Return RET
                        End If
                    End If
                Next
            End If
            Return RET
        End Function
        ''' <summary>
        ''' Index of the first item with a matching TAG, or -1 when the list is Nothing, empty or
        ''' has no match.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of UtilityDamageClassification), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            For I = 0 To L.Count - 1
                If L(I).TAG = TAG_TO_MATCH Then Return I
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Builds one default classification per material from RCP to cast iron, eight in all, in
        ''' the order of the material constants; PVC gets none. Each item gets a fresh tag, so one
        ''' call advances the shared counter by eight.
        ''' </summary>
        Public Shared Function GenerateStandardList(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of UtilityDamageClassification)
            Dim out As New List(Of UtilityDamageClassification)
            Dim Utemp As New UtilityDamageClassification(True)
            Utemp.SetDefaultRCP(MyI)
            out.Add(Utemp)

            Utemp = New UtilityDamageClassification(True)
            Utemp.SetDefaultBrick(MyI)
            out.Add(Utemp)

            Utemp = New UtilityDamageClassification(True)
            Utemp.SetDefaultWSP(MyI)
            out.Add(Utemp)

            Utemp = New UtilityDamageClassification(True)
            Utemp.SetDefaultCIP(MyI)
            out.Add(Utemp)

            Utemp = New UtilityDamageClassification(True)
            Utemp.SetDefaultTCP(MyI)
            out.Add(Utemp)

            Utemp = New UtilityDamageClassification(True)
            Utemp.SetDefaultVCP(MyI)
            out.Add(Utemp)

            Utemp = New UtilityDamageClassification(True)
            Utemp.SetDefaultDIP(MyI)
            out.Add(Utemp)

            Utemp = New UtilityDamageClassification(True)
            Utemp.SetCastIron(MyI)
            out.Add(Utemp)

            ' The default numbers are written in unit system 1; for any other system the whole
            ' list is converted once, with rounding, after all items exist.
            If MyI.UnitSystem <> 1 Then
                Dim U As New UnitConversion
                U = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(out, U, True)
            End If
            Return out
        End Function
        ''' <summary>
        ''' Builds one default classification for a material code. PVC returns Nothing, and so do
        ''' MAT_TYPE_UNDEFINED and any other negative code, through the check at the end. A
        ''' non-negative code that matches no case returns an object with only a tag. A tag is drawn
        ''' at the start in every case, so even a Nothing result advances the counter.
        ''' </summary>
        Public Shared Function GenerateStandard(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyTyp As Integer) As UtilityDamageClassification
            Dim Utemp As New UtilityDamageClassification(True)
            Select Case MyTyp
                Case MAT_RCP
                    Utemp.SetDefaultRCP(MyI)
                Case MAT_BRICK
                    Utemp.SetDefaultBrick(MyI)
                Case MAT_WELDED_STEEL_PILE
                    Utemp.SetDefaultWSP(MyI)
                Case MAT_CIP
                    Utemp.SetDefaultCIP(MyI)
                Case MAT_TERRA_COTTA_PIPE
                    Utemp.SetDefaultTCP(MyI)
                Case MAT_VCP
                    Utemp.SetDefaultVCP(MyI)
                Case MAT_DIP
                    Utemp.SetDefaultDIP(MyI)
                Case MAT_CAST_IRON
                    Utemp.SetCastIron(MyI)
                Case MAT_PVC
                    Return Nothing
            End Select
            ' When no profiles were set, the conversion loop has nothing to change.
            If MyI.UnitSystem <> 1 Then
                Dim U As New UnitConversion
                U = DetermineUnitConvertor(1, MyI.UnitSystem)
                Utemp.ModifyUnits(U, True)
            End If
            If MyTyp >= 0 Then Return Utemp
            Return Nothing
        End Function
        ''' <summary>
        ''' Brick criteria: one diameter-independent profile (DiamLim stays -1) with three touching
        ''' tensile strain bands. The bands are 0–0.00015, 0.00015–0.0003 and 0.0003–0.0004, as
        ''' categories 1, 2 and 3 in green, orange and red. MyI is not read here.
        ''' </summary>
        Public Sub SetDefaultBrick(ByRef MyI As MODprojectInfo.ProjectInformation)
            MAT_TYPE = MAT_BRICK
            Name = "Brick"
            ' The list is replaced rather than added to, so calling a SetDefault method on an
            ' existing object discards its earlier profiles.
            PROFS = New List(Of UtilityDamageProfile)
            Dim S1 As New UtilityDamageProfileSet
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, 0.00015)
            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            ' Taking the lower bound from S1's ValMax keeps the bands touching, so changing one
            ' band's upper value here also moves the next band's lower value.
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, 0.0003)
            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, 0.0004)
            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            PROFS.Add(P1)
        End Sub
        ''' <summary>
        ''' Welded steel pile: the same three-band tensile layout as brick, with bands 0–0.0006,
        ''' 0.0006–0.0009 and 0.0009–0.0012.
        ''' </summary>
        Public Sub SetDefaultWSP(ByRef MyI As MODprojectInfo.ProjectInformation)
            MAT_TYPE = MAT_WELDED_STEEL_PILE
            Name = "WSP: Welded Steel Pile"
            PROFS = New List(Of UtilityDamageProfile)
            Dim S1 As New UtilityDamageProfileSet
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, 0.0006)
            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, 0.0009)
            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, 0.0012)
            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            PROFS.Add(P1)
        End Sub
        ''' <summary>
        ''' Cast-in-place concrete: one unsized profile with tensile bands 0–0.0003, 0.0003–0.00045
        ''' and 0.00045–0.0006.
        ''' </summary>
        Public Sub SetDefaultCIP(ByRef MyI As MODprojectInfo.ProjectInformation)
            MAT_TYPE = MAT_CIP
            Name = "CIP: Cast In Place Concrete"
            PROFS = New List(Of UtilityDamageProfile)
            Dim S1 As New UtilityDamageProfileSet
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, 0.0003)
            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, 0.00045)
            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, 0.0006)
            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            PROFS.Add(P1)
        End Sub
        ''' <summary>
        ''' Reinforced concrete pipe: the CIP tensile bands plus joint rotation bands whose limits
        ''' are Math.Atan of RAD applied to 0.25, 0.375 and 0.5. The strain and rotation bands of
        ''' each set share one category, so whichever measure reaches further decides the result.
        ''' </summary>
        Public Sub SetDefaultRCP(ByRef MyI As MODprojectInfo.ProjectInformation)
            MAT_TYPE = MAT_RCP
            Name = "RCP: Reinforced Concrete Pipe"
            PROFS = New List(Of UtilityDamageProfile)
            Dim S1 As New UtilityDamageProfileSet
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, 0.0003)

            ' Joint rotation is active only in the materials that set it; for brick, WSP and CIP
            ' it keeps its inactive default and the category checks skip it.
            S1.JointRotation = New AlertLevelLimits(True, 3)
            S1.JointRotation.SetValues(0, Math.Atan(RAD(0.25)))
            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, 0.00045)
            S2.JointRotation = New AlertLevelLimits(True, 3)
            S2.JointRotation.SetValues(S1.JointRotation.ValMax, Math.Atan(RAD(0.375)))
            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, 0.0006)
            S3.JointRotation = New AlertLevelLimits(True, 3)
            S3.JointRotation.SetValues(S2.JointRotation.ValMax, Math.Atan(RAD(0.5)))
            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            PROFS.Add(P1)
        End Sub
        ''' <summary>
        ''' Terra cotta pipe: the same numbers as RCP; only the name and material code differ.
        ''' </summary>
        Public Sub SetDefaultTCP(ByRef MyI As MODprojectInfo.ProjectInformation)
            MAT_TYPE = MAT_TERRA_COTTA_PIPE
            Name = "TCP: Terra Cotta Pipe"
            PROFS = New List(Of UtilityDamageProfile)
            Dim S1 As New UtilityDamageProfileSet
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, 0.0003)

            S1.JointRotation = New AlertLevelLimits(True, 3)
            S1.JointRotation.SetValues(0, Math.Atan(RAD(0.25)))
            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, 0.00045)
            S2.JointRotation = New AlertLevelLimits(True, 3)
            S2.JointRotation.SetValues(S1.JointRotation.ValMax, Math.Atan(RAD(0.375)))
            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, 0.0006)
            S3.JointRotation = New AlertLevelLimits(True, 3)
            S3.JointRotation.SetValues(S2.JointRotation.ValMax, Math.Atan(RAD(0.5)))
            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            PROFS.Add(P1)
        End Sub
        ''' <summary>
        ''' Vitrified clay pipe: again the RCP numbers, under a different name and code.
        ''' </summary>
        Public Sub SetDefaultVCP(ByRef MyI As MODprojectInfo.ProjectInformation)
            MAT_TYPE = MAT_VCP
            Name = "VCP: Vitrified Clay Pipe"
            PROFS = New List(Of UtilityDamageProfile)
            Dim S1 As New UtilityDamageProfileSet
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, 0.0003)

            S1.JointRotation = New AlertLevelLimits(True, 3)
            S1.JointRotation.SetValues(0, Math.Atan(RAD(0.25)))
            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, 0.00045)
            S2.JointRotation = New AlertLevelLimits(True, 3)
            S2.JointRotation.SetValues(S1.JointRotation.ValMax, Math.Atan(RAD(0.375)))
            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, 0.0006)
            S3.JointRotation = New AlertLevelLimits(True, 3)
            S3.JointRotation.SetValues(S2.JointRotation.ValMax, Math.Atan(RAD(0.5)))
            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            PROFS.Add(P1)
        End Sub
        ''' <summary>
        ''' Ductile iron pipe: the steel pile tensile bands, up to 0.0012, combined with the RCP
        ''' joint rotation bands.
        ''' </summary>
        Public Sub SetDefaultDIP(ByRef MyI As MODprojectInfo.ProjectInformation)
            MAT_TYPE = MAT_DIP
            Name = "DIP: Ductile Iron Pipe"
            PROFS = New List(Of UtilityDamageProfile)
            Dim S1 As New UtilityDamageProfileSet
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, 0.0006)

            S1.JointRotation = New AlertLevelLimits(True, 3)
            S1.JointRotation.SetValues(0, Math.Atan(RAD(0.25)))
            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, 0.0009)
            S2.JointRotation = New AlertLevelLimits(True, 3)
            S2.JointRotation.SetValues(S1.JointRotation.ValMax, Math.Atan(RAD(0.375)))
            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, 0.0012)
            S3.JointRotation = New AlertLevelLimits(True, 3)
            S3.JointRotation.SetValues(S2.JointRotation.ValMax, Math.Atan(RAD(0.5)))
            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            PROFS.Add(P1)
        End Sub
        ''' <summary>
        ''' Cast iron is the only material here with diameter-dependent profiles. It builds one
        ''' profile per diameter table entry, each with its own joint pullout and rotation
        ''' allowance, so PROFS ends up ascending by DiamLim as ReturnApplicableProfile needs.
        ''' </summary>
        Public Sub SetCastIron(ByRef MyI As MODprojectInfo.ProjectInformation)
            Name = "Cast Iron Pipe"
            PROFS = New List(Of UtilityDamageProfile)
            MAT_TYPE = MAT_CAST_IRON 'cast iron data
            ' The three tables are parallel and indexed together by the loop, so they must stay
            ' the same length and in ascending diameter order.
            Dim DIAM() As Double = {6, 8, 10, 12, 16, 20, 24, 30, 40}
            Dim JOINT_PULLOUT_INCH() As Double = {0.08, 0.08, 0.08, 0.08, 0.08, 0.07, 0.06, 0.06, 0.05}
            Dim ROT_ALL_DEG() As Double = {1.1, 0.9, 0.8, 0.7, 0.5, 0.4, 0.3, 0.2, 0.15}
            For I = 0 To DIAM.GetUpperBound(0)
                Dim P1 As New UtilityDamageProfile
                P1 = SetCastIronBase(DIAM(I), JOINT_PULLOUT_INCH(I), ROT_ALL_DEG(I), MyI)
                PROFS.Add(P1)
            Next I
        End Sub
        ''' <summary>
        ''' Builds three bands at 1, 1.5 and 2 times each base allowance. For the 12 entry (pullout
        ''' 0.08, rotation 0.7), the pullout bands are 0–0.08, 0.08–0.12 and 0.12–0.16, and the
        ''' values passed to RAD are 0.7, 1.05 and 1.4. Tensile strain runs 0–0.0004, 0.0004–0.0006
        ''' and 0.0006–0.0008 for every diameter.
        ''' </summary>
        Private Function SetCastIronBase(ByVal DiamInch As Double, ByRef JointPullInch As Double, ByRef RotAllDeg As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As UtilityDamageProfile
            Dim S1 As New UtilityDamageProfileSet
            ' The base tensile limit is written in millionths; dividing by 1,000,000 gives the
            ' strain 0.0004.
            Dim RAD_CRACK_TEN As Double = 400.0#
            S1.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S1.TensileStrainLimits.SetValues(0, RAD_CRACK_TEN / 1000000.0#)

            S1.JointRotation = New AlertLevelLimits(True, 3)
            S1.JointRotation.SetValues(0, Math.Atan(RAD(RotAllDeg)))

            S1.PullOutLimits = New AlertLevelLimits(True, 4)
            S1.PullOutLimits.SetValues(0, JointPullInch)

            S1.MyColor = Color.Green
            S1.CAT = 1

            Dim S2 As New UtilityDamageProfileSet
            S2.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S2.TensileStrainLimits.SetValues(S1.TensileStrainLimits.ValMax, RAD_CRACK_TEN * 1.5 / 1000000.0#)

            S2.JointRotation = New AlertLevelLimits(True, 3)
            S2.JointRotation.SetValues(S1.JointRotation.ValMax, Math.Atan(RAD(RotAllDeg * 1.5)))

            S2.PullOutLimits = New AlertLevelLimits(True, 4)
            ' The pullout lower bounds are computed from the base value rather than taken from the
            ' previous set, but they equal the previous band's upper value.
            S2.PullOutLimits.SetValues(JointPullInch, JointPullInch * 1.5)

            S2.CAT = 2
            S2.MyColor = Color.Orange

            Dim S3 As New UtilityDamageProfileSet
            S3.TensileStrainLimits = New AlertLevelLimits(True, 5)
            S3.TensileStrainLimits.SetValues(S2.TensileStrainLimits.ValMax, RAD_CRACK_TEN * 2.0# / 1000000.0#)

            S3.JointRotation = New AlertLevelLimits(True, 3)
            S3.JointRotation.SetValues(S2.JointRotation.ValMax, Math.Atan(RAD(RotAllDeg * 2.0#)))

            S3.PullOutLimits = New AlertLevelLimits(True, 4)
            S3.PullOutLimits.SetValues(JointPullInch * 1.5, JointPullInch * 2.0#)

            S3.CAT = 3
            S3.MyColor = Color.Red

            Dim P1 As New UtilityDamageProfile
            ' DiamLim ties this profile to a diameter range in ReturnApplicableProfile; the later
            ' unit conversion scales it by U.D.
            P1.DiamLim = DiamInch
            P1.Sets.Add(S1)
            P1.Sets.Add(S2)
            P1.Sets.Add(S3)
            P1.DiamLim = DiamInch
            Select Case MyI.UnitSystem
                Case 1

            End Select
            Return P1
        End Function

        ''' <summary>
        ''' Writes the shared tag counter first and then each item, with IDs numbered from 1. Saving
        ''' the counter with the list lets ReadXMLlist restore it, so tags issued after loading do
        ''' not repeat the saved ones.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of UtilityDamageClassification), ByRef ID As String, Optional ByRef GENNAME As String = "UtilityDamageClassificationList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CounterNextItem", CounterNextItem)

            Dim SS As Integer = 0
            If L IsNot Nothing Then
                For Each M In L
                    SS += 1
                    M.WriteToXML(w, CStr(SS), "UtilityDamageClassification")
                Next
            End If

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces L with a new list, so the caller's old list object is left as it was. The
        ''' counter is first set to zero (Nothing for an Integer) and then taken from the saved
        ''' element if one is present. Items are created without tags and take theirs from the XML;
        ''' the ID attributes are not read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As XmlNodeList, ByRef L As List(Of UtilityDamageClassification))
            L = New List(Of UtilityDamageClassification)
            CounterNextItem = Nothing
            For Each w As XmlNode In wl
                Select Case w.LocalName
                    Case "CounterNextItem"
                        CounterNextItem = CInt(w.InnerText)
                    Case "UtilityDamageClassification"
                        Dim M As New UtilityDamageClassification(False)
                        M.ReadXML(w.ChildNodes)
                        L.Add(M)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes name, tag, material code and each profile, with IDs counted from 0. Numbers reach
        ''' WriteElementString through implicit string conversion, and ReadXML converts them back
        ''' the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "UtilityDamageClassification")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("MAT_TYPE", MAT_TYPE)
            Dim SS As Integer = -1
            For Each r In PROFS
                SS += 1
                r.WriteToXML(w, CStr(SS), "UtilityDamageProfile")
            Next

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds PROFS from scratch. Elements are matched by local name, so their order in the
        ''' file does not matter and unknown ones are skipped; Name and TAG keep their current
        ''' values if their elements are absent.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)
            PROFS = New List(Of UtilityDamageProfile)
            For Each w As XmlNode In wl
                Select Case w.LocalName
                    Case "TAG"
                        TAG = w.InnerText
                    Case "Name"
                        Name = w.InnerText
                    Case "MAT_TYPE"
                        MAT_TYPE = w.InnerText
                    Case "UtilityDamageProfile"
                        Dim M As New UtilityDamageProfile
                        M.ReadXML(w.ChildNodes)
                        PROFS.Add(M)
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Converts every classification in place; a Nothing list is left alone.
        ''' </summary>
        Public Shared Sub ModifyUnits(ByRef L As List(Of UtilityDamageClassification), ByRef U As UnitConversion, ByVal DoRound As Boolean)
            If L Is Nothing Then Return
            For Each L1 In L
                L1.ModifyUnits(U, DoRound)
            Next
        End Sub
        ''' <summary>
        ''' Hands conversion to each profile, which scales only its diameter limit and the
        ''' length-type limits of its sets.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            For Each x In PROFS
                x.ModifyUnits(U, DoRound)
            Next
        End Sub

        ''' <summary>
        ''' Deep copy: every profile and set is cloned, so edits to the copy leave the source
        ''' untouched. The tag is copied unchanged, so the clone matches the original in
        ''' ReturnFromTag, and the counter does not advance.
        ''' </summary>
        Public Function Clone() As UtilityDamageClassification
            Dim out As New UtilityDamageClassification(False)
            out.TAG = TAG
            out.Name = Name
            out.MAT_TYPE = MAT_TYPE
            For Each K In PROFS
                out.PROFS.Add(K.Clone())
            Next
            Return out
        End Function
    End Class
    ''' <summary>
    ''' One group of damage bands. It applies to every diameter when DiamLim is below zero;
    ''' otherwise ReturnApplicableProfile picks it for diameters above DiamLim.
    ''' </summary>
    Public Class UtilityDamageProfile
        ''' <summary>
        ''' -1 marks "any diameter"; ModifyUnits scales only positive values, so the marker survives
        ''' conversion.
        ''' </summary>
        Public DiamLim As Double = -1.0#
        Public TAG As String
        Public Sets As New List(Of UtilityDamageProfileSet)

        ''' <summary>
        ''' Writes tag, diameter limit and sets, with set IDs counted from 0.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "UtilityDamageProfile")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("DiamLim", DiamLim)
            Dim SS As Integer = -1
            For Each r In Sets
                SS += 1
                r.WriteToXML(w, CStr(SS), "UtilityDamageProfileSet")
            Next

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Resets Sets and fills it in file order. DiamLim keeps its -1 default when its element is
        ''' absent, and its text is converted implicitly.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)
            Sets = New List(Of UtilityDamageProfileSet)
            For Each w As XmlNode In wl
                Select Case w.LocalName
                    Case "TAG"
                        TAG = w.InnerText
                    Case "DiamLim"
                        DiamLim = w.InnerText
                    Case "UtilityDamageProfileSet"
                        Dim M As New UtilityDamageProfileSet
                        M.ReadXML(w.ChildNodes)
                        Sets.Add(M)
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Only a positive DiamLim is scaled by U.D and, when DoRound is set, rounded to U.rD
        ''' decimals; each set then converts its own length limits.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            If DiamLim > 0 Then
                DiamLim *= U.D
                If DoRound Then DiamLim = Math.Round(DiamLim, U.rD)
            End If
            For Each S In Sets
                S.ModifyUnits(U, DoRound)
            Next
        End Sub
        ''' <summary>
        ''' Largest category over all sets. Starting at 0 means that if every set returns -1
        ''' (nothing active or nothing reached), the result is 0. For RCP tensile strain 0.0005, S1
        ''' and S2 see it above their ValMax and return 1 and 2. S3 sees it inside 0.00045–0.0006
        ''' and returns 2 plus the ratio from ReturnRatioWithin, so the profile result lies from 2
        ''' up to 3.
        ''' </summary>
        Public Function ReturnMaxCategory(ByRef StrainTension As Double, ByRef StrainComp As Double, ByRef TensionDX As Double, ByRef MyDZ As Double, ByRef MyDXY As Double, ByRef MyROTrad As Double, Optional ByVal ConditionPercent As Double = 100) As Double
            Dim Cat As Double = 0.0#
            For Each S In Sets
                Dim C = S.ReturnMaxCategory(StrainTension, StrainComp, TensionDX, MyDZ, MyDXY, MyROTrad, ConditionPercent)
                Cat = Math.Max(Cat, C)
            Next
            Return Cat
        End Function
        Public Function Clone() As UtilityDamageProfile
            Dim out As New UtilityDamageProfile
            out.DiamLim = DiamLim
            out.TAG = TAG
            For Each K In Sets
                out.Sets.Add(K.Clone())
            Next
            Return out
        End Function
    End Class
    ''' <summary>
    ''' One damage band: a category number, a display colour and optional limits for six measures.
    ''' Every limit starts inactive, and only those that a default or the XML turns on take part in
    ''' ReturnMaxCategory.
    ''' </summary>
    Public Class UtilityDamageProfileSet
        Public CAT As Integer
        Public Description As String
        Public MyColor As Color = Color.Green
        ''' <summary>
        ''' PercentMin, PercentMax and Description are stored, written, read and cloned here, but
        ''' the category calculation does not read them.
        ''' </summary>
        Public PercentMin As Double
        Public PercentMax As Double
        Public TensileStrainLimits As New AlertLevelLimits With {.IsActive = False}
        Public CompressiveStrainLimits As New AlertLevelLimits With {.IsActive = False}
        Public PullOutLimits As New AlertLevelLimits With {.IsActive = False}
        Public JointRotation As New AlertLevelLimits With {.IsActive = False}
        Public SettlementLimits As New AlertLevelLimits With {.IsActive = False}
        Public HorizontalDisplacement As New AlertLevelLimits With {.IsActive = False}

        ''' <summary>
        ''' Each limit writes itself under a fixed element name with ID "Opts". The pullout element
        ''' is spelled PulloutLimits, and ReadXML has to use the same spelling to find it.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "UtilityDamageProfileSet")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CAT", CAT)
            w.WriteElementString("Description", Description)
            ' The colour is stored as its ARGB integer and restored with Color.FromArgb, which
            ' keeps alpha as well as RGB.
            w.WriteElementString("MyColor", MyColor.ToArgb)
            w.WriteElementString("PercentMin", PercentMin)
            w.WriteElementString("PercentMax", PercentMax)
            TensileStrainLimits.WriteToXML(w, "Opts", "TensileStrainLimits")
            CompressiveStrainLimits.WriteToXML(w, "Opts", "CompressiveStrainLimits")
            PullOutLimits.WriteToXML(w, "Opts", "PulloutLimits")
            JointRotation.WriteToXML(w, "Opts", "JointRotation")
            SettlementLimits.WriteToXML(w, "Opts", "SettlementLimits")
            HorizontalDisplacement.WriteToXML(w, "Opts", "HorizontalDisplacement")

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads into the existing limit objects rather than creating new ones, so a limit whose
        ''' element is absent keeps the inactive default of a new set.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)
            For Each w As XmlNode In wl
                Select Case w.LocalName
                    Case "CAT"
                        CAT = w.InnerText
                    Case "Description"
                        Description = w.InnerText
                    Case "MyColor"
                        Dim icolor As Integer = CInt(w.InnerText)
                        MyColor = Color.FromArgb(icolor)
                    Case "PercentMin"
                        PercentMin = w.InnerText
                    Case "PercentMax"
                        PercentMax = w.InnerText
                    Case "TensileStrainLimits"
                        TensileStrainLimits.ReadXML(w.ChildNodes)
                    Case "CompressiveStrainLimits"
                        CompressiveStrainLimits.ReadXML(w.ChildNodes)
                    Case "PulloutLimits"
                        PullOutLimits.ReadXML(w.ChildNodes)
                    Case "JointRotation"
                        JointRotation.ReadXML(w.ChildNodes)
                    Case "SettlementLimits"
                        SettlementLimits.ReadXML(w.ChildNodes)
                    Case "HorizontalDisplacement"
                        HorizontalDisplacement.ReadXML(w.ChildNodes)
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Only pullout, settlement and horizontal displacement carry lengths and are scaled by
        ''' U.D; strains and rotations are left as they are. These calls pass True for rounding,
        ''' with one more decimal than U.rD.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            PullOutLimits.MultiplyVals(U.D, True, U.rD + 1)
            HorizontalDisplacement.MultiplyVals(U.D, True, U.rD + 1)
            SettlementLimits.MultiplyVals(U.D, True, U.rD + 1)
        End Sub
        ''' <summary>
        ''' Returns the highest category that any active limit gives, or 0 when none gives one. A
        ''' ConditionPercent of 100 or more, or below zero, uses the limits as stored. A value in
        ''' between scales them down: 80 gives ADJ 0.8, so a ValMax of 0.0003 acts as 0.00024 and a
        ''' given strain reaches a higher category sooner.
        ''' </summary>
        Public Function ReturnMaxCategory(ByRef StrainTension As Double, ByRef StrainComp As Double, ByRef TensionDX As Double, ByRef MyDZ As Double, ByRef MyDXY As Double, ByRef MyROT As Double, Optional ByRef ConditionPercent As Double = 100.0#) As Double
            Dim CATmax As Double = 0.0#
            If ConditionPercent >= 100.0# Or ConditionPercent < 0.0# Then
                CATmax = Math.Max(CATmax, ReturnCatSimple(TensileStrainLimits, StrainTension))
                CATmax = Math.Max(CATmax, ReturnCatSimple(CompressiveStrainLimits, StrainComp))
                CATmax = Math.Max(CATmax, ReturnCatSimple(PullOutLimits, TensionDX))
                CATmax = Math.Max(CATmax, ReturnCatSimple(JointRotation, MyROT))
                CATmax = Math.Max(CATmax, ReturnCatSimple(SettlementLimits, MyDZ))
                CATmax = Math.Max(CATmax, ReturnCatSimple(HorizontalDisplacement, MyDXY))
            Else
                Dim ADJ As Double = ConditionPercent / 100.0#
                CATmax = Math.Max(CATmax, ReturnCatSimple(TensileStrainLimits, StrainTension, ADJ))
                CATmax = Math.Max(CATmax, ReturnCatSimple(CompressiveStrainLimits, StrainComp, ADJ))
                CATmax = Math.Max(CATmax, ReturnCatSimple(PullOutLimits, TensionDX, ADJ))
                CATmax = Math.Max(CATmax, ReturnCatSimple(JointRotation, MyROT, ADJ))
                CATmax = Math.Max(CATmax, ReturnCatSimple(SettlementLimits, MyDZ, ADJ))
                CATmax = Math.Max(CATmax, ReturnCatSimple(HorizontalDisplacement, MyDXY, ADJ))
            End If
            Return CATmax
        End Function
        ''' <summary>
        ''' Maps one measurement onto this set's category scale. It returns -1 when the limit is
        ''' inactive or neither test holds, exactly CAT when the value exceeds ValMax, and CAT - 1
        ''' plus the ratio from ReturnRatioWithin when the value lies inside the limits. A ratio of
        ''' 0.5 in a CAT 2 band gives 1.5; the test against ValMax runs before the within-limits
        ''' test.
        ''' </summary>
        Public Function ReturnCatSimple(ByRef ALT1 As AlertLevelLimits, ByRef valParam As Double) As Double
            If ALT1.IsActive = False Then Return -1
            Dim returnVal As Double = -1.0#
            If valParam > (ALT1.ValMax) Then
                Return CAT
            ElseIf ALT1.IsWithinLimits(valParam) = True Then
                returnVal = Math.Max(returnVal, ALT1.ReturnRatioWithin(valParam) + (CAT - 1))
                Return returnVal
            End If
            Return -1
        End Function
        ''' <summary>
        ''' The same mapping, with both the upper limit and the within-limits test scaled by
        ''' AdjustFactor, so the band edges move together.
        ''' </summary>
        Public Function ReturnCatSimple(ByRef ALT1 As AlertLevelLimits, ByRef valParam As Double, ByRef AdjustFactor As Double) As Double
            If ALT1.IsActive = False Then Return -1
            Dim returnVal As Double = -1.0#
            If valParam > (ALT1.ValMax * AdjustFactor) Then
                Return CAT
            ElseIf ALT1.IsWithinLimits(valParam, AdjustFactor) = True Then
                returnVal = Math.Max(returnVal, ALT1.ReturnRatioWithin(valParam, AdjustFactor) + (CAT - 1))
                Return returnVal
            End If
            Return -1
        End Function
        ''' <summary>
        ''' Copies the scalar fields and clones all six limit objects, so the copy can be edited on
        ''' its own.
        ''' </summary>
        Public Function Clone() As UtilityDamageProfileSet
            Dim Out As New UtilityDamageProfileSet
            Out.CAT = CAT
            Out.Description = Description
            Out.MyColor = MyColor
            Out.PercentMax = PercentMax
            Out.PercentMin = PercentMin

            Out.TensileStrainLimits = TensileStrainLimits.Clone()
            Out.CompressiveStrainLimits = CompressiveStrainLimits.Clone
            Out.PullOutLimits = PullOutLimits.Clone()
            Out.JointRotation = JointRotation.Clone
            Out.SettlementLimits = SettlementLimits.Clone
            Out.HorizontalDisplacement = HorizontalDisplacement.Clone
            Return Out
        End Function
        ''' <summary>
        ''' Raises each upper limit by a fraction m (default 0.5). The tensile limit grows by m
        ''' times o1's tensile ValMax, and the other five grow by m times their own ValMax. With m =
        ''' 0.5, a pullout ValMax of 0.08 becomes 0.12; the lower bounds are not touched.
        ''' </summary>
        Public Sub IncreasePercentOfOtherSet(ByRef o1 As UtilityDamageProfileSet, Optional ByRef m As Double = 0.5)
            TensileStrainLimits.ValMax += (o1.TensileStrainLimits.ValMax * m)
            CompressiveStrainLimits.ValMax += (CompressiveStrainLimits.ValMax * m)
            PullOutLimits.ValMax += (PullOutLimits.ValMax * m)
            JointRotation.ValMax += (JointRotation.ValMax * m)
            SettlementLimits.ValMax += (SettlementLimits.ValMax * m)
            HorizontalDisplacement.ValMax += (HorizontalDisplacement.ValMax * m)
        End Sub
    End Class
    ''' <summary>
    ''' Repair cost profile for one or more utility types. It holds a diameter-to-cost table, a
    ''' depth-to-excavation-cost table and a category-to-multiplier table (VALS), plus fixed cost
    ''' parameters.
    ''' </summary>
    Public Class UtilityDamageCost
        Public NAME, TAG As String
        Public ReplacementCostPerUnitL As Double
        Public SizeCosts As New List(Of Dpoint)
        ''' <summary>
        ''' Minimum repair category, mobilization, disruption and delay values are stored, written,
        ''' read and cloned; ReturnReplacementCost does not read them.
        ''' </summary>
        Public MinDamageCategoryForRepair As Double = 2.5
        Public MobilizationCostPerIncident As Double = 2500.0#
        Public DisruptionCostMult As Double = 29.0#
        Public DisruptionCost As Double
        Public RepairDelayDays As Double = 7.0#
        Public ExcavationCost As New List(Of Dpoint)
        Public VALS As New List(Of Dpoint)
        Public MatTypes As New List(Of Integer)
        ''' <summary>
        ''' Holds UTILITY_ codes, and ReturnApplicableProfileList requires the requested code to be
        ''' present. MatTypes, when not empty, limits the profile to those material codes.
        ''' </summary>
        Public UtilityTypes As New List(Of Integer)
        Public Const UTILITY_NOT_DEFINED As Integer = 0
        Public Const UTILITY_GAS As Integer = 1
        Public Const UTILITY_WATER As Integer = 2
        Public Const UTILITY_SEWER As Integer = 3
        Public Const UTILITY_ELECTRICAL As Integer = 4
        Public Const UTILITY_COMMUNICATION As Integer = 5
        Public Const UTILITY_OTHER As Integer = 6
        ''' <summary>
        ''' A counter separate from the classification one, producing UTDC_ tags that are numbered
        ''' from 1 in the same way.
        ''' </summary>
        Public Shared COUNTERNEXTITEM As Integer = 0
        ''' <summary>
        ''' False leaves TAG unset for objects that will take their tag from XML or from Clone.
        ''' </summary>
        Public Sub New(ByVal OptSetNextTag As Boolean)
            If OptSetNextTag Then TAG = GetNextTag()
        End Sub
        Public Shared Function GetNextTag() As String
            COUNTERNEXTITEM += 1
            Return "UTDC_" & CStr(COUNTERNEXTITEM)
        End Function
        Public Shared Function ReturnFromTag(ByRef L As List(Of UtilityDamageCost), ByRef TAG_TO_MATCH As String) As UtilityDamageCost
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each z In L
                If z.TAG = TAG_TO_MATCH Then Return z
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Counts positions by hand during the For Each; returns the first matching index, or -1
        ''' when the list is Nothing, empty or has no match.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of UtilityDamageCost), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            Dim count As Integer = -1
            For Each z In L
                count += 1
                If z.TAG = TAG_TO_MATCH Then Return count
            Next
            Return -1
        End Function
        ''' <summary>
        ''' The tag is copied, so the clone is found under the same tag. The point lists are rebuilt
        ''' point by point, and the integer lists are copied with AddRange.
        ''' </summary>
        Public Function Clone() As UtilityDamageCost
            Dim out As New UtilityDamageCost(False)
            out.NAME = NAME
            out.TAG = TAG
            out.ReplacementCostPerUnitL = ReplacementCostPerUnitL
            out.MinDamageCategoryForRepair = MinDamageCategoryForRepair
            out.MobilizationCostPerIncident = MobilizationCostPerIncident
            out.DisruptionCostMult = DisruptionCostMult
            out.DisruptionCost = DisruptionCost
            out.RepairDelayDays = RepairDelayDays
            out.SizeCosts = CloneDpointList(SizeCosts)
            out.ExcavationCost = CloneDpointList(ExcavationCost)
            out.VALS = CloneDpointList(VALS)
            out.MatTypes.AddRange(MatTypes)
            out.UtilityTypes.AddRange(UtilityTypes)
            Return out
        End Function
        ''' <summary>
        ''' Makes new Dpoint objects with the same X and Y, so MultiplyX on a clone leaves the
        ''' original's points unchanged; a Nothing list stays Nothing.
        ''' </summary>
        Public Function CloneDpointList(ByRef L As List(Of Dpoint)) As List(Of Dpoint)
            If L Is Nothing Then Return Nothing
            Dim M As New List(Of Dpoint)
            For Each L1 In L
                M.Add(New Dpoint With {.X = L1.X, .Y = L1.Y})
            Next
            Return M
        End Function
        ''' <summary>
        ''' Category-to-multiplier table: 0 gives 0, 1 gives 0.05, 2 gives 0.35 and 3 gives 1.0,
        ''' extending to 4.0 at 100. ReturnReplacementCost multiplies the base cost by the value
        ''' found at the damage category.
        ''' </summary>
        Public Sub SetDefaultReplacementProf()
            VALS.Clear()
            VALS.Add(New Dpoint With {.X = 0.0#, .Y = 0.0#})
            VALS.Add(New Dpoint With {.X = 1.0#, .Y = 0.05})
            VALS.Add(New Dpoint With {.X = 2.0#, .Y = 0.35})
            VALS.Add(New Dpoint With {.X = 3.0#, .Y = 1.0#})
            VALS.Add(New Dpoint With {.X = 100.0#, .Y = 4.0#})
        End Sub
        ''' <summary>
        ''' Looks up VALS at the category and returns 0 when Find_VALatX reports failure.
        ''' </summary>
        Public Function ReturnDamagePercentAtCategory(ByRef MyCAT As Double) As Double
            Dim Y As Double
            If Find_VALatX(VALS, MyCAT, Y, 0) Then Return Y
            Return 0.0#
        End Function
        ''' <summary>
        ''' Four default cost profiles in the order gas, water, sewer,
        ''' electrical-telecommunications, each with a new tag. Each setter converts its own units,
        ''' so the list needs no conversion step afterwards.
        ''' </summary>
        Public Shared Function GenerateDefaultList(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of UtilityDamageCost)
            Dim out As New List(Of UtilityDamageCost)
            Dim Ctemp As New UtilityDamageCost(True)
            Ctemp.SetDefaultGasLine(MyI)
            out.Add(Ctemp)

            Ctemp = New UtilityDamageCost(True)
            Ctemp.SetDefaultWaterLine(MyI)
            out.Add(Ctemp)

            Ctemp = New UtilityDamageCost(True)
            Ctemp.SetDefaultSewerLine(MyI)
            out.Add(Ctemp)

            Ctemp = New UtilityDamageCost(True)
            Ctemp.SetDefaultElectricTeleLine(MyI)
            out.Add(Ctemp)
            Return out
        End Function
        ''' <summary>
        ''' Sewer defaults with the sewer size-cost table. MatTypes is emptied so the profile
        ''' matches any material.
        ''' </summary>
        Public Sub SetDefaultSewerLine(ByRef MyI As MODprojectInfo.ProjectInformation)
            NAME = "Sewer replacement profile"
            ReplacementCostPerUnitL = 200.0#
            DisruptionCost = 10.0#
            SetDefaultReplacementProf()
            SetExcavationCost(MyI)
            SetSizeCostProfsSewer(MyI)
            MatTypes.Clear()
            UtilityTypes.Clear()
            UtilityTypes.Add(UTILITY_SEWER)
            If MyI.UnitSystem <> 1 Then
                Dim U As New UnitConversion
                U = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(U, True)
            End If
        End Sub
        ''' <summary>
        ''' Water line defaults. UtilityTypes is reset to water only, while MatTypes keeps whatever
        ''' it held, which is empty on a new object.
        ''' </summary>
        Public Sub SetDefaultWaterLine(ByRef MyI As MODprojectInfo.ProjectInformation)
            NAME = "Water line profile"
            ReplacementCostPerUnitL = 50.0#
            DisruptionCost = 10.0#
            SetDefaultReplacementProf()
            SetExcavationCost(MyI)
            SetSizeCostProfsWaterLine(MyI)
            UtilityTypes.Clear()
            UtilityTypes.Add(UTILITY_WATER)
            If MyI.UnitSystem <> 1 Then
                Dim U As New UnitConversion
                U = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(U, True)
            End If
        End Sub
        ''' <summary>
        ''' SizeCosts is emptied, so the size lookup has no points, and ReplacementCostPerUnitL is
        ''' used whenever that lookup reports failure. This one profile serves two utility codes.
        ''' </summary>
        Public Sub SetDefaultElectricTeleLine(ByRef MyI As MODprojectInfo.ProjectInformation)
            NAME = "Electrical-telecommunications"
            ReplacementCostPerUnitL = 25.0#
            DisruptionCost = 29.0#
            SetDefaultReplacementProf()
            SetExcavationCost(MyI)
            SizeCosts.Clear()
            UtilityTypes.Clear()
            UtilityTypes.Add(UTILITY_COMMUNICATION)
            UtilityTypes.Add(UTILITY_ELECTRICAL)
            If MyI.UnitSystem <> 1 Then
                Dim U As New UnitConversion
                U = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(U, True)
            End If
        End Sub
        ''' <summary>
        ''' Gas line: a higher disruption cost, 45 repair delay days and a mobilization cost of
        ''' 3500. The unit conversion runs last, so it sees the final values.
        ''' </summary>
        Public Sub SetDefaultGasLine(ByRef MyI As MODprojectInfo.ProjectInformation)
            NAME = "Gas line profile"
            ReplacementCostPerUnitL = 200.0#
            DisruptionCost = 50.0#
            RepairDelayDays = 45.0#
            SetDefaultReplacementProf()
            SetExcavationCost(MyI)
            MatTypes.Clear()
            UtilityTypes.Clear()
            UtilityTypes.Add(UTILITY_GAS)
            MobilizationCostPerIncident = 3500.0#
            If MyI.UnitSystem <> 1 Then
                Dim U As New UnitConversion
                U = DetermineUnitConvertor(1, MyI.UnitSystem)
                ModifyUnits(U, True)
            End If
        End Sub
        ''' <summary>
        ''' Diameter-to-cost table for water lines: flat at 30 up to 4, then rising to 300 at 48.
        ''' The X values are diameters and are scaled by U.L in MultiplyX.
        ''' </summary>
        Public Sub SetSizeCostProfsWaterLine(ByRef MyI As MODprojectInfo.ProjectInformation)
            SizeCosts.Clear()
            SizeCosts.Add(New Dpoint With {.X = 0.0#, .Y = 30.0#})
            SizeCosts.Add(New Dpoint With {.X = 4.0#, .Y = 30.0#})
            SizeCosts.Add(New Dpoint With {.X = 6.0#, .Y = 38.0#})
            SizeCosts.Add(New Dpoint With {.X = 8.0#, .Y = 46.0#})
            SizeCosts.Add(New Dpoint With {.X = 10.0#, .Y = 54.0#})
            SizeCosts.Add(New Dpoint With {.X = 12.0#, .Y = 65.0#})
            SizeCosts.Add(New Dpoint With {.X = 16.0#, .Y = 85.0#})
            SizeCosts.Add(New Dpoint With {.X = 24.0#, .Y = 120.0#})
            SizeCosts.Add(New Dpoint With {.X = 36.0#, .Y = 185.0#})
            SizeCosts.Add(New Dpoint With {.X = 42.0#, .Y = 225.0#})
            SizeCosts.Add(New Dpoint With {.X = 48.0#, .Y = 300.0#})
        End Sub

        ''' <summary>
        ''' Depth-to-excavation-cost table used by all four defaults: 10 at zero depth, rising to 50
        ''' at 20.
        ''' </summary>
        Public Sub SetExcavationCost(ByRef MyI As MODprojectInfo.ProjectInformation)
            ExcavationCost.Clear()
            ExcavationCost.Add(New Dpoint With {.X = 0.0#, .Y = 10.0#})
            ExcavationCost.Add(New Dpoint With {.X = 4.0#, .Y = 15.0#})
            ExcavationCost.Add(New Dpoint With {.X = 8.0#, .Y = 20.0#})
            ExcavationCost.Add(New Dpoint With {.X = 10.0#, .Y = 30.0#})
            ExcavationCost.Add(New Dpoint With {.X = 20.0#, .Y = 50.0#})
        End Sub
        ''' <summary>
        ''' Sewer diameter-to-cost table: 35 up to 6, rising to 525 at 66.
        ''' </summary>
        Public Sub SetSizeCostProfsSewer(ByRef MyI As MODprojectInfo.ProjectInformation)
            SizeCosts.Clear()
            SizeCosts.Add(New Dpoint With {.X = 0.0#, .Y = 35.0#})
            SizeCosts.Add(New Dpoint With {.X = 6.0#, .Y = 35.0#})
            SizeCosts.Add(New Dpoint With {.X = 8.0#, .Y = 40.0#})
            SizeCosts.Add(New Dpoint With {.X = 10.0#, .Y = 45.0#})
            SizeCosts.Add(New Dpoint With {.X = 12.0#, .Y = 51.0#})
            SizeCosts.Add(New Dpoint With {.X = 16.0#, .Y = 100.0#})
            SizeCosts.Add(New Dpoint With {.X = 24.0#, .Y = 155.0#})
            SizeCosts.Add(New Dpoint With {.X = 36.0#, .Y = 250.0#})
            SizeCosts.Add(New Dpoint With {.X = 42.0#, .Y = 300.0#})
            SizeCosts.Add(New Dpoint With {.X = 48.0#, .Y = 380.0#})
            SizeCosts.Add(New Dpoint With {.X = 60.0#, .Y = 510.0#})
            SizeCosts.Add(New Dpoint With {.X = 66.0#, .Y = 525.0#})
        End Sub
        ''' <summary>
        ''' ReplacementCostPerUnitL is a cost per length, so it is divided by the length factor and
        ''' then rounded to 2 decimals when DoRound is set. The table X values (diameter and depth)
        ''' are multiplied by that factor. VALS is not touched because its X is a damage category,
        ''' and the tables' Y costs are not converted.
        ''' </summary>
        Public Sub ModifyUnits(ByRef Utemp As UnitConversion, ByVal DoRound As Boolean)
            ReplacementCostPerUnitL *= 1.0# / Utemp.L
            If DoRound Then ReplacementCostPerUnitL = Math.Round(ReplacementCostPerUnitL, 2)
            MultiplyX(ExcavationCost, Utemp)
            MultiplyX(SizeCosts, Utemp)
        End Sub
        ''' <summary>
        ''' Scales each X in place and always rounds it to 3 decimals.
        ''' </summary>
        Public Sub MultiplyX(ByRef l As List(Of Dpoint), ByRef U As UnitConversion)
            For Each L1 In l
                L1.X *= U.L
                L1.X = Math.Round(L1.X, 3)
            Next
        End Sub

        ''' <summary>
        ''' Scales every Y in place by m, without rounding.
        ''' </summary>
        Public Sub MultiplyY(ByRef l As List(Of Dpoint), ByRef m As Double)
            For Each L1 In l
                L1.Y *= m
            Next
        End Sub
        ''' <summary>
        ''' Saves the counter and each item that is not Nothing. IDs count from 0, and a Nothing
        ''' entry still uses up its number, so the written IDs can have gaps.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of UtilityDamageCost), ByRef ID As String, Optional ByRef GENNAME As String = "UtilityDamageCostList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CounterNextItem", COUNTERNEXTITEM)
            Dim SS As Integer = -1
            If L IsNot Nothing Then
                For Each z In L
                    SS += 1
                    If z IsNot Nothing Then
                        z.WriteToXML(w, CStr(SS), "UtilityDamageCost")
                    End If
                Next
            End If

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' A new list replaces L. The counter is taken from the file when present; unlike the
        ''' classification reader, this one does not reset it first.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of UtilityDamageCost))
            L = New List(Of UtilityDamageCost)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "CounterNextItem"
                        COUNTERNEXTITEM = CInt(w.InnerText)
                    Case "UtilityDamageCost"
                        Dim z As New UtilityDamageCost(False)
                        z.ReadXML(w.ChildNodes)
                        L.Add(z)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes the scalars, then the three point tables and the two integer lists through shared
        ''' helpers, under the element names that ReadXML matches.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "UtilityDamageCost")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", NAME)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("ReplacementCostPerUnitL", ReplacementCostPerUnitL)
            w.WriteElementString("MinDamageCategoryForRepair", MinDamageCategoryForRepair)
            w.WriteElementString("MobilizationCostPerIncident", MobilizationCostPerIncident)
            w.WriteElementString("DisruptionCostMult", DisruptionCostMult)
            w.WriteElementString("DisruptionCost", DisruptionCost)
            w.WriteElementString("RepairDelayDays", RepairDelayDays)
            WriteDpointListToXML(w, SizeCosts, "SizeCosts", "List")
            WriteDpointListToXML(w, ExcavationCost, "ExcavationCost", "List")
            WriteDpointListToXML(w, VALS, "VALS", "List")
            WriteIntegerListToXML(w, "MatTypes", MatTypes, "List")
            WriteIntegerListToXML(w, "UtilityTypes", UtilityTypes, "List")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads onto the existing object, so scalars absent from the file keep their constructor
        ''' defaults. The point and integer lists are passed to the helpers together with the
        ''' current lists.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "Name"
                        NAME = w.InnerText
                    Case "TAG"
                        TAG = w.InnerText
                    Case "ReplacementCostPerUnitL"
                        ReplacementCostPerUnitL = CDbl(w.InnerText)
                    Case "MinDamageCategoryForRepair"
                        MinDamageCategoryForRepair = CDbl(w.InnerText)
                    Case "MobilizationCostPerIncident"
                        MobilizationCostPerIncident = CDbl(w.InnerText)
                    Case "DisruptionCostMult"
                        DisruptionCostMult = CDbl(w.InnerText)
                    Case "DisruptionCost"
                        DisruptionCost = CDbl(w.InnerText)
                    Case "RepairDelayDays"
                        RepairDelayDays = CDbl(w.InnerText)
                    Case "SizeCosts"
                        ReadDpointListFromXML(w, SizeCosts)
                    Case "ExcavationCost"
                        ReadDpointListFromXML(w, ExcavationCost)
                    Case "VALS"
                        ReadDpointListFromXML(w, VALS)
                    Case "MatTypes"
                        ReadIntegerListFromXML(w, MatTypes)
                    Case "UtilityTypes"
                        ReadIntegerListFromXML(w, UtilityTypes)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' The base cost is the size table value at DiamDX, or ReplacementCostPerUnitL when that
        ''' lookup fails. The excavation value at MyDepth is added, and the sum is multiplied by the
        ''' VALS factor at CategValue. A category of zero or less, or a failed VALS lookup, gives 0.
        ''' With the water defaults, if the lookups return the tabled values at exact points,
        ''' diameter 8, depth 8 and category 2 give (46 + 20) × 0.35 = 23.1.
        ''' </summary>
        Public Function ReturnReplacementCost(ByRef DiamDX As Double, ByRef MyDepth As Double, ByRef CategValue As Double) As Double
            If CategValue <= 0.0# Then Return 0.0#
            Dim CH As Double
            If Not Find_VALatX(SizeCosts, DiamDX, CH, 0) Then
                CH = ReplacementCostPerUnitL
            End If
            Dim ExV, ret As Double
            ' ExV starts at 0 and is added as Find_VALatX leaves it; the lookup's return value is
            ' not read.
            Find_VALatX(ExcavationCost, MyDepth, ExV, 0)
            ret = CH + ExV
            Dim GV As Double
            If Find_VALatX(VALS, CategValue, GV, 0) Then
                ret *= GV
            Else
                ret = 0.0#
            End If
            Return ret
        End Function
        ''' <summary>
        ''' Filters L by utility type and, where a profile lists materials, by material as well; an
        ''' empty MatTypes accepts every material. Returns Nothing rather than an empty list when L
        ''' is Nothing or empty or when nothing matches, so callers have to test for Nothing.
        ''' </summary>
        Public Shared Function ReturnApplicableProfileList(ByRef L As List(Of UtilityDamageCost), ByRef MAT_TYPE_TO_MATCH As Integer, ByRef UTIL_TYPE_TO_MATCH As Integer) As List(Of UtilityDamageCost)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            Dim Loutput As New List(Of UtilityDamageCost)
            For Each L1 In L
                If L1.MatTypes.Count > 0 Then
                    If L1.MatTypes.Contains(MAT_TYPE_TO_MATCH) = False Then
                        Continue For
                    End If
                End If
                If L1.UtilityTypes.Contains(UTIL_TYPE_TO_MATCH) = False Then
                    Continue For
                End If
                Loutput.Add(L1)
            Next
            If Loutput.Count = 0 Then Return Nothing
            Return Loutput
        End Function

    End Class
End Module
