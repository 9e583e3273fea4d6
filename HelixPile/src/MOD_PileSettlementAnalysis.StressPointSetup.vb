Imports System.Drawing.Drawing2D
Imports DevExpress.Utils.MVVM
Imports HelixPile.MOD_AxialCurve
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_elasticities
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_NonHelicalPileResults
Imports HelixPile.MOD_Pile
Imports HelixPile.MOD_Pile_DRILLED
Imports HelixPile.MOD_Pile_MICROPILE
Imports HelixPile.MOD_PYcurveClasses
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_TexasDotPiles
Imports HelixPile.MOD_XmlResults
Imports HelixPile.modAnalysisGlobal
Imports HelixPile.ModMain
Imports HelixPile.MODmath
Imports HelixPile.MODwater
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODsoils
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator


        ''' <summary>
        ''' Set the basic stress point properites
        ''' separate codes for helical and NonHelical pile
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyB"></param>
        ''' <param name="nF"></param>
        ''' <param name="MyU"></param>
        ''' <param name="MySoils"></param>
        ''' <param name="tempUserCode"></param>
        ''' <param name="DS"></param>
        ''' <param name="UseSoilBonds"></param>
        ''' <param name="UseCustomLineMode"></param>
        ''' <param name="UseSlopeCodeB"></param>
        ''' <param name="tempECHO"></param>
        ''' <param name="STRP"></param>
        ''' <param name="HP"></param>
        ''' <param name="HRES"></param>
        Public Sub SetStressPointBasicProperties(ByVal MyN As Integer,
                                ByVal MyB As MOD_BoringClass.Boring,
                                ByVal nF As Integer,
                                ByRef MyU As Integer,
                                ByRef MySoils As System.Collections.Generic.List(Of Soil),
                                ByRef tempUserCode As General_SoilCode,
                                ByRef DS As DesignSection,
                                ByRef UseSoilBonds As Boolean,
                                ByRef UseCustomLineMode As Boolean,
                                ByRef UseSlopeCodeB As Boolean,
                                ByRef tempECHO As String,
                                ByRef STRP As StressPoint,
                                ByVal ishelical As Boolean,
                                ByRef HP As Helical_Pile,
                                ByRef HRES As HelicalPileResults,
                                ByVal OptionLimitSVEtoTopOfPile As Boolean,
                                ByVal TopPileAngle As Double,
                                ByRef P3 As Project3D_Deep)

            ReDim STRP.c(nF)
            ReDim STRP.X(nF)
            ReDim STRP.Y(nF)
            ReDim STRP.Z(nF)
            ReDim STRP.Vpile(nF)
            ReDim STRP.Omega(nF)
            ReDim STRP.NHsectionID(nF)
            ReDim STRP.HasExternalCasing(nF)
            ReDim STRP.percentageL(nF)
            ReDim STRP.Lid(nF)
            ReDim STRP.PER(nF)
            ReDim STRP.SHeff(nF)
            ReDim STRP.SVeff(nF)
            'The total initialized above were not initialized and therefore were dimensioned to zero
            ReDim STRP.SVtot(nF)
            ReDim STRP.fr(nF)
            ReDim STRP.tf_shaft(nF)
            ReDim STRP.tf_down(nF)
            ReDim STRP.dyGlobal(nF)
            ReDim STRP.tf_shaftForTorque(nF)
            ReDim STRP.tf_cylinder(nF)
            ReDim STRP.q(nF)
            ReDim STRP.U(nF)
            ReDim STRP.SL(nF)
            ReDim STRP.OCR(nF)
            ' Preserve keeps diameters and widths already stored, while the arrays above are
            ' cleared to defaults. All arrays hold nF + 1 entries, indexed 0 to nF.
            ReDim Preserve STRP.D_Shaft(nF)
            ReDim Preserve STRP.D_FINS(nF)
            ReDim Preserve STRP.D_Cylinder(nF)
            ReDim Preserve STRP.xWidth(nF) : ReDim Preserve STRP.yWidth(nF)
            ReDim STRP.MyXML(nF)
            ReDim STRP.PYpileRES(nF)
            ReDim STRP.AxialSpring(nF)
            ReDim STRP.AxialSpringTension(nF)
            ReDim STRP.MySurfaceAng(nF)
            ReDim STRP.KaLat(nF)
            ReDim STRP.KhLat(nF)
            ReDim STRP.KpLat(nF)

            ReDim STRP.N60(nF)
            ReDim STRP.N60(nF)
            ReDim STRP.N60_NotDepthCorrected(nF)
            ReDim STRP.Nspt(nF)
            ReDim STRP.N10(nF)
            ReDim STRP.dz_soil(nF)


            ReDim STRP.uWaveX(nF)
            ReDim STRP.uWaveY(nF)
            ReDim STRP.uFlowX(nF)
            ReDim STRP.uFlowY(nF)
            ReDim STRP.FRADIAL(nF)
            Dim i As Integer
            Dim Ui As Double, SVEi As Double, WaterEL As Double
            Dim Li As Integer
            Dim LayerIndex As Integer
            Dim fSCALE As Double = 1000

            Dim cSCALE As Double
            '--------------- Find scale
            If MyU = 1 Then
                fSCALE = 1 / DS.ProjectInfo.ConvC
                cSCALE = 0.144
            Else
                fSCALE = 1 / DS.ProjectInfo.ConvC
                cSCALE = DS.ProjectInfo.ConvC
                If MyU = 5 Then
                    cSCALE = cSCALE * 10000.0#
                End If
            End If
            Dim angr As Double = HP.Angle * Math.PI / 180

            ' The mesh must be built before the loop, because water, stress and soil lookups all
            ' read STRP.X and STRP.Z.
            SetStressPointMesh(STRP, nF, HP, TopPileAngle, HRES)
            '-------------------------------------------------------------------------
            '              MESH IS SET UP HERE  >> USING : STRP.X(i), STRP.Y(i), STRP.Z(i)
            '--------------- starts with i=0 being the bottom of the 
            Dim El As Double
            Dim EltopPile As Double

            EltopPile = Y_SurfaceGeneral(MyN, HP.X, DS)

            'need to deduce SVE to top of pile
            If OptionLimitSVEtoTopOfPile Then
                Li = 0
                WaterEL = Water_EL(MyN, STRP.X(Li), DS, i)
                Ui = Water_UatXYZ(MyN, DS, STRP.X(Li), STRP.Z(Li), 0.0#, DS.ProjectInfo)
                SVEi = SVE(MyN, STRP.X(Li), STRP.Z(Li), WaterEL, Ui, MyB, False, MyU, MySoils, DS, True, False, SoilCodes(0), False, P3)
            End If 'OptionLimitSVEtoTopOfPile
            Try
                For Li = 0 To nF
                    ' -1 is the starting value for every point before
                    ' Set_StressPointLateralStress_K receives it.
                    STRP.N60_NotDepthCorrected(Li) = -1
                    STRP.MyXML(Li) = New MyXML_Result
                    El = STRP.Z(Li)
                    WaterEL = Water_EL(MyN, STRP.X(Li), DS, i)
                    Ui = Water_UatXYZ(MyN, DS, STRP.X(Li), STRP.Z(Li), 0.0#, DS.ProjectInfo)
                    STRP.U(Li) = Ui
                    ' This must run before SVE and SoilAt_XYZ for the same point, because both
                    ' read MyB.
                    If UseCustomLineMode Then ' setup for slope design
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, STRP.X(Li), DS, MyB, MySoils, P3)
                    End If

                    ' With custom lines, MyB is regenerated at this X just before, so SVE and
                    ' SoilAt_XYZ read the boring for this point.
                    STRP.SVeff(Li) = SVE(MyN, STRP.X(Li), STRP.Z(Li), WaterEL, Ui, MyB, True, MyU, MySoils, DS, True, False, SoilCodes(0), False, P3) - SVEi
                    '--------------- GET Total Stress
                    STRP.SVtot(Li) = STRP.SVeff(Li) + Ui
                    '-------------- get the soil at that point
                    STRP.SL(Li) = SoilAt_XYZ(MyN, STRP.X(Li), STRP.Z(Li), DS, MyB, MySoils, tempUserCode, False, False, UseSlopeCodeB, False, P3)
                    LayerIndex = LayerAt_XYZ(MyN, STRP.X(Li), STRP.Z(Li), DS.Stages(MyN), MyB, DS, False)
                    ' A negative index means no layer was found at this point, and OCR 1 is used.
                    If LayerIndex >= 0 Then
                        STRP.OCR(Li) = MyB.OCR(LayerIndex)
                    Else
                        STRP.OCR(Li) = 1
                    End If
                    STRP.fr(Li) = STRP.SL(Li).FR
                    ' fSCALE is 1 / ConvC, so dividing multiplies cohesion by ConvC. Example:
                    ' ConvC 0.5 turns c = 200 into 100.
                    STRP.c(Li) = STRP.SL(Li).c / fSCALE
                    ' A negative bond is stored as 0.
                    STRP.q(Li) = Math.Max(STRP.SL(Li).Bond, 0.0#)
                Next Li
            Catch ex As Exception
                Li = Li
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Returns an Integer code in an Object: 0, 1, 2, 5 or 6. Helical piles always give 0.
        ''' </summary>
        Public Function ReturnNorlundPileType(ByRef NHsectionID As Integer, ByRef IsTaperedB As Boolean, ByRef HP As Helical_Pile) As Object
            'this code should return the type of pile from MOD_Pile
            Dim tempType As Integer

            If HP.IsHelical Then 'this could be reduced if the user specifies just the DB properties of a helical
                tempType = 0 ' closed end
            Else
                Select Case NonHelicalSections(NHsectionID).SectionType
                    Case 3 ' steel beam section
                        ' Beam type 0 always gives code 5. Other beam types give 0, or 5 when
                        ' PileTipPlugCondition is 0, and taper then overrides either to 6.
                        If NonHelicalSections(NHsectionID).getSteelBeamType = 0 Then
                            tempType = 5 ' closed end H pile
                        Else
                            '-----------------treat an h pile as close ended unless a plug is requested
                            tempType = 0 ' closed end
                            If HP.PileTipPlugCondition = 0 Then
                                tempType = 5 ' closed end H pile
                            End If
                            If IsTaperedB Then
                                tempType = 6 ' tapered pile
                            End If
                        End If
                    Case 4
                        tempType = 1 ' open end pipe
                    Case Else
                        ' External material 1 maps to code 2. Any other material gives 0.
                        If NonHelicalSections(NHsectionID).getExternalMaterial = 1 Then  'HollowBar
                            tempType = 2 ' concrete
                        Else
                            tempType = 0 ' closed end
                        End If
                End Select
            End If
            Return tempType
        End Function

        ''' <summary>
        ''' For Drilled pile and soldier Piles adjust for rock if used
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyB"></param>
        ''' <param name="nF"></param>
        ''' <param name="MyU"></param>
        ''' <param name="MySoils"></param>
        ''' <param name="tempUserCode"></param>
        ''' <param name="DS"></param>
        ''' <param name="UseSoilBonds"></param>
        ''' <param name="UseCustomLineMode"></param>
        ''' <param name="UseSlopeCodeB"></param>
        ''' <param name="tempECHO"></param>
        ''' <param name="STRP"></param>
        ''' <param name="HP"></param>
        Public Sub DrilledPile_AdjustSideForBonds(ByVal MyN As Integer,
                               ByVal MyB As MOD_BoringClass.Boring,
                               ByVal nF As Integer,
                               ByRef MyU As Integer,
                               ByRef MySoils As System.Collections.Generic.List(Of Soil),
                               ByRef tempUserCode As General_SoilCode,
                               ByRef DS As DesignSection,
                               ByRef UseSoilBonds As Boolean,
                               ByRef UseCustomLineMode As Boolean,
                               ByRef UseSlopeCodeB As Boolean,
                               ByRef tempECHO As String,
                               ByRef STRP As StressPoint,
                               ByRef HA As Helical_Analysis_Settings,
                               ByRef HP As Helical_Pile)

            '------Adjust for Rock
            ' this code borrowed from the classic
            Dim Li As Integer
            Dim ntip As Integer = STRP.X.GetUpperBound(0)
            Dim cSCALE As Double
            Dim LtipDistFromStart As Double
            Dim iSection As Integer
            Dim skipB As Boolean
            Dim u As Integer
            '-------------DO NOT CONTINUE IF THE PILE IS NOT A DRILLED SHAFT
            If Not (HP.PileInstallMethod = 3 Or HP.PileInstallMethod = 1 Or HP.PileInstallMethod = 5) Then Exit Sub 'not a drilled installation method so don't adjust it
            If MyU = 1 Then
                cSCALE = 0.144 '-------tsf = 144 PSF   'in cSCALE
            Else
                cSCALE = DS.ProjectInfo.ConvC
                If MyU = 5 Then
                    cSCALE = cSCALE * 10000.0#
                End If
            End If
            '-------Adjust For WHEN ENTIRELY IN ROCK


            For Li = 0 To ntip
                '------------ try to find the H pile tparameters
                LtipDistFromStart = StressPointDistanceFromStart(Li, STRP)
                ' Takes the first section whose range holds this distance. If none does, iSection
                ' keeps the previous point's value, starting at 0.
                For u = 1 To HP.Li.Count
                    If HP.Li(u - 1).isWithIn(LtipDistFromStart) Then
                        iSection = u - 1
                        Exit For
                    End If
                Next u
                ' Only points in soil type 5 are changed. All other points keep the c and fr from
                ' SetStressPointBasicProperties.
                If STRP.SL(Li).SoilType <> 5 Then 'not a rock layer
                Else
                    '-------Adjust skipB for special procedures for an H pile
                    If NonHelicalSections(HP.Li(iSection).NonHelicalIndex).getExternalMaterial = 0 Then '------ hollow bar
                        ' Material 0 or 2 clears skipB and material 1 sets it. Any other value
                        ' leaves skipB as it was for the previous point.
                        skipB = False
                    Else
                        If NonHelicalSections(HP.Li(iSection).NonHelicalIndex).getExternalMaterial = 2 Then 'concrete
                            skipB = False
                        Else
                            If NonHelicalSections(HP.Li(iSection).NonHelicalIndex).getExternalMaterial = 1 Then
                                skipB = True
                            End If
                        End If
                    End If
                    '-------END Adjust skipB for special procedures for an H pile
                    If skipB Then
                        'replace the rock modifiers 
                        Select Case HA.DrilledPile_MethodSideRock
                            ' No change here, so the soil c and fr stand.
                            Case 0 ' no rock
                            Case 1 ' manual
                                skipB = True
                                STRP.c(Li) = STRP.SL(Li).Bond * cSCALE
                                ' fr is set to 0 in the rock cases, so side resistance comes only
                                ' from c.
                                STRP.fr(Li) = 0.0#
                            Case 2 ' FHWA rock side shear
                                skipB = True
                                Dim tempInstance As New FHWA_DRILLED_PILE_METHODS
                                STRP.c(Li) = tempInstance.FHWA_Rock_Fsn(STRP.SL(Li).RockQu, HA.DrilledPile_Cfactor_Rock, Project3D.GeneralInfo, STRP.SL(Li).RQD, STRP.SL(Li).Rock_JointsOpen)
                                STRP.fr(Li) = 0.0#
                            Case 3 ' FHWA 1999
                                skipB = True
                                Dim tempInstance As New FHWA_DRILLED_PILE_METHODS
                                ' Falls back to the first concrete when the section has no
                                ' concrete section or the lookup throws.
                                Dim FcRock As Double = Concrete(0).Fc
                                Try
                                    Dim tempConcrete As ConcreteSection = NonHelicalSections(STRP.NHsectionID(Li)).GetConcreteSection
                                    If tempConcrete IsNot Nothing Then
                                        FcRock = Concrete(tempConcrete.ConcMatIndex).Fc
                                    End If
                                Catch ex As Exception
                                End Try
                                STRP.c(Li) = tempInstance.FHWA_1999_RockQside(STRP.SL(Li).RQD, STRP.SL(Li).RockQu, FcRock, STRP.SL(Li).Rock_JointsOpen, Project3D.GeneralInfo)
                                STRP.fr(Li) = 0.0#
                            Case 4 ' Texas DOT 2024
                                STRP.c(Li) = STRP.SL(Li).Bond * cSCALE
                                STRP.fr(Li) = 0.0#
                                Dim bondVal As Double = TXDOTpileCap.Fs_RockSalman2024FromQu(STRP.SL(Li), STRP.SL(Li).RQD, STRP.SL(Li).REC, Project3D.GeneralInfo, STRP.MyXML(Li), HA.SalmanDontLimitTCPto2INCH)
                                ' A negative result leaves the bond-based value set above.
                                If bondVal >= 0.0# Then STRP.c(Li) = bondVal
                            Case 5 ' Texas DOT
                                skipB = True
                                STRP.c(Li) = STRP.SL(Li).Bond * cSCALE
                                STRP.fr(Li) = 0.0#
                                '----------------picks up the SPT record from SPTindex then compares the REC values to the SL(Li).REC
                                If STRP.SL(Li).RockExactType = 1 Then ' limestone
                                    If DS.SPTindex >= 0 AndAlso DS.SPTindex <= Project3D.SPT_Records.Count - 1 Then
                                        ' Depth is measured down from the elevation of
                                        ' MyB.MyLayers(1). Points at or above it keep the soil
                                        ' REC.
                                        Dim depth As Double = MyB.MyLayers(1).EL - STRP.Z(Li)
                                        If depth > 0.0# Then
                                            Project3D.SPT_Records(DS.SPTindex).GetRQDatDepth(depth)
                                            Dim RECvalue As Double = Project3D.SPT_Records(DS.SPTindex).GetRECatDepth(depth)
                                            ' Only a positive REC from the SPT record replaces the
                                            ' soil value.
                                            If RECvalue > 0.0# Then
                                                STRP.SL(Li).REC = RECvalue
                                            End If
                                        End If
                                    End If

                                    ' The limestone formula is used only when RockQt, RockQu and
                                    ' REC are all positive. Otherwise c stays at Bond * cSCALE.
                                    If STRP.SL(Li).RockQt > 0.0# And STRP.SL(Li).RockQu > 0.0# And STRP.SL(Li).REC > 0.0# Then
                                        STRP.c(Li) = FDOT_LimeStoneSideShear(STRP.SL(Li).RockQt, STRP.SL(Li).RockQu, STRP.SL(Li).REC)
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next Li
        End Sub


        '''  <summary>
        ''' Setting the StressPoint Mesh and Set some initial values
        ''' This code was moved from the analysis mode function here
        ''' Make count adjustments for piles that are above the ground
        ''' In order to be consistent the x,z difference must be the same on all stress points
        ''' </summary>
        ''' <param name="STRP"></param>
        ''' <param name="nF"></param>
        ''' <param name="HP"></param>
        ''' <param name="topPILEANGLEj"></param>
        ''' <param name="HRES"></param>
        Public Sub SetStressPointMesh(ByRef STRP As StressPoint, ByRef nF As Integer, ByRef HP As Helical_Pile, topPILEANGLEj As Double, ByRef HRES As HelicalPileResults)
            '------------------------------------------------
            '------------------------------------------------            From THE TIP of the PILE
            '------------------------------------------------
            'IMPORTANT: note that li = 0 is always at the tip of the pile
            'IMPORTANT: l(0) >> changed so that the tip is always at the top of the design section

            Dim PileLengthDominant As Double
            Dim Pileangr As Double

            Dim Li As Integer
            '---------------------------
            PileLengthDominant = HP.Lfix + HP.Lfree
            Pileangr = HP.Angle * Math.PI / 180

            Dim topPILEANGLE As Double = topPILEANGLEj * Math.PI / 180.0#


            STRP.X(0) = HP.X
            STRP.Z(0) = HP.Z
            STRP.Y(0) = HP.Y
            If Pileangr = Math.PI / 2 Then
                For Li = 0 To nF
                    STRP.X(Li) = STRP.X(0)
                    ' Points are spaced evenly from point 0 downward. Example: length 10 with nF 4
                    ' gives Z0, Z0-2.5, ... Z0-10.
                    STRP.Z(Li) = STRP.Z(0) - (PileLengthDominant * Li / nF)
                    If Li > 1 Then STRP.Z(Li) = Math.Round(STRP.Z(Li), 5)
                    STRP.Y(Li) = STRP.Y(0)
                Next Li
                ' The last point is set directly, so the total length is exact after rounding.
                STRP.Z(nF) = Math.Round(STRP.Z(0) - PileLengthDominant, 5)
            Else
                For Li = 0 To nF
                    ' The horizontal run L·cos(angle) is split between X by cos(topPILEANGLE) and
                    ' Y by sin(topPILEANGLE). Example: angle 60° and L 10 gives a drop of 8.66 and
                    ' a run of 5.
                    STRP.X(Li) = STRP.X(0) - (((PileLengthDominant * Math.Cos(Pileangr) * Math.Cos(topPILEANGLE)) * Li) / nF)
                    STRP.Z(Li) = STRP.Z(0) - (PileLengthDominant * Math.Sin(Pileangr) * Li / nF)
                    STRP.Y(Li) = STRP.Y(0) - (((PileLengthDominant * Math.Cos(Pileangr) * Math.Sin(topPILEANGLE)) * Li) / nF)
                Next Li

            End If
            '-----------------this code is a required fix so that the first point below the ground surface is known for helical piles 
            Dim MyDistance As Double, pastDistance As Double

            ' Moves one point to exactly Lfree along the pile axis, so that one stress point falls
            ' on the end of the free length. If the first point past Lfree is point 1, nothing is
            ' moved.
            If HP.Lfree > 0.0# Then
                For Li = 1 To nF
                    MyDistance = Math.Sqrt((STRP.X(Li) - STRP.X(0)) ^ 2 +
                    (STRP.Y(Li) - STRP.Y(0)) ^ 2 +
                    (STRP.Z(Li) - STRP.Z(0)) ^ 2)
                    If MyDistance = HP.Lfree Then
                        'the next level is the level
                        Exit For
                    ElseIf MyDistance > HP.Lfree Then
                        If Li > 1 Then
                            Dim xLi As Integer
                            ' Whichever of the two points either side of Lfree is nearer gets
                            ' moved. pastDistance holds the previous point's distance and starts
                            ' at 0.
                            If Math.Abs(MyDistance - HP.Lfree) <= Math.Abs(pastDistance - HP.Lfree) Then
                                xLi = Li
                            Else
                                xLi = Li - 1
                            End If
                            'make the small adjustment in stress
                            If Pileangr <> Math.PI / 2 Then
                                STRP.X(xLi) = STRP.X(0) - HP.Lfree * Math.Cos(Pileangr) * Math.Cos(topPILEANGLE)
                                STRP.Z(xLi) = STRP.Z(0) - HP.Lfree * Math.Sin(Pileangr)
                                STRP.Y(xLi) = STRP.Y(0) - HP.Lfree * Math.Cos(Pileangr) * Math.Sin(topPILEANGLE)
                            Else
                                ' A vertical pile only needs Z moved, because X and Y are the same
                                ' at every point.
                                STRP.Z(xLi) = STRP.Z(0) - HP.Lfree
                            End If

                        Else
                            'do nothing this is the next one so
                            'the next point is the point closest in depth along the direction of the pile
                        End If
                        Exit For
                    Else
                        'no adjustments are ever needed. the point is automatically within 
                        'have the next distance measured
                        pastDistance = MyDistance
                    End If
                Next Li
            End If
            '-----------------end of fix

            If HP.IsHelical Then


                Dim MyPointDist As Double
                Dim pastPointDist As Double
                Dim iU As Integer

                '-----------------get the middle point of the plate which should be on the pile spline
                For iU = 0 To HRES.MyPlates.GetUpperBound(0)
                    pastPointDist = Math.Sqrt((HRES.MyPlates(iU).X - STRP.X(0)) ^ 2 +
                        (HRES.MyPlates(iU).Y - STRP.Y(0)) ^ 2 +
                        (HRES.MyPlates(iU).Z - STRP.Z(0)) ^ 2)
                    If nF < 2 Then
                        'do nothing
                    Else
                        ' The search starts at Li = 2, so points 0 and 1 are never moved onto a
                        ' plate. With nF below 2 no plate adjustment is made at all.
                        For Li = 2 To nF
                            MyPointDist = Math.Sqrt((STRP.X(Li) - STRP.X(0)) ^ 2 +
                                (STRP.Y(Li) - STRP.Y(0)) ^ 2 +
                                (STRP.Z(Li) - STRP.Z(0)) ^ 2)
                            If MyPointDist > pastPointDist Then 'this is the first point past the plate position
                                'make the correction for the plate
                                Dim thisPointDist As Double
                                thisPointDist = Math.Sqrt((STRP.X(Li - 1) - STRP.X(0)) ^ 2 +
                                (STRP.Y(Li - 1) - STRP.Y(0)) ^ 2 +
                                (STRP.Z(Li - 1) - STRP.Z(0)) ^ 2)
                                'IMPORTANT: is the point the closest point to take adjustment to?  
                                If Li < nF Then
                                    ' Only one of the two points around the plate is moved to the
                                    ' plate distance, so the number of points never changes.
                                    ' Example: plate at 7.3 with points at 7.0 and 7.5 moves one
                                    ' of them to 7.3.
                                    If Math.Abs(pastPointDist - thisPointDist) <= Math.Abs(MyPointDist - pastPointDist) Then
                                        STRP.X(Li - 1) = STRP.X(0) - pastPointDist * Math.Cos(Pileangr) * Math.Cos(topPILEANGLE)
                                        STRP.Z(Li - 1) = STRP.Z(0) - pastPointDist * Math.Sin(Pileangr)
                                        STRP.Y(Li - 1) = STRP.Y(0) - pastPointDist * Math.Cos(Pileangr) * Math.Sin(topPILEANGLE)
                                    Else
                                        STRP.X(Li) = STRP.X(0) - pastPointDist * Math.Cos(Pileangr) * Math.Cos(topPILEANGLE)
                                        STRP.Z(Li) = STRP.Z(0) - pastPointDist * Math.Sin(Pileangr)
                                        STRP.Y(Li) = STRP.Y(0) - pastPointDist * Math.Cos(Pileangr) * Math.Sin(topPILEANGLE)
                                    End If
                                Else 'it is on the last stress point so just adjust that one
                                    ' On the last point only Li - 1 is moved, so the final point
                                    ' keeps its full-length position. A plate within 0.001 of that
                                    ' point causes no move.
                                    If Math.Round(MyPointDist, 3) = Math.Round(pastPointDist, 3) Then
                                        'do nothing, this check may cause problems in the future though
                                    Else
                                        STRP.X(Li - 1) = STRP.X(0) - pastPointDist * Math.Cos(Pileangr) * Math.Cos(topPILEANGLE)
                                        STRP.Z(Li - 1) = STRP.Z(0) - pastPointDist * Math.Sin(Pileangr)
                                        STRP.Y(Li - 1) = STRP.Y(0) - pastPointDist * Math.Cos(Pileangr) * Math.Sin(topPILEANGLE)
                                    End If
                                End If
                                Exit For
                            End If
                        Next Li
                    End If
                Next iU
            End If

        End Sub


        ''' <summary>
        ''' Reset The STRP.Pypile objects
        ''' </summary>
        ''' <param name="STRP"></param>
        ''' <param name="nF"></param>
        Public Sub ResetPYpileResults(ByRef STRP As StressPoint, ByVal nF As Integer)
            ' Clears all P-Y results and leaves nF + 1 empty entries.
            ReDim STRP.PYpileRES(nF)
        End Sub

        '----------------------------- Stress point code begins here ----------END HERE

        ''' <summary>
        ''' This code creates the SH values which is a big part of the Elastic pile stress point model
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyB"></param>
        ''' <param name="MySoils"></param>
        ''' <param name="tempUserCode"></param>
        ''' <param name="DS"></param>
        ''' <param name="UseSoilBonds"></param>
        ''' <param name="UseCustomLineMode"></param>
        ''' <param name="UseSlopeCodeB"></param>
        ''' <param name="tempECHO"></param>
        ''' <param name="STRP"></param>
        ''' <param name="ishelical"></param>
        ''' <param name="SPTindex"></param>
        ''' <param name="HP"></param>
        ''' <param name="HA"></param>
        ''' <param name="DCPindex"></param>
        Public Sub SetStressPointSHeffect(ByVal MyN As Integer,
                                ByVal MyB As MOD_BoringClass.Boring,
                                    ByRef MySoils As System.Collections.Generic.List(Of Soil),
                                    ByRef tempUserCode As General_SoilCode,
                                    ByRef DS As DesignSection,
                                    ByRef UseSoilBonds As Boolean,
                                    ByRef UseCustomLineMode As Boolean,
                                    ByRef UseSlopeCodeB As Boolean,
                                    ByRef tempECHO As String,
                                    ByRef STRP As StressPoint,
                                    ByVal ishelical As Boolean,
                                    ByRef SPTindex As Integer,
                                    ByRef HP As Helical_Pile,
                                    ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                    ByRef DCPindex As Integer)

            Dim PileType As Integer

            Dim EltopPile As Double = Y_SurfaceGeneral(MyN, HP.X, DS)
            Dim HDepthi As Double
            Dim PileHasExternalCasing1 As Boolean
            Dim SoilLayer_i As Integer
            ' Filled in section order, so NHsectionID can index it directly. It is only filled for
            ' non-helical piles.
            Dim ArrayHasExternalCasing As New List(Of Boolean)
            Dim i As Integer

            Dim iStressPOINT As Integer
            If Not ishelical Then
                For i = 0 To NonHelicalSections.Count - 1
                    Dim tempConcrete As ConcreteSection = NonHelicalSections(i).GetConcreteSection
                    If Not tempConcrete Is Nothing Then
                        ArrayHasExternalCasing.Add(tempConcrete.HasExternalCasing())
                    Else
                        ArrayHasExternalCasing.Add(False)
                    End If
                Next i
            End If
            Dim Ztip As Double
            ' Taken from the last point, the far end of the mesh from point 0.
            Ztip = STRP.Z(STRP.Z.GetUpperBound(0))

            For iStressPOINT = 0 To STRP.Z.GetUpperBound(0)
                ' Depth below the surface at HP.X. Points above the surface give a negative depth.
                HDepthi = EltopPile - STRP.Z(iStressPOINT)


                SoilLayer_i = LayerAt_XYZ(MyN, STRP.X(iStressPOINT), STRP.Z(iStressPOINT), DS.Stages(MyN), MyB, DS, False)

                If ishelical Then
                    STRP.Vpile(iStressPOINT) = setSoilDisplacedVolumeV(STRP, iStressPOINT, PileHasExternalCasing1, DS.ProjectInfo)
                    ' Helical points are always marked as cased.
                    STRP.HasExternalCasing(iStressPOINT) = True
                Else
                    ' locate which section
                    STRP.NHsectionID(iStressPOINT) = setNHsectionIDS(STRP, iStressPOINT, DS.ProjectInfo, HP)
                    STRP.HasExternalCasing(iStressPOINT) = ArrayHasExternalCasing(STRP.NHsectionID(iStressPOINT))
                    STRP.percentageL(iStressPOINT) = setPercentagesL(STRP, iStressPOINT, DS.ProjectInfo, HP)
                    STRP.Lid(iStressPOINT) = setLid(STRP, iStressPOINT, HP.PileTipIsPlugged, DS.ProjectInfo, HP)
                    STRP.PER(iStressPOINT) = setPerimeterNH(STRP, iStressPOINT, DS.ProjectInfo, HP)
                    STRP.Omega(iStressPOINT) = setOmegaNH(STRP, iStressPOINT, DS.ProjectInfo, HP)
                    Dim PileIncludesH1 As Boolean = False

                    ' A positive Omega marks the section as tapered for ReturnNorlundPileType.
                    If STRP.Omega(iStressPOINT) > 0.0# Then PileIncludesH1 = True
                    PileType = ReturnNorlundPileType(STRP.NHsectionID(iStressPOINT), PileIncludesH1, HP)
                    'do not worry about ringoneded open end pipes
                    If HA.NorlandAdjustmentMethod = 2 Then ' update side area
                        Dim NoPlug As Boolean = HP.PileTipIsPlugged
                        ' Code 5 comes only from section type 3, which the DirectCast to
                        ' SteelVarSec below relies on.
                        If PileType = 5 Then ' closed end H pile
                            If STRP.Z(iStressPOINT) < -52.0# Then
                                iStressPOINT = iStressPOINT
                            End If
                            If NoPlug Then
                                'if the pile is has a little bit of the flange embedded in the tip, then we are not recoverring the plug area from the web of the Hpile
                                'because the steel around the point is displaced to tip and not all the way to the tip---at a distance that is equal to the depth of the H pile 
                                Dim Hdistance As Double = DirectCast(NonHelicalSections(STRP.NHsectionID(iStressPOINT)), SteelVarSec).steelbeam.D * DS.ProjectInfo.ConvDX
                                ' A plugged tip counts as unplugged at points more than 5 beam
                                ' depths above the tip. Example: depth 1.2 gives more than 6 above
                                ' Ztip.
                                If STRP.Z(iStressPOINT) - Ztip > Hdistance * 5.0# Then NoPlug = False
                            End If
                        End If
                        STRP.Vpile(iStressPOINT) = setSoilDisplacedVolumeVNH(STRP, iStressPOINT, NoPlug, DS.ProjectInfo, HP)
                    Else
                        STRP.Vpile(iStressPOINT) = setSoilDisplacedVolumeVNH(STRP, iStressPOINT, HP.PileTipIsPlugged, DS.ProjectInfo, HP)
                    End If
                End If

                ' This reads SL, OCR, SVeff and N60 for each point, so those must already be
                ' filled.
                STRP.KhLat(iStressPOINT) = Set_StressPointLateralStress_K(HA, MyB, SoilLayer_i, STRP.SL(iStressPOINT),
                                                 STRP.N60(iStressPOINT),
                                                 HDepthi, STRP.Vpile(iStressPOINT), STRP.Omega(iStressPOINT), PileType, SPTindex,
                                                 STRP.OCR(iStressPOINT), STRP.SVeff(iStressPOINT), STRP.N60_NotDepthCorrected(iStressPOINT),
                                                 HP, STRP.HasExternalCasing(iStressPOINT), DCPindex)
                ' Horizontal stress is vertical effective stress times K. Example: SVeff 1000 with
                ' K 0.45 gives 450.
                STRP.SHeff(iStressPOINT) = STRP.SVeff(iStressPOINT) * STRP.KhLat(iStressPOINT)
            Next iStressPOINT
        End Sub

    End Class
End Module
