' Builds text commands for a wall-analysis input script from project data: soil-parameter changes
' per construction step, prescribed wall conditions, node lines and a fixed sample script. Each
' function returns its lines as a string, and callers concatenate the results, so the order of
' lines in the script follows the order of calls. Both PAR_GenerateSoilChangeCommands overloads
' pick the soil changes active at a given step and pass each matching layer to a per-variable
' PAR_CHANGEcommand_ helper. They differ only in whether the clay flags arrive as one array or as
' a table with one column per change. PAR_ADD_NewNODE keeps a caller-owned array of node
' elevations in step with the NODE lines it emits, so the same array must be passed on every call
' for one wall.
Partial Module MOD_NL

    ''' <summary>
    ''' Returns a single comment line made of '*' and a newline; the arguments do not change the
    ''' result.
    ''' </summary>
    Public Function PAR_GEN_NODES(ByRef SR As List(Of MOD_StripSurcharges.Surcharge), ByRef LP As List(Of MOD_LineLoads.LineLoad), ByVal nST As Integer, ByRef PR As List(Of MOD_PrescribedConditions.PrescribedLoad), ByVal Windex As Integer, Wname As String, ByRef MyW As MOD_WallResults.WallInstance) As String
        Dim cmd As String = ""
        Dim curFR As String = ""
        If cmd = "" Then cmd = "*" & vbNewLine

        Return cmd
    End Function
    ''' <summary>
    ''' Appends elevation Z to myNZ unless an equal value is already stored, and returns the
    ''' matching NODE line, or an empty string for a duplicate. The node number is the array index
    ''' the value lands at, so numbering starts at 0 and grows by one per distinct elevation.
    ''' Example: myNZ = {0, -2.5} and Z = -5 give M = 2 and the line 'NODE 2 &lt;Wname&gt; -5'; a
    ''' second call with -5 returns ''.
    ''' </summary>
    Public Function PAR_ADD_NewNODE(ByRef Z As Double, ByRef myNZ() As Double, ByRef Wname As String) As String
        Dim i As Integer
        Dim M As Integer
        Dim out As String = ""

        Try
            ' GetUpperBound throws when myNZ is Nothing, which sends the first call for a wall
            ' into the Catch block.
            M = myNZ.GetUpperBound(0)
            For i = 0 To M
                ' Exact Double equality decides what counts as a duplicate; Exit Try skips the
                ' append and leaves out empty.
                If myNZ(i) = Z Then Exit Try
            Next

            M = M + 1
            ' Because myNZ is ByRef, the caller's variable now refers to the grown array.
            ReDim Preserve myNZ(M)
            myNZ(M) = Z
            ' The & operator formats Z with the current culture's number format.
            out = "NODE " & M & " " & Wname & " " & Z & vbNewLine

        Catch ex As Exception
            ' Starts a one-element array that holds Z as node 0.
            M = 0
            ReDim Preserve myNZ(M)
            myNZ(M) = Z
            out = "NODE " & M & " " & Wname & " " & Z & vbNewLine
        End Try
        Return out
    End Function
    ''' <summary>
    ''' Emits one 'prescribe' line for each contiguous run of active stages of each load. The fields
    ''' are wall name, Z, direction, scaled value, REL or ABS, first stage and last stage, with
    ''' stages numbered from 1. Loads with iDIR = 3 are skipped. An exception ends the loop but
    ''' keeps the lines already built.
    ''' </summary>
    Public Function PAR_ADD_PRESCRIBED(ByRef PR As List(Of MOD_PrescribedConditions.PrescribedLoad), ByRef Wnames() As String, ByVal MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As String
        Dim cmd As String = ""
        Dim curFR As String = ""
        Dim i As Integer, j As Integer, n As Integer, nm As Integer
        Dim UMlength As String = ""
        Dim FACTOR As Double = -1.0
        Try
            n = PR.Count() - 1
            If n < 0 Then Return ""
            ' The stage count comes from the first load only, so every load's IsActive array needs
            ' at least this upper bound. A shorter array throws inside the loop and stops output
            ' at that load.
            nm = PR(0).IsActive.GetUpperBound(0)
            For j = 0 To n

                If Not ((PR(j).iDIR = 3)) Then
                    ' Type 0 maps to REL and 1 maps to ABS; any other value keeps the text left by
                    ' the previous load.
                    Select Case PR(j).Type
                        Case 0
                            UMlength = "REL"
                        Case 1
                            UMlength = "ABS"
                    End Select
                    ' Sets the divisor for VAL: direction 1 uses MyI.ConvLD and direction 2 uses
                    ' 1.
                    Select Case PR(j).iDIR
                        Case 1
                            FACTOR = MyI.ConvLD
                        Case 2
                            FACTOR = 1
                    End Select

                    ' When MyU is 1 or 2, this block replaces the divisor chosen above: 12 (MyU 1)
                    ' or 100 (MyU 2) for direction 1, and 1 for direction 2. Example: VAL = 24,
                    ' iDIR = 1 and MyU = 1 write 2. Any other MyU keeps ConvLD.
                    Select Case MyU
                        Case 1
                            Select Case PR(j).iDIR
                                Case 1
                                    FACTOR = 12
                                Case 2
                                    FACTOR = 1
                            End Select
                        Case 2
                            Select Case PR(j).iDIR
                                Case 1
                                    FACTOR = 100
                                Case 2
                                    FACTOR = 1
                            End Select
                    End Select

                    ' ST_START holds the first active stage of the current run and ST_STOP its
                    ' last; both go back to -1 after each emitted line.
                    Dim ST_START As Integer = -1, ST_STOP As Integer = -1
                    For i = 0 To nm
                        If PR(j).IsActive(i) And ST_START < 0 Then ST_START = i
                        If ST_START >= 0 Then
                            ' Trace with IsActive = {F, T, T, F, T} and nm = 4: a run starts at i
                            ' = 1, and i = 3 closes it with ST_STOP = 2, emitting stages 2 to 3.
                            ' At i = 4 a run starts and the i = nm check closes it at once,
                            ' emitting 5 to 5.
                            If Not PR(j).IsActive(i) Then ST_STOP = i - 1
                            If PR(j).IsActive(i) And i = nm Then ST_STOP = nm
                        End If
                        If ST_START >= 0 And ST_STOP >= 0 Then
                            ' Wnames is indexed by the load's WallIndex, so it must cover every
                            ' wall the loads refer to.
                            cmd = cmd & "prescribe " & Wnames(PR(j).WallIndex) & " " & PR(j).Z & " " & PR(j).iDIR & " " & PR(j).VAL / FACTOR & " " & UMlength & " " & ST_START + 1 & " " & ST_STOP + 1 & vbNewLine
                            ST_START = -1 : ST_STOP = -1
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Returns a fixed example input script in kN and metres: header comments, one wall with soil
    ''' on both sides, a row of prescribe lines, a concrete beam, one clay layer and ten
    ''' construction steps. Project data does not affect the result, which ends with '*' and no
    ''' trailing newline.
    ''' </summary>
    Public Function PAR_Sample() As String
        Dim OUTSTR As String = ""
        OUTSTR = OUTSTR & "* Paratie for Windows version 6.2 " & vbNewLine
        OUTSTR = OUTSTR & "* Filename= <c:\program files\ceas\paratie6.2\samples\boston  blue  clay\c1_bostonblueclay-26-4000-5_hist00.d>  Date= 09/Jan/07 12:40:33" & vbNewLine
        OUTSTR = OUTSTR & "* project with run time parameters" & vbNewLine
        OUTSTR = OUTSTR & "* Force=kN Lenght=m" & vbNewLine
        OUTSTR = OUTSTR & "*" & vbNewLine
        OUTSTR = OUTSTR & "units m kN" & vbNewLine
        OUTSTR = OUTSTR & "title History 0 - PROPPED CANTILEVER IN BOSTON BLUE CLAY   ." & vbNewLine
        OUTSTR = OUTSTR & "delta 0.25" & vbNewLine
        OUTSTR = OUTSTR & "option param itemax 400" & vbNewLine
        OUTSTR = OUTSTR & " " & vbNewLine
        OUTSTR = OUTSTR & "wall LeftWall 0 -40 0" & vbNewLine
        OUTSTR = OUTSTR & "*" & vbNewLine
        OUTSTR = OUTSTR & "soil UHLeft LeftWall -40 0 1 0" & vbNewLine
        OUTSTR = OUTSTR & "soil DHLeft LeftWall -40 0 2 180" & vbNewLine
        ' The leading '*' turns this whole prescribe line into a comment line, so only the
        ' prescribe lines below it take effect.
        OUTSTR = OUTSTR & "*" & "prescribe LeftWall 0 1 0 REL 3 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -2.5 1 0 REL 3 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -5 1 0 REL 4 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -7.5 1 0 REL 5 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -10 1 0 REL 6 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -12.5 1 0 REL 7 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -15 1 0 REL 8 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -17.5 1 0 REL 9 10" & vbNewLine
        OUTSTR = OUTSTR & "prescribe LeftWall -20 1 0 REL 10 10" & vbNewLine
        OUTSTR = OUTSTR & "*" & vbNewLine
        ' From here on, each piece of text and its vbNewLine are appended in separate statements.
        OUTSTR = OUTSTR & "material concrete 2.3E+007"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "beam wall LeftWall -40 0 concrete 0.9 00 00"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "* Soil Profile"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        ' The layer block opens with ldata and closes with endlayer, with weight, atrest, clay and
        ' moduli lines between them.
        OUTSTR = OUTSTR & "ldata          bostonblueclay 0"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "weight     18 8 10"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "atrest     0.53 0.5 1"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "clay       1 26 0.308 4.262 18 0.408 2.407 10000 50000 0"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "moduli     4000 5 1 0 98.0665 1"  ''k100, pt, p100, nw, pw, critical stability number
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endlayer"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine

        ' Every step block follows the same pattern: step title, setwall, geom, water, endstep,
        ' then a '*' separator line.
        OUTSTR = OUTSTR & "step 1 :  -initial step"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & " setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 0"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 0"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "step 2 :  "
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & " setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        ' The second geom value drops by 2.5 in each later step and reaches -22.5 in step 10,
        ' matching the step titles.
        OUTSTR = OUTSTR & "geom 0 -2.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 0"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "step 3 :  excv at -5, props at 0 and -2.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -5"
        OUTSTR = OUTSTR & vbNewLine
        ' From step 3 on, the second water value rises by 2.5 per step and stays 2.5 below the
        ' magnitude of the geom depth.
        OUTSTR = OUTSTR & "water -2.5 2.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "step 4 :  excv at -7.5, prop at -5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -7.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "step 5 :  excav at -10, prop at -7.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -10"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 7.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "step 6 :  excv at -12.5, prop at -10"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -12.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 10"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "step 7 :  excv at -15, prop at -12.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -15"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 12.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "step 8 :  excv at -17.5, prop at -15"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -17.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 15"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "step 9 :  excv at -20, prop at -17.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -20"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 17.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine

        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "step 10 :  excv at -22.5, prop at -20"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "setwall LeftWall"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "geom 0 -22.5"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "water -2.5 20"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "endstep"
        OUTSTR = OUTSTR & vbNewLine
        OUTSTR = OUTSTR & "*"
        OUTSTR = OUTSTR & vbNewLine
        ' No vbNewLine follows this last separator.
        OUTSTR = OUTSTR & "*"

        Return OUTSTR
    End Function

    ''' <summary>
    ''' Collects the soil-change commands for construction step MyN on wall Windex, using one flag
    ''' array isCL for all changes. It returns them concatenated, or an empty string when nothing
    ''' applies or any exception occurs. Layers are passed to the helpers numbered from 1.
    ''' </summary>
    Public Function PAR_GenerateSoilChangeCommands(ByRef SL As List(Of MOD_SoilChanges.SOIL_CHANGE), ByRef isCL() As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByRef LSi() As Integer, ByVal MyN As Integer, ByVal MyU As Integer, ByVal tempSpace As String, ByRef LayerBaseDes As String, ByRef Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection) As String
        Dim j As Integer, i As Integer, MyLi As Integer
        Dim CMD As String = ""
        Dim tempCMD As String = ""
        Dim MyNL As Integer
        Dim mNapp As Integer
        Try
            ' The upper bound of isCL limits the layer slots scanned below; a Nothing isCL throws
            ' here and gives an empty result.
            mNapp = UBound(isCL)
            MyNL = SL.Count() - 1
            If MyNL < 0 Then Return ""

            Dim NL As Integer = MyB.Nlayers
            Dim BYLAYER As Boolean = False
            For i = 0 To MyNL

                ' When a right wall is in use, AppliedWall 1 keeps the change only for Windex 0, 2
                ' keeps it only for Windex 1, and 0 applies it to both. Without a right wall,
                ' every change passes.
                If DS.UseRightWall Then
                    Select Case SL(i).AppliedWall
                        Case 0
                        Case 1
                            If Windex <> 0 Then Continue For
                        Case 2
                            If Windex <> 1 Then Continue For
                    End Select
                End If

                ' Only changes whose activation step equals MyN are written.
                If SL(i).nACT = MyN Then
                    ' The scan stops at the smaller of the isCL and LSi bounds, so layers beyond
                    ' either array are never matched.
                    For j = 0 To System.Math.Min(mNapp, LSi.GetUpperBound(0))
                        If Not SL(i).IsAppliedToLayer Then

                            ' When matching by soil, every layer j whose soil index equals
                            ' Soil_Index gets its own command, so one change can produce several
                            ' lines. Example: LSi = {3, 5, 3} with Soil_Index 3 gives layers 1 and
                            ' 3.
                            If Not (SL(i).Soil_Index = LSi(j)) Then Continue For
                            MyLi = j + 1
                            BYLAYER = False
                        Else
                            ' When matching by layer, nLayer is used directly as the 1-based layer
                            ' number, and values above the boring's layer count are skipped.
                            If SL(i).nLayer > NL Then Continue For
                            MyLi = SL(i).nLayer
                            BYLAYER = True
                        End If

                        CMD = ""

                        ' VAR picks the helper for the changed parameter; 11 and 12 both go to
                        ' PAR_CHANGEcommand_UBEHAVI. Because tempSpace is prepended, CMD is
                        ' non-empty whenever tempSpace is, even if the helper returns ''.
                        Select Case SL(i).VAR
                            Case 0 ''Gd
                                CMD = tempSpace & PAR_CHANGEcommand_Gd(isCL, MyB, MyLi, SL(i), MyU, LayerBaseDes)
                            Case 1 ''Gb
                                CMD = tempSpace & PAR_CHANGEcommand_Gb(MyB, MyLi, SL(i), MyU, LayerBaseDes)
                            Case 2 ''Gw
                                CMD = tempSpace & PAR_CHANGEcommand_Gw(MyB, MyLi, SL(i), MyU, LayerBaseDes)
                            Case 3 ''c
                                CMD = tempSpace & PAR_CHANGEcommand_COHE(isCL, MyB, MyLi, SL(i), MyU, MyLi, LayerBaseDes, DS.ProjectInfo)
                            Case 4 ''fi
                                CMD = tempSpace & PAR_CHANGEcommand_FR(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)

                            Case 5 ''ka
                                CMD = tempSpace & PAR_CHANGEcommand_KA(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)

                            Case 6 ''kp
                                CMD = tempSpace & PAR_CHANGEcommand_Kp(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)

                            Case 7 ''stifac
                                CMD = tempSpace & PAR_CHANGEcommand_STIFAC(MyB, MyLi, SL(i), LayerBaseDes)

                            Case 8 ''Su
                                CMD = tempSpace & PAR_CHANGEcommand_Su(isCL, MyB, MyLi, SL(i), MyU,
                                                                       MyLi, LayerBaseDes, DS.ProjectInfo)

                            Case 9 ''Eu
                                CMD = tempSpace & PAR_CHANGEcommand_Eu(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)

                            Case 10 ''Kwu
                                CMD = tempSpace & PAR_CHANGEcommand_Kwu(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)

                            Case 11 ''u behavior
                                CMD = tempSpace & PAR_CHANGEcommand_UBEHAVI(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)

                            Case 12 ''me behavior
                                CMD = tempSpace & PAR_CHANGEcommand_UBEHAVI(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)

                            Case 13 ''Permeability
                                CMD = tempSpace & PAR_CHANGEcommand_PERM(MyB, MyLi, SL(i), LayerBaseDes)

                        End Select
                        If Not (CMD = "") Then
                            tempCMD += CMD
                            ' A by-layer change names one fixed layer, so the scan leaves after
                            ' its first command instead of writing the same layer again on every
                            ' j.
                            If BYLAYER Then Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' A failure discards every command gathered so far, not only the current one.
            tempCMD = ""
        End Try
        If Not (tempCMD = "") Then Return tempCMD
        Return ""
    End Function


    ''' <summary>
    ''' Uses the same selection and dispatch as the overload above, but the clay flags come as a
    ''' table. Its first index is the layer slot and its second is the change's position in SL, and
    ''' each change's column is copied into isCL before use.
    ''' </summary>
    Public Function PAR_GenerateSoilChangeCommands(ByRef SL As List(Of MOD_SoilChanges.SOIL_CHANGE), ByRef isCLBASE(,) As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByRef LSi() As Integer, ByVal MyN As Integer, ByVal MyU As Integer, ByVal tempSpace As String, ByRef LayerBaseDes As String, ByRef Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection) As String
        Dim j As Integer, i As Integer, MyLi As Integer
        Dim CMD As String = ""
        Dim tempCMD As String = ""
        Dim MyNL As Integer
        Dim mNapp As Integer
        Dim isCL() As Boolean
        Try
            ' mNapp is the upper bound of the first dimension. The second dimension must reach
            ' SL.Count - 1, or the copy below throws and the whole result becomes ''.
            mNapp = UBound(isCLBASE, 1)
            MyNL = SL.Count() - 1
            If MyNL < 0 Then Return ""

            Dim NL As Integer = MyB.Nlayers
            Dim BYLAYER As Boolean = False
            For i = 0 To MyNL
                ' ReDim without Preserve creates a fresh all-False array for each change; slot 0
                ' is never copied, so isCL(0) stays False.
                ReDim isCL(mNapp)
                ' The copy runs before the wall and step filters, so it also happens for changes
                ' that are then skipped.
                For mN As Integer = 1 To mNapp
                    isCL(mN) = isCLBASE(mN, i)
                Next

                If DS.UseRightWall Then
                    Select Case SL(i).AppliedWall
                        Case 0
                        Case 1
                            If Windex <> 0 Then Continue For
                        Case 2
                            If Windex <> 1 Then Continue For
                    End Select
                End If


                If SL(i).nACT = MyN Then
                    For j = 0 To System.Math.Min(mNapp, LSi.GetUpperBound(0))
                        If Not SL(i).IsAppliedToLayer Then
                            If Not (SL(i).Soil_Index = LSi(j)) Then Continue For
                            MyLi = j + 1
                            BYLAYER = False
                        Else
                            If SL(i).nLayer > NL Then Continue For
                            MyLi = SL(i).nLayer
                            BYLAYER = True
                        End If

                        CMD = ""
                        Select Case SL(i).VAR
                            Case 0 ''Gd
                                CMD = tempSpace & PAR_CHANGEcommand_Gd(isCL, MyB, MyLi, SL(i), MyU, LayerBaseDes)
                            Case 1 ''Gb
                                CMD = tempSpace & PAR_CHANGEcommand_Gb(MyB, MyLi, SL(i), MyU, LayerBaseDes)
                            Case 2 ''Gw
                                CMD = tempSpace & PAR_CHANGEcommand_Gw(MyB, MyLi, SL(i), MyU, LayerBaseDes)
                            Case 3 ''c
                                CMD = tempSpace & PAR_CHANGEcommand_COHE(isCL, MyB, MyLi, SL(i), MyU, MyLi, LayerBaseDes, DS.ProjectInfo)
                            Case 4 '' fi
                                CMD = tempSpace & PAR_CHANGEcommand_FR(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)
                            Case 5 ''ka
                                CMD = tempSpace & PAR_CHANGEcommand_KA(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)
                            Case 6 ''kp
                                CMD = tempSpace & PAR_CHANGEcommand_Kp(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)
                            Case 7 ''stifac
                                CMD = tempSpace & PAR_CHANGEcommand_STIFAC(MyB, MyLi, SL(i), LayerBaseDes)
                            Case 8 ''Su
                                CMD = tempSpace & PAR_CHANGEcommand_Su(isCL, MyB, MyLi, SL(i), MyU, MyLi, LayerBaseDes, DS.ProjectInfo)
                            Case 9 ''Eu
                                CMD = tempSpace & PAR_CHANGEcommand_Eu(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)
                            Case 10 ''Kwu
                                CMD = tempSpace & PAR_CHANGEcommand_Kwu(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)
                            Case 11 ''u behavior
                                CMD = tempSpace & PAR_CHANGEcommand_UBEHAVI(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)
                            Case 12 ''me behavior
                                CMD = tempSpace & PAR_CHANGEcommand_UBEHAVI(isCL, MyB, MyLi, SL(i), MyLi, LayerBaseDes)
                            Case 13 ''Permeability
                                CMD = tempSpace & PAR_CHANGEcommand_PERM(MyB, MyLi, SL(i), LayerBaseDes)

                        End Select
                        If Not (CMD = "") Then
                            tempCMD += CMD
                            If BYLAYER Then Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' As in the other overload, one exception empties the entire result.
            tempCMD = ""
        End Try
        If Not (tempCMD = "") Then Return tempCMD
        Return ""
    End Function

End Module
