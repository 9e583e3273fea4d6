' Builds the reinforcement tables that other code picks from, and resets, merges, lists, looks up,
' converts and saves the bars and check results. SetUpAllDefaultRebars fills one Rebar array in a
' fixed order: US bars overwrite slots 0 to 14, then metric bars, US wires and Chinese bars are
' appended after the current upper bound. Lengths are scaled through the shared UnitConvert table
' by the unit index MyU, and areas by the square of the same factor. Bars flow out to combo boxes,
' to delimited text and back, and to XML and back.
Option Strict Off
Option Explicit On

Partial Module MOD_Concrete

    ''' <summary>
    ''' Module-wide table of concrete code entries, declared here but not filled by any routine
    ''' below.
    ''' </summary>
    Public ConcreteCodes() As MOD_ConcreteCode.ConcreteCode

    ''' <summary>
    ''' Zeroes every ratio and capacity field of C so the next load case starts from nothing.
    ''' </summary>
    Public Sub Reset_ConcreteCheckResults(ByRef C As Concrete_Check)
        C.StressCheck = 0.0#
        C.StressCheckM = 0.0#
        C.StressCheckV = 0.0#
        C.StressCheckVX = 0.0#
        C.FIC = 0.0#
        C.FIS = 0.0#
        C.Pcap = 0.0#

        C.McapXtop = 0.0#
        C.McapXbot = 0.0#
        C.McapYtop = 0.0#
        C.McapYbot = 0.0#

        C.VcapX = 0.0#
        C.VcapY = 0.0#
    End Sub

    ''' <summary>
    ''' Merges C2 into C1 by keeping the larger of each ratio and FIC and FIS, so C1 carries the
    ''' governing value across cases. Capacities (Pcap, Mcap, Vcap) are left as they are in C1.
    ''' </summary>
    Public Sub ConcreteCheck_PassMaxChecksToC1(ByRef C1 As Concrete_Check, ByRef C2 As Concrete_Check)
        C1.StressCheck = Math.Max(C1.StressCheck, C2.StressCheck)
        C1.StressCheckM = Math.Max(C1.StressCheckM, C2.StressCheckM)
        C1.StressCheckV = Math.Max(C1.StressCheckV, C2.StressCheckV)
        C1.StressCheckVX = Math.Max(C1.StressCheckVX, C2.StressCheckVX)

        C1.FIC = Math.Max(C1.FIC, C2.FIC)
        C1.FIS = Math.Max(C1.FIS, C2.FIS)

    End Sub

    ''' <summary>
    ''' Convenience overload that takes the unit index from the project information.
    ''' </summary>
    Public Sub SetUpAllDefaultRebars(ByRef R() As MOD_Concrete.Rebar, ByRef MyI As MODprojectInfo.ProjectInformation,
                                 ByRef P3 As MOD_3D_Project.Project3D_Deep)

        SetUpAllDefaultRebars(R, MyI.UnitSystem, P3)

    End Sub

    ''' <summary>
    ''' The call order matters: SetUpUSrebars sizes R to exactly 15 entries first, and each later
    ''' routine appends after R.GetUpperBound(0). Calling it twice therefore drops anything past
    ''' slot 14 before re-appending.
    ''' </summary>
    Public Sub SetUpAllDefaultRebars(ByRef R() As MOD_Concrete.Rebar, ByRef MyU As Integer,
                                 ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' Set up all default rebars
        SetUpUSrebars(R, MyU)
        ' Adds 19 metric sizes after the US bars.
        SetUpMETRICrebars(R, MyU)
        ' Adds 11 wires flagged as mesh.
        SetUpUsWires(R, MyU)
        ' Adds 17 GB sizes with Standard 5.
        SetUpChineseRebars(R, MyU)

        'setup default strands
        Dim ST As New MOD_Strands.SteelStrand
        ' Strands and prestressing defaults go into the 3D project, not into R.
        ST.SetDefaultStrands(P3.SteelStrands, MyU)

        ' setup prestressing reinforcement
        Call MOD_PrestressedReinforcement.PrestressedReinforcement.SetDefault(MyU, P3)

    End Sub

    ''' <summary>
    ''' Tabulated US diameters are in inches and areas in square inches, converted in place below.
    ''' </summary>
    Public Sub SetUpUSrebars(ByRef R() As MOD_Concrete.Rebar, ByRef MyU As Integer)
        ' Preserve keeps existing entries up to index 14 and discards any beyond it; all 15 slots
        ' are then overwritten.
        ReDim Preserve R(14)   'hard coded distinct reinforcing bars
        R(0).Name = "#3"
        R(1).Name = "#4"
        R(2).Name = "#5"
        R(3).Name = "#6"
        R(4).Name = "#7"
        R(5).Name = "#8"
        R(6).Name = "#9"
        R(7).Name = "#10"
        R(8).Name = "#11"
        R(9).Name = "#14"
        R(10).Name = "#18"
        R(11).Name = "#20"
        R(12).Name = "#24"
        R(13).Name = "#28"
        R(14).Name = "#32"

        R(0).Ast = 0.11
        R(1).Ast = 0.2
        R(2).Ast = 0.31
        R(3).Ast = 0.44
        R(4).Ast = 0.6
        R(5).Ast = 0.79
        R(6).Ast = 1.0
        R(7).Ast = 1.27
        R(8).Ast = 1.56
        R(9).Ast = 2.25
        R(10).Ast = 4.0
        R(11).Ast = 4.91
        R(12).Ast = 6.82
        R(13).Ast = 9.61
        R(14).Ast = 12.56

        R(0).D = 0.375
        R(1).D = 0.5
        R(2).D = 0.625
        R(3).D = 0.75
        R(4).D = 0.875
        R(5).D = 1.0
        R(6).D = 1.128
        R(7).D = 1.27
        R(8).D = 1.41
        R(9).D = 1.693
        R(10).D = 2.257
        R(11).D = 2.5
        R(12).D = 3.0
        R(13).D = 3.5
        R(14).D = 4.0

        Dim i As Integer

        ' Runs over the whole array, which at this point is exactly the 15 US bars.
        For i = 0 To R.GetUpperBound(0)
            ' The factor UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx converts from unit index 1 to
            ' MyU, so MyU must be at least 1. With MyU = 1 the factor is 1 and #5 keeps D = 0.625.
            R(i).D *= UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx

            ' Area scales with the square of the length factor, so a length factor of 2 multiplies
            ' Ast by 4.
            R(i).Ast *= (UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx) ^ 2
            R(i).Standard = 1
            R(i).IsMesh = False
        Next

    End Sub

    ''' <summary>
    ''' Produces 19 bars named with the phi symbol: 6 to 24 mm in steps of 2, then 25 mm, then 26 to
    ''' 40 mm. With MyU = 1 the diameter is in inches (mm / 25.4). Otherwise it is in cm (mm / 10),
    ''' scaled from unit index 2 to MyU.
    ''' </summary>
    Public Sub SetUpMETRICrebars(ByRef R() As MOD_Concrete.Rebar, MyU As Integer)
        ' Metric sizes
        Dim i As Integer
        Dim nA As Integer = 3
        Dim nD As Integer = 3

        ' Unit index 6 keeps six decimals instead of three for area and diameter.
        If MyU = 6 Then
            nA = 6
            nD = 6
        End If

        ' 19 new slots: 10 + 1 + 8.
        Dim ns As Integer = 5 * 4 - 1

        Dim j As Integer
        Dim k As Integer
        Dim T As Double

        ' j is the last used index, so new bars start at j + 1.
        j = R.GetUpperBound(0)
        ReDim Preserve R(j + ns)

        ' i = 0..9 gives T = 6, 8, ..., 24.
        For i = 0 To 9
            k = j + i + 1
            T = 6 + i * 2

            R(k).Name = Mod_Math.GREEK_PHI & Math.Round(T, 0)

            If MyU = 1 Then
                R(k).D = T / 25.4
            Else
                R(k).D = T / 10.0#
                R(k).D *= UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx
            End If

            ' Area is rounded from the unrounded diameter. For example, T = 16 with MyU = 1 gives
            ' D = 0.62992 and Ast = 0.312, then D rounds to 0.630.
            R(k).Ast = Math.Round(R(k).D ^ 2 * Math.PI / 4.0#, nA)
            R(k).D = Math.Round(R(k).D, nD)
            R(k).Standard = 2
            R(k).IsMesh = False
        Next i

        ' The 25 mm bar takes the slot right after the 24 mm bar, j + 11.
        k = k + 1
        T = 25.0#

        R(k).Name = Mod_Math.GREEK_PHI & Math.Round(T, 0)

        If MyU = 1 Then
            R(k).D = T / 25.4
        Else
            R(k).D = T / 10.0#
            R(k).D *= UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx
        End If

        R(k).Ast = Math.Round(R(k).D ^ 2 * Math.PI / 4.0#, nA)
        R(k).D = Math.Round(R(k).D, 3)
        R(k).Standard = 2

        ' " official metric sizes"
        For i = 10 To 17
            ' The extra + 1 skips the slot used by the 25 mm bar, so i = 10 lands at j + 12. T
            ' here runs 26 to 40.
            k = j + i + 1 + 1
            T = 6 + i * 2

            R(k).Name = Mod_Math.GREEK_PHI & Math.Round(T, 0)

            If MyU = 1 Then
                R(k).D = T / 25.4
            Else
                R(k).D = T / 10.0#
                R(k).D *= UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx
            End If

            R(k).Ast = Math.Round(R(k).D ^ 2 * Math.PI / 4.0#, nA)
            R(k).D = Math.Round(R(k).D, nD)
            R(k).Standard = 2
        Next i

    End Sub

    ''' <summary>
    ''' Appends the 17 diameters in Dmet, in mm, with the same inch or cm conversion as the metric
    ''' bars and Standard 5. Names round T to one decimal, so 6.5 gives "GB-6.5" and 8 gives "GB-8".
    ''' </summary>
    Public Sub SetUpChineseRebars(ByRef R() As MOD_Concrete.Rebar, MyU As Integer)
        ' Chinese Rebars
        Dim i As Integer
        Dim Dmet() As Double = {6, 6.5, 8, 8.2, 10, 12, 14, 16, 18, 20, 22, 25, 28, 32, 36, 40, 50}
        Dim nA As Integer = 3
        Dim nD As Integer = 3
        Dim ns As Integer
        Dim j As Integer
        Dim k As Integer
        Dim T As Double

        If MyU = 6 Then
            nA = 6
            nD = 6
        End If

        ' ns is the last index of Dmet (16), so the array grows by ns + 1 = 17.
        ns = Dmet.GetUpperBound(0)
        j = R.GetUpperBound(0)
        ReDim Preserve R(j + ns + 1)

        For i = 0 To ns
            k = j + i + 1
            T = Dmet(i)

            R(k).Name = "GB-" & Math.Round(T, 1)

            If MyU = 1 Then
                R(k).D = T / 25.4
            Else
                R(k).D = T / 10.0#
                R(k).D *= UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx
            End If

            R(k).Ast = Math.Round(R(k).D ^ 2 * Math.PI / 4.0#, nA)
            R(k).D = Math.Round(R(k).D, nD)
            R(k).Standard = 5
            R(k).IsMesh = False
        Next i

    End Sub

    ''' <summary>
    ''' Appends 11 smooth-wire sizes whose diameters are tabulated in inches. An R that is Nothing
    ''' is handled by starting at index 0.
    ''' </summary>
    Public Sub SetUpUsWires(ByRef R() As MOD_Concrete.Rebar, ByRef MyU As Integer)
        ' Wire sizes
        Dim i As Integer
        ' -1 means the first wire goes to index 0 when R is empty.
        Dim n0 As Integer = -1

        If R IsNot Nothing Then
            n0 = R.GetUpperBound(0)
        End If

        ' Grows by 11 slots, n0 + 1 through n0 + 11, matching the 11 names assigned below.
        ReDim Preserve R(n0 + 11)

        i = n0 + 1

        R(i).Name = "W1.4"
        R(i).D = 0.135
        i += 1

        R(i).Name = "W2.0"
        R(i).D = 0.16
        i += 1

        R(i).Name = "W2.5"
        R(i).D = 0.178
        i += 1

        R(i).Name = "W2.9"
        R(i).D = 0.192
        i += 1

        R(i).Name = "W3.0"
        R(i).D = 0.198
        i += 1

        R(i).Name = "W3.5"
        R(i).D = 0.211
        i += 1

        R(i).Name = "W4.0"
        R(i).D = 0.225
        i += 1

        R(i).Name = "W4.5"
        R(i).D = 0.239
        i += 1

        R(i).Name = "W5.0"
        R(i).D = 0.252
        i += 1

        R(i).Name = "W5.5"
        R(i).D = 0.264
        i += 1

        R(i).Name = "W6.0"
        R(i).D = 0.276

        ' Area comes from the inch diameter rounded to 3 decimals before any conversion. For
        ' example, W2.0 with D = 0.16 gives Ast = 0.020.
        For i = n0 + 1 To n0 + 11
            R(i).Ast = Math.Round(Math.PI * R(i).D ^ 2 / 4.0#, 3)
            R(i).Standard = 1
            ' Same unit-index-1-to-MyU scaling as the US bars, applied after the area is taken.
            R(i).D *= UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx
            R(i).Ast *= (UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx) ^ 2
            R(i).IsMesh = True
        Next i
    End Sub

    ''' <summary>
    ''' Resizes the shared Codes array to two entries and fills their flags and factors. Any earlier
    ''' contents are discarded, since ReDim is used without Preserve.
    ''' </summary>
    Public Sub SetUpDesignCodes()

        ReDim Codes(1)

        Codes(0).Name = "ACI"
        Codes(0).Edition = "2003"
        Codes(0).IsForConcrete = True
        Codes(0).IsForSteel = False
        Codes(0).IsAllowable = False
        Codes(0).Fb = 0.9
        Codes(0).Fv = 0.65
        Codes(0).Fa = 0.85
        Codes(0).Ft = 0.85

        Codes(1).Name = "ASD 9th"
        Codes(1).Edition = "1991"
        Codes(1).IsForConcrete = False
        Codes(1).IsForSteel = True
        Codes(1).IsAllowable = True
        Codes(1).Fb = 0.6
        Codes(1).Fv = 0.4
        Codes(1).Fa = 0.6
        Codes(1).Ft = 0.6

    End Sub

    ''' <summary>
    ''' Returns the first bar whose Name matches DES ignoring case. When none matches, the function
    ''' returns the default Rebar with empty fields.
    ''' </summary>
    Public Function RebarFrom(ByVal Source() As Rebar, ByVal DES As String) As Rebar
        ' Look in source for a Rebar matching the string

        DES = DES.ToUpper()
        Dim i As Integer

        For i = 0 To Source.GetUpperBound(0)

            ' CompareMethod.Text already ignores case, so the ToUpper above does not change which
            ' bar matches.
            If StrComp(DES, Source(i).Name, CompareMethod.Text) = 0 Then

                RebarFrom = Source(i)
                Exit Function

            End If
        Next i
    End Function

    ''' <summary>
    ''' Picks the bar with the smallest diameter that is not below D, so the requested size is
    ''' rounded up to the next available bar. For example, with sizes 0.5, 0.625 and 0.75 and D =
    ''' 0.6, the differences are -0.1 (rejected), 0.025 and 0.15, and 0.625 is chosen.
    ''' </summary>
    Public Function RebarFromDiameter(ByVal Source() As Rebar, ByVal D As Double) As Rebar
        ' Look in source for a Rebar matching the diameter within tolerance

        Dim Diff As Double
        Dim MaxDiff As Double = 1000000.0#
        Dim k As Integer = -1
        Dim i As Integer
        ' Starting bound; any real non-negative difference below this replaces it.
        Dim mindiff As Double = MaxDiff - D

        For i = 0 To Source.GetUpperBound(0)
            ' Rounding to 6 places makes a diameter within about 1e-6 of D count as an exact match
            ' rather than a tiny negative.
            Diff = Math.Round(Source(i).D - D, 6)
            ' Strict less-than keeps the first of equal candidates. If every bar is smaller than
            ' D, k stays -1 and the function returns the default Rebar.
            If (Diff < mindiff And Diff >= 0.0#) Then
                mindiff = Diff
                k = i
            End If
        Next i

        If (k >= 0) Then
            RebarFromDiameter = Source(k)
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Forwards with OptMesh 0, so mesh and non-mesh bars of the chosen standard are both listed.
    ''' </summary>
    Public Sub UploadARebarCBX(ByRef target As ComboBox, ByVal Source() As Rebar, ByVal Standard As Integer)

        UploadARebarCBXBase(target, Source, Standard, 0)

    End Sub

    ''' <summary>
    ''' Appends names to target without clearing it. Standard 0 lists every standard. OptMesh -1
    ''' lists non-mesh only, 0 lists all, 1 lists mesh only, and any other value adds nothing.
    ''' </summary>
    Public Sub UploadARebarCBX(ByRef target As ComboBox, ByVal Source() As Rebar,
                                   ByVal Standard As Integer, ByRef OptMesh As Integer)

        Dim j As Integer = Source.GetUpperBound(0)
        Dim i As Integer

        Select Case OptMesh
            Case Is = -1    '     Transverse only or not specified
                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        ' Values other than 5 are capped at 2, so 3 or 4 list the Standard 2 bars.
                        ' Standard is ByVal, so the cap does not reach the caller.
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 0     '  ignore

                For i = 0 To j
                    If Standard = 0 Then

                        target.Items.Add(Source(i).Name)
                    Else
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 1     '  WEBMESH ONLY

                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        ' This branch caps 5 as well, so Standard 5 lists the Standard 2 mesh
                        ' entries.
                        Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Same filtering as the ComboBox overload of UploadARebarCBX, used as the shared target of the
    ''' three-argument form.
    ''' </summary>
    Public Sub UploadARebarCBXBase(ByRef target As ComboBox, ByVal Source() As Rebar,
                                   ByVal Standard As Integer, ByRef OptMesh As Integer)

        Dim j As Integer = Source.GetUpperBound(0)
        Dim i As Integer

        Select Case OptMesh
            Case Is = -1    '     Transverse only or not specified
                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 0     '  ignore

                For i = 0 To j
                    If Standard = 0 Then

                        target.Items.Add(Source(i).Name)
                    Else
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 1     '  WEBMESH ONLY

                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Same filtering, for the Elegant.Ui combo box.
    ''' </summary>
    Public Sub UploadARebarCBX(ByRef target As Elegant.Ui.ComboBox, ByVal Source() As Rebar,
                                   ByVal Standard As Integer, ByRef OptMesh As Integer)

        Dim j As Integer = Source.GetUpperBound(0)
        Dim i As Integer

        Select Case OptMesh
            Case Is = -1    '     Transverse only or not specified
                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 0     '  ignore

                For i = 0 To j
                    If Standard = 0 Then

                        target.Items.Add(Source(i).Name)
                    Else
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 1     '  WEBMESH ONLY

                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Same filtering with target typed as Object, so Items.Add is resolved at run time through
    ''' Option Strict Off. Any object whose Items has an Add method will do.
    ''' </summary>
    Public Sub UploadARebarCBX(ByRef target As Object, ByVal Source() As Rebar,
                                   ByVal Standard As Integer, ByRef OptMesh As Integer)

        Dim j As Integer = Source.GetUpperBound(0)
        Dim i As Integer

        Select Case OptMesh
            Case Is = -1    '     Transverse only or not specified
                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = False Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 0     '  ignore

                For i = 0 To j
                    If Standard = 0 Then

                        target.Items.Add(Source(i).Name)
                    Else
                        If Standard <> 5 Then Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i

            Case Is = 1     '  WEBMESH ONLY

                For i = 0 To j
                    If Standard = 0 Then

                        If Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    Else
                        Standard = Math.Min(Standard, 2)

                        If Source(i).Standard = Standard And Source(i).IsMesh = True Then
                            target.Items.Add(Source(i).Name)
                        End If
                    End If
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Writes Name, Standard, D and Ast separated by DIVS and ends with vbCrLf, which is the order
    ''' RebarFromString reads back. An empty name becomes a single space, and because R is ByRef
    ''' this changes the caller's bar too.
    ''' </summary>
    Public Function RebarToString(ByRef R As Rebar, ByRef DIVS As String) As String
        If R.Name = "" Then R.Name = " "
        Return R.Name & DIVS & R.Standard & DIVS & R.D & DIVS & R.Ast & vbCrLf
    End Function

    ''' <summary>
    ''' Reads the fields in the order RebarToString writes them. n is passed by reference to each
    ''' GetTextToCharNew call; the numeric fields rely on implicit conversion under Option Strict
    ''' Off.
    ''' </summary>
    Public Sub RebarFromString(ByRef e As String, ByRef R As Rebar, ByRef DIVS As String,
                                               ByRef n As Integer)
        R.Name = GetTextToCharNew(e, n, DIVS)
        ' Replace changes every D in the name to phi, not just the leading one; the F rule below
        ' does the same.
        If R.Name.StartsWith("D") Then
            R.Name = R.Name.Replace("D", Mod_Math.GREEK_PHI)
        End If
        If R.Name.StartsWith("F") Then
            R.Name = R.Name.Replace("F", Mod_Math.GREEK_PHI)
        End If
        R.Standard = GetTextToCharNew(e, n, DIVS)
        R.D = GetTextToCharNew(e, n, DIVS)
        ' Ast is read without the separator argument, as the last field on the line.
        R.Ast = GetTextToCharNew(e, n)
        ' IsMesh is not stored in the text and is rebuilt from the leading W of wire names.
        R.IsMesh = False
        If R.Name.StartsWith("W") Then
            R.IsMesh = True
        End If
    End Sub

    ''' <summary>
    ''' Converts each bar in place; a Nothing array is skipped.
    ''' </summary>
    Public Sub ModifyUnits_Rebar(ByRef R() As Rebar, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        If R IsNot Nothing Then
            For i As Integer = 0 To R.GetUpperBound(0)
                ModifyUnits_Rebar(R(i), U, DoRound)
            Next
        End If
    End Sub

    ''' <summary>
    ''' U.A scales area and U.D scales diameter. When rounding, area keeps rA + 2 decimals and
    ''' diameter keeps rD + 1.
    ''' </summary>
    Public Sub ModifyUnits_Rebar(ByRef R As Rebar, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        R.Ast *= U.A
        R.D *= U.D
        If DoRound Then
            R.Ast = Math.Round(R.Ast, U.rA + 2)
            R.D = Math.Round(R.D, U.rD + 1)
        End If
    End Sub

    ''' <summary>
    ''' Writes one element named GENNAME with an id attribute and Name, Diameter, Ast and Standard
    ''' children. IsMesh is not written, so ReadRebarXML cannot restore it.
    ''' </summary>
    Public Sub WriteRebarToXML(ByRef x As Xml.XmlWriter, ByRef id As String, ByRef R As Rebar, Optional GENNAME As String = "Rebar_steel")
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("id", id)

        x.WriteElementString("Name", R.Name)
        x.WriteElementString("Diameter", R.D)
        x.WriteElementString("Ast", R.Ast)
        x.WriteElementString("Standard", R.Standard)

        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Reads child elements by local name and ignores unknown ones. With On Error Resume Next, a
    ''' value that fails to convert leaves that field unchanged and reading continues; fields absent
    ''' from the XML keep their prior values.
    ''' </summary>
    Public Sub ReadRebarXML(ByRef xL As Xml.XmlNode, ByRef R As Rebar)
        On Error Resume Next
        Dim xNN As Xml.XmlNode

        For Each xNN In xL.ChildNodes

            Select Case xNN.LocalName
                Case Is = "Name" : R.Name = xNN.InnerText
                Case Is = "Diameter" : R.D = CDbl(xNN.InnerText)
                Case Is = "Ast" : R.Ast = CDbl(xNN.InnerText)
                Case Is = "Standard" : R.Standard = CInt(xNN.InnerText)
            End Select
        Next

    End Sub

End Module
