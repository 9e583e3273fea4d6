' Picks a steel sheet-pile section from a candidate list and reports whether one was chosen. Each
' Optimize_Steel_SheetPile overload gathers candidates, one from the database and one from a list
' the caller passes. It keeps those whose Sxx lies in a window around the bending demand, converts
' them to steel beams, can thin the flange for corrosion and runs the multi-beam check. The
' passing sections go to SortSteelBeamRedesignList, which returns up to nMax + 1 indices ordered
' by steel area; the caller then takes the smallest or lets the user pick one through a form.
' SortListRedesignList orders lists that are already built in the same way, and WallUsesSteel
' decides per wall type whether a steel section applies.
Imports HelixPile.Mod_Basic

Module MOD_SteelWorld
    Public SteelWorldDir As String
    Public SteelWorldTempFiles As String

    Public Class SteelWorld
        ''' <summary>
        ''' Returns True only when a section was chosen, and then MyS and MyB are replaced by that
        ''' sheet and its check; otherwise both stay as passed and the result is the default False.
        ''' Candidates are read from the database for the project's unit system.
        ''' </summary>
        Public Function Optimize_Steel_SheetPile(ByRef MyS As SheetPile, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyC As Steel_Code, _
                                   ByVal KeepSameManufacturer As Boolean, _
                                    ByVal ManufacturerName1 As String, ByVal MyU As Integer, _
                                   ByRef MyI As ProjectInformation, ByRef SteelMatIndex As Integer, _
                                  ByRef FS_DL As Double, ByVal tempDir As String, ByVal JobName As String, _
                                  ByRef tLoss As Double, ByRef Swall As Double, ByRef P3 As Project3D_Deep, ByVal OptAskSelect As Boolean, Optional ByVal OverrideFileNumber As Integer = -1) _
                                  As Boolean


            Dim i As Integer

            Dim tempDESIG As New List(Of String)
            Dim tempH As New List(Of Double)
            Dim tempW As New List(Of Double)
            Dim tempA As New List(Of Double)
            Dim tempMan As New List(Of String)
            Dim LI As Integer
            Dim FINAL_DESIGNATION As String
            Dim DED_REPORT As Boolean = False

            ' An "N/A" manufacturer is handled like KeepSameManufacturer = False, so the
            ' unfiltered list is loaded.
            If (KeepSameManufacturer = False) Or ManufacturerName1 = "N/A" Then
                UpdateSheetPileListFromDatabase_ARRAY(tempDESIG, tempMan, tempH, tempA, tempW, P3.GeneralInfo.UnitSystem, OverrideFileNumber) 'Decimal US/Metric
            Else 'KeepSameManufacturer = True
                UpdateSheetPileListFromDatabase_ARRAY(tempDESIG, tempMan, tempH, tempA, tempW, ManufacturerName1, P3.GeneralInfo.UnitSystem, OverrideFileNumber) 'Decimal US/Metric
            End If

            'Check LowerBound Requirement:
            Dim Smin As Double = (0.5 * MyL.Mx * MyI.ConvLD) / (P3.Steel(MyB.SteelIndex).Ft(0) * MyI.ConvE * MyI.ConvAE)
            ' The window brackets the demand Mx/Ft in converted units: if
            ' Mx·ConvLD/(Ft·ConvE·ConvAE) = 100, Smin = 50 and Smax = 300, and only sections with
            ' 50 <= Sxx <= 300 are analysed. A negative Mx makes Smin larger than Smax, so no
            ' section qualifies.
            Dim Smax As Double = ((3) * MyL.Mx * MyI.ConvLD) / (P3.Steel(MyB.SteelIndex).Ft(0) * MyI.ConvE * MyI.ConvAE)

            Dim NS As Integer
            ' An empty candidate list gives NS = -1, zero-length arrays, a loop that never runs
            ' and a False result.
            NS = tempDESIG.Count - 1

            'Create NS Sized Arrays:
            Dim RDESIG(0 To NS) As String
            Dim RSHEETS(0 To NS) As SheetPile
            Dim RBEAMS(0 To NS) As Beam_Check
            Dim RCHECK(0 To NS) As String
            Dim RPRICE(0 To NS) As Double
            Dim ROK(0 To NS) As Boolean
            Dim RLOADS(0 To NS) As BeamLoad
            Dim RSTEELIND(0 To NS) As Integer
            Dim RINDEX(0 To NS) As Integer

            ' g is the index of the last kept candidate, so entries 0..g of the R arrays hold the
            ' kept sections in scan order; it stays -1 when none fit the window.
            Dim g As Integer = -1
            Dim SHEET0 As New SheetPile
            'First COst and Then INdex:
            Try
                For LI = 0 To NS
                    GetSheetPileFromDatabase(tempDESIG(LI), SHEET0, P3.GeneralInfo.UnitSystem, True, OverrideFileNumber)
                    If SHEET0.Sxx >= Smin And SHEET0.Sxx <= Smax Then
                        g += 1
                        RSHEETS(g) = SHEET0
                        RINDEX(g) = g
                        RSTEELIND(g) = SteelMatIndex
                        RDESIG(g) = tempDESIG(LI)
                        ' Every candidate gets the same loads and member settings, so the sections
                        ' differ only by their own properties; self-weight is left out for all of
                        ' them.
                        RLOADS(g).Mx = MyL.Mx
                        RLOADS(g).Myy = MyL.Myy
                        RLOADS(g).P = MyL.P
                        RLOADS(g).Vx = MyL.Vx
                        RLOADS(g).Vy = MyL.Vy
                        RLOADS(g).P = MyL.P
                        RBEAMS(g).Ltotal = MyB.Ltotal
                        RBEAMS(g).Ly = MyB.Ly
                        RBEAMS(g).Lx = MyB.Lx
                        RBEAMS(g).Lb = MyB.Lb
                        RBEAMS(g).Kx = MyB.Kx
                        RBEAMS(g).Ky = MyB.Ky
                        RBEAMS(g).IncludeWeight = False
                        RBEAMS(g).SteelCode = MyB.SteelCode
                        RBEAMS(g).SteelIndex = MyB.SteelIndex
                        RBEAMS(g).UseAngleA = MyB.UseAngleA
                        RBEAMS(g).AnA = MyB.AnA
                        RBEAMS(g).AnB = MyB.AnB
                        RBEAMS(g).Cb = MyB.Cb
                        RBEAMS(g).CmX = MyB.CmX
                        RBEAMS(g).CmY = MyB.CmY

                        tempW(g) = RSHEETS(g).W
                        tempH(g) = RSHEETS(g).h
                        ' The working designation becomes the scan position plus up to two leading
                        ' characters of the name, e.g. LI 7 and a name starting "AB" give "7AB";
                        ' Math.Min guards names shorter than two characters. The real name stays
                        ' in RDESIG and is written back before a section is returned.
                        RSHEETS(g).Designation = CStr(LI) & RDESIG(g).Substring(0, Math.Min(2, RDESIG(g).Length()))
                        RCHECK(g) = RSHEETS(g).Designation
                    End If
                Next
            Catch ex As Exception
                ' An exception ends the scan, but candidates already stored up to g are still
                ' analysed.
                LI = LI
            End Try

            'OK THE LIST MUST BE SORTED then:
            Dim USE_BAND() As Double
            Dim USE_TEXT() As String

            ' With no candidate in the window nothing is analysed, and MyS and MyB are left
            ' untouched.
            If g >= 0 Then
                NS = g
                ' Each array is trimmed to the g + 1 kept entries so the batch analysis and the
                ' sort see no empty slots.
                ReDim Preserve RDESIG(0 To NS)
                ReDim Preserve RSHEETS(0 To NS)
                ReDim Preserve RBEAMS(0 To NS)
                ReDim Preserve RCHECK(0 To NS)
                ReDim Preserve RPRICE(0 To NS)
                ReDim Preserve ROK(0 To NS)
                ReDim Preserve RLOADS(0 To NS)
                ReDim Preserve RSTEELIND(0 To NS)
                ReDim Preserve RINDEX(0 To NS)
                Dim USE_STEEL_INDS() As Integer

                Dim myBEAM(0 To NS) As SteelBeam
                For i = 0 To NS
                    ' Section properties are built with the first material's E and Ft, then Fy and
                    ' E are replaced with those of the material at MyB.SteelIndex, so the check
                    ' runs with the chosen grade.
                    Transfer_Sheet_To_Beam(RSHEETS(i), myBEAM(i), P3.Steel(0).E, P3.Steel(0).Ft(0), P3.GeneralInfo.UnitSystem, Swall)
                    myBEAM(i).Fy = P3.Steel(MyB.SteelIndex).Ft(0)
                    myBEAM(i).E = P3.Steel(MyB.SteelIndex).E
                Next

                Dim WARRAY() As MyXML_Result
                Dim WWARN() As String
                Dim WBEAMS_OK() As Boolean
                Dim myXML As New MyXML_Result

                ' With a positive tLoss each beam is adjusted for a flange thinned by tLoss, e.g.
                ' Tf 12 and tLoss 2 give tf 10; zero or negative tLoss leaves the nominal section.
                If tLoss > 0 Then
                    Dim SC As New SheetPileCorrosion
                    For i = 0 To NS
                        Dim tf As Double = RSHEETS(i).Tf - tLoss
                        SC.AdjustBeamProperties(myBEAM(i), tf, RSHEETS(i).Tf, myXML, MyI)
                    Next
                End If

                Dim ST As New SteelBeamCalculator
                ' The analysis works on the arrays by position; the StressCheck values read from
                ' RBEAMS below are the ones present after this call.
                ST.Analyze_SteelBeamsMultiple(myBEAM, RLOADS, RBEAMS, WWARN, MyC, MyI.UnitSystem, RSTEELIND, False, WBEAMS_OK, WARRAY, P3.Steel, MyI)

                ' This loop only establishes that at least one section has 0 < StressCheck <= 1;
                ' the MININD it finds is replaced after sorting. A StressCheck of zero or less
                ' does not count as passing.
                Dim MINCOST As Double = 10 ^ 10
                Dim MININD As Integer = -1
                For i = 0 To RBEAMS.GetUpperBound(0)
                    If RBEAMS(i).StressCheck <= 1 And RBEAMS(i).StressCheck > 0 Then
                        Try
                            If tempA(i) <= MINCOST Then
                                MINCOST = tempA(i)
                                MININD = i
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next

                If MININD >= 0 Then

                    ' With nMax 10 at most 11 passing sections are kept, smallest steel area
                    ' first; USE_STEEL_INDS holds their indices into RSHEETS, RBEAMS and RDESIG,
                    ' aligned with USE_BAND and USE_TEXT.
                    SortSteelBeamRedesignList(USE_STEEL_INDS, RSHEETS, RBEAMS, USE_BAND, _
                           10, USE_TEXT, MyI, RDESIG)

                    If OptAskSelect = True Then
                        Dim f1 As New FRM_OptimizeSlabsSelect(USE_STEEL_INDS, USE_BAND, USE_TEXT)
                        ' MyVAL is the row picked in the form, mapped back to a candidate through
                        ' USE_STEEL_INDS; a negative value means no selection, and the function
                        ' then returns False with MyS and MyB unchanged.
                        MININD = If(f1.MyVAL >= 0, USE_STEEL_INDS(f1.MyVAL), -1)
                        If MININD >= 0 Then
                            MyB = RBEAMS(MININD)
                            FINAL_DESIGNATION = RDESIG(MININD)
                            ' The designation was replaced by the scan label above, so the real
                            ' name is written into the array entry and again into MyS.
                            RSHEETS(MININD).Designation = FINAL_DESIGNATION
                            MyS = RSHEETS(MININD)
                            MyS.Designation = FINAL_DESIGNATION
                            DED_REPORT = True
                            Optimize_Steel_SheetPile = DED_REPORT
                        End If
                    Else
                        If Not USE_STEEL_INDS Is Nothing Then
                            ' Without the form the first sorted entry is taken, which is the
                            ' passing section with the least steel area.
                            MININD = USE_STEEL_INDS(0)
                            MyB = RBEAMS(MININD)
                            FINAL_DESIGNATION = RDESIG(MININD)
                            RSHEETS(MININD).Designation = FINAL_DESIGNATION
                            MyS = RSHEETS(MININD)
                            MyS.Designation = FINAL_DESIGNATION
                            DED_REPORT = True
                            Optimize_Steel_SheetPile = DED_REPORT
                        End If
                    End If
                End If
            End If

        End Function


        ''' <summary>
        ''' Same selection as the overload above, but the candidates come from the caller's SHEETS
        ''' list rather than the database; it returns True only when a section is picked, and MyS
        ''' then holds the chosen entry with its real designation.
        ''' </summary>
        Public Function Optimize_Steel_SheetPile(ByRef MyS As SheetPile, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyC As Steel_Code, _
                           ByVal KeepSameManufacturer As Boolean, _
                            ByVal ManufacturerName1 As String, ByVal MyU As Integer, _
                           ByRef MyI As ProjectInformation, ByRef SteelMatIndex As Integer, _
                          ByRef FS_DL As Double, ByVal tempDir As String, ByVal JobName As String, _
                          ByRef tLoss As Double, ByRef Swall As Double, ByRef P3 As Project3D_Deep, ByVal OptAskSelect As Boolean, ByRef SHEETS As List(Of SheetPile)) _
                          As Boolean


            Dim i As Integer
            Dim tempDESIG As New List(Of String)
            Dim tempH As New List(Of Double)
            Dim tempW As New List(Of Double)
            Dim tempA As New List(Of Double)
            Dim tempMan As New List(Of String)
            Dim LI As Integer
            Dim FINAL_DESIGNATION As String
            Dim DED_REPORT As Boolean = False

            ' tempIND maps each filtered position back to its index in SHEETS, so the scan reads
            ' the right sheet after manufacturer filtering.
            Dim tempIND As New List(Of Integer)
            'Populate Tempsheets:

            If (KeepSameManufacturer = False) Or ManufacturerName1 = "N/A" Then
                ' With no manufacturer filter every sheet is a candidate, in list order.
                For i = 0 To SHEETS.Count - 1
                    tempDESIG.Add(SHEETS(i).Designation)
                    tempH.Add(SHEETS(i).h)
                    tempW.Add(SHEETS(i).W)
                    tempA.Add(SHEETS(i).A)
                    tempMan.Add(SHEETS(i).Manufacturer)
                    tempIND.Add(i)
                Next

            Else 'KeepSameManufacturer = True
                For i = 0 To SHEETS.Count - 1
                    ' The manufacturer match ignores case by comparing upper-case forms.
                    If ManufacturerName1.ToUpper = SHEETS(i).Manufacturer.ToUpper Then
                        tempDESIG.Add(SHEETS(i).Designation)
                        tempH.Add(SHEETS(i).h)
                        tempW.Add(SHEETS(i).W)
                        tempA.Add(SHEETS(i).A)
                        tempMan.Add(SHEETS(i).Manufacturer)
                        tempIND.Add(i)
                    End If
                Next

            End If

            'Check LowerBound Requirement:
            Dim Smin As Double = (0.5 * MyL.Mx * MyI.ConvLD) / (P3.Steel(MyB.SteelIndex).Ft(0) * MyI.ConvE * MyI.ConvAE)
            ' Same Sxx window as the database overload, from half to three times Mx/Ft in
            ' converted units.
            Dim Smax As Double = ((3) * MyL.Mx * MyI.ConvLD) / (P3.Steel(MyB.SteelIndex).Ft(0) * MyI.ConvE * MyI.ConvAE)

            Dim NS As Integer
            ' An empty or fully filtered SHEETS list gives NS = -1, zero-length arrays and a False
            ' result.
            NS = tempDESIG.Count - 1

            'Create NS Sized Arrays:
            Dim RDESIG(0 To NS) As String
            Dim RSHEETS(0 To NS) As SheetPile
            Dim RBEAMS(0 To NS) As Beam_Check
            Dim RCHECK(0 To NS) As String
            Dim RPRICE(0 To NS) As Double
            Dim ROK(0 To NS) As Boolean
            Dim RLOADS(0 To NS) As BeamLoad
            Dim RSTEELIND(0 To NS) As Integer
            Dim RINDEX(0 To NS) As Integer

            Dim g As Integer = -1
            'First COst and Then INdex:
            Try
                For LI = 0 To NS
                    ' The sheet is taken from the caller's list by its original position, not
                    ' reloaded.
                    Dim SHEET0 As SheetPile = SHEETS(tempIND(LI))
                    If SHEET0.Sxx >= Smin And SHEET0.Sxx <= Smax Then
                        g += 1
                        RSHEETS(g) = SHEET0
                        RINDEX(g) = g
                        RSTEELIND(g) = SteelMatIndex
                        RDESIG(g) = tempDESIG(LI)
                        RLOADS(g).Mx = MyL.Mx
                        RLOADS(g).Myy = MyL.Myy
                        RLOADS(g).P = MyL.P
                        RLOADS(g).Vx = MyL.Vx
                        RLOADS(g).Vy = MyL.Vy
                        RLOADS(g).P = MyL.P
                        RBEAMS(g).Ltotal = MyB.Ltotal
                        RBEAMS(g).Ly = MyB.Ly
                        RBEAMS(g).Lx = MyB.Lx
                        RBEAMS(g).Lb = MyB.Lb
                        RBEAMS(g).Kx = MyB.Kx
                        RBEAMS(g).Ky = MyB.Ky
                        RBEAMS(g).IncludeWeight = False
                        RBEAMS(g).SteelCode = MyB.SteelCode
                        RBEAMS(g).SteelIndex = MyB.SteelIndex
                        RBEAMS(g).UseAngleA = MyB.UseAngleA
                        RBEAMS(g).AnA = MyB.AnA
                        RBEAMS(g).AnB = MyB.AnB
                        RBEAMS(g).Cb = MyB.Cb
                        RBEAMS(g).CmX = MyB.CmX
                        RBEAMS(g).CmY = MyB.CmY

                        tempW(g) = RSHEETS(g).W
                        tempH(g) = RSHEETS(g).h
                        ' Scan label of position plus up to two name characters; RDESIG keeps the
                        ' real name for the final result.
                        RSHEETS(g).Designation = CStr(LI) & RDESIG(g).Substring(0, Math.Min(2, RDESIG(g).Length()))
                        RCHECK(g) = RSHEETS(g).Designation
                    End If
                Next
            Catch ex As Exception
                ' An exception stops the scan but keeps the candidates stored so far.
                LI = LI
            End Try

            'OK THE LIST MUST BE SORTED then:
            Dim USE_BAND() As Double
            Dim USE_TEXT() As String

            If g >= 0 Then
                NS = g
                ReDim Preserve RDESIG(0 To NS)
                ReDim Preserve RSHEETS(0 To NS)
                ReDim Preserve RBEAMS(0 To NS)
                ReDim Preserve RCHECK(0 To NS)
                ReDim Preserve RPRICE(0 To NS)
                ReDim Preserve ROK(0 To NS)
                ReDim Preserve RLOADS(0 To NS)
                ReDim Preserve RSTEELIND(0 To NS)
                ReDim Preserve RINDEX(0 To NS)
                Dim USE_STEEL_INDS() As Integer

                Dim myBEAM(0 To NS) As SteelBeam
                For i = 0 To NS
                    ' Properties come from the first material, then Fy and E are set from the
                    ' material at MyB.SteelIndex.
                    Transfer_Sheet_To_Beam(RSHEETS(i), myBEAM(i), P3.Steel(0).E, P3.Steel(0).Ft(0), P3.GeneralInfo.UnitSystem, Swall)
                    myBEAM(i).Fy = P3.Steel(MyB.SteelIndex).Ft(0)
                    myBEAM(i).E = P3.Steel(MyB.SteelIndex).E
                Next

                Dim WARRAY() As MyXML_Result
                Dim WWARN() As String
                Dim WBEAMS_OK() As Boolean
                Dim myXML As New MyXML_Result

                ' Corrosion is applied only for a positive tLoss, using Tf - tLoss as the reduced
                ' flange.
                If tLoss > 0 Then
                    Dim SC As New SheetPileCorrosion
                    For i = 0 To NS
                        Dim tf As Double = RSHEETS(i).Tf - tLoss
                        SC.AdjustBeamProperties(myBEAM(i), tf, RSHEETS(i).Tf, myXML, MyI)
                    Next
                End If


                Dim ST As New SteelBeamCalculator
                ST.Analyze_SteelBeamsMultiple(myBEAM, RLOADS, RBEAMS, WWARN, MyC, MyI.UnitSystem, RSTEELIND, False, WBEAMS_OK, WARRAY, P3.Steel, MyI)

                Dim MINCOST As Double = 10 ^ 10
                Dim MININD As Integer = -1
                ' Only checks that some section passes; the final choice comes from the sorted
                ' list.
                For i = 0 To RBEAMS.GetUpperBound(0)
                    If RBEAMS(i).StressCheck <= 1 And RBEAMS(i).StressCheck > 0 Then
                        Try
                            If tempA(i) <= MINCOST Then
                                MINCOST = tempA(i)
                                MININD = i
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next

                If MININD >= 0 Then

                    SortSteelBeamRedesignList(USE_STEEL_INDS, RSHEETS, RBEAMS, USE_BAND, _
                           10, USE_TEXT, MyI, RDESIG)

                    If OptAskSelect = True Then
                        Dim f1 As New FRM_OptimizeSlabsSelect(USE_STEEL_INDS, USE_BAND, USE_TEXT)
                        ' A negative MyVAL means the user chose nothing, so the result stays
                        ' False.
                        MININD = If(f1.MyVAL >= 0, USE_STEEL_INDS(f1.MyVAL), -1)
                        If MININD >= 0 Then
                            MyB = RBEAMS(MININD)
                            FINAL_DESIGNATION = RDESIG(MININD)
                            RSHEETS(MININD).Designation = FINAL_DESIGNATION
                            MyS = RSHEETS(MININD)
                            MyS.Designation = FINAL_DESIGNATION
                            DED_REPORT = True
                            Optimize_Steel_SheetPile = DED_REPORT
                        End If
                    Else
                        If Not USE_STEEL_INDS Is Nothing Then
                            ' The smallest-area passing section is taken when no selection form is
                            ' shown.
                            MININD = USE_STEEL_INDS(0)
                            MyB = RBEAMS(MININD)
                            FINAL_DESIGNATION = RDESIG(MININD)
                            RSHEETS(MININD).Designation = FINAL_DESIGNATION
                            MyS = RSHEETS(MININD)
                            MyS.Designation = FINAL_DESIGNATION
                            DED_REPORT = True
                            Optimize_Steel_SheetPile = DED_REPORT
                        End If
                    End If
                End If
            End If

        End Function


        ''' <summary>
        ''' Collects the sections with 0 &lt; StressCheck &lt;= 1, sorts them by steel area ascending and
        ''' builds one label line per section. MyList, MyArea and tempString stay aligned
        ''' throughout. If no section qualifies, all three arrays are left as passed in.
        ''' </summary>
        Public Sub SortSteelBeamRedesignList(ByRef MyList() As Integer, ByRef MyBM() As SheetPile, ByRef MyCH() As Beam_Check, ByRef MyArea() As Double, ByRef nMax As Integer, ByRef tempString() As String, _
                ByRef MyI As ProjectInformation, ByRef BEAM_DES() As String)
            Dim i, J As Integer
            Dim GOOD As Boolean
            Dim greg_Area As Double
            Dim N As Integer = -1
            Dim tempS As String

            ' MyBM and MyCH must share the same bounds, and index i also addresses BEAM_DES.
            For i = 0 To MyBM.GetUpperBound(0)
                GOOD = True
                ' A section is kept only when 0 < StressCheck <= 1; zero or negative values are
                ' treated as not analysed.
                If MyCH(i).StressCheck > 1 Or MyCH(i).StressCheck <= 0 Then GOOD = False
                If GOOD = True Then
                    N += 1
                    ' The output arrays grow one entry per passing section, so any contents the
                    ' caller passed are replaced up to N.
                    ReDim Preserve MyList(0 To N)
                    ReDim Preserve MyArea(0 To N)
                    ReDim Preserve tempString(0 To N)

                    greg_Area = MyBM(i).A

                    ' MyList keeps the original index so callers can reach the section in MyBM,
                    ' MyCH and BEAM_DES after sorting.
                    MyList(N) = i
                    MyArea(N) = greg_Area

                    tempS = ""
                    tempS = "Asteel= " & Math.Round(MyArea(N), MyI.RoundA) & " " & MyI.UnitA
                    ' PadRight only pads short texts; a longer area text is not cut, so later
                    ' columns may not line up.
                    tempS = tempS.PadRight(12)
                    tempS &= ", Section: " & BEAM_DES(i) & ", Sxx= " & Math.Round(MyBM(i).Sxx, 3) & ", Stress check= " & Math.Round(MyCH(i).StressCheck, 3)

                    tempString(N) = tempS
                End If
            Next

            ' Exchange sort: after each pass of J, position i holds the smallest remaining area.
            ' Sections with equal areas come out in no guaranteed order.
            If N > 0 Then 'Implies there are at least 2 elements...
                For i = 0 To N - 1
                    For J = i + 1 To N
                        If MyArea(i) > MyArea(J) Then
                            SwapValues(MyArea(i), MyArea(J))
                            SwapValues(MyList(i), MyList(J))
                            SwapValues(tempString(i), tempString(J))
                        End If
                    Next
                Next

                ' nMax is the last index kept, not a count: nMax 10 with 15 passing sections keeps
                ' 11, and a negative nMax keeps all. A single passing section (N = 0) skips this
                ' trim.
                If nMax >= 0 Then
                    N = System.Math.Min(nMax, N)
                    ReDim Preserve MyList(0 To N)
                    ReDim Preserve MyArea(0 To N)
                    ReDim Preserve tempString(0 To N)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Sorts parallel arrays by area ascending, trims them to index nMax and rebuilds
        ''' tempString as aligned labels. MyArea must be allocated, and MyList and BEAM_DES need at
        ''' least as many entries.
        ''' </summary>
        Public Sub SortListRedesignList(ByRef MyArea() As Double, ByRef MyList() As Integer, ByRef BEAM_DES() As String, ByRef nMax As Integer, ByRef MyI As ProjectInformation, ByRef tempString() As String)
            Dim i, J As Integer
            Dim N As Integer = -1
            N = MyArea.GetUpperBound(0)
            ' The three arrays are swapped together so each area keeps its index and designation.
            If N > 0 Then
                For i = 0 To N - 1
                    For J = i + 1 To N
                        If MyArea(i) > MyArea(J) Then
                            SwapValues(MyArea(i), MyArea(J))
                            SwapValues(MyList(i), MyList(J))
                            SwapValues(BEAM_DES(i), BEAM_DES(J))
                        End If
                    Next
                Next
            End If

            ' When nMax is negative the arrays stay full length and tempString is left as passed.
            If nMax >= 0 Then
                N = System.Math.Min(nMax, N)
                ReDim Preserve MyList(0 To N)
                ReDim Preserve MyArea(0 To N)
                ReDim Preserve BEAM_DES(0 To N)
                ' ReDim without Preserve discards whatever tempString held.
                ReDim tempString(0 To N)
                For i = 0 To N
                    ' The trailing spaces make the text at least 22 characters, so the cut below
                    ' never runs past its end.
                    tempString(i) = "Asteel= " & Math.Round(MyArea(i), MyI.RoundA) & " " & MyI.UnitA & _
                        "                                               "
                    ' Cutting to 22 characters lines up the designation column, e.g. "Asteel= 12.5
                    ' in2" (16 characters) gains six spaces; a longer area text is truncated.
                    tempString(i) = tempString(i).Substring(0, 22)
                    tempString(i) &= ": " & BEAM_DES(i)
                Next
            End If

        End Sub


        ''' <summary>
        ''' Returns True when the wall type uses a steel member, and then may set LbBasic and TYPE;
        ''' for any other type it returns False and leaves both ByRef arguments unchanged.
        ''' </summary>
        Public Function WallUsesSteel(ByRef MyW As Wall, ByRef LbBasic As Double, ByRef TYPE As String) As Boolean
            Dim r As Boolean = False
            Dim sheets As Boolean = False
            Select Case MyW.WallType
                Case 0
                    ' Type 0 counts only without reinforcement and takes its unbraced length from
                    ' the wall's Lb.
                    If MyW.UseReinforcement = False Then
                        r = True
                        LbBasic = MyW.Lb
                    End If

                Case 1
                    r = True
                    ' Sheet types 1 and 8 use a nominal LbBasic of 0.01 and end with TYPE "SHEET".
                    sheets = True
                    LbBasic = 0.01

                Case 2
                    ' Types 2 and 3 count only without reinforcement, with a nominal LbBasic of
                    ' 0.01.
                    If MyW.UseReinforcement = False Then
                        r = True    'include this beam in analysis
                        LbBasic = 0.01
                    End If

                Case 3
                    If MyW.UseReinforcement = False Then
                        r = True    'include this beam in analysis
                        LbBasic = 0.01
                    End If

                Case 5
                    ' Types 5 and 10 keep the caller's LbBasic.
                    r = True

                Case 8
                    r = True
                    sheets = True
                    LbBasic = 0.01

                Case 10
                    ' For type 10 only a WallTypeClassIndex of 48 qualifies.
                    If MyW.WallTypeClassIndex = 48 Then
                        r = True
                    End If
            End Select

            If r = True Then
                If sheets = False Then
                    ' Beam type 1 sets TYPE to "TUBO"; any other beam type leaves TYPE as the
                    ' caller passed it.
                    Select Case MyW.Beam.Type
                        Case 1
                            TYPE = "TUBO"
                        Case Else
                            'IS STEEL
                    End Select
                Else
                    TYPE = "SHEET"
                End If
            End If

            WallUsesSteel = r

        End Function

    End Class

End Module
