' Tracks and displays batch test outcomes, and stores, reloads and compares per-project
' design-section results in XML. BatchTestResult keeps a task-by-file grid of completion flags,
' turns it into a Yes/No string table and shows it in a DataGridView. It also writes one Project
' element per file with its design-section maxima, and reads such files back into BatchXMLresult
' objects. BatchXMLresult compares two loaded results per file or per section, and
' BatchXMLcompareResult flattens a pair into one row per design section for a colour-coded grid.
' Writing and reading share one layout: No_Design_Sections holds the highest section index, and
' each section's DS_ID comes before its values.
Imports System.Xml
Imports System.IO
Imports System.Text

Module MOD_BatchTesting
    Public BatchIsRunningB As Boolean

    ''' <summary>
    ''' CompletedB is indexed (task, file), so its first upper bound matches Tasks and its second
    ''' matches FileName; GenerateArrayText relies on that shape.
    ''' </summary>
    Public Class BatchTestResult
        Public MyFolderToBatch As String
        Public FileName() As String
        Public Tasks() As String
        Public CompletedB(,) As Boolean
        Public Sub New(ByVal nB As Integer)

        End Sub
        ''' <summary>
        ''' Copies TaskList into a freshly dimensioned Tasks array, so later element changes in the
        ''' caller's array do not reach this instance; an array with upper bound -1 gives an empty
        ''' Tasks.
        ''' </summary>
        Public Sub ResetTasks(ByRef TaskList() As String)
            Dim ntl As Integer
            Dim i As Integer
            ntl = TaskList.GetUpperBound(0)
            ReDim Tasks(ntl)
            For i = 0 To ntl
                Tasks(i) = TaskList(i)
            Next
        End Sub

        ''' <summary>
        ''' Sets Tasks on this instance but sizes and fills the arrays of B, so passing Me keeps all
        ''' three consistent. Example: two tasks and three files give NT = 1, NF = 2 and
        ''' CompletedB(1, 2).
        ''' </summary>
        Public Sub ResetFromArrayFiles(ByRef aryFI() As FileInfo, ByRef B As BatchTestResult, ByRef TaskList() As String)
            Dim NF As Integer
            Dim NT As Integer
            Dim f As FileInfo
            Dim i As Integer
            Call ResetTasks(TaskList)
            NF = -1


            ' Counting loop: NF ends as the highest file index, or -1 when aryFI is empty.
            For Each f In aryFI
                NF = NF + 1
            Next
            NT = TaskList.GetUpperBound(0)

            ' ReDim without Preserve clears every flag to False, so each task starts as not
            ' completed for each file.
            ReDim B.CompletedB(NT, NF)
            ReDim B.FileName(NF)
            i = -1
            For Each f In aryFI
                i = i + 1
                B.FileName(i) = f.Name

            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the grid from scratch with one Filename column plus one column per task, and
        ''' one row per file; cells reading Yes turn light green and cells reading No turn red.
        ''' </summary>
        Public Sub PopulateDataGrid(ByRef D As System.Windows.Forms.DataGridView)
            Dim Nc As Integer
            Dim Nr As Integer
            Dim itask As Integer
            Dim SA(,) As String
            D.Rows.Clear()
            D.Columns.Clear()
            ' SA's first index is the grid column and its second is the row, so Nc is the last
            ' column index (the task count) and Nr is the last file index.
            Call GenerateArrayText(SA, Me)
            Nc = SA.GetUpperBound(0)

            D.Columns.Add("COL_0", "Filename")

            For itask = 0 To Tasks.GetUpperBound(0)
                D.Columns.Add("COL" & itask, Tasks(itask))
            Next

            Nr = SA.GetUpperBound(1)

            ' Skipped when there are no files, because Rows.Add needs a positive count.
            If Nr >= 0 Then D.Rows.Add(Nr + 1)
            For i = 0 To Nr
                For j = 0 To Nc
                    D.Item(j, i).Value = SA(j, i)
                    ' Column 0 holds file names and is tested too; only cells whose whole text is
                    ' Yes or No, in any case, get a colour.
                    If SA(j, i).ToUpper = "YES" Then
                        D.Rows(i).Cells(j).Style.BackColor = Color.LightGreen
                    End If

                    If SA(j, i).ToUpper = "NO" Then
                        D.Rows(i).Cells(j).Style.BackColor = Color.Red
                    End If

                Next

            Next

        End Sub

        ''' <summary>
        ''' Turns CompletedB(task, file) into S(column, file): column 0 is the file name and column
        ''' task + 1 is Yes or No. Example: 2 tasks and 3 files give S(2, 2), where S(1, 0) reports
        ''' task 0 for the first file.
        ''' </summary>
        Public Sub GenerateArrayText(ByRef S(,) As String, ByRef B As BatchTestResult)
            Dim NR As Integer
            Dim NC As Integer
            Dim i As Integer
            Dim j As Integer
            Dim jj As Integer
            NC = B.CompletedB.GetUpperBound(1)
            NR = B.CompletedB.GetUpperBound(0)
            ReDim S(NR + 1, NC)
            For i = 0 To NC
                S(0, i) = B.FileName(i)
                For j = 0 To NR
                    jj = j + 1
                    If B.CompletedB(j, i) = True Then
                        S(jj, i) = "Yes"
                    Else
                        S(jj, i) = "No"
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Asks for a folder starting at the user's documents folder, then passes the fixed names
        ''' batchinitial.BATCH and batchtest.BATCH inside it, plus the folder itself, to
        ''' ScratchWriter.CompareBatchFiles. Cancelling does nothing, and any exception from the
        ''' comparison is swallowed without a message.
        ''' </summary>
        Public Sub CompareBatchFiles()
            Dim [OR] As New ScratchWriter
            Dim F1 As String
            Dim F2 As String
            Dim FolderP7 As String
            Dim FD As New FolderBrowserDialog
            Dim DR As DialogResult
            FD.RootFolder = Environment.SpecialFolder.Personal

            FD.Description = "Select the folder where .BATCH files are stored for comparison"
            DR = FD.ShowDialog()
            Try
                If DR = Windows.Forms.DialogResult.OK Then

                    FolderP7 = FD.SelectedPath
                    F1 = FolderP7 & "\batchinitial.BATCH"
                    F2 = FolderP7 & "\batchtest.BATCH"
                    Call [OR].CompareBatchFiles(F1, F2, FolderP7)
                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Writes a standalone UTF-8 batch.xml holding only an empty Project element, at a relative
        ''' path resolved against the current working directory; Finally closes the writer even if a
        ''' write fails.
        ''' </summary>
        Private Sub Button1_Click(sender As Object, e As EventArgs)
            Dim writer As XmlTextWriter = New XmlTextWriter("batch.xml", System.Text.Encoding.UTF8)

            Try
                ' Use automatic indentation for readability.
                writer.WriteStartDocument(True)
                writer.Formatting = Formatting.Indented
                writer.Indentation = 2
                writer.WriteStartElement("Project")

                ' End the element.
                writer.WriteEndElement()

                writer.WriteEndDocument()
            Finally
                writer.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Writes one Project element for file fname. The caller owns the writer and the enclosing
        ''' document, so several projects can be written as siblings that RetrieveXMLreaderDS later
        ''' finds with GetElementsByTagName. The child order matters for reading back: UNITS,
        ''' No_Design_Sections, then one Design_Section per section with DS_ID first.
        ''' </summary>
        Public Sub CreateXMLNodeDS(ByRef writer As XmlTextWriter, ByRef DS() As DesignSection, ByRef fname As String)
            Dim i As Integer
            Dim DSummary(,) As String

            writer.WriteStartElement("Project")

            writer.WriteAttributeString("File_name", fname)
            ' Units are taken from the first section only, so DS needs at least one element.
            writer.WriteElementString("UNITS", DS(0).ProjectInfo.UnitD & " " & DS(0).ProjectInfo.UnitL & " " & DS(0).ProjectInfo.UnitF)

            ' Writes the upper bound, not the count: four sections write 3, which ResetNDS(3)
            ' turns back into arrays with four slots.
            writer.WriteElementString("No_Design_Sections", DS.GetUpperBound(0))
            ' The summary is built from Project3D.DesignSections rather than DS, and columns 2, 4
            ' and 13 of its row i are written for section i, so both must list sections in the
            ' same order.
            Call CreateSummaryTableAllDesignSectionsExtendedView(Project3D.DesignSections, DSummary, True, Project3D)
            For i = 0 To DS.GetUpperBound(0)
                writer.WriteStartElement("Design_Section")
                writer.WriteElementString("DS_ID", i)
                writer.WriteElementString("Name", DS(i).Name)
                writer.WriteElementString("Is_Calculated", DS(i).IsCalculated.ToString)
                ' Empty summary cells are written as a single space, so on reading back InnerText
                ' is " " and compares as ordinary text.
                If DSummary(2, i) = "" Then DSummary(2, i) = " "
                writer.WriteElementString("Max_displacement", DSummary(2, i))
                If DSummary(4, i) = "" Then DSummary(4, i) = " "
                writer.WriteElementString("Max_moment", DSummary(4, i))
                If DSummary(13, i) = "" Then DSummary(13, i) = " "
                writer.WriteElementString("Max_Support", DSummary(13, i))

                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End Sub
        '*****************
        Public Sub RetrieveXMLbatcth(ByRef fBatch As String)
            ' A load failure is shown in a message box and ends the routine.
            Dim XMLDoc As New XmlDocument
            Dim Nnodes As XmlNodeList
            Dim Nd As XmlNode

            Try

                XMLDoc.Load(fBatch)
            Catch ex As Exception
                MsgBox(ex.ToString)
                Exit Sub
            End Try

            ' SelectNodes with a relative path on the document matches only a root element named
            ' Project, unlike the descendant search used in RetrieveXMLreaderDS.
            Nnodes = XMLDoc.SelectNodes("Project")
            For Each Nd In Nnodes
                Try
                    Dim ProjectFilename As String
                    Dim Units As String
                    Dim NoDs As String
                    ' Reads the attribute and the first two children by position, which in files
                    ' from CreateXMLNodeDS are UNITS and No_Design_Sections; a node lacking any of
                    ' them is passed over by the empty Catch.
                    ProjectFilename = Nd.Attributes.GetNamedItem("File_name").Value
                    Units = Nd.ChildNodes.Item(0).InnerText
                    NoDs = Nd.ChildNodes.Item(1).InnerText

                Catch ex As Exception

                End Try


            Next
        End Sub

        '*****************
        Public Sub RetrieveXMLnodeDS(ByRef XM As XmlDocument, ByRef B As BatchTestResult)

        End Sub
        '********************************************************
        Public Sub RetrieveXMLreaderDS(fBatch As String, ByRef B() As BatchXMLresult)

            ' Rebuilds B from scratch with one BatchXMLresult per Project element found anywhere
            ' in the document, in document order; if loading fails, the error is shown and B ends
            ' as Nothing.
            Dim Nnodes As XmlNodeList
            Dim XMLDoc As New XmlDocument
            Dim N1, N2 As XmlNodeList

            Dim i, j, k1, k2 As Integer
            Dim Sname As String
            Dim ia As Integer
            Try
                XMLDoc.Load(fBatch)

                Nnodes = XMLDoc.GetElementsByTagName("Project")
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            B = Nothing
            ia = -1
            ' Nnodes stays Nothing only when Load or the element search failed.
            If Nnodes Is Nothing Then Exit Sub
            For i = 0 To Nnodes.Count - 1
                Sname = Nnodes.Item(i).Attributes("File_name").Value
                ia = ia + 1
                ' ReDim Preserve grows B by one slot per project, so B(ia) matches the ia-th
                ' Project element.
                ReDim Preserve B(ia)
                B(ia) = New BatchXMLresult
                B(ia).MyFileName = Sname
                N1 = Nnodes(i).ChildNodes

                k2 = -1
                For j = 0 To N1.Count - 1

                    ' The Try covers one child at a time: a failure, such as a DS_ID beyond the
                    ' sized arrays or non-numeric text, abandons the rest of that child only, and
                    ' loading goes on with the next child.
                    Try
                        Sname = N1(j).Name.ToString
                        Select Case Sname
                            Case "UNITS"
                                B(ia).Units = N1(j).InnerText

                            ' Sizes every per-section array to upper bound No_DS; this must come
                            ' before any Design_Section child, or their assignments fail on
                            ' unsized arrays and are dropped by the Catch.
                            Case "No_Design_Sections"
                                Sname = N1(j).InnerText
                                B(ia).No_DS = CInt(Sname)
                                Call B(ia).ResetNDS(B(ia).No_DS)
                            Case "Design_Section"
                                N2 = N1(j).ChildNodes
                                ' k2 resets to 0 for each section and is replaced when DS_ID is
                                ' read, so DS_ID must come before the section's values or they
                                ' land in slot 0. Example: No_Design_Sections 2 gives slots 0 to
                                ' 2, and a section with DS_ID 1 fills DS_Names(1), DXmax(1) and so
                                ' on.
                                k2 = 0
                                For k1 = 0 To (N2.Count - 1)
                                    Select Case N2(k1).Name
                                        Case "DS_ID"
                                            k2 = CInt(N2.Item(k1).InnerText)
                                        Case "Name"
                                            B(ia).DS_Names(k2) = N2.Item(k1).InnerText
                                        Case "Is_Calculated"
                                            ' CBool accepts the True/False text written by
                                            ' IsCalculated.ToString.
                                            B(ia).IsCalculated(k2) = CBool(N2.Item(k1).InnerText)
                                        Case "Max_displacement"
                                            B(ia).DXmax(k2) = N2.Item(k1).InnerText
                                        Case "Max_moment"
                                            B(ia).Mmax(k2) = N2.Item(k1).InnerText
                                        Case "Max_Support"
                                            B(ia).Rmax(k2) = N2.Item(k1).InnerText
                                    End Select

                                Next
                        End Select
                    Catch ex As Exception

                    End Try
                Next

            Next
        End Sub
    End Class

    ''' <summary>
    ''' Holds one project's results as read from XML; all per-section arrays are indexed by DS_ID
    ''' and are sized together by ResetNDS.
    ''' </summary>
    Public Class BatchXMLresult
        Public MyFileName As String
        Public Units As String
        Public No_DS As Integer
        Public DS_Names() As String
        Public DXmax() As String
        Public Mmax() As String
        Public Rmax() As String
        Public IsCalculated() As Boolean
        Public Sub New()

        End Sub
        ''' <summary>
        ''' n is an upper bound, so each array gets n + 1 slots, initially Nothing or False.
        ''' </summary>
        Public Sub ResetNDS(ByRef n As Integer)
            ReDim DS_Names(n)
            ReDim DXmax(n)
            ReDim Mmax(n)
            ReDim Rmax(n)
            ReDim IsCalculated(n)
        End Sub
        ''' <summary>
        ''' Returns True for the same instance. Otherwise it needs equal file names and No_DS, then
        ''' compares IsCalculated and the three maxima as text for each index from 0 to No_DS;
        ''' section names are not compared, and texts such as 1.5 and 1.50 count as different.
        ''' </summary>
        Public Function SameResult(B2 As BatchXMLresult) As Boolean
            On Error Resume Next
            If Me.Equals(B2) Then
                Return True
            End If
            If Me.MyFileName <> B2.MyFileName Then
                Return False
            End If

            If Me.No_DS <> B2.No_DS Then
                Return False
            End If
            Dim i As Integer
            For i = 0 To Me.No_DS
                If Me.IsCalculated(i) <> B2.IsCalculated(i) Then
                    Return False
                End If
                If Me.DXmax(i) <> B2.DXmax(i) Then
                    Return False
                End If
                If Me.Mmax(i) <> B2.Mmax(i) Then
                    Return False
                End If
                If Me.Rmax(i) <> B2.Rmax(i) Then
                    Return False
                End If
            Next
            Return True

        End Function

        ''' <summary>
        ''' Compares only slot iDS of both objects, without checking file names or section names;
        ''' PassBatchXMLresult calls it with the same slot index on both sides.
        ''' </summary>
        Public Function SameResultDS(B2 As BatchXMLresult, ByRef iDS As Integer) As Boolean
            On Error Resume Next
            Dim i As Integer
            i = iDS
            If Me.IsCalculated(i) <> B2.IsCalculated(i) Then
                Return False
            End If

            If Me.DXmax(i) <> B2.DXmax(i) Then
                Return False
            End If
            If Me.Mmax(i) <> B2.Mmax(i) Then
                Return False
            End If
            If Me.Rmax(i) <> B2.Rmax(i) Then
                Return False
            End If

            Return True

        End Function
        ''' <summary>
        ''' Linear search for the first entry whose MyFileName equals this object's; it returns -1
        ''' when B2 is Nothing or nothing matches, so callers must test for -1 before indexing.
        ''' </summary>
        Public Function ReturnSameIndex(ByRef B2() As BatchXMLresult) As Integer
            On Error Resume Next
            ReturnSameIndex = -1
            If B2 IsNot Nothing Then
                For i = 0 To B2.GetUpperBound(0)
                    If B2(i).MyFileName = Me.MyFileName Then
                        ReturnSameIndex = i
                        Exit Function
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Same search, but matching the given Fname instead of this object's MyFileName.
        ''' </summary>
        Public Function ReturnSameIndex(ByRef B2() As BatchXMLresult, ByRef Fname As String) As Integer
            On Error Resume Next
            ReturnSameIndex = -1
            If B2 IsNot Nothing Then
                For i = 0 To B2.GetUpperBound(0)
                    If B2(i).MyFileName = Fname Then
                        ReturnSameIndex = i
                        Exit Function
                    End If
                Next
            End If
        End Function
    End Class
    ''' <summary>
    ''' One grid row: a design section of one file, with its values from the first result (suffix 1)
    ''' and from the second (suffix 2).
    ''' </summary>
    Public Class BatchXMLcompareResult
        Public MyFileName As String
        Public DS_Name As String
        Public AreSame As Boolean
        Public IsCalculated1 As Boolean
        Public DXmax1 As String
        Public Mmax1 As String
        Public Rmax1 As String
        Public IsCalculated2 As Boolean
        Public DXmax2 As String
        Public Mmax2 As String
        Public Rmax2 As String
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Appends one row per slot of B1.DS_Names to B and keeps the existing rows. B2 is read at
        ''' the same slot index, so both results must number their sections alike.
        ''' </summary>
        Public Sub PassBatchXMLresult(ByRef B() As BatchXMLcompareResult, ByRef B1 As BatchXMLresult, ByRef B2 As BatchXMLresult)
            On Error Resume Next
            Dim i1, i2 As Integer
            Dim ii As Integer
            Dim i As Integer
            Dim j As Integer
            If B Is Nothing Then
                i1 = -1
            Else
                i1 = B.GetUpperBound(0)
            End If
            i2 = B1.DS_Names.GetUpperBound(0)

            ' Example: B with upper bound 2 (three rows) and B1.DS_Names with upper bound 4 (five
            ' sections) give i1 = 7; the loop then runs i from 3 to 7 while ii runs from 0 to 4.
            ' With B Nothing, i1 starts at -1, so new rows start at 0.
            i1 = i1 + 1 + i2
            ReDim Preserve B(i1)
            ii = -1
            For i = (i1 + 1 - (1 + i2)) To i1
                ii = ii + 1
                B(i) = New BatchXMLcompareResult
                B(i).MyFileName = B1.MyFileName
                B(i).DS_Name = B1.DS_Names(ii)

                B(i).AreSame = B1.SameResultDS(B2, ii)

                B(i).IsCalculated1 = B1.IsCalculated(ii)

                B(i).DXmax1 = B1.DXmax(ii)
                B(i).Mmax1 = B1.Mmax(ii)
                B(i).Rmax1 = B1.Rmax(ii)
                B(i).IsCalculated2 = B2.IsCalculated(ii)

                B(i).DXmax2 = B2.DXmax(ii)
                B(i).Mmax2 = B2.Mmax(ii)
                B(i).Rmax2 = B2.Rmax(ii)
            Next


        End Sub

        ''' <summary>
        ''' Builds S(column, row) with eleven columns in grid order. Booleans become True/False
        ''' text, and each side's maxima are placed as Mmax, DXmax, Rmax, which differs from the
        ''' field order.
        ''' </summary>
        Public Sub GenerateArrayText(ByRef S(,) As String, ByRef B() As BatchXMLcompareResult)
            Dim i As Integer
            Dim N As Integer
            N = B.GetUpperBound(0)
            ReDim S(10, N)


            For i = 0 To N
                S(0, i) = B(i).MyFileName
                S(1, i) = B(i).DS_Name
                S(2, i) = B(i).AreSame
                S(3, i) = B(i).IsCalculated1
                S(4, i) = B(i).Mmax1
                S(5, i) = B(i).DXmax1
                S(6, i) = B(i).Rmax1
                S(7, i) = B(i).IsCalculated2
                S(8, i) = B(i).Mmax2
                S(9, i) = B(i).DXmax2
                S(10, i) = B(i).Rmax2
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the grid with eleven fixed columns and one row per comparison entry. Column 2
        ''' shows the stored AreSame verdict, while the pairs 3/7, 4/8, 5/9 and 6/10 are coloured by
        ''' a case-insensitive text compare of the two sides, so one pair can be green while column
        ''' 2 is red because a different value differs.
        ''' </summary>
        Public Sub PopulateDataGrid(ByRef D As System.Windows.Forms.DataGridView, ByRef B() As BatchXMLcompareResult)
            Dim Nc As Integer
            Dim Nr As Integer
            Dim i, j As Integer
            Dim SA(,) As String
            D.Rows.Clear()
            D.Columns.Clear()
            Call GenerateArrayText(SA, B)

            D.Columns.Add("COL_0", "Filename")
            D.Columns.Add("COL_1", "Design section")
            D.Columns.Add("COL_2", "Results are same")
            D.Columns.Add("COL_3", "Is calculated P7")
            D.Columns.Add("COL_4", "Mmax P7")
            D.Columns.Add("COL_5", "DXmax P7")
            D.Columns.Add("COL_6", "Rmax P7")
            D.Columns.Add("COL_7", "IsCalculated")
            D.Columns.Add("COL_8", "Mmax Deep")
            D.Columns.Add("COL_9", "DXmax Deep")
            D.Columns.Add("COL_10", "Rmax Deep")
            Nc = SA.GetUpperBound(0)
            Nr = SA.GetUpperBound(1)
            ' SA has Nr + 1 rows because GenerateArrayText sizes it from B's upper bound.
            D.Rows.Add(Nr + 1)
            For i = 0 To Nr
                For j = 0 To Nc
                    D.Item(j, i).Value = SA(j, i)
                Next
                ' Column 2 is coloured by its own True/False value; columns 3 and 7 also hold
                ' True/False text but are coloured by whether they match each other.
                j = 2
                If SA(j, i).ToUpper = "TRUE" Then
                    D.Rows(i).Cells(j).Style.BackColor = Color.LightGreen
                End If

                If SA(j, i).ToUpper = "FALSE" Then
                    D.Rows(i).Cells(j).Style.BackColor = Color.Red
                End If
                If UCase(SA(3, i)) = UCase(SA(7, i)) Then
                    D.Rows(i).Cells(3).Style.BackColor = Color.LightGreen
                    D.Rows(i).Cells(7).Style.BackColor = Color.LightGreen
                Else
                    D.Rows(i).Cells(3).Style.BackColor = Color.Red
                    D.Rows(i).Cells(7).Style.BackColor = Color.Red
                End If

                If UCase(SA(4, i)) = UCase(SA(8, i)) Then
                    D.Rows(i).Cells(4).Style.BackColor = Color.LightGreen
                    D.Rows(i).Cells(8).Style.BackColor = Color.LightGreen
                Else
                    D.Rows(i).Cells(4).Style.BackColor = Color.Red
                    D.Rows(i).Cells(8).Style.BackColor = Color.Red
                End If

                If UCase(SA(5, i)) = UCase(SA(9, i)) Then
                    D.Rows(i).Cells(5).Style.BackColor = Color.LightGreen
                    D.Rows(i).Cells(9).Style.BackColor = Color.LightGreen
                Else
                    D.Rows(i).Cells(5).Style.BackColor = Color.Red
                    D.Rows(i).Cells(9).Style.BackColor = Color.Red
                End If

                If UCase(SA(6, i)) = UCase(SA(10, i)) Then
                    D.Rows(i).Cells(6).Style.BackColor = Color.LightGreen
                    D.Rows(i).Cells(10).Style.BackColor = Color.LightGreen
                Else
                    D.Rows(i).Cells(6).Style.BackColor = Color.Red
                    D.Rows(i).Cells(10).Style.BackColor = Color.Red
                End If


            Next

        End Sub

    End Class

End Module
