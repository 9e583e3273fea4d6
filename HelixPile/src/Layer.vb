Imports System.Math

Public Class Layer
    ''' <summary>
    ''' layer's top z coordinate 
    ''' </summary>
    Public zo As Single
    Public UnderWater As Boolean
    ''' <summary>
    ''' initial z inside the layer, it can correspond to zo (if the layer is not subject to successive layers) 
    ''' </summary>
    Public zi As Single
    ''' <summary>
    ''' depth of the bottom of the layer
    ''' </summary>
    Public zf As Single
    'load parameters
    ''' <summary>
    ''' z of the free surface water table
    ''' </summary>
    Public zgeor As Double ' z of the free surface water table
    ''' <summary>
    ''' bulk unit weight
    ''' </summary>
    Public gb As Single
    ''' <summary>
    ''' water unit weight
    ''' </summary>
    Public gw As Single
    ''' <summary>
    ''' initial stress works only if the layer is the uppermost 
    ''' </summary>
    Public stressZ As Single
    Public Overridable Sub inputSandAPI(gw, startingDepth, endingDepth, angle, Vstress, specificWeight, cyclic, Optional ByVal Ksub = 0)
    End Sub
    Public Overridable Sub inputClayMatlock(gw, startingDepth, endingDepth, cu, Vstress, specificWeight, J, e50, cyclic)
    End Sub
    Public Overridable Sub inputSandReese(gw, startingDepth, endingDepth, angle, Vstress, specificWeight, cyclic, Optional ByVal K = 0)
    End Sub

    Public Overridable Sub inputSiltReese(gw, startingDepth, endingDepth, angle, Cu, Vstress, specificWeight, cyclic, Optional ByVal K = 0)
    End Sub
    Public Overridable Sub inputweakRockReese(gw, startingDepth, endingDepth, qu, Vstress, specificWeight, E, RQD, krm)
    End Sub
    Public Overridable Sub inputStiffClayW(gw, startingDepth, endingDepth, cu, Vstress, specificWeight, e50, cyclic)
    End Sub
    Public Overridable Sub inputStiffClayNW(gw, startingDepth, endingDepth, cu, Vstress, specificWeight, J, e50, cyclic, Optional ByVal N = 1)
    End Sub
    ''' <summary>
    ''' Rult and both Newton searches call this, so a subclass must override it.
    ''' </summary>
    Public Overridable Function Pu(z, D, theta)

    End Function
    Public Overridable Function y50(ByRef z, D)

    End Function
    Function BottomStress()
        ' Under water, gb already holds the buoyant weight (the input sets it to the bulk weight
        ' less gw), as the layer's own stress with depth uses.
        Return stressZ - (zf - zi) * gb
    End Function

    Public Overridable Sub MaterialRecorder(materialId, ByRef z, D, L, a, Optional ByVal Pmult = 1, Optional ByVal Umult = 1)

    End Sub
    Public Overridable Sub MaterialRecorderDeepFEM(ByRef Pfem(), ByRef Ufem(), materialId, ByRef zz, D, L, a, Optional ByVal Pmult = 1, Optional ByVal Umult = 1)

    End Sub
    ''' <summary>
    ''' Trapezoidal sum of Pu between zinit and zfinal over stp equal steps.
    ''' </summary>
    Function Rult(zinit As Double, zfinal As Double, D As Double, theta As Double, Optional ByVal stp As Single = 40)
        Dim ru As Double = 0

        Dim sturu(stp - 1) As Double
        Dim stz(stp - 1) As Double

        For i As Single = 0 To stp - 1

            ' With zinit 0, zfinal 2 and stp 40, each step is 0.05 long.
            Dim zbase As Double = zinit + (zfinal - zinit) * i / stp
            Dim Znuovo As Double = zinit + (zfinal - zinit) * (i + 1) / stp

            Dim pactSpring = Pu(zbase, D, theta)

            ru += (Pu(Znuovo, D, theta) + Pu(zbase, D, theta)) * (Znuovo - zbase) / 2

            stz(i) = Znuovo
            sturu(i) = ru
        Next

        Return ru

    End Function
    Function newtonRapshon(zin As Double, zf As Double, Ru As Double, D As Double)
        Dim ptest As Double = zf
        Dim pdif As Double = Rult(zin, ptest, D, 0)
        Dim a As Double = Rult(zin, ptest, D, 0) - Ru

        ' This overload has no iteration cap and loops until the residual is within 0.001.
        While Abs(a) > 0.001

            ' The derivative of Rult with respect to its upper limit is Pu at that limit, so each
            ' Newton step divides the residual by Pu(ptest).
            Dim ddz As Double = Pu(ptest, D, 0)

            ptest -= a / ddz

            a = Rult(zin, ptest, D, 0) - Ru

        End While

        Return ptest
    End Function
    ''' <summary>
    ''' Same search, but the resistance is always integrated from z = 0.
    ''' </summary>
    Function newtonRapshon(zf As Double, Ru As Double, D As Double)

        Dim ptest As Double = zf

        Dim tstu As Double = Rult(0, ptest, D, 0)

        Dim va As Double = Rult(0, ptest, D, 0) - Ru

        Dim numit As Integer = 0

        ' Stops after 100 steps and returns the last estimate, which may not meet the 0.001
        ' tolerance.
        While Abs(va) > 0.001 And numit < 100

            Dim ddz As Double = Pu(ptest, D, 0)

            ptest -= va / ddz

            va = Rult(0, ptest, D, 0) - Ru

            numit += 1

        End While

        Return ptest
    End Function

End Class
