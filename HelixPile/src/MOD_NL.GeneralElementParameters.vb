' Builds the text records of a staged wall analysis input: ELPL, WIRE and CELA lines for supports,
' BEAM lines, material cards and stage ADD/REMOVE commands. Each support routine turns physical
' data into per-unit-length values by dividing by the spacing SP.S. These values are a stiffness
' (area over length), a prestress and a yield force, and each routine returns them as one
' formatted record. Most routines also write "*" explanation lines into CalcString1, which is
' passed ByRef. Estandard, the stage index MyN and the unit settings in MyI must agree with the
' caller's unit system.
Imports DeepEx
Imports DeepEx.HoopsConversion
Imports DeepEx.Triangulation
Imports DeepEx.UserDefinedSectionInteraction
Imports GeometryLib

Partial Module MOD_NL


#Region "General Element Input Parameters"
    ''' <summary>
    ''' Return a line with the GEN ELPL record for a support (e.g. Geogrid, steel strip etc)
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromSoilReinforcement(ByVal ename As String, ByVal wname As String, ByRef SP As MOD_Supports.Support, ByRef mat As String,
                                                       ByVal MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CalcString1 As String,
                                                       ByRef tempSpace1 As String, ByVal OptUseCNmethod As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Estandard As Double) As String
        Dim Ast As Double ' Actually the area in our units 
        Dim Es As Double
        Dim Area_In_Per_S As Double ' The area per spacing, adjusted for stiffness
        Dim Pult As Double
        Dim Pres As Double
        Dim PresPerS As Double ' Prestress adjusted for spacing effects
        Dim de As Double = 0 'Displacement

        ' The yield force per unit length is the smaller of the geotechnical and structural
        ' capacities at stage MyN, divided by spacing. For example, 40 and 30 with S = 2 give 15.
        Pult = Math.Min(SP.PultGEO(MyN), SP.PultSTR(MyN)) / SP.S
        PresPerS = SP.Prestress(MyN) / SP.S
        Pres = SP.Prestress(MyN)
        ' Both the raw prestress and the per-spacing prestress are zeroed when stage MyN is not
        ' prestressed, so the record and the explanation text agree.
        If SP.IsPrestressed(MyN) = False Then
            Pres = 0
            PresPerS = 0
        End If

        ' ConvA turns the input area into the analysis area units. 144 is the square-inch to
        ' square-foot factor, and unit systems above 2 derive it from the length conversion
        ' squared.
        Dim ConvA As Double = 144
        If MyI.UnitSystem = 2 Then ConvA = 10000
        If MyI.UnitSystem > 2 Then ConvA = 1 / MyI.ConvDX ^ 2
        Dim Ast_Adj As Double ' The area adjustment due to stiffness length ratio

        CalcString1 = tempSpace1 & "*Georeinforcement support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbCrLf

        Dim sType As String = ""
        ' The optional " slave" suffix is appended as the last field of the record.
        If (SP.IsSlave) Then
            sType = " slave"
        End If

        ' Only support types 8, 9 and 10 set Ast and Es. Steel strips are scaled by E/Estandard,
        ' while grids and textiles use stiffness J times width over Estandard.
        Select Case SP.Type
            Case 8 ' Steel strip
                Ast = P3.SteelStrips(SP.Index).GetArea * P3.SteelStrips(SP.Index).E / (Estandard * ConvA) 'Area converted to standardized material
                CalcString1 = CalcString1 & tempSpace1 & "* Equivalent area to standardized material, A.eq= Anet * E/Estandard =" & Math.Round(Ast, MyI.RoundA)
                Es = P3.SteelStrips(SP.Index).E
            Case 9 ' Geogrid
                ' The effective width is capped at the spacing. A zero width falls back to the
                ' full spacing: MyWidth 0 with S 3 gives SW 3, and MyWidth 1.5 gives 1.5.
                Dim SW As Double = Math.Min(SP.MyWidth, SP.S)
                If SW = 0 Then SW = SP.S
                Ast = P3.GeoGrids(SP.Index).J * SW / (MyI.ConvFY * Estandard) 'Area converted to standardized material
                CalcString1 = CalcString1 & tempSpace1 & "* Equivalent geogrid area A.eq= Jgrid.stiffness * width/Estandard =" & Math.Round(Ast, MyI.RoundA)
                Es = Estandard
            Case 10 ' Geotextile
                Dim SW As Double = Math.Min(SP.MyWidth, SP.S)
                If SW = 0 Then SW = SP.S
                Ast = P3.GeoTextiles(SP.Index).J * SW / (MyI.ConvFY * Estandard) 'Area converted to standardized material
                CalcString1 = CalcString1 & tempSpace1 & "* Equivalent geotextile area A.eq= Jgrid.stiffness * width/Estandard =" & Math.Round(Ast, MyI.RoundA)
                Es = Estandard
        End Select

        ' The stiffness is area / (S x effective length). For example, Ast 0.0139, S 2, Lfree 10,
        ' Rfix 50 and Lfix 20 give a length of 10 + 10 = 20, and 0.0139/2/20 ≈ 0.000347.
        Area_In_Per_S = Ast / SP.S
        Ast_Adj = 1 / (SP.Lfree + SP.Rfix * SP.Lfix / 100) 'stiffness adjust to fixed length is calculated separately because it should not be affected by any stiffness performance adjustments for testing
        Area_In_Per_S = Area_In_Per_S * Ast_Adj

        Dim Kadj As Double ' The value as a percentage
        ' The stiffness percentage only applies when AdjustStiffness is set. For example, 80 gives
        ' a factor of 0.8, and otherwise the factor is 1.
        Kadj = SP.StiffAdjustPercent / 100
        If SP.AdjustStiffness = False Then Kadj = 1
        Area_In_Per_S = Area_In_Per_S * Kadj

        CalcString1 = CalcString1 & tempSpace1 & "*Convert to Elastoplastic Spring: Stiffness a/L= Stiffness adjustment x (Area/ConvA) E/  [Estandard Spacing x (Free Length + Fixed Length x Stiffness Length Ratio / 100] =>" & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Stiffness a/L= (" & Math.Round(Kadj, 3) & " x " & Math.Round(Ast, 4) & MyI.UnitA & " x " & Math.Round(Es, MyI.RoundF) & MyI.UnitFy & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2" & ") /[" & Math.Round(Estandard, MyI.RoundF) & MyI.UnitFy & " " & SP.S & " " & MyI.UnitL & " x (" & SP.Lfree & " " & MyI.UnitL & " + " & SP.Rfix & " x " & SP.Lfix & " " & MyI.UnitL & "/100] = " & Area_In_Per_S & vbCrLf

        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity =  min(Geotech Capacity, Structural Capacity) / Spacing = min(" & Math.Round(SP.PultGEO(MyN), 3) & "," & Math.Round(SP.PultSTR(MyN), 3) & ")/ " & SP.S & " = " & Math.Round(Pult, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Prestress/Spacing = " & Math.Round(Pres, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & PresPerS & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        ' The fields are name, wall, elevation, material, stiffness, prestress per spacing,
        ' displacement, yield force per spacing, angle and an optional slave flag. The
        ' displacement is always 0 here.
        Return "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & Area_In_Per_S & " " & Math.Round(PresPerS, 3) & " " & Math.Round(de, 3) & " " & Math.Round(Pult, 3) & " " & SP.Angle & sType & vbCrLf & vbCrLf
    End Function
    ''' <summary>
    ''' Return a line with the GEN WIRE record for a support (e.g. Geogrid, steel strip etc)
    ''' </summary>
    Public Function PAR_GEN_WIRE_FromSoilReinforcement(ByVal ename As String, ByVal wname As String, ByRef SP As MOD_Supports.Support, ByRef mat As String,
                                                       ByVal MyN As Integer, ByVal myAngle As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CalcString1 As String,
                                                       ByRef tempSpace1 As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef OptUseCNmethod As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Estandard As Double) As String
        Dim Ast As Double ' The equivalent area of the reinforcement
        Dim Es As Double ' Elastic Modulus, if standard Elastic Modulus is not passed
        Dim Area_In_Per_S As Double ' The area adjusted for spacing, stiffness and tie-angle effects
        ' The prestress is divided by spacing and rounded to 4 decimals before any prestress or
        ' out-of-plane adjustment.
        Dim Pres As Double = Math.Round(SP.Prestress(MyN) / SP.S, 4) 'Tieback force adjusted for spacing effects
        Dim de As Double = 0 'Displacement 
        Dim iStage As Integer ' The stage reported for the ultimate capacity

        ' Same area conversion factor as the ELPL routine, chosen from the unit system.
        Dim ConvA As Double = 144
        If MyI.UnitSystem = 2 Then ConvA = 10000
        If MyI.UnitSystem >= 2 Then ConvA = 1 / MyI.ConvDX ^ 2
        If SP.IsPrestressed(MyN) = False Then Pres = 0 ' Prestress off

        Dim Ast_Adj As Double ' The area adjustment due to stiffness length ratio

        CalcString1 = tempSpace1 & "*Georeinforcement support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbCrLf

        If MyI.UnitSystem = 2 Then ConvA = 10000
        If MyI.UnitSystem > 2 Then ConvA = 1 / MyI.ConvDX ^ 2

        Dim sType As String = ""
        If (SP.IsSlave) Then
            sType = " slave"
        End If

        Dim TiebackSteelNotImpliedEntry As String
        Dim ALeqEntry As String
        Dim StressLimitEntry As String
        Select Case SP.Type
            Case 8 ' Steel strip
                Es = P3.SteelStrips(SP.Index).E
                ' A strip with no modulus of its own takes the modulus of the first steel entry in
                ' the project.
                If Es = 0 Then Es = P3.Steel(0).E 'Default value is used
                Ast = P3.SteelStrips(SP.Index).GetArea() * Es / (Estandard * ConvA) 'Area converted to standardized material
                CalcString1 = CalcString1 & tempSpace1 & "* Equivalent area to standardized material, A.eq= Anet * E/Estandard =" & Math.Round(Ast, MyI.RoundA)
                TiebackSteelNotImpliedEntry = "Steel strip/grid: " & P3.SteelStrips(SP.Index).Name
            Case 9 ' Geogrid
                Dim SW As Double = Math.Min(SP.MyWidth, SP.S)
                If SW = 0 Then SW = SP.S
                Ast = P3.GeoGrids(SP.Index).J * SW / (MyI.ConvFY * Estandard) 'Area converted to standardized material
                CalcString1 = CalcString1 & tempSpace1 & "* Equivalent geogrid area A.eq= Jgrid.stiffness * width/Estandard =" & Math.Round(Ast, MyI.RoundA)
                Es = Estandard
                TiebackSteelNotImpliedEntry = "Geogrid: " & P3.GeoGrids(SP.Index).Name
            Case 10 ' Geotextile
                Dim SW As Double = Math.Min(SP.MyWidth, SP.S)
                If SW = 0 Then SW = SP.S
                Ast = P3.GeoTextiles(SP.Index).J * SW / (MyI.ConvFY * Estandard) 'Area converted to standardized material
                CalcString1 = CalcString1 & tempSpace1 & "* Equivalent geotextile area A.eq= Jgrid.stiffness * width/Estandard =" & Math.Round(Ast, MyI.RoundA)
                Es = Estandard
                TiebackSteelNotImpliedEntry = "Geotextile: " & P3.GeoTextiles(SP.Index).Name
        End Select

        Area_In_Per_S = Ast / SP.S
        Ast_Adj = 1 / (SP.Lfree + SP.Rfix * SP.Lfix / 100) 'stiffness adjust to fixed length is calculated separately because it should not be affected by any stiffness performance adjustments for testing
        Area_In_Per_S = Area_In_Per_S * Ast_Adj
        ' Rounding to 10 decimals limits the digits written into the record.
        Area_In_Per_S = Math.Round(Area_In_Per_S, 10)

        Dim Nob As Double
        Nob = 1 'Adjust stiffness for slope of support out of plane
        ' With out-of-plane slope enabled, stiffness, prestress and yield displacement are all
        ' scaled by cos(AnglePlane). For example, 60 degrees halves them.
        If OptConsiderOutOfPlaneB Then
            Nob = Math.Cos(SP.AnglePlane * Math.PI / 180)
            Area_In_Per_S = Area_In_Per_S * Nob
            ALeqEntry = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            StressLimitEntry = "cos(" & GREEK_BETA & ") "
            Pres = Pres * Nob
            de = de * Nob
        End If

        Dim Kadj As Double ' The value as a percentage
        Kadj = SP.StiffAdjustPercent / 100
        If SP.AdjustStiffness = False Then Kadj = 1
        Area_In_Per_S = Area_In_Per_S * Kadj

        ' The explanation text is only produced when OptionIgnoreParatieCommentsB is off.
        ' Otherwise CalcString1 keeps whatever was written above.
        If Not OptionIgnoreParatieCommentsB Then
            CalcString1 = tempSpace1 & "*Soil reinforcement support at elevation " & SP.Z & " for wall " & wname & " modeled as a wire (with or without yielding limits), using  " & TiebackSteelNotImpliedEntry & vbCrLf

            CalcString1 = CalcString1 & tempSpace1 & "*Convert section to Wire: Stiffness " & StressLimitEntry & "a/L= (Stiffness adjust x " & ALeqEntry & "Area/ConvA) /  [Spacing x (Free Length + Fixed Length x Stiffness Length Ratio / 100] =>" & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & StressLimitEntry & "a/L= (" & Math.Round(Kadj, 3) & " x " & ALeqEntry & Math.Round(Ast, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2" & ") /[" & SP.S & " " & MyI.UnitL & " x (" & SP.Lfree & " " & MyI.UnitL & " + " & SP.Rfix & " x " & SP.Lfix & " " & MyI.UnitL & "/100] = " & Area_In_Per_S & vbCrLf
            If de <> 0 Then
                CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity, Stage " & iStage & "=  min(Geotech Capacity, Structural Capacity) / Spacing = min(" & Math.Round(SP.PultGEO(iStage), 3) & "," & Math.Round(SP.PultSTR(iStage), 3) & ")/ " & SP.S & " = " & Math.Round(de, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
            Else
                CalcString1 = CalcString1 & tempSpace1 & "*No yield limits specified for wire support" & vbCrLf
            End If
        End If
        ' The fields are name, wall, elevation, material, stiffness, prestress, the caller's
        ' angle, a literal 0, the yield value de and the optional slave flag.
        Return tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & Area_In_Per_S & " " & Pres & " " & myAngle & " 0 " & de & sType & vbCrLf & vbCrLf
    End Function

    ''' <summary>
    ''' Return a line with the GEN CELA record for an elastic spring support
    ''' </summary>
    Public Function PAR_GEN_CELA_fromSpring(ByVal ename As String, ByVal wname As String, ByRef SP As MOD_Supports.Support, ByRef MyI As MODprojectInfo.ProjectInformation) As String
        Dim bb As String
        bb = ""

        ' The translational stiffness is divided by spacing and the length conversion, and the
        ' rotational stiffness is divided by spacing only. For example, kT 100, S 2 and ConvDX 1
        ' give kt 50.
        Dim kt As Double = SP.kT / (SP.S * MyI.ConvDX)
        Dim KROT As Double = SP.kROT / SP.S
        Dim No As Double
        Dim nov As Double

        ' No is the out-of-plane cosine and nov is the cosine of the angle from horizontal. An
        ' angle of 30 degrees gives nov ≈ 0.866.
        No = Math.Cos(SP.AnglePlane * Math.PI / 180)
        nov = Math.Cos(SP.Angle * Math.PI / 180)

        ' A direction cosine is zeroed when its stiffness is zero. If both stiffnesses are zero,
        ' nov is restored so the record still carries the inclination.
        If KROT = 0 Then No = 0
        If kt = 0 Then nov = 0
        If kt = 0 And KROT = 0 Then nov = Math.Cos(SP.Angle * Math.PI / 180)

        Dim K1 As Double = kt
        ' This condition holds for every value of nov, so K1 is kt times |nov|. With kt 50 and nov
        ' 0.866, K1 ≈ 43.3.
        If (nov <> 0) Or Math.Round(Math.Abs(nov), 3) < 1 Then K1 = kt * Math.Abs(nov)

        bb = "*Elastic spring:  name  wall z ktranslation krotation  cos1(angle out of plane) cos2(angle from horizontal)" & vbCrLf
        bb = bb & "* Kt.hor = " & SP.kT & " |cos(angle)|" & MyI.UnitF & "/" & MyI.UnitD & "/spacing = " & SP.kT & "* " & Math.Round(Math.Abs(nov), 3) & "/" & SP.S & " " & MyI.UnitL & "= " & Math.Round(K1, 5) & " " & MyI.UnitF & "/" & MyI.UnitL & "^2" & vbCrLf

        Dim sType As String = ""
        If (SP.IsSlave) Then
            sType = " slave"
        End If

        ' The record carries K1 (the horizontal component), the rotational stiffness, both cosines
        ' and the optional slave flag.
        bb = bb & "CELA " & ename & " " & wname & " " & SP.Z & " " & K1 & " " & KROT & " " & No & " " & nov & sType & vbCrLf

        Return bb
    End Function
    ''' <summary>
    ''' Builds a CELA record whose translational stiffness comes from the wale support referenced by
    ''' SP.Index, with no rotational stiffness.
    ''' </summary>
    Public Function PAR_GEN_CELA_fromWaleSupport(ByVal ename As String,
                                                 ByVal wname As String,
                                                 ByRef SP As MOD_Supports.Support,
                                                 ByRef MyI As MODprojectInfo.ProjectInformation,
                                                 ByRef WS As List(Of MOD_WaleBeams.WaleSupport),
                                                 ByRef WLS As List(Of MOD_Wales.WaleSection),
                                                 ByRef DS As MOD_DesignSection.DesignSection,
                                                 ByRef P3 As MOD_3D_Project.Project3D_Deep) As String
        Dim bb As String = ""

        Dim Kt As Double
        Dim KROT As Double
        Dim No As Double
        Dim nov As Double
        Dim Ws_remarks As String
        Dim I As Integer
        Dim iInitialStage As Integer 'The first stage where the wale support is active

        ' Finds the first stage where the support is active. If none is active, iInitialStage
        ' stays 0.
        For I = 0 To SP.IsActive.GetUpperBound(0)
            If SP.IsActive(I) Then
                iInitialStage = I
                Exit For
            End If
        Next

        ' For wale types 1 and 2 with automatic radius or a non-positive radius, a radius is
        ' computed for the first active stage. It is written back onto the list entry, so later
        ' calls reuse it.
        If (WS(SP.Index).Type = 1 Or WS(SP.Index).Type = 2) AndAlso (WS(SP.Index).RadiusType = 0 Or WS(SP.Index).R <= 0) Then
            WS(SP.Index).R = WS(SP.Index).DetermineAutoEffectiveRadiusCircularWaler(DS, iInitialStage, SP)
        End If
        ' The equivalent lateral stiffness routine also fills Ws_remarks, which is copied into the
        ' explanation text below.
        Kt = WS(SP.Index).ReturnEquivalentLateralSpringStiffness(MyI, WLS, P3.HydraulicWalers, Ws_remarks, P3)

        ' Rotation is never modelled for wale supports, so No is always 0 and nov is zero only
        ' when Kt is zero and nonzero rotation would otherwise be present.
        KROT = 0
        No = 0
        nov = Math.Cos(SP.Angle * Math.PI / 180)

        If KROT = 0 Then No = 0
        If Kt = 0 Then nov = 0
        If Kt = 0 And KROT = 0 Then nov = Math.Cos(SP.Angle * Math.PI / 180)

        bb = "*Elastic spring for wale support:  name  wall z ktranslation krotation  cos1(angle out of plane) cos2(angle from horizontal)" & vbCrLf
        bb = bb & Ws_remarks
        bb = bb & "*  Kt= " & Math.Round(Kt, 5) & " " & MyI.UnitF & "/" & MyI.UnitL & "^2" & vbCrLf

        Dim sType As String = ""
        If (SP.IsSlave) Then
            sType = " slave"
        End If

        ' Same CELA field layout as the spring routine, but Kt is written without cosine scaling.
        bb = bb & "CELA " & ename & " " & wname & " " & SP.Z & " " & Kt & " " & KROT & " " & No & " " & nov & sType & vbCrLf

        Return bb
    End Function

    ''' <summary>
    ''' Return a line with the GEN WIRE record for a tieback support
    ''' </summary>
    Public Function PAR_GEN_WIRE_FromTieback(ByVal ename As String, ByVal wname As String, ByRef SP As MOD_Supports.Support,
                                             ByRef TB As MOD_Tiebacks.Tieback, ByRef mat As String, ByVal MyN As Integer, ByVal myAngle As Double, ByVal MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CalcString1 As String,
                                                       ByRef tempSpace1 As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef OptUseCNmethod As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As String
        Dim AA As String = ""
        Dim Ast As Double ' The area adjusted for spacing and tie-angle effects
        ' The prestress is taken at stage MyN, divided by spacing and rounded to 4 decimals. It is
        ' zeroed below if the stage is not prestressed.
        Dim Pres As Double = Math.Round(SP.Prestress(MyN) / SP.S, 4) 'Tieback force adjusted for spacing effects
        Dim de As Double = 0 'Displacement 
        Dim temp1 As Double
        Dim I As Integer
        Dim iStage As Integer ' The stage with the governing ultimate capacity
        Dim ConvA As Double = 144
        If MyU = 2 Then ConvA = 10000
        If MyU >= 2 Then ConvA = 1 / MyI.ConvDX ^ 2
        If SP.IsPrestressed(MyN) = False Then Pres = 0 ' Prestress off

        Ast = TB.Afree / ConvA 'The area in square feet if ConvA=144
        Ast = Ast * (1 / SP.S) 'Area adjusted per length of spacing
        Ast = Ast * (1 / (SP.Lfree + 0.5 * SP.Lfix)) 'Only adjust for half of fixed length

        ' The CN method supplies its own stiffness, which is then divided by spacing. Otherwise
        ' the stiffness is Afree / (S x (Lfree + Rfix% x Lfix) x ConvA). The values computed just
        ' above are replaced in both branches.
        If OptUseCNmethod Then
            Ast = TiebackStiffnessCNmethod(TB, MyI, SP, True, P3)
            Ast = Ast * (1 / SP.S)  'dividing by length of spacing
        Else
            Ast = TB.Afree / (SP.S * (SP.Lfree + SP.Rfix * SP.Lfix / 100) * ConvA)
            Ast = Math.Round(Ast, 10)
        End If
        Ast = Math.Round(Ast, 10)

        ' Only non-wire tiebacks get a yield limit. The loop stops at the first active stage whose
        ' capacity is below the sentinel, so de uses that stage's Pult. For example, stage 1
        ' active with Pult 60 and S 2 gives de 30 and iStage 1.
        If TB.UseWire = False Then
            temp1 = 100000000000.0
            For I = 0 To SP.IsActive.GetUpperBound(0)
                If (SP.IsActive(I) = True) Then
                    If (SP.Pult(I) < temp1) Then
                        temp1 = Math.Min(temp1, SP.Pult(I))
                        iStage = I
                        Exit For
                    End If
                End If
            Next I
            ' If no stage is active the sentinel remains, and de stays 0, which the text reports
            ' as no yield limit.
            If temp1 <> 100000000000.0 Then de = Math.Round(temp1 / SP.S, 4)
        End If

        Dim Nob As Double ' The angle adjustment for out of plane slope
        Dim ALeqEntry As String
        Dim StressLimitEntry As String

        Nob = 1
        ' Stiffness, prestress and yield force are scaled by cos(AnglePlane) when out-of-plane
        ' slope is considered.
        If OptConsiderOutOfPlaneB Then
            Nob = Math.Cos(SP.AnglePlane * Math.PI / 180)
            Ast = Ast * Nob
            ALeqEntry = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            StressLimitEntry = "cos(" & GREEK_BETA & ") "
            Pres = Pres * Nob
            de = de * Nob
        End If

        Dim Kadj As Double ' The value as a percentage
        Kadj = SP.StiffAdjustPercent / 100
        If SP.AdjustStiffness = False Then Kadj = 1
        Ast = Ast * Kadj

        If Not OptionIgnoreParatieCommentsB Then
            CalcString1 = tempSpace1 & "*Tieback support at elevation " & SP.Z & " for wall " & wname & " modeled as a wire (with or without yielding limits), using section: " & TB.Name & vbCrLf

            CalcString1 = CalcString1 & tempSpace1 & "*Convert Tieback to Wire: Stiffness " & StressLimitEntry & "a/L= (Stiffness adjust x " & ALeqEntry & "Area/ConvA) /  [Spacing x (Free Length + Fixed Length x Stiffness Length Ratio / 100] =>" & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & StressLimitEntry & "a/L= (" & Math.Round(Kadj, 3) & " x " & ALeqEntry & Math.Round(TB.Afree, 4) & MyI.UnitA & "/" & ConvA & MyI.UnitA & " /" & MyI.UnitL & "2" & ") /[" & SP.S & " " & MyI.UnitL & " x (" & SP.Lfree & " " & MyI.UnitL & " + " & SP.Rfix & " x " & SP.Lfix & " " & MyI.UnitL & "/100] = " & Ast & vbCrLf
            If de <> 0 Then
                CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity, Stage " & iStage & "=  min(Geotech Capacity, Structural Capacity) / Spacing = min(" & Math.Round(SP.PultGEO(iStage), 3) & "," & Math.Round(SP.PultSTR(iStage), 3) & ")/ " & SP.S & " = " & Math.Round(de, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
            Else
                CalcString1 = CalcString1 & tempSpace1 & "*No yield limits specified for wire support" & vbCrLf
            End If
        End If

        Dim sType As String = ""
        If (SP.IsSlave) Then
            sType = " slave"
        End If

        ' A tieback tied to a heel block with no end wall uses the stiffness returned by the
        ' heel-block adjustment. That routine can also add to CalcString1.
        If (SP.IsConnectedToHeelBlock And SP.WallIndexEnd < 0 And SP.HeelBlockConnectionIndex >= 0) Then
            Dim AdjL As Double = 0
            AdjL = RakersAdjustAbyL_ForHeelblocksTiebacks(SP, DS.HeelBlocks(SP.HeelBlockConnectionIndex), Ast, DS, CalcString1, tempSpace1, P3)
            AA = tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & AdjL & " " & Pres & " " & myAngle & " 0 " & de & sType & vbCrLf & vbCrLf
        Else
            AA = tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & Ast & " " & Pres & " " & myAngle & " 0 " & de & sType & vbCrLf & vbCrLf
        End If

        Return AA
    End Function

    ''' <summary>
    ''' Returns a BEAM record spanning Z1 to Z2, with the thickness rounded to 6 decimals.
    ''' </summary>
    Public Function PAR_GEN_BEAM(ByRef ename As String, ByRef wname As String, ByVal Z1 As Double, ByVal Z2 As Double, ByVal mat As String, ByVal th As Double,
                                 ByVal erc1 As String, ByVal erc2 As String, ByVal IsSlaveB As Boolean) As String

        ' When not a slave, sType stays Nothing, which concatenates as an empty string.
        Dim sType As String

        If (IsSlaveB) Then
            sType = " slave"
        End If

        Return "BEAM " & ename & " " & wname & " " & Z1 & " " & Z2 & " " & mat & " " & Math.Round(th, 6) & " " & erc1 & " " & erc2 & sType & vbCrLf
    End Function

    ''' <summary>
    ''' Returns the wall thickness for the analysis, either from the equivalent moment of inertia or
    ''' from an axisymmetric configuration.
    ''' </summary>
    Public Function PAR_GEN_WALL_TH(ByRef MyW As MOD_Walls.Wall, ByRef Emat As Double, ByVal MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation,
                                    ByRef CalcString1 As String, ByVal tempSpace1 As String, ByRef UseKingPiles As Boolean, ByVal ShapeType As Integer, ByRef Wi As MOD_WallResults.WallInstance,
                                    ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef IgnoreHoopAct As Boolean) As Double

        Dim Thick As Double ' Thickness input for Paratie
        Dim Ixeq As Double
        Dim TempString As String = ""
        Dim Cartesian As Boolean = True

        ' A circular axisymmetric wall (shape 2) is treated as Cartesian only when hoop action is
        ' ignored.
        Select Case ShapeType
            Case 2 ' Circular axisymmetric wall
                Cartesian = IgnoreHoopAct
        End Select

        If Cartesian Then
            Ixeq = PAR_GEN_WALL_I(MyW, MyU, Emat, MyI, TempString, tempSpace1, UseKingPiles, P3)
            ' Solves I = t³/12 per unit length for t. For example, Ixeq 0.0833 gives t ≈ 1.0.
            Thick = (12 * Ixeq) ^ (1 / 3)
            If Not OptionIgnoreParatieCommentsB Then
                CalcString1 = TempString
                CalcString1 = CalcString1 & tempSpace1 & "*Now calculate Equivalent Wall Thickness from Ixx/Length" & vbCrLf
                CalcString1 = CalcString1 & tempSpace1 & "* Wall thick= (12 x Ixx/L)^(1/3) = (12 x " & Math.Round(Ixeq, 5) & ")^(1/3) = " & Math.Round(Thick, 5) & " (" & MyI.UnitL & ")" & vbCrLf
            End If
        Else 'Determine a weighted average stiffness consistent with the total hoop stiffness
            Dim TempS As String
            ' In this branch CalcString1 is appended to rather than restarted as in the Cartesian
            ' branch.
            Thick = ReturnEffectiveWallAxisymThick(MyW, Emat, True, Wi.L, TempS, Wi, P3.GeneralInfo)
            If Not OptionIgnoreParatieCommentsB Then
                CalcString1 = CalcString1 & tempSpace1 & "* Wall thickness set from axisymmetric wall configuration with tolerance limits" & vbCrLf
                CalcString1 = CalcString1 & TempS
            End If
        End If

        Return Thick
    End Function

    ''' <summary>
    ''' Returns material cards named from MyN, such as "mate 3_WCONC ...". A user-beam card is added
    ''' only for wall type 6.
    ''' </summary>
    Public Function PAR_ADD_WALLMAT(ByRef MyW As MOD_Walls.Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As String
        Dim AA As String = ""
        ' Create name and prepare to make material cards
        Dim ConvA As Double = 1000
        ' The modulus factor depends on MyU: the default applies below 1, 144 applies for 1, and 2
        ' or above uses the project's modulus conversions.
        If MyU = 1 Then ConvA = 144
        If MyU >= 2 Then ConvA = MyI.ConvE * MyI.ConvEL

        ' Concrete and steel moduli are each multiplied by the same factor.
        AA = "mate " & MyN & "_WCONC " & MyW.Econc * ConvA & vbCrLf
        AA = AA & "mate " & MyN & "_WSTEEL " & MyW.Esteel * ConvA & vbCrLf

        If MyW.WallType = 6 Then AA = AA & "mate " & MyN & "_WUSER " & MyW.UserBeams(0).E * ConvA & vbCrLf
        Return AA
    End Function

    ''' <summary>
    ''' Emits a stage command for the base wall only at stage 0 or when its active state changes
    ''' from the previous stage. ST must hold entries up to MyN.
    ''' </summary>
    Public Function AddParatieWallBeam(ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyName As String, ByRef MyN As Integer, ByRef tempSpace As String) As String
        Dim AA As String = ""
        ' At the first stage the wall is added only if it starts active. An inactive start emits
        ' nothing.
        If MyN = 0 Then
            If ST(MyN).BaseWallIsActive Then AA = tempSpace & "ADD " & MyName & vbCrLf 'The wall is active in the first stage
        Else 'MyN>0
            ' For an active pattern of F, T, T, F, stage 1 gives ADD, stage 2 gives nothing and
            ' stage 3 gives REMOVE.
            If ST(MyN).BaseWallIsActive <> ST(MyN - 1).BaseWallIsActive Then
                If ST(MyN).BaseWallIsActive Then
                    AA = tempSpace & "ADD " & MyName & vbCrLf
                Else
                    AA = tempSpace & "REMOVE " & MyName & vbCrLf
                End If
            End If
        End If

        ' Returns vbNullString rather than an empty string when no command is needed.
        If AA <> "" Then Return AA Else Return vbNullString
    End Function

#End Region

End Module
