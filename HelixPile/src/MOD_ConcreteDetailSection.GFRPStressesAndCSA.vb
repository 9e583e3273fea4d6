Imports System.Drawing.Drawing2D
Partial Module MOD_ConcreteDetailSection


    Partial Public Class ConcreteDetailedSection


        ''' <summary> Generates all section stress strains for UNCONFINED section. 
        ''' </summary>
        ''' <param name="RC"></param>
        ''' <param name="eCmax"></param>
        ''' <param name="eTmax"></param>
        ''' <param name="sCmax"></param>
        ''' <param name="sTmax"></param>
        ''' <param name="ang"></param>
        ''' <remarks></remarks>
        Public Sub GenerateAllSectionStressStrainsGFRP(ByRef RC As StructuralMaterial, ByRef RM As GFRP_Material, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef CS As ConcreteSection, ByRef PHI_MAT As Double)
            Dim Beta1 As Double, alpha1 As Double

            ' alpha1 and Beta1 are filled here by reference and must be set before the slice and
            ' bar routines below use them.
            Call Set_BlockStress_Parameters(alpha1, Beta1, RC.Fc, CD, MOD_3D_Project.GeneralInfo, CS.Type)
            Dim EQC_Type As Integer = 0
            ' EQC_Type is 2 under ACI and 0 otherwise; the same value goes to both the slice and
            ' the bar routines.
            If CD.IsACI Then
                EQC_Type = 2
            End If
            Call GenerateAllSliceStressStrains(RC, CD, eCmax, eTmax, sCmax, sTmax, ang, Beta1, alpha1, EQC_Type)
            Call CalculateAllRebarStressesAndStrainsGFRP(RM, RC, CD, eCmax, eTmax, sCmax, sTmax, ang, Beta1, alpha1, EQC_Type, PHI_MAT)


            ' CS.SteelBMS is read with the same index as PolyBeams, so it needs at least
            ' PolyBeams.Count entries in matching order.
            If Not PolyBeams Is Nothing Then
                Dim ST As New StructuralMaterial
                For I As Integer = 0 To PolyBeams.Count - 1
                    ST.E = CS.SteelBMS(I).BM.E
                    ST.Fb = CS.SteelBMS(I).BM.Fy
                    ' One material object is reused for every shape; E and Fb are overwritten each
                    ' pass and eru is 0.0675 for all of them.
                    ST.eru = 0.0675
                    Call Me.CalculatePolySteelStressStrain(PolyBeams(I), ST, CD, eCmax, eTmax, sCmax, sTmax, ang)
                Next

            End If
        End Sub

        Public Sub CalculateAllRebarStressesAndStrainsGFRP(ByRef RM As GFRP_Material, ByRef RC As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef EQC_Type As Integer, PHI_DESIGN As Double)

            'EXPERIMENTAL
            On Error Resume Next


            ' Bar strains are measured along the normal to the given angle, hence the quarter turn
            ' added here.
            Dim angNormal As Double = ang + Math.PI / 2


            If Not MyRB Is Nothing Then
                For I As Integer = 0 To MyRB.GetUpperBound(0)
                    Call CalculateRebarsStressesAndStrainsGFRP(MyRB(I), RM, RC, CD, eCmax, eTmax, sCmax, sTmax, angNormal, Beta1, alpha1, EQC_Type, PHI_DESIGN)
                Next
            End If

        End Sub


        Public Sub CalculateRebarsStressesAndStrainsGFRP(ByRef R As RebarPositioned, ByRef RM As GFRP_Material, ByRef RC As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef EQC_Type As Integer, ByRef PHI_DESIGN As Double)
            On Error Resume Next

            Dim CB As Double = RM.Get_CB
            Dim K As Double = 1.0

            R.e = 0 : R.e = ReturnStrainAtRebar(R, sCmax, angNormal, sTmax, eCmax, eTmax)
            ' Results are cleared first so values from a previous strain state are not left on the
            ' bar.
            R.F = 0 : R.Fcalc = 0 : R.s = 0 : R.scalc = 0
            Dim fy As Double = RM.GetFy(R.RB.D)
            ' Zero strain falls to the else branch, so a bar exactly on the neutral axis is not
            ' tensile.
            If R.e > 0 Then
                R.s = Return_GFRPStressAtStrain(R.e, PHI_DESIGN, RM, K, R.RB.D)
                R.scalc = R.s
                R.IsTensile = True
            Else
                R.s = 0 : R.scalc = 0 : R.scalc = 0 : R.IsTensile = False
            End If
            R.F = R.RB.Ast * R.s * MOD_3D_Project.GeneralInfo.ConvFY 'in tons
            R.Fcalc = R.RB.Ast * R.scalc * MOD_3D_Project.GeneralInfo.ConvFY 'in tons
        End Sub

        Public Function Return_GFRPStressAtStrain(ByRef e As Double, ByRef PHI_DESIGN As Double, ByRef RM As GFRP_Material, ByRef kYield As Double, ByRef dBar As Double) As Double

            ' Compressive strain carries no bar stress, so the result is never negative.
            If e < 0 Then
                Return 0
            End If

            ' Design limit strain depends on the bar diameter through GetFy, so each bar size has
            ' its own cap.
            Dim ds As Double = (PHI_DESIGN * RM.GetFy(dBar) / RM.E)
            Dim S As Double = Math.Abs(e) * RM.E
            ' Both sides are rounded to 6 decimals, so a strain equal to ds within that rounding
            ' stays on the linear branch. Example: PHI 0.55, fy 1000, E 50000 gives ds = 0.011; e
            ' = 0.008 gives S = 400, e = 0.02 gives S = 550.
            If Math.Abs(Math.Round(e, 6)) <= Math.Round(ds, 6) Then
                S = Math.Abs(Math.Min(Math.Abs(e), ds)) * RM.E
            Else
                S = PHI_DESIGN * RM.GetFy(dBar)
            End If

            Return S
        End Function
        ''' <summary>
        ''' Calculates the safety factor PHI for the GFRP based on the tensile strain, the rupture strain, the concrete material and the applied load.
        ''' </summary>
        ''' <param name="eT"></param>
        ''' <param name="eFD"></param>  ' rupture strain deducted by dividing with the safety factor
        ''' <param name="C"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnPHI_GFRP(ByRef eT As Double, ByRef eFD As Double, ByRef C As ConcreteCode) As Double
            Dim PHI_MAT As Double = 0.7

            ' Checked first, so any strain at or beyond eFD takes 0.55 whatever the other bounds.
            If eT >= eFD Then
                PHI_MAT = 0.55
            ElseIf eT <= 0.8 * eFD Then
                PHI_MAT = 0.7

            Else

                ' Between 0.8·eFD and eFD the factor falls linearly from 0.7 to 0.55 at eT = eFD; for
                ' example eT = 0.9·eFD gives 1.3 - 0.675 = 0.625.
                PHI_MAT = 1.3 - 0.75 * eT / eFD

            End If

            Return PHI_MAT
        End Function
        ''' <summary>
        ''' Returns the B1 [0.67, 0.97] value depending on the value of FC
        ''' </summary>
        ''' <param name="fc"></param>
        ''' <remarks></remarks>
        Public Function CSA_ReturnB1(ByRef fc As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'B1 = 0. 97 - 0.0025fc' ≥  0.67
            'fc' needs to be in mpa.
            Dim fcMPa As Double = fc
            ' fc is scaled to MPa by the ratio of the UnitConvert factors at UnitSystem - 1 and at
            ' 1, since the formula below is in MPa.
            If Not MyI.UnitSystem = unitSystem.MKS_Newton Then
                fcMPa = fcMPa * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            End If
            ' Example: fc = 40 MPa gives 0.97 - 0.1 = 0.87; the 0.67 floor applies from 120 MPa
            ' upward.
            Dim B1ast As Double = 0.97 - 0.0025 * fcMPa
            B1ast = Math.Max(0.67, B1ast)
            Return B1ast

        End Function

        Public Function CSA_ReturnA1(ByRef fc As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'alpha1= 0.85 - 0.0015fc' ≥  0.67
            'fc' needs to be in mpa.
            Dim fcMPa As Double = fc
            If Not MyI.UnitSystem = unitSystem.MKS_Newton Then
                fcMPa = fcMPa * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            End If
            ' Example: fc = 40 MPa gives 0.85 - 0.06 = 0.79; the 0.67 floor also applies from 120
            ' MPa upward.
            Dim ALPHA1 As Double = 0.85 - 0.0015 * fcMPa
            ALPHA1 = Math.Max(0.67, ALPHA1)
            Return ALPHA1

        End Function
        Public Function CSA_ReturnMaxCompression(ByRef fc As Double, ByRef Fy As Double, ByRef isSpiral As Double, ByRef CS As ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Pr=✘f(0.85fc'(Ag-Ast)+fyAst) (1)
            'Whereas:
            '✘f is 0.8 for regular sections and 0.9 for sections under spiral reinforcement or laterally confined.
            'fc' needs to be in MPa
            'fy is for the section reinforcement yield stress - Ast is for total area of the section reinforcement - Ag is for the gross area of the cross-section. 


            Dim AG As Double = Me.MyPoly.polygons(1).calcArea

            Dim ASt As Double
            Dim ast_pre As Double
            Dim Ppre As Double
            Dim ALPHA1 As Double = CSA_ReturnA1(fc, MyI)
            Dim BETA1 As Double
            Dim Pr As Double
            Dim AreaI_Fc As Double


            If Not MyRB Is Nothing Then
                For R As Integer = 0 To MyRB.GetUpperBound(0)
                    ASt += MyRB(R).RB.Ast
                Next
            End If
            If Not MyRBprestress Is Nothing Then


                For R As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    ast_pre += MyRBprestress(R).RB.Ast
                    ' Strand forces are summed here and taken off the capacity below.
                    Ppre += MyRBprestress(R).Pe_f
                Next
            End If

            If Me.PolyBeams.Count > 0 Then
                For I As Integer = 0 To PolyBeams.Count - 1
                    If Not CS.SteelBMS(I).IsInternal Then 'CONCRETE INSIDE - LONELY
                        AreaI_Fc += CS.SteelBMS(I).BM.Fy * CS.SteelBMS(I).BM.A
                    Else
                        AreaI_Fc += (CS.SteelBMS(I).BM.Fy - fc) * CS.SteelBMS(I).BM.A
                    End If

                Next
            End If

            ' The prestress test comes after the spiral test, so any strand area sets phi to 0.85
            ' even for spiral sections.
            Dim phi As Double = 0.8

            If isSpiral = spiralConfinement.Kyklikos Then
                phi = 0.9

            End If
            If ast_pre > 0 Then
                phi = 0.85
            End If

            ' The concrete area excludes both bar and strand areas. Only the stress-times-area
            ' terms are scaled by ConvFY, so Ppre must already be in the converted force units.
            Pr = (0.65 * ALPHA1 * fc * (AG - ASt - ast_pre) + 0.85 * Fy * ASt + 0.9 * AreaI_Fc) * MyI.ConvFY - Ppre


            Return phi * Pr

        End Function

    End Class

    Public Structure sNode
        Friend name As String
        Friend x As Double
        Friend y As Double
        Friend z As Double
        Friend linkPrev As Integer
        Friend linkNext As Integer
        Friend sidelinkTo As Integer
        Friend usedTimes As Integer
        Friend isKorufh As Boolean
        Public e As Double
        Public f As Double
        Public N As Double
        Public d As Double

    End Structure


    Public Structure sPolygon
        Friend vertex() As sNode
        Friend vertexCount As Integer
        Friend area As Double
        Friend centroid As sNode
        Public MyBackColor As Color
        Public ResultS As SliceResults

    End Structure

    Public Structure SliceResults
        Public strain As Double
        Public stress As Double
        Public Force As Double

    End Structure

    Public Structure RebarPositioned
        Public X As Double
        Public Y As Double
        Public RB As Rebar
        Public e As Double
        Public F As Double
        Public Fcalc As Double 'Here the calculated force of BAR is stored. This can be different to F if reinforcement below yield is taken into account, especially for circular sections
        Public s As Double
        Public scalc As Double
        Public IsTensile As Boolean
        Public d As Double
        Public MyBackColor As Color
        Public Pe As Double
        Public Pe_f As Double 'force in strand duct provided by the initial pre-stress calculation
        Public ep_f As Double 'strain in strand duct provided by the initial pre-stress calculation
        Public ep_adapt As Double 'calculated strain of strand duct (after load application)
        Public Euser As Double 'user defined strain at duct
        Public Pu_strand As Double 'ultimate load of strand duct
        Public GRP As GraphicsPath
        Public IsSelected As Boolean
        Public Describe As String
        Public GROUP As String
        Public PLACEMENT As Integer
        Public ConnectLeftBar As Integer
        Public ConnectRightBar As Integer
        Public IsExaminedForLong As Boolean
    End Structure
    Public Structure LongBar
        Public RB As Rebar
        Public nBars As Integer
        Public POS1 As Double
        Public POS2 As Double
        Public Indx1 As Integer
        Public Indx2 As Integer
        Public X As Double
        Public Y As Double
    End Structure


    Public Structure RebarShear
        Public POS() As sNodeCl
        Public GRP As GraphicsPath
        Public IsCircular As Boolean
        Public RB As Rebar
        Public IsSelected As Boolean
        Public Describe As String
        Public GROUP As String
        Public PLACEMENT As Integer
        Public Spacing As Double
    End Structure


End Module
