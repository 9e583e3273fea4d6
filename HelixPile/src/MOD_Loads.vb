' Holds the local-axis forces and moments of a beam load case. It copies a subset of them into a
' load, writes and reads them as one comma-separated text line, and prints a list of loads as a
' bordered table on a print page. BeamLoadToString and StringToBeamLoad share one field order (Mx,
' Myy, P, T, Vx, Vy) ended by a CR-LF, so text written by the first can be read back by the
' second. The position the reader returns is then fed to its next call. The table printer takes
' its unit labels from the unit system of the first design section.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Data.OleDb
Imports DevEx = DevExpress.XtraEditors
Module MOD_Loads

    Public Structure BeamLoad
        ' aligned to local coordinate system
        ' Mx= Moment arround beam longitude
        ' Myy= Moment arround beam height
        ' P=axial, positive tension
        ' T=torsion, positive increassing rot-x
        ' Shear
        Dim P As Double
        Dim Mx As Double
        Dim Myy As Double
        ''' <summary>
        ''' MxDL and MyDL are neither written by BeamLoadToString nor read by StringToBeamLoad, so
        ''' they do not survive a round trip through text; the printed table shows them rounded to
        ''' two decimals.
        ''' </summary>
        Dim MxDL As Double
        Dim MyDL As Double
        Dim Vx As Double
        Dim Vy As Double
        Dim T As Double
    End Structure


    ''' <summary>
    ''' Overwrites only Mx, Myy, P and T; the shears and dead-load moments keep whatever they held
    ''' before, so clear them separately when a fresh load is needed.
    ''' </summary>
    Public Sub ResetBeamLoads(ByRef MyL As BeamLoad, ByVal Mx As Double, ByVal Myy As Double, ByVal P As Double, ByVal T As Double)
        MyL.Mx = Mx
        MyL.Myy = Myy
        MyL.P = P
        MyL.T = T
    End Sub

    ''' <summary>
    ''' Appends rather than replaces, so repeated calls build a multi-line string; for example
    ''' Mx=12.5, Myy=0, P=-3, T=0, Vx=1, Vy=2 adds "12.5,0,-3,0,1,2" plus CR-LF.
    ''' </summary>
    Public Sub BeamLoadToString(ByRef e As String, ByRef L As BeamLoad)
        e &= CStr(L.Mx) & "," & CStr(L.Myy) & "," & CStr(L.P) & "," & CStr(L.T) & "," & CStr(L.Vx) & "," & CStr(L.Vy)
        e &= vbCrLf
    End Sub
    ''' <summary>
    ''' Reads one line starting at index nST and returns the index just past its CR-LF. The cursor
    ''' is advanced by the length of each parsed value formatted back with ToString plus one
    ''' separator, so the text must match that formatting, as BeamLoadToString output does. On the
    ''' line above, read from 0, the cursor steps to 5, 7, 10, 12, 14 and ends at 17, the line's
    ''' length.
    ''' </summary>
    Public Function StringToBeamLoad(ByRef e As String, ByVal nST As Integer, ByRef L As BeamLoad) As Integer
        Dim n = e.Length - 1
        Dim c As Integer = nST
        Dim a As String
        L.Mx = GetTextToChar(e, c, n, ",", True) : a = L.Mx.ToString : c += a.Length + 1
        L.Myy = GetTextToChar(e, c, n, ",", True) : a = L.Myy.ToString : c += a.Length + 1
        L.P = GetTextToChar(e, c, n, ",", True) : a = L.P.ToString : c += a.Length + 1
        L.T = GetTextToChar(e, c, n, ",", True) : a = L.T.ToString : c += a.Length + 1
        L.Vx = GetTextToChar(e, c, n, ",", True) : a = L.Vx.ToString : c += a.Length + 1
        ' The last field ends at CR-LF, so two characters are skipped instead of one.
        L.Vy = GetTextToChar(e, c, n, vbCrLf, True) : a = L.Vy.ToString : c += a.Length + 2
        Return c
    End Function

    ''' <summary>
    ''' Draws a title, then five 80-wide columns (P, Mx, My and the two dead-load moments), each
    ''' with a 40-high header holding name and unit and one 20-high cell per element of S. It
    ''' returns the y just below the last row so the caller can continue beneath it; with MyHDY=100
    ''' and three loads, the header starts at 125, rows at 165, 185 and 205, and 225 is returned.
    ''' </summary>
    Public Function PrintBeamLoadData(ByRef S() As BeamLoad, ByVal MyHDX As Integer, ByVal MyHDY As Integer, ByRef ev As Printing.PrintPageEventArgs) As Integer
        Dim MyBlockData(,) As String
        Dim cx As Integer
        Dim bx, by, cy, dx, dy As Single
        Dim hFont As Integer = 14
        Dim MyFont As Font = New Font("Arial", CSng(hFont), FontStyle.Bold)
        Dim myPen As Pen = New Pen(Drawing.Color.Black)
        Dim aBrush As SolidBrush = New SolidBrush(Color.Black)
        Dim j = S.GetUpperBound(0)
        ' Row 0 holds column names, row 1 units, and rows 2 to j+2 the loads S(0) to S(j); column
        ' 0 is left unfilled.
        ReDim Preserve MyBlockData(5, j + 2)
        Dim MyColWidth(5) As Integer
        MyBlockData(1, 0) = "P axial"
        MyBlockData(2, 0) = "Mx"
        MyBlockData(3, 0) = "My"
        MyBlockData(4, 0) = "Dead Load Mx"
        MyBlockData(5, 0) = "Dead Load My"
        ' Units follow the first design section only, so every load is labelled in that section's
        ' system.
        Dim UU As UnitSystems = DesignSections(0).MyInfo.UnitSystem
        Select Case UU
            Case UnitSystems.English
                MyBlockData(1, 1) = "(kips)"
                MyBlockData(2, 1) = "(k-ft)"
                MyBlockData(3, 1) = "(k-ft)"
                MyBlockData(4, 1) = "(k-ft)"
                MyBlockData(5, 1) = "(k-ft)"
            Case UnitSystems.Metric
                MyBlockData(1, 1) = "(kN)"
                MyBlockData(2, 1) = "(kN-m)"
                MyBlockData(3, 1) = "(kN-m)"
                MyBlockData(4, 1) = "(kN-m)"
                MyBlockData(5, 1) = "(kN-m)"
        End Select

        ' Option Strict Off lets the Double values convert implicitly to String here; only the
        ' dead-load moments are rounded.
        For k = 2 To j + 2
            MyBlockData(1, k) = S(k - 2).P
            MyBlockData(2, k) = S(k - 2).Mx
            MyBlockData(3, k) = S(k - 2).Myy
            MyBlockData(4, k) = Round(S(k - 2).MxDL, 2)
            MyBlockData(5, k) = Round(S(k - 2).MyDL, 2)
        Next
        MyColWidth(1) = 80
        For i = 2 To 5
            MyColWidth(i) = 80
        Next
        MyColWidth(2) = 80
        MyFont.Dispose()
        MyFont = New Font("Times New Roman", 12, FontStyle.Underline)
        Dim MyLText As String = "Table: Beam Loading Combination"
        ev.Graphics.DrawString(MyLText, MyFont, aBrush, MyHDX, MyHDY)
        MyHDY += 25 ' Leave some defaul space for titles 
        bx = MyHDX
        Dim HDTX As Integer = MyHDX
        ' A zero width for column 0 makes the first column start at MyHDX; each later one starts
        ' at the running sum of earlier widths, e.g. 50, 130, 210 for MyHDX=50.
        MyColWidth(0) = 0
        For stX = 1 To 5
            dx = MyColWidth(stX)
            dy = 40
            HDTX += MyColWidth(stX - 1)
            bx = HDTX
            by = MyHDY
            ev.Graphics.DrawRectangle(myPen, bx, by, dx, dy)  ' Draw Headers as rectanbles
            ' Each font is disposed before its variable is replaced, so the earlier font's GDI
            ' resources are released.
            MyFont.Dispose()
            MyFont = New Font("Times New Roman", 8, FontStyle.Italic)
            ' Text is roughly centred by subtracting an estimated 2.5 units per character from the
            ' column midpoint; cell text below uses 3 per character.
            cx = bx + dx / 2 - MyBlockData(stX, 0).Length * 2.5
            ev.Graphics.DrawString(MyBlockData(stX, 0), MyFont, aBrush, cx, MyHDY + 10)
            MyFont.Dispose()
            MyFont = New Font("Times New Roman", 8, FontStyle.Regular)
            cx = bx + dx / 2 - MyBlockData(stX, 1).Length * 2.5
            ev.Graphics.DrawString(MyBlockData(stX, 1), MyFont, aBrush, cx, MyHDY + 25)
            cy = by + dy
            For k = 2 To j + 2
                ev.Graphics.DrawRectangle(myPen, bx, cy, dx, 20)
                cx = bx + dx / 2 - MyBlockData(stX, k).Length * 3
                ev.Graphics.DrawString(MyBlockData(stX, k), MyFont, aBrush, cx, cy + 5)
                cy = cy + 20
            Next
        Next
        cx = CInt(cy)
        MyFont.Dispose()
        myPen.Dispose()
        aBrush.Dispose()
        Return cx

    End Function

End Module
