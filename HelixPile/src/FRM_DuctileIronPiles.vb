''' <summary>
''' Shows a modal grid of ductile iron pile sections read from a tab-separated text file, with each
''' row's dimensions and strengths converted into the project's unit system, and returns the chosen
''' row as a pipe-shaped SteelBeam. The constructor fills the grid, then blocks on ShowDialog. Both
''' buttons only hide the form, so the constructor resumes afterwards and writes to the ByRef
''' argument only when OK has set GetVALS.
''' </summary>
Public Class FRM_DuctileIronPiles
    ''' <summary>
    ''' Set only by OK when a current row exists, and read by the constructor once the dialog
    ''' returns.
    ''' </summary>
    Public GetVALS As Boolean = False
    Friend Sub New(ByRef val As SteelBeam)
        ' This call is required by the designer.
        InitializeComponent()
        UpdateDataGrid(DGV, Project3D.GeneralInfo)

        Me.ShowDialog()
        If GetVALS Then
            ' On cancel, val keeps whatever value the caller passed in.
            val = GridRowToBeam(DGV.CurrentRow.Index, DGV, Project3D.GeneralInfo)
        End If
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub BTNOk_Click(sender As System.Object, e As EventArgs) Handles BTNOk.Click
        If DGV.CurrentRow Is Nothing OrElse DGV.CurrentRow.Index < 0 Then
            Exit Sub
        End If
        GetVALS = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As System.Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub


    Private Sub UpdateDataGrid(ByRef D As DataGridView, ByRef MyI As ProjectInformation)


        Dim FilePath As String = ParentDirectory & "TXTdata\DuctilePiles\DIP_PILES.txt"

        If My.Computer.FileSystem.FileExists(FilePath) Then


            ' A fixed file number is used, so any handle left open on it is closed first and
            ' errors from that close are ignored.
            Dim tempFileNum As Integer = 119
            Try
                FileClose(tempFileNum)
            Catch ex As Exception
            End Try

            FileOpen(tempFileNum, FilePath, OpenMode.Input)
            ' Discards the header line.
            LineInput(tempFileNum)

            Dim i As Integer = -1
            While Not EOF(tempFileNum)
                Dim line As String() = LineInput(tempFileNum).Split(ControlChars.Tab)
                ' Lines with four or fewer fields are skipped, so i counts only the rows actually
                ' added to the grid.
                If line IsNot Nothing AndAlso line.GetUpperBound(0) > 3 Then
                    i += 1
                    ' Field 2 is the unit-system code of that line's values; lines already in the
                    ' project's system skip conversion.
                    Dim T As Integer = CInt(line(2))
                    Dim Do1 As Double = CDbl(line(3))
                    Dim T1 As Double = CDbl(line(4))
                    Dim fy As Double = CDbl(line(5))
                    Dim E As Double = CDbl(line(6))
                    If T <> MyI.UnitSystem Then
                        Dim FF As UnitConversion
                        FF = DetermineUnitConvertor(T, MyI.UnitSystem)
                        ' Lengths use the FF.D factor with rDx rounding, and stresses use FF.fc
                        ' with rfc rounding.
                        Do1 *= FF.D
                        T1 *= FF.D
                        fy *= FF.fc
                        E *= FF.fc
                        Do1 = Math.Round(Do1, FF.rDx)
                        T1 = Math.Round(T1, FF.rDx)
                        E = Math.Round(E, FF.rfc)
                        fy = Math.Round(fy, FF.rfc)
                    End If
                    D.Rows.Add()
                    D.Item(0, i).Value = line(0)
                    D.Item(1, i).Value = line(1)
                    D.Item(2, i).Value = Do1
                    D.Item(3, i).Value = T1
                    D.Item(4, i).Value = fy
                    D.Item(5, i).Value = E
                End If
            End While
            Try
                FileClose(tempFileNum)
            Catch ex As Exception
            End Try
            ' Unit labels are appended to the headers once per load.
            COL_E.HeaderText = COL_E.HeaderText & " (" & MyI.UnitFy & ")"
            Column2.HeaderText = Column2.HeaderText & " (" & MyI.UnitD & ")"
            Column3.HeaderText = Column3.HeaderText & " (" & MyI.UnitD & ")"
            Column8.HeaderText = Column8.HeaderText & " (" & MyI.UnitFy & ")"
        End If
    End Sub

    ''' <summary>
    ''' Derives section properties from diameter and thickness with the Pipe helpers, rounded per
    ''' project settings; the section is symmetric, so each y value copies its x value.
    ''' </summary>
    Private Function GridRowToBeam(ByRef i As Integer, ByRef D As DataGridView, ByRef MyI As ProjectInformation) As SteelBeam
        Dim Val As SteelBeam
        Val = New SteelBeam
        Val.Name = D.Item(0, i).Value
        Val.DES = Val.Name
        Val.Type = SectionType.Pipe 'BH
        Val.D = D.Item(2, i).Value
        Val.T = D.Item(3, i).Value
        Val.tP = Val.T
        Val.A = PipeA(Val.D, Val.T, MyI.RoundA)
        Val.Fy = D.Item(4, i).Value
        Val.E = D.Item(5, i).Value
        Val.Ixx = PipeI(Val.D, Val.T, MyI.RoundIX)
        Val.Iyy = Val.Ixx
        Val.Sxx = PipeSxx(Val.D, Val.T, MyI.RoundSX)
        Val.Syy = Val.Sxx
        Val.Zxx = PipeZ(Val.D, Val.T, MyI.RoundSX)
        Val.Zyy = Val.Zxx
        Val.J = PipeJ(Val.D, Val.tP, MyI.RoundDX)
        ' For example, Ixx 100 and A 4 give rX 5, and rT becomes 5 times the square root of 2,
        ' about 7.07.
        Val.rX = Math.Sqrt(Val.Ixx / Val.A)
        Val.rY = Val.rX
        Val.rT = Math.Sqrt(Val.rX ^ 2 + Val.rY ^ 2)
        Val.Cw = Val.J * 6
        Return Val
    End Function
End Class
