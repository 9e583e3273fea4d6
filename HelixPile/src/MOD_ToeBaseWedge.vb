''' <summary>
''' Finds the lowest factor of safety for a wedge that slides beneath the wall base, and keeps its
''' surface so it can be drawn. ToeBaseWedgeFS finds the surface point nearest the active
''' wall-bottom elevation and the stage point at the same index, which must lie lower. It splits the
''' segment between them into steps of about one slice width. For each step it analyses a two-point
''' trial surface from the wall base to that point and keeps the smallest FSrot. It re-analyses the
''' best point and copies the result into stage 0's TipWedgeFS record and into SUR, which Draw
''' renders as a red dashed line.
''' </summary>
Module MOD_ToeBaseWedge
    Public Class ToeBaseStabilityCalc
        ''' <summary>
        ''' Draw treats -1 as "no result", so the surface is only drawn once FS has been given
        ''' another value.
        ''' </summary>
        Public FS As Double = -1.0
        Public SUR As New ModBorings.SurfaceLine
        Public SLDcrit As New MOD_SlopeStabl.SlidingSurface
        Sub New()
            FS = -1.0 : SUR.PT = Nothing
        End Sub
        ''' <summary>
        ''' Returns the minimum FSrot over all trial points. It returns -1 when no point is found
        ''' near the wall-bottom elevation, when the matching stage point is not lower, or when no
        ''' trial produces an FSrot.
        ''' </summary>
        Function ToeBaseWedgeFS(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSection.DesignSection, ByRef R_Side As Integer,
                            ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring,
                            ByRef Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ToeBaseWedgeFS = -1.0
            Dim E1 As Double = ST.WallBottomActive, side As Integer
            SLDcrit.Slices = Nothing
            ' On the left side (R_Side = -1) the search X is the first right-surface point rather
            ' than the wall result X.
            Dim GndX() As Double = Nothing, Gndy() As Double = Nothing, X1 As Double = MyW.RES.X : If R_Side = -1 Then X1 = ST.SurfaceR(0).X
            Dim PT_BaseActiveWedge As MODgraphs.Dpoint, iPT_top As Integer, PT_Wall As MODgraphs.Dpoint
            ' The search elevation is 0.05 below WallBottomActive, and iPT_top receives the index
            ' used to fetch the paired stage point.
            If Not ST.PointClosestToELFound(X1, E1 - 0.05, R_Side, PT_BaseActiveWedge, iPT_top) Then Exit Function
            PT_Wall = GetStagePoint(ST, R_Side, iPT_top) : If PT_Wall.Y >= PT_BaseActiveWedge.Y Then Exit Function
            Dim LD As New MOD_SlopeActivePassive.CriticalFailureSearch
            MOD_SlopeStabl.SlidingSurface.SetGroundSurfaceArray(MyN, DS, GndX, Gndy, True)
            Dim SliceWidth As Double
            Dim GX0 = GndX(0), GY0 = GndX(GndX.GetUpperBound(0)) : SliceWidth = 0.25 : If DS.ProjectInfo.UnitSystem > 1 Then SliceWidth = 0.1
            ' The integer assignment rounds the step count, so a 2.1 segment with 0.25 slices
            ' gives 8 divisions. Max(1, …) keeps J / divs from dividing by zero when the points
            ' coincide.
            Dim divs As Integer = Math.Sqrt((PT_BaseActiveWedge.X - PT_Wall.X) ^ 2 + (PT_BaseActiveWedge.Y - PT_Wall.Y) ^ 2) / SliceWidth : divs = Math.Max(1, divs)
            Dim SURase As New ModBorings.SurfaceLine : Dim SRCH As MOD_SlopeStabl.SlopeSearch
            MOD_SlopeStabl.CopySlopeSearch(DS.SlopeSR(0), SRCH, True)
            SRCH.Type = 3 : Dim UsesCustomProperties As Boolean = False : UsesCustomProperties = DS.SlopeSR(0).UseCustomSoilCode
            SRCH.UseUserSurface = True : SRCH.UseTensionCrack = False : SRCH.VER_Type = 0 : SRCH.UseAvailableNailShearMethod = True : SRCH.MP_ApplyForceCorrectionsForNails = True
            SURase.PT = New MODgraphs.Dpoint(1) {} : Dim iPTSide As Integer = -1
            ' The single-line Else runs every statement after it. The right side puts the wall
            ' base in PT(0) and moves PT(1), while the left side does the reverse and sets iPTSide
            ' to 1.
            If R_Side = 1 Then SURase.PT(0).X = X1 : SURase.PT(0).Y = E1 : side = 1 Else SURase.PT(1).X = X1 : SURase.PT(1).Y = E1 : side = 0 : iPTSide = 1
            Dim SLD = New MOD_SlopeStabl.SlidingSurface : Dim ForceSideJ As Double = 10
            SLD.SetOutOfPlane3Dlimits(MyN, DS.Staging(Windex).MyWall, DS, SRCH, P3)
            Dim YMin As Double = SLD.YlimMIN : Dim YMax As Double = SLD.YlimMax
            ' FSfail starts at 1000 as a "nothing found" marker. Xdriving is the midpoint between
            ' the first right and last left surface X values.
            Dim PtN As Integer = 0, FSfail As Double = 1000.0, Xdriving As Double = 0.5 * (ST.SurfaceR(0).X + ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X)
            Dim RevI As Integer = Find_iAtEL(MyW, E1), V1 As Double = MyW.RES.P(RevI, MyN) / MyW.S : Dim JTHmin As Integer = -1
            MOD_SoilReinforcement.SoilReinf_SetUltSkin(DS, MyN, tempUserCode, MySoils, MyB, DS.UseCustomLineMode, False, P3)
            If DS.SoilNails.Count > 0 Then
                Dim NSoils As Integer = DS.SoilNails.Count - 1
                MOD_SlopeStabl.SoilNails_SetUltSkin(DS, MyN, tempUserCode, MySoils, MyB, DS.UseCustomLineMode, False, P3)
                ' The nail arrays are sized to one entry per soil nail, so that nail indices line
                ' up with DS.SoilNails.
                ReDim SLD.NailForces(NSoils) : ReDim SLD.NailForcesMOB(NSoils) : ReDim SLD.NailT(NSoils) : ReDim SLD.NailTC(4, NSoils)
                ReDim SLD.NailXint(NSoils) : ReDim SLD.NailZint(NSoils) : ReDim SLD.NailIint(NSoils)
            End If
            Dim PT As MODgraphs.Dpoint, PT_Wall_BestCalc As MODgraphs.Dpoint, FXwall As MOD_SlopeStabl.SlopePoint
            Dim XWmoment As MODgraphs.Dpoint, YWmoment As MODgraphs.Dpoint, UwallForce As MODgraphs.Dpoint
            Dim leftMaxK As Double, rightMaxK As Double, UwallForceExists As Boolean
            ' J = divs places the trial end on PT_Wall, and J = 0 places it on PT_BaseActiveWedge.
            For J = divs To 0 Step -1
                PT.X = PT_BaseActiveWedge.X + J / divs * (PT_Wall.X - PT_BaseActiveWedge.X) : PT.Y = PT_BaseActiveWedge.Y + J / divs * (PT_Wall.Y - PT_BaseActiveWedge.Y) : SURase.PT(side) = PT
                SLD.AnalyzeSlopeStabilityCaseTipWedge(MyN, DS, tempUserCode, iPTSide, MyB, MySoils, SRCH, FXwall, ForceSideJ, Windex _
                        , PtN, GndX, Gndy, DS.UseCustomLineMode, XWmoment, YWmoment _
                        , leftMaxK, rightMaxK, SURase, UsesCustomProperties, YMin, YMax, 1.0, UwallForceExists, UwallForce, 0, False,
                        V1, Xdriving, E1, P3)
                ' Using <= lets a later J with an equal FS win, so ties move toward the base
                ' point.
                If SLD.FSrotExists Then If SLD.FSrot <= FSfail Then FSfail = SLD.FSrot : PT_Wall_BestCalc.X = PT.X : PT_Wall_BestCalc.Y = PT.Y : JTHmin = J
            Next
            'then go back and evaluate bottom wedge ... if active crit fs is
            If JTHmin >= 0 Then ' Best crit is found - now define crit line
                Dim J = JTHmin
                ' The loop leaves SLD holding the J = 0 trial, so the best point is analysed again
                ' before its slices are copied.
                PT.X = PT_BaseActiveWedge.X + J / divs * (PT_Wall.X - PT_BaseActiveWedge.X) : PT.Y = PT_BaseActiveWedge.Y + J / divs * (PT_Wall.Y - PT_BaseActiveWedge.Y) : SURase.PT(side) = PT
                SLD.AnalyzeSlopeStabilityCaseTipWedge(MyN, DS, tempUserCode, iPTSide, MyB, MySoils, SRCH, FXwall, ForceSideJ, Windex _
                        , PtN, GndX, Gndy, DS.UseCustomLineMode, XWmoment, YWmoment _
                        , leftMaxK, rightMaxK, SURase, UsesCustomProperties, YMin, YMax, 1.0, UwallForceExists, UwallForce, False, False,
                        V1, Xdriving, E1, P3)

                SUR.PT = New MODgraphs.Dpoint(1) {} : SUR.PT(0) = SURase.PT(0) : SUR.PT(1) = SURase.PT(1) : SLD.Copy(SLD, DS.Staging(0).S(MyN).TipWedgeFS.SLDcrit) : SLD.CopySlices(SLD, DS.Staging(0).S(MyN).TipWedgeFS.SLDcrit)
            End If
            ' If FSfail is still 1000, no trial gave an FSrot and the function keeps -1.
            If FSfail <> 1000.0 Then ToeBaseWedgeFS = FSfail
        End Function
        Private Function GetStagePoint(ByRef ST As MOD_StageClass.Stage, ByRef MySide As Integer, ByRef iPT As Integer) As MODgraphs.Dpoint
            Dim PT As MODgraphs.Dpoint
            ' A side of -1 reads the left surface; any other value reads the right.
            If MySide = -1 Then PT.X = ST.SurfaceL(iPT).X : PT.Y = ST.SurfaceL(iPT).Y Else PT.X = ST.SurfaceR(iPT).X : PT.Y = ST.SurfaceR(iPT).Y
            GetStagePoint = PT
        End Function
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            If SUR.PT Is Nothing OrElse FS = -1 Then Exit Sub
            Using p As New Pen(Brushes.Red, 1.0)
                ' The Using block disposes the pen once the dashed surface has been drawn.
                p.DashStyle = Drawing2D.DashStyle.Dash : SUR.Draw(g, Xo, Yo, MyG, p)
            End Using
        End Sub
    End Class
End Module
