' Computes rock-layer lateral resistance from strength, RQD, modulus and krm for the Layer base
' class. inputweakRockReese must run first, because it sets the depth range, unit weight and the
' fields that Pu and both recorders read. Pu returns only the ultimate resistance.
' MaterialRecorder writes a one-sided multilinear curve as text, and MaterialRecorderDeepFEM fills
' symmetric 21-point arrays from the same formulas. Every method measures depth as zz - zo +
' zgeor, using base-class fields.
Imports System.Linq
Public Class weakRockReese
    Inherits Layer

    Dim QuValue As Single
    Dim ar As Single
    Dim Ei As Single
    Dim krm As Single
    Sub New()

    End Sub
    Public Overrides Sub inputweakRockReese(gwater As Object, startingDepth As Object, endingDepth As Object, qu As Object, Vstress As Object, specificWeight As Object, E As Object, RQD As Object, krm As Object)
        gw = gwater
        stressZ = Vstress
        ' UnderWater is read at call time, so it must already be set when this runs.
        If UnderWater Then
            gb = specificWeight - gw
        Else
            gb = specificWeight
        End If

        zi = startingDepth
        zf = endingDepth

        Me.QuValue = qu
        If (Me.QuValue < 0) Then
            ' Only negative values fall back to 30; zero is kept.
            Me.QuValue = 30
        End If

        ' RQD 100 gives 1/3, and RQD 0 gives 1, so RQD in 0..100 keeps ar between 1/3 and 1.
        ar = ((100 - RQD) * (2 / 3)) / 100 + 1 / 3
        Ei = E
        Me.krm = krm
    End Sub
    Public Overrides Function Pu(ByVal zz, ByVal D, ByVal theta) As Object
        Dim zt As Single = zz - zo
        Dim zsr = zi - zo
        zt = zt + zgeor
        zsr = zsr + zgeor

        Dim phir As Double = 1

        Dim pult As Single

        ' At zt = -3D the shallow factor is 1 + 4.2 = 5.2, matching the deep branch, so pult is
        ' continuous.
        If -zt <= 3 * D Then
            pult = phir * ar * QuValue * D * (1 - ((1.4 * zt) / D))
        Else
            pult = phir * 5.2 * ar * QuValue * D
        End If
        Return pult
    End Function


    Public Overrides Sub MaterialRecorder(materialId, ByRef zz, D, L, a, Optional Pmult = 1, Optional Umult = 1)

        Dim zt As Single = zz - zo
        Dim zsr = zi - zo
        zt = zt + zgeor
        zsr = zsr + zgeor

        Dim phir As Single = 1


        If a <> 0 Then

        End If


        Dim Pur As Single
        Dim Etm As Single

        If -zt <= 3 * D Then
            Pur = phir * ar * QuValue * D * (1 - ((1.4 * zt) / D))
            ' Rises linearly from 100 at zt = 0 to 500 at -zt = 3D, meeting the deep constant.
            Etm = 100 + (400 * -zt) / (3 * D)
        Else
            Pur = phir * 5.2 * ar * QuValue * D
            Etm = 500
        End If

        Dim nt = Ei * Etm
        Dim ut As Single
        Dim umaxt As Single

        umaxt = krm * D

        ' The 1.3333 exponent undoes the 0.25 power, and the result is capped at 0.99 umaxt.
        ut = Math.Min(0.99 * umaxt, (Pur / (2 * umaxt ^ 0.25 * nt)) ^ 1.3333)


        Dim line As String = ""

        ' The points are ut, then 2i·umaxt for i = 1..8, then 18·umaxt. At i = 8, (16)^0.25 = 2,
        ' so p already reaches Pur and stays flat to 18·umaxt.
        line = line & " " & Umult * ut & " " & Pmult * (Pur / 2 * (ut / umaxt) ^ 0.25)
        For i = 1 To 8
            line = line & " " & Umult * (2 * i * umaxt) & " " & Pmult * (Pur / 2 * (2 * i) ^ 0.25)
        Next
        line = line & " " & Umult * (18 * umaxt) & " " & Pmult * Pur
        ' Writes to file number 1, which the caller must have opened.
        PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & line)

    End Sub


    Public Overrides Sub MaterialRecorderDeepFEM(ByRef Pfem() As Object, ByRef Ufem() As Object, materialId As Object, ByRef zz As Object, D As Object, L As Object, a As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)

        Dim zt As Single = zz - zo
        Dim zsr = zi - zo
        zt = zt + zgeor
        zsr = zsr + zgeor

        Dim phir As Single = 1


        If a <> 0 Then

        End If


        Dim Pur As Single
        Dim Etm As Single


        If -zt <= 3 * D Then
            Pur = phir * ar * QuValue * D * (1 - ((1.4 * zt) / D))
            Etm = 100 + (400 * -zt) / (3 * D)
        Else
            Pur = phir * 5.2 * ar * QuValue * D
            Etm = 500
        End If

        Dim nt = Ei * Etm
        Dim ut As Single
        Dim umaxt As Single

        umaxt = krm * D

        ut = Math.Min(0.99 * umaxt, (Pur / (2 * umaxt ^ 0.25 * nt)) ^ 1.3333)

        ' Index 10 is the origin, and indices 0..9 mirror 11..20 with negated values.
        ReDim Ufem(20)
        ReDim Pfem(20)
        Ufem(10) = 0
        Pfem(10) = 0

        Ufem(9) = -Umult * ut
        Ufem(11) = Umult * ut
        ' Unlike MaterialRecorder, forces here are scaled by L.
        Pfem(9) = -Pmult * L * (Pur / 2 * (ut / umaxt) ^ 0.25)
        Pfem(11) = Pmult * L * (Pur / 2 * (ut / umaxt) ^ 0.25)
        For i = 1 To 8
            Ufem(9 - i) = -Umult * (2 * i * umaxt)
            Ufem(11 + i) = Umult * (2 * i * umaxt)
            Pfem(9 - i) = -Pmult * L * (Pur / 2 * (2 * i) ^ 0.25)
            Pfem(11 + i) = Pmult * L * (Pur / 2 * (2 * i) ^ 0.25)
        Next


        Ufem(0) = -Umult * (18 * umaxt)
        Ufem(20) = Umult * (18 * umaxt)
        Pfem(0) = -Pmult * L * Pur
        Pfem(20) = Pmult * L * Pur

    End Sub

End Class
