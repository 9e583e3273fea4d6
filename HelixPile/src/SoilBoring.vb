''' <summary>
''' Soil profile attached to a LORNETIA pile group (PilegroupLORNETIA.SoilBoring). The group model
''' only carries the reference; no member is read.
''' </summary>
Public Class SoilBoring
End Class
