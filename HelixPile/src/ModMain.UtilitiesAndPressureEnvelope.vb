' Shared helpers for the main module: polling loops that wait for a file to appear or to become
' free of other handles, grid and text box conveniences, a watermark drawn in demo mode, and unit,
' version and percentage conversions. A group of searches reads Su and OCR from Su profiles. Each
' of these searches walks a tag list in order and stops at the first profile that applies to the
' soil and has a point at the given elevation. CustomPressureEnvelope keeps a named list of
' pressure and elevation points. It looks up pressure by elevation and converts to and from XML, a
' JSON-ready dictionary and other units.
Imports System.Xml
Imports HelixPile.Mod_Math
Imports HelixPile.MODsoils
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SuProfile
Imports HelixPile.MOD_3D_Project
Imports System.Reflection

Partial Module ModMain
    ''' <summary>
    ''' In a Dim with several names, each name up to an As clause takes that type, so TOL_TYPE is
    ''' Integer while TOL_PERCENT and TOL_MIN are Double.
    ''' </summary>
    Public Structure ToleranceLimits
        Dim TOL_TYPE As Integer, TOL_PERCENT, TOL_MIN As Double
    End Structure
    ''' <summary>
    ''' kNL is declared without a size, so it is Nothing until code allocates it; InNonLinear is
    ''' typed Object and accepts any value.
    ''' </summary>
    Public Structure Spring
        Dim InNonLinear As Object, Name As String, kNL() As Double, Kfix As Double
    End Structure

    Public Sub Exdmvrbychkfil()
        Try
            ' This only switches VersionDemo on when the marker file is found; it is never reset
            ' to False here, and any error from the check is ignored. ParentDirectory is joined by
            ' plain concatenation, so it must end with a path separator.
            If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\Exdmvrbychkfil.txt") Then
                VersionDemo = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Structure UnitConversion
        ''' <summary>
        ''' Name is the only String. L through Fsub are Double, and the r-prefixed Integer fields
        ''' pair with each Double field except Dmm, PR and Fsub.
        ''' </summary>
        Dim Name As String, L, D, Dx, Dmm, g, F, E, A, fc, S, c, M, I, Sx, W, PR, Fsub As Double
        Dim rL, rD, rDx, rg, rF, rE, rA, rfc, rS, rc, rM, rI, rSx, rW As Integer

    End Structure

    Public Structure DEEP_Statistic
        Dim nI As Integer, Mmax, Mmin, Vmax, Dmax, Dmin, Dvmax As Double
        ''' <summary>
        ''' Rmax and Rmin are dynamic arrays that stay Nothing until sized.
        ''' </summary>
        Dim Rmax(), Rmin() As Double
        Dim FSembed, FSpass, FSrot, FSbasal, FSslope As Double
        Dim SpringHasFailed As Boolean
    End Structure

    Public Structure UserBeam
        Dim Ztop, Zbot, I, t As Double
        Dim UserMatIndex As Integer
        Dim E As Double
        Dim ERC1, ERC2 As Integer
    End Structure


    Public Sub DrawGeneralDemoModeNote(ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting,
                                       ByVal Xo As Double, ByVal Yo As Double, ByRef MyI As ProjectInformation)
        If GeneralDemoMode = True Then
            Dim MyC As Color = Color.LightSlateGray
            ' An alpha of 35 out of 255 makes the note a faint overlay over the drawing.
            Dim myBrush As Brush = New SolidBrush(Color.FromArgb(35, Color.LightSlateGray))
            Dim MyNot As String = "PROGRAM NOT LICENSED." & vbNewLine
            MyNot += "PERSONAL/EDUCATIONAL" & vbNewLine & "   USE ONLY" & vbNewLine
            ' Joins four copies of the three-line note into one block of text.
            MyNot = MyNot & MyNot & MyNot & MyNot
            Dim myFont As Font = New Font("Arial", 60)
            ' The centre of MyI's bounds is mapped from model to pixel coordinates, e.g. Left 0,
            ' Right 20, Xmin 0, ScaleX 10 and Xo 5 give myx = 5 + 10 * 10 = 105. Y is measured
            ' down from MyG.Ymax because pixel Y grows downward.
            Dim myx As Integer = Xo + (0.5 * (MyI.Right + MyI.Left) - MyG.Xmin) * MyG.ScaleX
            Dim myy As Integer = Yo + (MyG.Ymax - 0.5 * (MyI.Top + MyI.Bottom)) * MyG.ScaleY
            DrawRotatedText(g, MyNot, 0, myx, myy, myFont, myBrush)
        End If

    End Sub
    Public Sub wait(ByVal seconds As Single)
        ' CInt rounds the millisecond count, so 1.5 seconds sleeps 1500 ms; the calling thread,
        ' including a UI thread, is blocked for that time.
        System.Threading.Thread.Sleep(CInt(seconds * 1000))
    End Sub

    ' This Checks if a File is Open (Closed)
    Public Function IsFileOpen(ByVal fileName As String) As Boolean
        Return IsFileOpen(New IO.FileInfo(fileName))
    End Function

    Public Function IsFileOpen(ByVal file As IO.FileInfo) As Boolean
        Try
            ' Opening for read-write with no sharing succeeds only if no other handle holds the
            ' file, which gives False. Every exception ends in True, including a missing file or
            ' denied access, whether or not IsFileLocked matches.
            Dim stream As IO.FileStream = file.Open(IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            stream.Close()
            Return False
        Catch ex As Exception
            If TypeOf ex Is IO.IOException AndAlso IsFileLocked(ex) Then
                Return True
            End If
        End Try
        Return True
    End Function
    Public Function IsFileLocked(exception As Exception) As Boolean
        ' Keeps the low 16 bits of the HRESULT, where the Win32 error code sits, and compares them
        ' to two codes.
        Dim errorCode As Integer = Runtime.InteropServices.Marshal.GetHRForException(exception) And &HFFFF
        Return errorCode = &H20 OrElse errorCode = &H21
    End Function

    Public Function WaitFileToOpen(ByVal fileName As String, ByRef StepsBetweenChecks As Single, ByRef timeMax As Single) As Boolean
        Dim timeWait As Single
        ' This returns True as soon as IsFileOpen reports the file free. With a step of 0.5 and
        ' timeMax 2, it checks at 0, 0.5, 1 and 1.5 seconds of accumulated wait and then returns
        ' False. A timeMax of 0 or less checks nothing. A step of 0 or less never advances
        ' timeWait, so the loop then ends only when the file is free.
        Do While timeWait < timeMax
            If Not IsFileOpen(fileName) Then
                Return True
            End If

            wait(StepsBetweenChecks)
            timeWait = timeWait + StepsBetweenChecks
        Loop
        Return False 'Time finished Without Success
    End Function
    Public Function WaitIfFileExists(ByRef fileName As String, ByRef timStep As Single, ByRef timeMax As Single)
        Dim timeWait As Double
        Do
            ' Existence is tested before the time limit, so even timeMax 0 checks once; with step
            ' 1 and timeMax 3 it checks at 0, 1, 2 and 3. No return type is declared, so the
            ' Boolean comes back as Object.
            If My.Computer.FileSystem.FileExists(fileName) Then
                Return True
            End If
            If timeWait >= timeMax Then
                Return False 'Time finished Without Success
            End If

            wait(timStep)
            timeWait = timeWait + timStep
        Loop
    End Function


    ' The rows of the grid's selected cells, each once (several cells can share a row), highest
    ' first, so removing them in this order does not shift the rows still to be removed.
    Public Function SelectedRowsHighestFirst(ByVal DGR As DataGridView) As List(Of Integer)
        Dim rowIndices As New List(Of Integer)
        For Each cell As DataGridViewCell In DGR.SelectedCells
            If Not rowIndices.Contains(cell.RowIndex) Then rowIndices.Add(cell.RowIndex)
        Next
        ' For example, cells in rows 2, 5 and 2 give [2, 5], which stays [2, 5] after sorting and
        ' becomes [5, 2] when reversed. With no selected cells the list is empty.
        rowIndices.Sort()
        rowIndices.Reverse()
        Return rowIndices
    End Function

    Public Sub CopyDataGridToClipBoard1(ByRef DGR As DataGridView)
        Try
            Clipboard.Clear()
            DGR.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            ' SelectAll replaces the user's selection so the whole grid, with headers, is copied.
            ' Any failure is swallowed, leaving the clipboard cleared.
            DGR.SelectAll()
            Clipboard.SetDataObject(DGR.GetClipboardContent)
            'Serializes table into tabed text.
        Catch Ex As Exception
        End Try
    End Sub

    Public Sub LaunchDwarn(ByRef Dcount As String)
        ' The message is WarnDaysLeft followed directly by Dcount, with no separator added.
        Dim MyWarn As String = WarnDaysLeft & Dcount
        MsgBox(MyWarn, MsgBoxStyle.OkOnly, MyProgName & ": Warning")
    End Sub

    Public Function GetAtmosphericPressure(ByVal MyI As ProjectInformation) As Double
        ' For UnitSystem 3 and up, the system 2 value is scaled by the S factor of UnitConvert(1)
        ' over that of UnitConvert(UnitSystem - 1).
        Select Case MyI.UnitSystem
            Case 1 : Return 2.1
            Case 2 : Return 101
            ' The ratio is taken from MyI's unit system. A UnitSystem below 1
            ' matches no case and returns 0.
            Case Is > 2 : Return 101 * UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
        End Select
    End Function

    Public Sub ReturnAdjustedValueToPercentage(ByRef MyVAL As Double)
        ' Only values in (0, 1] trigger the prompt. On Yes, 0.25 becomes 25 and 1 becomes 100. No,
        ' 0, negatives and values above 1 leave the value unchanged.
        If MyVAL <= 1 And MyVAL > 0 Then
            If MsgBox("Values need to be in percentage. Would you like us to change this to " & Math.Round(MyVAL * 100, 3) & " %?", MsgBoxStyle.YesNo, MyProgName & ": Reasonable value") = MsgBoxResult.Yes Then
                MyVAL = Math.Round(MyVAL * 100, 3)
            End If
        End If
    End Sub
    Public Function GetTransparentColor(ByRef TransParentLevel As Double, ByRef C As Color) As Color
        ' CInt rounds the level, e.g. 127.6 gives alpha 128; Color.FromArgb throws if it falls
        ' outside 0 to 255. The red, green and blue values come from C unchanged.
        Return Color.FromArgb(CInt(TransParentLevel), CInt(C.R), CInt(C.G), CInt(C.B))
    End Function

    Public Sub AdjustForSoilSuProfiles(ByRef MySL As Soil, ByRef MySoilIndex As Integer, ByRef MyN As Integer,
                                       ByRef MyB As Boring, ByRef DS As DesignSection, ByRef Z As Double,
                                       ByRef L As List(Of SuProfile))
        ' Delegates to the tag-list overload with the section's Su profile tags.
        AdjustForSoilSuProfiles(MySL, MySoilIndex, MyN, MyB, DS.SuProfileTags, Z, L)
    End Sub

    Public Sub AdjustForSoilSuProfiles(ByRef MySL As Soil, ByRef MySoilIndex As Integer, ByRef MyN As Integer,
                                       ByRef MyB As Boring, ByRef SuTags As List(Of String), ByRef Z As Double,
                                       ByRef L As List(Of SuProfile))
        ' This acts only on soils of SoilType 1. The first profile that has a point at Z and
        ' applies to all soils (SoilIndex 0) or to MySoilIndex sets c and OCR, and later tags are
        ' skipped. If nothing matches, MySL is left unchanged.
        If SuTags.Count = 0 Then Exit Sub
        If MySL.SoilType <> 1 Then Exit Sub
        For Each S As String In SuTags
            Dim MySU As SuProfile = SuProfile.ReturnFromTag(S, L)
            If MySU Is Nothing = False Then
                If MySU.SoilIndex = 0 Or MySU.SoilIndex = MySoilIndex Then
                    Dim MyP As SuProfilePoint = MySU.ReturnValueAtElevation(Z)
                    If MyP Is Nothing = False Then
                        MySL.c = MyP.Su
                        MySL.OCR = MyP.OCR
                        Exit For
                    End If
                End If
            End If

        Next S
    End Sub
    Public Function ReturnSuProfiles(ByRef InitVal As Double, ByRef MySL As Soil, ByRef MySoilIndex As Integer,
                                      ByRef MyB As Boring, ByRef DS As DesignSection, ByRef Z As Double,
                                      ByRef L As List(Of SuProfile), ByRef MyOCR As Double) As Double
        ' When tags exist but none give a point at Z, the loop falls through and returns
        ' InitVal. MyOCR changes only when a point is found.
        If DS.SuProfileTags.Count = 0 Then Return InitVal
        If MySL.SoilType <> 1 Then Return InitVal

        ' The search order matches AdjustForSoilSuProfiles, but the soil is not changed: Su is the
        ' return value and OCR goes out through MyOCR.
        For Each S As String In DS.SuProfileTags
            Dim MySU As SuProfile = SuProfile.ReturnFromTag(S, L)
            If MySU Is Nothing = False Then
                If MySU.SoilIndex = 0 Or MySU.SoilIndex = MySoilIndex Then
                    Dim MyP As SuProfilePoint = MySU.ReturnValueAtElevation(Z)
                    If MyP Is Nothing = False Then
                        MyOCR = MyP.OCR
                        Return MyP.Su

                    End If
                End If
            End If
        Next S
        Return InitVal
    End Function
    Public Sub AdjustForSoilSpringSuProfiles(ByRef SP As SoilSpring, ByRef MySL As Soil, ByRef MySoilIndex As Integer,
                                             ByRef MyN As Integer, ByRef MyB As Boring, ByRef DS As DesignSection, ByRef Z As Double,
                                             ByRef L As List(Of SuProfile), ByRef LF_SU As Double)
        If DS.SuProfileTags.Count = 0 Then Exit Sub
        If MySL.SoilType <> 1 Then Exit Sub
        For Each S As String In DS.SuProfileTags
            Dim MySU As SuProfile = SuProfile.ReturnFromTag(S, L)
            If MySU Is Nothing = False Then
                If MySU.SoilIndex = 0 Or MySU.SoilIndex = MySoilIndex Then
                    Dim MyP As SuProfilePoint = MySU.ReturnValueAtElevation(Z)
                    If MyP Is Nothing = False Then
                        ' Su is scaled by the section's ConvC and divided by LF_SU, e.g. Su 50,
                        ' ConvC 1 and LF_SU 2 put 25 in SP.c(MyN). MyN must be a valid index of
                        ' SP.c. An LF_SU of 0 gives an infinite or NaN value, since Double
                        ' division does not throw. Only OCR is written to MySL.
                        SP.c(MyN) = MyP.Su * DS.ProjectInfo.ConvC / LF_SU
                        MySL.OCR = MyP.OCR
                        Exit For
                    End If

                End If
            End If
        Next S
    End Sub

    Public Function ReturnSuProfilePointAtEL(ByRef MySL As Soil, ByRef MySoilIndex As Integer, ByRef MyB As Boring, ByRef DS As DesignSection, ByRef Z As Double, ByRef L As List(Of SuProfile)) As SuProfilePoint
        ' Returns the point found by the same search, or Nothing when there are no tags, the soil
        ' is not type 1, or no profile covers Z.
        If DS.SuProfileTags.Count = 0 Then Return Nothing
        If MySL.SoilType <> 1 Then Return Nothing
        For Each S As String In DS.SuProfileTags
            Dim MySU As SuProfile = SuProfile.ReturnFromTag(S, L)
            If MySU Is Nothing = False Then
                If MySU.SoilIndex = 0 Or MySU.SoilIndex = MySoilIndex Then
                    Dim MyP As SuProfilePoint = MySU.ReturnValueAtElevation(Z)
                    If MyP Is Nothing = False Then
                        Return MyP
                    End If

                End If
            End If
        Next S
        Return Nothing
    End Function


    Public Function ExamineDXchecks() As Boolean
        ' Days counts whole days, and Abs accepts TimeDX on either side of now. False therefore
        ' needs a gap of at least two full days, so 1 day 23 hours still returns True.
        If Math.Abs(DateTime.Now.Subtract(TimeDX).Days) > 1 Then
            Return False 'only update every 1 day to save resources.
        End If
        Return True
    End Function

    Public Sub CheckAnalysisStabilityWarning502()
        ' RunsDX grows only in release builds, and only when ExamineDXchecks reports a stale
        ' TimeDX.
        If VersionRelease = True Then
            If ExamineDXchecks() = False Then
                RunsDX += 1
            End If
        End If
    End Sub

    Public Function GetApplicationVersionToDouble(ByRef v As String) As Double
        Dim MyArr() As String = v.Split(".")
        Dim MyLength As Integer = MyArr.GetUpperBound(0)
        Dim MyVa(MyLength) As Double
        Dim MyString As String = ""
        For i = 0 To MyLength
            ' A one-character part gets a leading zero before all parts are joined and parsed,
            ' e.g. "1.2.10" gives "010210" and then 10210. Longer parts are kept whole, and CDbl
            ' throws on a non-numeric part.
            If Microsoft.VisualBasic.Len(MyArr(i)) = 1 Then MyArr(i) = "0" & MyArr(i)
            MyString += MyArr(i)
        Next i
        Return CDbl(MyString)
    End Function
    Public Sub Update_TXTbox(ByRef TXTB As TextBox, ByRef TXT As String)
        If TXTB Is Nothing = False Then
            ' New text goes in front, so the latest message shows at the top; Refresh repaints at
            ' once, even during a long loop on the UI thread.
            TXTB.Text = TXT + TXTB.Text
            TXTB.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Points hold pressure in X and elevation in Y; Y(i) and P(i) read them by index and throw for
    ''' an index outside PT.
    ''' </summary>
    Public Class CustomPressureEnvelope
        Public Name As String = ""
        Public PT As New List(Of Dpoint)
        Private WallIndex As Integer

        Public Function Y(ByVal i As Integer) As Double
            Return PT(i).Y
        End Function

        Public Function P(ByVal i As Integer) As Double
            Return PT(i).X
        End Function

        Public Function ReturnPressureAtElevation(ByRef EL As Double) As Double
            Dim n As Integer = PT.Count - 1
            Dim Pval As Double = 0
            ' At least two points are needed, otherwise the result is 0. Points are expected top
            ' first, so an elevation above the first point's Y returns 0.
            If n > 0 Then
                If EL > Y(0) Then Return 0
                Dim Elev(PT.Count - 1) As Double
                Dim Press(PT.Count - 1) As Double
                Dim k As Integer = -1
                Dim i As Integer
                ' The arrays are filled in reverse point order, e.g. points (P 0, Y 10) and (P 5,
                ' Y 0) give Elev [0, 10] and Press [5, 0]. If Find_VALatX reports failure, the
                ' result is 0.
                For i = PT.Count - 1 To 0 Step -1
                    k += 1
                    Elev(k) = PT(i).Y
                    Press(k) = PT(i).X
                Next i
                If Find_VALatX(Elev, Press, EL, Pval, 0) Then
                    Return Pval
                End If
            End If
            Return 0
        End Function

        Public Function Clone() As CustomPressureEnvelope
            Dim NewItem As New CustomPressureEnvelope
            ' MemberwiseClone is shallow, so the PT list is copied to give the clone its own
            ' list.
            NewItem = DirectCast(MemberwiseClone(), CustomPressureEnvelope)
            If PT IsNot Nothing Then NewItem.PT = New List(Of Dpoint)(PT)
            Return NewItem
        End Function

        Public Shared Function ReturnIndexFromName(ByRef L As List(Of CustomPressureEnvelope), ByRef nameToMatch As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            ' The first index whose Name equals nameToMatch is returned, so later entries with a
            ' duplicate name are never found.
            For i As Integer = 0 To L.Count - 1
                If L(i).Name = nameToMatch Then Return i
            Next i
            Return -1
        End Function

        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "CustomPressureEnvelope")
            ' Writes an element named GENNAME with an ID attribute, holding Name and the point
            ' list as child elements, which are the names ReadFromXML looks for.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            WriteDpointListToXML(w, PT, "PT", "List")
            w.WriteEndElement()
        End Sub

        Public Sub ReadFromXML(ByRef x As XmlNodeList)
            ' PT is reset first, so input without a PT element yields an empty list. Name keeps
            ' its earlier value when absent, and unknown element names are ignored.
            PT = New List(Of Dpoint)
            For Each node As XmlNode In x
                Select Case node.LocalName
                    Case "Name" : Name = node.InnerText
                    Case "PT" : ReadDpointListFromXML(node, PT)
                End Select
            Next node
        End Sub

        Public Function ReturnDictionaryJson() As Dictionary(Of String, Object)
            Dim D As New Dictionary(Of String, Object)
            Dim Points As New List(Of Dictionary(Of String, Double))
            ' Each point becomes an elevation and pressure pair taken from Y and X, in list order.
            For Each pnt As Dpoint In PT
                Dim E As New Dictionary(Of String, Double)
                E("elevation") = pnt.Y
                E("pressure") = pnt.X
                Points.Add(E)
            Next pnt
            D("points") = Points
            D("name") = Name
            Return D
        End Function

        Public Sub Resize(ByRef n As Integer)
            PT = New List(Of Dpoint)
            ' Builds n + 1 default points at indices 0 to n, e.g. n = 3 gives four. A negative n
            ' leaves PT empty.
            For i As Integer = 0 To n
                PT.Add(New Dpoint)
            Next i
        End Sub

        Public Sub SetPoint(ByRef i As Integer, ByRef yVal As Double, ByRef Pval As Double)
            Try
                ' An index outside PT raises an error that is caught and ignored, so the call does
                ' nothing; Resize must have made room first.
                PT(i) = New Dpoint With {.Y = yVal, .X = Pval}
            Catch ex As Exception
            End Try
        End Sub

        Public Sub ModifyUnits(ByRef convy As Double, ByRef convP As Double)
            If PT Is Nothing Then Exit Sub
            For i As Integer = 0 To PT.Count - 1
                ' Each point is replaced by a scaled copy, X by convP and Y by convy, e.g. (X 2, Y
                ' 10) with convP 3 and convy 0.5 becomes (6, 5).
                PT(i) = New Dpoint With {.X = PT(i).X * convP, .Y = PT(i).Y * convy}
            Next i
        End Sub
    End Class
End Module
