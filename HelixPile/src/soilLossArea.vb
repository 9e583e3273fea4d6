''' <summary>
''' Area of ground lost around a tunnel section at one stage. genericTunnelSection keeps a list per
''' stage without reading any member.
''' </summary>
Public Class soilLossArea
End Class
