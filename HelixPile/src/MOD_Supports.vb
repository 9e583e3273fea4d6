' Serialises one Support record into delimited text appended to a caller-owned string: a group of
' geometry and stiffness lines, a step count, one line per load step, then trailing single-value
' lines. Each optional block is gated on MyVER with a >= test, so a higher version writes every
' block a lower one does plus its own. Before the per-step loop, the per-step arrays are resized
' to the length of IsActive, which sets the step count for the whole record. The integer constants
' name values for a strut section type.
Partial Module MOD_Supports

    Public Const StrutSectionType_STEEL As Integer = 0
    Public Const StrutSectionType_HYD As Integer = 1
    Public Const StrutSectionType_TIMBER As Integer = 2
    Public Const StrutSectionType_CONC As Integer = 3

    ''' <summary>
    ''' e is only appended to and never cleared, so several supports can be chained into one string.
    ''' DIVS separates fields within a line and vbNewLine ends each line.
    ''' </summary>
    Sub SupportToString(ByRef e As String, ByRef S As Support, ByRef DIVS As String, ByRef MyVER As Double)
        e = e & S.Type & DIVS & S.Index & DIVS & S.WallIndex & vbNewLine
        e = e & S.Angle & DIVS & S.S & DIVS & S.X & DIVS & S.Z & DIVS & S.Lfix & DIVS & S.Lfree & DIVS
        e = e & S.LuH & DIVS & S.LuV & DIVS & S.UseCustomUnbraced & vbNewLine
        e = e & S.EA & DIVS & S.EI & DIVS & S.Kx & vbNewLine

        If MyVER >= 6.01 Then
            e = e & S.WallIndex & DIVS & S.WallIndexEnd & vbNewLine
            e = e & S.AnglePlane & DIVS & S.FSP_MAX & DIVS & S.FSP_MIN & DIVS & S.kROT & DIVS & S.kT & vbNewLine
        End If
        If MyVER >= 8.088 Then
            e = e & S.UseMaterialStiff & DIVS & S.ELPL_stiff & DIVS & S.MatType & DIVS & S.MatIndex & vbNewLine
        End If

        ' IsActive sets the step count and must already be allocated, or GetUpperBound throws. The
        ' value written is the upper bound, so MaxLoadStep + 1 step lines follow; for example, 3
        ' gives four lines.
        Dim MaxLoadStep As Integer = S.IsActive.GetUpperBound(0)
        e = e & CStr(MaxLoadStep) & vbNewLine
        ' ReDim Preserve keeps existing values, pads shorter arrays with defaults (0 or False) and
        ' trims longer ones. This keeps the indexed reads in the loop below in range for these
        ' arrays.
        ReDim Preserve S.AutoLength(0 To MaxLoadStep)
        ReDim Preserve S.Fx(0 To MaxLoadStep)
        ReDim Preserve S.FxBasic(0 To MaxLoadStep)
        ReDim Preserve S.RmaxDYNAMIC(0 To MaxLoadStep)
        ReDim Preserve S.RminDYNAMIC(0 To MaxLoadStep)
        ReDim Preserve S.Prestress(0 To MaxLoadStep)
        ReDim Preserve S.IsActive(0 To MaxLoadStep)
        ReDim Preserve S.IsFixedatEnd(0 To MaxLoadStep)
        ReDim Preserve S.IsFixedatWall(0 To MaxLoadStep)
        ReDim Preserve S.IsPrestressed(0 To MaxLoadStep)
        ReDim Preserve S.Pall(0 To MaxLoadStep)
        ReDim Preserve S.Pthermal(0 To MaxLoadStep)
        ReDim Preserve S.PallGEO(0 To MaxLoadStep)
        ReDim Preserve S.PallSTR(0 To MaxLoadStep)
        ReDim Preserve S.Prestress(0 To MaxLoadStep)
        ReDim Preserve S.Pult(0 To MaxLoadStep)
        ReDim Preserve S.PultGEO(0 To MaxLoadStep)
        ReDim Preserve S.PultSTR(0 To MaxLoadStep)
        ReDim Preserve S.ResultsExist(0 To MaxLoadStep)
        ReDim Preserve S.StressCheck(0 To MaxLoadStep)
        ReDim Preserve S.wL(0 To MaxLoadStep)

        For I As Integer = 0 To MaxLoadStep
            e = e & CStr(S.AutoLength(I)) & DIVS
            Dim tempStr As Double = S.Fx(I)
            e = e & CStr(tempStr) & DIVS
            e = e & CStr(S.Prestress(I)) & DIVS
            e = e & CStr(S.IsActive(I)) & DIVS
            e = e & CStr(S.IsFixedatEnd(I)) & DIVS
            e = e & CStr(S.IsFixedatWall(I)) & DIVS
            e = e & CStr(S.IsPrestressed(I)) & DIVS
            e = e & CStr(S.Pall(I)) & DIVS
            e = e & CStr(S.PallGEO(I)) & DIVS
            e = e & CStr(S.PallSTR(I)) & DIVS
            e = e & CStr(S.Prestress(I)) & DIVS
            e = e & CStr(S.Pult(I)) & DIVS
            e = e & CStr(S.PultGEO(I)) & DIVS
            e = e & CStr(S.PultSTR(I)) & DIVS
            e = e & CStr(S.wL(I)) & DIVS
            e = e & CStr(S.ResultsExist(I)) & DIVS
            ' ThermalE is not resized above, so a missing or short array is caught and written as
            ' 0. The field count of the line stays the same either way.
            Try
                e = e & CStr(S.ThermalE(I)) & DIVS
            Catch ex As Exception
                e = e & "0" & DIVS 'next version V2.9
            End Try
            ' Worked example: the 16 fixed fields and ThermalE, then at MyVER 12.14
            ' TreatSlabAsPlug and both accident loads, then StressCheck, give 21 fields. At 12.15,
            ' Temperature makes 22, and below 8.185 the line has 18.
            If MyVER >= 8.185 Then
                e = e & CStr(S.TreatSlabAsPlug(I)) & DIVS
            End If
            If MyVER >= 12.14 Then
                e = e & CStr(S.PaccidentH(I)) & DIVS & CStr(S.PaccidentY(I)) & DIVS
            End If
            If MyVER >= 12.15 Then
                e = e & CStr(S.Temperature(I)) & DIVS
            End If
            ' StressCheck ends the line with vbNewLine instead of DIVS, so no trailing separator
            ' follows the last field.
            e = e & CStr(S.StressCheck(I)) & vbNewLine
        Next

        If MyVER >= 8.087 Then
            e = e & S.Rfix & vbNewLine
        End If

        If MyVER >= 8.091 Then
            e = e & CStr(S.UseElastoPlastic) & vbNewLine
        End If
        If MyVER >= 8.094 Then
            e = e & CStr(S.IsPermanent) & vbNewLine
        End If
        If MyVER >= 8.131 Then
            e = e & CStr(S.MomentEffective) & vbNewLine
        End If

        '-------------------------Version 8.146 -------------------------------
        If MyVER >= 8.146 Then
            e = e & S.IsHelicalAnchor & vbNewLine
        End If
        If MyVER >= 8.168 Then
            e = e & S.AllowTension & vbNewLine
        End If
        If MyVER >= 8.18 Then
            e = e & S.WaleBeamIndex & DIVS & S.WaleBeamIndexEnd & vbNewLine
        End If
        If MyVER >= 8.183 Then
            e = e & CStr(S.IsSlave) & vbNewLine
        End If
        If MyVER >= 10.002 Then
            e = e & CStr(S.Position) & vbNewLine
        End If
        If MyVER >= 10.01 Then
            e = e & S.IsConnectedToHeelBlock & DIVS & S.HeelBlockConnectionIndex & vbNewLine
        End If
        If MyVER >= 11.009 Then
            e = e & S.IncludeSecondaryPY & vbNewLine
        End If
        If MyVER >= 12.1 Then
            e = e & S.StrutSectionType & vbNewLine
        End If
        If MyVER >= 12.15 Then
            e = e & S.BetaTemp & vbNewLine
        End If
        If MyVER >= 12.66 Then
            e = e & S.AdjustStiffness & vbNewLine
        End If
        If MyVER >= 12.89 Then
            e = e & S.StiffAdjustPercent & vbNewLine
        End If
        If MyVER >= 19.05 Then
            e = e & S.ShareReactionload & DIVS & S.SharedSupportIndex & vbNewLine
        End If
        If MyVER >= 19.25 Then
            e = e & S.Tag & vbNewLine
        End If
        If MyVER >= 19.26 Then
            e = e & S.BaseSpringMethod & DIVS & S.BaseSubgradeReaction & vbNewLine
        End If

        'Version >= 20.17
        If MyVER >= 20.17 Then
            ' These reads go through three nested MyPile references, so for MyVER 20.17 and above
            ' that chain must be set on the support. PileTipIsPlugged is a call whose result is
            ' written, not a stored field.
            e = e & S.MyPile.MyPile.MyPile.PileInstallMethod & vbNewLine
            e = e & S.MyPile.MyPile.MyPile.PrecastTypeDriven & vbNewLine
            e = e & S.MyPile.MyPile.MyPile.PileTipIsPlugged() & vbNewLine
        End If

        'Version >= 20.28
        If MyVER >= 20.28 Then
            e = e & S.ReleaseSlabVerticalEnds & vbNewLine
        End If
    End Sub


End Module
