' Declares the fields of FRM_Main that hold the controls grouped under the HOME ribbon region: tab
' pages, ribbon groups, buttons, split buttons, labels, a panel, a combo box and a drop-down, all
' Elegant.Ui types. No field is initialised here, so each stays Nothing, and its Handles-bound
' handlers stay inactive, until an instance is assigned. Option Strict Off covers only this file,
' so late binding and implicit narrowing conversions are allowed in it.
Option Strict Off
Option Explicit On

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

#Region "Ribbon : HOME"

    ''' <summary>
    ''' Every control here is declared WithEvents so that handlers in other parts of FRM_Main can
    ''' bind to it with Handles clauses. Those handlers attach only when a control is assigned to
    ''' its field. Assigning a different instance later detaches them from the old control and
    ''' attaches them to the new one.
    ''' </summary>
    Private WithEvents RibbonGroupPanel19 As Elegant.Ui.RibbonGroup

    Private WithEvents BTN_MoveModel As Elegant.Ui.Button

    Private WithEvents btnDesignSectionInfo As Elegant.Ui.Button

    ''' <summary>
    ''' The order of these declarations has no effect on where controls appear on the ribbon or on
    ''' the order in which events fire.
    ''' </summary>
    Private WithEvents panelLocale As Elegant.Ui.RibbonGroup
    Private WithEvents listMeasurementUnits As Elegant.Ui.ComboBox
    Private WithEvents RibbonGroupPanel1 As Elegant.Ui.RibbonGroup
    Private WithEvents btnSettings As Elegant.Ui.Button
    Private WithEvents RibbonTabPage2 As Elegant.Ui.RibbonTabPage
    Private WithEvents RibbonGroup8 As Elegant.Ui.RibbonGroup

    ''' <summary>
    ''' The field is typed SplitButton, not Button. With Option Strict Off, assigning a plain Button
    ''' here still compiles but throws InvalidCastException at run time.
    ''' </summary>
    Private WithEvents BTN_CPT As Elegant.Ui.SplitButton


    Private WithEvents RibbonGroup11 As Elegant.Ui.RibbonGroup
    Private WithEvents RibbonGroup12 As Elegant.Ui.RibbonGroup
    Private WithEvents SPLT_Materials As Elegant.Ui.SplitButton

    Private WithEvents RibbonTabPage_Analysis As Elegant.Ui.RibbonTabPage
    Private WithEvents RibbonGroupPanel7 As Elegant.Ui.RibbonGroup
    Private WithEvents RBTN_EditBoring2 As Elegant.Ui.Button
    Private WithEvents BTN_CustomLayers As Elegant.Ui.SplitButton
    Private WithEvents RibbonGroup16 As Elegant.Ui.RibbonGroup
    ''' <summary>
    ''' WithEvents turns each field into a property whose setter rewires handlers. Even this
    ''' separator, panel and these labels go through that setter whenever they are assigned.
    ''' </summary>
    Private WithEvents Separator6 As Elegant.Ui.Separator
    Private WithEvents Panel8 As Elegant.Ui.Panel
    Private WithEvents Label8 As Elegant.Ui.Label
    Private WithEvents LAB_W_L As Elegant.Ui.Label
    Private WithEvents btnWater As Elegant.Ui.SplitButton
    Private WithEvents RibbonGroupPanel18 As Elegant.Ui.RibbonGroup
    Private WithEvents ButtonGroup3 As Elegant.Ui.ButtonGroup
    Private WithEvents btnEditSection As Elegant.Ui.Button
    Private WithEvents btnDesignSectionView As Elegant.Ui.Button
    Private WithEvents btnDesignSectionAdd As Elegant.Ui.Button
    Private WithEvents btnDeleteSection As Elegant.Ui.Button
    Private WithEvents btnMoveUp As Elegant.Ui.Button
    Private WithEvents btnMoveDown As Elegant.Ui.Button
    Private WithEvents buttonAddBlankDS As Elegant.Ui.Button
    Private WithEvents btnCalcSelected As Elegant.Ui.Button
    Private WithEvents btnCalcAll As Elegant.Ui.Button
    Private WithEvents btnMaterialConcrete As Elegant.Ui.Button
    Private WithEvents btnSteel As Elegant.Ui.Button
    Private WithEvents RibbonTab_Settings As Elegant.Ui.RibbonTabPage
    Private WithEvents RibbonGroup_Loads As Elegant.Ui.RibbonGroup
    Private WithEvents BTN_EditLoads As Elegant.Ui.Button


    Private WithEvents RibbonGroup29 As Elegant.Ui.RibbonGroup
    Private WithEvents RBTN_SCODES_EDIT As Elegant.Ui.SplitButton
    Private WithEvents LABEL_SOILCODE As Elegant.Ui.Label
    Private WithEvents RibbonDrop_SCODE As Elegant.Ui.DropDown
    Private WithEvents BTN_SCODES_GEN_AASHTO2010 As Elegant.Ui.Button
#End Region

End Class
