''' <summary>
''' Gives each known soil or rock unit an integer code from 0 to 53, and turns a code into a long
''' description, a short name, or a two-way group where 0 is non-clay and 1 is clay. The codes
''' double as array indexes: GenerateKnownSoilArray puts the text for code i in slot i, so a list
''' built from it lines up with the constants. Adding a soil takes a new constant, a matching case
''' in both name functions, NumberOfKnownSoils raised to the new highest code, and a case in
''' ReturnSoilType if the unit is not clay.
''' </summary>
Module MOD_KnownSoils

    Public Class KnownSoil
        ''' <summary>
        ''' Code 0 is the general or undefined case: both name functions label it "Not defined" and
        ''' ReturnSoilType puts it in group 0.
        ''' </summary>
        Public Const GeneralSoil As Integer = 0
        '!!!!!!!!!!!!!!!CLAY!!!!!!!!!!!!!!!!!!!!!!!!!
        Public Const BostonBlueClay As Integer = 1
        ''' <summary>
        ''' Codes don't follow the banner sections: code 7 is a clay crust, code 10 a sand between
        ''' clays, and code 19 a sand under a TILLS banner. Look a code up rather than assume a
        ''' range per soil group.
        ''' </summary>
        Public Const MaineOrganicClay As Integer = 2
        Public Const BangkokClay As Integer = 3
        Public Const AtchafalayaClay As Integer = 4
        Public Const AGS_Clay As Integer = 5
        Public Const Connecticut_Varved_Clay As Integer = 6
        Public Const BostonBlueClay_Crust As Integer = 7
        Public Const LondonClay As Integer = 8
        Public Const SanFranciscoBayMud As Integer = 9
        '!!!!!!!!!!!!!!!SAND!!!!!!!!!!!!!!!!!!!!!!!!!
        Public Const ColmaSand As Integer = 10
        '!!!!!!!!!!!!!!!CLAY!!!!!!!!!!!!!!!!!!!!!!!!!
        Public Const PotomacGroupClay As Integer = 11
        Public Const ChicagoClay As Integer = 12
        '!!!!!!!!!!!!!!!SIL or PEAT!!!!!!!!!!!!!!!!!!!!!!!!!
        Public Const FernandoFormation As Integer = 13
        '!!!!!!!!!!!!!!!TILLS!!!!!!!!!!!!!!!!!!!!!!!!!
        Public Const GlacialTill As Integer = 14
        Public Const Fill As Integer = 15
        Public Const LowerBayMud As Integer = 16
        Public Const OldBayClayCrust As Integer = 17
        Public Const OldBayClay As Integer = 18
        '!!!!!!!!!!!!!!!TILLS!!!!!!!!!!!!!!!!!!!!!!!!!
        Public Const ThanetSand As Integer = 19
        Public Const LodgementTILL As Integer = 20
        ''' <summary>
        ''' From here to code 35 the constants have no As clause. Their values still run on from 20
        ''' without gaps.
        ''' </summary>
        Public Const Gault_formation = 21
        Public Const White_chalk_subgroup = 22
        Public Const Crag_group = 23
        Public Const Hodder_mudstone_formation = 24
        Public Const MMG_Mudstone = 25
        Public Const MMG_Sandstone = 26
        Public Const MMG_Siltstone = 27
        Public Const MMG_Gypsum = 28
        Public Const Lambeth_group_WRB = 29
        Public Const Lambeth_group_UPR = 30
        Public Const Lambeth_group_Clay = 31
        Public Const Lambeth_group_SandGravel = 32
        Public Const Upper_limestone_formation_UK = 33
        Public Const Colluvium = 34
        Public Const BoulderClay = 35
        Public Const Oxford_clay As Integer = 36
        Public Const LGS_Lower_greensand_group As Integer = 37
        Public Const Ampthill_clay As Integer = 38
        Public Const COD_Coombe_deposits As Integer = 39
        Public Const TPGR_Taplow_gravel_member As Integer = 40
        Public Const KC_Kimmeridge_clay As Integer = 41
        Public Const TFD_Tidal_flat_deposits As Integer = 42
        Public Const BA_Barton_group As Integer = 43
        Public Const EN_Enville_member As Integer = 44
        Public Const TRD_Tidal_River_Or_Creek_deposits As Integer = 45
        Public Const Loam As Integer = 46
        Public Const PUMC_Mudstone As Integer = 47
        Public Const PUMC_Siltstone As Integer = 48
        Public Const Headon_hill_formation As Integer = 49
        Public Const Headon_hill_formation_Fishbourne_beds As Integer = 50
        Public Const Headon_hill_formation_Cliff_End_Member As Integer = 51
        Public Const Headon_hill_formation_Nettlestone_member As Integer = 52
        ''' <summary>
        ''' This is the highest code. NumberOfKnownSoils below must stay equal to it, because
        ''' GenerateKnownSoilArray uses it as an array upper bound, not as a count.
        ''' </summary>
        Public Const Headon_hill_formation_Osbourne_beds As Integer = 53

        '---------------ADD NEXT----------------------------------------
        Public Const NumberOfKnownSoils As Integer = 53
        '---------------------------------------------------------------
        Public Shared Function ReturnDescription(ByRef Type As Integer) As String
            ' Select Case matches by value, so listing case 7 after case 1 changes nothing. Every
            ' code from 0 to 53 has its own case.
            Select Case Type
                Case 0 : Return "Not defined"
                Case 1 : Return "Boston blue clay"
                Case 7 : Return "Boston blue clay crust"
                Case 2 : Return "Maine organic clay"
                Case 3 : Return "Bangkok clay"
                Case 4 : Return "Atchafalaya clay"
                Case 5 : Return "AGS clay"
                Case 6 : Return "Connecticut varved clay"
                Case 8 : Return "London Clay"
                Case 9 : Return "San Francisco Bay Mud"
                Case 10 : Return "Colma Sand"
                Case 11 : Return "Potomac Group Clay"
                Case 12 : Return "Chicago Lake Clay"
                Case 13 : Return "Fernando Formation"
                Case 14 : Return "Glacial till"
                Case 15 : Return "Fill"
                Case 16 : Return "Lower Bay Mud"
                Case 17 : Return "Old Bay Clay Crust"
                Case 18 : Return "Old Bay Clay"
                Case 19 : Return "Thanet Sand"
                Case 20 : Return "Lodgement Till"
                Case 21 : Return "Gault Formation"
                Case 22 : Return "White Chalk Subgroup"
                Case 23 : Return "Crag Group"
                Case 24 : Return "Hodder Mudstone Formation"
                Case 25 : Return "Mercia Mudstone Group - Mudstone"
                Case 26 : Return "Mercia Mudstone Group - Sandstone"
                Case 27 : Return "Mercia Mudstone Group - Siltstone"
                Case 28 : Return "Mercia Mudstone Group - Gypsum"
                Case 29 : Return "Lambeth Group - Woolwich & Reading Beds"
                Case 30 : Return "Lambeth Group - Upnor Formation"
                Case 31 : Return "Lambeth Group - Clay"
                Case 32 : Return "Lambeth Group - Sand and Gravel"
                Case 33 : Return "Upper Limestone Formation"
                Case 34 : Return "Colluvium"
                Case 35 : Return "Boulder Clay"
                Case 36 : Return "Oxford Clay"
                Case 37 : Return "Lower Greensand Group"
                Case 38 : Return "Ampthill Clay"
                Case 39 : Return "Coombe Deposits"
                Case 40 : Return "Taplow Gravel Member"
                Case 41 : Return "Kimmeridge Clay"
                Case 42 : Return "Tidal Flat Deposits"
                Case 43 : Return "Barton Group"
                Case 44 : Return "Enville Member"
                Case 45 : Return "Tidal River or Creek Deposits"
                Case 46 : Return "Loam"
                Case 47 : Return "PUMC - Mudstone"
                Case 48 : Return "PUMC - Siltstone"
                Case 49 : Return "Headon Hill Formation"
                Case 50 : Return "Headon Hill Formation - Fishbourne Beds"
                Case 51 : Return "Headon Hill Formation - Cliff End Member"
                Case 52 : Return "Headon Hill Formation - Nettlestone Member"
                Case 53 : Return "Headon Hill Formation - Osbourne Beds"


                ' A code outside 0 to 53, such as -1 or 54, gives a single space rather than an
                ' empty string, so a blank check on the raw result sees one character.
                Case Else : Return " "
            End Select
        End Function
        ''' <summary>
        ''' Gives the short label for a code: 26 gives "MMG_S" and 7 gives "BBC-OCR". It covers the
        ''' same codes as ReturnDescription and falls back to the same single space.
        ''' </summary>
        Public Shared Function ReturnPrefferedName(ByRef Type As Integer) As String
            Select Case Type
                Case 0 : Return "Not defined"
                Case 1 : Return "BBC"
                Case 7 : Return "BBC-OCR"
                Case 2 : Return "MOC"
                Case 3 : Return "BNGC"
                Case 4 : Return "ATC"
                Case 5 : Return "AGS-CL"
                Case 6 : Return "CTC"
                Case 8 : Return "LNDC"
                Case 9 : Return "SFBmud"
                Case 10 : Return "CS"
                Case 11 : Return "PGC"
                Case 12 : Return "CL"
                Case 13 : Return "FF"
                Case 14 : Return "GT"
                Case 15 : Return "FILL"
                Case 16 : Return "LBMUD"
                Case 17 : Return "OBCC"
                Case 18 : Return "OBC"
                Case 19 : Return "TAB"
                Case 20 : Return "LTILL"
                Case 21 : Return "GLT"
                Case 22 : Return "WHCK"
                Case 23 : Return "CRAG"
                Case 24 : Return "HOM"
                Case 25 : Return "MMG"
                Case 26 : Return "MMG_S"
                Case 27 : Return "MMG_SI"
                Case 28 : Return "MMG_G"
                Case 29 : Return "LMBE_WRB"
                Case 30 : Return "LMBE_UPR"
                Case 31 : Return "LMBE_C"
                Case 32 : Return "LMBE_SG"
                Case 33 : Return "ULGS"
                Case 34 : Return "COLV"
                Case 35 : Return "BOC"
                Case 36 : Return "OXC"
                Case 37 : Return "LGS"
                Case 38 : Return "AMC"
                Case 39 : Return "COD"
                Case 40 : Return "TPGR"
                Case 41 : Return "KC"
                Case 42 : Return "TFD"
                Case 43 : Return "BA"
                Case 44 : Return "EN"
                Case 45 : Return "TRD"
                Case 46 : Return "LOAM"
                Case 47 : Return "PUMC_M"
                Case 48 : Return "PUMC_SI"
                Case 49 : Return "HEHI"
                Case 50 : Return "HEHI_FIS"
                Case 51 : Return "HEHI_CLF"
                Case 52 : Return "HEHI_NTL"
                Case 53 : Return "HEHI_OSB"


                Case Else : Return " "
            End Select
        End Function
        ''' <summary>
        ''' Splits codes into two groups. Codes 0, 10, 13, 14 and 15 return 0; every other Integer
        ''' returns 1, including negative values and codes above 53, so an unknown code lands in the
        ''' clay group.
        ''' </summary>
        Public Shared Function ReturnSoilType(ByRef TYPE As Integer) As Integer
            Dim SoilType As Integer = 1 '1-clay
            Select Case TYPE
                ' Only these five codes map to group 0. A new non-clay code needs its own case
                ' here, or it falls into group 1.
                Case 0 : Return 0
                Case 10 : Return 0
                Case 13 : Return 0
                Case 14 : Return 0
                Case 15 : Return 0
                Case Else : Return SoilType
            End Select
        End Function
        ''' <summary>
        ''' Builds a lookup array for lists: OptFull True gives descriptions and False gives short
        ''' names. Element i holds the text for code i.
        ''' </summary>
        Public Shared Function GenerateKnownSoilArray(ByVal OptFull As Boolean) As String()
            If OptFull Then
                ' A Dim with upper bound 53 makes 54 slots, 0 to 53, so every code including 0
                ' fits and no slot is left Nothing.
                Dim OUT(NumberOfKnownSoils) As String
                For i = 0 To NumberOfKnownSoils
                    ' For example, OUT(26) becomes "Mercia Mudstone Group - Sandstone". The loop
                    ' never reaches Case Else, because every index has a case.
                    OUT(i) = ReturnDescription(i)
                Next
                Return OUT
            Else
                Dim OUT(NumberOfKnownSoils) As String
                For i = 0 To NumberOfKnownSoils
                    ' Same bounds as the full branch: OUT(26) becomes "MMG_S" and OUT(0) becomes
                    ' "Not defined".
                    OUT(i) = ReturnPrefferedName(i)
                Next
                Return OUT
            End If


        End Function

    End Class

End Module
