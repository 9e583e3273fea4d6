' Loads a bitmap font atlas (a text table of per-glyph positions and sizes plus a PNG texture) and
' draws strings as textured quads in 3D space. A font3D maps each printable ASCII character to an
' index through Dict, and the table's lines must follow textbase order so each index meets its
' metrics. GenText3D turns its word into those indices when constructed. drawGraphics3D then
' places one quad per character along Nh, with height along Nv. A font must be loaded before
' drawing, or its metrics stay zero.
Imports OpenTK.Graphics.OpenGL

Public Class font3D
    Public id As Integer
    Private listofchars As New List(Of Integer)
    Public textbase As String
    Public xi() As Double
    Public yi() As Double
    Public Cwidth() As Double
    Public Cheight() As Double
    Public cheightMax As Double
    Public Dict As New Dictionary(Of String, Integer)

    Public Sub New(ByVal id)
        Me.id = id
        ' The 95 characters from space to tilde, in ASCII order; a character's position here is
        ' its index into xi, yi, Cwidth and Cheight.
        textbase = " !" & """" & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ReDim xi(textbase.Length - 1)
        ReDim yi(textbase.Length - 1)
        ReDim Cwidth(textbase.Length - 1)
        ReDim Cheight(textbase.Length - 1)
        Dim i As Integer = 0
        For Each c As Char In textbase
            ' Each Char key is stored as a String.
            Dict.Add(c, i)
            i += 1
        Next
    End Sub

    Public Sub load14Font()
        Dim foldertoSpread As String = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory
        Dim folderto3d As String
        If VersionRelease Then
            folderto3d = ParentDirectory & "3dgraphics\"
        Else
            folderto3d = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory & "3dgraphics\"
        End If

        ' Reset so that reloading a font does not keep the previous maximum height.
        cheightMax = 0.0
        Dim FontfileNAme As String = folderto3d & "arial14.txt"
        Dim SR As New IO.StreamReader(FontfileNAme)

        Dim i As Integer = 0
        Dim Line As String()
        While Not SR.EndOfStream
            ' Each line gives x, y, width and height separated by spaces; more than 95 lines would
            ' run past the array bounds.
            Line = SR.ReadLine.Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            ' Pixel positions become texture coordinates by dividing by 256, so x = 128 gives 0.5.
            xi(i) = Line(0) / 256
            yi(i) = Line(1) / 256
            Cwidth(i) = Line(2)
            Cheight(i) = Line(3)
            cheightMax = Math.Max(cheightMax, Cheight(i))
            i += 1
        End While
        SR.Dispose()
        GLcommands.loadtexture(id, folderto3d & "arial14.png")
    End Sub

    ''' <summary>
    ''' Same as load14Font, but reads the arial20 table and texture.
    ''' </summary>
    Public Sub load20Font()
        Dim foldertoSpread As String = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory
        Dim folderto3d As String
        If VersionRelease Then
            folderto3d = ParentDirectory & "3dgraphics\"
        Else
            folderto3d = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory & "3dgraphics\"
        End If

        cheightMax = 0.0
        Dim FontfileNAme As String = folderto3d & "arial20.txt"
        Dim SR As New IO.StreamReader(FontfileNAme)

        Dim i As Integer = 0
        Dim Line As String()
        While Not SR.EndOfStream
            Line = SR.ReadLine.Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            xi(i) = Line(0) / 256
            yi(i) = Line(1) / 256
            Cwidth(i) = Line(2)
            Cheight(i) = Line(3)
            cheightMax = Math.Max(cheightMax, Cheight(i))
            i += 1
        End While
        SR.Dispose()
        GLcommands.loadtexture(id, folderto3d & "arial20.png")
    End Sub

End Class

Public Class GenText3D

    Public word As String
    Public x3d, y3d, z3d As Double
    Public xo, yo, zo As Double

    Public lettersize As Double
    Public color As System.Drawing.Color
    Dim Nh(), Nv() As Double
    Private listofchars As New List(Of Integer)
    Dim font As font3D
    ''' <summary>
    ''' The nh and nv arrays are kept as references, so later changes by the caller move the text. A
    ''' character missing from font.Dict, such as a newline, throws.
    ''' </summary>
    Public Sub New(ByRef font As font3D,
                   ByVal x3d As Double, ByVal y3d As Double, ByVal z3d As Double,
                   ByRef nh As Double(), ByRef nv As Double(),
                   ByVal word As String, ByRef lettersize As Double, ByRef color As System.Drawing.Color)
        Me.font = font
        Me.word = word
        Me.lettersize = lettersize
        Me.color = color
        listofchars.Clear()
        For Each c As Char In word
            listofchars.Add(font.Dict(c))
        Next
        Me.x3d = x3d
        Me.y3d = y3d
        Me.z3d = z3d

        Me.Nh = nh
        Me.Nv = nv

    End Sub

    Public Sub drawGraphics3D()
        ' The pen restarts at the anchor on every draw, so repeated calls place the text
        ' identically.
        xo = x3d
        yo = y3d
        zo = z3d

        GL.Enable(EnableCap.Texture2D)


        GL.BindTexture(TextureTarget.Texture2D, font.id)

        GL.Begin(BeginMode.Quads)
        ' The / operator gives floating division, so a byte of 255 maps to 1.0; alpha is always
        ' opaque.
        GL.Color4(color.R / 255, color.G / 255, color.B / 255, 1.0)

        Dim ic As Integer
        Dim cw, ch As Double
        For i = 0 To listofchars.Count - 1
            ic = listofchars(i)
            cw = font.Cwidth(ic) * lettersize
            ch = font.Cheight(ic) * lettersize
            Dim z As Integer = 0
            ' Index 13 is '-', which is shifted along world z by half the height of '0' (index 16)
            ' minus 2, not scaled by lettersize. A height of 14 gives z = 5; the result is rounded
            ' to Integer.
            If ic = 13 Then
                z = (font.Cheight(16) / 2 - 2)
            End If


            ' The quad's corners go origin, +width, +width+height, +height. The bottom vertices
            ' take yi plus the glyph height, because yi marks the glyph's top edge in the atlas.
            GL.TexCoord2(font.xi(ic), font.yi(ic) + font.Cheight(ic) / 256)
            GL.Vertex3(xo, yo, zo + z)
            GL.TexCoord2(font.xi(ic) + font.Cwidth(ic) / 256, font.yi(ic) + font.Cheight(ic) / 256)
            GL.Vertex3(xo + cw * Nh(0), yo + cw * Nh(1), zo + cw * Nh(2) + z)
            GL.TexCoord2(font.xi(ic) + font.Cwidth(ic) / 256, font.yi(ic))
            GL.Vertex3(xo + ch * Nv(0) + cw * Nh(0), yo + ch * Nv(1) + cw * Nh(1), zo + cw * Nh(2) + ch * Nv(2) + z)
            GL.TexCoord2(font.xi(ic), font.yi(ic))
            GL.Vertex3(xo + ch * Nv(0), yo + ch * Nv(1), zo + ch * Nv(2) + z)


            ' The pen advances by the scaled glyph width along Nh only, with no extra spacing.
            xo += cw * Nh(0)
            yo += cw * Nh(1)
            zo += cw * Nh(2)
        Next
        GL.End()
        GL.Disable(EnableCap.Texture2D)

    End Sub
End Class
