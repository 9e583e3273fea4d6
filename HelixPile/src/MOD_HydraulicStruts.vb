' Holds the settings of a hydraulic or mechanical jack strut. It can fill them with defaults,
' convert them to another unit system and write them out as delimited text. Reset calls ResetLocal
' first, then overwrites several of the values it set with values worked out from one pipe
' diameter, and finally builds the main pipe section through ResetPipeStrut. ModifyUnits scales
' every length, area, modulus and stress by the factors in a UnitConversion and passes the nested
' transitions, capacity profiles, plates and connectors to their own helpers. ToString appends the
' fields in a fixed order, and the file version decides which later field groups are written.
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Struts

Partial Module MOD_HydraulicStruts
#Region "CLASS"
#Region "VARIABLE"
    Partial Public Class HydraulicStrut
        'TRAVE TUBOLARE                        
        Public TAG As String
        Public Name As String
        Public Manufacturer As String
        Public MainStrutSection As Strut
        Public StartPlate As StrutPlateStiffenerConnection
        Public EndPlate As StrutPlateStiffenerConnection
        Public StartStrutPlate As StrutPlateStiffenerConnection
        Public EndStrutPlate As StrutPlateStiffenerConnection
        Public StartConnector As StrutConnection
        Public EndConnector As StrutConnection

        Public UseJack As Boolean
        ''' <summary>
        ''' Holds JackType_Hydraulic or JackType_Mechanical. Reset selects the hydraulic value.
        ''' </summary>
        Public JackType As Integer
        Public Const JackType_Hydraulic As Integer = 0
        Public Const JackType_Mechanical As Integer = 1
        Public Lhydraulics As Double
        Public Ahydraulics As Double         'Area circolare interna del cilindro
        ''' <summary>
        ''' In any unit system other than 1, ResetLocal sets this to one eighth of the first steel's
        ''' E.
        ''' </summary>
        Public Efluid As Double
        Public DhydInner As Double
        Public LHydraulicUnit As Double       'Lunghezza totale del giunto idraulico singolo
        ''' <summary>
        ''' HYD_Lmax, HYD_Lmin and HYD_Lout are scaled as lengths in ModifyUnits. ToString writes
        ''' the first two from version 12.55 and HYD_Lout from 12.56.
        ''' </summary>
        Public HYD_Lmax As Double
        Public HYD_Lmin As Double
        Public HYD_Lout As Double
        Public NumberOfHydraulicUnits As Integer
        Public Lconnect As Double
        ''' <summary>
        ''' List of lengths, scaled with U.L. ToString writes its real count before the values,
        ''' unlike the transition and profile lists.
        ''' </summary>
        Public STDL As New List(Of Double)
        Public TransitionsAreSymmetrical As Boolean
        Public LeftTransitions As New List(Of StrutTransition)
        Public RightTransitions As New List(Of StrutTransition)
        Public HasRatedStrength As Boolean
        Public Pall As Double
        Public Pyield As Double
        Public FySteel As Double
        ''' <summary>
        ''' Each profile holds parallel arrays P (forces) and L (lengths), which
        ''' ModifyUnits_CapProfile converts index by index.
        ''' </summary>
        Public CapProfiles As New List(Of StrutCapacityEnvelopeProfile)
#End Region
#Region "NEW"
        ''' <summary>
        ''' Only the tag is set here. All other fields keep their defaults, apart from the lists,
        ''' which start empty.
        ''' </summary>
        Public Sub New(Optional ByVal SetTag As Boolean = False)
            If (SetTag) Then : TAG = HydraulicStrut.GetNextTag() : End If
        End Sub
        ''' <summary>
        ''' Reset runs before the tag is taken, so a reset never changes the tag.
        ''' </summary>
        Public Sub New(ByRef OptReset As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Steel() As MOD_Materials.StructuralMaterial, ByVal SetTag As Boolean)
            If OptReset Then : Me.Reset(MyI, Steel) : End If
            If SetTag Then : TAG = HydraulicStrut.GetNextTag() : End If
        End Sub

#End Region
#Region "SUB FUNCTION"
        ''' <summary>
        ''' The counter starts at -1, so the first call returns "HYDSTRUT_0", then "HYDSTRUT_1", and
        ''' so on. The count is shared by all instances and nothing in this class sets it back.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            HydraulicStrut.NextItemTagCounter = HydraulicStrut.NextItemTagCounter + 1
            Return "HYDSTRUT_" & HydraulicStrut.NextItemTagCounter
        End Function
        ''' <summary>
        ''' Linear search that returns the first strut whose tag matches. It returns Nothing when
        ''' the list is empty or has no match.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of HydraulicStrut), ByRef ValTag As String) As HydraulicStrut
            For Each s In ST3
                If s.TAG = ValTag Then : Return s : End If
            Next
            Return Nothing
        End Function

        Public Shared NextItemTagCounter As Integer = -1

        ''' <summary>
        ''' ResetLocal's values for Lhydraulics, LHydraulicUnit and Ahydraulics are replaced here,
        ''' while its Efluid, Lconnect and strength flags are kept. The base pipe is D = 0.602 and
        ''' tP = 0.015, with LHydraulicUnit = 2.5·D = 1.505.
        ''' </summary>
        Public Sub Reset(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Steel() As MOD_Materials.StructuralMaterial)
            Name = "HYD. STRUT"
            Manufacturer = "N/A"
            UseJack = True
            JackType = JackType_Hydraulic
            ResetLocal(MyI, Steel)
            NumberOfHydraulicUnits = 1
            Dim D As Double = 0.602
            Dim tP As Double = 0.015
            LHydraulicUnit = D * 2.5
            ' Unit system 1: D becomes 0.602·100/2.54 = 23.701 and tP becomes 0.591. Otherwise
            ' both are divided by ConvDX and rounded to RoundDX.
            If MyI.UnitSystem = 1 Then
                D = Math.Round(D * 100 / 2.54, 3)
                tP = Math.Round(tP * 100 / 2.54, 3)
                D = Math.Round(D, 3)
                tP = Math.Round(tP, 3)
                LHydraulicUnit = Math.Round(LHydraulicUnit / ft_m, 1)
                Lhydraulics = Math.Round(LHydraulicUnit / 3, 1)
            Else
                D *= 1 / MyI.ConvDX
                tP *= 1 / MyI.ConvDX
                D = Math.Round(D, MyI.RoundDX)
                tP = Math.Round(tP, MyI.RoundDX)
                LHydraulicUnit = Math.Round(LHydraulicUnit, 1)
                ' Example in the metric branch: LHydraulicUnit rounds to 1.5, so Lhydraulics =
                ' Round(0.5, 1) = 0.5.
                Lhydraulics = Math.Round(LHydraulicUnit / 3, 1)
            End If
            ' The outer and inner hydraulic diameters are 90% and 80% of the pipe diameter. For D
            ' = 23.701, Dhydraulic = 21.3309 before rounding.
            Dhydraulic = Math.Round(D * 0.9, MyI.RoundDX)
            DhydInner = Math.Round(D * 0.8, MyI.RoundDX)
            ' The area comes from Dhydraulic, not from D, so it depends on the line above running
            ' first.
            Ahydraulics = Math.Round(Math.PI / 4 * Dhydraulic ^ 2, MyI.RoundA)
            FySteel = Steel(0).Fb
            ResetPipeStrut(MainStrutSection, D, tP, MyI, Steel)
        End Sub

        ''' <summary>
        ''' Sets defaults by unit system. System 1 takes fixed numbers. Other systems scale a 0.6
        ''' diameter by ConvLD and take the fluid modulus as steel E/8. Pall and Pyield start at 1,
        ''' and HasRatedStrength is off.
        ''' </summary>
        Private Sub ResetLocal(ByRef myI As MODprojectInfo.ProjectInformation, ByRef Steel() As MOD_Materials.StructuralMaterial)
            Dim D As Double
            If myI.UnitSystem = 1 Then
                D = 24
                Efluid = 220
                Ahydraulics = 80
                Lhydraulics = 1.5
                LHydraulicUnit = 5
                Lconnect = 1.75
            Else
                D = 0.6
                Dim tP As Double = 0.01
                D *= myI.ConvLD
                tP *= myI.ConvLD
                D = Math.Round(D, myI.RoundDX)
                tP = Math.Round(tP, myI.RoundDX)
                Efluid = Steel(0).E / 8
                ' When called from Reset, this area is replaced once Dhydraulic is known.
                Ahydraulics = Math.Round(Math.PI / 4 * D ^ 2, myI.RoundA)
                Lhydraulics = 0.45
                LHydraulicUnit = 1.5
                Lconnect = 0.55
            End If
            FySteel = Steel(0).Fb
            HasRatedStrength = False
            Pall = 1
            Pyield = 1
        End Sub

        ''' <summary>
        ''' Fills S.BM as a circular hollow section from D and tP. The section is symmetric, so each
        ''' y-axis property copies its x-axis value. Sets like bf = 1, T = 1 and k = 1 are fixed
        ''' fillers for a pipe.
        ''' </summary>
        Public Sub ResetPipeStrut(ByRef S As Strut, ByRef D As Double, ByRef tP As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Steel() As MOD_Materials.StructuralMaterial)
            S.BM.Type = 1
            S.BM.IsCustom = False
            S.BM.IsComposite = False
            S.MyColor = Color.Yellow
            S.BM.Rotation = 0
            S.BM.E = Steel(0).E
            S.BM.IsFlat = True
            S.BM.D = D
            S.BM.tP = tP
            S.BM.Sxx = PipeSxx(S.BM.D, S.BM.tP, MyI.RoundSX)
            S.BM.Syy = S.BM.Sxx
            S.BM.A = PipeA(S.BM.D, S.BM.tP, MyI.RoundA)
            S.BM.Ixx = PipeI(S.BM.D, S.BM.tP, MyI.RoundIX)
            S.BM.Iyy = PipeI(S.BM.D, S.BM.tP, MyI.RoundIX)
            S.BM.bf = 1
            S.BM.tf = tP
            S.BM.tw = tP
            S.BM.T = 1
            S.BM.k = 1
            S.BM.J = PipeJ(S.BM.D, S.BM.tP, MyI.RoundIX)
            S.BM.Zxx = PipeZ(S.BM.D, S.BM.tP, MyI.RoundIX)
            S.BM.Zyy = S.BM.Zxx
            ' Radius of gyration r = √(I/A), the same about both axes.
            S.BM.rX = Math.Sqrt(S.BM.Ixx / S.BM.A)
            S.BM.rY = S.BM.rX
            ' Weight per length is area times ConvDX² times the steel's g. Unit system 1 also
            ' multiplies it by 1000.
            S.BM.W = S.BM.A * MyI.ConvDX ^ 2 * Steel(0).g
            If MyI.UnitSystem = 1 Then
                S.BM.W *= 1000
            End If
            S.BM.Fy = Steel(0).Ft(0)
            ' Fmax is 90% of yield times area, times the two conversion factors. Fall = 0.66·Fmax,
            ' so Fmax = 100 gives Fall = 66.
            S.Fmax = 0.9 * S.BM.Fy * S.BM.A * MyI.ConvE * MyI.ConvAE
            S.Fall = 0.66 * S.Fmax
            ' Example: D = 23.701 and tP = 0.591 give "PP23.701x0.591". The numbers are turned
            ' into text with the current culture's decimal separator.
            S.BM.Section = "PP" & S.BM.D & "x" & S.BM.tP
            S.SteelMatIndex = 0
            S.ConcMatIndex = 0
        End Sub

        ''' <summary>
        ''' Every value is scaled first, and rounding is applied only afterwards and only when
        ''' DoRound is set, so the digits from U act on the converted numbers. Lengths use U.L,
        ''' diameters U.Dx, area U.A, modulus U.E and stress U.fc.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Lhydraulics *= U.L
            Ahydraulics *= U.A
            Efluid *= U.E
            Dhydraulic *= U.Dx
            DhydInner *= U.Dx
            LHydraulicUnit *= U.L
            Lconnect *= U.L
            FySteel *= U.fc
            HYD_Lmax *= U.L
            HYD_Lmin *= U.L
            HYD_Lout *= U.L
            If DoRound Then
                Lhydraulics = Math.Round(Lhydraulics, U.rL)
                Ahydraulics = Math.Round(Ahydraulics, U.rA)
                Efluid = Math.Round(Efluid, U.rE)
                Dhydraulic = Math.Round(Dhydraulic, U.rDx)
                DhydInner = Math.Round(DhydInner, U.rDx)
                LHydraulicUnit = Math.Round(LHydraulicUnit, U.rL)
                Lconnect = Math.Round(Lconnect, U.rL)
                FySteel = Math.Round(FySteel, U.rfc)
                HYD_Lmax = Math.Round(HYD_Lmax, U.rL)
                HYD_Lmin = Math.Round(HYD_Lmin, U.rL)
                HYD_Lout = Math.Round(HYD_Lout, U.rL)
            End If
            If STDL.Count > 0 Then
                For i As Integer = 0 To STDL.Count - 1
                    STDL(i) *= U.L
                Next
                If DoRound Then
                    For i As Integer = 0 To STDL.Count - 1
                        STDL(i) = Math.Round(STDL(i), U.rL)
                    Next
                End If
            End If
            ModMain.ModifyUnits_SteelStrut(MainStrutSection, U, DoRound)
            ' The lists are checked for Nothing before the loops. The plates and connectors below
            ' go to their helpers without a check.
            If LeftTransitions IsNot Nothing Then
                For i As Integer = 0 To LeftTransitions.Count - 1
                    ModifyUnitsStrutTransition(LeftTransitions(i), U, DoRound)
                Next
            End If
            If RightTransitions IsNot Nothing Then
                For i As Integer = 0 To RightTransitions.Count - 1
                    ModifyUnitsStrutTransition(RightTransitions(i), U, DoRound)
                Next
            End If
            If CapProfiles IsNot Nothing Then
                For Each C1 In CapProfiles
                    ModifyUnits_CapProfile(C1, U, DoRound)
                Next
            End If
            ModifyUnits_StrutPlate(StartPlate, U, DoRound)
            ModifyUnits_StrutPlate(EndPlate, U, DoRound)
            ModifyUnits_StrutPlate(StartStrutPlate, U, DoRound)
            ModifyUnits_StrutPlate(EndStrutPlate, U, DoRound)
            ModifyUnitsStrutConnection(StartConnector, U, DoRound)
            ModifyUnitsStrutConnection(EndConnector, U, DoRound)
        End Sub

        ''' <summary>
        ''' B, D and tP are all treated as section dimensions and use the Dx factor and rDx digits.
        ''' </summary>
        Public Sub ModifyUnitsStrutConnection(ByRef S As StrutConnection, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            S.B *= U.Dx
            S.D *= U.Dx
            S.tP *= U.Dx
            If DoRound Then
                S.B = Math.Round(S.B, U.rDx)
                S.D = Math.Round(S.D, U.rDx)
                S.tP = Math.Round(S.tP, U.rDx)
            End If
        End Sub

        ''' <summary>
        ''' Only the transition length L uses the length factor and rL. Every other dimension,
        ''' stiffeners and flanges included, uses Dx.
        ''' </summary>
        Public Sub ModifyUnitsStrutTransition(ByRef S As StrutTransition, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            S.L *= U.L
            S.Dend *= U.Dx
            S.Dstart *= U.Dx
            S.Bend *= U.Dx
            S.Bstart *= U.Dx
            S.t *= U.Dx
            S.Lstiff1 *= U.Dx
            S.Lstiff2 *= U.Dx
            S.Dstiff1 *= U.Dx
            S.Dstiff2 *= U.Dx
            S.Tstiff *= U.Dx
            S.Offset *= U.Dx
            S.ConnectionFlangeEnd *= U.Dx
            S.ConnectionFlangeStart *= U.Dx
            If DoRound Then
                S.L = Math.Round(S.L, U.rL)
                S.Dend = Math.Round(S.Dend, U.rDx)
                S.Dstart = Math.Round(S.Dstart, U.rDx)
                S.Bend = Math.Round(S.Bend, U.rDx)
                S.Bstart = Math.Round(S.Bstart, U.rDx)
                S.t = Math.Round(S.t, U.rDx)
                S.Lstiff1 = Math.Round(S.Lstiff1, U.rDx)
                S.Lstiff2 = Math.Round(S.Lstiff2, U.rDx)
                S.Dstiff1 = Math.Round(S.Dstiff1, U.rDx)
                S.Dstiff2 = Math.Round(S.Dstiff2, U.rDx)
                S.Tstiff = Math.Round(S.Tstiff, U.rDx)
                S.Offset = Math.Round(S.Offset, U.rDx)
                S.ConnectionFlangeEnd = Math.Round(S.ConnectionFlangeEnd, U.rDx)
                S.ConnectionFlangeStart = Math.Round(S.ConnectionFlangeStart, U.rDx)
            End If
        End Sub

        Public Sub ModifyUnits_CapProfile(ByRef C1 As StrutCapacityEnvelopeProfile, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            ' An empty array has upper bound -1, so nothing is converted. L is indexed with P's
            ' bound, so it must hold at least as many entries as P.
            If C1.P.GetUpperBound(0) >= 0 Then
                Dim i As Integer
                Dim n As Integer = C1.P.GetUpperBound(0)
                For i = 0 To n
                    C1.P(i) *= U.F
                    C1.L(i) *= U.L
                Next
                If DoRound Then
                    For i = 0 To n
                        C1.P(i) = Math.Round(C1.P(i), U.rF)
                        C1.L(i) = Math.Round(C1.L(i), U.rL)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' All seven plate and stiffener dimensions use the Dx factor and rDx digits.
        ''' </summary>
        Public Sub ModifyUnits_StrutPlate(ByRef P As StrutPlateStiffenerConnection, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            P.Bpl *= U.Dx
            P.Dpl *= U.Dx
            P.Dstiff1 *= U.Dx
            P.LstBot *= U.Dx
            P.LstTop *= U.Dx
            P.Tplate *= U.Dx
            P.tStiff *= U.Dx
            If DoRound Then
                P.Bpl = Math.Round(P.Bpl, U.rDx)
                P.Dpl = Math.Round(P.Dpl, U.rDx)
                P.Dstiff1 = Math.Round(P.Dstiff1, U.rDx)
                P.LstBot = Math.Round(P.LstBot, U.rDx)
                P.LstTop = Math.Round(P.LstTop, U.rDx)
                P.Tplate = Math.Round(P.Tplate, U.rDx)
                P.tStiff = Math.Round(P.tStiff, U.rDx)
            End If
        End Sub

        ''' <summary>
        ''' Builds one text record. DIVS separates fields on a line and vbCrLf ends each group, so
        ''' the order of appends is the layout. Sections are added by version: 12.13 capacity
        ''' profiles, 12.17 plates and connectors, 12.18 jack type and inner diameter, 12.55 length
        ''' limits and STDL, 12.56 HYD_Lout. Booleans appear as True or False.
        ''' </summary>
        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ' Empty Name and Manufacturer are replaced on the object itself by a single space, so
            ' the first line never has an empty field.
            If Name = "" Then
                Name = " "
            End If
            If Manufacturer = "" Then
                Manufacturer = " "
            End If
            Dim s As String = Name & DIVS & Manufacturer & vbCrLf
            StrutToString(s, MainStrutSection, DIVS, MyVER)
            s = s & UseJack & DIVS
            s = s & Lhydraulics & DIVS
            s = s & Ahydraulics & DIVS
            s = s & Efluid & DIVS
            s = s & Dhydraulic & DIVS
            s = s & LHydraulicUnit & DIVS
            s = s & NumberOfHydraulicUnits & vbCrLf
            s = s & Lconnect & vbCrLf
            s = s & TransitionsAreSymmetrical & vbCrLf
            ' Lists are written as Count − 1, so -1 marks a missing or empty list and three
            ' transitions are written as 2.
            Dim nLeft As Integer = -1
            If LeftTransitions IsNot Nothing Then
                nLeft = LeftTransitions.Count - 1
            End If
            s = s & nLeft & vbCrLf
            If nLeft > -1 Then
                For Each T In LeftTransitions
                    s &= TransitionToString(T, DIVS, MyVER)
                Next
            End If
            Dim nRight As Integer = -1
            If RightTransitions IsNot Nothing Then
                nRight = RightTransitions.Count - 1
            End If
            s = s & nRight & vbCrLf
            If nRight > -1 Then
                For Each T In RightTransitions
                    s &= TransitionToString(T, DIVS, MyVER)
                Next
            End If
            s = s & HasRatedStrength & vbCrLf
            s = s & Pall & DIVS
            s = s & Pyield & DIVS
            s = s & FySteel & vbCrLf
            If MyVER >= 12.13 Then
                ' Same Count − 1 convention as the transitions. Here CapProfiles is read without a
                ' Nothing check.
                Dim nCap As Integer = CapProfiles.Count - 1
                s = s & nCap & vbCrLf
                If nCap >= 0 Then
                    For Each C1 In CapProfiles
                        s &= CapProfileToString(DIVS, MyVER, C1)
                    Next
                End If
            End If
            If MyVER >= 12.17 Then
                s &= StrutPlateToString(StartPlate, DIVS, MyVER)
                s &= StrutPlateToString(EndPlate, DIVS, MyVER)
                s &= StrutPlateToString(StartStrutPlate, DIVS, MyVER)
                s &= StrutPlateToString(EndStrutPlate, DIVS, MyVER)
                s &= StrutConnectionToString(StartConnector, DIVS, MyVER)
                s &= StrutConnectionToString(EndConnector, DIVS, MyVER)
            End If
            If MyVER >= 12.18 Then
                s = s & JackType & DIVS
                s = s & DhydInner & vbCrLf
            End If
            If MyVER >= 12.55 Then
                s = s & HYD_Lmax & DIVS
                s = s & HYD_Lmin & vbCrLf
                ' Unlike the lists above, STDL writes its real count, then one value per line. Two
                ' lengths give "2" followed by two lines.
                s = s & STDL.Count & vbCrLf
                If STDL.Count > 0 Then
                    For i As Integer = 0 To STDL.Count - 1
                        s = s & STDL(i) & vbCrLf
                    Next
                End If
            End If
            If MyVER >= 12.56 Then
                ' Written last, only for version 12.56 or later.
                s = s & HYD_Lout & vbCrLf
            End If
            Return s
        End Function
#End Region
    End Class
#End Region
End Module
