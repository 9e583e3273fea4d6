' Holds the state of an interactive drawing control: cursor and mouse positions, drawing scales,
' which item of each kind is current, selection and dragging flags, an off-screen drawing buffer,
' and the context menus, toolbar and text boxes it shows. The Imports let members of the listed
' HelixPile modules be used without qualification. Every Dim field here is Private by default and
' starts at its type's default value (0, False or Nothing) until something assigns it.
Imports HelixPile.MOD_StripSurcharges
Imports HelixPile.MOD_PileClass
Imports HelixPile.MOD_BasicFunctions
Imports HelixPile.MOD_TextFiles
Imports HelixPile.MOD_2D_SoilLayers
Imports HelixPile.MOD_GEO
Imports HelixPile.MOD_LineLoads
Imports HelixPile.MOD_SlopeStabl


Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Positions are kept both as whole numbers (MouseCur's X and Y, Xo, Zo, Xpix, Ypix) and as
    ''' Doubles (Xcur, Zcur). Point is a structure, so MouseCur starts at (0,0) rather than Nothing.
    ''' </summary>
    Dim MouseCur As System.Drawing.Point
    Dim Xo As Integer
    Dim Zo As Integer
    Dim ZB_Tlb As Integer
    Dim Xcur As Double
    Dim Zcur As Double
    Dim Xpix As Integer
    Dim Ypix As Integer

    ''' <summary>
    ''' These scale factors start at 0.0, so any length multiplied by one before it is assigned
    ''' comes out as zero; for example, 10 times 0.0 gives 0.
    ''' </summary>
    Dim SCLLOAD As Double
    Dim SCLPLATEresults As Double
    Dim SCLlineLoad As Double

    Dim ClickIs As Integer

    ''' <summary>
    ''' These flags start as False, so no button or double-click is recorded until they are set.
    ''' </summary>
    Dim ButtonIsLeft As Boolean
    Dim ButtonIsRight As Boolean
    Dim UserDoubleClick As Boolean


    Dim CurrentBoring As Integer
    Dim CurrentSupport As Integer
    Dim CurrentWall As Integer
    Dim CurrentSurcharge As Integer
    Dim CurrentLineLoad As Integer
    Dim CurrentFooting As Integer
    Dim CurrentBuilding As Integer
    ''' <summary>
    ''' A BufferedGraphicsContext allocates BufferedGraphics objects such as myBuffer; drawing into
    ''' the buffer's Graphics and then calling Render puts the whole frame on screen in one step.
    ''' </summary>
    Private currentContext As BufferedGraphicsContext
    Dim CurrentItemType As Integer
    Dim CurrentItemIndex As Integer
    Dim CurrentGenMenuCommand As Integer

    Dim UserIsPressingDeleteB As Boolean

    Dim UpdateTabStagesNow As Boolean

    Dim tempSlopeSurface As SlidingSurface
    ''' <summary>
    ''' The list is declared without New, so it is Nothing until an instance is assigned; calling
    ''' Add or Count on it before then throws a NullReferenceException.
    ''' </summary>
    Dim tempSlopeSurfaceList As List(Of SlidingSurface)
    ''' <summary>
    ''' Unlike the Dim fields, which are Private, this field is Public, so code outside the class
    ''' can read and change it.
    ''' </summary>
    Public nSectionCur As Integer

    Dim limYmin As Double
    Dim limYmax As Double

    Dim doNotRepaint As Boolean

    Dim myBuffer As System.Drawing.BufferedGraphics

    ''' <summary>
    ''' These arrays have no bounds, so they are Nothing until ReDim or an assignment gives them
    ''' storage; indexing them earlier throws.
    ''' </summary>
    Dim PointSelectX() As Double
    Dim PointSelectY() As Double

    Dim SEL_T As Integer
    Dim SEL_N As Integer

    Dim SEL_i As Integer
    Dim SEL_j As Integer
    Dim SEL_k As Integer
    ''' <summary>
    ''' The drag flag starts as False, and the drag coordinates start at 0.0.
    ''' </summary>
    Dim Object_Dragging As Boolean
    Dim Object_X As Double
    Dim Object_Z As Double
    Dim TempLineLoad As LineLoad
    Dim TempSupport As Pile
    Dim tempSurcharge As Surcharge
    Dim UserIsZooming As Boolean
    Dim InitialX As Double
    Dim InitialZ As Double
    Dim tempAX As Double
    Dim tempAy As Double

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets handler methods attach through Handles clauses; assigning a new object to
    ''' one of these fields moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents DeactivateAllStages As System.Windows.Forms.MenuItem
    Friend WithEvents Menu8 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents EditBoring As System.Windows.Forms.MenuItem
    Friend WithEvents SurchargeMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_Activate As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_Deactivate As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_Edit As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_Fr As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_FromActivate As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_FromDeactivate As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_Before As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_BeforeActivate As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_BeforeDeactivate As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_AllActivate As System.Windows.Forms.MenuItem
    Friend WithEvents SUR_AllDeactivate As System.Windows.Forms.MenuItem
    Friend WithEvents LineLoadMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents LineL_Act As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_Deact As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_Edit As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_from As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_fromAct As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_fromDeact As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_beforeAct As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_beforeDeact As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_AllDeact As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_All As System.Windows.Forms.MenuItem
    Friend WithEvents LineL_AllAct As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' TBN_Snap is a button on a ToolBar; ToolBar buttons raise their clicks through the toolbar's
    ''' ButtonClick event, not through events of their own.
    ''' </summary>
    Friend WithEvents TBN_Snap As System.Windows.Forms.ToolBarButton
    Friend WithEvents TLB_Snap As System.Windows.Forms.ToolBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents VAL_1 As System.Windows.Forms.TextBox
    Friend WithEvents TEST1 As System.Windows.Forms.Label
    Friend WithEvents VAL_2 As System.Windows.Forms.TextBox
    Friend WithEvents BTN_TEST As System.Windows.Forms.Button
    Friend WithEvents TEST2 As System.Windows.Forms.Label
    Friend WithEvents VAL_3 As System.Windows.Forms.TextBox
    Friend WithEvents IMGLIST_DrawResults As System.Windows.Forms.ImageList
    Friend WithEvents IMGL_MouseIcons As System.Windows.Forms.ImageList
    Friend WithEvents TXT_EXECUTE As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_RR As System.Windows.Forms.TextBox
    Friend WithEvents CNTM_Right As System.Windows.Forms.ContextMenu
    Friend WithEvents MNU_SetLeftEL As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_SetRightEL As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_ResetGlb_Level As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_LeftBench As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_RightBench As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_LeftSlope As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_RightSlope As System.Windows.Forms.MenuItem
End Class
