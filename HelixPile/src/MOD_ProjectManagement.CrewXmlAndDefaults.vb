' Serializes construction crew hierarchies to and from XML, and builds or copies a default
' construction team. A team holds general crews, each general crew holds sub-crews, and each
' sub-crew holds an array of Crew entries plus a parallel Ncrews integer array. The write and read
' routines for each level call the routine for the level below. Array sizes travel as a Number
' element holding the upper bound, written before the child elements; the readers ReDim to that
' bound and then fill slots in document order. SetDefaultConstructionTeam fills all three levels
' through SetDefaultCrew, whose type and sub-type numbers select a fixed table of crew data priced
' from a COST object.
Imports System.Xml


Partial Module MOD_ProjectManagement


    ''' <summary>
    ''' Copies each recognised child element of wn into C by its local name. Unrecognised elements
    ''' are skipped, and fields with no element keep their current values. Text fields take
    ''' InnerText as is, while HasMAT goes through CBool, so text that is neither Boolean nor
    ''' numeric throws.
    ''' </summary>
    Public Sub ReadCrewXML(ByRef wn As XmlNode, ByRef C As Crew)

        For Each xx1 As XmlNode In wn.ChildNodes
            Select Case xx1.LocalName
                Case "Name"
                    C.Name = xx1.InnerText
                Case "DES"
                    C.DES = xx1.InnerText
                Case "GenType"
                    C.GenType = xx1.InnerText
                Case "SubType"
                    C.SubType = xx1.InnerText

                Case "MAT"
                    C.MAT = xx1.InnerText
                Case "INST"
                    C.INST = xx1.InnerText
                Case "UN"
                    C.UN = xx1.InnerText
                Case "PROD"
                    C.PROD = xx1.InnerText


                Case "HasMAT" : C.HasMAT = CBool(xx1.InnerText)
                Case "IsActive" : ReadBooleanArrayFromXML(xx1, C.IsActive)

            End Select
        Next
    End Sub
    ''' <summary>
    ''' Writes one general crew as an element named GENNAME with ID as an attribute, then its scalar
    ''' settings, its IsActive array and, when it has sub-crews, a SubCrews block. The element order
    ''' is what ReadGeneralCrewXML relies on: Number comes before the SubCrew entries.
    ''' </summary>
    Public Sub WriteGeneralCrewToXML(ByRef wn As XmlWriter, ByRef C As GeneralCrew, ByRef GENNAME As String, ByRef ID1 As String)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID1)
        wn.WriteElementString("GenType", C.GenType)
        wn.WriteElementString("EF0", C.EF0)
        wn.WriteElementString("EF1", C.EF1)
        wn.WriteElementString("UseEFF", C.UseEFF)

        WriteBooleanArrayToXM(wn, "IsActive", C.IsActive, "array")

        ' With no sub-crews the whole SubCrews block is left out, and the reader then leaves
        ' SubCrews as Nothing.
        If (Not C.SubCrews Is Nothing) Then
            wn.WriteStartElement("SubCrews")


            ' Number holds the upper bound, not the count: eight sub-crews write 7, and the
            ' reader's ReDim(7) again gives eight slots.
            Dim Nsc As Integer = C.SubCrews.GetUpperBound(0)


            wn.WriteElementString("Number", Nsc)
            For IC = 0 To C.SubCrews.GetUpperBound(0)
                ' Each sub-crew's ID attribute is its index IC, converted to text for the ByRef
                ' String parameter.
                WriteSubCrewToXML(wn, C.SubCrews(IC), "SubCrew", IC)
            Next

            wn.WriteEndElement()
        End If

        wn.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Rebuilds a general crew from the element that WriteGeneralCrewToXML produces. SubCrews is
    ''' cleared first, so a crew read without a SubCrews block does not keep sub-crews from its
    ''' previous contents. Other fields keep their old values when their elements are absent.
    ''' </summary>
    Public Sub ReadGeneralCrewXML(ByRef wn As XmlNode, ByRef C As GeneralCrew)
        Dim Ncrew As Integer
        C.SubCrews = Nothing
        For Each xx1 As XmlNode In wn.ChildNodes
            Select Case xx1.LocalName
                Case "GenType"
                    C.GenType = xx1.InnerText
                Case "EF0" : C.EF0 = CInt(xx1.InnerText)
                Case "EF1" : C.EF1 = CInt(xx1.InnerText)
                Case "UseEFF" : C.UseEFF = CBool(xx1.InnerText)

                Case "IsActive" : ReadBooleanArrayFromXML(xx1, C.IsActive)

                Case "SubCrews"

                    ' Count_SubCrew starts at -1 so the first SubCrew lands in slot 0. Slots are
                    ' filled in document order, and the ID attribute is not consulted.
                    Dim Count_SubCrew = -1
                    For Each xx2 As XmlNode In xx1.ChildNodes
                        Select Case xx2.LocalName
                            Case "Number"
                                ' Number must come before any SubCrew element so the array exists
                                ' when slots are filled. The text is converted implicitly to
                                ' Integer, and a negative Number leaves SubCrews as Nothing.
                                Ncrew = xx2.InnerText
                                If (Ncrew >= 0) Then
                                    ReDim C.SubCrews(Ncrew)
                                End If
                            Case "SubCrew"
                                Count_SubCrew += 1
                                ReadSubCrewXML(xx2, C.SubCrews(Count_SubCrew))
                        End Select
                    Next

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Writes a sub-crew as GENNAME with an ID attribute, then a Number element holding the Crews
    ''' upper bound, then the Ncrews array, then one Crew element per slot.
    ''' </summary>
    Public Sub WriteSubCrewToXML(ByRef wn As XmlWriter, ByRef c As SubCrew, ByRef GENNAME As String, ByRef ID As String)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)


        ' -1 marks a missing Crews array, so the reader skips its ReDim and no Crew elements
        ' follow.
        Dim Ncrew As Integer = -1
        If (Not c.Crews Is Nothing) Then Ncrew = c.Crews.GetUpperBound(0)

        wn.WriteElementString("Number", Ncrew)
        WriteIntegerArrayToXML(wn, "Ncrews", c.Ncrews, "all")


        If (Ncrew >= 0) Then

            For IC = 0 To Ncrew
                WriteCrewToXML(wn, c.Crews(IC), "Crew", IC)
            Next

        End If
        wn.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Reverses WriteSubCrewToXML. Ncrews is cleared before reading, so an absent Ncrews element
    ''' leaves it Nothing. Crews is only replaced when a Number of 0 or more is read.
    ''' </summary>
    Public Sub ReadSubCrewXML(ByRef wn As XmlNode, ByRef c As SubCrew)

        Dim Ncrew As Integer
        Dim Iword As Integer = -1
        c.Ncrews = Nothing
        For Each xx1 As XmlNode In wn.ChildNodes
            Select Case xx1.LocalName
                Case "Number"
                    Ncrew = xx1.InnerText
                    If (Ncrew >= 0) Then ReDim c.Crews(Ncrew)
                Case "Ncrews"
                    ReadIntegerArrayFromXML(xx1, c.Ncrews)

                ' Iword counts Crew elements from -1, so the first goes to slot 0. This depends on
                ' Number having sized Crews beforehand.
                Case "Crew" : Iword += 1 : ReadCrewXML(xx1, c.Crews(Iword))

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Resets T to default schedule settings and a fixed crew layout: general crew 0 gets eight
    ''' sub-crews, and crews 1 and 2 get four each. Each sub-crew starts with one crew whose Ncrews
    ''' entry is 1. Crew data comes from SetDefaultCrew, with the group index as Type and the
    ''' sub-crew index as SubType, so these loop bounds must match its cases. Afterwards the team is
    ''' resized for the staging of DS, and each stage is reset.
    ''' </summary>
    Public Sub SetDefaultConstructionTeam(ByRef DC As COST, ByRef T As ConstructionTeam, ByRef MyI As ProjectInformation, ByRef DS As DesignSection)

        T.EXC_ChargeDownTime = False
        T.EXC_Toverlap = 10.0
        T.Use_EXC_Overlap = True

        ' Four shift levels, index 0 to 3. The cost factor rises (1.0, 1.25, 1.5, 2.0) as the
        ' efficiency percentage falls (100, 90, 80, 70).
        ReDim Preserve T.SHIFT_Cost_F(3)
        ReDim Preserve T.SHIFT_EFF(3)
        ReDim Preserve T.SHIFT_EFF_USE(3)

        T.SHIFT_Cost_F(0) = 1.0
        T.SHIFT_Cost_F(1) = 1.25
        T.SHIFT_Cost_F(2) = 1.5
        T.SHIFT_Cost_F(3) = 2.0

        T.SHIFT_EFF(0) = 100.0
        T.SHIFT_EFF(1) = 90.0
        T.SHIFT_EFF(2) = 80.0
        T.SHIFT_EFF(3) = 70.0

        T.SHIFT_EFF_USE(0) = True
        T.SHIFT_EFF_USE(1) = True
        T.SHIFT_EFF_USE(2) = True
        T.SHIFT_EFF_USE(3) = True


        T.TB_ChargeDownTime = False
        T.Slabs_Tcuring = 7.0
        T.SLABS_UseCuring = True
        T.Use_Wall_Delay_ALL = True
        T.Use_Wall_CONC_Delay = True
        T.Wall_Tdelay = 10.0

        T.SHIFTS_REG = 1.0
        T.SHIFTS_SAT = 1
        T.SHIFTS_SUN = 1
        T.SAT_WORK = False
        T.SUN_WORK = False

        T.OVER_REG = 1.25
        T.OVER_REG_USE = True
        T.OVER_SAT = 1.5
        T.OVER_SAT_USE = True
        T.OVER_SUN = 2.0
        T.OVER_SUN_USE = True

        ReDim T.Crews(2)


        Dim I1 As Integer = 0

        For I = 0 To 2


            T.Crews(I).GenType = I

            ' UnitSystem 1 keeps 500 and 2500. Any other value scales both by 0.092903, giving
            ' 46.4515 and 232.2575 before conversion to the fields' type.
            If (MyI.UnitSystem = 1) Then
                T.Crews(I).EF0 = 500
                T.Crews(I).EF1 = 2500
            Else
                T.Crews(I).EF0 = 500 * 0.092903
                T.Crews(I).EF1 = 2500 * 0.092903
            End If
            T.Crews(I).UseEFF = True
        Next


        I1 = 0

        ' Group 0 sub-crews 0 to 7 match the eight Type 0 cases in SetDefaultCrew.
        ReDim T.Crews(I1).SubCrews(7)

        For I2 = 0 To 7

            ReDim Preserve T.Crews(I1).SubCrews(I2).Ncrews(0)
            ReDim Preserve T.Crews(I1).SubCrews(I2).Crews(0)

            T.Crews(I1).SubCrews(I2).Ncrews(0) = 1

            SetDefaultCrew(T.Crews(I1).SubCrews(I2).Crews(0), DC, I1, I2, MyI)

        Next


        I1 = 1

        ReDim T.Crews(I1).SubCrews(3)

        For I2 = 0 To 3

            ReDim Preserve T.Crews(I1).SubCrews(I2).Ncrews(0)
            ReDim Preserve T.Crews(I1).SubCrews(I2).Crews(0)

            T.Crews(I1).SubCrews(I2).Ncrews(0) = 1

            SetDefaultCrew(T.Crews(I1).SubCrews(I2).Crews(0), DC, I1, I2, MyI)

        Next


        ' Sub-crew 0 of group 1 gets a second crew slot filled with the same Type 1, SubType 0
        ' defaults, with an Ncrews entry of 2 against 1 for the first slot.
        ReDim Preserve T.Crews(I1).SubCrews(0).Crews(1)
        ReDim Preserve T.Crews(I1).SubCrews(0).Ncrews(1)

        SetDefaultCrew(T.Crews(I1).SubCrews(0).Crews(1), DC, 1, 0, MyI)
        T.Crews(I1).SubCrews(0).Ncrews(1) = 2

        I1 = 2

        ReDim T.Crews(I1).SubCrews(3)

        For I2 = 0 To 3

            ReDim T.Crews(I1).SubCrews(I2).Ncrews(0)
            ReDim Preserve T.Crews(I1).SubCrews(I2).Crews(0)

            T.Crews(I1).SubCrews(I2).Ncrews(0) = 1

            SetDefaultCrew(T.Crews(I1).SubCrews(I2).Crews(0), DC, I1, I2, MyI)

        Next


        ' Stage sizing uses only the first staging entry of DS.
        Redim_ContructionTeamForStages(T, DS.Staging(0).S)

        Dim DNS As Integer = DS.GetNumberOfStages()

        ' Runs from stage 0 through GetNumberOfStages inclusive, calling
        ' Reset_ConstructionTeamActive with False for each stage.
        For [IS] = 0 To DNS
            Reset_ConstructionTeamActive([IS], T, False)
        Next

    End Sub

    ''' <summary>
    ''' Fills one crew from a fixed table keyed by Type and SubType, taking installation cost from
    ''' the matching part of DC and the unit label from MyI.UnitSystem. MAT is zeroed and HasMAT
    ''' cleared up front, and only Type 1, SubType 2 (structural backfill) sets both. Pairs with no
    ''' case keep only GenType, SubType, MAT and HasMAT from this call. PROD values are the same in
    ''' both unit systems.
    ''' </summary>
    Public Sub SetDefaultCrew(ByRef C As Crew, ByRef DC As COST, ByVal Type As Integer, ByVal SubType As Integer, ByRef MyI As ProjectInformation)

        C.GenType = Type
        C.SubType = SubType

        C.MAT = 0.0 : C.HasMAT = False
        Dim UY, US, UT As String
        ' Only UnitSystem 1 and 2 are handled; any other value leaves UY, US and UT as Nothing, so
        ' C.UN is set to Nothing.
        Select Case MyI.UnitSystem
            Case 1
                UY = "C.Y."
                US = "ft"
                UT = "Ton"
            Case 2
                UY = "m3"
                US = "m"
                UT = "Ton"
        End Select


        Select Case Type
            Case 0
                Select Case SubType
                    Case 0 'Soldier pile hammer & crew (5777#/8 hr. day)
                        C.ID = "2450-600-0800" : C.DES = "B-19A" : C.INST = DC.C_WALL.SP_INST(0) : C.Name = "Soldier pile hammer & crew" : C.UN = US : C.PROD = 590
                    Case 1
                        C.ID = "2450-950-0900" : C.DES = "B-44" : C.INST = DC.C_WALL.SP_INST(1) : C.Name = "Soldier pile drill rig & crew" : C.UN = US : C.PROD = 230
                    Case 2 'Sheet pile hammer & crew
                        C.ID = "02250-400-0900" : C.DES = "B-40" : C.INST = DC.C_WALL.SHP_INST(0) : C.Name = "Sheet pile hammer & crew" : C.UN = UT : C.PROD = 21.2
                    Case 3 'Sheet pile hammer & crew
                        C.ID = "02250-400-0800" : C.DES = "B-40" : C.INST = DC.C_WALL.SHP_INST(1) : C.Name = "Sheet pile hammer & crew" : C.UN = UT : C.PROD = 21.2

                    Case 4 'Secant pile rig & crew
                        C.ID = "02465-800-0200" : C.DES = "B-43" : C.INST = DC.C_WALL.SCP_INST(0) : C.Name = "Secant pile rig & crew" : C.UN = US : C.PROD = 150
                    Case 5 'Tangent pile rig & crew
                        C.ID = "02465-800-0200" : C.DES = "B-43" : C.INST = DC.C_WALL.SCP_INST(1) : C.Name = "Tangent pile rig & crew" : C.UN = US : C.PROD = 200

                    Case 6 'SWSoil rig & crew
                        C.ID = "SW-SOIL1" : C.DES = "B-SW-SOIL" : C.INST = DC.C_WALL.SW_Trench_SOIL : C.Name = "Diaphragm wall rig & crew in soil" : C.UN = UY : C.PROD = 22.2


                    Case 7 'SWROCK Chisel & extractor & slab extractor
                        C.ID = "SW-ROCK1" : C.DES = "B-SW-ROCK" : C.INST = DC.C_WALL.SW_Trench_ROCK : C.Name = "Diaphragm wall chisel & crew" : C.UN = UY : C.PROD = 2.0

                End Select

            Case 1
                Select Case SubType
                    Case 0 'Crawler mounted hydraulic Backhoe
                        C.ID = "02300" : C.DES = "B-12C" : C.INST = DC.C_EXC.S_L : C.Name = "Hydraulic backhoe, crawler mounted for soil" : C.UN = UY : C.PROD = 100
                    Case 1 'Crawler mounted BRH for rock
                        C.ID = "02300" : C.DES = "A-8" : C.INST = DC.C_EXC.R_L : C.Name = "Hydraulic Ram rock breaker, crawler mounted" : C.UN = UY : C.PROD = 15


                    Case 2 'Backfill & compact with sheepsfoot roller
                        C.ID = "02300-210-4050" : C.DES = "B-10A" : C.MAT = DC.C_EXC.B_M : C.INST = DC.C_EXC.B_L : C.Name = "Backfill structural" : C.UN = UY : C.PROD = 550 : C.HasMAT = True

                    Case 3 'Hauling 12 C.Y. truck
                        C.ID = "02300-490-0550" : C.DES = "B-34B" : C.INST = DC.C_EXC.H_E : C.Name = "HAULING 12 CY TRUCK 10mi Round Trip" : C.UN = UY : C.PROD = 58
                End Select
            Case 2
                Select Case SubType
                    Case 0 'Tieback rig, 6-in Diam. in soil
                        ' Tieback installation cost is picked from the SC and RC arrays by the
                        ' soil and rock type indexes stored in DC.C_TB.
                        C.ID = "02260-200-2700" : C.DES = "B-46S" : C.INST = DC.C_TB.SC(DC.C_TB.S_Type) : C.Name = "Tieback rig, 6-in Diam. in soil" : C.UN = US : C.PROD = 63
                    Case 1 'Tieback rig, 6-in Diam. in rock
                        C.ID = "02260-200-2700" : C.DES = "B-46R" : C.INST = DC.C_TB.RC(DC.C_TB.R_Type) : C.Name = "Tieback rig, 6-in Diam. in rock" : C.UN = US : C.PROD = 60

                    Case 2 'STRUT
                        C.ID = " " : C.DES = "B-STR" : C.INST = DC.C_STR.INST : C.Name = "Strut installation crane & crew" : C.UN = UT : C.PROD = 50
                    Case 3 'SLAB
                        C.ID = "03300-700-1600" : C.DES = "C-20" : C.INST = DC.C_SLB.C_INST : C.Name = "Concrete placement" : C.UN = UY : C.PROD = 160
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Copies T1 into T2 in two passes. The first pass sizes T2's shift arrays and its crew,
    ''' sub-crew, Crews and Ncrews arrays to T1's upper bounds; the second copies each Ncrews entry
    ''' and Crew element. T1 must have SubCrews and Crews arrays for every general crew, because the
    ''' first pass has no exception handling.
    ''' </summary>
    Public Sub CopyConstructionTeam(ByRef T1 As ConstructionTeam, ByRef T2 As ConstructionTeam)

        Dim I, Nc, NS, [IS], Ncc, c As Integer


        T2.EXC_ChargeDownTime = T1.EXC_ChargeDownTime
        T2.EXC_Toverlap = T1.EXC_Toverlap
        T2.Use_EXC_Overlap = T1.Use_EXC_Overlap


        NS = T1.SHIFT_Cost_F.GetUpperBound(0)
        ReDim Preserve T2.SHIFT_Cost_F(NS)
        ReDim Preserve T2.SHIFT_EFF(NS)
        ReDim Preserve T2.SHIFT_EFF_USE(NS)

        For I = 0 To NS

            T2.SHIFT_Cost_F(I) = T1.SHIFT_Cost_F(I)
            T2.SHIFT_EFF(I) = T1.SHIFT_EFF(I)
            T2.SHIFT_EFF_USE(I) = T1.SHIFT_EFF_USE(I)

        Next


        T2.TB_ChargeDownTime = T1.TB_ChargeDownTime

        T2.Slabs_Tcuring = T1.Slabs_Tcuring
        T2.SLABS_UseCuring = T1.SLABS_UseCuring

        T2.Use_Wall_Delay_ALL = T1.Use_Wall_Delay_ALL
        T2.Use_Wall_CONC_Delay = T1.Use_Wall_CONC_Delay
        T2.Wall_Tdelay = T1.Wall_Tdelay


        T2.SHIFTS_REG = T1.SHIFTS_REG
        T2.SHIFTS_SAT = T1.SHIFTS_SAT
        T2.SHIFTS_SUN = T1.SHIFTS_SUN
        T2.SAT_WORK = T1.SAT_WORK
        T2.SUN_WORK = T1.SUN_WORK


        T2.OVER_REG = T1.OVER_REG
        T2.OVER_REG_USE = T1.OVER_REG_USE
        T2.OVER_SAT = T1.OVER_SAT
        T2.OVER_SAT_USE = T1.OVER_SAT_USE
        T2.OVER_SUN = T1.OVER_SUN
        T2.OVER_SUN_USE = T1.OVER_SUN_USE


        Nc = T1.Crews.GetUpperBound(0)

        ' Crews is redimensioned without Preserve, discarding T2's earlier general-crew entries.
        ' Only GenType, UseEFF, EF0, EF1 and the sub-crew arrays are then set on each entry.
        ReDim T2.Crews(Nc)

        For I = 0 To Nc

            NS = T1.Crews(I).SubCrews.GetUpperBound(0)
            ReDim Preserve T2.Crews(I).SubCrews(NS)

            T2.Crews(I).GenType = T1.Crews(I).GenType
            T2.Crews(I).UseEFF = T1.Crews(I).UseEFF
            T2.Crews(I).EF0 = T1.Crews(I).EF0
            T2.Crews(I).EF1 = T1.Crews(I).EF1


            For [IS] = 0 To NS

                Ncc = T1.Crews(I).SubCrews([IS]).Crews.GetUpperBound(0)

                ReDim Preserve T2.Crews(I).SubCrews([IS]).Crews(Ncc)
                ReDim Preserve T2.Crews(I).SubCrews([IS]).Ncrews(Ncc)

            Next

        Next


        Try

            For I = 0 To Nc
                NS = T2.Crews(I).SubCrews.GetUpperBound(0)
                For [IS] = 0 To NS
                    Ncc = T2.Crews(I).SubCrews([IS]).Crews.GetUpperBound(0)
                    For c = 0 To Ncc
                        ' Each element copy has its own Try, so a failure shows the exception in a
                        ' message box and the loop continues with the next crew. The outer Try
                        ' silently swallows anything else.
                        Try

                            T2.Crews(I).SubCrews([IS]).Ncrews(c) = T1.Crews(I).SubCrews([IS]).Ncrews(c)
                            T2.Crews(I).SubCrews([IS]).Crews(c) = T1.Crews(I).SubCrews([IS]).Crews(c)
                        Catch ex As Exception
                            MsgBox(ex.ToString())
                        End Try
                    Next
                Next
            Next

        Catch ex As Exception

        End Try


    End Sub


End Module
