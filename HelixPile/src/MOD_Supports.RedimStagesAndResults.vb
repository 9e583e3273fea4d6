' Resizes the per-stage arrays of Support objects so that each one has indexes 0 to N, one slot
' per stage. Redim_Support_Nstages resets one support as a pile and rebuilds all of its stage
' arrays, both inputs and results, with default values. REDIM_Support_Results resizes only the
' result arrays, and can keep the values already stored. It then rebuilds the report objects, the
' base slab results and the soil reinforcement elements. The list overloads apply the per-support
' routine to each support in list order.
Imports System.Text.Json
Imports Newtonsoft.Json

Partial Module MOD_Supports

    ''' <summary>
    ''' REDIMENSIONAMENTO VETTORI DI RISULTATI PALI
    ''' </summary>
    Public Sub Redim_Support_Nstages(ByRef S As Support, ByVal nST As Integer, ByVal Windex As Integer)
        Dim n As Integer = nST
        ' A caller can pass Nothing, and gets back a new Support through ByRef. An existing
        ' support is changed in place.
        If S Is Nothing Then S = New Support

        ' Type is forced to Pile before any other step, so the Type test further down sees this
        ' value and not the one the caller had.
        S.Type = eSupportType.Pile
        S.Index = 0
        S.WallIndex = Windex
        ' ReDim without Preserve creates new arrays, so all earlier per-stage values are lost.
        ' Each array has n+1 elements, for stages 0 to n.
        ReDim S.MxALL(n)
        ReDim S.MxULT(n)
        ReDim S.MyALL(n)
        ReDim S.MyULT(n)
        ReDim S.IsFixedatWall(n)
        ReDim S.IsFixedatEnd(n)
        ReDim S.IsActive(n)
        ReDim S.Fx(n)
        ReDim S.FxBasic(n)
        ReDim S.RmaxDYNAMIC(n)
        ReDim S.RminDYNAMIC(n)
        ReDim S.FxEND(n)
        ReDim S.FxST(n)
        ReDim S.M(n)
        ReDim S.StressCheck(n)
        ReDim S.StressCheckGEO(n)
        ReDim S.StressCheckSTR(n)
        ReDim S.Flat(n)
        ReDim S.FS_ULT(n)
        ReDim S.FS_GEO(n)
        ReDim S.ThermalE(n)
        ReDim S.Temperature(n)
        ReDim S.PaccidentH(n)
        ReDim S.PaccidentY(n)
        ReDim S.TreatSlabAsPlug(n)
        ReDim S.uBottom(n)
        ReDim S.IsPrestressed(n)
        ReDim S.Prestress(n)
        ReDim S.AutoLength(n)
        ReDim S.Pall(n)
        ReDim S.Pthermal(n)
        ReDim S.Pult(n)
        ReDim S.PallSTR(n)
        ReDim S.PallGEO(n)
        ReDim S.PultSTR(n)
        ReDim S.PultGEO(n)
        ReDim S.ResultsExist(n)
        ReDim S.wL(n)
        ReDim S.ML(n)
        ReDim S.MR(n)
        ReDim S.MCFactored(n)
        ReDim S.MLfactored(n)
        ReDim S.MRfactored(n)
        ReDim S.MxULTtop(n)
        ReDim S.VL(n)
        ReDim S.VR(n)
        ReDim S.VLfactored(n)
        ReDim S.VRfactored(n)
        ReDim S.VultL(n)
        ReDim S.VultR(n)
        ReDim S.CapSTRcalc(n)
        ReDim S.CapGEOcalc(n)
        ReDim S.Rnormal(n)

        ReDim S.MyXML(n)
        ' ReDim leaves the MyXML slots as Nothing, so each stage gets its own new result object.
        For i = 0 To n
            S.MyXML(i) = New MyXML_Result
        Next

        S.SoilReinfResults.Clear()
        ' The parameter list is made to hold exactly n+1 entries. For example, with Count 2 and n
        ' 3, nSRI is 1 and the code adds entries at indexes 2 and 3. With Count 6 and n 3, the
        ' code removes index 5 and then index 4. Removing from the top down keeps the lower
        ' indexes valid while the list shrinks.
        Dim nSRI As Integer = S.SoilReinfStageParam.Count - 1
        If nSRI < n Then
            For i = nSRI + 1 To n
                S.SoilReinfStageParam.Add(New SoilReinforcementStageParameters)
            Next
        ElseIf nSRI > n Then
            For i = nSRI To n + 1 Step -1
                S.SoilReinfStageParam.RemoveAt(i)
            Next
        End If
        If S.Type = 9 Or S.Type = 10 Or S.Type = 8 Then
            ' Stage 0 gives the division count and the step length for every stage. After the
            ' resize above, the list has an entry at index 0 whenever n is at least 0.
            Dim np As Integer = CInt(S.SoilReinfStageParam(0).nDIV)
            Dim dl As Double = S.SoilReinfStageParam(0).DL
            S.SetSoilReinfElementsAllStages(np, dl, n, True)
        End If

        ReDim S.MSE_DirectFSsliding(n)
        ReDim S.MSE_Eccentricity(n)

        ' The sliding array is passed to ArraySetVal with -1 after its ReDim. The eccentricity
        ' array keeps its default zeros.
        Mod_Math.ArraySetVal(S.MSE_DirectFSsliding, -1)
    End Sub

    ''' <summary>
    ''' RIDIMENSIONAMENTO VETTORI DI RISULTATI PALI - PRATIA
    ''' </summary>
    Public Sub REDIM_Support_Results(ByVal N As Integer, ByRef MySP As List(Of Support), ByVal OptPreserve As Boolean, ByRef Slabs() As ConcreteSection, ByRef MyI As ProjectInformation)
        ' Each support is resized on its own, and the same OptPreserve flag, slabs and project
        ' data are used for all of them.
        If MySP.Count = 0 Then Exit Sub
        For i = 0 To MySP.Count - 1
            REDIM_Support_Results(N, MySP(i), OptPreserve, Slabs, MyI)
        Next
    End Sub
    ''' <summary>
    ''' RIDIMENSIONAMENTO VETTORI DI RISULTATI STAMPA PALINICHE
    ''' </summary>
    Public Sub REDIM_Support_Results(ByVal N As Integer, ByRef MySP As Support, ByVal OptPreserve As Boolean, ByRef Slabs() As ConcreteSection, ByRef MyI As ProjectInformation)
        Dim HasBasePlug As Boolean      'FLAG PER PLANARE SE VI SONO BASE PLUG SENZA RISULTATI DEFINITI, IN PARTICOLARE SE LA TIPOLOGIA E' PARETE
        ' With Preserve, stored results stay in place up to the smaller of the old bound and N,
        ' and any new slots start at default values. Without Preserve, every listed array is
        ' rebuilt empty. Stage input arrays such as IsActive or Temperature are not resized here.
        If OptPreserve Then
            ReDim Preserve MySP.Fx(N), MySP.FxBasic(N), MySP.FxST(N), MySP.FxEND(N)                     'VALORI PALO VISUALIZZATI
            ReDim Preserve MySP.Pall(N), MySP.Pthermal(N), MySP.PallGEO(N), MySP.PallSTR(N)             'PRECOMPRESSIONE E CARICO TERMICO PALO
            ReDim Preserve MySP.Pult(N), MySP.PultGEO(N), MySP.PultSTR(N)                               'PRECOMPRESSIONE E CARICO TERMICO ULTIMI
            ReDim Preserve MySP.ResultsExist(N)                                                         'FLAG ESISTENZA RISULTATI STAMPA SINGOLA NODALE
            ReDim Preserve MySP.StressCheck(N)                                                          'STRESS CHECK PER PALO
            ReDim Preserve MySP.StressCheckGEO(N)                                                       'STRESS CHECK PER PALO GEO
            ReDim Preserve MySP.StressCheckSTR(N)                                                       'STRESS CHECK PER PALO STR
            ReDim Preserve MySP.M(N)                                                                    'VALORI DI MA E NON VISUALIZZATI PER CARICHI!!!
            ReDim Preserve MySP.Flat(N)                                                                 'FS LATERALE
            ReDim Preserve MySP.MxALL(N), MySP.MxULT(N)                                                 'MOMENTI SU PALO
            ReDim Preserve MySP.MyALL(N), MySP.MyULT(N)                                                 'MOMENTI TRASVERSALI SU PALO
            ReDim Preserve MySP.FS_ULT(N), MySP.FS_GEO(N)                                               'FS ULTIMO USATO E FS GEO
            ReDim Preserve MySP.ML(N), MySP.MR(N)                                                       'MOMENTO LIMITE PER TAGLIO+ASSIALE
            ReDim Preserve MySP.MCFactored(N), MySP.MLfactored(N), MySP.MRfactored(N)
            ReDim Preserve MySP.MxULTtop(N)
            ReDim Preserve MySP.VL(N), MySP.VR(N)
            ReDim Preserve MySP.VLfactored(N), MySP.VRfactored(N)
            ReDim Preserve MySP.VultL(N), MySP.VultR(N)                                                 'TAGLIO LIMITE PER TAGLIO+ASSIALE
            ReDim Preserve MySP.uBottom(N)                                                              'COMPRESSIONE EQUIVALENTE BOTTOM LIMITE PER TAGLIO+ASSIALE
            ReDim Preserve MySP.CapGEOcalc(N)                                                           'CALCOLO PORTATA  PER PALO GEO
            ReDim Preserve MySP.CapSTRcalc(N)                                                           'CALCOLO PORTATA  PER PALO STR
            ReDim Preserve MySP.Rnormal(N)
            ReDim Preserve MySP.MyXML(N)                                                                'RISULTATI REPORT
            ReDim Preserve MySP.MSE_DirectFSsliding(N)                                                  'FS DIRECT SLIDING

            ReDim Preserve MySP.MSE_Eccentricity(N)                                                     'eccentricita totale per MSE

        Else
            ReDim MySP.Fx(N)
            ReDim MySP.FxBasic(N)
            ReDim MySP.FxST(N)
            ReDim MySP.FxEND(N)
            ReDim MySP.Pall(N)
            ReDim MySP.Pthermal(N)
            ReDim MySP.PallGEO(N)
            ReDim MySP.PallSTR(N)
            ReDim MySP.Pult(N)
            ReDim MySP.PultGEO(N)
            ReDim MySP.PultSTR(N)
            ReDim MySP.ResultsExist(N)
            ReDim MySP.StressCheck(N)
            ReDim MySP.StressCheckGEO(N)
            ReDim MySP.StressCheckSTR(N)
            ReDim MySP.M(N)
            ReDim MySP.Flat(N)
            ReDim MySP.MxALL(N), MySP.MxULT(N)
            ReDim MySP.MyALL(N), MySP.MyULT(N)
            ReDim MySP.FS_ULT(N), MySP.FS_GEO(N)
            ReDim MySP.ML(N), MySP.MR(N)
            ReDim MySP.MCFactored(N), MySP.MLfactored(N), MySP.MRfactored(N)
            ReDim MySP.MxULTtop(N)
            ReDim MySP.VL(N), MySP.VR(N)
            ReDim MySP.VLfactored(N), MySP.VRfactored(N)
            ReDim MySP.VultL(N), MySP.VultR(N)
            ReDim MySP.uBottom(N)
            ReDim MySP.CapGEOcalc(N)
            ReDim MySP.CapSTRcalc(N)
            ReDim MySP.Rnormal(N)
            ReDim MySP.MyXML(N)
            ReDim MySP.MSE_DirectFSsliding(N)
            ReDim MySP.MSE_Eccentricity(N)

        End If
        ' TreatSlabAsPlug is a stage input, so it is kept with Preserve in both branches. It is
        ' created only if it is missing.
        If MySP.TreatSlabAsPlug Is Nothing Then ReDim MySP.TreatSlabAsPlug(N)
        If MySP.TreatSlabAsPlug.GetUpperBound(0) <> N Then ReDim Preserve MySP.TreatSlabAsPlug(N)
        For i = 0 To N
            ' Every MyXML entry is replaced, so any report results kept by the Preserve branch are
            ' still discarded.
            MySP.MyXML(i) = New MyXML_Result
            If MySP.TreatSlabAsPlug(i) Then HasBasePlug = True
        Next
        ' Base slab results are always cleared. They are rebuilt below only for a wall that has at
        ' least one stage flagged as a plug.
        MySP.BaseSlabResults = New BaseSlabResults
        If MySP.Type = eSupportType.Wall And HasBasePlug Then
            Dim X0 As Double = MySP.X
            Dim X1 As Double = MySP.X + MySP.Lfree
            ' Z is the support's Z minus half the thickness of the slab picked by MySP.Index. The
            ' thickness is scaled by ConvDX. This requires Slabs to have an entry at that index.
            Dim Z As Double = MySP.Z - Slabs(MySP.Index).H * MyI.ConvDX / 2
            Dim DLmin As Double = 2
            ' The minimum step is 2, or 0.5 when UnitSystem is greater than 1.
            If MyI.UnitSystem > 1 Then DLmin /= 4
            ' For example, Lfree 10 with DLmin 2 gives Nd 5. Lfree 5 gives CInt(2.5) = 2, because
            ' CInt rounds to even, and the Max below then raises it to 4.
            Dim Nd As Integer = CInt(MySP.Lfree / DLmin)
            Nd = Math.Max(Nd, 4)
            MySP.BaseSlabResults.ResetResults(X0, X1, Z, Nd, N)
        End If
        ' Old soil reinforcement results are cleared before they are rebuilt. Supports of other
        ' types are left with an empty collection.
        MySP.SoilReinfResults.Clear()
        If MySP.Type = 9 Or MySP.Type = 10 Or MySP.Type = eSupportType.Inclusion Then
            Dim np As Integer
            Dim dl As Double
            ' If stage 0 parameters cannot be read, the code uses 20 divisions and a step of 0.5,
            ' or 0.25 when UnitSystem is greater than 1. A missing first entry is one such case.
            Try
                np = CInt(MySP.SoilReinfStageParam(0).nDIV)
                dl = MySP.SoilReinfStageParam(0).DL
            Catch ex As Exception
                np = 20
                dl = 0.5
                If MyI.UnitSystem > 1 Then dl = 0.25
            End Try
            MySP.SetSoilReinfElementsAllStages(np, dl, N, True)
        End If
    End Sub

    ''' <summary>
    ''' RIDIMENSIONAMENTO VETTORI DI PARAMETRI PALI
    ''' </summary>
    Public Sub REDIM_Support_Parameters(ByVal N As Integer, ByRef MySP As List(Of Support))
        ' Each support is passed in list order to the per-support parameter overload.
        If MySP.Count = 0 Then Exit Sub
        For i = 0 To MySP.Count - 1
            REDIM_Support_Parameters(N, MySP(i))
        Next
    End Sub

End Module
