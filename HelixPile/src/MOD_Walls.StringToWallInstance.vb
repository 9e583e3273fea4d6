' Parses one wall section of a saved project text into a fresh Wall W and its placement Wi, moving
' a character cursor through the string one field at a time and returning where the next section
' starts. After GetTextToChar the cursor is advanced by hand: by the field length plus 1 when the
' field ends at DIVS, or plus 2 when it ends at vbCrLf. GetTextToCharNew calls have no manual
' advance, so they rely on the helper to move nSTART. Nested blocks go to StringToSlab,
' StringToSheetPile, StringToSteelBeam, StringToUserBeam and the FromString methods. Each version
' gate either reads its fields or fills defaults. The stage list ST is shared project state and
' can be grown or trimmed here. Option Strict Off is what lets text be assigned straight into
' numeric and Boolean members.
Option Strict Off
Imports HelixPile.ModMain
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_BoxSheetPiles

Partial Module MOD_Walls

    ''' <summary>
    ''' Reads one wall section from the project text e, starting at nST, into a new wall W and its
    ''' placement Wi, and returns the position just past the last field read. Fields on a line are
    ''' split by DIVS and each line ends with vbCrLf. Every version gate below must stay in the
    ''' same order as the writer, or all later fields shift.
    ''' </summary>
    Public Function StringToWallInstance(ByRef e As String, ByVal nST As Integer, MyVer As Double, ByRef DIVS As String, ByVal optionSetTags As Boolean,
                                         ByRef Wi As WallInstance, ByRef ST As List(Of Stage), ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep, ByRef W As Wall) As Integer
        ' W is replaced by a new Wall, but Wi is not reset, so any Wi member not assigned below
        ' keeps the value the caller passed in.
        W = New Wall
        Dim TMPstring, TMPname As String
        Dim n, i As Integer

        ' l is the last valid index of e and is passed to GetTextToChar as the search limit.
        Dim l As Integer = e.Length - 1

        Dim nSTART As Integer = nST

        ' The first line holds only the instance name. Example: nST = 100 and a name of "Wall 1"
        ' (6 characters) gives 100 + 6 + 2 = 108, the start of the next line.
        Wi.Name = GetTextToChar(e, nSTART, l, vbCrLf,)
        TMPname = Wi.Name.ToString
        nSTART = nSTART + TMPname.Length + 2

        ' These four fields use GetTextToCharNew and have no manual advance, so the helper must
        ' leave nSTART just past each DIVS.
        Wi.X = GetTextToCharNew(e, nSTART, DIVS)
        Wi.Top = GetTextToCharNew(e, nSTART, DIVS)
        W.Econc = GetTextToCharNew(e, nSTART, DIVS)
        W.Esteel = GetTextToCharNew(e, nSTART, DIVS)
        ' The advance uses the length of W.Fc.ToString, the value after conversion into the
        ' property's type. It therefore assumes the value prints back with the same number of
        ' characters as the text that was read. Example: "25" becomes 25, prints as "25", and the
        ' cursor moves 2 + 1 = 3.
        W.Fc = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = W.Fc.ToString
        nSTART = nSTART + TMPstring.Length + 1

        W.FyRebar = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = W.FyRebar.ToString
        nSTART = nSTART + TMPstring.Length + 1

        W.FySteel = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = W.FySteel.ToString
        nSTART = nSTART + TMPstring.Length + 1

        Wi.ELpass = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = Wi.ELpass.ToString
        nSTART = nSTART + TMPstring.Length + 1

        Wi.Nd = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = Wi.Nd.ToString
        nSTART = nSTART + TMPstring.Length + 1


        Wi.L = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = Wi.L.ToString
        nSTART = nSTART + TMPstring.Length + 1

        W.Lb = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = W.Lb.ToString
        nSTART = nSTART + TMPstring.Length + 1

        W.S = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = W.S.ToString
        nSTART = nSTART + TMPstring.Length + 1

        W.Sact = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = W.Sact.ToString
        nSTART = nSTART + TMPstring.Length + 1

        W.Spass = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = W.Spass.ToString
        nSTART = nSTART + TMPstring.Length + 1

        ' From here the raw text length is used instead of the re-stringified member, so the
        ' advance does not depend on how the member's type prints the value.
        TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
        Wi.UseElPass = TMPstring
        nSTART = nSTART + TMPstring.Length + 1

        TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
        W.WallType = TMPstring
        nSTART = nSTART + TMPstring.Length + 1

        ' W.W closes the first data line, so the cursor skips the two vbCrLf characters.
        TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
        W.W = TMPstring
        nSTART = nSTART + TMPstring.Length + 2


        ' The friction line has three fields, and DFRP ends it with vbCrLf.
        Wi.DFrictionType = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = Wi.DFrictionType.ToString
        nSTART = nSTART + TMPstring.Length + 1

        Wi.DFR = GetTextToChar(e, nSTART, l, DIVS,)
        TMPstring = Wi.DFR.ToString
        nSTART = nSTART + TMPstring.Length + 1

        Wi.DFRP = GetTextToChar(e, nSTART, l, vbCrLf,)
        TMPstring = Wi.DFRP.ToString
        nSTART = nSTART + TMPstring.Length + 2

        ' Files from version 4 onward carry Y on its own line. Older files leave Wi.Y unchanged.
        If MyVer >= 4 Then
            Wi.Y = GetTextToChar(e, nSTART, l, vbCrLf,)
            TMPstring = Wi.Y.ToString
            nSTART = nSTART + TMPstring.Length + 2
        End If

        ' UseReinforcement has its own line from 6.11 onward.
        If MyVer >= 6.11 Then
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.UseReinforcement = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        End If

        ' Files up to 8.136 store exactly one slab. ReDim Preserve to upper bound 0 gives a
        ' one-element array, and that slab's section length is taken as the whole instance length
        ' Wi.L.
        If MyVer <= 8.136 Then
            ReDim Preserve W.Diaphragm(0)
            ReDim Preserve W.Lslabsection(0)
            W.Lslabsection(0) = Wi.L

            ' StringToSlab returns the position after the slab block, so its result replaces
            ' nSTART.
            nSTART = StringToSlab(e, nSTART, W.Diaphragm(0), DIVS, MyVer, P3.GeneralInfo)

            ' From 6.14 to 8.136, one extra reinforcement line follows the single slab. Before
            ' 6.14 these members keep whatever StringToSlab set.
            If MyVer >= 6.14 Then
                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(0).IsSpiral = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(0).Rv.Name = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(0).Rv.Ast = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(0).Rv.D = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(0).Sh = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
                W.Diaphragm(0).Sv = TMPstring
                nSTART = nSTART + TMPstring.Length + 2
            End If

        Else
            ' Newer files start with a count line. The count is used as an upper bound, so
            ' nDiaphragms = 2 reads slabs 0, 1 and 2, which is three blocks.
            Dim nDiaphragms As Integer

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            nDiaphragms = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.UseMultipleSlabs = TMPstring
            nSTART = nSTART + TMPstring.Length + 2

            ' The arrays are sized from the count before the loop, so each index in 0..nDiaphragms
            ' exists when the loop writes it.
            ReDim Preserve W.Diaphragm(nDiaphragms)
            ReDim Preserve W.Lslabsection(nDiaphragms)

            ' Each slab is stored as its section length line, then the StringToSlab block, then
            ' one reinforcement line. This order must match the file.
            For i = 0 To nDiaphragms
                TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
                W.Lslabsection(i) = TMPstring
                nSTART = nSTART + TMPstring.Length + 2

                nSTART = StringToSlab(e, nSTART, W.Diaphragm(i), DIVS, MyVer, P3.GeneralInfo)

                ' For Type 0 slabs, Bf and Tw are both set to the larger of the two. Example: Tw
                ' 0.8 and Bf 0.6 both become 0.8.
                If W.Diaphragm(i).Type = 0 Then
                    W.Diaphragm(i).Bf = Math.Max(W.Diaphragm(i).Tw, W.Diaphragm(i).Bf)
                    W.Diaphragm(i).Tw = W.Diaphragm(i).Bf
                End If
                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(i).IsSpiral = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(i).Rv.Name = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(i).Rv.Ast = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(i).Rv.D = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
                W.Diaphragm(i).Sh = TMPstring
                nSTART = nSTART + TMPstring.Length + 1

                TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
                W.Diaphragm(i).Sv = TMPstring
                nSTART = nSTART + TMPstring.Length + 2
            Next i
        End If

        ' The sheet pile and steel beam blocks are read for every version. Each helper returns the
        ' position after its own block.
        nSTART = StringToSheetPile(e, nSTART, W.Sheet, DIVS, MyVer)
        nSTART = StringToSteelBeam(e, nSTART, W.Beam, DIVS, MyVer)

        W.Beam.DES = W.Beam.Section 'Load DES section from Section automatically. This is to ensure WALLS from older versions of Pile have working sections

        ' Files before 7.04 have no user beams, so one default beam spanning from Top down to Top
        ' − L is built. Example: Top 0 and L 12 give Ztop 0 and Zbot −12.
        If MyVer < 7.04 Then
            ReDim W.UserBeams(0)
            W.UserBeams(0).E = 1
            W.UserBeams(0).ERC1 = 0
            W.UserBeams(0).ERC2 = 0
            W.UserBeams(0).I = 1
            W.UserBeams(0).Ztop = Wi.Top
            W.UserBeams(0).Zbot = Wi.Top - Wi.L

        Else
            ' As with slabs, the stored count is an upper bound, so nUserBeams + 1 beams are read
            ' in order.
            Dim nUserBeams As Integer
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            nUserBeams = TMPstring
            nSTART = nSTART + TMPstring.Length + 2

            ReDim W.UserBeams(nUserBeams)
            For n = 0 To nUserBeams
                nSTART = StringToUserBeam(e, nSTART, W.UserBeams(n), MyVer, DIVS)
            Next n
        End If

        ' The first field is converted through a Boolean local before assignment. Older files get
        ' ignore = False and factor 1.5.
        If MyVer >= 7.06 Then
            Dim b As Boolean

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            b = TMPstring
            W.SP_ClaysIgnore = b
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.SP_ClaysM = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.SP_ClaysIgnore = False
            W.SP_ClaysM = 1.5
        End If
        If MyVer >= 8.06 Then
            Dim al As Double
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            al = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            Dim al As Double
            al = Math.Round(Wi.L / Wi.Nd, 3)
        End If

        ' Up to 8.062, unit weights are defaults chosen by the project's unit system. A unit
        ' system other than 1 or 2 leaves them as the new Wall set them.
        If MyVer <= 8.062 Then 'Set default values
            Select Case P3.GeneralInfo.UnitSystem
                Case 1
                    W.gConc = 0.15
                    W.gSteel = 0.49
                Case 2
                    W.gConc = 25
                    W.gSteel = 76.9
            End Select
        Else
            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.gConc = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.gSteel = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        End If

        ' Before 8.065 the adhesion percentage defaults to 66.
        If MyVer < 8.065 Then
            Wi.adhesionPer = 66
        Else

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            Wi.adhesionPer = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        End If
        ' From 8.07 a two-field line holds FcTP and the plain-concrete flag. Older files get 10
        ' and False.
        If MyVer >= 8.07 Then
            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.FcTP = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.UsePlainConcrete = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.FcTP = 10
            W.UsePlainConcrete = False
        End If

        ' FillWConcrete has its own line from 8.0743. This gate and the next differ only in the
        ' fourth decimal, so their order matters.
        If MyVer >= 8.0743 Then
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.FillWConcrete = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.FillWConcrete = False
        End If

        ' Older files get no pipe thread and a reduction of 50.
        If MyVer >= 8.0744 Then
            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.UsePipeThread = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.ThreadReduce = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.UsePipeThread = False
            W.ThreadReduce = 50
        End If

        ' This gate has no else branch, so older files leave the three material indices as the new
        ' Wall set them.
        If MyVer >= 8.08 Then
            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.SteelMatIndex = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.ConcMatIndex = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.ConcSteelIndex = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        End If
        ' The four fixity flags come in the order rotation bottom, rotation top, translation
        ' bottom, translation top. Older files fix all four.
        If MyVer >= 8.081 Then
            Dim fb As Boolean

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            fb = TMPstring
            Wi.FIX_ROT_bot = fb
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            fb = TMPstring
            Wi.FIX_ROT_top = fb
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            fb = TMPstring
            Wi.FIX_TR_bot = fb
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            fb = TMPstring
            Wi.FIX_TR_top = fb
            nSTART = nSTART + TMPstring.Length + 2

        Else
            Wi.FIX_ROT_bot = True
            Wi.FIX_ROT_top = True
            Wi.FIX_TR_bot = True
            Wi.FIX_TR_top = True
        End If

        ' The lagging line has five fields. Files before 8.1 get zero for all of them.
        If MyVer >= 8.1 Then

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.LagType = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.LagPosition = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.LagIndex_Conc = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.LagIndex_Timber = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.LagPositionUser = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.LagType = 0
            W.LagPosition = 0
            W.LagIndex_Conc = 0
            W.LagIndex_Timber = 0
            W.LagPositionUser = 0
        End If

        ' Older files get 25 for ConcreteEffectI.
        If MyVer >= 8.119 Then
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.ConcreteEffectI = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.ConcreteEffectI = 25
        End If

        ' Older files get 5 for the unbraced subgrade length.
        If MyVer >= 8.128 Then
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.LxUnbraced_Subgrade = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.LxUnbraced_Subgrade = 5
        End If
        ' The pile offset line has four fields: two Booleans routed through fb, plus the offset
        ' and its stiffness factor. Older files get no offset and zeros.
        If MyVer >= 8.144 Then
            Dim fb As Boolean
            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            fb = TMPstring
            W.UsePileOffset = fb
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            W.PileOffset = TMPstring
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            fb = TMPstring
            W.PileOffsetRigidBehavior = fb
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.PileOffsetStiffnessFactor = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.UsePileOffset = False
            W.PileOffset = 0.0
            W.PileOffsetRigidBehavior = False
            W.PileOffsetStiffnessFactor = 0.0
        End If
        ' Older files get 0 for the undrained adhesion percentage.
        If MyVer >= 8.145 Then
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            Wi.adhesionPerSu = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            Wi.adhesionPerSu = 0
        End If
        ' The gate is written as "<= 8.146", so UseCover is read only from versions above 8.146.
        If MyVer <= 8.146 Then
            W.UseCover = False
        Else
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.UseCover = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        End If
        If MyVer <= 8.16 Then
            'do nothing: the first stage is already at "true"
        Else
            ' nST2 is the highest stage index stored, followed by one activity flag line per
            ' stage. A negative value reads no flags and leaves ST unchanged.
            Dim nST2 As Integer
            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            nST2 = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
            If nST2 >= 0 Then
                For i = 0 To nST2
                    TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
                    ' When the file has more stages than ST, a new Stage named "Stage i" is
                    ' appended before its flag is set, so ST(i) always exists at the assignment.
                    n = ST.Count - 1
                    If i > n Then
                        ST.Add(New Stage With {.Name = "Stage " & i})
                    End If
                    ST(i).BaseWallIsActive = TMPstring
                    nSTART = nSTART + TMPstring.Length + 2
                Next i
                ' Extra stages beyond nST2 are removed, so ST ends with exactly nST2 + 1 entries.
                ' Example: five stages and nST2 = 2 give RemoveRange(3, 2), which drops stages 3
                ' and 4.
                If ST.Count - 1 > nST2 Then ST.RemoveRange(nST2 + 1, ST.Count - 1 - nST2)
            End If
        End If
        ' The double-channel flag goes through a Boolean local. Older files get False and an
        ' offset of 5.
        If MyVer >= 8.165 Then
            Dim Chloads As Boolean
            TMPstring = GetTextToChar(e, nSTART, l, DIVS,)
            Chloads = TMPstring
            W.UseDoubleChannel = Chloads
            nSTART = nSTART + TMPstring.Length + 1

            TMPstring = GetTextToChar(e, nSTART, l, vbCrLf,)
            W.ChannelOffset = TMPstring
            nSTART = nSTART + TMPstring.Length + 2
        Else
            W.UseDoubleChannel = False
            W.ChannelOffset = 5
        End If
        ' IsSlave is read from 8.183 and is False for older files.
        If MyVer >= 8.183 Then
            Wi.IsSlave = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            Wi.IsSlave = False
        End If

        ' Swater starts as a copy of Sact and is replaced only when the file carries its own
        ' value, from 9.047.
        W.Swater = W.Sact
        ' Up to 9.045, the wall type class is derived from the already loaded W, so this must run
        ' after the earlier fields are read. PileType is set to 0.
        If MyVer <= 9.045 Then
            Dim WTC As New WallTypeClass
            W.WallTypeClassIndex = WTC.DetermineWallTypeClassInteger(W)
            W.PipeIsCustom = False
            W.PileType = 0 ' only secant wall pile type existing until then
        Else
            W.WallTypeClassIndex = GetTextToCharNew(e, nSTART, DIVS)
            W.PipeIsCustom = GetTextToCharNew(e, nSTART, DIVS)
            W.PileType = GetTextToCharNew(e, nSTART, vbCrLf)
        End If
        If MyVer >= 9.047 Then
            W.Swater = GetTextToCharNew(e, nSTART, vbCrLf)
        End If
        ' Files before 9.057 get PipesIncludeConcreteCap = False.
        If MyVer >= 9.057 Then
            W.PipesIncludeConcreteCap = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            W.PipesIncludeConcreteCap = False
        End If

        ' From 10.004 a second sheet pile block and its extra data follow. Older files reuse Sheet
        ' as the combined sheet.
        If MyVer >= 10.004 Then
            nSTART = StringToSheetPile(e, nSTART, W.CombinedSheet, DIVS, MyVer)

            ' Reads additional data for combined sheet pile item
            CombinedSheetPileAdditionalData_FromString(e, W.CombinedSheetData, MyVer, DIVS, nSTART)
        Else

            W.CombinedSheet = W.Sheet

        End If

        ' Tolerance limits are processed for every version, with MyVer and MyI passed so the
        ' helper can decide what the file contains.
        StringToToleranceLimits(e, Wi.CIRC_TOL, DIVS, MyVer, nSTART, MyI)

        ' Lagging settings are read only from 10.1. In both branches W.Lag_Settings ends up as an
        ' object.
        If MyVer >= 10.1 Then
            If W.Lag_Settings Is Nothing Then W.Lag_Settings = New LaggingAnalysisSettings
            W.Lag_Settings.FromString(e, DIVS, nSTART, MyVer)
        Else
            W.Lag_Settings = New LaggingAnalysisSettings
        End If

        ' Before 11.007, the empty-pile size defaults to the wall width W.W.
        If MyVer >= 11.007 Then
            W.Secant_EmptyPile_Different = GetTextToCharNew(e, nSTART, DIVS)
            W.Secant_EmptyPile_Size = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            W.Secant_EmptyPile_Different = False
            W.Secant_EmptyPile_Size = W.W
        End If

        ' Older files get −1 for UnreinforcedConcMatIndex.
        If MyVer >= 11.07 Then
            W.UnreinforcedConcMatIndex = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            W.UnreinforcedConcMatIndex = -1
        End If

        If MyVer >= 12.04 Then
            W.Secant_MultipleEmptyPiles = GetTextToCharNew(e, nSTART, DIVS)
            W.Secant_NemptyPiles = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            W.Secant_MultipleEmptyPiles = False
            W.Secant_NemptyPiles = 1
        End If

        ' Before 12.06 there is no separate active friction, so DFR_A and DFR_AP copy DFR and
        ' DFRP.
        If MyVer >= 12.06 Then

            Wi.OptUseDifferentActiveDelta = GetTextToCharNew(e, nSTART, DIVS)
            Wi.DFR_A = GetTextToCharNew(e, nSTART, DIVS)
            Wi.DFR_AP = GetTextToCharNew(e, nSTART, vbCrLf)

        Else
            Wi.OptUseDifferentActiveDelta = False
            Wi.DFR_A = Wi.DFR
            Wi.DFR_AP = Wi.DFRP

        End If


        ' CutWallFace defaults to False before the gate and is overwritten only from 12.3.
        W.CutWallFace = False
        If MyVer >= 12.3 Then
            W.CutWallFace = GetTextToCharNew(e, nSTART, vbCrLf)
        End If

        ' Older files take the lagging steel yield from the wall's FySteel.
        If MyVer >= 12.58 Then
            W.Lag_SteelFy = GetTextToCharNew(e, nSTART, DIVS)
            W.Lag_SteelT = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            W.Lag_SteelFy = W.FySteel
            W.Lag_SteelT = 1.0 ' [mm]
        End If

        ' A new BoxSheetPile is always created. It is filled from the text only from 12.73 and
        ' otherwise keeps its constructed values.
        W.MyBoxSheet = New BoxSheetPile
        If MyVer >= 12.73 Then
            W.MyBoxSheet.FromString(e, DIVS, nSTART, MyVer)

        End If

        W.TimberMatIndex = 0 ' deepex material index, not deepex material list index
        If MyVer >= 12.74 Then
            W.TimberMatIndex = GetTextToCharNew(e, nSTART, vbCrLf)
        End If

        ' ID is −1 unless the file carries one, from 12.88.
        W.ID = -1
        If MyVer >= 12.88 Then
            W.ID = GetTextToCharNew(e, nSTART, vbCrLf)
        End If

        ' From 17.01 a flag line is followed by a full slab block for the secondary pile, read by
        ' the same StringToSlab used for diaphragms.
        If MyVer >= 17.01 Then
            W.HasReinforcedSecondaryPile = GetTextToCharNew(e, nSTART, vbCrLf)
            nSTART = StringToSlab(e, nSTART, W.SecondaryPile, DIVS, MyVer, P3.GeneralInfo)
        End If

        ' Before 17.02 the base friction percentage defaults to 66.
        If MyVer >= 17.02 Then
            Wi.BaseDeltaPercent = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            Wi.BaseDeltaPercent = 66
        End If

        ' Older files are treated as vertical walls, with BetaWall = 0.
        If MyVer >= 17.09 Then
            Wi.WallIsInclined = GetTextToCharNew(e, nSTART, DIVS)
            Wi.BetaWall = GetTextToCharNew(e, nSTART, vbCrLf)
        Else
            Wi.WallIsInclined = False
            Wi.BetaWall = 0
        End If

        ' The tag starts as a single space. From 17.16 it is read from the file. For older files,
        ' optionSetTags = True asks P3 for the next section tag, and otherwise the space remains.
        W.Tag = " "

        If MyVer >= 17.16 Then
            W.Tag = GetTextToCharNew(e, nSTART, vbCrLf)
        ElseIf optionSetTags Then
            W.Tag = P3.SetNextWallSectionTag()
        End If


        ' The GFRP fields are read only from versions above 20.03. Older files get False and index
        ' 0.
        If MyVer <= 20.03 Then
            W.UseGFRP = False
            W.GFRPmatIndex = 0
        Else
            W.UseGFRP = GetTextToCharNew(e, nSTART, DIVS)
            W.GFRPmatIndex = GetTextToCharNew(e, nSTART, vbCrLf)
        End If

        ' The returned position is just past the last field read, ready for the caller's next
        ' section.
        Return nSTART

    End Function



End Module
