' Rebuilds a list of soil code sets from a text snapshot, reading the string e from cursor
' position n and leaving n just past the last character consumed so the caller can continue
' parsing. Each set is a name plus a list of cases, and each case is a long run of numeric and
' boolean factors separated by DIVS, with CrLf closing each group of fields. The file version
' MyVer decides which groups are present: fields written only by newer versions are read when the
' version is high enough, and are otherwise filled with fixed defaults or copied from fields read
' earlier. The fields carry no labels, so the read order here must match the write order field for
' field.
Imports HelixPile.ModMain

Partial Module MOD_SoilCodes
    ''' <summary>
    ''' n is both input and output: it must point at the start of the count line, and each read
    ''' moves it past the value and its delimiter. Only n and the contents of U are changed, even
    ''' though the other parameters are also passed ByRef.
    ''' </summary>
    Public Sub StringToSoilCodes(ByRef e As String, ByRef n As Integer, ByRef U As List(Of General_SoilCode), ByRef DIVS As String, ByRef MyVer As Double)
        ' If a delimiter is missing, IndexOf returns -1 and Substring throws, so malformed text
        ' stops the load partway, with U partly filled and n already advanced.
        Dim k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
        Dim txt As String = e.Substring(n, k1 - n)
        Dim coNum As Integer = CInt(txt)
        ' The +2 skips both characters of vbCrLf; the field reads below skip one character after
        ' each value, so DIVS is expected to be a single character.
        n = n + txt.Length + 2

        ' Clearing first keeps U(i1) pointing at the item just added, because every set is
        ' appended in order.
        U.Clear()
        ' The stored number is used as the last index rather than a size, so a stored 2 reads
        ' three sets (0, 1, 2); the case count below works the same way.
        For i1 = 0 To coNum
            U.Add(New General_SoilCode)

            'имя кейса
            k1 = e.IndexOf(DIVS, n) 'читаем данные  
            ' A name runs up to the next DIVS, so it cannot contain that character.
            txt = e.Substring(n, k1 - n)
            U(i1).Name = txt
            n = n + txt.Length + 1


            k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
            txt = e.Substring(n, k1 - n)
            ' The case count is on the same line as the name and closes it, so the name ends at
            ' DIVS and the count ends at CrLf.
            Dim coNumCases As Integer = CInt(txt)
            n = n + txt.Length + 2

            ' A fresh case list for each set lets S(i2) follow the loop index, in the same way
            ' that U(i1) does.
            U(i1).S = New List(Of SoilCodeCase)

            For i2 = 0 To coNumCases
                U(i1).S.Add(New SoilCodeCase)

                'одно присоединение к кейсу
                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).Name = txt
                n = n + txt.Length + 1

                ' The eight factors from F_ANCH_P to F_Su are read unconditionally, always in this
                ' order.
                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_ANCH_P = CDbl(txt)
                n = n + txt.Length + 1

                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_ANCH_T = CDbl(txt)
                n = n + txt.Length + 1

                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_C = CDbl(txt)
                n = n + txt.Length + 1

                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_EQ = CDbl(txt)
                n = n + txt.Length + 1

                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_Fr = CDbl(txt)
                n = n + txt.Length + 1

                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_LP = CDbl(txt)
                n = n + txt.Length + 1

                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_LV = CDbl(txt)
                n = n + txt.Length + 1

                k1 = e.IndexOf(DIVS, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_Su = CDbl(txt)
                n = n + txt.Length + 1

                ' Worked case: MyVer = 8.09 takes the second branch here (8.09 >= 8.085) but the
                ' default branch of the F_RES block below (8.09 < 8.095). It therefore reads
                ' F_gDSTAB and F_gSTAB but gets F_RES = 1.0. Versions from 8.08 up to 8.085 read
                ' none of the three.
                If MyVer >= 8.0785 And MyVer < 8.08 Then
                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_gDSTAB = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_gSTAB = CDbl(txt)
                    n = n + txt.Length + 1
                ElseIf MyVer >= 8.085 Then
                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_gDSTAB = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_gSTAB = CDbl(txt)
                    n = n + txt.Length + 1

                Else
                    U(i1).S(i2).F_gDSTAB = 1
                    U(i1).S(i2).F_gSTAB = 1
                End If

                If MyVer >= 8.0785 And MyVer < 8.08 Then
                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_RES = CDbl(txt)
                    n = n + txt.Length + 1
                ElseIf MyVer >= 8.095 Then
                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_RES = CDbl(txt)
                    n = n + txt.Length + 1
                Else
                    U(i1).S(i2).F_RES = 1.0
                End If

                ' F_Wall closes the first line of a case whatever the version, so any
                ' version-gated fields read before it share that line.
                k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                txt = e.Substring(n, k1 - n)
                U(i1).S(i2).F_Wall = CDbl(txt)
                n = n + txt.Length + 2

                ' From 8.103 a second line of five factors follows, ending at CrLf; older files
                ' get 1 for all five.
                If MyVer >= 8.103 Then 'уместить все в одну строчку
                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_DriveEarth = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_HYDgDST = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_HYDgSTAB = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_WaterDR = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_WaterRES = CDbl(txt)
                    n = n + txt.Length + 2
                Else
                    U(i1).S(i2).F_DriveEarth = 1
                    U(i1).S(i2).F_HYDgDST = 1
                    U(i1).S(i2).F_HYDgSTAB = 1
                    U(i1).S(i2).F_WaterDR = 1
                    U(i1).S(i2).F_WaterRES = 1
                End If

                ' The test is strictly greater, so a file at exactly 8.108 still gets the
                ' defaults. F_LVfavor defaults to 0, while F_LPfavor defaults to 1.
                If MyVer > 8.108 Then
                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_LPfavor = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_LVfavor = CDbl(txt)
                    n = n + txt.Length + 2
                Else
                    U(i1).S(i2).F_LPfavor = 1
                    U(i1).S(i2).F_LVfavor = 0
                End If

                ' Each of the next three flags sits on its own line. CBool accepts the text forms
                ' True and False as well as numbers, where zero means False.
                If MyVer >= 8.116 Then 'уместить все в одну строчку
                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).UseWallFS = CBool(txt)
                    n = n + txt.Length + 2
                Else
                    U(i1).S(i2).UseWallFS = False
                End If

                If MyVer >= 8.12 Then 'уместить все в одну строчку
                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).AllowFSgeoUSER = CBool(txt)
                    n = n + txt.Length + 2
                Else
                    ' Unlike the neighbouring flags, this one defaults to True for older files.
                    U(i1).S(i2).AllowFSgeoUSER = True
                End If

                If MyVer >= 8.125 Then 'уместить все в одну строчку
                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).IsService = CBool(txt)
                    n = n + txt.Length + 2
                Else
                    U(i1).S(i2).IsService = False
                End If

                ' Older files reuse F_Su for F_Qskin, so this block must stay after F_Su is read.
                If MyVer >= 8.134 Then 'уместить все в одну строчку
                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_Qskin = CDbl(txt)
                    n = n + txt.Length + 2
                Else
                    U(i1).S(i2).F_Qskin = U(i1).S(i2).F_Su
                End If

                If MyVer >= 8.15 Then 'уместить все в одну строчку
                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_Bearing = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(DIVS, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_Sliding = CDbl(txt)
                    n = n + txt.Length + 1

                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_Slope = CDbl(txt)
                    n = n + txt.Length + 2
                Else
                    U(i1).S(i2).F_Bearing = 1
                    U(i1).S(i2).F_Sliding = 1
                    U(i1).S(i2).F_Slope = 1
                End If
                ' F_BearingMSE is never read from the text; it always mirrors F_Bearing, whether
                ' that value was read or defaulted.
                U(i1).S(i2).F_BearingMSE = U(i1).S(i2).F_Bearing

                ' F_QskinNails likewise falls back to F_Qskin, which is set just above in both
                ' branches.
                If MyVer >= 8.18 Then 'уместить все в одну строчку
                    k1 = e.IndexOf(vbCrLf, n) 'читаем данные  
                    txt = e.Substring(n, k1 - n)
                    U(i1).S(i2).F_QskinNails = CDbl(txt)
                    n = n + txt.Length + 2
                Else
                    U(i1).S(i2).F_QskinNails = U(i1).S(i2).F_Qskin
                End If

                ' Up to 8.181 the nail values copy the plain F_Fr, F_C and F_Su factors; later
                ' files store five values on one line. Consecutive GetTextToCharNew calls share n,
                ' so each call has to move n past its field and delimiter, just as the inline
                ' reads do.
                If MyVer <= 8.181 Then 'уместить все в одну строчку
                    U(i1).S(i2).F_FrNailM = U(i1).S(i2).F_Fr
                    U(i1).S(i2).F_CnailM = U(i1).S(i2).F_C
                    U(i1).S(i2).F_SuNailM = U(i1).S(i2).F_Su

                    U(i1).S(i2).F_PL = 1.0#
                    U(i1).S(i2).F_EksB = 1.0#
                Else
                    U(i1).S(i2).F_PL = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).F_EksB = CDbl(GetTextToCharNew(e, n, DIVS))

                    U(i1).S(i2).F_FrNailM = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).F_CnailM = CDbl(GetTextToCharNew(e, n, DIVS))

                    ' The fifth nail value ends the line, hence the vbCrLf delimiter.
                    U(i1).S(i2).F_SuNailM = CDbl(GetTextToCharNew(e, n, vbCrLf))
                End If
                ' Version 8.189 falls in the reading branch here but in the default branch of the
                ' next block.
                If MyVer >= 8.189 Then 'уместить все в одну строчку
                    U(i1).S(i2).UseFS_STR_Nails = CBool(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_STR_NAILS = CDbl(GetTextToCharNew(e, n, vbCrLf))
                Else
                    U(i1).S(i2).UseFS_STR_Nails = False
                    U(i1).S(i2).FS_STR_NAILS = 1
                End If

                If MyVer <= 8.189 Then 'уместить все в одну строчку
                    U(i1).S(i2).Description = " "
                    U(i1).S(i2).UseCustomFS_DriveActive = False
                    U(i1).S(i2).UseCustomFS_DriveAtRest = False
                    U(i1).S(i2).FS_DriveActive = 1
                    U(i1).S(i2).FS_DriveAtRest = 1
                Else
                    U(i1).S(i2).UseCustomFS_DriveActive = CBool(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).UseCustomFS_DriveAtRest = CBool(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_DriveActive = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_DriveAtRest = CDbl(GetTextToCharNew(e, n, vbCrLf))
                End If

                If MyVer < 9.042 Then
                    U(i1).S(i2).DivideRatEnd = False

                    U(i1).S(i2).UseFS_STR_SoinNailFacing = False
                    U(i1).S(i2).FS_STR_SoilNailFacing = 1.0#
                    U(i1).S(i2).FS_STR_SoilNailFacingPermanent = 1.0#

                    U(i1).S(i2).UseSoilReinf_FS = False
                    U(i1).S(i2).FS_SteelStrip_Static = 1.0#
                    U(i1).S(i2).FS_SteelStrip_Eq = 1.0#
                    U(i1).S(i2).FS_SteelGrid_Static = 1.0#
                    U(i1).S(i2).FS_SteelGrid_Eq = 1.0#
                    U(i1).S(i2).FS_Geosynthetics_Static = 1.0#
                    U(i1).S(i2).FS_Geosynthetics_Eq = 1.0#
                Else
                    ' Files from 9.042 carry eleven values on one line: the end-division flag, the
                    ' facing flag with its two facing factors, and the reinforcement flag with six
                    ' factors for strip, grid and geosynthetics, each static value before its Eq
                    ' value.
                    U(i1).S(i2).DivideRatEnd = CBool(GetTextToCharNew(e, n, DIVS))

                    U(i1).S(i2).UseFS_STR_SoinNailFacing = CBool(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_STR_SoilNailFacing = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_STR_SoilNailFacingPermanent = CDbl(GetTextToCharNew(e, n, DIVS))

                    U(i1).S(i2).UseSoilReinf_FS = CBool(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_SteelStrip_Static = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_SteelStrip_Eq = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_SteelGrid_Static = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_SteelGrid_Eq = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_Geosynthetics_Static = CDbl(GetTextToCharNew(e, n, DIVS))
                    U(i1).S(i2).FS_Geosynthetics_Eq = CDbl(GetTextToCharNew(e, n, vbCrLf))
                End If

                ' The 12.6 field is read before the 9.044 one and ends at DIVS, so in files from
                ' 12.6 both values share one line closed by the 9.044 flag. Between 9.044 and 12.6
                ' that flag is alone on its line.
                If MyVer >= 12.6 Then
                    U(i1).S(i2).DoNotUseNetWaterMethod = CBool(GetTextToCharNew(e, n, DIVS))
                Else
                    U(i1).S(i2).DoNotUseNetWaterMethod = False
                End If

                If MyVer >= 9.044 Then
                    U(i1).S(i2).UseGlobalMultiplierInParatie = CBool(GetTextToCharNew(e, n, vbCrLf))
                Else
                    U(i1).S(i2).UseGlobalMultiplierInParatie = False
                End If


            Next
            ' For files up to 8.15, each set gets three fresh PileResistanceFactors built with 0,
            ' replacing whatever PileR held; newer files leave PileR untouched here. Any exception
            ' in this step is caught and discarded, so it never stops the load.
            Try
                If MyVer <= 8.15 Then
                    U(i1).PileR.Clear()
                    For i2 = 0 To 2
                        U(i1).PileR.Add(New PileResistanceFactors(0))
                    Next
                End If
            Catch ex As Exception
            End Try


        Next

    End Sub

End Module
