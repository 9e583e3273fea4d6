' Converts a wall support (a hydraulic strut, timber strut, slab or raker) into one elastoplastic
' spring command line. The line is ELPL or, where the caller passes the option, WIRE, and it is
' returned followed by a blank line. Each function reads the spacing, free length, stage-MyN
' ultimate load and prestress from SP, turns the member area into an axial stiffness a/L per
' spacing, and divides loads by spacing. Each also overwrites the ByRef CalcString1 with
' asterisk-prefixed lines, indented by tempSpace1, that show the same arithmetic with the
' project's unit labels. The four functions share the unit-divisor, stiffness-factor and prestress
' steps but set capacity and tension limits differently.
Imports HelixPile.MOD_NL_Spring

Partial Module MOD_NL


    ''' <summary>
    ''' Hydraulic strut: the area comes from SB.ReturnEquivalenArea, using the free length and the E
    ''' of the first steel entry in P3, rather than from a plain section area.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromHydStrut(ByVal ename As String, ByVal wname As String, ByRef SP As Support, ByRef SB As HydraulicStrut, ByRef mat As String,
                ByVal MyN As Integer, ByRef MyAngle As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, OptGenWire As Boolean, ByRef P3 As Project3D_Deep) As String
        Dim tempstr As String = ""
        Dim MyAL As Double
        Dim PARA As Double = 144.0#
        ' The load per unit spacing is negated so that compression is written as a negative limit;
        ' for example, Pult 100 with S 8 gives -12.5. With S of zero, Double division gives
        ' infinity or NaN rather than an exception.
        Dim MyPUlt = Math.Round(-SP.Pult(MyN) / SP.S, 5)
        Dim MyC = 0.0#
        ' MyPrest is the per-spacing value written to the command. MyPrest1 keeps the unscaled
        ' prestress for the calc text only. Both become 0 just below when stage MyN is not
        ' prestressed.
        Dim MyPrest = Math.Round(SP.Prestress(MyN) / SP.S, 4)
        Dim MyPrest1 = SP.Prestress(MyN)

        If SP.IsPrestressed(MyN) = False Then
            MyPrest = 0
            MyPrest1 = 0
        End If

        If MyU = 2 Then PARA = 10000.0#

        ' For MyU of 2 or more, PARA is taken from ConvDX and overrides any value set above; for
        ' example, ConvDX 0.01 gives 1/0.0001 = 10000. For MyU below 2 the starting 144 stays.
        If MyU >= 2 Then
            PARA = 1.0# / ((MyI.ConvDX) ^ 2)
        End If

        ' The percentage becomes a factor, so 80 gives 0.8. When AdjustStiffness is off, the
        ' factor is 1 whatever the percentage holds.
        Dim alpha = SP.StiffAdjustPercent / 100.0#
        If SP.AdjustStiffness = False Then alpha = 1.0#

        Dim eqA = SB.ReturnEquivalenArea(SP.Lfree, P3.Steel(0).E)
        ' Worked example: alpha 1, area 20, PARA 144, S 10 and Lfree 40 give 20/144 = 0.13889,
        ' then /10 = 0.013889, then /40 = 0.000347222. Rounding to 10 decimals keeps the command
        ' value and the calc-text value the same.
        MyAL = alpha * eqA / PARA
        MyAL *= 1 / SP.S
        MyAL *= 1 / SP.Lfree

        MyAL = Math.Round(MyAL, 10)

        CalcString1 = tempSpace1 & "*Strut support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbNewLine
        If SB.MainStrutSection.IsDoubleMember = False Then
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Elastoplastic Spring: Stiffness a/L= Effective length factor x (Area/ConvA) /  [Spacing x Free Length ] =>" & vbNewLine
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness a/L= " & alpha & "x (" & Math.Round(eqA, 4) & MyI.UnitA & "/" & PARA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & MyAL & vbNewLine
        Else
            ' Doubling happens after rounding, so the "2a/L" calc line and the command both carry
            ' the doubled stiffness.
            MyAL *= 2
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Elastoplastic Spring double member: Stiffness a/L= Effective length factor x (2 x Area/ConvA) /  [Spacing x Free Length ] =>" & vbNewLine
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness 2a/L= " & alpha & "x (" & Math.Round(eqA, 4) & MyI.UnitA & "/" & PARA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & MyAL & vbNewLine
        End If


        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity =   Ultimate Capacity / Spacing = " & Math.Round(SP.Pult(MyN), 3) & "/ " & SP.S & " = " & Math.Round(MyPUlt, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Strut Prestress/Spacing = " & Math.Round(MyPrest1, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & MyPrest & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine

        ' Without this, the tension limit stays 0. With it, the tension limit mirrors compression:
        ' -(-12.5) = 12.5.
        If SP.AllowTension = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Strut tension permitted by user: equal and negative to compression capacity: " & vbNewLine
            MyC = -MyPUlt
        End If
        ' This check comes after the tension step, so an elastic strut replaces both limits with
        ' the large values. When tension is not allowed, the tension limit stays 0.
        If SB.MainStrutSection.ModelAsElastic = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Strut modeled as elastic, set very high capacity limits: " & vbNewLine
            If SP.AllowTension = True Then
                MyC = 10000000.0#
            End If
            MyPUlt = -10000000.0#
        End If
        Dim MySl = ""
        If SP.IsSlave = True Then MySl = " slave"

        ' The two commands order their fields differently. WIRE writes a/L, prestress, angle,
        ' compression limit, tension limit. ELPL writes a/L, prestress, compression limit, tension
        ' limit, angle. " slave" is appended last in both.
        If OptGenWire = True Then
            tempstr = tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & MyAL & " " & MyPrest & " " & MyAngle & " " & MyPUlt & " " & MyC & MySl & vbNewLine & vbNewLine
        Else
            tempstr = tempSpace1 & "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & MyAL & " " & MyPrest & " " & MyPUlt & " " & MyC & " " & MyAngle & MySl & vbNewLine & vbNewLine
        End If

        Return tempstr
    End Function

    ''' <summary>
    ''' Timber strut: the area is SB.A as given, and there is no double-member branch.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromTimberStrut(ByVal ename As String, ByVal wname As String, ByRef SP As Support, ByRef SB As TimberSection, ByRef mat As String,
                   ByVal MyN As Integer, ByRef MyAngle As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String,
                   ByRef OptGenWire As Boolean) As String
        Dim tempstr As String = ""
        Dim MyAL As Double
        Dim PARA As Double = 144.0#
        Dim MyPUlt = Math.Round(-SP.Pult(MyN) / SP.S, 5)
        Dim MyC = 0.0#
        Dim MyPrest = Math.Round(SP.Prestress(MyN) / SP.S, 4)
        Dim MyPrest1 = SP.Prestress(MyN)

        If SP.IsPrestressed(MyN) = False Then
            MyPrest = 0
            MyPrest1 = 0
        End If

        If MyU = 2 Then PARA = 10000.0#

        If MyU >= 2 Then
            PARA = 1.0# / ((MyI.ConvDX) ^ 2)
        End If

        Dim alpha = SP.StiffAdjustPercent / 100.0#
        If SP.AdjustStiffness = False Then alpha = 1.0#

        MyAL = alpha * SB.A / PARA
        MyAL *= 1 / SP.S
        MyAL *= 1 / SP.Lfree

        MyAL = Math.Round(MyAL, 10)

        CalcString1 = tempSpace1 & "*Strut support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Convert Strut to Elastoplastic Spring: Stiffness a/L= Effective length factor x (Area/ConvA) /  [Spacing x Free Length ] =>" & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Stiffness a/L= " & alpha & "x (" & Math.Round(SB.A, 4) & MyI.UnitA & "/" & PARA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & MyAL & vbNewLine

        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity =   Ultimate Capacity / Spacing = " & Math.Round(SP.Pult(MyN), 3) & "/ " & SP.S & " = " & Math.Round(MyPUlt, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Strut Prestress/Spacing = " & Math.Round(MyPrest1, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & MyPrest & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine

        If SP.AllowTension = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Strut tension permitted by user: equal and negative to compression capacity: " & vbNewLine
            MyC = -MyPUlt
        End If

        ' There is no elastic test here. The elastic note is always written, the compression limit
        ' is always -10000000, and with tension allowed the tension limit is 10000000. So Pult/S
        ' appears only in the calc text, not in the command.
        CalcString1 = CalcString1 & tempSpace1 & "* Strut modeled as elastic, set very high capacity limits: " & vbNewLine
        If SP.AllowTension = True Then MyC = 10000000.0#

        MyPUlt = -10000000.0#
        Dim MySl = ""
        If SP.IsSlave = True Then MySl = " slave"

        If OptGenWire = True Then
            tempstr = tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & MyAL & " " & MyPrest & " " & MyAngle & " " & MyPUlt & " " & MyC & MySl & vbNewLine & vbNewLine
        Else
            tempstr = tempSpace1 & "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & MyAL & " " & MyPrest & " " & MyPUlt & " " & MyC & " " & MyAngle & MySl & vbNewLine & vbNewLine
        End If

        Return tempstr
    End Function


    ''' <summary>
    ''' Slab: only an ELPL line is produced, and the computed per-spacing ultimate is written
    ''' unchanged.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromSLAB(ByVal ename As String, ByVal wname As String, ByRef SP As Support, ByRef SB As ConcreteSection, ByRef mat As String,
                   ByVal MyN As Integer, ByRef MyAngle As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String) As String
        'Callate convert Slab to ELPL wire

        Dim MyAL As Double
        Dim PARA As Double = 144.0#
        Dim MyPUlt = Math.Round(-SP.Pult(MyN) / SP.S, 5)
        Dim MyC = 0.0#
        Dim MyPrest = Math.Round(SP.Prestress(MyN) / SP.S, 4)
        Dim MyPrest1 = SP.Prestress(MyN)

        If SP.IsPrestressed(MyN) = False Then
            MyPrest = 0
            MyPrest1 = 0
        End If

        If MyU = 2 Then PARA = 10000.0#

        If MyU >= 2 Then
            PARA = 1.0# / ((MyI.ConvDX) ^ 2)
        End If

        Dim alpha = SP.StiffAdjustPercent / 100.0#
        If SP.AdjustStiffness = False Then alpha = 1.0#
        ' The slab additionally falls back to full stiffness when the factor is zero or negative;
        ' for example, an adjustment percentage of 0 gives alpha 1 instead of zero stiffness.
        If alpha <= 0 Then alpha = 1.0#

        MyAL = alpha * SB.A / PARA
        MyAL *= 1 / SP.S
        MyAL *= 1 / SP.Lfree

        MyAL = Math.Round(MyAL, 10)

        CalcString1 = tempSpace1 & "*Slab support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Convert Slab to Elastoplastic Spring: Stiffness a/L=  (Effective length factor Rfix) x (Area/ConvA) /  [Spacing x Free Length ] =>" & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Stiffness a/L= " & alpha & "x (" & Math.Round(SB.A, 4) & MyI.UnitA & "/" & PARA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & MyAL & vbNewLine

        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity =   Ultimate Capacity / Spacing = " & Math.Round(SP.Pult(MyN), 3) & "/ " & SP.S & " = " & Math.Round(MyPUlt, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Slab Prestress/Spacing = " & Math.Round(MyPrest1, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & MyPrest & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine

        Dim MySl = ""
        If SP.IsSlave = True Then MySl = " slave"

        ' MyC is never changed from 0 in this function, so the slab is written with a zero tension
        ' limit.
        Return tempSpace1 & "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & MyAL & " " & MyPrest & " " & MyPUlt & " " & MyC & " " & MyAngle & MySl & vbNewLine & vbNewLine
    End Function

    ''' <summary>
    ''' Raker: the area is SB.BM.A and the written angle is SP.Angle, since there is no angle
    ''' parameter. DS supplies the heel blocks used for the stiffness adjustment at the end.
    ''' </summary>
    Public Function PAR_GEN_ELPL_FromRaker(ByVal ename As String, ByVal wname As String, ByRef SP As Support, ByRef SB As Strut, ByRef mat As String,
                ByVal MyN As Integer, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String,
                ByRef DS As DesignSection, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef OptGenWire As Boolean, ByRef P3 As Project3D_Deep) As String
        'Callate convert Raker to ELPL wire

        'Get the Raker specific section properties for Raker: Similar to Timber or equivalent to steel pile

        Dim tempstr As String = ""
        Dim MyAL As Double
        Dim PARA As Double = 144.0#
        Dim MyPUlt = Math.Round(-SP.Pult(MyN) / SP.S, 5)
        Dim MyC = 0.0#
        Dim MyPrest = Math.Round(SP.Prestress(MyN) / SP.S, 4)
        Dim MyPrest1 = SP.Prestress(MyN)

        If SP.IsPrestressed(MyN) = False Then
            MyPrest = 0
            MyPrest1 = 0
        End If

        ' alpha is computed here but applied only after the out-of-plane reduction. Because both
        ' are plain multipliers, the order does not change the result.
        Dim alpha = SP.StiffAdjustPercent / 100.0#
        If SP.AdjustStiffness = False Then alpha = 1.0#

        If MyU = 2 Then PARA = 10000.0#

        If MyU >= 2 Then
            PARA = 1.0# / ((MyI.ConvDX) ^ 2)
        End If

        MyAL = SB.BM.A / PARA
        MyAL *= 1 / SP.S
        MyAL *= 1 / SP.Lfree
        MyAL = Math.Round(MyAL, 10)

        Dim addstrdoub1 As String
        Dim addstrdoub2 As String

        Dim kOP As Double = 1.0

        ' kOP is the cosine of the out-of-plane angle in degrees; for example, AnglePlane 30 gives
        ' 0.866, which reduces both stiffness and prestress. When the option is off, kOP stays 1
        ' and both text fragments stay Nothing, which concatenates as empty text in the calc
        ' lines.
        If OptConsiderOutOfPlaneB = True Then
            kOP = Math.Cos(SP.AnglePlane * Math.PI / 180.0#)
            MyAL *= kOP
            addstrdoub1 = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
            addstrdoub2 = "cos(" & GREEK_BETA & ") "
            MyPrest *= kOP
        End If

        MyAL *= alpha


        CalcString1 = tempSpace1 & "*Raker support at elevation " & SP.Z & " for wall " & wname & " modeled as elastoplastic spring" & vbNewLine
        If SB.IsDoubleMember = False Then
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Raker to Elastoplastic Spring: Stiffness a/L= (Area/ConvA) /  [Spacing x Free Length ] =>" & vbNewLine
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & Math.Round(alpha, 3) & " x " & addstrdoub2 & "a/L= (" & addstrdoub1 & Math.Round(SB.BM.A, 4) & MyI.UnitA & "/" & PARA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & MyAL & vbNewLine
        Else
            ' The double member doubles a/L after the cosine and alpha factors, and the calc line
            ' shows this final value.
            MyAL *= 2
            CalcString1 = CalcString1 & tempSpace1 & "*Convert Raker to Elastoplastic Spring with double member: Stiffness a/L= (2 x Area/ConvA) /  [Spacing x Free Length ] =>" & vbNewLine
            CalcString1 = CalcString1 & tempSpace1 & "*Stiffness " & Math.Round(alpha, 3) & " x " & addstrdoub2 & "a/L= 2 x (" & addstrdoub1 & Math.Round(SB.BM.A, 4) & MyI.UnitA & "/" & PARA & MyI.UnitA & " /" & MyI.UnitL & "2) /[" & SP.S & " " & MyI.UnitL & " x " & SP.Lfree & " " & MyI.UnitL & "] = " & MyAL & vbNewLine
        End If

        ' The displayed formula puts a minus sign before the positive Pult so the text matches the
        ' negative limit computed at the start.
        CalcString1 = CalcString1 & tempSpace1 & "*Ultimate Capacity (negative compression, + tension) =   Ultimate Capacity / Spacing = -" & Math.Round(SP.Pult(MyN), 3) & "/ " & SP.S & " = " & Math.Round(MyPUlt, 3) & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine
        CalcString1 = CalcString1 & tempSpace1 & "*Raker " & addstrdoub2 & "Prestress/Spacing = " & addstrdoub1 & Math.Round(MyPrest1, 3) & " " & MyI.UnitF & "/ " & Math.Round(SP.S, 3) & " " & MyI.UnitL & " = " & MyPrest & " " & MyI.UnitF & "/" & MyI.UnitL & vbNewLine


        MyC = MyPUlt

        ' When tension is not allowed, the raker is written with a small tension limit of 0.1
        ' rather than 0. This value is scaled by kOP below when the out-of-plane option applies.
        MyC = 0.1

        ' The elastic override runs before the tension check, so an elastic raker that allows
        ' tension gets a tension limit of +10000000.
        If SB.ModelAsElastic = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Raker modeled as elastic, set very high capacity limits: " & vbNewLine
            MyPUlt = -10000000.0#
        End If


        If SP.AllowTension = True Then
            CalcString1 = CalcString1 & tempSpace1 & "* Raker tension permitted by user: equal and negative to compression capacity: " & vbNewLine
            MyC = -MyPUlt
        End If

        ' Elastic rakers are excluded so their large limits stay exact. Otherwise both limits take
        ' the cosine; for example, -12.5 and 12.5 with kOP 0.866 become -10.825 and 10.825.
        If OptConsiderOutOfPlaneB = True And SB.ModelAsElastic = False Then
            MyC *= kOP
            MyPUlt *= kOP
        End If


        Dim MySl = ""
        If SP.IsSlave = True Then MySl = " slave"
        Dim AL_new = 0.0#
        If OptGenWire = True Then
            ' The heel-block routine receives the fully factored MyAL and the connected heel
            ' block, and its result replaces a/L in the command. The stiffness lines already
            ' written to CalcString1 show MyAL before this adjustment.
            If SP.IsConnectedToHeelBlock = True Then
                'Adjust Stiffness
                AL_new = RakersAdjustAbyL_ForHeelblocks(SP, DS.HeelBlocks(SP.HeelBlockConnectionIndex), MyAL, DS, CalcString1, tempSpace1, P3)
                tempstr = tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & AL_new & " " & MyPrest & " " & SP.Angle & " " & MyPUlt & " " & MyC & MySl & vbNewLine & vbNewLine
            Else
                tempstr = tempSpace1 & "WIRE " & ename & " " & wname & " " & SP.Z & " " & mat & " " & MyAL & " " & MyPrest & " " & SP.Angle & " " & MyPUlt & " " & MyC & MySl & vbNewLine & vbNewLine
            End If

        Else
            ' The ELPL branch repeats the heel-block adjustment but writes the limits before the
            ' angle, matching the field order of the other ELPL lines.
            If SP.IsConnectedToHeelBlock = True Then
                'Adjust Stiffness
                AL_new = RakersAdjustAbyL_ForHeelblocks(SP, DS.HeelBlocks(SP.HeelBlockConnectionIndex), MyAL, DS, CalcString1, tempSpace1, P3)
                tempstr = tempSpace1 & "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & AL_new & " " & MyPrest & " " & MyPUlt & " " & MyC & " " & SP.Angle & MySl & vbNewLine & vbNewLine
            Else
                tempstr = tempSpace1 & "ELPL " & ename & " " & wname & " " & SP.Z & " " & mat & " " & MyAL & " " & MyPrest & " " & MyPUlt & " " & MyC & " " & SP.Angle & MySl & vbNewLine & vbNewLine
            End If

        End If
        Return tempstr
    End Function


End Module
