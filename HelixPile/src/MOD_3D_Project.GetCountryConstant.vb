Imports System.Data.Odbc
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Clipper2Lib
Imports DevExpress.Utils.Drawing.Helpers
Imports MathNet.Numerics
Imports MathNet.Numerics.Distributions

Partial Friend Module MOD_3D_Project
    Partial Public Class Project3D_Deep

#Region "3D Project components - По Сваям, грунтам, плитам"


        ''' <summary>
        ''' Maps a three-letter country code to the program's numeric country identifier. Trimming
        ''' and upper-casing happen before matching, so " usa " and "Usa" both give 1. The result is
        ''' 0 for a blank code, -1 for any code not listed, and otherwise the value of the matching
        ''' case. The argument must not be Nothing, because calling Trim on Nothing throws a
        ''' NullReferenceException before any case is tested.
        ''' </summary>
        Public Shared Function GetCountryConstant(countryCode As String) As Integer
            ' Only exact three-letter matches succeed after normalising. Leading and trailing
            ' whitespace, tabs and line breaks are removed by Trim, so "usa\t" still returns 1.
            Select Case countryCode.Trim().ToUpper()
                ' This case is reached after trimming, so a whitespace-only string such as "   "
                ' also returns 0. Keeping 0 for "no code given" apart from -1 for "code not
                ' recognised" lets callers tell missing input from bad input.
                Case "" : Return 0
                ' Each case returns a fixed value that does not depend on its position in the
                ' list. Adding or reordering cases therefore leaves the other identifiers
                ' unchanged. Editing an existing number changes what that code maps to. Every
                ' value must stay distinct from 0, from -1 and from the others, or two codes would
                ' give the same identifier.
                Case "USA" : Return 1 ' United States of America
                Case "AFG" : Return 2 ' Afghanistan
                Case "ALB" : Return 3 ' Albania
                Case "DZA" : Return 4 ' Algeria
                Case "ASM" : Return 5 ' American Samoa
                Case "AND" : Return 6 ' Andorra
                Case "AGO" : Return 7 ' Angola
                Case "AIA" : Return 8 ' Anguilla
                Case "ATA" : Return 9 ' Antarctica
                Case "ATG" : Return 10 ' Antigua and Barbuda
                Case "ARG" : Return 11 ' Argentina
                Case "ARM" : Return 12 ' Armenia
                Case "ABW" : Return 13 ' Aruba
                Case "AUS" : Return 14 ' Australia
                Case "AUT" : Return 15 ' Austria
                Case "AZE" : Return 16 ' Azerbaijan
                ' From here some cases return CountryCode_ constants instead of literal numbers,
                ' and both styles are mixed in one list. Keep literal numbers clear of the values
                ' those constants hold, or two codes would share one identifier.
                Case "BHS" : Return CountryCode_BHS ' Bahamas
                Case "BHR" : Return CountryCode_BHR ' Bahrain
                Case "BGD" : Return CountryCode_BGD ' Bangladesh
                ' The literal numbers carry on after the three constant-based cases above. A new
                ' literal must not reuse any number already returned by another case.
                Case "BRB" : Return 20 ' Barbados
                Case "BLR" : Return 21 ' Belarus
                Case "BEL" : Return 22 ' Belgium
                Case "BLZ" : Return 23 ' Belize
                Case "BEN" : Return 24 ' Benin
                Case "BMU" : Return 25 ' Bermuda
                Case "BTN" : Return 26 ' Bhutan
                Case "BOL" : Return 27 ' Bolivia
                Case "BES" : Return 28 ' Bonaire, Sint Eustatius, and Saba
                Case "BIH" : Return 29 ' Bosnia and Herzegovina
                Case "BWA" : Return 30 ' Botswana
                Case "BVT" : Return 31 ' Bouvet Island
                Case "BRA" : Return 32 ' Brazil
                Case "IOT" : Return 33 ' British Indian Ocean Territory
                Case "BRN" : Return 34 ' Brunei
                Case "BGR" : Return 35 ' Bulgaria
                Case "BFA" : Return 36 ' Burkina Faso
                Case "BDI" : Return 37 ' Burundi
                Case "KHM" : Return 38 ' Cambodia
                Case "CMR" : Return 39 ' Cameroon
                Case "CAN" : Return 40 ' Canada
                Case "CPV" : Return 41 ' Cape Verde
                Case "CYM" : Return 42 '  Cayman Islands
                Case "CAF" : Return 43 ' Central African Republic
                ' From this case onward every result is a CountryCode_ constant, so the number for
                ' these codes is set where the constant is declared, not here.
                Case "TCD" : Return CountryCode_TCD ' Chad
                Case "CHL" : Return CountryCode_CHL ' Chile
                Case "CHN" : Return CountryCode_CHN ' China
                Case "CXR" : Return CountryCode_CXR ' Christmas Island
                Case "CCK" : Return CountryCode_CCK ' Cocos (Keeling) Islands
                Case "COL" : Return CountryCode_COL ' Colombia
                Case "COM" : Return CountryCode_COM ' Comoros
                Case "COG" : Return CountryCode_COG ' Congo
                Case "COD" : Return CountryCode_COD ' Congo the Democratic Republic of the
                Case "COK" : Return CountryCode_COK ' Cook Islands
                Case "CRI" : Return CountryCode_CRI ' Costa Rica
                Case "HRV" : Return CountryCode_HRV ' Croatia
                Case "CUB" : Return CountryCode_CUB ' Cuba
                Case "CUW" : Return CountryCode_CUW ' Curaçao
                Case "CYP" : Return CountryCode_CYP ' Cyprus
                Case "CZE" : Return CountryCode_CZE ' Czech Republic
                Case "CIV" : Return CountryCode_CIV ' Côte d'Ivoire
                Case "DNK" : Return CountryCode_DNK ' Denmark
                Case "DJI" : Return CountryCode_DJI ' Djibouti
                Case "DMA" : Return CountryCode_DMA ' Dominica
                Case "DOM" : Return CountryCode_DOM ' Dominican Republic
                Case "ECU" : Return CountryCode_ECU ' Ecuador
                Case "EGY" : Return CountryCode_EGY ' Egypt
                Case "SLV" : Return CountryCode_SLV ' El Salvador
                Case "GNQ" : Return CountryCode_GNQ ' Equatorial Guinea
                Case "ERI" : Return CountryCode_ERI ' Eritrea
                Case "EST" : Return CountryCode_EST ' Estonia
                Case "ETH" : Return CountryCode_ETH ' Ethiopia
                Case "FLK" : Return CountryCode_FLK ' Falkland Islands (Malvinas)
                Case "FRO" : Return CountryCode_FRO ' Faroe Islands
                Case "FJI" : Return CountryCode_FJI ' Fiji
                Case "FIN" : Return CountryCode_FIN ' Finland
                Case "FRA" : Return CountryCode_FRA ' France
                Case "GUF" : Return CountryCode_GUF ' French Guiana
                Case "PYF" : Return CountryCode_PYF ' French Polynesia
                Case "ATF" : Return CountryCode_ATF ' French Southern Territories
                Case "GAB" : Return CountryCode_GAB ' Gabon
                Case "GMB" : Return CountryCode_GMB ' Gambia
                Case "GEO" : Return CountryCode_GEO ' Georgia
                Case "DEU" : Return CountryCode_DEU ' Germany
                Case "GHA" : Return CountryCode_GHA ' Ghana
                Case "GIB" : Return CountryCode_GIB ' Gibraltar
                Case "GRC" : Return CountryCode_GRC ' Greece
                Case "GRL" : Return CountryCode_GRL ' Greenland
                Case "GRD" : Return CountryCode_GRD ' Grenada
                Case "GLP" : Return CountryCode_GLP ' Guadeloupe
                Case "GUM" : Return CountryCode_GUM ' Guam
                Case "GTM" : Return CountryCode_GTM ' Guatemala
                Case "GGY" : Return CountryCode_GGY ' Guernsey
                Case "GIN" : Return CountryCode_GIN ' Guinea
                Case "GNB" : Return CountryCode_GNB ' Guinea-Bissau
                Case "GUY" : Return CountryCode_GUY ' Guyana
                Case "HTI" : Return CountryCode_HTI ' Haiti
                Case "HMD" : Return CountryCode_HMD ' Heard Island and McDonald Islands
                ' VAT is listed under H, following the name in its comment, rather than under V by
                ' its code.
                Case "VAT" : Return CountryCode_VAT ' Holy See (Vatican City State)
                Case "HND" : Return CountryCode_HND ' Honduras
                Case "HKG" : Return CountryCode_HKG ' Hong Kong
                Case "HUN" : Return CountryCode_HUN ' Hungary
                Case "ISL" : Return CountryCode_ISL ' Iceland
                Case "IND" : Return CountryCode_IND ' India
                Case "IDN" : Return CountryCode_IDN ' Indonesia
                Case "IRN" : Return CountryCode_IRN ' Iran
                Case "IRQ" : Return CountryCode_IRQ ' Iraq
                Case "IRL" : Return CountryCode_IRL ' Ireland
                Case "IMN" : Return CountryCode_IMN ' Isle of Man
                Case "ISR" : Return CountryCode_ISR ' Israel
                Case "ITA" : Return CountryCode_ITA ' Italy
                Case "JAM" : Return CountryCode_JAM ' Jamaica
                Case "JPN" : Return CountryCode_JPN ' Japan
                Case "JEY" : Return CountryCode_JEY ' Jersey
                Case "JOR" : Return CountryCode_JOR ' Jordan
                Case "KAZ" : Return CountryCode_KAZ ' Kazakhstan
                Case "KEN" : Return CountryCode_KEN ' Kenya
                Case "KIR" : Return CountryCode_KIR ' Kiribati
                ' North Korea and South Korea have separate codes, PRK and KOR, and separate
                ' results. They sit under K because the list follows country names rather than
                ' codes.
                Case "PRK" : Return CountryCode_PRK ' North Korea
                Case "KOR" : Return CountryCode_KOR ' South Korea
                Case "KWT" : Return CountryCode_KWT ' Kuwait
                Case "KGZ" : Return CountryCode_KGZ ' Kyrgyzstan
                Case "LAO" : Return CountryCode_LAO ' Laos
                Case "LVA" : Return CountryCode_LVA ' Latvia
                Case "LBN" : Return CountryCode_LBN ' Lebanon
                Case "LSO" : Return CountryCode_LSO ' Lesotho
                Case "LBR" : Return CountryCode_LBR ' Liberia
                Case "LBY" : Return CountryCode_LBY ' Libya
                Case "LIE" : Return CountryCode_LIE ' Liechtenstein
                Case "LTU" : Return CountryCode_LTU ' Lithuania
                Case "LUX" : Return CountryCode_LUX ' Luxembourg
                Case "MAC" : Return CountryCode_MAC ' Macao
                Case "MKD" : Return CountryCode_MKD ' Macedonia
                Case "MDG" : Return CountryCode_MDG ' Madagascar
                Case "MWI" : Return CountryCode_MWI ' Malawi
                Case "MYS" : Return CountryCode_MYS ' Malaysia
                Case "MDV" : Return CountryCode_MDV ' Maldives
                Case "MLI" : Return CountryCode_MLI ' Mali
                Case "MLT" : Return CountryCode_MLT ' Malta
                Case "MHL" : Return CountryCode_MHL ' Marshall Islands
                Case "MTQ" : Return CountryCode_MTQ ' Martinique
                Case "MRT" : Return CountryCode_MRT ' Mauritania
                Case "MUS" : Return CountryCode_MUS ' Mauritius
                Case "MYT" : Return CountryCode_MYT ' Mayotte
                Case "MEX" : Return CountryCode_MEX ' Mexico
                Case "FSM" : Return CountryCode_FSM ' Micronesia
                Case "MDA" : Return CountryCode_MDA ' Moldova
                Case "MCO" : Return CountryCode_MCO ' Monaco
                Case "MNG" : Return CountryCode_MNG ' Mongolia
                Case "MNE" : Return CountryCode_MNE ' Montenegro
                Case "MSR" : Return CountryCode_MSR ' Montserrat
                Case "MAR" : Return CountryCode_MAR ' Morocco
                Case "MOZ" : Return CountryCode_MOZ ' Mozambique
                Case "MMR" : Return CountryCode_MMR ' Myanmar
                Case "NAM" : Return CountryCode_NAM ' Namibia
                Case "NRU" : Return CountryCode_NRU ' Nauru
                Case "NPL" : Return CountryCode_NPL ' Nepal
                Case "NLD" : Return CountryCode_NLD ' Netherlands
                Case "NCL" : Return CountryCode_NCL ' New Caledonia
                Case "NZL" : Return CountryCode_NZL ' New Zealand
                Case "NIC" : Return CountryCode_NIC ' Nicaragua
                Case "NER" : Return CountryCode_NER ' Niger
                Case "NGA" : Return CountryCode_NGA ' Nigeria
                Case "NIU" : Return CountryCode_NIU ' Niue
                Case "NFK" : Return CountryCode_NFK ' Norfolk Island
                Case "MNP" : Return CountryCode_MNP ' Northern Mariana Islands
                Case "NOR" : Return CountryCode_NOR ' Norway
                Case "OMN" : Return CountryCode_OMN ' Oman
                Case "PAK" : Return CountryCode_PAK ' Pakistan
                Case "PLW" : Return CountryCode_PLW ' Palau
                Case "PSE" : Return CountryCode_PSE ' Palestine
                Case "PAN" : Return CountryCode_PAN ' Panama
                Case "PNG" : Return CountryCode_PNG ' Papua New Guinea
                Case "PRY" : Return CountryCode_PRY ' Paraguay
                Case "PER" : Return CountryCode_PER ' Peru
                Case "PHL" : Return CountryCode_PHL ' Philippines
                Case "PCN" : Return CountryCode_PCN ' Pitcairn
                Case "POL" : Return CountryCode_POL ' Poland
                Case "PRT" : Return CountryCode_PRT ' Portugal
                Case "PRI" : Return CountryCode_PRI ' Puerto Rico
                Case "QAT" : Return CountryCode_QAT ' Qatar
                Case "ROU" : Return CountryCode_ROU ' Romania
                Case "RUS" : Return CountryCode_RUS ' Russian Federation
                Case "RWA" : Return CountryCode_RWA ' Rwanda
                Case "REU" : Return CountryCode_REU ' Réunion
                Case "BLM" : Return CountryCode_BLM ' Saint Barthélemy
                Case "SHN" : Return CountryCode_SHN ' Saint Helena
                Case "KNA" : Return CountryCode_KNA ' Saint Kitts and Nevis
                Case "LCA" : Return CountryCode_LCA ' Saint Lucia
                Case "MAF" : Return CountryCode_MAF ' Saint Martin
                Case "SPM" : Return CountryCode_SPM ' Saint Pierre and Miquelon
                Case "VCT" : Return CountryCode_VCT ' Saint Vincent and the Grenadines
                Case "WSM" : Return CountryCode_WSM ' Samoa
                Case "SMR" : Return CountryCode_SMR ' San Marino
                Case "STP" : Return CountryCode_STP ' Sao Tome and Principe
                Case "SAU" : Return CountryCode_SAU ' Saudi Arabia
                Case "SEN" : Return CountryCode_SEN ' Senegal
                Case "SRB" : Return CountryCode_SRB ' Serbia
                Case "SYC" : Return CountryCode_SYC ' Seychelles
                Case "SLE" : Return CountryCode_SLE ' Sierra Leone
                Case "SGP" : Return CountryCode_SGP ' Singapore
                Case "SXM" : Return CountryCode_SXM ' Sint Maarten
                Case "SVK" : Return CountryCode_SVK ' Slovakia
                Case "SVN" : Return CountryCode_SVN ' Slovenia
                Case "SLB" : Return CountryCode_SLB ' Solomon Islands
                Case "SOM" : Return CountryCode_SOM ' Somalia
                Case "ZAF" : Return CountryCode_ZAF ' South Africa
                Case "SGS" : Return CountryCode_SGS ' South Georgia and the South Sandwich Islands
                Case "SSD" : Return CountryCode_SSD ' South Sudan
                Case "ESP" : Return CountryCode_ESP ' Spain
                Case "LKA" : Return CountryCode_LKA ' Sri Lanka
                Case "SDN" : Return CountryCode_SDN ' Sudan
                Case "SUR" : Return CountryCode_SUR ' Suriname
                Case "SJM" : Return CountryCode_SJM ' Svalbard and Jan Mayen
                Case "SWZ" : Return CountryCode_SWZ ' Swaziland
                Case "SWE" : Return CountryCode_SWE ' Sweden
                Case "CHE" : Return CountryCode_CHE ' Switzerland
                Case "SYR" : Return CountryCode_SYR ' Syria
                Case "TWN" : Return CountryCode_TWN ' Taiwan
                Case "TJK" : Return CountryCode_TJK ' Tajikistan
                Case "TZA" : Return CountryCode_TZA ' Tanzania
                Case "THA" : Return CountryCode_THA ' Thailand
                Case "TLS" : Return CountryCode_TLS ' Timor-Leste
                Case "TGO" : Return CountryCode_TGO ' Togo
                Case "TKL" : Return CountryCode_TKL ' Tokelau
                Case "TON" : Return CountryCode_TON ' Tonga
                Case "TTO" : Return CountryCode_TTO ' Trinidad and Tobago
                Case "TUN" : Return CountryCode_TUN ' Tunisia
                Case "TUR" : Return CountryCode_TUR ' Turkey
                Case "TKM" : Return CountryCode_TKM ' Turkmenistan
                Case "TCA" : Return CountryCode_TCA ' Turks and Caicos Islands
                Case "TUV" : Return CountryCode_TUV ' Tuvalu
                Case "UGA" : Return CountryCode_UGA ' Uganda
                Case "UKR" : Return CountryCode_UKR ' Ukraine
                Case "ARE" : Return CountryCode_ARE ' United Arab Emirates
                Case "GBR" : Return CountryCode_GBR ' United Kingdom of Great Britain and Northern Ireland
                Case "UMI" : Return CountryCode_UMI ' United States Minor Outlying Islands
                Case "URY" : Return CountryCode_URY ' Uruguay
                Case "UZB" : Return CountryCode_UZB ' Uzbekistan
                Case "VUT" : Return CountryCode_VUT ' Vanuatu
                Case "VEN" : Return CountryCode_VEN ' Venezuela
                Case "VNM" : Return CountryCode_VNM ' Viet Nam
                ' VGB and VIR follow the "Virgin Islands" naming in their comments, not the first
                ' letter of their codes.
                Case "VGB" : Return CountryCode_VGB ' British Virgin Islands
                Case "VIR" : Return CountryCode_VIR ' U.S. Virgin Islands
                Case "WLF" : Return CountryCode_WLF ' Wallis and Futuna
                Case "ESH" : Return CountryCode_ESH ' Western Sahara
                Case "YEM" : Return CountryCode_YEM ' Yemen
                Case "ZMB" : Return CountryCode_ZMB ' Zambia
                Case "ZWE" : Return CountryCode_ZWE ' Zimbabwe
                ' ALA is placed last, after the Z entries, following the comment's name Åland.
                ' Case labels are all distinct strings, so its position has no effect on the
                ' result.
                Case "ALA" : Return CountryCode_ALA ' Åland Islands
                ' Anything not matched above lands here. That includes two-letter codes like "US",
                ' numeric codes like "840", and codes with inner spaces like "U SA", which
                ' trimming does not remove. Callers must check for -1 before using the result as a
                ' valid identifier.
                Case Else
                    Return -1
            End Select
        End Function
#End Region
    End Class
End Module
