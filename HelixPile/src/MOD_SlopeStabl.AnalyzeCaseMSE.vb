' Extends SlidingSurface with a limit-equilibrium analysis of one trial surface. When that
' surface's driving moment exceeds its resisting moment, the unbalanced moment is shared among MSE
' reinforcement supports and the mobilized tension on each is recorded. The main routine builds
' the slices and gathers external moments from loads, seismic action, walls, supports, nails,
' facings and reinforcement into instance fields. It then runs Slope_Bishop, and only after that
' compares MdriveALL with MresistALL. Smaller helpers copy the slice base into a surface line,
' generate base stresses and interslice force heights in slice order, run nail stress-ratio
' checks, pick a code-suggested minimum safety factor and test force-polygon closure of the
' slices. Instance state carries between calls: DR_Side is stored by the main routine and later
' read by BaseSliceChecksAreProper.
Imports DeepEx.MOD_FileFolders
Imports Clipper2Lib
Imports MathNet.Numerics.LinearAlgebra.Double
Imports DeepEx.Combinatorics
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Button
Imports HelixPile.MODgraphs
Imports DeepEx.MODsoils
Imports DeepEx.MOD3Dgraphics
Imports DeepEx.MOD_TriMeshGraphics
Imports DeepEx.MOD_DesignSection
Imports DeepEx.MODprojectInfo
Imports DeepEx.MOD_SoilCodes
Imports System.Windows.Media.Animation
Imports DeepEx.MOD_2D_Geometry
Imports dxSectionTriangulator
Imports DeepEx.MOD_SoilLog
Imports DeepEx.MOD_3D_Project
Imports DeepEx.MOD3D_SectionGeometry
Imports DeepEx.MOD_W_Model
Imports DeepEx.MODstages
Imports DeepEx.MM_Strings
Imports DeepEx.MOD_DXF
Imports DeepEx.MODwater

Imports DeepEx.OPTIONS
Imports DeepEx.MOD_CONVERSIONS
Imports DeepEx.MOD_SoilReinforcement
Imports System
Imports DeepEx.Mod_Math
Imports DeepEx.MODgroundAnchors
Imports System.Data.DataTable
Imports HelixPile.ModBorings
Imports DeepEx.MOD_Nails
Imports DeepEx.MOD_PlaneStressFEM
Imports DeepEx.MODmeshGenerator
Imports DeepEx

Imports DeepEx.MOD_StageClass
Imports DeepEx.MOD_Seismic
Imports DeepEx.MOD_DeepEx_Main
Imports DeepEx.MOD_Viewer
Imports DeepEx.MOD_DXFsettings
Imports DeepEx.MOD_PdfFigures
Imports DeepEx.MODDYNAMICguide
Imports DeepEx.MOD_GroundAnchors
Imports DeepEx.MOD_BoringClass

Imports DeepEx.MOD_ScratchWriter
Imports DeepEx.MOD_FEM
Imports DeepEx.MOD_DC_Files
Imports DeepEx.MOD_Walls
Imports DeepEx.MOD_Supports
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Total driving and resisting moments of the surface; they are read after Slope_Bishop
        ''' runs, and their difference is the unbalanced moment that the main routine spreads over
        ''' reinforcement when driving exceeds resisting.
        ''' </summary>
        Public MdriveALL As Double
        Public MresistALL As Double
        ''' <summary>
        ''' Only its absolute value is used here, as a lower bound on the mobilized tension: split
        ''' evenly per support in method 0, and applied to the total in method 1.
        ''' </summary>
        Public SUM_DE As Double

        ''' <summary>
        ''' Analyzes one trial slip surface for stage MyN, then mobilizes MSE reinforcement if the
        ''' surface is unbalanced. Most arguments are ByRef and passed on to the slice, load and
        ''' support routines; FS_TARGET_SOIL_REINF divides each reinforcement capacity to give its
        ''' allowable share.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityCaseMSE_LE(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                   ByRef DR_Side As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil),
                                                   ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                                   ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean,
                                                   ByRef PwedgeL As MODgraphs.Dpoint, ByRef PwedgeR As MODgraphs.Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double,
                                                   ByRef CustomFailureSurface As ModBorings.SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                                   ByRef MOB_FACTOR_NAILS As Double, ByRef NailsAreInteresectedB As Boolean, ByRef RPTL As MODgraphs.Dpoint, ByRef UseRPTL As Boolean,
                                                   ByRef OptForceCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean,
                                                   ByRef WallSections() As MOD_Walls.Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep, FS_TARGET_SOIL_REINF As Double,
                                                   ByRef xLIMLEFT As Double, ByRef zLEFT As Double, ByRef xLIMRIGHT As Double, ByRef zRIGHT As Double)
            Dim tempCode As MOD_SoilCodes.General_SoilCode
            Dim HasCode As Boolean
            Dim MobFactorNails As Double
            Dim UseLimits As Boolean
            Dim MwaterFirst As Double

            ' A one-entry code holding only the slope code case for this stage; HasCode reports
            ' whether a case was found and is handed on to the load and moment routines.
            tempCode = New MOD_SoilCodes.General_SoilCode(0)
            tempCode.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, UserSoilCase1, DS, SS, HasCode)
            MobFactorNails = MOB_FACTOR_NAILS
            ' These module options are switched on here, before the slices are built, so water on
            ' the slice sides is requested from SetSlicesWithLeftRightLimits and the
            ' external-moment block is entered.
            MP_CorrectionFactorUnblancedX = 1
            UseLimits = True
            OptionCalculateExternalMoments = True
            OptionIncludeWaterOnSides = True

            ' Nail result storage is created only when the section has nails and nothing has been
            ' allocated yet.
            If DS.SoilNails.Count > 0 AndAlso NailForcesMOB Is Nothing Then
                ResizeNailResults(DS.SoilNails.Count - 1, True)
            End If

            ' Stored on the instance because later members, such as BaseSliceChecksAreProper, read
            ' DR_Side from the object rather than from an argument.
            Me.R = R
            Act_Angle = AngleAct
            Pas_Angle = AnglePas
            Me.DR_Side = DR_Side

            ' Builds the slices between the left and right limits; the load, moment and Bishop
            ' steps below all take Me and work on the slice set made here.
            SetSlicesWithLeftRightLimits(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, Windex, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode,
                                         PwedgeL, PwedgeR, AngleAct, AnglePas, CustomFailureSurface, UseSlopeCodeB, False, 1, OptForceCustomSurface, UseLimits, P3, True,
                                         xLIMLEFT, zLEFT, xLIMRIGHT, zRIGHT)

            ' Vertical slice loads within YlimMIN..YlimMax, using the one-case code built above.
            Qy_Slice(MyN, YlimMIN, YlimMax, Me, SS, DS, tempCode, DR_Side, 0, False, 1, HasCode, SLP, P3)

            If OptionCalculateExternalMoments Then
                ' The seismic moment is added only when the stage enables earthquake loading,
                ' scaled by the code's F_EQ factor; otherwise MexternalEQK keeps whatever value it
                ' already had.
                MexternalLOADS = MQX_Loads(DS, MyN, tempCode, Me, SLP, HasCode, 0, False, 1, y3Dmin, y3Dmax, P3)
                If DS.Staging(0).S(MyN).EQ_Use Then
                    MexternalEQK = M_seismic_AX(Me, SLP.Y, True, DR_Side) * tempCode.S(0).F_EQ
                End If
                Mexternal = MexternalLOADS + MexternalEQK

                ' Walls give their own resisting moment, while supports, nails, nail facings and
                ' soil reinforcement are all accumulated into MexternalSupports.
                MexternalWalls = MresistWalls(MyN, DR_Side, SS, Me, SLP, R, DS, FXresistWalls, tempUserCode, MyB, MySoils, UseSlopeCodeB, MyScratch, OptRecordScratch, WallSections, P3)
                MexternalSupports = CDbl(Mresist_Supports(MyN, DS, DR_Side, Me, SS, SLP, MySoils, MyB, tempUserCode, R, UseCustomLineMode, UseSlopeCodeB, P3, False))

                ' The nail routine receives MOB_FACTOR_NAILS as an argument, so its moment is
                ' added here without further scaling.
                Dim Mnails As Double = Bishop_PlaceSoilNailFxFyMXY(Me, DS, MyN, tempCode, MySoils, MyB, SS, SLP, MOB_FACTOR_NAILS, NailsAreInteresectedB, P3)
                MexternalSupports += Mnails

                Dim Mfacings As Double = Mresist_SoilNailFacigns(DS, MyN, SLP, tempUserCode)
                MexternalSupports += Mfacings

                ' Unlike the nail moment, the reinforcement moment is multiplied by the nail
                ' mobilization factor after it is returned.
                Dim SR As New MOD_SoilReinforcement.SoilReinforcement(0, 0, 0, 0, 0, 0, 0, 0, 0)
                Dim Mreinf As Double = SR.SoilReinf_FxFyMXY(Me, DS, MyN, tempCode, MySoils, MyB, SS, SLP, DR_Side, P3, UseSlopeCodeB)
                MexternalSupports += Mreinf * MobFactorNails

                MomentForces_VerticalEndSoilForces(SS, DS.Staging(0).S(MyN), MyN, Me, DS.Water(0, MyN), MyB, DS.Staging(0).MyWall, MySoils, tempUserCode, DS,
                                                   UseCustomLineMode, UseSlopeCodeB, SLP, DS.Staging(0).Wres, P3)
            End If

            ' Computed whether or not the external-moment block ran; the first-slice water moment
            ' is weighted by the code's F_WaterDR factor before joining the load moment.
            MwaterFirst = Slope_FirstSliceWaterMoment(Me, SLP, DR_Side)
            MexternalLOADS += MwaterFirst * tempUserCode.S(0).F_WaterDR

            ' Bishop solution for the surface; the comparison that follows uses the MdriveALL and
            ' MresistALL values present after this call.
            Slope_Bishop(MyN, DS, Me, SS, MyB, DR_Side, SLP, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempCode)

            ' Reinforcement is mobilized only when driving strictly exceeds resisting; an equal or
            ' stable case leaves every MobLE value untouched.
            If MdriveALL > MresistALL Then
                ' Only support types 8, 9 and 10 are candidates, and only those the section
                ' returns as above the elevation given by GetMinElevation.
                Dim SupTypes As New List(Of Integer)
                SupTypes.Add(8)
                SupTypes.Add(9)
                SupTypes.Add(10)

                Dim SupList As New List(Of Integer)
                Dim Zmin As Double = GetMinElevation()
                SupList = DS.ReturnSupportListAboveElevation(Zmin, SupTypes, MyN)

                If SupList.Count > 0 Then
                    Dim UsedList As New List(Of Integer)
                    Dim StartIdx As New List(Of Integer)
                    Dim Dist As New List(Of Double)
                    Dim PointsInt As New List(Of MODgraphs.Dpoint)
                    Dim Tallow As New List(Of Double)
                    Dim Tmob As New List(Of Double)
                    Dim Capped As New List(Of Boolean)
                    Dim Xint As Double
                    Dim Zint As Double

                    ' For each candidate, CAP_MSE_Reinforcement_Tension returns a capacity plus,
                    ' through ByRef arguments, a point Xint, Zint and a base index. A support is
                    ' used only when that index is valid (not -1) and the capacity is positive;
                    ' the parallel lists below stay aligned by position.
                    For [iS] As Integer = 0 To SupList.Count - 1
                        Dim Ibase As Integer = -1
                        Dim IntFlag As Boolean = False
                        Dim Tpull As Double = 0
                        Dim Tstr As Double = 0
                        Dim Isegment As Integer = 0

                        Dim Tcap As Double = CAP_MSE_Reinforcement_Tension(MyN, DS.Supports(SupList([iS])), Me, MyB, Tpull, Tstr, DR_Side, MySoils, tempUserCode, DS,
                                                                           Xint, Zint, Ibase, IntFlag, Isegment)

                        If Ibase >= 0 And Tcap > 0 Then
                            UsedList.Add(SupList([iS]))
                            ' Station in the stage's Xi results where the returned point falls;
                            ' the mobilized tension is written at this station at the end.
                            Dim Istart As Integer = Mod_Math.Find_StartPointInX(DS.Supports(SupList([iS])).SoilReinfResults(MyN).Xi, Xint)
                            StartIdx.Add(Istart)
                            PointsInt.Add(New MODgraphs.Dpoint With {.X = Xint, .Y = Zint})
                            ' Allowable tension per unit spacing: capacity divided by spacing S
                            ' and by the target factor, e.g. Tcap 90, S 1.5 and FS 2 give 30; it
                            ' is multiplied back by S when stored.
                            Tallow.Add(Tcap / DS.Supports(SupList([iS])).S / FS_TARGET_SOIL_REINF)
                            Tmob.Add(0)
                            Capped.Add(False)
                            ' Straight-line distance from the support origin (X, Z) to the
                            ' returned point; it feeds only the inverse-distance weights of method
                            ' 1.
                            Dist.Add(Math.Sqrt((Xint - DS.Supports(SupList([iS])).X) ^ 2 + (Zint - DS.Supports(SupList([iS])).Z) ^ 2))
                        End If
                    Next

                    If UsedList.Count > 0 Then
                        ' dM is the moment the reinforcement must supply. Each support's lever arm
                        ' is its depth below SLP.Y times the absolute cosine of its inclination,
                        ' so a horizontal bar 6 below SLP.Y has arm 6.
                        Dim dM As Double = MdriveALL - MresistALL
                        Dim SumArm As Double = 0
                        ' Keeps the inverse-distance weight finite when a distance is zero:
                        ' 1/(0+1) = 1.
                        Dim Offset As Double = 1

                        Select Case DS.Staging(0).S(MyN).MSE_LEMmob_ForceMETHOD
                            ' Method 0 gives one common tension to every support that is not
                            ' capped.
                            Case 0
                                For Each iSup As Integer In UsedList
                                    SumArm += (SLP.Y - DS.Supports(iSup).Z) * Math.Abs(Math.Cos(Mod_Math.RAD(DS.Supports(iSup).Angle)))
                                Next

                                ' E.g. dM 120 with arms 6 and 4 gives SumArm 10 and Tunit 120/10/2
                                ' = 6; Tunit is then raised to |SUM_DE|/n when that is larger.
                                Dim Tunit As Double = dM / SumArm / UsedList.Count
                                Dim Tmin As Double = Math.Abs(SUM_DE) / UsedList.Count
                                Tunit = Math.Max(Tunit, Tmin)

                                ' Supports whose allowable is below the common tension are capped
                                ' at their allowable. The loop repeats only while a pass caps a
                                ' new support and at least one support is still uncapped.
                                Do
                                    Dim Changed As Boolean = False
                                    Dim MaxIter As Integer = 40
                                    Dim Iter As Integer = 0

                                    For ii As Integer = 0 To UsedList.Count - 1
                                        If Not Capped(ii) Then
                                            If Tunit <= Tallow(ii) Then
                                                Tmob(ii) = Tunit
                                            Else
                                                Capped(ii) = True
                                                Tmob(ii) = Tallow(ii)
                                                Changed = True
                                            End If
                                        End If
                                    Next

                                    If Not Changed OrElse Not Capped.Contains(False) Then Exit Do

                                    Iter += 1
                                    If Iter > MaxIter Then Exit Do

                                    ' The moment carried by capped supports is removed from dM,
                                    ' and the rest is spread over the uncapped supports with the
                                    ' same formula. A higher common tension can therefore cap more
                                    ' supports on the next pass.
                                    Dim SumCapped As Double = 0
                                    Dim nCapped As Integer = 0
                                    SumArm = 0
                                    For ii As Integer = 0 To UsedList.Count - 1
                                        If Capped(ii) Then
                                            SumCapped += (SLP.Y - DS.Supports(UsedList(ii)).Z) * Math.Abs(Math.Cos(Mod_Math.RAD(DS.Supports(UsedList(ii)).Angle))) * Tmob(ii)
                                            nCapped += 1
                                        Else
                                            SumArm += (SLP.Y - DS.Supports(UsedList(ii)).Z) * Math.Abs(Math.Cos(Mod_Math.RAD(DS.Supports(UsedList(ii)).Angle)))
                                        End If
                                    Next
                                    Tunit = (dM - SumCapped) / SumArm / (UsedList.Count - nCapped)
                                Loop

                            ' Method 1 computes a total tension dM/SumArm and splits it by
                            ' inverse-distance weights 1/(Dist+1), normalized to sum to one, so
                            ' supports with a shorter distance to their returned point take more.
                            Case 1
                                Dim Weights As New List(Of Double)
                                Dim SumW As Double = 0
                                For ii As Integer = 0 To UsedList.Count - 1
                                    SumArm += (SLP.Y - DS.Supports(UsedList(ii)).Z) * Math.Abs(Math.Cos(Mod_Math.RAD(DS.Supports(UsedList(ii)).Angle)))
                                    ' E.g. distances 1 and 3 give raw weights 0.5 and 0.25,
                                    ' normalized to 2/3 and 1/3.
                                    Weights.Add(1 / (Dist(ii) + Offset))
                                    SumW += 1 / (Dist(ii) + Offset)
                                Next
                                For ii As Integer = 0 To UsedList.Count - 1
                                    Weights(ii) = Weights(ii) / SumW
                                Next

                                Dim Ttot As Double = dM / SumArm
                                ' Here |SUM_DE| is a floor on the total tension, not on each
                                ' support.
                                Dim Tmin As Double = Math.Abs(SUM_DE)
                                Ttot = Math.Max(Ttot, Tmin)

                                Do
                                    Dim Changed As Boolean = False
                                    Dim MaxIter As Integer = 40
                                    Dim Iter As Integer = 0

                                    ' The same capping rule as method 0, applied to each support's
                                    ' weighted share of the total.
                                    For ii As Integer = 0 To UsedList.Count - 1
                                        If Not Capped(ii) Then
                                            If Ttot * Weights(ii) <= Tallow(ii) Then
                                                Tmob(ii) = Ttot * Weights(ii)
                                            Else
                                                Capped(ii) = True
                                                Tmob(ii) = Tallow(ii)
                                                Changed = True
                                            End If
                                        End If
                                    Next

                                    If Not Changed OrElse Not Capped.Contains(False) Then Exit Do

                                    Iter += 1
                                    If Iter > MaxIter Then Exit Do

                                    ' Capped supports get weight zero and their moment is
                                    ' subtracted from dM, so the remaining weights are
                                    ' renormalized over the uncapped supports only.
                                    Dim SumCapped As Double = 0
                                    Dim nCapped As Integer = 0
                                    SumArm = 0
                                    Weights.Clear()
                                    SumW = 0
                                    For ii As Integer = 0 To UsedList.Count - 1
                                        If Capped(ii) Then
                                            SumCapped += (SLP.Y - DS.Supports(UsedList(ii)).Z) * Math.Abs(Math.Cos(Mod_Math.RAD(DS.Supports(UsedList(ii)).Angle))) * Tmob(ii)
                                            nCapped += 1
                                            Weights.Add(0)
                                        Else
                                            SumArm += (SLP.Y - DS.Supports(UsedList(ii)).Z) * Math.Abs(Math.Cos(Mod_Math.RAD(DS.Supports(UsedList(ii)).Angle)))
                                            Weights.Add(1 / (Dist(ii) + Offset))
                                            SumW += 1 / (Dist(ii) + Offset)
                                        End If
                                    Next
                                    Ttot = (dM - SumCapped) / SumArm
                                    For ii As Integer = 0 To UsedList.Count - 1
                                        Weights(ii) = Weights(ii) / SumW
                                    Next
                                Loop
                        End Select

                        ' MobLE keeps the largest value seen at that station, so a later, smaller
                        ' mobilization never lowers an earlier one. Station 0 is never written
                        ' because the index is at least 1, and Tmob is per unit spacing, so
                        ' multiplying by S restores the full tension.
                        For ii As Integer = 0 To UsedList.Count - 1
                            Dim iSup As Integer = UsedList(ii)
                            Dim iPt As Integer = Math.Max(StartIdx(ii), 1)
                            DS.Supports(iSup).SoilReinfResults(MyN).MobLE(iPt) = Math.Max(DS.Supports(iSup).SoilReinfResults(MyN).MobLE(iPt), Tmob(ii) * DS.Supports(iSup).S)
                        Next
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies the slice base into L1 as N+2 points: the left base point of every slice plus the
        ''' right base point of the last slice. It then stores FStemp in Property1(0). L1.PT is
        ''' replaced on each call.
        ''' </summary>
        Public Sub PassSlicesToTemporarySurface(ByRef SL As SlidingSurface, ByRef L1 As ModBorings.SurfaceLine, FStemp As Double)
            Dim i As Integer
            Dim N As Integer = SL.Slices.GetUpperBound(0)
            L1.PT = New MODgraphs.Dpoint(N + 1) {}
            For i = 0 To N
                L1.PT(i).X = SL.Slices(i).Xs1
                L1.PT(i).Y = SL.Slices(i).Zs1
            Next
            i = N + 1
            L1.PT(i).X = SL.Slices(N).Xs2
            L1.PT(i).Y = SL.Slices(N).Zs2
            L1.Property1(0) = FStemp
        End Sub

        ''' <summary>
        ''' Generates base normal stresses on every slice for the given factor of safety. On Error
        ''' Resume Next lets an error on one slice carry on with the next slice.
        ''' </summary>
        Public Sub GenerateSliceBaseStresses(ByRef S() As SlopeSlice, ByRef MyFS As Double)
            On Error Resume Next
            Dim i As Integer
            Dim N As Integer = S.GetUpperBound(0)
            For i = 0 To N
                S(i).GenerateNormalStresses(MyFS)
            Next
        End Sub

        ''' <summary>
        ''' Sets interslice force heights as a chain from the end chosen by DR_Side: left to right
        ''' when DR_Side &lt;= 0, right to left otherwise. Each slice takes its shared-boundary
        ''' height from the neighbour just processed, so the order of the loop matters.
        ''' </summary>
        Public Sub GenerateIntersliceLocations(ByRef S() As SlopeSlice, DR_Side As Integer)
            On Error Resume Next
            Dim i As Integer
            Dim N As Integer = S.GetUpperBound(0)

            If DR_Side <= 0 Then
                i = 0
                ' A start height below the base is reset to mid-height between base Zs1 and top
                ' ZT1, e.g. base 10 and top 14 give 12.
                If S(i).ZeiL < S(i).Zs1 Then
                    S(i).ZeiL = S(i).Zs1 + (S(i).ZT1 - S(i).Zs1) / 2
                End If
                ' Only this first call passes True; every later call, including the first one of
                ' the right-to-left branch, passes False.
                S(i).IntersliceForceLocation(S(i).ZeiL, True, DR_Side)
                For i = 1 To N
                    S(i).ZeiL = S(i - 1).ZeiR
                    S(i).IntersliceForceLocation(S(i).ZeiL, False, DR_Side)
                Next
            Else
                i = N
                ' The same reset at the right end, using Zs2 and ZT2.
                If S(i).ZeiR < S(i).Zs2 Then
                    S(i).ZeiR = S(i).Zs2 + (S(i).ZT2 - S(i).Zs2) / 2
                End If
                S(i).IntersliceForceLocation(S(i).ZeiR, False, DR_Side)
                For i = N - 1 To 0 Step -1
                    S(i).ZeiR = S(i + 1).ZeiL
                    S(i).IntersliceForceLocation(S(i).ZeiR, False, DR_Side)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Computes stress ratios for every nail at stage Istage. Mobilized forces are used when
        ''' the search iterates nail mobilization or FE results exist for the stage; ultimate
        ''' strength is used otherwise. A note stating which basis applies goes to MyScratch when
        ''' one is given. An exception stops the remaining nails without a message.
        ''' </summary>
        Public Shared Sub GenerateNailStressChecks(ByRef S11 As List(Of SoilNail), ByRef Istage As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                                   ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseSlopeCodeB As Boolean, ByRef UserSoilCase1 As Integer,
                                                   ByRef SL As SlopeSearch, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter)
            If S11.Count <> 0 Then
                Try
                    Dim i As Integer
                    Dim UseMobilized As Boolean = False
                    If SL.SoilNails_CalculateMobilizationFromIteration Then
                        UseMobilized = True
                    End If
                    If DS.UseFE() AndAlso DS.Staging(0).S(Istage).FEM_ResultsAvailable Then
                        UseMobilized = True
                    End If

                    Dim Msg As String
                    If UseMobilized Then
                        Msg = vbTab & "* Structural stress ratios for soil nails calculated from design structural strength" & vbCrLf
                        Msg &= vbTab & "* because mobilized forces are calculated (based on the slope stability analysis settings)"
                    Else
                        Msg = vbTab & "* Structural stress ratios for soil nails calculated from ULTIMATE design structural strength" & vbCrLf
                    End If
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG(Msg)
                    End If

                    For i = 0 To S11.Count - 1
                        S11(i).DetermineStressRatiosOneStage(Istage, UseMobilized)
                    Next
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns the code's minimum suggested global factor of safety for the stage's slope
        ''' characterization. The result is -1 when there is no code case, no slope requirements or
        ''' a characterization outside 0 to 5. When a value is found, tempECHO is replaced by the
        ''' explanation; otherwise a notice is appended to it.
        ''' </summary>
        Public Function Return_MinSuggestedFS(ByRef DS As MOD_DesignSection.DesignSection, ByRef SL As SlopeSearch, ByRef tempUSerCode As MOD_SoilCodes.General_SoilCode,
                                              ByRef UserSoilCase1 As Integer, ByRef MyN As Integer, ByRef tempECHO As String, ByRef MySpaceS As String) As Double
            Dim SC As New MOD_SoilCodes.SoilCodeCase
            Dim HasCode As Boolean = False
            Dim FSmin As Double = -1
            SC = ReturnSlopeCodeCase(MyN, tempUSerCode, UserSoilCase1, DS, SL, HasCode)

            Dim Msg As String
            If HasCode AndAlso SC.HasFSslopeRequirements Then
                Select Case DS.Staging(0).S(MyN).SlopeCharacterize
                    Case 0
                        FSmin = SC.FS_SlopeMinRequired_0General
                        Msg = MySpaceS & "General conditions for slope stability, min global FSsuggested= " & CStr(Math.Round(FSmin, 3)) & vbCrLf
                    Case 1
                        FSmin = SC.FS_SlopeMinRequired_1Excavate
                        Msg = MySpaceS & "Short term excavation for slope stability (typical for soil nails prior to facing installation), min global FSsuggested= " & CStr(Math.Round(FSmin, 3)) & vbCrLf
                    Case 2
                        FSmin = SC.FS_SlopeMinRequired_2Temporary
                        Msg = MySpaceS & "Temporary structure (long term) slope stability conditions, min global FSsuggested= " & CStr(Math.Round(FSmin, 3)) & vbCrLf
                    Case 3
                        FSmin = SC.FS_SlopeMinRequired_3Permanent
                        Msg = MySpaceS & "Permanent structure (long term) slope stability conditions, min global FSsuggested= " & CStr(Math.Round(FSmin, 3)) & vbCrLf
                    Case 4
                        FSmin = SC.FS_SlopeMinRequired_4ExtremeEQK
                        Msg = MySpaceS & "Earthquake event slope stability conditions, min global FSsuggested= " & CStr(Math.Round(FSmin, 3)) & vbCrLf
                    Case 5
                        FSmin = SC.FS_SlopeMinRequired_5ExtremeWater
                        Msg = MySpaceS & "Other extreme or high water table elevation event slope stability conditions, min global FSsuggested= " & CStr(Math.Round(FSmin, 3)) & vbCrLf
                End Select

                ' For characterizations 0 to 3, an active earthquake overrides the value with the
                ' earthquake minimum. Active means nonzero EQ_ax, EQ_Use set, positive F_EQ and a
                ' positive earthquake requirement; the reason is appended to the message.
                Select Case DS.Staging(0).S(MyN).SlopeCharacterize
                    Case 0 To 3
                        If DS.Staging(0).S(MyN).EQ_ax <> 0 And DS.Staging(0).S(MyN).EQ_Use And SC.F_EQ > 0 AndAlso SC.FS_SlopeMinRequired_4ExtremeEQK > 0 Then
                            FSmin = SC.FS_SlopeMinRequired_4ExtremeEQK
                            Msg = Msg & MySpaceS & "However earthquake conditions are applicable, thus global FSsuggested= " & CStr(Math.Round(FSmin, 3)) & vbCrLf
                        End If
                End Select
            End If

            ' The test is against the -1 sentinel, so a code value of 0 still counts as specified.
            If FSmin > -1 Then
                tempECHO = Msg
            Else
                tempECHO = tempECHO & MySpaceS & "Minimum suggested global safety factor cannot be specified for current settings. You might have to select and appropriate design approach or load combination." & vbCrLf
            End If
            Return FSmin
        End Function

        ''' <summary>
        ''' Returns True when the slices pass the closure checks; a Nothing array also returns True.
        ''' The global check sums each slice's horizontal polygon misclosure (first minus last x)
        ''' and its vertical extent from the first two y values. For example, misclosures totalling
        ''' 3 over 150 give 0.02. After that, the two end slices on the side set by DR_Side are
        ''' checked one by one.
        ''' </summary>
        Public Function BaseSliceChecksAreProper(ByRef SL() As SlopeSlice, TOL1 As Double, ByRef MyI As MODprojectInfo.ProjectInformation, IgnoreWallSlices As Boolean) As Boolean
            Dim IsOK As Boolean = True
            Dim Fx As Double, Fy As Double
            Dim Xp() As Double, Yp() As Double
            Dim Ratio As Double
            Dim iEnd As Integer, iStart As Integer
            Dim SumFy As Double

            If SL IsNot Nothing Then
                iEnd = SL.GetUpperBound(0)
                ' Slice 0 is left out of the global sums unless DR_Side is 1.
                iStart = 1
                If DR_Side = 1 Then
                    iStart = 0
                End If

                Ratio = 0
                ' With IgnoreWallSlices, slices crossed by a wall add nothing to either sum.
                If Not IgnoreWallSlices Then
                    For i As Integer = iStart To iEnd
                        Xp = Nothing
                        Yp = Nothing
                        SL(i).GenerateSliceForcePolygonPathNew(SL(i), Xp, Yp, MyI)
                        If Xp IsNot Nothing Then
                            Fx = Xp(0) - Xp(Xp.GetUpperBound(0))
                            Fy = Math.Abs(Yp(0) - Yp(1))
                        End If
                        If Fy <> 0 Then
                            Ratio += Fx
                            SumFy += Fy
                        End If
                    Next
                Else
                    For i As Integer = iStart To iEnd
                        If Not SL(i).WallIntersected Then
                            Xp = Nothing
                            Yp = Nothing
                            SL(i).GenerateSliceForcePolygonPathNew(SL(i), Xp, Yp, MyI)
                            If Xp IsNot Nothing Then
                                Fx = Xp(0) - Xp(Xp.GetUpperBound(0))
                                Fy = Math.Abs(Yp(0) - Yp(1))
                            End If
                            If Fy <> 0 Then
                                Ratio += Fx
                                SumFy += Fy
                            End If
                        End If
                    Next
                End If

                ' If no slice contributed vertical force, Ratio stays 0 and the global check
                ' passes.
                If SumFy <> 0 Then
                    Ratio = Math.Abs(Ratio / SumFy)
                End If

                If Ratio > TOL1 Then
                    IsOK = False
                ElseIf DR_Side <= 0 Then
                    ' Per-slice residual for the last two slices: horizontal loads, base normal
                    ' and side forces, plus the base shear term signed by DR_Side, divided by
                    ' SUM_FY. The ratio is signed, so only a positive excess beyond TOL1 fails.
                    For i As Integer = SL.GetUpperBound(0) - 1 To SL.GetUpperBound(0)
                        Fx = SL(i).SUM_FX + SL(i).N * Math.Sin(SL(i).an) + SL(i).EiL - SL(i).EiR
                        Fx += Math.Abs(SL(i).tB * Math.Cos(SL(i).an)) * SL(i).DR_Side
                        Fy = SL(i).SUM_FY
                        If Fy <> 0 Then
                            Ratio = Fx / Fy
                            If Ratio > TOL1 Then
                                IsOK = False
                                Exit For
                            End If
                        End If
                    Next
                Else
                    ' The mirror check on the first two slices when DR_Side is positive.
                    For i As Integer = 0 To 1
                        Fx = SL(i).SUM_FX + SL(i).N * Math.Sin(SL(i).an) + SL(i).EiL - SL(i).EiR
                        Fx += Math.Abs(SL(i).tB * Math.Cos(SL(i).an)) * SL(i).DR_Side
                        Fy = SL(i).SUM_FY
                        If Fy <> 0 Then
                            Ratio = Fx / Fy
                            If Ratio > TOL1 Then
                                IsOK = False
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            Return IsOK
        End Function

    End Class


End Module
