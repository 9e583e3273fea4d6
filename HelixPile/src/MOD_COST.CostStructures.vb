Imports DevExpress.XtraSplashScreen
Imports MathNet.Numerics
Imports MathNet.Numerics.Statistics.Mcmc
Imports netDxf.Entities

Partial Module MOD_COST
    '---------------------------------------------------------
    'CONSTRUCTION COST ELEMENT CLASSES ****
    '---------------------------------------------------------
    Public Structure WallCost
        ''' <summary>
        ''' Wall cost inputs for soldier pile, secant or cased pile, sheet pile and slurry or tremie
        ''' walls. The array members hold several readings for the same item.
        ''' </summary>
        Dim SP_Type As Integer
        Dim SP_INST() As Double
        Dim SP_Lagging_I As Double
        Dim SP_Lagging_M As Double
        Dim SP_ST_D As Double
        Dim SCP_Type As Integer
        Dim SCP_INST() As Double
        Dim SCP_ST_D As Double
        Dim SHP_Type As Integer
        Dim SHP_INST() As Double
        Dim SHP_MAT() As Double
        Dim SHP_ST_D As Double
        Dim SW_Trench_SOIL As Double
        Dim SW_Trench_ROCK As Double
        Dim SW_Tremie_MAT As Double
        Dim SW_Tremie_INST As Double
        Dim SW_ST_D As Double
        Dim SW_Over As Double
        Dim SW_M_R As Double
        Dim SW_RebarMatMultiplier As Double
        Dim Use_M_Obstruct As Boolean
        Dim M_Obstruct As Double
        Dim f As Double
        Dim m As Double
        Dim Use_SizeFactors As Boolean
        Dim DoNotAllowLessThan1 As Boolean
    End Structure
    '---------------------------------------------------------
    Public Structure TiebackCost
        ''' <summary>
        ''' Tieback (anchor) cost inputs, including readings for service and material cost, headers
        ''' and grout.
        ''' </summary>
        Dim S_Type As Integer                    'anchor type
        Dim Use_M_Obstruct As Boolean
        Dim M_Obstruct As Double
        Dim SC() As Double                      'Readers for service cost
        Dim R_Type As Integer                     'anchor type
        Dim RC() As Double                      'Readers for service cost
        Dim Use_Header As Boolean                'buildup cost
        Dim Header As Double
        Dim UseSizeFactors As Boolean
        Dim f As Double
        Dim m As Double
        Dim ST_D As Double                  'dimater to be substracted from stages in order to estimate new diameter
        Dim Strand_MAT() As Double                       'different readers for material cost of anchor
        Dim grout_MAT As Double
        Dim grout_INST As Double
        Dim grout_Over As Double
    End Structure
    '---------------------------------------------------------
    Public Structure StrutCost
        ''' <summary>
        ''' Strut steel material cost for two steel grades, plus installation.
        ''' </summary>
        Dim Steel_C_36 As Double
        Dim Steel_C_50 As Double
        Dim INST As Double
    End Structure
    '---------------------------------------------------------
    Public Structure SlabCost
        ''' <summary>
        ''' Slab cost inputs, with material and installation cost for rebar and concrete kept
        ''' separate.
        ''' </summary>
        Dim R_MAT As Double         'Rebar mat
        Dim C_MAT As Double         'conc mat
        Dim Mties As Double         'M for reducing material cost due to ties
        Dim R_INST As Double       'rebar install
        Dim C_INST As Double       'concrete install
        Dim Mtop As Double         'multiplier to be used if top-down excavation used
        Dim Conventional As Boolean         'if conventional this is true 
        Dim SW_M As Double          'mutliplier of rebar density (x kg/m3)

    End Structure
    '---------------------------------------------------------
    Public Structure WaleCost
        ''' <summary>
        ''' Waler cost inputs. Include switches wale cost on or off, and W_User replaces the
        ''' computed weight when Use_Assume_Weight is True.
        ''' </summary>
        Dim Include As Boolean
        Dim Cost_MAT_36 As Double
        Dim Cost_MAT_50 As Double
        Dim INST As Double
        Dim Use_Assume_Weight As Boolean
        Dim W_User As Double
    End Structure
    '---------------------------------------------------------
    Public Structure ExcavationCost
        ''' <summary>
        ''' Excavation, backfill, compaction, hauling and contaminated-soil disposal cost inputs.
        ''' </summary>
        Dim S_L As Double          'soil excavation cost per vol
        Dim R_L As Double          'rock excavation cost per vol
        Dim B_L As Double          'backfill cost per vol
        Dim B_M As Double          'backfill material cost per vol
        Dim H_E As Double          'haul excavated soil cost per vol
        Dim C_L As Double          'cost per vol for compaction
        Dim C_M As Double          'cost multiplier for compaction 
        Dim Use_Exc_Mult As Boolean  'if true use multiplier for excavation cost
        Dim Exc_Mult As Double     'multiplier for excavation cost (to account for underwater)
        Dim VOL_EXP As Double      'expasion factor for soil volume (i.e. changes from insite volume to heaped volume for 1.15 factor)
        Dim Use_Mcompact As Boolean
        Dim Use_Sizefactors As Object
        Dim f As Double
        Dim m As Double
        Dim ST_D As Double
        Dim ContaminationType As Integer           'the type for excavated soil disposal bu contamination level
        Dim D1 As Double         'distance from Low concentration recitpients
        Dim D2 As Double         'distance from High concentration recitpients
        Dim CP As Double           'cost per volume and distance
        Dim ContaminationM As Integer
        Dim MC() As Double
        Dim F_Struts As Double
        Dim F_TopDown As Double
    End Structure
    '---------------------------------------------------------
    Public Structure DewaterCost
        ''' <summary>
        ''' Dewatering inputs. User counts for wells and pumps apply only when the matching User
        ''' flag is True.
        ''' </summary>
        Dim Include As Boolean
        Dim Include_Pumps As Boolean
        Dim Include_wells As Boolean
        Dim Wells_INST As Double
        Dim Wells_MAT As Double
        Dim Wells_Nuser As Int32
        Dim Wells_SP As Double
        Dim Wells_User As Boolean
        Dim Wells_ST_D As Double
        Dim Pumps_INST As Double
        Dim Pumps_Nwell As Int32
        Dim Pumps_Nuser As Int32
        Dim Pumps_User As Boolean
    End Structure
    '---------------------------------------------------------
    Public Structure Currency
        ''' <summary>
        ''' DES is the label appended to every cost column header in the stage tables.
        ''' </summary>
        Dim DES As String
        Dim Countries() As Int32
        Dim CONV As Double
    End Structure
    '---------------------------------------------------------
    Public Structure CityCost
        ''' <summary>
        ''' Location cost factors for one city. It is the leaf of the country, state and city lookup
        ''' tree.
        ''' </summary>
        Dim Type As Integer                  'Cost factor type (0= absoulte US, 1= 1/3 usa, 2=custom mult, 3= custom mult abs)
        Dim M_Inst As Double            'Installation cost multiplier: absolute or relative
        Dim M_lab As Double             'Labor cost multiplier: absolute or relative
        Dim M_mat As Double             'material cost multiplier: absolute  or relative
        Dim M_Tot As Double
        Dim Use_Mtot As Boolean
        Dim ZIP1 As String
        Dim ZIP2 As String
        Dim City As String
    End Structure
    '---------------------------------------------------------
    Public Structure StateCost
        ''' <summary>
        ''' States group cities for the location factor lookup.
        ''' </summary>
        Dim Name As String
        Dim Cities() As CityCost
    End Structure
    '---------------------------------------------------------
    Public Structure CountryCost
        ''' <summary>
        ''' Top of the location factor lookup tree.
        ''' </summary>
        Dim Name As String
        Dim States() As StateCost
    End Structure
    '---------------------------------------------------------
    Public Structure StageCost
        ''' <summary>
        ''' Per-stage cost results. Excavation fields ending in T are running totals up to and
        ''' including this stage, and the others are for this stage only. The tables rely on this
        ''' split.
        ''' </summary>
        Dim C_Total As Double                'the total construction cost
        Dim C_TotalPerExcA As Double         'the total cost divided by the excavation area
        Dim C_TotalBasic As Double           'the basic cost without overhead, contingency or mobilization
        Dim C_Over As Double                 'the overhead and profit for contracter
        Dim C_Cont As Double                 'the contigency cost
        Dim C_Mob As Double                 'the mobilization cost
        Dim Cwall As Double                  'total wall cost
        Dim Cwall_MAT As Double              'total wall material cost
        Dim Cwall_INST As Double             'total wall installation cost
        Dim Cwall_MOB As Double
        Dim Qwall_Conc_V As Double               'total concrete volume for construction of wall in (m3)
        Dim Qwall_Lagging_A As Double
        Dim Qwall_Tremie_V As Double             'tremie slurry used for support of trench walls
        Dim Qwall_Tremie_Vsoil As Double
        Dim Qwall_Tremie_Vrock As Double
        Dim Qwall_Rebar_W As Double              'total rebar weight (kg)
        Dim Qwall_Lpile As Double                'total length of soldier pile used (m)
        Dim Qwall_Steel_W As Double              'total weight of steel from soldier piles
        Dim Qwall_Steel_L As Double
        Dim Qwall_Sheet_L As Double
        Dim Qwall_Sheet_W As Double
        Dim Qwall_Sheet_A As Double
        Dim Cwall_MAT_Conc As Double             'cost of material of cast in place wall
        Dim Cwall_MAT_Tremie As Double           'cost of material for tremie trench
        Dim Cwall_MAT_Steel As Double            'cost of material for stell sheet pile wall
        Dim Cwall_MAT_Rebar As Double
        Dim Cwall_MAT_Sheet As Double
        Dim Cwall_MAT_Lagging As Double
        Dim Cwall_INST_Conc As Double            'cost of installation of cast in place wall
        Dim Cwall_INST_Tremie As Double          'cost of trench excavation
        Dim Cwall_INST_Trench As Double          'cost of trench filleing
        Dim Cwall_INST_Steel As Double           'cost of installing steel pile wall
        Dim Cwall_INST_Rebar As Double
        Dim Cwall_INST_TrenchRock As Double
        Dim Cwall_INST_TrenchSoil As Double
        Dim Cwall_INST_Sheet As Double
        Dim Cwall_INST_Lagging As Double
        Dim Ctb As Double                        'total cost of all tiebacks (anchors) in phase
        Dim Ctb_INST As Double                   'installamilion cost of tieback
        Dim Ctb_MAT As Double                    'material cost of tieabck
        Dim Ctb_INST_Soil As Double
        Dim CTB_INST_Rock As Double
        Dim Ctb_MAT_Steel As Double
        Dim Ctb_MAT_Grout As Double
        Dim Ctb_INST_Grout As Double
        Dim Ctb_MAT_Header As Double
        Dim Qtb_Nheader As Double               'total number of headers use for tieback
        Dim Qtb_Wsteel As Double                 'total weight of steel used for tiebacks (kg)
        Dim Qtb_Lsoil As Double                  'total length of tiebacks in soil (m)
        Dim Qtb_Lrock As Double                  'total length of tiebacks in rock (m)
        Dim Qtb_Vgrout As Double                 'total volume of grouted used for tiebacks (m3)
        Dim TB_N() As Double
        Dim Cstruts As Double                    'Total strut cists in the phase
        Dim Cstr_INST As Double                  'total installation cost for struts in the phase
        Dim Cstr_MAT As Double                   'total material cost for struts
        Dim Qstr_W As Double                     'total steel weith for struts in the phase
        Dim Qstr_Wtimber As Double
        Dim Strut_N() As Double
        Dim Cslabs As Double                         'total slab cost
        Dim Cslab_MAT_Conc As Double                 'total slab material cost
        Dim Cslab_MAT_Rebar As Double                'total slab material cost
        Dim Cslab_INST As Double                     'total slab installation
        Dim Cslab_MAT As Double                      'total material cost
        Dim Cslab_INST_Rebar As Double               'current rebar volume cost
        Dim Cslab_INST_Conc As Double                'current conc volume cost
        Dim Qslab_Vconc As Double                    'current slab voluem
        Dim Qslab_Wrebar As Double                   'current slab rebar weight
        Dim Cwales As Double                         'total wale cost
        Dim Cwales_MAT As Double                     'total material cost for waleS
        Dim Cwales_INST As Double                    'total intallmilion for wales
        Dim Qwales_W As Double                       'total weight of wales in the phase
        Dim Qwales_Vconc As Double
        Dim Qwales_Rebar As Double
        Dim Lwales As Double
        Dim CexcT As Double                       'total cost for this excavation phase
        Dim Cexc_SoilT As Double
        Dim Cexc_BackT As Double
        Dim Cexc_BackMT As Double
        Dim Cexc_BackIT As Double
        Dim Cexc_CompT As Double
        Dim Cexc_RockT As Double
        Dim Cexc_ContT As Double
        Dim Cexc_HaulT As Double
        Dim Cexc As Double                        'excavation costs
        Dim Cexc_Soil As Double
        Dim Cexc_Back As Double
        Dim Cexc_BackM As Double
        Dim Cexc_BackI As Double
        Dim Cexc_Comp As Double
        Dim Cexc_Rock As Double
        Dim Cexc_Cont As Double
        Dim Cexc_Haul As Double
        Dim Vexc_Soil As Double
        Dim Vexc_Back As Double
        Dim Vexc_Comp As Double
        Dim Vexc_Rock As Double
        Dim Vexc_Cont As Double
        Dim Vexc_Haul As Double
        Dim Vexc_SoilT As Double
        Dim Vexc_BackT As Double
        Dim Vexc_CompT As Double
        Dim Vexc_RockT As Double
        Dim Vexc_ContT As Double
        Dim Vexc_HaulT As Double
        Dim Cwtr As Double           'Total dewaterinng cost
        Dim Cwtr_T As Double          'the summary of total wtr cost (from this and previous)
        Dim Time_Dewater As Double    'dewatering time
        Dim A_Dewater As Double      'area for which water was excavated (i.e. sum of previous stages)
        Dim WTR_nWells As Double     'number of wells
        Dim WTR_nWellsACT As Double
        Dim WTR_nPumps As Double     'number of pumps required
        Dim WTR_nPumpsACT As Double
        Dim WTR_Lwells As Double     'total length of wells in phase
        Dim Cwtr_Wells_MAT As Double  'material cost for wells
        Dim Cwtr_Wells_INST As Double  'installation cost for wells
        Dim Cwtr_Pumps_I As Double    'installation cost for pumps
        Dim Cwtr_Pumps_IT As Double    'installation cost for pumps
        Dim CostTunnels As Double
    End Structure
    '---------------------------------------------------------
    Public Structure COST
        ''' <summary>
        ''' All cost inputs for one project: optional percentages, global multiplier, model lengths,
        ''' location factors, currency and one settings block per construction element.
        ''' </summary>
        Dim Include_MOB As Boolean
        Dim Include_Over As Boolean
        Dim Include_Cont As Boolean
        Dim Include_MGlobal As Boolean
        Dim P_MOB As Double
        Dim P_Over As Double ' multiplier of overhead and profit of contractor
        Dim P_Cont As Double
        Dim M_Global As Double
        Dim Use_total_M As Boolean
        Dim UnitSystem As Integer
        Dim Currency_AutoConvert As Boolean
        Dim Use_Length As Boolean
        Dim Exc_L As Double
        Dim Exc_PER As Double
        Dim Exc_Lsup As Double
        Dim TimeType As Integer                              'Type of time calculation: 0= no time, 1=entered time per stage, 2= calculated 
        Dim TimePerStage As Double
        Dim TimeTotal As Double
        Dim CityCST As CityCost
        Dim CountryDes As String
        Dim StateDes As String
        Dim CUR As Currency
        Dim C_WALL As WallCost
        Dim C_TB As TiebackCost
        Dim C_STR As StrutCost
        Dim C_SLB As SlabCost
        Dim C_WALE As WaleCost
        Dim C_EXC As ExcavationCost
        Dim C_WTR As DewaterCost
        Dim C_TUNNELS As Double
    End Structure

    '-----------------------------------------
    'EXPORTS IN TABLES
    Public Sub Cost_PrepareExcavationCostTableAllStages(ByRef S(,) As String, ByRef ST As List(Of Stage), ByRef C As COST, ByRef MyI As ProjectInformation, ByRef OptShortDes As Boolean)
        ' Builds a 23-column table (field index first, row index second). Row 0 holds headers,
        ' rows 1 to n+1 hold stages, and row n+2 holds totals. For example, 3 stages give S(22,
        ' 4).
        Dim i As Integer
        Dim n As Integer
        Dim curdes As String
        Dim UNITqg As String
        ' An empty stage list gives n = -1. The loops then skip, but ST(n) in the totals block
        ' throws, so at least one stage is required.
        n = ST.Count - 1
        ' S must stay ByRef. ReDim allocates a new array, and only ByRef hands it back to the
        ' caller.
        ReDim S(22, (n + 2))                                    'last row for summary of total
        curdes = " (" & C.CUR.DES & ")"
        ' Units come from the project's unit system, not C.UnitSystem. Value 1 means cubic yards,
        ' and every other value falls back to m3.
        Select Case MyI.UnitSystem
            Case 1
                UNITqg = " (CY)"
            Case Else
                UNITqg = " (m3)"
        End Select
        '------------tables headers
        S(0, 0) = "Stage"
        ' Short headers keep the same column order as the long ones, so callers can switch modes
        ' without remapping columns.
        If OptShortDes = False Then
            S(1, 0) = "Cumulative cost"
            S(2, 0) = "Total stage cost"
            S(3, 0) = "Excavated soil" & UNITqg
            S(4, 0) = "Excavated rock" & UNITqg
            S(5, 0) = "Backfill " & UNITqg
            S(6, 0) = "Excavated soil cost" & curdes
            S(7, 0) = "Total excavated soil cost" & curdes
            S(8, 0) = "Excavated rock cost" & curdes
            S(9, 0) = "Total excavated rock cost" & curdes
            S(10, 0) = "Backfill cost" & curdes
            S(11, 0) = "Backfill material" & curdes
            S(12, 0) = "Backfill installation" & curdes
            S(13, 0) = "Total backfill cost" & curdes
            S(14, 0) = "Soil compaction volume" & UNITqg              'CUMULATIVE
            S(15, 0) = "Soil compaction cost" & curdes         'CUMULATIVE
            S(16, 0) = "Total compaction cost" & curdes
            S(17, 0) = "Contaminated soil " & UNITqg
            S(18, 0) = "Contaminated soil cost" & curdes
            S(19, 0) = "Total contaminated soil cost" & curdes
            S(20, 0) = "Hauling volume" & UNITqg
            S(21, 0) = "Hauling cost" & curdes
            S(22, 0) = "Total hauling cost" & curdes
        Else
            S(1, 0) = "Cumulative"
            S(2, 0) = "Stage"
            S(3, 0) = "Soil exc" & UNITqg
            S(4, 0) = "Rock exc" & UNITqg
            S(5, 0) = "Backfill " & UNITqg
            S(6, 0) = "Soil cost" & curdes
            S(7, 0) = "Total soil" & curdes
            S(8, 0) = "Rock cost" & curdes
            S(9, 0) = "Total rock cost" & curdes
            S(10, 0) = "Backfill" & curdes
            S(11, 0) = "Back. MAT" & curdes
            S(12, 0) = "Back. LAB" & curdes
            S(13, 0) = "Back. TOTAL" & curdes
            S(14, 0) = "Comp. V" & UNITqg              'CUMULATIVE
            S(15, 0) = "Comp. " & curdes         'CUMULATIVE
            S(16, 0) = "Comp. TOT" & curdes
            S(17, 0) = "Contam. V" & UNITqg
            S(18, 0) = "Contam.  " & curdes
            S(19, 0) = "Contam. TOT" & curdes
            S(20, 0) = "Haul V" & UNITqg
            S(21, 0) = "Haul " & curdes
            S(22, 0) = "Haul TOT" & curdes
        End If
        '-------------fill it with the data
        For i = 0 To n
            Dim Row As Integer = i + 1

            S(0, Row) = ST(i).Name
            ' Stages without a calculated cost still get a row, showing their name and "N/C" in
            ' every other column.
            If ST(i).CostIsCalculated Then
                ' Math.Round returns a Double. The assignment into a String array relies on
                ' implicit conversion, so the text follows the current culture's number format.
                S(1, Row) = Math.Round(ST(i).Cost_S.CexcT, 0)
                S(2, Row) = Math.Round(ST(i).Cost_S.Cexc, 0)
                S(3, Row) = Math.Round(ST(i).Cost_S.Vexc_Soil, 1)
                S(4, Row) = Math.Round(ST(i).Cost_S.Vexc_Rock, 1)
                S(5, Row) = Math.Round(ST(i).Cost_S.Vexc_Back, 1)
                S(6, Row) = Math.Round(ST(i).Cost_S.Cexc_Soil, 1)
                S(7, Row) = Math.Round(ST(i).Cost_S.Cexc_SoilT, 1)
                S(8, Row) = Math.Round(ST(i).Cost_S.Cexc_Rock, 1)
                S(9, Row) = Math.Round(ST(i).Cost_S.Cexc_RockT, 1)
                S(10, Row) = Math.Round(ST(i).Cost_S.Cexc_Back, 1)
                S(11, Row) = Math.Round(ST(i).Cost_S.Cexc_BackM, 1)
                S(12, Row) = Math.Round(ST(i).Cost_S.Cexc_BackI, 1)
                S(13, Row) = Math.Round(ST(i).Cost_S.Cexc_BackT, 1)
                S(14, Row) = Math.Round(ST(i).Cost_S.Vexc_Comp, 1)
                S(15, Row) = Math.Round(ST(i).Cost_S.Cexc_Comp, 1)
                S(16, Row) = Math.Round(ST(i).Cost_S.Cexc_CompT, 1)
                S(17, Row) = Math.Round(ST(i).Cost_S.Vexc_Cont, 1)
                S(18, Row) = Math.Round(ST(i).Cost_S.Cexc_Cont, 1)
                S(19, Row) = Math.Round(ST(i).Cost_S.Cexc_ContT, 1)
                S(20, Row) = Math.Round(ST(i).Cost_S.Vexc_Haul, 1)
                S(21, Row) = Math.Round(ST(i).Cost_S.Cexc_Haul, 1)
                S(22, Row) = Math.Round(ST(i).Cost_S.Cexc_HaulT, 1)
            Else
                ' Starts at 1 so column 0 keeps the stage name. The upper bound follows the ReDim,
                ' so adding columns there is enough.
                For ii As Integer = 1 To S.GetUpperBound(0)
                    S(ii, Row) = "N/C"
                Next
            End If
        Next
        '----------get the total costs
        Dim vals(S.GetUpperBound(0)) As Object
        ' Columns 1, 7, 9, 13, 16, 19 and 22 hold running totals. Their grand total is the last
        ' stage's value, not a sum, which would count earlier stages again.
        i = n
        vals(1) = ST(i).Cost_S.CexcT
        vals(7) = ST(i).Cost_S.Cexc_SoilT
        vals(9) = ST(i).Cost_S.Cexc_RockT
        vals(13) = ST(i).Cost_S.Cexc_BackT
        vals(16) = ST(i).Cost_S.Cexc_CompT
        vals(19) = ST(i).Cost_S.Cexc_ContT
        vals(22) = ST(i).Cost_S.Cexc_HaulT
        ' Per-stage columns are summed over every stage, whether or not CostIsCalculated is set
        ' for it.
        For i = 0 To n
            ' vals is an Object array. Its first += starts from Nothing, which late binding treats
            ' as zero. Column 0 is never set and is skipped below.
            vals(2) += ST(i).Cost_S.Cexc
            vals(3) += ST(i).Cost_S.Vexc_Soil
            vals(4) += ST(i).Cost_S.Vexc_Rock
            vals(5) += ST(i).Cost_S.Vexc_Back
            vals(6) += ST(i).Cost_S.Cexc_Soil
            vals(8) += ST(i).Cost_S.Cexc_Rock
            vals(10) += ST(i).Cost_S.Cexc_Back
            vals(11) += ST(i).Cost_S.Cexc_BackM
            vals(12) += ST(i).Cost_S.Cexc_BackI
            vals(14) += ST(i).Cost_S.Vexc_Comp
            vals(15) += ST(i).Cost_S.Cexc_Comp
            vals(17) += ST(i).Cost_S.Vexc_Cont
            vals(18) += ST(i).Cost_S.Cexc_Cont
            vals(20) += ST(i).Cost_S.Vexc_Haul
            vals(21) += ST(i).Cost_S.Cexc_Haul
        Next
        '-----------------------------------------------------
        Dim Rowtot As Integer = n + 2
        ' The totals row sits after the last stage row, at n+2.
        S(0, Rowtot) = "Totals"
        For i = 1 To S.GetUpperBound(0)
            ' Totals are rounded to whole units, while stage rows above keep one decimal for
            ' volumes and part costs. For example, stage values 10.4 and 10.4 show a total of 21,
            ' not 20.8.
            S(i, Rowtot) = Math.Round(vals(i), 0)
        Next
    End Sub
    '---------------------------------------
    Public Sub Cost_PrepareWalerCostTableAllStages(ByRef S(,) As String, ByRef ST As List(Of Stage), ByRef C As COST, ByRef MyI As ProjectInformation, ByRef OptShortDes As Boolean)
        ' Builds a 7-column waler table with two header rows: labels in row 0 and units in row 1.
        ' Stage i goes in row i+2, so the last stage fills row n+2 and no totals row is written.
        Dim i As Integer
        Dim n As Integer
        Dim cow As String
        Dim Unitqty As String
        Dim UnitW As String
        Dim RE As Integer
        n = ST.Count - 1
        ' For example, 3 stages give S(6, 4), with stages in rows 2 to 4. An empty list gives S(6,
        ' 1) with headers only, and no exception is raised.
        ReDim S(6, (n + 2))                                    'last row for summary of total
        cow = "(" & C.CUR.DES & ")"
        Select Case MyI.UnitSystem
            Case 1
                Unitqty = "(CY)"
                ' Both unit systems label weights in tons. Only the volume unit changes with
                ' UnitSystem.
                UnitW = "(Tons)"
            Case Else
                Unitqty = "(m3)"
                UnitW = "(Tons)"
        End Select
        ' --  ----------tables headers
        RE = 0
        S(0, RE) = " "
        S(1, RE) = "Total cost"
        S(2, RE) = "Material"
        S(3, RE) = "Installation"
        S(4, RE) = "Steel weight"
        S(5, RE) = "Conc. volume"
        S(6, RE) = "Rebar weight"
        ' The second header row carries only units, so column widths can stay narrow.
        RE = 1
        S(0, RE) = "Stage"
        S(1, RE) = cow
        S(2, RE) = cow
        S(3, RE) = cow
        S(4, RE) = UnitW
        S(5, RE) = Unitqty
        S(6, RE) = UnitW
        '-------------fill it with the data

        For i = 0 To n
            ' Unlike the excavation table, CostIsCalculated is not checked here, so every stage
            ' shows its stored wale values.
            RE = i + 2
            S(0, RE) = ST(i).Name
            S(1, RE) = Math.Round(ST(i).Cost_S.Cwales, 0)
            S(2, RE) = Math.Round(ST(i).Cost_S.Cwales_MAT, 0)
            S(3, RE) = Math.Round(ST(i).Cost_S.Cwales_INST, 0)
            S(4, RE) = Math.Round(ST(i).Cost_S.Qwales_W, 1)
            S(5, RE) = Math.Round(ST(i).Cost_S.Qwales_Vconc, 1)
            S(6, RE) = Math.Round(ST(i).Cost_S.Qwales_Rebar, 0)
        Next

    End Sub
    '--------------------------------------
    Public Function Cost_SummaryAssumptionsString(ByRef C As COST, ByRef MyI As ProjectInformation) As String
        ' Builds the notes text shown with a cost estimate. Each optional line appears only when
        ' its Include or Use flag is True.
        Dim s As String
        s = "Cost estimation notes: " & vbNewLine
        s += "Cost estimation is is approximate, actual costs will vary depending on many factors" & vbNewLine
        s += "INST= Installation cost that includes labor and equipment" & vbNewLine
        s += "MAT= Material costs, i.e. steel, reinforcement, concrete, etc." & vbNewLine
        s += "HAUL= Hauling costs, for transporting excavation soils" & vbNewLine
        If C.Include_MOB = True Then
            ' The stored value is printed unchanged with a "%" appended, so 5 reads as "5%".
            s += "Cost estimate includes mobilization at " & C.P_MOB & "%" & vbNewLine
        End If
        If C.Include_Over = True Then
            s += "Cost estimate includes overhead and profit at " & C.P_Over & vbNewLine
        End If
        If C.Include_Cont = True Then
            s += "Cost estimate includes contigency at " & C.P_Cont & "%" & vbNewLine
        End If
        If C.Include_MGlobal = True Then
            s += "Global cost multiplier used at m= " & C.M_Global & vbNewLine
        End If
        '----------------------------
        If C.Use_Length = True Then
            ' Lengths are rounded to 3 decimals, and the unit is appended with no space between.
            s += "Cost estimate performed for model length L= " & Math.Round(C.Exc_L, 3) & MyI.UnitL & vbNewLine
            s += "Length used for supports Lsupports= " & Math.Round(C.Exc_Lsup, 3) & MyI.UnitL & vbNewLine
            s += "Length used for excavation perimeter Lper= " & Math.Round(C.Exc_PER, 3) & MyI.UnitL & vbNewLine
        Else
            ' Without a model length, every reported cost is for a 1-unit strip of the model.
            s += "Costs reported per 1" & MyI.UnitL & " of model" & vbNewLine
        End If
        '-----------------------------------------
        Return s
    End Function
    '----------------------------------------------------------
End Module 'MOD_COST
