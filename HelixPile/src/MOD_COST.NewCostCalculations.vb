Imports HelixPile.clsPile

Imports DeepEx
Imports DeepEx.PolygonOps
Imports DeepEx.TB_Soil_Properties

Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.Tensors.Tensor
Imports MathNet.Numerics.Interpolation
Imports MathNet.Numerics.RootFinding



Partial Module MOD_COST

#Region "NewCOSTcalculations"

    ''' <summary>
    ''' Loops from 0 to GetNumberOfStages inclusive and indexes S(i), so Staging(0).S must hold at
    ''' least GetNumberOfStages + 1 stages. The user length is fixed off (False, 0) for every stage.
    ''' </summary>
    Public Sub CalculateDScostDefinedWsec(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef Wsec0 As Wall, ByRef MyStruts As List(Of Strut), ByRef MyTiebacks() As Tieback)
        For i = 0 To DS.GetNumberOfStages()
            Calculate_StageCostDefinedWallSection0(i, DS.Staging(0).S, DS.Supports, DS.Staging(0).Water, P3.Borings(DS.BoringIndex), P3.DEEP_COST(0), DS.ProjectInfo, DS, False, 0, P3, Wsec0, MyStruts, MyTiebacks)
            ' DRAW_COST_ESTIMATION reads this flag and shows the stage totals only when it is set.
            DS.Staging(0).S(i).CostIsCalculated = True
        Next
    End Sub
    ''' <summary>
    ''' Totals every wall section into Staging(0).S(MyN).Cost_S, then adds the non-wall items.
    ''' Calling it twice for the same stage adds the section quantities and costs again.
    ''' </summary>
    Public Sub Calculate_StageCostDefinedWallSection0(ByVal MyN As Integer, ByRef ST As List(Of Stage), ByRef SP As List(Of Support), ByRef GWT As GroundWater, ByRef B As Boring, ByRef C As COST, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef OptUseUserLength As Boolean, ByRef UserLength As Double, ByRef P3 As Project3D_Deep, ByRef Wsec0 As Wall, ByRef MyStruts As List(Of Strut), ByRef MyTiebacks() As Tieback)
        'get installation and materials factor
        Dim Minst, Mmat, xLen, y As Double
        Dim i As Integer

        'get installation and material factors
        COST_SetInstallationMaterialFactors(C, Minst, Mmat)


        'calculate total length of all wall sections
        'get the length of all the wall length
        For i = 0 To MyN
            ' xLen starts at 0 and keeps the deepest excavation below the wall top over stages
            ' 0..MyN. A later stage's wall is therefore never shorter than an earlier one. If
            ' every level is above the top, xLen stays 0.
            xLen = Math.Max(xLen, DS.Staging(0).MyWall.Top - DS.Staging(0).S(i).GetExcavationLevel())
        Next

        'calculate wall length,rebar,concrete, soldier piles, etc.
        If DS.BaseWallIsActive(0, MyN) Then
            Calculate_Wall_Quantities(Wsec0, ST(MyN).Cost_S, C, B, C.Use_Length, MyI, xLen, DS.Staging(0).RT_Wal, DS.Staging(0).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(0).MyWall, P3)
            CostCalc_Wall(Minst, Mmat, Wsec0, C, ST(MyN).Cost_S, ST, MyN, B, MyI, DS.Staging(0).RT_Wal, False, OptUseUserLength, UserLength, DS.Staging(0).Wres, DS.Staging(0).MyWall.L, DS.Staging(0).MyWall, P3)
        End If

        'check if there are more than one wall
        If DS.GetNumberOfWalls > 0 Then
            ' Extra sections are indexed 1..GetNumberOfWalls, so Staging(k) and MyWall(k) must
            ' exist for each k.
            For k = 1 To DS.GetNumberOfWalls

                'get the length of all the wall length
                y = 0
                For i = 0 To MyN
                    ' y is reset for each k, so each section's length comes from its own
                    ' excavation levels only.
                    y = Math.Max(y, DS.Staging(k).MyWall.Top - DS.Staging(k).Wres.RES.EL(DS.Staging(k).Wres.RES.iExc(i)))
                Next

                'calculate wall length,rebar,concrete, soldier piles, etc.
                If DS.BaseWallIsActive(k, MyN) Then

                    ' A section with the same wall index as the base reuses Wsec0; any other gets
                    ' a section object built from DS.
                    If DS.MyWall(k).MyWallIndex = DS.MyWall(0).MyWallIndex Then
                        Calculate_Wall_Quantities(Wsec0, DS.Staging(k).S(MyN).Cost_S, C, B, C.Use_Length, MyI, y, DS.Staging(k).RT_Wal, DS.Staging(k).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(k).MyWall, P3)
                    Else
                        'get the wall section therefore here we create a new object
                        Dim WX As Wall = DS.GetWallSection(k, P3)
                        Calculate_Wall_Quantities(WX, DS.Staging(k).S(MyN).Cost_S, C, B, C.Use_Length, MyI, y, DS.Staging(k).RT_Wal, DS.Staging(k).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(k).MyWall, P3)
                    End If

                End If

                'all walls to stage 0
                COST_Add_WallQuantities(DS.Staging(0).S(MyN).Cost_S, DS.Staging(k).S(MyN).Cost_S)

                ' Quantities of section k are already in stage 0 at this point; only its cost is
                ' still to be added below.
                If DS.MyWall(k).MyWallIndex = DS.MyWall(0).MyWallIndex Then
                    CostCalc_Wall(Minst, Mmat, Wsec0, C, DS.Staging(k).S(MyN).Cost_S, DS.Staging(k).S, MyN, B, MyI, DS.Staging(k).RT_Wal, False, OptUseUserLength, UserLength, DS.Staging(k).Wres, DS.Staging(k).MyWall.L, DS.Staging(k).MyWall, P3)
                Else
                    Dim WX As Wall = DS.GetWallSection(k, P3)
                    CostCalc_Wall(Minst, Mmat, WX, C, DS.Staging(k).S(MyN).Cost_S, DS.Staging(k).S, MyN, B, MyI, DS.Staging(k).RT_Wal, False, OptUseUserLength, UserLength, DS.Staging(k).Wres, DS.Staging(k).MyWall.L, DS.Staging(k).MyWall, P3)
                End If


                'add the cost of this wall to stage 0
                COST_Add_WallStageCost(DS.Staging(0).S(MyN).Cost_S, DS.Staging(k).S(MyN).Cost_S)
            Next

        End If

        ' Runs after every section has been summed into stage 0, so it sees the combined
        ' quantities and costs.
        Cost_AddAllWallElements(DS, MyN, C, DS.Staging(0).S(MyN).Cost_S, Minst, Mmat, B, MyI, OptUseUserLength, UserLength, P3)

        'calculate cost for non wall section
        Calculate_NonWallStagesCostAndAddTotal(MyN, ST, SP, GWT, B, C, MyI, DS, OptUseUserLength, UserLength, P3, Minst, Mmat, MyStruts, MyTiebacks)

    End Sub
    ''' <summary>
    ''' Factors arrive as percentages and become multipliers, e.g. M_Inst 110 with M_Global 1.05,
    ''' contingency 10 and mobilization 5 gives 1.10 * 1.05 * 1.15 = 1.32825. Get_Minst, Get_Mmat
    ''' and COST_ADD_TOTAL repeat this logic and must stay in step with it, or costs from different
    ''' paths will disagree.
    ''' </summary>
    Public Sub COST_SetInstallationMaterialFactors(ByRef C As COST, ByRef Minst As Double, ByRef Mmat As Double)
        'get the installation and material factor
        'if total is selected (not preferred) use it
        '(for versions 04.20-04.30 included in C, but these over estimate the cost due to non linear trend (i.e. square root of the cost)
        If C.Use_total_M = True Then
            ' With the total factor selected, installation and material use the same multiplier.
            Minst = C.CityCST.M_Tot / 100
            Mmat = C.CityCST.M_Tot / 100
        Else
            Minst = C.CityCST.M_Inst / 100
            Mmat = C.CityCST.M_mat / 100
        End If


        'multiply by multipliers should they exist
        '(already included into the value)
        If C.Include_MGlobal = True Then
            Minst *= C.M_Global
            Mmat *= C.M_Global
        End If
        'multiply by all other factors (by adding them)
        Dim Madd As Double
        If C.Include_Cont = True Then Madd += C.P_Cont
        If C.Include_MOB = True Then Madd += C.P_MOB
        If C.Include_Over = True Then Madd += C.P_Over
        ' Percentages are summed, not compounded: 10 and 5 give 1.15, not 1.155.
        Madd = 1 + (Madd / 100)
        Minst *= Madd
        Mmat *= Madd
    End Sub
    ''' <summary>
    ''' Adds quantities only; costs are merged separately by COST_Add_WallStageCost.
    ''' </summary>
    Public Sub COST_Add_WallQuantities(ByRef COST_1 As StageCost, ByRef COST_TO_ADD As StageCost)
        'add wall volumes
        COST_1.Qwall_Conc_V += COST_TO_ADD.Qwall_Conc_V
        COST_1.Qwall_Lagging_A += COST_TO_ADD.Qwall_Lagging_A
        COST_1.Qwall_Rebar_W += COST_TO_ADD.Qwall_Rebar_W
        COST_1.Qwall_Sheet_A += COST_TO_ADD.Qwall_Sheet_A
        COST_1.Qwall_Sheet_L += COST_TO_ADD.Qwall_Sheet_L
        COST_1.Qwall_Sheet_W += COST_TO_ADD.Qwall_Sheet_W
        COST_1.Qwall_Steel_L += COST_TO_ADD.Qwall_Steel_L
        COST_1.Qwall_Steel_W += COST_TO_ADD.Qwall_Steel_W
        COST_1.Qwall_Tremie_V += COST_TO_ADD.Qwall_Tremie_V
        COST_1.Qwall_Tremie_Vrock += COST_TO_ADD.Qwall_Tremie_Vrock
        COST_1.Qwall_Tremie_Vsoil += COST_TO_ADD.Qwall_Tremie_Vsoil
    End Sub
    Public Sub COST_Add_WallStageCost(ByRef COST_1 As StageCost, ByRef COST_TO_ADD As StageCost)
        'add wall costs
        COST_1.Cwall += COST_TO_ADD.Cwall
        COST_1.Cwall_INST += COST_TO_ADD.Cwall_INST
        COST_1.Cwall_INST_Conc += COST_TO_ADD.Cwall_INST_Conc
        COST_1.Cwall_INST_Lagging += COST_TO_ADD.Cwall_INST_Lagging
        COST_1.Cwall_INST_Rebar += COST_TO_ADD.Cwall_INST_Rebar
        COST_1.Cwall_INST_Sheet += COST_TO_ADD.Cwall_INST_Sheet
        COST_1.Cwall_INST_Steel += COST_TO_ADD.Cwall_INST_Steel
        COST_1.Cwall_INST_Tremie += COST_TO_ADD.Cwall_INST_Tremie
        COST_1.Cwall_INST_Trench += COST_TO_ADD.Cwall_INST_Trench
        COST_1.Cwall_INST_TrenchRock += COST_TO_ADD.Cwall_INST_TrenchRock
        COST_1.Cwall_INST_TrenchSoil += COST_TO_ADD.Cwall_INST_TrenchSoil

        COST_1.Cwall_MAT += COST_TO_ADD.Cwall_MAT
        COST_1.Cwall_MAT_Conc += COST_TO_ADD.Cwall_MAT_Conc
        COST_1.Cwall_MAT_Lagging += COST_TO_ADD.Cwall_MAT_Lagging
        COST_1.Cwall_MAT_Rebar += COST_TO_ADD.Cwall_MAT_Rebar
        COST_1.Cwall_MAT_Sheet += COST_TO_ADD.Cwall_MAT_Sheet
        COST_1.Cwall_MAT_Steel += COST_TO_ADD.Cwall_MAT_Steel
        COST_1.Cwall_MAT_Tremie += COST_TO_ADD.Cwall_MAT_Tremie

        COST_1.Cwall_MOB += COST_TO_ADD.Cwall_MOB

    End Sub
    ''' <summary>
    ''' The component costs summed here are taken as already marked up by Madd. Dividing by Madd
    ''' backs out the base before the markups are split. For example, overhead 15, mobilization 5,
    ''' contingency 10 give Madd 1.30. A total of 130000 then gives a basic cost of 100000, with
    ''' 15000 overhead, 5000 mobilization and 10000 contingency.
    ''' </summary>
    Public Sub COST_ADD_TOTAL(ByRef STC As StageCost, ByRef C As COST)
        'get installation and materials factor
        Dim Minst, Mmat, Madd, PercCont, PercOver, PercMOB As Double
        'get the installation and material factor
        'if total is selected (not preferred) use it
        '(for versions 04.20-04.30 included in C, but these over estimate the cost due to non linear trend (i.e. square root of the cost)
        If C.Use_total_M = True Then
            Minst = C.CityCST.M_Tot / 100
            Mmat = C.CityCST.M_Tot / 100
        Else
            Minst = C.CityCST.M_Inst / 100
            Mmat = C.CityCST.M_mat / 100
        End If

        'multiply by multipliers should they exist
        '(already included into the value)
        If C.Include_MGlobal = True Then
            Minst *= C.M_Global
            Mmat *= C.M_Global
        End If
        'multiply by all other factors (by adding them)
        If C.Include_Cont = True Then PercCont = C.P_Cont
        If C.Include_MOB = True Then PercMOB += C.P_MOB
        If C.Include_Over = True Then PercOver += C.P_Over
        Madd = 1 + (PercCont + PercMOB + PercOver) / 100
        Minst *= Madd
        Mmat *= Madd


        'calculate material cost-------------------------------------
        '************************************
        'stagecost
        STC.C_Total = STC.Cwall
        STC.C_Total += STC.Ctb
        STC.C_Total += STC.Cstruts
        STC.C_Total += STC.Cslabs
        STC.C_Total += STC.CexcT
        STC.C_Total += STC.Cwtr_T

        'calculate total
        STC.C_TotalBasic = (STC.C_Total / Madd)
        STC.C_Over = (PercOver / 100) * STC.C_TotalBasic
        STC.C_Mob = (PercMOB / 100) * STC.C_TotalBasic
        STC.C_Cont = (PercCont / 100) * STC.C_TotalBasic

    End Sub
    ''' <summary>
    ''' Equals the Minst value from COST_SetInstallationMaterialFactors for the same C.
    ''' </summary>
    Public Function Get_Minst(ByRef C As COST) As Double
        'get installation and materials factor
        Dim Minst, Madd As Double
        'get the installation and material factor
        'if total is selected (not preferred) use it
        '(for versions 04.20-04.30 included in C, but these over estimate the cost due to non linear trend (i.e. square root of the cost)
        If C.Use_total_M = True Then
            Minst = C.CityCST.M_Tot / 100
        Else
            Minst = C.CityCST.M_Inst / 100
        End If
        'multiply by multipliers should they exist
        '(already included into the value)
        If C.Include_MGlobal = True Then
            Minst *= C.M_Global
        End If
        'multiply by all other factors (by adding them)
        If C.Include_Cont = True Then Madd += C.P_Cont
        If C.Include_MOB = True Then Madd += C.P_MOB
        If C.Include_Over = True Then Madd += C.P_Over
        Madd = 1 + (Madd / 100)
        Minst *= Madd
        'return value
        Return Minst
    End Function
    ''' <summary>
    ''' Equals the Mmat value from COST_SetInstallationMaterialFactors for the same C.
    ''' </summary>
    Public Function Get_Mmat(ByRef C As COST) As Double
        'get installation and materials factor
        Dim Mmat, Madd As Double
        'get the installation and material factor
        'if total is selected (not preferred) use it
        '(for versions 04.20-04.30 included in C, but these over estimate the cost due to non linear trend (i.e. square root of the cost)
        If C.Use_total_M = True Then
            Mmat = C.CityCST.M_Tot / 100
        Else
            Mmat = C.CityCST.M_mat / 100
        End If
        'multiply by multipliers should they exist
        '(already included into the value)
        If C.Include_MGlobal = True Then
            Mmat *= C.M_Global
        End If
        'multiply by all other factors (by adding them)
        If C.Include_Cont = True Then Madd += C.P_Cont
        If C.Include_MOB = True Then Madd += C.P_MOB
        If C.Include_Over = True Then Madd += C.P_Over
        Madd = 1 + (Madd / 100)
        Mmat *= Madd
        'return value
        Return Mmat
    End Function
    Public Sub DRAW_COST_ESTIMATION(ByRef ST As Stage, ByRef g As Graphics, ByRef xLOC As Integer, ByRef Yloc As Integer, ByRef P3 As Project3D_Deep)
        Dim NewPen As New System.Drawing.Pen(System.Drawing.Color.Black)
        NewPen.Width = 1
        Dim Fnt As New Font("Arial", 8, FontStyle.Regular)
        Dim xBrush As New SolidBrush(System.Drawing.Color.Black)
        Dim smallBrush As New SolidBrush(System.Drawing.Color.Black)
        '************************************
        'get and show appropriate text----------------------------------
        '************************************
        'if cost has been calculated
        Dim DESCUR As String = P3.DEEP_COST(0).CUR.DES
        ' Costs are rounded to whole currency units and the cost index to one decimal.
        If ST.CostIsCalculated = True Then
            Dim S As String = "TOTAL COST ESTIMATES " & vbCrLf
            S = S & "Total Cost: " & DESCUR & Math.Round(ST.Cost_S.C_Total, 0) & vbCrLf

            S = S & "Wall Cost: " & DESCUR & Math.Round(ST.Cost_S.Cwall, 0) & vbCrLf
            S = S & "Tieback Cost: " & DESCUR & Math.Round(ST.Cost_S.Ctb, 0) & vbCrLf
            S = S & "Strut Cost: " & DESCUR & Math.Round(ST.Cost_S.Cstruts, 0) & vbCrLf
            S = S & "Slab Cost: " & DESCUR & Math.Round(ST.Cost_S.Cslabs, 0) & vbCrLf
            S = S & "Wale Cost: " & DESCUR & Math.Round(ST.Cost_S.Cwales, 0) & vbCrLf
            S = S & "Excavation Cost: " & DESCUR & Math.Round(ST.Cost_S.CexcT, 0) & vbCrLf
            S = S & "Dewater Cost: " & DESCUR & Math.Round(ST.Cost_S.Cwtr_T, 0) & vbCrLf
            S = S & "Cost index: " & DESCUR & Math.Round(ST.Cost_S.C_TotalPerExcA, 1) & "/" & P3.GeneralInfo.UnitL & "^2"

            g.DrawString(S, Fnt, xBrush, xLOC, Yloc)
        Else
            Dim S As String = "STAGE COST NOT ESTIMATED"
            g.DrawString(S, Fnt, xBrush, xLOC, Yloc)
        End If
        NewPen.Dispose()
        Fnt.Dispose()
        xBrush.Dispose()
        smallBrush.Dispose()
    End Sub
    ''' <summary>
    ''' S is indexed (column, row): columns 0..9 follow the list below, row 0 holds the headers and
    ''' stage i goes in row i + 1. For example, 3 stages give S(9, 3). An empty list leaves only the
    ''' header row. S is ByRef because ReDim replaces the array.
    ''' </summary>
    Public Sub Cost_PrepareSummaryTable(ByRef S(,) As String, ByRef ST As List(Of Stage), ByRef C As COST, ByRef UseShortDES As Boolean, ByRef MyI As ProjectInformation)
        '0 = stage, 1 = C_Total,2=Cwall,3=Ctb,4=Cstruts,5=Cslabs,6=Cwales,7=CexcT,8=Cwtr_T,9=C_TotalPerExcA
        Dim imax As Integer = ST.Count - 1
        ReDim S(9, ST.Count - 1 + 1)
        S(0, 0) = "Stage"
        If UseShortDES = False Then
            S(1, 0) = "Total cost " & C.CUR.DES
            S(2, 0) = "Wall cost " & C.CUR.DES
            S(3, 0) = "Tieback cost " & C.CUR.DES
            S(4, 0) = "Strut cost " & C.CUR.DES
            S(5, 0) = "Slab cost " & C.CUR.DES
            S(6, 0) = "Wale cost " & C.CUR.DES
            S(7, 0) = "Excavation cost " & C.CUR.DES
            S(8, 0) = "Dewatering cost " & C.CUR.DES
            S(9, 0) = "Cost index " & C.CUR.DES & "/" & MyI.UnitL & "2"
        Else
            S(1, 0) = "Total " & C.CUR.DES
            S(2, 0) = "Wall " & C.CUR.DES
            S(3, 0) = "Tiebacks " & C.CUR.DES
            S(4, 0) = "Struts " & C.CUR.DES
            S(5, 0) = "Slab " & C.CUR.DES
            S(6, 0) = "Walers " & C.CUR.DES
            S(7, 0) = "Excavate " & C.CUR.DES
            S(8, 0) = "Dewater" & C.CUR.DES
            S(9, 0) = C.CUR.DES & "/" & MyI.UnitL & "2"
        End If
        For i = 0 To imax
            Dim imaxP1 As Integer = i + 1
            S(0, imaxP1) = ST.Item(i).Name
            ' The rounded Double is implicitly converted to text using the current culture.
            S(1, imaxP1) = Math.Round(ST(i).Cost_S.C_Total, 0)
            S(2, imaxP1) = Math.Round(ST(i).Cost_S.Cwall, 0)
            S(3, imaxP1) = Math.Round(ST(i).Cost_S.Ctb, 0)
            S(4, imaxP1) = Math.Round(ST(i).Cost_S.Cstruts, 0)
            S(5, imaxP1) = Math.Round(ST(i).Cost_S.Cslabs, 0)
            S(6, imaxP1) = Math.Round(ST(i).Cost_S.Cwales, 0)
            S(7, imaxP1) = Math.Round(ST(i).Cost_S.CexcT, 0)
            S(8, imaxP1) = Math.Round(ST(i).Cost_S.Cwtr_T, 0)
            S(9, imaxP1) = Math.Round(ST(i).Cost_S.C_TotalPerExcA, 1) & "/" & MyI.UnitL & "^2"
        Next
    End Sub

#End Region

End Module
