Imports HelixPile.Reports

Module MOD_WallBeamResults

    ' Extra class for storage of EP and LLE wall results info
    Public Class WallBeamResults         ' Subclass for storage of results for beam elements (walls and decks and tiebacks can be analzyed like beam elements)

        Public x As Double                     ' x coordinate of all points on the wall
        Public y As Double                     ' y coordinate of all points on the wall  Both x and y as compared to the TOEoffset
        Public W As Double                     ' Wall Length(always along the Z axis)
        Public Top As Double                    ' Top of wall in real space
        Public L As Double                     ' Length of storage line ( = W for Z-Z walls)
        Public xAxisRAD As Double               ' Angle of orientation of the x axis  0 - aligned with global X; PI / 2 = aligned with global Y; PI = -X;  3*PI/2 = -Y
        Public WallSectionIndex As Integer          ' Wall section index
        Public S As Double                          ' storage station     if Wall Optsrore = 1  S = 0.0, 1.0, 2.0, 3.00N ; of physical point on wall + n*OPTstore along length of wall
        Public EL() As Double                   ' Elevation ( Distance from the top of wall)
        Public Xp() As Double                   ' Distance along the wall from the start

        ' Results Info
        Public DoNotUseBaseWall(,) As Boolean   ' Flag to tell if block is zero
        Public MultL(,) As Double               ' Left  face ultimate flexural capcity for this wall  for stage (i) & depth (i)  this reflects the current WallSectionIndex
        Public MultR(,) As Double               ' Right face

        Public VultL(,) As Double               ' Left  face ultimate shear capcity for this wall  for stage (i) & depth (i)  this reflects the current WallSectionIndex
        Public VultR(,) As Double               ' Right face
        Public Mcrack() As Double               ' Cracking moment

        Public StressCheck(,) As Double         ' Combined Stress Check = Max(StressCheckM,StressCheckV)
        Public StressCheckM(,) As Double        ' Stress Check for moment = sigma/fy with MN calculated as M/0.85fy
        Public StressCheckV(,) As Double        ' Stress Check for Shear = sigma/fy with MN calculated as M/0.85fy
        Public P(,) As Double                   ' Axial Load in the wall   ( axial load is negative)
        Public M(,) As Double                   ' Bending moment  about the local xx centroidal axis  ( normally should be the only moment single sign convention extreem fiber tension)
        Public MYY(,) As Double                 ' Bending moment  about the local yy centroidal axis  ( normally should be the only moment single sign convention extreem fiber tension)
        Public VI(,) As Double                  ' Shear at node I   From Beam results  ( this is the F2 shear  -F3 shear)  (Vyi)
        Public VJ(,) As Double                  ' Shear at node J   From Beam results  ( this is the F2 shear)  (Vyi)
        Public VYI(,) As Double                  ' Shear at node I   From Beam results  ( this is the F2 shear  -F3 shear)  (Vyi)
        Public VYJ(,) As Double                  ' Shear at node J   From Beam results  ( this is the F2 shear)  (Vyi)
        Public ServiceStressesExistB As Boolean  ' Flag to show that service stresses exist
        Public FIC(,) As Double                  ' Stress ratio  of concrete stresses to the stress limit FIC = FC/(.4 fc) for the service limit state load case or FC/(.45fc) for the rest  failure criteron 1.00
        Public FIS(,) As Double                  ' Stress ratio  of steel stress to the stress limit FII = FC/(.4 fc) for the service limit state load case or FC/(.45fc) for the rest  failure criteron 1.00
        Public FICmaxST() As Double              ' Max FIC pre load stage
        Public FICmaxENV As Double               ' Max FIC for all stages
        Public FISmaxST() As Double              ' Max FIS pre load stage
        Public FISmaxENV As Double               ' Max FIS for all stages
        Public PmaxST() As Double                ' Max pressure pre load stage
        Public PminST() As Double                ' Min pressure pre load stage

        Public HoopMax() As Double              ' Max Hoop Stress  From Pile results (cylinder stress)
        Public HoopMin() As Double              ' Min Hoop Stress
        Public HoopMaxSigma() As Double              ' Max Hoop Stress from the surrounding elements if this is a pile
        Public HoopMinSigma() As Double              ' Min Hoop Stress from the surounding elements  if this is a pile
        Public HoopMaxALL As Double                   ' Max hoop stress in any stage scanning HoopMax()
        Public HoopMinAll As Double                   ' Min hoop stress in any stage scanning  HoopMin()
        Public HoopMaxSigmaALL As Double              ' Max hoop stress in any stage scanning HoopMaxSigma()
        Public HoopMinSigmaAll As Double              ' Min hoop stress in any stage scanning  HoopMinSigma()
        ''' <summary>
        ''' Both start at zero in Calculate_Envelopes and collect the extremes over all stages, so
        ''' Pmax is at least 0 and Pmin at most 0.
        ''' </summary>
        Public Pmax As Double
        Public Pmin As Double

        Public MenvP() As Double                ' Max Envelope bending moments  in any load case Positive
        Public MenvN() As Double                ' Max Envelope bending moments  in any load case Negative
        Public VIenvP() As Double               ' Max Envelope shear moments  in any load case Positive  at node I
        Public VJenvP() As Double               ' Max Envelope shear moments  in any load case Positive  at node J
        Public VIenvN() As Double               ' Max Envelope shear moments  in any load case Negative  at node I
        Public VJenvN() As Double               ' Max Envelope shear moments  in any load case Negative  at node J

        Public MmaxNglobal As Double            ' Max Negative (-) bending moment  in any load case
        Public MmaxPglobal As Double            ' Max Positive (+) bending moment  in any load case
        Public VmaxGlobal As Double             ' Max Shear force in any load case
        Public VminGlobal As Double             ' min shear force i nany load case

        ' Pressures  on this wall vs. depth  on both the left an rights of the wall corresponding to MenvN and MenvP
        Public HoopI(,) As Double              ' Hoop Stress on left side of wall corresponding to MenvP or MenvN passive or active vs. EL()
        Public HoopJ(,) As Double              ' Hoop Stress on right side of wall corresponding to MenvP or MenvN passive or active vs. EL()
        Public MmaxP As Double                  ' Max Positive Moment corresponding to MenvP
        Public MmaxN As Double                  ' Max Negative Moment corresponding to tO MenvN
        ''' <summary>
        ''' Holds the depth node index i where the peak occurs. The stage is kept in iST_MMaxP.
        ''' </summary>
        Public iMaxP As Integer                 ' Load case index where global Mmax (+) occurs
        Public iMaxN As Integer                 ' Load case index where global Mmax (-) occurs
        Public McapCritL As Double              ' Ultimate moment capcated along left side wall flexural capacity
        Public McapCritR As Double              ' Ultimate moment capcated along right side wall flexural capacity
        ''' <summary>
        ''' Set by Calculate_Envelopes: VmaxP is at least zero, and VmaxN is at most zero, holding
        ''' the most negative end shear.
        ''' </summary>
        Public VmaxN As Double
        Public VmaxP As Double
        Public VcapCritL As Double              ' Left shear capacity along wall shear capacity
        Public VcapCritR As Double              ' Right shear capacity along wall shear capacity

        ' Storage led by stage
        Public iExc() As Integer                ' Condition Index   0 PMT, 1= PPT
        Public iSUR() As Integer                ' Condition Index   0 PMT, 1= PPT
        Public MresTOE(,) As Double             ' Moment at the toe for a brace wall
        Public MdrTOE(,) As Double              ' Moment ducto plastic rotation at toe of cleat location

        ' Wall Design
        Public iBASE() As Integer              ' vs stage Iterations on design      
        Public MmaxP22 As Double               ' Moment  for checking  rotated design
        Public MmaxN22 As Double               ' Moment  for checking  rotated design

        ' Wall Shear Reinforcement
        Public Shear_ReinforcementIsChecked As Boolean
        Public Shear_MeetsMinArea As Boolean
        Public Shear_MinShearAreaCode As Double
        Public Shear_ShearAreaProvided As Double
        Public Shear_MaxSpaceV As Double
        Public Shear_MinSpaceV As Double
        Public Shear_MeetsSpacing As Boolean
        Public Shear_MinSize As Double
        Public Shear_MeetsMinSize As Boolean

        ' Slab by stage
        Public SlabIndex() As Integer           ' Slab index  if Results Slab Index = j

        ' Secant Pile Results Storage for Central wall value
        Public Secant_StressRo() As Double       ' Secant ro
        Public Secant_StressRi() As Double       ' Secant ri
        Public Secant_QuCap() As Double          ' Secant  capcaity
        Public Secant_QuCapT() As Double         ' Secant Total pile capasity

        ' Wall Stress Check DESIGN Ratios
        Public STRmaxM As Double        ' moment Stress tchek ratio
        Public STRmaxV As Double        ' shear Stress tchek ratio
        Public STRmax As Double         ' combined Stress tchek ratio

        ' Pre Stage Results
        Public STRmaxMST() As Double        ' moment Stress tchek ratio
        Public STRmaxVST() As Double        ' shear Stress tchek ratio
        Public STRmaxST() As Double         ' combined Stress tchek ratio

        Public iST_STRmaxM As Integer   ' stage num iST_STRmax shows at which stage the lowest number occurs in STRmaxMST()
        Public iST_STRmaxV As Integer   ' stage num  ""
        Public iST_STRmax As Integer

        Public i_STRmaxM As Integer     ' global node number at which STRmax occurs
        Public i_STRmaxV As Integer     ' global node number
        Public i_STRmax As Integer      ' global node number at which STRmax occurs

        Public iST_MMaxP As Integer     ' Stage where MmaxP (+) occurs
        Public iST_MMaxN  As Integer     ' Stage where MmaxN (-) occurs

        ' Crack Check
        Public Crack_Checked() As Boolean     ' Tells if the crack check has been assigned
        Public Crack_Width() As Double        ' checks crack with for any top or bottom o levent where cracks occured
        Public Crack_IsTop() As Double        ' True if the top is cracked;  false if bottom is cracked
        Public Crack_Good() As Double         ' Value of the cracking strain;  if >1 than the wall is in compression
        ' ------------------------------------------------ WALL BEAM STORAGE---------------
        Public LagMcap() As Double                 'Moment Capacities
        Public LagVcap() As Double                 'Shear Capcity and the deign value is on the top of the shear capcity
        Public LagFSm() As Double                  'Factor of Safety for Moment
        Public LagFSv() As Double                  'Factor of Safety for Shear
        Public LagM() As Double                    ' maximum magnitude moment for each stage for the wall
        Public LagV() As Double                    ' maximum magnitude shear  for each stage for the wall
        Public LagP() As Double                    ' Laggin Pressurecorresponding to maximum magnitude moment for each stage for  this wall
        Public LagPressure() As Double             ' Lagging  Pressure PmaxProj or PminPROJ
        Public LagSpan As Double                   ' Lagging OPT Span

        Public MmaxST() As Double                    ' Max Envelope bending moments  for each stage positive
        Public MminST() As Double                    ' Min Envelope for stage   actually stored as -Min
        Public VmaxST() As Double                    ' Max envelope shear force  for each stage  Positive;  follows PMAX  actually envelope of V and -V to get absolute max
        Public VminST() As Double                    ' Min  envelope shear  for  each stage +PMAX  actually = to -min shear
        Public MmaxST_YY() As Double                 ' Max Envelope bending moments yy, for each stage positive
        Public MminST_YY() As Double                 ' Min Envelope yy, for stage   actually stored as -Min
        Public VmaxST_YY() As Double                 ' Max envelope shear yy, for each stage  Positive;  follows PMAX  actually envelope of V and -V to get absolute max
        Public VminST_YY() As Double                 ' Min  envelope shear yy, for  each stage +PMAX  actually = to -min shear
        Public MenvPglobal() As Double              ' Global Envelope moments
        Public MenvNglobal() As Double              ' Global Envelope moments
        Public VIenvGlobalP() As Double             ' Global envelope shear
        Public VJenvGlobalP() As Double             ' Global envelope Shear
        Public VIenvGlobalN() As Double             ' Global envelope shear
        Public VJenvGlobalN() As Double             ' Global envelope Shear
        ''' <summary>
        ''' Created by RedimXMLresults. Every element must exist before Calculate_Envelopes runs
        ''' with OptRecordXML set.
        ''' </summary>
        Public MyXML(,) As MOD_XmlResults.MyXML_Result
        ' _________________________________________________________

        ' ------------------- END  WALL BEAM STORAGE---------------


        ' Overload index to relate wall bema results to an index of data location
        Public WallItemIndex As Integer = 0    ' Tells which index on the wall line (iwall) contains wall Node information ie iwall, iW ,r.....

        ' Secant Modulus Vcaps SecantVcap(iD,ist) from compression beam results
        Public SecantVcap(,) As Double
        Public SecantSpan(,) As Double

        ''' <summary>
        ''' Tells whether this is a 3D wall formulation
        ''' </summary>
        Public Is3D As Boolean = False


        ''' <summary>
        ''' Return the upper bound of the elevation array
        ''' </summary>
        ''' <returns></returns>
        Public Function Nd() As Integer
            ' Returns the upper bound, not the count: a wall with 11 elevation points returns 10.
            ' EL must already be allocated.
            Return EL.GetUpperBound(0)
        End Function

        ' -------------------------

        Public Sub RedimResults(ByRef n As Integer, ByRef nD As Integer)

            ' n is the last stage index and nD the last depth index. Only iExc, iSUR, EL and Xp
            ' keep their old contents; when the size grows, new entries are zero. Every other
            ' array is recreated filled with zero, so results must be written after this call.
            ReDim Preserve iExc(n)
            ReDim Preserve iSUR(n)
            ReDim Preserve EL(nD)
            ReDim Preserve Xp(nD)
            ReDim MultL(nD, n)
            ReDim MultR(nD, n)
            ReDim VultL(nD, n)
            ReDim VultR(nD, n)
            ReDim StressCheck(nD, n)
            ReDim StressCheckM(nD, n)
            ReDim StressCheckV(nD, n)
            ReDim FIC(nD, n)
            ReDim FIS(nD, n)
            ReDim STRmaxMST(n)
            ReDim STRmaxVST(n)
            ReDim STRmaxST(n)

            ReDim MmaxST(n)
            ReDim MminST(n)
            ReDim VmaxST(n)
            ReDim VminST(n)

            ReDim MmaxST_YY(n)
            ReDim MminST_YY(n)
            ReDim VmaxST_YY(n)
            ReDim VminST_YY(n)
            ReDim P(nD, n)
            ReDim PmaxST(n)
            ReDim PminST(n)
            ReDim HoopMax(n)
            ReDim HoopMin(n)
            ReDim HoopMaxSigma(n)
            ReDim HoopMinSigma(n)
            ReDim HoopI(nD, n)
            ReDim HoopJ(nD, n)
            ReDim VI(nD, n)
            ReDim VJ(nD, n)
            ReDim M(nD, n)
            ReDim MYY(nD, n)
            ReDim VYI(nD, n)
            ReDim VYJ(nD, n)
            ReDim SecantVcap(nD, n)
            ReDim MenvN(nD)
            ReDim MenvP(nD)
            ReDim Mcrack(nD)
            MmaxN = 0
            MmaxP = 0
            ReDim LagPressure(n)
            ReDim LagMcap(n)
            ReDim LagVcap(n)
            ReDim LagM(n)
            ReDim LagV(n)
            ReDim LagFSv(n)
            ReDim LagFSm(n)
            ReDim LagP(n)
            ReDim Secant_StressRo(n)
            ReDim Secant_StressRi(n)
            ReDim Secant_QuCap(n)
            ReDim Secant_QuCapT(n)
            Shear_ReinforcementIsChecked = False
            Shear_MeetsMinArea = False
            ' The shear reinforcement results are reset to -1 and False on every resize.
            Shear_MinShearAreaCode = -1
            Shear_MaxSpaceV = -1
            Shear_MinSpaceV = -1
            Shear_MeetsSpacing = False
            Shear_MinSize = -1
            Shear_MeetsMinSize = False
            ReDim Crack_Checked(n)
            ReDim Crack_Good(n)
            ReDim Crack_Width(n)
            ReDim Crack_IsTop(n)

            ReDim Preserve iExc(n)
            ReDim Preserve iSUR(n)
            ReDim Preserve EL(nD)
            ReDim MultL(nD, n)
            ReDim MultR(nD, n)
            ReDim VultL(nD, n)
            ReDim VultR(nD, n)
            ReDim StressCheck(nD, n)
            ReDim StressCheckM(nD, n)
            ReDim StressCheckV(nD, n)
            ReDim FIC(nD, n)
            ReDim FIS(nD, n)
            ReDim STRmaxMST(n)
            ReDim STRmaxVST(n)
            ReDim STRmaxST(n)
            ' SlabIndex and SecantSpan are sized here. SlabIndex is sized by depth (nD), not by
            ' stage.
            ReDim SlabIndex(nD)
            ReDim P(nD, n)
            ReDim PmaxST(n)
            ReDim PminST(n)
            ReDim HoopMax(n)
            ReDim HoopMin(n)
            ReDim HoopMaxSigma(n)
            ReDim HoopMinSigma(n)
            ReDim HoopI(nD, n)
            ReDim HoopJ(nD, n)
            ReDim VI(nD, n)
            ReDim VJ(nD, n)
            ReDim VYI(nD, n)
            ReDim VYJ(nD, n)
            ReDim M(nD, n)
            ReDim MYY(nD, n)
            ReDim SecantVcap(nD, n)
            ReDim SecantSpan(nD, n)
            ReDim MenvN(nD)
            ReDim MenvP(nD)
            ReDim Mcrack(nD)
            MmaxN = 0
            MmaxP = 0
            ReDim LagPressure(n)
            ReDim LagVcap(n)
            ReDim LagM(n)
            ReDim LagV(n)
            ReDim LagFSv(n)
            ReDim LagFSm(n)
            ReDim LagP(n)
            ReDim Secant_StressRo(n)
            ReDim Secant_StressRi(n)
            ReDim Secant_QuCap(n)
            ReDim Secant_QuCapT(n)
            Shear_ReinforcementIsChecked = False
            Shear_MeetsMinArea = False
            Shear_MinShearAreaCode = -1
            Shear_MaxSpaceV = -1
            Shear_MinSpaceV = -1
            Shear_MeetsSpacing = False
            Shear_MinSize = -1
            Shear_MeetsMinSize = False
            ReDim Crack_Checked(n)
            ReDim Crack_Good(n)
            ReDim Crack_Width(n)
            ReDim Crack_IsTop(n)

            ' Stress Ratio and bending rotations
            ReDim MresTOE(nD, n)
            ReDim MdrTOE(nD, n)

            ' Wall Design
            ReDim iBASE(n)
        End Sub

        ''' <summary>
        ''' Redim the XML results array to be NST X ND
        ''' </summary>
        ''' <param name="nD"></param>
        ''' <param name="nST"></param>
        Public Sub RedimXMLresults(ByRef nD As Integer, ByRef nST As Integer)
            ' The depth index comes first, then the stage. Each element is constructed here so the
            ' Add_ calls in Calculate_Envelopes always find an object.
            ReDim MyXML(nD, nST)
            ' Initialize Each Element
            For ist = 0 To nST
                For iD = 0 To nD
                    MyXML(iD, ist) = New MOD_XmlResults.MyXML_Result
                Next
            Next
        End Sub

        ''' <summary>
        ''' Copy this wall results to W2
        ''' </summary>
        ''' <param name="W2"></param>
        ''' <param name="DoCopyResults"></param>
        Public Sub CopyTo(ByRef W2 As WallBeamResults, ByRef DoCopyResults As Boolean, ByRef DoCopyCoordinates As Boolean)
            ' W2 is passed by reference, so a new instance made here reaches the caller.
            If W2 Is Nothing Then W2 = New WallBeamResults()
            W2.x = Me.x
            W2.S = Me.S
            W2.WallSectionIndex = Me.WallSectionIndex
            ' Without DoCopyCoordinates, only x, S and WallSectionIndex are copied. y, Top, L and
            ' xAxisRAD keep W2's own values.
            If DoCopyCoordinates Then
                W2.xAxisRAD = Me.xAxisRAD
                W2.Top = Me.Top
                W2.x = Me.x
                W2.y = Me.y
                W2.L = Me.L
            End If
            Dim ist As Integer
            Dim iD As Integer
            Dim nST As Integer
            Dim ND As Integer
            ' With DoCopyResults false, W2's result arrays are left untouched.
            If DoCopyResults Then
                Try
                    ND = Me.Nd()
                    ' The stage count comes from iExc and the depth count from EL, so both must be
                    ' allocated on this instance.
                    nST = Me.iExc.GetUpperBound(0)
                    ' This clears W2's result arrays, so only the arrays copied below carry values
                    ' afterwards. Stress checks, pressures, hoop stresses and shear envelopes stay
                    ' zero in W2. Xp is not copied and keeps W2's previous values.
                    W2.RedimResults(nST, ND)

                    For iD = 0 To ND
                        W2.EL(iD) = Me.EL(iD)
                    Next

                    ' ***** WALL BEAM STORAGE  WALL STORAGE---------------
                    For ist = 0 To nST
                        W2.iExc(ist) = Me.iExc(ist)                   ' Condition Index
                        W2.iSUR(ist) = Me.iSUR(ist)                   ' Condition Index
                    Next

                    For iD = 0 To ND
                        W2.MenvP(iD) = Me.MenvP(iD)    ' Max Envelope bending moments  in any load case Positive
                        W2.MenvN(iD) = Me.MenvN(iD)    ' Max Envelope bending moments  in any load case Negative
                        W2.Mcrack(iD) = Me.Mcrack(iD)        ' Cracking moment

                        ' ------------------------------------------------ WALL BEAM STORAGE---------------
                        For ist = 0 To nST
                            W2.P(iD, ist) = Me.P(iD, ist)        ' Axial  Load
                            W2.M(iD, ist) = Me.M(iD, ist)        ' Moment
                            W2.MYY(iD, ist) = Me.MYY(iD, ist)      ' Moment about YY
                            W2.VI(iD, ist) = Me.VI(iD, ist)       ' Shear Force at I
                            W2.VJ(iD, ist) = Me.VJ(iD, ist)       ' Shear Force at J
                            W2.VYI(iD, ist) = Me.VYI(iD, ist)      ' Shear Force at I
                            W2.VYJ(iD, ist) = Me.VYJ(iD, ist)      ' Shear Force at J
                            W2.MultL(iD, ist) = Me.MultL(iD, ist)     ' Left Ultimate moment capacity of the wall section
                            W2.MultR(iD, ist) = Me.MultR(iD, ist)     ' Right Ultimate moment capacity
                            W2.VultL(iD, ist) = Me.VultL(iD, ist)     ' Left Ultimate shear capacity of the wall section
                            W2.VultR(iD, ist) = Me.VultR(iD, ist)     ' Right Ultimate shear capacity
                        Next
                    Next
                    W2.MmaxP = Me.MmaxP
                    W2.MmaxN = Me.MmaxN
                    W2.iMaxP = Me.iMaxP
                    W2.iMaxN = Me.iMaxN

                Catch ex As Exception
                    ' A failure partway leaves W2 with whatever was copied before it. The error is
                    ' shown and not rethrown.
                    MsgBox(ex.ToString(), , "ERROR COPYING WALL BEAM RESULTS")
                End Try
            End If

        End Sub

        '
        ' ----------------------------------------------------------------------------
        '
        Public Sub Calculate_Envelopes(ByRef nST As Integer, ByRef OptRecordXML As Boolean, OptCrossCheckMomentWithCombined As Boolean,
                                                ByRef MyI As ProjectInformation, Optional ByRef MyScratch As ScratchWriter = Nothing)
            ' ------------------ Max Pos and Neg MOMENTS and Shears & Max Pressures
            Dim iFirstTime As Boolean = True
            Dim ist As Integer, i As Integer, iD As Integer                           ' nST= number of stage  ND = number of nodes in depth
            ' ND is taken from M, not from EL, so M must be sized before this call. Every
            ' two-index array read below must reach at least (ND, nST).
            Dim ND As Integer = M.GetUpperBound(0)
            Dim nStages As Integer = nST
            iMaxN = 0
            iMaxP = 0
            MmaxP = 0
            MmaxN = 0
            iST_MMaxN = 0
            iST_MMaxP = 0
            McapCritL = 0
            McapCritR = 0
            VcapCritL = 0
            VcapCritR = 0
            VmaxN = 0
            VmaxP = 0
            STRmax = 0
            STRmaxM = 0
            STRmaxV = 0
            iST_STRmax = 0
            iST_STRmaxM = 0
            iST_STRmaxV = 0
            i_STRmax = 0
            i_STRmaxM = 0
            i_STRmaxV = 0
            Pmin = 0
            Pmax = 0
            FICmaxENV = 0
            FISmaxENV = 0
            MmaxN22 = 0
            MmaxP22 = 0
            ND = M.GetUpperBound(0)
            ReDim MenvP(ND)
            ReDim MenvN(ND)
            ReDim VIenvP(ND)
            ReDim VJenvP(ND)
            ReDim VIenvN(ND)
            ReDim VJenvN(ND)
            ReDim MmaxST(nStages)
            ReDim MminST(nStages)
            ReDim VmaxST(nStages)
            ReDim MmaxST_YY(nST)
            ReDim MminST_YY(nST)
            ReDim VmaxST_YY(nST)
            ReDim VminST_YY(nST)
            ReDim VminST(nStages)
            ReDim PmaxST(nStages)
            ReDim PminST(nStages)
            ReDim HoopMin(nST)
            ReDim HoopMax(nST)
            ReDim HoopMinSigma(nST)
            ReDim HoopMaxSigma(nST)
            ReDim FICmaxST(nStages)
            ReDim FISmaxST(nStages)
            ReDim STRmaxST(nST)
            ReDim STRmaxMST(nST)
            ReDim STRmaxVST(nST)
            ReDim HoopMax(nST)
            ReDim HoopMin(nST)

            ' --------------------------------------------- FIND THE ENVELOPES
            If DoNotUseBaseWall Is Nothing Then ReDim DoNotUseBaseWall(ND, nST)
            Dim iMLeft As Integer = 0, iMRight As Integer = 0, iSTL As Integer = 0, iSTR As Integer = 0,
                VIL As Integer = 0, VIR As Integer = 0, iSTVIL As Integer = 0, iSTVIR As Integer = 0
            Dim RatMmaxL As Double = 0, RatMmaxR As Double = 0, McritL As Double = 0, McritR As Double = 0
            Dim RatVmaxL As Double = 0, RatVmaxR As Double = 0, VcritL As Double = 0, VcritR As Double = 0
            Dim Mpos As Double, Mneg As Double, MLeft As Double, Mright As Double, VIleft As Double, VIright As Double 'MultL() & MultR() correspond to the moment instantaneously and VultL() etc is the shear
            Dim RatML As Double, RatMR As Double, RatVIL As Double, RatVIR As Double
            For ist = 0 To nST

                ' MenvP was just sized from M, so this bound equals M's upper bound, and i runs
                ' over the depth nodes.
                For i = 0 To Math.Min(M.GetUpperBound(0), MenvP.GetUpperBound(0))
                    If DoNotUseBaseWall(i, ist) = False Then
                        Try
                            MenvP(i) = Math.Max(MenvP(i), Me.M(i, ist))                          'FORCE ENVELOPE
                            ' MmaxN holds the negated largest positive envelope moment, so the
                            ' test compares against its magnitude. iST_MMaxN records the stage in
                            ' which the running envelope last rose above the previous peak.
                            If MenvP(i) > Math.Abs(MmaxN) Then
                                iMaxN = i
                                MmaxN = -MenvP(i)
                                iST_MMaxN = ist
                            End If

                            MenvN(i) = Math.Min(MenvN(i), Me.M(i, ist))
                            ' MenvN starts at zero, so it only holds values of zero or below, and
                            ' MmaxP stores its negation. Example: a node with stage moments 5 and
                            ' -8 gives MenvP = 5 and MenvN = -8, so MmaxP becomes 8 and MmaxN
                            ' becomes -5. iMaxP and iMaxN then both hold that node's depth index
                            ' i.
                            If MenvN(i) < -MmaxP Then
                                MmaxP = -MenvN(i)
                                iMaxP = i
                                iST_MMaxP = ist
                            End If
                            ' Per-stage moments are stored with the sign flipped, and zero is
                            ' always included. MmaxST holds the largest -M and MminST the smallest
                            ' -M. Example: stage moments 12 and -4 give MmaxST = 4 and MminST =
                            ' -12.
                            If MmaxST(ist) < -Me.M(i, ist) Then MmaxST(ist) = -Me.M(i, ist)
                            If MminST(ist) > -Me.M(i, ist) Then MminST(ist) = -Me.M(i, ist)
                            VIenvP(i) = Math.Max(VIenvP(i), VI(i, ist))
                            VJenvP(i) = Math.Max(VJenvP(i), VJ(i, ist))
                            ' VIenvP and VJenvP start at zero, so VmaxP is never below zero.
                            ' Likewise VmaxN below is never above zero.
                            If VmaxP < VIenvP(i) Or VmaxP < VJenvP(i) Then
                                VmaxP = Math.Max(VmaxP, VJenvP(i))
                                VmaxP = Math.Max(VmaxP, VIenvP(i))
                            End If

                            VIenvN(i) = Math.Min(VIenvN(i), VI(i, ist))
                            VJenvN(i) = Math.Min(VJenvN(i), VJ(i, ist))
                            If VmaxN > VIenvN(i) Or VmaxN > VJenvN(i) Then
                                VmaxN = Math.Min(VmaxN, VJenvN(i))
                                VmaxN = Math.Min(VmaxN, VIenvN(i))
                            End If
                            VmaxST(ist) = Math.Max(VI(i, ist), VmaxST(ist))
                            VmaxST(ist) = Math.Max(VJ(i, ist), VmaxST(ist))
                            VminST(ist) = Math.Min(VI(i, ist), VminST(ist))
                            VminST(ist) = Math.Min(VJ(i, ist), VminST(ist))
                        Catch ex As Exception
                            ' Errors are shown while iFirstTime is set, and the scan goes on with
                            ' the next node.
                            If iFirstTime Then MsgBox(ex.ToString(), , lstr(5279)) : iFirstTime = False
                        End Try
                    End If
                    ' PRESSURES
                    Try
                        ' Pressures, hoop stresses and service ratios are collected for every
                        ' node, including nodes flagged in DoNotUseBaseWall. The per-stage
                        ' extremes start at zero, so PmaxST is at least 0 and PminST at most 0.
                        ' HoopMax and HoopMin take both sides, HoopI and HoopJ.
                        PmaxST(ist) = Math.Max(P(i, ist), PmaxST(ist))
                        PminST(ist) = Math.Min(P(i, ist), PminST(ist))
                        HoopMax(ist) = Math.Max(HoopI(i, ist), HoopMax(ist))
                        HoopMin(ist) = Math.Min(HoopI(i, ist), HoopMin(ist))
                        HoopMax(ist) = Math.Max(HoopJ(i, ist), HoopMax(ist))
                        HoopMin(ist) = Math.Min(HoopJ(i, ist), HoopMin(ist))
                        ' FICmaxST and FISmaxST stay zero unless ServiceStressesExistB is set, and
                        ' so do FICmaxENV and FISmaxENV.
                        If ServiceStressesExistB Then FICmaxST(ist) = Math.Max(FICmaxST(ist), FIC(i, ist))
                        If ServiceStressesExistB Then FISmaxST(ist) = Math.Max(FISmaxST(ist), FIS(i, ist))
                    Catch ex As Exception
                        If iFirstTime Then MsgBox(ex.ToString(), , lstr(5279)) : iFirstTime = False
                    End Try
                Next
                Pmax = Math.Max(Pmax, PmaxST(ist))
                Pmin = Math.Min(Pmin, PminST(ist))
                ' Pmax and Pmin logged here are running extremes over stages 0 to ist, not the
                ' values of this stage alone.
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & ist & " : Pmax = " & Pmax)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & ist & " : Pmin = " & Pmin)
                If ServiceStressesExistB Then FICmaxENV = Math.Max(FICmaxST(ist), FICmaxENV)
                If ServiceStressesExistB Then FISmaxENV = Math.Max(FISmaxST(ist), FISmaxENV)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & ist & " : Mmax = " & MmaxST(ist))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & ist & " : Mmin = " & MminST(ist))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & ist & " : Vmax = " & VmaxST(ist))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & ist & " : Vmin = " & VminST(ist) & vbCrLf)
            Next
            i = i

            ' UPDATE THE ENVELOPE CALCULATIONS
            For ist = 0 To nST
                For i = 0 To M.GetUpperBound(0)
                    If DoNotUseBaseWall(i, ist) = True Then Continue For

                    ' BENDING MOMENTS
                    Mpos = Math.Max(M(i, ist), 0)
                    Mneg = Math.Max(-M(i, ist), 0)
                    ' moment capacities at wall
                    MLeft = MultL(i, ist)
                    Mright = MultR(i, ist)
                    RatML = 0
                    If Mpos <> 0 Then
                        If MLeft > 0 Then
                            ' The ratio is demand over capacity. Example: Mpos = 50 with MLeft =
                            ' 200 gives RatML = 0.25, and a ratio of 1 means the capacity is fully
                            ' used.
                            RatML = (Mpos / MLeft)
                            If OptRecordXML Then MyXML(i, ist).Add_TwoParameterFraction("Left side moment stress check RAT", "ML", Math.Round(Mpos, 3) & MyI.UnitM, "", Math.Round(MLeft, 3) & MyI.UnitM, "", Math.Round(RatML, 3), " ")
                        Else
                            ' A nonzero moment with zero or negative capacity gets the penalty
                            ' ratio 100, so that node wins the critical search.
                            RatML = 100
                        End If
                    End If
                    ' The strict comparison keeps the first node and stage that reach the highest
                    ' ratio. McritL records the capacity at that place, not the demand.
                    If RatML > RatMmaxL Then
                        McritL = MLeft
                        RatMmaxL = RatML
                        iMLeft = i
                        iSTL = ist
                    End If
                    ' ____________________________________________________________ Right side moment
                    RatMR = 0
                    If Mneg <> 0 Then
                        If Mright > 0 Then
                            RatMR = (Mneg / Mright)
                            If OptRecordXML Then MyXML(i, ist).Add_TwoParameterFraction("Right side moment stress check RAT", "MR", Math.Round(Mneg, 3) & MyI.UnitM, "", Math.Round(Mright, 3) & MyI.UnitM, "", Math.Round(RatMR, 3), " ")
                        Else
                            RatMR = 100
                        End If
                    End If
                    If RatMR > RatMmaxR Then
                        McritR = Mright
                        RatMmaxR = RatMR
                        iMRight = i
                        iSTR = ist
                    End If
                    ' __________________________________________________________ Combined moment Versus Combined
                    Try
                        StressCheckM(i, ist) = Math.Max(Math.Abs(RatML), Math.Abs(RatMR)) ' this version is only the moment criteria       
                        ' StressCheck is read here as an input that must be filled before this
                        ' call. With the option set it is raised to at least the moment ratio, so
                        ' the combined check never ends below the moment-only check.
                        If OptCrossCheckMomentWithCombined AndAlso StressCheckM(i, ist) > StressCheck(i, ist) Then ' then assign the combined as the moment stress check to the combined spreadsheet box
                            If OptRecordXML Then
                                MyXML(i, ist).Add_SimpleEqual("Combined stress check RAT", "MN", Math.Round(StressCheck(i, ist), 3), " is smaller than moment check alone.")
                                MyXML(i, ist).Add_SimpleEqual("Set RAT", "MN", Math.Round(StressCheckM(i, ist), 3), " ")
                            End If
                            StressCheck(i, ist) = StressCheckM(i, ist)  ' then reset the combined max stess ratio to the moment stress ratio

                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        STRmaxMST(ist) = Math.Max(STRmaxMST(ist), StressCheckM(i, ist)) ' this version is only the moment criteria
                    Catch ex As Exception
                    End Try
                    Try
                        STRmaxST(ist) = Math.Max(STRmaxST(ist), StressCheck(i, ist)) ' combined criteria
                    Catch ex As Exception
                    End Try

                    Try
                        ' STRmax and iST_STRmax come only from the combined StressCheck. i_STRmax
                        ' is reset above and not assigned again in this method.
                        If StressCheck(i, ist) > STRmax Then
                            STRmax = Math.Max(StressCheck(i, ist), STRmax)
                            iST_STRmax = ist
                        End If
                    Catch ex As Exception
                        ist = ist
                    End Try


                Next

            Next
            ' ----------------------------------------------- SELECT THE MOMENT STRESS RATIO
            STRmaxM = Math.Max(Math.Abs(RatMmaxR), Math.Abs(RatMmaxL))              ' Picks the absolute value of the single maximum combined
            ' On a tie between the sides, the right side's stage and node are reported.
            If Math.Abs(RatMmaxR) < Math.Abs(RatMmaxL) Then
                iST_STRmaxM = iSTL                                                        ' Find the stage at which the max value occurs
                i_STRmaxM = iMLeft                                             ' global node number at which STRmax occurs
            Else
                iST_STRmaxM = iSTR                                  ' Find the stage at which the max value occurs
                i_STRmaxM = iMRight                                       '  global node number at which STRmax occurs
            End If
            ' When no node on a side gave a nonzero ratio, the critical capacity falls back to the
            ' capacity at the last node visited in the loop. If every node was skipped, it is
            ' zero.
            If RatMmaxR = 0 Then McritR = Mright
            If RatMmaxL = 0 Then McritL = MLeft
            McapCritL = McritL                    'Assign the critical capcity right & left 
            McapCritR = McritR
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Moment Capacity Left: McritL= " & McapCritL)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Moment Capacity Right: McritR= " & McapCritR)

            '\____________________________________________________________ SHEAR ENVELOPE AND CRITICAL WALL
            Dim VL As Double
            Dim VR As Double
            For ist = 0 To nST
                For i = 0 To M.GetUpperBound(0)
                    If DoNotUseBaseWall(i, ist) = True Then Continue For

                    ' VL is the most negative end shear clipped to zero or below, and VR is the
                    ' most positive clipped to zero or above. Example: VI = -30 and VJ = 10 give
                    ' VL = -30 and VR = 10.
                    VL = Math.Min(Me.VI(i, ist), Me.VJ(i, ist))                                       ' algebraically smallest shear
                    VR = Math.Max(Me.VI(i, ist), Me.VJ(i, ist))
                    VL = Math.Min(0, VL)
                    VR = Math.Max(0, VR)
                    ' Math.Min and Math.Max return NaN when either argument is NaN. A NaN end
                    ' shear is caught here and treated as zero demand.
                    If Double.IsNaN(VL) Then
                        VL = 0
                        If Double.IsNaN(Me.VI(i, ist)) Then Me.VI(i, ist) = 0
                    End If
                    If Double.IsNaN(VR) Then
                        VR = 0
                        If Double.IsNaN(Me.VJ(i, ist)) Then Me.VJ(i, ist) = 0
                    End If
                    VIleft = VultL(i, ist)                                                          '  left  shear cap
                    VIright = VultR(i, ist)                                                         '  right shear cap
                    RatVIL = 0
                    If VL <> 0 Then
                        If VIleft <> 0 Then
                            ' Abs makes the ratio independent of the sign of shear and capacity.
                            ' Example: VL = -30 with VultL = 120 gives RatVIL = 0.25. A zero
                            ' capacity gets the penalty ratio 100.
                            RatVIL = Math.Abs(VL / VIleft)
                        Else
                            RatVIL = 100                                            '    then give the ratio a penalty if the capacity is zero
                        End If
                    End If
                    If RatVIL > RatVmaxL Then
                        VcritL = VIleft
                        RatVmaxL = RatVIL
                        VIL = i
                        iSTVIL = ist
                    End If
                    RatVIR = 0
                    If VR <> 0 Then
                        If VIright <> 0 Then
                            RatVIR = Math.Abs(VR / VIright)
                        Else
                            RatVIR = 100                                            '    then give the ratio a penalty if the capacity is zero
                        End If
                    End If
                    If RatVIR > RatVmaxR Then
                        VcritR = VIright
                        RatVmaxR = RatVIR
                        VIR = i
                        iSTVIR = ist
                    End If

                    Try
                        ' StressCheckV is overwritten, not merged, so it holds only this call's
                        ' shear ratios.
                        StressCheckV(i, ist) = Math.Max(RatVIL, RatVIR)
                    Catch ex As Exception
                        StressCheckV(i, ist) = 100
                    End Try
                    Try
                        STRmaxVST(ist) = Math.Max(STRmaxVST(ist), StressCheckV(i, ist))
                    Catch ex As Exception
                    End Try
                Next
            Next

            ' ----------------------------------------------- SELECT THE SHEAR STRESS RATIO
            STRmaxV = Math.Max(Math.Abs(RatVmaxL), Math.Abs(RatVmaxR))              ' Picks the absolute value of the single maximum combined
            If Math.Abs(RatVmaxR) < Math.Abs(RatVmaxL) Then
                iST_STRmaxV = iSTVIL                            ' Find the stage at which the max value occurs
                i_STRmaxV = VIL
            Else
                iST_STRmaxV = iSTVIR                           ' Find the stage at which the max value occurs
                i_STRmaxV = VIR
            End If
            If RatVmaxR = 0 Then VcritR = VIright                    'Recalculate the critcial cap for zero shear
            If RatVmaxL = 0 Then VcritL = VIleft
            VcapCritL = VcritL                    'Assign the critical capcity right & left 
            VcapCritR = VcritR
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Shear Capacity Left: VcritL= " & VcapCritL)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Shear Capacity Right: VcritR= " & VcapCritR)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stress Check: STRmax= " & STRmax & vbCrLf)

            '\____________________________________________________________ MINOR AXIS (YY) ENVELOPES FOR 3D WALLS
            If Is3D Then
                If MYY IsNot Nothing Then
                    ' MYY
                    For ist = 0 To nST
                        For i = 0 To MYY.GetUpperBound(0)
                            ' MmaxP22 is at least zero and MmaxN22 at most zero, because both
                            ' start at zero.
                            MmaxP22 = Math.Max(MmaxP22, Me.MYY(i, ist))               ' Max positive bending moment
                            MmaxN22 = Math.Min(MmaxN22, Me.MYY(i, ist))               ' Max negative bending moment
                        Next
                    Next
                    For ist = 0 To nST
                        For i = 0 To MYY.GetUpperBound(0)

                            ' MOMENT
                            If MmaxST_YY(ist) < MYY(i, ist) Then MmaxST_YY(ist) = MYY(i, ist)
                            If MminST_YY(ist) > MYY(i, ist) Then MminST_YY(ist) = MYY(i, ist)
                            VmaxST_YY(ist) = Math.Max(Me.VYI(i, ist), VmaxST_YY(ist))
                            VmaxST_YY(ist) = Math.Max(Me.VYJ(i, ist), VmaxST_YY(ist))
                            VminST_YY(ist) = Math.Min(Me.VYI(i, ist), VminST_YY(ist))
                            VminST_YY(ist) = Math.Min(Me.VYJ(i, ist), VminST_YY(ist))
                        Next
                    Next
                End If
            End If
        End Sub
    End Class


End Module
