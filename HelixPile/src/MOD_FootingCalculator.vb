Imports System.Math
Module MOD_FootingCalculator

    ''' <summary>
    ''' Footing calculations used by the wall and pile-cap analyses: ultimate bearing pressure,
    ''' 2V:1H-type vertical stress spread below a footing, and the lateral (p-y) group factor of a
    ''' pile among the other piles of its cap.
    ''' </summary>
    Public Class FootingCalculator

        ''' <summary>
        ''' Ultimate bearing pressure under footing F at stage MyN, from the soil at the base
        ''' (x, F.z) through the footing's bearing capacity equation (Footing.BearingCapacityEquation_qU,
        ''' the stage's Bearing_Capacity_Equation). SVEbase is the effective overburden at the base;
        ''' Fx is a horizontal load on the footing (0 for a vertical check). dP is unused here.
        ''' </summary>
        Public Shared Function qULT(ByVal MyN As Integer, ByRef F As MOD_Footings.Footing, ByVal x As Double, ByVal y As Double, ByVal Fx As Double,
                                    ByRef B As MOD_BoringClass.Boring, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection,
                                    ByVal dP As Double, ByRef MySoils As List(Of MODsoils.Soil), ByVal SVEbase As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim SL As MODsoils.Soil = SoilAt_XYZ_DS(MyN, x, F.z, DS, B, MySoils, tempUserCode, False, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
            If SL Is Nothing Then Return 0
            Dim IsCircle As Boolean = (F.Shape = MOD_Footings.Footing.Shape_CIRC)
            Dim Bw As Double = Min(F.Bx, F.By), Lw As Double = Max(F.Bx, F.By)
            If IsCircle AndAlso F.r > 0 Then Bw = 2 * F.r : Lw = Bw
            If Bw <= 0 Then Return 0
            Dim Df As Double = Max(Y_SurfaceGeneral(MyN, x, DS, P3) - F.z, 0)
            Dim Nres As Double = F.GetLoadAxial(Min(MyN, F.IsActive.GetUpperBound(0)))
            Dim iEq As Integer = DS.Stages(Min(MyN, DS.GetNumberOfStages())).Bearing_Capacity_Equation
            Dim XL As New MOD_XmlResults.MyXML_Result
            Return F.BearingCapacityEquation_qU(XL, Bw, Lw, False, IsCircle, Df, 0.0#, SL.gt, SL.c, SL.FR, SVEbase, 0.0#, SL.c, Fx, Nres, iEq)
        End Function

        ''' <summary>
        ''' Vertical stress at (X, Y, EL) from the axial load of footing F at stage nST, spread in
        ''' both plan directions at BetaDeg from the vertical: at depth h the loaded area is
        ''' (Bx + 2h tanB)(By + 2h tanB). Points outside that area get 0. The footing sides are
        ''' taken along the plan axes; WallAzimuth is kept for the caller's face orientation.
        ''' </summary>
        Public Shared Function Footing_TwoWaySVatXYZ(ByVal X As Double, ByVal Y As Double, ByVal EL As Double, ByVal WallAzimuth As Double,
                                                     ByRef F As MOD_Footings.Footing, ByVal nST As Integer, ByVal BetaDeg As Double) As Double
            Dim h As Double = F.z - EL
            If h <= 0 Then Return 0
            Dim n As Integer = Min(nST, F.IsActive.GetUpperBound(0))
            If n < 0 OrElse Not F.IsActive(n) Then Return 0
            Dim bx As Double = F.Bx, by As Double = F.By
            If F.Shape = MOD_Footings.Footing.Shape_CIRC AndAlso F.r > 0 Then bx = 2 * F.r : by = bx
            Dim sp As Double = 2 * h * Tan(BetaDeg * PI / 180)
            Dim ax As Double = bx + sp, ay As Double = by + sp
            If ax <= 0 OrElse ay <= 0 Then Return 0
            If Abs(X - F.x) > ax / 2 OrElse Abs(Y - F.y) > ay / 2 Then Return 0
            Return Max(F.GetLoadAxial(n), 0) / (ax * ay)
        End Function

        ''' <summary>Same as DeepCalculatorSimple.Calculate_FootingStressesOnWall.</summary>
        Public Shared Sub Calculate_FootingStressesOnWall(ByRef FT As List(Of MOD_Footings.Footing), ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef MyN As Integer,
                                                          ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef Winst As WallInstance, ByRef OptConsiderWallList As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep, OptIncludeLateralFootingLoads As Boolean)
            MOD_DeepCalculator.DeepCalculatorSimple.Calculate_FootingStressesOnWall(FT, MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, Windex, MySoils, Winst, OptConsiderWallList, MyScratch, P3, OptIncludeLateralFootingLoads)
        End Sub

        ''' <summary>
        ''' Lateral group factor of pile P2 (index iPignore in P1) for a load at angle AngleRAD from X.
        ''' Each neighbour k closer than RATIO_D diameters reduces it: the reduction at one diameter is
        ''' RED_BACK when P2 trails k (k lies ahead in the load direction), RED_FRONT when P2 leads
        ''' (k behind), RED_SIDE when they stand side by side; skewed positions combine the in-line
        ''' and side values with cos²/sin² of the angle (as in Reese et al. 2006 for skewed piles),
        ''' and the reduction falls linearly to 0 at RATIO_D diameters. The factors multiply over the
        ''' neighbours; the result is kept within 0.2 to 1, like the axial group factors.
        ''' </summary>
        Public Function CalculateInteractionEffectBetweenPileAndPileList(ByRef P2 As MOD_Helical.Helical_Pile, ByRef P1 As List(Of MOD_Footings.FootingPile), ByRef iPignore As Integer,
                                                                         ByVal AngleRAD As Double, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double,
                                                                         ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim f As Double = 1
            If P1 Is Nothing OrElse P1.Count <= 1 Then Return f
            Dim D As Double = P2.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections)
            If D <= 0 OrElse RATIO_D <= 1 Then Return f
            Dim ux As Double = Cos(AngleRAD), uy As Double = Sin(AngleRAD)
            For k As Integer = 0 To P1.Count - 1
                If k = iPignore Then Continue For
                Dim Pk As MOD_Helical.Helical_Pile = P1(k).MyPile.MyPile
                Dim dx As Double = Pk.X - P2.X, dy As Double = Pk.Y - P2.Y
                Dim s As Double = Sqrt(dx * dx + dy * dy) / D
                If s >= RATIO_D OrElse s = 0 Then Continue For
                Dim c As Double = (dx * ux + dy * uy) / (s * D) ' cosine between load and neighbour direction
                Dim inLine As Double = If(c > 0, RED_BACK, RED_FRONT)
                Dim red As Double = Sqrt((inLine * c) ^ 2 + (RED_SIDE ^ 2) * (1 - c * c))
                red *= (RATIO_D - Max(s, 1)) / (RATIO_D - 1)
                f *= (1 - Min(Max(red, 0), 1))
            Next
            Return Min(Max(f, 0.2), 1)
        End Function
    End Class
End Module
