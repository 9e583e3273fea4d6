' Builds single-line elastoplastic spring commands (ELPL, or WIRE when OptGenWire is set) for
' rakers and generic springs, and writes a calculation log as it goes. The raker builders derive a
' stiffness a/L from area, spacing and free length. They scale it by the out-of-plane cosine and
' the stiffness percentage, then set compression, tension and prestress values per unit spacing.
' When a raker or tieback sits on a heel block, a heel-block adjuster replaces a/L. It combines
' the member's E·a/L with a passive wedge stiffness shared among the members on that block, as
' 1/(1/k1+1/k2). The raker builders overwrite CalcString1 first and the adjusters then append to
' it, so the adjuster must be called after the header lines are written.
Partial Module MOD_NL

    ''' <summary>
    ''' Returns the element line for a hydraulic raker. MyN selects the stage entry of Pult,
    ''' Prestress and IsPrestressed. CalcString1 is reassigned at the start of the log, so any text
    ''' the caller left in it is replaced.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromRakerHYD(ByVal ename As String, wname As String, ByRef SP As Support, ByRef SB As HydraulicStrut, ByRef mat As String, MyN As Integer, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef DS As DesignSection, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef OptGenWire As Boolean, ByRef P3 As Project3D_Deep) As String
        Dim ElementsELPL As String = ""
        Dim aByl As Double
        ' Area divisor used when MyU is below 2. For MyU of 2 or more it is replaced below.
        Dim conv_L2 As Double = 144
        ' Compression capacity per unit of spacing, negative by the sign convention in the log.
        ' For example, Pult 200 at spacing 10 gives -20.
        Dim div_axial As Double = Math.Round(-SP.Pult(MyN) / SP.S, 5)
        Dim div_moment1 As Double = 0
        Dim div_moment As Double = Math.Round(SP.Prestress(MyN) / SP.S, 4)
        ' ptotal only feeds the log line. It is zeroed together with div_moment when the stage is
        ' not prestressed.
        Dim ptotal As Double = SP.Prestress(MyN)
        Dim AdjustStiff As Double
        If SP.IsPrestressed(MyN) = False Then
            div_moment = 0
            ptotal = 0
        End If
        If MyU = 2 Then
            conv_L2 = 10000
        End If
        ' For any MyU of 2 or more, the divisor becomes 1/ConvDX², so dividing by it multiplies
        ' the area by ConvDX².
        If MyU >= 2 Then
            conv_L2 = 1 / MyI.ConvDX ^ 2
        End If
        Dim Aequi1 As Double = SB.ReturnEquivalenArea(SP.Lfree, P3.Steel(0).E)    ' In Hydraulic struts, A1 main is in L2. 
        ' a/L = (A / conv_L2) / (S × Lfree), rounded to 10 places. For example, A 20, conv_L2 144,
        ' S 10 and Lfree 25 give 20/144/10/25 ≈ 0.000555556.
        aByl = Aequi1 / conv_L2
        aByl = aByl * (1 / SP.S)
        aByl *= (1 / SP.Lfree)
        aByl = Math.Round(aByl, 10)
        ' The percentage becomes a factor, so 80 gives 0.8. When adjustment is off, the factor is
        ' 1 and the stiffness is unchanged.
        AdjustStiff = SP.StiffAdjustPercent / 100
        If SP.AdjustStiffness = False Then AdjustStiff = 1

        Dim Ca As Double = 1
        Dim stra, strCa As String
        ' Ca is the cosine of AnglePlane in degrees, so 60° halves the stiffness and the
        ' prestress. The capacities get the same factor further down. stra and strCa are only
        ' assigned here; otherwise they are Nothing and concatenate as empty text in the log.
        If (OptConsiderOutOfPlaneB = True) Then
            Ca = Math.Cos((SP.AnglePlane * Math.PI) / 180)
            aByl = aByl * Ca
            stra = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            strCa = "cos(" & GREEK_BETA & ") "
            div_moment = div_moment * Ca
        End If
        aByl = aByl * AdjustStiff

        CalcString1 = tempSpace1 & "*Raker support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbCrLf
        ' Both branches differ only in log text. aByl is already final here and is the same in
        ' either case.
        If SB.MainStrutSection.IsDoubleMember = False Then
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Raker to Elastoplastic Spring: Stiffness a/L= (Area/ConvA) /  [Spacing x Free Length ] =>" & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & Math.Round(AdjustStiff, 3) & " x " & strCa & " a/L= (" & stra &
                Math.Round(Aequi1, 4) & MyI.UnitA & "/" & conv_L2 & MyI.UnitA & " /" & MyI.UnitL & "2) /" &
                "[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & aByl & vbCrLf
        Else
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Raker to Elastoplastic Spring with double member: Stiffness a/L= (2 x Area/ConvA) /  [Spacing x Free Length ] =>" & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & Math.Round(AdjustStiff, 3) & " x " & strCa & "2a/L=  (" & stra &
                Math.Round(Aequi1, 4) & MyI.UnitA & "/" & conv_L2 & MyI.UnitA & " /" & MyI.UnitL & "2) /" &
                "[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & aByl & vbCrLf
        End If

        ' Logs div_axial before the elastic override and the cosine scaling below, so the printed
        ' capacity can differ from the value written to the element line.
        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity (negative compression, + tension) =   Ultimate Capacity / Spacing = -" & Math.Round(SP.Pult(MyN), 3) & "/ " & SP.S & " = " & Math.Round(div_axial, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Raker " & strCa & " Prestress/Spacing = " & stra & Math.Round(ptotal, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & div_moment & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        div_moment1 = -div_axial
        ' div_moment1 is the tension limit field. It stays at 0.1 unless tension is allowed.
        div_moment1 = 0.1
        ' Elastic modeling replaces the compression limit with -10,000,000 regardless of Pult.
        If SB.MainStrutSection.ModelAsElastic = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Raker modeled as elastic, set very high capacity limits: " & vbCrLf
            div_axial = -10000000
        End If
        ' Must follow the elastic override: the tension limit mirrors the current compression
        ' value. For example, -20 becomes 20, or 10,000,000 when elastic.
        If SP.AllowTension = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Raker tension permitted by user: equal and negative to compression capacity: " & vbCrLf
            div_moment1 = -div_axial
        End If

        ' Elastic rakers keep their fixed large limits unscaled. Otherwise both limits get the
        ' same cosine factor as the stiffness.
        If (OptConsiderOutOfPlaneB = True) And (SB.MainStrutSection.ModelAsElastic = False) Then
            div_moment1 = div_moment1 * Ca
            div_axial = div_axial * Ca
        End If
        Dim slave As String = ""
        If SP.IsSlave Then slave = " slave"
        Dim strGap As Double = 0
        If OptGenWire Then
            ' The adjuster appends its steps to CalcString1 and picks the heel block by
            ' HeelBlockConnectionIndex.
            If SP.IsConnectedToHeelBlock = True Then
                ' WIRE lines order the fields as stiffness, prestress, angle, compression,
                ' tension. ELPL lines put the angle last. In this branch the stiffness field holds
                ' strGap, the heel-block-adjusted a/L.
                strGap = RakersAdjustAbyL_ForHeelblocks(SP, DS.HeelBlocks(SP.HeelBlockConnectionIndex), aByl, DS, CalcString1, tempSpace1, P3)
                ElementsELPL = tempSpace1 & "WIRE" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & strGap & " " & div_moment & " " &
                    SP.Angle & " " & div_axial & " " & div_moment1 & slave & vbCrLf & vbCrLf
            Else
                ElementsELPL = tempSpace1 & "WIRE" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & aByl & " " & div_moment & " " &
                    SP.Angle & " " & div_axial & " " & div_moment1 & slave & vbCrLf & vbCrLf
            End If
        Else
            ' ELPL field order is stiffness, prestress, compression limit, tension limit, angle.
            ' Each line ends with a blank line.
            If SP.IsConnectedToHeelBlock = True Then
                strGap = RakersAdjustAbyL_ForHeelblocks(SP, DS.HeelBlocks(SP.HeelBlockConnectionIndex), aByl, DS, CalcString1, tempSpace1, P3)
                ElementsELPL = tempSpace1 & "ELPL" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & strGap & " " & div_moment & " " & div_axial & " " &
                    div_moment1 & " " & SP.Angle & slave & vbCrLf & vbCrLf
            Else
                ElementsELPL = tempSpace1 & "ELPL" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & aByl & " " & div_moment & " " & div_axial & " " &
                    div_moment1 & " " & SP.Angle & slave & vbCrLf & vbCrLf
            End If
        End If

        Return ElementsELPL
    End Function

    ''' <summary>
    ''' Same flow as the hydraulic version, with three differences. The area is SB.A directly. There
    ''' is no double-member branch. The limits are always the elastic ones.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromRakerTimber(ByVal ename As String, wname As String, ByRef SP As Support, ByRef SB As TimberSection, ByRef mat As String, MyN As Integer, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef DS As DesignSection, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef OptGenWire As Boolean, ByRef P3 As Project3D_Deep) As String
        Dim ElementsELPL As String = ""
        Dim aByl As Double
        ' Same divisor rule as the hydraulic builder: 144 unless MyU is 2 or more, in which case
        ' it is 1/ConvDX².
        Dim conv_L2 As Double = 144
        Dim div_axial As Double = Math.Round(-SP.Pult(MyN) / SP.S, 5)
        Dim div_moment1 As Double = 0
        Dim div_moment As Double = Math.Round(SP.Prestress(MyN) / SP.S, 4)
        Dim ptotal As Double = SP.Prestress(MyN)
        ' Here AdjustStiff is resolved before the prestress check. The order does not matter since
        ' neither depends on the other.
        Dim AdjustStiff As Double = SP.StiffAdjustPercent / 100
        If SP.AdjustStiffness = False Then AdjustStiff = 1
        If SP.IsPrestressed(MyN) = False Then
            div_moment = 0
            ptotal = 0
        End If
        If MyU = 2 Then
            conv_L2 = 10000
        End If
        If MyU >= 2 Then
            conv_L2 = 1 / MyI.ConvDX ^ 2
        End If
        aByl = SB.A / conv_L2
        aByl = aByl * (1 / SP.S)
        aByl *= (1 / SP.Lfree)
        aByl = Math.Round(aByl, 10)
        Dim Ca As Double = 1
        Dim stra, strCa As String
        If (OptConsiderOutOfPlaneB = True) Then
            Ca = Math.Cos((SP.AnglePlane * Math.PI) / 180)
            aByl = aByl * Ca
            stra = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            strCa = "cos(" & GREEK_BETA & ") "
            div_moment = div_moment * Ca
        End If
        aByl = aByl * AdjustStiff
        CalcString1 = tempSpace1 & "*Raker support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Convert Raker to Elastoplastic Spring: Stiffness a/L= (Area/ConvA) /  [Spacing x Free Length ] =>" & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & Math.Round(AdjustStiff, 3) & " x " & strCa & "a/L= (" & stra &
            Math.Round(SB.A, 4) & MyI.UnitA & "/" & conv_L2 & MyI.UnitA & " /" & MyI.UnitL & "2) /" &
            "[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & aByl & vbCrLf

        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity (negative compression, + tension) =   Ultimate Capacity / Spacing = -" & Math.Round(SP.Pult(MyN), 3) & "/ " & SP.S & " = " & Math.Round(div_axial, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        CalcString1 = CalcString1 & tempSpace1 & "*Raker " & strCa & "Prestress/Spacing = " & stra & Math.Round(ptotal, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & div_moment & " " & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
        ' Unlike the hydraulic builder, the limits here never depend on Pult or the cosine.
        ' Compression is always -10,000,000. Tension is 0.1, or 10,000,000 when tension is
        ' allowed.
        div_moment1 = div_axial
        div_moment1 = 0.1
        CalcString1 = CalcString1 & tempSpace1 & "* Raker modeled as elastic, set very high capacity limits: " & vbCrLf
        div_axial = -10000000
        If SP.AllowTension = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Raker tension permitted by user: equal and negative to compression capacity: " & vbCrLf
            div_moment1 = -div_axial
        End If
        Dim slave As String = ""
        If SP.IsSlave Then slave = " slave"
        Dim strGap As Double = 0
        If OptGenWire Then
            If SP.IsConnectedToHeelBlock = True Then
                strGap = RakersAdjustAbyL_ForHeelblocks(SP, DS.HeelBlocks(SP.HeelBlockConnectionIndex), aByl, DS, CalcString1, tempSpace1, P3)
                ElementsELPL = tempSpace1 & "WIRE" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & strGap & " " & div_moment & " " &
                    SP.Angle & " " & div_axial & " " & div_moment1 & slave & vbCrLf & vbCrLf
            Else
                ElementsELPL = tempSpace1 & "WIRE" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & aByl & " " & div_moment & " " &
                    SP.Angle & " " & div_axial & " " & div_moment1 & slave & vbCrLf & vbCrLf
            End If
        Else

            If SP.IsConnectedToHeelBlock = True Then
                strGap = RakersAdjustAbyL_ForHeelblocks(SP, DS.HeelBlocks(SP.HeelBlockConnectionIndex), aByl, DS, CalcString1, tempSpace1, P3)
                ElementsELPL = tempSpace1 & "ELPL" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & strGap & " " & div_moment & " " & div_axial & " " &
                    div_moment1 & " " & SP.Angle & slave & vbCrLf & vbCrLf
            Else
                ElementsELPL = tempSpace1 & "ELPL" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & aByl & " " & div_moment & " " & div_axial & " " &
                    div_moment1 & " " & SP.Angle & slave & vbCrLf & vbCrLf
            End If
        End If

        Return ElementsELPL
    End Function

    ''' <summary>
    ''' Returns a reduced a/L for a raker on a heel block. It appends each step to CalcString1 and
    ''' leaves the aByL argument untouched.
    ''' </summary>
    Public Function RakersAdjustAbyL_ForHeelblocks(ByRef SP As Support, ByRef H As HeelBlock, ByRef aByL As Double, ByRef DS As DesignSection, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef P3 As Project3D_Deep) As Double
        CalcString1 = CalcString1 & tempSpace1 & "* Adjust raker stifness for soil stiffness on heelblock (rough passive wedge approximation)" & vbCrLf
        Dim Code As New General_SoilCode
        Reset_SoilCode(Code)
        Dim SID As Integer
        ' SID ends at the last stage index where the raker is active. If no stage is active it
        ' stays 0.
        For i As Integer = 0 To SP.IsActive.GetUpperBound(0)
            If SP.IsActive(i) Then SID = i
        Next
        'Choose stage where this raker is active, and use average Eur of soils around. 
        CalcString1 = CalcString1 & tempSpace1 & "* Calculations taken on last stage where raker support is active: " & DS.Staging(0).S(SID).Name & vbCrLf

        'Raker steel
        Dim SteelEA As Double = P3.Steel(P3.Struts(SP.Index).SteelMatIndex).E * DS.ProjectInfo.ConvEA * DS.ProjectInfo.ConvDX ^ 2 * DS.ProjectInfo.ConvE
        Dim k1 As Double = SteelEA * aByL

        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent spring stiffness for raker steel k1= E x a/L= " & Math.Round(k1, 5) & vbCrLf
        'Passive wedge in soil
        Dim k2 As Double = H.EquivalentPassiveSoilStiffness(SID, DS, P3.Borings(DS.BoringIndex), P3.Soils, Code, DS.UseCustomLineMode, P3)
        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent estimated spring stiffness from passive heelblock wedge from average Eur kH= " & Math.Round(k2, 5) & vbCrLf
        'Have heelblock stiffness divided among all active rakers. 
        Dim cntRakers As Integer
        ' Counts rakers active at SID on the same heel block. SP is included whenever it is a
        ' raker active at SID.
        For i As Integer = 0 To DS.Supports.Count - 1
            If DS.Supports(i).IsActive(SID) = True And DS.Supports(i).Type = MOD_StructureTypes.General_Support_Type.Raker = True Then
                If DS.Supports(i).IsConnectedToHeelBlock = True Then
                    If DS.Supports(i).HeelBlockConnectionIndex = SP.HeelBlockConnectionIndex Then
                        cntRakers += 1
                    End If
                End If
            End If
        Next
        ' The block's stiffness is split evenly. For example, kH 600 shared by 3 rakers gives 200
        ' each. A count of 0 makes the Double division infinite.
        k2 = k2 * (1 / cntRakers)
        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent spring stiffness for heelblock divided by " & cntRakers & " rakers kH= " & Math.Round(k2, 5) & vbCrLf
        'Combine the 2 parrarel springs to get 1 equivalent spring. 
        Dim Knew As Double = 1 / ((1 / k1) + (1 / k2))
        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent new spring stiffness for parralel springs knew= 1/(1/k1 + 1/kH) = " & Math.Round(Knew, 5) & vbCrLf
        'Convert to new A/L.
        Dim newaByL As Double = Knew / SteelEA
        CalcString1 = CalcString1 & tempSpace1 & "* A/L new with heelblocks  A/L new= kNew/E = " & Math.Round(newaByL, 10) & vbCrLf
        Return Math.Round(newaByL, 10)
    End Function

    ''' <summary>
    ''' Tieback counterpart of the raker adjuster. E comes from the rebar material of
    ''' Tiebacks(SP.Index).
    ''' </summary>
    Public Function RakersAdjustAbyL_ForHeelblocksTiebacks(ByRef SP As Support, ByRef H As HeelBlock, ByRef aByL As Double, ByRef DS As DesignSection, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef P3 As Project3D_Deep) As Double
        CalcString1 = CalcString1 & tempSpace1 & "* Adjust raker stifness for soil stiffness on heelblock (rough passive wedge approximation)" & vbCrLf
        Dim Code As New General_SoilCode
        Reset_SoilCode(Code)
        Dim SID As Integer
        For i As Integer = 0 To SP.IsActive.GetUpperBound(0)
            If SP.IsActive(i) Then SID = i
        Next
        'Choose stage where this raker is active, and use average Eur of soils around. 
        CalcString1 = CalcString1 & tempSpace1 & "* Calculations taken on last stage where tieback support is active: " & DS.Staging(0).S(SID).Name & vbCrLf

        'Raker steel
        Dim SteelEA As Double = P3.RebarSteel(P3.Tiebacks(SP.Index).RebarMatIndex).E * DS.ProjectInfo.ConvEA * DS.ProjectInfo.ConvDX ^ 2 * DS.ProjectInfo.ConvE
        Dim k1 As Double = SteelEA * aByL

        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent spring stiffness for tieback steel k1= E x a/L= " & Math.Round(k1, 5) & vbCrLf
        'Passive wedge in soil
        Dim k2 As Double = H.EquivalentPassiveSoilStiffness(SID, DS, P3.Borings(DS.BoringIndex), P3.Soils, Code, DS.UseCustomLineMode, P3)
        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent estimated spring stiffness from passive heelblock wedge from average Eur kH= " & Math.Round(k2, 5) & vbCrLf
        'Have heelblock stiffness divided among all active tiebacks. 
        Dim cntRakers As Integer
        For i As Integer = 0 To DS.Supports.Count - 1
            ' Counts only tiebacks with WallIndexEnd below 0 that are active at SID and share this
            ' heel block.
            If DS.Supports(i).IsActive(SID) = True And DS.Supports(i).Type = MOD_StructureTypes.General_Support_Type.Tieback And DS.Supports(i).WallIndexEnd < 0 = True Then
                If DS.Supports(i).IsConnectedToHeelBlock = True Then
                    If DS.Supports(i).HeelBlockConnectionIndex = SP.HeelBlockConnectionIndex Then
                        cntRakers += 1
                    End If
                End If
            End If
        Next
        ' As in the raker version, each counted tieback takes an equal share of the block
        ' stiffness before the two stiffnesses are combined.
        k2 = k2 * (1 / cntRakers)
        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent spring stiffness for heelblock divided by " & cntRakers & " tiebacks kH= " & Math.Round(k2, 5) & vbCrLf
        'Combine the 2 parrarel springs to get 1 equivalent spring. 
        Dim Knew As Double = 1 / ((1 / k1) + (1 / k2))
        CalcString1 = CalcString1 & tempSpace1 & "* Equivalent new spring stiffness for parralel springs knew= 1/(1/k1 + 1/kH) = " & Math.Round(Knew, 5) & vbCrLf
        'Convert to new A/L.
        Dim newaByL As Double = Knew / SteelEA
        CalcString1 = CalcString1 & tempSpace1 & "* A/L new with heelblocks  A/L new= kNew/E = " & Math.Round(newaByL, 10) & vbCrLf
        Return Math.Round(newaByL, 10)
    End Function

    ''' <summary>
    ''' Returns the ELPL line for a generic spring. When stiffness is given as kT, the returned text
    ''' also holds a log line above the element line. mat is passed ByVal, so a name chosen from the
    ''' material arrays changes only this line.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromSPRING(ByVal ename As String, wname As String, ByRef SP As Support, mat As String, MyN As Integer, ByRef Estandard As Double, ByVal MyU As Integer,
                               ByRef MAT_C() As String, ByRef MAT_S() As String, ByRef MAT_R() As String, ByRef MAT_U() As String, ByRef tempSpace1 As String, ByRef MyI As ProjectInformation) As String
        Dim ElementsELPL As String = ""
        Dim aByl As Double
        Dim ConvDX As Double = 1
        ' The deflection limits take the place that capacities hold in raker lines.
        Dim defl_down As Double = SP.FSP_MIN
        Dim defl_up As Double = SP.FSP_MAX
        ' Prestress per unit spacing, not rounded here. Zeroed when the stage is not prestressed.
        Dim div_moment As Double = SP.Prestress(MyN) / SP.S
        If SP.IsPrestressed(MyN) = False Then
            div_moment = 0
        End If

        If SP.UseMaterialStiff = False Then
            ConvDX = MyI.ConvDX
            ' a/L = kT / ConvDX / (Estandard·ConvE·ConvEL) / S. For example, kT 1000, E 29000,
            ' unit factors 1 and S 10 give about 0.00344828.
            aByl = SP.kT / MyI.ConvDX / (Estandard * MyI.ConvE * MyI.ConvEL)
            aByl = aByl * (1 / SP.S)

            ElementsELPL = ElementsELPL & "*Spring stiffnes a/L = kT / (conversion factor x Estandard x Modulus Conversion x horizontal spacing) = " & SP.kT & " " & MyI.UnitF & "/" & MyI.UnitD & "/(" & ConvDX & " x " & Estandard & " x " & Math.Round(MyI.ConvE * MyI.ConvEL, 2) & " x " & SP.S & ")=" & aByl & vbCrLf
        Else
            ' Material stiffness picks the material name from the array matching MatType. A type
            ' outside the four cases keeps the passed mat.
            Select Case SP.MatType
                Case MaterialType.Steel
                    mat = MAT_S(SP.MatIndex)
                Case MaterialType.Concrete
                    mat = MAT_C(SP.MatIndex)
                Case MaterialType.Rebar
                    mat = MAT_R(SP.MatIndex)
                Case MaterialType.Userdef
                    mat = MAT_U(SP.MatIndex)
            End Select
            ' ELPL_stiff is used as given, with no division by spacing.
            aByl = SP.ELPL_stiff
        End If
        Dim slave As String = ""
        If SP.IsSlave Then slave = " slave"
        ' Field order is stiffness, prestress, lower deflection, upper deflection, angle. There is
        ' only one line break, unlike the raker lines.
        ElementsELPL = ElementsELPL & tempSpace1 & "ELPL" & " " & ename & " " & wname & " " & SP.Z & " " & mat & " " & aByl & " " & div_moment & " " & defl_down & " " & defl_up & " " & SP.Angle & slave & vbCrLf
        Return ElementsELPL

    End Function

End Module
