Option Explicit On
Imports System.Math

Partial Module Mod_Math

    ''' <summary>
    ''' Collects into YT the Y values where the vertical line at X crosses the segments of pt, and
    ''' returns True if at least one was found. YT is resized only once a crossing is stored, so
    ''' with none it is left as passed in. Errors, including an empty pt, are swallowed, and the
    ''' result reflects the crossings stored up to that point.
    ''' </summary>
    Public Function Inter_ClosedPath_MultiYatX(ByRef pt As List(Of MODgraphs.Dpoint), ByRef YT() As Double, ByRef X As Double, ByVal DoSort As Boolean, Optional ByVal PathIsClosed As Boolean = True) As Boolean


        ' **************************************************
        ' VERSION 16_1_4bmod: MODIFIED ABOVE
        ' aggiunto il parametro PathIsClosed
        ' che mi permette se false di eliminare il controllo dell'intersezione all'ultimo segmento
        ' **************************************************
        Dim ii As Integer '2013_01_30 22:35 spostata qui per compatibilità col colletore modificato
        Dim i As Integer
        Dim nInt As Integer = -1
        Dim m As Double
        Dim YY As Double

        '**************************************************************

        Try

            For i = 0 To pt.Count - 2
                ' Vertical segments are skipped because the slope below would divide by zero, so a
                ' vertical edge lying on X adds no value.
                If pt(i).X <> pt(i + 1).X Then
                    If X >= Math.Min(pt(i).X, pt(i + 1).X) And X <= Math.Max(pt(i).X, pt(i + 1).X) Then
                        m = (pt(i + 1).Y - pt(i).Y) / (pt(i + 1).X - pt(i).X)
                        ' For example, the segment (0, 0) to (4, 2) with X = 1 gives m = 0.5 and
                        ' YY = 0.5.
                        YY = pt(i).Y + m * (X - pt(i).X)
                        If nInt > 0 Then
                            If YY <> YT(nInt - 1) Then
                                nInt += 1
                                ReDim Preserve YT(nInt)
                                YT(nInt) = YY
                            End If
                        Else
                            nInt += 1
                            ReDim Preserve YT(nInt)
                            YT(nInt) = YY
                        End If
                    End If
                End If
            Next


            ' Here the closing segment from the last point back to the first is tested only when
            ' the path is closed and the end points differ in both X and Y.
            If PathIsClosed AndAlso Not pt(0).X = pt(pt.Count - 1).X And Not pt(0).Y = pt(pt.Count - 1).Y Then
                i = pt.Count - 1
                ii = 0
                If pt(i).X <> pt(ii).X Then
                    If X >= Math.Min(pt(i).X, pt(ii).X) And X <= Math.Max(pt(i).X, pt(ii).X) Then
                        m = (pt(ii).Y - pt(i).Y) / (pt(ii).X - pt(i).X)
                        YY = pt(i).Y + m * (X - pt(i).X)

                        '2015_01_27   La condizione è VALIDA oppure NO: 
                        ' se si sovrappone o coincide col precedente non la debbo inserire... INVECE LA CASCATA DAVA ERRORE!!
                        If (nInt <= 0 OrElse Math.Round(YY, 7) <> Math.Round(YT(nInt - 1), 7)) AndAlso IsEven(nInt) Then
                            nInt += 1
                            ReDim Preserve YT(nInt)
                            YT(nInt) = YY
                        End If
                    End If
                End If

            Else
                '2013_01_31
                '*******************************************
                If PathIsClosed AndAlso pt(0).X <> pt(pt.Count - 1).X Then
                    i = pt.Count - 1
                    ii = 0
                    If pt(i).X <> pt(ii).X Then
                        If X >= Math.Min(pt(i).X, pt(ii).X) And X <= Math.Max(pt(i).X, pt(ii).X) Then
                            m = (pt(ii).Y - pt(i).Y) / (pt(ii).X - pt(i).X)
                            YY = pt(i).Y + m * (X - pt(i).X)

                            '2015_01_27   La condizione è VALIDA oppure NO: 
                            ' se si sovrappone o coincide col precedente non la debbo inserire... INVECE LA CASCATA DAVA ERRORE!!
                            If nInt <= 0 OrElse Math.Round(YY, 7) <> Math.Round(YT(nInt - 1), 7) Then
                                If IsEven(nInt) Then
                                    nInt += 1
                                    ReDim Preserve YT(nInt)
                                    YT(nInt) = YY
                                End If
                                '*******************************************
                            End If
                        End If
                    End If
                End If

            End If


            ' When two or more values were stored, YT is sorted in descending order, largest Y
            ' first.
            If nInt >= 1 Then

                If DoSort Then

                    '2012_07_16 e ora lo rimetto!!!
                    For i = 0 To YT.GetUpperBound(0) - 1
                        For ii = i + 1 To YT.GetUpperBound(0)
                            If YT(i) < YT(ii) Then SwapValues(YT(i), YT(ii))
                        Next ii
                    Next i

                End If

            End If


        Catch ex As Exception

        End Try


        '**************************************************

        If nInt >= 0 Then Inter_ClosedPath_MultiYatX = True Else Inter_ClosedPath_MultiYatX = False

    End Function

    '2015_02_06
    '------------------------------------
    Public Function Find_PathIntervalPoints(ByRef X() As Double, ByRef Y() As Double,
                                            ByRef S0 As Double, ByRef SP As Double, ByRef XP() As Double, ByRef YP() As Double,
                                            ByRef AlphaLine() As Double, ByRef startfromEndB As Boolean) As Boolean


        Dim nPmax As Integer
        Dim S() As Double
        Dim dL() As Double
        '*****************VERSION 9_3_6
        Dim ALFA() As Double
        '*****************VERSION 9_3_4
        Dim iTo() As Integer
        Dim dSeg() As Double
        '*****************VERSION 9_3_4

        Dim nP As Integer

        Dim i As Integer, ii As Integer
        Dim Xordinate As Double

        On Error GoTo L3

        ' Any runtime error jumps to L3 and the function returns False. A one-point path always
        ' ends there. XP, YP and AlphaLine are resized and filled only once at least one sample
        ' exists; otherwise they are left as passed in.
        Find_PathIntervalPoints = False

        nP = -1                       'numero di intervallini che si aggiungono con l'incremento
        nPmax = X.GetUpperBound(0) 'numero massimo di punti presenti nel path

        ' lista delle ordinate e coordinate delle intersezioni con l'asse X
        ReDim S(nPmax)
        '2016_02_20 ossia quanto distano dal punto... DEVO DIRE VETTORIALMENTE!!!!!!!!!!!
        ReDim dL(nPmax - 1)

        '*****************VERSION 9_3_6
        '2016_07_04
        '--------------------------------------------------------------------------------------------
        'ANGOLO DEI SEGMENTI DELL'ARRAY DI PUNTI CHE MI SERVIRA' PER VERIFICA ANGOLO IN PENDENZA ALLO SCAVO
        '--------------------------------------------------------------------------------------------
        ReDim ALFA(nPmax - 1)
        '*****************VERSION 9_3_6

        S(0) = 0
        ' S(i) is the arc length from the first node to node i, and dL holds the segment lengths.
        ' For example, X = {0, 3, 3} and Y = {0, 0, 4} give dL = {3, 4} and S = {0, 3, 7}.
        For i = 1 To nPmax

            '2016_02_20 ossia quanto distano dal punto... DEVO DIRE VETTORIALMENTE!!!!!!!!!!!
            dL(i - 1) = Math.Sqrt((X(i) - X(i - 1)) ^ 2 + (Y(i) - Y(i - 1)) ^ 2)

            S(i) = S(i - 1) + dL(i - 1)
            '2021_02_09 serve trovare di sicuro l'inclinazione
            ALFA(i - 1) = FindAnglefromX(X(i), Y(i), X(i - 1), Y(i - 1))
        Next

        '2016_07_04
        If S0 > S(nPmax) Or S0 < 0 Then Exit Function ' - OUT OF BOUNCE!
        ' With SP = 0 the GoTo below would revisit the same position forever. A negative SP in the
        ' forward branch walks back toward S(0) and stops once the position falls below it.
        If SP = 0 Then Exit Function ' - STEP IN OUT OF BOUNCE!

        ' Forward sampling places points at S0, S0 + SP and so on up to S(nPmax). With the example
        ' above, S0 = 1 and SP = 2 give (1, 0), (3, 0), (3, 2) and, exactly at the end, (3, 4).
        If startfromEndB = False Then

            '***************************************************************
            '2016_07_08
            Xordinate = S0
            ii = 0
100:

            ' A position exactly at the path end lies in no half-open range [S(i), S(i + 1)), so
            ' it is assigned to the incoming last segment at full length. Sampling stops after it.
            If Xordinate = S(nPmax) Then

                nP += 1
                ReDim Preserve iTo(nP), dSeg(nP)

                '2014_01_22 quello che serve a me è il segmento ENTRANTE E non quello uscente (in quanto è lì che mi parto della posizione seguente)
                iTo(nP) = nPmax - 1 '2014_01_22
                dSeg(nP) = Xordinate - S(nPmax - 1)

            ElseIf Xordinate > S(nPmax) Then

                '2016_07_10
                ' QUESTA SE LO SCAVO ARRIVA FIN LÍ O LASCIAMO 1 PUNTO MENO

            Else

                ' ii stays 0, so every position is searched from the first segment. Zero-length
                ' segments are skipped by S(i) < S(i + 1), which also keeps dL of any segment
                ' found here above zero for the division further down. A position on an inner node
                ' goes to the segment leaving it.
                For i = ii To nPmax - 1
                    If S(i) < S(i + 1) AndAlso
                     (Xordinate >= S(i) And Xordinate < S(i + 1)) Then '2016_07_08

                        nP += 1

                        ReDim Preserve iTo(nP), dSeg(nP)

                        '2014_01_22 quello che serve a me è il segmento ENTRANTE E non quello uscente (in quanto è lì che mi parto della posizione seguente)
                        iTo(nP) = i
                        dSeg(nP) = Xordinate - S(i)

                        ' 2016_07_10
                        Xordinate = Xordinate + SP

                        GoTo 100
                    End If
                Next

            End If


        Else
            '2016_07_10
            ' QUA ho anche la partenza unitaria dal basso come ultimo intervallino
            'DAL CAMPO DEL SEGMENTO LO DEFINISCO SE DA 1 A 0 OPPURE SE DA 0 A 1

            Xordinate = S(nPmax) - S0
            '2021_02_21 RESPINTO A TERRA
            If Xordinate < 0 Then Exit Function
            ii = nPmax
110:

            ' Backward sampling starts at S(nPmax) - S0 and steps down by SP over the ranges (S(i
            ' - 1), S(i)]. A position on an inner node therefore goes to the segment arriving at
            ' it, and position S(0) is handled here with segment 0.
            If Xordinate = S(0) Then

                nP += 1
                ReDim Preserve iTo(nP), dSeg(nP)
                iTo(nP) = 0
                dSeg(nP) = Xordinate - S(0)

            ElseIf Xordinate < S(0) Then

                '2016_07_10

            Else

                For i = ii To 1 Step -1
                    If S(i) > S(i - 1) AndAlso (Xordinate <= S(i) And Xordinate > S(i - 1)) Then

                        nP += 1
                        ReDim Preserve iTo(nP), dSeg(nP)
                        ' iTo still names the lower node of the segment and dSeg is measured from
                        ' it, so the interpolation below is the same in both directions.
                        iTo(nP) = i - 1
                        dSeg(nP) = Xordinate - S(i - 1)


                        Xordinate = Xordinate - SP
                        GoTo 110

                    End If
                Next

            End If
        End If

        '2016_07_10
        '---------------------------------------------------------------------------------------------
        If nP < 0 Then Exit Function
        '---------------------------------------------------------------------------------------------
        ReDim Preserve XP(nP), YP(nP), AlphaLine(nP)
        '---------------------------------------------------------------------------------------------
        For i = 0 To nP

            '2021_02_21
            dSeg(i) = dSeg(i) / dL(iTo(i))

            '2016_07_10
            '-----------------------------------------------------
            '2016_09_04 I VALORI SONO CONTENUTI NEI dSEg!!!!!!!!!
            '2021_02_09 
            ' aggiunta anche la pendenza della linea dell'array delle coordinate
            AlphaLine(i) = ALFA(iTo(i))


            ' dSeg now holds the covered fraction of segment iTo(i), from 0 to 1. In the example,
            ' the sample at 5 lies on segment 1 with fraction 2 / 4, giving (3, 2).
            XP(i) = X(iTo(i)) + (X(iTo(i) + 1) - X(iTo(i))) * dSeg(i)
            YP(i) = Y(iTo(i)) + (Y(iTo(i) + 1) - Y(iTo(i))) * dSeg(i)
            '-----------------------------------------------------
        Next


        Find_PathIntervalPoints = True

L3:
    End Function

    '2015_02_06
    '--------------------------------------------------------
    '2016_06_03
    Public Function Find_PathIntervalPoints(ByRef X() As Double, ByRef Y() As Double,
                                            ByRef S0 As Double, ByRef SP As Double, ByRef XP() As Double, ByRef YP() As Double,
                                            ByRef startfromEndB As Boolean, ByRef Z() As Double, ByRef ZP() As Double) As Boolean


        Dim nPmax As Integer
        Dim S() As Double
        Dim dL() As Double
        '*****************VERSION 9_3_4
        Dim iTo() As Integer
        Dim dSeg() As Double
        '*****************VERSION 9_3_4

        Dim nP As Integer

        Dim i As Integer, ii As Integer
        Dim Xordinate As Double

        On Error GoTo L3

        ' This works like the 2D overload, except that segment length includes Z and no angles are
        ' produced. ZP is not resized here, so it must already hold at least nP + 1 entries.
        ' Otherwise the handler returns False after XP and YP were already written.
        Find_PathIntervalPoints = False

        nP = -1                       'numero di intervallini che si aggiungono con l'incremento
        nPmax = X.GetUpperBound(0) 'numero massimo di punti presenti nel path

        ' lista delle ordinate e coordinate delle intersezioni con l'asse X
        ReDim S(nPmax)
        '2016_02_20 ossia quanto distano dal punto... DEVO DIRE VETTORIALMENTE!!!!!!!!!!!
        ReDim dL(nPmax - 1)

        S(0) = 0
        For i = 1 To nPmax

            '2016_02_20 ossia quanto distano dal punto... DEVO DIRE VETTORIALMENTE!!!!!!!!!!!
            ' CON LA ZETA
            dL(i - 1) = Math.Sqrt((X(i) - X(i - 1)) ^ 2 + (Y(i) - Y(i - 1)) ^ 2 + (Z(i) - Z(i - 1)) ^ 2)

            S(i) = S(i - 1) + dL(i - 1)

        Next

        '2016_07_04
        If S0 > S(nPmax) Or S0 < 0 Then Exit Function ' - OUT OF BOUNCE!
        If SP = 0 Then Exit Function ' - STEP IN OUT OF BOUNCE!

        If startfromEndB = False Then

            '***************************************************************
            '2016_07_08
            Xordinate = S0
            ii = 0
100:

            If Xordinate = S(nPmax) Then

                nP += 1
                ReDim Preserve iTo(nP), dSeg(nP)

                '2014_01_22 quello che serve a me è il segmento ENTRANTE E non quello uscente (in quanto è lì che mi parto della posizione seguente)
                iTo(nP) = nPmax - 1 '2014_01_22
                dSeg(nP) = Xordinate - S(nPmax - 1)

            ElseIf Xordinate > S(nPmax) Then

                '2016_07_10
                ' QUESTA SE LO SCAVO ARRIVA FIN LÍ O LASCIAMO 1 PUNTO MENO

            Else

                For i = ii To nPmax - 1
                    If S(i) < S(i + 1) AndAlso
                     (Xordinate >= S(i) And Xordinate < S(i + 1)) Then '2016_07_08

                        nP += 1

                        ReDim Preserve iTo(nP), dSeg(nP)

                        '2014_01_22 quello che serve a me è il segmento ENTRANTE E non quello uscente (in quanto è lì che mi parto della posizione seguente)
                        iTo(nP) = i
                        dSeg(nP) = Xordinate - S(i)

                        ' 2016_07_10
                        Xordinate = Xordinate + SP

                        GoTo 100
                    End If
                Next

            End If


        Else
            '2016_07_10
            ' QUA ho anche la partenza unitaria dal basso come ultimo intervallino
            'DAL CAMPO DEL SEGMENTO LO DEFINISCO SE DA 1 A 0 OPPURE SE DA 0 A 1

            Xordinate = S(nPmax) - S0
            '2021_02_21 RESPINTO A TERRA
            If Xordinate < 0 Then Exit Function
            ii = nPmax
110:

            If Xordinate = S(0) Then

                nP += 1
                ReDim Preserve iTo(nP), dSeg(nP)
                iTo(nP) = 0
                dSeg(nP) = Xordinate - S(0)

            ElseIf Xordinate < S(0) Then

                '2016_07_10

            Else

                For i = ii To 1 Step -1
                    If S(i) > S(i - 1) AndAlso (Xordinate <= S(i) And Xordinate > S(i - 1)) Then

                        nP += 1
                        ReDim Preserve iTo(nP), dSeg(nP)
                        iTo(nP) = i - 1
                        dSeg(nP) = Xordinate - S(i - 1)


                        Xordinate = Xordinate - SP
                        GoTo 110

                    End If
                Next

            End If
        End If

        '2016_07_10
        '---------------------------------------------------------------------------------------------
        If nP < 0 Then Exit Function
        '---------------------------------------------------------------------------------------------
        ReDim Preserve XP(nP), YP(nP)
        '---------------------------------------------------------------------------------------------
        For i = 0 To nP

            '2021_02_21
            dSeg(i) = dSeg(i) / dL(iTo(i))

            '2016_07_10
            '-----------------------------------------------------
            '2016_09_04 I VALORI SONO CONTENUTI NEI dSEg!!!!!!!!!
            XP(i) = X(iTo(i)) + (X(iTo(i) + 1) - X(iTo(i))) * dSeg(i)
            YP(i) = Y(iTo(i)) + (Y(iTo(i) + 1) - Y(iTo(i))) * dSeg(i)
            'Linear interpolation of ZETA
            ZP(i) = Z(iTo(i)) + (Z(iTo(i) + 1) - Z(iTo(i))) * dSeg(i)
            '-----------------------------------------------------
        Next


        Find_PathIntervalPoints = True

L3:
    End Function


    Public Function Find_Path_surfaceY_at_x(ByRef X() As Double, ByVal Y() As Double, ByRef Xint As Double, ByRef Yint As Double, Optional ByRef Iint As Integer = 0) As Boolean

        ' Trova la superficie orizzontale del terreno
        Find_Path_surfaceY_at_x = False

        Try

            Dim i As Integer
            Dim xmax As Double

            ' The first segment whose X range contains Xint, ends included, gives Yint and, in
            ' Iint, the index of its first point, so at a shared node the lower-index segment wins.
            For i = 0 To X.GetUpperBound(0) - 1
                Dim xmin As Double = Math.Min(X(i), X(i + 1))
                xmax = Math.Max(X(i), X(i + 1))
                If xmin <= Xint And Xint <= xmax Then
                    Yint = Y(i) + (Y(i + 1) - Y(i)) * (Xint - X(i)) /
                        (X(i + 1) - X(i))
                    Iint = i
                    Find_Path_surfaceY_at_x = True
                    Exit Function
                End If
            Next

        Catch ex As Exception

        End Try


    End Function


    ' Inserisce il punto orizzontale nel path
    Public Function Path_Insert_Xintersect(ByRef X() As Double, ByRef Y() As Double, ByRef Xint As Double) As Object

        Try
L0:

            Dim i As Integer
            Dim xmax As Double, Yint As Double

            For i = 0 To X.GetUpperBound(0) - 1
                Dim xmin As Double = Math.Min(X(i), X(i + 1))
                xmax = Math.Max(X(i), X(i + 1))
                ' Because the bounds are strict, an Xint on an existing node or on a vertical
                ' segment never causes an insertion.
                If xmin < Xint And Xint < xmax Then
                    Yint = Y(i) + (Y(i + 1) - Y(i)) * (Xint - X(i)) /
                        (X(i + 1) - X(i))

                    Array_InsertPoint(X, Xint, i + 1)
                    Array_InsertPoint(Y, Yint, i + 1)
                    ' Scanning restarts from the first segment after each insertion because X and
                    ' Y have changed. The strict test below skips segments that already end at
                    ' Xint, so a crossing inserted earlier is not matched again.
                    GoTo L0
                End If
            Next

        Catch ex As Exception

        End Try


    End Function


    '2021_02_16
    ' COn questo potrei inserire un punto verticale soprelevato rispetto alla superficie
    ' per esempio dello spessore degli strati
    Public Function Path_Insert_Xintersect(ByRef X() As Double, ByRef Y() As Double, ByRef Xint As Double, ByRef ForceYval As Double) As Boolean

        ' Inserisce il punto orizzontale nel path

        Try



            Dim i As Integer
            Dim xmax As Double, Yint As Double

            ' Only the first segment strictly spanning Xint gets the new node. Its Y is set to
            ' ForceYval rather than interpolated, and later crossings are left alone.
            For i = 0 To X.GetUpperBound(0) - 1
                Dim xmin As Double = Math.Min(X(i), X(i + 1))
                xmax = Math.Max(X(i), X(i + 1))
                If xmin < Xint And Xint < xmax Then
                    Yint = ForceYval

                    Array_InsertPoint(X, Xint, i + 1)
                    Array_InsertPoint(Y, Yint, i + 1)

                    Path_Insert_Xintersect = True

                    Exit Function
                End If
            Next

        Catch ex As Exception

        End Try

        Path_Insert_Xintersect = False

    End Function

    Public Function Path_Vector_Intesect(ByVal X() As Double, ByVal Y() As Double, ByRef Xint As Double, ByRef Yint As Double, ByRef ThetaRad As Double, ByRef Xo As Double, ByRef Yo As Double) As Boolean


        '**************************************************

        'intersezione con qualsiasi array con andamento verticale 
        ' l'intersezione viene trovata a partire dal punto (xo,yo)

        On Error Resume Next   '***********************************
        '**************************************************

        ' ruoto tutte le coordinate dell'angolo ThetaRad

        Dim X_R() As Double, Y_R() As Double
        Dim YT As Double, XT As Double

        Array_Copy(X, X_R, -1)
        Array_Copy(Y, Y_R, -1)

        ' Rotating by -ThetaRad about (Xo, Yo) turns the ThetaRad direction into the positive X
        ' direction through that point.
        Rotate_CoordinatesMult(X_R, Y_R, Xo, Yo, -ThetaRad)

        '************** 
        'troviamo lungo la verticale passante per x di O

        Path_Vector_Intesect = Inter_ClosedPath_Y(X_R, Y_R, XT, YT, Yo)

        If Path_Vector_Intesect Then

            Dim cosTheta As Double = Math.Cos(ThetaRad)
            Dim sinTheta As Double = Math.Sin(ThetaRad)

            ' YT is taken as the signed distance from (Xo, Yo) along ThetaRad. For example,
            ' ThetaRad = π/2 and YT = 2 give (Xo, Yo + 2). Under On Error Resume Next a failing
            ' step does not stop the function.
            Yint = Yo + sinTheta * YT
            Xint = Xo + cosTheta * YT

        End If


        '**************************************************
    End Function
    ' Restituisce un punto di intersezione con il segmento x1, y1, x2, y2
    ' xint, yint
    ' Restituisce falso se non ci sono punti di intersezione
    Public Function Path_Segment_Intersect_Array(ByRef X() As Double, ByRef Y() As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xint As Double, ByRef yint As Double) As Boolean

        Dim i As Integer
        Dim xinter As Double, yinter As Double

        On Error GoTo L0

        ' The search stops at the first crossing in path order. xint and yint stay unchanged when
        ' there is none, and an error returns False.
        For i = 1 To X.GetUpperBound(0)   ' scorre il path

            If LineSegmentsIntesect(X(i - 1), Y(i - 1), X(i), Y(i), x1, y1, x2, y2, xinter, yinter) Then  ' esiste un'intersezione
                xint = xinter
                yint = yinter
                Path_Segment_Intersect_Array = True
                Exit For

            End If
        Next

L0:
    End Function

    ' Restituisce un punto di intersezione con il segmento x1, y1, x2, y2
    ' xint, yint
    ' Restituisce falso se non ci sono punti di intersezione
    Public Function Path_Segment_Intersect(ByRef X() As Double, ByRef Y() As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xint As Double, ByRef yint As Double) As Boolean

        Dim i As Integer
        Dim xinter As Double, yinter As Double

        On Error GoTo L0

        ' This is the same first-crossing search as Path_Segment_Intersect_Array.
        For i = 1 To X.GetUpperBound(0)   ' scorre il path

            If LineSegmentsIntesect(X(i - 1), Y(i - 1), X(i), Y(i), x1, y1, x2, y2, xinter, yinter) Then  ' esiste un'intersezione
                xint = xinter
                yint = yinter
                Path_Segment_Intersect = True
                Exit For

            End If
        Next

L0:
    End Function

    Public Function Path_Segment_Intersect(ByRef P As List(Of MitaRen.Vertex), ByRef x1 As Double, ByRef y1 As Double,
                                                ByRef x2 As Double, ByRef y2 As Double, ByRef xint As Double, ByRef yint As Double) As Boolean
        ' A null path or a path with a single point has no segment, so it returns False before any
        ' copy.
        If P Is Nothing Then Return False
        If P.Count <= 1 Then Return False
        Dim i As Integer, X() As Double, Y() As Double
        ReDim X(P.Count - 1), Y(P.Count - 1)
        For i = 0 To P.Count - 1
            X(i) = P.Item(i).x
            Y(i) = P.Item(i).y
        Next
        Path_Segment_Intersect = Path_Segment_Intersect_Array(X, Y, x1, y1, x2, y2, xint, yint)
    End Function

    Public Function Path_Segment_Intersect(ByRef P As List(Of MODgraphs.Dpoint), ByRef x1 As Double, ByRef y1 As Double,
                                                ByRef x2 As Double, ByRef y2 As Double, ByRef xint As Double, ByRef yint As Double) As Boolean
        If P Is Nothing Then Return False
        If P.Count <= 1 Then Return False
        Dim i As Integer, X() As Double, Y() As Double
        ReDim X(P.Count - 1), Y(P.Count - 1)
        For i = 0 To P.Count - 1
            X(i) = P.Item(i).X
            Y(i) = P.Item(i).Y
        Next
        Path_Segment_Intersect = Path_Segment_Intersect_Array(X, Y, x1, y1, x2, y2, xint, yint)
    End Function

    Public Function Path3D_Segment_Intersect_List(ByRef P As List(Of MOD_RC_Slab.Node3D), ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D) As List(Of MOD_RC_Slab.Node3D)

        On Error GoTo L0

        Dim i As Integer
        Dim nInt As New MOD_RC_Slab.Node3D
        Dim dxTot As Double, dxSeg As Double

        Dim split As New List(Of MOD_RC_Slab.Node3D)
        For i = 1 To P.Count - 1   ' scorre il path

            ' The crossing is found in plan, and Z is interpolated from the plan distance along
            ' the segment.
            If LineSegmentsIntesect(P(i - 1).X, P(i - 1).Y, P(i).X, P(i).Y, N1.X, N1.Y, N2.X, N2.Y, nInt.X, nInt.Y) Then  ' esiste un'intersezione

                dxTot = Node_DistancePlan(P(i), P(i - 1))
                dxSeg = Node_DistancePlan(P(i - 1), nInt)
                nInt.Z = P(i - 1).Z + dxSeg * (P(i).Z - P(i - 1).Z) / dxTot

                ' nInt is refilled on each later crossing, so a clone is stored.
                split.Add(nInt.Clone)

            End If
        Next

' On an error, the crossings found so far are returned.
L0:
        Return split

    End Function

    ' Restituisce un punto di intersezione con il segmento x1, y1, x2, y2
    ' xint, yint
    ' Restituisce falso se non ci sono punti di intersezione
    Public Function Path_Segment_Intersect_List(ByRef P As List(Of MitaRen.Vertex), ByRef x1 As Double, ByRef y1 As Double,
                                                ByRef x2 As Double, ByRef y2 As Double, ByRef xint() As Double, ByRef yint() As Double) As Boolean
        If P Is Nothing Then Return False
        If P.Count <= 1 Then Return False
        Dim i As Integer, X() As Double, Y() As Double
        ReDim X(P.Count - 1), Y(P.Count - 1)
        For i = 0 To P.Count - 1
            X(i) = P.Item(i).x
            Y(i) = P.Item(i).y
        Next
        Path_Segment_Intersect_List = Path_Segment_Intersect_List(X, Y, x1, y1, x2, y2, xint, yint)
    End Function

    ' Restituisce un punto di intersezione con il segmento x1, y1, x2, y2
    ' xint, yint
    ' Restituisce falso se non ci sono punti di intersezione
    Public Function Path_Segment_Intersect_List(ByRef X() As Double, ByRef Y() As Double,
                                                ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xint() As Double, ByRef yint() As Double) As Boolean

        Dim i As Integer
        Dim xinter As Double, yinter As Double, nINT As Integer

        On Error GoTo L0

        ' The reset means a call with no crossing leaves xint and yint as Nothing rather than
        ' holding the results of an earlier call.
        xint = Nothing '2023_03_17
        yint = Nothing '2023_03_17

        'RINNOVO QUESTA LISTA ANCHE SE NON FOSSE NELLA CHIAMTA!
        nINT = -1
        ' Every crossing is listed in path order, at most one per segment.
        For i = 1 To X.GetUpperBound(0)   ' scorre il path

            If LineSegmentsIntesect(X(i - 1), Y(i - 1), X(i), Y(i), x1, y1, x2, y2, xinter, yinter) Then  ' esiste un'intersezione

                nINT += 1
                ReDim Preserve xint(nINT), yint(nINT)
                xint(nINT) = xinter
                yint(nINT) = yinter
                Path_Segment_Intersect_List = True
            End If
        Next

L0:
        '**************************************************

    End Function
    ' Restituisce un punto di intersezione con il segmento x1, y1, x2, y2
    ' xint, yint
    ' Restituisce falso se non ci sono punti di intersezione
    ' SENZA INTEGRALE E PASSANDO PER UNA PUNTI3D
    Public Function Path_Segment_Intersect_List(ByRef X() As Double, ByRef Y() As Double,
                                                ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double,
                                                ByRef PINT As List(Of MOD_RC_Slab.Node3D)) As Boolean

        Dim i As Integer
        Dim xinter As Double, yinter As Double, nINT As Integer

        Dim NUOVO_PINT As MOD_RC_Slab.Node3D

        On Error GoTo L0

        ' PINT must not be Nothing, or Clear throws and the handler returns False. Only X and Y
        ' are set on each new node.
        PINT.Clear()
        'RINNOVO QUESTA LISTA ANCHE SE NON FOSSE NELLA CHIAMTA!
        nINT = -1
        For i = 1 To X.GetUpperBound(0)   ' scorre il path

            If LineSegmentsIntesect(X(i - 1), Y(i - 1), X(i), Y(i), x1, y1, x2, y2, xinter, yinter) Then  ' esiste un'intersezione

                nINT += 1
                NUOVO_PINT = New MOD_RC_Slab.Node3D
                NUOVO_PINT.X = xinter
                NUOVO_PINT.Y = yinter
                PINT.Add(NUOVO_PINT)
                Path_Segment_Intersect_List = True
            End If
        Next

L0:
        '**************************************************
    End Function


    ' Restituisce un punto di intersezione con il segmento x1, y1, x2, y2
    ' xint, yint
    ' Restituisce falso se non ci sono punti di intersezione
    Public Function Path_Segment_Intersect_List(ByRef P As List(Of MODgraphs.Dpoint), ByRef x1 As Double, ByRef y1 As Double,
                                        ByRef x2 As Double, ByRef y2 As Double, ByRef xint() As Double, ByRef yint() As Double) As Boolean
        If P Is Nothing Then Return False
        If P.Count <= 1 Then Return False
        Dim i As Integer, X() As Double, Y() As Double
        ReDim X(P.Count - 1), Y(P.Count - 1)
        For i = 0 To P.Count - 1
            X(i) = P.Item(i).X
            Y(i) = P.Item(i).Y
        Next
        Path_Segment_Intersect_List = Path_Segment_Intersect_List(X, Y, x1, y1, x2, y2, xint, yint)
    End Function

    '2016_11_05
    Public Function Path_Segment_Intersect_List_Dpoints(ByRef P As List(Of MODgraphs.Dpoint), ByRef p1 As MODgraphs.Dpoint, ByRef p2 As MODgraphs.Dpoint, ByRef pINT As List(Of MODgraphs.Dpoint)) As Boolean
        If P Is Nothing Then Return False
        If P.Count <= 1 Then Return False
        Dim i As Integer, X() As Double, Y() As Double
        ReDim X(P.Count - 1), Y(P.Count - 1)
        For i = 0 To P.Count - 1
            X(i) = P.Item(i).X
            Y(i) = P.Item(i).Y
        Next
        Dim XX() As Double
        Dim YY() As Double
        Path_Segment_Intersect_List_Dpoints = Path_Segment_Intersect_List(X, Y, p1.X, p1.Y, p2.X, p2.Y, XX, YY)
        ' XX is Nothing when no crossing was found. Results are appended to pINT without clearing
        ' it.
        If XX IsNot Nothing AndAlso XX.GetUpperBound(0) >= 0 Then
            For i = 0 To XX.GetUpperBound(0)
                pINT.Add(New MODgraphs.Dpoint With {.X = XX(i), .Y = YY(i)})
            Next
        End If
    End Function

    Public Function Path3D_Segment_Intersect_ListNewPath(ByRef P As List(Of MOD_RC_Slab.Node3D), ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D, ByRef nInt As List(Of MOD_RC_Slab.Node3D)) As List(Of MOD_RC_Slab.Node3D)

        On Error GoTo L0

        Dim i As Integer
        Dim dxTot As Double, dxSeg As Double
        Dim split As New List(Of MOD_RC_Slab.Node3D)
        Dim nInte As New MOD_RC_Slab.Node3D
        ' nInt is replaced by a new list, so anything the caller passed in is dropped and only
        ' this call's crossings come back.
        nInt = New List(Of MOD_RC_Slab.Node3D)

        Dim _Nmax As Integer = P.Count - 1

        split.AddRange(P)

        ' dt1 is the index in split just after the copy of P(i - 1). It grows by one for each
        ' original node and by one more for each inserted node, so every crossing lands between
        ' the ends of its own segment. For example, after a crossing on segment 1, split is P0, I,
        ' P1, P2 and the next insert goes to index 3.
        Dim dt1 As Integer = 1
        For i = 1 To _Nmax   ' scorre il path

            If LineSegmentsIntesect(P(i - 1).X, P(i - 1).Y, P(i).X, P(i).Y, N1.X, N1.Y, N2.X, N2.Y, nInte.X, nInte.Y) Then  ' esiste un'intersezione

                dxTot = Node_DistancePlan(P(i), P(i - 1))
                dxSeg = Node_DistancePlan(P(i - 1), nInte)
                ' Z is interpolated by plan distance. For example, P(i - 1) at (0, 0, 0), P(i) at
                ' (4, 0, 8) and a crossing at (1, 0) give dxTot = 4, dxSeg = 1 and Z = 2.
                nInte.Z = P(i - 1).Z + dxSeg * (P(i).Z - P(i - 1).Z) / dxTot

                nInt.Add(nInte.Clone)

                ' Only crossings strictly inside the segment, compared at 4 decimals, are inserted
                ' into split, so a crossing on an existing node adds no duplicate. nInt still
                ' receives every crossing.
                If Math.Round(dxSeg, 4) > 0 And Math.Round(dxSeg, 4) < Math.Round(dxTot, 4) Then
                    split.Insert(dt1, nInte.Clone)
                    dt1 += 1
                End If
            End If
            dt1 += 1
        Next

L0:
        Return split

    End Function

    ' sottraggo ai punti della lista tutti quelli con la matricolae uguale
    ' senza considerare la Z
    Public Function NodeListRemoveMatchingPlanNodes(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef n As MOD_RC_Slab.Node3D) As List(Of MOD_RC_Slab.Node3D)

        ' Walking backward means RemoveAt only shifts items already visited. L itself is changed,
        ' and the same list is returned.
        For i As Integer = L.Count - 1 To 0 Step -1

            If n.NodeMatchesToPlan(L.Item(i), 4) Then
                L.RemoveAt(i)
            End If

        Next

        Return L

    End Function

    ' Restituisce un punto di intersezione con il segmento x1, y1, x2, y2
    ' xint, yint
    ' Restituisce falso se non ci sono punti di intersezione
    Public Function Path_Segment_Intersect_ArrayList(ByRef X() As Double, ByRef Y() As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double,
                                                     ByRef xint As List(Of Double), ByRef yint As List(Of Double), ByRef iINS As List(Of Integer)) As Boolean

        Dim i As Integer
        Dim xinter As Double, yinter As Double

        On Error GoTo L0

        For i = 1 To X.GetUpperBound(0)   ' scorre il path

            If LineSegmentsIntesect(X(i - 1), Y(i - 1), X(i), Y(i), x1, y1, x2, y2, xinter, yinter) Then  ' esiste un'intersezione
                xint.Add(xinter)
                yint.Add(yinter)
                ' iINS gets i, the index of the segment's end node, which is where the crossing
                ' would be inserted to keep path order. All three lists are appended to, not
                ' cleared.
                iINS.Add(i)
                Path_Segment_Intersect_ArrayList = True

            End If
        Next

L0:
    End Function

End Module
