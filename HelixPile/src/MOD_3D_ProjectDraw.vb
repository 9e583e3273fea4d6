' Declares Boolean switches as module-level fields and as Shared fields of a nested partial class,
' so each has one value for the whole program rather than one per instance.
Imports HelixPile.InputsModule
Imports HelixPile.BaseModule
Imports HelixPile.MainModule
Imports HelixPile.DataConnection
Imports HelixPile.PileModule
Imports HelixPile.LoadModule
Imports HelixPile.CalculationModule
Imports HelixPile.InputsData
Imports HelixPile.HelpFunctions
Imports HelixPile.DirectShapeFiles
Partial Module MOD_3D_ProjectDraw
    Public D3_ShowAllLevels As Boolean = False
    Public D3_ShowBlackWhite As Boolean = False

Partial Public Class ProjectPlanDraw

    ''' <summary>
    ''' With no initializer, this starts as False, the Boolean default, matching the explicit False
    ''' flags beside it.
    ''' </summary>
    Public Shared ShowDebugStrutGen As Boolean
    Public Shared ShowIntersectingAnchors As Boolean = False
    Public Shared ShowIntersectingAnchorCones As Boolean = False
    ''' <summary>
    ''' This is the only flag here that starts as True.
    ''' </summary>
    Public Shared Perimeters3Dvisible As Boolean = True


End Class

End Module
