Imports DevExpress.XtraPrinting
Imports System.Security.Cryptography

Imports DevExpress.Utils.Text
Imports DevExpress.XtraReports

Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Drawing2D
Imports System.Numerics

Partial Module MOD_Concrete



    Public Structure Concrete_Check
        Dim AnA As Double
        Dim AnB As Double
        Dim UseAngleA As Boolean

        Dim IncludeWeight As Boolean  'for slabs
        Dim Position As Double  '=1 top 0 for center and -1 for bottom 'for slabs

        Dim Lx As Double
        Dim Ly As Double
        Dim Ltotal As Double

        Dim Kx As Double 'for biaxial beams
        Dim Ky As Double

        Dim StressCheck As Double
        Dim StressCheckM As Double
        Dim StressCheckV As Double
        Dim StressCheckVX As Double

        Dim FIC As Double
        Dim FIS As Double
        Dim Pcap As Double
        Dim McapXtop As Double
        Dim McapXbot As Double
        Dim McapYtop As Double
        Dim McapYbot As Double
        Dim VcapX As Double
        Dim VcapY As Double

        Dim Shear_MinShearAreaCode As Double
        Dim Shear_ShearAreaProvided As Double
        Dim Shear_MaxSpaceV As Double
        Dim Shear_MinSpacev As Double
        Dim Shear_MinSize As Double
        Dim Shear_MeetsSpacing As Boolean
        Dim Shear_MeetsMinSize As Boolean

        Dim Crack_Checked As Boolean
        Dim Crack_IsTop As Boolean
        Dim Crack_Good As Boolean
        Dim Crack_Width As Double  'mm
    End Structure

    Public Structure Rebar
        Dim Name As String
        Dim D As Double
        Dim Ast As Double
        Dim Standard As Integer
        Dim IsMesh As Boolean
    End Structure


    Public Structure DesignCode
        Dim Name As String
        Dim Edition As String
        Dim IsForConcrete As Boolean
        Dim IsForSteel As Boolean
        Dim IsAllowable As Boolean
        Dim Fb As Double
        Dim Fv As Double
        Dim Fa As Double
        Dim Ft As Double
    End Structure


    Public Sub Draw_Rebar(ByRef g As Graphics, ByRef R As Rebar, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef Fcolor As Color, ByRef GRP As Drawing2D.GraphicsPath)
        Dim Rp As Integer

        ' Assigning the Double to an Integer rounds the pixel radius, so bars under about one
        ' pixel across give Rp = 0 and are not drawn.
        Rp = R.D * SCL / 2

        Dim SB As New SolidBrush(Fcolor)
        ' GRP is cleared on every call, so after a skipped bar it holds an empty path, not the
        ' previous outline.
        GRP.Reset()
        If Rp >= 1 Then
            g.FillEllipse(SB, Xo - Rp, Yo - Rp, 2 * Rp, 2 * Rp)
            GRP.AddEllipse(Xo - Rp, Yo - Rp, 2 * Rp, 2 * Rp)
            GRP.CloseFigure()
        End If
        SB.Dispose()


    End Sub

    ''' <summary>
    ''' Bars are spaced evenly at 2π/nR on radius rR, and bar 0 sits on +Y because Y uses cosine.
    ''' Example: nR = 4, rR = 10 gives (0,10), (10,0), (0,-10), (-10,0). The arrays get exactly nR
    ''' entries, so nR = 0 yields empty arrays.
    ''' </summary>
    Public Sub CONC_COL_DetRebarXY(ByRef XR() As Double, ByRef YR() As Double, ByVal nR As Integer, ByVal rR As Double)
        'determine X and Y coordinate of rebars

        Dim i As Integer
        Dim [aS] As Double
        [aS] = Math.PI * 2 / nR

        ReDim XR(nR - 1)
        ReDim YR(nR - 1)

        For i = 0 To nR - 1

            YR(i) = rR * Math.Cos([aS] * i)
            XR(i) = rR * Math.Sin([aS] * i)

        Next i


    End Sub

    ''' <summary>
    ''' alpha is the half-angle of the chord at the centre, so the area is r²(α − sinα·cosα).
    ''' Example: α = π/2 gives the half circle, πD²/8.
    ''' </summary>
    Public Function CIRCOL_Aseg(ByRef alpha As Double, ByRef D As Double) As Double
        'area of one circle segment
        CIRCOL_Aseg = D * D * (alpha - Math.Sin(alpha) * Math.Cos(alpha)) / 4
    End Function

    ''' <summary>
    ''' First moment of the segment about the centre, (2/3)r³sin³α written in terms of D.
    ''' </summary>
    Public Function CIRCOL_Qo(ByRef alpha As Double, ByRef D As Double) As Double
        CIRCOL_Qo = D ^ 3 * Math.Sin(alpha) ^ 3 / 12
    End Function

    Public Function CIRCOL_Io(ByRef alpha As Double, ByRef D As Double) As Double
        CIRCOL_Io = D ^ 4 * (4 * alpha - Math.Sin(alpha)) / 256
    End Function

    Public Function CIRCOL_Xave(ByRef alpha As Double, ByRef D As Double) As Double
        'center of mass of one circle segment

        Dim h As Double
        ' Centroid distance from the centre is first moment over area, 2D/(3π) for α = π/2. alpha
        ' = 0 gives zero area and a zero divisor.
        h = (D ^ 3 * Math.Sin(alpha) ^ 3) / (12 * CIRCOL_Aseg(alpha, D))

        CIRCOL_Xave = h
    End Function

    ''' <summary>
    ''' Bars run from index 0 to the upper bound of XR, and AR must be at least that long. The
    ''' compression face is at x = +D/2, and the most negative bar x is the extreme tension bar.
    ''' </summary>
    Public Function CIRCOL_FindEB(ByRef XR() As Double, ByRef YR() As Double, ByRef AR() As Double, ByRef D As Double, ByRef Fy As Double, ByRef Fc As Double, ByRef Es As Double, ByRef nFY As Double, ByRef Pb As Double, ByRef Mb As Double) As Double
        'find the balance point
        Dim nR As Integer 'number of rebars
        Dim i As Integer
        Dim ey As Double 'yield strain
        Dim ecu As Double 'ultimate strain
        Dim Xmin As Double 'extreme point of rebars
        Dim De As Double 'effective depth = Distance from extreme conc point to extreme Tension rebar
        Dim C As Double
        Dim StR(), SrR() As Double
        Dim S As Double
        Dim FC1 As Double 'force from concrete
        Dim CMP As Double 'center of mass of concrete compression stress
        Dim alpha As Double 'angle to primary path
        Dim SEG As Double 'area of one segment
        Dim M1 As Double
        Dim PbSum As Double 'sum of forces
        Dim MbSum As Double 'sum of moments

        ey = Fy / Es
        ecu = 0.003
        nR = XR.GetUpperBound(0)
        ReDim StR(nR)
        ReDim SrR(nR)

        'find the extreme point of rebar's
        'not counted for unbraced condition
        Xmin = XR(0)
        For i = 0 To nR
            If XR(i) < Xmin Then Xmin = XR(i)
        Next

        'effective depth
        De = (ecu + ey) / (D / 2 + Math.Abs(Xmin))
        ' Neutral axis x-coordinate from the centre. With the numbers above, C ≈ 10 − 10.65 =
        ' −0.65.
        C = (D / 2) - ecu / De

        'stress of rebar
        For i = 0 To nR
            ' Strain is positive toward the compression face and capped at ±ey, so a yielded bar
            ' carries Fy·AR.
            SrR(i) = (XR(i) - C) * De
            If SrR(i) < 0 And SrR(i) < -ey Then SrR(i) = -ey
            If SrR(i) > 0 And SrR(i) > ey Then SrR(i) = ey
            StR(i) = AR(i) * SrR(i) * Es
        Next

        ' Compression depth D/2 − C is reduced to 0.85 of itself for the stress block. M1 is the
        ' block's inner edge and must lie within ±D/2, or Acos returns NaN.
        S = (-C + (D / 2))
        S = S * 0.85
        M1 = (D / 2) - S
        alpha = Math.Acos(M1 / (0.5 * D))

        SEG = CIRCOL_Aseg(alpha, D)
        CMP = CIRCOL_Xave(alpha, D)
        FC1 = 0.85 * SEG * Fc

        'find sum of forces
        For i = 0 To nR
            PbSum = PbSum + StR(i)
        Next

        PbSum = PbSum + FC1
        Pb = PbSum

        For i = 0 To nR
            MbSum = MbSum + StR(i) * (XR(i) - M1)
        Next

        MbSum = MbSum + FC1 * (CMP - M1)
        Mb = MbSum

        ' Pb and Mb go back through ByRef, and the return value is Mb divided by the radius.
        CIRCOL_FindEB = MbSum / (0.5 * D)

    End Function

    Public Function CIRCOL_Mult(ByRef S As ConcreteSection, ByVal MyU As Integer, ByVal P As Double, ByVal R_Spiral As Boolean, _
                                ByVal Fspy As Double, ByVal Asp As Double, ByRef EyREB As Double, ByRef MyI As ProjectInformation) As Double
        Dim n As Integer
        Dim i As Integer, Dc As Double, DG As Double
        Dim AR() As Double
        Dim XR() As Double
        Dim YR() As Double
        Dim Ks As Double
        Dim M As Double 'moment capacity
        Dim PB As Double 'balanced point load
        Dim MB As Double ' balanced ponit moment
        Dim D As Double 'diameter
        Dim phi As Double
        Dim eC As Double
        Dim Drb As Double 'diamter to rebars
        Dim Pn As Double
        Dim Esoft As Double

        M = 0

        Esoft = 29000

        ' Ks factors Pn: 0.7 for ties and 0.75 for spirals. The returned moment carries phi = 0.9.
        Ks = 0.7 'USD, so strenght not the same as CIRCOL which uses EU codes
        ' The 29000 default is always replaced by the caller's rebar modulus.
        Esoft = EyREB

        D = S.H
        ' Dc is the diameter to bar centres (H less twice the cover), DG its radius, and Drb the
        ' diameter to the outside of the bars.
        Dc = D - 2 * S.RStop(0).C
        DG = Dc / 2
        Drb = Dc + S.RStop(0).R.D

        ' Cover greater than half of H makes DG negative, which skips the analysis and returns 0.
        If Not (DG < 0) Then
            'no need to do for negative, will crash?

            n = CInt(S.RStop(0).N) - 1

            ReDim AR(n)
            ReDim XR(n)
            ReDim YR(n)
            For i = 0 To n
                AR(i) = S.RStop(0).R.Ast
            Next

            'determine X and Y coordinate of rebars
            CONC_COL_DetRebarXY(XR, YR, S.RStop(0).N, DG)

            If R_Spiral = True Then
                Ks = 0.75
            End If

            'find capacity of section
            Pn = Ks * CIRCOL_Pn(AR, D, Drb, 1.5, R_Spiral, S.Fy, S.Fc, Fspy, Asp, MyI)

            If P > Pn Then 'no need to do, already over limit
                M = 0
            Else


                'find the balance point
                eC = Esoft / S.E
                CIRCOL_FindEB(XR, YR, AR, Dc, S.Fy, S.Fc, Esoft, eC, PB, MB)

                'find moment capacity
                If P = 0 Then
                    M = CIRCOL_Mo(XR, YR, AR, Drb, S.Fy, S.Fc, Esoft, S.E, MyU, MyI)
                End If

            End If
        End If

        phi = 0.9 'USD

        CIRCOL_Mult = M * phi

    End Function

    ''' <summary>
    ''' DG is the gross diameter and DC the diameter used for spiral columns. Bar area is subtracted
    ''' from the concrete area in both cases, and D1 scales the sum by the project's area and stress
    ''' factors.
    ''' </summary>
    Public Function CIRCOL_Pn(ByVal AR() As Double, ByVal DG As Double, ByVal DC As Double, ByVal Ks As Double, ByVal IsSpiral As Boolean, ByVal Fy As Double, ByVal Fc As Double,
                              ByVal Fspy As Double, ByVal Asp As Double, ByRef MyI As ProjectInformation) As Double
        Dim AG As Double, AS1 As Double, i As Integer
        Dim x, D1 As Double

        x = 0.8 'USD
        AS1 = 0
        For i = 0 To AR.GetUpperBound(0)
            AS1 = AS1 + AR(i)
        Next
        If IsSpiral = True Then
            AG = (Math.PI * DC ^ 2) / 4
            AG = AG - AS1
            x = 0.85
        Else
            'Square
            AG = (Math.PI * DG ^ 2) / 4
            AG = AG - AS1
        End If

        D1 = MyI.ConvAE * MyI.ConvE
        CIRCOL_Pn = (x * Fc * AG + Fy * AS1 + Ks * Fspy * Asp) * D1

    End Function

    ''' <summary>
    ''' The extreme tension bar is held at yield while the face strain Mset rises from 0.0001 to Ec
    ''' in 0.00005 steps, about 59 trials.
    ''' </summary>
    Public Function CIRCOL_Mo(ByRef XR() As Double, ByRef YR() As Double, ByRef AR() As Double, ByRef Dc As Double, ByRef Fy As Double, ByRef Fc As Double, ByVal Es As Double,
                          ByRef Econc As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation)
        'THIS FUNCTION ASSUMES THE ORIENTATION OF THE CIRCULAR COLUMN IS ALWAYS AT Xw AND Yw
        'IN ORDER TO FACILITATE CALCULATING THE MOMENT WITH RESPECT TO THE Xw AXIS 
        'WHEN THE COLUMN IS NOT ORIENTED IN THIS FASHION, AN EXTERNAL ANALYSIS MUST BE MADE
        Dim n As Integer 'REBAR COUNTER AND COUNT OF THE REBAR
        Dim Xmin As Double  'MINIMUM Xw COORDINATE VALUE
        Dim Xmax As Double  'MAXIMUM Xw COORDINATE VALUE
        Dim Esy As Double  'USER DEFINED STRAIN AT FY
        Dim Ec As Double  'CONCRETE STRAIN
        Dim GAMA As Double  'STRAIN GRADIENT
        Dim Ast As Double 'DISTANCE FROM THE COMPRESSION FACE TO THE PIN AXIS
        Dim SR() As Double  'FORCE IN REBAR
        Dim SCR() As Double  'STRAIN IN REBAR
        Dim pinY As Double 'y location of the anchor pin
        Dim alpha As Double 'angle defining half the chord of the circle
        Dim SEG As Double  'AREA OF THE SEGMENT OF CIRCLE
        Dim XM As Double ' DISTANCE TO THE SEGMENT CENTROID FROM THE PIN AXIS
        Dim FCr As Double 'CONCRETE COMPRESSION CRUSHING FORCE
        Dim M As Double 'TOTAL MOMENT OF RESISTANCE
        Dim Mset As Double 'CONCRETE STRAIN OF THE ITERATION
        Dim Mprev As Double 'VALUE OF MOMENT FROM PREVIOUS ITERATION
        Dim SUMc As Double    'COMPRESSIVE FORCE DUE TO SUM OF REBARS
        Dim SUMt As Double    'TENSILE FORCE DUE TO SUM OF REBARS
        Dim RU As Double
        Dim RU2 As Double


        Xmin = XR(0)
        Xmax = XR(0)
        n = XR.GetUpperBound(0)
        For n = 0 To XR.GetUpperBound(0)
            If (XR(n) < Xmin) Then
                Xmin = XR(n)
            End If
            If (XR(n) > Xmax) Then
                Xmax = XR(n)
            End If
        Next n

        Esy = -Fy / Es
        Ec = 0.003
        Mset = 0
        ReDim SR(XR.GetUpperBound(0))
        ReDim SCR(XR.GetUpperBound(0))

        ' RU2 is the modular ratio. Compression bars count at (RU2 − 1) times their force.
        RU2 = Es / Econc

        RU = CONC_B1(Fc, MyU)
        'search for the moment
        For Mset = 0.0001 To Ec Step 0.00005
            ' Gradient from the tension bar at Esy (negative) up to Mset on the face. Ast is the
            ' neutral axis depth from the compression face, and pinY is its x-coordinate.
            GAMA = (Mset - Esy) / (Dc / 2 - Xmin)
            Ast = Mset / GAMA
            pinY = (Dc / 2) - Ast
            'CALCULATE THE FORCE IN THE REBARS
            SUMc = 0
            SUMt = 0
            FCr = 0
            For n = 0 To XR.GetUpperBound(0)
                SCR(n) = Esy + GAMA * (XR(n) - Xmin)
                If SCR(n) <= 0 Then
                    'tension region
                    If Math.Abs(SCR(n)) > Math.Abs(Esy) Then SCR(n) = Esy
                    SR(n) = SCR(n) * Es * AR(n) * MyI.ConvAE * MyI.ConvE
                    SUMt = SUMt + Math.Abs(SR(n))
                Else
                    'compression region
                    If Math.Abs(SCR(n)) > Math.Abs(Esy) Then SCR(n) = Math.Abs(Esy)
                    SR(n) = SCR(n) * Es * AR(n) * (RU2 - 1) * MyI.ConvAE * MyI.ConvE
                    SUMc = SUMc + SR(n)
                End If
            Next
            'FIND THE FORCE IN THE CONCRETE
            'STEP 1: FIND THE ANGLE ALPHA
            alpha = Math.Acos((0.5 * Dc - RU * Ast) / (0.5 * Dc))
            SEG = CIRCOL_Aseg(alpha, Dc)

            XM = CIRCOL_Xave(alpha, Dc)

            'STEP 2: DETERMINE THE RESULTING CRUSHING STRESS
            FCr = 0.85 * Fc * SEG * Mset / Ec * MyI.ConvAE * MyI.ConvE
            'STEP 3: ADD UP ALL THE MOMENTS
            For n = 0 To XR.GetUpperBound(0)
                M = M + SR(n) * (XR(n) - pinY)
            Next
            M = M + ((XM - pinY) * FCr)
            'IF THE COMPRESSION STRENGTH ARE GREATER THAN TOTAL TENSION...STOP
            If (FCr + SUMc >= SUMt) Then
                M = Mprev
                Exit For
            Else  'THE ORIEGINAL TEST CALL FOR THE MAXIMUM MOMENT
                Mprev = M
                M = 0
            End If
        Next Mset
        M = M / MyI.ConvLD
        CIRCOL_Mo = M

    End Function

    Public Function CIRCOL_MultCONV(ByRef S As ConcreteSection, _
            ByVal Paxial As Double, ByVal MyU As Integer, ByVal IsSpiral As Boolean, _
            ByVal Fspy As Double, ByVal Asp As Double, ByRef MCONC() As MOD_Materials.StructuralMaterial, _
            ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef MyI As ProjectInformation) As Double

        Dim iZ As Integer = 0
        Dim Ws As New ConcreteSection(iZ)
        Dim PX As Double 'axial capacity
        Dim iu As ModMain.UnitConversion
        Dim MP As ProjectInformation
        Dim M As Double
        Dim Nmu As Double

        Dim EssREB As Double
        Dim FyREB As Double

        EssREB = MREB(S.RebarMatIndex).E
        FyREB = Fspy

        ' The section is copied to Ws so ModifyUnits leaves the caller's section unchanged.
        S.Copy(Ws)
        Nmu = Paxial
        ' Unit systems 2 and above are converted to UnitConvert(0) and the moment converted back
        ' by 1/iu.M. System 1 is used as is.
        If MyU >= 2 Then
            iu = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
            Ws.ModifyUnits(iu, False)
            EssREB = EssREB * iu.E
            Paxial = Paxial * iu.F
            FyREB = Ws.Fy
        End If

        iZ = 1
        ResetProjectInfo(MP, iZ)
        If Paxial > PX Then
            M = 0
            GoTo End123
        End If


        M = CIRCOL_Mult(Ws, 1, Nmu, IsSpiral, FyREB, Asp, EssREB, MP)

        If MyU >= 2 Then
            M = M * (1 / iu.M)
        End If

END123:
        CIRCOL_MultCONV = M


    End Function

    ''' <summary>
    ''' Extreme-fibre limits: the tension side allows Ft plus the compressive P/A, and the
    ''' compression side allows Fc less P/A. Example: Sxx = 100, A = 50, P = 100, Ft = 2, Fc = 20,
    ''' ConvP = 1 gives 400 and 1800, so 400 governs.
    ''' </summary>
    Public Function PlainConcrete_Mcap(ByRef Sxx As Double, ByRef A As Double, ByRef P As Double, ByRef Ft As Double, ByRef Fc As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, Optional ByVal MyXML As MOD_XmlResults.MyXML_Result = Nothing) As Double
        Dim Mcapten As Double
        Dim Mcapcomp As Double
        Dim ConvM As Double = 1.0
        Dim ConvP As Double = 1.0


        ConvP = MyI.ConvAE * MyI.ConvE
        ConvM = MyI.ConvLD


        ' A of zero or less leaves both capacities at 0, so the result is 0.
        If A > 0 Then
            Mcapten = Sxx * (ConvP * Ft + P / A)
            Mcapcomp = Sxx * (ConvP * Fc - P / A)


            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual("S", "xx", CStr(Math.Round(Sxx, MyI.RoundSX)), MyI.UnitSxx + " elastic section modulus over wall spacing")
                MyXML.Add_SimpleEqual("A", "", CStr(Math.Round(A, MyI.RoundA)), MyI.UnitA + " wall section area")
                MyXML.Add_SimpleEqual("P", "", CStr(Math.Round(P, MyI.RoundF)), MyI.UnitF + " axial load +comp")
                MyXML.Add_SimpleEqual("M", "cap.ten", "Sxx (ft.des + P/A) = " & Math.Round(Mcapten, MyI.RoundM) & MyI.UnitM, " unfactored tension moment cap.")
                MyXML.Add_SimpleEqual("M", "cap.comp", "Sxx (fc.des - P/A) = " & Math.Round(Mcapcomp, MyI.RoundM) & MyI.UnitM, " unfactored compression moment cap")
            End If

            ' Negatives are clipped to 0 only after reporting, so the report shows the raw values.
            Mcapten = Math.Max(Mcapten, 0)
            Mcapcomp = Math.Max(Mcapcomp, 0)
        End If
        PlainConcrete_Mcap = Math.Min(Mcapten, Mcapcomp)

        If MyU >= 1 Then
            PlainConcrete_Mcap = PlainConcrete_Mcap * (1 / ConvM)
        End If

        If MyXML IsNot Nothing Then
            ' The reported minimum is taken before the ConvM division.
            MyXML.Add_TwoParameterMinComma("M", "cap", "M", "cap.ten", "M", "cap.comp", CStr(Math.Round(Math.Min(Mcapten, Mcapcomp), MyI.RoundM)) & MyI.UnitM, " unfactored moment cap")
        End If

    End Function

    ''' <summary>
    ''' Returns the concrete strength needed for M with axial P, multiplied by FS. A tensile fibre
    ''' stress becomes a required strength by dividing by FcTP percent. Example: M·Convforce/Sxx =
    ''' 5, P/A = 2, FcTP = 10 gives fibres −3 and 7, and 3 / 0.1 = 30 governs over 7.
    ''' </summary>
    Public Function PlainConcrete_McapMinFc(ByRef Sxx As Double, ByRef A As Double, ByRef P As Double, ByRef M As Double, ByRef FcTP As Double, ByRef MyU As Integer, ByRef FS As Double, ByRef MyI As ProjectInformation) As Double
        Dim Fc1 As Double
        Dim Fc2 As Double
        Dim Convsec As Double = 1.0
        Dim Convforce As Double = 1.0

        Dim AC As Double = A 'compression area, for plain concrete use section area

        Convforce = MyI.ConvLD
        Convsec = MyI.ConvE / MyI.ConvEA

        If P = 0 And M = 0 Then
            Fc1 = P / AC
            PlainConcrete_McapMinFc = Fc1
        Else
            Fc1 = -Math.Abs(M * Convforce / Sxx) + P / A
            Fc2 = Math.Abs(M * Convforce / Sxx) + P / A

            If Fc1 < 0 Then
                PlainConcrete_McapMinFc = Math.Abs(Fc1 / (FcTP / 100))
            ElseIf Fc1 > 0 Then
                PlainConcrete_McapMinFc = Fc1
            Else
                PlainConcrete_McapMinFc = 0
            End If
            If Fc2 < 0 Then
                PlainConcrete_McapMinFc = Math.Max(Math.Abs(Fc2 / (FcTP / 100)), PlainConcrete_McapMinFc)
            ElseIf Fc2 > 0 Then
                PlainConcrete_McapMinFc = Math.Max(Fc2, PlainConcrete_McapMinFc)
            Else
                PlainConcrete_McapMinFc = Math.Max(PlainConcrete_McapMinFc, 0)
            End If
        End If

        PlainConcrete_McapMinFc = PlainConcrete_McapMinFc / Convsec
        PlainConcrete_McapMinFc = PlainConcrete_McapMinFc * FS


    End Function

    ''' <summary>
    ''' The pipe wall is modelled as a ring of equal bars added after the section's own bars.
    ''' </summary>
    Public Function Pipe_CIRCOL_Mult(ByRef S As Slab, ByVal MyU As Integer, ByRef Tpipe As Double, ByRef OD As Double, ByVal P As Double, ByVal R_Spiral As Boolean,
                                ByVal Fspy As Double, ByVal Asp As Double, ByRef Pu As Double, ByRef MyI As ProjectInformation) As Double
        Dim NRS As Integer 'number of rebars of the section
        Dim n As Integer
        Dim i As Integer, Dc As Double, DG As Double
        Dim AR() As Double
        Dim XR() As Double
        Dim YR() As Double
        Dim Ks As Double
        Dim M As Double 'moment capacity
        Dim PB As Double 'balanced point load
        Dim MB As Double ' balanced ponit moment
        Dim phi As Double
        Dim eC As Double
        Dim Drb As Double 'diamter to rebars
        Dim Pn As Double
        Dim Esoft As Double


        'PIPE
        'Additional Variables
        Dim TP As Double ' Thickness of Pipe
        Dim ALL As Double 'Area of Pipe Section and of Each Rebar
        Dim NRP As Integer 'Number Rebar along Pipe
        Dim ARP() As Double 'Area of Rebar in the Pipe
        Dim XRP() As Double 'X axis
        Dim YRP() As Double 'Y axis
        Dim Rpipe As Double 'Radius to Rebars on the Pipe
        Dim ii As Integer


        NRS = CInt(S.NRtop(0))
        M = 0

        Esoft = 29000


        If MyU >= 2 Then
            ' Unit systems 2 and above scale the modulus by the ratio of unit factors.
            Esoft = 200100 * UnitConvert(1).E / UnitConvert(MyU - 1).E
        End If


        Ks = 0.7  'USD, so strenght not the same as CIRCOL which uses EU codes

        Dc = S.D - 2 * S.Ctop(0)
        DG = Dc / 2
        Drb = Dc + S.RTop(0).D

        If Not (DG < 0) Then
            n = NRS - 1
            If n >= 0 Then
                ReDim AR(n)
                ReDim XR(n)
                ReDim YR(n)
                For i = 0 To n
                    AR(i) = S.RTop(0).Ast
                Next

                'determine X and Y coordinate of rebars
                CONC_COL_DetRebarXY(XR, YR, NRS, DG)
            End If

            ' 
            'PIPE DEGINING
            '
            'DETERMINE CLEAR SPACING ALONG PERIMETER OF PIPE
            TP = Tpipe
            ' The bar count is ring area over thickness, rounded to an integer, and each bar takes
            ' area / (count + 1). Example: OD = 10, TP = 0.5 gives area 14.92, count 30 and bar
            ' area 0.481.
            ALL = Math.PI / 4 * (OD ^ 2 - ((OD - 2 * TP) ^ 2)) ' Pipe Section Area
            NRP = ALL / TP
            ALL = ALL / (NRP + 1) 'Area of Single Rebar
            NRP = NRP - 1
            ReDim ARP(NRP)
            ReDim XRP(NRP)
            ReDim YRP(NRP)
            For i = 0 To NRP
                ARP(i) = ALL
            Next

            'DETERMINE X AND Y COORDINATE OF REBARS
            Rpipe = (OD - TP) / 2

            CONC_COL_DetRebarXY(XRP, YRP, NRP + 1, Rpipe)
            ' Preserve keeps the section bars at indices 0 to n, with the pipe bars after them.
            ReDim Preserve AR(n + NRP + 1), YR(n + NRP + 1), XR(n + NRP + 1)  'extend rebar vector
            For i = n + 1 To n + NRP + 1
                ii = i - n - 1
                XR(i) = XRP(ii)
                YR(i) = YRP(ii)
                AR(i) = ARP(ii)
            Next i

            n = n + NRP + 1
            ' From here on, the balance point uses the pipe inner diameter.
            Dc = OD - 2 * TP

            If R_Spiral = True Then
                Ks = 0.75
            End If
            Pn = Ks * CIRCOL_Pn(AR, S.D, Drb, 1.5, R_Spiral, S.Fy, S.Fc, Fspy, Asp, MyI)

            If P > Pn Then  'no need to do, already at the moment cap
                M = 0
            Else

                'find the balance point
                eC = Esoft / S.E
                CIRCOL_FindEB(XR, YR, AR, Dc, S.Fy, S.Fc, Esoft, eC, PB, MB)
                'find moment capacity
                If P = 0 Then
                    M = CIRCOL_Mo(XR, YR, AR, Drb, S.Fy, S.Fc, Esoft, S.E, MyU, MyI)
                End If

            End If
        End If


        phi = 0.9 'USD

        ' Pu returns Ks times Pn, or 0 when DG is negative.
        Pu = Pn
        Pipe_CIRCOL_Mult = M * phi


    End Function

    'THIS LARGE USE OF FUNCTION OVERLOADING IS NEEDED TO HANDLE THE VARIATIONS IN VARIABLE USE BETWEEN MULTIPLE FACES
    Public Function ShearCap_ExamineMinReinforcement(ByRef W As Wall, ByRef AminShear As Double, ByRef MyI As ProjectInformation, _
                                                     ByRef Wres As WallBeamResults) As Boolean

        Dim MyIsRectB As Boolean
        Dim AshearProvided As Double
        Dim UConv As UnitConversion
        Dim IsGFRP As Boolean
        Dim Amin As Double
        Dim MinSpace As Double

        ' WallUsesRConcrete fills MyIsRectB and AshearProvided through ByRef. Its result gates the
        ' GFRP minimum.
        IsGFRP = WallUsesRConcrete(W, MyIsRectB, AshearProvided, MyI)

        If IsGFRP And W.UseGFRP Then
            ' For GFRP walls, the caller's AminShear is overwritten with the GFRP minimum per
            ' spacing Sv.
            AminShear = GFRP_DesignCode.MinShearReinfArea(W.Diaphragm(0), Project3D.GFRP_Materials(W.GFRPmatIndex), MyI) / (W.Diaphragm(0).Sv * MyI.ConvDX)
        End If

        Amin = AminShear
        ' The clear spacing of 10 is in unit system 2 and is converted along with Amin (area per
        ' length).
        MinSpace = 10
        If MyI.UnitSystem <> 2 Then
            UConv = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1))
            MinSpace = MinSpace * UConv.D
            Amin = Amin * UConv.A / UConv.L
        End If

        'ADJUST MIN AREA OF SHEAR REINFORCEMENT FOR SLABS
        If W.WallType = WallTypes.Slab Then
            ' A slab treated as a slab needs no minimum, so any non-negative provided area passes.
            If W.Diaphragm(0).TreatAsSlab = True Then Amin = 0
        Else
            ' Minimum vertical spacing is the clear spacing plus the bar diameter.
            Wres.Shear_MinSpaceV = MinSpace + W.Diaphragm(0).Rv.D  'USD guess
        End If

        Wres.Shear_MinShearAreaCode = Amin
        Wres.Shear_ShearAreaProvided = AshearProvided

        If AshearProvided >= Amin Then
            Wres.Shear_MeetsMinArea = True
        Else
            Wres.Shear_MeetsMinArea = False
        End If
        Wres.Shear_ReinforcementIsChecked = True

        ShearCap_ExamineMinReinforcement = Wres.Shear_MeetsMinArea

    End Function

    Public Function ShearCap_ExamineMinReinforcement(ByRef W As Wall, ByRef AminShear As Double, ByRef MyI As ProjectInformation,
                                                     ByRef iSLB As Integer,
                                                     ByRef AshearProvided As Double, ByRef MinShearAreaCode As Double,
                                                     ByRef Wres As WallResults)

        Dim MyIsRectB As Boolean
        Dim AshearProv As Double
        Dim UConv As UnitConversion
        Dim Amin As Double

        ' Same check for diaphragm iSLB. Results go both into Wres.RES and into the ByRef outputs.
        WallUsesRConcrete(W, MyIsRectB, AshearProv, MyI, iSLB)

        Amin = AminShear
        If MyI.UnitSystem <> 2 Then
            UConv = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1))
            Amin = Amin * UConv.A / UConv.L
        End If

        If W.WallType = WallTypes.Slab Then
            If W.Diaphragm(iSLB).TreatAsSlab = True Then Amin = 0
        End If

        Wres.RES.Shear_MinShearAreaCode = Amin
        Wres.RES.Shear_ShearAreaProvided = AshearProv


        MinShearAreaCode = Amin
        AshearProvided = AshearProv

        If AshearProv >= Amin Then
            Wres.RES.Shear_MeetsMinArea = True
        Else
            Wres.RES.Shear_MeetsMinArea = False
        End If
        Wres.RES.Shear_ReinforcementIsChecked = True
        ShearCap_ExamineMinReinforcement = Wres.RES.Shear_MeetsMinArea


    End Function


    Public Function ShearCap_ExamineMinReinforcement(ByRef W As WallElement, ByRef AminShear As Double, ByRef MyI As ProjectInformation, ByRef WSEC As Wall, ByRef MyN As Integer) As Boolean

        Dim MyIsRectB As Boolean
        Dim AshearProvided As Double
        Dim UConv As UnitConversion
        Dim Amin As Double

        WallUsesRConcrete(WSEC, MyIsRectB, AshearProvided, MyI)

        Amin = AminShear
        If MyI.UnitSystem <> 2 Then
            UConv = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1))
            Amin = Amin * UConv.A / UConv.L
        End If

        If WSEC.WallType = WallTypes.Slab Then
            If WSEC.Diaphragm(0).TreatAsSlab = True Then Amin = 0
        End If

        W.Shear_MinShearAreaCode(MyN) = Amin
        W.Shear_ShearAreaProvided(MyN) = AshearProvided

        If AshearProvided >= Amin Then
            ' Stored as -1/0 so it converts back to True/False on return.
            W.Shear_MeetsMinArea(MyN) = -1
        Else
            W.Shear_MeetsMinArea(MyN) = 0
        End If
        W.Shear_ReinforcementIsChecked(MyN) = True

        ShearCap_ExamineMinReinforcement = W.Shear_MeetsMinArea(MyN)

    End Function

    Public Function ShearCapSlab_ExamineMinReinforcement(ByRef W As ConcreteSection, ByRef AminShear As Double, ByRef MyI As ProjectInformation, ByRef IsRectB As Boolean, ByRef TreatAsSlabB As Boolean, ByRef MyShear_MinShearAreaCode As Double, ByRef MyShear_ShearAreaProvided As Double) As Boolean
        Dim UConv As UnitConversion
        Dim MyIsGood As Boolean
        Dim Amin As Double

        Dim AshearProvided As Double

        Amin = AminShear
        ' With Rv.Ast = 0, the provided area stays 0.
        If W.Rv.Ast <> 0 Then
            If IsRectB = False Then
                Try
                    ' Non-rectangular sections count two legs per spacing, and rectangular ones
                    ' count Bf / Sh legs across the width.
                    AshearProvided = (2 * W.Rv.Ast) / (W.Sv * MyI.ConvDX)
                Catch ex As Exception
                    AshearProvided = 0
                End Try
            Else
                Try
                    AshearProvided = (W.Bf / W.Sh * W.Rv.Ast) / (W.Sv * MyI.ConvDX)
                Catch ex As Exception
                    AshearProvided = 0
                End Try
            End If
        End If


        ' Only the code minimum is converted, and the provided area is compared as computed.
        If MyI.UnitSystem <> 2 Then
            UConv = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1))
            Amin = Amin * UConv.A / UConv.L
        End If

        ' TreatAsSlabB waives the minimum only for rectangular sections.
        If IsRectB = True Then
            If TreatAsSlabB = True Then Amin = 0
        End If


        MyShear_MinShearAreaCode = Amin
        MyShear_ShearAreaProvided = AshearProvided

        If AshearProvided >= Amin Then
            MyIsGood = True
        Else
            MyIsGood = False
        End If

        ShearCapSlab_ExamineMinReinforcement = MyIsGood

    End Function

End Module
