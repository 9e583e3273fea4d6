' Summarises the content of a design section for reports and checks, and factors the trapezoidal
' pile loads of a load group per stage. The support listing pairs the data each support reports
' with its install and deactivation stage. The critical-section finders resolve the parent
' section, then scan the parent and every section linked to it for the lowest stage-minimum toe
' safety factor. Soil nails are sorted into soil nails or rock bolts by the soil found at their
' end point. In TrapLoadGroup, CalculateAllLoadsAllStages picks the code case for each stage and
' hands it to calculateLoadFactors, which writes into Combinations at the same indices as myLoads.
Imports OpenTK.Graphics.OpenGL
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports System.Drawing.Drawing2D
Imports HelixPile.ModFEmodelGen
Imports netDxf.Header
Imports MathNet.Numerics
Imports DeepExLinkCsharp
Imports System.Runtime.InteropServices
Imports System.Runtime
Imports ETABSv1
Imports SAP2000v1
Imports HelixPile.MODsoils
Imports HelixPile.MOD_Supports

Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ''' <summary>
        ''' Builds one dictionary per support that has an install stage, in the order of Supports.
        ''' P3 is passed on to each support so it can fill in its own detailed fields. With no
        ''' supports at all, a single "cantilever" entry with count 0 is returned instead, so
        ''' callers never get an empty list.
        ''' </summary>
        Public Function GetSupportsDetailedJSON(ByRef P3 As Project3D_Deep) As List(Of Dictionary(Of String, Object))
            Dim supportsList As List(Of Dictionary(Of String, Object)) = _
            New List(Of Dictionary(Of String, Object))()

            ' Handle case with no supports
            If Supports.Count = 0 Then
                ' The cantilever entry has its own keys (type, typeName, count, wallSupportType)
                ' and none of the supportNumber or installedOnStage keys that real support entries
                ' carry.
                Dim cantileverData As New Dictionary(Of String, Object)()
                cantileverData.Add("type", "cantilever")
                cantileverData.Add("typeName", "Cantilever excavation")
                cantileverData.Add("description", "Cantilever excavation without any supports")
                cantileverData.Add("count", 0)
                cantileverData.Add("wallSupportType", "Self-supporting")
                supportsList.Add(cantileverData)
                Return supportsList
            End If

            ' Process all active supports
            Dim activeSupportCount As Integer = 0

            For Each s As Support In Supports
                ' The counter goes up before the stage check, so a skipped support still uses up a
                ' number. If the second support has no active stage, the third is reported as
                ' supportNumber 3.
                activeSupportCount += 1

                ' Find installation stage
                Dim installStage As Integer = s.ReturnFirstActiveStage()
                ' A negative first active stage means the support is never installed, so it gets
                ' no entry.
                If installStage < 0 Then Continue For

                ' Create a detailed info dictionary
                Dim suppInfo As New Dictionary(Of String, Object)()

                ' Basic installation info
                Dim deactivationInfo As String = s.ReturnDeactivatedAfterInteger(installStage)
                suppInfo.Add("supportNumber", activeSupportCount)
                suppInfo.Add("installedOnStage", installStage)
                suppInfo.Add("deactivationInfo", deactivationInfo)

                ' Get the detailed properties from the support object
                Dim detailedProps As Dictionary(Of String, Object) = _
                    s.GetDetailedDescriptionJSON(P3, activeSupportCount)

                ' Merge the detailed properties into our output
                For Each kvp In detailedProps
                    ' Dictionary.Add throws ArgumentException on a duplicate key. The support's
                    ' detailed dictionary must therefore not repeat supportNumber,
                    ' installedOnStage or deactivationInfo.
                    suppInfo.Add(kvp.Key, kvp.Value)
                Next

                supportsList.Add(suppInfo)
            Next

            Return supportsList
        End Function

        ' Helper method for wall descriptions
        Private Function GetWallDescription(ByVal wallIndex As Integer) As String
            ' Zero-based index to label: 0 gives "1st wall", 1 gives "2nd wall", and 2 gives "3
            ' wall" through the Case Else branch.
            Select Case wallIndex
                Case 0
                    Return "1st wall"
                Case 1
                    Return "2nd wall"
                Case Else
                    Return (wallIndex + 1) & " wall"
            End Select
        End Function
        ''' <summary>
        ''' Returns the index of the section with the lowest rotational toe safety factor for wall
        ''' iW among the parent and the sections linked to it, and writes that factor to fsmin.
        ''' Because the comparison is strict, a tie keeps the section found first. The search starts
        ''' from 100, so if every factor is 100 or more the parent index and 100 come back. For
        ''' example, parent 0 at 1.8 and linked section 2 at 1.3 give 2 and fsmin = 1.3.
        ''' </summary>
        Public Shared Function ReturnCriticalDS_ToeFSrotation(ByRef DS() As DesignSection, ByRef DSindex As Integer,
                                                      ByRef iW As Integer,
                                                      Optional ByRef fsmin As Double = 0.0) As Integer

            Dim iParent As Integer = GetMyDSparent(DS, DSindex) 'this might be different than DSindex

            Dim fs As Double
            Dim fsm As Double = 100
            Dim iDSmostU As Integer = iParent


            For iDS = 0 To DS.GetUpperBound(0)
                If iDS = iParent Then
                    fs = DS(iDS).ReturnToeFSrotMin(iW)
                    If fs < fsm Then
                        fsm = fs
                        iDSmostU = iDS
                    End If
                ElseIf DS(iDS).LinkToDesignSection Then
                    ' Sections linked to some other parent, and sections with no link, play no
                    ' part in the search.
                    If DS(iDS).LinkIndex = iParent Then 'incorporate all child designsections
                        fs = DS(iDS).ReturnToeFSrotMin(iW)
                        If fs < fsm Then
                            fsm = fs
                            iDSmostU = iDS
                        End If
                    End If
                End If
            Next

            ' fsmin is ByRef, so only callers that pass a variable receive the minimum.
            fsmin = fsm


            Return iDSmostU
        End Function
        ''' <summary>
        ''' Same search as the rotation variant, but it compares the stage-minimum passive toe
        ''' safety factor (ReturnToeFSpassMin).
        ''' </summary>
        Public Shared Function ReturnCriticalDS_ToeFSpass(ByRef DS() As DesignSection, ByRef DSindex As Integer,
                                                      ByRef iW As Integer,
                                                      Optional ByRef fsmin As Double = 0.0) As Integer

            Dim iParent As Integer = GetMyDSparent(DS, DSindex) 'this might be different than DSindex

            Dim fs As Double
            Dim fsm As Double = 100
            Dim iDSmostU As Integer = iParent


            For iDS = 0 To DS.GetUpperBound(0)
                If iDS = iParent Then
                    fs = DS(iDS).ReturnToeFSpassMin(iW)
                    If fs < fsm Then
                        fsm = fs
                        iDSmostU = iDS
                    End If
                ElseIf DS(iDS).LinkToDesignSection Then
                    ' Only sections whose LinkIndex points at the resolved parent are compared.
                    If DS(iDS).LinkIndex = iParent Then 'incorporate all child designsections
                        fs = DS(iDS).ReturnToeFSpassMin(iW)
                        If fs < fsm Then
                            fsm = fs
                            iDSmostU = iDS
                        End If
                    End If
                End If
            Next

            fsmin = fsm


            Return iDSmostU
        End Function
        ''' <summary>
        ''' Same search again, driven by ReturnToeFSbearingMin. The result is still the parent index
        ''' with fsmin 100 when no factor drops below 100.
        ''' </summary>
        Public Shared Function ReturnCriticalDS_ToeFSbearing(ByRef DS() As DesignSection, ByRef DSindex As Integer,
                                                      ByRef iW As Integer,
                                                      Optional ByRef fsmin As Double = 0.0) As Integer

            Dim iParent As Integer = GetMyDSparent(DS, DSindex) 'this might be different than DSindex

            Dim fs As Double
            Dim fsm As Double = 100
            Dim iDSmostU As Integer = iParent


            For iDS = 0 To DS.GetUpperBound(0)
                If iDS = iParent Then
                    fs = DS(iDS).ReturnToeFSbearingMin(iW)
                    If fs < fsm Then
                        fsm = fs
                        iDSmostU = iDS
                    End If
                ElseIf DS(iDS).LinkToDesignSection Then
                    ' Sections linked to the parent are included as children of that parent.
                    If DS(iDS).LinkIndex = iParent Then 'incorporate all child designsections
                        fs = DS(iDS).ReturnToeFSbearingMin(iW)
                        If fs < fsm Then
                            fsm = fs
                            iDSmostU = iDS
                        End If
                    End If
                End If
            Next

            fsmin = fsm


            Return iDSmostU
        End Function
        ''' <summary>
        ''' Lowest ToeFSrot over the stages of wall iW in which any wall is active. The loop runs
        ''' through index n inclusive, so Staging(iW).S must hold at least n+1 stages. If no stage
        ''' has an active wall, the start value 100 is returned.
        ''' </summary>
        Public Function ReturnToeFSrotMin(ByRef iW As Integer) As Double

            Dim fs As Double = 100
            Dim n As Integer = Me.GetNumberOfStages()
            For i = 0 To n
                If Me.Staging(iW).S(i).AnyWallIsActive Then
                    fs = Math.Min(fs, Me.Staging(iW).S(i).ToeFSrot)
                End If
            Next
            Return fs
        End Function
        ''' <summary>
        ''' Same stage scan as ReturnToeFSrotMin, reading ToeFSpas. It also returns 100 when no
        ''' stage has an active wall.
        ''' </summary>
        Public Function ReturnToeFSpassMin(ByRef iW As Integer) As Double

            Dim fs As Double = 100
            Dim n As Integer = Me.GetNumberOfStages()
            For i = 0 To n
                If Me.Staging(iW).S(i).AnyWallIsActive Then
                    fs = Math.Min(fs, Me.Staging(iW).S(i).ToeFSpas)
                End If
            Next
            Return fs
        End Function
        ''' <summary>
        ''' Same stage scan, reading FS_Bearing, with 100 as the result when nothing qualifies.
        ''' </summary>
        Public Function ReturnToeFSbearingMin(ByRef iW As Integer) As Double

            Dim fs As Double = 100
            Dim n As Integer = Me.GetNumberOfStages()
            For i = 0 To n
                If Me.Staging(iW).S(i).AnyWallIsActive Then
                    fs = Math.Min(fs, Me.Staging(iW).S(i).FS_Bearing)
                End If
            Next
            Return fs
        End Function
        ''' <summary>
        ''' FE takes precedence over springs; limit equilibrium is reported only when both flags are
        ''' off.
        ''' </summary>
        Public Function ReturnAnalysisDescription() As String
            If Me.UseFE Then
                Return "Finite element"
            ElseIf Me.UseSprings Then
                Return "Nonlinear soil springs"
            Else
                Return "Limit equilibrium"
            End If
        End Function

        ''' <summary>
        ''' Only the staging of wall 0 is examined. A stage counts when EQ_Use is set and EQ_ax is
        ''' non-zero, so a negative acceleration also counts.
        ''' </summary>
        Public Function HasSeismic() As Boolean

            Dim nStages As Integer = GetNumberOfStages()
            For i = 0 To nStages
                If Staging(0).S(i).EQ_Use And Staging(0).S(i).EQ_ax <> 0 Then Return True
            Next

            Return False
        End Function
        ''' <summary>
        ''' Takes the maximum EQ_ax over the wall-0 stages that use seismic loading, starting from
        ''' 0. If every such ax is negative, the result is 0.
        ''' </summary>
        Public Function ReturnSeismic_AxMax() As Double
            If Not HasSeismic() Then Return 0

            Dim ax As Double = 0
            Dim nStages As Integer = GetNumberOfStages()
            For i = 0 To nStages
                If Staging(0).S(i).EQ_Use Then ax = Math.Max(ax, Staging(0).S(i).EQ_ax)
            Next

            Return ax
        End Function
        ''' <summary>
        ''' True as soon as one tieback element has its start attached by group-number connection to
        ''' a support of type ActiveTieBackWall. Tiebacks attached in any other way are not counted.
        ''' </summary>
        Public Function HasTiedowns() As Boolean

            If Me.SupportElements.Count = 0 Then Return False

            For Each s As SupportElement In Me.SupportElements
                If s.Type = isupportElements.tieback Then
                    If s.ConnectionTypeStart = SupportConnectionType.InsertionPoint_byCoordinates_GroupNumberIsConnection Then 'support connection
                        ' The tag lookup can come back empty, in which case the element is skipped
                        ' rather than failing.
                        Dim ix As Support = TagManager.ReturnSupportFromTag(Me, s.ConnectStartItemTag)
                        If Not ix Is Nothing Then
                            If ix.Type = iSupports.ActiveTieBackWall Then Return True
                        End If
                    End If
                End If
            Next


            Return False
        End Function

        ''' <summary>
        ''' True when any pile element starts on a support, resolved through its start tag, whose
        ''' type is Slab.
        ''' </summary>
        Public Function HasPilesOnSlabSupport() As Boolean

            If Me.SupportElements.Count = 0 Then Return False

            For Each s As SupportElement In Me.SupportElements
                If s.Type = iSupportElements.Pile Then
                    If s.ConnectionTypeStart = SupportConnectionType.InsertionPoint_byCoordinates_GroupNumberIsConnection Then 'support connection
                        Dim ix As Support = TagManager.ReturnSupportFromTag(Me, s.ConnectStartItemTag)
                        If Not ix Is Nothing Then
                            If ix.Type = SupportType.Slab Then Return True
                        End If
                    End If
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' A pile whose start connection is InsertionPoint_NotSpecified is not attached to any
        ''' support, and finding one is enough to return True.
        ''' </summary>
        Public Function HasPileElementsInSoil() As Boolean

            If Me.SupportElements.Count = 0 Then Return False

            For Each s As SupportElement In Me.SupportElements
                If s.Type = iSupportElements.Pile Then
                    If s.ConnectionTypeStart = SupportConnectionType.InsertionPoint_NotSpecified Then 'support element start

                        Return True
                    End If
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' A nail counts as a soil nail when the soil at its end point (x2, z2), looked up at stage
        ''' nS, is not rock. HasRockBolts applies the opposite test.
        ''' </summary>
        Public Function HasSoilNails() As Boolean

            If Me.SoilNails.Count = 0 Then Return False

            Dim nS As Integer = Me.GetNumberOfStages()

            If Me.SoilNails.Count = 0 Then Return False
            For Each sN As SoilNail In Me.SoilNails
                If Not PointIsInRock(nS, sN.x2, sN.z2, Project3D) Then
                    Return True
                End If
            Next

            Return False
        End Function
        ''' <summary>
        ''' Counts the nails whose end point is not in rock. Added to NumberOfRockBolts it always
        ''' equals SoilNails.Count.
        ''' </summary>
        Public Function NumberOfSoilNails() As Integer

            Dim N As Integer = 0

            If Me.SoilNails.Count = 0 Then Return 0
            Dim nS As Integer = Me.GetNumberOfStages()

            If Me.SoilNails.Count = 0 Then Return 0
            For Each sN As SoilNail In Me.SoilNails
                If Not PointIsInRock(nS, sN.x2, sN.z2, Project3D) Then
                    N += 1
                End If
            Next

            Return N
        End Function
        ''' <summary>
        ''' True when at least one nail ends in rock at the stage index given by GetNumberOfStages.
        ''' </summary>
        Public Function HasRockBolts() As Boolean

            If Me.SoilNails.Count = 0 Then Return False

            Dim nS As Integer = Me.GetNumberOfStages()
            If Me.SoilNails.Count = 0 Then Return False
            For Each sN As SoilNail In Me.SoilNails
                If PointIsInRock(nS, sN.x2, sN.z2, Project3D) Then
                    Return True
                End If
            Next

            Return False
        End Function
        ''' <summary>
        ''' Counts the nails whose end point (x2, z2) lies in rock.
        ''' </summary>
        Public Function NumberOfRockBolts() As Integer

            Dim N As Integer = 0

            If Me.SoilNails.Count = 0 Then Return 0
            Dim nS As Integer = Me.GetNumberOfStages()

            If Me.SoilNails.Count = 0 Then Return 0
            For Each sN As SoilNail In Me.SoilNails
                If PointIsInRock(nS, sN.x2, sN.z2, Project3D) Then
                    N += 1
                End If
            Next

            Return N
        End Function
        ''' <summary>
        ''' Looks up the soil at (x, z) for stage MyN with the first user soil code, the project
        ''' soils, slabs and borings. No soil found gives False, and only SoilType 5 gives True.
        ''' </summary>
        Public Function PointIsInRock(ByRef MyN As Integer, ByRef x As Double, ByRef z As Double, ByRef P3 As Project3D_Deep) As Boolean

            Dim s As Soil = SoilAt_XYZ_DS(MyN, x, z, P3.Soils, UserSoilCodes(0), False, False, False, P3.Slabs, P3.Borings, P3)
            If s Is Nothing Then Return False
            If s.SoilType = 5 Then Return True

            Return False
        End Function
        ''' <summary>
        ''' Reports improvement when a soil change of TYPE 0 or -1 with VAR 3 sets a value above the
        ''' cohesion threshold. It also reports it when a soil zone, at a stage where it is active,
        ''' uses a soil whose E and c both exceed their thresholds and that zone meets a wall's
        ''' ground profile.
        ''' </summary>
        Public Function HasSoilImprovement(ByRef P3 As Project3D_Deep) As Boolean

            Dim maxC As Double = 500 'Pa\

            ' The 500 threshold is scaled to the project units for unit systems above 1. Unit
            ' system 1 uses the raw value.
            If ProjectInfo.UnitSystem > 1 Then maxC *= ModMain.DetermineUnitConvertorCohesion(1, ProjectInfo.UnitSystem)

            If Me.Soil_Changes.Count > 0 Then
                For Each letsGo As SOIL_CHANGE In Me.Soil_Changes
                    If letsGo.TYPE = 0 Or letsGo.TYPE = -1 Then
                        If letsGo.VAR = 3 Then
                            If letsGo.VAL > maxC Then
                                Return True
                            End If
                        End If
                    End If
                Next
            End If
            If Me.SoilZones.Count > 0 Then

                ' The 2000 kPa stiffness threshold gets the same scaling for unit systems above 1.
                Dim maxE As Double = 2000 'kPa
                If ProjectInfo.UnitSystem > 1 Then
                    maxE *= ModMain.DetermineUnitConvertorStress(1, ProjectInfo.UnitSystem)
                End If

                Dim nStages As Integer = Me.GetNumberOfStages
                For ns = 0 To nStages
                    For Each letsGo As SoilZone In Me.SoilZones
                        If letsGo.GetActiveState(ns) Then
                            Dim iOut As Integer = 0
                            Dim iSoil As Integer = letsGo.GetSoilIndexAtStage(ns, iOut)
                            ' Index 0 and indices beyond the project soil list are ignored, which
                            ' keeps P3.Soils(iSoil) in range.
                            If iSoil > 0 Then
                                If iSoil <= P3.Soils.Count - 1 Then
                                    ' Both stiffness and cohesion must exceed the thresholds. A
                                    ' stiff soil with low cohesion does not count.
                                    If P3.Soils(iSoil).E > maxE And P3.Soils(iSoil).c > maxC Then
                                        ' Every wall index up to GetNumberOfWalls inclusive is
                                        ' tested at the same stage ns.
                                        For iW = 0 To Me.GetNumberOfWalls
                                            If Me.SoilZoneIntersected(Me.Staging(iW).S(ns), letsGo) Then Return True
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If
            Return False
        End Function
        ''' <summary>
        ''' Probes the zone at four x positions: the last point of the left surface, the first point
        ''' of the right surface, and each of these shifted by 0.1. For xs = 5 and xe = 15 the
        ''' probes are 5, 15, 4.9 and 15.1.
        ''' </summary>
        Public Function SoilZoneIntersected(ByRef sT As Stage, ByRef s As SoilZone) As Boolean

            Dim xs As Double = sT.SurfaceL(sT.SurfaceL.GetUpperBound(0)).x
            Dim xe As Double = sT.SurfaceR(0).x

            If s.IsIntersected(xs) Then Return True
            If s.IsIntersected(xe) Then Return True
            If s.IsIntersected(xs - 0.1) Then Return True
            If s.IsIntersected(xe + 0.1) Then Return True

            Return False
        End Function

    End Class
    Partial Public Class TrapLoadGroup

        ''' <summary>
        ''' Unfactored trapezoidal loads. Combinations holds the factored copies at the same
        ''' indices, so it must have at least as many entries as myLoads.
        ''' </summary>
        Public myLoads As New List(Of BasicLoadTrap)
        Public Combinations As New List(Of BasicLoadTrap)
        Public alongPile As Boolean = True

        ''' <summary>
        ''' For each stage, resets the working code, loads the stage's temporary user code and
        ''' factors the loads with that code's first case S(0). On Error Resume Next means a failing
        ''' statement, such as a missing Combinations entry, is skipped and the loop carries on.
        ''' </summary>
        Public Sub CalculateAllLoadsAllStages(ByRef DS As DesignSection, ByRef iPile As Integer)

            On Error Resume Next

            Dim iUserCode As Integer = DS.Return_UserCodeIndex()
            Dim userCodeApplied As MOD_SoilCodes.General_SoilCode = Nothing
            MOD_SoilCodes.Reset_SoilCode(userCodeApplied)

            For nS = 0 To DS.Stages().Count - 1
                DS.Return_TempUserCode(nS, iUserCode, userCodeApplied)

                calculateLoadFactors(nS, userCodeApplied.S(0), DS, iPile)
            Next

        End Sub
        ''' <summary>
        ''' First adds each load, factored with mode 1 and with mode -1, onto the pile's own stage
        ''' totals, giving two horizontal and two vertical totals. The comparison of each pair then
        ''' picks the mode used to scale every load's Qxs and Qxf (or Qzs and Qzf).
        ''' </summary>
        Public Sub calculateLoadFactors(nstage As Integer, ByRef S As MOD_SoilCodes.SoilCodeCase, ByRef DS As DesignSection, ByRef iPile As Integer)


            ' The totals are Single, so the large and small sums are compared at single precision.
            Dim maxLoad As Single = DS.PileSupports(iPile).MyLoads.TotalLoadXmax(nstage)
            Dim minLoad As Single = DS.PileSupports(iPile).MyLoads.TotalLoadXmin(nstage)
            Dim maxLoadZ As Single = DS.PileSupports(iPile).MyLoads.TotalLoadZcomp(nstage)
            Dim minLoadz As Single = DS.PileSupports(iPile).MyLoads.TotalLoadZtension(nstage)

            For i As Integer = 0 To Me.myLoads.Count - 1
                maxLoad += myLoads(i).CalculateStageLoad(myLoads(i).ForceHor(nstage), S, 1)
                minLoad += myLoads(i).CalculateStageLoad(myLoads(i).ForceHor(nstage), S, -1)
                maxLoadZ += myLoads(i).CalculateStageLoad(myLoads(i).ForceVer(nstage), S, 1)
                minLoadz += myLoads(i).CalculateStageLoad(myLoads(i).ForceVer(nstage), S, -1)
            Next


            For i As Integer = 0 To Me.myLoads.Count - 1

                ' When the two horizontal totals are equal, the mode -1 branch is taken.
                If minLoad < maxLoad Then
                    ' The factor is computed for a unit load with the sign of ForceHor. For
                    ' example, ForceHor = -20 passes -1, and the result scales the stored Qxs and
                    ' Qxf values of the load.
                    Combinations(i).Qxs(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceHor(nstage)), S, 1) * myLoads(i).Qxs(nstage)
                    Combinations(i).Qxf(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceHor(nstage)), S, 1) * myLoads(i).Qxf(nstage)
                Else
                    Combinations(i).Qxs(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceHor(nstage)), S, -1) * myLoads(i).Qxs(nstage)
                    Combinations(i).Qxf(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceHor(nstage)), S, -1) * myLoads(i).Qxf(nstage)
                End If

                ' The vertical pair is compared on its own, so the horizontal and vertical modes
                ' of a load can differ.
                If minLoadz < maxLoadZ Then
                    Combinations(i).Qzs(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceVer(nstage)), S, 1) * myLoads(i).Qzs(nstage)
                    Combinations(i).Qzf(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceVer(nstage)), S, 1) * myLoads(i).Qzf(nstage)
                Else
                    Combinations(i).Qzs(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceVer(nstage)), S, -1) * myLoads(i).Qzs(nstage)
                    Combinations(i).Qzf(nstage) = myLoads(i).CalculateStageLoad(Math.Sign(myLoads(i).ForceVer(nstage)), S, -1) * myLoads(i).Qzf(nstage)
                End If

            Next

        End Sub
        ''' <summary>
        ''' Sums the factored vertical forces of the loads active at stage MyN1, using mode 1 for
        ''' compression and mode -1 for tension. The stage is clamped to the last index of each
        ''' load's IsActive array: MyN1 = 7 with an upper bound of 4 reads stage 4 for both IsActive
        ''' and ForceVer.
        ''' </summary>
        Public Function ReturnTrapezoidalLoadAxial(ByRef MyN1 As Integer, IsTension As Boolean, ByRef S As MOD_SoilCodes.SoilCodeCase) As Double

            Dim InnerSum As Double = 0
            Dim partSum As Double

            ' With no load list, or an empty one, there is nothing to add and 0 is returned.
            If myLoads Is Nothing Then Return 0
            If myLoads.Count = 0 Then Return 0

            If IsTension = False Then
                For i As Integer = 0 To myLoads.Count - 1

                    Dim n As Integer = Math.Min(MyN1, myLoads(i).IsActive.GetUpperBound(0))
                    If myLoads(i).IsActive(n) Then
                        partSum = myLoads(i).CalculateStageLoad(myLoads(i).ForceVer(n), S, 1)  'use benefit if still controling 
                        InnerSum += partSum
                    End If

                Next
            Else
                ' The tension branch repeats the compression loop with mode -1, so the same active
                ' loads give the opposite-mode sum.
                For i As Integer = 0 To myLoads.Count - 1
                    Dim n As Integer = Math.Min(MyN1, myLoads(i).IsActive.GetUpperBound(0))
                    If myLoads(i).IsActive(n) Then
                        partSum = myLoads(i).CalculateStageLoad(myLoads(i).ForceVer(n), S, -1)  'use benefit if still controling 
                        InnerSum += partSum
                    End If
                Next
            End If

            Return InnerSum
        End Function

    End Class

End Module
