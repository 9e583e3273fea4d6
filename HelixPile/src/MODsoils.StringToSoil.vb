' Reads one soil record out of a delimited text block into a Soil structure, and provides Rankine
' and Coulomb earth-pressure coefficients. StringToSoil moves a character cursor through the text.
' Fields on a line are split by the DIVS separator and lines end with CR-LF. After each read the
' cursor skips the value plus one or two separator characters. Which fields are present depends on
' the file version MyVER: fields newer than that version get defaults, and
' Statistical_SetStandardSoilParam fills the statistical settings for records too old to carry
' them. The returned cursor lets the caller parse the next record from the same text.
Imports System.Math
Imports HelixPile.MODsoils


Partial Module MODsoils
    ''' <summary>
    ''' Trasforma la stringa in input in una struttura "soil" (una riga della tabella "db_terreni.dat"). Restituisce il punto a cui si ferma la lettura delle stringhe (è così possibile continuare a costruire una stringa dopo quella giù processata...)
    ''' </summary>
    Public Function StringToSoil(ByRef e As String, ByVal nST As Integer, ByRef S As Soil, ByRef DIVS As String, ByRef MyVER As Double) As Integer
        ' IMAX, the last index of e, bounds every read, and istring is the cursor that starts at
        ' nST and is returned at the end. After each read the cursor advances by the value's text
        ' length plus 2 for a CR-LF terminated field, or plus 1 for a DIVS-terminated one. DIVS is
        ' therefore treated as a single character, and the terminator passed to each GetTextToChar
        ' call must match the one that actually follows that field.
        Dim IMAX As Integer = e.Length - 1
        Dim istring As Integer = nST
        Dim eset As String
        S.Name = GetTextToChar(e, istring, IMAX, vbCrLf, True)
        Dim temp As String = S.Name.ToString
        istring += temp.Length + 2

        ' Records from version 8.136 on carry a description line after the name; older records get
        ' a single space.
        If MyVER >= 8.136 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Description = temp
            istring += temp.Length + 2
        Else
            S.Description = " "
        End If

        ' The colour is stored as one integer ARGB value on its own line; CInt raises an exception
        ' if that text is not numeric.
        eset = GetTextToChar(e, istring, IMAX, vbCrLf, True)
        S.Color = Color.FromArgb(CInt(eset))
        temp = eset.ToString
        istring += temp.Length + 2
        S.UseInVariation = GetTextToChar(e, istring, IMAX, vbCrLf, True)
        temp = S.UseInVariation.ToString
        istring += temp.Length + 2
        ' These three flags, and the CR-LF terminated value after them, are read only to move the
        ' cursor past them; the locals are never stored in S.
        Dim Drained As Boolean = GetTextToChar(e, istring, IMAX, DIVS, True)
        temp = Drained.ToString
        istring += temp.Length + 1
        Dim Undrained As Boolean = GetTextToChar(e, istring, IMAX, DIVS, True)
        temp = Undrained.ToString
        istring += temp.Length + 1
        Dim IsSaturated As Boolean
        IsSaturated = GetTextToChar(e, istring, IMAX, DIVS, True)
        temp = IsSaturated.ToString
        istring += temp.Length + 1 ' <-- qui, come ROCKLAB, IsSaturated esiste ancora... non è una svista!!!

        ' The CBool round trip turns the field into "True" or "False", and the cursor advances by
        ' the length of that word.
        temp = CBool(GetTextToChar(e, istring, IMAX, vbCrLf, True)).ToString
        istring += temp.Length + 2

        ' For records of version 6.01 or later, the IsDrained and IsUndrained values set here are
        ' overwritten by the second pair read in the 6.01 block.
        S.IsDrained = GetTextToChar(e, istring, IMAX, DIVS, True)
        temp = S.IsDrained.ToString
        istring += temp.Length + 1
        S.IsUndrained = GetTextToChar(e, istring, IMAX, DIVS, True)
        temp = S.IsUndrained.ToString
        istring += temp.Length + 1


        ' From here numeric fields go through CDbl, and the cursor advances by the length of the
        ' number's ToString form. The stored text must match that form for the next field to start
        ' at the right place.
        S.Model = CInt(GetTextToChar(e, istring, IMAX, vbCrLf, True))
        temp = S.Model.ToString
        istring += temp.Length + 2
        S.c = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.c.ToString
        istring += temp.Length + 1
        S.FR = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.FR.ToString
        istring += temp.Length + 1
        S.gd = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.gd.ToString
        istring += temp.Length + 1
        S.gt = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.gt.ToString
        istring += temp.Length + 1
        S.Kx = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.Kx.ToString
        istring += temp.Length + 1
        S.Kz = CDbl(GetTextToChar(e, istring, IMAX, vbCrLf, True))
        temp = S.Kz.ToString
        istring += temp.Length + 2
        S.Cc = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.Cc.ToString
        istring += temp.Length + 1
        S.Ch = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.Ch.ToString
        istring += temp.Length + 1
        S.Cr = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.Cr.ToString
        istring += temp.Length + 1
        S.Cv = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.Cv.ToString
        istring += temp.Length + 1
        S.e0 = CDbl(GetTextToChar(e, istring, IMAX, vbCrLf, True))
        temp = S.e0.ToString
        istring += temp.Length + 2
        S.E = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.E.ToString
        istring += temp.Length + 1
        S.Eoed = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.Eoed.ToString
        istring += temp.Length + 1
        S.rEur = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        ' A value above 100 is taken as an absolute unloading modulus and turned into a ratio to
        ' E. For example, E = 20000 and rEur = 60000 give 3. The cursor advances by the length
        ' of the value as read, before the conversion.
        temp = S.rEur.ToString
        If S.rEur > 100 Then S.rEur /= S.E
        istring += temp.Length + 1
        S.m = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.m.ToString
        istring += temp.Length + 1
        S.v = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.v.ToString
        istring += temp.Length + 1
        S.vur = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.vur.ToString
        istring += temp.Length + 1
        S.yAngle = CDbl(GetTextToChar(e, istring, IMAX, vbCrLf, True))
        temp = S.yAngle.ToString
        istring += temp.Length + 2
        S.e50 = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.e50.ToString
        istring += temp.Length + 1
        S.f = CDbl(GetTextToChar(e, istring, IMAX, DIVS, True))
        temp = S.f.ToString
        istring += temp.Length + 1
        S.kReese = CDbl(GetTextToChar(e, istring, IMAX, vbCrLf, True))
        temp = S.kReese.ToString
        istring += temp.Length + 2

        ' Version 6.01 adds four lines: the drained flags with the spring type, the two spring
        ' coefficients, five earth-pressure coefficients, and a line ending with Pa and Pref.
        If MyVER >= 6.01 Then
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.IsUndrained = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.IsDrained = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.SpringType = CInt(temp)
            istring += temp.Length + 2
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.Coefh = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Coefv = CDbl(temp)
            istring += temp.Length + 2
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.KaCV = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.KaP = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.KoNC = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.KpCV = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.KpP = CDbl(temp)
            istring += temp.Length + 2
            ' This field is read and discarded; only the cursor moves.
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.Kwu = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.Pa = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Pref = CDbl(temp)
            istring += temp.Length + 2
        End If

        ' Before 6.1 there is no undrained strength field, so S.SoilType decides Su. This function
        ' never assigns SoilType, so it is whatever the caller's S already held. For type 1 the
        ' cohesion is moved into Su and c is zeroed, e.g. c = 50 gives Su = 50 and c = 0; other
        ' types get Su = 0.
        If MyVER >= 6.1 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Su = CDbl(temp)
            istring += temp.Length + 2
        Else
            If S.SoilType = 1 Then
                S.Su = S.c
                S.c = 0.0
            Else
                S.Su = 0.0
            End If
        End If

        ' The qC, qS and qNK values read here never survive. Records of 8.092 or later re-read
        ' them in that block, and older records have them overwritten with defaults there.
        If MyVER >= 6.13 Then
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.nSPT = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.qC = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.qS = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.qNK = CDbl(temp)
            istring += temp.Length + 2
        End If

        If MyVER >= 7.05 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.MinSh = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.MinSh = 0.0
        End If

        ' Version 7.07 adds the statistical settings: the percentage flag, a line of seven
        ' standard deviations and a line of seven variation flags. Older records take defaults
        ' instead. The LIMmD and LIMmU limits are never read from the text, so for newer records
        ' they keep whatever S already held.
        If MyVER >= 7.07 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Use_Percentages = CBool(temp)
            istring += temp.Length + 2
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.STD_c = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.STD_E = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.STD_Fr = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.STD_K = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.STD_mE = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.STD_Rur = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.STD_Su = CDbl(temp)
            istring += temp.Length + 2
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.VAR_C = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.VAR_E = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.VAR_FR = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.VAR_K = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.VAR_mE = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.VAR_Rur = CBool(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.VAR_Su = CBool(temp)
            istring += temp.Length + 2
        Else
            Call Statistical_SetStandardSoilParam(S)
        End If

        ' MinK has no fallback for older versions and keeps the value already in S.
        If MyVER >= 7.09 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.MinK = CDbl(temp)
            istring += temp.Length + 2
        End If


        ' Without a stored undrained modulus, Eu falls back to the drained modulus E.
        If MyVER >= 8.061 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Eu = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.Eu = S.E
        End If


        ' Older records get a fixed bond value of 20.
        If MyVER >= 8.082 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Bond = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.Bond = 20
        End If

        'Paratia contro cavità
        If MyVER >= 8.089 Then
            ' The flag read here is overwritten just below, so UseParatieResistance always ends
            ' False. The read is still needed to move the cursor past the field.
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.UseParatieResistance = CBool(temp)
            istring += temp.Length + 2
        Else
            S.UseParatieResistance = False
        End If
        S.UseParatieResistance = False

        ' Version 8.092 adds one line of thirteen DIVS-separated values. Older records get -1
        ' where a value is unknown, OCR 1, qNK 15, peak friction equal to FR, and constant-volume
        ' friction equal to FR minus yAngle, e.g. FR = 32 and yAngle = 2 give FRcv = 30.
        If MyVER >= 8.092 Then
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.nHammer = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.qC = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.qS = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.qNK = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.OCR = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.DR = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.D50 = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.FRcv = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.FRpeak = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.N60 = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.SVeff = CDbl(temp)
            istring += temp.Length + 1
            temp = GetTextToChar(e, istring, IMAX, DIVS, True)
            S.SVtot = CDbl(temp)
            istring += temp.Length + 1

            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.PIindex = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.DR = -1
            S.D50 = -1
            S.FRcv = S.FR - S.yAngle
            S.FRpeak = S.FR
            S.N60 = -1
            S.SVeff = -1  'this value is not used anywhere. cannot be read by the soil parameters needs.
            S.SVtot = -1
            S.PIindex = -1
            S.OCR = 1
            S.qNK = 15
            S.qC = -1
            S.qS = -1
        End If

        ' PL defaults to -1 for records older than 8.095.
        If MyVER >= 8.095 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.PL = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.PL = -1
        End If

        ' Records older than 8.153 get nOCR = 0.5.
        If MyVER >= 8.153 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.nOCR = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.nOCR = 0.5 'this value is set by the striling values, as OCR for exameple. But should be changed by the user if the qNK has checkn in the literature or by user tests. In the first case... cancel the stirling "rule"
        End If


        ' Older records take the nail coefficient from f, the value read on the same line as e50
        ' and kReese.
        If MyVER >= 8.158 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.Ks_Nails = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.Ks_Nails = S.f
        End If


        ' Records older than 8.169 get SimpleClayType 0.
        If MyVER >= 8.169 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.SimpleClayType = CInt(temp)
            istring += temp.Length + 2
        Else
            S.SimpleClayType = 0
        End If

        ' Older records derive the nail bond from Bond, e.g. the default 20 gives Round(20 / 1.5,
        ' 2) = 13.33.
        If MyVER >= 8.18 Then
            temp = GetTextToChar(e, istring, IMAX, vbCrLf, True)
            S.BondNails = CDbl(temp)
            istring += temp.Length + 2
        Else
            S.BondNails = Round(S.Bond / 1.5, 2)
        End If

        ' The nine 9.02 fields are read with GetTextToCharNew, and no explicit advance follows
        ' these reads. Any movement of istring must therefore come from that call itself; the last
        ' value ends at CR-LF.
        If MyVER >= 9.02 Then
            S.D10 = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.D30 = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.D60 = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.Cu = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.Ccc = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.eVoid = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.gSolids = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.LLlimit = CDbl(GetTextToCharNew(e, istring, DIVS))
            S.PLlimit = CDbl(GetTextToCharNew(e, istring, vbCrLf))
        End If

        ' The returned position lies just past this record's last field, which is where a
        ' following record begins when records are concatenated.
        StringToSoil = istring

    End Function

    ''' <summary>
    ''' Set all the soil parameter for the statistical analysysis =>  
    ''' </summary>
    Public Sub Statistical_SetStandardSoilParam(ByRef S As Soil)
        ' Use_Percentages is True, so the deviations are percentages: 5 for c, Fr, Su, Rur and mE,
        ' and 10 for E and K. Every lower limit is -5, every upper limit +5, and every parameter
        ' is flagged to vary.
        S.Use_Percentages = True
        S.STD_Fr = 5.0
        S.STD_c = 5.0
        S.STD_Su = 5.0
        S.STD_E = 10.0
        S.STD_K = 10.0
        S.STD_Rur = 5.0
        S.STD_mE = 5.0
        S.LIMmD_c = -5.0
        S.LIMmD_E = -5.0
        S.LIMmD_Fr = -5.0
        S.LIMmD_K = -5.0
        S.LIMmD_mE = -5.0
        S.LIMmD_Rur = -5.0
        S.LIMmD_Su = -5.0
        S.LIMmU_c = 5.0
        S.LIMmU_E = 5.0
        S.LIMmU_Fr = 5.0
        S.LIMmU_K = 5.0
        S.LIMmU_mE = 5.0
        S.LIMmU_Rur = 5.0
        S.LIMmU_Su = 5.0
        S.VAR_C = True
        S.VAR_E = True
        S.VAR_FR = True
        S.VAR_K = True
        S.VAR_mE = True
        S.VAR_Rur = True
        S.VAR_Su = True
    End Sub
    ''' <summary>
    ''' Active Rankine coefficient (1 - sin φ)/(1 + sin φ) from an angle in degrees, e.g. 30° gives
    ''' 0.5/1.5 = 0.333. The ByRef argument is copied into FrR first, so the caller's value is not
    ''' changed.
    ''' </summary>
    Public Function Rankine_Ka(ByRef Fr As Double) As Double
        Dim FrR As Double = Fr * Math.PI / 180

        Try
            Return (1.0 - Sin(FrR)) / (1 + Sin(FrR))
        Catch ex As Exception
            Return 0.0
        End Try

    End Function
    ''' <summary>
    ''' Same formula as above; passing IsRad = True skips the degree-to-radian conversion.
    ''' </summary>
    Public Function Rankine_Ka(ByRef Fr As Double, ByRef IsRad As Boolean) As Double
        Dim FrR As Double = Fr
        If IsRad = False Then FrR *= Math.PI / 180

        Try
            Return (1.0 - Sin(FrR)) / (1 + Sin(FrR))
        Catch ex As Exception
            Return 0.0
        End Try

    End Function
    ''' <summary>
    ''' Passive Rankine coefficient, the reciprocal of the active one, e.g. 30° gives 1.5/0.5 = 3.
    ''' </summary>
    Public Function Rankine_Kp(ByRef Fr As Double) As Double
        Dim FrR As Double = Fr * Math.PI / 180
        Try
            Return (1.0 + Sin(FrR)) / (1 - Sin(FrR))
        Catch ex As Exception
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Same passive formula; passing IsRad = True skips the degree-to-radian conversion.
    ''' </summary>
    Public Function Rankine_Kp(ByRef Fr As Double, ByRef IsRad As Boolean) As Double
        Dim FrR As Double = Fr
        If IsRad = False Then FrR *= Math.PI / 180
        Try
            Return (1.0 + Sin(FrR)) / (1 - Sin(FrR))
        Catch ex As Exception
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Coulomb active coefficient for wall inclination Bwall, backfill slope aSUR and wall friction
    ''' DFR. For a vertical wall (Bwall = 90°) with DFR = 0 and aSUR = 0 it reduces to the Rankine
    ''' value, e.g. 0.333 for FR = 30°. All arguments are ByVal, so the conversion and clamping
    ''' below stay local.
    ''' </summary>
    Public Function Coulomb_Ka(ByVal FR As Double, ByVal Bwall As Double, ByVal aSUR As Double, ByVal DFR As Double, ByVal IsRad As Boolean, ByVal ToHorizontalB As Boolean) As Double


        'trasforma in radianti se richiesto
        If IsRad = False Then
            FR *= PI / 180.0
            DFR *= PI / 180.0
            Bwall *= PI / 180.0
            aSUR *= PI / 180.0
        End If

        'limiti e calcolo
        If aSUR < 0.0 Then
            aSUR = Math.Max(aSUR, -FR)
        Else
            aSUR = Math.Min(aSUR, FR)
        End If
        ' Clamping aSUR into [-FR, FR] keeps FR - aSUR between 0 and 2·FR, so Sin(FR - aSUR) under
        ' the square root is not negative for friction angles up to 90°. DFR is capped at FR.
        DFR = Math.Min(DFR, FR)

        Dim KaC As Double = (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1.0 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR)))) ^ 2)

        ' ToHorizontalB scales the coefficient by Sin(Bwall - DFR), which for a vertical wall
        ' equals cos DFR, the horizontal share of the thrust, e.g. DFR = 20° gives a factor of
        ' 0.94.
        If ToHorizontalB = True Then
            Return KaC * Sin(Bwall - DFR)
        Else
            Return KaC
        End If

    End Function

End Module
