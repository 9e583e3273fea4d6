' Lets the user pick a geotextile product from tab-delimited text files under ParentDirectory's
' TXTdata\GeotextileData folder. The parameterless constructor lists those files, adds unit labels
' to the grid headers, loads the first file and shows the form modally. Picking a file fills the
' manufacturer boxes and a product grid. OK copies the current row into the public fields,
' converting units for some unit systems, and hides the form. The caller checks PassValues and can
' copy the fields into a Geotextile through PassToGeotextile.
Imports System.IO

Public Class FRM_GeotextileDatabase
    ''' <summary>
    ''' These fields, down to TTS, hold the chosen row. Only BTNOk_Click writes them, and PassToGT
    ''' reads them.
    ''' </summary>
    Public LL As Double
    Public LW As Double
    Public Uweight As Double

    Public MyName As String
    Public Polymer As String
    Public Strain As Double
    Public Creep As Double

    Public LTS As Double
    Public TTS As Double

    ''' <summary>
    ''' Set True only by BTNOk_Click. Cancel leaves it unchanged, so it keeps its default False,
    ''' which lets the caller detect a cancel.
    ''' </summary>
    Public PassValues As Boolean


    ''' <summary>
    ''' Kept in the same order as the LST items, so a list index picks the matching file.
    ''' </summary>
    Dim myfiles() As FileInfo


    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        ' This overload only registers the controls in the XML document. It loads no data and
        ' shows no dialog.
        AddControlFormToXml(Me, xDoc, node)
    End Sub


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()


        UpdateManList()
        UpdateUnits()
        ' Setting the index raises SelectedIndexChanged, which loads the first file before the
        ' dialog appears.
        LST.SelectedIndex = 0

        ' ShowDialog blocks until one of the buttons hides the form, so the caller can read the
        ' public fields as soon as New returns.
        Me.ShowDialog()

    End Sub

    Private Sub UpdateManList()


        Dim FolderPath As String = ParentDirectory & "\TXTdata\GeotextileData\"
        Dim di As New DirectoryInfo(FolderPath)


        myfiles = di.GetFiles("*.txt")

        For i = 0 To myfiles.Length - 1

            FolderPath = myfiles(i).Name
            ' Drops the last four characters, the ".txt" extension, so the list shows bare file
            ' names.
            FolderPath = FolderPath.Substring(0, FolderPath.Length - 4)
            LST.Items.Add(FolderPath)

        Next


    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click

        If DGV.CurrentRow Is Nothing Then Exit Sub

        Dim i As Integer = DGV.CurrentRow.Index

        If i < 0 Then
            Exit Sub
        End If

        PassValues = True
        ' Grid columns map in order: 0 name, 1 LL, 2 LW, 3 Uweight, 4 Polymer, 5 Strain, 6 Creep,
        ' 7 LTS, 8 TTS. Each cell value is converted implicitly to the field's type.
        MyName = DGV.Item(0, i).Value
        LL = DGV.Item(1, i).Value
        LW = DGV.Item(2, i).Value
        Uweight = DGV.Item(3, i).Value
        Polymer = DGV.Item(4, i).Value
        Strain = DGV.Item(5, i).Value
        Creep = DGV.Item(6, i).Value
        LTS = DGV.Item(7, i).Value
        TTS = DGV.Item(8, i).Value

        If Project3D.GeneralInfo.UnitSystem > 2 Then


            ' Converts from the basis of UnitConvert(1) to the table entry for the current unit
            ' system, offset by one.
            Dim UnitConvert2 As UnitConversion = DetermineUnitConvertor(UnitConvert(1), UnitConvert(Project3D.GeneralInfo.UnitSystem - 1))


            LL *= UnitConvert2.L
            LW *= UnitConvert2.L
            Uweight *= UnitConvert2.S

            ' Creep, LTS and TTS are force per length, so they scale by F/L. For example, with F =
            ' 2 and L = 0.5 the factor is 4.
            Creep *= UnitConvert2.F / UnitConvert2.L
            LTS *= UnitConvert2.F / UnitConvert2.L
            TTS *= UnitConvert2.F / UnitConvert2.L

            ' Rounds to three decimals, so 1.23456 becomes 1.235.
            LL = Math.Round(LL, 3)
            LW = Math.Round(LW, 3)
            Uweight = Math.Round(Uweight, 3)

            Creep = Math.Round(Creep, 3)
            LTS = Math.Round(LTS, 3)
            TTS = Math.Round(TTS, 3)

        End If

        Me.Hide()

    End Sub

    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged
        Try

            Dim i As Integer = LST.SelectedIndex
            If i >= 0 Then
                ' Load errors are reported, and the grid is emptied.
                PopulateFromDatabase(myfiles(i).FullName)
            End If
        Catch ex As Exception

        End Try
    End Sub


    Public Sub UpdateUnits()
        ' Each call appends another suffix, so the constructor calls this only once. Column 4 gets
        ' no unit.
        If Project3D.GeneralInfo.UnitSystem >= 2 Then


            DGV.Columns(1).HeaderText = DGV.Columns(1).HeaderText & " (m)"

            DGV.Columns(2).HeaderText = DGV.Columns(2).HeaderText & " (m)"

            DGV.Columns(3).HeaderText = DGV.Columns(3).HeaderText & " (kg/m2)"
            DGV.Columns(5).HeaderText = DGV.Columns(5).HeaderText & " ( % ) "

            DGV.Columns(6).HeaderText = DGV.Columns(6).HeaderText & " (KN/m)"
            DGV.Columns(7).HeaderText = DGV.Columns(7).HeaderText & " (KN/m)"
            DGV.Columns(8).HeaderText = DGV.Columns(8).HeaderText & " (KN/m)"
        Else
            DGV.Columns(1).HeaderText = DGV.Columns(1).HeaderText & " (ft)"

            DGV.Columns(2).HeaderText = DGV.Columns(2).HeaderText & " (ft)"
            DGV.Columns(3).HeaderText = DGV.Columns(3).HeaderText & " (kg/ft2)"
            DGV.Columns(5).HeaderText = DGV.Columns(5).HeaderText & " ( % ) "

            DGV.Columns(6).HeaderText = DGV.Columns(6).HeaderText & " (kips/ft)"
            DGV.Columns(7).HeaderText = DGV.Columns(7).HeaderText & " (kips/ft)"
            DGV.Columns(8).HeaderText = DGV.Columns(8).HeaderText & " (kips/ft)"

        End If
    End Sub


    Public Sub PopulateFromDatabase(ByRef S1 As String)
        ' Uses fixed file number 99. Closing it first releases any handle still open on that
        ' number from an earlier load.
        Dim N1 As Integer = 99
        Dim S2 As String
        Dim S3 As String
        Dim N2 As Integer

        Try

            FileClose(N1)
            FileOpen(N1, S1, OpenMode.Input)
            ReadFileLineAndResetN(S2, N1, N2)

            ' READ ROW 1 manufacturer

            S3 = GetTextToCharNew(S2, N2, vbTab)
            ' The first call skips the label up to the tab, and this call takes the value up to
            ' the line end.
            S3 = GetTextToCharNew(S2, N2, vbCr)
            TXT_MAN.Text = S3

            ' READ ROW 2 Web:

            ReadFileLineAndResetN(S2, N1, N2)
            S3 = GetTextToCharNew(S2, N2, vbTab)
            S3 = GetTextToCharNew(S2, N2, vbCr)
            TXT_WEB.Text = S3

            ' READ ROW 3 Tel:

            ReadFileLineAndResetN(S2, N1, N2)
            S3 = GetTextToCharNew(S2, N2, vbTab)
            S3 = GetTextToCharNew(S2, N2, vbCr)
            TXT_TEL.Text = S3

            ' READ ROW 4  Contry

            ReadFileLineAndResetN(S2, N1, N2)
            S3 = GetTextToCharNew(S2, N2, vbTab)
            S3 = GetTextToCharNew(S2, N2, vbCr)
            TXT_COUNTRY.Text = S3

            ' READ ROW 5  Title Row

            ReadFileLineAndResetN(S2, N1, N2)

            ' The fifth line was the column titles and is discarded. The grid is emptied before
            ' the data rows are added.
            DGV.Rows.Clear()

            ' Conversion runs from the basis of UnitConvert(1) to UnitConvert(0), and it is
            ' applied only when UnitSystem equals 1.
            Dim Uconvest As UnitConversion = DetermineUnitConvertor(UnitConvert(1), UnitConvert(0))
            Dim ForceUnitConvert As Double = Uconvest.F / Uconvest.L
            Dim LengthUnitConvert As Double = Uconvest.L
            Dim WeightUnitConvert As Double = Uconvest.S


            Dim AllValues(8) As String


            While Not EOF(N1)

                ReadFileLineAndResetN(S2, N1, N2)

                ' Moves the parse position back to the line start so the nine fields are read in
                ' order.
                N2 = 0
                AllValues(0) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(1) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(2) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(3) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(4) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(5) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(6) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(7) = GetTextToCharNew(S2, N2, vbTab)
                AllValues(8) = GetTextToCharNew(S2, N2, vbCr)

                ' A row whose first field is empty is neither converted nor added.
                If Project3D.GeneralInfo.UnitSystem = 1 AndAlso AllValues(0) <> "" Then


                    ' An implicit String-to-Double conversion. A non-numeric cell throws, and the
                    ' Catch then empties the grid and shows the message.
                    Dim L As Double = AllValues(1)
                    L *= LengthUnitConvert
                    L = Math.Round(L, 3)
                    ' The rounded Double goes back into the string array, because the grid row is
                    ' built from strings.
                    AllValues(1) = L
                    L = AllValues(2)
                    L *= LengthUnitConvert
                    L = Math.Round(L, 3)
                    AllValues(2) = L

                    Dim W As Double = AllValues(3)
                    W *= WeightUnitConvert
                    W = Math.Round(W, 3)
                    AllValues(3) = W

                    Dim CR As Double = AllValues(6)
                    CR *= ForceUnitConvert
                    CR = Math.Round(CR, 3)
                    AllValues(6) = CR

                    Dim TLS As Double = AllValues(7)
                    TLS *= ForceUnitConvert
                    TLS = Math.Round(TLS, 3)
                    AllValues(7) = TLS

                    Dim TTS As Double = AllValues(8)
                    TTS *= ForceUnitConvert
                    TTS = Math.Round(TTS, 3)
                    AllValues(8) = TTS

                End If

                If AllValues(0) <> "" Then
                    DGV.Rows.Add(AllValues)
                End If

            End While


        Catch ex As Exception
            DGV.Rows.Clear()
            MsgBox(ex.Message)
        End Try
        ' This runs after the Try, so the file is closed even when parsing fails. The grid is
        ' emptied when a load fails.
        FileClose(N1)
    End Sub


    ''' <summary>
    ''' Accepts Object and converts it to Geotextile when it passes it on to PassToGT.
    ''' </summary>
    Public Sub PassToGeotextile(ByRef GT As Object)
        PassToGT(GT)
    End Sub

    Private Sub PassToGT(ByRef GT As Geotextile)
        GT.LL = LL
        GT.LW = LW
        GT.Uweight = Uweight
        GT.Polymer = Polymer
        GT.Strain = Strain
        GT.Creep = Creep
        GT.Name = MyName
        GT.LTS = LTS
        GT.TTS = TTS
    End Sub


    Private Sub InitFormLocale()
        ' Qualified with the module name so the call does not resolve to this private method of
        ' the same name and recurse.
        MOD_Localization.InitFormLocale(Me)
    End Sub


    Private Sub FRM_GeotextileDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
