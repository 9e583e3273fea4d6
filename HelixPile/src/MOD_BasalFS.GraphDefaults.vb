Imports HelixPile.MODgraphs
Partial Module MOD_BasalFS
    ''' <summary>
    ''' Default look of a factor-of-safety graph whose X axis runs over items Nfirst..Nlast: black axes, gray
    ''' major and light gray minor grids, auto scale, linear axes, Y from 0 (FS 1 range) upwards. Callers then
    ''' set titles, ranges and log/reversed axes of their own plot.
    ''' </summary>
    Public Sub DefaultSlurryFSGraphSettings(ByRef G As GraphSetting, ByVal Nfirst As Integer, ByVal Nlast As Integer)
        G.XaxisPen = New Drawing.Pen(Drawing.Color.Black, 1)
        G.YaxisPen = New Drawing.Pen(Drawing.Color.Black, 1)
        G.MajorGridPenX = New Drawing.Pen(Drawing.Color.Gray)
        G.MajorGridPenY = New Drawing.Pen(Drawing.Color.Gray)
        G.MinorGridPenX = New Drawing.Pen(Drawing.Color.LightGray)
        G.MinorGridPenY = New Drawing.Pen(Drawing.Color.LightGray)
        G.TickSizeX = 10
        G.TickSizeY = 10
        G.UseAutoScaleX = True
        G.UseAutoScaleY = True
        G.UseMajorGridX = True
        G.UseMajorGridY = True
        G.UseMinorGridX = False
        G.UseMinorGridY = True
        G.LogScaleX = False
        G.ReverseY = False
        G.Xmin = Nfirst
        G.Xmax = Math.Max(Nlast, Nfirst + 1)
        G.MajorGridX = 1
        G.MinorGridX = 0.5
        G.Ymin = 0
        G.Ymax = 2
        G.MajorGridY = 0.5
        G.MinorGridY = 0.1
        G.Xtitle = ""
        G.Ytitle = "FS"
    End Sub
End Module
