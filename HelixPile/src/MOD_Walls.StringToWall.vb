' Rebuilds one wall section (W) and its placement in the model (Wi) from a saved text record,
' starting at position nST in e and returning the position just past the record. Fields are read
' in the exact order they were written, with the cursor iend advanced after each read. The file
' version MyVer decides which fields exist; fields that older files lack get fixed defaults or
' values derived from fields already read. Nested parts (slabs, sheet piles, steel beams, user
' beams, tolerances, lagging settings and box sheet piles) are handed to their own readers, each
' continuing from the shared cursor. Per-stage flags are written into the caller's ST list.
Partial Module MOD_Walls


    ''' <summary> Converts string to Wall structure field named W, and to Wall Instance Row Wi</summary>
    Public Function StringToWall(ByRef e As String, ByVal nST As Integer, ByRef W As Wall, ByVal MyVer As Double, ByRef DIVS As String, ByRef NoStages As Integer, ByVal optionSetTags As Boolean, ByRef Wi As WallInstance, ByRef ST As List(Of Stage), ByRef P3 As Project3D_Deep) As Integer
        ' myStr holds the text of the current field, and its length is used to move iend past that
        ' field.
        Dim myStr As String
        Dim iend As Integer
        Dim i As Integer
        Dim n As Integer
        Dim NS As Integer

        ' n is the index of the last character of e and is passed as the upper limit for every
        ' read; an empty e gives n = -1.
        n = e.Length - 1

        iend = nST

        ' Reads without DIVS are followed by an advance of length + 2, while reads with DIVS
        ' advance by length + 1. The name is the only field on its row.
        W.Name = GetTextToChar(e, iend, n)
        myStr = W.Name.ToString
        iend = iend + myStr.Length + 2

        ' The advance uses the length of the stored value's text, so each field's text must turn
        ' back into text of the same length for the cursor to stay aligned.
        Wi.X = GetTextToChar(e, iend, n, DIVS)
        myStr = Wi.X.ToString
        iend = iend + myStr.Length + 1

        Wi.Top = GetTextToChar(e, iend, n, DIVS)
        myStr = Wi.Top.ToString
        iend = iend + myStr.Length + 1

        W.Econc = GetTextToChar(e, iend, n, DIVS)
        myStr = W.Econc.ToString
        iend = iend + myStr.Length + 1

        W.Esteel = GetTextToChar(e, iend, n, DIVS)
        myStr = W.Esteel.ToString
        iend = iend + myStr.Length + 1

        W.Fc = GetTextToChar(e, iend, n, DIVS)
        myStr = W.Fc.ToString
        iend = iend + myStr.Length + 1

        W.FyRebar = GetTextToChar(e, iend, n, DIVS)
        myStr = W.FyRebar.ToString
        iend = iend + myStr.Length + 1

        W.FySteel = GetTextToChar(e, iend, n, DIVS)
        myStr = W.FySteel.ToString
        iend = iend + myStr.Length + 1

        Wi.ELpass = GetTextToChar(e, iend, n, DIVS)
        myStr = Wi.ELpass.ToString
        iend = iend + myStr.Length + 1

        Wi.Nd = GetTextToChar(e, iend, n, DIVS)
        myStr = Wi.Nd.ToString
        iend = iend + myStr.Length + 1

        Wi.L = GetTextToChar(e, iend, n, DIVS)
        myStr = Wi.L.ToString
        iend = iend + myStr.Length + 1

        W.Lb = GetTextToChar(e, iend, n, DIVS)
        myStr = W.Lb.ToString
        iend = iend + myStr.Length + 1

        W.S = GetTextToChar(e, iend, n, DIVS)
        myStr = W.S.ToString
        iend = iend + myStr.Length + 1

        W.Sact = GetTextToChar(e, iend, n, DIVS)
        myStr = W.Sact.ToString
        iend = iend + myStr.Length + 1

        W.Spass = GetTextToChar(e, iend, n, DIVS)
        myStr = W.Spass.ToString
        iend = iend + myStr.Length + 1

        myStr = GetTextToChar(e, iend, n, DIVS)
        Wi.UseElPass = CBool(myStr)
        iend = iend + myStr.Length + 1

        myStr = GetTextToChar(e, iend, n, DIVS)
        W.WallType = CInt(myStr)
        iend = iend + myStr.Length + 1

        ' W.W ends this row, so the cursor skips two characters instead of one before the friction
        ' row.
        myStr = GetTextToChar(e, iend, n)
        W.W = CDbl(myStr)
        iend = iend + myStr.Length + 2

        ' The friction type, DFR and DFRP make up one row. DFRP, read without DIVS, closes that
        ' row.
        Wi.DFrictionType = GetTextToChar(e, iend, n, DIVS)
        myStr = Wi.DFrictionType.ToString
        iend = iend + myStr.Length + 1

        Wi.DFR = GetTextToChar(e, iend, n, DIVS)
        myStr = Wi.DFR.ToString
        iend = iend + myStr.Length + 1

        Wi.DFRP = GetTextToChar(e, iend, n)
        myStr = Wi.DFRP.ToString
        iend = iend + myStr.Length + 2


        ' The Y coordinate exists only from version 4 on. For older files Wi.Y keeps whatever
        ' value the caller passed in.
        If MyVer >= 4 Then
            Wi.Y = GetTextToChar(e, iend, n)
            myStr = Wi.Y.ToString
            iend = iend + myStr.Length + 2
        End If

        If MyVer >= 6.11 Then
            myStr = GetTextToChar(e, iend, n)
            W.UseReinforcement = CBool(myStr)
            iend = iend + myStr.Length + 2
        End If

        ' Files up to 8.136 hold a single diaphragm. Both arrays are sized to index 0, and that
        ' slab section takes the full wall length Wi.L.
        If MyVer <= 8.136 Then
            ReDim Preserve W.Diaphragm(0)
            ReDim Preserve W.Lslabsection(0)

            W.Lslabsection(0) = Wi.L
            ' StringToSlab returns the new cursor position, which replaces iend so later reads
            ' start after the slab data.
            iend = StringToSlab(e, iend, W.Diaphragm(0), DIVS, MyVer, P3.GeneralInfo)
            ' Spiral and rebar fields for the single slab appear only from 6.14. Earlier files
            ' leave the slab's own values untouched.
            If MyVer >= 6.14 Then
                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(0).IsSpiral = CBool(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(0).Rv.Name = myStr
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(0).Rv.Ast = CDbl(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(0).Rv.D = CDbl(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(0).Sh = CDbl(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n)
                W.Diaphragm(0).Sv = CDbl(myStr)
                iend = iend + myStr.Length + 2
            End If

        Else

            myStr = GetTextToChar(e, iend, n, DIVS)
            ' NS is an upper index, not a count. For example, NS = 2 resizes both arrays to
            ' indices 0..2 and reads three slab sections.
            NS = CInt(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.UseMultipleSlabs = CBool(myStr)
            iend = iend + myStr.Length + 2

            ReDim Preserve W.Diaphragm(NS)
            ReDim Preserve W.Lslabsection(NS)

            ' Each section is written as its length on its own row, then the slab data, then one
            ' row of six reinforcement fields.
            For i = 0 To NS
                myStr = GetTextToChar(e, iend, n)
                W.Lslabsection(i) = CDbl(myStr)
                iend = iend + myStr.Length + 2

                iend = StringToSlab(e, iend, W.Diaphragm(i), DIVS, MyVer, P3.GeneralInfo)
                ' For square steel casings both sizes are set to the larger of the two. For
                ' example, Tw = 12 and Bf = 10 leave both at 12.
                If W.Diaphragm(i).Type = MOD_ConcreteSections.eConcreteSection.SQUARESTEELCASING Then
                    W.Diaphragm(i).Bf = Math.Max(W.Diaphragm(i).Tw, W.Diaphragm(i).Bf)
                    W.Diaphragm(i).Tw = W.Diaphragm(i).Bf
                End If

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(i).IsSpiral = CBool(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(i).Rv.Name = myStr
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(i).Rv.Ast = CDbl(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(i).Rv.D = CDbl(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n, DIVS)
                W.Diaphragm(i).Sh = CDbl(myStr)
                iend = iend + myStr.Length + 1

                myStr = GetTextToChar(e, iend, n)
                W.Diaphragm(i).Sv = CDbl(myStr)
                iend = iend + myStr.Length + 2

            Next i

        End If


        ' The sheet pile and steel beam readers follow the slab data for every version, each
        ' continuing from the cursor returned by the previous reader.
        iend = StringToSheetPile(e, iend, W.Sheet, DIVS, MyVer)
        iend = StringToSteelBeam(e, iend, W.Beam, DIVS, MyVer)
        W.Beam.DES = W.Beam.Section


        ' Files before 7.04 hold no user beams, so one is built to span the whole wall. For
        ' example, Top = 100 and L = 30 give Ztop = 100 and Zbot = 70.
        If MyVer < 7.04 Then

            ReDim W.UserBeams(0)
            W.UserBeams(0).E = (1) 'hits pile strength
            W.UserBeams(0).ERC1 = 0
            W.UserBeams(0).ERC2 = 0
            W.UserBeams(0).I = 1
            W.UserBeams(0).Ztop = Wi.Top
            W.UserBeams(0).Zbot = Wi.Top - Wi.L

        Else

            myStr = GetTextToChar(e, iend, n)
            ' The stored value is again an upper index. ReDim without Preserve drops any user
            ' beams already held by W.
            NS = CInt(myStr)
            iend = iend + myStr.Length + 2

            ReDim W.UserBeams(NS)
            For i = 0 To NS
                iend = StringToUserBeam(e, iend, W.UserBeams(i), MyVer, DIVS)
            Next i

        End If

        If MyVer >= 7.06 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.SP_ClaysIgnore = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.SP_ClaysM = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            ' Older files get clay handling switched on, with a factor of 1.5.
            W.SP_ClaysIgnore = False
            W.SP_ClaysM = 1.5
        End If

        If MyVer >= 8.06 Then
            ' From 8.06 one field sits here. It is read into a local variable so that the cursor
            ' moves past it.
            myStr = GetTextToChar(e, iend, n)
            Dim de As Double = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            Dim ddd As Double = Math.Round(Wi.L / Wi.Nd, 3)
        End If

        If MyVer <= 8.062 Then
            ' Unit weights for older files depend on the project's unit system. If the system is
            ' neither SI nor US, gConc and gSteel keep their previous values.
            Select Case P3.GeneralInfo.UnitSystem
                Case MOD_General_Tab.eUnitSystem.SI_UNITS
                    W.gConc = 25
                    W.gSteel = 76.9

                Case MOD_General_Tab.eUnitSystem.US_UNITS
                    W.gConc = 0.15
                    W.gSteel = 0.49
            End Select
        Else
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.gConc = CDbl(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.gSteel = CDbl(myStr)
            iend = iend + myStr.Length + 2
        End If

        If MyVer < 8.065 Then
            ' Older files use 66 as the adhesion percentage.
            Wi.adhesionPer = 66
        Else
            myStr = GetTextToChar(e, iend, n)
            Wi.adhesionPer = CDbl(myStr)
            iend = iend + myStr.Length + 2
        End If

        If MyVer >= 8.07 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.FcTP = CDbl(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.UsePlainConcrete = CBool(myStr)
            iend = iend + myStr.Length + 2
        Else
            ' Older files get FcTP = 10 and plain concrete switched off.
            W.FcTP = 10
            W.UsePlainConcrete = False
        End If

        If MyVer >= 8.0743 Then
            myStr = GetTextToChar(e, iend, n)
            W.FillWConcrete = CBool(myStr)
            iend = iend + myStr.Length + 2
        Else
            W.FillWConcrete = False
        End If

        If MyVer >= 8.0744 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.UsePipeThread = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.ThreadReduce = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            W.UsePipeThread = False
            W.ThreadReduce = 50
        End If

        ' The material indices have no default branch, so files before 8.08 keep whatever indices
        ' W already held.
        If MyVer >= 8.08 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.SteelMatIndex = CInt(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            W.ConcMatIndex = CInt(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.ConcSteelIndex = CInt(myStr)
            iend = iend + myStr.Length + 2
        End If

        If MyVer >= 8.081 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            Wi.FIX_ROT_bot = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            Wi.FIX_ROT_top = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            Wi.FIX_TR_bot = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            Wi.FIX_TR_top = CBool(myStr)
            iend = iend + myStr.Length + 2
        Else
            ' Files before 8.081 have no fixity flags, and all four end conditions default to
            ' fixed.
            Wi.FIX_ROT_bot = True
            Wi.FIX_ROT_top = True
            Wi.FIX_TR_bot = True
            Wi.FIX_TR_top = True
        End If

        If MyVer >= 8.1 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.LagType = CInt(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            W.LagPosition = CInt(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            W.LagIndex_Conc = CInt(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            W.LagIndex_Timber = CInt(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.LagPositionUser = CDbl(myStr)
            iend = iend + myStr.Length + 2

        Else
            ' Files before 8.1 have no lagging data, so all lagging fields are reset to zero.
            W.LagType = 0
            W.LagPosition = 0
            W.LagIndex_Conc = 0
            W.LagIndex_Timber = 0
            W.LagPositionUser = 0
        End If

        If MyVer >= 8.119 Then
            myStr = GetTextToChar(e, iend, n)
            W.ConcreteEffectI = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            W.ConcreteEffectI = 25
        End If

        If MyVer >= 8.128 Then
            myStr = GetTextToChar(e, iend, n)
            W.LxUnbraced_Subgrade = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            W.LxUnbraced_Subgrade = 5
        End If

        If MyVer >= 8.144 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.UsePileOffset = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            W.PileOffset = CDbl(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n, DIVS)
            W.PileOffsetRigidBehavior = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.PileOffsetStiffnessFactor = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            W.UsePileOffset = False
            W.PileOffset = 0
            W.PileOffsetRigidBehavior = False
            W.PileOffsetStiffnessFactor = 0
        End If

        If MyVer >= 8.145 Then
            myStr = GetTextToChar(e, iend, n)
            Wi.adhesionPerSu = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            Wi.adhesionPerSu = 0 ' this is the same as clays
        End If

        If MyVer <= 8.146 Then
            W.UseCover = False
        Else
            myStr = GetTextToChar(e, iend, n)
            W.UseCover = CBool(myStr)
            iend = iend + myStr.Length + 2
        End If

        ' Up to 8.16 the base wall is marked active in stages 0..NoStages. A negative NoStages
        ' still marks stage 0, so ST must hold at least one entry.
        If MyVer <= 8.16 Then
            If NoStages >= 0 Then ' lstages start at zero the results for the project
                For i = 0 To NoStages
                    ST(i).BaseWallIsActive = True
                Next i
            Else
                ST(0).BaseWallIsActive = True
            End If


        Else
            myStr = GetTextToChar(e, iend, n)
            ' nres is the last stage index stored in the file, and ST must already hold at least
            ' nres + 1 entries. A negative nres reads no stage flags.
            Dim nres As Integer = CInt(myStr)
            iend = iend + myStr.Length + 2


            If nres >= 0 Then
                For i = 0 To nres
                    myStr = GetTextToChar(e, iend, n)
                    ST(i).BaseWallIsActive = CBool(myStr)
                    iend = iend + myStr.Length + 2
                Next i
            End If
        End If

        If MyVer >= 8.165 Then
            myStr = GetTextToChar(e, iend, n, DIVS)
            W.UseDoubleChannel = CBool(myStr)
            iend = iend + myStr.Length + 1

            myStr = GetTextToChar(e, iend, n)
            W.ChannelOffset = CDbl(myStr)
            iend = iend + myStr.Length + 2
        Else
            W.UseDoubleChannel = False
            ' Older files get double channels switched off, with an offset of 5.
            W.ChannelOffset = 5 'in
        End If

        If MyVer >= 8.183 Then
            ' From here on most reads go through GetTextToCharNew, which is given the delimiter
            ' directly. No manual advance of iend follows these reads.
            Wi.IsSlave = CBool(GetTextToCharNew(e, iend, vbCrLf))
        Else
            Wi.IsSlave = False
        End If

        ' Swater starts as a copy of Sact, and files from 9.047 on replace it with their own
        ' value.
        W.Swater = W.Sact

        If MyVer <= 9.045 Then

            ' Older files do not store the wall type class, so it is derived from the W fields
            ' already parsed above. This call must therefore stay after those reads.
            Dim WType As New WallTypeClass

            W.WallTypeClassIndex = WType.DetermineWallTypeClassInteger(W)
            W.PipeIsCustom = False
            W.PileType = 0

        Else
            W.WallTypeClassIndex = GetTextToCharNew(e, iend, DIVS)
            W.PipeIsCustom = CBool(GetTextToCharNew(e, iend, DIVS))
            W.PileType = GetTextToCharNew(e, iend, vbCrLf)
        End If

        If MyVer >= 9.047 Then
            W.Swater = GetTextToCharNew(e, iend, vbCrLf)
        End If

        If MyVer >= 9.057 Then
            W.PipesIncludeConcreteCap = CBool(GetTextToCharNew(e, iend, vbCrLf))
        Else
            W.PipesIncludeConcreteCap = False
        End If

        If MyVer >= 10.004 Then

            ' Files from 10.004 store a second sheet pile and its extra data. Older files copy the
            ' main sheet pile into CombinedSheet.
            iend = StringToSheetPile(e, iend, W.CombinedSheet, DIVS, MyVer)
            CombinedSheetPileAdditionalData_FromString(e, W.CombinedSheetData, MyVer, DIVS, iend)

        Else
            W.CombinedSheet = W.Sheet
        End If

        ' The tolerance limits are read for every version. MyVer is passed on so that the reader
        ' can pick the layout itself.
        StringToToleranceLimits(e, Wi.CIRC_TOL, DIVS, MyVer, iend, P3.GeneralInfo)

        If MyVer >= 10.1 Then
            ' An existing settings object is reused when present. Older files always get a new
            ' default object.
            If W.Lag_Settings Is Nothing Then W.Lag_Settings = New LaggingAnalysisSettings
            W.Lag_Settings.FromString(e, DIVS, iend, MyVer)
        Else
            W.Lag_Settings = New LaggingAnalysisSettings
        End If

        If MyVer >= 11.007 Then
            W.Secant_EmptyPile_Different = CBool(GetTextToCharNew(e, iend, DIVS))
            W.Secant_EmptyPile_Size = GetTextToCharNew(e, iend, vbCrLf)
        Else
            W.Secant_EmptyPile_Different = False
            ' Older files use the wall width W.W as the empty pile size.
            W.Secant_EmptyPile_Size = W.W
        End If

        If MyVer >= 11.07 Then
            W.UnreinforcedConcMatIndex = GetTextToCharNew(e, iend, vbCrLf)
        Else
            ' Older files get -1 as the unreinforced concrete material index.
            W.UnreinforcedConcMatIndex = -1
        End If

        If MyVer >= 12.04 Then
            W.Secant_MultipleEmptyPiles = CBool(GetTextToCharNew(e, iend, DIVS))
            W.Secant_NemptyPiles = GetTextToCharNew(e, iend, vbCrLf)
        Else
            W.Secant_MultipleEmptyPiles = False
            W.Secant_NemptyPiles = 1
        End If

        If MyVer >= 12.06 Then
            Wi.OptUseDifferentActiveDelta = CBool(GetTextToCharNew(e, iend, DIVS))
            Wi.DFR_A = CDbl(GetTextToCharNew(e, iend, DIVS))
            Wi.DFR_AP = CDbl(GetTextToCharNew(e, iend, vbCrLf))
        Else
            Wi.OptUseDifferentActiveDelta = False
            ' Without separate active values, the active friction values copy DFR and DFRP read
            ' earlier.
            Wi.DFR_A = Wi.DFR
            Wi.DFR_AP = Wi.DFRP
        End If

        ' CutWallFace is cleared first, so only files from 12.3 can switch it on.
        W.CutWallFace = False

        If MyVer >= 12.3 Then
            W.CutWallFace = CBool(GetTextToCharNew(e, iend, vbCrLf))
        End If

        If MyVer >= 12.58 Then
            W.Lag_SteelFy = CDbl(GetTextToCharNew(e, iend, DIVS))
            W.Lag_SteelT = CDbl(GetTextToCharNew(e, iend, vbCrLf))
        Else
            ' Older files take the lagging steel strength from FySteel and use a thickness of 1.
            W.Lag_SteelFy = W.FySteel
            W.Lag_SteelT = (1)
        End If

        ' A new box sheet pile object always replaces the old one. It is filled only from 12.73 on
        ' and keeps its defaults otherwise.
        W.MyBoxSheet = New BoxSheetPile
        If MyVer >= 12.73 Then
            W.MyBoxSheet.FromString(e, DIVS, iend, MyVer)
        End If

        W.TimberMatIndex = 0
        If MyVer >= 12.74 Then
            W.TimberMatIndex = CInt(GetTextToCharNew(e, iend, vbCrLf))
        End If

        ' Older files get ID -1.
        W.ID = -1
        If MyVer >= 12.88 Then
            W.ID = CInt(GetTextToCharNew(e, iend, vbCrLf))
        End If

        ' The secondary pile has no default branch, so older files leave
        ' W.HasReinforcedSecondaryPile and W.SecondaryPile unchanged.
        If MyVer >= 17.01 Then
            W.HasReinforcedSecondaryPile = CBool(GetTextToCharNew(e, iend, vbCrLf))
            iend = StringToSlab(e, iend, W.SecondaryPile, DIVS, MyVer, P3.GeneralInfo)
        End If

        If MyVer >= 17.02 Then
            Wi.BaseDeltaPercent = CDbl(GetTextToCharNew(e, iend, vbCrLf))
        Else
            Wi.BaseDeltaPercent = 66 'percent base nodes with adhesion
        End If

        ' Older files are treated as vertical walls, with BetaWall = 0.
        If MyVer >= 17.09 Then
            Wi.WallIsInclined = CBool(GetTextToCharNew(e, iend, DIVS))
            Wi.BetaWall = CDbl(GetTextToCharNew(e, iend, vbCrLf))
        Else
            Wi.WallIsInclined = False
            Wi.BetaWall = 0
        End If

        ' The tag starts as a single space. Older files get a fresh tag from the project only when
        ' optionSetTags is set.
        W.Tag = " "
        If MyVer >= 17.16 Then
            W.Tag = GetTextToCharNew(e, iend, vbCrLf)
        Else
            If optionSetTags = True Then
                W.Tag = P3.SetNextWallSectionTag()
            End If
        End If

        ' Up to 20.03 GFRP is switched off, with material index 0.
        If MyVer <= 20.03 Then
            W.UseGFRP = False
            W.GFRPmatIndex = 0
        Else
            W.UseGFRP = CBool(GetTextToCharNew(e, iend, DIVS))
            W.GFRPmatIndex = CInt(GetTextToCharNew(e, iend, vbCrLf))
        End If

        ' The returned position lets the caller go on reading whatever follows this wall in e.
        Return iend

    End Function


End Module
