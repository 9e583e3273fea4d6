' Writes pieces of a text input deck for a nonlinear wall analysis and reads its results back.
' PAR_AddGeneralMaterials emits one material command per concrete, steel, rebar, user and timber
' entry and fills the caller's label arrays. PAR_AddWeakMaterialCommand later looks labels up in
' those same arrays, so the general materials must be generated first.
' WINPARA_SetDefaultWallMaterial rebuilds a wall's label with the same prefix, index, underscore
' and eight-character rule, so it names one of those material commands. The load and DRED helpers
' each return one command line per call, and PARATIE_getOutFileMessages scans the analysis output
' to set per-stage convergence flags on a design section and build a status message.
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_WallResults
Imports DeepExLinkCsharp
Imports System.Runtime.InteropServices
Imports HelixPile.MOD_DEEPEX_IO
Imports HelixPile.MOD_StripSurcharges
Imports HelixPile.MOD_StageClass
Partial Module MOD_NL

    ''' <summary>
    ''' Each label is prefix, index, underscore and name, with spaces turned into underscores and
    ''' cut to eight characters. For example, concrete 0 named "C 30" gives "CONC_0_C 30", then
    ''' "CONC_0_C_30", then "CONC_0_C". The label arrays are resized to match the material arrays
    ''' and passed back by reference. Each group writes an echo comment with the raw E, then a
    ''' "material label E" line with E scaled by the conversion factor.
    ''' </summary>
    Public Function PAR_AddGeneralMaterials(ByRef MC() As StructuralMaterial, ByRef MST() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef MCS() As String, ByRef MSS() As String, ByRef MRS() As String, ByRef MUSER() As StructuralMaterial, ByRef MUS() As String, OptDefinePoisson As Boolean, ByRef MTIMB() As StructuralMaterial, ByRef MTIMBS() As String) As String
        ' Define general materials
        Dim cc As Integer
        Dim tempSpace5 As String = "     "
        Dim Econv As Double = 1000
        Dim OUT As String = ""
        If MyI.UnitSystem = 1 Then Econv = 144
        If MyI.UnitSystem >= 2 Then Econv = MyI.ConvE

        ' The factor applied to every E below is ConvE times ConvEL, which turns E into force per
        ' length squared.
        Econv = MyI.ConvE * MyI.ConvEL

        Dim POI As String
        OUT = OUT & "*START GENERAL MATERIALS" & vbCrLf
        OUT = OUT & tempSpace5 & "* GENERAL CONCRETE MATERIALS - CONVERTED TO CONSISTENT UNITS WITH FORCE/LENGTH^2" & vbCrLf
        ReDim Preserve MCS(MC.GetUpperBound(0))
        For cc = 0 To MC.GetUpperBound(0)
            MCS(cc) = "CONC_" & cc & "_" & MC(cc).Name
            POI = ""
            MCS(cc) = MCS(cc).Replace(" ", "_")
            MCS(cc) = MCS(cc).Substring(0, Math.Min(MCS(cc).Length, 8))
            OUT = OUT & tempSpace5 & "*Concrete material: " & cc & " Name= " & MC(cc).Name & ", E= " & Math.Round(MC(cc).E, 3) & MyI.UnitFy & vbCrLf
            ' With the Poisson option the material line gains " 0 0 v", with v rounded to three
            ' decimals; only concrete and steel lines get this, never rebar, user or timber.
            If OptDefinePoisson Then POI = " 0 0 " & Math.Round(MC(cc).v, 3)
            OUT = OUT & tempSpace5 & tempSpace5 & "material " & MCS(cc) & " " & MC(cc).E * Econv & POI & vbCrLf & vbCrLf
        Next
        OUT = OUT & tempSpace5 & "* GENERAL STEEL MEMBER MATERIALS - CONVERTED TO CONSISTENT UNITS WITH FORCE/LENGTH^2" & vbCrLf
        ReDim Preserve MSS(MST.GetUpperBound(0))
        For cc = 0 To MST.GetUpperBound(0)
            MSS(cc) = "STEEL_" & cc & "_" & MST(cc).Name
            POI = ""
            MSS(cc) = MSS(cc).Replace(" ", "_")
            ' No Math.Min guard is needed here: "STEEL_" plus index plus "_" is already at least
            ' eight characters, so the cut never overruns. For indices 0 to 9 the label reduces to
            ' e.g. "STEEL_3_".
            MSS(cc) = MSS(cc).Substring(0, 8)
            OUT = OUT & tempSpace5 & "*Steel material: " & cc & " Name= " & MST(cc).Name & ", E= " & Math.Round(MST(cc).E, 3) & MyI.UnitFy & vbCrLf
            If OptDefinePoisson Then POI = " 0 0 " & Math.Round(MST(cc).v, 3)
            OUT = OUT & tempSpace5 & tempSpace5 & "material " & MSS(cc) & " " & MST(cc).E * Econv & POI & vbCrLf & vbCrLf
        Next
        OUT = OUT & "* GENERAL REBAR MATERIALS - CONVERTED TO CONSISTENT UNITS WITH FORCE/LENGTH^2, USED FOR ANCHORS" & vbCrLf
        ReDim Preserve MRS(MREB.GetUpperBound(0))
        For cc = 0 To MREB.GetUpperBound(0)
            MRS(cc) = "REB_" & cc & "_" & MREB(cc).Name
            MRS(cc) = MRS(cc).Replace(" ", "_")
            MRS(cc) = MRS(cc).Substring(0, Math.Min(MRS(cc).Length, 8))
            OUT = OUT & tempSpace5 & "*Rebar material: " & cc & " Name= " & MREB(cc).Name & ", E= " & Math.Round(MREB(cc).E, 3) & MyI.UnitFy & vbCrLf
            OUT = OUT & tempSpace5 & tempSpace5 & "material " & MRS(cc) & " " & MREB(cc).E * Econv & vbCrLf & vbCrLf
        Next

        OUT = OUT & tempSpace5 & "* USER DEFINED MATERIALS - CONVERTED TO CONSISTENT UNITS WITH FORCE/LENGTH^2, USED FOR ANCHORS" & vbCrLf
        ReDim Preserve MUS(MUSER.GetUpperBound(0))
        For cc = 0 To MUSER.GetUpperBound(0)
            ' User labels do not use the material name: index 0 gives "USER_0_U", exactly eight
            ' characters, and index 12 gives "USER_12_U", which is cut to "USER_12_".
            MUS(cc) = "USER_" & cc & "_U"
            MUS(cc) = MUS(cc).Replace(" ", "_")
            MUS(cc) = MUS(cc).Substring(0, 8)
            OUT = OUT & tempSpace5 & "*User material: " & cc & " Name= " & MUSER(cc).Name & ", E= " & Math.Round(MUSER(cc).E, 3) & MyI.UnitFy & vbCrLf
            OUT = OUT & tempSpace5 & tempSpace5 & "material " & MUS(cc) & " " & MUSER(cc).E * Econv & vbCrLf & vbCrLf
        Next
        OUT = OUT & tempSpace5 & "* TIMBER MATERIALS - CONVERTED TO CONSISTENT UNITS WITH FORCE/LENGTH^2, USED FOR ANCHORS" & vbCrLf
        ReDim Preserve MTIMBS(MTIMB.GetUpperBound(0))
        For cc = 0 To MTIMB.GetUpperBound(0)
            MTIMBS(cc) = "TIMB_" & cc & "_" & MTIMB(cc).Name
            MTIMBS(cc) = MTIMBS(cc).Replace(" ", "_")
            MTIMBS(cc) = MTIMBS(cc).Substring(0, Math.Min(MTIMBS(cc).Length, 8))
            OUT = OUT & tempSpace5 & "*Timber material: " & cc & " Name= " & MTIMB(cc).Name & ", E= " & Math.Round(MTIMB(cc).E, 3) & MyI.UnitFy & vbCrLf
            OUT = OUT & tempSpace5 & tempSpace5 & "material " & MTIMBS(cc) & " " & MTIMB(cc).E * Econv & vbCrLf & vbCrLf
        Next
        OUT = OUT & "* END GENERAL MATERIALS " & vbCrLf

        Return OUT
    End Function

    ''' <summary>
    ''' Writes one distributed load line for the wall, with row 1 of z and Qx written first and then
    ''' row 0. Each load is multiplied by LF and rounded to ten decimals, and i picks the surcharge
    ''' column.
    ''' </summary>
    Public Function PAR_AddWallSurcharge(ByRef SUR As Surcharge, ByRef tempSpace1 As String, ByRef i As Integer, ByRef Wname As String, ByRef LF As Double) As String
        Dim OUT As String = ""
        OUT = OUT & tempSpace1 & tempSpace1 & "dload step " & Wname & " " & SUR.z(1, i) & " " & Math.Round(SUR.Qx(1, i) * LF, 10) & " " & SUR.z(0, i) & " " & Math.Round(SUR.Qx(0, i) * LF, 10) & vbCrLf

        Return OUT
    End Function
    ''' <summary>
    ''' Uses the same dload step format as PAR_AddWallSurcharge but with explicit values, bottom
    ''' first and then top. For example, zBot 5, qxBot 2, zTop 0, qxTop 1 and LF 1.5 give "dload
    ''' step W 5 3 0 1.5".
    ''' </summary>
    Public Function PAR_AddWallPressure(ByRef zTop As Double, ByRef zBot As Double, ByRef qxTop As Double, ByRef qxBot As Double, ByRef tempSpace1 As String, ByRef i As Integer, ByRef Wname As String, ByRef LF As Double) As String
        Dim OUT As String = ""
        OUT = OUT & tempSpace1 & tempSpace1 & "dload step " & Wname & " " & zBot & " " & Math.Round(qxBot * LF, 10) & " " & zTop & " " & Math.Round(qxTop * LF, 10) & vbCrLf
        Return OUT
    End Function
    ''' <summary>
    ''' Picks the material label matST and the stiffness Estandard for a wall from its WallType,
    ''' WallTypeClassIndex and ShapeType, returning both by reference. The label follows the naming
    ''' in PAR_AddGeneralMaterials so it matches one of its material commands. Estandard is a
    ''' String, so the numeric E is converted to text on assignment.
    ''' </summary>
    Public Sub WINPARA_SetDefaultWallMaterial(ByRef MyW As Wall, ByRef Windex As Integer, ByRef matST As String, ByRef Estandard As String, ByRef MC() As StructuralMaterial, ByRef MST() As StructuralMaterial, ShapeType As Integer, ByRef MTIMB() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial)
        Dim ncut As Integer
        ' Check that material is within range
        MyW.ConcMatIndex = Math.Min(MyW.ConcMatIndex, MC.GetUpperBound(0))
        MyW.SteelMatIndex = Math.Min(MyW.SteelMatIndex, MST.GetUpperBound(0))
        ' Only the upper bound is clamped, so these three indices cannot exceed their arrays on
        ' the high side when used below.
        MyW.ConcSteelIndex = Math.Min(MyW.ConcSteelIndex, RebarSteel.GetUpperBound(0))

        If ShapeType <> 2 Then
            ' Retaining wall
            Dim IsBStyle As Boolean
            ' WallType 0 with class index 33 or 42, and any WallType 10, take the branch that uses
            ' steel for class index 48 and timber otherwise.
            If MyW.WallType = 0 Then
                If MyW.WallTypeClassIndex = 33 Or MyW.WallTypeClassIndex = 42 Then IsBStyle = True
            ElseIf MyW.WallType = 10 Then
                IsBStyle = True
            End If

            If Not IsBStyle Then
                If MyW.WallType = 4 Then
                    matST = "CONC_" & MyW.ConcMatIndex & "_" & MC(MyW.ConcMatIndex).Name
                    Estandard = MyW.Econc
                ElseIf MyW.WallType = 6 Then ' Check
                    matST = "0_WUSER"
                    Estandard = MyW.UserBeams(0).E
                ElseIf MyW.WallType = 7 Then
                    ' Type 7 always uses concrete material 0 and leaves Estandard as it was passed
                    ' in.
                    matST = "CONC_" & 0 & "_" & MC(0).Name
                Else
                    matST = "STEEL_" & MyW.SteelMatIndex & "_" & MST(MyW.SteelMatIndex).Name
                    Estandard = MyW.Esteel
                    ' Types 0, 2 and 3 default to the steel material but switch to concrete when
                    ' UseReinforcement is set.
                    If MyW.WallType = 2 Or MyW.WallType = 3 Or MyW.WallType = 0 Then
                        If MyW.UseReinforcement Then
                            matST = "CONC_" & MyW.ConcMatIndex & "_" & MC(MyW.ConcMatIndex).Name
                            Estandard = MyW.Econc
                        End If
                    End If
                End If
            Else
                If MyW.WallTypeClassIndex = 48 Then
                    matST = "STEEL_" & MyW.SteelMatIndex & "_" & MST(MyW.SteelMatIndex).Name
                    Estandard = MyW.Esteel
                Else
                    matST = "TIMB_" & MyW.TimberMatIndex & "_" & MTIMB(MyW.TimberMatIndex).Name
                    Estandard = MTIMB(MyW.TimberMatIndex).E
                End If

            End If
        Else    ' Barrette
            ' Shape type 2 uses steel for wall types 1, 8 and 9 and concrete for all other types.
            If MyW.WallType = 1 Or MyW.WallType = 8 Or MyW.WallType = 9 Then
                matST = "STEEL_" & MyW.SteelMatIndex & "_" & MST(MyW.SteelMatIndex).Name
                Estandard = MyW.Esteel
            Else
                matST = "CONC_" & MyW.ConcMatIndex & "_" & MC(MyW.ConcMatIndex).Name
                Estandard = MyW.Econc
            End If

        End If
        ' Applies the same space replacement and eight-character cut as the generated labels, so
        ' "STEEL_1_HP 50" becomes "STEEL_1_".
        matST = matST.Replace(" ", "_")
        ncut = Math.Min(matST.Length, 8)
        matST = matST.Substring(0, ncut)

    End Sub
    ''' <summary>
    ''' Builds the DRED command that scales pressures by spacing ratios Re = Spass/S, Ract = Sact/S
    ''' and Ru = Swater/S, each rounded to four decimals. The explanatory comment lines go to
    ''' CalcString1 by reference, and the command itself is the return value.
    ''' </summary>
    Public Function PAR_Generate_DRED_WALL(ByRef MyW As Wall, ByRef ST As Stage, ByRef MyN As Integer, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef MyWi As MOD_WallResults.WallInstance, ByRef MyI As ProjectInformation) As String
        Dim tempstring As String
        Dim OUT As String
        Dim RED As Boolean = False
        Dim S, Spass, Sact, Re, Ract, Ru As Double
        Dim Zred As Double = 0
        S = MyW.S
        Sact = MyW.Sact
        Spass = MyW.Spass
        Ru = Math.Round(MyW.Swater / S, 4)
        Re = Math.Round(Spass / S, 4)
        Ract = Math.Round(Sact / S, 4)

        ' Only Ru and Re decide whether a DRED is written; with both equal to 1 the function
        ' returns Nothing, which VB string comparison and concatenation treat like an empty
        ' string. Example: S 2, Spass 1, Sact 0.5 and Swater 1 give Re 0.5, Ract 0.25, Ru 0.5 and
        ' "DRED Zred 0.5 0.5 0.25 0.5".
        If Ru <> 1 Or Re <> 1 Then RED = True
        If RED Then
            ' Find Zred
            Zred = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
            If MyWi.UseElPass Then
                Zred = MyWi.ELpass
                ' When a passive elevation is given, Zred comes from ELpass and only stage 0 gets
                ' a DRED; later stages return Nothing and leave CalcString1 untouched.
                If MyN > 0 Then Exit Function
            End If
            ' Add a DRED 
            CalcString1 = tempSpace1 & "*Reduction effects for wall spacing are applied with the Dred command:" & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "* Wall spacing: Horizontal S= " & Math.Round(S, 3) & " " & MyI.UnitL & ", For water pressures Sact= " & Math.Round(Sact, 3) & " " & MyI.UnitL & ", For earth pressures Spass= " & Math.Round(Spass, 3) & " " & MyI.UnitL & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "* Reduction factors Resisting: Earth downhill Re= Sres/S= " & Re & ", Earth uphill Ract= Sact/S= " & Ract & ", Water Ru= Swater/S = " & Ru & vbCrLf
            Dim s25 As String
            s25 = tempSpace1 & "* DRED   Zred     Re    Ru.down    Ract   Ru.uphill " & vbCrLf
            CalcString1 = CalcString1 & s25
            ' Ru is written twice, once for the downhill side and once for the uphill side,
            ' matching the column header in s25.
            tempstring = tempSpace1 & "DRED " & Zred & " " & Re & " " & Ru & " " & Ract & " " & Ru & vbCrLf
        End If
        If tempstring <> "" Then OUT = tempstring
        Return OUT
    End Function

    '=================================================================================
    '======================== PARATIE NL FUNCTIONS =====================================
    '=================================================================================


    Public Function PARATIE_getOutFileMessages(ByRef MyFileToOpen As String, ByRef DS As DesignSection, ByRef PassToDScalcStateB As Boolean, ByRef IsJOUfileB As Boolean) As String

        ' Reads the analysis output file, sets SpringIsCalculated and IsCalculated on each stage
        ' of DS from the convergence table, and returns a status message. For a plain output file
        ' the message is the text after the line that follows the last form feed. For a JOU file
        ' the message is one "converged" line per stage.
        Dim OutMessage As String = ""
        Dim tempstring As String = ""
        Dim message As String

        Dim i, ind, StartIndex, MyEndStage, Sind, FinalIndex, LineDimension As Integer
        Dim HasErrors As Boolean
        Dim OutputFinalised As Boolean = False
        Dim NoOutput As Boolean = False

        Try ' This fails for Paratie when it runs in command mode
            ' An empty file sets NoOutput, which skips all stage parsing below; the Catch keeps
            ' whatever text was already read.
            OutMessage = FileToString(MyFileToOpen, 19)
            If OutMessage = "" Then
                NoOutput = True
            ElseIf IsJOUfileB Then
                OutMessage = OutMessage & vbCrLf
            Else
                ' The last form feed starts the final page, and StartIndex is the line break after
                ' it. message then takes everything after that break except the file's final
                ' character.
                Sind = OutMessage.LastIndexOf(vbFormFeed)
                Sind = OutMessage.IndexOf(vbCrLf, Sind + 1)
                StartIndex = Sind
                Sind = Sind + 2
                LineDimension = OutMessage.Length
                message = OutMessage.Substring(Sind, LineDimension - Sind - 1)
            End If
        Catch ex As Exception
        End Try

        If PassToDScalcStateB AndAlso Not NoOutput Then

            HasErrors = False

            Try
                ' JOU files start scanning at position 0, since StartIndex is only set for the
                ' other file kind.
                ind = StartIndex
                If IsJOUfileB Then
                    FinalIndex = 8
                Else
                    FinalIndex = 14
                End If
                ' Skips header lines: each pass jumps just past the next CRLF, so FinalIndex 8
                ' skips nine lines of a JOU file and 14 skips fifteen lines otherwise.
                For i = 0 To FinalIndex
                    Sind = OutMessage.IndexOf(vbCrLf, ind)
                    ind = Sind + 1
                Next
                MyEndStage = DS.GetNumberOfStages()
                ' The flags are cleared first, so any stage not reached before an exception stays
                ' marked as not converged.
                For k As Integer = 0 To MyEndStage
                    ' Set initial values for convergence to false
                    DS.Staging(0).S(k).SpringIsCalculated = False
                    If DS.UseRightWall Then DS.Staging(1).S(k).SpringIsCalculated = False
                Next
                For k As Integer = 0 To MyEndStage
                    ' Each stage reads the three characters right after the next colon. Only an
                    ' exact "YES" marks the spring solution as calculated; anything else also
                    ' clears IsCalculated on both walls.
                    Sind = OutMessage.IndexOf(":", ind)
                    If HasErrors Then
                        tempstring = OutMessage.Substring(Sind + 1, 2)
                    Else
                        tempstring = OutMessage.Substring(Sind + 1, 3)
                    End If
                    ' A " pa" or "  J" after the colon is replaced with a collapse notice, which
                    ' also counts as not converged.
                    If tempstring = " pa" Or tempstring = "  J" Then tempstring = " Model collapses, please perform intergrity check"

                    Sind = OutMessage.IndexOf(vbCrLf, ind)
                    ind = Sind + 1
                    If HasErrors Then
                        If tempstring = "SI" Then
                            DS.Staging(0).S(k).SpringIsCalculated = True
                        Else
                            DS.Staging(0).S(k).SpringIsCalculated = False
                            DS.Staging(0).S(k).IsCalculated = False
                            If DS.UseRightWall Then DS.Staging(1).S(k).IsCalculated = False
                        End If
                    Else
                        If tempstring = "YES" Then
                            DS.Staging(0).S(k).SpringIsCalculated = True
                        Else
                            DS.Staging(0).S(k).SpringIsCalculated = False
                            DS.Staging(0).S(k).IsCalculated = False
                            If DS.UseRightWall Then DS.Staging(1).S(k).IsCalculated = False
                        End If
                    End If
                    If DS.UseRightWall Then
                        ' The right wall copies the left wall's spring flag for the same stage.
                        DS.Staging(1).S(k).SpringIsCalculated = DS.Staging(0).S(k).SpringIsCalculated
                    End If

                    ' Per-stage lines are added to the message only for JOU files; for other files
                    ' the final page text already read is the message.
                    If IsJOUfileB Then OutputFinalised = True
                    If OutputFinalised Then
                        message = message & "NL Analysis Stage " & k & " converged: " & tempstring & vbCrLf
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        ' message stays Nothing when a JOU file yields no stages or the read fails. Nothing equals
        ' "" here, so the fallback text is returned.
        If message = "" Then
            message = "NL output data could not be retrieved." & vbCrLf
        Else
            message = message & vbCrLf
        End If


        Return message
    End Function


    ''' <summary>
    ''' Collects "weak material" commands for each MaterialChange whose ActStage equals stage MyN.
    ''' The label comes from the arrays filled by PAR_AddGeneralMaterials, chosen by MatType: 0
    ''' steel, 1 concrete, 2 rebar, 3 user. Enew is multiplied by ConvE and converted to text.
    ''' </summary>
    Public Function PAR_AddWeakMaterialCommand(ByRef MyN As Integer, ByRef MSS() As String, ByRef MCS() As String, ByRef MRS() As String, ByRef MUS() As String, ByVal MCHANGE As List(Of MaterialChange), ByRef MyI As ProjectInformation) As String
        Dim cc, ind As Integer
        Dim tempstring As String
        Dim MyActName As String = ""
        Dim Estring As String = ""
        Dim HasInfo As Boolean = False

        Dim MotherString As String

        Try
            For cc = 0 To MCHANGE.Count - 1
                If MCHANGE(cc).ActStage = MyN Then
                    ind = MCHANGE(cc).MatIndex
                    ' HasInfo is set before the index check, so a stage whose only matching
                    ' changes are out of range still returns the header line.
                    HasInfo = True
                    Estring = MCHANGE(cc).Enew * MyI.ConvE
                    Select Case MCHANGE(cc).MatType
                        Case 0 ' Steel material
                            ' An index beyond the label array skips that change, and no command is
                            ' written for it.
                            If ind > MSS.GetUpperBound(0) Then Continue For
                            MyActName = MSS(ind)
                        Case 1 ' Concrete mat
                            If ind > MCS.GetUpperBound(0) Then Continue For
                            MyActName = MCS(ind)
                        Case 2
                            If ind > MRS.GetUpperBound(0) Then Continue For
                            MyActName = MRS(ind)
                        Case 3
                            If ind > MUS.GetUpperBound(0) Then Continue For
                            MyActName = MUS(ind)
                    End Select
                    tempstring = tempstring & "weak material " & MyActName & " " & Estring & vbCrLf
                End If
            Next
        Catch ex As Exception
            HasInfo = False
        End Try
        ' The header is prepended only when a matching change was found; with no match, or after
        ' an exception, the function returns Nothing.
        If HasInfo Then
            MyActName = "*Specify material changes for this stage" & vbCrLf
            tempstring = MyActName & tempstring
            MotherString = tempstring

            PAR_AddWeakMaterialCommand = MotherString
        End If
    End Function

End Module
