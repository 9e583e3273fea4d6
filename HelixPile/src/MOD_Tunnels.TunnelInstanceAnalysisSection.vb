' Gives tunnel sections list-level XML writing and reading, tag lookups, unit scaling and lining
' area, weight and thickness formulas chosen by SHAPE_TYPE. It also gives tunnel instances the
' setup of a stage-wise analysis section, outer-boundary line intersection, a size estimate,
' per-stage extreme-value queries, unit scaling and cloning. Instances find their section by
' matching their SectionTag against each section's Tag, so both lookups and getD depend on those
' tags. getAnalysisSection sizes the per-stage lists and may add TunnelResults entries, and the
' extreme-value queries later read those entries by stage index.
Imports System.Xml
Imports GMap.NET.Internals
Imports Microsoft.Office.Interop

Imports System.Windows.Forms.DataVisualization.Charting
Imports Label = System.Windows.Forms.Label
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports MathNet

Partial Module MOD_Tunnels

    Partial Public Class TunnelSection

        ''' <summary>
        ''' Writes one TunnelSections element holding every section in list order, with each section
        ''' numbered from 0 upward through WriteToXML.
        ''' </summary>
        Public Shared Sub WriteListToXML(ByRef w As XmlWriter, ByRef T As List(Of TunnelSection))
            w.WriteStartElement("TunnelSections")
            ' The attribute named ID holds the number of sections, not an identifier, so an empty
            ' list writes ID="0" with no children.
            w.WriteAttributeString("ID", T.Count)
            ' Starts at -1 so the first increment gives the first section index 0.
            Dim ID As Integer = -1
            For Each mysec In T
                ID += 1
                mysec.WriteToXML(w, ID)
            Next

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Rebuilds T from the nodes and skips any node whose LocalName is not TunnelSection, so
        ''' the result can hold fewer items than the node list.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef xl As Xml.XmlNodeList, ByRef T As List(Of TunnelSection))
            ' Clearing first means reading replaces the list rather than appending to it.
            T.Clear()
            For Each x1 As XmlNode In xl
                Select Case x1.LocalName
                    Case "TunnelSection"
                        Dim NT As New TunnelSection(False)
                        NT.ReadFromXML(x1.ChildNodes)
                        T.Add(NT)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Linear search that returns the first section whose Tag equals mytag, or Nothing when
        ''' none match, so callers must handle Nothing.
        ''' </summary>
        Public Shared Function ReturnBasedOnTag(ByRef mytag As String, ByRef TunnelSections As List(Of TunnelSection)) As TunnelSection
            For Each T In TunnelSections
                If T.Tag = mytag Then
                    Return T
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search as ReturnBasedOnTag but gives the zero-based position, with -1 when nothing
        ''' matches; with duplicate tags the first one wins.
        ''' </summary>
        Public Shared Function ReturnIndexBasedOnTag(ByRef mytag As String, ByRef TunnelSections As List(Of TunnelSection)) As Integer
            Dim ID As Integer = -1
            For Each T In TunnelSections
                ID += 1
                If T.Tag = mytag Then
                    Return ID
                End If
            Next
            Return -1
        End Function


        ''' <summary>
        ''' Scales every length dimension by the length factor U.L; DoRound is only passed on to the
        ''' filler.
        ''' </summary>
        Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            r *= U.L
            b *= U.L
            H *= U.L
            rH *= U.L
            rV *= U.L
            ' Runs after the five dimensions are scaled, so it is given the new values.
            Call updategenericsection(Me)
            ' Shape 4 also needs its generic section scaled with the same length factor.
            If Me.SHAPE_TYPE = 4 Then
                GenericSection.UpdateUnits(U.L)
            End If
            TunnelFiller.ModifyUnits(U, DoRound)
        End Sub

        ''' <summary>
        ''' Lining weight per unit length: lining area times Weq divided by the equivalent thickness
        ''' heq, so Weq/h acts as a density. Any shape other than 0 or 1 returns 0.
        ''' </summary>
        Public Function ReturnTotalWeigth(ByRef LSEC As List(Of LiningSection)) As Double
            Dim Wlining As Double = LSEC(Me.LiningId_final).Weq

            Select Case Me.SHAPE_TYPE
                Case 0
                    Dim h = LSEC(Me.LiningId_final).heq
                    Dim myrho As Double = Wlining / h
                    ' Ring area times density; for r = 5, h = 0.5 and Weq = 12.5 this is pi*(25 -
                    ' 20.25) = 14.92, times 12.5/0.5 = 25, giving about 373.
                    Return Math.PI * ((Me.r) ^ 2 - ((Me.r - h) ^ 2)) * myrho
                Case 1
                    Dim h = LSEC(Me.LiningId_wall).heq
                    Dim myrho As Double = LSEC(Me.LiningId_wall).Weq / h
                    ' Shape 1 uses the wall lining and subtracts h once from each side; for b = 4,
                    ' H = 3 and h = 0.5 the area is 12 - 3.5*2.5 = 3.25.
                    Return (Me.b * Me.H - ((Me.b - h) * (Me.H - h))) * myrho
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Lining cross-section area using the same formulas as ReturnTotalWeigth without the
        ''' density factor. Cases 2, 3 and 4 reach the end with no Return, so the function yields
        ''' the Double default of 0.
        ''' </summary>
        Public Function ReturnCrossSectionArea(ByRef LSEC As List(Of LiningSection)) As Double
            Dim Wlining As Double = LSEC(Me.LiningId_final).Weq
            Select Case Me.SHAPE_TYPE
                Case 0
                    Dim h = LSEC(Me.LiningId_final).heq
                    ' Annulus between radius r and r - h; with r = 5 and h = 0.5 this gives about
                    ' 14.92.
                    Return Math.PI * ((Me.r) ^ 2 - ((Me.r - h) ^ 2))
                Case 1
                    Dim h = LSEC(Me.LiningId_wall).heq
                    Dim myrho As Double = Wlining / h
                    Return (Me.b * Me.H - ((Me.b - h) * (Me.H - h)))
                Case 2
                Case 3
                Case 4
            End Select
        End Function

        ''' <summary>
        ''' Gives the inner clear area left inside the lining, which is 0 for shapes other than 0
        ''' and 1.
        ''' </summary>
        Public Function ReturnOpeningArea(ByRef LSEC As List(Of LiningSection))
            Dim A As Double = 0
            Select Case Me.SHAPE_TYPE
                Case 0
                    Dim h = LSEC(Me.LiningId_final).heq

                    ' Circle of radius r - h; for r = 5 and h = 0.5 this is pi*20.25, about 63.6.
                    A = Math.PI * ((Me.r - h) ^ 2)
                Case 1
                    Dim h = LSEC(Me.LiningId_wall).heq
                    ' For b = 4, H = 3 and h = 0.5 this is 3.5*2.5 = 8.75; adding the lining area
                    ' of 3.25 gives back the full area of 12.
                    A = ((Me.b - h) * (Me.H - h))
                Case 2
                Case 3
                Case 4
            End Select
            Return A
        End Function

        ''' <summary>
        ''' Gross area enclosed by the outer boundary: pi*r^2 for shape 0 and b*H for shape 1. A is
        ''' never set for other shapes, so they return 0.
        ''' </summary>
        Public Function ReturnFullArea(ByRef LSEC As List(Of LiningSection)) As Double
            Dim A As Double

            Select Case Me.SHAPE_TYPE
                Case 0
                    Dim h = LSEC(Me.LiningId_final).heq
                    A = (Math.PI * (Me.r) ^ 2)
                Case 1
                    Dim h = LSEC(Me.LiningId_wall).heq
                    A = (Me.b * Me.H)
                Case 2

                Case 3

                Case 4

            End Select
            Return A
        End Function

        ''' <summary>
        ''' Lining thickness heq, taken from the final lining for shape 0 and from the wall lining
        ''' for shape 1; other shapes return 0.
        ''' </summary>
        Public Function ReturnThickness(ByRef LSEC As List(Of LiningSection)) As Double
            Dim h As Double
            Select Case Me.SHAPE_TYPE
                Case 0
                    h = LSEC(Me.LiningId_final).heq
                Case 1
                    h = LSEC(Me.LiningId_wall).heq
            End Select
            Return h
        End Function
    End Class


    ''' <summary>
    ''' Represents a defined tunnel instance in 3D
    ''' </summary>
    Public Partial Class TunnelInstance
        Public Name As String
        Public Tag As String
        Public x As Double
        Public z As Double
        ''' <summary>
        ''' Defaults to 1 and is copied by Clone.
        ''' </summary>
        Public Rinter As Double = 1

        Public SectionTag As String
        Public StageParam As New List(Of TunnelInstanceStageProperties)
        Public ConsolidationParam As New List(Of TunnelInstanceStageProperties)
        Public StiffnessParam As New List(Of TunnelInstanceStageProperties)
        Public Models As New List(Of TunnelModelRegion)
        Public TunnelResults As New List(Of TunnelSegmentResults)
        Public calcSoilLoss As New List(Of Double)

        ''' <summary>
        ''' Flow rate per stage (km/s)
        ''' </summary>
        Public FlowRate As New List(Of Double)
        ''' <summary>
        ''' Define the type of water boundary conditions
        ''' </summary>
        Public WaterBoundaries As Integer = WaterBoundaries_closed
        ''' <summary>
        ''' The three constants are the allowed values of WaterBoundaries, and closed (0) is the
        ''' default.
        ''' </summary>
        Public Const WaterBoundaries_closed = 0
        Public Const WaterBoundaries_perm = 1
        ''' <summary>
        ''' Specify user defined water boundaries from the 2D FE Model
        ''' </summary>
        Public Const WaterBoundaries_User = 2

        Public Rings As New List(Of TunnelRing2D)
        Public JointResults As New List(Of SegmentalJointResultHolder)
        ''' <summary>
        ''' Reference tunnel boring machine point
        ''' </summary>
        Public TBM_PROFILE_TAG As String
        ''' <summary>
        ''' Flag to specify if tunnel joint crack widths are to be calculated (in kinematic stages)
        ''' </summary>
        ''' <remarks></remarks>
        Public CalculateCrackWidths As Boolean
        ''' <summary>
        ''' Scaled by u.Dmm in ModifyUnits no matter what sign each entry has.
        ''' </summary>
        Public GasketOffsets As New List(Of Double)
        ''' <summary>
        ''' Defining the percentage of the gasket opening after consolidation - after this specified time, the gasket opening is fully released
        ''' </summary>
        Public GasketRelaxationPercent As Double = 50
        ''' <summary>
        ''' Define the maximum allowable gasket opening in SLS - if negative, no check is performed
        ''' </summary>
        Public GasketMaxDXSLS As Double = -1
        ''' <summary>
        ''' Copied as-is by Clone and left unchanged by ModifyUnits.
        ''' </summary>
        Public SpecifyTrackBaseRotation As Boolean = False
        Public UserDefinedTrackBaseRotation As Double = 0

        Public Trains As New List(Of MOD_TrainLoads.TrainStageHolder)

        ''' <summary>
        ''' Fire specifications
        ''' </summary>
        Public FireOptions As New List(Of TunnelFireOptions)

        ''' <summary>
        ''' Minimum allowable displacement difference between adjacent rings
        ''' </summary>
        ''' <remarks>If negative (defalut) is not taken into account</remarks>
        Public MinSegmentOffsetDX As Double = -1

        ''' <summary>
        ''' Direct internal line loads applied on rings
        ''' </summary>
        Public InternalLineLoads As New List(Of MOD_Tunnels.TunnelInternalLoad)


        ''' <summary>
        ''' Reclaims the corresponding tunnel section
        ''' </summary>
        ''' <param name="Nstages"></param>
        ''' <param name="TunnelSections"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getAnalysisSection(ByVal Nstages As Integer, ByRef TunnelSections As List(Of TunnelSection), OptClearTunnelResults As Boolean)
            ' Takes the object that copyme returns for the section whose Tag equals SectionTag. If
            ' no section matches, ReturnBasedOnTag gives Nothing and this line fails.
            Dim GS As genericTunnelSection = TunnelSection.ReturnBasedOnTag(SectionTag, TunnelSections).GenericSection.copyme()
            GS.redimStg(Nstages)
            ' Results are cleared only on request, but soil loss and flow rate are always rebuilt
            ' below.
            If OptClearTunnelResults Then TunnelResults.Clear()
            calcSoilLoss.Clear()
            FlowRate.Clear()
            ' Runs 0 To Nstages inclusive, so each list gets Nstages + 1 zeros; Nstages = 3 gives
            ' 4 entries.
            For i = 0 To Nstages
                calcSoilLoss.Add(0)
                FlowRate.Add(0)
            Next

            ' Ring-type models are skipped; every other model copies its stage activity into the
            ' generic object of the same index.
            For I = 0 To Models.Count - 1
                If Me.Models(I).Type <> TunnelModelRegionTypes.rings Then
                    Dim GS1 = GS.ModelToGenericObject(I, 0, False)
                    ' Only stages 0 to Nstages - 1 are copied, one fewer than the soil loss and
                    ' flow rate lists hold.
                    For II = 0 To Nstages - 1
                        GS1.stg_Activity(II) = Models(I).IsActive(II)
                    Next

                    If OptClearTunnelResults Then
                        ' A result entry is only created for model indices past the last area of
                        ' the generic section, and it takes its node coordinates and stage
                        ' activity from that model.
                        If I > GS.Areas.Count - 1 Then
                            TunnelResults.Add(New TunnelSegmentResults)
                            Dim myPoints As List(Of MeshNode) = GS.ModelToGenericObject(I, TunnelResults(TunnelResults.Count - 1).sectionId, True)

                            Call Me.TunnelResults(Me.TunnelResults.Count - 1).RedimTunnelResults(Nstages, myPoints.Count)
                            With TunnelResults(TunnelResults.Count - 1)
                                .addXYcoordinates(myPoints)
                                For KK = 0 To Nstages - 1
                                    .IsActive(KK) = Models(I).IsActive(KK)
                                Next
                            End With
                        End If
                    End If

                End If
            Next

            'Improvement 4.0.4.3.2
            For i = 0 To Me.StageParam.Count - 1
                ' Stage parameters for stages at or beyond Nstages are ignored.
                Dim n = Me.StageParam(i).MyN
                If n < Nstages Then
                    Dim GS1 = GS.ModelToGenericObject(Me.StageParam(i).ModelArea, 0, False)
                    ' Indices inside the area list set pressure and partial deactivation; higher
                    ' indices set pressure and contraction instead, as the trailing comment on
                    ' this line notes.
                    If Me.StageParam(i).ModelArea <= GS.Areas.Count - 1 Then 'else use control point
                        GS1.stg_HydrostaticPressure(n) = Me.StageParam(i).InternalPressure
                        If Me.StageParam(i).hasPartialDeactivation Then 'Updated 4.0.4.4.4
                            GS1.stg_PartialActivity(n) = Me.StageParam(i).PercentDeactivation
                            GS1.stg_HasPartialActivity(n) = True
                        End If
                    Else
                        If IsNumeric(GS1) Then 'Do nothing
                        Else
                            GS1.stg_HydrostaticPressure(n) = Me.StageParam(i).InternalPressure
                            If Me.StageParam(i).hasActivateContraction Then
                                GS1.stg_Contraction(n) = Me.StageParam(i).SoilLossPercent
                                GS1.stg_hasContraction(n) = True
                            End If
                        End If
                    End If
                End If
            Next

            Return GS
        End Function

        ''' <summary>
        ''' Retruns the intersection of existing model outer region across intersecting line provided. Also the angle the line intersects with the region outline is returned in the ByRef angle
        ''' </summary>
        ''' <param name="x1">Line first point x</param>
        ''' <param name="y1">Line first point y</param>
        ''' <param name="x2">Line second point x</param>
        ''' <param name="y2">Line second point y</param>
        ''' <param name="angInt">Angle between line and intersection with outer region</param>
        Function getSegmentOuterLineIntersection(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef angInt As Double) As MODgraphs.Dpoint

            If Me.Models.Count <= 2 Then
                'there is only one model, so there can be only one intersection
                getSegmentOuterLineIntersection = New MODgraphs.Dpoint
                getSegmentOuterLineIntersection.X = x1
                getSegmentOuterLineIntersection.Y = y1
                ' With one or two models the search stops at the first model whose type is arch or
                ' lower, and returns that model's closest intersection. If there is no such model,
                ' it returns the line start (x1, y1) and leaves angInt unchanged.
                If Me.Models.Count > 0 Then
                    For I = 0 To Models.Count - 1
                        If Me.Models(I).Type <= TunnelModelRegionTypes.arch Then
                            getSegmentOuterLineIntersection = Models(I).outer.FindClosestIntersectionWithPath(x1, y1, x2, y2, angInt)
                            Exit For
                        End If
                    Next
                End If
                Exit Function
            End If

            '4.0.2.4
            Dim myPoints As New List(Of MODgraphs.Dpoint)
            Dim myAngles As New List(Of Double)
            ' With more models each qualifying outer boundary is intersected, and the hit nearest
            ' to (x1, y1) is chosen afterwards.
            For I = 0 To Models.Count - 1
                If Me.Models(I).Type <= TunnelModelRegionTypes.arch Then
                    Dim dpnt As New MODgraphs.Dpoint
                    dpnt.X = x1
                    dpnt.Y = y1
                    dpnt = Models(I).outer.FindClosestIntersectionWithPath(x1, y1, x2, y2, angInt)

                    ' A hit is kept when both coordinates differ from the start point; otherwise
                    ' it is kept only when the angle written to angInt is nonzero, since a Double
                    ' used as a condition is True when nonzero.
                    If Not dpnt.X = x1 And Not dpnt.Y = y1 Then
                        myPoints.Add(dpnt)
                        myAngles.Add(angInt)
                    Else
                        If angInt Then
                            myPoints.Add(dpnt)
                            myAngles.Add(angInt)
                        End If
                    End If
                End If

            Next
            ' Picks the hit with the smallest distance from (x1, y1); with hits at distances 3 and
            ' 2 the second wins, and ties keep the earlier one.
            If myPoints.Count > 0 Then
                Dim curID As Integer = 0
                Dim curMinL As Double = Math.Sqrt((x1 - myPoints(0).X) ^ 2 + (y1 - myPoints(0).Y) ^ 2)
                For I = 0 To myPoints.Count - 1
                    Dim l1 As Double = Math.Sqrt((x1 - myPoints(I).X) ^ 2 + (y1 - myPoints(I).Y) ^ 2)
                    If l1 < curMinL Then
                        curID = I
                        curMinL = l1
                    End If
                Next
                ' angInt is reset to the angle of the chosen hit, because the loop left it holding
                ' the last model's angle.
                angInt = myAngles(curID)
                Return myPoints(curID)
            End If
            ' With no kept hits the line start is returned and angInt keeps whatever the last
            ' intersection call wrote.
            getSegmentOuterLineIntersection = New MODgraphs.Dpoint
            getSegmentOuterLineIntersection.X = x1
            getSegmentOuterLineIntersection.Y = y1
        End Function

        ''' <summary>
        ''' Returns the tunnel diameter based on the tunnel ID
        ''' </summary>
        ''' <param name="TunnelSections"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getD(ByRef TunnelSections As List(Of TunnelSection))
            ' If no section Tag matches SectionTag, mysec stays Nothing and the Select below
            ' fails. With duplicate tags the last match is used, because the loop does not exit
            ' early.
            Dim mysec As TunnelSection = Nothing
            For I = 0 To TunnelSections.Count - 1
                If TunnelSections(I).Tag = SectionTag Then
                    mysec = TunnelSections(I)
                End If
            Next


            ' Gives a representative size per shape, such as the full diameter for shape 0 and the
            ' average of b and H for shape 1. Unknown shape types return 0.
            Select Case mysec.SHAPE_TYPE
                Case 0
                    ''circular
                    Return mysec.r * 2

                Case 1
                    ''Rect
                    Return (mysec.b + mysec.H) / 2
                Case 2
                    ' Shapes 2 and 3 halve a sum of their dimensions; for shape 3 with rH = 1, H =
                    ' 2 and rV = 1.5 the result is (2 + 2 + 3)/2 = 3.5.
                    Return (mysec.b + mysec.H + mysec.r) / 2
                Case 3
                    Return ((mysec.rH * 2 + mysec.H + mysec.rV * 2) / 2)
                Case 4
                    ' Starts the bounding box from opposite extremes so the first point sets both
                    ' bounds; an empty point list leaves a negative span.
                    Dim xmin = 1.0E+07
                    Dim xmax = -1.0E+07
                    Dim ymin = 1.0E+07
                    Dim ymax = -1.0E+07
                    For I = 0 To mysec.GenericSection.ExPolUser.pointlist.Count - 1
                        xmin = Math.Min(xmin, mysec.GenericSection.ExPolUser.pointlist(I).x)
                        xmax = Math.Max(xmax, mysec.GenericSection.ExPolUser.pointlist(I).x)
                        ymin = Math.Min(ymin, mysec.GenericSection.ExPolUser.pointlist(I).y)
                        ymax = Math.Max(ymax, mysec.GenericSection.ExPolUser.pointlist(I).y)
                    Next
                    ' Half the width plus half the height, which is their average; a 10 by 6
                    ' outline gives 8.
                    Return (xmax - xmin) / 2 + (ymax - ymin) / 2
                Case Else
                    ''---Error
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Lowest internal pressure among stage parameters for stage MyN. When no entry has that
        ''' stage the sentinel 1e7 stays and 0 is returned; getPmax uses the same scheme with -1e7.
        ''' </summary>
        Function getPmin(ByVal MyN As Integer) As Double

            Dim Pmin As Double = 1.0E+07
            For i = 0 To Me.StageParam.Count - 1
                If Me.StageParam(i).MyN = MyN Then
                    Pmin = Math.Min(StageParam(i).InternalPressure, Pmin)
                End If
            Next
            If Pmin = 1.0E+07 Then
                Return 0
            Else : Return Pmin
            End If
        End Function
        Function getPmax(ByVal MyN As Integer) As Double
            Dim Pmax As Double = -1.0E+07
            For i = 0 To Me.StageParam.Count - 1
                If Me.StageParam(i).MyN = MyN Then
                    Pmax = Math.Max(StageParam(i).InternalPressure, Pmax)
                End If
            Next
            If Pmax = -1.0E+07 Then
                Return 0
            Else : Return Pmax
            End If
        End Function

        ''' <summary>
        ''' Each of the following min and max functions scans every TunnelResults entry for stage
        ''' MyN and returns 0 when there are no results. MyN must be a valid stage index in each
        ''' entry's arrays.
        ''' </summary>
        Function Axialmin(ByVal MyN As Integer) As Double
            Dim Nmin As Double = 1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Min(Nmin, TunnelResults(i).Nmin(MyN))
            Next
            If Nmin = 1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function
        Function Axialmax(ByVal MyN As Integer) As Double
            Dim Nmin As Double = -1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Max(Nmin, TunnelResults(i).Nmax(MyN))
            Next
            If Nmin = -1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function

        Function shearmin(ByVal MyN As Integer) As Double
            Dim Nmin As Double = 1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Min(Nmin, TunnelResults(i).Qmin(MyN))
            Next
            If Nmin = 1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function
        Function shearmax(ByVal MyN As Integer) As Double
            Dim Nmin As Double = -1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Max(Nmin, TunnelResults(i).Qmax(MyN))
            Next
            If Nmin = -1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function

        Function Mmin(ByVal MyN As Integer) As Double
            Dim Nmin As Double = 1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Min(Nmin, TunnelResults(i).Mmin(MyN))
            Next
            If Nmin = 1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function
        Function Mmax(ByVal MyN As Integer) As Double
            Dim Nmin As Double = -1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Max(Nmin, TunnelResults(i).Mmax(MyN))
            Next
            If Nmin = -1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function

        Function dxmin(ByVal MyN As Integer) As Double
            Dim Nmin As Double = 1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Min(Nmin, TunnelResults(i).dxmin(MyN))
            Next
            If Nmin = 1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function
        Function dxmax(ByVal MyN As Integer) As Double
            Dim Nmin As Double = -1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Max(Nmin, TunnelResults(i).Dxmax(MyN))
            Next
            If Nmin = -1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function
        Function dymin(ByVal MyN As Integer) As Double
            Dim Nmin As Double = 1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Min(Nmin, TunnelResults(i).dymin(MyN))
            Next
            If Nmin = 1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function
        Function dymax(ByVal MyN As Integer) As Double
            Dim Nmin As Double = -1.0E+07
            For i = 0 To Me.TunnelResults.Count - 1
                Nmin = Math.Max(Nmin, TunnelResults(i).Dymax(MyN))
            Next
            If Nmin = -1.0E+07 Then
                Return 0
            Else : Return Nmin
            End If
        End Function


        ''' <summary>
        ''' Converts positions and nested data between unit systems: x and z use the length factor,
        ''' gasket values use u.Dmm and the segment offset uses u.Dx.
        ''' </summary>
        Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Me.x *= u.L
            Me.z *= u.L
            For Each M In Models
                ' Models are always scaled without rounding, whatever DoRound is.
                M.ModifyUnits(u, False)
            Next
            For Each S In StageParam
                S.ModifyUnits(u, DoRound)
            Next

            ' Only positive values are scaled, so the default of -1, meaning no check, stays -1 in
            ' every unit system.
            If GasketMaxDXSLS > 0 Then
                GasketMaxDXSLS *= u.Dmm
                If DoRound Then GasketMaxDXSLS = Math.Round(GasketMaxDXSLS, u.rDx + 3)
            End If
            For I = 0 To Me.GasketOffsets.Count - 1
                GasketOffsets(I) *= u.Dmm
            Next
            If DoRound Then
                ' Rounding keeps rDx + 3 decimals, the same precision used for GasketMaxDXSLS and
                ' MinSegmentOffsetDX.
                For I = 0 To Me.GasketOffsets.Count - 1
                    GasketOffsets(I) = Math.Round(GasketOffsets(I), u.rDx + 3)
                Next
            End If

            For Each Ti In Trains
                Ti.ModifyUnits(u, DoRound)
            Next

            If MinSegmentOffsetDX > 0 Then
                MinSegmentOffsetDX *= u.Dx
                If DoRound Then MinSegmentOffsetDX = Math.Round(MinSegmentOffsetDX, u.rDx + 3)
            End If

            For Each il In InternalLineLoads
                il.ModifyUnits(u, DoRound)
            Next
        End Sub

        ''' <summary>
        ''' Builds a new instance with each nested item cloned through its own Clone. TunnelResults,
        ''' JointResults, calcSoilLoss, FlowRate and InternalLineLoads-independent result data start
        ''' empty in the copy, so getAnalysisSection must run again before results are read.
        ''' </summary>
        Public Function Clone(ByRef CopyTag As Boolean) As TunnelInstance
            Dim TS As New TunnelInstance
            TS.Name = Me.Name
            ' Leaving the tag out when CopyTag is False lets the caller give the copy its own tag.
            If CopyTag Then TS.Tag = Me.Tag
            TS.x = Me.x
            TS.z = Me.z
            TS.WaterBoundaries = Me.WaterBoundaries
            TS.Rinter = Me.Rinter
            TS.SectionTag = Me.SectionTag

            TS.TBM_PROFILE_TAG = Me.TBM_PROFILE_TAG

            For Each M In Me.Models
                TS.Models.Add(M.Clone)
            Next
            For Each S In Me.StageParam
                TS.StageParam.Add(S.Clone)
            Next
            For Each S In Me.ConsolidationParam
                TS.ConsolidationParam.Add(S.Clone)
            Next
            For Each S In Me.StiffnessParam
                TS.StiffnessParam.Add(S.Clone)
            Next
            For Each R In Me.Rings
                TS.Rings.Add(R.Clone)
            Next
            TS.CalculateCrackWidths = CalculateCrackWidths

            ' The offsets are Double values, so the copy's list changes independently of the
            ' original.
            TS.GasketOffsets.AddRange(GasketOffsets)
            TS.GasketRelaxationPercent = Me.GasketRelaxationPercent
            TS.GasketMaxDXSLS = Me.GasketMaxDXSLS
            TS.SpecifyTrackBaseRotation = Me.SpecifyTrackBaseRotation
            TS.UserDefinedTrackBaseRotation = Me.UserDefinedTrackBaseRotation

            For Each T In Trains
                TS.Trains.Add(T.Clone)
            Next

            For Each f In FireOptions
                TS.FireOptions.Add(f.Clone)
            Next

            TS.MinSegmentOffsetDX = MinSegmentOffsetDX

            For Each il In InternalLineLoads
                TS.InternalLineLoads.Add(il.Clone)
            Next

            Return TS
        End Function

    End Class


End Module
