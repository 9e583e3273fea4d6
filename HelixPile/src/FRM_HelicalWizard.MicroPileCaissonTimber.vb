' Builds the segment layout of non-helical piles from the wizard's text boxes and combo boxes: a
' micropile, a casing with an H section, a reinforced caisson, a steel pipe that can change
' diameter, and a timber pile. Each builder clears the pile's segment list and the shared
' NonHelicalSections list, appends section objects, and adds Lsection segments whose
' NonHelicalIndex is Count - 1, so a section must be added before the segment that points at it.
' Every builder except the timber one first calls SetConcRebarMaterialIndexes, so that a strength
' typed into a combo box becomes a new project material whose index the sections then use. Each
' builder ends by setting the pile's install method code. The pipe-section combo box handlers pass
' a picked or typed section name to PipeSectionEnter.
Partial Public Class FRM_HelicalWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lays out a micropile as two segments over the total length: one built from Lcasing, using a
    ''' concrete section of casing diameter with the steel pipe added, and one from Lcasing to the
    ''' total length, using a concrete section of diameter TXT_D without the pipe. Both sections use
    ''' the same rebar size and count.
    ''' </summary>
    Friend Sub WizardpileMicroPile(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Pile.GeneralType = enuPileType.Simple
        Pile.UseBelledCaisson = False
        ' The local Lfix holds the total length Lfree + Lfix, and the last segment always ends
        ' there.
        Dim Lfix As Double = Pile.Lfree + Pile.Lfix
        Dim Lfix2 As String = TXT_Lfix2.Text
        ' Kept as text and converted implicitly wherever it is assigned to a numeric field or
        ' compared; a non-numeric entry throws InvalidCastException at that point.
        Dim Lcasing As String = TXT_Lcasing.Text
        NonHelicalSections.Clear()
        Pile.Li.Clear()
        NonHelicalSections.Clear()

        '-----------------------
        ' Steel pipe section
        '-----------------------
        Dim Pipe As New SteelBeam
        Pipe.Fy = CBX_STEEL_H_Fy.Text
        InterfaceAdditionalFunctions.CalculateSteelbeamPipe(Pipe, TXT_Dcasing.Text, TXT_Tcasing.Text)
        Pipe.E = Steel(0).E

        '-----------------------
        ' The rebars of the micropile
        '-----------------------
        Dim dplate As Single
        Dim db As Single
        Dim Dcas As Single = TXT_Dcasing.Text
        dplate = CSng(TXT_D.Text)
        ' db is the smaller of the two diameters, so the second WizardInput argument, diameter -
        ' db + C, equals C for the smaller section and grows by the difference for the larger one.
        ' Example: Dcasing 200, D 150, C 50 gives 200 - 150 + 50 = 100 for the casing section and
        ' 150 - 150 + 50 = 50 for the upper one.
        db = Math.Min(Dcas, dplate)
        Dim concId = CBX_Fc.SelectedIndex
        Dim rebId = CBX_FyREB.SelectedIndex
        ' A SelectedIndex of -1 (a value typed rather than picked) is replaced here by the index
        ' of a newly appended material, so this call must run before any section reads concId or
        ' rebId.
        SetConcRebarMaterialIndexes(concId, rebId)


        '---------------------------
        ' The concrete section of the micropile
        '---------------------------
        Dim concreteSec As New ConcreteCirSec("Micropile section 1")
        'The replacement soil is included in the top section of the pile and with the same diameter (local erosion)
        concreteSec.WizardInput(TXT_Dcasing.Text, CDbl(TXT_Dcasing.Text) - db + CDbl(TXT_C.Text), Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, concId, rebId)
        ' Only the casing-diameter section gets the pipe; the TXT_D section below is reinforced
        ' concrete alone.
        concreteSec.WizardInputSteel(Pipe, False)
        concreteSec.ParametrizationConcreteSection()
        NonHelicalSections.Add(concreteSec)

        ' Points at index 0, the section just added, which is why it follows the Add.
        Pile.Li.Add(New Lsection(Lcasing, NonHelicalSections.Count - 1))

        Dim concreteSec_Up As New ConcreteCirSec("Micropile section 2")
        'The replacement soil is included in the top section of the pile and with the same diameter (local erosion)
        concreteSec_Up.WizardInput(TXT_D.Text, CDbl(TXT_D.Text) - db + CDbl(TXT_C.Text), Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, concId, rebId)
        concreteSec_Up.ParametrizationConcreteSection()
        NonHelicalSections.Add(concreteSec_Up)

        ' The constructor values are overwritten at once. The segment spans Lcasing to the total
        ' length and points at section 1. Example: Lcasing 3 and total 12 give Li 3, Lf 12, dL 9.
        Dim PILElement As New Lsection(3, 0) 'Constant steel pipe
        PILElement.Li = Lcasing
        PILElement.Lf = Lfix
        PILElement.dL = PILElement.Lf - PILElement.Li
        PILElement.NonHelicalIndex = NonHelicalSections.Count - 1
        Pile.Li.Add(PILElement)
        ' This builder sets code 4. The caisson builders set 3, and the tapered and timber
        ' builders set 2.
        Pile.PileInstallMethod = 4

    End Sub

    ''' <summary>
    ''' Lays out a casing with an H section inside it. The H section is looked up by sectionName in
    ''' the metric steel member database in the project's unit system. Whether a middle segment
    ''' exists depends on how the H-pile length Lfix2 compares with the casing length.
    ''' </summary>
    Friend Sub WizardpileCaissonH(ByRef Pile As Helical_Pile, ByRef sectionName As String, ByRef NonHelicalSections As List(Of Object))
        Pile.GeneralType = enuPileType.Simple
        Pile.UseBelledCaisson = False

        Dim Lfix As Double = Pile.Lfree + Pile.Lfix
        Dim Lfix2 As String = TXT_Lfix2.Text  ' The Hpile Length
        Dim Lcasing As String = TXT_Lcasing.Text
        NonHelicalSections.Clear()
        Pile.Li.Clear()
        NonHelicalSections.Clear()

        '-----------------------
        ' Steel pipe section
        '-----------------------
        Dim Pipe As New SteelBeam
        Dim Hsection As New SteelBeam
        '--------
        Pipe.Fy = CBX_STEEL_H_Fy.Text
        InterfaceAdditionalFunctions.CalculateSteelbeamPipe(Pipe, TXT_Dcasing.Text, TXT_Tcasing.Text)
        Pipe.E = Steel(0).E

        '--------
        Hsection.Fy = CBX_STEEL_H_Fy.Text
        GetSteelBeamFromDataBaseNew(sectionName, Hsection, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
        Hsection.E = Steel(0).E


        Dim concId = CBX_Fc.SelectedIndex
        Dim rebId = CBX_FyREB.SelectedIndex
        SetConcRebarMaterialIndexes(concId, rebId)

        ' Three segments when the total length minus Lfix2 exceeds Lcasing, two otherwise.
        ' Example: total 20, Lfix2 8, Lcasing 5 gives 12 > 5, so segments end at 5, 12 and 20.
        ' With Lfix2 16 the difference 4 is not above 5, so only the casing segment and one from 5
        ' to 20 are built.
        If Lfix - Lfix2 > Lcasing Then


            '---------------------------------
            ' The concrete material of the micropile pile
            '---------------------------------

            Dim concreteSec0 As New ConcreteCirSec("Caisson H section 1")

            ' The fill diameter is the casing inside diameter, Dcasing - 2 * Tcasing (300 - 2 * 10
            ' = 280). Zero bar area and count with rebar index 0 give concrete without bars around
            ' the H section and pipe.
            concreteSec0.WizardInput(CDbl(TXT_Dcasing.Text) - 2 * TXT_Tcasing.Text, 0, 0, 0, Rebars(0).Name, concId, 0)
            concreteSec0.WizardInputSteel(Hsection, True)
            concreteSec0.WizardInputSteel(Pipe, False)
            concreteSec0.ParametrizationConcreteSection()
            NonHelicalSections.Add(concreteSec0)

            Pile.Li.Add(New Lsection(Lcasing, NonHelicalSections.Count - 1))

            Dim steelsec0 As New SteelVarSec("Caisson H section 2")
            ' Both numeric inputs are zero here, unlike section 3, which gets diameter TXT_D and
            ' the concrete index.
            steelsec0.WizardInput(0, 0, Hsection, True)
            steelsec0.ParametrizationConcreteSection()
            NonHelicalSections.Add(steelsec0)

            Dim PILElement As New Lsection(3, 0) 'Constant steel pipe
            PILElement.Li = Lcasing
            ' Ends at Lfix - Lfix2, where the last segment starts, so the three segments meet
            ' without a gap.
            PILElement.Lf = Lfix - Lfix2
            PILElement.dL = PILElement.Lf - PILElement.Li
            PILElement.NonHelicalIndex = NonHelicalSections.Count - 1
            Pile.Li.Add(PILElement)


            Dim steelsec As New SteelVarSec("Caisson H section 3")
            steelsec.WizardInput(TXT_D.Text, concId, Hsection, True)
            steelsec.ParametrizationConcreteSection()
            NonHelicalSections.Add(steelsec)


            Dim PILElement2 As New Lsection(3, 0) 'Constant steel pipe
            PILElement2.Li = Lfix - Lfix2
            PILElement2.Lf = Lfix
            PILElement2.dL = PILElement2.Lf - PILElement2.Li
            PILElement2.NonHelicalIndex = NonHelicalSections.Count - 1
            Pile.Li.Add(PILElement2)

        Else
            ' In the two-segment case, section names are built from the pipe and H-section
            ' dimensions rather than fixed labels.
            Dim concreteSec0 As New ConcreteCirSec(GREEK_PHI & Pipe.D & "x" & Pipe.tP & "+" & Hsection.Section)
            concreteSec0.WizardInput(CDbl(TXT_Dcasing.Text) - 2 * TXT_Tcasing.Text, 0, 0, 0, Rebars(0).Name, concId, 0) 'The pipe have not rebar
            concreteSec0.WizardInputSteel(Hsection, True)
            concreteSec0.WizardInputSteel(Pipe, False)
            concreteSec0.ParametrizationConcreteSection()
            NonHelicalSections.Add(concreteSec0)

            Pile.Li.Add(New Lsection(Lcasing, NonHelicalSections.Count - 1))


            Dim steelsec As New SteelVarSec(GREEK_PHI & TXT_D.Text & "+" & Hsection.Section)
            steelsec.WizardInput(TXT_D.Text, concId, Hsection, True)
            steelsec.ParametrizationConcreteSection()
            NonHelicalSections.Add(steelsec)

            ' The only segment after the casing runs to the full length with the TXT_D section
            ' holding the H section.
            Dim PILElement As New Lsection(3, 0)
            PILElement.Li = Lcasing
            PILElement.Lf = Lfix
            PILElement.dL = PILElement.Lf - PILElement.Li
            PILElement.NonHelicalIndex = NonHelicalSections.Count - 1
            Pile.Li.Add(PILElement)
        End If


        Pile.PileInstallMethod = 3

    End Sub


    ''' <summary>
    ''' Same segment split as the H caisson, but every section is reinforced concrete with TXT_NRtop
    ''' bars of the selected size and no H section. Only the casing segment also carries the pipe.
    ''' </summary>
    Friend Sub WizardpileCaissonRC(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Pile.GeneralType = enuPileType.Simple
        Pile.UseBelledCaisson = False

        Dim Lfix As Double = Pile.Lfree + Pile.Lfix
        Dim Lfix2 As String = TXT_Lfix2.Text
        Dim Lcasing As String = TXT_Lcasing.Text
        NonHelicalSections.Clear()
        Pile.Li.Clear()
        NonHelicalSections.Clear()

        '-----------------------
        ' Steel pipe section
        '-----------------------
        Dim Pipe As New SteelBeam
        Pipe.Fy = CBX_STEEL_H_Fy.Text
        InterfaceAdditionalFunctions.CalculateSteelbeamPipe(Pipe, TXT_Dcasing.Text, TXT_Tcasing.Text)
        Pipe.E = Steel(0).E


        '-----------------------
        ' The rebars of the micropile
        '-----------------------
        Dim dplate As Single
        Dim db As Single
        Dim Dcas As Single = TXT_Dcasing.Text
        dplate = CSng(TXT_D.Text)
        db = Math.Min(Dcas, dplate)


        Dim concId = CBX_Fc.SelectedIndex
        Dim rebId = CBX_FyREB.SelectedIndex
        SetConcRebarMaterialIndexes(concId, rebId)

        If Lfix - Lfix2 > Lcasing Then


            '---------------------------------
            ' The concrete material of the micropile pile
            '---------------------------------


            Dim concreteSec0 As New ConcreteCirSec("Caisson RC section 1")
            concreteSec0.WizardInput(TXT_Dcasing.Text, TXT_Dcasing.Text - db + CDbl(TXT_C.Text), Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, concId, rebId)
            concreteSec0.WizardInputSteel(Pipe, False)
            concreteSec0.ParametrizationConcreteSection()
            NonHelicalSections.Add(concreteSec0)

            Pile.Li.Add(New Lsection(Lcasing, NonHelicalSections.Count - 1))


            ' The middle segment keeps the casing diameter but drops the pipe. Between Lcasing and
            ' Lfix - Lfix2 the shaft is reinforced concrete of casing size.
            Dim concreteSec As New ConcreteCirSec("Caisson RC section 2")
            concreteSec.WizardInput(TXT_Dcasing.Text, TXT_Dcasing.Text - db + CDbl(TXT_C.Text), Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, concId, rebId)
            concreteSec.ParametrizationConcreteSection()
            NonHelicalSections.Add(concreteSec)

            Dim PILElement As New Lsection(3, 0)
            PILElement.Li = Lcasing
            PILElement.Lf = Lfix - Lfix2
            PILElement.dL = PILElement.Lf - PILElement.Li
            PILElement.NonHelicalIndex = NonHelicalSections.Count - 1
            Pile.Li.Add(PILElement)


            ' The last segment switches to diameter TXT_D. Its second input is TXT_D - db + C,
            ' which equals C when TXT_D is the smaller diameter.
            Dim concreteSec_Up As New ConcreteCirSec("Caisson RC section 3")
            concreteSec_Up.WizardInput(TXT_D.Text, CDbl(TXT_D.Text) - db + CDbl(TXT_C.Text), Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, concId, rebId)
            concreteSec_Up.ParametrizationConcreteSection()
            NonHelicalSections.Add(concreteSec_Up)

            Dim PILElement2 As New Lsection(3, 0)
            PILElement2.Li = Lfix - Lfix2
            PILElement2.Lf = Lfix
            PILElement2.dL = PILElement2.Lf - PILElement2.Li
            PILElement2.NonHelicalIndex = NonHelicalSections.Count - 1
            Pile.Li.Add(PILElement2)
        Else

            Dim concreteSec0 As New ConcreteCirSec("Caisson RC section 1")
            concreteSec0.WizardInput(TXT_Dcasing.Text, TXT_Dcasing.Text - db + CDbl(TXT_C.Text), Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, concId, rebId)
            concreteSec0.WizardInputSteel(Pipe, False)
            concreteSec0.ParametrizationConcreteSection()
            NonHelicalSections.Add(concreteSec0)
            Pile.Li.Add(New Lsection(Lcasing, NonHelicalSections.Count - 1))

            Dim concreteSec As New ConcreteCirSec("Caisson RC section 2")
            ' With no middle segment, the section after the casing goes straight to diameter
            ' TXT_D.
            concreteSec.WizardInput(TXT_D.Text, CDbl(TXT_D.Text) - db + CDbl(TXT_C.Text), Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, concId, rebId)
            concreteSec.ParametrizationConcreteSection()
            NonHelicalSections.Add(concreteSec)

            Dim PILElement As New Lsection(3, 0)
            PILElement.Li = Lcasing
            PILElement.Lf = Lfix
            PILElement.dL = PILElement.Lf - PILElement.Li
            PILElement.NonHelicalIndex = NonHelicalSections.Count - 1
            Pile.Li.Add(PILElement)
        End If

        Pile.PileInstallMethod = 3
    End Sub


    ''' <summary>
    ''' Lays out a steel pipe that may change to diameter Dtip over a length TXT_Dtap. Both parts
    ''' are pipe sections with the casing wall thickness, and their D is set to the inside diameter
    ''' after WizardInput.
    ''' </summary>
    Friend Sub WizardpileTapered(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Pile.GeneralType = enuPileType.Simple
        Pile.UseBelledCaisson = False
        '-----------------------
        Dim Down As New SteelVarSec(GREEK_PHI & TXT_Dcasing.Text & "x" & TXT_Tcasing.Text)
        Dim Pipe As New SteelBeam
        Pipe.Fy = CBX_STEEL_H_Fy.Text
        InterfaceAdditionalFunctions.CalculateSteelbeamPipe(Pipe, TXT_Dcasing.Text, TXT_Tcasing.Text)
        '-----------------------
        Down.WizardInput(0, 0, Pipe, True)
        ' Overwrites D with the inside diameter, e.g. 168 - 2 * 8 = 152.
        Down.D = CDbl(TXT_Dcasing.Text) - 2 * CDbl(TXT_Tcasing.Text)
        '-----------------------
        Down.ConcreteId = CBX_Fc.SelectedIndex
        '-----------------------
        Down.ParametrizationConcreteSection()
        '-----------------------
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        '-----------------------
        Dim concId = CBX_Fc.SelectedIndex
        ' The rebar index is fixed at 0 and never negative, so only a typed concrete strength can
        ' add a material here.
        Dim rebId = 0
        SetConcRebarMaterialIndexes(concId, rebId)


        'TAP POSITION (+) Upper position -> NONE (-) Upper Position->TAP
        If CDbl(TXT_Dtap.Text) > 0 And CDbl(TXT_Dtap.Text) < Pile.Lfree + Pile.Lfix Then

            Dim Up As New SteelVarSec(GREEK_PHI & Dtip.Text & "x" & TXT_Tcasing.Text) 'Upper part of the section
            Dim pip As New SteelBeam
            pip.Fy = CBX_STEEL_H_Fy.Text
            InterfaceAdditionalFunctions.CalculateSteelbeamPipe(pip, CDbl(Dtip.Text), CDbl(TXT_Tcasing.Text))
            Up.WizardInput(0, 0, pip, True)
            Up.D = CDbl(Dtip.Text) - 2 * CDbl(TXT_Tcasing.Text)
            Up.ConcreteId = concId
            Up.ParametrizationConcreteSection()
            NonHelicalSections.Add(Down)
            ' Segment 0 gets the total length minus Dtap. Example: total 15 and Dtap 4 give 11 for
            ' Down, and segment 1 gets 4 for Up.
            Pile.Li.Add(New Lsection(Pile.Lfree + Pile.Lfix - TXT_Dtap.Text, NonHelicalSections.Count - 1))

            NonHelicalSections.Add(Up)
            Pile.Li.Add(New Lsection(TXT_Dtap.Text, NonHelicalSections.Count - 1))

            ' Segment 1 is moved to start where segment 0 ends, and its end is recomputed from its
            ' own dL, so the two segments join end to end. It is also flagged as IsTampered.
            Pile.Li(1).Li = Pile.Li(0).Lf
            Pile.Li(1).Lf = Pile.Li(1).Li + Pile.Li(1).dL
            Pile.Li(1).IsTampered = True
            Pile.Li(1).NonHelicalIndex = NonHelicalSections.Count - 1
        Else
            NonHelicalSections.Add(Down)
            Dim NHSint = NonHelicalSections.Count - 1
            Pile.Li.Add(New Lsection(Pile.Lfree + Pile.Lfix, NHSint))
        End If

        Pile.PileInstallMethod = 2

    End Sub


    ''' <summary>
    ''' Same two-part logic as the steel pipe builder, but with timber circular sections of diameter
    ''' TXT_TimberD and Dtip and the selected timber material. No concrete or rebar material is
    ''' touched.
    ''' </summary>
    Friend Sub WizardpileTimber(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Pile.GeneralType = enuPileType.Simple
        Pile.UseBelledCaisson = False
        '-----------------------
        Dim downSec As New TimberCirSec("Timber Section 1")
        downSec.D = CSng(TXT_TimberD.Text)
        downSec.TimberId = CBX_TimberMat.SelectedIndex
        downSec.ParametrizationConcreteSection()
        '-----------------------
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        '-----------------------

        'TAP POSITION (+) Upper position -> NONE (-) Upper Position->TAP
        If CDbl(TXT_Dtap.Text) > 0 And CDbl(TXT_Dtap.Text) < Pile.Lfree + Pile.Lfix Then

            Dim upsec As New TimberCirSec("Timber Section 2")
            upsec.D = CSng(Dtip.Text)
            upsec.TimberId = CBX_TimberMat.SelectedIndex
            upsec.ParametrizationConcreteSection()

            NonHelicalSections.Add(downSec)
            Pile.Li.Add(New Lsection(Pile.Lfree + Pile.Lfix - CDbl(TXT_Dtap.Text), NonHelicalSections.Count - 1))

            NonHelicalSections.Add(upsec)
            Pile.Li.Add(New Lsection(TXT_Dtap.Text, NonHelicalSections.Count - 1))

            ' As in the steel pipe builder, segment 1 is shifted to begin at segment 0's end and
            ' flagged IsTampered.
            Pile.Li(1).Li = Pile.Li(0).Lf
            Pile.Li(1).Lf = Pile.Li(1).Li + Pile.Li(1).dL
            Pile.Li(1).IsTampered = True
        Else
            NonHelicalSections.Add(downSec)
            Dim NHSint = NonHelicalSections.Count - 1
            Pile.Li.Add(New Lsection(Pile.Lfree + Pile.Lfix, NHSint))
        End If

        Pile.PileInstallMethod = 2

    End Sub


    ''' <summary>
    ''' Turns a negative index, meaning the combo box text matches no listed item, into the index of
    ''' a new project material and hands it back through ByRef. Each call with a negative index
    ''' appends another entry, even for a strength already added. Non-numeric combo text makes CDbl
    ''' throw after the array has already grown.
    ''' </summary>
    Friend Sub SetConcRebarMaterialIndexes(ByRef ConcMatIndx As Integer, ByRef RebMatIndx As Integer)
        If ConcMatIndx < 0 Then 'add new concrete material
            ' GetUpperBound(0) is the last index. The new entry copies that last material before
            ' taking the typed strength: with the bound at 4, the copy goes to 5 and ConcMatIndx
            ' becomes 5. The array must already hold a material to copy from.
            Dim concreteMaterialIndex = Project3D.Concrete.GetUpperBound(0)
            ReDim Preserve Project3D.Concrete(concreteMaterialIndex + 1)
            MOD_Materials.Copy_Material(Project3D.Concrete(concreteMaterialIndex), Project3D.Concrete(concreteMaterialIndex + 1))
            Project3D.Concrete(concreteMaterialIndex + 1).Fc = CDbl(CBX_Fc.Text)
            Project3D.Concrete(concreteMaterialIndex + 1).Name = MOD_3D_Project.Concrete(concreteMaterialIndex + 1).Fc.ToString
            ConcMatIndx = concreteMaterialIndex + 1
        End If

        If RebMatIndx < 0 Then 'add new rebar steel material
            Dim rebarsteelMaterialIndex = Project3D.RebarSteel.GetUpperBound(0)
            ReDim Preserve Project3D.RebarSteel(rebarsteelMaterialIndex + 1)
            MOD_Materials.Copy_Material(Project3D.RebarSteel(rebarsteelMaterialIndex), Project3D.RebarSteel(rebarsteelMaterialIndex + 1))
            ' The typed rebar strength is written to both Ft(0) and Fb, and the name is taken from
            ' Fb.
            Project3D.RebarSteel(rebarsteelMaterialIndex + 1).Ft(0) = CDbl(CBX_FyREB.Text)
            Project3D.RebarSteel(rebarsteelMaterialIndex + 1).Fb = CDbl(CBX_FyREB.Text)
            Project3D.RebarSteel(rebarsteelMaterialIndex + 1).Name = MOD_3D_Project.RebarSteel(rebarsteelMaterialIndex + 1).Fb.ToString
            RebMatIndx = rebarsteelMaterialIndex + 1
        End If
    End Sub


    ''' <summary>
    ''' SelectedItem is converted to String. With no selection it is Nothing and no section is
    ''' loaded.
    ''' </summary>
    Private Sub CBX_PipeSections_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_PipeSections.SelectedIndexChanged
        Dim PIPESEC As String = CBX_PipeSections.SelectedItem
        If PIPESEC Is Nothing Then Exit Sub
        PipeSectionEnter(PIPESEC)
    End Sub
    ''' <summary>
    ''' KeyPress runs before the typed character is inserted, so Txt does not yet contain it. A
    ''' comma key removes the commas already in the text and is swallowed. Enter writes the
    ''' upper-cased text back and loads that section. Other keys pass through, and their upper-cased
    ''' copy is discarded.
    ''' </summary>
    Private Sub CBX_PipeSections_keypressed(Sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_PipeSections.KeyPress
        ' Sender is Object, so Text is read and written through late binding.
        Dim Txt As String = Sender.text
        Txt = Txt.ToUpper
        If e.KeyChar = "," Then
            Txt = Txt.Replace(",", "")
            Sender.Text = Txt
            e.Handled = True
            Exit Sub
        ElseIf e.KeyChar = ChrW(13) Then
            CBX_PipeSections.Text = Txt
            PipeSectionEnter(Txt)
            Exit Sub
        End If
        Txt = Txt
    End Sub

End Class
