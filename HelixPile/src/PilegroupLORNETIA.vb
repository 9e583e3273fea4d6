Imports DeepEx
Imports DeepEx.Connection


Public Class PilegroupLORNETIA
    Public id As Integer
    Public NumX As Integer '-- Число свай в группе по оси Х
    Public NumY As Integer '-- Число свай в группе по оси Y
    Public Sx As Double '-- Расстояние между сваями по оси Х
    Public Sy As Double '-- Расстояние между сваями по оси Y
    Public PileDiameter As Double 'Диаметр сваи
    Public pileLength As Double 'Длина сваи
    Public SlabH As Double '-- Высота расположения ростверка
    Public SlabLx As Double '--Размер ростверка по оси Х
    Public SlabLy As Double '--Размер ростверка по оси Y
    Public SoilBoring As SoilBoring


    ''' <summary>
    ''' Leaves every field at zero and SoilBoring as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Untyped parameters arrive as Object and are converted on assignment; a value that cannot
    ''' become Integer or Double throws at run time.
    ''' </summary>
    Public Sub New(NumX, numY, sx, sy, pilediameter, pilelength, H, Lx, Ly, soilboring)
        Me.NumX = NumX
        Me.NumY = numY
        Me.Sx = sx
        Me.Sy = sy
        Me.PileDiameter = pilediameter
        Me.pileLength = pilelength
        Me.SlabH = H
        Me.SlabLx = Lx
        Me.SlabLy = Ly
        Me.SoilBoring = soilboring
    End Sub

    Public Sub DefineMesh()

    End Sub


End Class
