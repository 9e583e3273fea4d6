' Holds a graph's axis, tick, grid, title and legend settings as plain public fields with no
' methods, so drawing code reads and writes them directly.
Option Explicit On
Imports System.Drawing
''' <summary>
''' Nothing is initialized here: numeric fields start at 0, Booleans at False, and Pen and String
''' fields at Nothing until a caller assigns them.
''' </summary>
Public Class GraphSettingsClass
    Public Xmax As Double, Xmin As Double, Ymax As Double, Ymin As Double, XaxisPen As Pen, YaxisPen As Pen, CrossY_X As Double, CrossX_Y As Double 'настройки для Ох
    Public ReverseX As Boolean, ReverseY As Boolean
    Public UseAutoScale As Boolean, UseAutoScaleX As Boolean, UseAutoScaleY As Boolean
    Public ScaleX As Double, ScaleY As Double
    Public ShowX As Boolean, ShowY As Boolean
    Public UseMajorTickX As Boolean, UseMinorTickX As Boolean, UseMajorTickY As Boolean, UseMinorTickY As Boolean
    Public TickSizeX As Integer, TickSizeY As Integer, TickSizeXmin As Integer, TickSizeYmin As Integer    'количество делений для шкал
    Public MajorGridX As Double, MinorGridX As Double, UseMinorGridX As Boolean, UseMajorGridX As Boolean    'параметры сетки
    Public MajorGridY As Double, MinorGridY As Double, UseMinorGridY As Boolean, UseMajorGridY As Boolean    'параметры сетки
    ''' <summary>
    ''' The class never disposes any of its Pen fields.
    ''' </summary>
    Public MinorGridPenX As Pen, MajorGridPenX As Pen 'настройки сетки
    Public MinorGridPenY As Pen, MajorGridPenY As Pen
    Public Xtitle As String, Ytitle As String
    Public ShowLegend As Boolean, LegendLocate As Integer
    Public LogScaleX As Boolean

End Class
