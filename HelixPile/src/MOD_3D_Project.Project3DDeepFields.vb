Imports Clipper2Lib
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports GMap.NET.WindowsForms.ToolTips
Imports MathNet.Numerics.Statistics
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports netDxf
Imports OpenTK
Imports System.Windows.Forms.DataVisualization.Charting
Imports ZedGraph
Partial Module MOD_3D_Project
    Partial Public Class Project3D_Deep
        Public D3_Levels() As Double
        Public D3_CurrentLevel As Integer
        Public Frame3DisCalculated As Boolean
        Public WallSections() As Wall
        Public Tiebacks() As Tieback
        Public Slabs() As ConcreteSection
        Public TimberLaggingSections() As TimberLagging
        Public ConcreteLaggingSections() As ConcreteLagging
        Public Concrete() As StructuralMaterial
        Public Steel() As StructuralMaterial
        Public RebarSteel() As StructuralMaterial
        Public Timber() As StructuralMaterial
        Public UserMat() As StructuralMaterial
        Public BuildingBeams() As BuildingBeam
        Public PointLoads() As PointLoad
        Public Vehicles() As Vehicle
        Public HelicalAnchors() As Helical_Anchor
        Public DesignSections() As DesignSection   ' saved string of inputs
        Public LoadSiteMasterProject As Boolean
        Public SiteMasterFolderLocation As String
        ''' <summary>
        ''' This field is Shared, unlike the instance fields around it, so one setting applies to
        ''' all projects. It starts False.
        ''' </summary>
        Public Shared ShowTriangulationDTM As Boolean
        Public FmaxSupports As Double
        Public ShowCost3D As Boolean
        Public Rebars() As Rebar
        Public systematic3d As systematicFEMmodel3D
        Public LoadTestRecords() As LoadTest
        ''' <summary>
        ''' This list has the same LoadTest type as LoadTestRecords. Records placed here form the
        ''' lateral set.
        ''' </summary>
        Public LoadTestRecordsLat() As LoadTest '  passive soil resistance
        Public HideExtrudedStructures As Boolean
        ''' <summary>
        ''' Each inner List(Of Integer) is a separate object that must be created with New before
        ''' items are added to it.
        ''' </summary>
        Public SubwayStationsoptions As List(Of List(Of Integer))
        ''' <summary>
        ''' These are Const values, and .NET copies a Const into every assembly that reads it at
        ''' compile time. Changing a number therefore needs a rebuild of those callers. Any country
        ''' number already held as data keeps pointing at whichever name now owns that value. 0
        ''' means no country is chosen, and the defined range is 0 to 249 with no gaps.
        ''' </summary>
        Public Const CountryCode_NotDefined As Integer = 0
        ''' <summary>
        ''' The suffixes are the three-letter country codes, but the numbers are this list's own
        ''' sequence, not the numeric country codes. For example, the United States is 1 here, while
        ''' its numeric code is 840. USA takes 1 ahead of the alphabetical run, which then starts at
        ''' 2.
        ''' </summary>
        Public Const CountryCode_USA As Integer = 1  ' United States
        Public Const CountryCode_AFG As Integer = 2  ' Afghanistan
        Public Const CountryCode_ALB As Integer = 3  ' Albania
        Public Const CountryCode_DZA As Integer = 4  ' Algeria
        Public Const CountryCode_ASM As Integer = 5  ' American Samoa
        Public Const CountryCode_AND As Integer = 6  ' Andorra
        Public Const CountryCode_AGO As Integer = 7  ' Angola
        Public Const CountryCode_AIA As Integer = 8  ' Anguilla
        Public Const CountryCode_ATA As Integer = 9  ' Antarctica
        Public Const CountryCode_ATG As Integer = 10  ' Antigua and/or Barbuda
        Public Const CountryCode_ARG As Integer = 11  ' Argentina
        Public Const CountryCode_ARM As Integer = 12  ' Armenia
        Public Const CountryCode_ABW As Integer = 13  ' Aruba
        Public Const CountryCode_AUS As Integer = 14  ' Australia
        Public Const CountryCode_AUT As Integer = 15  ' Austria
        Public Const CountryCode_AZE As Integer = 16  ' Azerbaijan
        Public Const CountryCode_BHS As Integer = 17  ' Bahamas
        Public Const CountryCode_BHR As Integer = 18  ' Bahrain
        Public Const CountryCode_BGD As Integer = 19  ' Bangladesh
        Public Const CountryCode_BRB As Integer = 20  ' Barbados
        Public Const CountryCode_BLR As Integer = 21  ' Belarus
        Public Const CountryCode_BEL As Integer = 22  ' Belgium
        Public Const CountryCode_BLZ As Integer = 23  ' Belize
        Public Const CountryCode_BEN As Integer = 24  ' Benin
        Public Const CountryCode_BMU As Integer = 25  ' Bermuda
        Public Const CountryCode_BTN As Integer = 26  ' Bhutan
        Public Const CountryCode_BOL As Integer = 27  ' Bolivia, plurinational state of
        Public Const CountryCode_BES As Integer = 28  ' Bonaire, Sint Eustatius and Saba
        Public Const CountryCode_BIH As Integer = 29  ' Bosnia and Herzegovina
        Public Const CountryCode_BWA As Integer = 30  ' Botswana
        Public Const CountryCode_BVT As Integer = 31  ' Bouvet Island
        Public Const CountryCode_BRA As Integer = 32  ' Brazil
        Public Const CountryCode_IOT As Integer = 33  ' British Indian Ocean Territory
        Public Const CountryCode_BRN As Integer = 34  ' Brunei Darussalam
        Public Const CountryCode_BGR As Integer = 35  ' Bulgaria
        Public Const CountryCode_BFA As Integer = 36  ' Burkina Faso
        Public Const CountryCode_BDI As Integer = 37  ' Burundi
        Public Const CountryCode_KHM As Integer = 38  ' Cambodia
        Public Const CountryCode_CMR As Integer = 39  ' Cameroon
        Public Const CountryCode_CAN As Integer = 40  ' Canada
        ''' <summary>
        ''' Cabo Verde sits after Canada rather than in strict alphabetical place. The numbers, not
        ''' the listing order, are what identify a country.
        ''' </summary>
        Public Const CountryCode_CPV As Integer = 41  ' Cabo Verde
        Public Const CountryCode_CYM As Integer = 42  ' Cayman Islands
        Public Const CountryCode_CAF As Integer = 43  ' Central African Republic
        Public Const CountryCode_TCD As Integer = 44  ' Chad
        Public Const CountryCode_CHL As Integer = 45  ' Chile
        Public Const CountryCode_CHN As Integer = 46  ' China
        Public Const CountryCode_CXR As Integer = 47  ' Christmas Island
        Public Const CountryCode_CCK As Integer = 48  ' Cocos (Keeling) Islands
        Public Const CountryCode_COL As Integer = 49  ' Colombia
        Public Const CountryCode_COM As Integer = 50  ' Comoros
        Public Const CountryCode_COG As Integer = 51  ' Congo
        Public Const CountryCode_COD As Integer = 52  ' Congo, the Democratic Republic of the
        Public Const CountryCode_COK As Integer = 53  ' Cook Islands
        Public Const CountryCode_CRI As Integer = 54  ' Costa Rica
        Public Const CountryCode_HRV As Integer = 55  ' Croatia
        Public Const CountryCode_CUB As Integer = 56  ' Cuba
        Public Const CountryCode_CUW As Integer = 57  ' Curaçao
        Public Const CountryCode_CYP As Integer = 58  ' Cyprus
        Public Const CountryCode_CZE As Integer = 59  ' Czechia
        ''' <summary>
        ''' Côte d'Ivoire follows Czechia at 60. A new entry inserted in alphabetical position would
        ''' shift every later number, so new entries take a new number instead.
        ''' </summary>
        Public Const CountryCode_CIV As Integer = 60  ' Côte d'Ivoire
        Public Const CountryCode_DNK As Integer = 61  ' Denmark
        Public Const CountryCode_DJI As Integer = 62  ' Djibouti
        Public Const CountryCode_DMA As Integer = 63  ' Dominica
        Public Const CountryCode_DOM As Integer = 64  ' Dominican Republic
        Public Const CountryCode_ECU As Integer = 65  ' Ecuador
        Public Const CountryCode_EGY As Integer = 66  ' Egypt
        Public Const CountryCode_SLV As Integer = 67  ' El Salvador
        Public Const CountryCode_GNQ As Integer = 68  ' Equatorial Guinea
        Public Const CountryCode_ERI As Integer = 69  ' Eritrea
        Public Const CountryCode_EST As Integer = 70  ' Estonia
        Public Const CountryCode_ETH As Integer = 71  ' Ethiopia
        Public Const CountryCode_FLK As Integer = 72  ' Falkland Islands (Malvinas)
        Public Const CountryCode_FRO As Integer = 73  ' Faroe Islands
        Public Const CountryCode_FJI As Integer = 74  ' Fiji
        Public Const CountryCode_FIN As Integer = 75  ' Finland
        Public Const CountryCode_FRA As Integer = 76  ' France
        Public Const CountryCode_GUF As Integer = 77  ' French Guiana
        Public Const CountryCode_PYF As Integer = 78  ' French Polynesia
        Public Const CountryCode_ATF As Integer = 79  ' French Southern Territories
        Public Const CountryCode_GAB As Integer = 80  ' Gabon
        Public Const CountryCode_GMB As Integer = 81  ' Gambia
        Public Const CountryCode_GEO As Integer = 82  ' Georgia
        Public Const CountryCode_DEU As Integer = 83  ' Germany
        Public Const CountryCode_GHA As Integer = 84  ' Ghana
        Public Const CountryCode_GIB As Integer = 85  ' Gibraltar
        Public Const CountryCode_GRC As Integer = 86  ' Greece
        Public Const CountryCode_GRL As Integer = 87  ' Greenland
        Public Const CountryCode_GRD As Integer = 88  ' Grenada
        Public Const CountryCode_GLP As Integer = 89  ' Guadeloupe
        Public Const CountryCode_GUM As Integer = 90  ' Guam
        Public Const CountryCode_GTM As Integer = 91  ' Guatemala
        Public Const CountryCode_GGY As Integer = 92  ' Guernsey
        Public Const CountryCode_GIN As Integer = 93  ' Guinea
        Public Const CountryCode_GNB As Integer = 94  ' Guinea-Bissau
        Public Const CountryCode_GUY As Integer = 95  ' Guyana
        Public Const CountryCode_HTI As Integer = 96  ' Haiti
        Public Const CountryCode_HMD As Integer = 97  ' Heard Island and McDonald Islands
        Public Const CountryCode_VAT As Integer = 98  ' Holy See
        Public Const CountryCode_HND As Integer = 99  ' Honduras
        Public Const CountryCode_HKG As Integer = 100  ' Hong Kong
        Public Const CountryCode_HUN As Integer = 101  ' Hungary
        Public Const CountryCode_ISL As Integer = 102  ' Iceland
        Public Const CountryCode_IND As Integer = 103  ' India
        Public Const CountryCode_IDN As Integer = 104  ' Indonesia
        Public Const CountryCode_IRN As Integer = 105  ' Iran, Islamic Republic of
        Public Const CountryCode_IRQ As Integer = 106  ' Iraq
        Public Const CountryCode_IRL As Integer = 107  ' Ireland
        Public Const CountryCode_IMN As Integer = 108  ' Isle of Man
        Public Const CountryCode_ISR As Integer = 109  ' Israel
        Public Const CountryCode_ITA As Integer = 110  ' Italy
        Public Const CountryCode_JAM As Integer = 111  ' Jamaica
        Public Const CountryCode_JPN As Integer = 112  ' Japan
        Public Const CountryCode_JEY As Integer = 113  ' Jersey
        Public Const CountryCode_JOR As Integer = 114  ' Jordan
        Public Const CountryCode_KAZ As Integer = 115  ' Kazakhstan
        Public Const CountryCode_KEN As Integer = 116  ' Kenya
        Public Const CountryCode_KIR As Integer = 117  ' Kiribati
        Public Const CountryCode_PRK As Integer = 118  ' Korea (North), Democratic People's Republic of
        Public Const CountryCode_KOR As Integer = 119  ' Korea (South), Republic of
        Public Const CountryCode_KWT As Integer = 120  ' Kuwait
        Public Const CountryCode_KGZ As Integer = 121  ' Kyrgyzstan
        Public Const CountryCode_LAO As Integer = 122  ' Lao People's Democratic Republic
        Public Const CountryCode_LVA As Integer = 123  ' Latvia
        Public Const CountryCode_LBN As Integer = 124  ' Lebanon
        Public Const CountryCode_LSO As Integer = 125  ' Lesotho
        Public Const CountryCode_LBR As Integer = 126  ' Liberia
        Public Const CountryCode_LBY As Integer = 127  ' Libya
        Public Const CountryCode_LIE As Integer = 128  ' Liechtenstein
        Public Const CountryCode_LTU As Integer = 129  ' Lithuania
        Public Const CountryCode_LUX As Integer = 130  ' Luxembourg
        Public Const CountryCode_MAC As Integer = 131  ' Macao
        Public Const CountryCode_MKD As Integer = 132  ' Macedonia, the former Yugoslav Republic of
        Public Const CountryCode_MDG As Integer = 133  ' Madagascar
        Public Const CountryCode_MWI As Integer = 134  ' Malawi
        Public Const CountryCode_MYS As Integer = 135  ' Malaysia
        Public Const CountryCode_MDV As Integer = 136  ' Maldives
        Public Const CountryCode_MLI As Integer = 137  ' Mali
        Public Const CountryCode_MLT As Integer = 138  ' Malta
        Public Const CountryCode_MHL As Integer = 139  ' Marshall Islands
        Public Const CountryCode_MTQ As Integer = 140  ' Martinique
        Public Const CountryCode_MRT As Integer = 141  ' Mauritania
        Public Const CountryCode_MUS As Integer = 142  ' Mauritius
        Public Const CountryCode_MYT As Integer = 143  ' Mayotte
        Public Const CountryCode_MEX As Integer = 144  ' Mexico
        Public Const CountryCode_FSM As Integer = 145  ' Micronesia, Federated States of
        Public Const CountryCode_MDA As Integer = 146  ' Moldova, Republic of
        Public Const CountryCode_MCO As Integer = 147  ' Monaco
        Public Const CountryCode_MNG As Integer = 148  ' Mongolia
        Public Const CountryCode_MNE As Integer = 149  ' Montenegro
        Public Const CountryCode_MSR As Integer = 150  ' Montserrat
        Public Const CountryCode_MAR As Integer = 151  ' Morocco
        Public Const CountryCode_MOZ As Integer = 152  ' Mozambique
        Public Const CountryCode_MMR As Integer = 153  ' Myanmar
        Public Const CountryCode_NAM As Integer = 154  ' Namibia
        Public Const CountryCode_NRU As Integer = 155  ' Nauru
        Public Const CountryCode_NPL As Integer = 156  ' Nepal
        Public Const CountryCode_NLD As Integer = 157  ' Netherlands
        Public Const CountryCode_NCL As Integer = 158  ' New Caledonia
        Public Const CountryCode_NZL As Integer = 159  ' New Zealand
        Public Const CountryCode_NIC As Integer = 160  ' Nicaragua
        Public Const CountryCode_NER As Integer = 161  ' Niger
        Public Const CountryCode_NGA As Integer = 162  ' Nigeria
        Public Const CountryCode_NIU As Integer = 163  ' Niue
        Public Const CountryCode_NFK As Integer = 164  ' Norfolk Island
        Public Const CountryCode_MNP As Integer = 165  ' Northern Mariana Islands
        Public Const CountryCode_NOR As Integer = 166  ' Norway
        Public Const CountryCode_OMN As Integer = 167  ' Oman
        Public Const CountryCode_PAK As Integer = 168  ' Pakistan
        Public Const CountryCode_PLW As Integer = 169  ' Palau
        Public Const CountryCode_PSE As Integer = 170  ' Palestine, State of
        Public Const CountryCode_PAN As Integer = 171  ' Panama
        Public Const CountryCode_PNG As Integer = 172  ' Papua New Guinea
        Public Const CountryCode_PRY As Integer = 173  ' Paraguay
        Public Const CountryCode_PER As Integer = 174  ' Peru
        Public Const CountryCode_PHL As Integer = 175  ' Philippines
        Public Const CountryCode_PCN As Integer = 176  ' Pitcairn
        Public Const CountryCode_POL As Integer = 177  ' Poland
        Public Const CountryCode_PRT As Integer = 178  ' Portugal
        Public Const CountryCode_PRI As Integer = 179  ' Puerto Rico
        Public Const CountryCode_QAT As Integer = 180  ' Qatar
        Public Const CountryCode_ROU As Integer = 181  ' Romania
        Public Const CountryCode_RUS As Integer = 182  ' Russian Federation
        Public Const CountryCode_RWA As Integer = 183  ' Rwanda
        ''' <summary>
        ''' Réunion follows Rwanda at 184 rather than sorting under R before it.
        ''' </summary>
        Public Const CountryCode_REU As Integer = 184  ' Réunion
        Public Const CountryCode_BLM As Integer = 185  ' Saint Barthélemy
        Public Const CountryCode_SHN As Integer = 186  ' Saint Helena, Ascension and Tristan da Cunha
        Public Const CountryCode_KNA As Integer = 187  ' Saint Kitts and Nevis
        Public Const CountryCode_LCA As Integer = 188  ' Saint Lucia
        Public Const CountryCode_MAF As Integer = 189  ' Saint Martin (French part)
        Public Const CountryCode_SPM As Integer = 190  ' Saint Pierre and Miquelon
        Public Const CountryCode_VCT As Integer = 191  ' Saint Vincent and the Grenadines
        Public Const CountryCode_WSM As Integer = 192  ' Samoa
        Public Const CountryCode_SMR As Integer = 193  ' San Marino
        Public Const CountryCode_STP As Integer = 194  ' Sao Tome and Principe
        Public Const CountryCode_SAU As Integer = 195  ' Saudi Arabia
        Public Const CountryCode_SEN As Integer = 196  ' Senegal
        Public Const CountryCode_SRB As Integer = 197  ' Serbia
        Public Const CountryCode_SYC As Integer = 198  ' Seychelles
        Public Const CountryCode_SLE As Integer = 199  ' Sierra Leone
        Public Const CountryCode_SGP As Integer = 200  ' Singapore
        Public Const CountryCode_SXM As Integer = 201  ' Sint Maarten (Dutch part)
        Public Const CountryCode_SVK As Integer = 202  ' Slovakia
        Public Const CountryCode_SVN As Integer = 203  ' Slovenia
        Public Const CountryCode_SLB As Integer = 204  ' Solomon Islands
        Public Const CountryCode_SOM As Integer = 205  ' Somalia
        Public Const CountryCode_ZAF As Integer = 206  ' South Africa
        Public Const CountryCode_SGS As Integer = 207  ' South Georgia and the South Sandwich Islands
        Public Const CountryCode_SSD As Integer = 208  ' South Sudan
        Public Const CountryCode_ESP As Integer = 209  ' Spain
        Public Const CountryCode_LKA As Integer = 210  ' Sri Lanka
        Public Const CountryCode_SDN As Integer = 211  ' Sudan
        Public Const CountryCode_SUR As Integer = 212  ' Suriname
        Public Const CountryCode_SJM As Integer = 213  ' Svalbard and Jan Mayen
        Public Const CountryCode_SWZ As Integer = 214  ' Swaziland
        Public Const CountryCode_SWE As Integer = 215  ' Sweden
        Public Const CountryCode_CHE As Integer = 216  ' Switzerland
        Public Const CountryCode_SYR As Integer = 217  ' Syrian Arab Republic
        Public Const CountryCode_TWN As Integer = 218  ' Taiwan, Province of China
        Public Const CountryCode_TJK As Integer = 219  ' Tajikistan
        Public Const CountryCode_TZA As Integer = 220  ' Tanzania, United Republic of
        Public Const CountryCode_THA As Integer = 221  ' Thailand
        Public Const CountryCode_TLS As Integer = 222  ' Timor-Leste
        Public Const CountryCode_TGO As Integer = 223  ' Togo
        Public Const CountryCode_TKL As Integer = 224  ' Tokelau
        Public Const CountryCode_TON As Integer = 225  ' Tonga
        Public Const CountryCode_TTO As Integer = 226  ' Trinidad and Tobago
        Public Const CountryCode_TUN As Integer = 227  ' Tunisia
        Public Const CountryCode_TUR As Integer = 228  ' Turkey
        Public Const CountryCode_TKM As Integer = 229  ' Turkmenistan
        Public Const CountryCode_TCA As Integer = 230  ' Turks and Caicos Islands
        Public Const CountryCode_TUV As Integer = 231  ' Tuvalu
        Public Const CountryCode_UGA As Integer = 232  ' Uganda
        Public Const CountryCode_UKR As Integer = 233  ' Ukraine
        Public Const CountryCode_ARE As Integer = 234  ' United Arab Emirates
        Public Const CountryCode_GBR As Integer = 235  ' United Kingdom
        Public Const CountryCode_UMI As Integer = 236  ' United States Minor Outlying Islands
        Public Const CountryCode_URY As Integer = 237  ' Uruguay
        Public Const CountryCode_UZB As Integer = 238  ' Uzbekistan
        Public Const CountryCode_VUT As Integer = 239  ' Vanuatu
        Public Const CountryCode_VEN As Integer = 240  ' Venezuela, Bolivarian Republic of
        Public Const CountryCode_VNM As Integer = 241  ' Viet Nam
        Public Const CountryCode_VGB As Integer = 242  ' Virgin Islands, British
        Public Const CountryCode_VIR As Integer = 243  ' Virgin Islands, U.S.
        Public Const CountryCode_WLF As Integer = 244  ' Wallis and Futuna
        Public Const CountryCode_ESH As Integer = 245  ' Western Sahara
        Public Const CountryCode_YEM As Integer = 246  ' Yemen
        Public Const CountryCode_ZMB As Integer = 247  ' Zambia
        Public Const CountryCode_ZWE As Integer = 248  ' Zimbabwe
        ''' <summary>
        ''' Åland Islands is last at 249, the highest country number. A new country should take 250
        ''' or above rather than a slot in alphabetical order.
        ''' </summary>
        Public Const CountryCode_ALA As Integer = 249  ' Åland Islands
        ''' <summary>
        ''' ITEM_ codes and FEMUPDATEITEM_ codes are separate numberings that reuse the same small
        ''' integers. For example, 1 is a design section here but walls in the FEM update set, while
        ''' walls here are 24. Pass each code only where its own set is expected. 0 selects all
        ''' items.
        ''' </summary>
        Public Const ITEM_ALL As Integer = 0
        Public Const ITEM_DESIGNSECTION As Integer = 1
        Public Const ITEM_WALLSECTIONS As Integer = 2
        Public Const ITEM_STRUSECTIONS As Integer = 3
        Public Const ITEM_TIEBACKSECTIONS As Integer = 4
        Public Const ITEM_SLABSECTIONS As Integer = 5
        Public Const ITEM_BORINGS As Integer = 6
        ''' <summary>
        ''' The ONLY codes 7 to 10 are distinct from the plain section codes 2 to 5. For example,
        ''' tieback sections are 4 and tieback sections only are 7; the two are not interchangeable.
        ''' </summary>
        Public Const ITEM_TIEBACKSECTIONSONLY As Integer = 7
        Public Const ITEM_STRUTSECTIONSONLY As Integer = 8
        Public Const ITEM_SLABSECTIONSONLY As Integer = 9
        Public Const ITEM_WALLSECTIONSONLY As Integer = 10
        Public Const ITEM_SOILS As Integer = 11
        Public Const ITEM_HYDRAULIC_STRUTS As Integer = 12
        Public Const ITEM_HYRDAULIC_WALERS As Integer = 13
        Public Const ITEM_TIMBERSECTIONS As Integer = 14
        Public Const ITEM_WALESECTIONS As Integer = 15
        Public Const ITEM_GEOSECTIONS As Integer = 16
        ''' <summary>
        ''' Values 17 to 19 are not assigned, and the 3D item codes restart at 20. A new code must
        ''' avoid every number already taken from 0 to 43.
        ''' </summary>
        Public Const ITEM_NODES3D As Integer = 20
        Public Const ITEM_NODESVAR As Integer = 21
        Public Const ITEM_PERIMETER3D As Integer = 22
        Public Const ITEM_SURFACE3D As Integer = 23
        Public Const ITEM_3D_WALLS As Integer = 24
        Public Const ITEM_3D_SUPPORTS As Integer = 25
        Public Const ITEM_3D_WATER As Integer = 26
        Public Const ITEM_3D_PROJECTLIMITS As Integer = 27
        Public Const ITEM_3D_ANCHORS3D As Integer = 28
        Public Const ITEM_3D_BUILDINGS As Integer = 29
        Public Const ITEM_3D_EXTRUDEDSTRUCTURES As Integer = 30
        Public Const ITEM_3D_TUNNELS As Integer = 31
        Public Const ITEM_3D_FOOTINGS3D As Integer = 32
        Public Const ITEM_3D_UNIFORMAREASURCHARGE As Integer = 33
        Public Const ITEM_3D_STRUTS As Integer = 34
        Public Const ITEM_3D_SLABS As Integer = 35
        Public Const ITEM_WALESEGMENTS As Integer = 36
        ''' <summary>
        ''' Code 37 for multiple anchors is separate from the single anchor code 28.
        ''' </summary>
        Public Const ITEM_3D_ANCHORS3D_MULT As Integer = 37
        Public Const ITEM_3D_STEELCONNECTIONS As Integer = 38
        Public Const ITEM_3D_WIZARD As Integer = 39
        Public Const ITEM_3D_SUPPORTELEMENTGROUPS As Integer = 40
        Public Const ITEM_3D_SOILZONES3D As Integer = 41
        Public Const ITEM_3D_BASEMENTWALLS As Integer = 42
        Public Const ITEM_3D_EXTRUDEDVOLUMS As Integer = 43
        ''' <summary>
        ''' The FEM update codes run 0 to 11 without gaps, with 0 meaning everything. Borings are 11
        ''' here but 6 in the ITEM_ set.
        ''' </summary>
        Public Const FEMUPDATEITEM_ALL As Integer = 0
        Public Const FEMUPDATEITEM_WALLS As Integer = 1
        Public Const FEMUPDATEITEM_SUPPORTS As Integer = 2
        Public Const FEMUPDATEITEM_SURFACES As Integer = 3
        Public Const FEMUPDATEITEM_WATER As Integer = 4
        Public Const FEMUPDATEITEM_PROJECTLIMITS As Integer = 5
        Public Const FEMUPDATEITEM_ANCHORS3D As Integer = 6
        Public Const FEMUPDATEITEM_BUILDINGS As Integer = 7
        Public Const FEMUPDATEITEM_EXTRUDEDSTRUCTURES As Integer = 8
        Public Const FEMUPDATEITEM_TUNNELS As Integer = 9
        Public Const FEMUPDATEITEM_FOOTINGS3D As Integer = 10
        Public Const FEMUPDATEITEM_BORINGS As Integer = 11
        ''' <summary>
        ''' The Shared members below hold one value for every Project3D_Deep instance in the
        ''' process. Setting one while two projects are loaded changes it for both.
        ''' </summary>
        Public Shared SnapOn As Boolean = False
        ''' <summary>
        ''' SnapOn starts False. The 0.5 step is held as the default whether or not snapping is
        ''' switched on.
        ''' </summary>
        Public Shared Snap As Double = 0.5  ' default snap to 0.5
        Public Shared SurfaceContourView As Integer = 0
        Public Shared SurfaceViewPoints As Boolean = False
        Public Shared Show_3D_StructuralSections As Boolean = True
        Public Shared Show_Anchors3D_TimeLine As Boolean = False
        Public Shared Show_Struts3D_TimeLine As Boolean = False
        Public Shared Show_Walls3D_TimeLine As Boolean = False
        Public Shared Show_Transportation_SOURCE_POINTS As Boolean = False
    End Class
End Module
