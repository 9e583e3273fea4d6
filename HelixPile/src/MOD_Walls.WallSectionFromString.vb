' Rebuilds one wall section from a text buffer by reading delimited tokens in a fixed order from a
' running character position. StringToWall walks e from nSt and pulls each token up to DIVS or a
' line break. For the older fields it advances the position itself. The slab, sheet-pile,
' steel-beam, user-beam, tolerance, lagging and box-sheet readers instead take the position and
' carry it forward. Most values land in W, some in the local WallInstance WS, and the file version
' MyVer decides which blocks exist, with older files getting fixed defaults or values derived from
' fields already read.
Partial Module MOD_Walls


    Partial Public Class Wall
        ''' <summary>
        ''' Returns the character index just past the last field consumed, so callers can chain
        ''' section reads; W is filled in place. The blocks are laid out in ascending version order
        ''' and each is read only when MyVer reaches its threshold, so inserting or reordering a
        ''' read shifts every later field. A token that can't be converted raises from CInt or from
        ''' the assignment's implicit conversion.
        ''' </summary>
        Function StringToWall(ByRef e As String, ByRef W As Wall, ByVal MyVer As Double, ByRef DIVS As String, ByRef nSt As Integer, ByRef optionSetTags As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Integer
            Dim SS As String
            ' Last valid index of e, passed to GetTextToChar as the upper bound of each search.
            Dim l As Integer = e.Length - 1

            Dim n As Integer
            Dim NumSlab As Integer
            Dim WS As New WallInstance
            Dim i As Integer
            Dim i2 As Integer

            'Beam

            i2 = nSt

            ' The name fills a whole line, read from the starting position nSt.
            W.Name = GetTextToChar(e, i2, l, vbNewLine, True)

            SS = W.Name.ToString
            ' Each read advances i2 by the token length plus the delimiter width: 2 for vbNewLine
            ' (CR LF) and 1 for DIVS, which the code therefore treats as one character. The length
            ' is measured from the assigned value converted back with ToString. Example: name W1
            ' read at i2 = 10 moves i2 to 14.
            i2 = i2 + SS.Length + 2


            ' This line holds seventeen values: sixteen ended by DIVS and W.W ended by the line
            ' break. Section properties go into W, and instance geometry such as X, Top, Nd and L
            ' goes into WS.
            WS.X = GetTextToChar(e, i2, l, DIVS, True)
            SS = WS.X.ToString
            i2 = i2 + SS.Length + 1

            WS.Top = GetTextToChar(e, i2, l, DIVS, True)
            SS = WS.Top.ToString
            i2 = i2 + SS.Length + 1

            W.Econc = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.Econc.ToString
            i2 = i2 + SS.Length + 1

            W.Esteel = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.Esteel.ToString
            i2 = i2 + SS.Length + 1

            W.Fc = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.Fc.ToString
            i2 = i2 + SS.Length + 1

            W.FyRebar = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.FyRebar.ToString
            i2 = i2 + SS.Length + 1

            W.FySteel = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.FySteel.ToString
            i2 = i2 + SS.Length + 1

            W.ELpass = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.ELpass.ToString
            i2 = i2 + SS.Length + 1

            WS.Nd = GetTextToChar(e, i2, l, DIVS, True)
            SS = WS.Nd.ToString
            i2 = i2 + SS.Length + 1

            WS.L = GetTextToChar(e, i2, l, DIVS, True)
            SS = WS.L.ToString
            i2 = i2 + SS.Length + 1

            W.Lb = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.Lb.ToString
            i2 = i2 + SS.Length + 1

            W.S = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.S.ToString
            i2 = i2 + SS.Length + 1

            W.Sact = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.Sact.ToString
            i2 = i2 + SS.Length + 1

            W.Spass = GetTextToChar(e, i2, l, DIVS, True)
            SS = W.Spass.ToString
            i2 = i2 + SS.Length + 1


            SS = GetTextToChar(e, i2, l, DIVS, True)
            W.UseElPass = SS
            i2 = i2 + SS.Length + 1

            SS = GetTextToChar(e, i2, l, DIVS, True)
            W.WallType = SS
            i2 = i2 + SS.Length + 1

            ' W.W closes the first data line, hence the step of 2.
            SS = GetTextToChar(e, i2, l, vbNewLine, True)
            W.W = SS
            i2 = i2 + SS.Length + 2


            'Friction and toe resistance
            WS.DFrictionType = GetTextToChar(e, i2, l, DIVS, True)
            SS = WS.DFrictionType.ToString
            i2 = i2 + SS.Length + 1

            ' DFR and DFRP also serve as the defaults for DFR_A and DFR_AP in files older than
            ' 12.06.
            WS.DFR = GetTextToChar(e, i2, l, DIVS, True)
            SS = WS.DFR.ToString
            i2 = i2 + SS.Length + 1

            WS.DFRP = GetTextToChar(e, i2, l, vbNewLine, True)
            SS = WS.DFRP.ToString
            i2 = i2 + SS.Length + 2

            ' Each version gate below reads extra data only when the file is new enough. The gates
            ' are plain Double comparisons, so 8.0743 falls between 8.07 and 8.08.
            If MyVer >= 4 Then
                WS.Y = GetTextToChar(e, i2, l, vbNewLine, True)
                SS = WS.Y.ToString
                i2 = i2 + SS.Length + 2
            End If

            If MyVer >= 6.11 Then
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.UseReinforcement = SS
                i2 = i2 + SS.Length + 2
            End If

            ' Files up to 8.136 hold exactly one diaphragm covering the whole wall; later files
            ' store an index bound and one block per slab.
            If MyVer <= 8.136 Then
                ReDim Preserve W.Diaphragm(0)
                ReDim Preserve W.Lslabsection(0)
                ' With a single diaphragm its section length is the full wall length WS.L read
                ' above.
                W.Lslabsection(0) = WS.L

                ' StringToSlab consumes the slab fields and returns the advanced position.
                i2 = StringToSlab(e, i2, W.Diaphragm(0), DIVS, MyVer, P3.GeneralInfo)
                ' Reinforcement detail for the single slab exists only from 6.14; older files
                ' leave these members as StringToSlab set them.
                If MyVer >= 6.14 Then
                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(0).IsSpiral = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(0).Rv.Name = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(0).Rv.Ast = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(0).Rv.D = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(0).Sh = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, vbNewLine, True)
                    W.Diaphragm(0).Sv = SS
                    i2 = i2 + SS.Length + 2


                End If
            Else
                SS = GetTextToChar(e, i2, l, DIVS, True)
                ' The stored value is the upper index, not a count: 2 yields slabs 0, 1 and 2.
                NumSlab = CInt(SS)
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.UseMultipleSlabs = SS
                i2 = i2 + SS.Length + 2

                ' ReDim Preserve keeps any diaphragm entries W already holds within the new bound.
                ReDim Preserve W.Diaphragm(NumSlab)
                ReDim Preserve W.Lslabsection(NumSlab)

                For i = 0 To NumSlab
                    ' Each slab block begins with its own section length line, then the slab
                    ' fields, then six reinforcement values ended by a line break.
                    SS = GetTextToChar(e, i2, l, vbNewLine, True)
                    W.Lslabsection(i) = SS
                    i2 = i2 + SS.Length + 2

                    i2 = StringToSlab(e, i2, W.Diaphragm(i), DIVS, MyVer, P3.GeneralInfo)
                    ' For Type 0 slabs, Bf and Tw are forced equal to the larger of the two; for
                    ' example, Tw 24 and Bf 18 both become 24.
                    If W.Diaphragm(i).Type = 0 Then
                        W.Diaphragm(i).Bf = Math.Max(W.Diaphragm(i).Tw, W.Diaphragm(i).Bf)
                        W.Diaphragm(i).Tw = W.Diaphragm(i).Bf
                    End If

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(i).IsSpiral = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(i).Rv.Name = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(i).Rv.Ast = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(i).Rv.D = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, DIVS, True)
                    W.Diaphragm(i).Sh = SS
                    i2 = i2 + SS.Length + 1

                    SS = GetTextToChar(e, i2, l, vbNewLine, True)
                    W.Diaphragm(i).Sv = SS
                    i2 = i2 + SS.Length + 2
                Next

            End If

            'Sheet Pile
            i2 = StringToSheetPile(e, i2, W.Sheet, DIVS, MyVer)
            'Steel beam
            i2 = StringToSteelBeam(e, i2, W.Beam, DIVS, MyVer)
            ' DES is copied from the section just parsed by StringToSteelBeam, so this must follow
            ' that call.
            W.Beam.DES = W.Beam.Section

            If MyVer >= 7.04 Then
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                ' Upper index of the user-beam array, the same convention as the slab bound.
                NumSlab = CInt(SS)
                i2 = i2 + SS.Length + 2


                ReDim W.UserBeams(NumSlab)
                For i = 0 To NumSlab
                    i2 = StringToUserBeam(e, i2, W.UserBeams(i), MyVer, DIVS)
                Next
            Else
                ReDim W.UserBeams(0)
                W.UserBeams(0).E = 1
                W.UserBeams(0).ERC1 = 0
                W.UserBeams(0).ERC2 = 0
                W.UserBeams(0).I = 1
                W.UserBeams(0).Ztop = WS.Top
                W.UserBeams(0).Zbot = WS.Top - WS.L
            End If
            If MyVer >= 7.06 Then
                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.SP_ClaysIgnore = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.SP_ClaysM = SS
                i2 = i2 + SS.Length + 2

            Else
                ' Defaults for files before 7.06.
                W.SP_ClaysIgnore = False
                W.SP_ClaysM = 1.5
            End If
            If MyVer >= 8.06 Then
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                Dim dz As Double
                dz = SS '0.1... ex: Z(i) = Z(i-1) - 0.1 ; ( Z is positive down)  

                i2 = i2 + SS.Length + 2
            Else
                ' Older files derive the step from length over Nd rounded to three places; for
                ' example, L 30 and Nd 7 give 4.286.
                Dim dz = Math.Round(WS.L / WS.Nd, 3) 'Rounding to 3 digits
            End If


            ' Up to 8.062 the unit weights come from the project unit system: systems 1 and 2 get
            ' fixed values, and any other value leaves gConc and gSteel as they were.
            If MyVer <= 8.062 Then
                Select Case MyI.UnitSystem
                    Case 1
                        W.gConc = 0.15
                        W.gSteel = 0.49
                    Case 2
                        W.gConc = 25
                        W.gSteel = 76.9
                End Select
            Else

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.gConc = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.gSteel = SS
                i2 = i2 + SS.Length + 2
            End If

            ' Adhesion defaults to 66 before 8.065; BaseDeltaPercent further down uses the same 66
            ' default before 17.02.
            If MyVer < 8.065 Then
                WS.adhesionPer = 66
            Else
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                WS.adhesionPer = SS
                i2 = i2 + SS.Length + 2
            End If

            If MyVer >= 8.07 Then
                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.FcTP = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.UsePlainConcrete = SS
                i2 = i2 + SS.Length + 2
            Else
                W.FcTP = 10
                W.UsePlainConcrete = False
            End If

            ' Each of these single gates either reads its line or sets a fixed default, so the
            ' field is defined for every version.
            If MyVer >= 8.0743 Then
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.FillWConcrete = SS
                i2 = i2 + SS.Length + 2
            Else
                W.FillWConcrete = False
            End If
            If MyVer >= 8.0744 Then
                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.UsePipeThread = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.ThreadReduce = SS
                i2 = i2 + SS.Length + 2
            Else
                W.UsePipeThread = False
                W.ThreadReduce = 50
            End If
            ' There is no else branch, so files before 8.08 leave the three material indexes at
            ' whatever W already holds.
            If MyVer >= 8.08 Then
                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.SteelMatIndex = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.ConcMatIndex = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.ConcSteelIndex = SS
                i2 = i2 + SS.Length + 2

            End If

            If MyVer >= 8.081 Then
                SS = GetTextToChar(e, i2, l, DIVS, True)
                WS.FIX_ROT_bot = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                WS.FIX_ROT_top = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                WS.FIX_TR_bot = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                WS.FIX_TR_top = SS
                i2 = i2 + SS.Length + 2
            Else
                ' Older files default all four fixity flags to True.
                WS.FIX_ROT_bot = True
                WS.FIX_ROT_top = True
                WS.FIX_TR_bot = True
                WS.FIX_TR_top = True
            End If
            If MyVer >= 8.1 Then

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.LagType = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.LagPosition = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.LagIndex_Conc = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.LagIndex_Timber = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.LagPositionUser = SS
                i2 = i2 + SS.Length + 2
            Else
                ' Lagging selections fall back to index and type 0 for files before 8.1.
                W.LagType = 0
                W.LagPosition = 0
                W.LagIndex_Conc = 0
                W.LagIndex_Timber = 0
                W.LagPositionUser = 0
            End If

            If MyVer >= 8.119 Then

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.ConcreteEffectI = SS
                i2 = i2 + SS.Length + 2

            Else
                W.ConcreteEffectI = 25
            End If

            If MyVer >= 8.128 Then
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.LxUnbraced_Subgrade = SS
                i2 = i2 + SS.Length + 2
            Else
                W.LxUnbraced_Subgrade = 5
            End If

            If MyVer >= 8.144 Then

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.UsePileOffset = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.PileOffset = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.PileOffsetRigidBehavior = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.PileOffsetStiffnessFactor = SS
                i2 = i2 + SS.Length + 2

            Else
                W.UsePileOffset = False
                W.PileOffset = 0
                W.PileOffsetRigidBehavior = False
                W.PileOffsetStiffnessFactor = 0
            End If
            If MyVer >= 8.145 Then
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                WS.adhesionPerSu = SS
                i2 = i2 + SS.Length + 2
            Else
                WS.adhesionPerSu = 0
            End If
            ' UseCover is read only after 8.146, the inverse form of the usual gate.
            If MyVer <= 8.146 Then
                W.UseCover = False
            Else
                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.UseCover = SS
                i2 = i2 + SS.Length + 2
            End If

            If MyVer > 8.16 Then

                'In Revision 8.16 Options where Added but they were removed later
                SS = GetTextToChar(e, i2, l, vbNewLine, True)

                ' n is an upper index: n + 1 Boolean lines follow and are read only to move past
                ' them, and a negative n means none.
                n = CInt(SS)
                i2 = i2 + SS.Length + 2
                If n >= 0 Then
                    For i = 0 To n
                        SS = GetTextToChar(e, i2, l, vbNewLine, True)
                        ' CBool raises on text that is neither a Boolean nor a number, so a
                        ' corrupt entry stops the whole read.
                        Dim dum2 As Boolean = CBool(SS)
                        i2 = i2 + SS.Length + 2
                    Next
                End If

            End If
            If MyVer >= 8.165 Then
                SS = GetTextToChar(e, i2, l, DIVS, True)
                W.UseDoubleChannel = SS
                i2 = i2 + SS.Length + 1

                SS = GetTextToChar(e, i2, l, vbNewLine, True)
                W.ChannelOffset = SS
                i2 = i2 + SS.Length + 2

            Else
                W.UseDoubleChannel = False 'Default
                W.ChannelOffset = 5
            End If
            If MyVer >= 8.183 Then
                ' From here most reads use GetTextToCharNew with i2, and no explicit advance
                ' follows them as it does for the GetTextToChar reads.
                WS.IsSlave = GetTextToCharNew(e, i2, vbNewLine)
            Else
                WS.IsSlave = False
            End If
            ' Swater defaults to Sact and is overwritten only for files from 9.047.
            W.Swater = W.Sact 'Default
            If MyVer <= 9.045 Then
                Dim WTC As New WallTypeClass
                ' Up to 9.045 the wall type class is computed from W as filled so far, so this
                ' must stay after the fields it may inspect.
                W.WallTypeClassIndex = WTC.DetermineWallTypeClassInteger(W)
                W.PipeIsCustom = False
                W.PileType = 0
            Else

                W.WallTypeClassIndex = GetTextToCharNew(e, i2, DIVS)
                W.PipeIsCustom = GetTextToCharNew(e, i2, DIVS)
                W.PileType = GetTextToCharNew(e, i2, vbNewLine)
            End If
            If MyVer >= 9.047 Then

                W.Swater = GetTextToCharNew(e, i2, vbNewLine)
            End If
            If MyVer >= 9.057 Then

                W.PipesIncludeConcreteCap = GetTextToCharNew(e, i2, vbNewLine)
            Else

                W.PipesIncludeConcreteCap = False
            End If
            If MyVer >= 10.004 Then
                ' From 10.004 a second sheet pile and its extra data follow; older files assign
                ' Sheet to CombinedSheet.
                i2 = StringToSheetPile(e, i2, W.CombinedSheet, DIVS, MyVer)

                CombinedSheetPileAdditionalData_FromString(e, W.CombinedSheetData, MyVer, DIVS, i2)
            Else
                W.CombinedSheet = W.Sheet
            End If

            ' Called for every version, unlike the gated blocks around it.
            StringToToleranceLimits(e, WS.CIRC_TOL, DIVS, MyVer, i2, MyI)

            If MyVer >= 10.1 Then
                ' An existing settings object on W is reused and filled; older files always get a
                ' fresh one.
                If W.Lag_Settings Is Nothing Then W.Lag_Settings = New LaggingAnalysisSettings
                W.Lag_Settings.FromString(e, DIVS, i2, MyVer)
            Else
                W.Lag_Settings = New LaggingAnalysisSettings
            End If
            If MyVer >= 11.007 Then
                W.Secant_EmptyPile_Different = GetTextToCharNew(e, i2, DIVS)
                W.Secant_EmptyPile_Size = GetTextToCharNew(e, i2, vbNewLine)
            Else
                W.Secant_EmptyPile_Different = False
                ' Older files size the empty secant pile like the wall width W.W.
                W.Secant_EmptyPile_Size = W.W
            End If
            If MyVer >= 11.07 Then
                W.UnreinforcedConcMatIndex = GetTextToCharNew(e, i2, vbNewLine)
            Else
                ' Older files get -1 here, while TimberMatIndex below defaults to 0.
                W.UnreinforcedConcMatIndex = -1
            End If
            If MyVer >= 12.04 Then
                W.Secant_MultipleEmptyPiles = GetTextToCharNew(e, i2, DIVS)
                W.Secant_NemptyPiles = GetTextToCharNew(e, i2, vbNewLine)
            Else
                W.Secant_MultipleEmptyPiles = False
                W.Secant_NemptyPiles = 1
            End If


            If MyVer >= 12.06 Then
                WS.OptUseDifferentActiveDelta = GetTextToCharNew(e, i2, DIVS)
                WS.DFR_A = GetTextToCharNew(e, i2, DIVS)
                WS.DFR_AP = GetTextToCharNew(e, i2, vbNewLine)
            Else
                WS.OptUseDifferentActiveDelta = False
                WS.DFR_A = WS.DFR
                WS.DFR_AP = WS.DFRP
            End If

            ' The default is set before the gate so only newer files overwrite it; the same
            ' pattern follows for TimberMatIndex and ID.
            W.CutWallFace = False
            If MyVer >= 12.3 Then
                W.CutWallFace = GetTextToCharNew(e, i2, vbNewLine)
            End If
            If MyVer >= 12.58 Then
                W.Lag_SteelFy = GetTextToCharNew(e, i2, DIVS)
                W.Lag_SteelT = GetTextToCharNew(e, i2, vbNewLine)
            Else
                W.Lag_SteelFy = W.FySteel
                W.Lag_SteelT = 1
            End If
            ' A new BoxSheetPile replaces any previous one for every version, and only files from
            ' 12.73 fill it from the text.
            W.MyBoxSheet = New BoxSheetPile
            If MyVer >= 12.73 Then

                W.MyBoxSheet.FromString(e, DIVS, i2, MyVer)

            End If
            W.TimberMatIndex = 0
            If MyVer >= 12.74 Then
                W.TimberMatIndex = GetTextToCharNew(e, i2, vbNewLine)
            End If
            W.ID = -1
            If MyVer >= 12.88 Then
                W.ID = GetTextToCharNew(e, i2, vbNewLine)
            End If
            If MyVer >= 17.01 Then
                W.HasReinforcedSecondaryPile = GetTextToCharNew(e, i2, vbNewLine)
                ' From 17.01 a flag line is followed by a full slab block for the secondary pile,
                ' read whatever the flag holds.
                i2 = StringToSlab(e, i2, W.SecondaryPile, DIVS, MyVer, P3.GeneralInfo)
            End If
            If MyVer >= 17.02 Then
                WS.BaseDeltaPercent = GetTextToCharNew(e, i2, vbNewLine)
            Else
                WS.BaseDeltaPercent = 66
            End If
            If MyVer >= 17.09 Then
                WS.WallIsInclined = GetTextToCharNew(e, i2, DIVS)
                WS.BetaWall = GetTextToCharNew(e, i2, vbNewLine)
            Else
                WS.WallIsInclined = False
                WS.BetaWall = 0
            End If
            ' Tag starts as a single space; files from 17.16 store it. For older ones P3 supplies
            ' the next tag only when optionSetTags is True; otherwise the space stays.
            W.Tag = " "
            If MyVer >= 17.16 Then 'TAG saved anyway or not...
                W.Tag = GetTextToCharNew(e, i2, vbNewLine)
            Else
                If optionSetTags = True Then
                    W.Tag = P3.SetNextWallSectionTag()
                End If
            End If

            ' GFRP fields exist only in files after 20.03; older ones get GFRP off and index 0.
            If MyVer <= 20.03 Then
                W.UseGFRP = False
                W.GFRPmatIndex = 0
            Else
                W.UseGFRP = GetTextToCharNew(e, i2, DIVS)
                W.GFRPmatIndex = GetTextToCharNew(e, i2, vbNewLine)
            End If
            ' The value returned is the final i2, including moves made inside the helper calls.
            StringToWall = i2

        End Function

    End Class

End Module
