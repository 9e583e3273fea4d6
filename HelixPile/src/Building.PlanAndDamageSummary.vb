' Building members that write the general parameters as delimited text, draw the plan, hit-test
' footings, emit a 3D perimeter node block, roll wall settlement damage into a summary and a
' table, collect chart points, derive base geometry, and read or write lists of buildings as XML.
' The footing grid Foot is shared by drawing, hit-testing, node output and pile reset, always
' indexed (i, j) up to its upper bounds. Damage members read WallDamageResults;
' SetCriticalBuildingDamageSummary also writes each wall's DZmax and the building's
' WallDamageSummary.
Imports System.Runtime.InteropServices
Imports DeepEx.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Drawing2D
Imports MitaRen
Imports MathNet.Numerics.LinearAlgebra

Partial Module MOD_Buildings


    Partial Public Class Building

        '************ LOAD BEARING WALLS

        Public Sub BldgGeneralParamTostring(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double)
            ' Each value is followed by DIVS, so the order of these lines is the record layout;
            ' inserting or reordering a field shifts every later value.
            e &= BeamDENS & DIVS
            e &= ColDENS & DIVS
            e &= DL & DIVS
            e &= DLB & DIVS
            e &= FloorT & DIVS
            e &= FloorTB & DIVS
            e &= FloorTBase & DIVS
            e &= FootBx & DIVS
            e &= FootBy & DIVS
            e &= FootT & DIVS
            e &= GradeEL & DIVS
            e &= H & DIVS
            e &= Hb & DIVS
            e &= HasBasementWalls & DIVS
            e &= HasExteriorWalls & DIVS
            e &= HasInteriorWalls & DIVS
            e &= LL & DIVS
            e &= LLB & DIVS
            e &= nBasement & DIVS
            e &= nFloors & DIVS
            e &= nXcol & DIVS
            e &= nYcol & DIVS
            e &= ShowName & DIVS
            e &= X0 & DIVS
            e &= Y0 & DIVS
            e &= Xwidth & DIVS
            e &= Ywidth & DIVS
            ' IncludeReliefLoad ends the first line, and THETA is written alone on a second line.
            e &= IncludeReliefLoad & vbCrLf
            e &= THETA & vbCrLf  'V11.9
            ' The three wall records and three section records follow, each appended to the same e
            ' by its own writer with the same separator and version.
            Call BasementWall.ToString(e, DIVS, MyVER)
            Call ExteriorWall.ToString(e, DIVS, MyVER)
            Call InteriorWall.ToString(e, DIVS, MyVER)
            Call Section_ToString(BeamSec, e, DIVS)
            Call Section_ToString(GradeBeam, e, DIVS)
            Call Section_ToString(ColSec, e, DIVS)
            ' Trailing fields are gated by MyVER: below 12.79 neither block is written, at 12.79
            ' only the four continuity flags, and at 12.8 or above both blocks.
            If MyVER >= 12.79 Then
                e &= ExteriorWallBottom_Continuous & DIVS    'V12.79
                e &= ExteriorWallLeft_Continuous & DIVS    'V12.79
                e &= ExteriorWallRight_Continuous & DIVS    'V12.79
                e &= ExteriorWallTop_Continuous & vbCrLf  'V12.79
            End If
            If MyVER >= 12.8 Then
                ' Damage mode and DSindex share one line, separated by DIVS.
                e &= DamageAnalysisMode & DIVS & DSindex & vbCrLf
            End If
        End Sub

        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting,
                            ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double, ByRef MyI As ProjectInformation,
                            ByRef ShowLetters As Boolean, ByRef Xc As Double, ByRef Yc As Double,
                            ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim ifoot As Integer
            Dim jfoot As Integer
            Dim XF As Double
            Dim YF As Double
            Dim nx As Integer
            Dim ny As Integer


            ' Without a base slab every footing in the grid is drawn in light gray, but only if
            ' its centre lies inside the graph window, bounds included; footings outside are
            ' skipped.
            If UseBaseSlab = False Then
                nx = Foot.GetUpperBound(0)
                For ifoot = 0 To nx
                    ny = Foot.GetUpperBound(1)
                    For jfoot = 0 To ny
                        XF = Foot(ifoot, jfoot).x
                        YF = Foot(ifoot, jfoot).y
                        If (XF >= MyG.Xmin And XF <= MyG.Xmax) AndAlso (YF <= MyG.Ymax And YF >= MyG.Ymin) Then
                            Call Foot(ifoot, jfoot).DrawPlan(g, Color.LightGray, MyN, MyG, MyXo, MyYo, SCLP, ShowLetters, ShowLetters, MyI,
                                                             False, 0, MOD_3D_Project.Project3D.DesignSections(0), 0, False, False, False, 0, False,
                                                             MOD_DrawHelicalPileResults.DrawHelicalPileResults.ShowLocalReactions)
                        End If
                    Next
                Next
            Else
                ' The base mat area is built on demand, so the first plan draw with a base slab
                ' may call GenerateBuildingMat before the surcharge outline is drawn.
                If BaseArea Is Nothing Then
                    Call GenerateBuildingMat(True, P3)
                End If

                Call MOD_UniformAreaSurcharge.UniformSurcharge_DrawPlan(g, BaseArea, MyN, MyG, MyXo, MyYo, Xc, Yc, 0, MyI)
            End If

            ' Only walls with Load_K = 0 are drawn; if Walls is Nothing or a wall draw throws, the
            ' exception is swallowed and the remaining walls are not drawn.
            Try
                nx = Walls.GetUpperBound(0)
                For ifoot = 0 To nx
                    If Walls(ifoot).Load_K = 0 Then
                        Call Walls(ifoot).DrawPlan(g, MyN, MyG, MyXo, MyYo, SCLP, MyI, 0)
                    End If
                Next
            Catch ex As Exception
            End Try


        End Sub

        ''' <summary>
        ''' Scans the grid row by row (i outer, j inner) and stops at the first footing whose
        ''' DetectPlan hits; iInt and jInt are written only on a hit, so on a miss they keep the
        ''' caller's values and False is returned.
        ''' </summary>
        Public Function DetectPlan_BuildingFootings(ByRef myN As Integer, ByVal X As Double, ByVal Y As Double, ByRef iInt As Integer, ByRef jInt As Integer, ByVal Xpixel As Integer, ByVal Ypixel As Integer) As Boolean
            Dim i As Integer
            Dim j As Integer
            Dim n1 As Integer
            Dim m As Integer
            Dim targ As Boolean = False

            Try

                n1 = Foot.GetUpperBound(0)
                m = Foot.GetUpperBound(1)
                For i = 0 To n1
                    For j = 0 To m
                        targ = Foot(i, j).DetectPlan(X, Y, myN)
                        If targ Then
                            iInt = i
                            jInt = j
                            ' Exit Try leaves both loops at once, keeping targ True.
                            Exit Try
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try


            Return targ
        End Function

        ''' <summary>
        ''' Builds a text block with a header and the building outline as a closed ring of footing
        ''' nodes, each node line holding x, y, z and a trailing 0, ended by "END".
        ''' </summary>
        Public Function GEN3D_Building(ByRef MyN As Integer, ByRef MyID As String) As String

            Dim e As String = ""
            Dim DIVS As String = ";"
            Dim i As Integer
            Dim j As Integer
            Dim Mynode As NODE
            Dim nx As Integer
            Dim ny As Integer
            Dim Ztop As Double

            ' Ztop is the roof level measured from grade, GradeEL + H.
            Ztop = H + GradeEL
            e &= "Building" & vbCrLf
            e &= "ID: " & MyID & vbCrLf
            e &= "Zbottom: " & GradeEL & vbCrLf
            e &= "Ztop: " & Ztop & vbCrLf
            e &= "Count: " & nFloors & vbCrLf
            e &= "Depth: " & FloorT & vbCrLf

            ' The outline walks the grid border counter to the indices: row j = 0 forward, column
            ' i = nx up, row j = ny back, column i = 0 down. For nx = 2, ny = 1 the order is
            ' (0,0),(1,0),(2,0),(2,1),(1,1),(0,1), then (0,0) again to close; inactive footings
            ' are left out of the walk.
            nx = Foot.GetUpperBound(0)
            ny = Foot.GetUpperBound(1)
            'Exterior rim at Grade
            j = 0
            For i = 0 To nx
                If Foot(i, j).IsActive(MyN) Then
                    Mynode.X = Foot(i, j).x
                    Mynode.Y = Foot(i, j).y
                    Mynode.Z = Foot(i, j).z
                    e &= "Node: " & Mynode.X & DIVS & Mynode.Y & DIVS & Mynode.Z & DIVS & "0" & vbCrLf
                End If
            Next
            i = nx
            For j = 1 To ny
                If Foot(i, j).IsActive(MyN) Then
                    Mynode.X = Foot(i, j).x
                    Mynode.Y = Foot(i, j).y
                    Mynode.Z = Foot(i, j).z
                    e &= "Node: " & Mynode.X & DIVS & Mynode.Y & DIVS & Mynode.Z & DIVS & "0" & vbCrLf
                End If
            Next
            j = ny
            For i = nx - 1 To 0 Step -1
                If Foot(i, j).IsActive(MyN) Then
                    Mynode.X = Foot(i, j).x
                    Mynode.Y = Foot(i, j).y
                    Mynode.Z = Foot(i, j).z
                    e &= "Node: " & Mynode.X & DIVS & Mynode.Y & DIVS & Mynode.Z & DIVS & "0" & vbCrLf
                End If
            Next
            i = 0
            ' With ny = 1 this loop runs from 0 to 1 with negative step, so it adds nothing and
            ' the corner (0,1) already came from the previous loop.
            For j = ny - 1 To 1 Step -1
                If Foot(i, j).IsActive(MyN) Then
                    Mynode.X = Foot(i, j).x
                    Mynode.Y = Foot(i, j).y
                    Mynode.Z = Foot(i, j).z
                    e &= "Node: " & Mynode.X & DIVS & Mynode.Y & DIVS & Mynode.Z & DIVS & "0" & vbCrLf
                End If
            Next
            ' The closing node repeats Foot(0,0) without the IsActive test, so it is written even
            ' when that footing is inactive.
            i = 0
            j = 0
            Mynode.X = Foot(i, j).x
            Mynode.Y = Foot(i, j).y
            Mynode.Z = Foot(i, j).z
            e &= "Node: " & Mynode.X & DIVS & Mynode.Y & DIVS & Mynode.Z & DIVS & "0" & vbCrLf
            e &= "END" & vbCrLf
            Return e
        End Function

        ''' <summary>
        ''' Compares the building origin with the result point Wres.x; only x is tested, and y does
        ''' not affect the outcome.
        ''' </summary>
        Public Function ApplicableToWallResultsSimple(ByRef Wres As WallResults) As Boolean
            Dim myXtmp, myYtmp As Double

            ' check if Wall plane is the same as Wres plane
            myXtmp = X0
            myYtmp = Y0
            ' For a nonzero result axis angle the origin copy is passed to Rotate_Coordinates
            ' about the result point with the negated angle before the test; True only when the
            ' resulting x is at or below Wres.x.
            If Wres.RES.xAxisRAD <> 0 Then
                Call Rotate_Coordinates(myXtmp, myYtmp, Wres.x, Wres.y, -Wres.RES.xAxisRAD)
            End If
            If myXtmp <= Wres.x Then
                Return True
            End If
            Return False
        End Function

        Public Function GetBaseElevation() As Double
            ' Example: GradeEL 100, Hb 12 gives 88; with nBasement 0 it is 100; a base slab with
            ' FloorTBase 1.5 lowers 88 to 86.5.
            Dim out As Double = GradeEL - Hb
            If nBasement = 0 Then out = GradeEL
            If UseBaseSlab Then
                out = out - FloorTBase
            End If
            Return out
        End Function


        Public Sub Set_eCriticalBasicWalls(ByRef C As List(Of CriticalCrackingStrainProfile))
            ' The same profile list is handed to all three wall types in turn.
            BasementWall.Set_eCritical(C)
            ExteriorWall.Set_eCritical(C)
            InteriorWall.Set_eCritical(C)
        End Sub

        Public Sub SetCriticalBuildingDamageSummary()
            ' Starting every damage index at -1 and DZmax at 0 lets any wall's result replace the
            ' start values when merged.
            Dim iCritical As New Building_SettlementDamage
            Dim tmpBsum As New Building_SettlementDamage

            iCritical.DamageIndex_BoscardinCording = -1
            iCritical.DamageIndex_Hogging = -1
            iCritical.DamageIndex_Cr = -1
            iCritical.DamageIndexMax = -1
            iCritical.DZmax = 0
            If WallDamageResults IsNot Nothing Then
                For iwres = 0 To WallDamageResults.Count - 1
                    tmpBsum = New Building_SettlementDamage
                    ' Each wall's own maximum is taken first, then merged with the running
                    ' critical summary through the two-argument overload.
                    tmpBsum = WallDamageResults(iwres).SetMaxBLDGsettlementDamage()
                    iCritical = WallDamageResults(iwres).SetMaxBLDGsettlementDamage(tmpBsum, iCritical)
                    ' Stores the wall's maximum settlement on the wall result as a side effect,
                    ' then keeps the largest across walls.
                    WallDamageResults(iwres).DZmax = WallDamageResults(iwres).ReturnMaxSettlement
                    iCritical.DZmax = Math.Max(iCritical.DZmax, WallDamageResults(iwres).DZmax)
                Next
            End If
            ' When WallDamageResults is Nothing the summary keeps the -1 indices and zero
            ' settlement.
            WallDamageSummary = iCritical
        End Sub

        Public Function GenerateDamageMaxSummaryForAllWalls(ByRef MyI As ProjectInformation, Optional ByVal IncludeHeadersB As Boolean = True) As String(,)

            ' Unlike SetCriticalBuildingDamageSummary this reads WallDamageResults.Count directly,
            ' so that list must exist. The table has 16 rows and one column per wall, plus a
            ' header column first when requested; for 3 walls with headers jmax is 3 and the array
            ' is 16 by 4, with walls in columns 1 to 3.
            Dim j As Integer = -1
            Dim jmax As Integer = WallDamageResults.Count - 1
            If IncludeHeadersB Then jmax += 1
            Dim mytRES(15, jmax) As String
            If IncludeHeadersB Then
                j += 1
                mytRES(0, j) = "Stage"
                mytRES(1, j) = GREEK_Epsilon & ".H.Max"
                mytRES(2, j) = GREEK_Epsilon & ".T.Max"
                mytRES(3, j) = GREEK_Epsilon & ".P.Max"
                mytRES(4, j) = GREEK_BETA
                mytRES(5, j) = GREEK_THETA & ".out"
                mytRES(6, j) = GREEK_GAMMA & ".Max"
                mytRES(7, j) = GREEK_GAMMA & ".Ave"
                mytRES(8, j) = "C.p (" & MyI.UnitD & ")"
                mytRES(9, j) = "C.t (" & MyI.UnitD & ")"
                mytRES(10, j) = "Cr.p (" & MyI.UnitD & ")"
                mytRES(11, j) = "Cr.t (" & MyI.UnitD & ")"
                mytRES(12, j) = "Damage Cat"
                mytRES(13, j) = "Dam. Crack width"
                mytRES(14, j) = "Dam. Boscardin"
                mytRES(15, j) = "Dam. Burland"
            End If
            ' Turns each numeric damage index into its category text for rows 12 to 15.
            Dim iBDM As New BuildingDamageAssessmentMethods
            For i = 0 To WallDamageResults.Count - 1
                Dim tWDS As New Building_SettlementDamage
                tWDS = WallDamageResults(i).SetMaxBLDGsettlementDamage()
                j += 1
                mytRES(0, j) = WallDamageResults(i).Describe
                ' Numbers are stored as strings; strain, angle and distortion values are rounded
                ' to 6 decimals, lengths to one more decimal than RoundDX.
                mytRES(1, j) = Math.Round(tWDS.eH, 6)
                mytRES(2, j) = Math.Round(tWDS.eT, 6)
                mytRES(3, j) = Math.Round(tWDS.eP, 6)
                mytRES(4, j) = Math.Round(tWDS.Beta, 6)
                mytRES(5, j) = Math.Round(tWDS.ROToutOfPlane, 6)
                mytRES(6, j) = Math.Round(tWDS.gammaMax, 6)
                mytRES(7, j) = Math.Round(tWDS.gammaAve, 6)
                mytRES(8, j) = Math.Round(tWDS.Cp, MyI.RoundDX + 1)
                mytRES(9, j) = Math.Round(tWDS.Ct, MyI.RoundDX + 1)
                mytRES(10, j) = Math.Round(tWDS.CrPmax, MyI.RoundDX + 1)
                mytRES(11, j) = Math.Round(tWDS.CrTmax, MyI.RoundDX + 1)
                mytRES(12, j) = iBDM.ReturnDamageCatDescribe(tWDS.DamageIndexMax)
                mytRES(13, j) = iBDM.ReturnDamageCatDescribe(tWDS.DamageIndex_Cr)
                mytRES(14, j) = iBDM.ReturnDamageCatDescribe(tWDS.DamageIndex_BoscardinCording)
                mytRES(15, j) = iBDM.ReturnDamageCatDescribe(tWDS.DamageIndex_Hogging)
            Next
            Return mytRES
        End Function

        ''' <summary>
        ''' Appends points to x and y after any existing entries, with Beta on x and eH on y, only
        ''' for results with LoadBearingType = 1.
        ''' </summary>
        Shared Sub GenerateBoscardinPoints(ByRef x() As Double, ByRef y() As Double, ByRef RES As List(Of BuildingWallSettlementResults), Optional ByRef MyN1 As Integer = -1)
            'add BC points
            If RES.Count = 0 Then Exit Sub
            Dim jPS As Integer = -1
            If x IsNot Nothing Then jPS = x.GetUpperBound(0)

            ' A negative MyN1 adds every stage of each wall; otherwise one point per wall at stage
            ' MyN1, clamped to the wall's last stage, so MyN1 = 5 with 3 stages uses stage 2.
            If MyN1 < 0 Then
                For i = 0 To RES.Count - 1
                    If RES(i).LoadBearingType = 1 Then
                        For j = 0 To RES(i).RES.Count - 1
                            jPS += 1
                            ReDim Preserve x(jPS)
                            ReDim Preserve y(jPS)
                            x(jPS) = RES(i).RES(j).SettleDamage.Beta
                            y(jPS) = RES(i).RES(j).SettleDamage.eH
                        Next
                    End If
                Next
            Else
                For i = 0 To RES.Count - 1
                    If RES(i).LoadBearingType = 1 Then
                        Dim kj As Integer = RES(i).RES.Count - 1
                        Dim j As Integer = Math.Min(MyN1, kj)
                        jPS += 1
                        ReDim Preserve x(jPS)
                        ReDim Preserve y(jPS)
                        x(jPS) = RES(i).RES(j).SettleDamage.Beta
                        y(jPS) = RES(i).RES(j).SettleDamage.eH
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Same selection as GenerateBoscardinPoints, but only points with negative Beta are added,
        ''' plotted as its absolute value: Beta -0.002 gives x 0.002, and positive Beta is skipped.
        ''' </summary>
        Shared Sub GenerateHoggingPoints(ByRef x() As Double, ByRef y() As Double, ByRef RES As List(Of BuildingWallSettlementResults), Optional ByRef MyN1 As Integer = -1)
            'add hogging points
            If RES.Count = 0 Then Exit Sub
            Dim jPS As Integer = -1
            If x IsNot Nothing Then jPS = x.GetUpperBound(0)
            If MyN1 < 0 Then
                For i = 0 To RES.Count - 1
                    If RES(i).LoadBearingType = 1 Then
                        For j = 0 To RES(i).RES.Count - 1
                            If RES(i).RES(j).SettleDamage.Beta < 0 Then
                                jPS += 1
                                ReDim Preserve x(jPS)
                                ReDim Preserve y(jPS)
                                x(jPS) = Math.Abs(RES(i).RES(j).SettleDamage.Beta)
                                y(jPS) = RES(i).RES(j).SettleDamage.eH
                            End If
                        Next
                    End If
                Next
            Else
                For i = 0 To RES.Count - 1
                    If RES(i).LoadBearingType = 1 Then
                        Dim kj As Integer = RES(i).RES.Count - 1
                        Dim j As Integer = Math.Min(MyN1, kj)
                        If RES(i).RES(j).SettleDamage.Beta < 0 Then
                            jPS += 1
                            ReDim Preserve x(jPS)
                            ReDim Preserve y(jPS)
                            x(jPS) = Math.Abs(RES(i).RES(j).SettleDamage.Beta)
                            y(jPS) = RES(i).RES(j).SettleDamage.eH
                        End If
                    End If
                Next
            End If
        End Sub

        Public Sub ResetFootingPiles(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' For Each over the two-dimensional grid visits every footing.
            For Each IFT As Footing In Foot
                IFT.ResetPileDetailedSection(P3)
            Next
        End Sub


        Public Function GetAzimuth() As Double
            ' Combining both steps gives (720 - THETA) Mod 360: THETA 30 gives 60, then 690 Mod
            ' 360 = 330; THETA 0 gives 0. The 720 keeps the result non-negative for THETA up to
            ' 720.
            Dim myAZ As Double = 90.0 - THETA 'converts from DeepEx to Azimuth
            Return (720 + myAZ - 90) Mod 360  'to get uset block from NW to NE
        End Function
        Public Function GetBuildingHeight() As Double
            ' Height is measured from the base elevation to the roof, so it equals H plus Hb (when
            ' there are basements) plus FloorTBase (with a base slab).
            Dim H0 As Double = GetBaseElevation()
            Return GradeEL + H - H0
        End Function

        Public Function GetBaseNode() As Vertex
            Dim iNode As New Vertex
            With iNode
                ' Steps back Xwidth from the origin along the direction THETA, with RAD(THETA) fed
                ' to Cos and Sin; for THETA 0, X0 50 and Xwidth 20 the node is at x 30, y Y0.
                .x = X0 - Xwidth * Math.Cos(RAD(THETA))
                .y = Y0 - Xwidth * Math.Sin(RAD(THETA))
                .z = GetBaseElevation()
            End With
            Return iNode
        End Function

        Public Function GetBottomLeftReferenceNode() As Vertex
            Dim iNode As New Vertex
            ' Same plan point as GetBaseNode, but z is left at its default.
            With iNode
                .x = X0 - Xwidth * Math.Cos(RAD(THETA))
                .y = Y0 - Xwidth * Math.Sin(RAD(THETA))
            End With
            Return iNode
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of Building))
            ' The wrapper element is named by GENNAME with ID "list"; each building is written as
            ' a "Building" child numbered from 0 in list order.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim ID As Integer = -1

            For Each ITEM In L
                ID += 1
                ITEM.WriteToXML(w, "Building", ID)
            Next
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of Building))
            ' L is cleared first, so its previous contents are replaced; nodes with any other name
            ' than "Building" are ignored.
            L.Clear()
            Dim ei As Building
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "Building"
                        ei = New Building
                        ei.ReadXML(w.ChildNodes)
                        L.Add(ei)
                End Select
            Next
        End Sub

    End Class
End Module
