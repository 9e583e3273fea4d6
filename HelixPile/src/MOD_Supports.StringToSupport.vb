' Rebuilds a Support from one delimited text string by reading fields in a fixed order from a
' start position, and returns the position just past the record so a caller can read the next one.
' Fields that appear only from some file version on are read only when MyVER reaches that version;
' otherwise the code assigns a default or leaves the field as S already had it. Per-stage arrays
' are resized to the stage bound read from the text and filled one stage group at a time. A second
' function scans a support's IsActive flags for its first active stage.
Imports DeepEx
Imports DeepEx.GraphicsCore
Imports DeepEx.WindowsControls
Imports OpenTK.Graphics.OpenGL4
Imports OpenTK.Mathematics

Partial Module MOD_Supports

    ''' <summary>
    ''' ii is a running cursor into e. After each GetTextToChar read it is advanced by hand: by the
    ''' field's length plus 1 when the read stops at DIVS, and plus 2 for reads made without DIVS.
    ''' Where the advance uses ToString of the stored value instead of the raw text, the text must
    ''' be written exactly as that value prints, or every later field is read from the wrong place.
    ''' </summary>
    Function StringToSupport(ByRef e As String, ByVal nST As Integer, ByRef S As Support, ByRef DIVS As String, ByRef MyVER As Double) As Integer
        Dim Ti As String
        ' MaxI limits every GetTextToChar read to the last character of e.
        Dim MaxI As Integer = e.Length - 1
        Dim i As Integer
        Dim ii As Integer = nST
        S.Type = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.Type.ToString : ii += Ti.Length + 1
        S.Index = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.Index.ToString : ii += Ti.Length + 1
        ' For files from 6.01 on this value is read again at the start of that block, but this
        ' read is still needed so the cursor passes over it.
        S.WallIndex = ModMain.GetTextToChar(e, ii, MaxI)
        Ti = S.WallIndex.ToString : ii += Ti.Length + 2
        ' Angle advances by the raw text length, so its advance does not depend on how the stored
        ' value prints.
        Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        S.Angle = Ti : ii += Ti.Length + 1
        S.S = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.S.ToString : ii += Ti.Length + 1
        S.X = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.X.ToString : ii += Ti.Length + 1
        S.Z = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.Z.ToString : ii += Ti.Length + 1
        S.Lfix = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.Lfix.ToString : ii += Ti.Length + 1
        S.Lfree = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.Lfree.ToString : ii += Ti.Length + 1
        S.LuH = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.LuH.ToString : ii += Ti.Length + 1
        S.LuV = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.LuV.ToString : ii += Ti.Length + 1
        S.UseCustomUnbraced = ModMain.GetTextToChar(e, ii, MaxI)
        Ti = S.UseCustomUnbraced.ToString : ii += Ti.Length + 2
        S.EA = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.EA.ToString : ii += Ti.Length + 1
        S.EI = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
        Ti = S.EI.ToString : ii += Ti.Length + 1
        S.Kx = ModMain.GetTextToChar(e, ii, MaxI)
        Ti = S.Kx.ToString : ii += Ti.Length + 2
        ' From 6.01 on the wall index is read again, followed by WallIndexEnd through kT. Older
        ' files leave all of these as S had them.
        If MyVER >= 6.01 Then
            S.WallIndex = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.WallIndex.ToString : ii += Ti.Length + 1
            S.WallIndexEnd = ModMain.GetTextToChar(e, ii, MaxI)
            Ti = S.WallIndexEnd.ToString : ii += Ti.Length + 2

            Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            S.AnglePlane = Ti : ii += Ti.Length + 1
            Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            S.FSP_MAX = Ti : ii += Ti.Length + 1
            Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            S.FSP_MIN = Ti : ii += Ti.Length + 1
            Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            S.kROT = Ti : ii += Ti.Length + 1
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.kT = Ti : ii += Ti.Length + 2
        End If
        ' Files older than 8.088 lack this group and get fixed defaults: UseMaterialStiff False,
        ' ELPL_stiff 0, MatType 1, MatIndex 0.
        If MyVER >= 8.088 Then
            Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            S.UseMaterialStiff = Ti : ii += Ti.Length + 1
            Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            S.ELPL_stiff = Ti : ii += Ti.Length + 1
            Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            S.MatType = Ti : ii += Ti.Length + 1
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.MatIndex = Ti : ii += Ti.Length + 2
        Else
            S.UseMaterialStiff = False
            S.ELPL_stiff = 0
            S.MatType = 1
            S.MatIndex = 0
        End If

        ' Np is an upper bound, not a count. Np = 3 gives four entries per array and four stage
        ' groups read by the loop below, while Np = -1 gives empty arrays and the loop reads
        ' nothing.
        Dim Np As Integer = ModMain.GetTextToChar(e, ii, MaxI)
        Ti = Np.ToString : ii += Ti.Length + 2
        ' ReDim Preserve keeps the entries S already had up to the new bound. FxBasic,
        ' RmaxDYNAMIC, RminDYNAMIC and Pthermal are sized here but not filled from the text.
        ReDim Preserve S.AutoLength(Np), S.Fx(Np), S.FxBasic(Np), S.RmaxDYNAMIC(Np), S.RminDYNAMIC(Np), S.Prestress(Np), S.IsActive(Np), S.IsFixedatEnd(Np), S.IsFixedatWall(Np), S.IsPrestressed(Np), S.Pall(Np), S.Pthermal(Np), S.PallGEO(Np), S.PallSTR(Np), S.Prestress(Np), S.Pult(Np), S.PultGEO(Np), S.PultSTR(Np), S.ResultsExist(Np), S.wL(Np), S.StressCheck(Np), S.ThermalE(Np), S.Temperature(Np), S.PaccidentH(Np), S.PaccidentY(Np), S.TreatSlabAsPlug(Np)

        ' Each stage group is read in a fixed field order, and StressCheck always closes the group
        ' with a +2 advance.
        For i = 0 To Np
            S.AutoLength(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.AutoLength(i).ToString : ii += Ti.Length + 1
            S.Fx(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.Fx(i).ToString : ii += Ti.Length + 1
            S.Prestress(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.Prestress(i).ToString : ii += Ti.Length + 1
            S.IsActive(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.IsActive(i).ToString : ii += Ti.Length + 1
            S.IsFixedatEnd(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.IsFixedatEnd(i).ToString : ii += Ti.Length + 1
            S.IsFixedatWall(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.IsFixedatWall(i).ToString : ii += Ti.Length + 1
            S.IsPrestressed(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.IsPrestressed(i).ToString : ii += Ti.Length + 1
            S.Pall(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.Pall(i).ToString : ii += Ti.Length + 1
            S.PallGEO(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.PallGEO(i).ToString : ii += Ti.Length + 1
            S.PallSTR(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.PallSTR(i).ToString : ii += Ti.Length + 1
            S.Prestress(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.Prestress(i).ToString : ii += Ti.Length + 1
            S.Pult(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.Pult(i).ToString : ii += Ti.Length + 1
            S.PultGEO(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.PultGEO(i).ToString : ii += Ti.Length + 1
            S.PultSTR(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.PultSTR(i).ToString : ii += Ti.Length + 1
            S.wL(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.wL(i).ToString : ii += Ti.Length + 1
            S.ResultsExist(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
            Ti = S.ResultsExist(i).ToString : ii += Ti.Length + 1
            ' ThermalE and TreatSlabAsPlug appear in a stage group only from 8.132 and 8.185 on.
            ' Older groups get 0 and False for them.
            If MyVER >= 8.132 Then
                Ti = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
                S.ThermalE(i) = Ti : ii += Ti.Length + 1
            Else
                S.ThermalE(i) = 0
            End If
            If MyVER >= 8.185 Then
                S.TreatSlabAsPlug(i) = ModMain.GetTextToChar(e, ii, MaxI, DIVS)
                Ti = S.TreatSlabAsPlug(i).ToString : ii += Ti.Length + 1
            Else
                S.TreatSlabAsPlug(i) = False
            End If
            ' From here GetTextToCharNew is used with no manual advance, so the cursor depends on
            ' that call moving ii past the field it reads.
            If MyVER >= 12.14 Then
                S.PaccidentH(i) = ModMain.GetTextToCharNew(e, ii, DIVS)
                S.PaccidentY(i) = ModMain.GetTextToCharNew(e, ii, DIVS)
            Else
                S.PaccidentH(i) = 0
                S.PaccidentY(i) = 0
            End If
            If MyVER >= 12.15 Then
                S.Temperature(i) = ModMain.GetTextToCharNew(e, ii, DIVS)
            Else
                S.Temperature(i) = 0
            End If
            S.StressCheck(i) = ModMain.GetTextToChar(e, ii, MaxI)
            Ti = S.StressCheck(i).ToString : ii += Ti.Length + 2
        Next i
        If MyVER >= 8.087 Then
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.Rfix = Ti : ii += Ti.Length + 2
        Else
            S.Rfix = 50
        End If
        ' For files older than 8.091, a type 5 support with ELPL_stiff above 0 is switched to
        ' elasto-plastic. Any other support keeps the UseElastoPlastic value it already had.
        If MyVER >= 8.091 Then
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.UseElastoPlastic = Ti : ii += Ti.Length + 2
        ElseIf S.Type = 5 AndAlso S.ELPL_stiff > 0 Then
            S.UseElastoPlastic = True
        End If
        If MyVER >= 8.094 Then
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.IsPermanent = Ti : ii += Ti.Length + 2
        Else
            ' Before 8.094 only type 3 supports are treated as permanent.
            If S.Type <> 3 Then
                S.IsPermanent = False
            Else
                S.IsPermanent = True
            End If
        End If
        If MyVER >= 8.131 Then
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.MomentEffective = Ti : ii += Ti.Length + 2
        Else
            S.MomentEffective = 100
        End If
        ' With no Else branch, older files leave IsHelicalAnchor as S had it. The same holds for
        ' Tag, BaseSpringMethod, BaseSubgradeReaction and ReleaseSlabVerticalEnds further down.
        If MyVER >= 8.146 Then
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.IsHelicalAnchor = Ti : ii += Ti.Length + 2
        End If
        If MyVER >= 8.168 Then
            Ti = ModMain.GetTextToChar(e, ii, MaxI)
            S.AllowTension = Ti : ii += Ti.Length + 2
        Else
            S.AllowTension = False
        End If
        ' The wale beam indices are read for any version above 8.179. Older files get -1 for both.
        If MyVER <= 8.179 Then
            S.WaleBeamIndex = -1
            S.WaleBeamIndexEnd = -1
        Else
            S.WaleBeamIndex = ModMain.GetTextToCharNew(e, ii, DIVS)
            S.WaleBeamIndexEnd = ModMain.GetTextToCharNew(e, ii, vbCr)
        End If
        If MyVER >= 8.183 Then
            S.IsSlave = ModMain.GetTextToCharNew(e, ii, vbCr)
        Else
            S.IsSlave = False
        End If
        If MyVER >= 10.002 Then
            S.Position = ModMain.GetTextToCharNew(e, ii)
        Else
            S.Position = eSupportPosition.CenterPosition
        End If
        If MyVER >= 10.01 Then
            S.IsConnectedToHeelBlock = ModMain.GetTextToCharNew(e, ii, DIVS)
            S.HeelBlockConnectionIndex = ModMain.GetTextToCharNew(e, ii, vbCr)
        Else
            S.IsConnectedToHeelBlock = False
            S.HeelBlockConnectionIndex = 0
        End If
        If MyVER >= 11.009 Then
            S.IncludeSecondaryPY = ModMain.GetTextToCharNew(e, ii, vbCr)
        Else
            S.IncludeSecondaryPY = False
        End If
        ' Reading logic for toggle
        If MyVER >= 12.11 Then
            ' Older files store this value as True or False. Comparing in upper case maps "true"
            ' or "TRUE" to section type 1 and "False" to 0, and any other text is taken as the
            ' type number itself, so "2" gives 2.
            Dim TX As String = ModMain.GetTextToCharNew(e, ii, vbCr)
            If TX.ToUpper = "TRUE" Then
                S.StrutSectionType = 1
            ElseIf TX.ToUpper = "FALSE" Then
                S.StrutSectionType = 0
            Else
                S.StrutSectionType = TX
            End If
        Else
            S.StrutSectionType = 0
        End If
        '/Reading logic for toggle
        If MyVER >= 12.15 Then
            S.BetaTemp = ModMain.GetTextToCharNew(e, ii, vbCr)
        Else
            S.BetaTemp = 0.7
        End If
        If MyVER >= 12.66 Then
            S.AdjustStiffness = ModMain.GetTextToCharNew(e, ii, vbCr)
        Else
            S.AdjustStiffness = False
        End If

        If MyVER >= 12.89 Then
            S.StiffAdjustPercent = ModMain.GetTextToCharNew(e, ii, vbCr)
        Else
            ' This must stay after the Rfix read, so that files before 12.89 start with
            ' StiffAdjustPercent equal to Rfix, which is 50 for files older than 8.087.
            S.StiffAdjustPercent = S.Rfix
        End If
        If MyVER >= 19.05 Then
            S.ShareReactionload = ModMain.GetTextToCharNew(e, ii, DIVS)
            S.SharedSupportIndex = ModMain.GetTextToCharNew(e, ii, vbCr)
        Else
            S.ShareReactionload = False
            S.SharedSupportIndex = -1
        End If
        If MyVER >= 19.25 Then
            S.Tag = ModMain.GetTextToCharNew(e, ii, vbCr)
        End If
        If MyVER >= 19.26 Then
            S.BaseSpringMethod = ModMain.GetTextToCharNew(e, ii, DIVS)
            S.BaseSubgradeReaction = ModMain.GetTextToCharNew(e, ii, vbCr)
        End If
        ' For piles, one Lsection built from Lfix + Lfree and 0 is appended to Li; for example,
        ' Lfix 6 and Lfree 2 give a length of 8. Entries already in Li are kept. The pile is
        ' marked helical, takes its lengths and angle from S, and has its detailed section reset
        ' against Project3D.
        If S.Type = SupportTypes.Pile Then
            Dim Lold As Double = S.Lfix + S.Lfree
            Dim L As Lsection = New Lsection(Lold, 0)

            S.MyPile.MyPile.MyPile.GeneralType = eGeneralPileType.HelicalPile
            S.MyPile.MyPile.MyPile.Lfree = S.Lfree
            S.MyPile.MyPile.MyPile.Lfix = S.Lfix
            S.MyPile.MyPile.MyPile.Angle = S.Angle
            S.MyPile.MyPile.MyPile.Li.Add(L)
            S.MyPile.ResetDetailedSection(Project3D)
        End If
        ' This block runs for every support type, and for piles it runs after the reset above. The
        ' third value is tested as a Boolean, and True gives a plugged tip.
        If MyVER >= 20.17 Then
            S.MyPile.MyPile.MyPile.PileInstallMethod = ModMain.GetTextToCharNew(e, ii, vbCr)
            S.MyPile.MyPile.MyPile.PrecastTypeDriven = ModMain.GetTextToCharNew(e, ii, vbCr)
            If ModMain.GetTextToCharNew(e, ii, vbCr) Then
                S.MyPile.MyPile.MyPile.PileTipPlugCondition = eHSPilePlugCondition.Plugged
            Else
                S.MyPile.MyPile.MyPile.PileTipPlugCondition = eHSPilePlugCondition.NotPlugged
            End If
        End If
        If MyVER >= 20.28 Then
            S.ReleaseSlabVerticalEnds = ModMain.GetTextToCharNew(e, ii, vbCr)
        End If
        ' The returned cursor lies past the record's last field, so the caller can continue
        ' reading e from there.
        Return ii

    End Function

    ''' <summary>
    ''' Returns the index of the first stage whose IsActive is True. When no stage is active or the
    ''' array is empty, FirstStage keeps its default of 0, so a result of 0 cannot tell a support
    ''' active from stage 0 from one that is never active.
    ''' </summary>
    Function SupportGetFirstActiveStage(ByRef SP As Support) As Integer
        Dim FirstStage As Integer
        For i As Integer = 0 To SP.IsActive.GetUpperBound(0)
            If SP.IsActive(i) Then
                FirstStage = i
                Exit For
            End If
        Next i
        Return FirstStage
    End Function

End Module
