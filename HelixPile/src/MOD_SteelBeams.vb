' Loads steel and pipe section catalogues from delimited text files in the TXTdata folder under
' ParentDirectory. Each routine either adds names to a late-bound list control or fills parallel
' arrays of designation, depth, weight, Sxx and standard. The two array loaders share file number
' 1. They take turns through a flag that is checked and set under a lock, and cleared once the
' reader is finished. Each array loader parses a row into a SteelBeam, converts its units when the
' row's code differs from MyU, and filters by standard, type, an optional slenderness limit and
' optional size limits. A separate function compares two SteelBeam values field by field, and
' integer constants give the section type codes.
Partial Module MOD_SteelBeams
    Public UseEUdesignations As Boolean
    Private hpPileNameDictionary As New Dictionary(Of String, String)

    ''' <summary>
    ''' Section type codes stored in SteelBeam.Type; the database loaders here set only 0 (beam) and
    ''' 3 (channel), and SteelBeam_Type_DoubleH is also used as a column index when reading k.
    ''' </summary>
    Public Const SteelBeam_Type_Beam As Integer = 0
    Public Const SteelBeam_Type_Pipe As Integer = 1
    Public Const SteelBeam_Type_HS As Integer = 2
    Public Const SteelBeam_Type_Channel As Integer = 3
    Public Const SteelBeam_Type_Beam_Asymetric As Integer = 4
    Public Const SteelBeam_Type_SolidPipe As Integer = 5
    Public Const SteelBeam_Type_SolidRect As Integer = 6
    Public Const SteelBeam_Type_LBeam As Integer = 7
    Public Const SteelBeam_Type_Custom As Integer = 8
    Public Const SteelBeam_Type_SheetPile As Integer = 9
    Public Const SteelBeam_Type_DoubleH As Integer = 10

    ''' <summary>
    ''' Set True by an array loader once it has claimed file number 1 and reset False after that
    ''' loader closes it; another caller polls it every 0.5 s until it is False.
    ''' </summary>
    Public SteelBeamDBfileIsOpen As Boolean
    ''' <summary>
    ''' Guards the check-and-set of SteelBeamDBfileIsOpen so two threads cannot both see False and
    ''' both claim file number 1.
    ''' </summary>
    Private ReadOnly SteelBeamDBfileLock As New Object

    ''' <summary>
    ''' Returns True only when every listed property is equal, stopping at the first difference;
    ''' numeric properties are compared with &lt;&gt; and no tolerance, so values differing only by
    ''' rounding make the sections differ. Neither argument is modified despite ByRef.
    ''' </summary>
    Public Function SteelBeamMatches(ByRef s1 As SteelBeam, ByRef s2 As SteelBeam) As Boolean

        If s1.DES <> s2.DES Then Return False
        If s1.Name <> s2.Name Then Return False
        If s1.Section <> s2.Section Then Return False
        If s1.Type <> s2.Type Then Return False
        If s1.IsCustom <> s2.IsCustom Then Return False
        If s1.IsComposite <> s2.IsComposite Then Return False
        If s1.WebIsCompact <> s2.WebIsCompact Then Return False
        If s1.WebIsCompactB <> s2.WebIsCompactB Then Return False
        If s1.FlangeIsCompact <> s2.FlangeIsCompact Then Return False
        If s1.FlangeIsCompactB <> s2.FlangeIsCompactB Then Return False
        If s1.Rotation <> s2.Rotation Then Return False
        If s1.IsFlat <> s2.IsFlat Then Return False
        If s1.E <> s2.E Then Return False
        If s1.Ixx <> s2.Ixx Then Return False
        If s1.Iyy <> s2.Iyy Then Return False
        If s1.Sxx <> s2.Sxx Then Return False
        If s1.Syy <> s2.Syy Then Return False
        If s1.A <> s2.A Then Return False
        If s1.D <> s2.D Then Return False
        If s1.tP <> s2.tP Then Return False
        If s1.bf <> s2.bf Then Return False
        If s1.tf <> s2.tf Then Return False
        If s1.tw <> s2.tw Then Return False
        If s1.T <> s2.T Then Return False
        If s1.k <> s2.k Then Return False
        If s1.Fy <> s2.Fy Then Return False
        If s1.Fall <> s2.Fall Then Return False
        If s1.Fmax <> s2.Fmax Then Return False
        If s1.rX <> s2.rX Then Return False
        If s1.rY <> s2.rY Then Return False
        If s1.rT <> s2.rT Then Return False
        If s1.J <> s2.J Then Return False
        If s1.W <> s2.W Then Return False
        If s1.Cw <> s2.Cw Then Return False
        If s1.Zxx <> s2.Zxx Then Return False
        If s1.Zyy <> s2.Zyy Then Return False
        If s1.Standard <> s2.Standard Then Return False

        If s1.IsWelded <> s2.IsWelded Then Return False
        If s1.IsColdFormed <> s2.IsColdFormed Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Clears target.Items and adds the name in column 0 of each data row. Standard 0 takes every
    ''' standard, otherwise only rows whose column 2 equals Standard. IncludeAllB True keeps every
    ''' type; otherwise IncludeOnlyChannelsB True keeps only type codes C or U, and False keeps
    ''' everything except them. Standard 1 with UseCanadian reads the Canadian file instead.
    ''' </summary>
    Public Sub UpdateBeamListFromDataBase(ByRef target As Object, Standard As Integer, ReadMetricDB As Boolean, IncludeOnlyChannelsB As Boolean, IncludeAllB As Boolean, ByRef UseCanadian As Boolean)
        'updates the beam list with the contents of the relevant steel database file in the TXTdata folder

        Dim MyStrd As String
        Dim Mytype As String
        Dim MyNum2 As Integer
        Dim MyName2 As String

        Dim myFilePath As String = ParentDirectory & "TXTdata\DATABASE_v3comb.txt"
        If Standard = 1 And UseCanadian Then myFilePath = ParentDirectory & "TXTdata\Database_Steel_Canadian.txt"


        ' target is late-bound, so Items is resolved at run time; a failed Clear is ignored and
        ' loading continues.
        Try
            target.Items.Clear()
        Catch ex As Exception

        End Try

        ' FreeFile gives an unused file number, so this routine takes no part in the file number 1
        ' locking used by the array loaders.
        Dim FILENO As Integer = FreeFile()
        Try
            FileOpen(FILENO, myFilePath, OpenMode.Input)

            ' The first two lines are headers and are read and discarded.
            Dim myLine As String = LineInput(FILENO)
            myLine = LineInput(FILENO)

            'For HELICAL PILE PROGRAM

            Do While (EOF(FILENO) = False)
                ' Fields are tab-separated; column 0 is the name, column 2 the standard and column
                ' 4 the type code. A row with fewer than five fields throws here, outside the
                ' inner Try, so the outer Catch ends the read with the message.
                Dim parts() = LineInput(FILENO).Split(Chr(9))
                Dim MyName1 = parts(0)
                MyStrd = parts(2)
                Dim temp = parts(3)
                Mytype = parts(4)

                ' This conversion also runs outside the inner Try, so a non-numeric standard
                ' column ends the whole read rather than skipping the row.
                MyNum2 = CInt(MyStrd)
                Try
                    MyNum2 = CInt(MyStrd)
                    Dim doAdd As Boolean = False
                    If Standard = 0 Then
                        doAdd = True
                    ElseIf Standard = MyNum2 Then
                        doAdd = True
                    Else
                        ' Rows of another standard are skipped before the type filter is looked
                        ' at.
                        Continue Do
                    End If

                    ' For example, a C row with IncludeAllB and IncludeOnlyChannelsB both False
                    ' gets doAdd False, and any non-C, non-U row with IncludeOnlyChannelsB True
                    ' also gets doAdd False.
                    If IncludeAllB = False Then
                        If IncludeOnlyChannelsB Then
                            If Mytype = "C" Or Mytype = "U" Then

                                doAdd = True
                            Else
                                doAdd = False
                            End If
                        Else
                            If Mytype = "C" Or Mytype = "U" Then
                                doAdd = False
                            End If
                        End If

                    End If
                    If doAdd Then
                        ' A failed Add is swallowed by the inner Catch, so only that row is lost
                        ' and reading goes on.
                        target.Items.Add(MyName1)
                    End If

                Catch ex As Exception
                End Try

            Loop

        Catch ex As Exception
            ' Items already added before the failure remain in target.
            MsgBox("Steel Database file Databasev3_Comb.txt not found or other reading error." & myFilePath)
        Finally
            ' Runs on both success and failure so the file number is released.
            FileClose(FILENO)

        End Try

    End Sub

    ''' <summary>
    ''' Fills five parallel arrays that grow together and share index MyCNT. They are set to Nothing
    ''' first and stay Nothing when no row passes. IncludeType 1 adds only type 0 rows and -1 only
    ''' type 3 rows; any other value adds nothing. A nonzero Standard also requires column 2 to
    ''' equal it. Standard 1 with UseCanadian reads the Canadian file.
    ''' </summary>
    Public Sub UpdateBeamListFromDataBase_ARRAY(ByRef BM_L() As String, ByRef BM_D() As Double, ByRef BM_W() As Double, ByRef BM_Sxx() As Double, ByRef BM_STD() As Integer, ByRef Standard As Integer, ByRef ReadMetricDB As Boolean, ByRef IncludeType As Integer, ByRef MyU As Integer, UseCanadian As Boolean, Optional DiamSizeLimitsDx As List(Of Double) = Nothing)
        'updates the beam list with the contents of the relevant steel database file in the TXTdata folder
        Dim ignore As Boolean = False

        Dim myFilePath As String = ParentDirectory & "TXTdata\DATABASE_v3comb.txt"
        If Standard = 1 And UseCanadian Then myFilePath = ParentDirectory & "TXTdata\Database_Steel_Canadian.txt"


        Dim CNT As Integer = -1
        Dim MySteelGoT() As String
        Dim MySteel As New SteelBeam
        Dim MySTD As Integer
        BM_L = Nothing
        BM_D = Nothing
        BM_W = Nothing
        BM_Sxx = Nothing
        BM_STD = Nothing
        Dim MyCNT As Integer = -1


        Try

            ' The fixed file number 1 is shared with the other array loader, which is why the flag
            ' below is needed.
            Dim FILENO As Integer = 1
            'we will wait until any other thread has finished with filenumber 1
            SyncLock SteelBeamDBfileLock
                ' The wait runs inside the lock, so other callers block on the lock while this one
                ' polls; once the flag is False it is set True before the lock is released,
                ' claiming the file.
                Do While SteelBeamDBfileIsOpen = True
                    wait(0.5)

                Loop
                SteelBeamDBfileIsOpen = True
            End SyncLock

            Try
                ' Releases anything still open on number 1 so the FileOpen below is not refused
                ' for an open number; an error here is ignored.
                FileClose(FILENO)
            Catch ex As Exception

            End Try


            ' The loop ends once FileOpen succeeds, retrying every 0.5 s while the file exists and
            ' the open fails with an IO error. Any other failure ends the read.
            Do
                Try


                    FileOpen(FILENO, myFilePath, OpenMode.Input)
                    Exit Do
                Catch ex As Exception
                    If Not System.IO.File.Exists(myFilePath) OrElse Not TypeOf ex Is System.IO.IOException Then Throw
                    wait(0.5)
                End Try
            Loop

            Dim MyString As String

            Do While EOF(FILENO) = False

                CNT += 1
                MyString = LineInput(FILENO)
                If CNT >= 2 Then

                    'change any . for commas ...
                    Smart_DecimalStringReplace(MyString, ".")
                    MySteelGoT = MyString.Split(Chr(9))
                    ' Rows with five or fewer fields are skipped. The assignments below read up to
                    ' column 20, so a shorter row throws into the outer Catch, ending the read
                    ' with whatever was collected so far.
                    If MySteelGoT.GetUpperBound(0) > 4 Then

                        MySteel.DES = MySteelGoT(0)
                        MySteel.Section = MySteelGoT(0)
                        MySteel.W = MySteelGoT(1)
                        MySteel.Standard = MySteelGoT(2)
                        ' Column 3 is compared with MyU below and, less one, indexes UnitConvert
                        ' to choose the conversion.
                        MySTD = MySteelGoT(3)
                        MySteel.Type = 0
                        ' Any type code other than C or U leaves the row as type 0.
                        If MySteelGoT(4) = "C" Then MySteel.Type = 3 ' SteelBeam_Type_Channel
                        If MySteelGoT(4) = "U" Then MySteel.Type = 3 ' SteelBeam_Type_Channel
                        MySteel.A = MySteelGoT(5)
                        MySteel.D = MySteelGoT(6)
                        MySteel.bf = MySteelGoT(7)
                        MySteel.tw = MySteelGoT(8)
                        MySteel.tf = MySteelGoT(9)
                        ' SteelBeam_Type_DoubleH equals 10, so k comes from column 10.
                        MySteel.k = MySteelGoT(SteelBeam_Type_DoubleH)
                        MySteel.T = MySteel.D - 2 * MySteel.k
                        MySteel.Ixx = MySteelGoT(11)
                        MySteel.Zxx = MySteelGoT(12)
                        MySteel.Sxx = MySteelGoT(13)
                        MySteel.rX = MySteelGoT(14)
                        MySteel.Iyy = MySteelGoT(15)
                        MySteel.Zyy = MySteelGoT(16)
                        MySteel.Syy = MySteelGoT(17)
                        MySteel.rY = MySteelGoT(18)
                        Dim Iyy As Double = MySteel.Iyy
                        Dim tw As Double = MySteel.tw
                        Dim D As Double = MySteel.D
                        Dim k As Double = MySteel.k
                        Dim A As Double = MySteel.A
                        ' T is the depth less twice k, e.g. D 10 and k 1 give T 8; rT is then
                        ' rounded to two decimals.
                        Dim T As Double = D - 2 * k
                        MySteel.rT = Math.Round(rT_Beam(Iyy, A, tw, T, D, k), 2)
                        MySteel.J = MySteelGoT(19)
                        MySteel.Cw = MySteelGoT(20)

                        '22 1339 1864 232 1.91 107.0 2.47[in ^2]  0.293 9.76  7.20 [in^4] 0.583 25.9 99.5 3.80 7.25 1.73 44.9 5.20  9.41  3.08 [in]

                        ignore = False
                        ' ignore True marks a row to be added; it starts False for every row and
                        ' only these two type matches set it True.
                        If IncludeType = 1 AndAlso MySteel.Type = 0 Then ignore = True
                        If IncludeType = -1 AndAlso MySteel.Type = 3 Then ignore = True
                        ' With a nonzero Standard, rows of another standard are set back to False
                        ' and not added.
                        If Standard <> 0 Then If MySteel.Standard <> Standard Then ignore = False


                        If ignore = True Then
                            ' Conversion happens before the size check and before storing, so d2
                            ' and the output arrays are in MyU's units.
                            If MyU <> MySTD Then
                                Dim uc = DetermineUnitConvertor(UnitConvert(MySTD - 1), UnitConvert(MyU - 1))
                                ModifyUnits_SteelBeam(MySteel, uc, False)
                            End If
                            Dim addThis As Boolean = False
                            If DiamSizeLimitsDx Is Nothing Then
                                addThis = True
                            Else

                                ' d2 is the diagonal of the depth by flange-width rectangle, e.g.
                                ' D 10 and bf 4 give about 10.77; the row is added when any limit
                                ' exceeds that.
                                Dim d2 As Double 'pile/duct diaminfy pipe section can handle
                                d2 = Math.Sqrt(MySteel.D ^ 2 + MySteel.bf ^ 2)

                                For ii = 0 To DiamSizeLimitsDx.Count - 1

                                    If d2 < DiamSizeLimitsDx(ii) Then addThis = True : Exit For
                                Next
                            End If

                            ' ReDim Preserve grows every array by one element, keeping all five on
                            ' matching indexes.
                            If addThis Then
                                MyCNT += 1
                                ReDim Preserve BM_L(MyCNT)
                                ReDim Preserve BM_D(MyCNT)
                                ReDim Preserve BM_W(MyCNT)
                                ReDim Preserve BM_Sxx(MyCNT)
                                ReDim Preserve BM_STD(MyCNT)


                                BM_L(MyCNT) = MySteel.DES
                                BM_D(MyCNT) = MySteel.D
                                BM_W(MyCNT) = MySteel.W
                                BM_Sxx(MyCNT) = MySteel.Sxx
                                BM_STD(MyCNT) = MySteel.Standard

                            End If

                        End If


                    End If


                End If

            Loop

        Catch ex As Exception
        End Try

        ' Runs after a failure too, because the outer Catch swallows errors; the flag is then
        ' cleared so waiting callers can proceed.
        Try
            Dim FILENO As Integer = 1
            FileClose(1)
        Catch ex As Exception

        End Try
        SteelBeamDBfileIsOpen = False
    End Sub


    ''' <summary>
    ''' Same reading and filtering as UpdateBeamListFromDataBase_ARRAY, plus a slenderness filter.
    ''' When KLR_MAX is positive, a row is dropped if K·L/r about either axis exceeds KLR_MAX, using
    ''' the Lx, Kx, Ly and Ky of BM_Check.
    ''' </summary>
    Public Sub UpdateBeamListFromDataBase_ARRAY_WithBeamCheckAndKLR(ByRef BM_L() As String, ByRef BM_D() As Double, ByRef BM_W() As Double, ByRef BM_Sxx() As Double, ByRef BM_STD() As Integer, ByRef Standard As Integer, ByRef ReadMetricDB As Boolean, ByRef IncludeType As Integer, ByRef MyU As Integer, UseCanadian As Boolean, ByRef BM_Check As Beam_Check, ByRef KLR_MAX As Double, Optional DiamSizeLimitsDx As List(Of Double) = Nothing)
        'updates the beam list with the contents of the relevant steel database file in the TXTdata folder
        Dim ignore As Boolean = False

        Dim myFilePath As String = ParentDirectory & "TXTdata\DATABASE_v3comb.txt"
        If Standard = 1 And UseCanadian Then myFilePath = ParentDirectory & "TXTdata\Database_Steel_Canadian.txt"

        Dim CNT As Integer = -1
        Dim MySteelGoT() As String
        Dim MySteel As New SteelBeam
        Dim MySTD As Integer
        ' Um scales the BM_Check lengths in the slenderness check. It is ft_m when ReadMetricDB is
        ' set and MyU is 1, and 1 / ft_m when ReadMetricDB is not set and MyU is not 1. In other
        ' cases it stays 1.
        Dim Um As Double = 1
        If ReadMetricDB Then
            If MyU = 1 Then Um = ft_m
        Else
            If MyU <> 1 Then Um = 1 / ft_m
        End If

        BM_L = Nothing
        BM_D = Nothing
        BM_W = Nothing
        BM_Sxx = Nothing
        BM_STD = Nothing
        Dim MyCNT As Integer = -1


        Try

            ' Uses the same file number 1 and flag as UpdateBeamListFromDataBase_ARRAY, so the two
            ' loaders never read at the same time.
            Dim FILENO As Integer = 1
            'we will wait until any other thread has finished with filenumber 1
            SyncLock SteelBeamDBfileLock
                Do While SteelBeamDBfileIsOpen = True
                    wait(0.5)
                Loop
                SteelBeamDBfileIsOpen = True
            End SyncLock

            Try
                FileClose(FILENO)
            Catch ex As Exception

            End Try

            ' Retries the open every 0.5 s on an IO error while the file exists; a missing file or
            ' any other error goes to the outer Catch.
            Do
                Try
                    FileOpen(FILENO, myFilePath, OpenMode.Input)
                    Exit Do
                Catch ex As Exception
                    If Not System.IO.File.Exists(myFilePath) OrElse Not TypeOf ex Is System.IO.IOException Then Throw
                    wait(0.5)
                End Try
            Loop

            Dim MyString As String

            Do While EOF(FILENO) = False

                CNT += 1
                MyString = LineInput(FILENO)
                If CNT >= 2 Then

                    'change any . for commas ...
                    Smart_DecimalStringReplace(MyString, ".")
                    MySteelGoT = MyString.Split(Chr(9))
                    If MySteelGoT.GetUpperBound(0) > 4 Then

                        MySteel.DES = MySteelGoT(0)
                        MySteel.Section = MySteelGoT(0)
                        MySteel.W = MySteelGoT(1)
                        MySteel.Standard = MySteelGoT(2)
                        MySTD = MySteelGoT(3)
                        MySteel.Type = 0
                        If MySteelGoT(4) = "C" Then MySteel.Type = 3 ' SteelBeam_Type_Channel
                        If MySteelGoT(4) = "U" Then MySteel.Type = 3 ' SteelBeam_Type_Channel
                        MySteel.A = MySteelGoT(5)
                        MySteel.D = MySteelGoT(6)
                        MySteel.bf = MySteelGoT(7)
                        MySteel.tw = MySteelGoT(8)
                        MySteel.tf = MySteelGoT(9)
                        MySteel.k = MySteelGoT(SteelBeam_Type_DoubleH)
                        MySteel.T = MySteel.D - 2 * MySteel.k
                        MySteel.Ixx = MySteelGoT(11)
                        MySteel.Zxx = MySteelGoT(12)
                        MySteel.Sxx = MySteelGoT(13)
                        MySteel.rX = MySteelGoT(14)
                        MySteel.Iyy = MySteelGoT(15)
                        MySteel.Zyy = MySteelGoT(16)
                        MySteel.Syy = MySteelGoT(17)
                        MySteel.rY = MySteelGoT(18)
                        Dim Iyy As Double = MySteel.Iyy
                        Dim tw As Double = MySteel.tw
                        Dim D As Double = MySteel.D
                        Dim k As Double = MySteel.k
                        Dim A As Double = MySteel.A
                        Dim T As Double = D - 2 * k
                        MySteel.rT = Math.Round(rT_Beam(Iyy, A, tw, T, D, k), 2)
                        MySteel.J = MySteelGoT(19)
                        MySteel.Cw = MySteelGoT(20)

                        '22 1339 1864 232 1.91 107.0 2.47[in ^2]  0.293 9.76  7.20 [in^4] 0.583 25.9 99.5 3.80 7.25 1.73 44.9 5.20  9.41  3.08 [in]

                        ignore = False
                        If IncludeType = 1 AndAlso MySteel.Type = 0 Then ignore = True
                        If IncludeType = -1 AndAlso MySteel.Type = 3 Then ignore = True
                        If Standard <> 0 Then If MySteel.Standard <> Standard Then ignore = False

                        ' rX and rY here are still the file's values, since unit conversion comes
                        ' later. f is 12, or 100 when ReadMetricDB is set. For example, Lx 10, Kx
                        ' 1, Um 1, f 12 and rX 4 give KLRX 30, so a KLR_MAX of 25 drops the row.
                        If KLR_MAX > 0 Then

                            Dim f = 12
                            If ReadMetricDB Then f = 100

                            Dim KLRX As Double = Um * BM_Check.Lx * BM_Check.Kx * f / MySteel.rX
                            Dim KLRY As Double = Um * BM_Check.Ly * BM_Check.Ky * f / MySteel.rY

                            If KLRX > KLR_MAX Then ignore = False
                            If KLRY > KLR_MAX Then ignore = False
                        End If

                        If ignore = True Then

                            If MyU <> MySTD Then
                                Dim uc = DetermineUnitConvertor(UnitConvert(MySTD - 1), UnitConvert(MyU - 1))
                                ModifyUnits_SteelBeam(MySteel, uc, False)
                            End If
                            Dim addThis As Boolean = False
                            If DiamSizeLimitsDx Is Nothing Then
                                addThis = True
                            Else

                                Dim d2 As Double 'pile/duct diaminfy pipe section can handle
                                d2 = Math.Sqrt(MySteel.D ^ 2 + MySteel.bf ^ 2)

                                For ii = 0 To DiamSizeLimitsDx.Count - 1

                                    If d2 < DiamSizeLimitsDx(ii) Then addThis = True : Exit For
                                Next
                            End If

                            If addThis Then
                                MyCNT += 1
                                ReDim Preserve BM_L(MyCNT)
                                ReDim Preserve BM_D(MyCNT)
                                ReDim Preserve BM_W(MyCNT)
                                ReDim Preserve BM_Sxx(MyCNT)
                                ReDim Preserve BM_STD(MyCNT)


                                BM_L(MyCNT) = MySteel.DES
                                BM_D(MyCNT) = MySteel.D
                                BM_W(MyCNT) = MySteel.W
                                BM_Sxx(MyCNT) = MySteel.Sxx
                                BM_STD(MyCNT) = MySteel.Standard

                            End If

                        End If


                    End If


                End If

            Loop

        Catch ex As Exception
        End Try

        Try
            Dim FILENO As Integer = 1
            FileClose(1)
        Catch ex As Exception

        End Try
        ' Cleared after closing even when reading failed, since errors are caught above.
        SteelBeamDBfileIsOpen = False
    End Sub


#Region "PipeSection Database"


    ''' <summary>
    ''' Adds one display string per line of PipeDatabase.txt to target.Items, with no header lines
    ''' skipped. Fields are split on DIVS. The string is field 0, then field 2, "x" and field 3.
    ''' Field 4 is appended in brackets when the line has exactly five fields and it is not empty.
    ''' Field 1 is matched against MyUnitSystem.
    ''' </summary>
    Public Sub UpdatePipeListFromDB(ByRef DIVS As String, ByRef target As Object, ByRef MyUnitSystem As Integer)
        'updates the pipe list with the contents of the pipe database file in the TXTdata folder


        Dim arr2 As Integer
        Dim arr3 As Integer

        Dim FILENO As Integer
        Dim errF As Integer = 0

        Dim myFilePath As String = ParentDirectory & "TXTdata\PipeDatabase.txt"

        Dim OutS As String

        Try
            ' FreeFile picks an unused number, so this routine does not use the file number 1
            ' flag.
            FILENO = FreeFile()

            myFilePath = ParentDirectory
            myFilePath = myFilePath & "TXTdata\PipeDatabase.txt"

            Try
                ' On a failed open, FILENO is closed and the open is tried once more. A second
                ' failure goes to the outer Catch.
                FileOpen(FILENO, myFilePath, OpenMode.Input)
            Catch ex As Exception
                FileClose(FILENO)
                FileOpen(FILENO, myFilePath, OpenMode.Input)
            End Try

            Dim MyString As String
            Do While EOF(FILENO) = False

                MyString = LineInput(FILENO)

                'change any . for commas ...
                Smart_DecimalStringReplace(MyString, ".")

                ' CChar keeps only the first character of DIVS as the separator.
                Dim MyStrings() As String = MyString.Split(CChar(DIVS))

                Dim s1 As String = MyStrings(0)
                OutS = s1

                ' Field 1 must convert to Integer; otherwise the exception ends the whole load
                ' through the outer Catch.
                Dim s2 As Integer = MyStrings(1)


                s1 = MyStrings(2)
                OutS = OutS & s1

                s1 = MyStrings(3)

                ' For example, fields P, 2, 4.5 and 0.25 give "P4.5x0.25", and a fifth field S
                ' gives "P4.5x0.25 (S)".
                OutS += "x" & s1

                If MyStrings.GetUpperBound(0) = 4 Then

                    If MyStrings(4) <> "" Then

                        OutS = OutS & " (" & MyStrings(4) & ")"

                    End If
                End If


                ' MyUnitSystem 0 accepts every row; otherwise only rows whose field 1 equals it.
                If MyUnitSystem = 0 Or MyUnitSystem = s2 Then
                    target.Items.Add(OutS)

                End If


                ' Rows whose field 1 is 2 are also listed when MyUnitSystem is 3; since 3 differs
                ' from 2, no row is added twice.
                If s2 = 2 And MyUnitSystem = 3 Then  'inches in database so we can add mm versions....
                    target.Items.Add(OutS)
                End If

            Loop

        Catch ex As Exception
            If errF = 0 Then
                ' Items added before the failure stay in target.
                MsgBox("Steel Database file Databasev3_MOD.txt not found." & myFilePath)
            End If
        Finally
            ' Closes FILENO on both the success and failure paths.
            FileClose(FILENO)

        End Try

    End Sub


#End Region
End Module
