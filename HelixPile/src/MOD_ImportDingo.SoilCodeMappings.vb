' Translates short geology codes into readable names and into BH_KnownSoils values, and turns
' those values back into codes, using four independent Select Case lookup tables in a partial
' DingoImporter class. GetGeologyKnownSoil and GetMainCodeFromKnownSoil work as a forward and
' reverse pair, but they are not exact inverses: several codes share one soil value, and some soil
' values have no reverse case. GetGeologySecondaryCode handles underscore-prefixed suffixes
' separately and is the only lookup that upper-cases its input. No state is shared, so the methods
' can be called in any order. Each one returns a fallback value for a string or number it does not
' list.
Partial Module MOD_ImportDingo

    Partial Public Class DingoImporter


#Region "Soil Code Mappings"

        ''' <summary>
        ''' Converts a main geology code to its corresponding full description.
        ''' </summary>
        ''' <param name="mainCode">The main geology code (e.g., "TOP", "TILL").</param>
        ''' <returns>A string containing the full standardized geology name.</returns>
        Public Function GetGeologyFullDescription(mainCode As String) As String
            ' The code is matched exactly as passed, with no trimming or upper-casing here (unlike
            ' GetGeologySecondaryCode), so " TOP" with a leading space falls to Case Else. A
            ' Nothing code compares as an empty string in VB and lands there too. Only plain main
            ' codes are listed, so the HEHI_ sub-codes that GetGeologyKnownSoil accepts get the
            ' fallback text here.
            Select Case mainCode
                Case "TOP"
                    Return "Top soil"
                Case "MGR"
                    Return "Made ground"
                Case "HEAD"
                    Return "Head"
                Case "TRD"
                    Return "Tidal river or creek deposits"
                Case "RTD"
                    Return "River terrace deposits"
                Case "ALV"
                    Return "Alluvium"
                Case "ITDU"
                    Return "Intertidal deposits"
                Case "BOC"
                    Return "Boulder clay"
                Case "SUPD"
                    Return "Superficial deposits"
                Case "LTILL"
                    Return "Lodgement till"
                Case "TILL"
                    Return "Glacial till"
                Case "GLT"
                    Return "Gault formation"
                Case "WHCK"
                    Return "White chalk subgroup"
                Case "CRAG"
                    Return "Crag group"
                Case "HOM"
                    Return "Hodder mudstone formation"
                Case "LC"
                    Return "London clay"
                Case "MMG"
                    Return "Mercia mudstone group"
                Case "UEXG"
                    Return "Uknown igneous"
                Case "TAB"
                    Return "Thanet formation"
                Case "LMBE"
                    Return "Lambeth group"
                Case "LMBE_WRB"
                    Return "Lambeth group woolidge and reading group"
                Case "LMBE_UPR"
                    Return "Lambeth group Upnor formation"
                Case "LMBE_C"
                    Return "Lambeth group clay"
                Case "ULGS"
                    Return "Upper limestone formation"
                Case "COLV"
                    Return "Colluvium"
                Case "HEHI"
                    Return "Headon hill formation"
                Case "OXC"
                    Return "Oxford clay"
                Case "LGS"
                    Return "Lower greensand group"
                Case "AMC"
                    Return "Ampthill clay"
                Case "COD"
                    Return "Coombe deposits"
                Case "TPGR"
                    Return "Taplow gravel member"
                Case "KC"
                    Return "Kimmeridge clay"
                Case "TFD"
                    Return "Tidal flat deposits"
                Case "BA"
                    Return "Barton group"
                Case "EN"
                    Return "Enville member"
                ' Any unlisted code, including an empty one, yields this fixed fallback text
                ' rather than an exception, so callers get a string for every input.
                Case Else
                    Return "Unkown"
            End Select
        End Function

        ''' <summary>
        ''' Shared lookup from a main code to a BH_KnownSoils value returned as Integer; unlike the
        ''' description lookup it needs no importer instance. It covers the same codes as
        ''' GetGeologyFullDescription plus four HEHI_ sub-codes, and it matches codes exactly as
        ''' passed.
        ''' </summary>
        Shared Function GetGeologyKnownSoil(mainCode As String) As Integer
            Select Case mainCode
                ' "TOP", "MGR" and "SUPD" all give Top_soil, so after a round trip through
                ' GetMainCodeFromKnownSoil each of them comes back as "TOP". For example, "MGR"
                ' gives Top_soil, which gives "TOP".
                Case "TOP"
                    Return BH_KnownSoils.Top_soil
                Case "MGR"
                    Return BH_KnownSoils.Top_soil
                Case "HEAD"
                    Return BH_KnownSoils.Head
                Case "TRD"
                    Return BH_KnownSoils.Tidal_river_or_creek_deposits
                Case "RTD"
                    Return BH_KnownSoils.River_terrace_deposits
                Case "ALV"
                    Return BH_KnownSoils.Alluvium
                ' "ALV" and "ITDU" both give Alluvium. GetMainCodeFromKnownSoil has no Alluvium
                ' case, so either code turns into "UNK" on the way back.
                Case "ITDU"
                    Return BH_KnownSoils.Alluvium
                Case "BOC"
                    Return BH_KnownSoils.Boulder_clay
                Case "SUPD"
                    Return BH_KnownSoils.Top_soil
                Case "LTILL"
                    Return BH_KnownSoils.Lodgement_till
                Case "TILL"
                    Return BH_KnownSoils.Glacial_till
                Case "GLT"
                    Return BH_KnownSoils.Gault_formation
                Case "WHCK"
                    Return BH_KnownSoils.White_chalk_subgroup
                Case "CRAG"
                    Return BH_KnownSoils.Crag_group
                Case "HOM"
                    Return BH_KnownSoils.Hodder_mudstone_formation
                Case "LC"
                    Return BH_KnownSoils.London_clay
                Case "MMG"
                    Return BH_KnownSoils.Mercia_mudstone_group
                ' "UEXG" is a listed code yet gives the same Unknown value as an unlisted one, so
                ' callers cannot tell the two apart from the result.
                Case "UEXG"
                    Return BH_KnownSoils.Unknown
                Case "TAB"
                    Return BH_KnownSoils.Thanet_formation
                Case "LMBE"
                    Return BH_KnownSoils.Lambeth
                Case "LMBE_WRB"
                    Return BH_KnownSoils.Wolwich_reading_beds
                Case "LMBE_UPR"
                    Return BH_KnownSoils.Upnor_formation
                Case "LMBE_C"
                    Return BH_KnownSoils.Lambeth_clay
                Case "ULGS"
                    Return BH_KnownSoils.Upper_limestone_formation
                Case "COLV"
                    Return BH_KnownSoils.Colluvium
                Case "HEHI"
                    Return BH_KnownSoils.Headon_hill_formation
                Case "OXC"
                    Return BH_KnownSoils.Oxford_clay
                Case "LGS"
                    Return BH_KnownSoils.Lower_greensand_group
                Case "AMC"
                    Return BH_KnownSoils.Ampthill_clay
                Case "COD"
                    Return BH_KnownSoils.Coombe_deposits
                Case "TPGR"
                    Return BH_KnownSoils.Taplow_gravel_member
                Case "KC"
                    Return BH_KnownSoils.Kimmeridge_clay
                Case "TFD"
                    Return BH_KnownSoils.Tidal_flat_deposits
                Case "BA"
                    Return BH_KnownSoils.Barton_group
                Case "EN"
                    Return BH_KnownSoils.Enville_member
                ' These combined codes map to their own Headon hill sub-values, while plain "HEHI"
                ' maps to Headon_hill_formation above.
                Case "HEHI_OSB"
                    Return BH_KnownSoils.Headon_hill_Osbourne_beds
                Case "HEHI_FIS"
                    Return BH_KnownSoils.Headon_hill_Fishbourne_beds
                Case "HEHI_NLT"
                    Return BH_KnownSoils.Headon_hill_Nettlestone_member
                Case "HEHI_CLF"
                    Return BH_KnownSoils.Headon_hill_Cliff_end_member
                ' Unmatched codes, including an empty or Nothing code, give Unknown rather than an
                ' error.
                Case Else
                    Return BH_KnownSoils.Unknown
            End Select

        End Function


        ''' <summary>
        ''' Reverse lookup from a soil value back to a main code, shared so it needs no instance.
        ''' Where GetGeologyKnownSoil sends several codes to one value, only the code listed here
        ''' comes back, so Top_soil always gives "TOP".
        ''' </summary>
        Shared Function GetMainCodeFromKnownSoil(soilType As Integer) As String
            Select Case soilType
                Case BH_KnownSoils.Top_soil
                    Return "TOP"
                Case BH_KnownSoils.Head
                    Return "HEAD"
                Case BH_KnownSoils.Tidal_river_or_creek_deposits
                    Return "TRD"
                Case BH_KnownSoils.River_terrace_deposits
                    Return "RTD"
                Case BH_KnownSoils.Boulder_clay
                    Return "BOC"
                Case BH_KnownSoils.Lodgement_till
                    Return "LTILL"
                Case BH_KnownSoils.Glacial_till
                    Return "TILL"
                Case BH_KnownSoils.Gault_formation
                    Return "GLT"
                Case BH_KnownSoils.White_chalk_subgroup
                    Return "WHCK"
                Case BH_KnownSoils.Crag_group
                    Return "CRAG"
                Case BH_KnownSoils.Hodder_mudstone_formation
                    Return "HOM"
                Case BH_KnownSoils.London_clay
                    Return "LC"
                Case BH_KnownSoils.Mercia_mudstone_group
                    Return "MMG"
                Case BH_KnownSoils.Thanet_formation
                    Return "TAB"
                Case BH_KnownSoils.Lambeth
                    Return "LMBE"
                Case BH_KnownSoils.Wolwich_reading_beds
                    Return "LMBE_WRB"
                Case BH_KnownSoils.Upnor_formation
                    Return "LMBE_UPR"
                Case BH_KnownSoils.Lambeth_clay
                    Return "LMBE_C"
                Case BH_KnownSoils.Upper_limestone_formation
                    Return "ULGS"
                Case BH_KnownSoils.Colluvium
                    Return "COLV"
                Case BH_KnownSoils.Oxford_clay
                    Return "OXC"
                Case BH_KnownSoils.Lower_greensand_group
                    Return "LGS"
                Case BH_KnownSoils.Ampthill_clay
                    Return "AMC"
                Case BH_KnownSoils.Coombe_deposits
                    Return "COD"
                Case BH_KnownSoils.Taplow_gravel_member
                    Return "TPGR"
                Case BH_KnownSoils.Kimmeridge_clay
                    Return "KC"
                Case BH_KnownSoils.Tidal_flat_deposits
                    Return "TFD"
                Case BH_KnownSoils.Barton_group
                    Return "BA"
                Case BH_KnownSoils.Enville_member
                    Return "EN"
                ' Only the Headon hill sub-values are listed. Headon_hill_formation, which "HEHI"
                ' produces, has no case and comes back as "UNK", while these four round-trip to
                ' their own codes.
                Case BH_KnownSoils.Headon_hill_Osbourne_beds
                    Return "HEHI_OSB"
                Case BH_KnownSoils.Headon_hill_Fishbourne_beds
                    Return "HEHI_FIS"
                Case BH_KnownSoils.Headon_hill_Nettlestone_member
                    Return "HEHI_NLT"
                Case BH_KnownSoils.Headon_hill_Cliff_end_member
                    Return "HEHI_CLF"
                ' Any value without a case, including Unknown itself, Alluvium and any Integer
                ' outside the listed members, gives "UNK". "UNK" is not a code GetGeologyKnownSoil
                ' lists, so it maps back to Unknown through its Case Else.
                Case Else
                    Return "UNK"
            End Select
        End Function

        ''' <summary>
        ''' Converts a secondary code to an extended description.
        ''' </summary>
        ''' <param name="v">The secondary code (e.g., "_W", "_C").</param>
        ''' <returns>A string with the expanded description.</returns>
        Public Function GetGeologySecondaryCode(v As String) As String
            ' Upper-casing makes the match case-insensitive, so "_w" and "_W" both give
            ' "Weathered". The suffix must keep its leading underscore, so "W" alone gives an
            ' empty string. Calling ToUpper on a Nothing argument throws a NullReferenceException
            ' instead of reaching Case Else.
            Select Case v.ToUpper()
                '_W   Weathered
                '_C   Cohesive
                '_G   Granular
                '_P   Peat
                '_R   Reworked
                '_WRB   Woolwich and reading beds
                '_UPR   Upnor formation
                '_CLF   Cliff end member
                '_NLT   Nettlestone member
                '_FIS   Fishbourne beds
                '_OSB   Osbourne beds
                Case "_W"
                    Return "Weathered"
                Case "_C"
                    Return "Cohesive"
                Case "_G"
                    Return "Granular"
                Case "_P"
                    Return "Peat"
                Case "_R"
                    Return "Reworked"
                ' The Headon hill and Lambeth suffixes here match the tails of combined main codes
                ' such as "HEHI_OSB" and "LMBE_UPR". This method reads only the suffix and does
                ' not consult the main-code tables.
                Case "_OSB"
                    Return "Osbourne beds"
                Case "_FIS"
                    Return "Fishbourne beds"
                Case "_NLT"
                    Return "Nettlestone member"
                Case "_CLF"
                    Return "Cliff end member"
                Case "_UPR"
                    Return "Upnor formation"
                Case "_WRB"
                    Return "Woolwich and reading beds"

                ' An unrecognised suffix gives an empty string, unlike the placeholder text the
                ' main-code lookups return, so an empty result marks a suffix with no description.
                Case Else
                    Return ""
            End Select
        End Function

#End Region

    End Class

End Module
