' Adds external loads to a slope slice's running totals: horizontal and vertical force in QsurX
' and QsurY, a moment in MFX about the midpoint of Xs1/Xs2 and Zs1/Zs2, and nail components in
' Nnails and FrNail. Distributed surcharges are reduced to point resultants at a centroid and
' passed to the point-force routine, so they use the same moment rule. Every call only adds to
' these fields, so passing the same load twice counts it twice.
Imports System.Reflection.Emit
Imports System.Runtime.Remoting.Channels
Imports DeepEx

Partial Module MOD_SlopeStabl

    Partial Public Class SlopeSlice


#Region "  Boundary for slices available in class SlopeStabilityAnalysisEngine  "

        ''' <summary>
        ''' Fx always goes into QsurX, but Fz reaches QsurY only when OptionAddVerticalToSliceB is
        ''' set; the moment is still taken when it is not.
        ''' </summary>
        Public Sub Force_GenerateMomentsForcesXYToSlices(ByRef Fx As Double, ByRef Fz As Double, ByRef X1 As Double, ByRef Z1 As Double,
                                                        ByRef DRside As Integer, ByRef GenerateMomentOnSliceB As Boolean,
                                                        ByRef OptionAddVerticalToSliceB As Boolean)
            'Add the forces Fx, Fz acting at X1,Z1 to the slice force totals and moment

            QsurX += Fx

            If OptionAddVerticalToSliceB = True Then


                QsurY += Fz

            End If

            ' Take moment about middle of slice
            If GenerateMomentOnSliceB = True Then
                ' DRside flips the sign of both moment terms. With Fx=10, Z1=5, Zs1=2, Zs2=4 (mid
                ' 3), MFX gains 20 when DRside <= 0 and loses 20 when DRside > 0.
                If DRside <= 0 Then
                    MFX += Fx * (Z1 - 0.5 * (Zs1 + Zs2)) + Fz * (X1 - 0.5 * (Xs1 + Xs2))
                Else
                    MFX += -Fx * (Z1 - 0.5 * (Zs1 + Zs2)) + Fz * (0.5 * (Xs1 + Xs2) - X1)
                End If


            End If

        End Sub
        Public Sub Force_GenerateNormalNailForcesToSlices(ByRef F As Double,
                                            ByRef AngleRad As Double,
                                            ByRef DRside As Integer)

            ' F is split along the angle AngleRad + an: the sine part goes to Nnails and the
            ' cosine part to FrNail.
            Nnails += F * Math.Sin(AngleRad + an)
            FrNail += F * Math.Cos(AngleRad + an)

        End Sub
        Public Sub Force_GenerateNormalNailForcesToSlices(ByRef F As Double,
                                            ByRef AngleRad As Double,
                                            ByRef DRside As Integer, ByVal TurnToABS As Boolean)

            Nnails += F * Math.Sin(AngleRad + an)
            ' With TurnToABS the cosine part is added as a magnitude, so FrNail never decreases
            ' whatever the signs of F or the angle.
            If TurnToABS Then
                FrNail += Math.Abs(F * Math.Cos(AngleRad + an))
            Else
                FrNail += F * Math.Cos(AngleRad + an)
            End If

        End Sub
        Public Sub Surcharge_GenerateMomentsForcesXYToSlice(ByRef Q1x As Double, ByRef Q1z As Double, ByRef X1 As Double, ByRef Z1 As Double,
                                                            ByRef Q2x As Double, ByRef Q2z As Double, ByRef X2 As Double, ByRef Z2 As Double,
                                                            ByRef DRside As Integer, ByRef GenerateMomentOnSliceB As Boolean,
                                                            ByRef OptionAddVerticalToSliceB As Boolean)

            Dim Length As Double, SFx As Double, SFz As Double
            ' The resultant is the trapezoid area: Q1x=2 and Q2x=4 along (0,0) to (3,4) give
            ' length 5 and SFx = 3 * 0.5 * 5 = 15.
            Length = Math.Sqrt((X2 - X1) ^ 2 + (Z2 - Z1) ^ 2)
            SFx = (Q1x + Q2x) * 0.5 * Length
            SFz = (Q1z + Q2z) * 0.5 * Length

            Dim Xc As Double, Zc As Double, Xcz As Double, Zcz As Double
            'Case total Surcharge has only sense of along x-direction
            If Not SFx = 0 Then
                ' When no centroid is found, this resultant is dropped entirely, including its
                ' share of QsurX.
                If Find_Centroid_TrapezoidVals(X1, Z1, X2, Q1x, Z2, Q2x, Xc, Zc) Then
                    Force_GenerateMomentsForcesXYToSlices(SFx, 0.0, Xc, Zc, DRside, GenerateMomentOnSliceB, OptionAddVerticalToSliceB)
                End If
            End If

            'Case total Surcharge has only sense of along z-direction
            If Not SFz = 0 Then
                If Find_Centroid_TrapezoidVals(X1, Z1, X2, Q1z, Z2, Q2z, Xcz, Zcz) Then
                    Force_GenerateMomentsForcesXYToSlices(0.0, SFz, Xcz, Zcz, DRside, GenerateMomentOnSliceB, OptionAddVerticalToSliceB)
                End If
            End If


        End Sub
#End Region


    End Class

End Module
