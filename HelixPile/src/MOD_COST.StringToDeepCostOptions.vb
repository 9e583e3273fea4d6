' Reads one block of cost settings from delimited text into a COST value, one field at a time in a
' fixed order. Each step finds the next divider at or after the cursor n, takes the text in
' between, stores it in C and moves n past the divider. A vbCrLf closes each group of fields, and
' MyVER decides which optional fields are read. Because n is passed ByRef, the caller gets back
' the position just after the block and can keep reading E from there.
Option Strict Off
Option Explicit On

Partial Module MOD_COST

#Region "Read Method"

    ''' <summary>
    ''' E and n must point at the first field of the block. DIVS is assumed to be one character
    ''' long, because every field step moves n past it by exactly 1. If a divider or line end is
    ''' missing after n, IndexOf returns -1, the Substring length goes negative and an
    ''' ArgumentOutOfRangeException is thrown. C, n and the fields already filled are then left as
    ''' they were when it stopped.
    ''' </summary>
    Sub String_To_Deep_Cost_Options(ByRef MyVER As Double, ByRef E As String, _
                              ByRef C As COST, ByRef n As Integer, ByRef DIVS As String)
        '‘‘‘―――――――――――――――
        '‘‘‘  READ MCOST VALUES
        '‘‘‘―――――――――――――――
        Dim Divider As Integer = E.IndexOf(DIVS, n)

        ' Example with DIVS "|" and E starting "USA|TX|", with n = 0. The divider is found at 3,
        ' so V = "USA" and n becomes 0 + 3 + 1 = 4, which is the "T" of the next field. An empty
        ' field such as "||" gives V = "" and moves n by 1. Option Strict Off lets V be assigned
        ' to whatever type each field has, with an implicit conversion at run time.
        Dim V As String = E.Substring(n, Divider - n) : C.CountryDes = V : n = n + V.Length + 1
        ' Each field follows the same three-step pattern: find the divider, cut out the text,
        ' advance n. The order of these lines must match the order the text was written in, or
        ' every later field shifts.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.StateDes = V : n = n + V.Length + 1

        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CityCST.City = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CityCST.M_mat = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CityCST.M_Inst = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CityCST.M_Tot = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CityCST.ZIP1 = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CityCST.ZIP2 = V : n = n + V.Length + 1
        ' The last field on a line ends at vbCrLf rather than at DIVS, so n moves by 2 to skip
        ' both characters. The next line's first field then starts at the new n.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.CityCST.Use_Mtot = V : n = n + V.Length + 2

        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CUR.DES = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.CUR.CONV = V : n = n + V.Length + 1
        ' Ends the currency line with the auto-convert flag.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.Currency_AutoConvert = V : n = n + V.Length + 2

        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.Use_Length = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.Exc_L = V : n = n + V.Length + 1
        ' When MyVER is exactly 4.3, Exc_PER closes the line. From 4.4 on, Exc_Lsup follows it on
        ' the same line. For any other value neither branch runs, so no further field is read here
        ' and n stays just after Exc_L's divider.
        If MyVER = 4.3 Then
            Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.Exc_PER = V : n = n + V.Length + 2
        ElseIf MyVER >= 4.4 Then
            ' In this branch Exc_PER is now a middle field, so it ends at DIVS and n moves by 1.
            Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.Exc_PER = V : n = n + V.Length + 1
            Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.Exc_Lsup = V : n = n + V.Length + 2
        End If

        ' Time settings take up one line of three fields.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.TimeType = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.TimePerStage = V : n = n + V.Length + 1
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.TimeTotal = V : n = n + V.Length + 2

        '‘‘‘EXCAVATION
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.Use_Exc_Mult = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.Exc_Mult = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.VOL_EXP = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.Use_Mcompact = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.Use_Sizefactors = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.f = V : n = n + V.Length + 1
        ' The excavation settings span two lines, and m ends the first of them.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.C_EXC.m = V : n = n + V.Length + 2
        ' The second excavation line starts with the contamination settings, followed by three MC
        ' values.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.ContaminationType = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.D1 = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.D2 = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.CP = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.ContaminationM = V : n = n + V.Length + 1

        ' ReDim sizes MC with indices 0 to 2, giving three elements, and drops any earlier
        ' contents. It runs before MC(0) is assigned, so the three assignments that follow always
        ' have slots to fill.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : ReDim C.C_EXC.MC(2) : C.C_EXC.MC(0) = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_EXC.MC(1) = V : n = n + V.Length + 1
        ' MC(2) ends the second excavation line.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.C_EXC.MC(2) = V : n = n + V.Length + 2

        '‘‘‘WATERING
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Include = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Include_Pumps = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Include_wells = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Wells_Nuser = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Wells_ST_D = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Pumps_Nwell = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Pumps_Nuser = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Pumps_User = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Wells_SP = V : n = n + V.Length + 1
        ' Ends the watering line after ten fields.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.C_WTR.Wells_User = V : n = n + V.Length + 2

        ' The next line, whose fields go into C_TB, has ten fields and ends with grout_Over.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.S_Type = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.Use_M_Obstruct = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.M_Obstruct = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.R_Type = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.Use_Header = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.Header = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.UseSizeFactors = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.f = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_TB.m = V : n = n + V.Length + 1
        ' Ends the C_TB line.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.C_TB.grout_Over = V : n = n + V.Length + 2

        ' The C_SLB line has three fields, ending with Conventional.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_SLB.Mties = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_SLB.Mtop = V : n = n + V.Length + 1
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.C_SLB.Conventional = V : n = n + V.Length + 2

        ' The C_WALE line has three fields, the last being W_User.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALE.Include = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALE.Use_Assume_Weight = V : n = n + V.Length + 1
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.C_WALE.W_User = V : n = n + V.Length + 2

        ' The C_WALL line has ten fields. M_Obstruct is read before Use_M_Obstruct here, which is
        ' the reverse of the C_TB line, so the order must not be made uniform.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.SP_Type = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.SHP_Type = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.SW_Over = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.SW_M_R = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.M_Obstruct = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.Use_M_Obstruct = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.f = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.m = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.C_WALL.Use_SizeFactors = V : n = n + V.Length + 1
        ' Ends the C_WALL line.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.C_WALL.DoNotAllowLessThan1 = V : n = n + V.Length + 2

        '‘‘‘TOTALS
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.Include_MOB = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.Include_Over = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.Include_Cont = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.Include_MGlobal = V : n = n + V.Length + 1

        ' The totals line holds four Include flags followed by four values and then Use_total_M,
        ' nine fields in all.
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.P_MOB = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.P_Over = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.P_Cont = V : n = n + V.Length + 1
        Divider = E.IndexOf(DIVS, n) : V = E.Substring(n, Divider - n) : C.M_Global = V : n = n + V.Length + 1
        ' After this step n sits at the start of the next line. For versions before 10.009 that is
        ' where the block ends. For 10.009 and later, the unit system is then read through
        ' GetTextToCharNew, bounded by vbCr.
        Divider = E.IndexOf(vbCrLf, n) : V = E.Substring(n, Divider - n) : C.Use_total_M = V : n = n + V.Length + 2

        'Unit System
        If MyVER >= 10.009 Then C.UnitSystem = GetTextToCharNew(E, n, vbCr)

    End Sub

#End Region

End Module
