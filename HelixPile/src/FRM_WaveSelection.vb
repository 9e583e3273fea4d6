' Shows a modal dialog that lists default wave recommendations in a grid and lets the user edit or
' pick wave heights and periods for a settings object. The second constructor loads the list,
' fills the grid and text boxes from the passed settings, and blocks in ShowDialog. It copies the
' text boxes back only when OK was pressed. Clicking a row's Select cell overwrites the text boxes
' with values derived from that row, with heights scaled by the length factor.
Imports System.Xml
Imports HelixPile.Mod_WaveRecommendations
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_WavePressures

Public Class FRM_WaveSelection

    ''' <summary>
    ''' Grid rows match this list by index, and the click handler reads Hmax, Tmin and Tmax from it
    ''' by that index.
    ''' </summary>
    Private v As New List(Of WaveRecommendations)
    Public GetVals As Boolean

    ''' <summary>
    ''' Length factor: 1 by default, and the metres-to-feet factor when UnitSystem is 1. It is
    ''' applied to the derived heights only, never to periods.
    ''' </summary>
    Private convL As Double = 1

    ''' <summary>
    ''' Number of decimal places used when rounding the derived values.
    ''' </summary>
    Private iRR As Integer = 2
    ''' <summary>
    ''' Only sets up the locale and registers the form's controls under the XML node; it neither
    ''' fills the grid nor shows the dialog.
    ''' </summary>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)

        ' This call is required by the designer.
        InitializeComponent()

        InitFormLocale(Me)
        AddControlFormToXml(Me, xDoc, node)

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByRef o As Object)


        ' This call is required by the designer.
        InitializeComponent()

        InitFormLocale(Me)

        v = WaveRecommendations.SetDefaultCEM()

        If GeneralInfo.UnitSystem = 1 Then
            convL = 3.280839895013123
        End If


        UpdateDGV(v, DGV)

        UpdateForm(o)

        ' Blocks until OK or Cancel hides the form; only OK sets GetVals, so Cancel leaves o
        ' unchanged.
        ShowDialog()
        If GetVals Then
            GetForm(o)
        End If

    End Sub

    Private Sub DGV_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellContentClick


        Dim i As Integer = e.RowIndex
        Dim ii As Integer = e.ColumnIndex

        ' Skips the header row (index -1) and any row past the end of the list.
        If i < 0 OrElse i >= v.Count Then Exit Sub

        Select Case ii

            Case 7
                'select
                Dim Trec As Double = DGV(5, i).Value
                Dim Hrec As Double = DGV(6, i).Value
                ' Computed from unscaled values before conversion; for example, Hmax 2 and a
                ' column 5 value of 1 give 0.95*(2-1)+1 = 1.95.
                Dim Hrec1_10 As Double = 0.95 * (v(i).Hmax - Trec) + Trec

                Hrec1_10 = Math.Round(Hrec1_10, iRR)

                If GeneralInfo.UnitSystem = 1 Then
                    Trec *= convL
                    Trec = Math.Round(Trec, iRR)

                    Hrec1_10 *= convL
                    Hrec1_10 = Math.Round(Hrec1_10, iRR)

                End If

                ' Hs is 1.5 times the converted column 5 value, while the column 6 value fills the
                ' three period boxes without conversion.
                TXT_Hs.Text = Math.Round(Trec * 1.5, iRR)
                TXT_H.Text = Trec
                TXT_Tp.Text = Hrec
                TXT_H1_10.Text = Hrec1_10
                TXT_H1_3.Text = Trec

                ' Midpoint of the row's period range, rounded to one decimal; for example, 6 and
                ' 10 give 8.
                TXT_Tavg.Text = Math.Round(0.5 * (v(i).Tmin + v(i).Tmax), 1)
                TXT_T1_3.Text = Hrec
                TXT_Tloc.Text = Hrec


        End Select


    End Sub
    Private Sub GetForm(ByRef o As WaveAnalysisSettings)

        o.Hs = TXT_Hs.Text
        o.H = TXT_H.Text
        o.Tp = TXT_Tp.Text
        o.H1_10 = TXT_H1_10.Text
        o.H1_3 = TXT_H1_3.Text

        'Backward compatibility 
        o.Hmo = o.H1_3

        o.Tavg = TXT_Tavg.Text
        o.T1_3 = TXT_T1_3.Text
        o.Tloc = TXT_Tloc.Text


    End Sub
    Private Sub UpdateForm(ByRef o As WaveAnalysisSettings)


        LAB_L2.Text = GeneralInfo.UnitL
        LAB_L3.Text = GeneralInfo.UnitL
        LAB_L4.Text = GeneralInfo.UnitL
        LAB_L5.Text = GeneralInfo.UnitL

        TXT_Hs.Text = o.Hs
        TXT_H.Text = o.H
        TXT_Tp.Text = o.Tp
        TXT_H1_10.Text = o.H1_10
        TXT_H1_3.Text = o.H1_3

        TXT_Tavg.Text = o.Tavg
        TXT_T1_3.Text = o.T1_3
        TXT_Tloc.Text = o.Tloc

    End Sub

    Private Sub UpdateDGV(ByRef l As List(Of WaveRecommendations), ByRef D As DataGridView)

        ' Starts at -1 so that each added row's index matches its list position, which assumes the
        ' grid starts empty.
        Dim i As Integer = -1

        For Each o As WaveRecommendations In l
            D.Rows.Add()
            i += 1

            D(0, i).Value = o.Description
            D(1, i).Value = o.Hmin
            D(2, i).Value = o.Hmax
            D(3, i).Value = o.Tmin
            D(4, i).Value = o.Tmax
            D(5, i).Value = o.Hrec
            D(6, i).Value = o.Trec
            D(7, i).Value = "Select"

        Next

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Hiding ends the modal ShowDialog in the constructor, which then checks this flag before
        ' reading the text boxes.
        GetVals = True
        Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Hide()
    End Sub
End Class
