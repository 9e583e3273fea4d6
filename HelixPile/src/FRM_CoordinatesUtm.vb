''' <summary>
''' Collects a UTM easting, northing, zone and reference elevation in a modal dialog, then derives
''' an EPSG code from them. The constructor shows the dialog itself, so when New returns the caller
''' reads the public fields and should trust them only when selectedOk is True. Values are typed in
''' directly, or filled by pasting text that the parser writes into the fields and the entry boxes.
''' Confirming re-reads every box and keeps the dialog open if any entry is bad.
''' </summary>
Public Class FRM_CoordinatesUtm

    Public UTM_ZONE As Integer
    Public EASTING As Double
    Public NORTHING As Double
    Public epsg As Integer = 0D
    Public IsReady As Boolean = True
    ''' <summary>
    ''' Set only by the confirm button after all four boxes parse; cancelling leaves it False.
    ''' </summary>
    Public selectedOk As Boolean = False

    Public ReferenceElevation As Double = 0.0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ShowDialog()

    End Sub

    ''' <summary>
    ''' On bad or empty input, value keeps its old content and IsReady is cleared; each failing box
    ''' shows its own message.
    ''' </summary>
    Private Sub GetNumericDouble(ByRef Textbox As TextBox, ByRef value As Double)
        If Textbox.Text IsNot "" Then
            Try
                value = CDbl(Textbox.Text)
            Catch ex As Exception
                MsgBox("Please insert a double value")
                Textbox.Text = ""
                IsReady = False
            End Try
        Else
            MsgBox("Please Insert all values")
            IsReady = False
        End If

    End Sub

    Private Sub GetNumericinteger(ByRef Textbox As TextBox, ByRef value As Integer)
        If Textbox.Text IsNot "" Then
            Try
                value = CInt(Textbox.Text)
            Catch ex As Exception
                MsgBox("Please insert an integer value")
                Textbox.Text = ""
                IsReady = False
            End Try
        Else
            MsgBox("Please Insert all values")
            IsReady = False
        End If

    End Sub

    Private Sub calculatetextboxfromavalues()
        TXTBOX_EASTING.Text = EASTING
        TXTBOX_Northing.Text = NORTHING
        TXTBOX_UTMZONE.Text = Me.UTM_ZONE
    End Sub

    ''' <summary>
    ''' Treats the text as tokens. A token equal to "easting", "northing" or "zone" takes the next
    ''' token as its value: "easting: 500000.5" cleans to "easting" and "500000.5", so EASTING
    ''' becomes 500000.5. Matching is case-sensitive.
    ''' </summary>
    Private Sub calculatevaluesforeachtextbox()
        Try
            Dim textfile As String = Me.TXTBOX_CADTEXT.Text
            Dim alllines As New List(Of String)
            Dim cleanedlines As New List(Of String)

            'split text into regions
            Dim regions = textfile.Split(CChar(" "))
            For Each region As String In regions

                'split regions into lines
                Dim lines = region.Split(CChar(vbCrLf))
                For Each line In lines
                    alllines.Add(line)
                Next
            Next

            'clean up each line
            For Each line In alllines
                '  Remove vbCr and vbLf characters.
                line = line.Replace(vbCr, "").Replace(vbLf, "")
                line = line.Replace(",", "")
                line = line.Replace(";", "")
                line = line.Replace(":", "")
                line = line.Replace("(", "")
                line = line.Replace(")", "")
                cleanedlines.Add(line)
            Next

            If cleanedlines.Count > 0 Then
                ' Starts at 1 so each token is checked against the one before it; a keyword in
                ' last place is ignored.
                For index = 1 To cleanedlines.Count - 1
                    If cleanedlines(index - 1) = "easting" Then
                        Me.EASTING = Double.Parse(cleanedlines(index), Globalization.CultureInfo.InvariantCulture)
                    ElseIf cleanedlines(index - 1) = "northing" Then
                        Me.NORTHING = Double.Parse(cleanedlines(index), Globalization.CultureInfo.InvariantCulture)
                    ElseIf cleanedlines(index - 1) = "zone" Then
                        Me.UTM_ZONE = CInt(cleanedlines(index))
                    End If
                Next
            End If
            ' Skipped if a parse throws, so the boxes keep their old text even though earlier
            ' fields may already have changed.
            calculatetextboxfromavalues()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TXTBOX_CADTEXT.TextChanged
        calculatevaluesforeachtextbox()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Reset first, so only failures from this click decide whether the dialog closes.
        IsReady = True
        GetNumericDouble(TXTBOX_EASTING, Me.EASTING)
        GetNumericDouble(TXTBOX_Northing, Me.NORTHING)
        GetNumericinteger(TXTBOX_UTMZONE, Me.UTM_ZONE)
        GetNumericDouble(TXT_RefElev, Me.ReferenceElevation)
        getutm()
        If IsReady Then
            selectedOk = True
            Close()
        End If

    End Sub
    ''' <summary>
    ''' Builds the WGS 84 UTM EPSG code: 326zz north of the equator, 327zz when northing is
    ''' negative. Zone 33 with northing -100 gives 32733.
    ''' </summary>
    Private Sub getutm()

        Dim codeinter = 0
        If NORTHING < 0 Then
            codeinter = 100
        End If
        Me.epsg = 32600 + codeinter + UTM_ZONE

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Close()
    End Sub

    Private Sub BTN_LaunchCadmapper_Click(sender As Object, e As EventArgs) Handles BTN_LaunchCadmapper.Click
        Try
            System.Diagnostics.Process.Start("http://www.cadmapper.com")
        Catch ex As Exception

        End Try
    End Sub
End Class
