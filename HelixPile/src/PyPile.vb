' Turns pile and anchor shaft descriptions into nonlinear material models and cross-section
' objects, and appends them to the shared materials and PileSections lists. Each builder first
' picks a stress/modulus factor E (1/ConvDX^2 for unit systems 1, 3 and 5, otherwise ConvE) and a
' length factor D = ConvDX, then scales every strength and modulus by E and every length by D.
' Materials are added before the sections that refer to them by id. The helical builders add
' sections in a fixed order (bare shaft, grouted shaft, external casing, casing plus grout) and
' record grout and casing extents in class fields and module flags. nonlinearpilesNH walks a
' pile's non-helical segments and hands each one to a builder chosen by its section type.
Imports System.Math

Partial Module MOD_PyPile

    Partial Public Class PyPile


        ''' <summary>
        ''' Read only by addLsec, which indexes it with the same 1-based counter that
        ''' nonlinearpilesNH uses for pile.Li.
        ''' </summary>
        Dim Li As List(Of Lsection)
        ''' <summary>
        ''' externalS and externalF bound the external casing along the shaft; the helical builders
        ''' always set them to 0 and pile.Lexternal.
        ''' </summary>
        Dim externalS As Single



        Dim externalF As Single
        ''' <summary>
        ''' groutS and groutF bound the grouted span, from Lfree to Lfree + Lfix -
        ''' ShaftGrout_Offset; for example, Lfree 2, Lfix 10 and offset 1 give a span from 2 to 11.
        ''' </summary>
        Dim groutS As Single
        Dim groutF As Single

        ''' <summary>
        ''' Adds one section per non-helical segment, in segment order, so PileSections lines up
        ''' with pile.Li when each branch adds exactly one section.
        ''' </summary>
        Public Sub nonlinearpilesNH(ByRef pile As Helical_Pile)

            ' The counter is 1-based, so every lookup subtracts one; addLsec receives the raw
            ' 1-based value and does its own subtraction.
            For i = 1 To pile.Li.Count
                Select Case NonHelicalSections(pile.Li(i - 1).NonHelicalIndex).SectionType
                    Case 3
                        steelSectionNh(pile, pile.Li(i - 1).NonHelicalIndex)

                    Case 0
                        ConcreteCirSectionNH(pile, pile.Li(i - 1).NonHelicalIndex)
                    Case 8
                        ConcreteCirHollowSectionNH(pile, pile.Li(i - 1).NonHelicalIndex)

                    Case 1
                        ConcreteRectSectionNH(pile, pile.Li(i - 1).NonHelicalIndex)
                    Case 2
                        ConcreteOctaSectionNH(pile, pile.Li(i - 1).NonHelicalIndex)
                    ' Any section type other than 0, 1, 2, 3 or 8 falls back to a plain elastic
                    ' section.
                    Case Else
                        addLsec(i)
                End Select

            Next

        End Sub







        ''' <summary>
        ''' Adds a linear-elastic section for the 1-based segment i, taking the section's properties
        ''' from its own getElasticSection.
        ''' </summary>
        Public Sub addLsec(i As Object)
            Dim E As Double
            Dim J As Double
            Dim Iyy As Double
            Dim D As Double

            ' J, Iyy and D are the fourth, second and first powers of ConvDX; for example, ConvDX
            ' 2 gives 16, 4 and 2. They are passed to getElasticSection together with E.
            J = (GeneralInfo.ConvDX) ^ 4
            Iyy = (GeneralInfo.ConvDX) ^ 2
            D = GeneralInfo.ConvDX
            ' For unit systems 1, 3 and 5, E is derived from ConvDX rather than read from ConvE;
            ' for example, ConvDX 10 gives E = 0.01.
            If GeneralInfo.UnitSystem = 1 Or GeneralInfo.UnitSystem = 5 Or GeneralInfo.UnitSystem = 3 Then
                E = 1 / GeneralInfo.ConvDX ^ 2
            Else
                E = GeneralInfo.ConvE
            End If
            ' getElasticSection receives the 0-based index, so the section list stays aligned with
            ' Li.
            PileSections.Add(NonHelicalSections(Li(i - 1).NonHelicalIndex).getElasticSection(i - 1, Iyy, D, E, J))

        End Sub

        ''' <summary>
        ''' Builds the materials and the chain of sections for a circular steel pipe shaft,
        ''' optionally grouted and optionally cased in an outer pipe or a reinforced concrete
        ''' jacket.
        ''' </summary>
        Public Sub steelPipeInput(ByRef section As Helical_Anchor, ByRef pile As Helical_Pile)
            Dim Ec As Double
            Dim E As Double
            Dim D As Double
            D = GeneralInfo.ConvDX
            If GeneralInfo.UnitSystem = 1 Or GeneralInfo.UnitSystem = 5 Or GeneralInfo.UnitSystem = 3 Then
                E = 1 / GeneralInfo.ConvDX ^ 2
            Else
                E = GeneralInfo.ConvE
            End If
            ' Ec equals E, so yield and compressive strengths are scaled by the same factor as the
            ' moduli.
            Ec = E
            ' Later calls look up materials(0), (1) and (2) by position, so the steel must land at
            ' index 0 and the grout materials at 1 and 2. This holds only when the list is empty
            ' on entry.
            materials.Add(New steel01())
            materials(materials.Count - 1).id = 100001
            materials(materials.Count - 1).inputsteel(section.Fy * Ec, section.E * E)

            ' Grout gets two models: an unconfined Popovic concrete (100002) and a Liang confined
            ' concrete (100003), which receives the pipe's yield stress, section type, diameter
            ' and wall thickness.
            If pile.ShaftIsGrouted Then
                materials.Add(New concPopovic())
                materials(materials.Count - 1).id = 100002
                materials(materials.Count - 1).inputconcrete(section.Fc * Ec, 0.002, section.Ec * E)
                materials.Add(New concLiangCir())
                materials(materials.Count - 1).id = 100003
                materials(materials.Count - 1).inputconfinedConcrete(section.Fc * Ec, 0.002, section.Ec * E, section.Fy * Ec, section.SectionType, section.Dp * D, section.Tp * D)
            End If
            ' The jacket concrete and rebar use fixed ids 100004 and 100005, which the
            ' concreteCirc inputs below refer to directly.
            If section.HasExternalRC Then
                materials.Add(New concPopovic())
                materials(materials.Count - 1).id = 100004
                materials(materials.Count - 1).inputconcrete(Concrete(section.RC.ConcMatIndex).Fc * Ec, 0.002, Concrete(section.RC.ConcMatIndex).E * E)
                materials.Add(New steel01())
                materials(materials.Count - 1).id = 100005
                materials(materials.Count - 1).inputsteel(RebarSteel(section.RC.RebarMatIndex).Fc * Ec, RebarSteel(section.RC.RebarMatIndex).E * E)
            End If

            ' The bare pipe comes first, with no grout or casing (zeros); its inner diameter is Dp
            ' - 2*Tp, so Dp 8 and Tp 0.5 give 7 before scaling.
            PileSections.Add(New SteelPipe())
            PileSections(PileSections.Count - 1).inputSteelPipe(materials(0).id, 0, 0, (section.Dp - (2 * section.Tp)) * D, section.Dp * D, section.E * E, 0, 0, 0, 0)

            ' Sets the grout extents and the module flag hasgrouting, then adds a grouted pipe
            ' (GENERAL_TYPE 2) that uses the confined concrete as core and the unconfined concrete
            ' as the second concrete argument.
            If pile.ShaftIsGrouted Then
                groutS = pile.Lfree
                groutF = pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset
                hasgrouting = 1
                PileSections.Add(New SteelPipe())
                PileSections(PileSections.Count - 1).GENERAL_TYPE = 2
                PileSections(PileSections.Count - 1).inputSteelPipe(materials(0).id, materials(2).id, materials(1).id, (section.Dp - (2 * section.Tp)) * D, section.Dp * D, section.E * E, pile.ShaftGroutDiameter * D, section.Ec * E, 0, 0)
            End If
            ' An outer pipe takes precedence over an RC jacket; only one casing section is built
            ' here.
            If section.HasExternalPipe Then
                externalS = 0
                externalF = pile.Lexternal
                hasexternal = 1
                PileSections.Add(New SteelPipe())
                PileSections(PileSections.Count - 1).GENERAL_TYPE = 3
                PileSections(PileSections.Count - 1).inputSteelPipe(materials(0).id, 0, 0, (section.Dp - (2 * section.Tp)) * D, section.Dp * D, section.E * E, 0, 0, section.ExternalPipe.Dp * D, section.ExternalPipe.Tp * D)
            ElseIf section.HasExternalRC Then
                externalS = 0
                externalF = pile.Lexternal
                ' The jacket section uses 100004 for both concrete arguments and 100005 for rebar,
                ' and only the first rebar layer RStop(0) is used. Rebar area is scaled by D
                ' squared because it is an area.
                Dim circ As New concreteCirc()
                circ.GENERAL_TYPE = 5
                circ.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                circ.InputPipe(materials(0).id, section.Dp * D, section.Tp * D, section.E * E)
                ' GENERAL_TYPE is assigned both before and after the input calls, so it ends as 5
                ' whatever those calls do to it.
                circ.GENERAL_TYPE = 5
                PileSections.Add(circ)
                ' A positive LrcONLY adds a jacket-only section (type 6) with no pipe inside it,
                ' and copies the length to the module-level LrcONLY.
                If pile.LrcONLY > 0 Then
                    LrcONLY = pile.LrcONLY
                    Dim circ2 As New concreteCirc()
                    circ2.GENERAL_TYPE = 6
                    circ2.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                    circ2.GENERAL_TYPE = 6
                    PileSections.Add(circ2)
                End If
            End If


            ' A shaft that is both cased and grouted gets one more section combining grout and
            ' casing, added after all the single-feature sections.
            If section.HasExternalPipe And pile.ShaftIsGrouted Then
                PileSections.Add(New SteelPipe())

                PileSections(PileSections.Count - 1).GENERAL_TYPE = 4
                PileSections(PileSections.Count - 1).inputSteelPipe(materials(0).id, materials(2).id, materials(1).id, (section.Dp - (2 * section.Tp)) * D, section.Dp * D, section.E * E, pile.ShaftGroutDiameter * D, section.Ec * E, section.ExternalPipe.Dp * D, section.ExternalPipe.Tp * D)
            ElseIf section.HasExternalRC And pile.ShaftIsGrouted Then
                Dim circ As New concreteCirc()
                circ.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                circ.InputPipe(materials(0).id, section.Dp * D, section.Tp * D, section.E * E)
                PileSections.Add(circ)
            End If

        End Sub

        ''' <summary>
        ''' Same sequence as steelPipeInput, but for a solid square bar. The grout has only an
        ''' unconfined Popovic model (materials(1)), because there is no hollow core to confine.
        ''' </summary>
        Public Sub squareSolidInput(ByRef section As Helical_Anchor, ByRef pile As Helical_Pile)
            Dim Ec As Double
            Dim E As Double
            Dim D As Double
            If GeneralInfo.UnitSystem = 1 Or GeneralInfo.UnitSystem = 5 Or GeneralInfo.UnitSystem = 3 Then
                E = 1 / GeneralInfo.ConvDX ^ 2
            Else
                E = GeneralInfo.ConvE
            End If
            D = GeneralInfo.ConvDX
            Ec = E
            materials.Add(New steel01())
            materials(materials.Count - 1).id = 100001
            materials(materials.Count - 1).inputsteel(section.Fy * Ec, section.E * E)

            If pile.ShaftIsGrouted Then
                materials.Add(New concPopovic())
                materials(materials.Count - 1).id = 100002
                materials(materials.Count - 1).inputconcrete(section.Fc * Ec, 0.002, section.Ec * E)
            End If

            ' Here Dp is the bar's side width. The grout and casing slots are zero for the bare
            ' section.
            PileSections.Add(New SteelSolidSquare())
            PileSections(PileSections.Count - 1).inputSteelSolidSquare(materials(0).id, 0, section.Dp * D, section.E * E, 0, 0, 0, 0)

            If pile.ShaftIsGrouted Then
                groutS = pile.Lfree
                groutF = pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset
                hasgrouting = 1
                PileSections.Add(New SteelSolidSquare())
                PileSections(PileSections.Count - 1).inputSteelSolidSquare(materials(0).id, materials(1).id, section.Dp * D, section.E * E, pile.ShaftGroutDiameter * D, section.Ec * E, 0, 0)
            End If

            If section.HasExternalPipe Then
                externalS = 0
                externalF = pile.Lexternal
                hasexternal = 1
                PileSections.Add(New SteelSolidSquare())
                PileSections(PileSections.Count - 1).inputSteelSolidSquare(materials(0).id, 0, section.Dp * D, section.E * E, 0, 0, section.ExternalPipe.Dp * D, section.ExternalPipe.Tp * D)
            ElseIf section.HasExternalRC Then
                externalS = 0
                externalF = pile.Lexternal
                LrcONLY = pile.LrcONLY
                ' The RC jacket here holds a square steel patch instead of a pipe. The patch spans
                ' from (-o/2, -o/2) to (o/2, o/2), centred on the section axis, where o is the
                ' scaled side width.
                Dim circ As New concreteCirc()
                circ.GENERAL_TYPE = 5
                circ.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                Dim o As Double
                o = section.Dp * D
                circ.InputSqPatch(materials(0).id, 20, 20, -o / 2, -o / 2, o / 2, o / 2)
                ' The patch has no torsional stiffness of its own, so a steel term scaled by
                ' (o / 2)^4 is added to GJ.
                circ.GJ = circ.GJ + ((section.E * E) / 1.6) * (2.25 * (o / 2) ^ 4)
                PileSections.Add(circ)
                If pile.LrcONLY > 0 Then
                    Dim circ2 As New concreteCirc()
                    circ2.GENERAL_TYPE = 6
                    circ2.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                    circ2.GENERAL_TYPE = 6
                    PileSections.Add(circ2)

                End If
            End If

            If section.HasExternalPipe And pile.ShaftIsGrouted Then
                PileSections.Add(New SteelSolidSquare())
                PileSections(PileSections.Count - 1).inputSteelSolidSquare(materials(0).id, materials(1).id, section.Dp * D, section.E * E, pile.ShaftGroutDiameter * D, section.Ec * E, section.ExternalPipe.Dp * D, section.ExternalPipe.Tp * D)
            ElseIf section.HasExternalRC And pile.ShaftIsGrouted Then
                Dim circ As New concreteCirc()
                circ.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                Dim o As Double
                o = section.Dp * D
                circ.InputSqPatch(materials(0).id, 20, 20, -o / 2, -o / 2, o / 2, o / 2)
                ' Worked example: o = 2 gives (o/2)^4 = 1, so GJ grows by 2.25/1.6 = 1.40625 times
                ' the scaled steel modulus.
                circ.GJ = circ.GJ + ((section.E * E) / 1.6) * (2.25 * (o / 2) ^ 4)
                PileSections.Add(circ)
            End If

        End Sub

        ''' <summary>
        ''' Same sequence as steelPipeInput, but for a hollow square tube. The grout core is
        ''' confined with the rectangular Liang model (ConcLiangRec) instead of the circular one.
        ''' </summary>
        Public Sub squareHollowInput(ByRef section As Helical_Anchor, ByRef pile As Helical_Pile)
            Dim Ec As Double
            Dim E As Double
            Dim D As Double
            If GeneralInfo.UnitSystem = 1 Or GeneralInfo.UnitSystem = 5 Or GeneralInfo.UnitSystem = 3 Then
                E = 1 / GeneralInfo.ConvDX ^ 2
            Else
                E = GeneralInfo.ConvE
            End If
            D = GeneralInfo.ConvDX
            Ec = E
            materials.Add(New steel01())
            materials(materials.Count - 1).id = 100001
            materials(materials.Count - 1).inputsteel(section.Fy * Ec, section.E * E)

            If pile.ShaftIsGrouted Then
                materials.Add(New concPopovic())
                materials(materials.Count - 1).id = 100002
                materials(materials.Count - 1).inputconcrete(section.Fc * Ec, 0.002, section.Ec * E)
                materials.Add(New ConcLiangRec())
                materials(materials.Count - 1).id = 100003
                materials(materials.Count - 1).inputconfinedConcrete(section.Fc * Ec, 0.002, section.Ec * E, section.Fy * Ec, section.SectionType, section.Dp * D, section.Tp * D)
            End If
            If section.HasExternalRC Then
                materials.Add(New concPopovic())
                materials(materials.Count - 1).id = 100004
                materials(materials.Count - 1).inputconcrete(Concrete(section.RC.ConcMatIndex).Fc * Ec, 0.002, Concrete(section.RC.ConcMatIndex).E * E)
                materials.Add(New steel01())
                materials(materials.Count - 1).id = 100005
                materials(materials.Count - 1).inputsteel(RebarSteel(section.RC.RebarMatIndex).Fc * Ec, RebarSteel(section.RC.RebarMatIndex).E * E)
            End If

            PileSections.Add(New SteelHollowSquare())
            ' The arguments are side width and wall thickness, not inner and outer diameters as
            ' for the pipe.
            PileSections(PileSections.Count - 1).inputSteelHollowSquare(materials(0).id, 0, 0, section.Dp * D, section.Tp * D, section.E * E, 0, 0, 0, 0)

            If pile.ShaftIsGrouted Then
                groutS = pile.Lfree
                groutF = pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset
                hasgrouting = 1
                PileSections.Add(New SteelHollowSquare())
                PileSections(PileSections.Count - 1).inputSteelHollowSquare(materials(0).id, materials(2).id, materials(1).id, section.Dp * D, section.Tp * D, section.E * E, pile.ShaftGroutDiameter * D, section.Ec * E, 0, 0)
            End If
            If section.HasExternalPipe Then
                externalS = 0
                externalF = pile.Lexternal
                hasexternal = 1
                PileSections.Add(New SteelHollowSquare())
                PileSections(PileSections.Count - 1).inputSteelHollowSquare(materials(0).id, 0, 0, section.Dp * D, section.Tp * D, section.E * E, 0, 0, section.ExternalPipe.Dp * D, section.ExternalPipe.Tp * D)
            ElseIf section.HasExternalRC Then
                externalS = 0
                externalF = pile.Lexternal
                LrcONLY = pile.LrcONLY
                Dim circ As New concreteCirc()
                circ.GENERAL_TYPE = 5
                circ.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                ' InputHS receives Dp twice, for both sides of the tube, so the embedded steel is
                ' square.
                circ.InputHS(materials(0).id, section.Dp * D, section.Dp * D, section.Tp * D, section.E * E)
                PileSections.Add(circ)
                If pile.LrcONLY > 0 Then
                    Dim circ2 As New concreteCirc()
                    circ2.GENERAL_TYPE = 6
                    circ2.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                    circ2.GENERAL_TYPE = 6
                    PileSections.Add(circ2)
                End If
            End If

            If section.HasExternalPipe And pile.ShaftIsGrouted Then
                PileSections.Add(New SteelHollowSquare())
                PileSections(PileSections.Count - 1).GENERAL_TYPE = 4
                PileSections(PileSections.Count - 1).inputSteelHollowSquare(materials(0).id, materials(2).id, materials(1).id, section.Dp * D, section.Tp * D, section.E * E, pile.ShaftGroutDiameter * D, section.Ec * E, section.ExternalPipe.Dp * D, section.ExternalPipe.Tp * D)
            ElseIf section.HasExternalRC And pile.ShaftIsGrouted Then
                Dim circ As New concreteCirc()
                ' In this combined grouted-and-jacketed case, GENERAL_TYPE is set to 1 before the
                ' input calls and is not set again afterwards.
                circ.GENERAL_TYPE = 1
                circ.inputConcreteCircular(100004, 100004, 100005, section.RC.H * D, section.RC.RStop(0).C * D, section.RC.RStop(0).N, section.RC.RStop(0).R.Ast * D ^ 2, Concrete(section.RC.ConcMatIndex).E * E)
                circ.InputHS(materials(0).id, section.Dp * D, section.Dp * D, section.Tp * D, section.E * E)
                PileSections.Add(circ)
            End If

        End Sub

        ''' <summary>
        ''' Builds a composite steel section for a non-helical segment from its steel shape and its
        ''' concrete fill, numbering materials from the current list size instead of using fixed
        ''' ids.
        ''' </summary>
        Public Sub steelSectionNh(pile As Object, id As Object)
            Dim J As Double
            Dim Iyy As Double
            Dim E As Double
            Dim D As Double


            J = (GeneralInfo.ConvDX) ^ 4
            Iyy = (GeneralInfo.ConvDX) ^ 2
            D = GeneralInfo.ConvDX
            If GeneralInfo.UnitSystem = 1 Or GeneralInfo.UnitSystem = 5 Or GeneralInfo.UnitSystem = 3 Then
                E = 1 / GeneralInfo.ConvDX ^ 2
            Else
                E = GeneralInfo.ConvE
            End If
            Dim Ec As Double
            Ec = E
            ' The section's steel shape supplies the strengths, dimensions and Type used below.
            Dim steel As SteelBeam = NonHelicalSections(id).getSteelSection
            Dim Force As Single
            Dim Con As Integer
            ' The segment's D is read into Force and later fills the argument slot that the
            ' helical builders fill with ShaftGroutDiameter * D.
            Force = NonHelicalSections(id).D
            Con = NonHelicalSections(id).ConcreteId
            materials.Add(New steel01())
            ' Each id is 100000 plus the list count after the add. For example, with 4 existing
            ' materials, the steel gets 100005 and the concrete 100006.
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputsteel(steel.Fy * Ec, steel.E * E)

            materials.Add(New concPopovic())
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(Con).Fc * Ec, 0.002, Concrete(Con).E * E)
            ' Every case adds a third material, so Count-3, Count-2 and Count-1 always refer to
            ' the steel, the first concrete and the third material. For any other Type, no section
            ' is added, but the two materials above stay in the list.
            Select Case steel.Type
                Case 1
                    materials.Add(New concLiangCir())
                    materials(materials.Count - 1).id = 100000 + materials.Count
                    materials(materials.Count - 1).inputconfinedConcrete(Concrete(Con).Fc * Ec, 0.002, Concrete(Con).E * E, steel.Fy * Ec, steel.Type, steel.D * D, steel.tP * D)
                    PileSections.Add(New SteelPipe())
                    ' The confined concrete (Count-1) comes before the unconfined one (Count-2),
                    ' matching the order in the helical grouted pipe.
                    PileSections(PileSections.Count - 1).inputSteelPipe(materials(materials.Count - 3).id, materials(materials.Count - 1).id, materials(materials.Count - 2).id, (steel.D - (2 * steel.tP)) * D, steel.D * D, steel.E * E, Force * D, Concrete(Con).E * E, 0, 0)

                Case 2
                    materials.Add(New ConcLiangRec())
                    materials(materials.Count - 1).id = 100000 + materials.Count
                    materials(materials.Count - 1).inputconfinedConcrete(Concrete(Con).Fc * Ec, 0.002, Concrete(Con).E * E, steel.Fy * Ec, steel.Type, steel.D * D, steel.tP * D)
                    PileSections.Add(New SteelHollowSquare())
                    PileSections(PileSections.Count - 1).inputSteelHollowSquare(materials(materials.Count - 3).id, materials(materials.Count - 1).id, materials(materials.Count - 2).id, steel.D * D, steel.tP * D, steel.E * E, Force * D, Concrete(Con).E * E, 0, 0)

                ' I-beams get a second unconfined Popovic concrete instead of a confined model.
                Case 0
                    materials.Add(New concPopovic())
                    materials(materials.Count - 1).id = 100000 + materials.Count
                    materials(materials.Count - 1).inputconcrete(Concrete(Con).Fc * Ec, 0.002, Concrete(Con).E * E)
                    PileSections.Add(New steelIbeam())
                    ' The I-beam receives steel.J and steel.Iyy as stored, without unit scaling,
                    ' unlike its lengths and modulus.
                    PileSections(PileSections.Count - 1).inputSteelIbeam(materials(materials.Count - 3).id, materials(materials.Count - 2).id, materials(materials.Count - 1).id, steel.bf * D, steel.tf * D, steel.D * D, steel.tw * D, steel.E * E, steel.J, steel.Iyy, Force * D, Concrete(Con).E * E)

            End Select

        End Sub
        ''' <summary>
        ''' Builds a stone column section whose material is a multilinear spring law taken directly
        ''' from SpringTension and SpringComp.
        ''' </summary>
        Public Sub StoneCirSectionNH(pile As Object, id As Object, D As Object, ByRef SpringTension As Object, ByRef SpringComp As Object)
            Dim J As Double
            Dim Iyy As Double
            Dim E As Double
            Dim DD As Double


            J = (GeneralInfo.ConvDX) ^ 4
            Iyy = (GeneralInfo.ConvDX) ^ 2
            DD = GeneralInfo.ConvDX
            If GeneralInfo.UnitSystem = 1 Or GeneralInfo.UnitSystem = 5 Or GeneralInfo.UnitSystem = 3 Then
                E = 1 / GeneralInfo.ConvDX ^ 2
            Else
                E = GeneralInfo.ConvE
            End If


            materials.Add(New StoneColumnMultiLinear())
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputStoneColumn(SpringTension, SpringComp)

            PileSections.Add(New StoneColumnCirc())
            ' The diameter is scaled by DD, and the modulus is one tenth of the first Concrete
            ' entry's modulus after scaling; for example, 3000 with E = 1 gives 300.
            PileSections(PileSections.Count - 1).inputStoneCircular(materials(materials.Count - 1).id, D * DD, 0.1 * Concrete(0).E * E)

        End Sub

    End Class

End Module
