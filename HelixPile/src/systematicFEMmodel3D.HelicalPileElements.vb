Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DeepEx2
Imports DeepEx2.cpt
Imports OpenTK.Graphics.OpenGL
Imports ZedGraph
Imports OpenTK
Imports System.Data.SqlClient
Imports System.Windows.Forms.LinkLabel
Imports System.Windows.Forms.DataVisualization.Charting
Imports DeepEx
Imports DeepEx.testENV
Imports Clipper2Lib


Partial Friend Class systematicFEMmodel3D
    Friend Function ListOfPileElementsHelical(ByRef section As MOD_Helical.Helical_Anchor, ByRef GraphicsSections As List(Of Graphics3DbeamSection), ByRef pile As MOD_Helical.Helical_Pile, ByRef li As List(Of Lsection)) As List(Of FEbeamEuler3D)

        Dim L As New List(Of Lsection)
        Dim Sect As New List(Of Section)
        Dim Gr3Dsect As New List(Of Graphics3DbeamSection)

        Dim EE As Double
        'valutiamo se deve essere espresso in kN/m2 o in Kg/m2
        If MOD_3D_Project.GeneralInfo.UnitSystem = ProjectIS.SI_kN_m Or
            MOD_3D_Project.GeneralInfo.UnitSystem = ProjectIS.SI_kN_cm Or
            MOD_3D_Project.GeneralInfo.UnitSystem = ProjectIS.SI_kg_cm Then
            'se si tratta di unità di misura legate alla forza kN
            'allora il modulo elastico deve essere in t/m2 o kg/cm2
            'quindi la massa è quella per unita' di volume e quindi tonn/mc
            'i due valori si equivalgono perchè le unita' lunghezza sono due
            EE = 1 / (MOD_3D_Project.GeneralInfo.ConvDX) ^ 2
        Else
            EE = MOD_3D_Project.GeneralInfo.ConvE
        End If

        ' Inertia scales with length to the fourth power and area with the square. Example:
        ' ConvDX=100 turns an area of 0.01 into 100.
        Dim ConvJ As Double = (MOD_3D_Project.GeneralInfo.ConvDX) ^ 4
        Dim ConvA As Double = (MOD_3D_Project.GeneralInfo.ConvDX) ^ 2
        Dim convL As Double = MOD_3D_Project.GeneralInfo.ConvDX

        'definizione delle proprietà sezione
        Sect.Add(New ElasticSection)
        ' Every Sect.Add is followed by exactly one Gr3Dsect.Add, so Gr3Dsect(k) draws Sect(k) and
        ' one Lsection index picks both.
        Gr3Dsect.Add(getStrutSteelBeam(section.GetSteelBeamForFEM(), Color.IndianRed))
        'inserimento proprietà
        Dim g1 As Double
        g1 = section.A * ConvA * (Steel(0).g) / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
        ' The id passed is Sect.Count after the Add, so it is the list index plus one. E is always
        ' the steel modulus, because grout and concrete are converted to steel-equivalent area and
        ' inertia.
        Sect(Sect.Count - 1).inputElastic(Sect.Count, section.A * ConvA, section.E * EE, section.I * ConvJ, section.I * ConvJ, g1, section.Dp * convL, section.Dp * convL)

        Dim Ag As Double
        Dim Ig As Double
        If pile.ShaftIsGrouted Then
            ' Grout is turned into steel-equivalent by the ratio Ec/E over the full grout circle.
            ' Example: Ec/E=0.15 and diameter 0.2 give Ag = 0.15*π*0.04/4 ≈ 0.0047.
            Ag = section.Ec / section.E * Math.PI * (pile.ShaftGroutDiameter ^ 2) / 4
            Ig = section.Ec / section.E * Math.PI * (pile.ShaftGroutDiameter ^ 4) / 64
            'definizione delle proprietà sezione
            Sect.Add(New ElasticSection)
            'inserimento proprietà
            'creazione della sezione grafica
            If section.Dp > pile.ShaftGroutDiameter Then
                Gr3Dsect.Add(getStrutSteelBeam(section.GetSteelBeamForFEM(), Color.IndianRed))
            Else
                Gr3Dsect.Add(New Gr3D_Circle(pile.ShaftGroutDiameter * convL, 0, Color.LightGray))
            End If
            ' g1 here is the steel plus grout weight per length divided by the water unit weight
            ' in project units.
            g1 = (section.A * ConvA * (Steel(0).g) + Ag * ConvA * (Concrete(0).g)) / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
            Sect(Sect.Count - 1).inputElastic(Sect.Count, (section.A + Ag) * ConvA, section.E * EE, (section.I + Ig) * ConvJ, (section.I + Ig) * ConvJ, g1, Math.Max(section.Dp, pile.ShaftGroutDiameter) * convL, Math.Max(section.Dp, pile.ShaftGroutDiameter) * convL)
        End If

        If section.HasExternalPipe Then
            'definizione delle proprietà sezione
            Sect.Add(New ElasticSection)
            'inserimento proprietà
            g1 = ((section.A + section.ExternalPipe.A) * ConvA * (Steel(0).g)) / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
            Sect(Sect.Count - 1).inputElastic(Sect.Count, (section.A + section.ExternalPipe.A) * ConvA, section.E * EE, (section.I + section.ExternalPipe.I) * ConvJ, (section.I + section.ExternalPipe.I) * ConvJ, g1, section.ExternalPipe.Dp * convL, section.ExternalPipe.Dp * convL)
            'creazione della sezione grafica
            Gr3Dsect.Add(New Gr3D_Circle(section.ExternalPipe.Dp * convL, 0, Color.IndianRed))
        End If

        If section.HasExternalPipe And pile.ShaftIsGrouted Then
            Ag = section.Ec / section.E * Math.PI * (pile.ShaftGroutDiameter ^ 2) / 4
            Ig = section.Ec / section.E * Math.PI * (pile.ShaftGroutDiameter ^ 4) / 64
            'definizione delle proprietà sezione
            Sect.Add(New ElasticSection)
            'inserimento proprietà
            g1 = ((section.A + section.ExternalPipe.A) * ConvA * (Steel(0).g) + Ag * ConvA * (Concrete(0).g)) / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
            Sect(Sect.Count - 1).inputElastic(Sect.Count, (Ag + section.A + section.ExternalPipe.A) * ConvA, section.E * EE, (Ig + section.I + section.ExternalPipe.I) * ConvJ, (Ig + section.I + section.ExternalPipe.I) * ConvJ, g1, Math.Max(pile.ShaftGroutDiameter, section.ExternalPipe.Dp) * convL, Math.Max(pile.ShaftGroutDiameter, section.ExternalPipe.Dp) * convL)
            'creazione della sezione grafica
            Gr3Dsect.Add(New Gr3D_Circle(section.ExternalPipe.Dp * convL, 0, Color.IndianRed))
        End If

        'sezione esterna di solo RC
        Dim iRC As Integer = 1
        Dim iRConly As Integer = 2
        If section.HasExternalRC Then
            'convertiamo il Ec in E steel
            Dim Ecs As Double = Concrete(section.RC.ConcMatIndex).E
            Ag = Ecs / section.E * Math.PI * (section.RC.A)
            Ig = Ecs / section.E * Math.PI * (section.RC.H ^ 4) / 64
            'definizione delle proprietà sezione
            Sect.Add(New ElasticSection)
            'inserimento proprietà
            iRC = Sect.Count - 1
            g1 = (section.A * ConvA * (Steel(0).g) + Ag * ConvA * (Concrete(0).g)) / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
            Sect(Sect.Count - 1).inputElastic(Sect.Count, (Ag + section.A) * ConvA, section.E * EE, (Ig + section.I) * ConvJ, (Ig + section.I) * ConvJ, g1, section.RC.H * convL, section.RC.H * convL)
            'creazione della sezione grafica
            Gr3Dsect.Add(New Gr3D_Circle(section.RC.H * convL, 0, Color.LightGray))

            If pile.LrcONLY > 0 Then
                'sezione RC anulare solo inferiore
                Sect.Add(New ElasticSection)
                'inserimento proprietà
                iRConly = Sect.Count - 1
                g1 = (Ag * ConvA * (Concrete(0).g)) / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
                Sect(Sect.Count - 1).inputElastic(Sect.Count, Ag * ConvA, section.E * EE, Ig * ConvJ, Ig * ConvJ, g1, section.RC.H * convL, section.RC.H * convL)
                'creazione della sezione grafica
                Gr3Dsect.Add(New Gr3D_Circle(section.RC.H * convL, 0, Color.LightGray))
            End If
        End If

        'inizializzazione della lista Lsect
        L.Clear()

        'devo verificare la presenza della pipe e della parti >> casi
        If section.HasExternalPipe = False And pile.ShaftIsGrouted = False Then
            'CASE A1
            'salvo la tipologia resistente 
            L.Add(New Lsection(0, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix, 0))
            ' One graphics entry is appended per Lsection in the same order as L. The caller's
            ' list is not cleared first.
            GraphicsSections.Add(Gr3Dsect(0))
        ElseIf section.HasExternalRC = True Then
            'CSaso RC ??!!...
            If pile.Lexternal > 0 Then
                'sezione anulare RC
                If pile.Lexternal >= pile.Lfree + pile.Lfix Then
                    'caso RCpipe!
                    L.Add(New Lsection(0, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix, iRC))
                    GraphicsSections.Add(Gr3Dsect(iRC))
                ElseIf pile.LrcONLY <= 0 Then
                    'caso RCpipe
                    L.Add(New Lsection(0, pile.Lexternal, pile.Lexternal, iRC))
                    GraphicsSections.Add(Gr3Dsect(iRC))
                    L.Add(New Lsection(pile.Lexternal, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix - pile.Lexternal, 0))
                    GraphicsSections.Add(Gr3Dsect(0))
                Else
                    'CASI COMPLESSI 
                    L.Add(New Lsection(0, pile.LrcONLY, pile.LrcONLY, iRConly))
                    GraphicsSections.Add(Gr3Dsect(iRConly))
                    L.Add(New Lsection(pile.LrcONLY, pile.Lexternal, pile.Lexternal - pile.LrcONLY, iRC))
                    GraphicsSections.Add(Gr3Dsect(iRC))
                    L.Add(New Lsection(pile.Lexternal, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix - pile.Lexternal, 0))
                    GraphicsSections.Add(Gr3Dsect(0))
                End If
            Else

                'caso RCpipe
                L.Add(New Lsection(0, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix, 0))
                GraphicsSections.Add(Gr3Dsect(0))
            End If
        ElseIf section.HasExternalPipe = True And pile.ShaftIsGrouted = False Then

            If pile.Lexternal > 0 Then
                'sezione anulare
                If pile.Lexternal >= pile.Lfree + pile.Lfix Then
                    'CASE A1
                    L.Add(New Lsection(0, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix, 1))
                    GraphicsSections.Add(Gr3Dsect(1))
                Else
                    'CASE A2
                    L.Add(New Lsection(0, pile.Lexternal, pile.Lexternal, 1))
                    GraphicsSections.Add(Gr3Dsect(1))
                    L.Add(New Lsection(pile.Lexternal, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix - pile.Lexternal, 0))
                    GraphicsSections.Add(Gr3Dsect(0))
                End If
            Else

                'CASE A2
                L.Add(New Lsection(0, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix, 0))
                GraphicsSections.Add(Gr3Dsect(0))
            End If
        ElseIf (section.HasExternalPipe = False And pile.ShaftIsGrouted = True) Or (section.HasExternalPipe = True And pile.ShaftIsGrouted = True And pile.Lexternal <= 0) Then
            ' ShaftGrout_Offset leaves the last stretch of the shaft as bare steel. Example:
            ' Lfree=2, Lfix=10 and offset=1 give [0,2] steel, [2,11] grouted and [11,12] steel.
            If pile.ShaftGrout_Offset > 0 Then
                If pile.Lfree = 0 Then
                    'CASE A1
                    L.Add(New Lsection(0, pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, 1))
                    GraphicsSections.Add(Gr3Dsect(1))
                    L.Add(New Lsection(pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfree + pile.Lfix, pile.ShaftGrout_Offset, 0))
                    GraphicsSections.Add(Gr3Dsect(0))
                Else
                    'CASE A2
                    L.Add(New Lsection(0, pile.Lfree, pile.Lfree, 0))
                    GraphicsSections.Add(Gr3Dsect(0))
                    L.Add(New Lsection(pile.Lfree, pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfix - pile.ShaftGrout_Offset, 1))
                    GraphicsSections.Add(Gr3Dsect(1))
                    L.Add(New Lsection(pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfree + pile.Lfix, pile.ShaftGrout_Offset, 0))
                    GraphicsSections.Add(Gr3Dsect(0))
                End If
            Else
                If pile.Lfree = 0 Then
                    'CASE A1
                    L.Add(New Lsection(0, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix, 1))
                    GraphicsSections.Add(Gr3Dsect(1))
                Else
                    'CASE A2
                    L.Add(New Lsection(0, pile.Lfree, pile.Lfree, 0))
                    GraphicsSections.Add(Gr3Dsect(0))
                    L.Add(New Lsection(pile.Lfree, pile.Lfree + pile.Lfix, pile.Lfix, 1))
                    GraphicsSections.Add(Gr3Dsect(1))
                End If
            End If
        Else
            '*******CASO DEL GROUT E DEL TUBO ESTERNO CONTEMPORANEAMENTE PRESENTI E CON TRATTO IN CUI 
            'GROUT E TUBO NON SONO DELLA STESSA SEZIONE**************************
            If pile.Lexternal >= pile.Lfree + pile.Lfix Then
                If pile.ShaftGrout_Offset > 0 Then
                    'CASE A2
                    If pile.Lfree = 0 Then
                        L.Add(New Lsection(0, pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, 3))
                        GraphicsSections.Add(Gr3Dsect(3))
                        L.Add(New Lsection(pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfree + pile.Lfix, pile.ShaftGrout_Offset, 2))
                        GraphicsSections.Add(Gr3Dsect(2))
                    Else
                        L.Add(New Lsection(0, pile.Lfree, pile.Lfree, 2))
                        GraphicsSections.Add(Gr3Dsect(2))
                        L.Add(New Lsection(pile.Lfree, pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfix - pile.ShaftGrout_Offset, 3))
                        GraphicsSections.Add(Gr3Dsect(3))
                        L.Add(New Lsection(pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset, pile.Lfree + pile.Lfix, pile.ShaftGrout_Offset, 2))
                        GraphicsSections.Add(Gr3Dsect(2))
                    End If
                Else
                    'CASE A1
                    If pile.Lfree = 0 Then
                        L.Add(New Lsection(0, pile.Lfree + pile.Lfix, pile.Lfree + pile.Lfix, 3))
                        GraphicsSections.Add(Gr3Dsect(3))
                    Else
                        L.Add(New Lsection(0, pile.Lfree, pile.Lfree, 2))
                        GraphicsSections.Add(Gr3Dsect(2))
                        L.Add(New Lsection(pile.Lfree, pile.Lfree + pile.Lfix, pile.Lfix, 3))
                        GraphicsSections.Add(Gr3Dsect(3))
                    End If
                End If
            Else

                ' Breakpoints go through addNewLhel, so coinciding values collapse into one. For
                ' example, Lfree=0 merges with 0, and a zero offset merges with the shaft end, so
                ' no zero-length interval is built.
                Dim pp As New List(Of Double)

                'valutazione degli elementi da inserire nel modello
                addNewLhel(pp, 0)                          'estremo sinistro
                addNewLhel(pp, pile.Lfree)                 'inizio tratto trivellato
                addNewLhel(pp, pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset) 'fine tratto monolite
                addNewLhel(pp, Math.Min(pile.Lexternal, pile.Lfree + pile.Lfix))            'fine tratto con tubo esterno
                addNewLhel(pp, pile.Lfree + pile.Lfix)     'estremo destro

                ' SortScalarList orders by distance from 0, which is ascending order only while
                ' every breakpoint is non-negative.
                pp = SortScalarList(0, pp)

                For j = 0 To pp.Count - 2
                    '*************************************
                    'OPZIONE 01 - DECISAMENTE PIU' SOFFERTA*****************
                    'CON TRATTI FRAMMENTATI PER LA PRESENZA ALTERNATA DI TUBO ED RC ALL'ESTERNO
                    'AFFRONTIAMOLA

                    Dim isRC As Boolean = pile.Lfree <= (pp(j + 1) + pp(j)) / 2 And (pp(j + 1) + pp(j)) / 2 <= (pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset)
                    Dim ISpipe As Boolean = (pp(j + 1) + pp(j)) / 2 <= pile.Lexternal
                    ' In this branch both pipe and grout sections were added and no RC section
                    ' was, so Sect holds 0 bare steel, 1 grouted, 2 pipe and 3 pipe+grout,
                    ' matching idx.
                    Dim idx As Integer = 0
                    If ISpipe And isRC Then
                        idx = 3
                    ElseIf ISpipe Then
                        idx = 2
                    ElseIf isRC Then
                        idx = 1
                    End If
                    ' The points are sorted and deduplicated, so every dL here is positive.
                    L.Add(New Lsection(pp(j), pp(j + 1), pp(j + 1) - pp(j), idx))
                    GraphicsSections.Add(Gr3Dsect(idx))
                Next
            End If
        End If

        ' li is a copy of L with each interval's ends swapped into Li <= Lf. dL is copied, not
        ' recomputed, and L itself is left unchanged.
        li = New List(Of Lsection)
        For i = 0 To L.Count - 1
            Dim l1, l2 As Double
            If L(i).Lf > L(i).Li Then
                l1 = L(i).Li
                l2 = L(i).Lf
            Else
                l1 = L(i).Lf
                l2 = L(i).Li
            End If
            li.Add(New Lsection(l1, l2, L(i).dL, L(i).NonHelicalIndex))
        Next

        'incollamento dei dati per gli elementi finiti 
        ListOfPileElementsHelical = New List(Of FEbeamEuler3D)
        Dim inode As Integer = -1
        ' One beam element is created per Lsection with no further subdivision, so the element
        ' count equals L.Count.
        For Each lsec In L
            Dim s As Section = Sect(lsec.NonHelicalIndex)
            'definizione di fattori di conversione
            'valutiamo se deve essere espresso in kN/m2 o in Kg/m2
            ConvJ = (Project3D.GeneralInfo.ConvDX) ^ 4
            ConvA = (Project3D.GeneralInfo.ConvDX) ^ 2
            convL = Project3D.GeneralInfo.ConvDX
            If Project3D.GeneralInfo.UnitSystem = ProjectIS.SI_kN_m Then
                'se si tratta di unità di misura legate alla forza kN
                'allora il modulo elastico deve essere in t/m2 o kg/cm2
                'quindi la massa è quella per unita' di volume e quindi tonn/mc
                'i due valori si equivalgono perchè le unita' lunghezza sono due
                EE = 1 / (Project3D.GeneralInfo.ConvDX) ^ 2
            Else
                EE = Project3D.GeneralInfo.ConvE
            End If
            Dim E As Double = s.getE
            ' E/2.3 equals E/(2(1+ν)) with ν = 0.15.
            Dim G As Double = E / (2.3)
            Dim Iy As Double = s.getIy
            Dim Iz As Double = s.GetIz
            Dim A As Double = s.getA
            Dim J As Double = Iy + Iz
            'incollamento dei dati per gli elementi finiti 
            Dim feb As New FEbeamEuler3D(inode, Nothing, Nothing, A, E, G, Iy, Iz, J, 0, 0)
            feb.Mass = A * Project3D.Concrete(0).g
            ListOfPileElementsHelical.Add(feb)

        Next

    End Function
    ''' <summary>
    ''' Insertion sort on a copy, so the input list is left unchanged. Ties keep their input order
    ''' because the inner loop stops on &lt;=.
    ''' </summary>
    Public Function SortScalarList(ByRef So As Double, ByRef Slist As List(Of Double))
        Dim Slist_2 As New List(Of Double)
        For i = 0 To Slist.Count - 1
            Slist_2.Add(Slist(i))
        Next
        'sort la lista sulla dlst_2 per il corretto fuzionamento del metodo
        'uso il metodo insertion sort...
        For i = 1 To Slist_2.Count - 1
            ' Slist(i) still equals Slist_2(i) here, because positions i and above are not shifted
            ' until iteration i. Sqrt of the square is the absolute distance from So.
            Dim dx = Math.Sqrt((Slist(i) - So) ^ 2)
            Dim Stmp = Slist_2(i)
            Dim j As Integer = i - 1
            Do While j >= 0
                If Math.Sqrt((Slist_2(j) - So) ^ 2) <= dx Then Exit Do
                Slist_2(j + 1) = Slist_2(j)
                j -= 1
            Loop
            Slist_2(j + 1) = Stmp
        Next
        Return Slist_2
    End Function
    Public Sub addNewLhel(ByVal ls As List(Of Double), ByVal li As Double)
        'questa sub serve ad aggiungere l'elemento li nella Lista ls solo e solo se
        'non è già presente
        For i = 0 To ls.Count - 1
            ' Values within 0.00001 length units count as the same point, so near-duplicates from
            ' arithmetic on lengths are not added twice.
            If Math.Abs(ls(i) - li) < 0.00001 Then Exit Sub
            'naturalmente lo esclude anche nel caso sia sul bordo
        Next
        ls.Add(li)
    End Sub
    ''' <summary>
    ''' Pushes the current Nstages into every pile of the footing. The IsActive copy writes indices
    ''' 0 to Nstages, so F.IsActive must hold at least Nstages+1 entries.
    ''' </summary>
    Friend Sub DKlegacyRedim(ByRef F As MOD_Footings.Footing)
        Dim xNstages As Integer = Nstages
        For k As Integer = 0 To F.Piles.Count - 1
            'devo traghettare l'informazione del nuovo numero di stages NSTAGES
            'nella struttura del singolo palo
            F.Piles(k).MyPile.MyRes.MyTipPlate.RedimStages(xNstages)
            F.Piles(k).MyPile.MyPile.Redim_InputDataNstages(xNstages, True)
            F.Piles(k).MyPile.MyPile.IsNotRedundant = True
            F.Piles(k).MyPile.MyRes.Redim_ResultsNstages(xNstages, False, F.Piles(k).MyPile.nPlates)
            ' Stage flags are copied after the resizing calls of the same pile.
            For ik = 0 To xNstages
                F.Piles(k).MyPile.MyRes.IsActive(ik) = F.IsActive(ik)
            Next


            'N.B. questa procedura va mantenuta perchè viene utilizzata per
            'inizializzare il problema in caso l'utente non abbia definito alcuna 
            'condizione di carico nel caso concomitante ovvero una semplice sollecitazione 
            'ovvero un lavorio di punzonamento
        Next
    End Sub
    ''' <summary>
    ''' Applies loads for stages 0 to Nstages inclusive, so Nstages+1 stages in all. Point loads
    ''' come first, then line loads, then area loads.
    ''' </summary>
    Friend Sub addPilegroupLoads(ByRef F As MOD_Footings.Footing, ByRef DS As MOD_DesignSection.DesignSection, ByRef pilegroup As FEfoundation3D)

        For i = 0 To Nstages
            ''assegnazione dei fattori di carico
            Dim hStageFactor As Double = 1
            Dim tStageFactor As Double = 1
            Dim lStageFactor As Double = 1

            F.GetPositiveLoadingDirections(i, DS, lStageFactor, hStageFactor, tStageFactor)
            'ottengo il SoilCode per la stage_i design section
            Dim SoilCode_i As New General_SoilCode
            ' The new code object is reset before Return_TempUserCode fills it for stage i.
            Reset_SoilCode(SoilCode_i)
            DS.Return_TempUserCode(i, DS.Return_UserCodeIndex, SoilCode_i)

            'Ricerca del carico accidentale predominante
            'N.B. MOLTO IMPORTANTE PER PROCEDERE RIGOROSAMENTE DEVO ESAMINARE TUTTI I CASI 
            'DI CARICO E SELEZIONARNE UNO ANCHE SENZA C'ENTRISMO CIRCA IL DSnOT ETCETRA>>>
            Dim aLive As Double = Math.Max(SoilCode_i.S(0).F_LV, SoilCode_i.S(0).F_LP)
            ' With AASHTO definitions the value is replaced by the larger of the live-load and
            ' dead-load maxima.
            If SoilCode_i.HasAASHTOdefs Then
                aLive = Math.Max(SoilCode_i.S(0).FS_LiveLoad.ValMax, SoilCode_i.S(0).FS_DeadLoad.ValMax)
            End If

            'ottengo le azioni (Load) e propago ogni carico addizionale
            If F.LoadingMode = 1 Then
                'calcolo di tutti i carichi prima di caricarli nel modello
                For Each l In F.MyLoads
                    l.CalculateAllLoadsAllStages(DS, -1)
                Next
            End If

            'distribuisco i carichi
            addPilegroupPointLoads(F, i, aLive, pilegroup)
            PassLineLoadsToPileCapGroup(F, i, pilegroup, SoilCode_i, hStageFactor, tStageFactor, lStageFactor)
            If F.UseSideWalls Then
                Dim includeUp As Boolean = DS.Stages(i).WaveSettings.FootingIncludeUplift
            End If
            PassAreaLoadsToPileCapGroup(F, i, pilegroup, SoilCode_i, DS, lStageFactor)
            If DS.HasWaves(i, True) Or DS.Stages(i).FloodSettings.CalculationMode > 0 Then
                For Each Pile As FootingPile In F.Piles
                Next
            End If
        Next

    End Sub
End Class
