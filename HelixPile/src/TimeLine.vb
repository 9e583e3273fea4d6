''' <summary>Construction events of the project in time order (Project3D_Deep.ConstructionEvents).</summary>
Public Class TimeLine
End Class
