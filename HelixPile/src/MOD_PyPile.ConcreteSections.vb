' Builds analysis section objects for non-helical concrete pile sections. Each routine reads one
' entry of NonHelicalSections, converts its dimensions and stresses with factors from GeneralInfo,
' and appends materials to the shared materials list before appending one section to PileSections.
' The section finds its materials by reading ids back from the tail of materials, so the rebar
' steel and the two concrete materials must be added in that order, right before the section. Each
' positioned steel beam then adds one more steel material and attaches to the section just
' created, the last entry of PileSections.
Imports DeepEx
Imports OpenTK.Graphics.OpenGL

Partial Module MOD_PyPile

    Partial Public Class PyPile

        ''' <summary>
        ''' Creates a solid circular section from NonHelicalSections(id): one rebar steel, two
        ''' concPopovic materials with identical inputs, the concreteCirc section, and then one
        ''' steel material and shape per positioned beam.
        ''' </summary>
        Public Sub ConcreteCirSectionNH(ByVal pile As Object, ByVal id As Object)

            Dim ConvL, ConvLL As Double
            ' ConvL scales the fourth-power property J and ConvLL scales bar areas; with ConvDX =
            ' 0.01, ConvLL = 1e-4 and ConvL = 1e-8.
            ConvL = GeneralInfo.ConvDX ^ 4
            ConvLL = GeneralInfo.ConvDX ^ 2
            Dim ConvDX As Double = GeneralInfo.ConvDX

            Dim ConvStress As Double
            ' For these three unit systems the stress factor comes from length alone as
            ' 1/ConvDX^2, so ConvDX = 0.01 gives 1e4; every other system uses the stored ConvE
            ' instead.
            If GeneralInfo.UnitSystem = UnitSystems.International Or GeneralInfo.UnitSystem = UnitSystems.SistemaInternacional Or GeneralInfo.UnitSystem = UnitSystems.mKS Then
                ConvStress = 1 / (GeneralInfo.ConvDX ^ 2)
            Else
                ConvStress = GeneralInfo.ConvE
            End If

            Dim radio As Single = NonHelicalSections(id).D
            Dim concType As Integer = NonHelicalSections(id).ConcreteId
            Dim steelID As Integer = NonHelicalSections(id).SteelRebarId
            Dim Along As Single = NonHelicalSections(id).Along
            Dim bound As Single = NonHelicalSections(id).hc
            Dim Nlong As Single = NonHelicalSections(id).Nlong

            materials.Add(New steel01)
            ' The id is taken from the list size after the add, so an empty list yields 100001,
            ' then 100002. Ids stay distinct as long as materials only grows.
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputsteel(RebarSteel(steelID).Fc * ConvStress, RebarSteel(steelID).E * ConvStress)

            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            ' Concrete takes its strength, the fixed strain 0.002 and its modulus, with both
            ' stresses scaled by ConvStress.
            materials(materials.Count - 1).inputconcrete(Concrete(concType).Fc * ConvStress, 0.002, Concrete(concType).E * ConvStress)

            ' A second concrete material with the same inputs; the section receives its id
            ' separately from the first.
            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(concType).Fc * ConvStress, 0.002, Concrete(concType).E * ConvStress)

            PileSections.Add(New concreteCirc)
            ' Tail indexing binds the ids: Count-1 is the second concrete, Count-2 the first
            ' concrete and Count-3 the rebar steel. Adding any material between these steps would
            ' shift the mapping. Along is an area, so it takes ConvLL rather than ConvDX.
            PileSections(PileSections.Count - 1).inputConcreteCircular(materials(materials.Count - 1).id, materials(materials.Count - 2).id, materials(materials.Count - 3).id, radio * ConvDX, bound * ConvDX, Nlong, Along * ConvLL, Concrete(concType).E * ConvStress)

            If NonHelicalSections(id).hasSteelBeams Then
                Dim Q As Integer = NonHelicalSections(id).PositionedBeams.count

                ' The loop runs from 1 to Q and reads index i-1, which walks the zero-based list;
                ' when Q = 0 it does not run.
                For i = 1 To Q
                    Dim BEAM As SteelBeam = NonHelicalSections(id).PositionedBeams(i - 1).BM
                    ' The beam's steel material is added before the type test, so it sits at
                    ' Count-1 for whichever Input call follows. The material is added even when
                    ' the type matches none of the branches.
                    materials.Add(New steel01)
                    materials(materials.Count - 1).id = 100000 + materials.Count
                    materials(materials.Count - 1).inputsteel(BEAM.Fy * ConvStress, BEAM.E * ConvStress)

                    If BEAM.Type = SteelBeam.Types.INPS Then

                        ' J is scaled by ConvDX^4 as a length-to-the-fourth quantity, while the
                        ' flange and web dimensions take ConvDX.
                        PileSections(PileSections.Count - 1).InputIbeam(materials(materials.Count - 1).id, BEAM.bf * ConvDX, BEAM.D * ConvDX, BEAM.tw * ConvDX, BEAM.tf * ConvDX, BEAM.E * ConvStress, BEAM.J * ConvL)

                    ElseIf BEAM.Type = SteelBeam.Types.Tube Then

                        PileSections(PileSections.Count - 1).InputPipe(materials(materials.Count - 1).id, BEAM.D * ConvDX, BEAM.tP * ConvDX, BEAM.E * ConvStress)

                    ElseIf BEAM.Type = SteelBeam.Types.HS Then
                        ' The HS shape receives D for both of its first two dimensions, plus the
                        ' wall thickness tP.
                        PileSections(PileSections.Count - 1).InputHS(materials(materials.Count - 1).id, BEAM.D * ConvDX, BEAM.D * ConvDX, BEAM.tP * ConvDX, BEAM.E * ConvStress)
                    End If

                Next
            End If

        End Sub

        ''' <summary>
        ''' Follows the same steps as ConcreteCirSectionNH, but builds a ConcreteCirHollow and also
        ''' reads D0 for the section call.
        ''' </summary>
        Public Sub ConcreteCirHollowSectionNH(ByVal pile As Object, ByVal id As Object)

            Dim ConvL, ConvLL As Double
            ConvL = GeneralInfo.ConvDX ^ 4
            ConvLL = GeneralInfo.ConvDX ^ 2
            Dim ConvDX As Double = GeneralInfo.ConvDX

            Dim ConvStress As Double
            ' Uses the same unit rule as the solid routine: 1/ConvDX^2 for the three listed
            ' systems, ConvE otherwise.
            If GeneralInfo.UnitSystem = UnitSystems.International Or GeneralInfo.UnitSystem = UnitSystems.SistemaInternacional Or GeneralInfo.UnitSystem = UnitSystems.mKS Then
                ConvStress = 1 / (GeneralInfo.ConvDX ^ 2)
            Else
                ConvStress = GeneralInfo.ConvE
            End If

            Dim radio As Single = NonHelicalSections(id).D
            Dim concType As Integer = NonHelicalSections(id).ConcreteId
            Dim steelID As Integer = NonHelicalSections(id).SteelRebarId
            Dim Along As Single = NonHelicalSections(id).Along
            Dim bound As Single = NonHelicalSections(id).hc
            Dim Nlong As Single = NonHelicalSections(id).Nlong
            ' D0 is converted with ConvDX and passed ahead of D in the section call.
            Dim rI As Single = NonHelicalSections(id).D0

            materials.Add(New steel01)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputsteel(RebarSteel(steelID).Fc * ConvStress, RebarSteel(steelID).E * ConvStress)

            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(concType).Fc * ConvStress, 0.002, Concrete(concType).E * ConvStress)

            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(concType).Fc * ConvStress, 0.002, Concrete(concType).E * ConvStress)

            PileSections.Add(New ConcreteCirHollow)
            ' Material ids are resolved as in the solid case: second concrete, first concrete,
            ' then rebar steel, read from the end of the list.
            PileSections(PileSections.Count - 1).inputConcreteCircularHollow(materials(materials.Count - 1).id, materials(materials.Count - 2).id, materials(materials.Count - 3).id, rI * ConvDX, radio * ConvDX, bound * ConvDX, Nlong, Along * ConvLL, Concrete(concType).E * ConvStress)

            If NonHelicalSections(id).hasSteelBeams Then
                Dim Q As Integer = NonHelicalSections(id).PositionedBeams.count

                ' The beam loop is the same as in the solid routine; each beam appends its own
                ' steel material, and the shape goes onto the hollow section just added.
                For i = 1 To Q
                    Dim BEAM As SteelBeam = NonHelicalSections(id).PositionedBeams(i - 1).BM
                    materials.Add(New steel01)
                    materials(materials.Count - 1).id = 100000 + materials.Count
                    materials(materials.Count - 1).inputsteel(BEAM.Fy * ConvStress, BEAM.E * ConvStress)

                    If BEAM.Type = SteelBeam.Types.INPS Then

                        PileSections(PileSections.Count - 1).InputIbeam(materials(materials.Count - 1).id, BEAM.bf * ConvDX, BEAM.D * ConvDX, BEAM.tw * ConvDX, BEAM.tf * ConvDX, BEAM.E * ConvStress, BEAM.J * ConvL)

                    ElseIf BEAM.Type = SteelBeam.Types.Tube Then

                        PileSections(PileSections.Count - 1).InputPipe(materials(materials.Count - 1).id, BEAM.D * ConvDX, BEAM.tP * ConvDX, BEAM.E * ConvStress)

                    ElseIf BEAM.Type = SteelBeam.Types.HS Then
                        ' As in the solid routine, HS uses D for both dimensions.
                        PileSections(PileSections.Count - 1).InputHS(materials(materials.Count - 1).id, BEAM.D * ConvDX, BEAM.D * ConvDX, BEAM.tP * ConvDX, BEAM.E * ConvStress)
                    End If

                Next
            End If


        End Sub

        ''' <summary>
        ''' Builds a rectangular ConcreteRec from W, H and the cover hcH. Bar areas are computed
        ''' here from bar diameters instead of being read as a stored area.
        ''' </summary>
        Public Sub ConcreteRectSectionNH(ByVal pile As Object, ByVal id As Object)

            Dim ConvL, ConvLL As Double
            ConvL = GeneralInfo.ConvDX ^ 4
            ConvLL = GeneralInfo.ConvDX ^ 2
            Dim ConvDX As Double = GeneralInfo.ConvDX

            Dim ConvStress As Double
            If GeneralInfo.UnitSystem = UnitSystems.International Or GeneralInfo.UnitSystem = UnitSystems.SistemaInternacional Or GeneralInfo.UnitSystem = UnitSystems.mKS Then
                ConvStress = 1 / (GeneralInfo.ConvDX ^ 2)
            Else
                ConvStress = GeneralInfo.ConvE
            End If

            Dim Width As Single = NonHelicalSections(id).W
            Dim Height As Single = NonHelicalSections(id).H
            Dim concType As Integer = NonHelicalSections(id).ConcreteId
            Dim steelID As Integer = NonHelicalSections(id).SteelRebarId
            ' The rectangular routine uses hcH, where the circular routines use hc.
            Dim bound As Single = NonHelicalSections(id).hcH
            Dim NlongTop As Single = NonHelicalSections(id).NlongTop
            Dim NlongBottom As Single = NonHelicalSections(id).NlongBottom

            ' Circular bar area π·d²/4: a diameter of 0.02 gives about 3.14e-4, which is later
            ' scaled by ConvLL.
            Dim AsTop As Single = (Math.PI * NonHelicalSections(id).DlongTop ^ 2) / 4
            Dim AsBottom As Single = (Math.PI * NonHelicalSections(id).DlongBottom ^ 2) / 4

            materials.Add(New steel01)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputsteel(RebarSteel(steelID).Fc * ConvStress, RebarSteel(steelID).E * ConvStress)

            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(concType).Fc * ConvStress, 0.002, Concrete(concType).E * ConvStress)


            ' The second concrete is created with the same strength, strain and modulus as the
            ' first, keeping the three-material layout the section call expects.
            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(concType).Fc * ConvStress, 0.002, Concrete(concType).E * ConvStress)

            PileSections.Add(New ConcreteRec)
            ' Passes converted width, height and cover, the top bar count, a literal 0 and the top
            ' bar area. Materials are resolved from the tail of the list, as in the circular
            ' routines.
            PileSections(PileSections.Count - 1).inputConcreteRectangular(materials(materials.Count - 1).id, materials(materials.Count - 2).id, materials(materials.Count - 3).id, Width * ConvDX, Height * ConvDX, bound * ConvDX, NlongTop, 0, AsTop * ConvLL, Concrete(concType).E * ConvStress)

            If NonHelicalSections(id).hasSteelBeams Then
                Dim Q As Integer = NonHelicalSections(id).PositionedBeams.count

                ' Each beam again adds a steel material first, so the Input call below always
                ' refers to that beam's own material.
                For i = 1 To Q
                    Dim BEAM As SteelBeam = NonHelicalSections(id).PositionedBeams(i - 1).BM
                    materials.Add(New steel01)
                    materials(materials.Count - 1).id = 100000 + materials.Count
                    materials(materials.Count - 1).inputsteel(BEAM.Fy * ConvStress, BEAM.E * ConvStress)

                    If BEAM.Type = SteelBeam.Types.INPS Then

                        PileSections(PileSections.Count - 1).InputIbeam(materials(materials.Count - 1).id, BEAM.bf * ConvDX, BEAM.D * ConvDX, BEAM.tw * ConvDX, BEAM.tf * ConvDX, BEAM.E * ConvStress, BEAM.J * ConvL)

                    ElseIf BEAM.Type = SteelBeam.Types.Tube Then

                        ' A tube gets its diameter and wall thickness in length units, with its
                        ' modulus scaled by ConvStress.
                        PileSections(PileSections.Count - 1).InputPipe(materials(materials.Count - 1).id, BEAM.D * ConvDX, BEAM.tP * ConvDX, BEAM.E * ConvStress)

                    ElseIf BEAM.Type = SteelBeam.Types.HS Then
                        PileSections(PileSections.Count - 1).InputHS(materials(materials.Count - 1).id, BEAM.D * ConvDX, BEAM.D * ConvDX, BEAM.tP * ConvDX, BEAM.E * ConvStress)
                    End If

                Next
            End If

        End Sub

    End Class

End Module
