Partial Module GraphicsSubroutines
    ''' <summary>Moment, shear and deflection strips of a pile in the bridge (3D model) view: the same
    ''' plots as renderPlotMQdxNonFEM, drawn along the pile's global 3D stress-point coordinates.</summary>
    Friend Sub renderPlotMQdx(x, y, z, pypileres, scaleL, MyDrawMyResults, MySummary)
        renderPlotMQdxNonFEM(x, y, z, pypileres, scaleL, MyDrawMyResults, MySummary)
    End Sub
End Module
