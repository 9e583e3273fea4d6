' Builds an equivalent soil column at a horizontal position X from the surface lines of a design
' section, and holds a surface line's own stage lookup, text serialization and point picking and
' editing. The column is kept as parallel arrays: elevations listed from the top down, the layer
' index of the zone beneath each elevation, and an OCR per entry. Each line's crossings with the
' vertical at X come from Y_Line and are merged in by InsertMultizone, which uses InsertZone,
' AlignZoneOCR and SetZoneBelowEL. The merged arrays then become boring layers, or are
' interpolated to give a property or pore pressure at depth Z. ToString and FromString must agree
' field by field and on the version thresholds.
Partial Module ModBorings
    Partial Public Class SurfaceLine
        ''' <summary>
        ''' Starts from SL.Index and, when UseAllStages is set and IndexST exists, takes the stage
        ''' entry for MyN instead; a stage past the end of IndexST uses the last entry.
        ''' </summary>
        Public Function ReturnMyIndex(ByRef SL As SurfaceLine, ByRef MyN As Integer) As Integer
            '*******************************************************************************
            'This sub is meant to return the correct stage index of the current surface line. 
            '*******************************************************************************
            Dim MyI As Integer
            MyI = SL.Index
            If SL.UseAllStages = True Then
                If SL.IndexST Is Nothing = False Then
                    'Set the correct stage... (what if the stage has been deleted?)
                    Dim n As Integer
                    ' Example: IndexST holds entries 0..2 and MyN = 5, so n = Math.Min(5, 2) = 2
                    ' and IndexST(2) is returned.
                    n = Math.Min(MyN, SL.IndexST.GetUpperBound(0))
                    MyI = SL.IndexST(n)
                End If
            End If
            Return MyI
        End Function
        '**************************************************************************************
        '**************************************************************************************
        'General Boring Functions
        '**************************************************************************************
        '**************************************************************************************
        Public Function GenerateEquivalentBoringAtX(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef Btemp As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_BoringClass.Boring
            '**************************************************************************************
            'this sub is meant to generate a temporary boring from the intersection of all soil
            'stratigraphies across the design section. This is useful to plot all stratigraphies as in 
            '**************************************************************************************
            If Btemp Is Nothing Then Btemp = New MOD_BoringClass.Boring(True, False)
            Dim N As Integer = DS.LayerLines.Count - 1
            Dim nL As Integer
            Dim nL1 As Integer
            ' Zinter, LIndex and OCRT stay in step: entry k holds an elevation, the soil index of
            ' the zone below it and that zone's OCR, and InsertMultizone resizes all three
            ' together.
            Dim Zinter(0) As Double
            Dim LIndex(0) As Integer
            Dim ZintA() As Double
            Dim OCRT(0) As Double
            nL = 0
            Zinter(nL) = DS.LayerLines(nL).Y_Surface(X)
            LIndex(nL) = DS.LayerLines(nL).ReturnMyIndex(DS.LayerLines(nL), MyN)
            ' Only this first OCR is raised to at least 1; the OCRs of lines inserted later are
            ' passed through unchanged.
            OCRT(nL) = Math.Max(DS.LayerLines(nL).OCR, 1)
            For nL = 1 To N
                ' Lines that do not cross the vertical at X are skipped, and ZintA is only read
                ' after a True result.
                If Y_Line(DS.LayerLines(nL), X, ZintA) = True Then
                    nL1 = DS.LayerLines(nL).ReturnMyIndex(DS.LayerLines(nL), MyN)
                    ' A later line overwrites the zones of earlier lines wherever they overlap, so
                    ' the order of DS.LayerLines decides which layer wins.
                    Call InsertMultizone(Zinter, LIndex, ZintA, nL1, OCRT, DS.LayerLines(nL).OCR)
                End If
            Next nL
            ' After the merge, the column holds N + 1 elevations, and each one becomes a boring
            ' layer.
            N = Zinter.GetUpperBound(0)
            Dim nZ As Integer = N + 1
            Btemp.MyLayers.Clear()
            Btemp.MyLayers.Add(New MOD_BoringClass.SoilLayer) 'Layers start from 1
            Dim ySurface As Double = Y_SurfaceGeneral(MyN, X, DS)
            ' The top elevation is raised to the general surface when that lies higher, so the
            ' first layer reaches the ground surface; it is never lowered.
            Zinter(0) = Math.Max(Zinter(0), ySurface)
            For nL = 1 To N + 1
                nZ = nL - 1
                Btemp.MyLayers.Add(New MOD_BoringClass.SoilLayer)
                ' Boring layer nL takes column entry nL - 1, because index 0 of MyLayers is a
                ' placeholder.
                Btemp.MyLayers(nL).EL = Zinter(nZ)
                Btemp.MyLayers(nL).LayerIndx = LIndex(nZ)
                ' Ko first takes the soil's normally consolidated value and is then replaced below
                ' by Ko_nOCR, which uses the layer's OCR.
                Btemp.MyLayers(nL).Ko = MySoils(LIndex(nZ)).KoNC
                Btemp.MyLayers(nL).OCR = OCRT(nZ)
                Btemp.MyLayers(nL).Ko = Ko_nOCR(MySoils(LIndex(nZ)), Btemp.MyLayers(nL).OCR)
            Next nL

            ' The same Btemp object is also handed back through the ByRef argument, and its old
            ' layers were cleared above.
            Return Btemp
        End Function
        ''' <summary>
        ''' Same merge as GenerateEquivalentBoringAtX, except the caller supplies the surface
        ''' elevation and nothing is returned apart from the ByRef Btemp.
        ''' </summary>
        Public Sub GenerateEquivalentBoringAtX_SpecificEL(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef Btemp As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef ySurface As Double)
            '**************************************************************************************
            'this sub is meant to generate a temporary boring from the intersection of all soil
            'stratigraphies across the design section. This is useful to plot all stratigraphies as in 
            '**************************************************************************************
            If Btemp Is Nothing Then Btemp = New MOD_BoringClass.Boring(True, False)
            Dim N As Integer = DS.LayerLines.Count - 1
            Dim nL As Integer
            Dim nL1 As Integer
            Dim Zinter(0) As Double
            Dim LIndex(0) As Integer
            Dim ZintA() As Double
            Dim OCRT(0) As Double
            nL = 0
            Zinter(nL) = DS.LayerLines(nL).Y_Surface(X)
            LIndex(nL) = DS.LayerLines(nL).ReturnMyIndex(DS.LayerLines(nL), MyN)
            OCRT(nL) = Math.Max(DS.LayerLines(nL).OCR, 1)
            For nL = 1 To N
                If Y_Line(DS.LayerLines(nL), X, ZintA) = True Then
                    nL1 = DS.LayerLines(nL).ReturnMyIndex(DS.LayerLines(nL), MyN)
                    Call InsertMultizone(Zinter, LIndex, ZintA, nL1, OCRT, DS.LayerLines(nL).OCR)
                End If
            Next nL
            N = Zinter.GetUpperBound(0)
            Dim nZ As Integer = N + 1
            Btemp.MyLayers.Clear()
            Btemp.MyLayers.Add(New MOD_BoringClass.SoilLayer) 'Layers start from 1
            Dim ysi As Double = ySurface
            ' The given ySurface only raises the top elevation; a value below the first line's
            ' surface leaves it as it is.
            Zinter(0) = Math.Max(Zinter(0), ysi)
            For nL = 1 To N + 1
                nZ = nL - 1
                Btemp.MyLayers.Add(New MOD_BoringClass.SoilLayer)
                Btemp.MyLayers(nL).EL = Zinter(nZ)
                Btemp.MyLayers(nL).LayerIndx = LIndex(nZ)
                ' Unlike GenerateEquivalentBoringAtX, Ko is left at KoNC here and is not adjusted
                ' for OCR.
                Btemp.MyLayers(nL).Ko = MySoils(LIndex(nZ)).KoNC
                Btemp.MyLayers(nL).OCR = OCRT(nZ)
            Next nL

        End Sub
        ''' <summary>
        ''' Runs the same merge but records the position of each layer line in DS.LayerLines instead
        ''' of its soil index; the result leaves only through the ByRef LIndex, and the elevations
        ''' are discarded.
        ''' </summary>
        Public Sub GenerateEquivalentBoringLayerLineIndexesAtX(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef MySoils As List(Of MODsoils.Soil), ByRef LIndex() As Integer)
            '**************************************************************************************
            'this sub is meant to generate a temporary boring from the intersection of all soil
            'stratigraphies across the design section. This is useful to plot all stratigraphies as in 
            '**************************************************************************************
            Dim N As Integer = DS.LayerLines.Count - 1
            Dim nL As Integer
            Dim nL1 As Integer
            Dim Zinter(0) As Double
            ReDim LIndex(0)
            Dim ZintA() As Double
            Dim OCRT(0) As Double
            nL = 0
            Zinter(nL) = DS.LayerLines(nL).Y_Surface(X)
            ' The top zone is tagged with position 0, the first layer line, and not with a soil
            ' index.
            LIndex(nL) = 0
            For nL = 1 To N
                If Y_Line(DS.LayerLines(nL), X, ZintA) = True Then
                    nL1 = nL
                    ' An OCR of 1 is passed only to satisfy InsertMultizone; OCRT is never read
                    ' afterwards.
                    Call InsertMultizone(Zinter, LIndex, ZintA, nL1, OCRT, 1)
                End If
            Next nL
        End Sub
        ''' <summary>
        ''' Fills Zinter with every elevation where the polyline PT crosses the vertical at X, sorts
        ''' them, and returns whether there was any crossing; a line that folds back gives several
        ''' values.
        ''' </summary>
        Public Function Y_Line(ByRef S As SurfaceLine, ByRef X As Double, ByRef Zinter() As Double) As Boolean
            '******************************************************************************************
            'This sub returns the y coordinatied of the intersection point between the Surface Line
            'and the vertical at coordinatex Xs
            '******************************************************************************************
            Dim nFound As Boolean = False
            Dim n As Integer = -1 'Index of the Zinter() array
            Dim Z1 As Double 'a possible solution to the polynomial
            Dim xMin As Double 'minimum of two extremes
            Dim xMax As Double 'maximum of two extremes
            For I = 0 To S.PT.GetUpperBound(0) - 1
                xMin = Math.Min(S.PT(I).X, S.PT(I + 1).X)
                xMax = Math.Max(S.PT(I).X, S.PT(I + 1).X)
                ' The range is half-open, so a shared vertex is counted once and vertical segments
                ' never match. Example: points (0,10),(5,8),(10,12) at X = 5 fail [0,5) and match
                ' [5,10), giving 8.
                If xMin <= X And X < xMax Then 'Then the X coordinate is in the domanin of the considered segment of stratigraphy
                    n = n + 1
                    'Zinter length   
                    ReDim Preserve Zinter(n)
                    'now find value of the straight line at X
                    Z1 = MOD_Math.Find_VALinBetweenX(X, S.PT(I), S.PT(I + 1))
                    Zinter(n) = Z1
                    nFound = True
                End If
            Next
            ' The sort puts the crossings in the order that InsertMultizone reads as top/bottom
            ' pairs.
            If nFound = True Then Call MOD_Math.Array_Sort(Zinter, True)
            ' When False is returned, Zinter has not been touched and still holds whatever the
            ' caller passed in.
            Return nFound
        End Function
        ''' <summary>
        ''' Merges one line's crossings into the column. Consecutive crossings pair up as the top
        ''' and bottom of a zone of layer IndexNew1, and an unpaired last crossing makes that layer
        ''' continue to the bottom.
        ''' </summary>
        Public Sub InsertMultizone(ByRef EL() As Double, ByRef LI() As Integer, ByRef Zint() As Double, ByRef IndexNew1 As Integer, ByRef OCR1() As Double, ByRef OCRVal As Double)
            Dim I As Integer
            Dim J As Integer
            Dim J1 As Integer
            Dim ELold() As Double
            Dim OCRold() As Double
            J = Zint.GetUpperBound(0)
            ' A single crossing has no partner, so everything below it becomes the new layer.
            If J = 0 Then
                Call SetZoneBelowEL(EL, LI, Zint(0), IndexNew1, OCRVal, OCR1)
            Else
                J1 = J / 2
                ' Example: five crossings (J = 4) give zones (0,1) and (2,3), and then Zint(4)
                ' sets the layer below itself.
                For I = 0 To J - 1 Step 2
                    ' Copies are taken before InsertZone changes EL, so AlignZoneOCR can still
                    ' find which old zone each new elevation fell in.
                    ELold = CType(EL.Clone(), Double())
                    OCRold = CType(OCR1.Clone(), Double())
                    Call InsertZone(EL, LI, Zint(I), Zint(I + 1), IndexNew1)
                    Call AlignZoneOCR(ELold, OCRold, EL, OCR1, Zint(I), Zint(I + 1), OCRVal)
                Next I
                ' When IsEven(J) holds, the crossing count J + 1 is odd and the last crossing is
                ' left unpaired.
                If IsEven(J) Then Call SetZoneBelowEL(EL, LI, Zint(J), IndexNew1, OCRVal, OCR1)
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds OCR1 to match the new EL: points in (ZBOT, ZTOP] take OCRVal, and every other
        ''' point keeps the OCR of the old zone it lies in.
        ''' </summary>
        Private Sub AlignZoneOCR(ByRef ELold() As Double, ByRef OCRold() As Double, ByRef EL() As Double, ByRef OCR1() As Double, ByVal ZTOP As Double, ByVal ZBOT As Double, ByVal OCRVal As Double)
            Dim k As Integer
            Dim j As Integer
            Dim jz As Integer
            ' Without Preserve the old values are lost here, which is why the caller passes OCRold
            ' as a separate copy.
            ReDim OCR1(EL.GetUpperBound(0))
            For k = 0 To EL.GetUpperBound(0)
                If EL(k) <= ZTOP And EL(k) > ZBOT Then
                    OCR1(k) = OCRVal
                Else
                    jz = 0
                    For j = 0 To ELold.GetUpperBound(0)
                        ' ELold runs from the top down, so the last j that qualifies is the
                        ' deepest old elevation at or above EL(k), and that is the zone containing
                        ' it; jz stays 0 if none qualifies.
                        If ELold(j) >= EL(k) Then jz = j
                    Next j
                    OCR1(k) = OCRold(jz)
                End If
            Next k
        End Sub
        ''' <summary>
        ''' Inserts ZTOP and ZBOT into EL and LI, marks the zone between them as IndexN1 and sets
        ''' the zone below ZBOT back to the layer it cut into. The OCR array is left for the caller.
        ''' </summary>
        Public Sub InsertZone(ByRef EL() As Double, ByRef LI() As Integer, ByRef ZTOP As Double, ByRef ZBOT As Double, ByRef IndexN1 As Integer)
            Dim ZT As Integer 'position of the top zone point
            Dim ZB As Integer
            Dim I As Integer
            Dim IndexN As Integer
            Dim MyLast As Integer
            ' The layer index of the top zone is kept for the case where the new zone begins at
            ' the very top.
            IndexN = LI(0)
            MyLast = EL.GetUpperBound(0)
            ZT = -1
            ' A top at or above the whole column becomes the new first point.
            If ZTOP >= EL(0) Then
                ZT = 0
                Mod_Math.Array_InsertPoint(EL, ZTOP, 0)
                Mod_Math.Array_InsertPoint(LI, IndexN1, 0)
            ElseIf ZTOP <= EL(MyLast) Then 'negligeable
                MyLast = MyLast + 1
                ReDim Preserve EL(MyLast)
                ReDim Preserve LI(MyLast)
                EL(MyLast) = ZTOP
                LI(MyLast) = IndexN1
                ZT = MyLast
            Else
                ' Otherwise the crossing falls between EL(I) and EL(I + 1), and ZT records I.
                For I = 0 To MyLast - 1
                    If EL(I) >= ZTOP And EL(I + 1) < ZTOP Then
                        Array_InsertPoint(EL, ZTOP, I)
                        Array_InsertPoint(LI, IndexN1, I)
                        ZT = I
                        Exit For
                    End If
                Next I
            End If

            MyLast = EL.GetUpperBound(0)
            If ZBOT >= EL(0) Then
                Array_InsertPoint(EL, ZBOT, 0)
                ' -1 marks the bottom point for now; the fix-up below gives it a real layer index.
                Array_InsertPoint(LI, -1, 0)
                ZB = 0

            ElseIf ZBOT <= EL(MyLast) Then 'negligeable
                MyLast = MyLast + 1
                ReDim Preserve EL(MyLast)
                ReDim Preserve LI(MyLast)
                EL(MyLast) = ZBOT
                LI(MyLast) = -1
                ZB = MyLast
            Else
                For I = 0 To MyLast - 1
                    If EL(I) >= ZBOT And EL(I + 1) < ZBOT Then
                        Array_InsertPoint(EL, ZBOT, I)
                        Array_InsertPoint(LI, -1, I)
                        ZB = I
                        Exit For
                    End If
                Next I
            End If
            ' When the new zone holds no earlier points, the layer below ZBOT is the one just
            ' above ZTOP, or the original top index if ZT is 0.
            If ZB - 1 = ZT Then
                LI(ZB) = IndexN
                If ZT > 0 Then LI(ZB) = LI(ZT - 1)
            Else
                ' Otherwise the zone below ZBOT takes the layer of the last old point it
                ' swallowed.
                LI(ZB) = LI(ZB - 1)
            End If
            ' Every old point caught between the two new points is overwritten with the new layer.
            For I = ZT + 1 To ZB - 1
                LI(I) = IndexN1
            Next
        End Sub
        ''' <summary>
        ''' Also keeps OCR1 in step with EL and LI, so the three arrays stay the same length.
        ''' </summary>
        Public Sub SetZoneBelowEL(ByRef EL() As Double, ByRef LI() As Integer, ByRef Zbot As Double, ByVal IndexN1 As Integer, ByVal OCRval As Double, ByRef OCR1() As Double)
            '******************************************************************************************
            'Sets the layer with a given index at the bottom of the zone. Erases any layers below EL.
            '******************************************************************************************
            Dim I As Integer
            Dim MyLast As Integer = EL.GetUpperBound(0)
            ' Zbot at or above the top leaves a one-entry column.
            If Zbot >= EL(0) Then
                'if Zbot is larger than the first point of the zone, then simply erase the whole Zone
                ReDim EL(0)
                ReDim LI(0)
                ReDim OCR1(0)
                EL(0) = Zbot
                LI(0) = IndexN1
                OCR1(0) = OCRval
            ElseIf Zbot < EL(MyLast) Then
                MyLast = MyLast + 1
                ReDim Preserve EL(MyLast)
                ReDim Preserve LI(MyLast)
                ReDim Preserve OCR1(MyLast)
                EL(MyLast) = Zbot
                LI(MyLast) = IndexN1
                OCR1(MyLast) = OCRval
            ElseIf Zbot = EL(MyLast) Then
                EL(MyLast) = Zbot
                LI(MyLast) = IndexN1
                OCR1(MyLast) = OCRval
            Else
                ' Scans upward from the bottom for EL(I) <= Zbot < EL(I - 1). Example: EL = {10,
                ' 5, 0} and Zbot = 3 give I = 2, so the array keeps length 3 and entry 2 becomes 3
                ' with the new layer, while the point at 0 is dropped.
                For I = MyLast To 1 Step -1
                    If EL(I) <= Zbot And EL(I - 1) > Zbot Then
                        ReDim Preserve EL(I)
                        ReDim Preserve LI(I)
                        ReDim Preserve OCR1(I)
                        EL(I) = Zbot
                        LI(I) = IndexN1
                        OCR1(I) = OCRval
                        Exit Sub
                    End If
                Next I
            End If
        End Sub
        ''' <summary>
        ''' Merges the SL lines under TopLine at X, gives each point its line's Property1 for stage
        ''' MyN (TopVal for the top zone), and then interpolates that profile at elevation Z. PropNo
        ''' is not used.
        ''' </summary>
        Public Function ReturnPropertyAtXZ(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef TopLine As SurfaceLine, ByRef TopVal As Double, ByRef SL() As SurfaceLine, ByRef PropNo As Integer) As Double
            'Here all stratigraphies are run through and the layer indexes are set
            'Should be called only upon hide/display of custom layers.
            Dim m As Integer = SL.GetUpperBound(0)
            Dim nL As Integer
            Dim i As Integer
            Dim Pex As Double
            Dim Zinter(0) As Double
            Dim LIndex(0) As Integer 'Connected to Zinter()
            Dim Zint1() As Double
            Dim OCR1(0) As Double
            i = 0
            Zinter(i) = TopLine.Y_Surface(X)
            ' -1 tags the zone below TopLine that no SL line has replaced, and it is valued at
            ' TopVal below.
            LIndex(i) = -1 'Surface zone
            For i = 0 To m
                If Y_Line(SL(i), X, Zint1) = True Then
                    nL = i
                    ' InsertMultizone is given an OCR of 1 only to satisfy its signature; OCR1 is
                    ' never read.
                    InsertMultizone(Zinter, LIndex, Zint1, nL, OCR1, 1)
                End If
            Next
            nL = Zinter.GetUpperBound(0)
            ReDim Zint1(nL)
            For i = 0 To nL
                'can be None or Layer
                If LIndex(i) < 0 Then
                    Zint1(i) = TopVal
                Else
                    ' The LIndex values here are positions in SL, because each line was inserted
                    ' with its own loop index i.
                    Zint1(i) = SL(LIndex(i)).Property1(MyN) 'cohesion of Ko or water pressure
                End If
            Next
            ' Anything at or above the top surface takes TopVal without interpolation.
            If Z >= Zinter(0) Then
                Pex = TopVal
            Else
                ' Both arrays are reversed together so the elevations run from the bottom up, in
                ' step with their values, before Find_VALatX is called.
                Array.Reverse(Zint1)
                Array.Reverse(Zinter)
                If Find_VALatX(Zinter, Zint1, Z, Pex, 0) = False Then
                    Pex = TopVal 'PROBABLY WRONG BUT AT LEAST NO ERROR MESSAGE
                End If

            End If
            ReturnPropertyAtXZ = Pex
        End Function
        ''' <summary>
        ''' Works like ReturnPropertyAtXZ, but the column starts at the water elevation with a value
        ''' of 0, and SL is a list. PropNo is not used.
        ''' </summary>
        Public Function ReturnWaterUAtXZ(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef SL As List(Of SurfaceLine), ByRef PropNo As Integer) As Double
            Dim Zinter(0) As Double
            Dim LIndex(0) As Integer 'Connected to Zinter()
            Dim Zint1() As Double
            Dim OCR1(0) As Double
            Dim Unet As Double
            Dim UnetTop As Double = 0
            Dim mySurface As SurfaceLine
            Dim n As Integer = SL.Count - 1
            Dim i As Integer
            Dim nL As Integer
            i = 0
            ' Stage MyN sets the water elevation, so the top zone has zero net pressure.
            Zinter(i) = MODwater.Water_EL(MyN, X, DS, 0)
            LIndex(i) = -1 'Surface zone
            For i = 0 To n
                If Y_Line(SL(i), X, Zint1) = True Then
                    nL = i
                    InsertMultizone(Zinter, LIndex, Zint1, nL, OCR1, 1)
                End If
            Next
            nL = Zinter.GetUpperBound(0)
            ReDim Zint1(nL)
            For i = 0 To nL
                'can be None or Layer
                If LIndex(i) < 0 Then
                    Zint1(i) = UnetTop
                Else
                    Zint1(i) = SL(LIndex(i)).Property1(MyN) 'cohesion of Ko or water pressure
                End If
            Next
            If Z >= Zinter(0) Then
                Unet = UnetTop
            Else
                Array.Reverse(Zint1)
                Array.Reverse(Zinter)
                ' After the reverse, Zinter(0) is the deepest point. Below it, the pressure grows
                ' from Zint1(0) in proportion to depth, so 2 units deeper adds 2 * g * ConvG.
                If Find_VALatX(Zinter, Zint1, Z, Unet, 0) = False And Z < Zinter(0) Then
                    Unet = Zint1(0) + (Zinter(0) - Z) * DS.Water.g * DS.ProjectInfo.ConvG
                End If
            End If
            ReturnWaterUAtXZ = Unet
        End Function
        ''' <summary>
        ''' Writes the name and point count, the points, Index, UseAllStages with the IndexST count
        ''' and entries, GeneralType, OCR (only from version 9.048), and the property names and
        ''' value triples. Counts are written as upper bounds, so -1 means empty.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim X As String
            Dim I As Integer
            Dim A As Integer
            Dim B As Integer
            Try
                ' GetUpperBound throws when PT is Nothing, and -1 then stands for no points.
                A = PT.GetUpperBound(0)
            Catch ex As Exception
                A = -1
            End Try

            ' An empty name is replaced by a space, so the name field is never empty; the object's
            ' own MyName is changed too.
            If MyName = "" Then MyName = " "
            X = X & MyName & DIVS & A & vbNewLine
            If A >= 0 Then
                For I = 0 To A
                    X = X & PT(I).X & DIVS & PT(I).Y & vbNewLine
                Next
            End If
            X = X & Index & vbNewLine
            If IndexST Is Nothing Then
                A = -1
            Else
                A = IndexST.GetUpperBound(0)
            End If
            X = X & UseAllStages & DIVS & A & vbNewLine
            If A >= 0 Then
                For I = 0 To A
                    X = X & IndexST(I) & vbNewLine
                Next
            End If
            X = X & GeneralType & vbNewLine
            ' This version test must match the one in FromString, or every field after it will be
            ' read out of place.
            If MyVER >= 9.048 Then X = X & OCR & vbNewLine
            A = PropertyNames.GetUpperBound(0)
            If Property1 Is Nothing Then
                B = -1
            Else
                B = Property1.GetUpperBound(0)
            End If
            X = X & ParametersUsed & DIVS & A & DIVS & B & vbNewLine
            If A >= 0 Then
                For I = 0 To A
                    ' Blank property names are filled in on the object itself as they are written.
                    If PropertyNames(I) = "" Then PropertyNames(I) = "Property " & I
                    X = X & PropertyNames(I) & vbNewLine
                Next
            End If
            If B >= 0 Then
                For I = 0 To B
                    X = X & Property1(I) & DIVS & Property2(I) & DIVS & Property3(I) & vbNewLine
                Next
            End If
            Return X
        End Function
        ''' <summary>
        ''' Reads the ToString layout from position n and leaves n just past the last field it read,
        ''' so several records can be parsed in turn from one string.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef n As Integer, ByRef MyVER As Double)
            Dim ni As Integer
            'Get the temp As String...
            ni = e.IndexOf(DIVS, n)
            Dim temp As String = e.Substring(n, ni - n)
            MyName = temp
            ' The +1 step assumes DIVS is a single character; the +2 steps after line ends skip
            ' the two characters of vbNewLine.
            n = n + temp.Length + 1
            ni = e.IndexOf(vbNewLine, n)
            'Get x As String...
            temp = e.Substring(n, ni - n)
            Dim A As Integer
            Dim I As Integer
            Dim B As Integer
            Dim C As Integer
            ' The text is turned into numbers and Booleans by implicit conversion, so a malformed
            ' field throws here.
            A = temp
            n = n + temp.Length + 2
            DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
            If A >= 0 Then
                ReDim PT(A)
                For I = 0 To A
                    ni = e.IndexOf(DIVS, n)
                    'Get X
                    temp = e.Substring(n, ni - n)
                    PT(I).X = temp
                    n = n + temp.Length + 1
                    ni = e.IndexOf(vbNewLine, n)
                    'Get y As String
                    temp = e.Substring(n, ni - n)
                    PT(I).Y = temp
                    n = n + temp.Length + 2
                Next
            Else
                Try
                    'valid On bhrne, should be Nothing On the Linet,PT
                    PT = Nothing
                Catch ex As Exception
                    'Possibly can't assign nothing
                End Try

            End If
            ' Data written by version 8.17 or earlier holds only the name and points, and the
            ' other fields get the defaults in the Else branch.
            If MyVER > 8.17 Then
                ni = e.IndexOf(vbNewLine, n)
                'Get x As String...
                temp = e.Substring(n, ni - n)
                Index = temp
                n = n + temp.Length + 2
                ni = e.IndexOf(DIVS, n)
                'Get temp As String...
                temp = e.Substring(n, ni - n)
                UseAllStages = temp
                n = n + temp.Length + 1
                ni = e.IndexOf(vbNewLine, n)
                'Get x As String...
                temp = e.Substring(n, ni - n)
                B = temp
                n = n + temp.Length + 2
                If B >= 0 Then
                    ReDim IndexST(B)
                    For I = 0 To B
                        ni = e.IndexOf(vbNewLine, n)
                        'Get x As String...
                        temp = e.Substring(n, ni - n)
                        IndexST(I) = temp
                        n = n + temp.Length + 2
                    Next
                Else
                    IndexST = Nothing
                End If
                ni = e.IndexOf(vbNewLine, n)
                'Get x As String...
                temp = e.Substring(n, ni - n)
                GeneralType = temp
                n = n + temp.Length + 2
                If MyVER >= 9.048 Then
                    ni = e.IndexOf(vbNewLine, n)
                    'Get x As String...
                    temp = e.Substring(n, ni - n)
                    OCR = temp
                    n = n + temp.Length + 2
                Else
                    ' Records older than 9.048 have no OCR field, and OCR defaults to 1.
                    OCR = 1
                End If
                ni = e.IndexOf(DIVS, n)
                'Get x As String...
                temp = e.Substring(n, ni - n)
                ParametersUsed = temp
                n = n + temp.Length + 1
                ni = e.IndexOf(DIVS, n)
                'Get x As String...
                temp = e.Substring(n, ni - n)
                B = temp
                n = n + temp.Length + 1
                ni = e.IndexOf(vbNewLine, n)
                'Get y As String...
                temp = e.Substring(n, ni - n)
                C = temp
                n = n + temp.Length + 2
                If B >= 0 Then
                    For I = 0 To B
                        ni = e.IndexOf(vbNewLine, n)
                        'Get y As String...
                        temp = e.Substring(n, ni - n)
                        ' PropertyNames is filled in place and not resized, so it must already
                        ' have at least B + 1 slots.
                        PropertyNames(I) = temp
                        n = n + temp.Length + 2
                    Next
                End If
                If C >= 0 Then
                    ReDim Property1(C)
                    ReDim Property2(C)
                    ReDim Property3(C)
                    For I = 0 To C
                        ni = e.IndexOf(DIVS, n)
                        'Get y As String...
                        temp = e.Substring(n, ni - n)
                        Property1(I) = temp
                        n = n + temp.Length + 1
                        ni = e.IndexOf(DIVS, n)
                        'Get y As String...
                        temp = e.Substring(n, ni - n)
                        Property2(I) = temp
                        n = n + temp.Length + 1
                        ni = e.IndexOf(vbNewLine, n)
                        'Get y As String...
                        temp = e.Substring(n, ni - n)
                        Property3(I) = temp
                        n = n + temp.Length + 2
                    Next
                Else
                    Property1 = Nothing
                    Property2 = Nothing
                    Property3 = Nothing
                End If
            Else
                ' The defaults for old records also require PropertyNames to have at least three
                ' slots.
                Index = 0
                GeneralType = 0
                For I = 0 To 2
                    PropertyNames(I) = "Property " & I
                Next
                Property1 = Nothing
                Property2 = Nothing
                Property3 = Nothing
            End If


        End Sub
        ''' <summary>
        ''' Finds the first point whose detection path contains pixel (MyX, MyY), selects only that
        ''' point, and returns its index, or -1 if none is hit.
        ''' </summary>
        Public Function DetectPointPixel(ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
            Dim Last As Integer = PT.GetUpperBound(0)
            Dim I As Integer
            Dim WasSelected(Last) As Boolean
            Dim Sel As Integer = -1
            Try
                For I = 0 To Last
                    WasSelected(I) = PT(I).DetectPath.IsSelected
                    PT(I).DetectPath.IsSelected = False
                Next
            Catch ex As Exception
                ' A point without a detection path makes the first loop throw, and then every
                ' point gets a new path before its state is recorded.
                For I = 0 To Last
                    PT(I).DetectPath = New MOD_NewDrawingFunctions.DetectionPath(nDesignSection, 0, 0, 0)
                    WasSelected(I) = PT(I).DetectPath.IsSelected
                    PT(I).DetectPath.IsSelected = False
                Next
            End Try
            For I = 0 To Last
                Try
                    ' A failed hit test on one point is ignored, and the search moves on to the
                    ' next point.
                    If PT(I).DetectPath.IsDetected(MyX, MyY) Then
                        Sel = I
                        PT(I).DetectPath.IsSelected = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
            For I = 0 To Last
                If WasSelected(I) <> PT(I).DetectPath.IsSelected Then
                    ' ChangeHasOccured is only ever set to True here and never cleared, so the
                    ' caller must set it first.
                    ChangeHasOccured = True
                    Exit For
                End If
            Next
            DetectPointPixel = Sel
        End Function
        ''' <summary>
        ''' Only builds detection paths, from the current graphics and graph settings, for points
        ''' that have none; existing paths are left as they are and no point is moved.
        ''' </summary>
        Public Sub DetectAndEditPoint(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyD As MODgraphs.DataSeriesSettings, ByRef Xcur As Double, ByRef Zcur As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef nDES As Integer, ByRef Xo As Integer, ByRef Yo As Integer)
            Dim N As Integer = PT.GetUpperBound(0)
            Dim nP As Integer
            For nP = 0 To N
                If PT(nP).DetectPath Is Nothing Then
                    PT(nP).DetectPath = New MOD_NewDrawingFunctions.DetectionPath(nDES, 0, nP, 0)
                    PT(nP).DetectPath.GenerateFromPoint(g, MyD, MyG, PT(nP).X, PT(nP).Y, Xo, Yo, PT(nP).DetectPath)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Takes the editing limits from the project extents. nP above the last point returns
        ''' silently.
        ''' </summary>
        Public Sub EditPoint(ByRef nP As Integer, ByVal nDES As Integer, ByRef DS As MOD_DesignSection.DesignSection)
            If PT Is Nothing = False Then
                Dim N As Integer = PT.GetUpperBound(0)
                If nP > N Then Exit Sub
                'now PTS are all defined    
                Dim EnableX As Boolean = True
                Dim XMin As Double
                Dim XMax As Double
                Dim ZMax As Double
                Dim ZMin As Double
                XMin = DS.ProjectInfo.Left
                XMax = DS.ProjectInfo.Right
                ZMax = DS.ProjectInfo.Top
                ZMin = DS.ProjectInfo.Bottom
                ' A point on or outside the left or right boundary keeps its X fixed, and only its
                ' elevation can be edited.
                If PT(nP).X <= XMin Or PT(nP).X >= XMax Then EnableX = False
                ' All the editing happens in the FRM_Coordinates constructor; the With block only
                ' creates the form.
                With New FRM_Coordinates(PT(nP).X, PT(nP).Y, EnableX, True, XMin, XMax, ZMin, ZMax, nDES) : End With
            End If
        End Sub
        ''' <summary>
        ''' The caller supplies the limits, taken as Xmax then Xmin, and they are passed to the form
        ''' as Xmin, Xmax.
        ''' </summary>
        Public Sub EditPoint(ByRef nP As Integer, ByRef Xmax As Double, ByRef Xmin As Double, ByRef EnableX As Boolean, ByRef Zmin As Double, ByRef Zmax As Double, ByVal nDES As Integer)
            If PT Is Nothing = False Then
                Dim N As Integer = PT.GetUpperBound(0)
                If nP > N Then Exit Sub
                'now PTS are all defined    
                With New FRM_Coordinates(PT(nP).X, PT(nP).Y, EnableX, True, Xmin, Xmax, Zmin, Zmax, nDES) : End With
            End If
        End Sub
    End Class

End Module
