' Keeps a map's geographic reference (address parts, reference latitude, longitude, zoom and
' rotation, plus the matching drawing coordinates RefX and RefY) and converts between drawing
' units, Web Mercator world pixels and degrees. The address fields feed the URL and keyword
' builders, and the reference point drives both the georeferenced image drawing and the
' pixel-to-latitude/longitude conversion. State is saved and restored as a "MapData" XML element,
' either in a standalone file or wrapped in a "GeneralMapData" string. Shared helpers turn degree
' differences into lengths and back, in feet when ProjectInformation.UnitSystem is 1 and in meters
' otherwise. A second class stores catalog addresses with their own XML pair.
Imports System.Drawing.Drawing2D
Imports System.Math
Module MOD_MapReferences

    ''' <summary>
    ''' One map reference: the address text, the geographic anchor (RefLatitude, RefLongitude,
    ''' RefTheta, RefZoomLevel, RefZm), and the drawing point RefX/RefY that the anchor sits on.
    ''' </summary>
    Public Class MapReference

        ''' <summary>
        ''' Shared folder prefix for every map file path; the paths are built by plain
        ''' concatenation, so it must end with a directory separator.
        ''' </summary>
        Public Shared MapDirectory As String


        Public Shared MapImageFileName As String = "tempMap.png"

        Public Address As String = String.Empty
        Public Street As String = String.Empty
        Public City As String = String.Empty
        Public State As String = String.Empty
        Public zipCode As String = String.Empty
        Public Country As String = String.Empty
        Public QueryAddress As String = String.Empty
        'google Geo Coordinates

        Public RefTheta As Double
        Public RefLongitude As Double
        Public RefLatitude As Double
        Public RefZoomLevel As Double
        Public RefZm As Double
        Public MapType As String

        ''' <summary>
        ''' Holds one of the three MapSourceType_ constants below; nothing in this class checks the
        ''' value.
        ''' </summary>
        Public MapSourceType As Integer
        Public Const MapSourceType_DoNotShow As Integer = 0
        Public Const MapSourceType_Online As Integer = 1
        Public Const MapSourceType_Image As Integer = 2


        Public MapProvider As String = "GoogleSatelliteMap"
        Public MapImageIsVisible As Boolean

        Public MapExists As Boolean
        Public HasRefCoord As Boolean

        ''' <summary>
        ''' Drawing coordinates of the reference point; both image placement and the screen-center
        ''' conversion measure offsets from here.
        ''' </summary>
        Public RefX As Double
        Public RefY As Double
        Public Img As System.Drawing.Bitmap

        Public UsePaidGoogleKey As Boolean

        Public MapGetWidth As Integer = 400
        Public MapGetHeight As Integer = 400
        ''' <summary>
        ''' World size of the zoom-0 Web Mercator square; LatLngToXY and XYToLngLat map the globe
        ''' into 0..TILE_SIZE on both axes.
        ''' </summary>
        Public TILE_SIZE As Double = 256     'used for lat long
        Public EPSGCODE As String = ""

        Public ExcavationPins As String = ""
        Sub New()
            MapType = "roadmap"
        End Sub

        ''' <summary>
        ''' Writes into the object the caller passes, so M must already exist. RefZoomLevel,
        ''' MapType, MapExists, Img, ExcavationPins and TILE_SIZE are not copied and keep M's own
        ''' values.
        ''' </summary>
        Public Sub CopyTo(ByRef M As MapReference)
            With Me
                M.Address = .Address
                M.Street = .Street
                M.City = .City
                M.State = .State
                M.zipCode = .zipCode
                M.Country = .Country
                M.QueryAddress = .QueryAddress
                M.RefTheta = .RefTheta
                M.RefLatitude = .RefLatitude
                M.RefLongitude = .RefLongitude
                M.RefTheta = .RefTheta
                M.HasRefCoord = .HasRefCoord
                M.RefX = .RefX
                M.RefY = .RefY
                M.RefZm = .RefZm
                M.MapSourceType = .MapSourceType
                M.MapImageIsVisible = .MapImageIsVisible
                M.MapGetHeight = .MapGetHeight
                M.MapGetWidth = .MapGetWidth
                M.UsePaidGoogleKey = .UsePaidGoogleKey
                M.MapProvider = .MapProvider
                M.EPSGCODE = .EPSGCODE
            End With
        End Sub

        ''' <summary>
        ''' Joins the non-empty address parts, with spaces turned into '+' and parts separated by
        ''' ",+", then drops the trailing separator. For example, Street "A B" and City "C" give
        ''' ".../maps/place/A+B,+C". With every part empty the bare prefix is returned.
        ''' </summary>
        Public Function SetGoogleMapQueryString() As String

            Dim myS As String = "http://maps.google.com/maps/place/"
            If (Street <> String.Empty) Then
                Dim sx As String = Street.Replace(" ", "+")
                myS = myS & sx & ",+"
            End If
            If (City <> String.Empty) Then
                Dim sx As String = City.Replace(" ", "+")
                myS = myS & sx & ",+"
            End If
            If (State <> String.Empty) Then
                Dim sx As String = State.Replace(" ", "+")
                myS = myS & sx & ",+"
            End If
            If (zipCode <> String.Empty) Then
                Dim sx As String = zipCode.Replace(" ", "+")
                myS = myS & sx & ",+"
            End If
            If (Country <> String.Empty) Then
                Dim SX As String = Country.Replace(" ", "+")
                myS = myS & SX & ",+"
            End If
            If myS.EndsWith(",+") Then myS = myS.Substring(0, myS.Length - 2)
            Return myS
        End Function

        ''' <summary>
        ''' Builds the same list as SetGoogleMapQueryString without replacing spaces, joined by ",
        ''' ". Street "A B" and City "C" give "A B, C"; with every part empty it returns "".
        ''' </summary>
        Public Function SetGMAPkeywordSearch() As String

            Dim myS As String = ""
            If (Street <> String.Empty) Then
                Dim sx As String = Street
                myS = myS & Street & ", "
            End If
            If (City <> String.Empty) Then
                Dim sx As String = City
                myS = myS & sx & ", "
            End If
            If (State <> String.Empty) Then
                Dim sx As String = State
                myS = myS & sx & ", "
            End If
            If (zipCode <> String.Empty) Then
                Dim sx As String = zipCode
                myS = myS & sx & ", "
            End If
            If (Country <> String.Empty) Then
                Dim SX As String = Country
                myS = myS & SX & ", "
            End If
            If myS.EndsWith(", ") Then myS = myS.Substring(0, myS.Length - 2)
            Return myS
        End Function

        Public Sub DrawOnWebForm(ByRef w As WebBrowserBase)

            w.CreateGraphics()

        End Sub

        ''' <summary>
        ''' Builds a map view URL centered on the reference point. RefTheta is rounded to whole
        ''' degrees with .NET's default to-even rounding, so 0.5 becomes 0 and takes the flat
        ''' branch, which puts RefZm as the "m" field.
        ''' </summary>
        Public Function GoTo3DgoogleMapCoord() As String

            Dim MYSTR As String = "https://www.google.com/maps/@"
            Dim t As Double

            If Round(RefTheta, 0) = 0 Then

                MYSTR = MYSTR & Round(RefLatitude, 7) & "," & Round(RefLongitude, 7) & "," &
                         Round(RefZm, 1) & "m/data=!3m1!1e3"

            Else
                ' Rotated views use a derived "a" value instead. For RefZm = 100, t = 158.88 -
                ' 0.0306 = 158.8494, which rounds to 159 and gives ",159a,35y,<heading>h". Numbers
                ' are concatenated with the current culture's formatting.
                t = 1.5888 * RefZm - 0.0306
                MYSTR = MYSTR & Round(RefLatitude, 7) & "," & Round(RefLongitude, 7) & "," &
         Round(t, 0) & "a,35y," & Round(RefTheta, 0) & "h/data=!3m1!1e3"

            End If

            GoTo3DgoogleMapCoord = MYSTR
        End Function
        ''' <summary>
        ''' Flat view URL with RefZm rounded to a whole number and no rotation, whatever RefTheta
        ''' holds.
        ''' </summary>
        Public Function Query2Dbase() As String

            Dim MYSTR As String = "https://www.google.com/maps/@"
            MYSTR = MYSTR & Round(RefLatitude, 7) & "," & Round(RefLongitude, 7) & "," &
                    Round(RefZm, 0) & "m"

            Return MYSTR
        End Function
        ''' <summary>
        ''' Returns 3 * 99 / SCL. For SCL = 2 that is 49.5 * 3 = 148.5. When UnitSystem is not 1,
        ''' SCL is first multiplied by ft_m.
        ''' </summary>
        Public Shared Function ReturnElevationMeters(ByRef SCL As Double, ByRef MyI As ProjectInformation) As Double
            'for my webpage
            'SCL is number of pixels for one unit (ft or m)
            Dim ELEV As Double
            If MyI.UnitSystem = 1 Then

                'approximation of elevation for max scale 3/f -> 1px  = 1pixel
                ELEV = 99 / SCL
                ELEV = ELEV * 3.0
            Else

                ELEV = 99 / (SCL * ft_m)
                ELEV = ELEV * 3.0
            End If
            Return ELEV

        End Function
        ''' <summary>
        ''' Radius of the ellipsoid at latitude bDEG, from the equatorial and polar radii below. At
        ''' 0 degrees the cosine is 1 and the sine is 0, so c = a^4 / a^2 = a^2 and the result is
        ''' 6378137 m. At 90 degrees the result is the polar radius.
        ''' </summary>
        Public Shared Function EarthRadius(ByRef bDEG As Double, ByRef MyI As ProjectInformation) As Double

            Dim arad As Double = HelixPile.Mod_Math.RAD(bDEG)
            'Get latitude in radians
            Dim equatorialRadius As Double = 6378137
            Dim polarRadius As Double = 6356752
            'returns the radius of arc of earth at given latitude
            Dim c As Double = ((equatorialRadius ^ 2 * Math.Cos(arad)) ^ 2 + (polarRadius ^ 2 * Math.Sin(arad)) ^ 2) / ((equatorialRadius * Math.Cos(arad)) ^ 2 + (polarRadius * Math.Sin(arad)) ^ 2)
            EarthRadius = Sqrt(c)
            ' Converts meters to feet so that callers dividing feet offsets get degrees.
            If MyI.UnitSystem = 1 Then EarthRadius = EarthRadius * 3.280839895013123#


        End Function
        ''' <summary>
        ''' Treats the parallel at BlatDeg as a circle of radius R * cos(lat). At the equator, in
        ''' meters, the circumference is about 40,075,017 m, so DX = 1000 gives about 0.008983
        ''' degrees. Near the poles cos tends to 0 and the result grows without bound.
        ''' </summary>
        Public Shared Function MapAngleDiffDegLong(ByRef BlatDeg As Double, ByRef DX As Double, ByRef MyI As ProjectInformation) As Double
            'For Longitude
            'DDEG = DX/(2PI R cosPHI) * 360
            'US --> DY = RY VM
            Dim R As Double = EarthRadius(BlatDeg, MyI) * Cos(HelixPile.Mod_Math.RAD(BlatDeg))
            Return DX * 360 / (2 * PI * R)

        End Function
        ''' <summary>
        ''' Uses the full latitude-dependent radius, so DY in the project's units maps to degrees
        ''' north along a meridian.
        ''' </summary>
        Public Shared Function MapAngleDiffDegLat(ByRef BlatDeg As Double, ByRef Dy As Double, ByRef MyI As ProjectInformation) As Double
            'For Latitute
            'DDEG = DY/(2*PI*R) * 360
            'US --> DY = RY VM
            Dim R As Double = EarthRadius(BlatDeg, MyI)
            Return Dy * 360 / (2 * PI * R)
        End Function
        ''' <summary>
        ''' Finds the drawing coordinates under the screen center, measures their offset from GREF's
        ''' reference point, and stores the shifted latitude/longitude in this instance, not in GREF
        ''' (the two may be the same object). Y is subtracted from Ymax because screen Y grows
        ''' downward. Example: Width 800, Xo 0, SCL 2 and Xmin 100 give CenterX = 100 + 400 / 2 =
        ''' 300.
        ''' </summary>
        Public Sub SetCenterOfScreenLatLong(ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef Width As Integer, ByRef Height As Integer, ByRef SCL As Double, ByRef GREF As MapReference, ByRef MyI As ProjectInformation)

            'assumption that these coordinates are in meters (not feet) !!!!!!!!!!!!!!!!!!
            Dim CenterX = MyG.Xmin + (Width / 2 - Xo) / SCL
            Dim CenterY = MyG.Ymax - (Height / 2 - Yo) / SCL
            'diff x
            Dim DX = CenterX - GREF.RefX
            Dim Dy = CenterY - GREF.RefY

            ' Both differences use GREF's latitude as the base, which is adequate for small
            ' offsets. DX and Dy must be in the same unit that EarthRadius returns for MyI.
            Dim DLAT As Double = MapAngleDiffDegLat(GREF.RefLatitude, Dy, MyI)
            Dim DLONG As Double = MapAngleDiffDegLong(GREF.RefLatitude, DX, MyI)

            RefLatitude = Round(GREF.RefLatitude + DLAT, 7)
            RefLongitude = Round(GREF.RefLongitude + DLONG, 7)

        End Sub


        ''' <summary>
        ''' Sizes a WebBrowser control, navigates it to the GoTo3DgoogleMapCoord URL, then copies
        ''' the screen pixels at the control's screen position into a new Width x Height bitmap. The
        ''' caller owns and must dispose the returned bitmap.
        ''' </summary>
        Public Function GetImage(ByRef Width As Integer, ByRef Height As Integer) As System.Drawing.Bitmap

            Dim tmpWebBrowser As New WebBrowser
            tmpWebBrowser.Height = Height
            tmpWebBrowser.Width = Width
            tmpWebBrowser.ScrollBarsEnabled = False
            Dim MyGooleMapView As String = GoTo3DgoogleMapCoord()


            tmpWebBrowser.Navigate(MyGooleMapView)
            Dim MyImg As New Drawing.Bitmap(Width, Height)
            Dim r As New Rectangle(0, 0, Width, Height)
            Dim objGraphics As Drawing.Graphics = Drawing.Graphics.FromImage(MyImg)
            objGraphics.CopyFromScreen(tmpWebBrowser.PointToScreen(New Point(0, 0)), New Point(0, 0), New Size(tmpWebBrowser.Width,
                                                                                                                tmpWebBrowser.Height))
            objGraphics.Dispose()
            tmpWebBrowser.Dispose()
            GetImage = MyImg

        End Function
        ''' <summary>
        ''' Draws only when the temporary map file exists in MapDirectory and Img is loaded; the
        ''' file is checked but not read. A clone is drawn and disposed so that Img itself is left
        ''' untouched.
        ''' </summary>
        Public Sub DrawImageWithGeoref(ByRef gr As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyI As ProjectInformation)

            Dim MPNG As String = MapDirectory & MapImageFileName
            If My.Computer.FileSystem.FileExists(MPNG) Then
                If Img IsNot Nothing Then
                    Dim tmpImg As System.Drawing.Bitmap = CType(Img.Clone, System.Drawing.Bitmap)
                    DrawImageWithGeoref(gr, Xo, Yo, MyG, MyWidth, MyHeight, MyI, tmpImg)
                    tmpImg.Dispose()
                End If
            End If

        End Sub
        ''' <summary>
        ''' Draws img with its center on the screen position of RefX/RefY, scaled by the map's
        ''' units-per-pixel and rotated by -RefTheta degrees about its own center. A Nothing image
        ''' draws nothing.
        ''' </summary>
        Public Sub DrawImageWithGeoref(ByRef gr As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyI As ProjectInformation, ByRef img As Bitmap)

            Dim MyImg As System.Drawing.Bitmap
            MyImg = img

            If IsNothing(MyImg) Then Exit Sub

            Dim theta As Double = RefTheta * PI / 180
            Dim PxScale As Double = 1
            If MyI.UnitSystem = 1 Then
                ' The APIGoogle scale depends on zoom and latitude, so RefZoomLevel and
                ' RefLatitude must match the stored image.
                PxScale = APIGoogle.GetPixelFeetPerPixel(RefZoomLevel, RefLatitude)
            Else
                PxScale = APIGoogle.GetPixelMetersPerPixel(RefZoomLevel, RefLatitude)

            End If
            If PxScale = 0 Then
                PxScale = PxScale
            End If
            ' Dividing by 1/PxScale is the same as ScaleX * PxScale. With ScaleX 2 screen px per
            ' unit and PxScale 0.5 units per image px, one image pixel covers one screen pixel. A
            ' PxScale of 0 gives a scale of 0.
            Dim MyScaleX = MyG.ScaleX / (1 / PxScale)
            Dim MyScaleY = MyG.ScaleY / (1 / PxScale)

            Dim myMatrix As New Matrix
            Dim cx As Double = MyImg.Width / 2   'rotation center
            Dim cy As Double = MyImg.Height / 2

            ' Xo + (RefX - Xmin) * ScaleX is the screen X of the reference point; subtracting half
            ' the scaled width puts the image center there. InsertY does the same with Y flipped
            ' from Ymax.
            Dim InsertX As Integer = Xo + (RefX - MyG.Xmin) * MyG.ScaleX - MyScaleX * MyImg.Width / 2
            Dim InsertY As Integer = Yo + (MyG.Ymax - RefY) * MyG.ScaleY - MyScaleY * MyImg.Height / 2
            Dim Ogr As Matrix = gr.Transform
            ' With MatrixOrder.Append the steps apply in this order: rotate about the image center
            ' in image pixels, then scale, then translate. Reordering them moves the pivot off the
            ' image center.
            myMatrix.RotateAt(-CSng(RefTheta), New Point(cx, cy), MatrixOrder.Append)
            myMatrix.Scale(CSng(MyScaleX), CSng(MyScaleY), MatrixOrder.Append)
            myMatrix.Translate(CSng(InsertX), CSng(InsertY), MatrixOrder.Append)
            gr.Transform = myMatrix
            gr.DrawImage(MyImg, 0, 0)
            ' Puts back the caller's transform so later drawing on gr is not rotated or scaled.
            gr.Transform = Ogr

        End Sub
        ''' <summary>
        ''' Same unit-based selection as in DrawImageWithGeoref, exposed for any zoom and latitude.
        ''' </summary>
        Public Shared Function GetPixelScale(MyZoomLevel As Double, ByRef MyLat As Double, ByRef MyI As ProjectInformation) As Double
            'gets the scale in pixel/ft or pixel/m  for the given zoom level and latitude
            Dim PxScale As Double
            If MyI.UnitSystem = 1 Then
                PxScale = APIGoogle.GetPixelFeetPerPixel(MyZoomLevel, MyLat)
            Else
                PxScale = APIGoogle.GetPixelMetersPerPixel(MyZoomLevel, MyLat)

            End If
            Return PxScale
        End Function
        ''' <summary>
        ''' Every error is swallowed, so a missing or locked file leaves no trace.
        ''' </summary>
        Public Sub DeleteTemporaryMapFile()
            Try
                My.Computer.FileSystem.DeleteFile(MapDirectory & MapImageFileName)
            Catch ex As Exception

            End Try
        End Sub

        Public Shared Function StartMapFileLocation() As String

            Return MapDirectory & "StartLocation.xml"

        End Function

        Public Shared Function StartMapLocationExists() As Boolean

            If My.Computer.FileSystem.FileExists(StartMapFileLocation) Then
                StartMapLocationExists = True
            Else
                StartMapLocationExists = False
            End If

        End Function
        ''' <summary>
        ''' Replaces the file with a standalone UTF-8 document whose root is the single MapData
        ''' element. A failed delete is ignored, but a failure to create the writer propagates.
        ''' </summary>
        Public Sub SaveXMLFile(myFile1 As String)

            Try
                My.Computer.FileSystem.DeleteFile(myFile1)
            Catch ex As Exception

            End Try

            Dim w As New System.Xml.XmlTextWriter(myFile1, System.Text.Encoding.UTF8)

            w.WriteStartDocument(True)
            WriteToXML(w)
            w.WriteEndDocument()
            w.Close()

        End Sub
        ''' <summary>
        ''' Resets IsCalculated, then reads every node that ReturnXmlNodeList finds at root
        ''' "/MapData" into this instance. If there are several, later nodes overwrite fields set by
        ''' earlier ones.
        ''' </summary>
        Public Sub GetFromXML(ByRef WorkingDir As String)
            Dim xNODE As System.Xml.XmlNode
            Dim myxnodelist As Xml.XmlNodeList

            IsCalculated = False
            myxnodelist = ReturnXmlNodeList(WorkingDir, "/MapData")
            For Each xNODE In myxnodelist
                ReadXML(xNODE)
            Next
        End Sub
        ''' <summary>
        ''' Wraps the MapData element in a "GeneralMapData" root with ID "PLAN", the shape
        ''' readTrainsXMLString expects. Any writer error returns "" instead of a partial string.
        ''' </summary>
        Public Shared Function writeToXMLString(ByRef M As MapReference) As String

            Dim stringwriter As Text.StringBuilder = New Text.StringBuilder

            Try
                Dim xmlsettings As New Xml.XmlWriterSettings
                xmlsettings.Indent = True
                xmlsettings.IndentChars = vbTab
                xmlsettings.Encoding = New System.Text.UTF8Encoding

                Dim xwriter As Xml.XmlWriter = Xml.XmlWriter.Create(stringwriter, xmlsettings)
                xwriter.WriteStartElement("GeneralMapData")
                xwriter.WriteAttributeString("ID", "PLAN")
                M.WriteToXML(xwriter)

                xwriter.WriteEndElement()
                xwriter.Flush()
                xwriter.Close()
            Catch ex As Exception
                Return ""

            End Try


            Return stringwriter.ToString

        End Function
        ''' <summary>
        ''' Parses a string made by writeToXMLString. Each MapData child replaces the caller's M
        ''' with a fresh MapReference, so with several children the last one wins. Fields absent
        ''' from the XML keep constructor defaults, not M's old values.
        ''' </summary>
        Public Shared Function readTrainsXMLString(ByRef xml As String, ByRef M As MapReference) As Boolean

            Try
                Dim stringreader As System.IO.StringReader = New System.IO.StringReader(xml)
                Dim xreader As Xml.XmlReader = System.Xml.XmlReader.Create(stringreader)
                Dim xdoc As Xml.XmlDocument = New Xml.XmlDocument
                xdoc.Load(xreader)

                Dim xnodelist As Xml.XmlNodeList = xdoc.SelectNodes("/GeneralMapData")
                For Each xnode As Xml.XmlNode In xnodelist
                    Select Case xnode.LocalName
                        Case "GeneralMapData"
                            For Each xn As Xml.XmlNode In xnode.ChildNodes
                                Select Case xn.LocalName
                                    Case "MapData"
                                        M = New MapReference
                                        M.ReadXML(xn)

                                End Select

                            Next
                    End Select

                Next
                ' Returns True even when no MapData child was found, leaving M unchanged. Parse
                ' errors, including bad numbers in ReadXML, return False.
                xreader.Close()


            Catch ex As Exception
                Return False
            End Try
            Return True

        End Function
        ''' <summary>
        ''' Element names must match the Case labels in ReadXML; MapImageIsVisible is stored as
        ''' "IsVisible". CStr formats with the current culture, as ReadXML's CDbl parses with it, so
        ''' a file is read back correctly only under matching culture settings.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, Optional ByVal GENNAME As String = "MapData")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "PLAN")
            w.WriteElementString("Address", Address)
            w.WriteElementString("Street", Street)
            w.WriteElementString("City", City)
            w.WriteElementString("State", State)
            w.WriteElementString("zipCode", zipCode)
            w.WriteElementString("Country", Country)
            w.WriteElementString("QueryAddress", QueryAddress)
            w.WriteElementString("RefTheta", CStr(RefTheta))
            w.WriteElementString("RefLongitude", CStr(RefLongitude))
            w.WriteElementString("RefLatitude", CStr(RefLatitude))
            w.WriteElementString("RefZoomLevel", CStr(RefZoomLevel))
            w.WriteElementString("RefZm", CStr(RefZm))
            w.WriteElementString("MapType", MapType)
            w.WriteElementString("MapSourceType", CStr(MapSourceType))
            w.WriteElementString("MapProvider", MapProvider)
            w.WriteElementString("IsVisible", CStr(MapImageIsVisible))
            w.WriteElementString("MapExists", CStr(MapExists))
            w.WriteElementString("HasRefCoord", CStr(HasRefCoord))
            w.WriteElementString("RefX", CStr(RefX))
            w.WriteElementString("RefY", CStr(RefY))
            w.WriteElementString("MapGetHeight", CStr(MapGetHeight))
            w.WriteElementString("MapGetWidth", CStr(MapGetWidth))
            w.WriteElementString("UsePaidGoogleKey", CStr(UsePaidGoogleKey))
            w.WriteElementString("EPSGCODE", EPSGCODE)

            w.WriteEndElement()


        End Sub
        ''' <summary>
        ''' Saves nothing unless MapExists is set and Img is loaded.
        ''' </summary>
        Public Sub WriteImage(ByRef TargetFileName As String)
            If MapExists And Not Img Is Nothing Then
                Img.Save(TargetFileName)

            End If
        End Sub
        ''' <summary>
        ''' Unknown children, including whitespace text nodes, are skipped, and absent elements
        ''' leave their fields unchanged. Malformed numeric or boolean text throws from CDbl, CInt
        ''' or CBool, and any fields already set keep their new values.
        ''' </summary>
        Public Sub ReadXML(ByRef x2 As Xml.XmlNode)

            For Each xn As Xml.XmlNode In x2.ChildNodes

                Select Case xn.LocalName

                    Case "Address" : Address = xn.InnerText
                    Case "Street" : Street = xn.InnerText
                    Case "City" : City = xn.InnerText
                    Case "State" : State = xn.InnerText
                    Case "zipCode" : zipCode = xn.InnerText
                    Case "Country" : Country = xn.InnerText
                    Case "QueryAddress" : QueryAddress = xn.InnerText
                    Case "RefTheta" : RefTheta = CDbl(xn.InnerText)
                    Case "RefLongitude" : RefLongitude = CDbl(xn.InnerText)
                    Case "RefLatitude" : RefLatitude = CDbl(xn.InnerText)
                    Case "RefZoomLevel" : RefZoomLevel = CDbl(xn.InnerText)
                    Case "RefZm" : RefZm = CDbl(xn.InnerText)
                    Case "MapType" : MapType = xn.InnerText
                    Case "MapSourceType" : MapSourceType = CInt(xn.InnerText)
                    Case "MapProvider" : MapProvider = xn.InnerText
                    Case "IsVisible" : MapImageIsVisible = CBool(xn.InnerText)
                    Case "MapExists" : MapExists = CBool(xn.InnerText)
                    Case "HasRefCoord" : HasRefCoord = CBool(xn.InnerText)
                    Case "RefX" : RefX = CDbl(xn.InnerText)
                    Case "RefY" : RefY = CDbl(xn.InnerText)
                    Case "MapGetHeight" : MapGetHeight = CInt(xn.InnerText)
                    Case "MapGetWidth" : MapGetWidth = CInt(xn.InnerText)
                    Case "UsePaidGoogleKey" : UsePaidGoogleKey = CBool(xn.InnerText)
                    Case "EPSGCODE" : EPSGCODE = xn.InnerText


                End Select
            Next

        End Sub


        ''' <summary>
        ''' Returns the first line of GoogleAPI.txt in MapDirectory, or "" when the file is missing
        ''' or reading fails. File number 195 is closed first in case an earlier call left it open.
        ''' </summary>
        Public Shared Function GetGoogleAPIfromFile() As String
            Dim sINPUT As String = ""
            If My.Computer.FileSystem.FileExists(MapDirectory & "GoogleAPI.txt") Then
                Try
                    FileClose(195)
                    FileOpen(195, MapDirectory & "GoogleAPI.txt", OpenMode.Input)
                    sINPUT = LineInput(195)
                    FileClose(195)
                Catch ex As Exception

                End Try

            End If
            Return sINPUT

        End Function
        ''' <summary>
        ''' Always removes any existing key file first, so passing "" clears the saved key. Writing
        ''' uses the same fixed file number 195 as the reader, and errors there propagate.
        ''' </summary>
        Public Shared Sub SaveGoogleAPItoFile(ByRef MyKey As String)

            If My.Computer.FileSystem.FileExists(MapDirectory & "GoogleAPI.txt") Then
                Try
                    My.Computer.FileSystem.DeleteFile(MapDirectory & "GoogleAPI.txt")
                Catch ex As Exception

                End Try
            End If

            If MyKey <> "" Then

                FileClose(195)
                FileOpen(195, MapDirectory & "GoogleAPI.txt", OpenMode.Output)
                PrintLine(195, MyKey)
                FileClose(195)
            End If
        End Sub
        Public Function ResolveGoogleMapURL(ByRef myurl As String) As Boolean

            Dim i1 As Integer
            Dim i2 As Integer
            i1 = myurl.IndexOf("@")
            Dim result As Boolean
            If i1 >= 0 Then
                i2 = myurl.IndexOf("z", i1)
                If i1 < 0 Or i2 < 0 Then
                    result = False
                Else
                    i1 += 1
                    Dim ValueString As String = myurl.Substring(i1, i2 - i1 + 1)
                    i1 = 0
                    Dim sLat As String = GetTextToCharNew(ValueString, i1, CChar(","))
                    Dim sLng As String = GetTextToCharNew(ValueString, i1, CChar(","))
                    Dim sZl As String = GetTextToCharNew(ValueString, i1, CChar("z"))
                    Try
                        RefLatitude = CDbl(sLat)
                        RefLongitude = CDbl(sLng)
                        RefZoomLevel = CDbl(sZl)
                        result = True
                    Catch ex As Exception
                        result = False
                    End Try
                End If
            End If
            Return result

        End Function
        ' Zoom base level is 2^0 which renders the entire map at a scale of 256 x 256 pixels
        '  i.e (global X,Y coordinate scale level 0 r

        Public Function GetLatLongFromPixel(ByRef xPixel As Integer, ByRef yPixel As Integer, ByRef XimgLeft As Integer, ByRef YimgTop As Integer, ByRef imgWidth As Integer, ByRef ImgHeight As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef imgScl As Double) As Dpoint
            'converts mouse pixel coordinate into Lat-Long points
            'Return Coordinate as per google-map convention
            'Note that X is used for Lat(Y) and Y is used for Lng(X)
            'imgX, imgY the coordinate of the top left corner of Image in Page coordinate (Pixel)
            'imageWidth and imageHeight are respectively the with and height of screen in pixel coordinate
            'Xo, yo are the g_xorg and g_yorg in page coordinate
            'Img Scl   is the scaleLevel to the Image (it is different from the graphics scale level 
            'all coordinates are in Page coordinate
            'Xo, yo,is not needed here because the g_org is zero

            'find the center point in global X,Y coordinate based on current Image dimension and location
            'the center of Image in page coordinate (pixels)
            Dim imagex As Double = XimgLeft + (imgWidth * imgScl) / 2
            Dim imagey As Double = YimgTop + (ImgHeight * imgScl) / 2

            'the off set is in page coordinate(pixel)
            Dim OffSetX As Double = xPixel - imagex
            Dim OffSetY As Double = yPixel - imagey

            'but have to convert into image coordinate, where one pixel in graphics is 1*imgScl in Image coordinate
            OffSetX *= (1 / imgScl)
            OffSetY *= (1 / imgScl)


            'need zoom level, center in LatLong. need center in image coordinates
            'center of the world coordinate at a zoom level N is given by 2^N 256/2
            Dim MyScale As Double = 1 << RefZoomLevel   '2^N
            Dim theta As Double = -RefTheta
            Dim LAT1 As Double = RefLatitude
            Dim Long1 As Double = RefLongitude

            Dim p1 As New Dpoint
            p1.X = LAT1
            p1.Y = Long1
            Dim xy0 = LatLngToXY(p1)
            Dim pix0 = XYtoPixel(xy0, MyScale)
            'we are rotating around pix0
            Dim pr As New Dpoint
            pr.X = pix0.X + (OffSetX)
            pr.Y = pix0.Y + (OffSetY)

            ' Rotates the offset by theta around the reference pixel, overriding the unrotated pr
            ' just set.
            pr.X = (pix0.X) + (OffSetX * Math.Cos(theta) + OffSetY * Math.Sin(theta))
            pr.Y = (pix0.Y) + (OffSetY * Math.Cos(theta) - OffSetX * Math.Sin(theta))

            Dim xy As Dpoint = PixelToXY(pr, CLng(MyScale))
            Dim LL = XYToLngLat(xy, TILE_SIZE)

            Return LL

        End Function
        ''' <summary>
        ''' Web Mercator forward projection onto 0..TILE_SIZE, reading X as latitude and Y as
        ''' longitude. siny is clamped so that the log stays finite near the poles. Latitude 0 and
        ''' longitude 90 give (192, 128).
        ''' </summary>
        Private Function LatLngToXY(ByVal latLng As Dpoint) As Dpoint
            Dim siny As Double = Math.Sin((latLng.X * Math.PI) / 180)
            siny = Math.Min(Math.Max(siny, -0.9999), 0.9999)

            Dim p As New Dpoint
            p.X = TILE_SIZE * (0.5 + latLng.Y / 360)
            p.Y = TILE_SIZE * (0.5 - Math.Log((1 + siny) / (1 - siny)) / (4 * Math.PI))
            Return p
        End Function
        ''' <summary>
        ''' Inverse of LatLngToXY. It returns X = latitude and Y = longitude, and the TILE_SIZE
        ''' parameter shadows the field. Y = 128 gives income 0, y = e^0 = 1, efak 0 and latitude 0.
        ''' </summary>
        Function XYToLngLat(ByVal XY As Dpoint, ByRef TILE_SIZE As Double) As Dpoint
            'Global google future complicated projection
            ' As computed we need to flip X with Y
            ' Note that in these conversion we have only unscaled value
            ' The x axis in the google Projection is the degree North
            ' but the Y axis is the East-West
            'convert XY to LAT-LNG
            Dim Deg_y_offset As Double = 360 * (XY.X / TILE_SIZE - 0.5)
            Dim yPixel As Double = (XY.Y)
            Dim income As Double = (0.5 - yPixel / TILE_SIZE)
            Dim frak As Double = 4 * Math.PI * income
            Dim y As Double = Math.Exp(frak)
            Dim efak As Double = ((y - 1) / (y + 1))
            Dim xasin As Double = Math.Asin(efak)
            Dim deg_x_offset As Double = 180 * xasin / PI

            Dim w As New Dpoint
            w.X = deg_x_offset
            w.Y = Deg_y_offset
            Return w
        End Function
        ''' <summary>
        ''' Flooring drops the fraction, so PixelToXY recovers the world point only to within one
        ''' pixel at that scale.
        ''' </summary>
        Private Function XYtoPixel(ByVal XY As Dpoint, ByVal scale As Double) As Dpoint
            Dim p As New Dpoint
            p.X = Math.Floor(XY.X * scale)
            p.Y = Math.Floor(XY.Y * scale)
            Return p
        End Function
        Private Function PixelToXY(ByVal pixel As Dpoint, ByVal scale As Long) As Dpoint
            'scale is the globalscale level (Number)
            Dim p As New Dpoint
            p.X = pixel.X / scale
            p.Y = pixel.Y / scale
            Return p
        End Function

        ''' <summary>
        ''' Appends streetAddress to the geocode request without encoding, so it must already be in
        ''' URL form. DataSet.ReadXml builds the "result", "geometry" and "location" tables, linked
        ''' by generated result_id and geometry_id columns. The first result's location columns 0
        ''' and 1 are taken as latitude and longitude. With no "result" table it returns False, and
        ''' network errors throw.
        ''' </summary>
        Public Shared Function GoogleAddressToLatLong(ByRef streetAddress As String, ByRef latitudeRef As Double, ByRef longitudeRef As Double, ByRef ApiKey As Object) As Boolean

            Const APIRequestBase As String = "https://maps.google.com/maps/api/geocode/xml?address="

            Using myUrlResponse As System.Net.WebResponse = CType(System.Net.WebRequest.Create(APIRequestBase & streetAddress & "&sensor=false&key=" &
                                                                                               ApiKey).GetResponse(), System.Net.HttpWebResponse)

                Using myResponseStream As New System.IO.StreamReader(myUrlResponse.GetResponseStream,
                                                                     System.Text.Encoding.UTF8)
                    Dim GeoCodeDS As New DataSet
                    GeoCodeDS.ReadXml(myResponseStream)

                    If GeoCodeDS.Tables.Contains("result") Then
                    For Each d As DataRow In GeoCodeDS.Tables("result").Rows
                        Dim GeometryID As String = GeoCodeDS.Tables("geometry").
                                                    Select("result_id = " & d("result_id").ToString)(0)("geometry_id").ToString
                        Dim locationRow As DataRow = GeoCodeDS.Tables("location").
                                                     Select("geometry_id = " & GeometryID)(0)
                        longitudeRef = CDbl(locationRow(1))
                        latitudeRef = CDbl(locationRow(0))
                        Return True
                    Next d
                    End If
                End Using
            End Using
            Return False

        End Function

        ''' <summary>
        ''' Ground length per pixel at a zoom level: cos(lat) * 2 * PI * 6378137 / (256 * 2^zoom).
        ''' At latitude 0 and zoom 0 that is about 156,543 m. The feet branch uses a different
        ''' denominator.
        ''' </summary>
        Public Shared Function PixelScaleGMAP(ByRef LATITUDE As Double, ByRef zoomLevel As Double, ByRef MyI As ProjectInformation) As Double

            Dim myScale As Double
            If MyI.UnitSystem = 1 Then
                myScale = Cos(LATITUDE * PI / 180) * 2 * PI * 6378137 / (78.0288 * 2 ^ zoomLevel)
            Else
                myScale = Cos(LATITUDE * PI / 180) * 2 * PI * 6378137 / (256 * 2 ^ zoomLevel)
            End If
            Return myScale

        End Function
        ''' <summary>
        ''' Returns 10020 * 1000 / 90 per degree, so 1 degree gives about 111,333.3 m, multiplied by
        ''' 3.28084 for feet.
        ''' </summary>
        Public Shared Function LatitudeToLength(ByRef LATITUDE As Double, ByRef MyI As ProjectInformation) As Double

            Dim L As Double
            L = 10020 * LATITUDE * 1000 / 90
            If MyI.UnitSystem = 1 Then L = L * 3.28084
            LatitudeToLength = L
            Return L
        End Function
        ''' <summary>
        ''' Converts feet with ft_m first. 111,111.1 m gives 90 * 111111.1 / 10,000,000, which is
        ''' about 1 degree.
        ''' </summary>
        Public Shared Function DistanceToLatitude(ByRef L As Double, ByRef MyI As ProjectInformation) As Double
            Dim LL = L
            If MyI.UnitSystem = 1 Then LL = LL * ft_m
            Return 90 * (LL) / 10000000

        End Function
        ''' <summary>
        ''' S is a cubic in the absolute latitude in radians, switching coefficients above 0.75 rad.
        ''' At latitude 0, S = 10467.3, so 1 degree of longitude gives 10467.3 * 1000 / 90, about
        ''' 116,303 m.
        ''' </summary>
        Public Shared Function LongitudeToLength(ByRef LONGITUDE As Double, ByRef MyI As ProjectInformation, ByRef LAT As Double) As Double

            Dim L As Double, S As Double, CL As Double
            S = Abs(LAT)
            CL = RAD(S)

            S = -924.95 * (CL ^ 3) - 1889.6 * (CL ^ 2) - 2232.7 * CL + 10467.3
            If CL > 0.75 Then S = -1331.94 * (CL ^ 3) - 1472.64 * (CL ^ 2) - 2327.95 * CL + 10467.3

            L = S * LONGITUDE * 1000 / 90
            If MyI.UnitSystem = 1 Then
                L = L * 3.28084
            End If

            Return L

        End Function
        ''' <summary>
        ''' LONGITUDE holds the latitude in radians here. Circumf is the ellipsoid length of one
        ''' degree of longitude at that latitude. At latitude 0 it is PI * 6378137 / 180, about
        ''' 111,319.5 m, so L = 1000 gives about 0.008983 degrees.
        ''' </summary>
        Public Shared Function DistanceToLongitudeDifferenceDegrees(ByRef LAT As Double, ByRef L As Double, ByRef MyI As ProjectInformation) As Double

            Dim LONGITUDE As Double, Circumf As Double


            LONGITUDE = Mod_Math.RAD(LAT)
            Dim RadiusEq As Double = 6378137
            Circumf = PI * RadiusEq * Cos(LONGITUDE) / (180 * Sqrt(1 - 0.00669437999014 * (Sin(LONGITUDE)) ^ 2))
            If MyI.UnitSystem = 1 Then
                Circumf *= 3.280839895013123
            End If
            Return L / Circumf

        End Function
        ''' <summary>
        ''' Returns the offset of the point from the reference point in zoom-0 world units
        ''' (0..TILE_SIZE), not in meters, with Y growing southward. With a reference at 0,0,
        ''' longitude 90 and latitude 0 give X = 64 and Y = 0. MyZ is passed through unchanged.
        ''' </summary>
        Public Function ToNode3D(ByRef xLNG As Double, ByRef yLAT As Double, ByRef MyI As ProjectInformation, ByVal MyZ As Double) As Node3D

            Dim G As New Dpoint
            G.X = RefLatitude
            G.Y = RefLongitude
            Dim refPoint As Dpoint = LatLngToXY(G)
            Dim PP As Dpoint = LatLngToXY(New Dpoint With {.X = yLAT, .Y = xLNG})

            Dim DX As Double = PP.X - refPoint.X
            Dim DY As Double = PP.Y - refPoint.Y


            Return New Node3D With {.X = DX, .Y = DY, .Z = MyZ}

        End Function

    End Class

    ''' <summary>
    ''' Catalog address with coordinates and notes. Type_Work, Type_Home and Type_Other are instance
    ''' fields, not constants.
    ''' </summary>
    Public Class MapAddress
        'For catalog address

        Public Street As String
        Public City As String
        Public State As String
        Public Country As String
        Public ZipCode As String

        Public Latitude As Double
        Public Longitude As Double

        Public Notes As String

        Public Township As String
        Public County As String

        Public Type As Integer
        Public Type_Work As Integer = 0
        Public Type_Home As Integer = 1
        Public Type_Other As Integer = 2

        ''' <summary>
        ''' Replaces the caller's m with a new object. Township and County are not copied and stay
        ''' Nothing.
        ''' </summary>
        Public Sub copyTo(ByRef m As MapAddress)

            m = New MapAddress
            m.Street = Street
            m.City = City
            m.State = State
            m.Country = Country
            m.ZipCode = ZipCode
            m.Latitude = Latitude
            m.Longitude = Longitude
            m.Type = Type
            m.Notes = Notes
        End Sub
        ''' <summary>
        ''' Element names must match ReadXML's Case labels. Township and County are not written.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)

            x.WriteStartElement("MapAddress")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Street", Street)
            x.WriteElementString("State", State)
            x.WriteElementString("City", City)
            x.WriteElementString("Country", Country)
            x.WriteElementString("ZipCode", ZipCode)
            x.WriteElementString("Latitude", CStr(Latitude))
            x.WriteElementString("Longitude", CStr(Longitude))
            x.WriteElementString("Type", CStr(Type))
            x.WriteElementString("Notes", Notes)
            x.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Unknown or missing children leave fields unchanged, and malformed Latitude, Longitude or
        ''' Type text throws from the conversion.
        ''' </summary>
        Public Sub ReadXML(ByRef x1 As Xml.XmlNode)

            For Each xn As Xml.XmlNode In x1.ChildNodes
                Select Case xn.LocalName
                    Case "Street" : Street = xn.InnerText
                    Case "State" : State = xn.InnerText
                    Case "City" : City = xn.InnerText
                    Case "Country" : Country = xn.InnerText
                    Case "ZipCode" : ZipCode = xn.InnerText
                    Case "Latitude" : Latitude = CDbl(xn.InnerText)
                    Case "Longitude" : Longitude = CDbl(xn.InnerText)
                    Case "Type" : Type = CInt(xn.InnerText)
                    Case "Notes" : Notes = xn.InnerText
                End Select
            Next
        End Sub

    End Class


End Module
