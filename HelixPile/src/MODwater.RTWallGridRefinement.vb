Imports DeepEx
Imports MathNet.Numerics.Interpolation
Imports ZedGraph
Imports c = DeepEx.Utilities
Imports g = DeepEx.GeneralFunctions
Imports Clipper2Lib

Partial Module MODwater
#Region "Water"



    '-----------------------------------------------------------------
    '--------------------- GROUND WATER ( RT WALL ) ------------------
    '-----------------------------------------------------------------

    Public Sub  Set_GroundWaterGrid_RT_Wal(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef Pw(,) As GroundWaterPoint, _
              ByRef GWT As GroundWaterStageData, ByRef GRF As GraphSetting, ByRef Ny_A() As Integer, ByRef nxW1 As Integer, _
              ByRef nxW2 As Integer, ByRef nyW As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)

        Dim xmax As Double
        xmax = MyW.RES.x   'ascissa x diaframma
        ' xmax is passed to Y_water. It is the wall abscissa, pushed out to R.x(2) when points 1
        ' and 2 of the wall outline share an elevation and R.x(2) lies further right.
        If R.y(1) = R.y(2) Then xmax = System.Math.Max(xmax, R.x(2))
        ' parte da sinistra: fino a ascissa max Xmax/2
        Dim DX_initial As Double
        Dim DY_initial As Double
        '--------------------------------
        ' sono con Y+ verso l'alto
        Dim Ny_i, Nx_i As Integer   ' intervalli in verticale e in orizzontale a sinistra
        Dim nx_f2 As Integer   ' intervalli in orizzontale a destra
        Dim DX_i, DX_f, DY_f, DY_i As Double   ' passi effettivi della griglia
        Dim NX_tot As Integer

        DY_initial = 5
        DX_initial = 5
        If P3.GeneralInfo.UnitSystem >= 2 Then
            DY_initial = 1.5
            DX_initial = 1.5
        End If
        ' This caps the step at a twentieth of the wall length. For example, L = 20 gives 1.0
        ' instead of 1.5 or 5.
        DY_initial = System.Math.Min(DY_initial, MyW.RES.L / 20)

        DX_initial = DY_initial
        ' The interval count uses DX_initial + 1 and the real step is the width divided by the
        ' count. For example, a 30 wide strip with DX_initial 5 gives Int(30 / 6) = 5 intervals of
        ' 6.
        Nx_i = Int((MyW.RES.x - GRF.Xmin) / (DX_initial + 1))  ' serve per indicare l'intervallo in planta di partizionamento.
        DX_i = (MyW.RES.x - GRF.Xmin) / Nx_i
        nx_f2 = Int((GRF.Xmax - MyW.RES.x - R.Tt) / (DX_initial + 1))  ' serve per indicare l'intervallo in planta di partizionamento.
        DX_f = (GRF.Xmax - MyW.RES.x - R.Tt) / nx_f2
        ' Left columns run 0..Nx_i and end at the wall abscissa. Right columns run Nx_i+1..NX_tot
        ' and start at the wall abscissa + Tt, so the wall thickness lies between two adjacent
        ' columns.
        NX_tot = Nx_i + 1 + nx_f2

        Dim GWTHeight As Double = 0
        GWTHeight = MyW.RES.Top

        ' The grid top is the highest of the wall top and every surface point on both sides.
        For j = 0 To MyST.SurfaceL.GetUpperBound(0)
            GWTHeight = System.Math.Max(MyST.SurfaceL(j).Y, GWTHeight)
        Next
        For j = 0 To MyST.SurfaceR.GetUpperBound(0)
            GWTHeight = System.Math.Max(MyST.SurfaceR(j).Y, GWTHeight)
        Next

        ' Rows 0..nyW run from GWTHeight down to the wall toe (Top - L), so row nyW lies at the
        ' toe.
        nyW = Int((GWTHeight - (MyW.RES.Top - MyW.RES.L)) / (DY_initial + 1))
        DY_f = (GWTHeight - (MyW.RES.Top - MyW.RES.L)) / nyW

        ' Int truncates the quotient, as for nyW. For example, 33 / 6 = 5.5 gives 5. The
        ' next lines then turn Ny_i into the last row index, nyW + 1 + that count.
        Ny_i = Int((MyW.RES.Top - MyW.RES.L - GRF.Ymin) / (DY_initial + 1)) ' serve per indicare l'intervallo in planta di partizionamento.
        DY_i = (MyW.RES.Top - MyW.RES.L - GRF.Ymin) / Ny_i
        Ny_i = nyW + 1 + Ny_i

        Try
            ' If allocation fails, the exception is only shown in a message box and execution
            ' continues.
            ReDim Pw(NX_tot, Ny_i)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        ' Preserve keeps earlier Ny_A values and gives one entry per column.
        ReDim Preserve Ny_A(NX_tot)

        ' Row 0 is the top and row indices grow downward.
        Pw(0, 0).X = GRF.Xmin
        Pw(0, 0).Y = GWTHeight

        Dim DDx, DDz As Double
        Dim J0 As Double
        Dim I As Integer

        ' creazione della griglia primaria ( il diaframma con X+ verso sinistra)
        For I = 0 To Nx_i
            DDx = Pw(0, 0).X + (MyW.RES.x - GRF.Xmin) * I / Nx_i
            J0 = GWTHeight - MyW.RES.Top + MyW.RES.L ' scarico partendo di quota così
            For J = 0 To nyW
                Pw(I, J).X = DDx
                Pw(I, J).Y = GWTHeight - J0 * J / nyW
            Next
            DDz = MyW.RES.Top - MyW.RES.L - GRF.Ymin ' scarico partendo dal diaframma
            J0 = MyW.RES.Top - MyW.RES.L
            For J = nyW + 1 To Ny_i
                Pw(I, J).X = DDx
                ' Rows below the toe split the depth to Ymin into Ny_i - nyW steps, so row Ny_i
                ' lands exactly on Ymin.
                Pw(I, J).Y = J0 - DDz * (J - nyW) / (Ny_i - nyW)
            Next
        Next
        'SECONDA PARTE
        For jb = Nx_i + 1 To NX_tot
            DDx = MyW.RES.x + R.Tt + (GRF.Xmax - MyW.RES.x - R.Tt) * (jb - Nx_i - 1) / (NX_tot - Nx_i - 1)
            J0 = GWTHeight - MyW.RES.Top + MyW.RES.L ' scarico partendo di quota così
            For J = 0 To nyW
                Pw(jb, J).X = DDx
                Pw(jb, J).Y = GWTHeight - J0 * J / nyW
            Next
            DDz = MyW.RES.Top - MyW.RES.L - GRF.Ymin ' scarico partendo dal diaframma
            J0 = MyW.RES.Top - MyW.RES.L
            For J = nyW + 1 To Ny_i
                Pw(jb, J).X = DDx
                Pw(jb, J).Y = J0 - DDz * (J - nyW) / (Ny_i - nyW)
            Next


        Next

        ' ----------------------------------- INSERIMENTO DEL MURO
        Dim I_Sx, J_SU As Integer
        I_Sx = 1
        J_SU = 3
        Dim dummy As GroundWaterPoint
        dummy = Pw(I_Sx, J_SU)

        ' The bounds are re-read from Pw afterwards, so later loops follow its current shape
        ' rather than the sizes computed above.
        Insert_RT_Wall_InFlowNet(MyN, R, MyW, MyST, Pw, GWT, GRF, Ny_A, nxW1, nxW2, nyW)


        dummy = Pw(I_Sx, J_SU)
        ' ---------------------- ASSEGNAZIONE Y.w

        NX_tot = Pw.GetUpperBound(0)
        Ny_i = Pw.GetUpperBound(1)

        ReDim Preserve Ny_A(NX_tot)

        '----------------------------------- ASSEGNAMENTO LI.FR.TR.
        Dim ZZ As Double
        ' A PARTIRE DA Y W -AS mi calcolo la colonna su cui ispezionare la liv freatica!
        For J = 0 To NX_tot ' fatta per tutte le colonne

            For I = 0 To Ny_i - 1
                ZZ = Pw(J, I).Y
                Dim ZZ1 As Double = Pw(J, I + 1).Y
                ' In each column the water level is capped at the ground surface. The nearer of
                ' the two bracketing nodes is snapped to it, fixed-head, and recorded in Ny_A, and
                ' only the first bracket counts. For example, nodes at 10 and 8 with a level of
                ' 9.3 give distances 0.7 and 1.7, so the upper node moves to 9.3. A column with no
                ' bracket keeps its old Ny_A value.
                Dim yFr As Double = Y_water(MyN, MyST.Water, Pw(J, I).X, xmax)
                yFr = System.Math.Min(yFr, Y_Surface(MyN, Pw(J, I).X, MyST, MyWinst, R, P3))
                If ZZ >= yFr And yFr >= ZZ1 Then
                    Dim Dz1 As Double = ZZ - yFr
                    Dim Dz2 As Double = yFr - ZZ1
                    If Dz1 < Dz2 Then
                        Pw(J, I).Y = yFr
                        Pw(J, I).DefinedHead = True
                        Pw(J, I).H = yFr
                        Ny_A(J) = I
                        Exit For
                    Else
                        Pw(J, I + 1).Y = yFr
                        Pw(J, I + 1).DefinedHead = True
                        Pw(J, I + 1).H = yFr
                        Ny_A(J) = I + 1
                        Exit For
                    End If

                End If
            Next
        Next




        dummy = Pw(I_Sx, J_SU)

        For J = 0 To NX_tot ' fatta per tutte le colonne


            For I = 0 To Ny_i - 1
                ZZ = Pw(J, I).Y
                Dim ZZ1 As Double = Pw(J, I + 1).Y
                ' This uses the same nearest-node rule against the ground surface, but it only
                ' moves Y. Heads and Ny_A are left as the water pass set them.
                Dim yFr As Double = Y_Surface(MyN, Pw(J, I).X, MyST, MyWinst, R, P3)
                If ZZ >= yFr And yFr >= ZZ1 Then
                    Dim Dz1 As Double = ZZ - yFr
                    Dim Dz2 As Double = yFr - ZZ1
                    If Dz1 < Dz2 Then
                        Pw(J, I).Y = yFr
                        Exit For
                    Else
                        Pw(J, I + 1).Y = yFr
                        Exit For
                    End If
                End If
            Next
        Next

        ' --------------------------------------
        dummy = Pw(I_Sx, J_SU)

        Refine_GW_Grid_forRT_Wal_INCL(MyN, R, Pw, GWT, Ny_A, MyWinst)


        dummy = Pw(I_Sx, J_SU)
        ' Every node is reset to -1 and then given the index that Detect_RT_Wall_POS reports. This
        ' overwrites any OnWallIndex set during refinement, such as the 7 assigned before.
        For I = 0 To NX_tot
            For II = 0 To Ny_i
                Pw(I, II).OnWallIndex = -1
                Dim indexRTWALL As Integer = Detect_RT_Wall_POS(R, Pw(I, II).X, Pw(I, II).Y)
                If indexRTWALL >= 0 Then Pw(I, II).OnWallIndex = indexRTWALL

            Next
        Next

        ' PROVA DI CONTROLLO DELL'INNESCO 
        '--------- ricontrollo inserimenti:
        Second_Round_Refine_GW_RT_Wal(MyN, R, Pw, Ny_A, GWT)

        ' Only nodes at or below the ground surface get soil data. ky takes the vertical
        ' permeability Kz.
        If UseCustomLineMode = False Then
            For I = 0 To NX_tot ' fatta per tutte le colonne
                For J = 0 To Ny_i ' scorrimento verticale
                    ZZ = Y_Surface(MyN, Pw(I, J).X, MyST, MyWinst, R, P3)
                    If Pw(I, J).Y <= ZZ Then
                        Dim temps As Soil = SoilAt_XYZ(MyN, Pw(I, J).X, Pw(I, J).Y, MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        Pw(I, J).SoilType = temps.SoilType
                        Pw(I, J).kx = temps.Kx
                        Pw(I, J).ky = temps.Kz
                    End If
                Next J
            Next
        Else
            Dim tempB As MOD_BoringClass.Boring = New Boring(False, False)
            MyB.CopyTo(tempB, False, False)
            For I = 0 To NX_tot ' fatta per tutte le colonne
                ' In this mode the equivalent boring for the whole column is rebuilt at the X of
                ' row 0.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Pw(I, 0).X, DS, tempB, MySoils, P3)
                For J = 0 To Ny_i ' scorrimento verticale
                    ZZ = Y_Surface(MyN, Pw(I, J).X, MyST, MyWinst, R, P3)
                    If Pw(I, J).Y <= ZZ Then
                        Dim temps As Soil = SoilAt_XYZ(MyN, Pw(I, J).X, Pw(I, J).Y, MyST, tempB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                        Pw(I, J).SoilType = temps.SoilType
                        Pw(I, J).kx = temps.Kx
                        Pw(I, J).ky = temps.Kz
                    End If
                Next J
            Next
        End If

        ' These limits come from the initial meshing, not from the grid after the wall was
        ' inserted.
        nxW1 = Nx_i  ' indica dove finisce il lato sinistro
        nxW2 = Nx_i + 1  ' Indica dove parte (esclusa) la parte destra
    End Sub

    Public Sub  Insert_Column_InGWParray(ByRef Pw(,) As GroundWaterPoint, ByRef Iins As Integer, ByRef Xins As Double)
        Dim MyNX As Integer = Pw.GetUpperBound(0)
        Dim MyNY As Integer = Pw.GetUpperBound(1)
        ' --------------- Duplicazione del Pw	
        Dim ligns As Double
        Dim I, J As Integer
        ' The new array has one more column. Columns at or after Iins shift right by one, so Iins
        ' must lie between 1 and MyNX for both neighbours to exist.
        Dim tempPw(MyNX + 1, MyNY) As GroundWaterPoint

        For I = 0 To Iins - 1
            For J = 0 To MyNY
                tempPw(I, J) = Pw(I, J)
            Next
        Next
        For I = Iins + 1 To MyNX + 1
            For J = 0 To MyNY
                tempPw(I, J) = Pw(I - 1, J)
            Next
        Next
        '--------------- Definizione primaistanza di X 
        I = Iins
        For J = 0 To MyNY
            tempPw(I, J).X = Xins
            ' Y is interpolated linearly between the neighbours on the same row. For example, (0,
            ' 10) and (4, 6) with Xins 1 give Y 9.
            ligns = (tempPw(I + 1, J).Y - tempPw(I - 1, J).Y) / (tempPw(I + 1, J).X - tempPw(I - 1, J).X)
            tempPw(I, J).Y = tempPw(I - 1, J).Y + ligns * (Xins - Pw(I - 1, J).X)
        Next
        ReDim Pw(MyNX + 1, MyNY)
        Pw = tempPw
    End Sub
    Public Sub Insert_Row_InGWParray(ByRef Pw(,) As GroundWaterPoint, ByRef Jins As Integer, ByRef Iins As Integer, ByRef yins As Double)
        '\\ ABBIAMO TROVATO UN PUNTO PER CUI C'è USCITA IN SUPERFICIE DEL FLUSSO ENTRO TERRENO. Ora dobbiamo aggiungere 
        ' una riga e denotarla come linea impermeabile---------------------------------------------------------------
        ' AGGIUNGIAMO UNA RIGA:
        Dim MyNX As Integer = Pw.GetUpperBound(0)
        Dim MyNY As Integer = Pw.GetUpperBound(1)
        ' --------------- Duplicazione del Pw	
        Dim ligns As Double
        Dim I, J As Integer
        ' The new array has one more row, and rows at or after Jins shift down. Jins must lie
        ' between 1 and MyNY.
        Dim tempPw(MyNX, MyNY + 1) As GroundWaterPoint
        Dim Dz As Double

        For J = 0 To Jins - 1
            For I = 0 To MyNX
                tempPw(I, J) = Pw(I, J)
            Next
        Next
        For J = Jins + 1 To MyNY + 1
            For I = 0 To MyNX
                tempPw(I, J) = Pw(I, J - 1)
            Next
        Next
        '--------------- Definizione primaistanza di J 
        J = Jins
        For I = 0 To MyNX
            tempPw(I, J).Y = yins
            ' The new row takes each column's X from row 0.
            tempPw(I, J).X = tempPw(I, 0).X
        Next
        ' per tutto il resto
        ' ---------------------- calcolo della pendeza
        ligns = (Pw(Iins, Jins - 1).Y - yins) / (tempPw(Iins, Jins - 1).Y - tempPw(Iins, Jins + 1).Y)
        For I = 0 To Iins - 1
            Dz = ligns * (tempPw(I, Jins - 1).Y - tempPw(I, Jins + 1).Y)
            tempPw(I, Jins).Y = tempPw(I, Jins - 1).Y - Dz
        Next
        For I = Iins + 1 To MyNX
            Dz = ligns * (tempPw(I, Jins - 1).Y - tempPw(I, Jins + 1).Y)
            tempPw(I, Jins).Y = tempPw(I, Jins - 1).Y - Dz
        Next

        ReDim Pw(MyNX, MyNY + 1)
        Pw = tempPw
    End Sub

    ' \\ ----------------- REFINEMENT OF GW GRID 
    Public Sub Refine_GW_Grid_forRT_Wal_INCL(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByRef Ny_A() As Integer, ByRef MyW As WallInstance)
        ' serve a pulire tutti i punti della griglia esterni al sottosuolo:       

        Dim NX_tot, NY_tot As Integer
        NX_tot = Pw.GetUpperBound(0)
        NY_tot = Pw.GetUpperBound(1)

        '\\ INIZIALEIZZAZIONI DA RIVEDERE E FISSARE
        Dim xl, xr, Xex, Yex As Double

        Dim I_Sx, J_SU As Integer
        I_Sx = 1
        J_SU = 3
        Dim dummy As GroundWaterPoint
        dummy = Pw(I_Sx, J_SU)
        Dim indexRTWALL, indexRTWALL1 As Integer
        '\\--------------------- verso sinistra senza finire sul muro
        Dim I, J As Integer
        For J = 0 To NY_tot ' scorrimento verticale

            ' This finds the first pair on the row where the left node is outside the wall (-1)
            ' and the right node is in region 0. The nearer node is moved onto the crossing Xex,
            ' and a node above GWT.Z is deactivated. Row 0 gets a fixed head, and other rows get
            ' boundary type 7.
            For I = 1 To NX_tot    ' cerco se mi ritrovo nella situazione di acquifero chiuso
                indexRTWALL1 = Detect_RT_Wall_POS(R, Pw(I - 1, J).X, Pw(I - 1, J).Y)
                indexRTWALL = Detect_RT_Wall_POS(R, Pw(I, J).X, Pw(I, J).Y)
                If indexRTWALL1 = -1 And indexRTWALL = 0 Then               ' controllo che il pt a sinistra sia dentro al muro e quello a destra no
                    If Inter_ClosedPath_Y(R.x, R.y, Xex, Yex, Pw(I - 1, J).Y) Then
                        If Xex - Pw(I - 1, J).X <= Pw(I, J).X - Xex Then
                            ' Se il p xminimo è piu vicino al muro di quanto non sia il punto esterno al muro sposto il punto xmin
                            Pw(I - 1, J).X = Xex
                            Pw(I, J).ClosedFlow = True
                            If Pw(I - 1, J).Y <= GWT.Z Then
                            Else
                                Pw(I - 1, J).IsActive = False
                            End If
                            If J = 0 Then
                                Pw(I - 1, J).DefinedHead = True
                                Pw(I - 1, J).ClosedFlow = False
                            Else
                                Set_StandardGWTboundary_RT_Wall(R, Pw, I - 1, J, 7)
                            End If
                            ' The starting head is never below GWT.Z. For example, a node at Y 4
                            ' with GWT.Z 6 gets Ho = H = 6.
                            Pw(I - 1, J).Ho = System.Math.Max(Pw(I - 1, J).Y, GWT.Z)    ' aggiunto max valore di ho a ZW per estensione flusso fuori dall'alveo 
                            Pw(I - 1, J).H = Pw(I - 1, J).Ho
                        Else
                            Pw(I, J).X = Xex
                            Pw(I, J).ClosedFlow = True
                            Pw(I, J).IsActive = True
                            If Pw(I, J).Y <= GWT.Z Then
                            Else
                                Pw(I, J).IsActive = False
                            End If
                            If J = 0 Then
                                Pw(I, J).DefinedHead = True
                                Pw(I, J).ClosedFlow = False
                            Else
                                Set_StandardGWTboundary_RT_Wall(R, Pw, I, J, 7)
                            End If
                            Pw(I, J).Ho = System.Math.Max(Pw(I, J).Y, GWT.Z)    ' aggiunto max valore di ho a ZW per estensione flusso fuori dall'alveo 
                            Pw(I, J).H = Pw(I, J).Ho
                            I = I + 1
                        End If
                        Exit For ' smetto di cercare a sinistra
                    End If
                End If
            Next
        Next
        '\\--------------------- verso destra senza finire dentro al muro:
        dummy = Pw(I_Sx, J_SU)
        For J = 0 To NY_tot ' scorrimento verticale
            For I = NX_tot To 1 Step -1    ' cerco se mi ritrovo nella situazione di acquifero chiuso
                indexRTWALL1 = Detect_RT_Wall_POS(R, Pw(I - 1, J).X, Pw(I - 1, J).Y)
                indexRTWALL = Detect_RT_Wall_POS(R, Pw(I, J).X, Pw(I, J).Y)
                If indexRTWALL1 = 0 And indexRTWALL = -1 Then               ' controllo che il pt a sinistra sia dentro al muro e quello a destra no
                    If Inter_ClosedPath_Y(R.x, R.y, Xex, Yex, Pw(I, J).Y) Then
                        Pw(I, J).X = Yex 'il punto in basso va portato a destra sul muro
                        Exit For ' smetto di cercare a sinistra
                    End If
                End If
            Next
        Next
        dummy = Pw(I_Sx, J_SU)
        '\\--------------------- 'verso l'alto:
        For I = 0 To NX_tot ' scorrimento orizzontale
            For J = 1 To NY_tot   ' cerco se mi ritrovo nella situazione di acquifero chiuso
                indexRTWALL1 = Detect_RT_Wall_POS(R, Pw(I, J - 1).X, Pw(I, J - 1).Y)
                indexRTWALL = Detect_RT_Wall_POS(R, Pw(I, J).X, Pw(I, J).Y)
                If indexRTWALL1 = -1 And indexRTWALL = 0 Then  ' risale fino ad allocarsi sul muro, sottocasi:
                    Dim flagBasso, flagAlto As Boolean
                    ' The two outputs of Inter_ClosedPath_X are assigned to Y, so they are used as
                    ' elevations of the outline at this X.
                    flagBasso = Inter_ClosedPath_X(R.x, R.y, xl, xr, Pw(I, J).X) '  intersezione in basso passando sotto il muro
                    flagAlto = Inter_ClosedPath_Y(R.x, R.y, Xex, Yex, Pw(I, J).Y) '  intersezione in alto passando dall'altro lato del muro
                    If flagBasso = True Then
                        '---------------
                        If R.y(1) = R.y(2) Then
                            If Pw(I, J).X > R.x(1) And Pw(I, J).X < R.x(2) Then
                                xl = R.y(2)
                            End If
                        End If
                        Pw(I, J).Y = xl
                    End If

                End If
                If indexRTWALL1 = 0 And indexRTWALL = -1 Then  ' risale fino ad allocarsi sul muro, sottocasi:
                    If Inter_ClosedPath_X(R.x, R.y, xl, xr, Pw(I, J - 1).X) Then Pw(I, J - 1).Y = xr
                End If
            Next
        Next
        '// -------------------
        dummy = Pw(I_Sx, J_SU)
        Dim yMurointerna As Double = MyW.X
        If R.y(1) = R.y(2) Then yMurointerna = System.Math.Max(yMurointerna, R.x(2))
        For J = 0 To NY_tot ' scorrimento orizzontale
            ' The loop stops at NX_tot - 2 because it reads column I + 2.
            For I = 0 To NX_tot - 2    ' cerco se mi ritrovo nella situazione di acquifero chiuso
                If Pw(I, J).Y > R.y(1) And Pw(I, J).X > R.x(0) And Pw(I, J).X < R.x(0) + R.B Then ' ho 1 dei p2 ma non entrambi
                    Dim dum3 As Boolean = Inter_ClosedPath_Y(R.x, R.y, Xex, Yex, Pw(I, J).Y)
                    If Pw(I, J).X < Xex And Pw(I + 2, J).X > Xex And Pw(I + 2, J).X < Yex Then
                        If Pw(I + 1, J).Y < R.y(1) And Pw(I, J).X < yMurointerna Then
                            If dum3 = True Then

                                Pw(I + 1, J).X = Xex
                                Pw(I + 1, J).Y = Pw(I, J).Y
                                Pw(I + 1, J).OnWallIndex = 7
                                Pw(I + 1, J).ClosedFlow = True
                                Pw(I + 1, J).DefinedHead = False
                            End If
                        End If
                    End If
                End If
            Next
        Next

        '-----------------
        dummy = Pw(I_Sx, J_SU)

        Refine_RTwall_NyA(MyN, R, Pw, GWT, Ny_A, MyW)
        dummy = Pw(I_Sx, J_SU)

    End Sub


    Public Sub Set_FullFlowNodes_RT_Wal(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, _
                                        ByRef Ny_A() As Integer, ByVal nxW1 As Integer, ByVal nxW2 As Integer, ByVal nyW As Integer, ByRef R As RT_Wall)
        ' set full flow nodes
        Dim zw, zex, zx As Double
        Dim I, J As Integer

        zw = GWT.Z
        zex = GWT.Zexc
        Dim xmax As Double
        xmax = MyW.RES.x   'ascissa x diaframma
        If R.y(1) = R.y(2) Then xmax = System.Math.Max(xmax, R.x(2))

        Dim NX_tot, NY_tot As Integer
        NX_tot = Pw.GetUpperBound(0)
        NY_tot = Pw.GetUpperBound(1)
        Dim J0 As Integer
        ' Border columns and the last row are skipped, and rows start at the water-table row but
        ' never at row 0.
        For I = 1 To NX_tot - 1 ' scorrimento orizzontale
            J0 = System.Math.Max(Ny_A(I), 1)
            For J = J0 To NY_tot - 1 ' scorrimento verticale
                If Pw(I, J).OnWallIndex = -1 Then
                    ' punti liberi:
                    Set_StandardGWTboundary(Pw, I, J, 0)
                    ' A free node gets a hydrostatic starting head: GWT.Z on the side up to xmax
                    ' and Zexc beyond it.
                    If Pw(I, J).X <= xmax Then
                        zx = zw
                    Else
                        zx = zex
                    End If
                    Pw(I, J).H = zx
                    Pw(I, J).Ho = Pw(I, J).H
                End If
            Next J
        Next I
    End Sub

    Public Sub Refine_RTwall_NyA(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByRef Ny_A() As Integer, ByRef MyW As WallInstance)

        Dim I, J As Integer
        Dim NX_tot, NY_tot As Integer
        NX_tot = Pw.GetUpperBound(0)
        NY_tot = Pw.GetUpperBound(1)
        ' \\-------------differenza di quota sinistra-destra:
        Dim Dz As Double
        ' Despite its name, Dz holds an abscissa: the wall X, pushed out to R.x(2) when points 1
        ' and 2 share an elevation.
        Dz = MyW.X
        If R.y(1) = R.y(2) Then Dz = System.Math.Max(Dz, R.x(2))
        '\\---------------punti che non soddisfano il criterio di scarico nel caso asimmetrico:---------------------------
        '// serve mettere a un valore di GWT che lo facci portare verso l'interno
        Dim I_Sx, J_SU As Integer
        I_Sx = 1
        J_SU = 3
        Dim dummy As GroundWaterPoint
        dummy = Pw(I_Sx, J_SU)

        Dim xl, yl, xr, I_up As Double

        '\\ SERVE A FAR SI CHE IL PUNTO DI LIV FREAT.SIA INTERNO AL MURO se lo deve essere.... 
        ' perchè lo verifichiamo in termini di X? ma non andrebbe fatto con Y?
        If GWT.Z > R.y(1) Then
            Inter_ClosedPath_Y(R.x, R.y, xl, xr, GWT.Z)

            For I = 0 To NX_tot - 1 ' scorrimento orizzontale
                J = Ny_A(I)
                If Pw(I, J).X > xl Then Exit For
                If Pw(I, J).X < xl And Pw(I + 1, J).X > xl And Pw(I + 1, J).X < xr Then
                    Pw(I + 1, J).X = xl
                    Pw(I + 1, J).Y = GWT.Z
                    Ny_A(I + 1) = J

                    Pw(I + 1, J).ClosedFlow = False
                    Pw(I + 1, J).DefinedHead = True
                    Pw(I + 1, J).IsActive = True
                    Pw(I + 1, J).H = GWT.Z
                    Pw(I + 1, J).Ho = GWT.Z
                End If
            Next
        End If
        dummy = Pw(I_Sx, J_SU)
        ' verso destra:
        For I = 0 To System.Math.Min(NX_tot, Ny_A.GetUpperBound(0))
' If another node in the same column has exactly the same X and Y as the water-table node, the
' water-table role moves to that node. The old node is raised by 0.5 and deactivated, and the
' column is checked again because it may hold further duplicates.
RestartThisCase:
            J = Ny_A(I)
            I_up = Pw(I, J).Y
            yl = I_up + 0.5
            For I1 = 0 To NY_tot
                If I1 <> J Then
                    If Pw(I, J).X = Pw(I, I1).X Then
                        If I_up = Pw(I, I1).Y Then ' Sopra livello Nyw
                            Ny_A(I) = I1
                            Pw(I, J).Y = yl
                            Pw(I, J).IsActive = False
                            Pw(I, I1).IsActive = True
                            Pw(I, I1).DefinedHead = True
                            GoTo RestartThisCase
                        End If
                    End If
                End If
            Next
        Next
        '
        '// ==========================================================================
        ' VERIFICA E AGGIORNO NYA ANCHE A DESTRA DELLE RIGATE, PER CASI  MOLTO DEPRESSI AD ES ON TERMINE SCAVI
        dummy = Pw(I_Sx, J_SU)

        For I = 0 To System.Math.Min(NX_tot, Ny_A.GetUpperBound(0))

            J = Ny_A(I)
            If Pw(I, J).X = MyW.X Then
                Find_RT_Xlimits_AtEL(R, GWT.Z, xl, xr)  ' garantisce che per GW ok i profili sono definiti bene ma li devo definire a valle
                If R.y(1) = R.y(2) And R.x(2) > MyW.X And Pw(I, J).X < xl Then
                    If Pw(I, J).Y > R.y(1) Then
                        If Ny_A(I + 1) <> J Then
                            Pw(I + 1, J).DefinedHead = True

                            '\\ SOLO SE SOTTO FALDA OVVIAMENTE (aggiunto nel RC3):
                            Pw(I + 1, J).IsActive = True

                            Pw(I + 1, J).ClosedFlow = True
                            Pw(I + 1, J).Y = Pw(I, J).Y
                            Pw(I + 1, J).Ho = GWT.Z
                            Pw(I + 1, J).H = GWT.Z           ' aggiunto 9_2_16
                            Ny_A(I + 1) = J
                            Exit For
                        End If
                    End If
                End If
                Exit For
            End If
        Next

        dummy = Pw(I_Sx, J_SU)
        ' verso sinistra:
        If GWT.Zexc > R.y(0) + R.Tt Then ' portando verso sinistra la rigata di esercizio che magn risale
            Find_RT_Xlimits_AtEL(R, GWT.Zexc, xl, xr)
            For I = System.Math.Min(NX_tot, Ny_A.GetUpperBound(0)) To 1 Step -1
                J = Ny_A(I)
                If Pw(I - 1, J).X <= Dz Then GoTo SkipALL  ' i punti a valle non sono stati inizializzati
                If Pw(I, J).Y > GWT.Zexc Then  ' il punto sudietro la base non
                    Pw(I, J).Y = GWT.Zexc
                    Pw(I, J).DefinedHead = True
                    Pw(I, J).IsActive = True
                    Pw(I, J).ClosedFlow = False
                    Pw(I, J).Y = Pw(I, J).Y
                    Pw(I, J).Ho = GWT.Zexc
                    Pw(I, J).H = GWT.Zexc  ' aggiunto 9_2_16

                End If
                ' At the first column where xr falls between this node and its left neighbour, the
                ' neighbour is moved onto xr with head Zexc and Ny_A is updated. The whole routine
                ' then ends.
                If Pw(I, J).X > xr And Pw(I - 1, J).X < xr Then ' se parte da dentro la terra vado a sinistra finchè ripasso di nuovo sopra la terra
                    Pw(I - 1, J).X = xr
                    Pw(I - 1, J).DefinedHead = True
                    Pw(I - 1, J).IsActive = True
                    Pw(I - 1, J).ClosedFlow = True
                    Pw(I - 1, J).Y = Pw(I, J).Y
                    Pw(I - 1, J).Ho = GWT.Zexc
                    Pw(I - 1, J).H = GWT.Zexc  ' aggiunto 9_2_16
                    Ny_A(I - 1) = J
                    Exit Sub
                End If
                ' Water-table nodes that are already left of xr are pulled onto xr.
                If Pw(I, J).X < xr Then  ' Scarico tutto l'accidente...
                    Pw(I, J).X = xr
                    Pw(I, J).X = xr
                    Pw(I, J).DefinedHead = True
                    Pw(I, J).IsActive = True
                    Pw(I, J).ClosedFlow = True
                    Pw(I, J).Y = Pw(I, J).Y
                    Pw(I, J).Ho = GWT.Zexc
                    Pw(I, J).H = GWT.Zexc  ' aggiunto 9_2_16
                End If
            Next

        End If

        dummy = Pw(I_Sx, J_SU)
SkipALL:

    End Sub


    Public Sub  Second_Round_Refine_GW_RT_Wal(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef Pw(,) As GroundWaterPoint, ByRef Ny_A() As Integer, ByRef GWT As GroundWaterStageData)
        ' serve a pulire tutti i punti della griglia esterni al sottosuolo:       
        Dim I, J, J0 As Integer
        Dim NX_tot, NY_tot As Integer
        NX_tot = Pw.GetUpperBound(0)
        NY_tot = Pw.GetUpperBound(1)


        '\\------ rivalutato su punti interni al collo:
        For I = 0 To NX_tot ' scorrimento orizzontale
            For J = 0 To NY_tot ' scorrimento verticale
                ' Nodes in region 0 are deactivated. For the others, rows above Ny_A are dry and
                ' inactive, and the rest are wet and active.
                If Pw(I, J).OnWallIndex = 0 Then
                    Pw(I, J).IsActive = False

                Else    ' ALTRI PUNTI LIBERI
                    If J < Ny_A(I) Then
                        Pw(I, J).IsActive = False
                        Pw(I, J).IsAboveGWT = True
                    Else
                        Pw(I, J).IsActive = True
                        Pw(I, J).IsAboveGWT = False
                    End If
                    Select Case Pw(I, J).OnWallIndex
                        Case 7
                            ' The equality test only catches nodes that earlier passes snapped
                            ' exactly to GWT.Z. Nodes of type 7 or 12 above GWT.Z keep the flags
                            ' set by the Ny_A rule above.
                            If Pw(I, J).Y < GWT.Z Then
                                Pw(I, J).IsActive = True
                                Pw(I, J).ClosedFlow = True
                                Pw(I, J).DefinedHead = False
                            ElseIf Pw(I, J).Y = GWT.Z Then
                                '// Siamo sopra al muro, ma cmq dobbiamo definire questo punto
                                Pw(I, J).IsActive = True
                                Pw(I, J).ClosedFlow = False
                                Pw(I, J).DefinedHead = True
                            End If

                        Case 12
                            If Pw(I, J).Y < GWT.Z Then
                                Pw(I, J).IsActive = True
                                Pw(I, J).ClosedFlow = True
                                Pw(I, J).DefinedHead = False
                            ElseIf Pw(I, J).Y = GWT.Z Then
                                '// Siamo sopra al muro, ma cmq dobbiamo definire questo punto
                                Pw(I, J).IsActive = True
                                Pw(I, J).ClosedFlow = False
                                Pw(I, J).DefinedHead = True
                            End If
                    End Select

                End If
            Next J
        Next I

        ' DYNAMIC UPDATE OF NyA for Excavation evolution matching
        For I = 1 To NX_tot - 1
            If Ny_A(I) > 0 Then
                For J0 = 0 To Ny_A(I) - 1
                    Pw(I, J0).X = Pw(I, Ny_A(I)).X
                Next
            End If
        Next

    End Sub


#End Region


End Module
