' Builds and manages a catalog of prestressing strands and plain wires. Each entry wraps a Rebar
' whose diameter, steel area and display name come from a nominal size. SetDefaultStrands empties
' a list and refills it in a fixed order: inch strands under standard 1, metric strands under
' standard 2 and also 3 and 4, then the standard-5 strands and wires. The size setters convert the
' nominal diameter into the project's unit system through ModMain.UnitConvert and scale the gross
' circle area by an effective-area factor. PopulateComboBox filters the catalog by standard for
' display, and ReturnMatch maps a displayed name back to its strand.
Option Explicit On
Imports System.Math
Imports HelixPile.MOD_Concrete
Imports HelixPile.ModMain
Module MOD_Strands
    Public Class SteelStrand
        Public R As Rebar
        ''' <summary>
        ''' Extra standards under which the strand is also offered; PopulateComboBox checks these as
        ''' well as R.Standard.
        ''' </summary>
        Public MultStandards As List(Of Integer) = New List(Of Integer)
        ''' <summary>
        ''' Fraction of the gross circle area counted as steel; each size setter overwrites it with
        ''' the factor it was given.
        ''' </summary>
        Public AeffectPercent As Double = 0.767

        ''' <summary>
        ''' Only the wrapped Rebar is converted, because MultStandards holds integer codes and
        ''' AeffectPercent is a ratio.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_Rebar(R, U, DoRound)
        End Sub

        ''' <summary>
        ''' Wraps a bare unit-system code in a fresh ProjectInformation so the catalog can be built
        ''' without a full project.
        ''' </summary>
        Public Sub SetDefaultStrands(ByRef S As List(Of SteelStrand), ByRef MyU As Integer)
            Dim MyI As ProjectInformation = New ProjectInformation
            MyI.UnitSystem = MyU
            Call SetDefaultStrands(S, MyI)
        End Sub
        Public Sub SetDefaultStrands(ByRef S As List(Of SteelStrand), ByRef MyI As ProjectInformation)
            ' S is ByRef, so a list created here reaches the caller; an existing list is emptied,
            ' never appended to.
            If S Is Nothing Then S = New List(Of SteelStrand)
            S.Clear()
            ' The order of these calls fixes the order of the catalog, and therefore of the
            ' unfiltered combo box entries.
            SetDefaultUSwires(S, MyI)
            SetDefaultMMwires(S, MyI)
            SetDefaultCNwires(S, MyI)
        End Sub
        Public Sub SetDefaultUSwires(ByRef S As List(Of SteelStrand), ByRef MyI As ProjectInformation)
            Dim w As SteelStrand
            w = New SteelStrand
            w.SetStrandInch(0.6, MyI, 0.76748)
            w.R.Standard = 1
            S.Add(w)
            w = New SteelStrand
            w.SetStrandInch(1 / 2, MyI, 0.76748)
            w.R.Standard = 1
            S.Add(w)
        End Sub
        Public Sub SetDefaultMMwires(ByRef S As List(Of SteelStrand), ByRef MyI As ProjectInformation)
            Dim w As SteelStrand
            w = New SteelStrand
            w.SetStrandMM(15.24, MyI, 0.76748)
            w.R.Standard = 2
            w.MultStandards.Add(3)
            w.MultStandards.Add(4)
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(12.7, MyI, 0.76748)
            w.R.Standard = 2
            w.MultStandards.Add(3)
            w.MultStandards.Add(4)
            S.Add(w)
        End Sub
        ''' <summary>
        ''' Unlike the other overload, this adds no MultStandards, so these strands show only under
        ''' MySTD.
        ''' </summary>
        Public Sub SetDefaultMMwires(ByRef S As List(Of SteelStrand), ByRef MyI As ProjectInformation, ByVal MySTD As Integer)
            'MySTD is used to generate strands for a specific standard
            Dim w As SteelStrand
            w = New SteelStrand
            w.SetStrandMM(15.24, MyI, 0.76748)
            w.R.Standard = MySTD
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(12.7, MyI, 0.76748)
            w.R.Standard = MySTD
            S.Add(w)
        End Sub
        Public Sub SetDefaultCNwires(ByRef S As List(Of SteelStrand), ByRef MyI As ProjectInformation)
            Dim w As SteelStrand
            'Wires selected based on what is seen in the market. I have not seen other strands sizes for cathodic protection anodes, we may add more:
            'ALSO, for cathodic protection, the effective area for 1x3 strands needs verification, we may add them later if they are mentioned on datasheets.
            w = New SteelStrand
            ' The prefix keeps these names apart from standard-2 names such as "12.7 mm", which
            ' ReturnMatch needs to tell them apart.
            w.SetStrandMM(9.5, MyI, 0.773114, "1x7-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(12.7, MyI, 0.779148, "1x7-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(15.2, MyI, 0.771527, "1x7-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(17.8, MyI, 0.767544, "1x7-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(21.6, MyI, 0.777763, "1x7-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(8.6, MyI, 0.649015, "1x3-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(10.8, MyI, 0.642951, "1x3-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(12.9, MyI, 0.648823, "1x3-")
            w.R.Standard = 5
            S.Add(w)
            'Wire added. I'm not sure we should add it to a standard list, but I'll do it until I have more info:
            w = New SteelStrand
            ' A factor of 1 keeps the full circle area; for example, 5 mm in unit system 2 gives D
            ' 0.5 and Ast of about 0.196.
            w.SetStrandMM(5, MyI, 1, "Wire-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(7, MyI, 1, "Wire-")
            w.R.Standard = 5
            S.Add(w)
            w = New SteelStrand
            w.SetStrandMM(9, MyI, 1, "Wire-")
            w.R.Standard = 5
            S.Add(w)
        End Sub
        Public Sub SetStrandInch(ByRef Dinch As Double, ByRef MyI As ProjectInformation, ByRef Aeff As Double)
            Dim ModX As Double
            'Set as USed, other units are not unstandardized:
            ModX = Dinch
            ' UnitConvert is indexed by UnitSystem - 1, so entry 0 belongs to system 1, and the
            ' ratio of Dx factors rescales the inch value into the target system's unit.
            If Not MyI.UnitSystem = 1 Then
                ModX = Dinch * ModMain.UnitConvert(0).Dx / ModMain.UnitConvert(MyI.UnitSystem - 1).Dx
            End If
            R.D = ModX
            ' Example: 0.6 in with 0.76748 in system 1 gives pi/4 * 0.36 * 0.76748, about 0.217.
            R.Ast = PI / 4 * ModX ^ 2 * Aeff 'Aeff is a factor that accounts for the internal and double twist.
            ' The name uses the nominal Dinch, not ModX, so a strand keeps the same name in every
            ' unit system and ReturnMatch still finds it after a unit change.
            R.Name = Round(Dinch, 3) & " in"
            AeffectPercent = Aeff
        End Sub
        Public Sub SetStrandMM(ByRef Dmm As Double, ByRef MyI As ProjectInformation, ByRef Aeff As Double)
            Dim ModX As Double
            'Set as USed, other units are not unstandardized:
            ModX = Dmm / 10
            ' Dmm/10 is used as is in unit system 2 and otherwise rescaled from system 2 via entry
            ' 1 of UnitConvert. Example: 15.24 mm with 0.76748 in system 2 gives D 1.524, Ast
            ' about 1.400 and the name "15.2 mm".
            If Not MyI.UnitSystem = 2 Then
                ModX = Dmm / 10 * ModMain.UnitConvert(1).Dx / ModMain.UnitConvert(MyI.UnitSystem - 1).Dx
            End If
            R.D = ModX
            R.Ast = PI / 4 * ModX ^ 2 * Aeff 'Aeff is a factor that accounts for the internal and double twist.
            R.Name = Round(Dmm, 1) & " mm"
            AeffectPercent = Aeff
        End Sub
        ''' <summary>
        ''' Same as the three-argument form, but with BaseName1 prefixed to the name.
        ''' </summary>
        Public Sub SetStrandMM(ByRef Dmm As Double, ByRef MyI As ProjectInformation, ByRef Aeff As Double, ByVal BaseName1 As String)
            Dim ModX As Double
            'Set as USed, other units are not unstandardized:
            ModX = Dmm / 10
            If Not MyI.UnitSystem = 2 Then
                ModX = Dmm / 10 * ModMain.UnitConvert(1).Dx / ModMain.UnitConvert(MyI.UnitSystem - 1).Dx
            End If
            R.D = ModX
            R.Ast = PI / 4 * ModX ^ 2 * Aeff 'Aeff is a factor that accounts for the internal and double twist.
            R.Name = BaseName1 & Round(Dmm, 1) & " mm"
            AeffectPercent = Aeff
        End Sub

        Public Sub PopulateComboBox(ByRef S As List(Of SteelStrand), ByRef C As ComboBox, ByRef MyStandard As Integer, ByRef OptAddNoSelection As Boolean)
            Dim CanDo As Boolean
            C.Items.Clear()
            ' This entry shifts every strand down one index, and filtering drops positions, so
            ' combo indices need not match positions in S.
            If OptAddNoSelection Then C.Items.Add("Not selected")
            ' Standard 0 means no filter.
            If MyStandard = 0 Then
                For i = 0 To S.Count - 1
                    C.Items.Add(S(i).R.Name)
                Next
            Else
                For i = 0 To S.Count - 1
                    CanDo = False
                    ' A strand passes if its primary or any extra standard matches; for example,
                    ' the standard-2 metric strands also appear under 3 and 4.
                    If S(i).R.Standard = MyStandard Then CanDo = True
                    If S(i).MultStandards.Count > 0 Then
                        For j = 0 To S(i).MultStandards.Count - 1
                            If S(i).MultStandards(j) = MyStandard Then CanDo = True
                        Next
                    End If
                    If CanDo Then
                        C.Items.Add(S(i).R.Name)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Names are compared exactly, and the first match wins when names repeat.
        ''' </summary>
        Public Function ReturnMatch(ByRef S As List(Of SteelStrand), ByRef LookForS As String) As SteelStrand
            Dim Z As New SteelStrand
            For i = 0 To S.Count - 1
                If S(i).R.Name = LookForS Then
                    ReturnMatch = S(i)
                    Exit Function
                End If
            Next
            ' On a miss this returns a new default SteelStrand, with AeffectPercent 0.767, not
            ' Nothing, so callers cannot detect a miss by testing for Nothing.
            ReturnMatch = Z
        End Function

    End Class

End Module
