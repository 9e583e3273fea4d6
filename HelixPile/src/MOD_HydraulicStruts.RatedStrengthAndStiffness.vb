' Applies a hydraulic strut's rated strengths and length-dependent capacity profiles to a beam
' check, and models the strut's axial stiffness as steel and jack springs in series. It also
' builds default transitions and capacity profiles, gathers the strut indices that design sections
' use, fills a transition table and writes or reads struts as XML. CheckAgainstRatedStrengths
' takes its capacities from ReturnCapacityForLength, which looks each one up on a profile's
' length/load points. ReturnEquivalenArea turns the stiffness from ReturnEquivalentStiffness back
' into an area. UsedStrutsInAllDesignSections calls UsedStruts for each section, and every call
' appends to the same index array.
Imports HelixPile.MOD_Struts
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_XML
Imports System.Xml
Imports GeometryLibCS
Imports HelixPile.ModGeomUtils

Partial Module MOD_HydraulicStruts

    Partial Public Class HydraulicStrut





        ''' <summary>
        ''' The incoming StressCheck and Pa are saved before the rated-strength step changes them,
        ''' because the profile loop rescales from these saved values and not from the updated ones.
        ''' A rated strength below Pa raises the check in proportion: Pa 200, Pall 100 and check 0.5
        ''' give 1.0.
        ''' </summary>
        Public Sub CheckAgainstRatedStrengths(ByRef MyBM As Beam_Check, IsAllowable As Boolean, ByRef Ltotal As Double, ByRef OptCheckSTR As Boolean, ByRef MyL As BeamLoad)
            Dim stressCheck As Double
            Dim PaN As Double
            Stresscheck = mybm.Stresscheck
            PaN = mybm.Pa

            If HasRatedStrength Then
                If IsAllowable Then
                    ' The check is rescaled only when the option is on and a positive rating is
                    ' below the current capacity.
                    If OptCheckSTR AndAlso Pall < MyBM.Pa And Pall > 0 Then MyBM.Stresscheck = MyBM.Pa * Stresscheck / Pall
                    ' A Pa of zero counts as no capacity yet, so the rating is taken directly;
                    ' Math.Min would otherwise keep the zero.
                    If MyBM.Pa <> 0 Then
                        MyBM.Pa = Math.Min(MyBM.Pa, Pall)
                    Else
                        MyBM.Pa = Pall
                    End If
                Else
                    ' This is the ultimate (non-allowable) path, and it applies Pyield with the
                    ' same rules.
                    If OptCheckSTR AndAlso Pyield < MyBM.Pa And Pyield > 0 Then MyBM.Stresscheck = MyBM.Pa * Stresscheck / Pyield
                    If MyBM.Pa <> 0 Then
                        MyBM.Pa = Math.Min(MyBM.Pa, Pyield)
                    Else
                        MyBM.Pa = Pyield
                    End If
                End If
            End If

            Dim PaC As Double
            Dim StressCheckComp As Double
            ' Only enabled profiles whose allowable/ultimate flag matches the check take part.
            ' Each one can only raise StressCheck, so the profile that gives the highest ratio
            ' governs.
            For i = 0 To CapProfiles.Count - 1
                If CapProfiles(i).UseCapProfile AndAlso IsAllowable = CapProfiles(i).IsAllowable Then
                    ' The capacity is looked up at the total strut length and is 0 when the lookup
                    ' fails.
                    PaC = ReturnCapacityForLength(CapProfiles(i), Ltotal)
                    If PaC > 0 Then
                        If PaN > 0 Then
                            ' The original check is rescaled to the profile capacity, e.g. 0.5 at
                            ' PaN 200 against PaC 100 gives 1.0; the higher of this and the current
                            ' check is kept.
                            MyBM.StressCheck = Math.Max(MyBM.StressCheck, Stresscheck * PaN / PaC)
                            MyBM.Pa = Math.Min(MyBM.Pa, PaC)
                            ' The load ratio is checked as well, e.g. P 80 against PaC 100 gives
                            ' 0.8. It replaces the check and Pa only when it is the larger ratio.
                            StressCheckComp = MyL.P / PaC
                            If StressCheckComp > MyBM.StressCheck Then
                                MyBM.StressCheck = StressCheckComp
                                MyBM.Pa = PaC
                            End If
                        Else
                            ' With no original capacity there is nothing to rescale, so only the
                            ' load-to-capacity ratio is used.
                            StressCheckComp = MyL.P / PaC
                            If StressCheckComp > MyBM.StressCheck Then
                                MyBM.StressCheck = StressCheckComp
                                MyBM.Pa = PaC
                            End If
                        End If
                    Else
                        ' A zero or negative profile capacity sets the check to 100, far above a
                        ' ratio of 1. Later profiles cannot lower it, because they only keep the
                        ' larger value.
                        MyBM.StressCheck = 100
                    End If
                End If
            Next

        End Sub


        ''' <summary>
        ''' This is the area a single bar of length L and modulus Esteel would need for the same
        ''' stiffness, A = K·L/E; e.g. K 1000, L 10 and E 200 give 50.
        ''' </summary>
        Public Function ReturnEquivalenArea(ByRef L As Double, ByRef Esteel As Double) As Double

            Return ReturnEquivalentStiffness(L, Esteel) * L / Esteel

        End Function


        Public Function ReturnEquivalentStiffness(ByRef L As Double, ByRef Esteel As Double) As Double
            'returns the equivalent Stiffness for a strut, based ont he current length, the main section, number of sections and if there is a jack in the middle (s)

            'Strut 1: K1
            'Strut 2: K2
            'The two springs connected in series will behave a single spring with: K=K1/(1+K1/K2)

            Dim K1, K2, Keq As Double
            ' A double member doubles the steel area used in every spring built from the main
            ' section.
            Dim CaseFactor As Integer
            CaseFactor = 1
            If MainStrutSection.IsDoubleMember Then CaseFactor = 2

            'one of the spring will have a capacity subject to the hydraulics fluid 
            If UseJack Then

                Dim MyL, MyA As Double
                ' With a jack, the steel spring covers only the length outside the hydraulic part,
                ' and the jack spring uses the fluid modulus.
                MyL = L - Lhydraulics
                MyA = Efluid
                ' For JackType 1 the steel spring spans the full length, and the jack segment is a
                ' second steel spring in series with it.
                If JackType = 1 Then 'pure metal connection
                    MyL = L
                    MyA = Esteel
                End If
                K1 = ElementStiffness(MyL, MainStrutSection.BM.A * CaseFactor, Esteel)
                Dim NN As Integer
                ' The unit count is held at one or more, so a zero count cannot give zero jack
                ' area and an infinite flexibility.
                NN = Math.Max(NumberOfHydraulicUnits, 1)
                K2 = ElementStiffness(Lhydraulics, Ahydraulics * NN, MyA)
                ' Springs in series are softer than either one alone, e.g. K1 300 and K2 600 give
                ' 200.
                Keq = EquivStiffnessTwoSprings(K1, K2)
            Else
                Keq = ElementStiffness(L, MainStrutSection.BM.A * CaseFactor, Esteel)
            End If

            Return Keq

        End Function


        ''' <summary>
        ''' This is axial stiffness EA/L, so L must be nonzero.
        ''' </summary>
        Private Function ElementStiffness(ByRef L As Double, ByRef A As Double, ByRef E As Double) As Double
            Return E * A / L
        End Function


        ''' <summary>
        ''' The flexibilities of the two springs are added and then inverted.
        ''' </summary>
        Private Function EquivStiffnessTwoSprings(ByRef K1 As Double, ByRef K2 As Double) As Double
            Return 1 / (1 / K1 + 1 / K2)
        End Function


        Public Sub AddNewTransition(ByRef LS As List(Of StrutTransition), ByRef MyI As ProjectInformation)
            Dim NewT As StrutTransition
            ResetTransition(NewT, MyI)
            LS.Add(NewT)
        End Sub


        Public Sub ResetTransition(ByRef T As StrutTransition, ByRef MyI As ProjectInformation)
            ' The defaults depend on the unit system: 5 and 0.5 for system 1, and 1.5 and 0.15 for
            ' the others.
            Dim Ltr As Double = 5
            Dim Wflange As Double = 0.5
            If MyI.UnitSystem > 1 Then
                Ltr = 1.5
                Wflange = 0.15
            End If
            ' Only the flange width is converted here; the depths convert Ltr inline, at 40% of
            ' it, e.g. Ltr 5 gives 2 before conversion. The connection flanges extend one Wflange
            ' on each side of the depth, and the thickness is a tenth of Wflange.
            Wflange *= MyI.ConvLD
            T.Nitems = 1
            T.L = Ltr
            T.Dstart = Math.Round(Ltr * 0.4 * MyI.ConvLD, MyI.RoundDX)
            T.Dend = Math.Round(Ltr * 0.4 * MyI.ConvLD, MyI.RoundDX)
            T.ShapeType = 1
            T.Bend = T.Dstart
            T.Bstart = T.Dstart
            T.ConnectionFlangeEnd = T.Dend + 2 * Wflange
            T.ConnectionFlangeStart = T.Dstart + 2 * Wflange
            T.tFlanges = Math.Round(Wflange * 0.1, MyI.RoundDX)
            T.t = T.tFlanges
        End Sub


        Public Sub AddNewCapProfile(ByRef MyI As ProjectInformation)
            ' The default capacity is 0.9·A·Fy, converted and rounded, and is held constant
            ' between the two length points.
            Dim Pcap As Double = Math.Round(MainStrutSection.BM.A * FySteel * 0.9 * MyI.ConvFY, MyI.RoundF)
            Dim NewC As StrutCapacityEnvelopeProfile
            ' The name is numbered by the count after adding, so a list holding two profiles gives
            ' "ULT 3". A new profile starts disabled and ultimate, so checks ignore it until it is
            ' switched on.
            Dim N As Integer = CapProfiles.Count + 1
            NewC.Name = "ULT " & CStr(N)
            NewC.IsAllowable = False
            NewC.UseCapProfile = False
            ReDim Preserve NewC.P(1)
            ReDim Preserve NewC.L(1)
            NewC.P(0) = Pcap
            NewC.P(1) = Pcap
            NewC.L(0) = 0
            ' The profile spans lengths from 0 to 5, or to 1.5 for the other unit systems.
            NewC.L(1) = 5
            If MyI.UnitSystem > 1 Then
                NewC.L(1) = 1.5
            End If
            CapProfiles.Add(NewC)
        End Sub


        Public Function ReturnCapacityForLength(ByRef C As StrutCapacityEnvelopeProfile, ByRef L As Double) As Double
            Dim Pval, Pcap As Double
            Dim Idx As Integer = 0
            ' If Find_VALatX finds no value at L, 0 is returned, and CheckAgainstRatedStrengths
            ' treats 0 as a failed capacity.
            If Mod_Math.Find_VALatX(C.L, C.P, L, Pval, Idx) Then
                Pcap = Pval
            End If
            Return Pcap
        End Function


        ''' <summary>
        ''' Every section appends to the same Iused array, and the array is cleaned only after all
        ''' sections have been scanned.
        ''' </summary>
        Public Function UsedStrutsInAllDesignSections(ByRef DS() As DesignSection, ByRef Iused() As Integer, ByRef StrutSectionType As Integer) As Boolean
            Dim i As Integer
            Dim Found As Boolean
            For i = 0 To DS.GetUpperBound(0)
                If UsedStruts(DS(i), Iused, StrutSectionType) Then
                    Found = True
                End If
            Next
            If Found Then
                ' Duplicates are removed, then entries below -1 are dropped. The loop walks
                ' backward so that each removal does not shift entries that have not been visited
                ' yet.
                Mod_Math.Array_removeDuplicates(Iused)
                For i = Iused.GetUpperBound(0) To 0 Step -1
                    If Iused(i) < -1 Then
                        Mod_Math.Array_RemoveItem(Iused, i)
                    End If
                Next
            End If
            Return Found
        End Function


        Public Function UsedStruts(ByRef DS As DesignSection, ByRef Iused() As Integer, StrutSectionType As Integer) As Boolean
            Dim i, N As Integer
            ' A Nothing array starts the count at -1, so the first index lands at slot 0;
            ' otherwise new indices are appended after the existing ones.
            If Iused Is Nothing Then
                N = -1
            Else
                N = Iused.GetUpperBound(0)
            End If
            Dim Found As Boolean
            If DS.Supports.Count <> 0 Then
                For i = 0 To DS.Supports.Count - 1
                    ' Only supports of type 1 or 2 whose strut section type matches are collected.
                    If (DS.Supports(i).Type = 1 Or DS.Supports(i).Type = 2) AndAlso DS.Supports(i).StrutSectionType = StrutSectionType Then
                        N += 1
                        ReDim Preserve Iused(N)
                        Iused(N) = DS.Supports(i).Index
                        Found = True
                    End If
                Next
            End If
            Return Found
        End Function


        Public Function GenerateTransitionTable(ByRef T As List(Of StrutTransition), ByRef S(,) As String, ByRef MyI As ProjectInformation) As Object
            Dim N As Integer = T.Count
            S = Nothing
            If T.Count <> 0 Then
                ' The first index is the column (eight fields) and the second is the row: row 0
                ' holds headers, row 1 holds units, and rows from 2 hold the transitions.
                ReDim S(7, N + 1)
                S(0, 0) = "Transition"
                S(1, 0) = "Section"
                S(2, 0) = "Shape"
                S(3, 0) = "Start D"
                S(4, 0) = "Start B"
                S(5, 0) = "End D"
                S(6, 0) = "End B"
                S(7, 0) = "Thick."
                Dim Col As Integer = 1
                S(0, Col) = "Number"
                S(1, Col) = "Name/ID"
                S(2, Col) = "Type"
                S(3, Col) = "(" & MyI.UnitD & ")"
                S(4, Col) = "(" & MyI.UnitD & ")"
                S(5, Col) = "(" & MyI.UnitD & ")"
                S(6, Col) = "(" & MyI.UnitD & ")"
                S(7, Col) = "(" & MyI.UnitD & ")"
                For i As Integer = 0 To N - 1
                    Col = i + 2
                    S(0, Col) = CStr(i + 1)
                    S(1, Col) = T(i).ID
                    S(3, Col) = CStr(Math.Round(T(i).Dstart, MyI.RoundDX))
                    S(5, Col) = CStr(Math.Round(T(i).Dend, MyI.RoundDX))
                    ' ShapeType 1 is listed as HS with widths; any other shape is a pipe, which
                    ' has no width, so a dash is shown.
                    If T(i).ShapeType = 1 Then
                        S(2, Col) = "HS"
                        S(4, Col) = CStr(Math.Round(T(i).Bstart, MyI.RoundDX))
                        S(6, Col) = CStr(Math.Round(T(i).Bend, MyI.RoundDX))
                    Else
                        S(2, Col) = "Pipe"
                        S(4, Col) = "-"
                        S(6, Col) = "-"
                    End If
                    S(7, Col) = CStr(Math.Round(T(i).t, MyI.RoundDX))
                Next
            End If
        End Function


        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of HydraulicStrut))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            ' The tag counter is written before the struts. ReadXMLlist therefore restores it
            ' before it needs GetNextTag for any strut that has an empty tag.
            wn.WriteElementString("NextItemTagCounter", CStr(NextItemTagCounter))
            Dim ID As Integer = -1
            For Each H As HydraulicStrut In L
                H.WriteToXML(wn, "HydraulicStrut", ID)
            Next
            wn.WriteEndElement()
        End Sub


        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of HydraulicStrut))
            ' The list is emptied first, so reading replaces any struts already held instead of
            ' merging with them.
            L.Clear()
            For Each Node As XmlNode In wn
                Select Case Node.LocalName
                    Case "NextItemTagCounter"
                        NextItemTagCounter = CInt(Node.InnerText)
                    Case "HydraulicStrut"
                        Dim H As New HydraulicStrut(False)
                        With H
                            .ReadXML(Node.ChildNodes)
                        End With
                        ' Struts that are read without a tag get a new one, so every strut in the
                        ' list has a non-empty tag.
                        If H.TAG = "" Then H.TAG = GetNextTag()
                        L.Add(H)
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Each property becomes a child element under GENNAME. Plates, connectors, transitions and
        ''' capacity profiles are written by their own helper writers.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Manufacturer", Manufacturer)
            wn.WriteElementString("TAG", TAG)
            MOD_Struts.WriteStrutToXML(wn, MainStrutSection, "main", "MainStrutSection")
            WriteStrutPlateStiffenerConnection(wn, "StartPlate", StartPlate, "info")
            WriteStrutPlateStiffenerConnection(wn, "EndPlate", EndPlate, "info")
            WriteStrutPlateStiffenerConnection(wn, "StartStrutPlate", StartStrutPlate, "info")
            WriteStrutPlateStiffenerConnection(wn, "EndStrutPlate", EndStrutPlate, "info")
            WriteStrutConnector(wn, "StartConnector", StartConnector, "info")
            WriteStrutConnector(wn, "EndConnector", EndConnector, "info")
            wn.WriteElementString("UseJack", CStr(UseJack))
            wn.WriteElementString("JackType", CStr(JackType))
            wn.WriteElementString("Lhydraulics", CStr(Lhydraulics))
            wn.WriteElementString("Ahydraulics", CStr(Ahydraulics))
            wn.WriteElementString("Efluid", CStr(Efluid))
            wn.WriteElementString("Dhydraulic", CStr(Dhydraulic))
            wn.WriteElementString("DhydInner", CStr(DhydInner))
            wn.WriteElementString("LHydraulicUnit", CStr(LHydraulicUnit))
            wn.WriteElementString("HYD_Lmax", CStr(HYD_Lmax))
            wn.WriteElementString("HYD_Lmin", CStr(HYD_Lmin))
            wn.WriteElementString("HYD_Lout", CStr(HYD_Lout))
            wn.WriteElementString("NumberOfHydraulicUnits", CStr(NumberOfHydraulicUnits))
            wn.WriteElementString("Lconnect", CStr(Lconnect))
            MOD_XML.WriteDoubleListToXML(wn, "STDL", STDL, "list")
            wn.WriteElementString("TransitionsAreSymmetrical", CStr(TransitionsAreSymmetrical))
            WriteStrutTransitionListToXML(wn, "LeftTransitions", LeftTransitions, "info")
            WriteStrutTransitionListToXML(wn, "RightTransitions", RightTransitions, "info")
            wn.WriteElementString("HasRatedStrength", CStr(HasRatedStrength))
            wn.WriteElementString("Pall", CStr(Pall))
            wn.WriteElementString("Pyield", CStr(Pyield))
            wn.WriteElementString("FySteel", CStr(FySteel))
            WriteStrutCapacityEnvelopeProfilesToXML(wn, "CapProfiles", CapProfiles)
            wn.WriteEndElement()
        End Sub

    End Class

End Module
