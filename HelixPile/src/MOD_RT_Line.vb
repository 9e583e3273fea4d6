Module MOD_RT_Line
    'CORRECTION STEP
    Structure RT_Line
        ''' <summary>
        ''' The arrays stay Nothing until the caller ReDims them. Copying this Structure copies the
        ''' array references, not the arrays, so element changes through a copy reach the original.
        ''' Nothing here ties np to any array bound.
        ''' </summary>
        Dim np As Integer
        Dim xp() As Double
        Dim yp() As Double
        Dim an() As Double      'alignment angle
        Dim xDir() As Integer
        Dim yDir() As Integer
        Dim IsAtBot() As Boolean
        Dim IsKey() As Boolean
        'Neutral soil thrust or single
        Dim EurI() As Double
        Dim EurJ() As Double
        Dim ecc() As Double
        Dim ci() As Double
        Dim cj() As Double
        Dim fri() As Double
        Dim frj() As Double

        'Neutral Pressure values
        Dim sy(,) As Double
        Dim sxi(,) As Double
        Dim sxj(,) As Double

        'Soil Pressures
        Dim st(,) As Double
        Dim sve(,) As Double
        Dim svt(,) As Double
        Dim sveb(,) As Double

        'Displacements
        Dim up(,) As Double 'The frame pile
        Dim uWave(,) As Double
        Dim uFlow(,) As Double


        'NO USED
        Dim EQx(,) As Double    'Beam shears (Not used)
        Dim EQy(,) As Double    'Beam shears (Not used)
        Dim QLx(,) As Double    'Note used
        Dim QLy(,) As Double    'Note used
        Dim qx(,) As Double     'Note used
        Dim qy(,) As Double     'Note used
        'Spring Soil Data
        Dim SoilType() As Integer
        Dim gd() As Double
        Dim gt() As Double
        Dim Kx() As Double
        Dim v() As Double
    End Structure
End Module
