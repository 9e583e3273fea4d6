' Builds the multi-line text that describes one wall of a design section: a header with the wall
' name and DIV, a wall-type title, section and material lines, the support or cantilever method,
' wall-friction text and an optional Elpass line. One Select on WallType picks the title, and a
' second Select on the same value appends the section and strength lines, so a new wall type needs
' a case in both. Unit labels come from the ProjectInformation argument, and the PS suffix depends
' on the first design section held by P3. Support, friction and Elpass text read the staging entry
' Windex and its sub-entry MyN of DS, so both indexes must exist. The parts are joined in a fixed
' order at the end and returned.
Imports HelixPile.ModMain
Imports DeepEx
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_SectionDesigner
Imports OpenTK.Graphics.ES11
Imports System.Web.UI.WebControls.WebParts
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Channels
Imports HelixPile.MOD_Walls
Imports System.Web.UI
Imports HelixPile.MOD_TimberDesign
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.MOD_RCsolver_Calculations
Imports HelixPile.Mod_Math
Partial Module MOD_DesignSection
    'This module contains all the basic declarations and subs for designing a section
  
    Function RETURN_WallString(ByRef MyWL As Wall, ByRef DIV As String, ByRef MyU As Integer, _
                               ByRef MyI As ProjectInformation, _
                               ByRef ShowSupportMethodB As Boolean, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Windex As Integer, ByRef UseShortVersionB As Boolean, ByRef P3 As Project3D_Deep, Optional ByVal MyWinstFR As wallInstance = Nothing) As String

        Dim StringOUT As String = ""
        Dim TypeString As String = ""
        ' Default labels. SizeMat keeps its value unless MyU is 2 or more. StrengthMat is set
        ' again from MyI.UnitFy before any line uses it, so the default ksi never reaches the
        ' output.
        Dim StrengthMat As String = "ksi" : Dim SizeMat As String = "in"
        Dim StrenghtNumber As String = ""
        Dim PS As String = "" 'for pile string

        Dim ActiveSupports As Integer() = Nothing
        Dim SupportNum As Integer

        Dim IsTrue As Boolean
        ' IsTrue is set only when the first design section of P3 has a SizeStandard other than 1.
        ' P3.DesignSections must hold at least one entry, or this line fails before any text is
        ' built.
        If P3.DesignSections(0).SizeStandard <> 1 Then IsTrue = True

        ' PS goes right after each strength symbol. For example "Fy" & PS & "Beam" reads FykBeam
        ' when SizeStandard is not 1 and Fy'Beam when it is 1.
        If IsTrue Then PS = "k" Else PS = "'"

        ' Only a MyU of 2 or more switches the size label from the default in to MyI.UnitD. The
        ' concrete diameter and thickness lines print this label through SizeMat.
        If MyU >= 2 Then
            StrengthMat = MyI.UnitFy
            SizeMat = MyI.UnitD
        End If
        ' The header is the wall name, one space and DIV, with no line break. The type title is
        ' joined directly after it in the final result.
        Dim HeaderString = MyWL.Name & " " & DIV
        ' This first pass over WallType only chooses the title text. A value outside 0 to 12
        ' matches no case, so TypeString stays empty and the title line becomes just the line
        ' break added below.
        Select Case MyWL.WallType
            Case Is = 0
                TypeString = "Soldier pile & timber lagging"
                If UseShortVersionB Then TypeString = "Soldier Pile-Lagging"
                ' Class indexes 33 and 42 take the timber wording before the reinforcement flags
                ' are checked, so a timber pile never gets a concrete subtitle even when
                ' UseReinforcement is set.
                If MyWL.WallTypeClassIndex = 33 Or MyWL.WallTypeClassIndex = 42 Then ' TIMBER pile
                    TypeString = TypeString & ": Timber piles"
                ElseIf MyWL.UseReinforcement Then
                    ' In the long form the concrete subtitle is appended to the title. In the
                    ' short form the whole title is replaced, so a short reinforced pile reads
                    ' Reinf. Conc. Piles (lag.) with no Soldier Pile-Lagging prefix.
                    If UseShortVersionB = False Then
                        If MyWL.UsePlainConcrete = False Then
                            TypeString = TypeString & ": Reinforced concrete piles"
                        Else
                            TypeString = TypeString & ": Plain concrete piles, soil mix."
                        End If
                    Else
                        If MyWL.UsePlainConcrete = False Then
                            TypeString = "Reinf. Conc. Piles (lag.)"
                        Else
                            TypeString = "Plain Conc. Piles (soil mix)"
                        End If
                    End If
                End If

            Case Is = 1
                TypeString = "Steel sheet piling"
                If UseShortVersionB Then TypeString = "Steel Sheets"
            Case Is = 2
                TypeString = "Secant pile wall"
                ' Secant and tangent titles get a subtitle only when UseReinforcement is set, and
                ' they have no short form. With UseReinforcement False the title stays bare.
                If MyWL.UseReinforcement Then
                    If MyWL.UsePlainConcrete = False Then
                        TypeString = TypeString & ": Reinforced intesecting concrete piles (alternating)"
                    Else
                        TypeString = TypeString & ": Plain intesecting concrete piles, soil mix."
                    End If
                End If
            Case Is = 3
                TypeString = "Tangent pile wall"
                If MyWL.UseReinforcement Then
                    If MyWL.UsePlainConcrete = False Then
                        TypeString = TypeString & ": Reinforced concrete piles"
                    Else
                        TypeString = TypeString & ": Plain concrete piles, soil mix."
                    End If
                End If
            Case Is = 4
                TypeString = "Diaphragm wall (US: slurry wall)"
                If UseShortVersionB Then TypeString = "Diaphragm"
                ' Class indexes 29 and 30 both switch to the T-diaphragm title. They are checked
                ' after the short-form assignment, so the short T-Diaphragm replaces Diaphragm
                ' when UseShortVersionB is set.
                If MyWL.WallTypeClassIndex = 29 Then
                    TypeString = "T-Diaphragm wall (US: slurry wall)"
                    If UseShortVersionB Then TypeString = "T-Diaphragm"
                End If
                If MyWL.WallTypeClassIndex = 30 Then
                    TypeString = "T-Diaphragm wall (US: slurry wall)"
                    If UseShortVersionB Then TypeString = "T-Diaphragm"
                End If

            Case Is = 5
                TypeString = "Soldier pile and tremied concrete (SPTC) wall"
                If UseShortVersionB Then TypeString = "SPTC Wall"
            Case Is = 6
                ' Custom walls get only this title. The second Select has no case for 6, so no
                ' section or strength lines follow it.
                TypeString = "Custom"
            Case Is = 7
                TypeString = "Gravity Retaining Wall"
                If UseShortVersionB Then TypeString = "Gravity"
            Case Is = 8
                TypeString = "Combined sheet pile wall"
            Case Is = 9
                TypeString = "Box steel sheet piling"
                If UseShortVersionB Then TypeString = "Box sheets"
            Case Is = 10
                TypeString = "Timber sheet pile"
                ' Class index 48 reuses wall type 10 for a steel plate. The second Select checks
                ' the same index to print a steel strength instead of timber values.
                If MyWL.WallTypeClassIndex = 48 Then TypeString = "Steel plate"
            Case Is = 11
                TypeString = "Vinyl sheet piling"
                If UseShortVersionB Then TypeString = "Vinyl Sheets"
            Case Is = 12
                TypeString = "Corrugated sheet/plate"
                If UseShortVersionB Then TypeString = "Corrugated sheet"
        End Select

        ' With the global Show_WallSpacings flag on, the three spacings are appended to the title
        ' line, each rounded to three decimals. For example an Sact of 1.23456 prints as S.act =
        ' 1.235.
        If Show_WallSpacings Then TypeString = TypeString & ": S.act = " & Math.Round(MyWL.Sact, 3) & ", S.pass= " & Math.Round(MyWL.Spass, 3) & ", S.water= " & Math.Round(MyWL.Swater, 3)
        Dim USxx As String = MyI.UnitSxx
        Dim UL As String = MyI.UnitL
        Dim Ugmat = MyI.UnitgMat
        ' StrengthMat is taken from MyI.UnitFy here whatever MyU is, so every strength value below
        ' carries the project's Fy unit.
        StrengthMat = MyI.UnitFy

        ' Closes the title line, so every branch of the next Select starts writing on a new line.
        TypeString = TypeString & ControlChars.NewLine

        ' Section modulus labels follow the global LangNumber. A value of 1 prints Wel and Wpl;
        ' any other value prints Sxx and Zxx.
        Dim MyLanguage As String = "Sxx= "
        Dim BStr As String = "Zxx"
        If LangNumber = 1 Then
            MyLanguage = "Wel= "
            BStr = "Wpl"
        End If
        ' This second pass over the same WallType values appends the section size, spacing and
        ' strength lines. Each branch must match the title chosen above for the same value.
        Select Case MyWL.WallType
            Case Is = 0 ' all types here are "soldier piles piles"
                ' Timber piles print W, rounded to three decimals in the length unit, as the
                ' diameter (index 33) or rectangle size (index 42). Fb is read from P3.Timber at
                ' TimberMatIndex, which must be a valid index.
                If MyWL.WallTypeClassIndex = 33 Then
                    TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.W, 3) & " " & MyI.UnitL & _
                    ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                    TypeString = TypeString & "Fb" & PS & ".timber = " & Math.Round(P3.Timber(MyWL.TimberMatIndex).Fb, 2) & " " & StrengthMat

                ElseIf MyWL.WallTypeClassIndex = 42 Then
                    ' Spacing is rounded to two decimals, so an S of 8.256 prints as @8.26
                    ' followed by the UL label and O.C.
                    TypeString = TypeString & "Pile Rect: " & Math.Round(MyWL.W, 3) & " " & MyI.UnitL & _
                    ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                    TypeString = TypeString & "Fb" & PS & ".timber = " & Math.Round(P3.Timber(MyWL.TimberMatIndex).Fb, 2) & " " & StrengthMat

                ElseIf MyWL.UseReinforcement = False Then  'use reinforcement = false usually there is no reinforcing
                    ' For a steel beam pile, UseDoubleChannel prefixes the designation with 2x.
                    ' The printed Sxx is the Beam value as stored and is not doubled here.
                    Dim DoubleString = ""
                    If MyWL.UseDoubleChannel Then DoubleString = "2x"
                    TypeString = TypeString & "Pile: " & DoubleString & MyWL.Beam.DES & ", " & MyLanguage & Math.Round(MyWL.Beam.Sxx, 2) & " " & USxx & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                    TypeString = TypeString & "Fy" & PS & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & StrengthMat
                Else  'this is somewhat obvious
                    ' Reinforced concrete piles use only the first Diaphragm entry. Its H is
                    ' printed as the pile diameter in SizeMat units.
                    If MyWL.UsePlainConcrete = False Then
                        Select MyWL.Diaphragm(0).PrestressType
                            ' PrestressType 0 is the rebar layout. Any value other than 0 or 1
                            ' adds no section line and goes straight to the fiber check.
                            Case Is = 0
                                ' With a user rebar layout only a custom-layout note is printed.
                                ' Otherwise the count and bar name of the first RStop entry are
                                ' shown; for example an N of 8 gives 8 Rebars followed by the bar
                                ' name.
                                If MyWL.Diaphragm(0).UseUserRebars Then
                                    TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", Custom rebar layout, @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                                Else
                                    TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                                End If

                                ' With GFRP on, the rebar yield line is replaced by the name of
                                ' the GFRP material at GFRPmatIndex in P3. Fc is printed in both
                                ' cases.
                                If MyWL.UseGFRP = False Then
                                    TypeString = TypeString & "Fy" & PS & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                                Else
                                    TypeString = TypeString & "GFRP: " & P3.GFRP_Materials(MyWL.GFRPmatIndex).Name & _
                                        ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                                End If

                            ' For prestressed piles, Diaphragm Type 0 prints as a rectangle H x Bf
                            ' and any other type as a diameter without spacing. The strand
                            ' description comes from the PRS object of the first Diaphragm entry,
                            ' using DS.ProjectInfo.
                            Case Is = 1
                                Select Case MyWL.Diaphragm(0).Type
                                    Case Is = 0
                                        TypeString = TypeString & "Rect. pile: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & "x" & Math.Round(MyWL.Diaphragm(0).Bf, 2) & SizeMat & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                                    Case Else
                                        TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ControlChars.NewLine
                                End Select
                                TypeString = TypeString & "Prestressed: Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat & ControlChars.NewLine
                                TypeString = TypeString & MyWL.Diaphragm(0).PRS.ReturnReinfDescribe(DS.ProjectInfo)
                        End Select
                        ' Fiber text from WallStringFiberReinforcement goes on its own line, after
                        ' whichever reinforcement lines were written.
                        If MyWL.Diaphragm(0).UseFiberReinforcement = True Then
                            TypeString = TypeString & ControlChars.NewLine & WallStringFiberReinforcement(MyWL, MyI)
                        End If
                    Else
                        ' concrete plain
                        TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                        ' For plain concrete, mode 0 prints the tensile strength as the stored
                        ' percentage FcTP of Fc. Mode 1 prints 0.6 times the ACI 318 tension value
                        ' computed from Fc, so a returned 0.45 prints as 0.27. Any other mode
                        ' prints only the diameter line.
                        Select Case MyWL.PlainConcreteCodeMode
                            Case Is = 0
                                TypeString = TypeString & "Ft" & PS & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & PS & "' , Fc" & PS & "'= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            Case Is = 1
                                TypeString = TypeString & "ACI " & GREEK_PHI & "Ft=" & Math.Round(0.6 * RCsolver.ACI_318_fcTension(MyWL.Fc, MyI, Nothing), 2) & MyI.UnitFy & " , Fc" & PS & "'= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                        End Select
                    End If
                End If

            Case Is = 1 '  all types here are "sheet piles"
                ' The shared Project3D flag decides whether a plastic modulus is shown for sheets.
                ' A Zxx of zero or below is printed as auto instead of a number.
                If MOD_3D_Project.Project3D.UsePlasticSectionModulusForSheetPiles Then
                    If MyWL.Sheet.Zxx <= 0 Then
                        TypeString = TypeString & "DES: " & MyWL.Sheet.Designation & ", " & MyLanguage & Math.Round(MyWL.Sheet.Sxx, 2) & " " & USxx & "/" & UL & ", " & BStr & "= auto" & ControlChars.NewLine
                    Else
                        TypeString = TypeString & "DES: " & MyWL.Sheet.Designation & ", " & MyLanguage & Math.Round(MyWL.Sheet.Sxx, 2) & " " & USxx & "/" & UL & ", " & BStr & "= " & Math.Round(MyWL.Sheet.Zxx, 2) & " " & USxx & "/" & UL & ControlChars.NewLine
                    End If
                Else
                    TypeString = TypeString & "DES: " & MyWL.Sheet.Designation & ", " & MyLanguage & Math.Round(MyWL.Sheet.Sxx, 2) & " " & USxx & "/" & UL & ControlChars.NewLine
                End If

                ' The sheet yield line follows the section line whichever modulus form was
                ' printed.
                TypeString = TypeString & "Fy" & PS & "Sheet = " & Math.Round(MyWL.FySteel, 2) & " " & StrengthMat

            Case Is = 2
                ' A secant wall with UseReinforcement False prints a steel beam in the pile, then
                ' the beam yield and concrete Fc on one line.
                If MyWL.UseReinforcement = False Then    'reinforcement here in this case is actually unreinforced. I use that same setting.
                    Dim DoubleString = ""
                    If MyWL.UseDoubleChannel Then DoubleString = "2x"
                    TypeString = TypeString & "Pile: " & DoubleString & MyWL.Beam.DES & ", " & MyLanguage & Math.Round(MyWL.Beam.Sxx, 2) & " " & USxx & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                    TypeString = TypeString & "Fy" & PS & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                    ' A negative UnreinforcedConcMatIndex skips the extra line. Zero or above
                    ' reads Fc from P3.Concrete at that index, so the index must fall within that
                    ' list.
                    If MyWL.UnreinforcedConcMatIndex >= 0 Then
                        TypeString = TypeString & ControlChars.NewLine & "Unreinforced piles Fc' = " & Math.Round(P3.Concrete(MyWL.UnreinforcedConcMatIndex).Fc, 2) & StrengthMat

                    End If
                Else
                    ' Reinforced secant piles repeat the soldier-pile rebar, GFRP and fiber lines
                    ' and add the unreinforced-pile line. PrestressType is not consulted here.
                    If MyWL.UsePlainConcrete = False Then

                        If MyWL.Diaphragm(0).UseUserRebars Then
                            TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", Custom rebar layout, @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                        Else
                            TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                        End If
                        If MyWL.UseGFRP = False Then
                            TypeString = TypeString & "Fy" & PS & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                        Else
                            TypeString = TypeString & "GFRP: " & P3.GFRP_Materials(MyWL.GFRPmatIndex).Name & _
                                ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                        End If

                        If MyWL.UnreinforcedConcMatIndex >= 0 Then
                            TypeString = TypeString & ControlChars.NewLine & "Unreinforced piles Fc' = " & Math.Round(P3.Concrete(MyWL.UnreinforcedConcMatIndex).Fc, 2) & StrengthMat

                        End If
                        If MyWL.Diaphragm(0).UseFiberReinforcement = True Then
                            TypeString = TypeString & ControlChars.NewLine & WallStringFiberReinforcement(MyWL, MyI)
                        End If

                    Else
                        ' Plain secant piles use the same two tension modes as plain soldier
                        ' piles: a stored percentage of Fc or 0.6 times the ACI value.
                        TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                        Select Case MyWL.PlainConcreteCodeMode
                            Case Is = 0
                                TypeString = TypeString & "Ft" & PS & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & PS & "' , Fc" & PS & "'= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            Case Is = 1
                                TypeString = TypeString & "ACI " & GREEK_PHI & "Ft=" & Math.Round(0.6 * RCsolver.ACI_318_fcTension(MyWL.Fc, MyI, Nothing), 2) & StrengthMat & " , Fc" & PS & "'= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                        End Select
                    End If
                End If
            Case Is = 3  'Tangent pile wall ( same as secant pile wall but w/ empty tangent piles)
                ' A tangent wall without reinforcement prints W as the pile diameter, joined by a
                ' plus sign to the beam designation, then the beam yield and Fc.
                If MyWL.UseReinforcement = False Then
                    TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.W, 3) & " " & UL & "+" & MyWL.Beam.DES & ", " & MyLanguage & Math.Round(MyWL.Beam.Sxx, 2) & " " & USxx & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                    TypeString = TypeString & "Fy" & PS & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                Else
                    If MyWL.UsePlainConcrete = False Then
                        ' Reinforced tangent piles always print the first RStop count and bar
                        ' name. UseUserRebars is not checked in this branch.
                        TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                        If MyWL.UseGFRP = False Then
                            TypeString = TypeString & "Fy" & PS & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                        Else
                            TypeString = TypeString & "GFRP: " & P3.GFRP_Materials(MyWL.GFRPmatIndex).Name & _
                                ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                        End If
                        If MyWL.Diaphragm(0).UseFiberReinforcement = True Then
                            TypeString = TypeString & ControlChars.NewLine & WallStringFiberReinforcement(MyWL, MyI)
                        End If
                    Else
                        TypeString = TypeString & "Pile Diam: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                        Select Case MyWL.PlainConcreteCodeMode
                            Case Is = 0
                                TypeString = TypeString & "Ft" & PS & " = " & Math.Round(MyWL.FcTP, 2) & "% of Fc" & PS & "' , Fc" & PS & "'= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            Case Is = 1
                                TypeString = TypeString & "ACI " & GREEK_PHI & "Ft=" & Math.Round(0.6 * RCsolver.ACI_318_fcTension(MyWL.Fc, MyI, Nothing), 2) & StrengthMat & " , Fc" & PS & "'= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                        End Select
                    End If
                End If
                ' The filler pile size is Secant_EmptyPile_Size when it is marked different,
                ' otherwise the main width W. The filler line is added after both the reinforced
                ' and unreinforced branches.
                If MyWL.HasFillerPile = True Then
                    If MyWL.Secant_EmptyPile_Different = True Then
                        TypeString = TypeString & ControlChars.NewLine & "Filler piles: " & Math.Round(MyWL.Secant_EmptyPile_Size, 3) & UL
                    Else
                        TypeString = TypeString & ControlChars.NewLine & "Filler piles: " & Math.Round(MyWL.W, 3) & UL
                    End If
                End If
            Case Is = 4
                ' The short and long forms below build the same diaphragm text, so an edit to one
                ' branch needs the same edit in the other.
                If UseShortVersionB Then
                    If MyWL.Diaphragm(0).UseUserRebars = True Then
                        TypeString = TypeString & "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", Custom rebar layout /" & Math.Round(MyWL.S, 2) & " " & UL & ControlChars.NewLine
                    ElseIf MyWL.Diaphragm(0).UseSingleLayer = False Then
                        ' Two-layer walls list the first RStop count and bar as L-Rebars and the
                        ' first RSbot count and bar as R-Rebars, followed by the spacing S after a
                        ' slash.
                        TypeString = TypeString & "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " L-Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", " & Math.Round(MyWL.Diaphragm(0).RSbot(0).N, 2) & " R-Rebars " & MyWL.Diaphragm(0).RSbot(0).R.Name & "/" & Math.Round(MyWL.S, 2) & " " & UL & ControlChars.NewLine
                    Else
                        ' Single-layer walls print the center bars only when the first RStop count
                        ' is above zero. A count of zero closes the line right after the
                        ' thickness.
                        TypeString = TypeString & "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat
                        If MyWL.Diaphragm(0).RStop(0).N > 0 Then
                            TypeString = TypeString & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & "  center bars " & MyWL.Diaphragm(0).RStop(0).R.Name & ControlChars.NewLine
                        Else
                            TypeString = TypeString & ControlChars.NewLine
                        End If
                    End If
                    ' T-diaphragm class indexes 29 and 30 add a line with the flange width, flange
                    ' thickness and web thickness.
                    If MyWL.WallTypeClassIndex = 29 Or MyWL.WallTypeClassIndex = 30 Then
                        TypeString = TypeString & "Bf= " & Math.Round(MyWL.Diaphragm(0).Bf, 2) & " " & SizeMat & ", Tf= " & Math.Round(MyWL.Diaphragm(0).Tf, 2) & " " & SizeMat & ", Tw= " & Math.Round(MyWL.Diaphragm(0).Tw, 2) & " " & SizeMat & ControlChars.NewLine
                    End If
                    ' PrestressType 0 prints the rebar or GFRP strength. Type 1 prints Fc and then
                    ' the strand description, which here ends with a line break.
                    Select Case MyWL.Diaphragm(0).PrestressType
                        Case Is = 0
                            If MyWL.UseGFRP = False Then
                                TypeString = TypeString & "Fy" & PS & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            Else
                                TypeString = TypeString & "GFRP: " & P3.GFRP_Materials(MyWL.GFRPmatIndex).Name & _
                                    ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            End If

                        Case Is = 1
                            TypeString = TypeString & "Prestressed: Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            TypeString = TypeString & MyWL.Diaphragm(0).PRS.ReturnReinfDescribe(DS.ProjectInfo) & ControlChars.NewLine
                    End Select
                    If MyWL.Diaphragm(0).UseFiberReinforcement = True Then
                        TypeString = TypeString & ControlChars.NewLine & WallStringFiberReinforcement(MyWL, MyI)
                    End If

                Else
                    If MyWL.Diaphragm(0).UseUserRebars = True Then
                        TypeString = TypeString & "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", Custom rebar layout /" & Math.Round(MyWL.S, 2) & " " & UL & ControlChars.NewLine
                    ElseIf MyWL.Diaphragm(0).UseSingleLayer = False Then
                        TypeString = TypeString & "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & " L-Rebars " & MyWL.Diaphragm(0).RStop(0).R.Name & ", " & Math.Round(MyWL.Diaphragm(0).RSbot(0).N, 2) & " R-Rebars " & MyWL.Diaphragm(0).RSbot(0).R.Name & "/" & Math.Round(MyWL.S, 2) & " " & UL & ControlChars.NewLine
                    Else
                        TypeString = TypeString & "Thick: " & Math.Round(MyWL.Diaphragm(0).H, 2) & " " & SizeMat
                        If MyWL.Diaphragm(0).RStop(0).N > 0 Then
                            TypeString = TypeString & ", " & Math.Round(MyWL.Diaphragm(0).RStop(0).N, 2) & "  center bars " & MyWL.Diaphragm(0).RStop(0).R.Name & ControlChars.NewLine
                        Else
                            TypeString = TypeString & ControlChars.NewLine
                        End If
                    End If
                    If MyWL.WallTypeClassIndex = 29 Or MyWL.WallTypeClassIndex = 30 Then
                        TypeString = TypeString & "Bf= " & Math.Round(MyWL.Diaphragm(0).Bf, 2) & " " & SizeMat & ", Tf= " & Math.Round(MyWL.Diaphragm(0).Tf, 2) & " " & SizeMat & ", Tw= " & Math.Round(MyWL.Diaphragm(0).Tw, 2) & " " & SizeMat & ControlChars.NewLine
                    End If
                    Select Case MyWL.Diaphragm(0).PrestressType
                        Case Is = 0
                            If MyWL.UseGFRP = False Then
                                TypeString = TypeString & "Fy" & PS & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            Else
                                TypeString = TypeString & "GFRP: " & P3.GFRP_Materials(MyWL.GFRPmatIndex).Name & _
                                    ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            End If

                        Case Is = 1
                            TypeString = TypeString & "Prestressed: Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat
                            TypeString = TypeString & MyWL.Diaphragm(0).PRS.ReturnReinfDescribe(DS.ProjectInfo) & ControlChars.NewLine
                    End Select
                    If MyWL.Diaphragm(0).UseFiberReinforcement = True Then
                        TypeString = TypeString & ControlChars.NewLine & WallStringFiberReinforcement(MyWL, MyI)
                    End If

                End If

            Case Is = 5 'SPTC
                ' SPTC walls print one beam line and one combined line for beam yield and concrete
                ' strength, with no reinforcement options.
                TypeString = TypeString & "Pile: " & MyWL.Beam.DES & ", " & MyLanguage & Math.Round(MyWL.Beam.Sxx, 2) & " " & USxx & ", @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                TypeString = TypeString & "Fy" & PS & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & StrengthMat & ", Fc" & PS & "= " & Math.Round(MyWL.Fc, 2) & StrengthMat

            Case Is = 7
                ' Gravity walls print the concrete density in the project gMat unit, together with
                ' rebar yield and Fc, on one line.
                TypeString = TypeString & "Concrete density: " & Math.Round(MyWL.gConc, 3) & " " & Ugmat & ", Fy" & PS & "Rebars = " & Math.Round(MyWL.FyRebar, 2) & " " & StrengthMat & ", Fc" & PS & "'= " & Math.Round(MyWL.Fc, 2) & StrengthMat

            Case Is = 8
                ' Beam Type 0 prints as an H-pile, optionally doubled, and Type 1 as a pipe pile.
                ' Any other type skips the section line but still prints the beam yield.
                If MyWL.Beam.Type = 0 Then
                    If MyWL.UseDoubleChannel = False Then
                        TypeString = TypeString & "H-Pile: " & MyWL.Beam.DES & ", " & "Sheets: " & MyWL.Sheet.Designation & " @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                    Else
                        TypeString = TypeString & "H-Pile: 2x" & MyWL.Beam.DES & ", " & "Sheets: " & MyWL.Sheet.Designation & " @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                    End If
                ElseIf MyWL.Beam.Type = 1 Then
                    TypeString = TypeString & "Pipe pile: " & MyWL.Beam.DES & ", " & "Sheets: " & MyWL.Sheet.Designation & " @" & Math.Round(MyWL.S, 2) & " " & UL & " O.C." & ControlChars.NewLine
                End If
                TypeString = TypeString & "Fy" & PS & "Beam = " & Math.Round(MyWL.FySteel, 2) & " " & StrengthMat
            Case Is = 9
                ' Box sheets print the designation and Sxx of their sheet equivalent rather than
                ' those of MyWL.Sheet.
                TypeString = TypeString & "DES: " & MyWL.MyBoxSheet.SheetEquivalent.Designation & ", " & MyLanguage & Math.Round(MyWL.MyBoxSheet.SheetEquivalent.Sxx, 2) & " " & USxx & "/" & UL & ControlChars.NewLine
                TypeString = TypeString & "Fy" & PS & "Sheet = " & Math.Round(MyWL.FySteel, 2) & " " & StrengthMat

            Case Is = 10
                ' Thickness is W times ConvLD, rounded to RoundDX decimals and labelled with
                ' UnitD. For example a W of 0.5, a ConvLD of 12 and a RoundDX of 1 print 6.
                TypeString = TypeString & "Thickness: " & Math.Round(MyWL.W * MyI.ConvLD, MyI.RoundDX) & " " & MyI.UnitD & ControlChars.NewLine
                If MyWL.WallTypeClassIndex = 48 Then
                    ' The steel plate prints the Fb field of the P3.Steel entry at SteelMatIndex
                    ' under an Fy label.
                    TypeString = TypeString & "Fy" & PS & " = " & Math.Round(P3.Steel(MyWL.SteelMatIndex).Fb, 2) & " " & StrengthMat
                Else
                    TypeString = TypeString & "Fb" & PS & ".timber = " & Math.Round(P3.Timber(MyWL.TimberMatIndex).Fb, 2) & " " & StrengthMat
                    Dim MyTimberDES As New TimberPileSTRdesign

                    Dim UseTempAdjust As Boolean = False
                    ' A WallConditions of 1 in the current stage turns on the temporary adjustment
                    ' passed to ReturnFb and the overstress note below.
                    If DS.Staging(Windex).S(MyN).WallConditions = 1 Then UseTempAdjust = True

                    ' Design Fb comes from TimberPileSTRdesign, using the converted thickness, the
                    ' timber material and the timber code selected by DS.TimberCodeIndex.
                    Dim Fb_Build As Double = MyTimberDES.ReturnFb(MyWL.W * MyI.ConvLD, MyI, P3.Timber(MyWL.TimberMatIndex), TimberCodes(DS.TimberCodeIndex), MyI.ConvLD, 1, False, UseTempAdjust, True, 2, 0)

                    TypeString = TypeString & ", Fb.des= " & Math.Round(Fb_Build, 2) & " " & StrengthMat

                    ' The note shows the code's OverStressTemp as a percent above one; for example
                    ' 1.33 gives (1.33 - 1) * 100 = 33. It appears only when the stage uses the
                    ' temporary adjustment and the code has an overstress.
                    If UseTempAdjust And TimberCodes(DS.TimberCodeIndex).HasOverStressForTemp Then
                        TypeString = TypeString & ControlChars.NewLine & "Uses " & Math.Round((TimberCodes(DS.TimberCodeIndex).OverStressTemp - 1.0) * 100, 1) & "% overstress on Fb"
                    End If
                End If
            Case Is = 11
                TypeString = TypeString & "DES: " & MyWL.Sheet.Designation & ", " & MyLanguage & Math.Round(MyWL.Sheet.Sxx, 2) & " " & USxx & "/" & UL & ControlChars.NewLine
                ' Vinyl sheets print the yield, then the allowable moment Mallow per unit length,
                ' rounded to the project's RoundM digits.
                TypeString = TypeString & "Vinyl Sheet Fy" & PS & "= " & Math.Round(MyWL.MyVinylSheet.Fy, 2) & " " & StrengthMat & ControlChars.NewLine
                TypeString = TypeString & "Mallow: " & Math.Round(MyWL.MyVinylSheet.Mallow, MyI.RoundM) & " " & MyI.UnitM & "/" & MyI.UnitL
            Case Is = 12
                TypeString = TypeString & "DES: " & MyWL.CorrugatedSheet.Name & ", " & MyLanguage & Math.Round(MyWL.CorrugatedSheet.Sxx, 3) & " " & USxx & "/" & UL & ControlChars.NewLine
                TypeString = TypeString & "Corrugated Sheet Fy" & PS & "= " & Math.Round(MyWL.CorrugatedSheet.FySkin, 2) & " " & StrengthMat & ControlChars.NewLine
                ' The bolt line is added only when the bolt name is not empty. It is the last
                ' corrugated-sheet line and has no trailing break.
                If MyWL.CorrugatedSheet.MyBolt.Name <> "" Then TypeString = TypeString & "Bolts: " & MyWL.CorrugatedSheet.MyBolt.Name

        End Select

        'add in supports if requested
        ' REVISED FOR ACTIVE SUPPORTS ONLY
        Dim SupportSection As String = ""
        Dim OnSupportType As String = ""
        ' Support text is built only when ShowSupportMethodB is set and DS uses the conventional
        ' method. Otherwise a single line break separates the section lines from what follows.
        If ShowSupportMethodB = True And DS.UseConventional = True Then
            '30 jan 2013 use beam method from staging
            Try
                ' GetActiveSupportsOnWall returns the number used below as the support count. Any
                ' exception is turned into -1, which makes the wall read as a cantilever.
                SupportNum = GetActiveSupportsOnWall(Windex, MyN, DS.Supports, ActiveSupports)
            Catch ex As Exception
                SupportNum = -1 'that will drive the logical below
            End Try


            ' A negative result is the cantilever case. Free earth can add a CALTRANS fixity
            ' percentage and a Rowe note; fixed earth adds nothing more.
            If SupportNum < 0 Then
                SupportSection = "Cantilever: "
                If DS.Staging(Windex).S(MyN).FreeEarth = True Then
                    If DS.Staging(Windex).S(MyN).CALTRANS_Settings.UseCantileverDeflectionMethod = True Then
                        ' The percentage is rounded to one decimal, so a DoFixDepthPercent of
                        ' 20.04 prints as (CALTRANS - D_Fix=20%).
                        OnSupportType = "(CALTRANS - D_Fix=" & Math.Round(DS.Staging(Windex).S(MyN).CALTRANS_Settings.DoFixDepthPercent, 1) & "%)"
                    End If
                    Dim RowString As String = ""
                    If DS.Staging(Windex).S(MyN).UseRowesMomentReduction = True Then
                        RowString = " & Rowe's M reductions"
                    End If
                    SupportSection = SupportSection & " Free earth" & OnSupportType & RowString & ControlChars.NewLine
                Else
                    SupportSection = SupportSection & " Fixed earth" & ControlChars.NewLine
                End If

            Else
                ' A positive count names the analysis method from WallBeamAnalysisType, and
                ' Multi_DistributeF selects the tributary wording. A value above 4 leaves only the
                ' Supports: label.
                If SupportNum > 0 Then
                    SupportSection = "Supports: "
                    If DS.Staging(Windex).S(MyN).Multi_DistributeF = False Then
                        Select Case DS.Staging(Windex).S(MyN).WallBeamAnalysisType
                            Case Is = 0 'TRUE BEAM METHOD
                                SupportSection = SupportSection & "Beam analysis" & ControlChars.NewLine
                            Case Is = 1
                                SupportSection = SupportSection & "FHWA Simple span beam analysis" & ControlChars.NewLine
                            Case Is = 2
                                SupportSection = SupportSection & "Simple spans with neg. moments" & ControlChars.NewLine
                            Case Is = 3
                                SupportSection = SupportSection & "California Trench Manual 2011" & ControlChars.NewLine
                            Case Is = 4
                                SupportSection = SupportSection & "NORVODEX ACM 2015" & ControlChars.NewLine
                        End Select
                    Else
                        Select Case DS.Staging(Windex).S(MyN).WallBeamAnalysisType
                            Case Is = 0 'TRUE BEAM METHOD
                                SupportSection = SupportSection & "Tributary heights" & ControlChars.NewLine
                            Case Is = 1
                                SupportSection = SupportSection & "FHWA Simple span beam - tributary" & ControlChars.NewLine
                            Case Is = 2
                                SupportSection = SupportSection & "Simple span neg. moment - tributary" & ControlChars.NewLine
                            Case Is = 3
                                SupportSection = SupportSection & "California Trench Man.11 - tributary" & ControlChars.NewLine
                            Case Is = 4
                                SupportSection = SupportSection & "NORVODEX ACM 2015" & ControlChars.NewLine
                        End Select
                    End If
                End If
                ' A count of exactly zero is written as Free earth, and only this case gets the
                ' CALTRANS note. A positive count ends with two line breaks, because its method
                ' text already ends with one before the break below.
                If SupportNum = 0 Then SupportSection = "Free earth"
                If DS.Staging(Windex).S(MyN).CALTRANS_Settings.UseCantileverDeflectionMethod = True And SupportNum = 0 Then
                    OnSupportType = " (CALTRANS - D_Fix=" & Math.Round(DS.Staging(Windex).S(MyN).CALTRANS_Settings.DoFixDepthPercent, 1) & "%)"
                End If
                SupportSection = SupportSection & OnSupportType & ControlChars.NewLine
            End If
            ' The leading line break keeps the support text off the last section line, which
            ' several branches leave without a trailing break.
            SupportSection = ControlChars.NewLine & SupportSection
        Else

            SupportSection = ControlChars.NewLine
        End If
        Dim PileString As String = ""
        Dim FricString As String = ""
        Dim WalLFric As Boolean = False
        Dim WallAFric As Boolean = False
        ' Wall friction text is produced when either UseWallFRP or UseWallFRA is set for the
        ' stage. UseWallFRA also sets WallAFric, which is passed on to the text generator.
        If DS.Staging(Windex).S(MyN).UseWallFRP = True Or DS.Staging(Windex).S(MyN).UseWallFRA = True Then
            WalLFric = True
            If DS.Staging(Windex).S(MyN).UseWallFRA = True Then
                WallAFric = True
            End If
        End If
        If WalLFric = True Then
            ' A wall instance passed in as MyWinstFR takes priority over the staging wall for the
            ' friction text. PileString and FricString stay empty unless that call sets them.
            If MyWinstFR IsNot Nothing Then
                GenerateWallStringWallFriction(MyWinstFR, PileString, WallAFric, FricString)
            Else
                GenerateWallStringWallFriction(DS.Staging(Windex).MyWall, PileString, WallAFric, FricString)
            End If

        End If

        Dim ElpassString As String = ""
        ' The Elpass line reads the staging wall and the DS.ProjectInfo unit, not MyWL or MyI. For
        ' example an ELpass of 12.3456 prints as 12.346 followed by the unit.
        If DS.Staging(Windex).MyWall.UseElPass = True Then
            ElpassString = "Continuous to Elpass= " & Math.Round(DS.Staging(Windex).MyWall.ELpass, 3) & DS.ProjectInfo.UnitL & ControlChars.NewLine
        End If

        ' The final order is header, type and section lines, support text, pile and friction text,
        ' then Elpass. Assigning to the function name sets the return value.
        RETURN_WallString = HeaderString & TypeString & SupportSection & PileString & FricString & ElpassString

    End Function

End Module
