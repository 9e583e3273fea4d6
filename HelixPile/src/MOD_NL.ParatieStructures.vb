Imports HelixPile.Mod_Levels
Imports HelixPile.MOD_SlopeActivePassive
Imports HelixPile.MODsoils
Imports HelixPile.MOD_SoilZone
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MODprojectInfo


Partial Module MOD_NL

    'if winst is adjacent to a drive side adjust 2d3d arch param and drive
    Public Sub Paratie_AdjustUphill_For3D(ByRef MyN As Integer, ByVal MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef ST As MOD_StageClass.Stage, ByRef MyW As MOD_WallResults.WallResults, ByRef SoilCodeIndex1 As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyCEU(,) As Double, ByRef IsClayB() As Boolean, ByRef MySUU(,) As Double, ByRef MyKPU(,) As Double, ByRef MyKAU(,) As Double, ByRef tempSKpU(,) As String, ByRef tempSKpD(,) As String, ByRef tempSKaU(,) As String, ByRef tempSKaD(,) As String, ByRef tempSSu(,) As String, ByRef tempSC(,) As String, ByRef iW As Integer, ByRef DR_Side As Integer, ByRef UseStandardizedMethod As Boolean, ByRef MyKPcvU(,) As Double, ByRef MyKAcvU(,) As Double, ByRef MyKpPKU(,) As Double, ByRef MyKaPKU(,) As Double, ByRef tempECHO As String, ByRef tempSpace As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef RAT2D3D As MOD_SlopeActivePassive.Ratios2D3Darching)

        ' Drive-side ground level is the first point of the right surface, or the last point of
        ' the left surface when DR_Side is zero or negative.
        Dim ELtop As Double = ST.SurfaceR(0).Y
        If DR_Side <= 0 Then
            ELtop = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        End If

        Dim nL As Integer = MyB.Nlayers
        Dim ELmid(nL) As Double
        Dim Ratio(nL) As Double
        Dim iL As Integer
        Dim EL1 As Double, EL2 As Double
        ' The active wall top is capped at the drive-side ground level.
        Dim ELwallTop As Double = Math.Min(ST.WallTopActive, ELtop)

        Dim nR As Integer = RAT2D3D.EL.GetUpperBound(0)
        Dim RatVals(nR) As Double
        Dim RatEls(nR) As Double
        Dim Rval As Double

        For iL = 0 To nR
            RatEls(iL) = RAT2D3D.EL(iL)
            RatVals(iL) = RAT2D3D.RATJ(iL)
        Next
        ' Both arrays are reversed together so each elevation stays paired with its ratio from
        ' RAT2D3D.
        Array.Reverse(RatVals)
        Array.Reverse(RatEls)

        ' Layers are numbered from 1, so slot 0 is never scaled.
        Ratio(0) = -1

        Dim Rsum As Double
        Dim nSum As Integer

        If MyB.Nlayers = 1 Then
            ' With a single layer the ratio is read at the middle of the active wall span; a top
            ' of 10 and a bottom of -20 give -5.
            ELmid(1) = 0.5 * (Math.Min(ST.WallTopActive, ELtop) + ST.WallBottomActive)
            If Mod_Math.Find_VALatX(RatEls, RatVals, ELmid(1), Rval, 0) Then
                ' A negative interpolated ratio is clamped to 0, which the scaling loop skips. -1
                ' marks an elevation where no ratio could be found.
                Ratio(1) = Math.Max(Rval, 0)
            Else
                Ratio(1) = -1
            End If
        Else
            For iL = 1 To MyB.Nlayers - 1
                EL1 = MyB.MyLayers(iL).EL
                EL1 = Math.Min(EL1, ELwallTop)
                EL1 = Math.Max(EL1, ST.WallBottomActive)
                EL2 = Math.Min(MyB.MyLayers(iL + 1).EL, ELwallTop)
                EL2 = Math.Max(EL2, ST.WallBottomActive)
                ' Layer iL runs from its own top elevation down to the next layer's top, both
                ' clipped to the active wall span. A layer lying wholly above the wall top or
                ' below the wall bottom collapses to zero height and gets -1, so its parameters
                ' stay as they are.
                If EL1 > EL2 Then
                    ELmid(iL) = 0.5 * (EL1 + EL2)
                    If Mod_Math.Find_VALatX(RatEls, RatVals, ELmid(iL), Rval, 0) Then
                        Ratio(iL) = Math.Max(Rval, 0)
                    Else
                        Ratio(iL) = -1
                    End If
                Else
                    ELmid(iL) = EL1
                    Ratio(iL) = -1
                End If
            Next

            'last layer down to wall bottom
            iL = nL
            EL1 = MyB.MyLayers(iL).EL
            EL1 = Math.Min(EL1, ELwallTop)
            EL1 = Math.Max(EL1, ST.WallBottomActive)
            EL2 = ST.WallBottomActive
            If EL1 > EL2 Then
                ELmid(iL) = 0.5 * (EL1 + EL2)
                Dim R3(2) As Double
                If Mod_Math.Find_VALatX(RatEls, RatVals, EL1, Rval, 0) Then
                    R3(0) = Math.Max(Rval, 0)
                Else
                    R3(0) = -1
                End If
                If Mod_Math.Find_VALatX(RatEls, RatVals, EL2, Rval, 0) Then
                    R3(2) = Math.Max(Rval, 0)
                Else
                    R3(2) = -1
                End If
                If Mod_Math.Find_VALatX(RatEls, RatVals, ELmid(iL), Rval, 0) Then
                    R3(1) = Math.Max(Rval, 0)
                Else
                    R3(1) = -1
                End If

                ' The last layer averages the ratios found at its top, middle and wall-bottom
                ' elevations, counting only positive ones. Ratios of 0.8, 0.6 and -1 give (0.8 +
                ' 0.6) / 2 = 0.7. If none is positive the layer gets -1.
                For ir As Integer = 0 To 2
                    If R3(ir) > 0 Then
                        Rsum += R3(ir)
                        nSum += 1
                    End If
                Next

                If Rsum > 0 Then
                    Ratio(iL) = Rsum / nSum
                Else
                    Ratio(iL) = -1
                End If
            Else
                ELmid(iL) = EL1
                Ratio(iL) = -1
            End If
        End If

        For iL = 1 To nL
            ' Only layers with a positive ratio are scaled for 3D arching. Cohesion is multiplied
            ' by the square root of the ratio, Su and every passive coefficient are divided by it,
            ' and every active coefficient is multiplied by it. With a ratio of 0.64, c becomes
            ' 0.8c, Kp becomes 1.5625Kp and Ka becomes 0.64Ka. Only column MyN changes. A ratio of
            ' 0 or -1 leaves the layer untouched, which also keeps 1/Ratio from dividing by zero.
            If Ratio(iL) > 0 Then
                MyCEU(iL, MyN) *= Math.Sqrt(Ratio(iL))
                MySUU(iL, MyN) *= (1 / Ratio(iL))
                MyKPU(iL, MyN) *= (1 / Ratio(iL))
                MyKAU(iL, MyN) *= Ratio(iL)
                MyKPcvU(iL, MyN) *= (1 / Ratio(iL))
                MyKAcvU(iL, MyN) *= Ratio(iL)
                MyKpPKU(iL, MyN) *= (1 / Ratio(iL))
                MyKaPKU(iL, MyN) *= Ratio(iL)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Highest ground level over all stages, taken from the last left-surface point and the first
    ''' right-surface point of each stage.
    ''' </summary>
    Public Function PAR_GetTopSurfaceEL(ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyInitialVal As Double) As Double
        Dim i As Integer
        Dim L As Integer
        Dim Xv As Double

        Xv = MyInitialVal

        ' Stops at the first stage whose surfaces cannot be read and returns the highest value
        ' found so far. An empty list returns MyInitialVal unchanged.
        Try
            For i = 0 To ST.Count - 1
                L = ST(i).SurfaceL.GetUpperBound(0)
                Xv = Math.Max(Xv, ST(i).SurfaceL(L).Y)
                Xv = Math.Max(Xv, ST(i).SurfaceR(0).Y)
            Next
        Catch ex As Exception

        End Try

        Return Xv
    End Function

    ''' <summary>
    ''' One soil swap for a zone at a stage. As set by the callers here, side is -1 for the drive
    ''' side and 1 for the resist side.
    ''' </summary>
    Public Class SoilZoneChangeCommand
        Public side As Integer = 0
        Public iST As Integer
        Public iLayer As Integer
        Public zoneRef As Integer
        Public soilIndex As Integer
        Public eMult As Double
        Public Eval As Double
        Public Kz As Double
    End Class

    Public Function PAR_GenSoilChangesZoneCommandsForWall(ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef SL As List(Of Soil)) As List(Of SoilZoneChangeCommand)
        Dim MyO As New List(Of SoilZoneChangeCommand)

        Dim R As SoilZone
        Dim x1 As Double
        Dim X2 As Double

        ' Drive commands are sampled at the left-surface x and resist commands at the first
        ' right-surface x, both from stage 0 of this wall.
        x1 = DS.Staging(Windex).S(0).GetSurfaceELleftX
        X2 = DS.Staging(Windex).S(0).SurfaceR(0).X
        Dim nSTGEs As Integer

        nSTGEs = DS.GetNumberOfStages

        For Each R In DS.SoilZones

            'drive soils

            Dim t1, t2 As List(Of SoilZoneChangeCommand)
            ' For each zone the drive commands are added before the resist ones.
            t1 = PAR_GenSoilChangeZoneCommands(MyB, R, x1, SL, nSTGEs, DS.ProjectInfo.Bottom, -1)
            'resist soil
            t2 = PAR_GenSoilChangeZoneCommands(MyB, R, X2, SL, nSTGEs, DS.ProjectInfo.Bottom, 1)

            'merge commands
            MyO.AddRange(t1)
            MyO.AddRange(t2)


        Next

        Return MyO
    End Function

    Public Function PAR_GenSoilChangeZoneCommands(ByRef MyB As MOD_BoringClass.Boring, ByRef s As MOD_SoilZone.SoilZone, ByRef x As Double, ByRef SL As List(Of Soil), ByRef nST As Integer, ByRef botMODEL As Double, ByRef MySide As Integer) As List(Of SoilZoneChangeCommand)
        Dim MyP As New List(Of SoilZoneChangeCommand)

        Dim iL As Integer

        For iL = 1 To MyB.MyLayers.Count - 1

            If iL = MyB.MyLayers.Count - 1 Then 'last layer
                MyB.EL(iL)
            Else
                MyB.EL(iL)
                MyB.EL(iL + 1)
            End If

            'at Winst control
            If s.IsIntersected(x) Then
                Dim E As Integer = MyB.MyLayers(iL).LayerIndx
                Dim og As Integer = E
                ' Stages run from 0 to nST inclusive, and only stages where the zone is active are
                ' checked.
                For i As Integer = 0 To nST
                    If s.GetActiveState(i) Then
                        Dim F As Double = 1
                        Dim j As Integer = s.GetSoilIndexAtStage(i, F)
                        ' A command is added only when the zone's soil differs from the one in
                        ' effect, so consecutive stages with the same soil add a single command. E
                        ' then tracks the soil now in place.
                        If j <> E Then
                            Dim myC As New SoilZoneChangeCommand
                            myC.side = MySide
                            ' The zone name must convert to an integer, or CInt throws.
                            myC.zoneRef = CInt(s.Name)
                            ' The stiffness multiplier is taken against the layer's original soil,
                            ' not the previous swap. An original E of 20000 and a new E of 5000
                            ' give 0.25. A zero original E yields Infinity or NaN, since this is
                            ' Double division.
                            myC.eMult = SL(j).E / SL(og).E
                            myC.Kz = SL(j).Kz

                            myC.soilIndex = j
                            myC.Eval = SL(j).E
                            E = j
                            MyP.Add(myC)
                        End If
                    End If
                Next
            End If
        Next

        Return MyP
    End Function
    ''' <summary>
    ''' Both arrays are resized to Nlayers + 1 entries and index 0 stays 0, because layers are
    ''' numbered from 1. ReDim drops whatever the caller passed in.
    ''' </summary>
    Public Sub PAR_GenerateEbase(ByRef MyB As MOD_BoringClass.Boring, ByRef SL As List(Of Soil), ByRef Ebase() As Double, ByRef KzBase() As Double)
        'assume layers
        ReDim Ebase(MyB.Nlayers)
        ReDim KzBase(MyB.Nlayers)
        For iL As Integer = 1 To MyB.Nlayers
            Dim E As Integer = MyB.MyLayers(iL).LayerIndx
            Ebase(iL) = SL(E).E
            KzBase(iL) = SL(E).Kz
        Next

    End Sub

    Public Function AdjustPoissonRatioAxisym() As Double


    End Function

    Public Function WallTypeNotApplicableForAxisym(ByRef W As MOD_Walls.Wall, ByRef tempECHO As String, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyI As ProjectInformation) As Boolean
        Dim TAxisym As New Double

        ' A wall is not applicable when its thickness after the tolerance deduction is zero or
        ' less. Otherwise the function returns the default False.
        If ReturnEffectiveWallAxisymThick(W, TAxisym, True, Winst.L, tempECHO, Winst, MyI) <= 0 Then
            Return True
        End If
    End Function


    ''' <summary>
    ''' Returns the effective thickness for the axisymmetric model and sets EmatAx to the matching
    ''' modulus. A Custom wall leaves EmatAx at the caller's value. A wall type not listed starts
    ''' from a thickness of 0.
    ''' </summary>
    Public Function ReturnEffectiveWallAxisymThick(ByRef W As MOD_Walls.Wall, ByRef EmatAx As Double, ByVal OptIncludeTolerance As Boolean, ByRef L As Double, ByRef tempECHO As String, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyI As ProjectInformation) As Double
        Dim teff As Double
        Select Case W.WallType
            Case WallTypes.SheetPile
                teff = Math.Min(W.Sheet.Tf, W.Sheet.Tw) * MyI.ConvDX
                EmatAx = W.Esteel
                tempECHO = "* Sheet pile min of web and flange thickness used =  " & teff & MyI.UnitL
            Case WallTypes.SecantPileWall
                ' For overlapping secant piles teff = R sin(acos(S/R)), with R taken as the diameter
                ' W. For W = 1.0 and S = 0.8, acos(0.8) = 36.87 deg and teff = 0.6. The W > S test
                ' keeps the Acos argument below 1; otherwise teff stays 0.
                If W.W > W.S Then
                    'valid secant wall
                    'zero area overlap!
                    Dim R As Double = W.W
                    Dim ralpha As Double = Math.Acos(W.S / R)
                    teff = 0.5 * R * Math.Sin(ralpha) * 2
                    tempECHO = "* Secant pile wall piles intersect Tbase=diam x sin(intersection angle) = " & Math.Round(R, 3) & " x sin(" & Math.Round((ralpha * 180 / Math.PI), 3) & " deg) = " & Math.Round(teff, 5) & MyI.UnitL
                Else
                    tempECHO = "* Secant pile wall piles DO NOT intersect"
                End If
                EmatAx = W.Econc
            Case WallTypes.TangentPileWall
                If W.W > W.S Then
                    'valid Tangent pile wall with overlap
                    teff = Math.Sqrt(W.W ^ 2 - W.S ^ 2)
                    tempECHO = "* Tangent pile wall piles intersect Tbase= (Diam^2- Space^2)^0.5 = " & Math.Round(teff, 5) & MyI.UnitL
                End If
                EmatAx = W.Econc
            Case WallTypes.DiaphragmWall
                teff = W.Diaphragm(0).H * MyI.ConvDX
                tempECHO = "* Diaphragm wall Tbase= thickness = " & Math.Round(teff, 5) & MyI.UnitL
                EmatAx = W.Econc
            Case WallTypes.SoldierPileTremieConcrete
                teff = W.W
                tempECHO = "* SPTC wall Tbase= thickness = " & Math.Round(teff, 5) & MyI.UnitL
                EmatAx = W.Econc
            Case WallTypes.Custom
                teff = W.UserBeams(0).t
                tempECHO = "* Custom wall Tbase= thickness of top wall segment= " & Math.Round(teff, 5) & MyI.UnitL
            Case WallTypes.Corrugated
                teff = W.CorrugatedSheet.A * W.CorrugatedSheet.PercentEffective / 100 * MyI.ConvDX / MyI.ConvLD
                EmatAx = W.CorrugatedSheet.E
                tempECHO = "*Corrugated sheet pile consider effective section  " & teff & MyI.UnitL
        End Select

        ' Separates the wall-type line from the tolerance line that may follow.
        If tempECHO <> "" Then
            tempECHO = tempECHO & vbNewLine
        End If

        ' Sheet pile and corrugated walls get no tolerance deduction. For other walls the
        ' deduction is the larger of L x TOL_PERCENT / 100 and TOL_MIN converted by ConvDX. L = 30
        ' with 1% gives 0.3, which wins over a converted minimum of 0.1.
        If OptIncludeTolerance = True And W.WallType <> WallTypes.SheetPile And W.WallType <> WallTypes.Corrugated Then
            Dim TOL_Length As Double = L * Winst.CIRC_TOL.TOL_PERCENT / 100
            TOL_Length = Math.Max(TOL_Length, Winst.CIRC_TOL.TOL_MIN * MyI.ConvDX)
            tempECHO = tempECHO & "* Correct wall thickness for tolerances  max(" & Winst.CIRC_TOL.TOL_MIN & MyI.UnitD & ", " & Math.Round(Winst.CIRC_TOL.TOL_PERCENT, 5) & "% x " & Math.Round(L, 3) & MyI.UnitL & vbNewLine
            teff = teff - TOL_Length
        End If

        Return teff
    End Function

    Structure PARATIE_UTAB
        Public wname As String
        Public Side As String
        Public Z As Double
        Public u As Double
    End Structure

    '/ ******************************************************************
    '        Structure PARATIE WOOD
    Structure PARATIE_WOOD
        Public Pbott As Double
        Public Ptop As Double
        Public Zbott As Double
        Public Ztop As Double
    End Structure
    '/ ******************************************************************

    ' Firstly, Structure PARATIE WIRE :
    Structure PARATIE_WIRE
        Public ename As String
        Public wname As String
        Public mat As String
        Public a_L As Double
        Public pinit As Double
        Public alpha As Double
        Public Z As Double
        Public A As Double

        Public STEP1 As Integer
        Public STEP2 As Integer
        Public mySTEP As Integer

        Public L As Double
        Public Windex As Integer

    End Structure
    Structure PARATIE_EQK
        Public Kh As Double
        Public kvuh As Double 'up kv
        Public kvDh As Double ' down kv
        Public Buh As Double 'up B
        Public Bdh As Double 'down B
        Public dFRdh As Double
        Public Kflag As Integer 'direction flag 1 towards passive -1 towards active
        Public Ru As Double
        Public Pos As String 'L R dr rs (corresponds to h K hD B)

    End Structure
    ' Firstly, Structure PARATIE LOAD :
    Structure PARATIE_LOAD

        Public type As String
        Public wname As String
        Public zeta As Double
        Public idir As Integer
        Public value As Double
        Public STEP1 As Integer
        Public STEP2 As Integer
        Public Windex As Integer

    End Structure
    '/ ******************************************************************
    ' !Firstly, Structure PARATIE E LP :
    Structure PARATIE_ELPL

        Public ename As String 'wire
        Public wname As String
        Public z As Double
        Public mat As String
        Public a_L As Double
        Public Pinit As Double
        Public Pminus As Double
        Public Pplus As Double
        Public alpha As Double

        Public STEP1 As Integer
        Public STEP2 As Integer

        Public kt As Double
        Public kr As Double

        Public Windex As Integer

    End Structure
    '/ ******************************************************************
    ' !Firstly, Structure PARATIE NODE :
    Structure PARATIE_NODE

        Public nname As String
        Public wname As String
        Public z As Double

    End Structure
    '/ ******************************************************************
    ' !Firstly, Structure PARATIE PRESCR:
    Structure PARATIE_PRESCRIBE

        Public wname As String
        Public zeta As Double
        Public idir As Integer
        Public value As Double
        Public Type As String
        Public Step1 As Integer
        Public Step2 As Integer
    End Structure
    '/ ******************************************************************
    'Firstly, StructureSurcharge Load :
    Structure PARATIE_SURCHARGE
        ' In Case of "surcharge line load" ie Q and Zq represent: the distributed
        ' load qo (P_ton/m, kip/ft, kN/m) and the elevation at which the load is applied (L_cm, in, m)
        ' On the other hand, in Case of "surcharge area load" ie Q and Zq represent: load
        ' intensity qo (p_t/m2, ksf, kN/m2) and the initial elevation at which the load is applied
        ' (L_cm, in, m)  surcharge load

        Public Q As Double
        Public Zq As Double

        ' In Case of "surcharge line load" ie Qs and Zqs represent: the distributed
        ' load qos (P_ton/m, kip/ft, kN/m) and the elevation at which the load is applied (L_cm, in, m)
        ' On the other hand, in Case of "surcharge area load" ie Qs and Zqs represent: load
        ' intensity qos (p_t/m2, ksf, kN/m2) and the initial elevation at which the load is applied
        ' (L_cm, in, m)  surface loading on backfill or natural soil
        ' Only in drive zone or surcharge Qs is applied from ground level
        ' in resist zone Qs is applied from bottom of excavation down
        Public Qs As Double
        Public Zqs As Double

        Public STEP1 As Integer
        Public STEP2 As Integer
        Public Windex As Integer
    End Structure

    '/ ******************************************************************
    ' !Firstly, Structure PARATIE STRIP:
    ' ! In Case of "strip load" ie Dy,B,Zf,Qf and Beta represent:
    ' ! the design height of the surcharge load Dy (L_cm, in, m),
    ' ! constant intensity qs (P_t/L_dm2, ksf, kN/m2), the vertical distance of the
    ' ! starting point of the failure lines from the wall Zf (L_cm, in, m), the distributed
    ' ! surcharge load per unit of length of the wall Qf (P_t/L_dm, k/f, kN/m), the
    ' ! inclination angle Beta (deg, deg, deg) of the failure lines started from the point (L_dm,Zf)
    ' ! and the initial prescribed displacement applied (L_cm, in, m) surcharge load
    ' ! ! In Case of "infinite strip load" ie Zf,Qf represent: qs (P_t/L_dm2, ksf, kN/m2)
    ' ! is the vertical distance of the starting point of the failure lines
    ' ! and the distributed surcharge load per unit of length of the wall Qf
    ' ! (F_t/L_dm, k/f, kN/m) and the prescribed displacement applied (L_cm, in, m)
    ' Surface loading on backfill in drive zone or surcharge can be:
    '   strip load or infinite strip load
    ' Surface loading on backfill in resist zone can be:
    '   infinite strip load only
    ' Infinite strip load is vertical distance is measured from top of active system
    ' in the drive semi-plane and is measured from bottom of the excavation in the
    ' resist semi-plane. Moreover, a rankine equilibrium is developed starting from the
    ' point (L_dm,Zf) in which the tangent to each failure surface forms an angle
    ' (Beta+FIr/2) with the vertical and normal to the failure surface forms an
    ' angle (FI/2-Beta) with the horizontal (FIr is friction angle for rotations).

    Structure PARATIE_STRIP
        Public wname As String
        Public Tstart As Integer
        Public tend As Integer
        Public Dy As Double
        Public B As Double
        Public Zf As Double
        Public Qf As Double
        Public Beta As Double

        Public STEP1 As Integer
        Public STEP2 As Integer
        Public Windex As Integer
    End Structure
    '/ ******************************************************************
    ' ! Firstly,  Structure PARATIE_SLAB :
    Structure PARATIE_SLAB

        Public ename As String
        Public mat As String
        Public area As Double
        Public inertia As Double
        Public load As Double

        Public STEP1 As Integer
        Public STEP2 As Integer

        Public Z As Double

    End Structure

    Structure PARATIE_SlabLoad
        Public idxLC As Integer
        Public SlabID As String
        Public Value As Double
        Public LCActiveFromStep As Integer
        Public LCActiveToStep As Integer
    End Structure

    '/ ******************************************************************
    '! Firstly, Structure PARATIE VARIABLE:

    Structure PARATIE_VARIABLE

        Public ename As String
        Public Param1 As String
        Public Param2 As String
        Public Param3 As String
        Public Param4 As String
        Public Param5 As String
        Public Param6 As String
        Public Param7 As String
        Public Param8 As String

    End Structure

    '/ ******************************************************************
    ' ! Firstly, Structure PARATIE TRUSS:

    Structure PARATIE_TRUS

        Public ename As String
        Public z As Double

        Public th As Double
        Public GAP As String
        Public OnlyCompression As Boolean
        Public Pinit As Double
        Public mat As String

        Public STEP1 As Integer
        Public STEP2 As Integer

    End Structure
    '/ ******************************************************************
    ' !Firstly, Structure PARATIE MATE:

    Structure PARATIE_MATE

        Public mname As String
        Public E As Double

    End Structure
    '/ ******************************************************************
    ' !Firstly, Cela + Rot :
    Structure PPARATIE_CELA

        Public ename As String 'elastic spring
        Public wname As String
        Public z As Double
        Public kt As Double
        Public kr As Double ' all work with rotational restraint =0 (i.e. simply supported like sheetpile or diaphragm)
        Public cos1 As Double ' angle out of plane
        Public cos2 As Double ' angle from horizontal
        Public STEP1 As Integer
        Public STEP2 As Integer
        Public mat As String
        Public Windex As Integer
    End Structure
    ' ! Firstly, Structure PARATIE WATER:
    Structure PARATIE_WATER
        'WATER RESPONSE IS NOT MEANT TO BE STAGED
        'It should be set based on project (Net line is not set up for water anyway)
        Public zwt As Double 'water table
        Public dzwt As Double 'hydr gradient at passive side
        Public Zbalance As Double 'Zbase for balancing
        Public Lining_option As String ' old real in DE1
        Public Update_option As String ' old real in DE1
    End Structure

    Public Function PAR_GENERATE_RTWall(ByRef W As Wall, ByRef mat As String, ByVal Estandard As Double, ByVal Wname As String, ByVal MyU As Integer, ByRef RT As RT_Wall) As String

        Dim i As Integer, j As Integer

        Dim thickStd As String
        Dim by As String 'elastic beam name
        Dim L As Double

        Dim MYstr As String = ""

        Dim tempstr As String

        Dim EIstandardSI As Double

        If MyU >= 2 Then
            EIstandardSI = 1 / (100 * UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx) ^ 4
        End If

        Dim myINTERVALS As Integer
        myINTERVALS = RT.y.GetUpperBound(0)
        Dim outSCINTERVALS() As Double
        Dim masterSplit() As Double
        Dim killStateRT_Wall As String
        Dim killState As String

        Dim RTDOWN As Double, RTUP As Double
        Dim xL1 As Double, xL2 As Double, xR1 As Double, xR2 As Double

        ' Breakpoints are the RT wall elevations, sorted, with values below the first entry of
        ' RT.y dropped and duplicates removed. Each neighbouring pair of breakpoints becomes one
        ' beam segment.
        Array_Copy(RT.y, masterSplit, -1)
        Array_Sort(masterSplit, True)
        'first value
        Dim minimC As Double = RT.y(0)

        For i = masterSplit.GetUpperBound(0) To 0 Step -1
            If masterSplit(i) < minimC Then
                Array_RemoveItem(masterSplit, i)
            End If
        Next
        'remove duplicates
        Array_removeDuplicate(masterSplit)

        Dim ijk As Integer = masterSplit.GetUpperBound(0)

        ReDim outSCINTERVALS(ijk)

        thickStd = "00"
        killState = "00"
        killStateRT_Wall = mat 'elastic beam
        For j = 0 To masterSplit.GetUpperBound(0) - 1

            RTDOWN = masterSplit(j)
            RTUP = masterSplit(j + 1)


            ' Beam width is the mean of the x-extents found just beyond each end of the segment;
            ' extents of 2.0 and 3.0 give 2.5.
            Find_RT_Xlimits_AtEL(RT, RTDOWN - 0.00001, xL1, xL2)
            Find_RT_Xlimits_AtEL(RT, RTUP + 0.00001, xR1, xR2)

            'find width of beam!
            L = 0.5 * (xL2 - xL1 + (xR2 - xR1))

            ' Segment names Wname_RT0, Wname_RT1 and so on stay unique within one wall.
            by = Wname & "_RT" & j
            tempstr = PAR_GEN_BEAM(by, Wname, RTUP, RTDOWN, killStateRT_Wall, L, thickStd, killState, False)

            MYstr = MYstr & tempstr
        Next

        ' With fewer than two distinct elevations no segment is built, and the function returns
        ' Nothing rather than an empty string.
        If MYstr <> "" Then
            Return MYstr

        End If
    End Function

    Public Function PAR_GEN_CELA_RTbaseROT(ByVal ename As String, ByVal wname As String, ByRef MyI As ProjectInformation, ByRef Zbase As Double) As String
        Dim angoff As Double

        Dim MYstr As String = ""

        ' Both stiffnesses are fixed and nonzero, so both cosines stay 1 and the translational
        ' stiffness is written unscaled. The zero checks below only take effect if these values
        ' change.
        Dim ktn As Double = 100000
        Dim ktr As Double = 1000000

        Dim cangoff As Double


        cangoff = 1


        angoff = 1


        If ktr = 0 Then
            cangoff = 0
        End If

        If ktn = 0 Then
            angoff = 0
        End If

        If ktn = 0 And ktr = 0 Then
            angoff = 1
        End If

        Dim angoffMult As Double = ktn
        If Not (angoff = 0) Or Math.Round(Math.Abs(angoff), 3) < 1 Then
            angoffMult = ktn * Math.Abs(angoff)
        End If

        MYstr = "*Elastic spring for RT wall base:  name  wall z ktranslation krotation  cos1(angle out of plane) cos2(angle from horizontal)" & vbNewLine
        MYstr = MYstr & "* Kt" & ".hor" & " = " & ktn & " |cos(angle)|" & MyI.UnitF & "/" & MyI.UnitD & " = " & ktn & "* " & Math.Round(Math.Abs(angoff), 3) & "= " & Math.Round(angoffMult, 5) & " " & MyI.UnitF & "/" & MyI.UnitL & "^2" & vbNewLine


        Dim mat As String = ""
        ' Field order follows the header line: name, wall, z, kt, kr, cos1, cos2.
        MYstr = MYstr & "CELA " & ename & " " & wname & " " & Zbase & " " & angoffMult & " " & ktr & " " & cangoff & " " & angoff & mat & vbNewLine
        Return MYstr

    End Function

    Public Sub PAR_EnableLEMiRequired(ByRef Ds As DesignSection)
        ' This only ever switches the conventional analysis on, and only for spring models that
        ' have it off.
        If Ds.UseSprings = True And Ds.UseConventional = False Then
            If PAR_LimitEquilibriumAnalysisRequired(Ds) = True Then
                Ds.UseConventional = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' True when any stage wall is an RT wall, or when any wall and stage uses a 3D drive or resist
    ''' profile or arching. Otherwise the function ends with the default False.
    ''' </summary>
    Public Function PAR_LimitEquilibriumAnalysisRequired(ByRef DS As DesignSection) As Boolean
        For i As Integer = 0 To DS.Staging.Count - 1

            If DS.Staging(i).MyWall.UseRT_Wall = True Then
                Return True
            End If
        Next

        For iW As Integer = 0 To DS.GetNumberOfWalls
            For i As Integer = 0 To DS.GetNumberOfStages
                If DS.Staging(iW).S(i).Drive_Use3D = True Or DS.Staging(iW).S(i).RES_Use3D = True Then 'note RES_Use3D include Drive side 3D profile
                    Return True
                End If

                If DS.Staging(iW).S(i).ArchingSettingsNL.ConsiderArching = True Then
                    Return True
                End If

            Next
        Next

    End Function


    ''' <summary>
    ''' Runs only when the section has Su-profile tags and the project has Su profiles, and only
    ''' cohesive layers are changed.
    ''' </summary>
    Public Sub PAR_AdjustBoringKoOCRforSuProfiles(ByRef MyB As MOD_BoringClass.Boring, ByRef DS As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef mysoils As List(Of Soil))
        'search on layer
        If DS.SuProfileTags.Count <> 0 Then
            If P3.SuProfiles.Count <> 0 Then
                Dim LastL As Integer = MyB.MyLayers.Count - 1
                Dim yOffsets As Double = 1.0
                If DS.ProjectInfo.UnitSystem >= UnitsTypes.Imperial Then
                    yOffsets = 5
                End If
                Dim EL As Double
                For il As Integer = 1 To LastL
                    If mysoils(MyB.MyLayers(il).LayerIndx).SoilType = SoilTYPES.COH Then
                        ' Cohesive layers are sampled at mid-depth. The last layer, or the only
                        ' one, is sampled a fixed offset below its top: 1.0 in metric units and 5
                        ' in imperial, so a top of 12 is read at 11 or at 7.
                        If il = LastL Or LastL = 1 Then
                            EL = MyB.MyLayers(il).EL - yOffsets
                        Else
                            EL = 0.5 * (MyB.MyLayers(il).EL + MyB.MyLayers(il + 1).EL)
                        End If
                        Dim SUpoint As MOD_SuProfile.SuProfilePoint = ModMain.ReturnSuProfilePointAtEL(mysoils(MyB.MyLayers(il).LayerIndx), MyB.MyLayers(il).LayerIndx, MyB, DS, EL, P3.SuProfiles)

                        ' Layers without a matching profile point keep their OCR and Ko. Where a
                        ' point is found, Ko is recomputed from its OCR.
                        If SUpoint IsNot Nothing Then
                            MyB.MyLayers(il).OCR = SUpoint.OCR
                            MyB.MyLayers(il).Ko = Ko_nOCR(mysoils(MyB.MyLayers(il).LayerIndx), SUpoint.OCR)
                        End If

                    End If
                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' Warns when any clay layer has FRcv at or below FRpeak and, on Yes, lowers FRpeak. Changes go
    ''' to the soil list itself, so every layer using the same soil is affected.
    ''' </summary>
    Public Sub PARATIE_CLAY_FcvFpeakLimit(ByRef MyB As MOD_BoringClass.Boring, ByRef SL As List(Of Soil))

        Dim il As Integer, LP As Integer
        Dim myecho As String = ""
        Dim AskMSG As Boolean
        ' An exception part-way through ends the check but keeps any warning already raised.
        Try
            LP = MyB.Nlayers
            For il = 1 To LP
                If SL(MyB.MyLayers(il).LayerIndx).SoilType = SoilTYPES.COH Then
                    'avoid not converging by advice user to make Fcv > Fpeak for clays
                    If SL(MyB.MyLayers(il).LayerIndx).FRcv <= SL(MyB.MyLayers(il).LayerIndx).FRpeak Then
                        AskMSG = True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try


        If AskMSG = True Then
            myecho = "One or more clay layers has Fcv = Fpeak " & vbNewLine
            myecho = myecho & "this might result in the model not converging." & vbNewLine
            myecho = myecho & "It is recommended to use a smaller Fpeak than Fcv (see theory manual)" & vbNewLine
            myecho = myecho & "Use typical Fpeak = Fcv/ 1.5 when applicable (KaPeak and KpPeak will also be recalculated)?"

            ' Silent mode applies the change without asking.
            If RunInSilentMode = True OrElse MsgBox(myecho, MsgBoxStyle.YesNo, "Warning: Fcv = Fpeak for clay") = MsgBoxResult.Yes Then
                For il = 1 To LP
                    If SL(MyB.MyLayers(il).LayerIndx).SoilType = SoilTYPES.COH Then
                        If SL(MyB.MyLayers(il).LayerIndx).FRcv <= SL(MyB.MyLayers(il).LayerIndx).FRpeak Then

                            ' The new FRpeak is atan(tan(FRcv) / 1.5), rounded to 3 decimals. FRcv
                            ' = 30 deg gives atan(0.3849) = 21.05 deg. KaP and KpP are then
                            ' recomputed from the new FRpeak.
                            SL(MyB.MyLayers(il).LayerIndx).FRpeak = Math.Round(Math.Atan(Math.Tan(SL(MyB.MyLayers(il).LayerIndx).FRcv * Math.PI / 180) / 1.5) * 180 / Math.PI, 3)
                            SL(MyB.MyLayers(il).LayerIndx).KaP = Rankine_Ka(SL(MyB.MyLayers(il).LayerIndx).FRpeak, False)
                            SL(MyB.MyLayers(il).LayerIndx).KpP = Rankine_Kp(SL(MyB.MyLayers(il).LayerIndx).FRpeak, False)
                        End If
                    End If
                Next
            End If
        End If
    End Sub


#Region "Deepwall Commands"

    '/ The following Structure belongs to DEEPWALL :
    ' it is the basic form for PREBORQ file.bor
    Structure PARATIE_DLOAD

        ' !Firstly, Diffusion load:
        'wall <wall-id> Y1,P1 Y2,P2 [STEP i1 STEP i2] / [NODES j1 j2]

        Public type As String
        Public wname As String
        Public Z1 As Double
        Public P1 As Double
        Public Z2 As Double
        Public P2 As Double
        Public STEP1 As Integer
        Public STEP2 As Integer
        Public Windex As Integer

    End Structure

#End Region

End Module
