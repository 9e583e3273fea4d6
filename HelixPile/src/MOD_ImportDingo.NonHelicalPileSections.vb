' Turns one imported pile record into HelixPile pile settings and a list of shaft cross-sections
' for a non-helical pile. The first half reads the installation method, material and shape text
' and sets flags: section kind, taper, fill concrete and tip enlargement. The second half uses
' those flags to build a steel, concrete or step-tapered pipe section. Concrete strength text is
' matched against project3D.Concrete or written into a new or next material entry, and the ByRef
' iCONC carries the last written index back to the caller for the next pile. The sections go
' through addConcreteSectiontoNonhelical in list order, shaft first and then any enlarged tip.
Imports System.Drawing
Imports HelixPile.Mod_Math

Partial Module MOD_ImportDingo
    Partial Public Class DingoImporter

#Region "NON-HELICAL PILES - CONVERT DINGO PILES TO HELIXPILE NON-HELICAL PILE"
        ''' <summary>
        ''' Converts a DingoPile to a HelixPile NonHelicalPile
        ''' </summary>
        ''' <param name="p">DingoPile to Convert</param>
        ''' <param name="o">HelixPile to convert into</param>
        ''' <param name="b">Boring at Dingo Pile</param>
        ''' <param name="iCONC">index of concretematerial</param>
        ''' <returns>A list of PileSections to add to the return HelixDI_PILE</returns>
        Public Function ImportPileNonHelicalSection(ByRef p As DingoPile, ByRef o As MOD_PileClass.Pile, ByRef b As MOD_BoringClass.Boring, ByRef iCONC As Integer)
            ' Only the driven-steel branch clears bEMG. It decides whether the octagonal, square
            ' or rectangular shape text is read for driven piles.
            Dim bEMG As Boolean = True
            Dim sConcrete As New ConcreteSection
            Dim iConcreteType As Integer
            Dim oSb As New SteelBeam
            Dim iTaper As Integer = 0
            ' Set only for driven piles whose method text mentions both "fill" and "conc". It
            ' matters only for a steel pipe, where it fills the pipe bore with concrete.
            Dim bHasFillConcrete As Boolean = False
            ' Set only for DD piles. When set, a second, wider tip section may be appended after
            ' the shaft.
            Dim bIsTipDiameterDifferent As Boolean = False

            If p.Material.ToLower.StartsWith("conc") Then
                bEMG = True
            End If
            ''pile properties
            o.MyPile.Name = p.Id
            ''select pile type description - default circular section
            iConcreteType = 4    'default is circular
            ' The section takes the pile Id as its name for now; the geometry code below usually
            ' replaces it with a dimension-based name.
            sConcrete.Name = p.Id
            oSb = New SteelBeam
            oSb.Type = 0    'H beam

            ' The method checks are separate Ifs keyed on different leading words, so at most one
            ' sets PileInstallMethod. When none match, the pile keeps the install method it
            ' already had.
            If p.InstallationMethod.ToLower.StartsWith("bored") Or p.InstallationMethod.ToLower.StartsWith("drill") Then
                o.MyPile.PileInstallMethod = 1   'bored pile
            End If

            ' Shape, material and taper are read only inside this driven block. Bored, CFA and
            ' drilled piles therefore keep the circular default whatever their shape text says.
            If p.InstallationMethod.ToLower.StartsWith("driven") Then
                o.MyPile.PileInstallMethod = 2   'driven pile
                o.MyPile.PileTipPlugCondition = 1
                If p.InstallationMethod.ToLower.Contains("precast") Then
                    o.MyPile.IsPermanent = True
                    iConcreteType = 0    'precast
                    o.MyPile.PrecastTypeDriven = 1
                ElseIf p.InstallationMethod.ToLower.Contains("fill") And p.InstallationMethod.ToLower.Contains("conc") Then
                    bHasFillConcrete = True
                End If

                ' Under VB string comparison a Nothing shape equals "", so a missing shape skips
                ' this test.
                If p.Shape <> "" Then
                    If p.Shape.ToLower.StartsWith("circ") Then
                        iConcreteType = 4    'circular
                        ' A circular driven pile becomes a pipe if it is also steel; otherwise it
                        ' stays an H beam.
                        oSb.Type = 1    'pipe 
                    End If
                End If

                ' A driven steel pile with a non-circular shape keeps oSb.Type 0, so it is built
                ' as an H beam below.
                If p.Material.ToLower.StartsWith("steel") Then
                    iConcreteType = 9    'steel
                    bEMG = False
                End If

                ''Helical Pile Taper Type - Determine if Step or Cont
                If p.InstallationMethod.ToLower.Contains("step taper") Then
                    ' A step taper sends the pile to the Case 1 branch, which ignores the
                    ' dimensions, wall thickness and concrete data entirely.
                    iTaper = 1
                End If

                If bEMG Then
                    If p.Shape IsNot Nothing Then
                        ' Skipped for steel piles, so type 9 stays; otherwise an octagonal, square
                        ' or rectangular shape sets the concrete type. When the text holds
                        ' both "oct" and "square", square wins.
                        If p.Shape.ToLower.StartsWith("oct") Then
                            iConcreteType = 8    'octagonal
                        End If

                        If p.Shape.ToLower.Contains("square") Or p.Shape.ToLower.Contains("rect") Then
                            iConcreteType = 0    'square and rectangular
                        End If
                    End If
                End If
            End If

            If p.InstallationMethod.ToLower.StartsWith("cfa") Then
                o.MyPile.PileInstallMethod = 5   'CFA pile
            End If

            ' For DD piles the drilled-in subtype is the first of descriptions 1 to 8 found
            ' anywhere in the lower-cased method text, and 0 if none is found.
            If p.InstallationMethod.ToLower.StartsWith("dd") Then
                o.MyPile.PileInstallMethod = 6   'DD pile

                Dim sInstallationMethodRemark As String = p.InstallationMethod.ToLower
                Dim drilledinspileType As Integer = 0
                For i As Integer = 1 To 8
                    If sInstallationMethodRemark.Contains(Helical_Pile.GetDrilledInDescription(i).ToLower) = True Then
                        drilledinspileType = i
                        Exit For
                    End If
                Next
                o.MyPile.PileTypeDD = drilledinspileType

                ' A DD pile is always a circular concrete section, so its shape text is not
                ' consulted.
                iConcreteType = 4
                ' Every DD subtype except 5 allows an enlarged tip, and so does 0, when no
                ' description matched.
                If Not drilledinspileType = 5 Then bIsTipDiameterDifferent = True
            End If

            ' Without a ground level on the record, the pile head is placed at the elevation of
            ' the boring's layer at index 1.
            If p.GroundLevel IsNot Nothing Then
                o.MyPile.Z = p.GroundLevel
            Else
                o.MyPile.Z = b.MyLayers(1).EL
            End If

            ' Piles are imported as vertical, and steel strength and stiffness come from the first
            ' steel material.
            o.MyPile.Angle = 90
            oSb.Fy = Steel(0).Fb
            oSb.E = Steel(0).E
            ' Holds the shaft sections in the order addConcreteSectiontoNonhelical produced them;
            ' this list is the function's only return value.
            Dim oShaftSections As New List(Of Object)

            Select Case iTaper
                Case 0

                    ''Geometry definition
                    If iConcreteType = 9 Then   'steel beam
                        ' Record dimensions are multiplied by 100 and areas by 10000; the 600 mm
                        ' naming example further down shows Dimension in metres and H in
                        ' centimetres.
                        Select Case oSb.Type
                            Case 0  'H beam
                                ' The name joins the raw record dimensions; the scaled values go
                                ' into D and bf.
                                oSb.Name = "HE " & p.Dimension & "x" & p.BaseDimension
                                oSb.Section = oSb.Name
                                oSb.D = p.Dimension * 100
                                oSb.bf = p.BaseDimension * 100
                                oSb.A = p.ShaftArea * 10000
                                If p.WallThickness IsNot Nothing Then
                                    oSb.tf = p.WallThickness * 100
                                    oSb.tw = p.WallThickness * 100
                                End If

                                ' The fallback runs when the record gives no wall thickness or a
                                ' zero one. It then uses the same estimated thickness for web and
                                ' flange.
                                If oSb.tf = 0 Then
                                    oSb.tf = GetFlangeThickness(oSb)
                                    oSb.tw = oSb.tf
                                End If
                                ''set properties 
                                SetHsteelBeamProperties(oSb)
                            Case 1  'pipe
                                ' Despite its name, tmm holds the record wall thickness times 100,
                                ' in the same unit as dd.
                                Dim dd As Double = p.Dimension * 100
                                Dim tmm As Double = 0
                                If p.WallThickness IsNot Nothing Then tmm = p.WallThickness * 100
                                ' With no usable wall thickness, the thickness is derived from the
                                ' outer size and the shaft area instead.
                                If tmm = 0 And p.ShaftArea IsNot Nothing Then
                                    oSb.A = p.ShaftArea * 10000
                                    tmm = GetPipeThickness(dd, oSb.A)
                                End If

                                ' If neither thickness nor area helped, the pipe falls back to
                                ' 12.5/10 = 1.25 in dd's unit.
                                If tmm = 0 Then tmm = 12.5 / 10

                                ' The name rounds both values to one decimal. The full-precision
                                ' dd and tmm go into CalculateSteelbeamPipe, which fills in the
                                ' rest of the pipe properties.
                                oSb.Name = "CHS" & Math.Round(dd, 1) & "x" & Math.Round(tmm, 1)
                                oSb.tP = tmm
                                CalculateSteelbeamPipe(oSb, dd, tmm)

                        End Select

                        sConcrete.SteelSecHasConc = False

                        Dim oPosSB As New PositionedSteelBeam
                        oPosSB.BM = oSb
                        ' A steel section carries exactly one positioned beam, the converted H
                        ' beam or pipe. No ConcMatIndex, gross area or reinforcement areas are set
                        ' on this path.
                        sConcrete.SteelBMS = New List(Of PositionedSteelBeam)   'always the first one
                        sConcrete.SteelBMS.Add(oPosSB)
                        sConcrete.Type = iConcreteType

                        If oSb.Type = 1 Then    'pipe
                            If bHasFillConcrete Then

                                ' A concrete-filled pipe gets a concrete core as wide as the
                                ' pipe's bore: outer D less two wall thicknesses.
                                sConcrete.H = oSb.D - 2 * oSb.tP
                                sConcrete.SteelSecHasConc = True
                            End If

                        End If

                    Else
                        ''define rebar and/or shaft dimensions
                        If p.Dimension Is Nothing Then
                            ' Defaults apply only when Dimension is missing: 0.6 for circular and
                            ' octagonal, 0.36 by 0.36 otherwise. A given Dimension with a missing
                            ' BaseDimension gets no default.
                            If iConcreteType = 4 OrElse iConcreteType = 8 Then
                                p.Dimension = 60 / 100 'set default
                            Else
                                p.Dimension = 36 / 100 'set default
                                p.BaseDimension = 36 / 100
                            End If
                        End If

                        ' Dimension 0.6 gives H = 60, which the names below print as 600 after the
                        ' ×10.
                        sConcrete.H = p.Dimension * 100
                        sConcrete.Type = iConcreteType
                        ' The Sv and Rv values are fixed defaults, because the record carries no
                        ' spiral or link data.
                        sConcrete.Sv = 15   'spiral not defined
                        sConcrete.Rv = Rebars(2)

                        ' Any positive wall thickness turns the concrete section into a steel tube
                        ' (type 7) of equal web and flange thickness. For H = 60 and WallThickness
                        ' 0.01, dd = 1 and Dinside = 58.
                        If p.WallThickness IsNot Nothing Then
                            If p.WallThickness > 0 Then
                                Try
                                    Dim dd As Double = p.WallThickness * 100
                                    If dd > 0 Then
                                        iConcreteType = 7    'steel tube
                                        sConcrete.Tw = dd
                                        sConcrete.Tf = dd
                                        sConcrete.Dinside = sConcrete.H - 2 * dd

                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If

                        Select Case iConcreteType
                            Case 4, 8
                                ' Circular and octagonal sections get one top layer of 8 Rebars(8)
                                ' bars at cover 10; H = 60 gives the name prefix Φ600.
                                sConcrete.Name = Mod_Math.GREEK_PHI & Math.Round(sConcrete.H * 10, 1)
                                sConcrete.RStop(0).N = 8
                                sConcrete.RStop(0).C = 10
                                sConcrete.RStop(0).R = Rebars(8)

                                sConcrete.Type = iConcreteType

                                'Gewi thread bar
                                If p.Material.ToLower.Contains("gewi thread bar") Then
                                    ' A Gewi material keeps the concrete name but swaps in a steel
                                    ' bar model. It is a pipe of outer size 5 and wall 2.5, so the
                                    ' wall reaches the centre and the bar is solid. The section
                                    ' type then becomes 9, with concrete around the bar.
                                    sConcrete.Name = sConcrete.Name & " Gewi thread bar 50mm"
                                    sConcrete.UseUserRebars = True
                                    Dim nrf As New ReinforcementLayer
                                    Dim oSB1 As New SteelBeam
                                    CalculateSteelbeamPipe(oSB1, 5, 2.5)
                                    oSB1.Fy = 550
                                    oSB1.E = Steel(0).E
                                    oSB1.Name = "Gewi thread bar 50mm"
                                    oSB1.Type = 5
                                    Dim oPosSB1 As New PositionedSteelBeam
                                    oPosSB1.BM = oSB1
                                    sConcrete.SteelBMS = New List(Of PositionedSteelBeam)   'always the first one
                                    sConcrete.SteelBMS.Add(oPosSB1)
                                    ' This overrides the type set just above, so a Gewi pile is
                                    ' treated as a steel section that contains concrete.
                                    sConcrete.Type = 9
                                    sConcrete.SteelSecHasConc = True
                                End If
                            Case 7  'steel tube
                                ' A steel tube gets the same name and top layer as a circular
                                ' section, but keeps type 7.
                                sConcrete.Name = Mod_Math.GREEK_PHI & Math.Round(sConcrete.H * 10, 1)
                                sConcrete.RStop(0).N = 8
                                sConcrete.RStop(0).C = 10
                                sConcrete.RStop(0).R = Rebars(8)

                                sConcrete.Type = iConcreteType
                            Case Else
                                ''square and rectang.
                                sConcrete.Bf = p.BaseDimension * 100
                                sConcrete.Tw = p.BaseDimension * 100
                                sConcrete.Name = "RE" & Math.Round(sConcrete.H * 10, 1) & "x" & Math.Round(sConcrete.Bf * 10, 1)
                                sConcrete.RStop(0).N = 4
                                sConcrete.RStop(0).C = 10
                                sConcrete.RStop(0).R = Rebars(8)
                                sConcrete.RSbot(0).N = 4
                                sConcrete.RSbot(0).C = 10
                                sConcrete.RSbot(0).R = Rebars(8)
                                sConcrete.Type = 0
                        End Select

                        ' By default the section uses the caller's current concrete index, with
                        ' negative values clamped to 0.
                        sConcrete.ConcMatIndex = Math.Max(iCONC, 0)
                        If p.ConcreteStrengthClass IsNot Nothing Then
                            If p.ConcreteStrengthClass <> "" Then
                                Try
                                    Dim ciConcrete As Double
                                    ' A purely numeric class is taken as the strength value
                                    ' itself. The loop keeps going after a hit, so when several
                                    ' materials share that Fc, the last one wins.
                                    If Double.TryParse(p.ConcreteStrengthClass, ciConcrete) Then
                                        Dim iCC As Double = ciConcrete
                                        Dim bConcMatFoud As Boolean = False
                                        For i As Integer = 0 To project3D.Concrete.GetUpperBound(0)
                                            If project3D.Concrete(i).Fc = iCC Then
                                                bConcMatFoud = True
                                                sConcrete.ConcMatIndex = i
                                            End If
                                        Next

                                        ' With no match, iCONC moves to the next slot. If that
                                        ' slot already exists, its material is renamed and
                                        ' overwritten; otherwise the array grows by one entry
                                        ' copied from the previous last material.
                                        If bConcMatFoud = False Then
                                            iCONC = iCONC + 1
                                            If iCONC > project3D.Concrete.GetUpperBound(0) Then
                                                Dim j As Integer = project3D.Concrete.GetUpperBound(0)
                                                j = j + 1
                                                ReDim Preserve project3D.Concrete(j)
                                                ' The name set just below is replaced by the "C"
                                                ' name a few lines later.
                                                Copy_Material(project3D.Concrete(j - 1), project3D.Concrete(j))
                                                project3D.Concrete(j).Name = p.ConcreteStrengthClass
                                                iCONC = j
                                            End If

                                            project3D.Concrete(iCONC).Name = "C" & iCC
                                            project3D.Concrete(iCONC).Fc = iCC
                                            ' Stiffness follows 22000·(Fc/10)^0.3, so Fc = 30
                                            ' gives about 22000 × 1.390 ≈ 30590 in Fc's units
                                            ' scaled by 1000.
                                            project3D.Concrete(iCONC).E = 22000 * (project3D.Concrete(iCONC).Fc / 10) ^ 0.3
                                            ' Because iCONC is ByRef, the caller keeps the
                                            ' advanced index, and the next pile with this strength
                                            ' finds the entry by its Fc.
                                            sConcrete.ConcMatIndex = iCONC
                                        End If
                                    Else
                                        ' The first two characters after any leading letters are
                                        ' converted straight to Double, so a class such as
                                        ' "C30/37" gives 30. A class that leaves fewer than two
                                        ' characters, or one that then starts with a non-number,
                                        ' throws instead; the Catch then leaves ConcMatIndex and
                                        ' iCONC as they were.
                                        Dim iCC As Double = p.ConcreteStrengthClass.TrimStart("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz ".ToCharArray()).Substring(0, 2)
                                        If Double.TryParse(iCC, ciConcrete) Then
                                            Dim bConcMatFoud As Boolean = False
                                            For i As Integer = 0 To project3D.Concrete.GetUpperBound(0)
                                                If project3D.Concrete(i).Fc = iCC Then
                                                    bConcMatFoud = True
                                                    sConcrete.ConcMatIndex = i
                                                End If
                                            Next

                                            If bConcMatFoud = False Then
                                                iCONC = iCONC + 1
                                                If iCONC > project3D.Concrete.GetUpperBound(0) Then
                                                    Dim j As Integer = project3D.Concrete.GetUpperBound(0)
                                                    j = j + 1
                                                    ReDim Preserve project3D.Concrete(j)
                                                    Copy_Material(project3D.Concrete(j - 1), project3D.Concrete(j))
                                                    project3D.Concrete(j).Name = p.ConcreteStrengthClass
                                                    iCONC = j
                                                End If

                                                project3D.Concrete(iCONC).Name = "C" & iCC
                                                project3D.Concrete(iCONC).Fc = iCC
                                                project3D.Concrete(iCONC).E = 22000 * (project3D.Concrete(iCONC).Fc / 10) ^ 0.3
                                                sConcrete.ConcMatIndex = iCONC
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            Else
                                ' When the strength class is an empty string, the strength comes
                                ' from the design class instead. Only a positive extracted value
                                ' selects or creates a material.
                                If p.ConcreteDesignClass IsNot Nothing Then
                                    If p.ConcreteDesignClass <> "" Then
                                        Dim cfc As Double? = ExtractConcreteStrength(p.ConcreteDesignClass)
                                        Dim cfc2 As Double = cfc
                                        If cfc2 > 0 Then
                                            Dim bConcMatFoud As Boolean = False
                                            For i As Integer = 0 To project3D.Concrete.GetUpperBound(0)
                                                If project3D.Concrete(i).Fc = cfc2 Then
                                                    bConcMatFoud = True
                                                    sConcrete.ConcMatIndex = i
                                                End If
                                            Next

                                            If bConcMatFoud = False Then
                                                iCONC = iCONC + 1
                                                If iCONC > project3D.Concrete.GetUpperBound(0) Then
                                                    Dim j As Integer = project3D.Concrete.GetUpperBound(0)
                                                    j = j + 1
                                                    ReDim Preserve project3D.Concrete(j)
                                                    Copy_Material(project3D.Concrete(j - 1), project3D.Concrete(j))
                                                    ' As in the other branches, the name set here on a
                                                    ' newly grown entry is overwritten by the "C" name
                                                    ' below.
                                                    project3D.Concrete(j).Name = p.ConcreteStrengthClass
                                                    iCONC = j
                                                End If

                                                project3D.Concrete(iCONC).Name = "C" & cfc2
                                                project3D.Concrete(iCONC).Fc = cfc2
                                                project3D.Concrete(iCONC).E = 22000 * (project3D.Concrete(iCONC).Fc / 10) ^ 0.3
                                                sConcrete.ConcMatIndex = iCONC
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' When the strength class is missing altogether, the design class is
                            ' used the same way as just above.
                            If p.ConcreteDesignClass IsNot Nothing Then
                                If p.ConcreteDesignClass <> "" Then
                                    Dim cfc As Double? = ExtractConcreteStrength(p.ConcreteDesignClass)
                                    Dim cfc2 As Double = cfc
                                    If cfc2 > 0 Then
                                        Dim bConcMatFoud As Boolean = False
                                        For i As Integer = 0 To project3D.Concrete.GetUpperBound(0)
                                            If project3D.Concrete(i).Fc = cfc2 Then
                                                bConcMatFoud = True
                                                sConcrete.ConcMatIndex = i
                                            End If
                                        Next

                                        If bConcMatFoud = False Then
                                            iCONC = iCONC + 1
                                            If iCONC > project3D.Concrete.GetUpperBound(0) Then
                                                Dim j As Integer = project3D.Concrete.GetUpperBound(0)
                                                j = j + 1
                                                ReDim Preserve project3D.Concrete(j)
                                                Copy_Material(project3D.Concrete(j - 1), project3D.Concrete(j))
                                                project3D.Concrete(j).Name = p.ConcreteStrengthClass
                                                iCONC = j
                                            End If

                                            project3D.Concrete(iCONC).Name = "C" & cfc2
                                            project3D.Concrete(iCONC).Fc = cfc2
                                            project3D.Concrete(iCONC).E = 22000 * (project3D.Concrete(iCONC).Fc / 10) ^ 0.3
                                            sConcrete.ConcMatIndex = iCONC
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The gross area and reinforcement layer areas are recomputed only after
                        ' shape, size and bars are final. The steel path above skips this step.
                        sConcrete.A = sConcrete.ReturnGrossConcreteArea(0)
                        sConcrete.SetReinforcementLayerAreas()
                    End If

                    ' The shaft section is always added first, whichever branch built it.
                    oShaftSections.Add(addConcreteSectiontoNonhelical(sConcrete))
                    If bIsTipDiameterDifferent = True Then
                        If p.BaseDimension IsNot Nothing Then
                            Dim tipD As Double = 0
                            If Double.TryParse(p.BaseDimension, tipD) Then
                                tipD = tipD * 100
                                ' A tip section is added only when the base size, in the same ×100
                                ' units, is wider than the shaft. Shaft 0.6 with base 0.9 gives
                                ' tipD 90 > 60 and the name "Pile tip Φ900mm".
                                If tipD > 0 And tipD > sConcrete.H Then
                                    Dim sConcreteTip As New ConcreteSection
                                    ' The tip starts as a copy of the shaft section, with its bars
                                    ' and material. Only its diameter, name, area and bar areas
                                    ' change.
                                    sConcrete.Copy(sConcreteTip)
                                    sConcreteTip.Name = "Pile tip " & Mod_Math.GREEK_PHI & Math.Round(tipD * 10, 1) & "mm"
                                    sConcreteTip.H = tipD
                                    sConcreteTip.A = sConcreteTip.ReturnGrossConcreteArea(0)
                                    sConcreteTip.SetReinforcementLayerAreas()
                                    oShaftSections.Add(addConcreteSectiontoNonhelical(sConcreteTip))
                                End If
                            End If
                        End If
                    End If

                    Return oShaftSections

                Case 1  'step tapper


                    ''number of sections, one per 3.66 m of length
                    Dim iNoSections As Integer = Math.Max(CInt((o.MyPile.Z - p.BaseLevel) / 3.66), 1)

                    ' For the step taper, the section count is the pile length from head Z down to
                    ' BaseLevel divided by 3.66, rounded by CInt, with at least 1. Z = 0 and
                    ' BaseLevel = -12 give 12/3.66 ≈ 3.28, so 3 sections.
                    Dim dd As Double
                    Dim tt As Double
                    For i As Integer = 1 To iNoSections
                        Dim addSection As New ConcreteSection
                        Dim oSteelBeam As New SteelBeam
                        oSteelBeam.Fy = Steel(0).Fb
                        oSteelBeam.E = Steel(0).E
                        ' Outer sizes start at 24 and grow by 2.5 per section, all with wall 2.5.
                        ' Three sections give CHS24x2.5, CHS26.5x2.5 and CHS29x2.5, listed
                        ' smallest first.
                        dd = 24 / 1 + (i - 1) * 2.5
                        tt = 2.5
                        oSteelBeam.Name = "CHS" & Math.Round(dd, 1) & "x" & Math.Round(tt, 1)
                        oSteelBeam.tP = tt
                        CalculateSteelbeamPipe(oSteelBeam, dd, tt)

                        addSection.SteelSecHasConc = False

                        Dim oPosSB As New PositionedSteelBeam
                        oPosSB.BM = oSteelBeam
                        addSection.SteelBMS = New List(Of PositionedSteelBeam)   'always the first one
                        addSection.SteelBMS.Add(oPosSB)
                        ' Each step keeps the section type chosen earlier for the driven pile. No
                        ' concrete material, area or reinforcement is set for these sections.
                        addSection.Type = iConcreteType
                        addSection.Name = "Section " & i & " CHS" & Math.Round(dd, 1) & "x" & Math.Round(tt, 1)
                        oShaftSections.Add(addConcreteSectiontoNonhelical(addSection))
                    Next

                    ' The step-taper list has one entry per step and never includes a tip section.
                    Return oShaftSections
            End Select

        End Function

#End Region


    End Class

End Module
