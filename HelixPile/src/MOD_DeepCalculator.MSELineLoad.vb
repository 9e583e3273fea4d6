Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Factored horizontal force of a line load on the MSE facing that the reinforcement at
        ''' elevation Zr carries (tributary-area method of the simplified/coherent MSE design: each
        ''' layer takes the facing loads acting within its zone, from MyW.RES.EL(iA) down to
        ''' MyW.RES.EL(ib)). A load on a zone boundary goes to the layer above; the top layer
        ''' (no layer above) also takes loads above its zone, and the lowest layer (no layer below)
        ''' those on its bottom limit. Returns 0 when the load acts outside the zone.
        ''' </summary>
        Public Shared Function DetermineLineLoadOnMSEreinf(ByRef MyN As Integer, ByRef L As MOD_LineLoads.LineLoad, ByRef locI As Integer, ByRef ST As Stage,
                                                           ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode,
                                                           ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                                           ByRef EchoString As String, ByVal MySpaceS As String, ByRef MyW As WallResults,
                                                           ByVal iA As Integer, ByVal ib As Integer, ByVal Zr As Double,
                                                           ByVal HasLayerAbove As Boolean, ByVal EL_Above As Double,
                                                           ByVal HasLayerBelow As Boolean, ByVal EL_Below As Double) As Double
            Dim Z As Double = L.Z(MyN)
            Dim zTop As Double = Math.Max(MyW.RES.EL(iA), MyW.RES.EL(ib))
            Dim zBot As Double = Math.Min(MyW.RES.EL(iA), MyW.RES.EL(ib))
            Dim inZone As Boolean = (Z < zTop Or (Z = zTop And Not HasLayerAbove)) And (Z > zBot Or (Z = zBot And Not HasLayerBelow))
            If Not HasLayerAbove AndAlso Z > zTop Then inZone = True
            If Not inZone Then Return 0.0#
            Dim idx As Integer = DS.LineLoads.IndexOf(L)
            Dim LF As Double = LoadFactor_LineLoad(MyN, L, idx, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
            Return LF * L.Px(MyN)
        End Function

    End Class
End Module
