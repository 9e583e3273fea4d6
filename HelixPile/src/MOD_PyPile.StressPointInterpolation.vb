' Converts the pile results held in a StressPoint between frames and resolutions. Two routines
' rotate local moments, shears and reactions into plan-global components using the class's
' planAngle. One handles the static result array and the other handles one time step of the
' dynamic results. The interpolation routines resample per-node results along the straight line
' between the first and last coordinates, either into the 3D arrays or back into the results array
' from a second StressPoint, and fold running absolute maxima into the target. The capacity
' variant copies the nearest node instead of blending. The resampling copies only local fields, so
' global components computed by the rotations are not carried into the 3D arrays.
Imports System.Windows.Forms.DataVisualization.Charting
Imports DeepEx
Imports GMap.NET.Internals
Imports System.Math
Imports System.Data.Common
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports dxSectionTriangulatorLib
Imports netDxf
Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics
Imports MathNet.Numerics.RootFinding
Imports GeometryLibNet
Imports MathNet.Numerics.LinearAlgebra
Imports vb = Microsoft.VisualBasic
Imports MathNet.Numerics.Distributions
Imports Clipper2Lib
Imports HelixPile.MOD_PileCapacity
Imports GMap.NET

Partial Module MOD_PyPile
Partial Public Class PyPile

    ''' <summary>
    ''' Rotates each node's local results in place. The angle is read from planAngle in degrees and
    ''' converted to radians by /360*2π. With planAngle=90, dx=0 and dy=1, so MBOT_XX_global =
    ''' -MBOT_YY and MBOT_YY_global = MBOT_XX. An empty PYpileRES, with upper bound -1, makes the
    ''' loop do nothing.
    ''' </summary>
    Sub updateGlobalStresses(ByRef stress As MOD_HelicalPileResults.StressPoint)
        For i = 0 To stress.PYpileRES.GetUpperBound(0)

            Dim dx = Cos(planAngle / 360 * 2 * PI)
            Dim dy = Sin(planAngle / 360 * 2 * PI)

            ' Moments turn by +planAngle, the same way at the bottom and top ends: global X =
            ' Mx·cos − My·sin and global Y = Mx·sin + My·cos.
            stress.PYpileRES(i).MBOT_XX_global = stress.PYpileRES(i).MBOT_XX * dx - dy * stress.PYpileRES(i).MBOT_YY
            stress.PYpileRES(i).MTOP_XX_global = stress.PYpileRES(i).MTOP_XX * dx - dy * stress.PYpileRES(i).MTOP_YY

            stress.PYpileRES(i).MBOT_YY_global = stress.PYpileRES(i).MBOT_XX * dy + dx * stress.PYpileRES(i).MBOT_YY
            stress.PYpileRES(i).MTOP_YY_global = stress.PYpileRES(i).MTOP_XX * dy + dx * stress.PYpileRES(i).MTOP_YY

            ' V
            dx = Cos(-planAngle / 360 * 2 * PI)
            dy = Sin(-planAngle / 360 * 2 * PI)

            stress.PYpileRES(i).VBOT_XX_global = stress.PYpileRES(i).VBOT_XX * dx - dy * stress.PYpileRES(i).VBOT_YY
            stress.PYpileRES(i).VTOP_XX_global = stress.PYpileRES(i).VTOP_XX * dx - dy * stress.PYpileRES(i).VTOP_YY

            ' Shear in Y pairs cos(+a) with sin(−a), giving −Vx·sin a + Vy·cos a. This completes
            ' the rotation by −planAngle begun on the X lines above.
            dx = Cos(planAngle / 360 * 2 * PI)
            dy = Sin(-planAngle / 360 * 2 * PI)
            stress.PYpileRES(i).VBOT_YY_global = stress.PYpileRES(i).VBOT_XX * dy + dx * stress.PYpileRES(i).VBOT_YY
            stress.PYpileRES(i).VTOP_YY_global = stress.PYpileRES(i).VTOP_XX * dy + dx * stress.PYpileRES(i).VTOP_YY
            ' The reaction lines reuse the dx and dy just set, which are cos a and −sin a, and
            ' negate HReaction_YY before combining.
            stress.PYpileRES(i).HReaction_XX_global = stress.PYpileRES(i).HReaction_XX * dy + dx * (-stress.PYpileRES(i).HReaction_YY)
            stress.PYpileRES(i).HReaction_YY_global = stress.PYpileRES(i).HReaction_XX * dy + dx * (-stress.PYpileRES(i).HReaction_YY)

        Next
    End Sub
    ''' <summary>
    ''' Applies the same rotations as updateGlobalStresses to the single time step t of
    ''' PYpileRESDyn. The routine only reads t, and t must lie within PYpileRESDyn's bounds. Each
    ''' time step needs its own call.
    ''' </summary>
    Sub updateGlobalStressesDyna(ByRef t As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint)
        For i = 0 To stress.PYpileRESDyn(t).GetUpperBound(0)

            Dim dx = Cos(planAngle / 360 * 2 * PI)
            Dim dy = Sin(planAngle / 360 * 2 * PI)

            stress.PYpileRESDyn(t)(i).MBOT_XX_global = stress.PYpileRESDyn(t)(i).MBOT_XX * dx - dy * stress.PYpileRESDyn(t)(i).MBOT_YY
            stress.PYpileRESDyn(t)(i).MTOP_XX_global = stress.PYpileRESDyn(t)(i).MTOP_XX * dx - dy * stress.PYpileRESDyn(t)(i).MTOP_YY

            stress.PYpileRESDyn(t)(i).MBOT_YY_global = stress.PYpileRESDyn(t)(i).MBOT_XX * dy + dx * stress.PYpileRESDyn(t)(i).MBOT_YY
            stress.PYpileRESDyn(t)(i).MTOP_YY_global = stress.PYpileRESDyn(t)(i).MTOP_XX * dy + dx * stress.PYpileRESDyn(t)(i).MTOP_YY

            ' V
            dx = Cos(-planAngle / 360 * 2 * PI)
            dy = Sin(-planAngle / 360 * 2 * PI)

            stress.PYpileRESDyn(t)(i).VBOT_XX_global = stress.PYpileRESDyn(t)(i).VBOT_XX * dx - dy * stress.PYpileRESDyn(t)(i).VBOT_YY
            stress.PYpileRESDyn(t)(i).VTOP_XX_global = stress.PYpileRESDyn(t)(i).VTOP_XX * dx - dy * stress.PYpileRESDyn(t)(i).VTOP_YY

            ' The sign pattern matches the static routine: moments rotate by +planAngle and shears
            ' by −planAngle.
            dx = Cos(planAngle / 360 * 2 * PI)
            dy = Sin(-planAngle / 360 * 2 * PI)
            stress.PYpileRESDyn(t)(i).VBOT_YY_global = stress.PYpileRESDyn(t)(i).VBOT_XX * dy + dx * stress.PYpileRESDyn(t)(i).VBOT_YY
            stress.PYpileRESDyn(t)(i).VTOP_YY_global = stress.PYpileRESDyn(t)(i).VTOP_XX * dy + dx * stress.PYpileRESDyn(t)(i).VTOP_YY
            stress.PYpileRESDyn(t)(i).HReaction_XX_global = stress.PYpileRESDyn(t)(i).HReaction_XX * dy + dx * (-stress.PYpileRESDyn(t)(i).HReaction_YY)
            stress.PYpileRESDyn(t)(i).HReaction_YY_global = stress.PYpileRESDyn(t)(i).HReaction_XX * dy + dx * (-stress.PYpileRESDyn(t)(i).HReaction_YY)

        Next
    End Sub


    ''' <summary>
    ''' Resamples the results onto N evenly spaced stations and writes them to the 3D arrays. The
    ''' offsets xc, yc and zc shift only the coordinates, not the results. N must be at least 2
    ''' because N−1 is a divisor. Results are picked by fractional position in X's index range, so
    ''' PYpileRES needs at least as many entries as X, and its nodes are treated as evenly spaced.
    ''' </summary>
    Sub InterpolateStresspointfromFEM(ByVal N As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint, Optional ByRef xc As Double = 0, Optional ByRef yc As Double = 0, Optional ByRef zc As Double = 0)
        ' ReDim without Preserve replaces the four 3D arrays, so earlier resampled values are
        ' discarded before refilling.
        ReDim stress.X3D(0 To N - 1)
        ReDim stress.Y3D(0 To N - 1)
        ReDim stress.Z3D(0 To N - 1)
        ReDim stress.PYpileRES3D(0 To N - 1)
        ' Only the first and last coordinates are read. The stations therefore lie on the straight
        ' chord between the end nodes, even where intermediate nodes are off that line.
        Dim X0 As Double = stress.X(0) + xc
        Dim Xn As Double = stress.X(stress.X.GetUpperBound(0)) + xc
        Dim Z0 As Double = stress.Z(0) + zc
        Dim Zn As Double = stress.Z(stress.Z.GetUpperBound(0)) + zc
        Dim Y0 As Double = stress.Y(0) + yc
        Dim Yn As Double = stress.Y(stress.Y.GetUpperBound(0)) + yc

        For I = 0 To N - 1
            stress.X3D(I) = X0 + (Xn - X0) * I / (N - 1)
            stress.Z3D(I) = Z0 + (Zn - Z0) * I / (N - 1)
            stress.Y3D(I) = Y0 + (Yn - Y0) * I / (N - 1)

            ' This maps a station to a fractional node index. With an X upper bound of 4 and N=4,
            ' station I=1 maps to 4/3≈1.333, giving indsLOW=1 and indsUP=2.
            Dim indsFicticious As Double = I / (N - 1) * stress.X.GetUpperBound(0) ' ficticious fraction index
            Dim indsUP As Integer = Ceiling(I / (N - 1) * stress.X.GetUpperBound(0))
            Dim indsLOW As Integer = Math.Floor(I / (N - 1) * stress.X.GetUpperBound(0))
            ' UPcoeff is the distance to the upper node, so it weights the lower sample, and
            ' LOWcoeff weights the upper one. In the example above, 0.667 multiplies node 1 and
            ' 0.333 multiplies node 2.
            Dim UPcoeff As Double = (indsUP - indsFicticious)
            Dim LOWcoeff As Double = (indsFicticious - indsLOW)
            ' When the fractional index is a whole number, both distances are zero. Setting
            ' UPcoeff to 1 then copies that node exactly; for example, I=N−1 lands on the last
            ' node.
            If indsUP = indsLOW Then UPcoeff = 1
            stress.PYpileRES3D(I).DX = LOWcoeff * stress.PYpileRES(indsUP).DX + UPcoeff * stress.PYpileRES(indsLOW).DX
            stress.PYpileRES3D(I).DY = LOWcoeff * stress.PYpileRES(indsUP).DY + UPcoeff * stress.PYpileRES(indsLOW).DY
            stress.PYpileRES3D(I).DZ = LOWcoeff * stress.PYpileRES(indsUP).DZ + UPcoeff * stress.PYpileRES(indsLOW).DZ

            stress.PYpileRES3D(I).MBOT_XX = LOWcoeff * stress.PYpileRES(indsUP).MBOT_XX + UPcoeff * stress.PYpileRES(indsLOW).MBOT_XX
            stress.PYpileRES3D(I).MTOP_XX = LOWcoeff * stress.PYpileRES(indsUP).MTOP_XX + UPcoeff * stress.PYpileRES(indsLOW).MTOP_XX

            stress.PYpileRES3D(I).MBOT_YY = LOWcoeff * stress.PYpileRES(indsUP).MBOT_YY + UPcoeff * stress.PYpileRES(indsLOW).MBOT_YY
            stress.PYpileRES3D(I).MTOP_YY = LOWcoeff * stress.PYpileRES(indsUP).MTOP_YY + UPcoeff * stress.PYpileRES(indsLOW).MTOP_YY

            stress.PYpileRES3D(I).VBOT_XX = LOWcoeff * stress.PYpileRES(indsUP).VBOT_XX + UPcoeff * stress.PYpileRES(indsLOW).VBOT_XX
            stress.PYpileRES3D(I).VTOP_XX = LOWcoeff * stress.PYpileRES(indsUP).VTOP_XX + UPcoeff * stress.PYpileRES(indsLOW).VTOP_XX
            stress.PYpileRES3D(I).VBOT_YY = LOWcoeff * stress.PYpileRES(indsUP).VBOT_YY + UPcoeff * stress.PYpileRES(indsLOW).VBOT_YY
            stress.PYpileRES3D(I).VTOP_YY = LOWcoeff * stress.PYpileRES(indsUP).VTOP_YY + UPcoeff * stress.PYpileRES(indsLOW).VTOP_YY

            stress.PYpileRES3D(I).Paxial = LOWcoeff * stress.PYpileRES(indsUP).Paxial + UPcoeff * stress.PYpileRES(indsLOW).Paxial
            stress.PYpileRES3D(I).PaxialBot = LOWcoeff * stress.PYpileRES(indsUP).PaxialBot + UPcoeff * stress.PYpileRES(indsLOW).PaxialBot
            ' The maxima compare against values already in stress and are not reset here, so they
            ' also reflect earlier calls. Moments and shears use only the top-end values, and
            ' DzMax/DzMin keep the sign of DZ.
            stress.Mxmax = Max(stress.Mxmax, Abs(stress.PYpileRES3D(I).MTOP_XX))
            stress.Mymax = Max(stress.Mymax, Abs(stress.PYpileRES3D(I).MTOP_YY))
            stress.Vxmax = Max(stress.Vxmax, Abs(stress.PYpileRES3D(I).VTOP_XX))
            stress.Vymax = Max(stress.Vymax, Abs(stress.PYpileRES3D(I).VTOP_YY))
            stress.Dxmax = Max(stress.Dxmax, Abs(stress.PYpileRES3D(I).DX))
            stress.Dymax = Max(stress.Dymax, Abs(stress.PYpileRES3D(I).DY))
            stress.DzMax = Max(stress.DzMax, stress.PYpileRES3D(I).DZ)
            stress.DzMin = Min(stress.DzMin, stress.PYpileRES3D(I).DZ)

        Next
    End Sub

    ''' <summary>
    ''' Fills the existing PYpileRES of stress by interpolating from stressFEM. Each node of stress
    ''' is mapped by its fractional position onto stressFEM's index range. stress.PYpileRES is not
    ''' resized, so it must already hold at least as many entries as stress.X. Only moments, shears
    ''' and axial forces are transferred, not displacements.
    ''' </summary>
    Sub InterpolateStresspointforFEM(ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef stressFEM As MOD_HelicalPileResults.StressPoint, Optional ByRef xc As Double = 0, Optional ByRef yc As Double = 0, Optional ByRef zc As Double = 0)

        ' N is a Double here, and stress.X needs at least two entries because N−1 divides every
        ' index.
        Dim N As Double = stress.X.GetUpperBound(0) + 1
        For I = 0 To N - 1
            ' The weighting matches InterpolateStresspointfromFEM. With a stressFEM.X upper bound
            ' of 10 and N=4, node I=1 maps to 3.333, blending 0.667 of FEM node 3 with 0.333 of
            ' FEM node 4.
            Dim indsFicticious As Double = I / (N - 1) * stressFEM.X.GetUpperBound(0) ' ficticious fraction index
            Dim indsUP As Integer = Ceiling(I / (N - 1) * stressFEM.X.GetUpperBound(0))
            Dim indsLOW As Integer = Math.Floor(I / (N - 1) * stressFEM.X.GetUpperBound(0))
            Dim UPcoeff As Double = (indsUP - indsFicticious)
            Dim LOWcoeff As Double = (indsFicticious - indsLOW)
            If indsUP = indsLOW Then UPcoeff = 1


            stress.PYpileRES(I).MBOT_XX = LOWcoeff * stressFEM.PYpileRES(indsUP).MBOT_XX + UPcoeff * stressFEM.PYpileRES(indsLOW).MBOT_XX
            stress.PYpileRES(I).MTOP_XX = LOWcoeff * stressFEM.PYpileRES(indsUP).MTOP_XX + UPcoeff * stressFEM.PYpileRES(indsLOW).MTOP_XX

            stress.PYpileRES(I).MBOT_YY = LOWcoeff * stressFEM.PYpileRES(indsUP).MBOT_YY + UPcoeff * stressFEM.PYpileRES(indsLOW).MBOT_YY
            stress.PYpileRES(I).MTOP_YY = LOWcoeff * stressFEM.PYpileRES(indsUP).MTOP_YY + UPcoeff * stressFEM.PYpileRES(indsLOW).MTOP_YY

            stress.PYpileRES(I).VBOT_XX = LOWcoeff * stressFEM.PYpileRES(indsUP).VBOT_XX + UPcoeff * stressFEM.PYpileRES(indsLOW).VBOT_XX
            stress.PYpileRES(I).VTOP_XX = LOWcoeff * stressFEM.PYpileRES(indsUP).VTOP_XX + UPcoeff * stressFEM.PYpileRES(indsLOW).VTOP_XX
            stress.PYpileRES(I).VBOT_YY = LOWcoeff * stressFEM.PYpileRES(indsUP).VBOT_YY + UPcoeff * stressFEM.PYpileRES(indsLOW).VBOT_YY
            stress.PYpileRES(I).VTOP_YY = LOWcoeff * stressFEM.PYpileRES(indsUP).VTOP_YY + UPcoeff * stressFEM.PYpileRES(indsLOW).VTOP_YY

            stress.PYpileRES(I).Paxial = LOWcoeff * stressFEM.PYpileRES(indsUP).Paxial + UPcoeff * stressFEM.PYpileRES(indsLOW).Paxial
            stress.PYpileRES(I).PaxialBot = LOWcoeff * stressFEM.PYpileRES(indsUP).PaxialBot + UPcoeff * stressFEM.PYpileRES(indsLOW).PaxialBot
            ' Only the moment and shear maxima are updated here; the displacement maxima in stress
            ' keep their previous values.
            stress.Mxmax = Max(stress.Mxmax, Abs(stress.PYpileRES(I).MTOP_XX))
            stress.Mymax = Max(stress.Mymax, Abs(stress.PYpileRES(I).MTOP_YY))
            stress.Vxmax = Max(stress.Vxmax, Abs(stress.PYpileRES(I).VTOP_XX))
            stress.Vymax = Max(stress.Vymax, Abs(stress.PYpileRES(I).VTOP_YY))

        Next
    End Sub


    ''' <summary>
    ''' Performs the same resampling as InterpolateStresspointfromFEM, field for field, including
    ''' the running maxima. The two bodies match line for line, so they give identical results for
    ''' the same input and offsets.
    ''' </summary>
    Friend Sub InterpolateStresspointfor3D(ByVal N As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint, Optional ByRef xc As Double = 0, Optional ByRef yc As Double = 0, Optional ByRef zc As Double = 0)
        ReDim stress.X3D(0 To N - 1)
        ReDim stress.Y3D(0 To N - 1)
        ReDim stress.Z3D(0 To N - 1)
        ReDim stress.PYpileRES3D(0 To N - 1)
        Dim X0 As Double = stress.X(0) + xc
        Dim Xn As Double = stress.X(stress.X.GetUpperBound(0)) + xc
        Dim Z0 As Double = stress.Z(0) + zc
        Dim Zn As Double = stress.Z(stress.Z.GetUpperBound(0)) + zc
        Dim Y0 As Double = stress.Y(0) + yc
        Dim Yn As Double = stress.Y(stress.Y.GetUpperBound(0)) + yc

        For I = 0 To N - 1
            stress.X3D(I) = X0 + (Xn - X0) * I / (N - 1)
            stress.Z3D(I) = Z0 + (Zn - Z0) * I / (N - 1)
            stress.Y3D(I) = Y0 + (Yn - Y0) * I / (N - 1)

            Dim indsFicticious As Double = I / (N - 1) * stress.X.GetUpperBound(0) ' ficticious fraction index
            Dim indsUP As Integer = Ceiling(I / (N - 1) * stress.X.GetUpperBound(0))
            Dim indsLOW As Integer = Math.Floor(I / (N - 1) * stress.X.GetUpperBound(0))
            Dim UPcoeff As Double = (indsUP - indsFicticious)
            Dim LOWcoeff As Double = (indsFicticious - indsLOW)
            ' Whole fractional indices copy a single node, which includes both ends of the range.
            If indsUP = indsLOW Then UPcoeff = 1
            stress.PYpileRES3D(I).DX = LOWcoeff * stress.PYpileRES(indsUP).DX + UPcoeff * stress.PYpileRES(indsLOW).DX
            stress.PYpileRES3D(I).DY = LOWcoeff * stress.PYpileRES(indsUP).DY + UPcoeff * stress.PYpileRES(indsLOW).DY
            stress.PYpileRES3D(I).DZ = LOWcoeff * stress.PYpileRES(indsUP).DZ + UPcoeff * stress.PYpileRES(indsLOW).DZ

            stress.PYpileRES3D(I).MBOT_XX = LOWcoeff * stress.PYpileRES(indsUP).MBOT_XX + UPcoeff * stress.PYpileRES(indsLOW).MBOT_XX
            stress.PYpileRES3D(I).MTOP_XX = LOWcoeff * stress.PYpileRES(indsUP).MTOP_XX + UPcoeff * stress.PYpileRES(indsLOW).MTOP_XX

            stress.PYpileRES3D(I).MBOT_YY = LOWcoeff * stress.PYpileRES(indsUP).MBOT_YY + UPcoeff * stress.PYpileRES(indsLOW).MBOT_YY
            stress.PYpileRES3D(I).MTOP_YY = LOWcoeff * stress.PYpileRES(indsUP).MTOP_YY + UPcoeff * stress.PYpileRES(indsLOW).MTOP_YY

            stress.PYpileRES3D(I).VBOT_XX = LOWcoeff * stress.PYpileRES(indsUP).VBOT_XX + UPcoeff * stress.PYpileRES(indsLOW).VBOT_XX
            stress.PYpileRES3D(I).VTOP_XX = LOWcoeff * stress.PYpileRES(indsUP).VTOP_XX + UPcoeff * stress.PYpileRES(indsLOW).VTOP_XX
            stress.PYpileRES3D(I).VBOT_YY = LOWcoeff * stress.PYpileRES(indsUP).VBOT_YY + UPcoeff * stress.PYpileRES(indsLOW).VBOT_YY
            stress.PYpileRES3D(I).VTOP_YY = LOWcoeff * stress.PYpileRES(indsUP).VTOP_YY + UPcoeff * stress.PYpileRES(indsLOW).VTOP_YY

            stress.PYpileRES3D(I).Paxial = LOWcoeff * stress.PYpileRES(indsUP).Paxial + UPcoeff * stress.PYpileRES(indsLOW).Paxial
            stress.PYpileRES3D(I).PaxialBot = LOWcoeff * stress.PYpileRES(indsUP).PaxialBot + UPcoeff * stress.PYpileRES(indsLOW).PaxialBot
            stress.Mxmax = Max(stress.Mxmax, Abs(stress.PYpileRES3D(I).MTOP_XX))
            stress.Mymax = Max(stress.Mymax, Abs(stress.PYpileRES3D(I).MTOP_YY))
            stress.Vxmax = Max(stress.Vxmax, Abs(stress.PYpileRES3D(I).VTOP_XX))
            stress.Vymax = Max(stress.Vymax, Abs(stress.PYpileRES3D(I).VTOP_YY))
            stress.Dxmax = Max(stress.Dxmax, Abs(stress.PYpileRES3D(I).DX))
            stress.Dymax = Max(stress.Dymax, Abs(stress.PYpileRES3D(I).DY))
            stress.DzMax = Max(stress.DzMax, stress.PYpileRES3D(I).DZ)
            stress.DzMin = Min(stress.DzMin, stress.PYpileRES3D(I).DZ)

        Next
    End Sub

    ''' <summary>
    ''' Assigns capacities to N stations by picking the nearest node rather than blending. Being
    ''' Shared, it reads nothing from an instance. The coordinate arrays are resized but not filled
    ''' here, so their previous contents are lost.
    ''' </summary>
    Public Shared Sub InterpolateStresspointfor3Dcapacities(ByVal N As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint)

        ReDim stress.X3D(0 To N - 1)
        ReDim stress.Y3D(0 To N - 1)
        ReDim stress.Z3D(0 To N - 1)
        ReDim stress.PYpileRES3D(0 To N - 1)
        Dim X0 As Double = stress.X(0)
        Dim Xn As Double = stress.X(stress.X.GetUpperBound(0))
        Dim Z0 As Double = stress.Z(0)
        Dim Zn As Double = stress.Z(stress.Z.GetUpperBound(0))
        For I = 0 To N - 1

            ' Assigning the Double quotient to an Integer rounds to the nearest node, with ties
            ' going to the even index. With a PYpileRES upper bound of 3 and N=3, station 1 maps
            ' to 1.5 and takes node 2. The index scale here comes from PYpileRES, not X as in the
            ' other routines.
            Dim I_ As Integer = I * stress.PYpileRES.GetUpperBound(0) / (N - 1)


            ' Only the four capacity fields of each PYpileRES3D entry are written in this loop.
            stress.PYpileRES3D(I).McapXX = stress.PYpileRES(I_).McapXX
            stress.PYpileRES3D(I).McapYY = stress.PYpileRES(I_).McapYY
            stress.PYpileRES3D(I).VcapXX = stress.PYpileRES(I_).VcapXX
            stress.PYpileRES3D(I).VcapYY = stress.PYpileRES(I_).VcapYY


        Next
    End Sub


End Class

End Module
