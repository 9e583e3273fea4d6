' Builds, edits, converts, samples and draws a polyline of X/Y points kept in the PT array of
' SurfaceLine, along with per-stage arrays Property1, Property2, Property3 and IndexST. Points
' come in from paired coordinate arrays, from Dpoint arrays, or from a sloped line meeting the
' ground. Sort and ReverseIfRequired put them in ascending X, which is the order Y_Surface and the
' end-extension logic rely on. The stage arrays are kept in step by ResetPropertyNamesIndexST,
' CopyStageParameters and RemoveStage, and AddStage calls the first two in that order. Every
' drawing routine maps a point to the screen as origin + (X - Xmin)*ScaleX and origin + (Ymax -
' Y)*ScaleY, flipping Y so that larger values appear higher.
Imports HelixPile.ModMain
Partial Module ModBorings
    Partial Public Class SurfaceLine

        ''' <summary>
        ''' Copies the pairs into PT, sorts them by X, and can then pin the ends to Xmin and Xmax.
        ''' Yval must have at least as many elements as Xval. Example with Xmin = 1.0: a first X of
        ''' 2.0 is more than 0.5 away, so a new point (1.0, first Y) is inserted; a first X of 1.3
        ''' is simply moved to 1.0.
        ''' </summary>
        Public Sub GenerateFromXYvalues(ByRef Xval() As Double, ByRef Yval() As Double, ByRef UseXminXmax As Boolean, ByRef Xmin As Double, ByRef Xmax As Double)
            'Genera a partire da originale, eventualmente vincolando estremi
            Dim nP As Integer = Xval.GetUpperBound(0)
            Dim n As Integer
            Dim YYdummy As Double
            ReDim PT(nP)
            For n = 0 To nP
                PT(n).X = Xval(n)
                PT(n).Y = Yval(n)
            Next
            ' Sort has to run first, because the end checks below treat PT(0) and PT(nP) as the
            ' smallest and largest X.
            Sort()

            If UseXminXmax = True Then
                If PT(0).X > Xmin Then
                    If PT(0).X > Xmin + 0.5 Then
                        YYdummy = PT(0).Y
                        ' InsertPoint shifts every point up one place, so the added point sits at
                        ' index 0 with the old first Y, giving a flat extension to the left.
                        InsertPoint(Me, 0, Xmin, YYdummy)
                    Else
                        PT(0).X = Xmin   'modifica delle x
                    End If
                End If

                ' The upper bound is read again because an insertion at the start may have grown
                ' the array.
                nP = PT.GetUpperBound(0)
                If PT(nP).X < Xmax Then
                    ' Example with Xmax = 10: a last X of 9.2 is below 9.5, so a flat point (10,
                    ' last Y) is appended; a last X of 9.7 is just moved to 10.
                    If PT(nP).X < Xmax - 0.5 Then
                        YYdummy = PT(nP).Y
                        ReDim Preserve PT(nP + 1)
                        PT(nP + 1).X = Xmax
                        PT(nP + 1).Y = YYdummy
                    Else
                        PT(nP).X = Xmax   'modifica delle x
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Copies the points without sorting, so PT keeps whatever order the caller's array has.
        ''' </summary>
        Public Sub GenerateFromDpoints(ByRef MyDP() As MODgraphs.Dpoint)
            Dim n As Integer
            Dim nP As Integer = MyDP.GetUpperBound(0)
            ReDim PT(nP)
            For n = 0 To nP
                PT(n).X = MyDP(n).X
                PT(n).Y = MyDP(n).Y
            Next
        End Sub
        ''' <summary>
        ''' MyDP is ByRef and is replaced by a new array sized to match PT.
        ''' </summary>
        Public Sub PassToDpoints(ByRef MyDP() As MODgraphs.Dpoint)
            Dim n As Integer
            Dim nP As Integer = PT.GetUpperBound(0)
            ReDim MyDP(nP)
            For n = 0 To nP
                MyDP(n).X = PT(n).X
                MyDP(n).Y = PT(n).Y
            Next
        End Sub

        ''' <summary>
        ''' Makes MEL a two-point line that starts at (Xbase, Zbase) with slope tan(AngleRAD).
        ''' Find_Line_SurfaceIntersectionFromPoint fills in the second point against the ground
        ''' arrays, and its Boolean becomes the result. An error raised before the result is set
        ''' jumps to L0, so the function returns False.
        ''' </summary>
        Public Function Generate_SurfaceFromAngleAndPoint(ByRef MEL As SurfaceLine, ByRef AngleRAD As Double, ByRef Xbase As Double, ByRef Zbase As Double, ByRef Xground() As Double, ByRef Zground() As Double) As Boolean
            Dim PosSide As Boolean = True
            Dim LineInclination As Double = Math.Tan(AngleRAD)

            Dim PointingSide As Integer
            Dim InitialPointingSide As Integer

            On Error GoTo L0
            ReDim MEL.PT(1)
            ' A negative slope, for example AngleRAD = -0.3 giving tan ≈ -0.309, passes PosSide as
            ' False to the intersection search.
            If LineInclination < 0 Then
                PosSide = False
            End If

            MEL.PT(0).X = Xbase
            MEL.PT(0).Y = Zbase

            Generate_SurfaceFromAngleAndPoint = Find_Line_SurfaceIntersectionFromPoint(MEL.PT(0).X, MEL.PT(0).Y, LineInclination, MEL.PT(1).X, MEL.PT(1).Y, Xground, Zground, PosSide, PointingSide, InitialPointingSide)

            If Generate_SurfaceFromAngleAndPoint = True Then
                ' If the intersection lies at a smaller X than the base point (say base X 5, hit X
                ' 2), the two points are swapped so that PT(0) holds the smaller X.
                MEL.ReverseIfRequired()
            End If
L0:
        End Function


        ''' <summary>
        ''' Multiplies every coordinate by U.L and, if DoRound is set, rounds to U.rL decimals.
        ''' Math.Round rounds halves to even: X = 0.25 with U.L = 10 becomes 2.5, which rounds to 2
        ''' when U.rL = 0.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Dim n As Integer
            Dim N1 As Integer
            Dim ex As Exception
            Try
                N1 = PT.GetUpperBound(0)
                For n = 0 To N1
                    PT(n).X *= U.L
                    PT(n).Y *= U.L
                Next
            Catch ex
            End Try


            If DoRound = True Then
                Try
                    For n = 0 To N1
                        PT(n).X = Math.Round(PT(n).X, U.rL)
                        PT(n).Y = Math.Round(PT(n).Y, U.rL)
                    Next
                Catch ex
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Replaces the caller's S2 with a fresh SurfaceLine and copies the members into it element
        ''' by element. Only X and Y are copied for each point, so per-point DetectPath objects stay
        ''' behind, and the copy builds its own on its next GenerateDetectionPaths.
        ''' </summary>
        Public Sub Copy(ByRef S2 As SurfaceLine)
            S2 = New SurfaceLine

            Dim n As Integer
            Dim N1 As Integer
            Dim ex As Exception
            Try
                ' When PT is Nothing, the point copy is skipped and the other members are still
                ' copied.
                If PT Is Nothing = True Then GoTo L0
                N1 = PT.GetUpperBound(0)
                ' An empty source array, with upper bound -1, leaves the copy's PT set to Nothing
                ' rather than an empty array.
                If N1 >= 0 Then
                    ReDim S2.PT(N1)
                    For n = 0 To N1
                        S2.PT(n).X = PT(n).X
                        S2.PT(n).Y = PT(n).Y
                    Next
                Else
                    Try
                        S2.PT = Nothing
                    Catch ex
                    End Try
                End If
            Catch ex
                S2.PT = Nothing
            End Try
L0:
            S2.MyName = MyName
            S2.Index = Index
            S2.UseAllStages = UseAllStages
            S2.OCR = OCR

            If IndexST Is Nothing = True Then
                S2.IndexST = Nothing
            Else
                N1 = IndexST.GetUpperBound(0)
                ReDim S2.IndexST(N1)
                For n = 0 To N1
                    S2.IndexST(n) = IndexST(n)
                Next
            End If
            S2.GeneralType = GeneralType

            For n = 0 To 2
                ' Blank names are filled with "Propery " & n (for example "Propery 1") on the
                ' source as well as on the copy.
                If PropertyNames(n) = "" Then PropertyNames(n) = "Propery " & n
                S2.PropertyNames(n) = PropertyNames(n)
            Next
            S2.ParametersUsed = ParametersUsed

            ' Only Property1 is checked for Nothing, and its bound sizes all three copies, so
            ' Property2 and Property3 must be at least as long.
            If Property1 Is Nothing = True Then
                S2.Property1 = Nothing
                S2.Property2 = Nothing
                S2.Property3 = Nothing
            Else
                N1 = Property1.GetUpperBound(0)
                ReDim Preserve S2.Property1(N1)
                ReDim Preserve S2.Property2(N1)
                ReDim Preserve S2.Property3(N1)
                For n = 0 To N1
                    S2.Property1(n) = Property1(n)
                    S2.Property2(n) = Property2(n)
                    S2.Property3(n) = Property3(n)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Shared-style overload that forwards to S1.Copy; S2 ends up as a new object.
        ''' </summary>
        Public Sub Copy(ByRef S1 As SurfaceLine, ByRef S2 As SurfaceLine)
            S1.Copy(S2)
        End Sub

        Public Sub AddStage(ByRef nST As Integer)
            'Da Chiamare Quando si fa AddStage per il Deep Analysis
            'nST è il numero del nuovo stage, quindi va tolto 1 a nST = numero degli stage vecchio più uno
            ResetPropertyNamesIndexST(nST)
            ' Resizing has to come first. With stages 0..2 and nST = 3, the arrays grow to 0..3
            ' and index 3 then receives index 2's values. Without the resize, the writes would
            ' fail and be skipped silently.
            CopyStageParameters(nST - 1, nST)
        End Sub


        Public Sub RemoveStage(ByRef iST As Integer)
            'Qui iST è l'indice dello stage da eliminare
            On Error Resume Next
            Array_RemoveItem(Property1, iST)
            Array_RemoveItem(Property2, iST)
            Array_RemoveItem(Property3, iST)
            Array_RemoveItem(IndexST, iST)
        End Sub

        Public Sub CopyStageParameters(ByRef iST1 As Integer, ByRef iST2 As Integer)
            'Va usato quando e dopo che si fa: 1) aggiungi stage Oppure 2) Duplica stage
            'iST1 è indice dell'stage originale
            'iST2 è indice del secondo, ovvero il nuovo o duplicato

            On Error Resume Next

            Property1(iST2) = Property1(iST1)
            Property2(iST2) = Property2(iST1)
            Property3(iST2) = Property3(iST1)
            IndexST(iST2) = IndexST(iST1)
        End Sub

        ''' <summary>
        ''' Grows PT by one, shifts the tail up, then writes the new point. Example: [a,b,c] with
        ''' iIns = 1 goes [a,b,c,_] → [a,b,b,c] → [a,new,b,c], and iIns equal to the old count
        ''' appends. Points are not re-sorted, so the caller must choose iIns to keep X ascending.
        ''' </summary>
        Public Sub InsertPoint(ByRef SL As SurfaceLine, ByRef iIns As Integer, ByRef Xtemp As Double, ByRef Ytemp As Double)
            On Error Resume Next

            Dim n As Integer
            Dim nP As Integer
            nP = SL.PT.GetUpperBound(0)
            nP = nP + 1
            ReDim Preserve SL.PT(nP)
            For n = nP To iIns + 1 Step -1
                SL.PT(n) = SL.PT(n - 1)
            Next
            SL.PT(iIns).X = Xtemp
            SL.PT(iIns).Y = Ytemp
        End Sub


        ''' <summary>
        ''' Shifts the points after iIns down one place and drops the last slot. Example: [a,b,c]
        ''' with iIns = 0 goes [b,c,c] → [b,c]. Removing the only point sets PT to Nothing rather
        ''' than leaving an empty array.
        ''' </summary>
        Public Sub RemovePoint(ByRef SL As SurfaceLine, ByRef iIns As Integer)
            On Error GoTo L0

            Dim n As Integer
            Dim nP As Integer
            nP = SL.PT.GetUpperBound(0)
            If nP = 0 And iIns = 0 Then
                SL.PT = Nothing
            Else
                For n = iIns To nP - 1
                    SL.PT(n) = SL.PT(n + 1)
                Next
                ReDim Preserve SL.PT(nP - 1)
            End If
L0:
        End Sub

        ''' <summary>
        ''' Fills a SoilText(column, row) grid and hands it to DrawTableGR. Rows 0 and 1 hold
        ''' headings and units, and row iLy + 2 holds layer line iLy. Columns 0..5 are always
        ''' filled, and columns 6..8 are added when stage 0 uses springs. Each row has its own
        ''' brush: MyFcolor for the two header rows and the soil's color for layer rows.
        ''' </summary>
        Public Sub DrawSoilPropertyTable(ByRef g As Graphics,
                                  ByRef DS As DesignSection,
                                  ByRef MyN As Integer,  'é il numero di stage
                                  ByVal MyXo As Integer, ByVal MyZo As Integer,
                                  ByRef MyI As ProjectInformation,
                                  ByRef MyG As GraphSetting,
                                  ByRef MyFont As Font,
                                  ByRef MyFcolor As Color,
                                  ByRef Soils As List(Of Soil))

            Dim SoilText(,) As String
            Dim myfont1 As New Font(MyFont.FontFamily, 6, FontStyle.Regular)

            Dim iLy As Integer
            Dim N As Integer 'number of variables
            Dim NL As Integer  'number of layers

            Dim c As String
            Dim Fr As String
            Dim su As String
            Dim dubString As String = ""

            'Prepare Layer Line Data-----------------------------
            N = 5
            ' Select Case True runs the first Case whose expression is True, so this acts as an If
            ' on stage 0's UseSprings, not on stage MyN.
            Select Case True
                Case DS.Stages(0).UseSprings
                    N += 3
            End Select


            ' One more than the layer count, so the last layer's row index iLy + 2 equals NL.
            NL = DS.LayerLines.Count + 1
            ReDim SoilText(N, NL)
            Dim bg() As Brush
            ReDim bg(NL)
            bg(0) = New SolidBrush(MyFcolor)
            '---------------------------------------------------
            Dim io As Integer = 0
            SoilText(0, io) = "Soil"
            SoilText(1, io) = GREEK_GAMMA & "t"
            SoilText(2, io) = "c'"
            SoilText(3, io) = "Su"
            SoilText(4, io) = GREEK_PHI & "'"
            SoilText(5, io) = "OCR"
            '---------------------------------------------------
            io = 1
            bg(1) = New SolidBrush(MyFcolor)
            SoilText(0, io) = "Name"
            SoilText(1, io) = "(" & DS.ProjectInfo.UnitDS & ")"
            SoilText(2, io) = "(" & DS.ProjectInfo.UnitC & ")"
            SoilText(3, io) = "(" & DS.ProjectInfo.UnitC & ")"
            SoilText(4, io) = "(deg)"
            SoilText(5, io) = " "

            Dim dirainedString As String
            For iLy = 0 To DS.LayerLines.Count - 1
                dirainedString = ""
                io = iLy + 2
                Dim idxSoil As Integer = DS.LayerLines(iLy).ReturnMyIndex(DS.LayerLines(iLy), MyN)
                bg(io) = New SolidBrush(Soils(idxSoil).Color)
                ' Rounded numbers are stored into String variables through implicit conversion,
                ' formatted with the current culture.
                c = Math.Round(Soils(idxSoil).c, 2)
                su = Math.Round(Soils(idxSoil).Su, 2)

                Fr = Math.Round(Soils(idxSoil).FR, 1)
                ' For SoilType 1, c is shown as " - ". Analysis modes 0 and 1 show friction 0,
                ' while mode 2 shows 0 only for soils flagged IsUndrained, and the name gets a
                ' matching suffix. Any other mode leaves the rounded angle with no suffix. Every
                ' other soil type shows Su as " - ".
                If Soils(idxSoil).SoilType = 1 Then
                    c = " - "
                    Select Case DS.Stages(MyN).UndrainedAnalysis
                        Case 0
                            'Drained
                            dirainedString = " (DR.)"
                            Fr = 0
                        Case 1
                            'Undarained
                            dirainedString = " (UND.)"
                            Fr = 0
                        Case 2
                            'Both
                            If Soils(idxSoil).IsUndrained = True Then
                                Fr = 0
                                dirainedString = " (UND.)"
                            Else
                                dirainedString = " (DR.)"
                                'OK
                            End If
                    End Select
                Else
                    su = " - "

                End If

                SoilText(0, io) = Soils(idxSoil).Name & dirainedString
                SoilText(1, io) = Math.Round(Soils(idxSoil).gt, 2)
                SoilText(2, io) = c
                SoilText(3, io) = su
                SoilText(4, io) = Fr
                ' OCR is taken from the layer line itself, not from the soil, and rounded to 3
                ' decimals.
                SoilText(5, io) = Math.Round(DS.LayerLines(iLy).OCR, 3)

            Next
            '------------------------------------------------------------------------
            Dim ib As Integer = 6
            Dim ie As Integer
            ie = ib
            'Verify number of values 
            Select Case True
                Case DS.Stages(0).UseSprings
                    io = 0
                    SoilText(ib, io) = "FrCV"
                    SoilText(ib + 1, io) = "FrPK"
                    SoilText(ib + 2, io) = "Elastic param."
                    io = 1
                    SoilText(ib, io) = "(deg)"
                    SoilText(ib + 1, io) = "(deg)"
                    SoilText(ib + 2, io) = "E= " & DS.ProjectInfo.UnitS & ", Kvc= " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3"
                    For iLy = 0 To DS.LayerLines.Count - 1
                        ib = ie
                        io = iLy + 2
                        Dim iSoil As Integer = DS.LayerLines(iLy).ReturnMyIndex(DS.LayerLines(iLy), MyN)
                        If Soils(iSoil).SoilType = 1 Then
                            SoilText(ib, io) = Math.Round(Soils(iSoil).FRcv, 1)
                            SoilText(ib + 1, io) = Math.Round(Soils(iSoil).FRpeak, 1)
                        Else
                            SoilText(ib, io) = "-"
                            SoilText(ib + 1, io) = "-"
                        End If
                        dubString = " "
                        ' The last column depends on the soil model. For model 2 with f = 20000
                        ' and rEur = 3, it reads "kvc= 20000, kur= 60000". Models other than 0..3
                        ' leave a single space.
                        Select Case Soils(iSoil).Model
                            Case 0
                                dubString = "E= " & Math.Round(Soils(iSoil).E, 0) & ", rEur= " & Math.Round(Soils(iSoil).rEur, 2)
                            Case 1
                                dubString = "E= " & Math.Round(Soils(iSoil).E, 0) & ", rEur=" & Math.Round(Soils(iSoil).rEur, 2) & " e= " & Math.Round(Soils(iSoil).m, 3)
                            Case 2
                                dubString = "kvc= " & Math.Round(Soils(iSoil).f, 0) & ", kur= " & Math.Round((Soils(iSoil).f * Soils(iSoil).rEur), 0)
                            Case 3
                                dubString = "Eu= " & Math.Round(Soils(iSoil).Eu, 0) & " " & DS.ProjectInfo.UnitS
                        End Select
                        SoilText(ib + 2, io) = dubString
                    Next
                    N = 9
                    ib = 9
                    ie = 9
            End Select


            DrawTableGR(g, True, 0, 0, 1, MyXo, MyZo, SoilText, False,
                                  "Soil properties", 6, 300, MyFont, myfont1, True, bg, MyFcolor, DS.CustomSoilLineTablePosition)
            ' The small font and every row brush are created in this method, so they are disposed
            ' once the table has been drawn.
            myfont1.Dispose()
            For Each b As Brush In bg
                If b IsNot Nothing Then b.Dispose()
            Next


        End Sub

        Public Sub Draw(ByRef g As Graphics, ByVal MyXo As Integer, ByVal MyZo As Integer, ByRef MyI As ProjectInformation, ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting, ByRef MyFont As Font)
            ' Passes PT and its upper bound to DrawDataSeries, which does all the drawing.
            Dim nP As Integer = PT.GetUpperBound(0)
            DrawDataSeries(g, MyXo, MyZo, MyD, MyG, PT, nP, MyFont)
        End Sub

        ''' <summary>
        ''' Strokes the points as one GraphicsPath with MyPen. A segment is added only when its
        ''' rounded screen X differs from the previous one, yet the previous point still advances.
        ''' Example with Xo = 50, Xmin = 0, ScaleX = 10: X = 2.0 maps to 70 and X = 2.04 maps to
        ''' 70.4 → 70, so that step is skipped. Any error jumps to L0, where the path is still
        ''' disposed.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics,
                        ByVal Xo As Integer,
                        ByVal Zo As Integer,
                        ByRef MyG As GraphSetting,
                        ByRef MyPen As Pen)

            Dim i As Integer
            On Error GoTo L0

            Dim myPath As New System.Drawing.Drawing2D.GraphicsPath

            Dim np As Integer = PT.GetUpperBound(0)

            Dim xpOLD As Integer = CInt(Xo + (PT(0).X - MyG.Xmin) * MyG.ScaleX)
            Dim ZpOLD As Integer = CInt(Zo + (MyG.Ymax - PT(0).Y) * MyG.ScaleY)
            Dim xP As Integer
            Dim ZP As Integer
            For i = 1 To np
                xP = CInt(Xo + (PT(i).X - MyG.Xmin) * MyG.ScaleX)
                ZP = CInt(Zo + (MyG.Ymax - PT(i).Y) * MyG.ScaleY)
                If xP <> xpOLD Then
                    myPath.AddLine(xpOLD, ZpOLD, xP, ZP)
                End If
                xpOLD = xP
                ZpOLD = ZP
            Next
            g.DrawPath(MyPen, myPath)

L0:
            If myPath IsNot Nothing Then myPath.Dispose()
            Return
        End Sub

        ''' <summary>
        ''' Maps each point to screen coordinates and puts DP's handle on the first point. DP.GRP is
        ''' rebuilt as the polyline widened by a 2-pixel pen, which gives a band around the line
        ''' rather than a thin stroke. Each point also gets its own detection path, created on first
        ''' use with nDES and its index and regenerated on every call.
        ''' </summary>
        Public Sub GenerateDetectionPaths(ByRef Xo As Integer,
                                          ByRef Yo As Integer,
                                          ByRef MyG As GraphSetting,
                                          ByRef DP As MOD_NewDrawingFunctions.DetectionPath,
                                          ByRef MyD As DataSeriesSettings,
                                          ByRef nDES As Integer,
                                          ByRef g As Graphics)
            Dim nP As Integer
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim Xmin As Double = MyG.Xmin
            Dim Ymax As Double = MyG.Ymax
            Dim n As Integer

            nP = PT.GetUpperBound(0)
            Dim pD(nP) As Point
            For n = 0 To nP
                pD(n).X = CInt(Xo + (PT(n).X - Xmin) * ScaleX)
                pD(n).Y = CInt(Yo + (Ymax - PT(n).Y) * ScaleY)
            Next
            DP.Handle.X = pD(0).X
            DP.Handle.Y = pD(0).Y

            If DP.GRP Is Nothing Then DP.GRP = New Drawing2D.GraphicsPath

            Dim myPen As New Pen(Color.Black, 2)
            ' Reset clears the previous figure so that a reused path reflects only the current
            ' points and scale.
            DP.GRP.Reset()
            DP.GRP.AddLines(pD)

            DP.GRP.Widen(myPen)
            myPen.Dispose()
            DP.GRP.CloseFigure()
            Try
                For n = 0 To nP
                    ' PT elements are written in place, so each point's DetectPath survives
                    ' between calls and is only regenerated. Any exception in this loop is
                    ' swallowed.
                    If PT(n).DetectPath Is Nothing Then
                        PT(n).DetectPath = New DetectionPath(nDES, 0, n, Nothing)
                    End If
                    PT(n).DetectPath.GenerateFromPoint(g, MyD, MyG, PT(n).X, PT(n).Y, Xo, Yo, PT(n).DetectPath)
                Next
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Returns Y at X by linear interpolation along PT, holding the end Y values flat outside
        ''' the X range, so it needs ascending X. Example with (0,10),(4,6): X = 1 gives slope -1
        ''' and returns 9, while X = -2 returns 10. A zero-width segment (two equal X values) can
        ''' never satisfy X &gt; a And X &lt;= a, so its slope is never computed.
        ''' </summary>
        Public Function Y_Surface(ByRef X As Double) As Double
            Dim nP As Integer
            Dim rslope As Double
            Dim i As Integer
            nP = PT.GetUpperBound(0)
            If X <= PT(0).X Then
                Y_Surface = PT(0).Y
            ElseIf X >= PT(nP).X Then
                Y_Surface = PT(nP).Y

            Else
                Y_Surface = PT(0).Y

                For i = 0 To nP - 1
                    If X > PT(i).X And X <= PT(i + 1).X Then
                        rslope = (PT(i + 1).Y - PT(i).Y) / (PT(i + 1).X - PT(i).X)
                        Y_Surface = PT(i).Y + rslope * (X - PT(i).X)
                        Exit For
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Exchange sort by ascending X in O(n²). Only X and Y are swapped together, so any other
        ''' member of a point, such as its DetectPath, stays at its index. If PT is Nothing, the
        ''' caught exception leaves it untouched.
        ''' </summary>
        Public Sub Sort()
            Dim i As Integer
            Dim J As Integer
            Dim Nptot As Integer
            Dim ex As Exception

            Try
                Nptot = PT.GetUpperBound(0)
                For i = 0 To Nptot - 1
                    For J = i + 1 To Nptot
                        If PT(i).X > PT(J).X Then
                            SwapValues(PT(i).X, PT(J).X)
                            SwapValues(PT(i).Y, PT(J).Y)
                        End If
                    Next
                Next
            Catch ex

            End Try

        End Sub

        ''' <summary>
        ''' Compares only the two end points and reverses whole elements, which suits lines sorted
        ''' in either direction, such as two-point lines.
        ''' </summary>
        Public Sub ReverseIfRequired()
            Dim Nptot As Integer
            Dim ex As Exception

            Try
                Nptot = PT.GetUpperBound(0)
                If PT(0).X > PT(Nptot).X Then
                    Array.Reverse(PT)
                End If

            Catch ex

            End Try

        End Sub

        ''' <summary>
        ''' A negative nST clears all four stage arrays. Otherwise each array is resized to upper
        ''' bound nST, keeping its existing entries, and shrinking drops trailing stages.
        ''' </summary>
        Public Sub ResetPropertyNamesIndexST(ByRef nST As Integer)
            'need to use this sub also when nST=-1
            On Error Resume Next
            If nST < 0 Then
                Property1 = Nothing
                Property2 = Nothing
                Property3 = Nothing
                IndexST = Nothing
            Else
                ReDim Preserve IndexST(nST)
                ReDim Preserve Property1(nST)
                ReDim Preserve Property2(nST)
                ReDim Preserve Property3(nST)
            End If
        End Sub

        ''' <summary>
        ''' Copies NN into separate X and Y arrays, has HelixPile.Mod_Math.Offset_Path compute
        ''' offset coordinates at OffSetXYplane, and writes them into NVF, resized to NN's length.
        ''' PT is not touched. i and c are declared Object, so indexing and loop arithmetic on them
        ''' are late-bound. Any exception is swallowed, which may leave NVF as it was.
        ''' </summary>
        Public Sub Offset_PathXY(
                           ByRef NN() As MODgraphs.Dpoint,
                           ByRef NVF() As MODgraphs.Dpoint,
                           ByRef OffSetXYplane As Double,
                           ByVal OpenPathB As Boolean
                           )

            Dim X() As Double
            Dim Y() As Double
            Dim VectorX() As Double
            Dim VectorY() As Double
            Dim i, c As Object


            Try
                c = NN.GetUpperBound(0)

                ReDim X(c), Y(c), VectorX(c), VectorY(c)

                For i = 0 To c
                    X(i) = NN(i).X : Y(i) = NN(i).Y
                Next
                HelixPile.Mod_Math.Offset_Path(X, Y, VectorX, VectorY, OffSetXYplane, OpenPathB)
                ReDim Preserve NVF(c)
                For i = 0 To c
                    NVF(i).X = VectorX(i) : NVF(i).Y = VectorY(i)
                Next
            Catch ex As Exception
            End Try


        End Sub

    End Class

End Module
