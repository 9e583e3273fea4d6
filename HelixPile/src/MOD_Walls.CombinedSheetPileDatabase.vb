' Loads a combined sheet-pile wall section from tab-delimited text tables into a Wall, and
' provides geometry helpers for walls. The section is a king pile (a single rolled beam, a beam
' pair or a pipe) paired with a sheet pile. Each loader skips the header line and takes the first
' row whose first column equals the designation; the two beam loaders can also filter by
' manufacturer. From that row it builds a beam, a sheet, a combined section and additional data.
' It converts them in place when the project is not in unit system 1, then writes them and the
' spacings into the caller's wall. The remaining members rebuild diaphragm sections as rectangles,
' test whether the king pile footprint fits within the wall width, choose a drawing offset, and
' find the perpendicular offset of a filler pile in a tangent wall.
Partial Module MOD_Walls

    Partial Public Class Wall

        'New For Combined Sheet Pile

        'Secant  Empty pile  _similar to combined sheet pile 


        'New For Hutsahots, If in wall there is only hutsahot with sheet piling

        Public Shared Function CombinedSheetPile_SinglePile_OpenFromDataBase(ByRef DES As String, ByRef W As Wall, ByRef MAN As String, ByRef MyI As ProjectInformation) As Boolean
            ' Any runtime failure jumps to err1, which closes the file. Examples are a missing
            ' file, a row shorter than the columns read below, or a non-numeric cell passed to
            ' CDbl. The function then returns False unless a row was already accepted, because a
            ' Boolean result starts as False.
            On Error GoTo err1
            Dim path As String, rec As String
            Dim Del() As String
            ' File number 1 stays open for the whole scan and is released only at err1.
            Dim FilNum As Integer = 1
            Dim cnt As Integer
            Dim myBeam As New SteelBeam
            Dim MySheet As New SheetPile
            Dim MySheet_Mod As New SheetPile
            Dim MySheet_Data As New CombinedSheetPileAdditionalData
            ' The folder and file name are appended straight onto ParentDirectory, so that value
            ' must already end with a path separator.
            path = ParentDirectory & "TXTdata\" & "SingleHpileCombinedSheetData.txt"

            FileOpen(FilNum, path, OpenMode.Input)
            ' cnt counts lines from zero, so the line at cnt 0 is the header and data rows begin
            ' at cnt 1.
            cnt = -1
            Do While Not EOF(FilNum)
                rec = LineInput(FilNum)
                cnt = cnt + 1

                If cnt = 0 Then
                    Del = rec.Split(Chr(Keys.Tab))
                End If

                If cnt > 0 Then
                    Dim pp As String()
                    pp = rec.Split(Chr(Keys.Tab))
                    If pp(0) IsNot Nothing Then
                        ' Only the first row that matches DES and passes the manufacturer test is
                        ' used; Exit Do stops the scan there, so later rows with the same
                        ' designation are ignored.
                        If pp(0) = DES Then
                            ' The text "All Manufacturers", in any letter case, turns the filter
                            ' off. Otherwise column 36 must equal MAN ignoring case, and a
                            ' mismatch jumps to jmp to read the next row.
                            Select Case MAN.ToUpper
                                Case "ALL MANUFACTURERS"
                                Case Else
                                    If pp(36).ToUpper <> MAN.ToUpper Then
                                        GoTo jmp
                                    End If
                            End Select
                            'Pile Data 
                            MySheet_Mod.Designation = DES
                            ' The combined section uses the designation as its shape name too, and
                            ' takes its country from the same column as the sheet's country.
                            MySheet_Mod.Shape = DES
                            MySheet_Mod.Country = pp(37)
                            MySheet_Data.SystemWidth = CDbl(pp(5))
                            MySheet_Data.v = CDbl(pp(6))
                            MySheet_Data.v1 = CDbl(pp(7))
                            MySheet_Data.v2 = CDbl(pp(8))
                            ' This table has only three v columns, so v3 repeats v2; vB3 below
                            ' repeats vB2 in the same way.
                            MySheet_Data.v3 = MySheet_Data.v2

                            MySheet_Mod.A = CDbl(pp(9))
                            MySheet_Mod.Ixx = CDbl(pp(10))
                            MySheet_Data.Sxx1 = CDbl(pp(11))
                            MySheet_Data.Sxx2 = CDbl(pp(12))
                            ' The combined section modulus is the smaller of the two fibre values,
                            ' e.g. Sxx1 3000 and Sxx2 2500 give 2500.
                            MySheet_Mod.Sxx = Math.Min(MySheet_Data.Sxx1, MySheet_Data.Sxx2)
                            MySheet_Mod.Alpha = 89.7
                            myBeam.Type = 0
                            myBeam.Name = pp(1)
                            myBeam.DES = myBeam.Name
                            'beam wing Data 
                            MySheet_Data.vB = CDbl(pp(16))
                            MySheet_Data.vB1 = CDbl(pp(17))
                            MySheet_Data.vB2 = CDbl(pp(18))
                            MySheet_Data.vB3 = MySheet_Data.vB2

                            MySheet_Data.u = CDbl(pp(19))
                            MySheet_Data.u1 = CDbl(pp(20))
                            myBeam.A = CDbl(pp(21))
                            myBeam.W = CDbl(pp(22))
                            myBeam.D = CDbl(pp(23))
                            myBeam.bf = CDbl(pp(24))
                            myBeam.tf = CDbl(pp(25))
                            myBeam.tw = CDbl(pp(26))
                            myBeam.k = CDbl(pp(27))
                            ' The tabulated k is increased by the flange thickness, and T is the
                            ' depth left after removing k at both flanges. D 36, tf 1 and a table
                            ' k of 0.5 give k 1.5 and T 33.
                            myBeam.k = myBeam.tf + myBeam.k

                            myBeam.T = myBeam.D - 2 * myBeam.k
                            myBeam.Ixx = CDbl(pp(28))
                            myBeam.Iyy = CDbl(pp(29))
                            myBeam.Sxx = CDbl(pp(30))
                            myBeam.Syy = CDbl(pp(31))
                            ' Plastic moduli are set equal to the elastic ones instead of being
                            ' read. Cw is computed from the beam filled so far, so it must follow
                            ' the dimension and property assignments above.
                            myBeam.Zxx = myBeam.Sxx
                            myBeam.Zyy = myBeam.Syy
                            myBeam.Cw = Steel_Ibeam_Cw(myBeam)

                            MySheet_Data.SxxB2 = CDbl(pp(32))


                            myBeam.rX = CDbl(pp(33))
                            myBeam.rY = CDbl(pp(34))

                            ' J is the square root of Ixx² + Iyy², and rT is the square root of J
                            ' over A. Both come from the tabulated values, ahead of the unit
                            ' conversion below.
                            myBeam.J = Math.Sqrt(myBeam.Iyy ^ 2 + myBeam.Ixx ^ 2)
                            myBeam.rT = Math.Sqrt(myBeam.J / myBeam.A)

                            'sheet Data 
                            MySheet.Designation = pp(35)
                            MySheet.Manufacturer = pp(36)
                            MySheet.Country = pp(37)
                            MySheet.Shape = pp(38)
                            MySheet.Interlock = pp(39)
                            MySheet.HotRolled = pp(40)
                            MySheet.A = CDbl(pp(41))
                            MySheet.b = CDbl(pp(42))
                            MySheet.W = CDbl(pp(43))
                            MySheet.h = CDbl(pp(44))
                            MySheet.Tf = CDbl(pp(45))
                            MySheet.Tw = CDbl(pp(46))
                            MySheet.Ixx = CDbl(pp(47))
                            MySheet.Sxx = CDbl(pp(48))
                            MySheet.Alpha = CDbl(pp(49))

                            ' For any unit system other than 1, one converter from UnitConvert(0)
                            ' to the project's system is built. It is applied in place to the
                            ' sheet, combined section, beam and additional data, all with the same
                            ' True flag.
                            If MyI.UnitSystem <> 1 Then
                                Dim myU As UnitConversion
                                myU = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                                ModifyUnits_SheetPile(MySheet, myU, True)
                                ModifyUnits_SheetPile(MySheet_Mod, myU, True)
                                ModifyUnits_SteelBeam(myBeam, myU, True)

                                CombinedSheetPileAddData_ModifyUnits(myU, MySheet_Data, True)

                            End If

                            W.UseDoubleChannel = False
                            ' The combined section's height and width are assigned after
                            ' conversion from already converted beam depth and sheet width, so
                            ' they are not converted a second time.
                            MySheet_Mod.h = myBeam.D
                            MySheet_Mod.b = MySheet.b


                            W.UseDoubleChannel = False
                            W.Sheet = MySheet
                            W.CombinedSheet = MySheet_Mod
                            W.CombinedSheetData = MySheet_Data
                            W.CombinedSheet.Manufacturer = pp(36)
                            W.Beam = myBeam

                            ' Wall width is beam depth times ConvDX, rounded to 2 decimals. The
                            ' four spacings S, Sact, Spass and Swater all get system width times
                            ' ConvDX, rounded to 3 decimals; e.g. a width of 2.5 with ConvDX 12
                            ' gives 30.
                            W.W = Math.Round(myBeam.D * MyI.ConvDX, 2)
                            W.S = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Sact = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Spass = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Swater = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)

                            CombinedSheetPile_SinglePile_OpenFromDataBase = True
                            Exit Do
                        End If

                    End If

                End If
' jmp sits at the loop end, so a row rejected by the manufacturer test simply moves on to the next
' line.
jmp:
            Loop
' Reached both on error and after the loop ends normally, so the file is closed on every way out
' of the scan.
err1:
            FileClose(FilNum)

        End Function


        Public Shared Function CombinedSheetPile_DoublePile_OpenFromDataBase(ByRef DES As String,
                                                                             ByRef W As Wall, ByRef MAN As String, ByRef MyI As ProjectInformation) As Boolean
            On Error GoTo err1
            ' The result is set False up front and becomes True only once a row has been copied
            ' into the wall.
            CombinedSheetPile_DoublePile_OpenFromDataBase = False
            Dim path As String, rec As String
            Dim Del() As String

            path = ParentDirectory & "TXTdata\" & "DoubleHpileCombinedSheetData.txt"
            Dim FilNum As Integer = 1
            FileOpen(FilNum, path, OpenMode.Input)
            Dim cnt As Integer
            Dim myBeam As New SteelBeam
            Dim MySheet As New SheetPile
            Dim MySheet_Mod As New SheetPile
            Dim MySheet_Data As New CombinedSheetPileAdditionalData
            cnt = -1
            Do While Not EOF(FilNum)
                rec = LineInput(FilNum)
                cnt = cnt + 1

                If cnt = 0 Then
                    Del = rec.Split(Chr(Keys.Tab))
                End If

                If cnt > 0 Then
                    Dim pp As String()
                    pp = rec.Split(Chr(Keys.Tab))
                    If pp(0) IsNot Nothing Then
                        ' Matching works as in the single-beam loader, but the manufacturer sits
                        ' in column 38 because this table has extra columns.
                        If pp(0) = DES Then
                            Select Case MAN.ToUpper
                                Case "ALL MANUFACTURERS"
                                Case Else
                                    If pp(38).ToUpper <> MAN.ToUpper Then
                                        GoTo jmp
                                    End If
                            End Select

                            'Pile Data 
                            MySheet_Mod.Designation = DES
                            MySheet_Mod.Shape = DES
                            MySheet_Mod.Country = pp(39)
                            MySheet_Data.SystemWidth = CDbl(pp(5))
                            MySheet_Data.v = CDbl(pp(6))
                            MySheet_Data.v1 = CDbl(pp(7))
                            MySheet_Data.v2 = CDbl(pp(8))
                            ' Here v3, and vB3 below, have their own columns. This shifts later
                            ' columns by one, and from u onward by two, compared with the
                            ' single-beam table.
                            MySheet_Data.v3 = CDbl(pp(9))

                            MySheet_Mod.A = CDbl(pp(10))
                            MySheet_Mod.Ixx = CDbl(pp(11))
                            MySheet_Data.Sxx1 = CDbl(pp(12))
                            MySheet_Data.Sxx2 = CDbl(pp(13))
                            MySheet_Mod.Sxx = Math.Min(MySheet_Data.Sxx1, MySheet_Data.Sxx2)
                            MySheet_Mod.Alpha = 89.7
                            myBeam.Type = 0
                            myBeam.Name = pp(1)
                            myBeam.DES = myBeam.Name
                            'beam wing Data 
                            MySheet_Data.vB = CDbl(pp(17))
                            MySheet_Data.vB1 = CDbl(pp(18))
                            MySheet_Data.vB2 = CDbl(pp(19))
                            MySheet_Data.vB3 = CDbl(pp(20))

                            MySheet_Data.u = CDbl(pp(21))
                            MySheet_Data.u1 = CDbl(pp(22))
                            myBeam.A = CDbl(pp(23))
                            myBeam.W = CDbl(pp(24))
                            myBeam.D = CDbl(pp(25))
                            myBeam.bf = CDbl(pp(26))
                            myBeam.tf = CDbl(pp(27))
                            myBeam.tw = CDbl(pp(28))
                            myBeam.k = CDbl(pp(29))
                            myBeam.k = myBeam.tf + myBeam.k

                            myBeam.T = myBeam.D - 2 * myBeam.k
                            myBeam.Ixx = CDbl(pp(30))
                            myBeam.Iyy = CDbl(pp(31))
                            myBeam.Sxx = CDbl(pp(32))
                            myBeam.Syy = CDbl(pp(33))
                            ' Area, moments of inertia and elastic moduli are halved right after
                            ' reading, e.g. a tabulated A of 40 becomes 20. Zxx, Zyy, Cw, J and rT
                            ' are then all derived from the halved figures, while rX and rY are
                            ' read unchanged.
                            myBeam.A = myBeam.A * 0.5
                            myBeam.Ixx = myBeam.Ixx * 0.5
                            myBeam.Sxx = myBeam.Sxx * 0.5
                            myBeam.Syy = myBeam.Syy * 0.5
                            myBeam.Iyy = myBeam.Iyy * 0.5
                            myBeam.Zxx = myBeam.Sxx
                            myBeam.Zyy = myBeam.Syy
                            myBeam.Cw = Steel_Ibeam_Cw(myBeam)

                            MySheet_Data.SxxB2 = CDbl(pp(34))


                            myBeam.rX = CDbl(pp(35))
                            myBeam.rY = CDbl(pp(36))

                            myBeam.J = Math.Sqrt(myBeam.Iyy ^ 2 + myBeam.Ixx ^ 2)
                            myBeam.rT = Math.Sqrt(myBeam.J / myBeam.A)

                            'sheet Data 
                            MySheet.Designation = pp(37)
                            MySheet.Manufacturer = pp(38)
                            MySheet.Country = pp(39)
                            MySheet.Shape = pp(40)
                            MySheet.Interlock = pp(41)
                            MySheet.HotRolled = pp(42)
                            MySheet.A = CDbl(pp(43))
                            MySheet.b = CDbl(pp(44))
                            MySheet.W = CDbl(pp(45))
                            MySheet.h = CDbl(pp(46))
                            MySheet.Tf = CDbl(pp(47))
                            MySheet.Tw = CDbl(pp(48))
                            MySheet.Ixx = CDbl(pp(49))
                            MySheet.Sxx = CDbl(pp(50))
                            MySheet.Alpha = CDbl(pp(51))

                            If MyI.UnitSystem <> 1 Then
                                Dim myU As UnitConversion
                                myU = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                                ModifyUnits_SheetPile(MySheet, myU, True)
                                ModifyUnits_SheetPile(MySheet_Mod, myU, True)
                                ModifyUnits_SteelBeam(myBeam, myU, True)
                                CombinedSheetPileAddData_ModifyUnits(myU, MySheet_Data, True)

                            End If

                            MySheet_Mod.h = myBeam.D
                            MySheet_Mod.b = MySheet.b

                            ' Marks the wall as a double-beam combined wall; the single-beam and
                            ' pipe loaders set this flag False.
                            W.UseDoubleChannel = True


                            W.Sheet = MySheet
                            W.CombinedSheet = MySheet_Mod
                            W.CombinedSheetData = MySheet_Data
                            ' Manufacturer and country of the combined section are copied from the
                            ' sheet, whereas the single-beam loader copies only the manufacturer
                            ' column.
                            W.CombinedSheet.Manufacturer = MySheet.Manufacturer
                            W.CombinedSheet.Country = MySheet.Country
                            W.Beam = myBeam

                            W.W = Math.Round(myBeam.D * MyI.ConvDX, 2)
                            W.S = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Sact = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Spass = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Swater = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)

                            CombinedSheetPile_DoublePile_OpenFromDataBase = True

                            Exit Do
                        End If
                    End If

                End If
jmp:
            Loop
err1:
            FileClose(FilNum)
        End Function

        ''' <summary>
        ''' There is no manufacturer parameter, so the first row whose designation matches is taken
        ''' whatever its maker.
        ''' </summary>
        Public Shared Function CombinedSheetPile_PipePile_OpenFromDataBase(ByRef DES As String,
                                                                           ByRef W As Wall, ByRef MyI As ProjectInformation) As Boolean


            On Error GoTo err1

            CombinedSheetPile_PipePile_OpenFromDataBase = False


            Dim path As String, rec As String
            Dim Del() As String

            path = ParentDirectory & "TXTdata\" & "CombinedSheetPipePileData.txt"
            Dim FilNum As Integer = 1
            FileOpen(FilNum, path, OpenMode.Input)
            Dim cnt As Integer
            Dim myBeam As New SteelBeam
            Dim MySheet As New SheetPile
            Dim MySheet_Mod As New SheetPile
            Dim MySheet_Data As New CombinedSheetPileAdditionalData


            cnt = -1
            ' The sheet's Zxx starts at -1 and is not read from this table.
            MySheet.Zxx = -1

            Do While Not EOF(FilNum)
                rec = LineInput(FilNum)
                cnt = cnt + 1

                If cnt = 0 Then
                    Del = rec.Split(Chr(Keys.Tab))
                End If

                If cnt > 0 Then
                    Dim pp As String()
                    pp = rec.Split(Chr(Keys.Tab))
                    If pp(0) IsNot Nothing Then
                        If pp(0) = DES Then
                            'Pile Data 
                            MySheet_Mod.Designation = DES
                            MySheet_Mod.Shape = DES
                            MySheet_Mod.Country = pp(10)
                            ' All four v distances are half the pipe diameter from column 1, e.g.
                            ' a diameter of 24 gives 12 for v through v3.
                            MySheet_Data.v = CDbl(pp(1)) / 2
                            MySheet_Data.v1 = MySheet_Data.v
                            MySheet_Data.v2 = MySheet_Data.v
                            MySheet_Data.v3 = MySheet_Data.v

                            myBeam.D = CDbl(pp(1))
                            myBeam.tP = CDbl(pp(2))
                            MySheet_Mod.W = CDbl(pp(3))

                            MySheet_Data.SystemWidth = CDbl(pp(4))
                            MySheet_Mod.Ixx = CDbl(pp(5))
                            MySheet_Mod.A = CDbl(pp(7))
                            MySheet_Data.Sxx1 = CDbl(pp(6))
                            ' Both fibre moduli come from column 6, so the minimum below is just
                            ' that value. Note that Ixx is column 5 and A is column 7.
                            MySheet_Data.Sxx2 = CDbl(pp(6))

                            MySheet_Mod.Sxx = Math.Min(MySheet_Data.Sxx1, MySheet_Data.Sxx2)
                            MySheet_Mod.Alpha = 89.7
                            myBeam.Type = 1
                            ' The beam name is built from the diameter and wall-thickness text,
                            ' e.g. "24" and "0.5" give PP24X0.5.
                            myBeam.Name = "PP" & pp(1) & "X" & pp(2)
                            myBeam.DES = myBeam.Name
                            'sheet Data 
                            MySheet.Designation = pp(8)
                            MySheet.Manufacturer = pp(9)
                            MySheet.Country = pp(10)
                            MySheet.Shape = pp(11)
                            MySheet.Interlock = pp(12)
                            MySheet.HotRolled = pp(13)
                            MySheet.A = CDbl(pp(14))
                            MySheet.b = CDbl(pp(15))
                            MySheet.W = CDbl(pp(16))
                            MySheet.h = CDbl(pp(17))
                            MySheet.Tf = CDbl(pp(18))
                            MySheet.Tw = CDbl(pp(19))
                            MySheet.Ixx = CDbl(pp(20))
                            MySheet.Sxx = CDbl(pp(21))
                            MySheet.Alpha = CDbl(pp(22))

                            ' The pipe's section properties are computed from D and tP with the
                            ' project's rounding settings rather than read from the table. Both
                            ' axes share the same values.
                            myBeam.Iyy = PipeI(myBeam.D, myBeam.tP, MyI.RoundIX)
                            myBeam.Ixx = myBeam.Iyy

                            myBeam.Sxx = PipeSxx(myBeam.D, myBeam.tP, MyI.RoundIX)

                            myBeam.Syy = myBeam.Sxx


                            myBeam.Zxx = PipeZ(myBeam.D, myBeam.tP, MyI.RoundIX)
                            myBeam.Zyy = myBeam.Zxx

                            ' The warping constant is a fixed value here, not derived from the
                            ' pipe geometry.
                            myBeam.Cw = 1000000

                            myBeam.A = PipeA(myBeam.D, myBeam.tP, MyI.RoundA)

                            ' Weight per length is A / 144 * 490, e.g. an area of 20 gives about
                            ' 68.06.
                            myBeam.W = myBeam.A / 144.0 * 490

                            ' A pipe has no wing geometry, so vB through vB3, u, u1, k and T are
                            ' all zero.
                            MySheet_Data.vB = 0
                            MySheet_Data.vB1 = 0
                            MySheet_Data.vB2 = 0
                            MySheet_Data.vB3 = 0
                            MySheet_Data.u = 0
                            MySheet_Data.u1 = 0
                            myBeam.k = 0
                            myBeam.k = 0

                            myBeam.T = 0

                            ' rX is the square root of Ixx over A, with rY equal; J and rT follow
                            ' the same formulas as in the beam loaders.
                            myBeam.rX = Math.Sqrt(myBeam.Ixx / myBeam.A)
                            myBeam.rY = myBeam.rX

                            myBeam.J = Math.Sqrt(myBeam.Iyy ^ 2 + myBeam.Ixx ^ 2)
                            myBeam.rT = Math.Sqrt(myBeam.J / myBeam.A)


                            ' The 89.7 set above is replaced by 89.0 before conversion, so the
                            ' pipe's combined section ends with 89.0.
                            MySheet_Mod.Alpha = 89.0
                            If MyI.UnitSystem <> 1 Then
                                Dim myU As UnitConversion
                                myU = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                                ModifyUnits_SheetPile(MySheet, myU, True)
                                ModifyUnits_SheetPile(MySheet_Mod, myU, True)
                                ModifyUnits_SteelBeam(myBeam, myU, True)
                                CombinedSheetPileAddData_ModifyUnits(myU, MySheet_Data, True)
                            End If

                            W.UseDoubleChannel = False
                            ' As in the other loaders, height and width are taken after conversion
                            ' from the converted pipe diameter and sheet width.
                            MySheet_Mod.h = myBeam.D
                            MySheet_Mod.b = MySheet.b

                            W.UseDoubleChannel = False
                            W.Sheet = MySheet
                            W.CombinedSheet = MySheet_Mod
                            W.CombinedSheetData = MySheet_Data

                            W.Beam = myBeam

                            W.W = Math.Round(myBeam.D * MyI.ConvDX, 2)
                            W.S = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Sact = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Spass = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)
                            W.Swater = Math.Round(MySheet_Data.SystemWidth * MyI.ConvDX, 3)

                            CombinedSheetPile_PipePile_OpenFromDataBase = True
                            Exit Do
                        End If
                    End If

                End If

            Loop
err1:
            FileClose(FilNum)

        End Function

        ''' <summary>
        ''' Calls SetRectangular on every wall in the array, so each element must be non-Nothing.
        ''' </summary>
        Public Shared Sub SetRectangularForList(ByRef L() As Wall)
            For Each Wal As Wall In L
                Wal.SetRectangular()
            Next
        End Sub

        Public Sub SetRectangular()
            ' Switches the wall to type 4 with class index 20 and rebuilds each diaphragm section
            ' as a solid rectangle. Area is Bf × H, e.g. Bf 2 and H 3 give 6, and Ixx comes from
            ' RectIxx.
            WallType = 4
            WallTypeClassIndex = 20

            For Each C As ConcreteSection In Diaphragm
                C.Type = 0
                C.A = C.Bf * C.H
                C.Ixx = RectIxx(C.Bf, C.H)
            Next
        End Sub

        Public Function HasExternalConcreteSoldierPile(ByRef MyI As ProjectInformation) As Boolean
            Dim WC As WallTypeClass = WallTypeClasses(Me.WallTypeClassIndex)
            Dim dx As Double
            Dim Ib As SteelBeam
            ' A wall whose class uses no steel beam returns False at once.
            If WC.UsesSteelBeam = True Then
                Dim TypeOK As Boolean
                If WC.UsesSteelBeam = True Then
                    dx = -1
                    Ib = Me.Beam
                    Select Case WC.WallType
                        ' TypeOK starts False; only class wall types 4 and 43 use the two-beam
                        ' width 2·bf + ChannelOffset.
                        Case 4, 43
                            TypeOK = True
                    End Select

                    If TypeOK = True Then
                        ' dx is the diagonal of the beam footprint in wall units, e.g. bf 6,
                        ' ChannelOffset 0, D 16 and ConvDX 1 give the square root of 144 + 256,
                        ' which is 20.
                        dx = ((2 * Ib.bf + Me.ChannelOffset) ^ 2.0 + Ib.D ^ 2.0) ^ 0.5 * MyI.ConvDX
                    Else
                        Select Case Ib.Type
                            ' Beam types 1 and 5 use the depth alone. Other types use the diagonal
                            ' of bf and D, e.g. bf 12 and D 24 give about 26.83.
                            Case 1, 5
                                dx = Ib.D * MyI.ConvDX
                            Case Else
                                dx = (Ib.bf ^ 2.0 + Ib.D ^ 2.0) ^ 0.5 * MyI.ConvDX
                        End Select
                    End If
                    ' The footprint fits when rounded dx is at most rounded W, e.g. 26.83 against
                    ' a W of 30; equal values count as fitting.
                    If Math.Round(dx, 3) <= Math.Round(Me.W, 3) Then
                        HasExternalConcreteSoldierPile = True
                    Else
                        HasExternalConcreteSoldierPile = False
                    End If
                End If

            Else
                HasExternalConcreteSoldierPile = False
                Exit Function
            End If

        End Function

        ''' <summary>
        ''' Starts from a NODE built with False and fills X and Y according to WallType; a branch
        ''' that sets nothing returns the node as constructed.
        ''' </summary>
        Public Function GetDrawOffset(ByRef MyI As ProjectInformation) As NODE
            GetDrawOffset = New MOD_NodeClass.NODE(False)
            Dim WC As WallTypeClass
            Select Case WallType
                Case 0
                    WC = WallTypeClasses(Me.WallTypeClassIndex)
                    Dim _dx As Double = -1
                    Dim Ib As SteelBeam
                    Dim CustomOffsetYDistance As Double = 0

                    If WC.UsesSteelBeam = True Then
                        Dim TypeOK As Boolean
                        Ib = Me.Beam

                        Dim CustomOffsetXDistance As Double = 0
                        Select Case WC.WallType
                            Case 4, 43
                                TypeOK = True
                        End Select

                        If TypeOK = True Then
                            _dx = ((2 * Ib.bf + Me.ChannelOffset) ^ 2.0 + Ib.D ^ 2.0) ^ 0.5 * MyI.ConvDX
                            CustomOffsetXDistance = (2 * Ib.bf + Me.ChannelOffset) * MyI.ConvDX / 2
                            CustomOffsetYDistance = Ib.D * MyI.ConvDX
                        Else
                            Select Case Ib.Type
                                Case 1, 5
                                    _dx = Ib.D * MyI.ConvDX
                                    CustomOffsetXDistance = _dx / 2
                                Case Else
                                    _dx = (Ib.bf ^ 2.0 + Ib.D ^ 2.0) ^ 0.5 * MyI.ConvDX
                                    CustomOffsetXDistance = Ib.bf * MyI.ConvDX / 2
                            End Select
                            CustomOffsetYDistance = Ib.D * MyI.ConvDX

                        End If
                        ' If the footprint fits within W, both offsets are W/2. Otherwise X is
                        ' half the footprint width and Y half the depth; e.g. bf 12, D 24, ConvDX
                        ' 1 and W 20 give X 6 and Y 12.
                        If Math.Round(_dx, 3) <= Math.Round(Me.W, 3) Then
                            GetDrawOffset.X = Me.W / 2
                            GetDrawOffset.Y = Me.W / 2
                        Else
                            GetDrawOffset.X = CustomOffsetXDistance
                            GetDrawOffset.Y = CustomOffsetYDistance / 2
                        End If
                    ElseIf WC.UsesTimberMAT = True Then
                        ' Timber-mat classes 33 and 42 get W/2 offsets, while other timber-mat
                        ' classes jump to jmp and return the node unchanged.
                        Select Case WallTypeClassIndex
                            Case 33, 42
                                GetDrawOffset.X = Me.W / 2
                                GetDrawOffset.Y = Me.W / 2
                            Case Else
                                GoTo jmp
                        End Select
                    Else
                        GetDrawOffset.X = Me.W / 2
                        GetDrawOffset.Y = Me.W / 2
                    End If

                Case 1
                    ' Sheet walls use the full sheet width times ConvDX for X.
                    GetDrawOffset.X = Me.Sheet.b * MyI.ConvDX
                    GetDrawOffset.Y = Me.W / 2
                Case 2, 3
                    GetDrawOffset.X = Me.W / 2
                    GetDrawOffset.Y = Me.W / 2
                Case 4
                    ' Reads the first diaphragm section, so Diaphragm must hold at least one.
                    ' Section types 1 and 2 give half its Bf; other types give half the spacing S.
                    Select Case Me.Diaphragm(0).Type
                        Case 1, 2
                            GetDrawOffset.X = Me.Diaphragm(0).Bf * MyI.ConvDX / 2
                            GetDrawOffset.Y = Me.W / 2
                        Case Else
                            GetDrawOffset.X = Me.S / 2
                            GetDrawOffset.Y = Me.W / 2
                    End Select
                Case 5
                    Dim t As Double = Me.Beam.bf * MyI.ConvDX
                    Select Case Me.Beam.Type
                        Case 0
                            If Me.WallTypeClassIndex = 27 Then
                                t = t * 2
                            End If
                        Case 1
                            t = Me.Beam.D * MyI.ConvDX
                        Case 2
                        Case 3
                    End Select
                    ' Type 5 walls return X as 0 and Y as half the wall width.
                    GetDrawOffset.X = 0
                    GetDrawOffset.Y = Me.W / 2
                Case Else
                    ' Any other wall type uses half of S for X and half of W for Y.
                    GetDrawOffset.X = Me.S / 2
                    GetDrawOffset.Y = Me.W / 2
            End Select
jmp:
        End Function

        ''' <summary>
        ''' Only a type 3 wall with a filler pile gets PileOffset recomputed; any other wall keeps
        ''' its current value.
        ''' </summary>
        Public Sub SetOffsetForTangentOffsetWall()
            If WallType = 3 Then
                If HasFillerPile = True Then
                    Dim normalDistance As Double = CalculateNormalDistanceOffsetTangentWall()
                    PileOffset = normalDistance
                End If

            End If


        End Sub
        Public Function CalculateNormalDistanceOffsetTangentWall() As Double

            ' The primary pile size is W. The filler size is also W unless
            ' Secant_EmptyPile_Different is set, in which case Secant_EmptyPile_Size is used.
            Dim EmptyPile_Size_ As Double = W
            If Secant_EmptyPile_Different = True Then
                EmptyPile_Size_ = Secant_EmptyPile_Size
            End If
            Return CalculateNormalDistanceOffsetTangentWall(W, S, EmptyPile_Size_)


        End Function

        ''' <summary>
        ''' Returns how far the filler pile's centre sits off the line through the two primary
        ''' centres when it touches both primary piles.
        ''' </summary>
        Public Function CalculateNormalDistanceOffsetTangentWall(d As Double, S As Double, di As Double) As Double
            ' S is the distance between the centers of the two soldier piles.
            ' d is the diameter Of the primary soldier piles.
            ' di Is the diameter Of the smaller diaphragm pile.
            If S - d >= di Then
                Return 0
            End If

            Dim R = d / 2.0      ' Radius Of primary piles
            Dim r1 = di / 2.0      ' Radius Of diaphragm pile
            Dim L2 = S / 2.0      ' Half the distance between primary pile centers

            Dim a = R + r1
            Dim numerator = a * a - L2 * L2

            ' A negative numerator throws ArgumentException. SetOffsetForTangentOffsetWall does
            ' not catch it, so it reaches that method's caller.
            If numerator < 0 Then
                Throw New ArgumentException("Invalid geometry: Cannot fit pile of this size between the main piles")
            End If

            ' The filler centre is R + r1 from each primary centre and S/2 along the line, giving
            ' the square root of (R + r1)² − (S/2)². For d 24, S 30, di 12 that is the square root
            ' of 324 − 225, about 9.95.
            Return Math.Sqrt(numerator)
        End Function

        ''' <summary>
        ''' Checks whether a filler pile of diameter di can touch both primary piles of diameter d
        ''' placed S apart.
        ''' </summary>
        Public Shared Function IsGeometryValidOffsetTangentWall(d As Double, S As Double, di As Double) As Boolean
            If d <= 0 OrElse S <= 0 OrElse di <= 0 Then Return False
            ' Primary piles whose centres are no more than one diameter apart touch or overlap, so
            ' the geometry is rejected.
            If S <= d Then Return False

            Dim R = d / 2.0
            Dim r1 = di / 2.0
            Dim L2 = S / 2.0

            Dim numerator = (R + r1) ^ 2 - L2 ^ 2
            ' True when R + r1 reaches half the spacing. For d 24 and S 30, di 12 gives 324 − 225
            ' ≥ 0 and is valid, while di 4 gives 196 − 225 and is not.
            Return numerator >= 0
        End Function
    End Class




End Module
