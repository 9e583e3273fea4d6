''' <summary>
''' Lets the user pick an anchor product from tab-separated text files and hands its section and
''' strength data to a tieback or a steel beam. The parameterless constructor fills the list from
''' the files in the TXTdata\AnchorData folder and labels the grid columns. It then selects the
''' first file, which loads its rows through the list's change handler, and blocks in ShowDialog. OK
''' copies the current grid row into the public fields, converts them for the active unit system and
''' sets PassValues, while Cancel only hides the form. After the dialog returns, the caller checks
''' PassValues and then calls PassToTieback or PassToBeam, which read those fields and the contact
''' text boxes.
''' </summary>
Public Class FRM_AnchorDataBase

    ''' <summary>
    ''' Only BTNOk_Click fills these, from the selected grid row: Dout and Di are the outer and
    ''' inner diameters (columns 1 and 2), Anet is column 3, Tult and Tyield are columns 4 and 5,
    ''' and Fult and Fy are columns 6 and 7.
    ''' </summary>
    Public Di As Double
    Public Dout As Double
    Public Anet As Double
    Public Tult As Double
    Public Tyield As Double
    Public MyName As String
    Public Fult As Double
    Public Fy As Double

    ''' <summary>
    ''' Only OK sets this to True, and Cancel leaves it unchanged, so the caller can tell an
    ''' accepted selection from a dismissed dialog.
    ''' </summary>
    Public PassValues As Boolean

    ''' <summary>
    ''' UpdateManList and the list handler share this array; entry i is the file shown at LST index
    ''' i, so both must keep the same order.
    ''' </summary>
    Dim myfiles() As System.IO.FileInfo

#Region "Add locale translation to form"

    ''' <summary>
    ''' Builds the form only to record its translatable controls in the given XML node; it neither
    ''' loads the anchor files nor shows the dialog.
    ''' </summary>
    Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' Add initialization code after InitializeComponent():
        InitializeComponent()
        InitFormLocale()

        'Add locale
        AddControlFormToXml(Me, xDoc, node)

    End Sub

    ''' <summary>
    ''' Form initialization code that must run every time the form is created.
    ''' Form controls get translated to the active language dictionary.
    ''' </summary>
    Sub New()

        ' Add initialization code after InitializeComponent():
        InitializeComponent()
        InitFormLocale()

        ' LST is filled before any selection is made, so setting the index to 0 below raises
        ' SelectedIndexChanged and loads the first file into the grid.
        UpdateManList()

        Call UpdateUnits()

        ' Select first list item
        LST.SelectedIndex = 0

        ' ShowDialog blocks here, so the constructor returns only after OK or Cancel hides the
        ' form, and the public fields can then be read.
        Me.ShowDialog()

    End Sub

#End Region

    ''' <summary>
    ''' Adds one list entry per .txt file in the anchor data folder, in the order GetFiles returns
    ''' them.
    ''' </summary>
    Private Sub UpdateManList()

        Dim strDirectory As String

        'Find parent directory
        strDirectory = ParentDirectory & "\TXTdata\AnchorData\"

        Dim dirInfo As New IO.DirectoryInfo(strDirectory)

        myfiles = dirInfo.GetFiles("*.txt")

        Dim nTypes As Integer
        Dim i As Integer
        Dim myStr As String

        nTypes = myfiles.Length
        For i = 0 To nTypes - 1

            myStr = myfiles(i).Name
            ' Drops the last four characters, the ".txt" extension, so "Series1.txt" is listed as
            ' "Series1".
            myStr = myStr.Substring(0, myStr.Length - 4)
            LST.Items.Add(myStr)

        Next

    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click

        ' Hides the form without touching PassValues or the public fields, which ends ShowDialog
        ' in the constructor.
        Me.Hide()

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click

        Dim j As Integer

        ' With no current row, for example an empty grid after a failed load, the dialog stays
        ' open.
        If DGV.CurrentRow Is Nothing Then Exit Sub

        j = DGV.CurrentRow.Index
        If j >= 0 Then

            PassValues = True

            ' Cells convert implicitly from the grid's strings, so the columns must stay in the
            ' file's order: name, outer diameter, inner diameter, area, two forces, two stresses.
            MyName = DGV.Item(0, j).Value
            Dout = DGV.Item(1, j).Value
            Di = DGV.Item(2, j).Value
            Anet = DGV.Item(3, j).Value
            Tult = DGV.Item(4, j).Value
            Tyield = DGV.Item(5, j).Value
            Fult = DGV.Item(6, j).Value
            Fy = DGV.Item(7, j).Value

            'Convert units
            Dim v As UnitConversion

            ' For unit systems at or above US_FtIn, the grid values are converted from
            ' UnitConvert(1) to UnitConvert(UnitSystem - 1); lengths scale by 0.1*Dx and the area
            ' by 0.01*Dx squared, so with Dx = 1 an outer diameter of 73 becomes 7.3 and an area
            ' of 1200 becomes 12.
            If GeneralInfo.UnitSystem >= eUnitSystem.US_FtIn Then

                v = DetermineUnitConvertor(UnitConvert(1), UnitConvert(GeneralInfo.UnitSystem - 1))

                'Note Tie tie diameter input is cm.
                Di *= 0.1 * v.Dx
                Dout *= 0.1 * v.Dx
                Anet *= 0.1 * v.Dx * v.Dx * 0.1

                Tult *= v.F
                Tyield *= v.F

                Fult *= v.fc
                Fy *= v.fc

                'Round values
                Di = Math.Round(Di, Project3D.GeneralInfo.RoundDX)
                Dout = Math.Round(Dout, Project3D.GeneralInfo.RoundDX)

                Anet = Math.Round(Anet, Project3D.GeneralInfo.RoundA)

                Tult = Math.Round(Tult, Project3D.GeneralInfo.RoundF)
                Tyield = Math.Round(Tyield, Project3D.GeneralInfo.RoundF)

                Fult = Math.Round(Fult, 3)
                Fy = Math.Round(Fy, 3)

            End If

            'Reset sections
            ResetALLDesignSections(DesignSections)

            ' The design sections are reset just before hiding, so only an accepted selection
            ' triggers that reset.
            Me.Hide()

        End If

    End Sub

    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged

        Try
            Dim j As Integer
            ' The LST index maps directly into myfiles; any exception that escapes the load is
            ' dropped here with no message.
            j = LST.SelectedIndex
            If j >= 0 Then
                PopulateFromDatabase(myfiles(j).FullName)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends unit suffixes to columns 1 to 7, metric labels for unit systems at or above US_FtIn
    ''' and inch-kip labels otherwise; each call adds a further suffix to the current header text.
    ''' </summary>
    Public Sub UpdateUnits()

        If GeneralInfo.UnitSystem >= eUnitSystem.US_FtIn Then
            DGV.Columns(1).HeaderText = DGV.Columns(1).HeaderText & " (mm)"
            DGV.Columns(2).HeaderText = DGV.Columns(2).HeaderText & " (mm)"
            DGV.Columns(3).HeaderText = DGV.Columns(3).HeaderText & " (mm2)"
            DGV.Columns(4).HeaderText = DGV.Columns(4).HeaderText & " (kN)"
            DGV.Columns(5).HeaderText = DGV.Columns(5).HeaderText & " (kN)"
            DGV.Columns(6).HeaderText = DGV.Columns(6).HeaderText & " (MPa)"
            DGV.Columns(7).HeaderText = DGV.Columns(7).HeaderText & " (MPa)"
        Else
            'us units
            DGV.Columns(1).HeaderText = DGV.Columns(1).HeaderText & " (in)"
            DGV.Columns(2).HeaderText = DGV.Columns(2).HeaderText & " (in)"
            DGV.Columns(3).HeaderText = DGV.Columns(3).HeaderText & " (in2)"
            DGV.Columns(4).HeaderText = DGV.Columns(4).HeaderText & " (kips)"
            DGV.Columns(5).HeaderText = DGV.Columns(5).HeaderText & " (kips)"
            DGV.Columns(6).HeaderText = DGV.Columns(6).HeaderText & " (ksi)"
            DGV.Columns(7).HeaderText = DGV.Columns(7).HeaderText & " (ksi)"
        End If

    End Sub

    ''' <summary>
    ''' Expected layout: four header lines, each holding a label, a tab and a value (manufacturer,
    ''' web, telephone, country), then one line that is read and ignored, then one line per product
    ''' with eight tab-separated fields.
    ''' </summary>
    Public Sub PopulateFromDatabase(ByRef S1 As String)

        Dim myLine As String
        Dim myfile As Integer
        Dim n As Integer
        Dim Si As String
        Dim fact As Double
        Dim factfy As Double
        Dim factfc As Double

        ' The fixed file number 99 is closed first, so a handle left open by an earlier load
        ' cannot block FileOpen.
        myfile = 99
        Try

            FileClose(myfile)
            FileOpen(myfile, S1, OpenMode.Input)
            ReadFileLineAndResetN(myLine, myfile, n)

            ' The first call consumes the label up to the tab, and its result is overwritten, so
            ' only the text after the tab is kept.
            Si = GetTextToCharNew(myLine, n, vbTab)
            Si = GetTextToCharNew(myLine, n, vbCrLf)
            TXT_MAN.Text = Si

            ReadFileLineAndResetN(myLine, myfile, n)
            Si = GetTextToCharNew(myLine, n, vbTab)
            Si = GetTextToCharNew(myLine, n, vbCrLf)
            TXT_WEB.Text = Si

            ReadFileLineAndResetN(myLine, myfile, n)
            Si = GetTextToCharNew(myLine, n, vbTab)
            Si = GetTextToCharNew(myLine, n, vbCrLf)
            TXT_TEL.Text = Si

            ReadFileLineAndResetN(myLine, myfile, n)
            Si = GetTextToCharNew(myLine, n, vbTab)
            Si = GetTextToCharNew(myLine, n, vbCrLf)
            TXT_COUNTRY.Text = Si

            ' The fifth line is read and discarded, so data rows start on the sixth line.
            ReadFileLineAndResetN(myLine, myfile, n)

            DGV.Rows.Clear()

            ' initialize unit conversion
            Dim v As UnitConversion = DetermineUnitConvertor(UnitConvert(1), UnitConvert(0))
            ' These factors convert from UnitConvert(1) to UnitConvert(0) and are applied only
            ' when the project is in SI_CmKn: lengths use fact, the area fact squared, forces F
            ' and stresses fc.
            fact = 0.1 * v.Dx ' the diameter input variables DX0, etc are converted into cm
            factfy = v.F
            factfc = v.fc

            Dim myRow(7) As String

            Dim formattedNumber As Double
            Do Until EOF(myfile)

                ReadFileLineAndResetN(myLine, myfile, n)
                ' Zeroing n makes field parsing start at the beginning of each line.
                n = 0

                myRow(0) = GetTextToCharNew(myLine, n, vbTab)
                myRow(1) = GetTextToCharNew(myLine, n, vbTab)
                myRow(2) = GetTextToCharNew(myLine, n, vbTab)
                myRow(3) = GetTextToCharNew(myLine, n, vbTab)
                myRow(4) = GetTextToCharNew(myLine, n, vbTab)
                myRow(5) = GetTextToCharNew(myLine, n, vbTab)
                myRow(6) = GetTextToCharNew(myLine, n, vbTab)
                myRow(7) = GetTextToCharNew(myLine, n, vbCrLf)

                ' A line with an empty first field is neither converted nor added, so blank lines
                ' are skipped; in this branch, a non-numeric field in a named row throws, which
                ' clears the grid and shows the message.
                If GeneralInfo.UnitSystem = eUnitSystem.SI_CmKn AndAlso myRow(0) <> "" Then
                    'file is in SI units
                    'convert to current unit system
                    formattedNumber = myRow(1)
                    formattedNumber *= fact
                    formattedNumber = Math.Round(formattedNumber, 3)
                    myRow(1) = formattedNumber

                    formattedNumber = myRow(2)
                    formattedNumber *= fact
                    formattedNumber = Math.Round(formattedNumber, 3)
                    myRow(2) = formattedNumber

                    formattedNumber = myRow(3)
                    formattedNumber *= fact * fact
                    formattedNumber = Math.Round(formattedNumber, 3)
                    myRow(3) = formattedNumber

                    formattedNumber = myRow(4)
                    formattedNumber *= factfy
                    formattedNumber = Math.Round(formattedNumber, 3)
                    myRow(4) = formattedNumber

                    formattedNumber = myRow(5)
                    formattedNumber *= factfy
                    formattedNumber = Math.Round(formattedNumber, 3)
                    myRow(5) = formattedNumber

                    formattedNumber = myRow(6)
                    formattedNumber *= factfc
                    formattedNumber = Math.Round(formattedNumber, 3)
                    myRow(6) = formattedNumber

                    formattedNumber = myRow(7)
                    formattedNumber *= factfc
                    formattedNumber = Math.Round(formattedNumber, 3)
                    myRow(7) = formattedNumber
                End If

                If myRow(0) <> "" Then DGV.Rows.Add(myRow)

            Loop


        Catch ex As Exception
            DGV.Rows.Clear()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

        ' This runs after a reported exception too, so the file is released. The grid is emptied
        ' when a load fails.
        FileClose(myfile)

    End Sub

    ''' <summary>
    ''' Casting to a typed local, filling it and assigning it back means the caller's TB receives
    ''' the result even if Tieback is a value type.
    ''' </summary>
    Public Sub PassToTieback(ByRef TB As Object)

        Dim myTieback As Tieback

        myTieback = TB
        PassToTB(myTieback)
        TB = myTieback

    End Sub

    Private Sub PassToTB(ByRef TB As Tieback)

        'PIPE TO TIEBACK
        Dim i As Integer

        ' In US_in_kips_Deg_F, three extra decimals are kept for section properties, both inside
        ' the pipe routines and in the final rounding to 6 + i places.
        i = 0
        If (GeneralInfo.UnitSystem = eUnitSystem.US_in_kips_Deg_F) Then
            i = 3
        End If

        TB.Nstrands = 1

        TB.Dstrand = Me.Dout
        TB.Dinternal = Me.Di
        TB.Type = 0

        TB.Afree = Me.Anet
        ' Dfix is 2.5 times the outer diameter, so 7.3 gives 18.25 before rounding to RoundDX.
        TB.Dfix = Math.Round(2.5 * TB.Dstrand, Project3D.GeneralInfo.RoundDX)
        ' The wall thickness passed in is half the diameter difference, so Dout 7.3 and Di 6.1
        ' give 0.6.
        TB.Ixx = Math.Round(PipeI(TB.Dstrand, (TB.Dstrand - TB.Dinternal) / 2, Project3D.GeneralInfo.RoundIX + i), 6 + i)
        TB.Sxx = Math.Round(PipeSxx(TB.Dstrand, (TB.Dstrand - TB.Dinternal) / 2, Project3D.GeneralInfo.RoundSX + i), 6 + i)
        TB.Zxx = Math.Round(PipeZ(TB.Dstrand, (TB.Dstrand - TB.Dinternal) / 2, Project3D.GeneralInfo.RoundSX + i), 6 + i)
        TB.Name = MyName

        TB.Telephone = TXT_TEL.Text

        ' ask the user which strength should be considered
        Dim Fsteel As Double
        Dim myStr As String
        myStr = "Anchors typically use the ultimate tension strength for design." & vbCrLf
        myStr = myStr & "Select Yes to use the ultimate tensile strength " & Math.Round(Tult, 3) & GeneralInfo.UnitF & vbCrLf
        myStr = myStr & "Select No to use the yield tensile strength " & Math.Round(Tyield, 3) & GeneralInfo.UnitF & vbCrLf
        ' Yes takes the ultimate force and stress, No takes the yield ones; either way Fall is the
        ' first tieback's AllSTR times Fmax, so 0.6 times 500 gives 300.
        If MsgBox(myStr, MsgBoxStyle.YesNo, "Warning: Select design strength") = MsgBoxResult.Yes Then
            TB.Fmax = Tult
            TB.Fall = Math.Round(Project3D.Tiebacks(0).AllSTR * TB.Fmax, Project3D.GeneralInfo.RoundF)
            Fsteel = Fult
        Else
            TB.Fmax = Tyield
            TB.Fall = Math.Round(Project3D.Tiebacks(0).AllSTR * TB.Fmax, Project3D.GeneralInfo.RoundF)
            Fsteel = Fy
        End If

        TB.ManCountry = TXT_COUNTRY.Text
        TB.Manufacturer = TXT_MAN.Text
        TB.ManWeb = TXT_WEB.Text


        ' verify the material index for fy
        Dim i1 As Integer
        Dim mymat1 As StructuralMaterial
        ' Reuses the first rebar material whose Ft(0) matches the chosen stress to 3 decimals,
        ' takes its E, and returns without adding a material.
        For i1 = 0 To Project3D.RebarSteel.GetUpperBound(0)
            If Math.Round(Project3D.RebarSteel(i1).Ft(0), 3) = Math.Round(Fsteel, 3) Then
                TB.RebarMatIndex = i1
                TB.Efree = Project3D.RebarSteel(i1).E
                Exit Sub
            End If
        Next

        ' add material
        Dim nMat As Integer
        ' With no match, the rebar array grows by one, and the new last entry gets a reset
        ' material named after the product, with Fb and Ft(0) set to the stress and E copied from
        ' entry 0.
        nMat = Project3D.RebarSteel.GetUpperBound(0)
        nMat += 1
        ReDim Preserve Project3D.RebarSteel(0 To nMat)
        mymat1 = RebarSteel(nMat)
        ResetMat(mymat1)
        Project3D.RebarSteel(nMat) = mymat1
        Project3D.RebarSteel(nMat).Name = MyName & " steel"
        Project3D.RebarSteel(nMat).Fb = Math.Round(Fsteel, 3)
        Project3D.RebarSteel(nMat).Ft(0) = Math.Round(Fsteel, 3)
        Project3D.RebarSteel(nMat).E = Project3D.RebarSteel(0).E
        TB.Efree = Project3D.RebarSteel(nMat).E
        TB.RebarMatIndex = nMat

    End Sub


    ''' <summary>
    ''' Uses the same typed round trip as PassToTieback, so the caller's variable receives the
    ''' filled SteelBeam.
    ''' </summary>
    Public Sub PassToBeam(ByRef TB As Object)

        Dim GBeam As SteelBeam

        GBeam = TB
        PassToBM(GBeam)
        TB = GBeam

    End Sub

    Private Sub PassToBM(ByRef TB As SteelBeam)

        Dim i As Integer

        i = 0
        If (GeneralInfo.UnitSystem = eUnitSystem.US_in_kips_Deg_F) Then
            i = 3
        End If

        ' The anchor is modelled as a circular pipe, so the y-axis properties copy the x-axis
        ' ones, and the web and flange thicknesses both equal the wall thickness.
        TB.D = Me.Dout
        TB.tP = 0.5 * (TB.D - Me.Di)
        TB.Type = 0

        TB.A = Me.Anet


        TB.Ixx = Math.Round(PipeI(TB.D, TB.tP, Project3D.GeneralInfo.RoundIX + i), 6 + i)
        TB.Sxx = Math.Round(PipeSxx(TB.D, TB.tP, Project3D.GeneralInfo.RoundSX + i), 6 + i)
        TB.Zxx = Math.Round(PipeZ(TB.D, TB.tP, Project3D.GeneralInfo.RoundSX + i), 6 + i)
        TB.Iyy = TB.Ixx
        TB.Syy = TB.Sxx
        TB.Zyy = TB.Zxx

        TB.tw = TB.tP
        TB.tf = TB.tP
        TB.bf = TB.D
        ' The radius of gyration is sqrt(Ixx/A), so Ixx 50 and A 12.5 give 2; a zero Anet makes it
        ' non-finite.
        TB.rX = Math.Sqrt(TB.Ixx / TB.A)
        TB.rY = TB.rX
        TB.rT = TB.rX

        TB.J = Math.Round(PipeJ(TB.D, TB.tP, Project3D.GeneralInfo.RoundSX + i), 6 + i)
        TB.Name = MyName
        TB.DES = MyName
        TB.Section = MyName
        ' Type was set to 0 above, and this later assignment makes its final value 1.
        TB.Type = 1


        ' ask the user which strength should be considered
        Dim Fsteel As Double
        Dim myStr As String
        myStr = "Anchors typically use the ultimate tension strength for design." & vbCrLf
        myStr = myStr & "Select Yes to use the ultimate tensile strength " & Math.Round(Tult, 3) & GeneralInfo.UnitF & vbCrLf
        myStr = myStr & "Select No to use the yield tensile strength " & Math.Round(Tyield, 3) & GeneralInfo.UnitF & vbCrLf
        If MsgBox(myStr, MsgBoxStyle.YesNo, "Warning: Select design strength") = MsgBoxResult.Yes Then
            TB.Fmax = Tult
            TB.Fall = Math.Round(Project3D.Tiebacks(0).AllSTR * TB.Fmax, Project3D.GeneralInfo.RoundF)
            Fsteel = Fult
        Else
            TB.Fmax = Tyield
            TB.Fall = Math.Round(Project3D.Tiebacks(0).AllSTR * TB.Fmax, Project3D.GeneralInfo.RoundF)
            Fsteel = Fy
        End If

        'set steel properties
        TB.Fy = Fsteel
        ' Unlike the tieback path, no rebar material is searched for or added; Fy takes the chosen
        ' stress and E comes from rebar entry 0.
        TB.E = RebarSteel(0).E

    End Sub

    ''' <summary>
    ''' Passes the form to the localization module so that its controls are translated to the active
    ''' language.
    ''' </summary>
    Private Sub InitFormLocale()

        MOD_Localization.InitFormLocale(Me)

    End Sub
End Class
