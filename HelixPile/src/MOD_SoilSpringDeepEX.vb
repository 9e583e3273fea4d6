Module MOD_SoilSpringDeepEX
    ''' <summary>
    ''' This structure includes the informations for DeepEX soil springs This should be used in real time 
    ''' application by referencing this record only once, since this is designed to store and change values rapidly
    ''' </summary>
    Structure SoilSpring
        ''' <summary>
        ''' Assigning a SoilSpring copies Z, Index, DIR, fDM7, SvMin and SvMax by value. Every array
        ''' field still refers to the same array, so element edits through a copy reach the original
        ''' while scalar edits do not.
        ''' </summary>
        Dim Z As Double
        Dim IsActive() As Boolean
        Dim Index As Integer
        'Dir has sign, 1 means X-dir toward positive xn direction, -1 means X-dir toward negative xn direction
        'Dir has sign 2 means Z-dir toward positive zn direction,-2 means Z-dir toward negative zn direction
        'Dir will be deleted in future versions for safety reasons, the system needs to understand the sense of limit 
        'test from a and b angle in force-displacement relationship. if angle a of the point is less than Pi Angle then +X Direction
        'will be in compression, and in case of -X, -X will be in compression. +X in active and -x is in passive case.
        'D = a <Pi = X is positive , Xu is negative
        'D = aЪPi = Xu is positive, X bis negative
        'Slope angle, beta, is only in the range Ъ-Pi/2< b < Pi/2 in geotechnical problems
        'Orientation of beta has an effect on the strength of the soil
        'For Example if Beta is positive then X is compressive, and X is tensile, the compressive force is on the active side
        'If Beta is negative then X is tensile and X is compressive. The compressive force is in the passive side.
        'Angle of attack on the deep foundation while it is pushing toward positive x direction or pulling toward -x direction is Pi-Beta
        'In case of pulling from negative x-direction to the positive x direction(Toward -X) the angle of force is -Beta.
        'Accepted < a < 3Pi, Accepted < b < Pi
        Dim DIR As Double
        Dim SoilType() As Integer
        Dim InitialUndrained() As Boolean
        Dim SoilIndex() As Integer
        Dim LayerIndex() As Integer
        Dim k() As Double
        Dim e50() As Double
        Dim Fr() As Double
        Dim c() As Double
        Dim Bond() As Double
        Dim gT() As Double
        Dim gD() As Double
        Dim Kur() As Double
        Dim fDM7 As Double
        Dim kLinA() As Double
        Dim kLinP() As Double
        Dim b() As Double
        Dim bA() As Double
        Dim bP() As Double
        Dim Sa() As Double
        Dim SaNoFriction() As Double
        Dim So() As Double
        Dim Sp() As Double
        Dim Sv() As Double
        Dim Sht() As Double
        Dim tf() As Double
        Dim tfDES() As Double
        Dim tfTension() As Double
        Dim tfTensionDES() As Double
        Dim OCR() As Double
        Dim Ko() As Double

        Dim IsSubmerged() As Boolean
        Dim R() As Double
        Dim R0() As Double
        Dim Rmin() As Double
        Dim Rmax() As Double
        Dim x() As Double
        Dim x0() As Double
        Dim xMax() As Double
        Dim xMin() As Double
        Dim SvMin As Double
        Dim SvMax As Double
        Dim Kx() As Double
        Dim Tshear_A() As Double
        Dim Tshear_P() As Double

    End Structure
End Module
