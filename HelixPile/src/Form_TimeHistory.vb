' Lets the user choose a ground-motion record, preview it on Chart2 and accept or discard it.
' GMtemp holds the record chosen here and GMref holds the caller's object. Its time step and point
' count come from the dtN.txt index in the database folder. OK calls copyme between the two and
' resets scale, and Cancel leaves GMref untouched.
Option Explicit On
Public Class Form_TimeHistory
    Dim GMtemp As New groundMotion
    Dim GMref As New groundMotion
    Dim GMdatabase As String
    Public Sub New(ByRef GM As Object, GMdatabasePath As Object)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        GMref = GM
        GMdatabase = GMdatabasePath
        ' The stored record is only reread and plotted when it has a file name and a positive time
        ' step.
        If GMref.FileName <> "" Then
            If GMref.dt > 0 Then
                GMref.ReadNGAdatabase(GMdatabase & "\" & GMref.FileName)
                GMref.chartplotTH(Chart2, "Loaded time history excitation", False, Color.Black, False)
            End If
        End If
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Dim ChoseEQ As New OpenFileDialog
        If ChoseEQ.ShowDialog = Windows.Forms.DialogResult.OK Then
            GMtemp.FileName = IO.Path.GetFileName(ChoseEQ.FileName)
            Dim line() As String
            Dim objReader As New IO.StreamReader(GMdatabase & "/" & "dtN.txt")
            Do While objReader.EndOfStream = False
                ' Each index line is split on spaces or tabs into name, N and dt. For example,
                ' "rec.AT2 4000 0.005" gives N = 4000 and dt = 0.005, and a later matching line
                ' overrides an earlier one.
                line = objReader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If line.Length > 2 AndAlso line(0) = GMtemp.FileName Then
                    GMtemp.dt = line(2)
                    GMtemp.N = line(1)
                End If
            Loop
            objReader.Close()
            Chart2.Series.Clear()
            ' An unindexed file keeps GMtemp's previous dt, so a zero dt skips the read but the
            ' chart is still redrawn.
            If GMtemp.dt > 0 Then
                GMtemp.ReadNGAdatabase(GMdatabase & "/" & GMtemp.FileName)
            End If
            GMtemp.chartplotTH(Chart2, "Loaded time history excitation", False, Color.Black, False)
        End If
    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        GMtemp.copyme(GMref)
        GMref.scale = 1
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim inputsTH As New List(Of Object)
        inputsTH.Add(GMtemp.time)
        inputsTH.Add(GMtemp.ag)
        Dim inputsNameTH As New List(Of String)
        inputsNameTH.Add("time (sec)")
        inputsNameTH.Add("Acceleration (g)")
        Dim formGMtable As New FRM_TabulatedData(inputsTH, inputsNameTH)
        formGMtable.ShowDialog()
    End Sub
End Class
