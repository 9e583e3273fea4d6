''' <summary>
''' Keeps the project's load combinations, each marking the loads of each kind as ignored,
''' unfavorable, favorable or automatic, and turns those marks into load factors during analysis.
''' LoadCombination and LoadBehavior objects are sized against the current loads by
''' ResetLocalLoadItems, saved and restored through XML or a delimited text stream, deep-copied, and
''' generated in bulk either as favorable/unfavorable permutations or as one design section per
''' combination. The LoadFactor_* functions read the shared LoadCombinations array through a design
''' section's LoadCombinationIndex, fall back to a side-of-wall or direction rule, optionally divide
''' by a standard factor, and append their reasoning to an echo string.
''' </summary>
Module MOD_LoadCombinations
    ''' <summary>
    ''' When True, the default, the two strip-surcharge factor functions skip all the text they
    ''' would append to the echo string. XML recording is governed separately by their OptRecordXML
    ''' argument. The other LoadFactor_* functions do not read this flag.
    ''' </summary>
    Public OptionIgnoreParatieCommentsB As Boolean = True
    ''' <summary>
    ''' Shared list read by every LoadFactor_* function. A design section's LoadCombinationIndex
    ''' picks an element here, so reordering or deleting entries changes which combination existing
    ''' sections use. When this is Nothing, LoadCombinations_ExamineDS switches the sections off
    ''' using combinations.
    ''' </summary>
    Public LoadCombinations() As LoadCombination

    ''' <summary>
    ''' One named combination: a LoadBehavior array per load kind, where element i belongs to load i
    ''' of that kind. Its Behave value is read by the matching LoadFactor_* function: -1 ignores the
    ''' load, 0 makes it unfavorable, 1 favorable, and 2 or any other value leaves it to the
    ''' automatic rule. An array is Nothing when there are no loads of that kind.
    ''' </summary>
    Public Class LoadCombination
        Public Name As String
        ''' <summary>
        ''' Indexed by position in a design section's LineLoads list; PassToBehavior addresses this
        ''' array as type 0.
        ''' </summary>
        Public LineLoadFactors() As LoadBehavior
        ''' <summary>
        ''' Indexed by position in a design section's Surcharges; PassToBehavior addresses it as
        ''' type 1. Both strip-surcharge factor functions read it, the horizontal one and the
        ''' vertical one.
        ''' </summary>
        Public SurchargeFactors() As LoadBehavior
        ''' <summary>
        ''' Indexed like Project3D.Footings; ResetLocalLoadItems fills every slot, so no footing
        ''' index is left Nothing after a reset.
        ''' </summary>
        Public FootingFactors() As LoadBehavior
        Public BuildingFactors() As LoadBehavior
        Public VehicleFactors() As LoadBehavior
        ''' <summary>
        ''' Indexed like Project3D.UniformAreaSurcharges and read by
        ''' LoadFactor_UniformAreaSurcharge.
        ''' </summary>
        Public AreaLoads() As LoadBehavior
        ''' <summary>
        ''' Indexed like Project3D.PointLoads. It is written to XML and copied, but the text stream
        ''' produced by ToString does not include it.
        ''' </summary>
        Public PointLoads() As LoadBehavior
        ''' <summary>
        ''' ResetLocalLoadItems does not size this array, so it stays Nothing unless ReadXML,
        ''' FromString or a copy fills it.
        ''' </summary>
        Public MomentLoads() As LoadBehavior

        ''' <summary>
        ''' Sizes every load array against design section DSindex and against the project-wide
        ''' footings, buildings and other loads. nLMax and nSmax are upper bounds that the line-load
        ''' and surcharge arrays must at least reach, so one combination can cover the section with
        ''' the most such loads. Passing -1 sizes those arrays from the section alone. Any
        ''' exception, such as a DSindex past the last section, is swallowed, and the arrays stay as
        ''' far as the reset got.
        ''' </summary>
        Public Sub New(DSindex As Integer, MyName As String, nLMax As Integer, nSmax As Integer, ResetAllItemsB As Boolean)
            Name = MyName
            Try
                ResetLocalLoadItems(Me, Project3D.DesignSections(DSindex), ResetAllItemsB, nLMax, nSmax)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Parameterless form, used when reading XML or text. It resets against design section 0
        ''' with maxima of 0, so when that section exists but has no line loads or surcharges it
        ''' still creates one automatic "LineLoad 0" and one "SurchargeLoad 0" entry. The readers
        ''' then overwrite the arrays they find.
        ''' </summary>
        Public Sub New()
            Name = "Default"
            Try
                ResetLocalLoadItems(Me, Project3D.DesignSections(0), True, 0, 0)
            Catch ex As Exception

            End Try

        End Sub


        ''' <summary>
        ''' Writes the array as a GENNAME element holding a "number" child with the upper bound (-1
        ''' when v is Nothing), followed by one LoadCombination element per entry. ReadXMLarray
        ''' depends on "number" coming first.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef v() As LoadCombination)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "options")
            Dim n As Integer = -1
            If v IsNot Nothing Then n = v.GetUpperBound(0)
            ' The integer becomes text through implicit conversion and is the upper bound, not the
            ' count: a two-entry array writes 1.
            w.WriteElementString("number", n)

            If n >= 0 Then
                For i = 0 To n
                    v(i).WriteToXML(w, "LoadCombination", i)
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Rebuilds v from the children of the element WriteXMLarray wrote. The "number" child must
        ''' come before the LoadCombination children, because it is what sizes v. Each
        ''' LoadCombination element then goes to the next index in document order. A number below
        ''' zero leaves v as Nothing.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As Xml.XmlNodeList, ByRef v() As LoadCombination)
            ' Starting from Nothing means anything held in v before the call is dropped, even when
            ' the XML holds no entries.
            v = Nothing
            Dim i As Integer = -1

            For Each x As Xml.XmlNode In wn
                Select Case x.LocalName
                    Case "number"
                        Dim n As Integer = CInt(x.InnerText)
                        If n < 0 Then Continue For
                        ReDim v(n)
                    Case "LoadCombination"
                        i += 1
                        ' Each new combination is first sized from the current project by the
                        ' parameterless constructor. Kinds missing from the XML therefore keep
                        ' those fresh automatic entries instead of being Nothing.
                        v(i) = New LoadCombination
                        v(i).ReadXML(x.ChildNodes)
                End Select
            Next

        End Sub


        ''' <summary>
        ''' Writes Name and then the eight LoadBehavior arrays in a fixed order, each through
        ''' LoadBehavior.WriteXMLarray. ReadXML matches them by element name, so the order does not
        ''' matter for reading back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "options")
            w.WriteElementString("Name", Name)

            LoadBehavior.WriteXMLarray(w, LineLoadFactors, "LineLoadFactors")
            LoadBehavior.WriteXMLarray(w, SurchargeFactors, "SurchargeFactors")
            LoadBehavior.WriteXMLarray(w, FootingFactors, "FootingFactors")
            LoadBehavior.WriteXMLarray(w, BuildingFactors, "BuildingFactors")
            LoadBehavior.WriteXMLarray(w, VehicleFactors, "VehicleFactors")
            LoadBehavior.WriteXMLarray(w, AreaLoads, "AreaLoads")
            LoadBehavior.WriteXMLarray(w, PointLoads, "PointLoads")
            LoadBehavior.WriteXMLarray(w, MomentLoads, "MomentLoads")

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Matches children by element name. An array absent from the XML keeps its current
        ''' content. One written with a number of -1 becomes Nothing, because
        ''' LoadBehavior.ReadXMLarray clears it first.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each x As Xml.XmlNode In wn
                Select Case x.LocalName
                    Case "Name" : Name = x.InnerText

                    Case "LineLoadFactors" : LoadBehavior.ReadXMLarray(x.ChildNodes, LineLoadFactors)
                    Case "SurchargeFactors" : LoadBehavior.ReadXMLarray(x.ChildNodes, SurchargeFactors)
                    Case "FootingFactors" : LoadBehavior.ReadXMLarray(x.ChildNodes, FootingFactors)
                    Case "BuildingFactors" : LoadBehavior.ReadXMLarray(x.ChildNodes, BuildingFactors)
                    Case "VehicleFactors" : LoadBehavior.ReadXMLarray(x.ChildNodes, VehicleFactors)
                    Case "AreaLoads" : LoadBehavior.ReadXMLarray(x.ChildNodes, AreaLoads)
                    Case "PointLoads" : LoadBehavior.ReadXMLarray(x.ChildNodes, PointLoads)
                    Case "MomentLoads" : LoadBehavior.ReadXMLarray(x.ChildNodes, MomentLoads)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Grows, trims or rebuilds each LoadBehavior array of LC, not of the instance it is called
        ''' on, so that index i lines up with load i of each kind. Line loads and surcharges come
        ''' from DS; the other kinds come from Project3D. With ResetAllToAuto, every slot is
        ''' replaced by a new entry with Behave 2. Otherwise existing entries keep their Behave, and
        ''' new entries go only into the grown part; for footings, any Nothing slot is filled as
        ''' well. An array whose kind has no loads becomes Nothing.
        ''' </summary>
        Public Sub ResetLocalLoadItems(ByRef LC As LoadCombination, DS As DesignSection,
                                       ResetAllToAuto As Boolean, nLLmax As Integer, nSMax As Integer)
            Dim i, n, nnew As Integer

            'line loads are distributed loads, parallel to wall, not on wall
            n = -1
            ' n is the old upper bound, or -1 when the array is Nothing and GetUpperBound throws.
            Try : n = LC.LineLoadFactors.GetUpperBound(0) : Catch : End Try

            ' nnew is the section's last line-load index; DS.LineLoads must exist here, since this
            ' read has no guard of its own.
            nnew = DS.LineLoads.Count - 1
            If (nnew >= 0) Or (nLLmax >= 0) Then
                ' The array reaches the larger of the section's upper bound and the requested
                ' maximum. Example: 2 line loads (nnew = 1) and nLLmax = 3 give slots 0 to 3, all
                ' four of them automatic on a reset.
                Dim nnn As Integer = nnew : If nLLmax > nnew Then nnn = nLLmax
                ReDim Preserve LC.LineLoadFactors(nnn)

                If ResetAllToAuto Then
                    If nnew >= 0 Then
                        For i = 0 To nnew
                            LC.LineLoadFactors(i) = New LoadBehavior(i, "LineLoad " & i, 2)
                        Next
                    End If

                    ' Slots beyond the section's own loads, up to nLLmax, are filled too. A
                    ' combination built for the widest section therefore has an entry for every
                    ' index that another section may use.
                    If (nLLmax > nnew) And (nLLmax >= 0) Then
                        For i = nnew + 1 To nLLmax
                            LC.LineLoadFactors(i) = New LoadBehavior(i, "LineLoad " & i, 2)
                        Next
                    End If
                ElseIf (nLLmax > n) Then
                    For i = n + 1 To nLLmax
                        LC.LineLoadFactors(i) = New LoadBehavior(i, "LineLoad " & i, 2)
                    Next
                End If
            Else
                ' With no line loads and no requested minimum, the array is dropped.
                Try : LC.LineLoadFactors = Nothing : Catch : End Try
            End If

            'distributed loads on strips
            n = -1
            Try : n = LC.SurchargeFactors.GetUpperBound(0) : Catch : End Try
            nnew = -1
            ' Surcharges may be Nothing; the guard then leaves nnew at -1, so only nSMax can keep
            ' the array alive.
            Try : nnew = DS.Surcharges.Count - 1 : Catch : End Try
            ' Same rule as for line loads, with nSMax as the minimum upper bound.
            If (nnew >= 0) Or (nSMax >= 0) Then
                Dim nnn As Integer = nnew : If nSMax > nnew Then nnn = nSMax
                ReDim Preserve LC.SurchargeFactors(nnn)

                If ResetAllToAuto Then
                    If nnew >= 0 Then
                        For i = 0 To nnew
                            LC.SurchargeFactors(i) = New LoadBehavior(i, "SurchargeLoad " & i, 2)
                        Next
                    End If

                    If (nSMax > nnew) And (nSMax >= 0) Then
                        For i = nnew + 1 To nSMax
                            LC.SurchargeFactors(i) = New LoadBehavior(i, "SurchargeLoad " & i, 2)
                        Next
                    End If
                ElseIf (nSMax > n) Then
                    For i = n + 1 To nSMax
                        LC.SurchargeFactors(i) = New LoadBehavior(i, "SurchargeLoad " & i, 2)
                    Next
                End If
            Else
                Try : LC.SurchargeFactors = Nothing : Catch : End Try
            End If

            'Footings
            n = -1
            Try : n = LC.FootingFactors.GetUpperBound(0) : Catch : End Try
            ' Footings are project-wide, not per section, and no minimum applies, so the array
            ' ends with exactly one slot per footing.
            nnew = Project3D.Footings.Count - 1
            If nnew >= 0 Then
                ' ReDim Preserve keeps existing entries and drops those above nnew when footings
                ' were removed.
                ReDim Preserve LC.FootingFactors(nnew)
                If ResetAllToAuto Then
                    For i = 0 To nnew
                        LC.FootingFactors(i) = New LoadBehavior(i, "Footing " & i & ": " & Project3D.Footings(i).Name, 2)
                    Next
                End If
                ' Any slot still Nothing, whether new or old, gets an automatic entry labelled
                ' with the footing's index and current name. This covers every footing index even
                ' without a reset.
                For i = 0 To nnew
                    If LC.FootingFactors(i) Is Nothing Then
                        LC.FootingFactors(i) = New LoadBehavior(i, "Footing " & i & ": " & Project3D.Footings(i).Name, 2)
                    End If
                Next
            Else
                Try : LC.FootingFactors = Nothing : Catch : End Try
            End If

            'buildings
            n = -1
            Try : n = LC.BuildingFactors.GetUpperBound(0) : Catch : End Try
            ' Buildings follow the footing sizing, but when not resetting, entries are created
            ' only past the old upper bound.
            nnew = Project3D.Buildings.Count - 1
            If nnew >= 0 Then
                ReDim Preserve LC.BuildingFactors(nnew)
                If ResetAllToAuto Then
                    For i = 0 To nnew
                        LC.BuildingFactors(i) = New LoadBehavior(i, "Building " & i & ": " & Project3D.Buildings(i).Name, 2)
                    Next
                ElseIf (n < nnew) Then
                    For i = n + 1 To nnew
                        LC.BuildingFactors(i) = New LoadBehavior(i, "Building " & i & ": " & Project3D.Buildings(i).Name, 2)
                    Next
                End If
            Else
                Try : LC.BuildingFactors = Nothing : Catch : End Try
            End If


            'Uniform Area Loads
            n = -1
            Try : n = LC.AreaLoads.GetUpperBound(0) : Catch : End Try
            nnew = -1
            ' A Nothing collection leaves nnew at -1, and the array is then dropped.
            Try : nnew = Project3D.UniformAreaSurcharges.Count - 1 : Catch : End Try
            If nnew >= 0 Then
                ReDim Preserve LC.AreaLoads(nnew)
                If ResetAllToAuto Then
                    For i = 0 To nnew
                        LC.AreaLoads(i) = New LoadBehavior(i, "Uniform area load " & i & ": " & Project3D.UniformAreaSurcharges(i).Name, 2)
                    Next
                ElseIf (n < nnew) Then
                    For i = n + 1 To nnew
                        LC.AreaLoads(i) = New LoadBehavior(i, "Uniform area load " & i & ": " & Project3D.UniformAreaSurcharges(i).Name, 2)
                    Next
                End If
            Else
                Try : LC.AreaLoads = Nothing : Catch : End Try
            End If

            'Point Loads
            n = -1
            Try : n = LC.PointLoads.GetUpperBound(0) : Catch : End Try
            nnew = -1
            ' Point loads and vehicles are arrays, so their upper bound is read directly; a
            ' Nothing array leaves nnew at -1.
            Try : nnew = Project3D.PointLoads.GetUpperBound(0) : Catch : End Try

            If nnew >= 0 Then
                ReDim Preserve LC.PointLoads(nnew)
                If ResetAllToAuto Then
                    For i = 0 To nnew
                        LC.PointLoads(i) = New LoadBehavior(i, "Point load " & i & ": " & Project3D.PointLoads(i).Name, 2)
                    Next
                ElseIf (n < nnew) Then
                    For i = n + 1 To nnew
                        LC.PointLoads(i) = New LoadBehavior(i, "Point load " & i & ": " & Project3D.PointLoads(i).Name, 2)
                    Next
                End If
            Else
                Try : LC.PointLoads = Nothing : Catch : End Try
            End If


            'vehicle loads
            n = -1
            Try : n = LC.VehicleFactors.GetUpperBound(0) : Catch : End Try
            nnew = -1
            Try : nnew = Project3D.Vehicles.GetUpperBound(0) : Catch : End Try
            If (nnew >= 0) Then
                ReDim Preserve LC.VehicleFactors(nnew)
                If ResetAllToAuto Then
                    For i = 0 To nnew
                        LC.VehicleFactors(i) = New LoadBehavior(i, "Vehicle " & i & ": " & Project3D.Vehicles(i).name, 2)
                    Next
                Else
                    If (n < nnew) Then
                        For i = n + 1 To nnew
                            LC.VehicleFactors(i) = New LoadBehavior(i, "Vehicle " & i & ": " & Project3D.Vehicles(i).name, 2)
                        Next
                    End If
                End If
            Else
                Try : LC.VehicleFactors = Nothing : Catch : End Try
            End If
        End Sub

        ''' <summary>
        ''' Fills grid D with one row per entry of LB. Column 0 shows the name, and column 1 shows
        ''' ItemBehaveDES(Behave + 1), so ItemBehaveDES(0) must describe Behave -1 and
        ''' ItemBehaveDES(3) Behave 2. If LB is Nothing, or a Behave falls outside the description
        ''' array, the exception is swallowed and the grid keeps what was filled so far.
        ''' </summary>
        Public Sub PopulateDataGrid(ByRef D As Windows.Forms.DataGridView, ByRef LB() As LoadBehavior,
                                    ItemBehaveDES() As String)
            Dim i, n, b As Integer
            ' Clearing first keeps rows from a previously shown array out of the grid.
            Try : D.Rows.Clear() : Catch : End Try
            Try


                n = LB.GetUpperBound(0)
                D.Rows.Add(n + 1)
                For i = 0 To n
                    D(0, i).Value = LB(i).Name
                    b = LB(i).Behave + 1
                    D(1, i).Value = ItemBehaveDES(b)
                Next
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Deep copy from L1 into L2. L2's arrays are replaced, not merged, and hold new
        ''' LoadBehavior objects, so later edits to one combination do not reach the other.
        ''' </summary>
        Public Sub CopyLoadCombination(ByRef L1 As LoadCombination, ByRef L2 As LoadCombination)
            L2.Name = L1.Name
            CopyLoadArray(L1.LineLoadFactors, L2.LineLoadFactors)
            CopyLoadArray(L1.SurchargeFactors, L2.SurchargeFactors)
            CopyLoadArray(L1.FootingFactors, L2.FootingFactors)
            CopyLoadArray(L1.BuildingFactors, L2.BuildingFactors)
            CopyLoadArray(L1.VehicleFactors, L2.VehicleFactors)
            CopyLoadArray(L1.AreaLoads, L2.AreaLoads)
            CopyLoadArray(L1.PointLoads, L2.PointLoads)
            CopyLoadArray(L1.MomentLoads, L2.MomentLoads)
        End Sub

        ''' <summary>
        ''' Replaces LB2 with a new array of new LoadBehavior objects carrying LB1's values. A
        ''' Nothing or empty LB1 makes LB2 Nothing. If an element of LB1 is Nothing, CopyTo throws
        ''' at it; n keeps its value, so LB2 keeps the partly filled array.
        ''' </summary>
        Public Sub CopyLoadArray(ByRef LB1() As LoadBehavior, ByRef LB2() As LoadBehavior)
            Dim i, n As Integer
            Try
                n = LB1.GetUpperBound(0)
                ReDim LB2(n)
                For i = 0 To n
                    ' A fresh object per slot is what keeps the copy independent of LB1, since
                    ' CopyTo only writes fields into an existing object.
                    LB2(i) = New LoadBehavior(0, "new", 0)
                    LB1(i).CopyTo(LB2(i))
                Next
            Catch
                n = -1
            End Try
            If n < 0 Then
                Try : LB2 = Nothing : Catch : End Try
            End If
        End Sub

        ''' <summary>
        ''' Produces the text block that FromString reads. The name comes on its own line, then
        ''' seven arrays in the fixed order area, building, footing, line, moment, surcharge,
        ''' vehicle, each as an upper-bound line followed by one line per entry. PointLoads is not
        ''' written, so after a text round trip it holds what the reading constructor sized.
        ''' </summary>
        Public Function ToString(ByVal DIVS As String) As String
            If Name = "" Then Name = ""
            Dim s1 As String = ""
            Dim s As String = ""
            Dim x1, x2 As String
            s1 = Name & vbNewLine

            ' This order is the file format. FromString reads the arrays in exactly the same
            ' sequence, so changing one side alone shifts every later field.
            s = LoadBehaveArrayToString(AreaLoads, DIVS) : s1 += s
            s = LoadBehaveArrayToString(BuildingFactors, DIVS) : s1 += s
            s = LoadBehaveArrayToString(FootingFactors, DIVS) : s1 += s
            s = LoadBehaveArrayToString(LineLoadFactors, DIVS) : s1 += s
            s = LoadBehaveArrayToString(MomentLoads, DIVS) : s1 += s
            s = LoadBehaveArrayToString(SurchargeFactors, DIVS) : s1 += s
            s = LoadBehaveArrayToString(VehicleFactors, DIVS) : s1 += s
            Return s1
        End Function

        ''' <summary>
        ''' Parses one block from e starting at cursor n and leaves n just past it. The name runs to
        ''' the next vbNewLine, and the cursor then skips the name plus the two characters of
        ''' vbNewLine. MyVer is handed on to LoadBehavior.FromString. Nothing here catches, so a
        ''' malformed block throws to the caller.
        ''' </summary>
        Public Sub FromString(ByRef L As LoadCombination, ByRef DIVS As String, ByRef n As Integer,
             ByRef e As String, ByRef MyVer As Double)
            Dim a As String
            Dim m1 As Integer

            m1 = e.IndexOf(vbNewLine, n)
            ' Example: with e starting "LC1" & vbNewLine and n = 0, m1 = 3, the name is "LC1", and
            ' n becomes 5, the first character of the next line.
            a = e.Substring(n, m1 - n) : L.Name = a
            n = n + a.Length + 2

            Call StringToLoadBehaveArray(L.AreaLoads, DIVS, n, e, MyVer)
            Call StringToLoadBehaveArray(L.BuildingFactors, DIVS, n, e, MyVer)
            Call StringToLoadBehaveArray(L.FootingFactors, DIVS, n, e, MyVer)
            Call StringToLoadBehaveArray(L.LineLoadFactors, DIVS, n, e, MyVer)
            Call StringToLoadBehaveArray(L.MomentLoads, DIVS, n, e, MyVer)
            Call StringToLoadBehaveArray(L.SurchargeFactors, DIVS, n, e, MyVer)
            Call StringToLoadBehaveArray(L.VehicleFactors, DIVS, n, e, MyVer)

        End Sub

        ''' <summary>
        ''' Writes the upper bound on its own line, then each entry's text line. A Nothing array
        ''' makes GetUpperBound throw before anything is added, and is written as -1. An empty array
        ''' also gives -1.
        ''' </summary>
        Public Function LoadBehaveArrayToString(ByRef LB() As LoadBehavior, ByRef DIVS As String) As String
            Dim n, i As Integer
            Dim x As String
            Dim s As String = ""
            Try
                n = LB.GetUpperBound(0) : s += CStr(n) & vbNewLine
                For i = 0 To n
                    x = LB(i).ToString(DIVS)
                    s += x
                Next
            Catch
                n = -1 : s += CStr(n) & vbNewLine
            End Try
            Return s
        End Function

        ''' <summary>
        ''' Reads an upper-bound line, then that many plus one LoadBehavior lines, advancing n past
        ''' each one. A value below zero sets LB to Nothing. The bound is converted with CType, so a
        ''' non-numeric line throws to the caller.
        ''' </summary>
        Public Sub StringToLoadBehaveArray(ByRef LB() As LoadBehavior, ByRef DIVS As String,
            ByRef n As Integer, ByRef e As String, ByRef Myver As Double)
            Dim i, m As Integer
            Dim a, f As String
            Dim ns As Integer

            ns = e.IndexOf(vbNewLine, n)
            ' Example: at a line holding "2", n moves past the digit and the line break, and three
            ' entries follow, read into LB(0) to LB(2).
            a = e.Substring(n, ns - n) : m = CType(a, Integer) : n = n + a.Length + 2

            If m >= 0 Then
                ReDim LB(m)
                For i = 0 To m
                    ' The placeholder values are overwritten at once by FromString.
                    LB(i) = New LoadBehavior(i, CStr(i), 2)
                    LB(i).FromString(LB(i), e, Myver, DIVS, n)
                Next
            Else
                Try : LB = Nothing : Catch : End Try
            End If
        End Sub

        ''' <summary>
        ''' Removes entry nDEL by copying the contents of each later combination one slot down and
        ''' then dropping the last slot; the objects stay in place and only their values move.
        ''' Removing from a one-entry array sets LC to Nothing, whatever nDEL is. Example: with
        ''' upper bound 3 and nDEL = 1, slot 2 is copied into 1, slot 3 into 2, and the array is cut
        ''' to 0..2. A Nothing LC is absorbed by the Catch.
        ''' </summary>
        Public Sub DeleteLoadCombination(ByRef LC() As LoadCombination, ByRef nDEL As Integer)

            Dim n, i, m As Integer
            Try
                n = LC.GetUpperBound(0)
                If n = 0 Then
                    LC = Nothing
                    Exit Sub
                End If

                If n = nDEL Then
                    ReDim Preserve LC(0 To n - 1)
                    Exit Sub
                End If

                For i = nDEL To n - 1
                    ' CopyLoadCombination is called on LC(i) but copies from its first argument
                    ' into its second; the instance plays no part.
                    LC(i).CopyLoadCombination(LC(i + 1), LC(i))
                Next
                ReDim Preserve LC(0 To n - 1)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Sets the Behave of one entry. Type 0 addresses LineLoadFactors and 1 addresses
        ''' SurchargeFactors, matching the Type codes built by Generate_LoadCombinationPermutations.
        ''' Other types, a Nothing array or an index out of range leave the combination unchanged.
        ''' </summary>
        Public Sub PassToBehavior(ByRef LC As LoadCombination, Type As Integer, ByRef Index As Integer, ByRef Behave As Integer)
            Try
                Select Case Type
                    Case 0 : LC.LineLoadFactors(Index).Behave = Behave
                    Case 1 : LC.SurchargeFactors(Index).Behave = Behave
                End Select
            Catch

            End Try

        End Sub

    End Class

    ''' <summary>
    ''' Makes LC2 a deep copy of LC1 built from new LoadCombination objects, each first sized by the
    ''' parameterless constructor and then overwritten by CopyLoadCombination. When LC1 is Nothing
    ''' the copy never starts: LC2 is cleared only if EraseLC2 is True and otherwise keeps its
    ''' previous content. An empty LC1 gives an empty LC2, or Nothing when EraseLC2 is True.
    ''' </summary>
    Public Sub CopyLoadCombinations(ByRef LC1() As LoadCombination, ByRef LC2() As LoadCombination, ByVal EraseLC2 As Boolean)
        Dim i, n As Integer
        Try
            n = LC1.GetUpperBound(0)
            ReDim LC2(n)
            For i = 0 To n
                LC2(i) = New LoadCombination
                LC1(i).CopyLoadCombination(LC1(i), LC2(i))
            Next
        Catch ex As Exception
            n = -1
        End Try
        If n < 0 And EraseLC2 = True Then
            Try : LC2 = Nothing : Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the combination upper bound (-1 for Nothing) on the first line, then each
    ''' combination's block from LoadCombination.ToString; StringToLoadCombinations reads it back.
    ''' </summary>
    Public Function LoadCombinationsToString(ByRef LC() As LoadCombination, ByRef DIVS As String) As String
        Dim n, i As Integer
        Dim x, s As String
        Try
            n = LC.GetUpperBound(0)
        Catch
            n = -1
        End Try
        s = CStr(n) & vbNewLine
        If n >= 0 Then
            For i = 0 To n
                x = LC(i).ToString(DIVS)
                s += x
            Next
        End If

        Return s
    End Function

    ''' <summary>
    ''' Inverse of LoadCombinationsToString. It reads the upper-bound line at cursor n, then that
    ''' many plus one combination blocks, and leaves n after the last. A negative bound sets LC to
    ''' Nothing. Each combination is built by the parameterless constructor first, so PointLoads,
    ''' which the text does not carry, keeps the entries sized from the current project.
    ''' </summary>
    Public Sub StringToLoadCombinations(ByRef LC() As LoadCombination, ByRef n As Integer,
        ByRef e As String, ByRef DIVS As String, ByRef MyVer As Double)
        Dim i, m As Integer
        Dim a, f As String
        Dim ns As Integer

        ns = e.IndexOf(vbNewLine, n)
        a = e.Substring(n, ns - n) : m = CType(a, Integer) : n = n + a.Length + 2

        If m >= 0 Then
            ReDim LC(m)
            For i = 0 To m
                LC(i) = New LoadCombination
                LC(i).FromString(LC(i), DIVS, n, e, MyVer)
            Next
        Else
            Try : LC = Nothing : Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Replaces LC with the favorable/unfavorable assignments of the surcharges and line loads of
    ''' the widest design section. Surcharges come first in the load list and line loads after them,
    ''' and the list is cut to LoadLimitNo1 loads. With k loads, LC ends with 2^k + 1 combinations:
    ''' LC0 stays all automatic, and LC1 to LC(2^k) each hold one pattern, named for example "LC2:
    ''' (U, F)".
    ''' </summary>
    Public Sub Generate_LoadCombinationPermutations(ByRef DS() As DesignSection, ByRef iDES As Integer,
        ByRef LC() As LoadCombination, ByRef LoadLimitNo1 As Integer, ByRef ShowMsgB As Boolean)

        Dim iseg, i, m, n, nl, ns As Integer
        Dim nln, nsn As Integer
        Dim sn As String
        Dim Type() As Integer
        Dim iLoad() As Integer
        Dim nLF As Integer
        Dim ListfromBinary As Boolean

        'first determine number of L/S
        n = DS.GetUpperBound(0)
        nl = -1 : ns = -1
        For iseg = 0 To n
            nln = DS(iseg).LineLoads.Count - 1 : nl = Math.Max(nln, nl)
            ' A section without a surcharge list counts as -1.
            Try : nsn = DS(iseg).Surcharges.Count - 1 : Catch ex As Exception : nsn = -1 : End Try
            ns = Math.Max(nsn, ns)
        Next

        ' nLF is the upper bound of the combined load list; ListfromBinary records whether any
        ' load exists at all.
        nLF = -1 : ListfromBinary = False
        i = 0

        If ns >= 0 Then
            ' Surcharges take positions 0 to ns, with Type 1 and their own index.
            nLF += ns + 1 : ListfromBinary = True : ReDim Type(nLF) : ReDim iLoad(nLF)
            For iseg = i To nLF
                Type(iseg) = 1 : iLoad(iseg) = iseg
            Next
            i = nLF + 1
        End If

        If nl >= 0 Then
            ' Line loads follow. Example: ns = 1 and nl = 2 give nLF = 4, with positions 0-1
            ' holding surcharges 0-1 and positions 2-4 holding line loads 0-2, each iLoad set back
            ' to the index within its kind.
            nLF += nl + 1 : ListfromBinary = True
            ReDim Preserve Type(nLF) : ReDim Preserve iLoad(nLF)
            For iseg = i To nLF
                Type(iseg) = 0 : iLoad(iseg) = iseg - i 'reset number to index within type
            Next
        End If

        'limit to number of load factors
        nLF = Math.Min(nLF, LoadLimitNo1 - 1)
        ' Never below 0. A limit of 0 or less still permutes the first load, and with no loads the
        ' arrays keep one slot.
        nLF = Math.Max(nLF, 0)
        ReDim Preserve Type(nLF) : ReDim Preserve iLoad(nLF)

        If ListfromBinary = True Then
            ' There are 2^(nLF + 1) patterns, and index 0 comes on top. The count doubles per
            ' load: 3 loads give n = 8 and LC 0..8, so the cap is what keeps this bounded.
            n = CInt(Math.Pow(2, nLF + 1))
        Else
            n = 0
        End If
        ReDim Preserve LC(n)

        ' Every slot is replaced by a fresh combination reset to automatic against section 0 and
        ' sized to at least nl line loads and ns surcharges, so no earlier combination survives.
        For iseg = 0 To n : LC(iseg) = New LoadCombination(0, "LC" & CStr(iseg), nl, ns, True) : Next

        If (ListfromBinary = True) AndAlso (n > 0) Then
            Dim j, isum, k, k1, nC, nR, nstart, nstep, ij As Integer
            Dim iBooleanOld(,) As Integer
            Dim ErrMsg As String
            ' k is the last column: there is one column per pattern, 2^(nLF + 1) in all.
            k = n - 1 : isum = 0
            ReDim iBooleanOld(0 To nLF, 0 To k)

            Try
                ' Row iseg holds bit m = nLF - iseg of the column number. Runs of nC = 2^m ones
                ' start at column nC and repeat every 2^(m + 1) columns, so the last row is the
                ' lowest bit. Example with nLF = 1: row 1 is 1 in columns 1 and 3, and row 0 in
                ' columns 2 and 3.
                For iseg = nLF To 0 Step -1
                    m = nLF - iseg
                    nC = CInt(Math.Pow(2, m))
                    nstart = nC : nstep = CInt(Math.Pow(2, m + 1))
                    For j = nstart To k - (nC - 1) Step nstep
                        For ij = j To j + (nC - 1)
                            Try
                                iBooleanOld(iseg, ij) = 1
                            Catch ex As Exception
                            End Try
                        Next
                    Next
                Next
            Catch ex As Exception
                ErrMsg = ErrMsg
                Exit Sub
            End Try

            ' Column j becomes combination j + 1, leaving LC0 untouched; isum ends equal to n, the
            ' count shown in the message.
            isum = 0
            For j = 0 To k
                isum += 1
                ErrMsg = "LC" & CStr(isum) & ": ("
                For iseg = 0 To nLF
                    ' A 1 is reported as F and passed as Behave 1 (favorable); a 0 as U and Behave
                    ' 0 (unfavorable). Example with one surcharge and one line load: LC1 (U, U),
                    ' LC2 (U, F), LC3 (F, U), LC4 (F, F), where the first letter is the surcharge.
                    If iBooleanOld(iseg, j) = 1 Then
                        ErrMsg += "F"
                    Else
                        ErrMsg += "U"
                    End If
                    If iseg < nLF Then
                        ErrMsg += ", "
                    Else
                        ErrMsg += ")"
                    End If
                    ' Type and iLoad route the value to the right array and index; PassToBehavior
                    ' skips, without notice, an index the combination lacks.
                    Call LC(isum).PassToBehavior(LC(isum), Type(iseg), iLoad(iseg), iBooleanOld(iseg, j))
                Next
                ' The pattern text built in ErrMsg replaces the "LC" & index name given at
                ' creation.
                LC(isum).Name = ErrMsg
            Next
            If ShowMsgB = True Then
                ErrMsg = CStr(isum) & " load combination permutations generated." : MsgBox(ErrMsg, vbOKOnly, "Note: Operation successful")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends one combination named "LC " plus its new index, reset to automatic against section
    ''' DS_Index and sized for the largest line-load and surcharge counts over all sections. A
    ''' Nothing LC becomes a one-entry array.
    ''' </summary>
    Public Sub Generate_NewLoadCombination(ByRef DS() As DesignSection, DS_Index As Integer, ByRef LC() As LoadCombination, ByRef P3 As Project3D_Deep)
        Dim iseg, n1, ns, nLC As Integer

        n1 = -1 : ns = -1
        For iseg = 0 To DS.GetUpperBound(0)
            n1 = Math.Max(DS(iseg).LineLoads.Count - 1, n1)
            ' Sections without a surcharge list are skipped by the guard.
            Try : ns = Math.Max(DS(iseg).Surcharges.Count - 1, ns) : Catch ex As Exception : End Try
        Next

        nLC = 0
        ' nLC becomes the index of the new slot: the old upper bound plus one, or 0 when LC starts
        ' as Nothing.
        Try : nLC = LC.GetUpperBound(0) : Catch ex As Exception : nLC = -1 : End Try
        nLC += 1

        ReDim Preserve LC(nLC)
        Try : LC(nLC) = New LoadCombination(DS_Index, "LC " & CStr(nLC), n1, ns, True) : Catch ex As Exception : End Try
    End Sub

    ''' <summary>
    ''' Creates one new design section for each pair of a combination and a section in the group
    ''' formed by nDES and the sections linked to it; each new section is linked to nDES and uses
    ''' that combination. Returns True only after all are created. Example: 3 combinations and 2
    ''' linked sections give 3 × 3 = 9 new sections. With no combinations, a linked nDES or a
    ''' refusal at the prompt, it returns False.
    ''' </summary>
    Public Function LoadCombinations_GenerateAllDS(ByRef DS() As DesignSection, ByRef nDES As Integer,
        ByRef MyLC() As LoadCombination, ByRef P3 As Project3D_Deep) As Boolean
        Dim i, j, isNl, nL, nlinks, n As Integer
        Dim iLink() As Integer
        Dim MyString As String

        LoadCombinations_GenerateAllDS = False
        ' GetUpperBound throws on a Nothing array, which is how a missing combination list is
        ' detected here.
        Try : nL = MyLC.GetUpperBound(0) : Catch
            MyString = "No load combinations are defined." & vbNewLine & "Operation not completed."
            MsgBox(MyString, MsgBoxStyle.OkOnly, "Warning: Operation not completed.")
            Exit Function
        End Try

        Try
            If DS(nDES).LinkToDesignSection = True Then
                MyString = "Section is linked to design section " & CStr(DS(nDES).LinkIndex) & ":" & DS(DS(nDES).LinkIndex).Name & vbNewLine
                MyString += "Please select a non-linked section to perform this operation."
                MsgBox(MyString, MsgBoxStyle.OkOnly, "Warning: Cannot Perform Operation")
                ' Throwing jumps to the empty Catch and leaves the False set above as the result;
                ' the prompt refusal below uses the same exit.
                Throw New Exception
            End If

            'establish a list of existing linked design sections
            nlinks = 0 : ReDim Preserve iLink(nlinks) : iLink(nlinks) = nDES

            For isNl = 0 To P3.DesignSections.GetUpperBound(0)
                If isNl <> nDES Then
                    ' Only sections linked directly to nDES join the group; a section linked to
                    ' one of those is not followed.
                    If (DS(isNl).LinkToDesignSection = True) And (DS(isNl).LinkIndex = nDES) Then
                        nlinks += 1 : ReDim Preserve iLink(nlinks) : iLink(nlinks) = isNl
                    End If
                End If
            Next

            'ask user before proceed
            n = (nL + 1) * (nlinks + 1)
            MyString = "This action will generate " & CStr(n) & " new design sections" & vbNewLine
            MyString += "based on design section " & CStr(nDES) & " and all linked design sections." & vbNewLine

            If nlinks > 0 Then
                For isNl = 1 To nlinks
                    MyString += "Linked DS: " & CStr(iLink(isNl)) & ", name: " & P3.DesignSections(iLink(isNl)).Name & vbNewLine
                Next
            End If

            MyString += "Calculations might be very time consuming."
            MyString += "Do you want to proceed?"
            ' Any answer other than Yes, Cancel included, aborts before anything is added.
            If MsgBox(MyString, MsgBoxStyle.YesNoCancel, "Warning: Multiple Design Sections") <> vbYes Then Throw New Exception

            For i = 0 To nL : For j = 0 To nlinks
                    ' ADD_DesignSection appends a section based on iLink(j). The new one is taken
                    ' to be the last of P3.DesignSections but is configured through DS, so DS must
                    ' refer to that same array.
                    ADD_DesignSection(P3.DesignSections, iLink(j), False)
                    n = P3.DesignSections.GetUpperBound(0)
                    ' Every copy is linked to nDES, including the copies of the other linked
                    ' sections.
                    DS(n).LinkToDesignSection = True : DS(n).LinkIndex = nDES
                    DS(n).Name = "LC" & CStr(i) & ", " & P3.DesignSections(iLink(j)).Name
                    ' The LoadFactor_* functions pick LoadCombinations(i) through this field.
                    DS(n).LoadCombinationIndex = i
                    DS(n).UseLoadCombination = True
                Next : Next

            LoadCombinations_GenerateAllDS = True
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Keeps each section's combination choice valid after the list changes. An index pointing past
    ''' the last combination is lowered to it, and when no combinations exist every section stops
    ''' using them, with index -1. Indices below zero are left as they are, which the LoadFactor_*
    ''' functions treat as no combination.
    ''' </summary>
    Public Function LoadCombinations_ExamineDS(ByRef DS() As DesignSection, ByRef MyLC() As LoadCombination)
        Dim i, nL1 As Integer

        nL1 = -1
        Try : nL1 = MyLC.GetUpperBound(0) : Catch : End Try

        Try
            For i = 0 To DS.GetUpperBound(0)
                If nL1 >= 0 Then
                    DS(i).LoadCombinationIndex = Math.Min(nL1, DS(i).LoadCombinationIndex)
                Else
                    DS(i).UseLoadCombination = False : DS(i).LoadCombinationIndex = -1
                End If
            Next
        Catch
        End Try


    End Function

    ''' <summary>
    ''' Returns the factor for line load MyIndex in stage MyN1 and appends its reasoning to
    ''' EchoString. The base unfavorable and favorable factors come from the soil code case when the
    ''' stage uses codes; otherwise both are 1. A combination entry with Behave -1, 0 or 1 fixes the
    ''' factor directly, while Behave 2, any other value or a missing combination falls through to
    ''' the automatic rule based on push direction or wall side. The factor is then optionally
    ''' divided by StandardFactor.
    ''' </summary>
    Public Function LoadFactor_LineLoad(ByRef MyN1 As Integer, ByRef MyL As MOD_LineLoads.LineLoad, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double, ByRef MySpaceS As String) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC, nSurf As Integer
        Dim xWall, LFbase As Double
        Dim LoadDes As String
        ' n is the stage to read load data at, capped at the upper bound of IsActive. Example:
        ' MyN1 = 5 with IsActive bounded at 3 reads index 3.
        Dim n As Integer = Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))

        LoadDes = MOD_LoadTypes.LoadType.QuickDescription(MyL.Type)
        s += vbNewLine
        s += MySpaceS & "* Stage: " & CStr(MyN1) & ", examine Line load " & CStr(MyIndex) & " at Elev. " & CStr(Math.Round(MyL.Z(n), 3)) & ", Px = " & CStr(Math.Round(MyL.Px(n), 3)) & ", Pz= " & CStr(Math.Round(MyL.Pz(n), 3)) & vbNewLine

        If MyST.SoilCode_Use Then
            ' SetSoilCaseLoadFactors fills LFunfav and LFfav from the load's type and the chosen
            ' soil case; both branches call it the same way.
            MOD_SoilCodes.SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), LFunfav, LFfav, False, False)
        ElseIf MyST.UseMultipleCodes Then
            MOD_SoilCodes.SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), LFunfav, LFfav, False, False)
        Else
            LFunfav = 1
        End If
        ' The unfavorable factor is the starting value, so any automatic case that sets nothing
        ' returns it.
        LF = LFunfav

        ' The combination applies only when the section opts in and has a non-negative index;
        ' otherwise the automatic rule decides alone.
        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                ' An index past the list falls back to the automatic rule, with a note in the
                ' echo.
                If iLC > nLC Then
                    s += MySpaceS & "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                    s += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
                Else
                    ' MyIndex must exist in the combination's LineLoadFactors; a missing array or
                    ' index throws into the Catch below, which also falls back to the automatic
                    ' rule.
                    Select Case LoadCombinations(iLC).LineLoadFactors(MyIndex).Behave
                        Case -1
                            LF = 0
                            s += MySpaceS & "*Load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            ' Jumping to the label skips the automatic rule, so the combination's
                            ' choice is kept.
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            s += MySpaceS & "* Load is treated as unfavorable" & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            s += MySpaceS & "* Load is treated as favorable " & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        ' Case 2, like any value not listed, continues to the automatic rule.
                        Case 2
                            s += MySpaceS & "* Load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                    End Select
                End If
            Catch ex As Exception
                s += MySpaceS & "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                s += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If

        If MyL.IsOnWall Then s += MySpaceS & "* load is on wall" & vbNewLine

        ' Loads on the wall, or with no vertical part at stage n, are judged by the sign of Px;
        ' the others by which side of the wall they stand on. A DR_Side of 0 or less is reported
        ' as excavation on the right.
        If MyL.IsOnWall Or (MyL.Pz(n) = 0) Then
            If DR_Side <= 0 Then
                ' With excavation on the right, a Px of 0 or more, pushing to the right, is
                ' unfavorable, and a negative Px is favorable.
                If MyL.Px(n) >= 0 Then
                    LF = LFunfav
                    s += MySpaceS & "* Auto Procedure: Excavation on the right, load is pushing to the right. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                ElseIf MyL.Px(n) < 0 Then
                    LF = LFfav
                    s += MySpaceS & "* Auto Procedure: Excavation on the right, load is pushing to the left. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                End If
            Else
                ' Mirror case for excavation on the left. Px = 0 matches neither test here, so LF
                ' keeps its starting LFunfav.
                If MyL.Px(n) > 0 Then
                    LF = LFfav
                    s += MySpaceS & "* Auto Procedure: Excavation on the left, load is pushing to the left. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                ElseIf MyL.Px(n) < 0 Then
                    LF = LFunfav
                    s += MySpaceS & "* Auto Procedure: Excavation on the left, load is pushing to the right. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                End If
            End If
        Else
            ' xWall is the X of the last point of the stage's SurfaceL; a load with X at or left
            ' of it counts as on the left side. Example: xWall = 0 and X = -2 put the load on the
            ' left.
            nSurf = MyST.SurfaceL.GetUpperBound(0)
            xWall = MyST.SurfaceL(nSurf).X
            ' With excavation on the right, loads on the left are unfavorable and loads on the
            ' right favorable; the branch for excavation on the left mirrors this.
            If DR_Side <= 0 Then
                If MyL.X <= xWall Then
                    LF = LFunfav
                    s += MySpaceS & "* Auto Procedure: Excavation on the right, load is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                Else
                    LF = LFfav
                    s += MySpaceS & "* Auto Procedure: Excavation on the right, load is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                End If
            ElseIf MyL.X <= xWall Then
                LF = LFfav
                s += MySpaceS & "* Auto Procedure: Excavation on the left, load is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            Else
                LF = LFunfav
                s += MySpaceS & "* Auto Procedure: Excavation on the left, load is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
        End If

' Reached both from the combination cases and after the automatic rule. Example: LF = 1.5 and
' StandardFactor = 1.35 give 1.111. This is floating-point division, so a StandardFactor of 0
' gives an infinite factor, or NaN when LF is 0.
ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF /= StandardFactor
            s += MySpaceS & "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
        End If
        s += MySpaceS & "***** END determination of load factors for line load " & CStr(MyIndex) & vbNewLine & vbNewLine
        ' s is built locally and appended once, so EchoString only grows.
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Same decision path as LoadFactor_LineLoad, for strip surcharge MyIndex, with two reporting
    ''' differences. Text goes to EchoString only when OptionIgnoreParatieCommentsB is False, and
    ''' with OptRecordXML each decision is also added to MyXML. The automatic rule uses the summed
    ''' horizontal intensity at both ends for surcharges on the wall, and the first point's x for
    ''' the others.
    ''' </summary>
    Public Function LoadFactor_StripSurcharge(ByRef MyN1 As Integer, ByRef MyL As MOD_StripSurcharges.Surcharge, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC, nSurf As Integer
        Dim xWall, QxTotal, LFbase As Double
        Dim LoadDes As String
        ' n is the stage index capped at the last entry of Q.
        Dim n As Integer = Math.Min(MyN1, MyL.Q.Count - 1)

        LoadDes = MOD_LoadTypes.LoadType.LoadType_Describe(MyL.Type)
        If Not OptionIgnoreParatieCommentsB Then
            s += MySpaceS & "* Stage: " & CStr(MyN1) & ", examine surcharge load " & CStr(MyIndex) & " 1st point at Elev. " & CStr(Math.Round(MyL.z(0, n), 3)) & ", x= " & CStr(Math.Round(MyL.x(0), 3)) & ", qx = " & CStr(Math.Round(MyL.Qx(0, n), 3)) & ", qz= " & CStr(Math.Round(MyL.Qz(0, n), 3)) & vbNewLine
            s += MySpaceS & "*                                   2nd point at Elev. " & CStr(Math.Round(MyL.z(1, n), 3)) & ", x= " & CStr(Math.Round(MyL.x(1), 3)) & ", qx = " & CStr(Math.Round(MyL.Qx(1, n), 3)) & ", qz= " & CStr(Math.Round(MyL.Qz(1, n), 3)) & vbNewLine
        End If
        If OptRecordXML Then
            MyXML.Add_SimpleText("Strip surcharge " & MyL.Name & " is a " & LoadDes)
        End If

        If MyST.SoilCode_Use Then
            MOD_SoilCodes.SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), LFunfav, LFfav, False, False)
        ElseIf MyST.UseMultipleCodes Then
            MOD_SoilCodes.SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), LFunfav, LFfav, False, False)
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                        s += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
                    End If
                Else
                    ' Reads SurchargeFactors, the same array
                    ' LoadFactor_StripSurchargeVerticalDirection reads, so one Behave governs both
                    ' directions of a surcharge.
                    Select Case LoadCombinations(iLC).SurchargeFactors(MyIndex).Behave
                        Case -1
                            LF = 0
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "*Load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            End If
                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Load is ignored in load combination " & CStr(iLC) & ", LF", MyIndex, "0", " ")
                            End If
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "* Load is treated as unfavorable" & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            End If
                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Load is treated as unfavorable in load combination " & CStr(iLC) & ", LF", MyIndex, CStr(Math.Round(LF, 3)), " (" & LoadDes & ")")
                            End If
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "* Load is treated as favorable " & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            End If
                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Load is treated as favorable in load combination " & CStr(iLC) & ", LF", MyIndex, CStr(Math.Round(LF, 3)), " (" & LoadDes & ")")
                            End If
                            GoTo ApplyStandardFactor
                        Case 2
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "* Load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                            End If
                    End Select
                End If
            Catch ex As Exception
                If Not OptionIgnoreParatieCommentsB Then
                    s += MySpaceS & "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                    s += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
                End If
            End Try
        End If

        If MyL.IsOnWall Then
            ' QxTotal adds the horizontal intensities at the two end points for stage n. Example:
            ' 5 and -2 give 3, a push to the right.
            QxTotal = MyL.Qx(0, n) + MyL.Qx(1, n)
            If DR_Side <= 0 Then
                ' With excavation on the right, a total of 0 or more counts as unfavorable.
                If QxTotal >= 0 Then
                    LF = LFunfav
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Auto Procedure: Excavation on the right, load is pushing to the right. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Excavation on the right, load is pushing to the right, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as unfavorable " & LoadDes & ")")
                    End If
                Else
                    LF = LFfav
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Auto Procedure: Excavation on the right, load is pushing to the left. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Excavation on the right, load is pushing to the left, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as favorable " & LoadDes & ")")
                    End If
                End If
            ElseIf QxTotal > 0 Then
                LF = LFfav
                If Not OptionIgnoreParatieCommentsB Then
                    s += MySpaceS & "* Auto Procedure: Excavation on the left, load is pushing to the left. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                End If
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Excavation on the left, load is pushing to the left, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as favorable " & LoadDes & ")")
                End If
            Else
                LF = LFunfav
                If Not OptionIgnoreParatieCommentsB Then
                    s += MySpaceS & "* Auto Procedure: Excavation on the left, load is pushing to the right. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                End If
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Excavation on the left, load is pushing to the right, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as unfavorable " & LoadDes & ")")
                End If
            End If
        Else
            ' Position is judged from x(0), the first point, against the X of the last SurfaceL
            ' point; a strip spanning that X is classed by its first end only.
            nSurf = MyST.SurfaceL.GetUpperBound(0)
            xWall = MyST.SurfaceL(nSurf).X
            If DR_Side <= 0 Then
                If MyL.x(0) <= xWall Then
                    LF = LFunfav
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Auto Procedure: Excavation on the right, load is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Excavation on the right, load is on left side, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as unfavorable " & LoadDes & ")")
                    End If
                Else
                    LF = LFfav
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Auto Procedure: Excavation on the right, load is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Excavation on the right, load is on right side, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as favorable " & LoadDes & ")")
                    End If
                End If
            Else
                If MyL.x(0) <= xWall Then
                    LF = LFfav
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Auto Procedure: Excavation on the left, load is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Excavation on the left, load is on left side, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as favorable " & LoadDes & ")")
                    End If
                Else
                    LF = LFunfav
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Auto Procedure: Excavation on the left, load is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Excavation on the left, load is pushing to the right, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as unfavorable " & LoadDes & ")")
                    End If
                End If
            End If
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF = LFbase / StandardFactor
            If Not OptionIgnoreParatieCommentsB Then
                s += MySpaceS & "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
            End If
            If OptRecordXML Then
                ' Records the standardized factor together with its base value and StandardFactor
                ' in the XML report.
                MyXML.Add_TwoParameterFractionExtended("LF", "standardized", "LF", MyIndex, "", "LF", "standard", "", CStr(Math.Round(LF, 3)), " (due to design approach or load combination)", Math.Round(LFbase, 3), 1, 1, Math.Round(StandardFactor, 3))
            End If
        End If
        If Not OptionIgnoreParatieCommentsB Then
            s += MySpaceS & "***** END determination of load factors for strip surcharge load " & CStr(MyIndex) & vbNewLine & vbNewLine
        End If
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Vertical counterpart of LoadFactor_StripSurcharge. The combination step is the same, but the
    ''' automatic rule compares the summed vertical intensity with the direction the caller declares
    ''' unfavorable. Positive Qz is reported as pushing down.
    ''' </summary>
    Public Function LoadFactor_StripSurchargeVerticalDirection(ByRef MyN1 As Integer, ByRef MyL As MOD_StripSurcharges.Surcharge, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef UnfavorableDown As Boolean, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC As Integer
        Dim QzTotal, LFbase As Double
        Dim LoadDes As String
        Dim n As Integer = Math.Min(MyN1, MyL.Q.Count - 1)

        LoadDes = MOD_LoadTypes.LoadType.LoadType_Describe(MyL.Type)
        If Not OptionIgnoreParatieCommentsB Then
            s += MySpaceS & "* Stage: " & CStr(MyN1) & ", examine surcharge load " & CStr(MyIndex) & " 1st point at Elev. " & CStr(Math.Round(MyL.z(0, n), 3)) & ", x= " & CStr(Math.Round(MyL.x(0), 3)) & ", qx = " & CStr(Math.Round(MyL.Qx(0, n), 3)) & ", qz= " & CStr(Math.Round(MyL.Qz(0, n), 3)) & vbNewLine
            s += MySpaceS & "*                                   2nd point at Elev. " & CStr(Math.Round(MyL.z(1, n), 3)) & ", x= " & CStr(Math.Round(MyL.x(1), 3)) & ", qx = " & CStr(Math.Round(MyL.Qx(1, n), 3)) & ", qz= " & CStr(Math.Round(MyL.Qz(1, n), 3)) & vbNewLine
        End If
        If OptRecordXML Then
            MyXML.Add_SimpleText("Strip surcharge " & MyL.Name & " is a " & LoadDes)
        End If

        If MyST.SoilCode_Use Then
            MOD_SoilCodes.SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), LFunfav, LFfav, False, False)
        ElseIf MyST.UseMultipleCodes Then
            MOD_SoilCodes.SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), LFunfav, LFfav, False, False)
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    If Not OptionIgnoreParatieCommentsB Then
                        s += MySpaceS & "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                        s += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
                    End If
                Else
                    Select Case LoadCombinations(iLC).SurchargeFactors(MyIndex).Behave
                        Case -1
                            LF = 0
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "*Load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            End If
                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Load is ignored in load combination " & CStr(iLC) & ", LF", MyIndex, "0", " ")
                            End If
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "* Load is treated as unfavorable" & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            End If
                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Load is treated as unfavorable in load combination " & CStr(iLC) & ", LF", MyIndex, CStr(Math.Round(LF, 3)), " (" & LoadDes & ")")
                            End If
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "* Load is treated as favorable " & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            End If
                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Load is treated as favorable in load combination " & CStr(iLC) & ", LF", MyIndex, CStr(Math.Round(LF, 3)), " (" & LoadDes & ")")
                            End If
                            GoTo ApplyStandardFactor
                        Case 2
                            If Not OptionIgnoreParatieCommentsB Then
                                s += MySpaceS & "* Load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                            End If
                    End Select
                End If
            Catch ex As Exception
                If Not OptionIgnoreParatieCommentsB Then
                    s += MySpaceS & "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                    s += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
                End If
            End Try
        End If

        ' Example: end values 10 and -4 give 6, counted as pushing down.
        QzTotal = MyL.Qz(0, n) + MyL.Qz(1, n)
        ' When down is unfavorable, a total of 0 or more is unfavorable. When up is unfavorable,
        ' only a positive total is favorable. A zero total is therefore unfavorable either way.
        If UnfavorableDown Then
            If QzTotal >= 0 Then
                LF = LFunfav
                If Not OptionIgnoreParatieCommentsB Then
                    s += MySpaceS & "* Auto Procedure: Unfavorable dir downwards, load is pushing down. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                End If
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Unfavorable dir downwards, load is pushing down, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as unfavorable " & LoadDes & ")")
                End If
            Else
                LF = LFfav
                If Not OptionIgnoreParatieCommentsB Then
                    s += MySpaceS & "* Auto Procedure: Unfavorable dir downwards, load is pushing upwards. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
                End If
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Unfavorable dir downwards, load is pushing upwards, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as favorable " & LoadDes & ")")
                End If
            End If
        ElseIf QzTotal > 0 Then
            LF = LFfav
            If Not OptionIgnoreParatieCommentsB Then
                s += MySpaceS & "* Auto Procedure: Unfavorable dir upwards, load is pushing upwards. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Unfavorable dir upwards, load is pushing upwards, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as favorable " & LoadDes & ")")
            End If
        Else
            LF = LFunfav
            If Not OptionIgnoreParatieCommentsB Then
                s += MySpaceS & "* Auto Procedure: Unfavorable dir upwards, load is pushing down. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Unfavorable dir upwards, load is pushing down, LF", MyIndex, CStr(Math.Round(LF, 3)), " (treated as unfavorable " & LoadDes & ")")
            End If
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF = LFbase / StandardFactor
            If Not OptionIgnoreParatieCommentsB Then
                s += MySpaceS & "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
            End If
            If OptRecordXML Then
                MyXML.Add_TwoParameterFractionExtended("LF", "standardized", "LF", MyIndex, "", "LF", "standard", "", CStr(Math.Round(LF, 3)), " (due to design approach or load combination)", Math.Round(LFbase, 3), 1, 1, Math.Round(StandardFactor, 3))
            End If
        End If
        If Not OptionIgnoreParatieCommentsB Then
            s += MySpaceS & "***** END determination of load factors for strip surcharge load " & CStr(MyIndex) & vbNewLine & vbNewLine
        End If
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Factor for footing MyIndex, always treated as a permanent load: when codes are used, the
    ''' base factors are the soil case's F_LP and F_LPfavor. The combination step reads
    ''' FootingFactors, and the automatic rule compares the footing's x with the X of the last
    ''' SurfaceL point, as for the other loads off the wall. These echo lines take no indent
    ''' argument.
    ''' </summary>
    Public Function LoadFactor_Footing(ByRef MyN1 As Integer, ByRef MyL As MOD_Footings.Footing, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC, nSurf As Integer
        Dim xWall, LFbase As Double
        Dim LoadDes As String
        Dim n As Integer = Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))

        s += vbNewLine
        ' n only selects which stage's P is shown in the echo.
        s += "* Stage: " & CStr(MyN1) & ", examine footing " & CStr(MyIndex) & ", name:" & MyL.Name & " at Elev. " & CStr(Math.Round(MyL.z, 3)) & ", x = " & CStr(Math.Round(MyL.x, 3)) & ", y = " & CStr(Math.Round(MyL.y, 3)) & ", P= " & CStr(Math.Round(MyL.P(n), 3)) & vbNewLine
        LoadDes = " permanent load"

        If MyST.SoilCode_Use Then
            LFunfav = tempUserCode.S(SoilCase1).F_LP
            LFfav = tempUserCode.S(SoilCase1).F_LPfavor
        ElseIf MyST.UseMultipleCodes Then
            LFunfav = tempUserCode.S(SoilCase1).F_LP
            LFfav = tempUserCode.S(SoilCase1).F_LPfavor
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                    s += "* Normal load factors used, with automatic selection." & vbNewLine
                Else
                    Select Case LoadCombinations(iLC).FootingFactors(MyIndex).Behave
                        Case -1
                            LF = 0
                            s += "*Footing load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            s += "* Footing load is treated as unfavorable in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            s += "* Footing load is treated as favorable  in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 2
                            s += "* Footing load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                    End Select
                End If
            Catch ex As Exception
                s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                s += "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If

        nSurf = MyST.SurfaceL.GetUpperBound(0)
        xWall = MyST.SurfaceL(nSurf).X
        ' With excavation on the right, a footing at or left of the wall is unfavorable and one to
        ' the right is favorable; the other branch mirrors this.
        If DR_Side <= 0 Then
            If MyL.x <= xWall Then
                LF = LFunfav
                s += "* Auto Procedure: Excavation on the right, footing is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            Else
                LF = LFfav
                s += "* Auto Procedure: Excavation on the right, footing is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
        ElseIf MyL.x <= xWall Then
            LF = LFfav
            s += "* Auto Procedure: Excavation on the left, footing is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        Else
            LF = LFunfav
            s += "* Auto Procedure: Excavation on the left, footing is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF /= StandardFactor
            s += "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
        End If
        s += "***** END determination of load factors for line load " & CStr(MyIndex) & vbNewLine & vbNewLine
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Overload that takes the footing centre from FootingCenterX instead of MyL.x for the side
    ''' test; the rest matches the first overload.
    ''' </summary>
    Public Function LoadFactor_Footing(ByRef MyN1 As Integer, ByRef MyL As MOD_Footings.Footing, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double, ByVal FootingCenterX As Double) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC, nSurf As Integer
        Dim xWall, LFbase As Double
        Dim LoadDes As String
        Dim n As Integer = Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))

        s += vbNewLine
        s += "* Stage: " & CStr(MyN1) & ", examine footing " & CStr(MyIndex) & ", name:" & MyL.Name & " at Elev. " & CStr(Math.Round(MyL.z, 3)) & ", x = " & CStr(Math.Round(MyL.x, 3)) & ", y = " & CStr(Math.Round(MyL.y, 3)) & ", P= " & CStr(Math.Round(MyL.P(n), 3)) & vbNewLine
        LoadDes = " permanent load"

        If MyST.SoilCode_Use Then
            LFunfav = tempUserCode.S(SoilCase1).F_LP
            LFfav = tempUserCode.S(SoilCase1).F_LPfavor
        ElseIf MyST.UseMultipleCodes Then
            LFunfav = tempUserCode.S(SoilCase1).F_LP
            LFfav = tempUserCode.S(SoilCase1).F_LPfavor
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                    s += "* Normal load factors used, with automatic selection." & vbNewLine
                Else
                    Select Case LoadCombinations(iLC).FootingFactors(MyIndex).Behave
                        Case -1
                            LF = 0
                            s += "*Footing load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            s += "* Footing load is treated as unfavorable in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            s += "* Footing load is treated as favorable  in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 2
                            s += "* Footing load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                    End Select
                End If
            Catch ex As Exception
                s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                s += "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If

        nSurf = MyST.SurfaceL.GetUpperBound(0)
        xWall = MyST.SurfaceL(nSurf).X
        If DR_Side <= 0 Then
            ' Example: with excavation on the right, xWall = 0 and FootingCenterX = 1.5 put the
            ' footing on the right, so it gets LFfav.
            If FootingCenterX <= xWall Then
                LF = LFunfav
                s += "* Auto Procedure: Excavation on the right, footing is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            Else
                LF = LFfav
                s += "* Auto Procedure: Excavation on the right, footing is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
        ElseIf FootingCenterX <= xWall Then
            LF = LFfav
            s += "* Auto Procedure: Excavation on the left, footing is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        Else
            LF = LFunfav
            s += "* Auto Procedure: Excavation on the left, footing is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF /= StandardFactor
            s += "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
        End If
        s += "***** END determination of load factors for line load " & CStr(MyIndex) & vbNewLine & vbNewLine
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Factor for building MyIndex as a permanent load, handled like footings except that the wall
    ''' position comes from MyW.x() rather than the stage surface, and the building is placed by X0.
    ''' </summary>
    Public Function LoadFactor_Building(ByRef MyN1 As Integer, ByRef MyL As MOD_Buildings.Building, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double, ByRef MyW As MOD_WallResults.WallResults) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim n As Integer = Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))
        s += vbNewLine
        s += "* Stage: " & CStr(MyN1) & ", Examine building" & CStr(MyIndex) & ", name:" & MyL.Name & vbNewLine
        Dim nLC As Integer
        Dim xWall, LFbase As Double
        Dim LoadDes As String = " permanent load"

        If MyST.SoilCode_Use Then
            LFunfav = tempUserCode.S(SoilCase1).F_LP
            LFfav = tempUserCode.S(SoilCase1).F_LPfavor
        ElseIf MyST.UseMultipleCodes Then
            LFunfav = tempUserCode.S(SoilCase1).F_LP
            LFfav = tempUserCode.S(SoilCase1).F_LPfavor
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                    s += "* Normal load factors used, with automatic selection." & vbNewLine
                Else
                    Select Case LoadCombinations(iLC).BuildingFactors(MyIndex).Behave
                        Case -1
                            LF = 0
                            s += "*Building load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            s += "* Building load is treated as unfavorable in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            s += "* Building load is treated as favorable  in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 2
                            s += "* Building load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                    End Select
                End If
            Catch ex As Exception
                s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                s += "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If

        ' xWall comes from the wall results, so MyW must describe the wall under analysis when
        ' this runs.
        xWall = MyW.x()
        If DR_Side <= 0 Then
            If MyL.X0 <= xWall Then
                LF = LFunfav
                s += "* Auto Procedure: Excavation on the right, building is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            Else
                LF = LFfav
                s += "* Auto Procedure: Excavation on the right, building is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
        ElseIf MyL.X0 <= xWall Then
            LF = LFfav
            s += "* Auto Procedure: Excavation on the left, building is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        Else
            LF = LFunfav
            s += "* Auto Procedure: Excavation on the left, building is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF /= StandardFactor
            s += "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
        End If
        s += "***** END determination of load factors for line load " & CStr(MyIndex) & vbNewLine & vbNewLine
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Factor for uniform area surcharge MyIndex. IsPerm chooses between the permanent pair
    ''' F_LP/F_LPfavor and the variable pair F_LV/F_LVfavor, and the side test uses the first
    ''' coordinate X(0).
    ''' </summary>
    Public Function LoadFactor_UniformAreaSurcharge(ByRef MyN1 As Integer, ByRef MyL As MOD_UniformAreaSurcharge.UniformAreaSurcharge, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC, nSurf As Integer
        Dim xWall, LFbase As Double
        Dim LoadDes As String
        Dim n As Integer = Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))

        If MyL.IsPerm Then
            LoadDes = " permanent load"
        Else
            LoadDes = " variable load"
        End If
        s += vbNewLine
        s += "* Stage: " & CStr(MyN1) & ", Examine uniform area surcharge " & CStr(MyIndex) & " at Elev. " & CStr(Math.Round(MyL.Z(n), 3)) & ", q= " & CStr(Math.Round(MyL.qZ(n), 3)) & vbNewLine

        If MyST.SoilCode_Use Then
            If Not MyL.IsPerm Then
                LFunfav = tempUserCode.S(SoilCase1).F_LV
                LFfav = tempUserCode.S(SoilCase1).F_LVfavor
            Else
                LFunfav = tempUserCode.S(SoilCase1).F_LP
                LFfav = tempUserCode.S(SoilCase1).F_LPfavor
            End If
        ElseIf MyST.UseMultipleCodes Then
            If Not MyL.IsPerm Then
                LFunfav = tempUserCode.S(SoilCase1).F_LV
                LFfav = tempUserCode.S(SoilCase1).F_LVfavor
            Else
                LFunfav = tempUserCode.S(SoilCase1).F_LP
                LFfav = tempUserCode.S(SoilCase1).F_LPfavor
            End If
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                    s += "* Normal load factors used, with automatic selection." & vbNewLine
                Else
                    Select Case LoadCombinations(iLC).AreaLoads(MyIndex).Behave
                        Case -1
                            LF = 0
                            s += "*Load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            s += "* Load is treated as unfavorable" & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            s += "* Load is treated as favorable " & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 2
                            s += "* Load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                    End Select
                End If
            Catch ex As Exception
                s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                s += "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If

        nSurf = MyST.SurfaceL.GetUpperBound(0)
        xWall = MyST.SurfaceL(nSurf).X
        If DR_Side <= 0 Then
            If MyL.X(0) <= xWall Then
                LF = LFunfav
                s += "* Auto Procedure: Excavation on the right, area load is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            Else
                LF = LFfav
                s += "* Auto Procedure: Excavation on the right, area load is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
        ElseIf MyL.X(0) <= xWall Then
            LF = LFfav
            s += "* Auto Procedure: Excavation on the left, area load is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        Else
            LF = LFunfav
            s += "* Auto Procedure: Excavation on the left, area load is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF /= StandardFactor
            s += "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
        End If
        s += "***** END determination of load factors for line load " & CStr(MyIndex) & vbNewLine & vbNewLine
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Factor for vehicle MyIndex, always a variable load using F_LV and F_LVfavor. Its side is
    ''' taken from X(n), so a vehicle position that changes by stage is judged at stage n.
    ''' </summary>
    Public Function LoadFactor_Vehicle(ByRef MyN1 As Integer, ByRef MyL As MOD_PointLoads.Vehicle, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC, nSurf As Integer
        Dim xWall, LFbase As Double
        Dim LoadDes As String
        Dim n As Integer = Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))

        LoadDes = " variable load"
        s += vbNewLine
        s += "* Stage: " & CStr(MyN1) & ", Examine vehicle load " & CStr(MyIndex) & ", name: " & MyL.name & ", at Elev. " & CStr(Math.Round(MyL.Z(n), 3)) & vbNewLine

        If MyST.SoilCode_Use Then
            LFunfav = tempUserCode.S(SoilCase1).F_LV
            LFfav = tempUserCode.S(SoilCase1).F_LVfavor
        ElseIf MyST.UseMultipleCodes Then
            LFunfav = tempUserCode.S(SoilCase1).F_LV
            LFfav = tempUserCode.S(SoilCase1).F_LVfavor
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                    s += "* Normal load factors used, with automatic selection." & vbNewLine
                Else
                    Select Case LoadCombinations(iLC).VehicleFactors(MyIndex).Behave
                        Case -1
                            LF = 0
                            s += "* Vehicle load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            s += "* Vehicle load is treated as unfavorable" & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            s += "* Vehicle load is treated as favorable " & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 2
                            s += "* Vehicle load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                    End Select
                End If
            Catch ex As Exception
                s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                s += "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If

        nSurf = MyST.SurfaceL.GetUpperBound(0)
        xWall = MyST.SurfaceL(nSurf).X
        If DR_Side <= 0 Then
            If MyL.X(n) <= xWall Then
                LF = LFunfav
                s += "* Auto Procedure: Excavation on the right, load is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            Else
                LF = LFfav
                s += "* Auto Procedure: Excavation on the right, load is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
        ElseIf MyL.X(n) <= xWall Then
            LF = LFfav
            s += "* Auto Procedure: Excavation on the left, load is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        Else
            LF = LFunfav
            s += "* Auto Procedure: Excavation on the left, load is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF /= StandardFactor
            s += "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
        End If
        s += "***** END determination of load factors for line load " & CStr(MyIndex) & vbNewLine & vbNewLine
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' Factor for point load MyIndex; IsPerm selects permanent or variable factors, and the single
    ''' X coordinate decides the side.
    ''' </summary>
    Public Function LoadFactor_PointLoad(ByRef MyN1 As Integer, ByRef MyL As MOD_PointLoads.PointLoad, ByRef MyIndex As Integer,
        ByRef DS As DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
        ByRef StandardFactor As Double) As Double
        Dim s As String
        Dim LFunfav As Double = 1
        Dim iLC As Integer = -1
        Dim LFfav As Double = 1
        Dim LF As Double = 1
        Dim nLC, nSurf As Integer
        Dim xWall, LFbase As Double
        Dim LoadDes As String
        Dim n As Integer = Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))

        If MyL.IsPerm Then
            LoadDes = " permanent load"
        Else
            LoadDes = " variable load"
        End If
        s += vbNewLine
        s += "* Stage: " & CStr(MyN1) & ",Examine Point load " & CStr(MyIndex) & " at Elev. " & CStr(Math.Round(MyL.Z(n), 3)) & ", x = " & CStr(Math.Round(MyL.X, 3)) & ", y = " & CStr(Math.Round(MyL.Y, 3)) & ", Pz= " & CStr(Math.Round(MyL.Pz(n), 3)) & vbNewLine

        ' Both code flags read the same factors. With neither flag set, LFunfav is 1 and LFfav
        ' keeps its initial 1.
        If MyST.SoilCode_Use Then
            If Not MyL.IsPerm Then
                LFunfav = tempUserCode.S(SoilCase1).F_LV
                LFfav = tempUserCode.S(SoilCase1).F_LVfavor
            Else
                LFunfav = tempUserCode.S(SoilCase1).F_LP
                LFfav = tempUserCode.S(SoilCase1).F_LPfavor
            End If
        ElseIf MyST.UseMultipleCodes Then
            If Not MyL.IsPerm Then
                LFunfav = tempUserCode.S(SoilCase1).F_LV
                LFfav = tempUserCode.S(SoilCase1).F_LVfavor
            Else
                LFunfav = tempUserCode.S(SoilCase1).F_LP
                LFfav = tempUserCode.S(SoilCase1).F_LPfavor
            End If
        Else
            LFunfav = 1
        End If
        LF = LFunfav

        If DS.UseLoadCombination And (DS.LoadCombinationIndex >= 0) Then
            Try
                nLC = LoadCombinations.GetUpperBound(0)
                iLC = DS.LoadCombinationIndex
                If iLC > nLC Then
                    s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist, combinations available are " & CStr(nLC) & vbNewLine
                    s += "* Normal load factors used, with automatic selection." & vbNewLine
                Else
                    Select Case LoadCombinations(iLC).PointLoads(MyIndex).Behave
                        Case -1
                            LF = 0
                            s += "* Point Load is ignored in load combination " & CStr(iLC) & ". LF= 0" & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 0
                            LF = LFunfav
                            s += "* Point Load is treated as unfavorable" & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 1
                            LF = LFfav
                            s += "* Point Load is treated as favorable " & LoadDes & " in load combination " & CStr(iLC) & ". LF= " & CStr(LF) & vbNewLine
                            GoTo ApplyStandardFactor
                        Case 2
                            s += "* Point Load is treated automatically in load combination " & CStr(iLC) & "." & vbNewLine
                    End Select
                End If
            Catch ex As Exception
                s += "* Load combination " & CStr(DS.LoadCombinationIndex) & " does not exist." & vbNewLine
                s += "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If

        nSurf = MyST.SurfaceL.GetUpperBound(0)
        xWall = MyST.SurfaceL(nSurf).X
        If DR_Side <= 0 Then
            If MyL.X <= xWall Then
                LF = LFunfav
                s += "* Auto Procedure: Excavation on the right, point load is on left side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            Else
                LF = LFfav
                s += "* Auto Procedure: Excavation on the right, point load is on right. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
            End If
        ElseIf MyL.X <= xWall Then
            LF = LFfav
            s += "* Auto Procedure: Excavation on the left, point load is on left side. Load is treated as favorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        Else
            LF = LFunfav
            s += "* Auto Procedure: Excavation on the left, point load is on right side. Load is treated as unfavorable" & LoadDes & " LF=" & CStr(LF) & vbNewLine
        End If

ApplyStandardFactor:
        If UseStandardFactorB Then
            LFbase = LF
            LF /= StandardFactor
            s += "* Load factors standardized by LF= LFbase / LFstandard = " & CStr(Math.Round(LFbase, 3)) & "/" & CStr(Math.Round(StandardFactor, 3)) & "= " & CStr(Math.Round(LF, 3)) & vbNewLine
        End If
        s += "***** END determination of load factors for line load " & CStr(MyIndex) & vbNewLine & vbNewLine
        EchoString = EchoString & s
        Return LF
    End Function

    ''' <summary>
    ''' One entry in a LoadCombination array. Index is the load's position within its kind, and
    ''' Behave is its treatment: -1 ignored, 0 unfavorable, 1 favorable, 2 automatic, the value
    ''' every reset assigns. Entries are copied field by field through CopyTo and serialized either
    ''' to XML or to one delimited text line.
    ''' </summary>
    Public Class LoadBehavior
        Public Name As String
        Public Index As Integer
        Public Behave As Integer

        Public Sub New(MyIndex As Integer, ByVal MyName As String, ByVal Type As Integer)
            Name = MyName : Index = MyIndex : Behave = Type
        End Sub
        ''' <summary>
        ''' Used by ReadXMLarray before ReadXML fills the fields; until then Name is Nothing and
        ''' both integers are 0.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Writes GENNAME with an "array" ID, a "number" child holding the upper bound (-1 for
        ''' Nothing), and one LoadBehavior element per entry whose ID is its position.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As Xml.XmlWriter, ByRef v() As LoadBehavior, ByRef GENNAME As String)
            w.WriteStartElement(GENNAME) : w.WriteAttributeString("ID", "array")
            Dim n As Integer = -1

            If v IsNot Nothing Then n = v.GetUpperBound(0)
            w.WriteElementString("number", n)
            If n >= 0 Then
                For i = 0 To n
                    v(i).WriteToXML(w, "LoadBehavior", i)
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Clears v and rebuilds it. "number" sizes the array and must come first; each
        ''' LoadBehavior element then fills the next index in document order. A number below zero
        ''' leaves v as Nothing.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As Xml.XmlNodeList, ByRef v() As LoadBehavior)
            Dim i As Integer = -1 : v = Nothing

            For Each x As Xml.XmlNode In wn
                Select Case x.LocalName
                    Case "number" : Dim n As Integer = CInt(x.InnerText)
                        If n < 0 Then Continue For
                        ReDim v(n)
                    Case "LoadBehavior"
                        i += 1
                        v(i) = New LoadBehavior
                        v(i).ReadXML(x.ChildNodes)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' The ID attribute is the position passed in, written alongside the stored Index.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Index", Index)
            w.WriteElementString("Behave", Behave)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Index and Behave are assigned from text through implicit conversion, so a non-numeric
        ''' value throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each x As Xml.XmlNode In wn
                Select Case x.LocalName
                    Case "Name" : Name = x.InnerText
                    Case "Index" : Index = x.InnerText
                    Case "Behave" : Behave = x.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Same assignments as the three-argument constructor, so an existing object can be reused.
        ''' </summary>
        Public Sub Reset(MyIndex As Integer, ByVal MyName As String, ByVal Type As Integer)
            Name = MyName : Index = MyIndex : Behave = Type
        End Sub

        ''' <summary>
        ''' Copies values only; LB2 must already exist, which is why CopyLoadArray creates it first.
        ''' </summary>
        Public Sub CopyTo(ByRef LB2 As LoadBehavior)
            LB2.Name = Name : LB2.Index = Index : LB2.Behave = Behave
        End Sub

        ''' <summary>
        ''' Writes one line: Name, DIVS, Index, DIVS, Behave, vbNewLine. An empty Name is stored
        ''' back as a single space before writing, so the object itself changes.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String) As String
            If Name = "" Then Name = " "
            Return Name & DIVS & CStr(Index) & DIVS & CStr(Behave) & vbNewLine
        End Function

        ''' <summary>
        ''' Reads one line written by ToString at cursor n and leaves n at the start of the next
        ''' line. After each of the first two fields the cursor skips one character, so DIVS must be
        ''' a single character and the name must not contain it. Example: "A;0;2" &amp; vbNewLine at
        ''' n = 0 with DIVS ";" gives Name "A", Index 0, Behave 2 and n = 7.
        ''' </summary>
        Public Sub FromString(ByRef LB As LoadBehavior,
                                ByRef e As String, ByRef MyVersion As Double, ByRef DIVS As String, ByRef n As Integer)
            Dim m1 As Integer
            Dim f As String

            'get name
            m1 = e.IndexOf(DIVS, n) : f = e.Substring(n, m1 - n) : LB.Name = f
            n = n + f.Length + 1

            'get index
            m1 = e.IndexOf(DIVS, n) : f = e.Substring(n, m1 - n) : LB.Index = CType(f, Integer)
            n = n + f.Length + 1

            'get load combination factor (-1, not selected;  0, treat as unfavorable; 1, treat as favorable)
            m1 = e.IndexOf(vbNewLine, n)
            f = e.Substring(n, m1 - n)
            LB.Behave = CType(f, Integer)
            n = n + f.Length + 2
        End Sub

    End Class

End Module
