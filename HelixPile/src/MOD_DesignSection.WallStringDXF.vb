' Builds the caption text for a wall in DXF output, and removes model items tied to a second wall.
' RETURN_WallStringDXF builds three blocks in order and joins them into one string: the wall type
' with its section properties, the support or cantilever method for one stage, and the wall
' friction settings. RemoveSecondWallItems deletes supports, loads, surcharges and wall elements
' whose wall index is 1. It hands supports to Erase_Support, which renumbers wale beam and
' shared-support indexes so the remaining items still point at the right supports.
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.Integration
Imports HelixPile.Mod_Math


Partial Module MOD_DesignSection

    ''' <summary>
    ''' MyWL supplies the section data. Windex and MyN select the stage DS.Staging(Windex).S(MyN),
    ''' which is read for the friction block even when ShowSupportMethodB is False, so both indexes
    ''' must be valid. Units come from MyI only when MyU is 2 or more; otherwise the defaults ksi,
    ''' in, ft, in3 and kcf are used.
    ''' </summary>
    Public Function RETURN_WallStringDXF(ByRef MyWL As MOD_Walls.Wall, ByRef DIV As String, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ShowSupportMethodB As Boolean, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Windex As Integer, ByRef UseShortVersionB As Boolean, ByRef P3 As Project3D_Deep) As String
        Dim f2 As Boolean
        Dim TMPSize As String = "" 'steel size
        Dim WitemSTG As String = "" 'text stages
        Dim FyU As String = "ksi"
        Dim Lu As String = "in"
        Dim kip As String = ""
        Dim MyNote As String = ""
        ' The strength label depends on the project's first design section, not on DS. Any
        ' SizeStandard other than 1 gives "k", so labels read Fyk or Fck; SizeStandard 1 gives a
        ' prime, so they read Fy' or Fc'.
        If P3.DesignSections(0).SizeStandard <> 1 Then f2 = True
        If f2 Then
            kip = "k"
        Else : kip = "'"
        End If

        ' Lu is set only here. FyU is reset and assigned again further down, so of the two only Lu
        ' depends on this block.
        If MyU >= 2 Then
            FyU = MyI.UnitFy
            Lu = MyI.UnitD
        End If

        ' The first line is a wall-type title for WallType 0 to 8, and an unlisted type leaves it
        ' empty. Short titles exist only for types 0, 1, 4, 5 and 7.
        Select Case MyWL.WallType
            Case 0
                TMPSize = "Soldier pile & timber lagging"
                If UseShortVersionB Then TMPSize = "Soldier Pile-Lagging"
                ' In the short version the concrete variants replace the soldier-pile title
                ' entirely; in the long version they are appended after a colon. UsePlainConcrete
                ' takes priority over reinforcement for the wording.
                If MyWL.UseReinforcement Or MyWL.UsePlainConcrete Then
                    If Not UseShortVersionB Then
                        If MyWL.UsePlainConcrete = False Then
                            TMPSize &= ": Reinforced concrete piles"
                        Else
                            TMPSize &= ": Plain concrete piles, soil mix."
                        End If
                    Else
                        If MyWL.UsePlainConcrete = False Then
                            TMPSize = "Reinf. Conc. Piles (lag.)"
                        Else
                            TMPSize = "Plain Conc. Piles (soil mix)"
                        End If
                    End If
                End If
            Case 1
                TMPSize = "Steel sheet piling"
                If UseShortVersionB Then TMPSize = "Steel Sheets"
            Case 2
                TMPSize = "Secant pile wall"
                If MyWL.UseReinforcement Or MyWL.UsePlainConcrete Then
                    If MyWL.UsePlainConcrete = False Then
                        TMPSize &= ": Reinforced intesecting concrete piles (alternating)"
                    Else
                        TMPSize &= ": Plain intesecting concrete piles, soil mix."
                    End If
                End If
            Case 3
                TMPSize = "Tangent pile wall"
                If MyWL.UseReinforcement Or MyWL.UsePlainConcrete Then
                    If MyWL.UsePlainConcrete = False Then
                        TMPSize &= ": Reinforced concrete piles"
                    Else
                        TMPSize &= ": Plain concrete piles, soil mix."
                    End If
                End If
            Case 4
                TMPSize = "Diaphragm wall (US: slurry wall)"
                If UseShortVersionB Then TMPSize = "Diaphragm"
                ' Class indexes 29 and 30 both give the T-diaphragm title, and the same test adds
                ' the flange and web line in the property block.
                If MyWL.WallTypeClassIndex = 29 Then
                    TMPSize = "T-Diaphragm wall (US: slurry wall)"
                    If UseShortVersionB Then TMPSize = "T-Diaphragm"
                End If
                If MyWL.WallTypeClassIndex = 30 Then
                    TMPSize = "T-Diaphragm wall (US: slurry wall)"
                    If UseShortVersionB Then TMPSize = "T-Diaphragm"
                End If
            Case 5
                TMPSize = "Soldier pile and tremied concrete (SPTC) wall"
                If UseShortVersionB Then TMPSize = "SPTC Wall"
            Case 6
                TMPSize = "Custom"
            Case 7
                TMPSize = "Gravity Retaining Wall"
                If UseShortVersionB Then TMPSize = "Gravity"
            Case 8
                TMPSize = "Combined sheet pile wall"
        End Select
        ' FyU is forced back to ksi here, so only the assignment in the block that follows decides
        ' its final value.
        Dim UnitSxx As String = "in3" : Dim Ld As String = "ft" 's16
        Dim gConcU As String = "kcf"
        FyU = "ksi"
        If (MyU >= 2) Then
            UnitSxx = MyI.UnitSxx
            Ld = MyI.UnitL
            FyU = MyI.UnitFy
            gConcU = MyI.UnitgMat
        End If
        ' The title always ends with a line break. The last property line below has none; the
        ' leading break of the support block ends it.
        TMPSize &= vbCrLf
        Dim SX As String = "Sxx= "
        ' LangNumber 1 changes only the label to Wel. The printed value is still Beam.Sxx or
        ' Sheet.Sxx.
        If LangNumber = 1 Then
            SX = "Wel= "
        End If
        ' This second block writes the section and material lines. Type 6 and any unlisted type
        ' add nothing here.
        Select Case MyWL.WallType
            Case 0
                ' The choice is made on UseReinforcement first: False gives the steel beam lines
                ' whatever UsePlainConcrete holds. True then splits on UsePlainConcrete between
                ' the rebar lines and the plain-concrete lines.
                If Not MyWL.UseReinforcement Then
                    TMPSize &= "Pile: " & MyWL.Beam.DES & ", " & SX & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitSxx & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Fy" & kip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & FyU
                ElseIf Not MyWL.UsePlainConcrete Then
                    ' Reinforced piles read the diameter and the first top rebar set from
                    ' Diaphragm(0), so Diaphragm and its RStop list need at least one entry each.
                    TMPSize &= "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Fy" & kip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & FyU & ", Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU
                Else
                    TMPSize &= "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    ' FcTP is shown as a percentage of Fc. With kip "k", FcTP 10 and Fc 4, this
                    ' reads "Ftk = 10% of Fck' , Fck= 4ksi".
                    TMPSize &= "Ft" & kip & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & kip & "' , Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU 's14
                End If
            Case 1
                ' The sheet modulus is given per unit wall length, hence the "/" and length unit
                ' after the Sxx unit.
                TMPSize &= "DES: " & MyWL.Sheet.Designation & ", " & SX & Math.Round(MyWL.Sheet.Sxx, 2) & " " & UnitSxx & "/" & Ld & vbCrLf
                TMPSize &= "Fy" & kip & "Sheet = " & Math.Round(MyWL.FySteel, 2) & " " & FyU
            Case 2
                If Not MyWL.UseReinforcement Then
                    TMPSize &= "Pile: " & MyWL.Beam.DES & ", " & SX & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitSxx & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Fy" & kip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & FyU & ", Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU
                    ' A non-negative UnreinforcedConcMatIndex picks a material from P3.Concrete
                    ' for an extra Fc' line. A negative index leaves the line out.
                    If MyWL.UnreinforcedConcMatIndex >= 0 Then
                        TMPSize &= vbCrLf & "Unreinforced piles Fc' = " & Math.Round(P3.Concrete(MyWL.UnreinforcedConcMatIndex).Fc, 2) & FyU 's13
                    End If
                ElseIf Not MyWL.UsePlainConcrete Then
                    TMPSize &= "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Fy" & kip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & FyU & ", Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU
                    If MyWL.UnreinforcedConcMatIndex >= 0 Then
                        TMPSize &= vbCrLf & "Unreinforced piles Fc' = " & Math.Round(P3.Concrete(MyWL.UnreinforcedConcMatIndex).Fc, 2) & FyU 's13
                    End If
                Else
                    TMPSize &= "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Ft" & kip & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & kip & "' , Fc" & kip & "'= " & Math.Round(MyWL.Fc, 2) & FyU 's14
                End If
            Case 3 'tangent wall
                If Not MyWL.UseReinforcement Then
                    TMPSize &= "Pile: " & MyWL.Beam.DES & ", " & SX & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitSxx & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Fy" & kip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & FyU & ", Fc" & kip & "'= " & Math.Round(MyWL.Fc, 2) & FyU
                ElseIf Not MyWL.UsePlainConcrete Then
                    TMPSize &= "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Fy" & kip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & FyU & ", Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU
                Else
                    TMPSize &= "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                    TMPSize &= "Ft" & kip & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & kip & "' , Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU 's14
                End If
            Case 4
                If Not UseShortVersionB Then
                    ' Diaphragm walls list the first RStop and RSbot rebar sets, labelled L and R,
                    ' with the spacing S as the divisor. The short version drops the word Rebars.
                    TMPSize &= "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " L-Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", " & Math.Round(MyWL.Diaphragm(0).RSbot(0).N, 2) & " R-Rebars " & MyWL.Diaphragm(0).RSbot(0).R.Name & "/" & Math.Round(MyWL.S, 2) & " " & Ld & vbCrLf 's13
                    If MyWL.WallTypeClassIndex = 29 Or MyWL.WallTypeClassIndex = 30 Then TMPSize &= "Bf= " & Math.Round(MyWL.Diaphragm(0).Bf, 2) & " " & Lu & ", Tf= " & Math.Round(MyWL.Diaphragm(0).Tf, 2) & " " & Lu & ", Tw= " & Math.Round(MyWL.Diaphragm(0).Tw, 2) & " " & Lu & vbCrLf
                    TMPSize &= "Fy" & kip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & FyU & ", Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU
                Else
                    TMPSize &= "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & Lu & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " L-" & MyWL.Diaphragm(0).RStop(0).R.Name & ", " & Math.Round(MyWL.Diaphragm(0).RSbot(0).N, 2) & " R-" & MyWL.Diaphragm(0).RSbot(0).R.Name & "/" & Math.Round(MyWL.S, 2) & " " & Ld & vbCrLf 's13
                    If MyWL.WallTypeClassIndex = 29 Or MyWL.WallTypeClassIndex = 30 Then TMPSize &= "Bf= " & Math.Round(MyWL.Diaphragm(0).Bf, 2) & " " & Lu & ", Tf= " & Math.Round(MyWL.Diaphragm(0).Tf, 2) & " " & Lu & ", Tw= " & Math.Round(MyWL.Diaphragm(0).Tw, 2) & " " & Lu & vbCrLf
                    TMPSize &= "Fy" & kip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & FyU & ", Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU
                End If
            Case 5 'sptc
                TMPSize &= "Pile: " & MyWL.Beam.DES & ", " & SX & Math.Round(MyWL.Beam.Sxx, 2) & " " & UnitSxx & ", @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf 's13
                TMPSize &= "Fy" & kip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & FyU & ", Fc" & kip & "= " & Math.Round(MyWL.Fc, 2) & FyU
            Case 7 'gravity
                TMPSize &= "Concrete density: " & Math.Round(MyWL.gConc, 3) & " " & gConcU & ", Fy" & kip & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & FyU & ", Fc" & kip & "'= " & Math.Round(MyWL.Fc, 2) & FyU
            Case 8 'combined sheet pile wall
                ' Beam.Type 0 prints an H-pile, prefixed "2x" when UseDoubleChannel is set, and
                ' Type 1 prints a pipe pile. Any other type skips the pile line but still prints
                ' Fy.
                If MyWL.Beam.Type = 0 Then
                    If MyWL.UseDoubleChannel = False Then
                        TMPSize &= "H-Pile: " & MyWL.Beam.DES & ", Sheets: " & MyWL.Sheet.Designation & " @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf
                    Else
                        TMPSize &= "H-Pile: 2x" & MyWL.Beam.DES & ", Sheets: " & MyWL.Sheet.Designation & " @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf
                    End If
                ElseIf MyWL.Beam.Type = 1 Then
                    TMPSize &= "Pipe pile: " & MyWL.Beam.DES & ", Sheets: " & MyWL.Sheet.Designation & " @" & Math.Round(MyWL.S, 2) & " " & Ld & " O.C." & vbCrLf
                End If
                TMPSize &= "Fy" & kip & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & FyU
        End Select
        ' The support-method block appears only when it is requested and DS.UseConventional is
        ' set. Otherwise it shrinks to a single line break.
        If ShowSupportMethodB And DS.UseConventional Then
            Dim NS As Integer = 0
            Dim MxS() As Integer
            ' A failing call is mapped to -1, the same value that is reported as a cantilever
            ' below, so the caption is still produced.
            Try
                NS = GetActiveSupportsOnWall(Windex, MyN, DS.Supports, MxS)
            Catch ex As Exception
                NS = -1
            End Try
            ' There are three outcomes: a negative NS is reported as a cantilever, a positive NS
            ' names the beam analysis method, and zero prints Free earth.
            If NS < 0 Then 'cantilever
                WitemSTG = "Cantilever: "
                If DS.Staging(Windex).S(MyN).FreeEarth Then
                    ' The CALTRANS note rounds DoFixDepthPercent to one decimal; for example,
                    ' 20.04 prints "D_Fix=20%".
                    If DS.Staging(Windex).S(MyN).CALTRANS_Settings.UseCantileverDeflectionMethod Then MyNote = "(CALTRANS - D_Fix=" & Math.Round(DS.Staging(Windex).S(MyN).CALTRANS_Settings.DoFixDepthPercent, 1) & "%)"
                    Dim NoteMRR As String = ""
                    If DS.Staging(Windex).S(MyN).UseRowesMomentReduction Then
                        NoteMRR = " & Rowe's M reductions"
                    End If
                    WitemSTG &= " Free earth" & MyNote & NoteMRR & vbCrLf
                Else
                    WitemSTG &= " Fixed earth" & vbCrLf
                End If
            Else 'support
                If NS > 0 Then
                    WitemSTG = "Supports: "
                    ' Multi_DistributeF chooses the tributary wording for each
                    ' WallBeamAnalysisType. Type 4 prints the same label either way, and an
                    ' unlisted type leaves only "Supports: ".
                    If Not DS.Staging(Windex).S(MyN).Multi_DistributeF Then
                        Select Case DS.Staging(Windex).S(MyN).WallBeamAnalysisType
                            Case 0 'regular
                                WitemSTG &= "Beam analysis" & vbCrLf
                            Case 1
                                WitemSTG &= "FHWA Simple span beam analysis" & vbCrLf
                            Case 2
                                WitemSTG &= "Simple spans with neg. moments" & vbCrLf
                            Case 3
                                WitemSTG &= "California Trench Manual 2011" & vbCrLf
                            Case 4
                                WitemSTG &= "NORVODEX ACM 2015" & vbCrLf
                        End Select
                    Else
                        Select Case DS.Staging(Windex).S(MyN).WallBeamAnalysisType
                            Case 0 'regular
                                WitemSTG &= "Tributary heights" & vbCrLf
                            Case 1
                                WitemSTG &= "FHWA Simple span beam - tributary" & vbCrLf
                            Case 2
                                WitemSTG &= "Simple span neg. moment - tributary" & vbCrLf
                            Case 3
                                WitemSTG &= "California Trench Man.11 - tributary" & vbCrLf
                            Case 4
                                WitemSTG &= "NORVODEX ACM 2015" & vbCrLf
                        End Select
                    End If
                End If
                ' For NS = 0 this replaces the text. MyNote is set in this branch only when NS is
                ' 0, so for NS > 0 the next line only adds one more line break after the method
                ' label.
                If NS = 0 Then WitemSTG = "Free earth"
                If DS.Staging(Windex).S(MyN).CALTRANS_Settings.UseCantileverDeflectionMethod = True And NS = 0 Then MyNote = " (CALTRANS - D_Fix=" & Math.Round(DS.Staging(Windex).S(MyN).CALTRANS_Settings.DoFixDepthPercent, 1) & "%)"
                WitemSTG &= MyNote & vbCrLf
            End If
            ' The leading break ends the last line of the section block.
            WitemSTG = vbCrLf & WitemSTG
        Else
            WitemSTG = vbCrLf
        End If
        Dim TMPfrp As String = ""
        Dim TMPfrpA As String = ""
        Dim UseFRP As Boolean = False
        Dim UseFRPA As Boolean = False
        ' UseWallFRA alone is enough to turn on the main delta line. It also sets UseFRPA, which
        ' allows the driving-side line.
        If DS.Staging(Windex).S(MyN).UseWallFRP = True Or DS.Staging(Windex).S(MyN).UseWallFRA = True Then
            UseFRP = True
            If DS.Staging(Windex).S(MyN).UseWallFRA Then UseFRPA = True
        End If
        If UseFRP Then
            ' DFrictionType 0 prints zero, 1 prints DFRP as a percentage of phi, and 2 prints DFR
            ' in degrees; other values print nothing. These values come from
            ' DS.Staging(Windex).MyWall, not from MyWL.
            Select Case DS.Staging(Windex).MyWall.DFrictionType
                Case 0 'no friction
                    TMPfrp = "Wall " & GREEK_DELTA & "= 0 deg" & vbCrLf
                Case 1 'frp
                    TMPfrp = "Wall " & GREEK_DELTA & "= " & Math.Round(DS.Staging(Windex).MyWall.DFRP, 3) & "% " & GREEK_PHI & vbCrLf
                Case 2 ' frD()
                    TMPfrp = "Wall " & GREEK_DELTA & "= " & Math.Round(DS.Staging(Windex).MyWall.DFR, 3) & "deg" & vbCrLf
            End Select
            'active delta
            If DS.Staging(Windex).MyWall.OptUseDifferentActiveDelta And UseFRPA Then
                ' The driving-side delta appears only when the wall opts for a different active
                ' delta and the stage uses FRA. It reads DFR_AP or DFR_A under the same type
                ' coding.
                Select Case DS.Staging(Windex).MyWall.DFrictionType
                    Case 0 'no friction
                        TMPfrpA = "Wall " & GREEK_DELTA & ".drive= 0 deg" & vbCrLf
                    Case 1
                        TMPfrpA = "Wall " & GREEK_DELTA & ".drive= " & Math.Round(DS.Staging(Windex).MyWall.DFR_AP, 3) & "% " & GREEK_PHI & vbCrLf
                    Case 2 'friction degrees
                        TMPfrpA = "Wall " & GREEK_DELTA & ".drive= " & Math.Round(DS.Staging(Windex).MyWall.DFR_A, 3) & " deg" & vbCrLf
                End Select
            End If
        End If

        ' The blocks are joined in order with no separator, since each one supplies its own line
        ' breaks.
        RETURN_WallStringDXF = TMPSize & WitemSTG & TMPfrp & TMPfrpA

    End Function


    ''' <summary>
    ''' Each category sits in its own Try block. An exception stops only that category, and the
    ''' later categories still run.
    ''' </summary>
    Public Sub RemoveSecondWallItems(ByRef DS As DesignSection, ByRef nDES As Integer, ByRef P3 As Project3D_Deep)
        'remove items from wall 2
Dets:
        ' A support is removed if either its start or its end wall index is 1. After each erase
        ' the scan restarts at Dets, because Erase_Support renumbers wale beam and shared-support
        ' references and prunes support elements.
        Try
            For i = DS.Supports.Count - 1 To 0 Step -1
                If DS.Supports(i).WallIndexEnd = 1 Or DS.Supports(i).WallIndex = 1 Then
                    Erase_Support(i, DS.Supports, DS, True, P3)
                    GoTo Dets
                End If
            Next
        Catch ex As Exception
        End Try
        Try
            ' Line loads are removed in place, and only those flagged IsOnWall are checked. The
            ' backward loop keeps lower indexes valid after RemoveAt, so no restart is needed.
            For i = DS.LineLoads.Count - 1 To 0 Step -1
                If DS.LineLoads(i).IsOnWall And DS.LineLoads(i).WallIndex = 1 Then DS.LineLoads.RemoveAt(i)
            Next
        Catch ex As Exception
        End Try
Dets3:
        'remove surcharges
        Try
            ' Surcharges go through Erase_Surcharge, and the scan restarts from the new end after
            ' each deletion, as with supports.
            For i = DS.Surcharges.Count - 1 To 0 Step -1
                If DS.Surcharges(i).IsOnWall And DS.Surcharges(i).WallIndex = 1 Then
                    Erase_Surcharge(i, DS.Surcharges)
                    GoTo Dets3
                End If
            Next
        Catch ex As Exception
        End Try
Dets4:
        'prescribed loads
        Try
            ' The While only guards an empty list and runs one pass. A match jumps back to Dets4
            ' to rescan, and a pass with no match reaches Exit While.
            While DS.PrescribedLoads.Count <> 0
                For i = DS.PrescribedLoads.Count - 1 To 0 Step -1
                    If DS.PrescribedLoads(i).WallIndex = 1 Then
                        PrescribedLoad.Delete_PrescribedLoad(DS.PrescribedLoads, i)
                        GoTo Dets4
                    End If
                Next
                Exit While
            End While
        Catch ex As Exception
        End Try
Dets5:
        'moment loads
        Try
            ' This uses the same single-pass pattern as prescribed loads: each deletion jumps back
            ' to Dets5, and a clean pass exits.
            While DS.MomentLoads.Count <> 0
                For i = DS.MomentLoads.Count - 1 To 0 Step -1
                    If DS.MomentLoads(i).WallIndex = 1 Then
                        MomentLoad.DeleteMomentLoad(DS.MomentLoads, i)
                        GoTo Dets5
                    End If
                Next
                Exit While
            End While
        Catch ex As Exception
        End Try
Dets6:
        'wall Elements
        Try
            ' Wall elements are deleted through DeleteWallElement, which also receives the project
            ' and nDES. The scan restarts after each deletion.
            For i = DS.WallElements.Count - 1 To 0 Step -1
                If DS.WallElements(i).WallIndex = 1 Then
                    DeleteWallElement(P3, DS.WallElements, i, DS, nDES)
                    GoTo Dets6
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes support MyN and repairs the index references to it. RemoveSecondWallItems passes
    ''' DS.Supports as MySP, and the wale beam and element cleanup always work on DS.
    ''' </summary>
    Public Sub Erase_Support(ByVal MyN As Integer, ByRef MySP As List(Of Support), ByRef DS As DesignSection, ByRef OptionEraseWaleBeams As Boolean, ByRef p3 As Project3D_Deep)
        Dim N As Integer = DS.GetNumberOfStages()
        ' The removal happens first, so from here on each support that came after MyN sits one
        ' index lower.
        MySP.RemoveAt(MyN)
        Dim I As Integer
        If OptionEraseWaleBeams Then
            Try
                ' The backward loop keeps a deletion from shifting entries that have not been
                ' visited yet.
                For I = DS.WaleBeams.Count - 1 To 0 Step -1
                    If DS.WaleBeams(I).Supportindex = MyN Then
                        DeleteWaleBeam(DS.WaleBeams, I, False, DS, p3)
                    End If
                Next
                ' References past the removed support shift down by one; for example, erasing
                ' support 2 turns wale beam index 3 into 2. Math.Max keeps the result at 0 or
                ' above, and exceptions here are swallowed, so the shared-support update still
                ' runs.
                For I = 0 To DS.WaleBeams.Count - 1
                    If DS.WaleBeams(I).Supportindex >= MyN Then DS.WaleBeams(I).Supportindex = Math.Max(DS.WaleBeams(I).Supportindex - 1, 0)
                Next
            Catch ex As Exception
            End Try
        End If
        If MySP.Count > 0 Then
            For I = 0 To MySP.Count - 1
                ' Shared-support links are renumbered the same way. With MyN 2, a link to 4
                ' becomes 3, while a link to 2 is cleared to -1 and reaction sharing is switched
                ' off.
                If MySP(I).SharedSupportIndex > MyN Then
                    MySP(I).SharedSupportIndex -= 1
                ElseIf MySP(I).SharedSupportIndex = MyN Then
                    MySP(I).SharedSupportIndex = -1
                    MySP(I).ShareReactionload = False
                End If
            Next
        End If
        ' This runs last, so it sees the list and indexes after renumbering.
        DS.RemoveSupportElementsNotReferenced()
    End Sub

End Module
