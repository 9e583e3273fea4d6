' Corrects Clough-method wall deflection estimates for each construction stage and summarises
' basal stability and the corrected movements in a table. CLOUGH_MOD_ALLstages drives the flow:
' for each eligible stage it runs Calculate_CloughDX and then CLOUGH_MOD_Factors.
' CLOUGH_MOD_Factors builds the geometry, computes five multiplicative factors through CLOUGH_Apl,
' Clough_Ab, Clough_Am, Clough_As and Clough_Acs, and scales DX_Clough and DX_CloughP in place.
' DrawBasalFSsummary then reads the Stage fields these calls set (the FS, DX and EI values) to
' build its report, so it has to run after the stage loop.
Option Strict Off
Option Explicit On

Partial Module MOD_BasalFS

    ''' <summary>
    ''' Finds the stage with the smallest basal FS, the stage with the largest corrected Clough
    ''' deflection and the stage with the largest deflection ratio, then draws them as a 7-row,
    ''' 3-column table. Any row whose stage was never found shows "N/C". Stage numbers are
    ''' zero-based list indices. Any drawing exception is swallowed, so a failed table draws nothing
    ''' and raises no error.
    ''' </summary>
    Sub DrawBasalFSsummary(ByRef g As System.Drawing.Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef ST As List(Of Stage), _
                           ByRef MyI As ProjectInformation, tempTittlADD As String,
                                                MyFontTitle As System.Drawing.Font,
                                                  MyFontCells As System.Drawing.Font)
        Dim i As Integer
        ' The starting value of 1e10 means a stage only counts if its FS is below that.
        ' Comparisons are strict, so on ties the earliest stage is kept.
        Dim FSmin As Double = 10 ^ 10
        Dim ISminPstage As Integer = -1
        ' Because DXmax starts at 0, a stage is picked only if its DX_Clough is positive. With no
        ' positive values, ISmaxPstage stays -1 and rows 1 to 3 stay "N/C".
        Dim DXmax As Double = 0
        Dim ISmaxPstage As Integer = -1
        ' Starts at -1, so a stage with a ratio of exactly 0 can still be picked.
        Dim H1max As Double = -1
        Dim ISminH1max As Integer = -1
        Dim EI_DXmax As Double = -1
        Dim FS_DXmax As Double = -1
        Dim EI_DXH1max As Double = -1
        Dim FS_DXH1max As Double = -1

        For i = 0 To ST.Count - 1
            If (ST(i).FS_BasalIsCalculated) Then
                If (ST(i).FS_BasalStability < FSmin) Then
                    ISminPstage = i
                    FSmin = ST(i).FS_BasalStability
                End If
            End If
            If (ST(i).Clough_IsCalculated) Then
                '----MOD
                If (ST(i).DX_Clough > DXmax) Then
                    ISmaxPstage = i
                    DXmax = ST(i).DX_Clough
                    ' Stiffness and FS are taken from the same stage as the maximum, so each row
                    ' group describes a single stage.
                    EI_DXmax = ST(i).EI_Stiff
                    FS_DXmax = ST(i).FS_Clouph
                End If
                If (ST(i).DX_CloughP > H1max) Then
                    ISminH1max = i
                    H1max = ST(i).DX_CloughP
                    EI_DXH1max = ST(i).EI_Stiff
                    FS_DXH1max = ST(i).FS_Clouph
                End If
            End If
        Next i

        Dim TBL(6, 2) As String

        TBL(0, 0) = "1. FSmin"
        TBL(1, 0) = "2. DxMax (" + MyI.UnitD + ")"
        TBL(2, 0) = "2. Stiffness"
        TBL(3, 0) = "2. FSbasal"
        '-----MOD
        TBL(4, 0) = "3. Dx/H (%)"
        TBL(5, 0) = "3. Stiffness"
        TBL(6, 0) = "3. FSbasal"

        TBL(1, 1) = "@ stage "
        TBL(2, 1) = "@ DxMax"
        TBL(3, 1) = "@ DxMax"
        '---MOD
        TBL(4, 1) = "@ stage "
        TBL(5, 1) = "@ Dx/H max"
        TBL(6, 1) = "@ Dx/H max"

        ' Fills column 2 of every row with the "N/C" placeholder. Only the columns of found stages
        ' are overwritten below.
        For i = 0 To TBL.GetUpperBound(0)
            TBL(i, 2) = "N/C"
        Next i
        ' Row 0's label is set after the loop, but the loop only touches column 2, so the order
        ' does not matter.
        TBL(0, 1) = "@ stage "

        If ISminPstage >= 0 Then
            TBL(0, 1) += CStr(ISminPstage)
            TBL(0, 2) = CStr(Math.Round(FSmin, 3))
        End If

        If ISmaxPstage >= 0 Then
            TBL(1, 1) += CStr(ISmaxPstage)
            TBL(1, 2) = CStr(Math.Round(DXmax, 3))
            ' Stiffness is rounded to 1 decimal here but to 3 decimals in row 5.
            TBL(2, 2) = CStr(Math.Round(EI_DXmax, 1))
            TBL(3, 2) = CStr(Math.Round(FS_DXmax, 3))
        End If

        If ISminH1max >= 0 Then
            TBL(4, 1) += CStr(ISminH1max)
            TBL(4, 2) = CStr(Math.Round(H1max, 3))
            TBL(5, 2) = CStr(Math.Round(EI_DXH1max, 3))
            TBL(6, 2) = CStr(Math.Round(FS_DXH1max, 3))
        End If

        Try
            DrawTableGR(g, True, 2, 2, 1, MyXo, MyYo, TBL, True, _
        "Summary of Basal Stability & Predicted Wall Movements According to Clough 1989 Method " + tempTittlADD, 10, 660, MyFontTitle, MyFontCells, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Prestress factor: the summed horizontal prestress P is divided by the summed horizontal
    ''' support reaction R, and A = exp(-(100 P/R)/(60 + 4 SR)). For example, P=200 and R=400 give
    ''' m=50; with SR=10 the divisor is 100, n=0.5 and A is about 0.607. It returns 1 when there are
    ''' no supports or when R is not positive. The caller passes the stage EI_Stiff as SR.
    ''' </summary>
    Function CLOUGH_Apl(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef SP As List(Of Support),
                        ByRef WINDEX As Integer, ByRef SR As Double, ByRef DS As DesignSection,
                        ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double

        Dim APL As Double = 1
        Dim i As Integer
        Dim K As Integer
        Dim PL As Double
        Dim PR As Double

        If SP.Count = 0 Then
            CLOUGH_Apl = 1
            Exit Function
        End If

        Try

            Dim Ncases As Integer = SP.Count - 1
            Dim Nlayers As Integer = SP(0).IsActive.GetUpperBound(0)


            For i = 0 To Ncases
                ' Only supports attached to this wall at either end and active at stage MyN are
                ' counted.
                If SP(i).WallIndex = WINDEX Or SP(i).WallIndexEnd = WINDEX Then
                    If (SP(i).IsActive(MyN)) Then
                        ' Takes the prestress from the first stage up to MyN at which the support
                        ' was prestressed. Exit For stops a later prestress on the same support
                        ' being added again.
                        For K = 0 To MyN
                            If SP(i).IsPrestressed(K) Then
                                ' The angle is in degrees. The cosine keeps only the horizontal
                                ' component.
                                PL += Math.Abs(SP(i).Prestress(K) * Math.Cos(SP(i).Angle * Math.PI / 180))
                                Exit For
                            End If
                        Next K

                        ' Without a right wall the single reaction Fx is used. Otherwise the
                        ' reaction at the end of the support that touches this wall is used: FxST
                        ' when the support starts at this wall, FxEND when it ends there.
                        If DS.UseRightWall = False Then
                            PR += Math.Abs(SP(i).Fx(MyN) * Math.Cos(SP(i).Angle * Math.PI / 180))
                        ElseIf SP(i).WallIndex = WINDEX Then
                            PR += Math.Abs(SP(i).FxST(MyN) * Math.Cos(SP(i).Angle * Math.PI / 180))
                        Else
                            PR += Math.Abs(SP(i).FxEND(MyN) * Math.Cos(SP(i).Angle * Math.PI / 180))
                        End If
                    End If
                End If
            Next i

            If PR > 0 Then
                Dim tempM As Double = 100 * PL / PR
                APL = Math.Exp(-tempM / (60 + 4 * SR))

                If OptRecordXML Then
                    MyXML.Add_SimpleText("Calculate factor for support prestress:")
                    MyXML.Add_SimpleEqual("Total prestress force P", "h.prestress", CStr(Math.Round(PL, DS.ProjectInfo.RoundF)), DS.ProjectInfo.UnitF)
                    MyXML.Add_SimpleEqual("Total horizontal support reactions R", "h.supports", CStr(Math.Round(PR, DS.ProjectInfo.RoundF)), DS.ProjectInfo.UnitF)

                    'Support prestress ratio m
                    MyXML.Add_TwoParameterFraction("Support prestress ratio m", "", "100 P", "h.prestress", "R", "h.supports", CStr(Math.Round(tempM, 2)), "%")

                    'n = m / (60+4SR)
                    MyXML.Add_TwoParameterFraction("n", "", "PL", "", "60 + 4 SR", "", CStr(Math.Round(tempM / (60 + 4 * SR), 3)), "")

                    'Prestress factor A
                    MyXML.Add_TwoParameterMultiply("Prestress factor A", "pl", "", "", "e", "-n", CStr(Math.Round(APL, 3)), " ")
                End If
            End If
        Catch ex As Exception
        End Try
        ' An exception anywhere in the Try is swallowed, and APL keeps whatever value it had
        ' reached, which is 1 if the failure came before the exponent was computed.
        Return APL
    End Function

    ''' <summary>
    ''' Width factor A = 0.75 + H/(4B), applied only when both B and H are positive, otherwise 1.
    ''' For example, H=10 and B=20 give 0.75 + 0.125 = 0.875. A wider excavation moves the factor
    ''' toward 0.75.
    ''' </summary>
    Function Clough_Ab(ByRef B As Double, ByRef H As Double, ByRef OptRecordXML As Boolean,
                       ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

        Dim AB As Double = 1

        If B > 0 And H > 0 Then
            AB = 0.75 + H / (4 * B)

            'RECORD MyXML
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Excavation width B", "width", CStr(Math.Round(B, 3)), MyI.UnitL)
                MyXML.Add_OneParameterMergeTwoParameterFraction("Excavation width factor A", "b", "0.75", "", "+", "H", "exc", "4 B", "width", CStr(Math.Round(AB, 3)), "")
            End If

        End If

        Return AB
    End Function

    ''' <summary>
    ''' Soil modulus factor 6.67·E^(-2/3), where E is first scaled by AM into the MPa value recorded
    ''' below. MyU=1 and MyU&gt;2 change the scale, and every other MyU uses 0.001. For example, a
    ''' scaled E of 8 gives 8^(-2/3)=0.25 and a factor of about 1.67. The caller only calls this
    ''' with a positive average modulus.
    ''' </summary>
    Function Clough_Am(ByRef Eur As Double, ByVal MyU As Integer, ByRef OptRecordXML As Boolean,
                       ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

        Dim AM As Double = 0.001

        If MyU = 1 Then AM = 1 / 21
        If MyU > 2 Then
            AM = UnitConvert(MyU - 1).S
            AM = AM * 0.001
        End If
        Dim AMfactor As Double = 6.67 * (Eur * AM) ^ (-2 / 3)

        'RECORD MyXML
        If OptRecordXML Then
            MyXML.Add_SimpleEqual("Average soil reloading modulus E", "ur", CStr(Math.Round(Eur, MyI.RoundF)), MyI.UnitS)
            MyXML.Add_SimpleEqual("E", "ur.MPa", CStr(Math.Round(Eur * AM, 4)), " MPa")
            MyXML.Add_TwoParameterMultiplyLastParenthesesPower("Soil modulus modification factor A", "m", "6.67", "", "", "", "", "", "E", "ur.MPa", CStr(Math.Round(-2 / 3, 4)), CStr(Math.Round(AMfactor, 3)), " ")
        End If

        Return AMfactor
    End Function

    ''' <summary>
    ''' Strut stiffness factor: 1.3 at Sr=0, falling toward 0.7 as Sr grows. For example, Sr=200
    ''' gives 0.7 + 0.3·(0.819 + 0.368), about 1.056.
    ''' </summary>
    Function Clough_As(ByRef Sr As Double) As Double
        Clough_As = 0.7 + 0.3 * (Math.Exp(-Sr / 1000) + Math.Exp(-Sr / 200))
    End Function

    ''' <summary>
    ''' Supports-removed factor, algebraically d1/(d1 + n1) with n1 = Eur/Pa and d1 = 3000/SR^0.3.
    ''' For positive inputs it lies between 0 and 1. For example, n1=1000 and SR=1000 give d1≈377.8
    ''' and a factor of about 0.274. It returns 1 when SPremoved is False.
    ''' </summary>
    Function Clough_Acs(ByVal Eur As Double, ByVal Pa As Double, ByVal SR As Double, ByVal SPremoved As Boolean, ByRef OptRecordXML As Boolean, _
                        ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
        Dim ACS As Double = 1
        '----- SPremoved
        If SPremoved Then
            ACS = 1 - (Eur / Pa / (3000 / SR ^ 0.3 + Eur / Pa))

            'RECORD MyXML
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Atmospheric pressure P", "a", CStr(Math.Round(Pa, 3)), MyI.UnitS)
                MyXML.Add_SimpleEqual("Reloading soil modulus E", "ur", CStr(Math.Round(Eur, 3)), MyI.UnitS)
                MyXML.Add_TwoParameterFraction("n1", "", "E", "ur", "P", "a", CStr(Math.Round(Eur / Pa, 3)), "")
                MyXML.Add_TwoParameterFractionExtended("d", "1", "3000", "", "", "SR", "", "0.3", CStr(Math.Round(3000 / SR ^ 0.3, 3)), "")
                MyXML.Add_OneParameterMergeTwoParameterFraction("Supports removed factor A", "cs", "1", "", "-", "n1", "", "d1 + n1", "", CStr(Math.Round(ACS, 3)), "")
            End If

        End If
        Return ACS
    End Function

    Sub CLOUGH_MOD_Factors(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef SP As List(Of Support), _
                           ByVal MyB As Boring, _
                       ByVal Windex As Integer, ByVal MyU As Integer, ByRef MySoils As List(Of Soil), _
                       ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, _
                       ByRef UseCustomLineMode As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, _
                       ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)

        'CORRECTION FACTORS APPLY ON DXmax according to Boone & Westland 2005

        ' Eur : reloading soil modulus (E)ur
        ' Pa : Atmopheric pressure
        ' SR : equivalent strut stiffness

        Dim SR As Double
        Dim B As Double
        Dim H As Double
        Dim APL As Double
        Dim AB As Double
        Dim AM As Double
        Dim [AS] As Double
        Dim ACS As Double

        Dim i As Integer
        Dim NS As Integer
        Dim Hc As Integer

        Dim tempEi As Double
        Dim tempIH As Integer
        Dim sum1 As Double

        Dim chL
        Dim PA As Double
        Dim MyHep As Double
        Dim U_DX As Double

        'Find the xo location of the calculated wall
        Dim X0 As Double = MyW.RES.x
        ' When the left surface ends lower than the right surface starts, the soil column is taken
        ' at the right surface's first point instead of at the wall result x.
        If ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y < ST.SurfaceR(0).Y Then X0 = ST.SurfaceR(0).X

        If UseCustomLineMode Then
            ' Rebuilds the boring at X0 so that the soil lookups below reflect the custom layer
            ' lines.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X0, DS, MyB, MySoils, P3)
        End If

        'Identify lower retained level (Hlower)
        Dim Wtc As Double = ST.WallTopActive
        NS = ST.SurfaceL.GetUpperBound(0)
        Dim Hlower As Double = ST.SurfaceL(NS).Y
        ' Hlower is the lower of the two ground levels next to the wall. It is the bottom limit
        ' for supports and the last entry of SPz.
        Hlower = Math.Min(Hlower, ST.SurfaceR(0).Y)
        'Collect active support levels above Hlower
        NS = SP.Count - 1
        Hc = -1
        Dim SPz() As Double
        Dim j As Integer
        If NS >= 0 Then
            For i = 0 To NS
                If SP(i).IsActive(MyN) Then
                    If (SP(i).WallIndex = Windex Or SP(i).WallIndexEnd = Windex) And SP(i).Z > Hlower Then
                        Hc += 1
                        ' SPz grows by one slot for each qualifying support. Hc is its last index,
                        ' and -1 means no support qualified.
                        ReDim Preserve SPz(Hc)
                        SPz(Hc) = SP(i).Z
                    End If
                End If
            Next i
            'sort vector SPz desc
            If Hc >= 1 Then
                ' Exchange sort in descending order, so consecutive SPz entries are adjacent
                ' levels from the top down.
                For i = 0 To Hc - 1
                    For j = i + 1 To Hc
                        If SPz(j) > SPz(i) Then
                            SwapValues(SPz(j), SPz(i))
                        End If
                    Next j
                Next i
            End If
        End If


        If Hc = -1 Then
            Hc += 1
            ReDim Preserve SPz(Hc)
            ' With no supports, the single upper level is the higher ground surface, capped at the
            ' active wall top.
            SPz(Hc) = Math.Min(Wtc, Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y))
        End If

        ' Always true at this point, because the block above guarantees Hc is at least 0. Hlower
        ' is appended as the bottom level.
        If Hc >= 0 Then
            Hc += 1
            ReDim Preserve SPz(Hc)
            SPz(Hc) = Hlower
        End If

        'Identify largest spacing
        If Hc >= 0 Then
            ' U_DX is the largest vertical gap between consecutive levels. For example, supports
            ' at 8 and 4 with Hlower 0 give SPz = [8, 4, 0] and U_DX = 4. U_DX is passed to the
            ' strut stiffness calculation.
            For i = 0 To Hc - 1
                U_DX = Math.Max(U_DX, SPz(i) - SPz(i + 1))
            Next i
        End If

        'Calculate shear rigidity  (EI)stiff [kN/m]
        tempEi = ST.EI_Stiff

        ' Elevation of the higher ground surface. The modulus averaging below starts from the wall
        ' node at this level.
        Dim ST_BasalSurfY As Double = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)

        'Identify largest retained height (H)exc
        NS = ST.SurfaceL.GetUpperBound(0)
        ' H is the elevation difference between the two ground surfaces, used as the retained
        ' height in the width factor.
        H = Math.Abs(ST.SurfaceL(NS).Y - ST.SurfaceR(0).Y)


        tempIH = ST.SurfaceR.GetUpperBound(0)
        ' By default B runs from the wall's far face to the end of the right surface. When the
        ' left side is lower, B runs from the start of the left surface to the wall.
        B = ST.SurfaceR(tempIH).X - MyWinst.X - MyWinst.W

        If ST.SurfaceL(NS).Y < ST.SurfaceR(0).Y Then B = MyW.RES.x - ST.SurfaceL(0).X


        If DS.UseRightWall = False Then
            ' With no right wall, the one-sided distance is doubled.
            B *= 2
        Else
            ' With a right wall, the side to double depends on the wall index. Wall 0 doubles only
            ' in the left-lower case, and wall 1 doubles only in the right-side case.
            Select Case Windex
                Case 0
                    B = ST.SurfaceR(tempIH).X - MyWinst.X - MyWinst.W
                    If ST.SurfaceL(NS).Y < ST.SurfaceR(0).Y Then B = 2 * (MyW.RES.x - ST.SurfaceL(0).X)
                Case 1
                    B = 2 * (ST.SurfaceR(tempIH).X - MyW.RES.x - MyWinst.W)
                    If ST.SurfaceL(NS).Y < ST.SurfaceR(0).Y Then B = MyW.RES.x - ST.SurfaceL(0).X
            End Select
        End If

        'Calculate correction factors (APL,AB,AM,AS,ACS)
        APL = 1
        AB = 1
        AM = 1
        [AS] = 1
        ACS = 1

        If OptRecordXML Then
            MyXML.Add_SimpleText("Apply corrections to Clouph estimates according to Boone for stage: " + ST.Name)
        End If
        '-----apl
        APL = CLOUGH_Apl(MyN, MyW, SP, Windex, tempEi, DS, OptRecordXML, MyXML)
        ST.SETTL_Apl = APL

        '----- b
        AB = Clough_Ab(B, H, OptRecordXML, MyXML, P3.GeneralInfo)
        ST.SETTL_Ab = AB

        '----- m
        sum1 = 0
        MyHep = ST_BasalSurfY
        ' Index of the wall node at the higher ground surface. Nodes from there to the last index
        ' are summed below.
        Dim HelevL As Integer = MOD_Walls.Find_iAtEL(MyW, MyHep)

        Dim MySoil As Soil
        For i = HelevL To MyW.SpLI.GetUpperBound(0)
            MySoil = SoilAt_XYZ(MyN, X0, MyW.RES.EL(i), ST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
            ' Each node contributes the soil modulus times rEur, giving the reloading modulus at
            ' that depth.
            chL = MySoil.E * MySoil.rEur
            sum1 += chL
        Next i

        ' The sum is divided by the index span only if at least two nodes exist and the sum is
        ' positive. Otherwise AM stays 1 and sum1 keeps the raw sum, which Clough_Acs also
        ' receives.
        If HelevL < MyW.SpLI.GetUpperBound(0) And sum1 > 0 Then
            sum1 = sum1 / (MyW.SpLI.GetUpperBound(0) - HelevL)
            AM = Clough_Am(sum1, MyU, OptRecordXML, MyXML, P3.GeneralInfo)
        End If
        ST.SETTL_Am = AM

        '----- s
        Try
            [AS] = 1
            SR = STORER_EquivalentStrutStiffness(MyN, SP, P3.Struts, ST, DS.ProjectInfo, DS.Staging(Windex).Water, Windex, U_DX, OptRecordXML, MyXML)
            ' Clough_As is used only for a positive equivalent stiffness. An exception leaves AS
            ' at 1.
            If SR > 0 Then [AS] = Clough_As(SR)
        Catch ex As Exception
        End Try
        ST.SETTL_As = [AS]
        '------cs

        PA = 101.325 / 47.9
        If MyU = 2 Then PA = 101.325
        ' For MyU of 2 or more, the pressure is rescaled by the ratio of UnitConvert stress
        ' factors to match the user's stress unit.
        If MyU >= 2 Then PA = PA * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Try
            ACS = 1
            ' Under Option Strict Off a non-zero support count counts as True. The removal factor
            ' applies only when supports exist and the stage flags them as permanent.
            If DS.Supports.Count Then
                If ST.SETTL_SupportsArePermanent Then
                    ACS = Clough_Acs(sum1, PA, tempEi, True, OptRecordXML, MyXML, P3.GeneralInfo)
                End If
            End If
        Catch ex As Exception

        End Try
        ST.SETTL_Acs = ACS

        'CORRECT OPTRECORDXML & MYXML
        Dim MySTR(5) As String
        ' Builds the symbol terms of the product equation before the values change. They are used
        ' only when recording.
        MySTR(0) = MyXML.Return_OneParameter(GREEK_DELTA, "max.Clouph", "")
        MySTR(1) = MyXML.Return_OneParameter("A", "pl", "")
        MySTR(2) = MyXML.Return_OneParameter("A", "b", "")
        MySTR(3) = MyXML.Return_OneParameter("A", "m", "")
        MySTR(4) = MyXML.Return_OneParameter("A", "s1", "")
        MySTR(5) = MyXML.Return_OneParameter("A", "cs", "")

        If OptRecordXML Then
            ' Records the uncorrected deflection before the multiplication below overwrites it.
            MyXML.Add_SimpleEqual(GREEK_DELTA, "max.Clouph", CStr(Math.Round(ST.DX_Clough, P3.GeneralInfo.RoundDX)), P3.GeneralInfo.UnitD)
        End If
        '----MOD
        ST.DX_Clough *= APL * AB * AM * [AS] * ACS
        ST.DX_CloughP *= APL * AB * AM * [AS] * ACS

        'Prepare for MyXML
        If OptRecordXML Then
            MyXML.Add_GenericEquations("Modified estimated " + GREEK_DELTA, "h.max", MySTR, CStr(Math.Round(ST.DX_Clough, P3.GeneralInfo.RoundDX)), P3.GeneralInfo.UnitD)
            MySTR(0) = MyXML.Return_OneParameter(GREEK_DELTA, "max.Clouph.%", "")
            MyXML.Add_GenericEquations("Modified estimated " + GREEK_DELTA, "h.max.%", MySTR, CStr(Math.Round(ST.DX_CloughP, 2)), "% of Hexcavation")
        End If

    End Sub


    ''' <summary>
    ''' Runs the Clough deflection and its corrections for each stage that requests Clough and has
    ''' an active wall. The corrections run only when the stage's Clough_Factors is set.
    ''' </summary>
    Sub CLOUGH_MOD_ALLstages(ByRef MyW As WallResults, ByRef ST As List(Of Stage), ByRef SP As List(Of Support),
                             ByRef MyB As Boring, ByVal Windex As Integer, ByVal MyU As Integer,
                             ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                             ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean,
                             ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean,
                             ByRef Winst As WallInstance, ByRef Wsec As Wall, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                             ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim tempS As String

        'loop code for all stages

        For i = 0 To ST.Count - 1
            ' Stages that fail this test have their basal FS flagged as not calculated, which
            ' keeps them out of the summary's FSmin search.
            If ST(i).Clough_Calculate And ST(i).AnyWallIsActive Then

                '---------CALCULATE WALL DEFLECTIONS (Clough)
                Try
                    If ST(i).Clough_Calculate Then
                        ModMain.Calc_Message = "Wall " + CStr(Windex) + ": Clough System stiffness calculations, stage= " + CStr(i) + vbCrLf
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " + Calc_Message)
                        ' Any exception here is swallowed. The correction step below still runs
                        ' for that stage, and tempECHO is not extended.
                        Calculate_CloughDX(i, MyW, ST(i), DS.Staging(0).S(i), DS.Water(Windex, i), MyB, SP, DS.ProjectInfo, Windex, MySoils, tempUserCode, DS, UseCustomLineMode, tempS, MySpaceS, OptRecordXML, ST(i).MyXML, Winst, Wsec, P3)
                        tempECHO += tempS + vbCrLf
                    End If
                Catch ex As Exception
                End Try

                'Apply correction factors for all calculated cases
                If ST(i).Clough_Factors Then
                    CLOUGH_MOD_Factors(i, MyW, ST(i), SP, MyB, Windex, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, OptRecordXML, ST(i).MyXML, Winst, P3)
                End If
            Else
                ' Marks the stage so that DrawBasalFSsummary ignores its FS_BasalStability.
                ST(i).FS_BasalIsCalculated = False
            End If
        Next i
    End Sub


End Module
