' Builds a Google Static Maps URL from center, zoom, map type, size, key and marker text, then
' downloads it through GetImageFromURL, which returns a Bitmap or Nothing after showing any error.
' Shared helpers give the ground distance one map pixel covers.
Imports System.IO
Imports System.Net
Public Class APIGoogle
    Public urlPrincipal As String
    Public endereco As String
    Public Function GetMapImageURL(lat As String, lng As String, z As String, angle As String, mapType As String, ByRef SizeH As Integer, ByRef SizeW As Integer, ByRef MyKey As String, ByRef Markers As String) As Image
        Dim result As Image = Nothing

        Dim GoogleKey As String = "&size=400x400&key=YOUR_GOOGLE_MAPS_API_KEY"
        ' With a key, the size is SizeW then SizeH, so width 640 and height 480 give
        ' "&size=640x480"; otherwise it stays 400x400.
        If MyKey <> "" Then GoogleKey = "&size=" & SizeW & "x" & SizeH & "&key=" & MyKey


        Try
            Dim client As New WebClient()

            ' Markers is inserted as-is after the center, so it must already start with "&".
            Dim url As String = "https://maps.googleapis.com/maps/api/staticmap?center=" & lat & "," & lng & Markers & "&zoom=" & z & "&maptype=" & mapType & GoogleKey
            result = GetImageFromURL(url)

            client.Dispose()

        Catch ex As WebException
            MessageBox.Show(ex.Message)
        End Try


        Return result
    End Function
    Public Function GetImageFromURL(url As String) As Image
        Dim result As Image = Nothing

        Try
            If (Not String.IsNullOrWhiteSpace(url)) Then
                Using response = WebRequest.Create(url.Trim).GetResponse
                    Using Stream = response.GetResponseStream
                        Using img = Image.FromStream(Stream)
                            ' Copying into a new Bitmap keeps the image usable after the stream is
                            ' disposed.
                            result = New Bitmap(img)
                        End Using
                    End Using

                End Using

            End If
        Catch excpt As Exception
            MessageBox.Show(String.Format("An error occurred:{0}{0}{1}", vbCrLf, excpt.Message), "Exception Thrown", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return result
    End Function
    Public Shared Function GetPixelMetersPerPixel(ByRef zoomLevel As Double, ByRef latDeg As Double) As Double
        ' At zoom 0 on the equator this is 156543.03392; each zoom level halves it, and latitude
        ' 60 halves it again.
        Return 156543.03392 * Math.Cos(latDeg * Math.PI / 180) / Math.Pow(2, zoomLevel)
    End Function
    Public Shared Function GetPixelFeetPerPixel(ByRef zoomLevel As Double, ByRef latDeg As Double) As Double
        ' API Google determine la escala que corresponde a cada resolucion, segun el 
        Return 156543.03392 * Math.Cos(latDeg * Math.PI / 180) / Math.Pow(2, zoomLevel) / ft_m
    End Function

End Class
