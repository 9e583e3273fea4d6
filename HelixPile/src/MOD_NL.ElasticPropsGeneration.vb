Imports HelixPile.Mod_Math
Imports HelixPile.Mod_Supports_Linear
Imports HelixPile.MOD_Elements_NonLinear
Imports HelixPile.MOD_LoadCombinations
Imports HelixPile.MOD_Tiebacks
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_Struts
Imports HelixPile.MOD_HydraulicStruts
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_3D_Project

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Partial Module MOD_NL

#Region "Elastic props generation"

    ''' <summary>
    ''' Builds one STAGE "trus" line for a steel strut as area per unit wall length: "trus name Z
    ''' mat Ak gap|no prestress capacity 0 [slave]". CalcString1 is reassigned, not appended, so it
    ''' returns only this support's explanation, and only when OptionIgnoreParatieCommentsB is
    ''' False.
    ''' </summary>
    Public Function PAR_GEN_TRUS(ByRef ename As String, ByRef SP As Support, ByRef SB As Strut, ByRef mat As String, ByVal UseGap As Boolean, ByVal MyN As Integer, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef OptConsiderOutOfPlaneB As Boolean) As String
        'create tieback/strut command line for STAGE 

        Dim ConvA As Double = 144.0 '//sq in /sq ft default at zero, strange though 
        '//previous version allowed for units 1=sqft, 2=sqm, 3=sq in=> mod min 2009/05/30
        If MyU = 2 Then '//old version compatibility with user choice as area in cm2 

            ConvA = 100 * 100.0 '//sq cm/sq ft default at zero, strange though 

        End If
        If MyU > 2 Then '//In this way we overdrive the previous settings, previous version compatibility

            ' For MyU above 2 this replaces both earlier ConvA values. For example, ConvDX = 0.01
            ' gives ConvA = 1 / 0.0001 = 10000.
            ConvA = 1 / (MyI.ConvDX ^ 2)

        End If

        Dim Ak = SB.BM.A / ConvA
        ' Dividing by spacing gives area per unit length. For example, 20 sq in / 144 / 10 ft =
        ' 0.01389 sq ft per ft.
        Ak = Ak / SP.S '//to force for unit length
        If SB.IsDoubleMember Then '//2 x the strut area, total area of double member.
            Ak = 2 * Ak
        End If

        Dim a As String
        Dim ptr As Double, ptr1 As Double
        ' ptr1 stays 0 when the stage is not prestressed, so the explanation line then shows 0 / S
        ' = 0.
        If SP.IsPrestressed(MyN) Then
            ptr1 = SP.Prestress(MyN)
            ptr = SP.Prestress(MyN) / SP.S
        End If
        If SP.IsPrestressed(MyN) = False Then ptr = 0.0

        If UseGap = True Then a = "gap" Else a = "no"
        ' When the strut is not modeled as elastic, the gap flag is always "no", whatever UseGap
        ' says.
        If SB.ModelAsElastic = False Then a = "no" '// for stage, not used yet. 

        Dim STR1a As String, STR2a As String
        Dim cs As Double = 1
        ' Area and prestress are both scaled by cos of the plan angle. For example, 30 degrees
        ' gives 0.866. When the option is off, STR1a and STR2a stay Nothing and join the strings
        ' as empty text.
        If OptConsiderOutOfPlaneB = True Then
            cs = Math.Cos(SP.AnglePlane * PI / 180) '///cosben in g_new_X_SECT.mac
            Ak = Ak * cs
            STR1a = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            STR2a = " cos(" & GREEK_BETA & ") "
            ptr = ptr * cs
        End If

        ' StiffAdjustPercent is a percentage, so 80 gives a factor of 0.8. It is applied after the
        ' cosine, and both factors multiply Ak.
        Dim StiffFractor As Double = SP.StiffAdjustPercent / 100.0
        If SP.AdjustStiffness = False Then StiffFractor = 1.0 '/default to 100% if box not checked

        Ak = Ak * StiffFractor

        If OptionIgnoreParatieCommentsB = False Then
            'add comment with explanation
            CalcString1 = tempSpace1 & "*Support at Elevation " & SP.Z & " " & MyI.UnitL & " Is a steel strut With strut section " & SB.name & vbCrLf

            If SB.IsDoubleMember = False Then
                CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut To Truss: Thickness/UnitLength = (Area/ConvA) /  Spacing =>" & vbCrLf
                CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & Math.Round(StiffFractor, 3) & " x " & STR2a & "a/L= (" & STR1a & Math.Round(SB.BM.A, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /" & SP.S & " " & MyI.UnitL & " = " & Ak & MyI.UnitL & vbCrLf
            Else
                CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Truss: Thickness/UnitLength = (2 x Area/ConvA) /  Spacing =>" & vbCrLf
                CalcString1 = CalcString1 & tempSpace1 & "*Stiffness  " & Math.Round(StiffFractor, 3) & " x " & STR2a & "a/L= (" & STR1a & Math.Round(2 * SB.BM.A, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /" & SP.S & " " & MyI.UnitL & " = " & Ak & MyI.UnitL & vbCrLf
            End If

            CalcString1 = CalcString1 & tempSpace1 & "*Strut  " & STR2a & "Prestress/Spacing = " & STR1a & Math.Round(ptr1, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & ptr & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        End If
        'generate support command line
        Dim qult As Double, ism As Integer
        If SB.ModelAsElastic = False Then
            ' Capacity comes from the first active stage only, not from stage MyN.
            For ism = 0 To SP.IsActive.GetUpperBound(0)
                If SP.IsActive(ism) = True Then
                    ' Pult is negated, so compression capacity is written as a negative number.
                    ' Rounding to 4 places happens before the cosine, so the written value can
                    ' carry more digits.
                    qult = Math.Round(-SP.Pult(ism) / SP.S, 4) * cs
                    Exit For
                End If
            Next
            If OptionIgnoreParatieCommentsB = False Then
                CalcString1 = CalcString1 & tempSpace1 & "*Strut Capacity/Spacing - (for compression)= " & STR1a & Math.Round(-SP.Pult(ism), 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & qult & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
            End If
        Else
            If OptionIgnoreParatieCommentsB = False Then
                CalcString1 = CalcString1 & tempSpace1 & "*Strut modeled as non yielding strut." & vbCrLf
            End If
            ' Zero capacity is written for a strut that does not yield.
            qult = 0
        End If
        Dim sma As String = "" '///slave flag
        If SP.IsSlave = True Then sma = " slave"
        'return commmand line
        'Modified for STAGE community input details 
        Return tempSpace1 & "trus " & ename & " " & SP.Z & " " & mat & " " & Math.Round(Ak, 6) & " " & _
               a & " " & ptr & " " & qult & " 0" & sma & vbCrLf & vbCrLf

    End Function

    ''' <summary>
    ''' Same output as PAR_GEN_TRUS, but the area comes from the hydraulic strut's equivalent area.
    ''' </summary>
    Public Function PAR_GEN_TRUS_HYD(ByRef ename As String, ByRef SP As Support, ByRef SB As HydraulicStrut, ByRef mat As String, ByVal UseGap As Boolean, ByVal MyN As Integer, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef P3 As Project3D_Deep) As String
        'create tieback/strut command line for STAGE 

        Dim ConvA As Double = 144.0 '//sq in /sq ft default at zero, strange though 
        '//previous version allowed for units 1=sqft, 2=sqm, 3=sq in=> mod min 2009/05/30
        If MyU = 2 Then '//old version compatibility with user choice as area in cm2 

            ConvA = 100 * 100.0 '//sq cm/sq ft default at zero, strange though 

        End If
        If MyU > 2 Then '//In this way we overdrive the previous settings, previous version compatibility

            ConvA = 1 / (MyI.ConvDX ^ 2)

        End If

        Dim Ak As Double
        ' The equivalent area depends on the free length and on the E of the first steel entry,
        ' P3.Steel(0).
        Dim EqArea As Double = SB.ReturnEquivalenArea(SP.Lfree, P3.Steel(0).E)
        Ak = EqArea / ConvA / SP.S '//to force for unit length

        Dim a As String
        Dim ptr As Double, ptr1 As Double
        If SP.IsPrestressed(MyN) Then
            ptr1 = SP.Prestress(MyN)
            ptr = SP.Prestress(MyN) / SP.S
        End If
        If SP.IsPrestressed(MyN) = False Then ptr = 0.0

        If UseGap = True Then a = "gap" Else a = "no"
        ' The yield and gap behavior follow MainStrutSection, not the hydraulic strut itself.
        If SB.MainStrutSection.ModelAsElastic = False Then a = "no" '// for stage, not used yet. 

        Dim STR1a As String, STR2a As String
        Dim cs As Double = 1
        If OptConsiderOutOfPlaneB = True Then
            cs = Math.Cos(SP.AnglePlane * PI / 180) '///cosben in g_new_X_SECT.mac
            Ak = Ak * cs
            STR1a = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            STR2a = " cos(" & GREEK_BETA & ") "
            ptr = ptr * cs
        End If

        Dim StiffFractor As Double = SP.StiffAdjustPercent / 100.0
        If SP.AdjustStiffness = False Then StiffFractor = 1.0 '/default to 100% if box not checked

        Ak = Ak * StiffFractor
        If OptionIgnoreParatieCommentsB = False Then
            'add comment with explanation
            CalcString1 = tempSpace1 & "*Support at Elevation " & SP.Z & " " & MyI.UnitL & " is a hydraulic steel strut, section " & SB.Name & vbCrLf

            If SB.MainStrutSection.IsDoubleMember = False Then
                CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Truss: Thickness/UnitLength = (Area/ConvA) /  Spacing =>" & vbCrLf
                CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & STR2a & "a/L= " & Math.Round(StiffFractor, 3) & " x (" & STR1a & Math.Round(EqArea, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /" & SP.S & " " & MyI.UnitL & " = " & Ak & MyI.UnitL & vbCrLf
            Else
                CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Truss: Thickness/UnitLength = (2 x Area/ConvA) /  Spacing =>" & vbCrLf
                CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & STR2a & "2a/L= (" & STR1a & Math.Round(EqArea, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /" & SP.S & " " & MyI.UnitL & " = " & Ak & MyI.UnitL & vbCrLf
            End If
            CalcString1 = CalcString1 & tempSpace1 & "*Strut Prestress/Spacing = " & Math.Round(ptr1, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & ptr & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        End If
        'generate support command line
        Dim qult As Double, ism As Integer
        If SB.MainStrutSection.ModelAsElastic = False Then
            For ism = 0 To SP.IsActive.GetUpperBound(0)
                If SP.IsActive(ism) = True Then
                    qult = Math.Round(-SP.Pult(ism) / SP.S, 4) * cs
                    Exit For
                End If
            Next
            If OptionIgnoreParatieCommentsB = False Then
                CalcString1 = CalcString1 & tempSpace1 & "*Strut Capacity/Spacing - (for compression)= " & STR1a & Math.Round(-SP.Pult(ism), 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & qult & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
            End If
        Else
            If OptionIgnoreParatieCommentsB = False Then
                CalcString1 = CalcString1 & tempSpace1 & "*Strut modeled as non yielding strut." & vbCrLf
            End If
            qult = 0
        End If
        Dim sma As String = "" '///slave flag
        If SP.IsSlave = True Then sma = " slave"
        'return commmand line
        'Modified for STAGE community input details 
        Return tempSpace1 & "trus " & ename & " " & SP.Z & " " & mat & " " & Math.Round(Ak, 6) & " " & _
               a & " " & ptr & " " & qult & " 0" & sma & vbCrLf & vbCrLf

    End Function

    ''' <summary>
    ''' Trus line for a tieback that connects two walls. Here the capacity is positive and taken
    ''' from stage MyN. The explanation text is written whether or not OptionIgnoreParatieCommentsB
    ''' is set.
    ''' </summary>
    Public Function PAR_GEN_TRUS_FromTieback(ByRef ename As String, ByRef SP As Support, ByRef TB As Tieback, ByRef mat As String, ByVal UseGap As Boolean, _
                                            ByVal MyN As Integer, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef OptConsiderOutOfPlaneB As Boolean) As String
        'create tieback/strut command line for STAGE
        Dim ConvA As Double = 144.0 '//sq in /sq ft default at zero, strange though 

        If MyU = 2 Then '//old version compatibility with user choice as area in cm2 

            ConvA = 100 * 100.0 '//sq cm/sq ft default at zero, strange though 

        End If
        If MyU > 2 Then '//In this way we overdrive the previous settings, previous version compatibility

            ConvA = 1 / (MyI.ConvDX ^ 2)

        End If

        Dim Ak As Double = TB.Afree / ConvA
        Ak = Ak / SP.S '//to force for unit length
        Dim a As String
        Dim ptr As Double, ptr1 As Double
        If SP.IsPrestressed(MyN) Then
            ptr1 = SP.Prestress(MyN)
            ptr = SP.Prestress(MyN) / SP.S
        End If
        If SP.IsPrestressed(MyN) = False Then ptr = 0.0

        If UseGap = True Then a = "gap" Else a = "no"

        ' Positive Pult per spacing is the tension limit. It is rounded to 4 places before the
        ' cosine is applied.
        Dim ptho As Double = Math.Round(SP.Pult(MyN) / SP.S, 4)

        Dim STR1a As String, STR2a As String
        Dim cs As Double = 1
        If OptConsiderOutOfPlaneB = True Then
            cs = Math.Cos(SP.AnglePlane * PI / 180) '///cosben in g_new_X_SECT.mac
            Ak = Ak * cs
            STR1a = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            STR2a = " cos(" & GREEK_BETA & ") "
            ptr = ptr * cs
            ptho = ptho * cs
        End If

        Dim StiffFractor As Double = SP.StiffAdjustPercent / 100.0
        If SP.AdjustStiffness = False Then StiffFractor = 1.0 '/default to 100% if box not checked

        Ak = Ak * StiffFractor

        'add comment with explanation
        CalcString1 = tempSpace1 & "* Tieback at elevation " & SP.Z & ", section " & TB.Name & " connects two walls and is modeled as a trus element" & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Convert Tieback to Truss: Thickness/UnitLength = User adjustment x (Area/ConvA) /  Spacing =>" & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & STR2a & "a/L= " & Math.Round(StiffFractor, 3) & " x (" & STR1a & Math.Round(TB.Afree, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /" & SP.S & " " & MyI.UnitL & " = " & Ak & MyI.UnitL & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Tieback " & STR2a & "Prestress/Spacing = " & STR1a & Math.Round(ptr1, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & ptr & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf

        'generate support command line
        If TB.UseWire = False Then
            CalcString1 = CalcString1 & tempSpace1 & "*Structural " & STR2a & "Capacity/Spacing = " & STR1a & Math.Round(SP.Pult(MyN), 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & ptho & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        Else
            CalcString1 = CalcString1 & tempSpace1 & "*Tieback is modeled as non-yielding" & vbCrLf
            ' With UseWire the capacity is written as 0, which means non-yielding.
            ptho = 0
        End If
        Dim sma As String = "" '///slave flag
        If SP.IsSlave = True Then sma = " slave"
        'return commmand line
        Return "trus " & ename & " " & SP.Z & " " & mat & " " & Math.Round(Ak, 6) & " " & _
               a & " " & ptr & " " & ptho & " 0" & sma & vbCrLf

    End Function


    ''' <summary>
    ''' Builds an ELPL spring line for a tieback: "ELPL name wall Z mat Ak prestress 0 capacity
    ''' angle [slave]". The third value after mat is always 0 here.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromTieback(ByVal ename As String, ByVal wname As String, ByRef SP As Support, ByRef TB As Tieback, ByRef mat As String,
                                             ByVal MyN As Integer, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByVal OptUseCNmethod As Boolean, ByRef P3 As Project3D_Deep) As String


        'create ELPL support command line for STAGE input in N, m
        Dim ConvA As Double = 144.0 '//sq in /sq ft default at zero, strange though 
        Dim Afree0 As Double = 0.0
        Dim ptho As Double
        ' The weaker of the geotechnical and structural capacities governs. For example, min(120,
        ' 100) / 8 ft = 12.5 per ft.
        ptho = Math.Min(SP.PultGEO(MyN), SP.PultSTR(MyN)) / SP.S
        Dim ptha As Double = SP.Prestress(MyN) / SP.S
        Dim pthaK As Double = SP.Prestress(MyN)
        Dim Ak As Double
        ' Prestress is worked out first and then zeroed when the stage is not prestressed, so both
        ' the command line and the explanation show 0.
        If SP.IsPrestressed(MyN) = False Then
            pthaK = 0
            ptha = 0
        End If

        If MyU = 2 Then '//old version compatibility with user choice as area in cm2 

            ConvA = 100 * 100.0 '//sq cm/sq ft default at zero, strange though 

        End If
        If MyU > 2 Then '//In this way we overdrive the previous settings, previous version compatibility

            ConvA = 1 / (MyI.ConvDX ^ 2)

        End If
        If OptUseCNmethod = True Then
            ' The CN method result is only divided by spacing. No area conversion or length term
            ' is applied to it.
            Ak = TiebackStiffnessCNmethod(TB, MyI, SP, True, P3)
            Ak = Ak * (1 / SP.S) '///
        Else
            Ak = TB.Afree / ConvA
            Ak = Ak * (1 / SP.S) '///
            ' Stiffness length is the free length plus Rfix percent of the fixed length. For
            ' example, 30 + 50 x 20 / 100 = 40, so Ak = A / ConvA / S / 40.
            Ak = Ak * (1 / (SP.Lfree + SP.Rfix * SP.Lfix / 100))
        End If

        Dim StiffFractor As Double = SP.StiffAdjustPercent / 100.0
        If SP.AdjustStiffness = False Then StiffFractor = 1.0 '/default to 100% if box not checked

        Ak = Ak * StiffFractor

        'add comment with explanation
        CalcString1 = tempSpace1 & "*Tieback support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Convert Tieback to Elastoplastic Spring: Stiffness a/L= Stiffness adjustment x (Area/ConvA) /  [Spacing x (Free Length + Fixed Length x Stiffness Length Ratio / 100] =>" & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Stiffness a/L= (" & Math.Round(StiffFractor, 3) & " x " & Math.Round(TB.Afree, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x (" & SP.Lfree & " " & MyI.UnitL & " + " & SP.Rfix & " x " & SP.Lfix & " " & MyI.UnitL & "/100] = " & Ak & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity =  min(Geotech Capacity, Structural Capacity) / Spacing = min(" & Math.Round(SP.PultGEO(MyN), 3) & "," & Math.Round(SP.PultSTR(MyN), 3) & ")/ " & SP.S & " = " & Math.Round(ptho, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Tieback Prestress/Spacing = " & Math.Round(pthaK, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & ptha & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf

        'return elpl spring command line
        Dim sma As String = "" '///slave flag
        If SP.IsSlave = True Then sma = " slave"
        Return "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & Ak & " " & _
                Math.Round(ptha, 3) & " " & Math.Round(Afree0, 3) & " " & Math.Round(ptho, 3) & " " & SP.Angle & sma & vbCrLf & vbCrLf

    End Function

    ''' <summary>
    ''' Builds an ELPL spring line for a strut, or a WIRE line when OptGenWire is set. Capacity is
    ''' negative for compression, and the tension limit is zero or positive.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromStrut(ByVal ename As String, ByVal wname As String, ByRef SP As Support, ByRef SB As Strut, ByRef mat As String, _
                                           ByVal MyN As Integer, ByRef MyAngle As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef OptGenWire As Boolean) As String


        'create ELPL support command line for STAGE input in N, m0.01

        Dim RType As String = ""
        Dim Ak As Double
        Dim ConvA As Double = 144.0 '//sq in /sq ft default at zero, strange though 
        ' Capacity per unit length is negated, so compression is negative and rounded to 5 places.
        ' MyAngle is not applied to it.
        Dim ptho As Double = Math.Round(-SP.Pult(MyN) / SP.S, 5) ' /MyAngle ??? No, no angle must be applied here. 
        Dim Afree0 As Double = 0.0
        Dim ptha As Double = Math.Round(SP.Prestress(MyN) / SP.S, 4)
        Dim pthaK As Double = SP.Prestress(MyN)
        If SP.IsPrestressed(MyN) = False Then
            ptha = 0
            pthaK = 0
        End If

        If MyU = 2 Then '//old version compatibility with user choice as area in cm2 

            ConvA = 100 * 100.0 '//sq cm/sq ft default at zero, strange though 

        End If
        ' This uses >=, so for MyU = 2 ConvA is also taken from ConvDX here.
        If MyU >= 2 Then '//In this way we overdrive the previous settings, previous version compatibility

            ConvA = 1 / (MyI.ConvDX ^ 2)

        End If

        Dim StiffFractor As Double = SP.StiffAdjustPercent / 100.0
        If SP.AdjustStiffness = False Then StiffFractor = 1.0 '/default to 100% if box not checked

        ' StiffFractor is applied before spacing and free length. For example, 0.8 x 20 / 144 / 10
        ' / 15 = 0.000741.
        Ak = StiffFractor * SB.BM.A / ConvA
        Ak = Ak * (1 / SP.S) '///
        Ak = Ak * (1 / SP.Lfree)

        ' Ak is rounded to 10 places before the double-member doubling, so a double member writes
        ' exactly twice the rounded value.
        Ak = Math.Round(Ak, 10)

        'add comment with explanation
        CalcString1 = tempSpace1 & "*Strut support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbCrLf
        If SB.IsDoubleMember = False Then
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Elastoplastic Spring: Stiffness a/L= Effective length factor x (Area/ConvA) /  [Spacing x Free Length ] =>" & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness a/L= " & StiffFractor & "x (" & Math.Round(SB.BM.A, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & Ak & vbCrLf
        Else
            ' Doubling happens here after the single-area Ak was computed, so only this branch's
            ' explanation shows the doubled value.
            Ak = 2 * Ak
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Elastoplastic Spring double member: Stiffness a/L= Effective length factor x (2 x Area/ConvA) /  [Spacing x Free Length ] =>" & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness a/L= " & StiffFractor & "x (2 x " & Math.Round(SB.BM.A, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & Ak & vbCrLf
        End If
        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity =   Ultimate Capacity / Spacing = " & Math.Round(SP.Pult(MyN), 3) & "/ " & SP.S & " = " & Math.Round(ptho, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Strut Prestress/Spacing = " & Math.Round(pthaK, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & ptha & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        If SP.AllowTension = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Strut tension permitted by user: equal and negative to compression capacity: " & vbCrLf
            ' The tension limit mirrors the compression limit. For example, ptho = -50 gives
            ' Afree0 = 50.
            Afree0 = -ptho
        End If
        ' This block runs after the tension block, so an elastic strut replaces those limits with
        ' 1E7. Afree0 stays 0 when tension is not allowed.
        If SB.ModelAsElastic = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Strut modeled as elastic, set very high capacity limits: " & vbCrLf
            If SP.AllowTension = True Then
                Afree0 = 10000000.0
            End If
            ptho = -10000000.0
        End If
        'return elpl spring command line
        'PTHO must be negative
        'AFREE must be positive

        'return command line
        Dim sma As String = "" '///slave flag
        If SP.IsSlave = True Then sma = " slave"

        ' WIRE and ELPL use a different field order. WIRE puts the angle before capacity and the
        ' tension limit last. ELPL writes capacity and tension limit first and the angle last.
        If OptGenWire = True Then
            Return tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & Ak & " " & ptha & " " & _
                    MyAngle & " " & ptho & " " & Afree0 & sma & vbCrLf & vbCrLf
        Else
            Return tempSpace1 & "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & Ak & " " & ptha & " " & _
                    ptho & " " & Afree0 & " " & MyAngle & sma & vbCrLf & vbCrLf
        End If

    End Function

#End Region

End Module
