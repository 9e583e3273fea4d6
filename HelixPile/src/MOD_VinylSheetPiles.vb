' Holds the strength and stiffness values of a vinyl sheet pile section and moves them between a
' tab-separated catalogue file, XML project data and other unit systems. Both catalogue readers
' open the file under one fixed file number, skip the header line and split each line on tabs. One
' reader collects the first column of each entry as a list of designations. The other looks for a
' designation match, case-insensitively, and fills a Wall's sheet geometry and vinyl values,
' converting them when the row's unit system differs from the project's. Clone, WriteToXML and
' ReadXML copy or persist the same seven values.
Imports System.Xml

Module MOD_VinylSheetPiles
    Public Class VinylSheetPile
        Public Mallow As Double
        Public Mult As Double
        Public Vallow As Double
        Public Vult As Double
        Public Fy As Double
        Public Fcreep As Double
        Public E As Double

        ''' <summary>
        ''' Copies each of the seven Double fields into a new instance, so changing the copy leaves
        ''' this one untouched.
        ''' </summary>
        Public Function Clone() As MOD_VinylSheetPiles.VinylSheetPile

            Dim MyBoom As New MOD_VinylSheetPiles.VinylSheetPile
            MyBoom.Mallow = Mallow
            MyBoom.Mult = Mult
            MyBoom.Vallow = Vallow
            MyBoom.Vult = Vult
            MyBoom.Fy = Fy
            MyBoom.Fcreep = Fcreep
            MyBoom.E = E

            Return MyBoom

        End Function
        ''' <summary>
        ''' Moments scale by u.M/u.L, shears by u.F/u.L and the other three values by u.fc, so a
        ''' ratio of 2 turns Mallow 3 into 6. Rounding runs only after every field is scaled, with a
        ''' separate digit count for each group.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean)

            Mallow *= (u.M / u.L)
            Mult *= (u.M / u.L)

            Vallow *= (u.F / u.L)
            Vult *= (u.F / u.L)

            Fy *= u.fc
            Fcreep *= u.fc
            E *= u.fc


            If DoRound = True Then
                Mallow = Math.Round(Mallow, u.rM)
                Mult = Math.Round(Mult, u.rM)

                Vallow = Math.Round(Vallow, u.rF)
                Vult = Math.Round(Vult, u.rF)

                Fy = Math.Round(Fy, u.rfc)
                Fcreep = Math.Round(Fcreep, u.rfc)
                E = Math.Round(E, u.rfc)
            End If

        End Sub
        ''' <summary>
        ''' Writes one VinylSheetPile element with ID as an attribute and one child per field, using
        ''' the same names ReadXML matches. The Doubles go in where strings are expected and rely on
        ''' implicit conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)

            w.WriteStartElement("VinylSheetPile")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Mallow", Mallow)
            w.WriteElementString("Mult", Mult)
            w.WriteElementString("Vallow", Vallow)
            w.WriteElementString("Vult", Vult)
            w.WriteElementString("Fy", Fy)
            w.WriteElementString("Fcreep", Fcreep)
            w.WriteElementString("E", E)

            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' The node name picks the field. MySheet and any other name are ignored, so an absent
        ''' element leaves the current value in place. InnerText converts implicitly to Double, so
        ''' non-numeric text throws to the caller.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)
            For Each w0 As XmlNode In wl
                Select Case w0.LocalName
                    Case "MySheet"
                    Case "Mallow"
                        Mallow = w0.InnerText
                    Case "Mult"
                        Mult = w0.InnerText
                    Case "Vallow"
                        Vallow = w0.InnerText
                    Case "Vult"
                        Vult = w0.InnerText
                    Case "Fy"
                        Fy = w0.InnerText
                    Case "Fcreep"
                        Fcreep = w0.InnerText
                    Case "E"
                        E = w0.InnerText
                End Select
            Next

        End Sub

        Public Shared Function ReadDataBaseList() As List(Of String)

            Dim fname As String = ParentDirectory + "TXTdata\VinylSheetPileCatalogue.TXT"

            Return ReadDataBaseList(fname)

        End Function
        Public Shared Function ReadDataBaseList(ByRef fname As String) As List(Of String)

            ' Uses the same fixed number as PassMatchedSectionDataToWall. Closing it first frees
            ' the handle if an earlier read left it open, and any error from that close is
            ' ignored.
            Dim fnum As Integer = 109

            Dim OUTPUT As New List(Of String)

            Try
                FileClose(fnum)
            Catch ex As Exception
            End Try


            ' Any failure while reading ends the loop and returns the names gathered so far, or an
            ' empty list if the file could not be opened.
            Try

                FileOpen(fnum, fname, OpenMode.Input)

                'skip the first line
                LineInput(fnum)

                Do Until EOF(fnum) = True
                    'read line
                    Dim MySplit() As String = LineInput(fnum).Split(Chr(9))
                    ' Only lines with more than three fields count as entries, so blank or short
                    ' lines are skipped.
                    If MySplit.Length > 3 Then
                        OUTPUT.Add(MySplit(0))
                    End If
                Loop

            Catch ex As Exception
            Finally
                FileClose(fnum)
            End Try

            Return OUTPUT

        End Function
        ''' <summary>
        ''' Returns False if building the path or the lookup throws.
        ''' </summary>
        Public Shared Function PassMatchedSectionDataToWall(ByRef DES As String, ByRef MyW As Wall, ByRef MyI As ProjectInformation) As Boolean

            Try
                Dim fname As String = ParentDirectory + "TXTdata\VinylSheetPileCatalogue.TXT"
                Return PassMatchedSectionDataToWall(DES, MyW, MyI, fname)
            Catch ex As Exception
            End Try

            Return False

        End Function
        Public Shared Function PassMatchedSectionDataToWall(ByRef DES As String, ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByRef fname As String) As Boolean
            Dim fnum As Integer = 109

            Try
                FileClose(fnum)
            Catch ex As Exception
            End Try

            Try

                FileOpen(fnum, fname, OpenMode.Input)

                'skip the first line
                LineInput(fnum)


                Do Until EOF(fnum) = True
                    'read line
                    Dim MySplit() As String = LineInput(fnum).Split(Chr(9))
                    If MySplit.Length > 3 Then
                        ' Comparison ignores case, so "abc" matches a row "ABC". Only the first
                        ' matching row is used.
                        If MySplit(0).ToUpper = DES.ToUpper Then
                            ' All four scale factors are reset to 1.0 for the newly chosen
                            ' section.
                            MyW.S = 1.0
                            MyW.Sact = 1.0
                            MyW.Spass = 1.0
                            MyW.Swater = 1.0
                            MyW.Sheet.Designation = MySplit(0)
                            MyW.Sheet.Manufacturer = MySplit(1)
                            MyW.Sheet.b = CDbl(MySplit(2))
                            MyW.Sheet.h = CDbl(MySplit(3))
                            MyW.Sheet.Tf = CDbl(MySplit(4))
                            MyW.Sheet.Tw = CDbl(MySplit(4))
                            MyW.Sheet.A = CDbl(MySplit(5))
                            ' The catalogue area is divided by 12 on load, so 24 becomes 2.
                            MyW.Sheet.A *= (1 / 12)
                            MyW.Sheet.Sxx = CDbl(MySplit(6))
                            MyW.Sheet.Ixx = CDbl(MySplit(7))

                            MyW.MyVinylSheet.Mallow = CDbl(MySplit(8))
                            MyW.MyVinylSheet.Mult = CDbl(MySplit(9))

                            MyW.Sheet.W = CDbl(MySplit(12))
                            MyW.Sheet.Alpha = 45

                            MyW.Sheet.Shape = MySplit(14)

                            ' Fy and Fcreep start at fixed values and are replaced when column 19
                            ' gives unit system 2. The conversion below then starts from these
                            ' values.
                            MyW.MyVinylSheet.Fy = 6.5
                            MyW.MyVinylSheet.Vult = CDbl(MySplit(16))
                            MyW.MyVinylSheet.Vallow = CDbl(MySplit(17))
                            MyW.MyVinylSheet.E = CDbl(MySplit(18))
                            MyW.MyVinylSheet.Fcreep = 4.0
                            ' Non-integer text here, or a matched row with fewer than 20 fields,
                            ' throws into the Catch, and False is returned.
                            Dim us As Integer = CInt(MySplit(19))
                            If us = 2 Then
                                MyW.MyVinylSheet.Fy = 44.8
                                MyW.MyVinylSheet.Fcreep = 27.6
                            End If
                            If MyI.UnitSystem <> us Then
                                'the catalogue units differ from the project units - convert with rounding
                                Dim U As UnitConversion = DetermineUnitConvertor(us, MyI.UnitSystem)
                                'convert sheet pile to local units
                                ModifyUnits_SheetPile(MyW.Sheet, U, True)
                                'convert to vinyl sheet pile units
                                MyW.MyVinylSheet.ModifyUnits(U, True)
                            End If


                            ' Derived from the converted height: h=12 with ConvLD=12 gives W=1.0,
                            ' rounded to three decimals.
                            MyW.W = Math.Round((MyW.Sheet.h / MyI.ConvLD), 3)

                            FileClose(fnum)
                            ' Returning here still runs the Finally block.
                            Return True

                        End If
                    End If


                Loop

            Catch ex As Exception
            Finally
                FileClose(fnum)
            End Try

            ' Reached when no row matched or the file or a row could not be read.
            Return False

        End Function

    End Class

End Module
