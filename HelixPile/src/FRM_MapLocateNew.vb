' A modal Windows Forms dialog that lets the user choose the geographic reference point for the
' project map, preview it, and write the choice back to Project3D.MapRef. The preview comes either
' as a static image from APIGoogle or as a snapshot of the interactive GMap.NET control GMP. Each
' constructor loads the map reference into the controls through Updatefrm or InitGMAP, then blocks
' on ShowDialog. Once BTN_SetMap sets GetVals and hides the form, the constructor copies the
' controls back with GetFRM, stores the preview image on disk and on the reference, and may also
' write the start XML file. The preview BTN_Regen is repainted rotated, scaled and offset from its
' text boxes, and mouse positions over it are turned into latitude and longitude by
' MapReference.GetLatLongFromPixel.
Imports System.Xml
Imports GMap.NET.MapProviders
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports GMap.NET.GMaps

Public Class FRM_MapLocateNew
    Dim gr As Graphics
    Dim mat As New Drawing2D.Matrix
    Dim im As Image
    ''' <summary>
    ''' Replaced on every repaint of BTN_Regen by a copy of the transformed map, and saved by
    ''' Button_Generate_MapImage; the small initial bitmap gives that save something to write before
    ''' the first paint.
    ''' </summary>
    Dim Img As New Bitmap(101, 11)
    ''' <summary>
    ''' Holds the text of the checked map-style radio button; it is passed to GetMapImageURL and
    ''' stored as MapReference.MapType.
    ''' </summary>
    Dim mapType As String
    ''' <summary>
    ''' Set only by BTN_SetMap, or by BTN_PassFreeToCoord when GetOnPass is set; the constructors
    ''' read it after ShowDialog returns, and if it is False every edit in the dialog is dropped.
    ''' </summary>
    Public GetVals As Boolean
    ''' <summary>
    ''' Key read from file when the dialog opens; afterwards the key file is rewritten only if the
    ''' text box differs from this value and the paid API box is checked.
    ''' </summary>
    Public InitGmapsKey As String
    Dim currentContext As BufferedGraphicsContext
    ''' <summary>
    ''' Stays False in the shown code, so Button_Progress builds the preview from the GMap control
    ''' and BTN_PassFreeToCoord takes its GMap branch.
    ''' </summary>
    Dim UseGoogleMaps As Boolean = False
    Dim isDraw As Boolean
    ''' <summary>
    ''' These four values are the end points of the red line that GMapCtrl_Paint draws while isDraw
    ''' is on.
    ''' </summary>
    Dim _lat1 As Double = 42.1602677
    Dim _lng1 As Double = -79.957079
    Dim _lat2 As Double = 44.1602677
    Dim _lng2 As Double = -77.957079
    'add maps links 
    Dim GetOnPass As Boolean
    ''' <summary>
    ''' Concatenated "&amp;markers=" fragments, one per excavation point, appended to the static map
    ''' request and copied onto the map reference.
    ''' </summary>
    Public ExcavationPins As String = ""
    ''' <summary>
    ''' Points shown as red markers by InitGMAP; the list is empty unless the third constructor
    ''' supplies it.
    ''' </summary>
    Public ExcavationMarkers As New List(Of SoilParametersGeneration.MapExcavationPoints)
    ''' <summary>
    ''' Use Localization for this form
    ''' </summary>
    ''' <param name="xDoc"></param>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)
        InitializeComponent()
        ' Traduce System
        Call MOD_Localization.InitFormLocale(Me)
        '' traduce Map reference form
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub
    ''' <summary>
    ''' Simple call 
    ''' </summary>
    ''' <param name="OptWriteDefaultStart"></param>
    ''' <remarks></remarks>
    Public Sub New(OptWriteDefaultStart As Boolean)
        InitializeComponent()
        ' Localization runs before the radio button is read, so mapType captures the translated
        ' caption of the Hybrid button.
        Call MOD_Localization.InitFormLocale(Me)
        Radio_Hybrid.Checked = True
        mapType = Radio_Hybrid.Text
        ' update map providers
        updateGMpproviders(CBX_Providers)
        '' get map localion if exists
        ''MapReference
        Dim M As New MapReference
        ' M is reassigned at once from Project3D.MapRef, so the values shown and later written
        ' come from the project's map reference.
        M = Project3D.MapRef
        ' Update Map file issue
        CBX_MAP_TYPE.SelectedIndex = Math.Max(M.MapSourceType, 0)
        ' If this changes the index, CBX_Providers_SelectedIndexChanged reapplies the provider to
        ' GMP.
        CBX_Providers.SelectedItem = M.MapProvider
        ' An empty result leaves the key box as designed; InitGmapsKey still keeps the returned
        ' value for the comparison after the dialog closes.
        Dim res As String = MapReference.GetGoogleAPIfromFile
        If res <> "" Then TXT_GoogleKEY.Text = res
        InitGmapsKey = res

        ' initialize ESPG CBX
        UpdateEPSGcodesBox(CBX_ESPG)
        ' is set
        If Not M.RefLatitude = 0 And Not M.RefLongitude = 0 Then
            Call Updatefrm(M)
        Else
            Call InitGMAP(Me.ExcavationMarkers)
        End If
        '
        If M.RefLatitude = 0 And M.RefLongitude = 0 Then TabControl1.SelectTab(1)
        ' Source type 1 is the value BTN_PassFreeToCoord sets when a point is taken from the GMap
        ' control, so reopening returns to that tab.
        If M.MapSourceType = 1 Then TabControl1.SelectTab(1)
        '
        ' put this at the last
        Me.ShowDialog()
        If Me.GetVals Then
            Call GetFRM(M)
            ' Errors saving the key are shown but do not stop the image from being saved.
            If Not TXT_GoogleKEY.Text = InitGmapsKey And Me.CHK_UsePaidAPI.Checked Then
                Try
                    MapReference.SaveGoogleAPItoFile(TXT_GoogleKEY.Text)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            End If
            Try
                ' The angle is zeroed only after GetFRM has stored it, so M.RefTheta keeps the
                ' user's rotation while Refresh repaints the preview unrotated at once.
                Me.Txt_Angle.Text = 0
                BTN_Regen.Refresh()
                ' The previous map file is removed before the current preview image is written
                ' under the same name.
                M.DeleteTemporaryMapFile()
                BTN_Regen.Image.Save(MapReference.MapDirectory & MapReference.MapImageFileName)
                ' Reads the written file back so that M.Img holds the image as saved to disk.
                Dim Strmr As New System.IO.StreamReader(MapReference.MapDirectory & MapReference.MapImageFileName)
                Dim ImgMP As Bitmap = Image.FromStream(Strmr.BaseStream)
                Strmr.Close()
                M.Img = ImgMP
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            ' Failures writing the start file are ignored; the values are already in M by this
            ' point.
            Try
                If OptWriteDefaultStart Then
                    M.SaveXMLFile(MapReference.StartMapFileLocation)
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Same flow as the single-argument constructor, but the given excavation points become marker
    ''' query fragments for the static image and red markers on the GMap control.
    ''' </summary>
    Public Sub New(OptWriteDefaultStart As Boolean, mapexcavationpoints As List(Of SoilParametersGeneration.MapExcavationPoints))
        ' call poiny
        Me.ExcavationMarkers = mapexcavationpoints
        ' For two points whose GetMarker returns A and B, ExcavationPins becomes
        ' "&markers=A&markers=B"; an empty list leaves it "".
        For Each pin As SoilParametersGeneration.MapExcavationPoints In mapexcavationpoints
            ExcavationPins &= "&markers=" & pin.GetMarker
        Next
        InitializeComponent()
        Dim strt As Integer = ExcavationPins.Length

        Call MOD_Localization.InitFormLocale(Me)
        Radio_Hybrid.Checked = True
        mapType = Radio_Hybrid.Text
        ' update map providers
        updateGMpproviders(CBX_Providers)
        '' get map localion if exists
        ''MapReference
        Dim M As New MapReference
        M = Project3D.MapRef
        M.ExcavationPins = Me.ExcavationPins
        ' Update Map file issue
        CBX_MAP_TYPE.SelectedIndex = Math.Max(M.MapSourceType, 0)
        CBX_Providers.SelectedItem = M.MapProvider
        Dim res As String = MapReference.GetGoogleAPIfromFile
        If res <> "" Then TXT_GoogleKEY.Text = res
        InitGmapsKey = res
        ' initialize ESPG CBX
        UpdateEPSGcodesBox(CBX_ESPG)
        ' is set
        If Not M.RefLatitude = 0 And Not M.RefLongitude = 0 Then
            Call Updatefrm(M)
        Else
            ' Passes the excavation points so the GMap overlay shows them even when no reference
            ' point is stored yet.
            Call InitGMAP(Me.ExcavationMarkers)
        End If
        '
        If M.RefLatitude = 0 And M.RefLongitude = 0 Then TabControl1.SelectTab(1)
        If M.MapSourceType = 1 Then TabControl1.SelectTab(1)
        '
        ' put this at the last
        Me.ShowDialog()
        If Me.GetVals Then
            Call GetFRM(M)
            If Not TXT_GoogleKEY.Text = InitGmapsKey And Me.CHK_UsePaidAPI.Checked Then
                Try
                    MapReference.SaveGoogleAPItoFile(TXT_GoogleKEY.Text)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            End If
            Try
                Me.Txt_Angle.Text = 0
                BTN_Regen.Refresh()
                M.DeleteTemporaryMapFile()
                BTN_Regen.Image.Save(MapReference.MapDirectory & MapReference.MapImageFileName)
                Dim Strmr As New System.IO.StreamReader(MapReference.MapDirectory & MapReference.MapImageFileName)
                Dim ImgMP As Bitmap = Image.FromStream(Strmr.BaseStream)
                Strmr.Close()
                M.Img = ImgMP
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            Try
                If OptWriteDefaultStart Then
                    M.SaveXMLFile(MapReference.StartMapFileLocation)
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub

    '' FRM classes
    Private Sub GetFRM(ByRef M As MapReference)
        ' VB converts each text implicitly, so non-numeric text here raises an
        ' InvalidCastException to the caller; BTN_Search catches it, but ImgClick and ImgMoveMove
        ' do not.
        M.RefLatitude = Txt_Latitude.Text
        M.RefLongitude = Txt_Longitude.Text
        M.RefTheta = Txt_Angle.Text
        M.RefZoomLevel = Txt_Zoom.Text
        M.MapType = mapType
        M.RefX = Txt_Xref.Text
        M.RefY = TXT_Yref.Text
        M.MapSourceType = Me.CBX_MAP_TYPE.SelectedIndex
        M.MapExists = True
        M.Street = TXT_Address.Text
        M.City = TXT_City.Text
        M.State = TXT_STATE.Text
        M.zipCode = TXT_Zip.Text
        M.Country = TXT_Country.Text
        M.UsePaidGoogleKey = CHK_UsePaidAPI.Checked
        M.MapGetWidth = TXT_PixelWidth.Text
        M.MapGetHeight = TXT_PixelHeight.Text
        M.MapSourceType = CBX_MAP_TYPE.SelectedIndex
        ' A provider must be selected, because SelectedItem is Nothing when the index is -1 and
        ' ToString would then fail.
        M.MapProvider = CBX_Providers.SelectedItem.ToString
        ' The EPSG code comes from the combo's free text, not from a list selection.
        M.EPSGCODE = CBX_ESPG.Text
    End Sub
    Private Sub Updatefrm(ByRef M As MapReference)
        Txt_Latitude.Text = M.RefLatitude
        Txt_Longitude.Text = M.RefLongitude
        Txt_Angle.Text = M.RefTheta
        Txt_Zoom.Text = M.RefZoomLevel
        mapType = M.MapType
        Txt_Xref.Text = M.RefX
        TXT_Yref.Text = M.RefY
        ' Unlike the constructors, there is no clamp here; -1 clears the selection and other
        ' negative values throw.
        CBX_MAP_TYPE.SelectedIndex = M.MapSourceType
        If Not M.Street Is String.Empty Then TXT_Address.Text = M.Street
        If Not M.City Is String.Empty Then TXT_City.Text = M.City
        If Not M.zipCode Is String.Empty Then TXT_Zip.Text = M.zipCode
        If Not M.State Is String.Empty Then TXT_STATE.Text = M.State
        If Not M.Country Is String.Empty Then TXT_Country.Text = M.Country
        TXT_PixelHeight.Text = M.MapGetHeight
        TXT_PixelWidth.Text = M.MapGetWidth
        CHK_UsePaidAPI.Checked = M.UsePaidGoogleKey
        Try
            ' M.Img only signals that a map exists; the preview is reloaded from the image file
            ' and copied into a new Bitmap, so it no longer depends on the stream. A missing or
            ' unreadable file is ignored and the preview stays empty.
            If M.Img Is Nothing Then
            Else
                Dim Strmr As New System.IO.StreamReader(MapReference.MapDirectory & MapReference.MapImageFileName)
                Dim bpm As Bitmap
                Using src As Image = Image.FromStream(Strmr.BaseStream)
                    bpm = New Bitmap(src)
                End Using
                Strmr.Close()
                BTN_Regen.Image = bpm
            End If
        Catch ex As Exception
        End Try
        CBX_ESPG.Text = M.EPSGCODE
        ' Centers GMP on the latitude and longitude just placed in the text boxes and draws the
        ' excavation markers.
        InitGMAP(Me.ExcavationMarkers)
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs when ShowDialog first shows the form, after Updatefrm, so mapType is reset to
        ' the Hybrid caption whatever M.MapType held.
        mapType = Radio_Hybrid.Text
    End Sub

    Private Sub Button_Progress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Progress.Click
        Me.GetGoogleMapImg(UseGoogleMaps)
    End Sub

    ''' <summary>
    ''' Get Goole Maps Image
    ''' </summary>
    ''' <param name="OptUseGoogleMaps"></param>
    ''' <remarks></remarks>
    Private Sub GetGoogleMapImg(ByVal OptUseGoogleMaps As Boolean)
        ' Values are kept as text; the GMap branch converts them implicitly when it builds the
        ' position and zoom.
        Dim _lat As String = Txt_Latitude.Text
        Dim _lng As String = Txt_Longitude.Text
        Dim Level As String = Txt_Zoom.Text
        Dim _rad As String = Txt_Angle.Text

        If OptUseGoogleMaps Then
            Dim AP As New APIGoogle
            Dim AppK As String
            Dim ph As Integer
            Dim pw As Integer
            ' Without the paid key, AppK stays Nothing and a fixed 400 by 400 pixel request is
            ' used.
            If Me.CHK_UsePaidAPI.Checked Then
                AppK = TXT_GoogleKEY.Text
                ' Pixel sizes are converted from text, so non-numeric entries throw here.
                ph = TXT_PixelHeight.Text
                pw = TXT_PixelWidth.Text
            Else
                ph = 400
                pw = 400
            End If
            With BTN_Regen
                .SizeMode = PictureBoxSizeMode.Zoom
                Dim im As Image = AP.GetMapImageURL(_lat, _lng, Level, _rad, mapType, ph, pw, AppK, Me.ExcavationPins)
                ' A Nothing result keeps the previous preview image.
                If Not (im Is Nothing) Then
                    .Image = im
                    .Invalidate()
                End If
            End With
        Else

            ' Moves the control to the typed coordinates and zoom, then ToImage snapshots the
            ' control as currently rendered.
            GMP.Position = New GMap.NET.PointLatLng(_lat, _lng)
            GMP.Zoom = Level
            With BTN_Regen
                .SizeMode = PictureBoxSizeMode.Zoom
                Dim Mrimage As Image = GMP.ToImage()
                If Not (Mrimage Is Nothing) Then
                    .Image = Mrimage
                    .Invalidate()
                End If
            End With

        End If

    End Sub

    ''' <summary>
    ''' Draws the map twice on the same surface: first by mapping it onto a parallelogram, then,
    ''' after a Clear, through world transforms. It ends by writing a transformed copy into Img for
    ''' Button_Generate_MapImage.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BTN_Regen.Paint
        Dim map1 As Bitmap = BTN_Regen.Image
        If Not IsNothing(map1) Then
            Dim theta As Double = Txt_Angle.Text                    ' Rotation amount
            theta = theta * Math.PI / 180
            Dim expand As Double = TXT_ScaleFactor.Text               ' Expand factor

            ' coumpute the parrellasim 
            Dim xc = Me.ClientSize.Width / 2
            Dim yc = Me.ClientSize.Height / 2

            ' Compute rotation and expansion
            Dim P(2) As PointF
            ' Three corners (upper-left, upper-right, lower-left) of the image, scaled by expand
            ' and centered on the form's client center, are what DrawImage needs to map the image
            ' onto a parallelogram.
            P(0) = New PointF(xc - expand * map1.Width / 2,
                           yc - expand * map1.Height / 2)
            P(1) = New PointF(xc + expand * map1.Width / 2,
                           yc - expand * map1.Height / 2)
            P(2) = New PointF(xc - expand * map1.Width / 2,
                           yc + expand * map1.Height / 2)
            Dim xt As Double
            For i = 0 To 2
                xt = P(i).X
                ' Rotates each corner about the origin; with theta = 90 degrees, (x, y) becomes
                ' (y, -x).
                P(i).X = P(i).X * Math.Cos(theta) +
                            P(i).Y * Math.Sin(theta)
                P(i).Y = P(i).Y * Math.Cos(theta) -
                            xt * Math.Sin(theta)
            Next i
            Dim xp As Integer = TXT_xPixelOff.Text
            Dim yp As Integer = TXT_yPixelOff.Text

            ' Midpoint of the P(1)–P(2) diagonal is the rotated image center; shifting by its
            ' distance to (xc, yc) re-centers it. Example: xc 200, yc 150, a 100 by 50 map, expand
            ' 1 and 90 degrees give corners (175,200), (175,100) and (225,200), centered at
            ' (200,150).
            Dim xct As Double = P(2).X + (P(1).X - P(2).X) / 2
            Dim yct As Double = P(2).Y + (P(1).Y - P(2).Y) / 2
            For i = 0 To 2
                P(i).X = P(i).X + (xc - xct)
                P(i).Y = P(i).Y + (yc - yct)
            Next i


            With e.Graphics
                .Clear(BTN_Regen.BackColor)
                .DrawImage(map1, P)
            End With


            ' This routine scales, rotates and
            ' draws an image on a Form.
            ' Make a Graphics object for the Form.

            Dim gr_form As Graphics = e.Graphics


            ' Clear the form.
            gr_form.Clear(BTN_Regen.BackColor)

            ' Scale.
            gr_form.ScaleTransform(expand, expand)

            ' Translate.
            gr_form.TranslateTransform(gr_form.VisibleClipBounds.Width / 2 + xp, gr_form.VisibleClipBounds.Height / 2 + yp)

            ' Rotate.
            Dim angle As Double = theta * (-180 / Math.PI)
            gr_form.RotateTransform(angle)

            ' Draw the result onto the form.
            gr_form.DrawImage(map1, CSng((-map1.Width) / 2), CSng((-map1.Height) / 2))

            ' Make a bitmap to save the result and
            ' make a Graphics object for it.
            If Img IsNot Nothing Then Img.Dispose()
            ' The copy uses the preview's size with a transparent background and omits the pixel
            ' offsets, so it is centered at the bitmap's middle.
            Img = New Bitmap(BTN_Regen.Width, BTN_Regen.Height)
            Dim gr_bm As Graphics = Graphics.FromImage(Img)


            ' This code duplicates the drawing process
            ' on the bitmap.

            ' Scale.
            gr_bm.ScaleTransform(expand, expand)

            ' Translate.
            gr_bm.TranslateTransform(gr_bm.VisibleClipBounds.Width / 2, gr_bm.VisibleClipBounds.Height / 2)

            ' Rotate.
            gr_bm.RotateTransform(angle)

            ' Draw to the bitmap.
            gr_bm.DrawImage(map1, CSng((-map1.Width) / 2), CSng((-map1.Height) / 2))

            ' Save the result.
            gr_bm.Save()
            gr_bm.Dispose()

        End If
    End Sub
    Private Sub Button_Generate_MapImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Generate_MapImage.Click
        ' File path 
        Me.Img.Save(MapReference.MapDirectory & "image.png")

    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_RoadMap.CheckedChanged
        mapType = Radio_RoadMap.Text
    End Sub

    Private Sub Radio_Satellite_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_Satellite.CheckedChanged
        mapType = Radio_Satellite.Text
    End Sub

    Private Sub Radio_Hybrid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_Hybrid.CheckedChanged
        mapType = Radio_Hybrid.Text
    End Sub

    Private Sub Radio_Terrain_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_Terrain.CheckedChanged
        mapType = Radio_Terrain.Text
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Repaints the preview with the current angle, scale and pixel offsets.
        BTN_Regen.Invalidate()
    End Sub
    Private Sub BTN_SetMap_Click(sender As Object, e As EventArgs) Handles BTN_SetMap.Click
        'add the set map machanism
        GetVals = True
        Me.Hide()
    End Sub
    
    Private Sub BTN_Search_Click(sender As Object, e As EventArgs) Handles BTN_Search.Click
        ' GetFRM fills a throwaway reference only so that bad numeric entries abort the search
        ' inside the Try.
        Dim M As New MapReference
        Try
            '' Update map reference infos
            GetFRM(M)

            Dim addressTomove As String
            If Not TXT_Address.Text = "" Then addressTomove = TXT_Address.Text
            If Not TXT_City.Text = "" Then addressTomove = addressTomove & ", " & TXT_City.Text
            If Not TXT_STATE.Text = "" Then addressTomove = addressTomove & ", " & TXT_STATE.Text
            If Not TXT_Country.Text = "" Then addressTomove = addressTomove & ", " & TXT_Country.Text
            ' Joins the non-empty fields; with no street, city "Erie" and country "USA", the text
            ' is ", Erie, USA", and TrimStart leaves " Erie, USA". If every field is empty,
            ' addressTomove is Nothing and StartsWith throws, which the Catch swallows.
            If addressTomove.StartsWith(", ") Then addressTomove = addressTomove.TrimStart(",")

            Dim StatusSearch As GMap.NET.GeoCoderStatusCode
            Dim pointOut As GMap.NET.PointLatLng? = GMapProviders.OpenStreet4UMap.GetPoint(addressTomove, StatusSearch)
            ' Only an OK geocoder status moves the map, to zoom 18; any other status leaves the
            ' view unchanged.
            If StatusSearch = GMap.NET.GeoCoderStatusCode.OK Then
                GMP.Position = pointOut.Value
                GMP.Zoom = 18
                GMP.Refresh()
            End If

        Catch ex As Exception

        End Try

    End Sub
    Private Sub BTN_PassFreeToCoord_Click(sender As Object, e As EventArgs) Handles BTN_PassFreeToCoord.Click
        Dim M As New MapReference
        If UseGoogleMaps Then
            ' Get Google map path
            Dim url As String = Me.WEBB.Url.ToString
            url = url
            ' On success, ResolveGoogleMapURL fills M's coordinates and zoom from the browser URL.
            If M.ResolveGoogleMapURL(url) Then
                Txt_Latitude.Text = M.RefLatitude
                Txt_Longitude.Text = M.RefLongitude
                Txt_Zoom.Text = M.RefZoomLevel
                Me.GetGoogleMapImg(True)
                TabControl1.SelectTab(0)
                TabPage1.Select()
                InitGMAP(Me.ExcavationMarkers)
            End If
        Else
            ' Copies the GMap center and zoom into the text boxes, so the preview is built from
            ' what the user panned to.
            Txt_Latitude.Text = Me.GMP.Position.Lat
            Txt_Longitude.Text = Me.GMP.Position.Lng
            Txt_Zoom.Text = Me.GMP.Zoom
            '' Get Map type
            Me.CBX_MAP_TYPE.SelectedIndex = 1
            Call GetGoogleMapImg(False)
            TabControl1.SelectTab(0)
            TabPage1.Select()
        End If
        ' When GetOnPass is set, this also accepts the dialog, as BTN_SetMap does.
        If GetOnPass Then
            GetVals = True
            Me.Hide()
        End If
    End Sub
    Private Sub CHK_UseFreeAPI_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UsePaidAPI.CheckedChanged
        GRB_PixelSize.Enabled = CHK_UsePaidAPI.Checked
        TXT_GoogleKEY.Enabled = CHK_UsePaidAPI.Checked
    End Sub
    ''' <summary>
    ''' Checked already holds the new state during Click; turning the paid API on replaces only the
    ''' 400 pixel defaults with 1920 by 1080, keeping any other custom size.
    ''' </summary>
    Private Sub CHK_UseFreeAPI_Click(sender As Object, e As EventArgs) Handles CHK_UsePaidAPI.Click
        If CHK_UsePaidAPI.Checked Then
            If TXT_PixelWidth.Text = "400" Then TXT_PixelWidth.Text = 1920
            If TXT_PixelHeight.Text = "400" Then TXT_PixelHeight.Text = 1080
        End If
    End Sub


    ''' <summary>
    ''' EROR Track for
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ImgClick(sender As Object, e As MouseEventArgs) Handles BTN_Regen.Click
        Dim M As New MapReference
        Call GetFRM(M)
        If BTN_Regen.Image Is Nothing Then Exit Sub
        ' get img offset
        Dim imgLeft As Integer = BTN_Regen.Width / 2 - BTN_Regen.Image.Width / 2
        Dim imgTop As Integer = BTN_Regen.Height / 2 - BTN_Regen.Image.Height / 2
        'get Pixel of center offset
        Dim xp As Integer = TXT_xPixelOff.Text
        Dim yp As Integer = TXT_yPixelOff.Text
        'get pixel scale factor 
        Dim ptPix As Dpoint = M.GetLatLongFromPixel(e.X, e.Y, imgLeft, imgTop, BTN_Regen.Image.Width, BTN_Regen.Image.Height, xp, yp, 1)
        LAB_LAT.Text = "Long: " & Math.Round(ptPix.Y, 7)
        LAB_LONG.Text = "Lat: " & Math.Round(ptPix.X, 7)
        Txt_Latitude.Text = Math.Round(ptPix.X, 7)
        Txt_Longitude.Text = Math.Round(ptPix.Y, 7)
    End Sub
    ''' <summary>
    ''' Same conversion as ImgClick on every mouse move, but it updates only the labels, not the
    ''' coordinate boxes.
    ''' </summary>
    Private Sub ImgMoveMove(sender As Object, e As MouseEventArgs) Handles BTN_Regen.MouseMove
        Dim M As New MapReference
        Call GetFRM(M)
        If BTN_Regen.Image Is Nothing Then Exit Sub
        ' get img offset
        Dim imgLeft As Integer = BTN_Regen.Width / 2 - BTN_Regen.Image.Width / 2
        Dim imgTop As Integer = BTN_Regen.Height / 2 - BTN_Regen.Image.Height / 2
        'get Pixel of center offset
        Dim xp As Integer = TXT_xPixelOff.Text
        Dim yp As Integer = TXT_yPixelOff.Text
        'get pixel scale factor 
        Dim ptPix As Dpoint = M.GetLatLongFromPixel(e.X, e.Y, imgLeft, imgTop, BTN_Regen.Image.Width, BTN_Regen.Image.Height, xp, yp, 1)
        LAB_LAT.Text = "Long: " & Math.Round(ptPix.Y, 7)
        LAB_LONG.Text = "Lat: " & Math.Round(ptPix.X, 7)

    End Sub
    'TAB TWO 
    Private Sub InitGMAP(ByRef markers As List(Of SoilParametersGeneration.MapExcavationPoints))
        ' config map Gmap.NET           
        ' GMAP.NET, geograph data base provide
        ' CacheLocation value could be empty, cache will be created in Temp location and get purged every start.
        ' Define GmapS API and source

        GMP.DragButton = System.Windows.Forms.MouseButtons.Left
        ' choose your provider here
        GMP.MapProvider = GMapProviders.GoogleMap
        ' set default
        If Me.CBX_Providers.SelectedIndex > 0 Then GMP.MapProvider = GMap.NET.MapProviders.GMapProviders.TryGetProvider(CBX_Providers.Text)

        GMP.MaxZoom = 100
        GMP.MinZoom = 1
        GMP.Zoom = 18
        ' If null set NYC ANY
        If Me.Txt_Latitude.Text = "0" Then Txt_Latitude.Text = "40.6892494"
        If Me.Txt_Longitude.Text = "0" Then Txt_Longitude.Text = "-74.0445363521576"
        ' get Lat Long
        Dim rlat As Double = Txt_Latitude.Text
        Dim rlng As Double = Txt_Longitude.Text

        ' Clearing first keeps repeated calls from stacking marker layers.
        GMP.Overlays.Clear()
        Dim markersOverlay As New GMapOverlay("markers")
        For Each mp As SoilParametersGeneration.MapExcavationPoints In markers
            Dim lat As Double = mp.GetValidLatitude
            Dim lng As Double = mp.GetValidLongitude
            ' create markers
            ' add Set markers
            If Not Double.IsNaN(lat) AndAlso Not Double.IsNaN(lng) Then
                Dim newLocation As New PointLatLng(lat, lng)
                Dim marker As New GMap.NET.WindowsForms.Markers.GMarkerGoogle(newLocation, GMarkerGoogleType.red_dot)
                marker.ToolTipText = String.Format("{0}", mp.GetNameIdString)
                markersOverlay.Markers.Add(marker)
            End If
        Next
        GMP.Overlays.Add(markersOverlay)
        GMP.Refresh()
        ' set provider
        GMP.Position = New GMap.NET.PointLatLng(rlat, rlng)

    End Sub
    ''' <summary>
    ''' Geocodes an address through MapReference.GoogleAddressToLatLong, sending the key only when
    ''' the paid API is checked; if that fails, it shows a message and falls back to GMap's own
    ''' keyword search.
    ''' </summary>
    Private Sub InitGMAPbyAddress(ByRef addressToMove As String)

        ' config map Gmap.NET           
        ' GMAP.NET, geograph data base provide
        ' CacheLocation value could be empty, cache will be created in Temp location and get purged every start.
        ' Define GmapS API and source

        GMP.DragButton = System.Windows.Forms.MouseButtons.Left
        ' choose your provider here
        GMP.MapProvider = GMapProviders.GoogleMap
        ' set default
        If Me.CBX_Providers.SelectedIndex > 0 Then GMP.MapProvider = GMap.NET.MapProviders.GMapProviders.TryGetProvider(CBX_Providers.Text)
        ' basic config 
        GMP.MaxZoom = 100
        GMP.MinZoom = 1
        GMP.Zoom = 18
        ' ServerOnly makes GMap.NET fetch tiles from the server rather than its cache.
        GMap.NET.GMaps.Instance.Mode = AccessMode.ServerOnly
        ' Get Location from adress

        ' get Lat Long
        Dim rlat As Double
        Dim rlng As Double
        Dim GoogleKEY As String = TXT_GoogleKEY.Text
        If Not CHK_UsePaidAPI.Checked Then GoogleKEY = ""
        If MapReference.GoogleAddressToLatLong(addressToMove, rlat, rlng, GoogleKEY) Then

            ' set provider
            GMP.Position = New GMap.NET.PointLatLng(rlat, rlng)
            ' Update TextBox
            Txt_Latitude.Text = GMP.Position.Lat
            Txt_Longitude.Text = GMP.Position.Lng
        Else
            MsgBox("Address not found or Google maps APIK key not licensed", , ModMain.MyProgName & ":  Transform address to Longitude and Latitude")
            GMP.SetPositionByKeywords(addressToMove)
        End If
    End Sub
    ''' <summary>
    ''' Overload that centers on a MapReference's stored point and adds no markers; calls that pass
    ''' ExcavationMarkers resolve to the list overload.
    ''' </summary>
    Private Sub InitGMAP(ByRef M As MapReference)
        ' config map Gmap.NET           
        ' GMAP.NET, geograph data base provide
        ' CacheLocation value could be empty, cache will be created in Temp location and get purged every start.
        ' Define GmapS API and source

        GMP.DragButton = System.Windows.Forms.MouseButtons.Left
        ' choose your provider here
        GMP.MapProvider = GMapProviders.GoogleMap
        ' set default
        If Me.CBX_Providers.SelectedIndex > 0 Then GMP.MapProvider = GMap.NET.MapProviders.GMapProviders.TryGetProvider(CBX_Providers.Text)
        ' get Lat Long
        Dim rlat As Double = M.RefLatitude
        Dim rlng As Double = M.RefLongitude
        ' The default point is used only when both stored coordinates are zero.
        If rlat = 0 And rlng = 0 Then
            rlat = "40.6893351226806"
            rlng = "-74.0445363521576"
        End If
        ' basic config 
        GMP.MaxZoom = 100
        GMP.MinZoom = 1
        GMP.Zoom = 18
        GMap.NET.GMaps.Instance.Mode = AccessMode.ServerOnly

        ' set provider
        GMP.Position = New GMap.NET.PointLatLng(rlat, rlng)
    End Sub
    Private Sub updateGMpproviders(ByRef d As ComboBox)
        ' Do a data search table
        With d
            ' BeginUpdate and EndUpdate suspend redrawing while the list is rebuilt.
            .BeginUpdate()
            .Items.Clear()
        End With
        '
        With d
            .Items.Add("GoogleMap")
            .Items.Add("GoogleSatelliteMap")
            .Items.Add("GoogleTerrainMap")
            ' Selecting index 0 raises CBX_Providers_SelectedIndexChanged, so GMP already gets the
            ' GoogleMap provider during construction.
            .SelectedIndex = 0
            .EndUpdate()
        End With
    End Sub
    ''' <summary>
    ''' Update GMAP provider
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshGMAPType()
        ' An index of -1, meaning nothing selected, leaves the provider unchanged.
        If Not Me.CBX_Providers.SelectedIndex < 0 Then
            ' GMP lat and Long 
            Dim lat As Double = GMP.Position.Lat
            Dim lng As Double = GMP.Position.Lng
            GMP.MapProvider = GMapProviders.GoogleMap
            ' choose your provider here
            ' set default
            If Me.CBX_Providers.SelectedIndex > 0 Then GMP.MapProvider = GMap.NET.MapProviders.GMapProviders.TryGetProvider(CBX_Providers.Text)
            ' Back Center
            GMP.Position = New GMap.NET.PointLatLng(lat, lng)
        End If

    End Sub
    Private Sub CBX_Providers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Providers.SelectedIndexChanged
        RefreshGMAPType()
    End Sub
    Private Sub GMP_MouseMove(sender As Object, e As MouseEventArgs) Handles GMP.MouseMove
        ' Shows the map center on each mouse move, not the point under the cursor.
        LAT_2.Text = GMP.Position.Lat
        LONG_2.Text = GMP.Position.Lng
    End Sub


    Private Sub btnDrawGDI_Click(sender As Object, e As EventArgs) Handles btndrd.Click
        isDraw = Not isDraw
        ' Invalidate triggers GMapCtrl_Paint, which draws the line only while isDraw is True.
        GMP.Invalidate()
    End Sub

    Private Sub GMapCtrl_Paint(sender As Object, e As PaintEventArgs) Handles GMP.Paint
        If (isDraw) Then
            Dim g As Graphics = e.Graphics
            DrawLine(g, _lat1, _lng1, _lat2, _lng2)
        End If
    End Sub

    Private Sub DrawLine(g As Graphics, lat1 As Double, lng1 As Double, lat2 As Double, lng2 As Double)
        ' FromLatLngToLocal gives control pixels for the current zoom and position, so the line
        ' follows the map on each repaint after panning or zooming.
        Dim p1 As GPoint = GMP.FromLatLngToLocal(New PointLatLng(lat1, lng1))
        Dim p2 As GPoint = GMP.FromLatLngToLocal(New PointLatLng(lat2, lng2))

        Using myPen As New Pen(Color.Red, 3)
            g.DrawLine(myPen, p1.X, p1.Y, p2.X, p2.Y)
        End Using
    End Sub
#Region "moved code"

    Private Sub BTN_ESPG_Click(sender As Object, e As EventArgs) Handles BTN_ESPG.Click

    End Sub
    ''' <summary>
    ''' The body is empty, so the constructors' call leaves CBX_ESPG as designed and only Updatefrm
    ''' sets its text.
    ''' </summary>
    Private Sub UpdateEPSGcodesBox(ByRef c As ComboBox)

    End Sub

#End Region

End Class
