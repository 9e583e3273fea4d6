' Loads hatch pattern definitions from .pat text files into a store keyed by name, and renders a
' pattern as a 30 by 30 pixel tile for a TextureBrush. ImportFromDir feeds each .pat file in a
' folder through ImportPatternFile. ImportPatternFile parses the text into sDxfHatchPattern
' objects, each holding one sDxfHatchPatternLine per line family, and the store keeps the first
' pattern seen for each name. GetTextureBrushFromPattern looks a pattern up by name and hands it
' to GenerateTextureFromPattern, which draws the dash sequences of each line family onto the tile.
Imports System.IO
Imports HelixPile.calnotoCad.sDxfHatchPattern

Namespace calnotoCad
Public Class HatchPatternStorage
    ''' <summary>
    ''' Keyed by pattern name with the default case-sensitive comparer, so "Brick" and "BRICK" are
    ''' stored separately.
    ''' </summary>
    Dim patternStorage As New Dictionary(Of String, sDxfHatchPattern)

    Public Function ImportFromDir(fname As String, reset As Boolean) As String
        ' With reset False, new patterns merge into what earlier calls loaded.
        If reset Then Me.patternStorage.Clear()
        Dim filelist() As String = {}
        ' A missing folder leaves the file list empty and gives the report "Found 0 patterns in 0
        ' files, 0 duplicates skipped".
        If Directory.Exists(fname) Then
            filelist = Directory.GetFiles(fname)
        End If
        Dim patternfiles As Integer
        Dim patterns As Integer
        Dim duplicates As Integer
        For Each dirfile In filelist
            ' The extension check ignores case, so ".PAT" files are read too.
            If Path.GetExtension(dirfile).ToLower = ".pat" Then
                patternfiles += 1
                Dim newPatterns = Me.ImportPatternFile(dirfile)
                For Each pattern In newPatterns
                    ' A duplicate is a name already stored, from an earlier call or an earlier
                    ' file in this one; the later copy is discarded.
                    If Me.patternStorage.ContainsKey(pattern.Name) Then
                        duplicates += 1
                    Else
                        patterns += 1
                        Me.patternStorage.Add(pattern.Name, pattern)
                    End If

                Next
            End If
        Next
        Return String.Format("Found {0} patterns in {1} files, {2} duplicates skipped" + vbNewLine, patterns, patternfiles, duplicates)
    End Function
    ''' <summary>
    ''' Opens fname as a single file and parses it exactly as ImportPatternFile does; the store is
    ''' not changed.
    ''' </summary>
    Public Function GetPatternsFromDir(fname As String) As List(Of sDxfHatchPattern)
        Dim regionMapStream As StreamReader
        Dim linevals() As String
        Dim retVal As New List(Of sDxfHatchPattern)
        Dim newpattern As sDxfHatchPattern
        regionMapStream = New StreamReader(fname)
        While Not regionMapStream.EndOfStream
            linevals = regionMapStream.ReadLine.Split(",")
            Try
                If linevals.Length > 0 Then
                    Select Case linevals(0).Substring(0, 1)
                        Case "*"
                            'new pattern
                            If Not newpattern Is Nothing Then
                                retVal.Add(newpattern)
                            End If
                            newpattern = New sDxfHatchPattern
                            newpattern.Name = linevals(0).TrimStart("*")
                            newpattern.Description = linevals(1)

                        Case ";"
                        Case " "
                            Beep()
                        Case Else
                            If linevals.Length > 4 Then
                                Dim newLine As New sDxfHatchPattern.sDxfHatchPatternLine
                                newLine.Angle = Val(linevals(0))
                                newLine.Xorigin = Val(linevals(1))
                                newLine.Yorigin = Val(linevals(2))
                                newLine.DeltaAlong = Val(linevals(3))
                                newLine.DeltaParallel = Val(linevals(4))
                                For index = 5 To linevals.Length - 1
                                    newLine.Values.Add(Val(linevals(index)))
                                Next
                                If newLine.Values.Count = 0 Then
                                    newLine.Values.Add(1)
                                    newLine.Values.Add(0)
                                End If
                                newpattern.LinesList.Add(newLine)
                            End If
                    End Select
                End If
            Catch ex As Exception

            End Try
        End While
        If Not newpattern Is Nothing Then
            retVal.Add(newpattern)
        End If
        regionMapStream.Close()
        Return retVal
    End Function
    ''' <summary>
    ''' Returns the patterns of one file in file order and leaves the store untouched, since
    ''' ImportFromDir does the adding. A missing file throws from the StreamReader constructor,
    ''' which is outside the Try.
    ''' </summary>
    Public Function ImportPatternFile(fname As String) As List(Of sDxfHatchPattern)
        Dim regionMapStream As StreamReader
        Dim linevals() As String
        Dim retVal As New List(Of sDxfHatchPattern)
        Dim newpattern As sDxfHatchPattern
        regionMapStream = New StreamReader(fname)
        While Not regionMapStream.EndOfStream
            ' Splits each line on commas; Val later ignores the blanks around fields.
            linevals = regionMapStream.ReadLine.Split(",")
            ' A failure on a line is swallowed and only that line is lost. An empty line fails in
            ' Substring, and a definition line before the first "*" header fails on the Nothing
            ' newpattern.
            Try
                If linevals.Length > 0 Then
                    ' The first character of the first field decides the line kind. A leading
                    ' space beeps and ";" marks a comment, and both kinds of line are otherwise
                    ' ignored.
                    Select Case linevals(0).Substring(0, 1)
                        Case "*"
                            'new pattern
                            If Not newpattern Is Nothing Then
                                retVal.Add(newpattern)
                            End If
                            newpattern = New sDxfHatchPattern
                            newpattern.Name = linevals(0).TrimStart("*")
                            ' A header without a comma throws here after the pattern has been
                            ' named, so the pattern is still kept, with no description.
                            newpattern.Description = linevals(1)

                        Case ";"
                        Case " "
                            Beep()
                        Case Else
                            ' Fields 0 to 4 are the angle in degrees, origin x and y, the shift
                            ' along the line and the shift across it; lines with fewer than five
                            ' fields are skipped. For example "0, 0,0, 0,.25, .125,-.125" gives
                            ' Angle 0, DeltaParallel 0.25 and Values {0.125, -0.125}.
                            If linevals.Length > 4 Then
                                Dim newLine As New sDxfHatchPattern.sDxfHatchPatternLine
                                newLine.Angle = Val(linevals(0))
                                newLine.Xorigin = Val(linevals(1))
                                newLine.Yorigin = Val(linevals(2))
                                newLine.DeltaAlong = Val(linevals(3))
                                newLine.DeltaParallel = Val(linevals(4))
                                For index = 5 To linevals.Length - 1
                                    newLine.Values.Add(Val(linevals(index)))
                                Next
                                ' With no dash values, {1, 0} is stored, so the renderer draws a
                                ' continuous line made of unit dashes with no gaps.
                                If newLine.Values.Count = 0 Then
                                    newLine.Values.Add(1)
                                    newLine.Values.Add(0)
                                End If
                                newpattern.LinesList.Add(newLine)
                            End If
                    End Select
                End If
            Catch ex As Exception

            End Try
        End While
        ' Adds the last pattern, which no following header would close.
        If Not newpattern Is Nothing Then
            retVal.Add(newpattern)
        End If
        regionMapStream.Close()
        Return retVal
    End Function
    ''' <summary>
    ''' Returns Nothing for an unknown name; the lookup is case-sensitive.
    ''' </summary>
    Public Function GetPattern(ByRef name As String) As sDxfHatchPattern
        If Me.patternStorage.ContainsKey(name) Then
            Return Me.patternStorage(name)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Names come in the dictionary's enumeration order; no sorting is applied.
    ''' </summary>
    Public Function GetHatchPatternNames() As List(Of String)
        Dim result = New List(Of String)
        For Each kv In Me.patternStorage
            result.Add(kv.Key)
        Next
        Return result

    End Function

    ''' <summary>
    ''' scale is a string that is converted implicitly to the Single that GenerateTextureFromPattern
    ''' takes, so non-numeric text throws. An unknown pattern name gives a solid 30 by 30 tile in
    ''' foreColor rather than Nothing.
    ''' </summary>
    Public Function GetTextureBrushFromPattern(ByRef patternName As String, ByRef foreColor As Color, _
                                               ByRef backColor As Color, scale As String) As TextureBrush
        Dim pattern = Me.GetPattern(patternName)
        If pattern Is Nothing Then
            Dim patternBit As New Bitmap(30, 30)
            Using GR = Graphics.FromImage(patternBit)
                GR.Clear(foreColor)
            End Using
            Return New TextureBrush(patternBit)
        Else
            ' The pen width of 0.01 is in pattern units and is enlarged by the surface's 30 times
            ' transform along with the geometry. The bitmap is disposed when the Using ends, after
            ' the brush has been created from it.
            Using myPen As New Pen(foreColor, 0.01), patternBmp = GenerateTextureFromPattern(pattern, myPen, backColor, scale)
                Return New TextureBrush(patternBmp)
            End Using
        End If

    End Function

    ''' <summary>
    ''' Returns a new bitmap that the caller must dispose. One pattern unit becomes 30 times scale
    ''' pixels, because coordinates are multiplied by scale and the surface transform scales by 30;
    ''' with scale 0.5, a shift of 0.25 becomes 3.75 pixels. Anything outside the 30 by 30 tile is
    ''' clipped.
    ''' </summary>
    Public Function GenerateTextureFromPattern(ByRef pattern As sDxfHatchPattern,
                                               ByRef drPen As Pen,
                                               ByRef backColor As Color, scale As Single) As Bitmap
        Dim width = 30
        Dim height = 30
        Dim bmp As New Bitmap(width, height)
        Dim GR = Graphics.FromImage(bmp)
        GR.Clear(backColor)
        Dim GRmat As New System.Drawing.Drawing2D.Matrix
        Dim ratio As Single = 30
        GRmat.Scale(ratio, ratio, Drawing2D.MatrixOrder.Append)
        GR.Transform = GRmat
        Dim potStartAngle As Single = 0
        For Each PatternLine In pattern.LinesList
            ' (cosb, sinb) points along the line family and (cosp, sinp), 90 degrees later, points
            ' across it. potStartAngle is zero, so angles are used as stored.
            Dim angle As Single = Math.PI * (PatternLine.Angle - potStartAngle) / 180
            Dim cosb As Single = Math.Cos(angle)
            Dim sinb As Single = Math.Sin(angle)
            Dim angle2 As Single = Math.PI * (PatternLine.Angle + 90 - potStartAngle) / 180
            Dim cosp As Single = Math.Cos(angle2)
            Dim sinp As Single = Math.Sin(angle2)
            Dim currpen = drPen
            ' Draws 61 parallel copies of the family. Copy n starts n shifts along plus n shifts
            ' across from the origin, so for angle 0 and DeltaParallel 0.25 the copies lie at y =
            ' -7.5 to 7.5 units.
            For lIndex = -30 To 30
                Dim Xstart1 = lIndex * PatternLine.DeltaAlong * cosb
                Dim ystart1 = lIndex * PatternLine.DeltaAlong * sinb
                Dim Xstart2 = lIndex * PatternLine.DeltaParallel * cosp
                Dim ystart2 = lIndex * PatternLine.DeltaParallel * sinp

                Dim dotCount = 0
                Dim deltaPos As Single = 0
                ' Walks the dash list 31 times forward from the copy's start. A positive value
                ' draws a dash of that length and advances; a zero or negative value advances by
                ' its magnitude without drawing. Values {0.125, -0.125} give dashes from 0 to
                ' 0.125, from 0.25 to 0.375, and so on up to 7.75 units.
                For index = 0 To 30
                    For pIndex = 0 To PatternLine.Values.Count - 1
                        Dim lineVal = PatternLine.Values(pIndex)
                        If lineVal > 0 Then
                            'draw Dot or line with lenth line.values(index)
                            GR.DrawLine(currpen, (Xstart1 + Xstart2 + PatternLine.Xorigin + deltaPos * cosb) * scale,
                                        (ystart1 + ystart2 + PatternLine.Yorigin + deltaPos * sinb) * scale,
                                        (Xstart1 + Xstart2 + PatternLine.Xorigin + (deltaPos + lineVal) * cosb) * scale,
                                        (ystart1 + ystart2 + PatternLine.Yorigin + (deltaPos + lineVal) * sinb) * scale
                                        )
                            deltaPos += lineVal
                        Else
                            deltaPos -= lineVal

                        End If
                    Next
                Next
                ' Mirrors the forward pass in the negative direction, walking the list in reverse
                ' so the sequence continues behind the start. With {0.125, -0.125}, the gap comes
                ' first, then a dash from -0.125 to -0.25.
                Dim deltaPos2 As Single = 0
                For index = 0 To 30
                    For pIndex = PatternLine.Values.Count - 1 To 0 Step -1
                        Dim lineVal = PatternLine.Values(pIndex)
                        If lineVal > 0 Then
                            'draw Dot or line with lenth line.values(index)
                            GR.DrawLine(currpen,
                                        (Xstart1 + Xstart2 + PatternLine.Xorigin + deltaPos2 * cosb) * scale,
                                        (ystart1 + ystart2 + PatternLine.Yorigin + deltaPos2 * sinb) * scale,
                                        (Xstart1 + Xstart2 + PatternLine.Xorigin + (deltaPos2 - lineVal) * cosb) * scale,
                                        (ystart1 + ystart2 + PatternLine.Yorigin + (deltaPos2 - lineVal) * sinb) * scale)
                            deltaPos2 -= lineVal
                        Else
                            deltaPos2 += lineVal

                        End If
                    Next
                    dotCount += 1
                Next
            Next
        Next
        GR.Dispose()
        Return bmp
    End Function
End Class

''' <summary>
''' One named pattern: a description and the line families that are drawn together.
''' </summary>
Public Class sDxfHatchPattern

    Public Name As String
    Public Description As String

    ''' <summary>
    ''' One line family: its angle, an origin, the offsets between successive parallel copies, and
    ''' the dash list, in which positive entries are dashes and the other entries are gaps.
    ''' </summary>
    Public Class sDxfHatchPatternLine
        Public Angle As Single
        Public Xorigin As Single
        Public Yorigin As Single
        Public DeltaAlong As Single
        Public DeltaParallel As Single
        Public Values As New List(Of Single)

    End Class
    Public LinesList As New List(Of sDxfHatchPatternLine)

End Class
End Namespace
