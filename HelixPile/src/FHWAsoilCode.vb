''' <summary>
''' Soil code of the FHWA soil nail facing checks. MOD_SlopeStabl declares one in the facing
''' capacity routines without reading any member.
''' </summary>
Public Class FHWAsoilCode
End Class
