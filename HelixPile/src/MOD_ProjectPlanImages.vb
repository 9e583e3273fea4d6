' Places plan bitmaps on a plotted graph by tying one image pixel to a world coordinate with a
' meters-per-pixel scale and a rotation. It also saves and restores lists of such images as XML.
' DrawImages walks a list and passes each visible entry to DrawImage, which builds a rotate, scale
' and translate matrix from the graph's scale and origin. Writing calls WriteToXML per entry,
' wrapped either in a standalone string root or in an element named by the caller. Reading
' rebuilds entries with ReadXML, which also loads the bitmap from disk, so PlanImageDirectory must
' be set before reading entries stored with relative paths.
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Xml
Imports HelixPile.MODgraphs

Module MOD_ProjectPlanImages

    ''' <summary>
    ''' Module-wide list of plan images for the rest of the program.
    ''' </summary>
    Public PlanImages As New List(Of ProjectPlanImage)

    Public Class ProjectPlanImage

        Public Name As String
        Public RefX As Double 'STER centrale instellingspunt [m]
        Public RefY As Double 'STER centrale instellingspunt [m]
        Public RefPX As Integer 'Referentie pixel centraalpunt--
        Public RefPY As Integer 'Referentie pixel centraalpunt--
        Public Scale As Double '0.05 per pixel = 20 pixel per meter
        ''' <summary>
        ''' Degrees; DrawImage turns the image by the negative of this value about the image center.
        ''' </summary>
        Public Rotation As Double
        Public ImgName As String
        ''' <summary>
        ''' When False, only the last segment of ImgName is used, looked up in PlanImageDirectory.
        ''' </summary>
        Public UseAbsoluteFilePath As Boolean = True
        Public IsVisible As Boolean = True 'Flag, vinkje voor weergave

        ''' <summary>
        ''' Filled by ReadXML; it stays Nothing when the file is not found, and then DrawImage draws
        ''' nothing for this entry.
        ''' </summary>
        Public Img As System.Drawing.Bitmap
        ''' <summary>
        ''' Shared by all instances and joined straight to the short file name with no separator
        ''' added, so it must end with a backslash.
        ''' </summary>
        Public Shared PlanImageDirectory As String

        Public Sub New()


        End Sub

        Public Sub New(ByRef MyName As String)

            Name = MyName
        End Sub

        ''' <summary>
        ''' Replaces the caller's variable with a new instance. The bitmap is cloned so source and
        ''' copy each hold their own image, and a source without a bitmap yields a hidden copy.
        ''' </summary>
        Public Sub CopyTo(ByRef P2 As ProjectPlanImage)

            P2 = New ProjectPlanImage
            P2.Name = Name
            P2.RefY = RefY
            P2.RefX = RefX
            P2.RefPX = RefPX
            P2.RefPY = RefPY
            P2.Scale = Scale
            P2.Rotation = Rotation
            P2.IsVisible = IsVisible
            P2.ImgName = ImgName
            If Img IsNot Nothing Then
                P2.Img = Img.Clone
            Else
                P2.IsVisible = False
            End If
            P2.UseAbsoluteFilePath = UseAbsoluteFilePath

        End Sub

        Public Sub DrawImage(ByRef gr As Graphics, ByRef MyG As GraphSetting,
                         ByRef AlphaLevel As Double, ByRef Xo As Integer,
                         ByRef Yo As Integer, ByRef img As Bitmap)


            Dim _Img As Bitmap = img

            If IsNothing(_Img) Then Exit Sub

            Dim Sclx1 As Double
            Dim ScaleXY As Double = Scale
            ' A zero scale would divide by zero just below, so nothing is drawn.
            If ScaleXY = 0 Then Exit Sub
            Sclx1 = 1 / ScaleXY
            Dim Scaly1 As Double = 1 / ScaleXY
            ' 1/(1/Scale) is Scale, so this is screen pixels per image pixel: Scale 0.05 m/px and
            ' MyG.ScaleX 10 px/m give 0.5.
            Dim SclxTot As Double = MyG.ScaleX / Sclx1
            Dim ScalyTot As Double = MyG.ScaleY / Scaly1

            Dim ImgMat As New Drawing2D.Matrix
            Dim CircCenX As Double = _Img.Width / 2
            Dim CircCenY As Double = _Img.Height / 2
            ' DX, DY are the world position of the image center. Y is subtracted because pixel
            ' rows grow downward while world Y grows upward.
            Dim DX As Double = (_Img.Width / 2 - RefPX) * Scale + RefX
            Dim DY As Double = RefY - (_Img.Height / 2 - RefPY) * Scale

            ' Screen left edge of the scaled image. With Width 400, RefPX 100, RefX 50, Scale
            ' 0.05, Xmin 0, Xo 0 and ScaleX 10: DX = 55 and xx = 550 - 100 = 450. Reference pixel
            ' 100 then lands at 450 + 50 = 500, which is 50 m times 10.
            Dim xx As Integer = Xo + (DX - MyG.Xmin) * MyG.ScaleX - SclxTot * _Img.Width / 2
            Dim yy As Integer = Yo + (MyG.Ymax - DY) * MyG.ScaleY - ScalyTot * _Img.Height / 2
            Dim ot As Matrix = gr.Transform
            ' Each step is appended, so the image is rotated about its own center in image pixels
            ' first, then scaled, then moved to xx, yy.
            ImgMat.RotateAt(-Rotation, New Point(CircCenX, CircCenY), MatrixOrder.Append)
            ImgMat.Scale(SclxTot, ScalyTot, Drawing2D.MatrixOrder.Append)
            ImgMat.Translate(xx, yy, Drawing2D.MatrixOrder.Append)
            gr.Transform = ImgMat
            gr.DrawImage(_Img, 0, 0, _Img.Width, _Img.Height)
            ' Puts back the caller's transform so later drawing on gr is not rotated or scaled.
            gr.Transform = ot
            ot.Dispose()
            ImgMat.Dispose()

        End Sub


        ''' <summary>
        ''' Each visible entry is drawn with its own bitmap. Entries whose bitmap never loaded are
        ''' skipped inside DrawImage.
        ''' </summary>
        Shared Sub DrawImages(ByRef PL As List(Of ProjectPlanImage),
                              ByRef gr As Graphics, ByRef MyG As GraphSetting,
                               ByRef AlphaLevel As Double, ByRef Xo As Integer, ByRef Yo As Integer)

            For Each IP As ProjectPlanImage In PL
                If IP.IsVisible Then
                    IP.DrawImage(gr, MyG, AlphaLevel, Xo, Yo, IP.Img)
                End If
            Next

        End Sub

        Public Shared Function writeToXMLString(ByRef P1 As List(Of ProjectPlanImage)) As String
            Dim sb As New StringBuilder
            Try
                Dim settings As XmlWriterSettings = New XmlWriterSettings()
                settings.Indent = True
                settings.IndentChars = ControlChars.Tab
                settings.Encoding = New System.Text.UTF8Encoding
                Dim w1 As XmlWriter = XmlWriter.Create(sb, settings)
                w1.WriteStartElement("PlanImagesData")
                'legacy
                w1.WriteAttributeString("ID", "PLANS")
                For Each WP As ProjectPlanImage In P1
                    WP.WriteToXML(w1)
                Next
                w1.WriteEndElement()
                w1.Flush()
                w1.Close()
            Catch ex As Exception
                ' Any writer error yields an empty string rather than partial XML.
                Return ""
            End Try
            Return sb.ToString
        End Function

        Public Shared Function readTrainsXMLString(ByRef xml As String, ByRef P As List(Of ProjectPlanImage)) As Boolean
            For Each OldP As ProjectPlanImage In P
                ' Bitmaps of the old entries are released before the list is emptied, because the
                ' reloaded entries load fresh ones.
                If OldP.Img IsNot Nothing Then OldP.Img.Dispose()
            Next
            P.Clear()
            Try
                Dim reader As XmlReader = XmlReader.Create(New System.IO.StringReader(xml))
                Dim wn As New XmlDocument
                wn.Load(reader)
                Dim thisSection As XmlNodeList = wn.SelectNodes("/PlanImagesData")
                ' Only the root PlanImagesData is read, and only its PlanImageData children become
                ' entries; other nodes are ignored.
                For Each x1 As XmlNode In thisSection
                    Select Case x1.LocalName
                        Case "PlanImagesData"
                            For Each xImg As XmlNode In x1.ChildNodes
                                Select Case xImg.LocalName
                                    Case "PlanImageData"
                                        Dim PID As New ProjectPlanImage
                                        PID.ReadXML(xImg)
                                        P.Add(PID)
                                End Select
                            Next
                    End Select
                Next
                reader.Close()
            Catch ex As Exception
                ' On failure the list keeps whatever entries were read before the error.
                Return False
            End Try

            Return True
        End Function

        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter,
                                   ByRef GENNAME As String,
                                   ByRef P As List(Of ProjectPlanImage))
            ' Writes all entries under one element whose name the caller picks; ReadXMLlist
            ' expects the child nodes of that element.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "PLAN")
            Dim IDX As Integer = -1
            For Each T As ProjectPlanImage In P
                IDX = IDX + 1
                T.WriteToXML(wn, IDX)
            Next
            wn.WriteEndElement()

        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList,
                                       ByRef P As List(Of ProjectPlanImage))

            ' Replaces the list's contents; nodes not named PlanImageData are skipped.
            P.Clear()
            For Each x1 As Xml.XmlNode In wn
                Select Case x1.LocalName
                    Case "PlanImageData"
                        Dim PID As New ProjectPlanImage
                        PID.ReadXML(x1)
                        P.Add(PID)
                End Select
            Next

        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter,
                              Optional ByRef ID As String = "PLANIMAGE")
            w.WriteStartElement("PlanImageData")
            w.WriteAttributeString("ID", "PLANIMAGE")

            ' Numbers and flags are turned into text by VB conversion, and ReadXML parses them
            ' back with CDbl, CInt and CBool. Files therefore round-trip when they are read under
            ' the same regional settings.
            w.WriteElementString("IsVisible", IsVisible)
            w.WriteElementString("Name", Name)
            w.WriteElementString("RefX", RefX)
            w.WriteElementString("RefY", RefY)
            w.WriteElementString("RefPX", RefPX)
            w.WriteElementString("RefPY", RefPY)
            w.WriteElementString("Scale", Scale)
            w.WriteElementString("Rotation", Rotation)
            w.WriteElementString("IsVisible", IsVisible)
            w.WriteElementString("ImgName", ImgName)
            w.WriteElementString("UseAbsoluteFilePath", UseAbsoluteFilePath)

            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Does nothing when no bitmap is loaded.
        ''' </summary>
        Public Sub WriteImage(ByRef TargetFileName As String)
            If Img IsNot Nothing Then
                Img.Save(TargetFileName)
            End If
        End Sub

        ''' <summary>
        ''' Children that are absent keep the field's current value, such as the True defaults of
        ''' IsVisible and UseAbsoluteFilePath. A value that fails to convert throws to the caller.
        ''' </summary>
        Public Sub ReadXML(ByRef x2 As Xml.XmlNode)
            For Each x1 As Xml.XmlNode In x2.ChildNodes
                Select Case x1.LocalName
                    Case "Name"
                        Name = x1.InnerText
                    Case "Rotation"
                        Rotation = CDbl(x1.InnerText)
                    Case "IsVisible"
                        IsVisible = CBool(x1.InnerText)
                    Case "RefX"
                        RefX = CDbl(x1.InnerText)
                    Case "RefY"
                        RefY = CDbl(x1.InnerText)
                    Case "RefPX"
                        RefPX = CInt(x1.InnerText)
                    Case "RefPY"
                        RefPY = CInt(x1.InnerText)
                    Case "Scale"
                        Scale = CDbl(x1.InnerText)
                    Case "ImgName"
                        ImgName = x1.InnerText
                    Case "UseAbsoluteFilePath"
                        UseAbsoluteFilePath = CBool(x1.InnerText)

                End Select
            Next
            Dim FullPath As String
            FullPath = ImgName
            ' For a relative entry, ImgName "C:\plans\site.png" with directory "D:\proj\" becomes
            ' "D:\proj\site.png".
            If Not UseAbsoluteFilePath Then
                Dim ShortName As String = GetShortFileName()
                FullPath = PlanImageDirectory & ShortName
            End If

            ' A missing file is not an error; Img simply stays empty.
            If My.Computer.FileSystem.FileExists(FullPath) Then _
                Img = Bitmap.FromFile(FullPath)
        End Sub

        ''' <summary>
        ''' Returns the text after the last backslash, for example "site.png" from
        ''' "C:\plans\site.png". A name with no backslash comes back whole.
        ''' </summary>
        Public Function GetShortFileName() As String
            Dim FullFileName As String = ImgName
            Dim Sx() As String = ImgName.Split("\")
            If Sx Is Nothing Then
                GetShortFileName = FullFileName
            Else
                GetShortFileName = Sx(Sx.GetUpperBound(0))
            End If
        End Function


    End Class


End Module
