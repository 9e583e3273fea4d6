' Draws plan-view graphics for one strut: labelled leaders for its end reactions, and the strut
' members that leave a wall perimeter and run to a node, a wale or a second perimeter.
' DrawPlan_3DStrutFromPerimeter first uses the wale segments at WL1_Index and WL2_Index to decide
' whether each end rests on a wall perimeter flagged UsePerimeterOnly. It then turns that
' perimeter, or a wale's two end nodes, into point lists. Find_PathIntervalPoints places member
' positions along those lists from OFFset1, OFFset2 and the spacing S, and each member is drawn
' with DrawPlan_Beam or DrawPlan_ConcreteBeam depending on IsConcrete. Both methods read instance
' state (N1, N2, SP_Index, GENERALTYPE, MySupport), and every beam drawing call receives the
' shared DetectPath.GRP.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Math
Imports DXFLibrary
Imports netDxf
Imports netDxf.Blocks
Imports netDxf.Entities
Imports netDxf.Tables
Imports netDxf.Units
Imports netDxf.Header
Imports HelixPile.Strut3dd

Partial Module MOD_Struts3D
           
    Partial Public Class Strut3DD




#Region "GEOMETRY PROPERTIES"

#End Region

        ''' <summary>
        ''' Plots the start and end transverse reactions at step MyN as leaders. World coordinates
        ''' become pixels with X shifted by Xmin and Y flipped about Ymax. Example: Xo=10, Xmin=0,
        ''' ScaleX=2 and a node at X=5 give Xp=20; Yo=10, Ymax=10, ScaleY=2 and Y=4 give Yp=22. The
        ''' leader length is the force times SCLload, so a negative force passes a negative length
        ''' to DrawLeaderTo.
        ''' </summary>
        Public Sub DrawPlan_Reactions(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting,
                                          ByRef NN As List(Of NODE),
                                          ByRef WLS As List(Of WaleSegment), ByRef SCLload As Double,
                                          ByRef Xo As Integer, ByRef Yo As Integer, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            ' Any runtime error jumps straight to end_err, so a failure on the start reaction also
            ' skips the end reaction. The pen and brush are disposed on both the normal path and
            ' the error path.
            On Error GoTo end_err

            Dim Np1 As NODE = New NODE(False)
            Dim Np2 As NODE = New NODE(False)
            Dim Angle1 As Double
            Dim Angle2 As Double

            Dim MyPen As Pen = New Pen(Color.DarkGreen, 2.0!)
            Dim MyBrush As SolidBrush = New SolidBrush(Color.DarkGreen)
            Dim L As Double
            Dim Xp As Double
            Dim Yp As Double
            Dim StrLabel As String

            ' Clamps the step to the last index of IsActive, so a step beyond the analysed ones
            ' shows the final step's values; with IsActive sized 0..4, MyN=7 reads index 4.
            Dim Ni As Integer = Math.Min(MyN, Me.IsActive.GetUpperBound(0))     'Valori dopo ultimo step

            ' Only an exactly zero reaction is skipped; any nonzero value, however small, gets a
            ' leader.
            If MySupport.FxST(Ni) <> 0 Then             'Trasversale allo strut
                ' True selects the start side in MyAngle; the leader is anchored at Np1's X and Y
                ' as they stand after that call.
                Angle1 = MyAngle(NN, WLS, True, Np1, WP, P3)
                Xp = Xo + (Np1.X - MyG.Xmin) * MyG.ScaleX
                Yp = Yo + (MyG.Ymax - Np1.Y) * MyG.ScaleY
                L = MySupport.FxST(Ni) * SCLload
                ' The force is rounded to 3 decimals and followed by the force unit, e.g. 12.3456
                ' becomes 12.346 then UnitF.
                StrLabel = Round(MySupport.FxST(Ni), 3) & P3.GeneralInfo.UnitF

                Call DrawLeaderTo(g, Xp, Yp, L, Angle1, 20, 0, StrLabel, MyPen, MyFontMedium, 0)

            End If

            If MySupport.FxEND(Ni) <> 0 Then            'Trasversale allo strut
                ' Same steps for the end reaction, with False in MyAngle and Np2 as the anchor.
                Angle2 = MyAngle(NN, WLS, False, Np2, WP, P3)
                Xp = Xo + (Np2.X - MyG.Xmin) * MyG.ScaleX
                Yp = Yo + (MyG.Ymax - Np2.Y) * MyG.ScaleY
                L = MySupport.FxEND(Ni) * SCLload
                StrLabel = Round(MySupport.FxEND(Ni), 3) & P3.GeneralInfo.UnitF

                Call DrawLeaderTo(g, Xp, Yp, L, Angle2, 20, 0, StrLabel, MyPen, MyFontMedium, 0)

            End If


end_err:
            If MyPen IsNot Nothing Then MyPen.Dispose()
            If MyBrush IsNot Nothing Then MyBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Draws every member generated along a perimeter and returns MySticks, a Boolean boxed as
        ''' Object. The flag is sometimes set before drawing, so it can be True when nothing was
        ''' drawn, e.g. when the wale path at the far end yields no points. It stays False when
        ''' neither end resolves to a perimeter, when both resolve to the same one, or when a
        ''' perimeter path yields no points. BETA is ByRef, so the caller sees the last rotation
        ''' written here.
        ''' </summary>
        Public Function DrawPlan_3DStrutFromPerimeter(ByRef MyN As Integer, ByRef g As Graphics, ByRef NN As List(Of NODE),
                                                      ByRef MyG As GraphSetting,
                                                      ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double,       'Attacco degli struts al larghezza dei wales - LIVELLO 
                                                      ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef BETA As Double,
                                                      ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef WLS As List(Of WaleSegment),
                                                          ByRef WP As List(Of WallPerimeter), ByRef PER As List(Of Perimeter3D), ByRef NV As List(Of NODE_VAR), ByRef P3 As Project3D_Deep) As Object
            Dim MySticks As Boolean = False

            Try
                ' Created on demand because every drawing call below dereferences DetectPath.GRP.
                ' A failure here is swallowed and later surfaces as an exception caught by the
                ' outer Try.
                If DetectPath Is Nothing Then DetectPath = New DetectionPath(Nothing, Nothing, Nothing, Nothing)
            Catch ex As Exception
            End Try

            Dim C As Integer                'Indice di progetto
            Dim I As Integer                'Iteratore
            Dim Nref As Integer             'Nodo di riferimento sul wale

            Dim NPstart As NODE = New NODE(False)
            Dim NPend As NODE = New NODE(False)
            Dim NP0 As NODE = New NODE(False)
            Dim NP1 As NODE = New NODE(False)
            Dim B As SteelBeam

            Dim Px1(), Py1(), Pz1() As Double
            Dim Px2(), Py2(), Pz2() As Double
            Dim PiOut, PfOut As Double
            Dim PxStrut(), PyStrut(), PZ_Mean() As Double
            Dim PxStrut2(), PyStrut2(), PZ_Mean2() As Double

            'Indici dei perimetri contatto
            Dim PER1_INDEX As Integer
            Dim PER2_INDEX As Integer

            Dim PathOK As Boolean
            Dim AngleXY_Rad As Double
            Dim AngleZ_Rad As Double
            Dim NEW_ANGLE As Double

            'Attribuzione indici -1 di ricerca
            Dim Per_Index1, Per_Index2 As Integer
            Dim WP_Index1, WP_Index2 As Integer

            ' Any exception in the body is swallowed, and the method returns whatever MySticks
            ' held at that moment.
            Try
                C = Me.SP_Index
                ' NPstart and NPend begin at the strut's two nodes, but the loops overwrite their
                ' X, Y and Z for each member.
                NPstart = NN(N1).Clone(False)
                NPend = NN(N2).Clone(False)

                ' -1 means the end is not on a perimeter; the three branch tests below depend on
                ' these defaults.
                Per_Index1 = -1 : Per_Index2 = -1
                PER1_INDEX = -1 : PER2_INDEX = -1
                WP_Index1 = -1 : WP_Index2 = -1
                Dim S_OFF As Double = 0
                ' Both ends are divided with this same spacing in every Find_PathIntervalPoints
                ' call.
                S_OFF = S

                'Seleziona i WaleSegment e la relativa wallperimeter che può contenere lo strut in questione
                'Controlla per il Primo Nodo 1
                If UseWaleN1 And WLS(Me.WL1_Index).UseWallSegment = True Then
                    ' And evaluates both sides, so WL1_Index must index WLS even when UseWaleN1 is
                    ' False; otherwise the Catch returns False. Per_Index1 holds the wall
                    ' perimeter index, while PER1_INDEX holds the Perimeter3D index stored in it,
                    ' and PER is indexed only by the latter.
                    WP_Index1 = WLS(Me.WL1_Index).WP_Index
                    'CHECK CHE NON SIA IN COMPOUND
                    If WP(WP_Index1).UsePerimeterOnly = True Then
                        Per_Index1 = WP_Index1
                        PER1_INDEX = WP(Per_Index1).PER_Index   'Matrice dei perimetri intesi come singolo perimetro
                    End If
                End If

                ' Only GENERALTYPE 0 resolves the second end, so for other types Per_Index2 stays
                ' -1 and only the single-sided branch can run.
                Select Case GENERALTYPE
                    Case 0  'Wale 2 Perimeter
                        'Controlla per il Secondo Nodo 2
                        If UseWaleN2 And WLS(Me.WL2_Index).UseWallSegment = True Then
                            WP_Index2 = WLS(Me.WL2_Index).WP_Index
                            'CHECK CHE NON SIA IN COMPOUND
                            If WP(WP_Index2).UsePerimeterOnly = True Then
                                Per_Index2 = WP_Index2
                                PER2_INDEX = WP(Per_Index2).PER_Index   'Matrice dei perimetri intesi come singolo perimetro
                            End If
                        End If

                    Case 1 ' WALE 2 WALE

                    Case 2 'Strut 3D LoadCasePup

                End Select

                ' Single-sided case: only the first end sits on a perimeter, and its points along
                ' that perimeter become the member starts.
                If Per_Index1 >= 0 And Per_Index2 < 0 Then  'PERIMETRO MONOLATERALE
                    Call PassPerimeter3D_ToPoints(MyN, PER(PER1_INDEX), NN, NV, Px1, Py1, Pz1)
                    ' If no positions fit on the perimeter, control jumps to End_err with MySticks
                    ' still False.
                    If Find_PathIntervalPoints(Px1, Py1, OFFset1, S_OFF, PxStrut, PyStrut, PZ_Mean, False) = False Then GoTo End_err 'Non serve abbia strut

                    Select Case GENERALTYPE
                        Case 1    ' STAMPA Beam Rettangolare
                            MySticks = True
                            Dim LENGTH As Double
                            Try
                                ' Free length comes from the design section support linked to wale
                                ' 1 when that wale has one (SP_Index >= 0), else from Luser. Any
                                ' lookup error gives 0, and UseCustomL forces Luser in every case.
                                If WLS(WL1_Index).SP_Index >= 0 Then
                                    LENGTH = P3.DesignSections(WP(WP_Index1).DS_Index).Supports(WLS(WL1_Index).SP_Index).Lfree
                                Else
                                    LENGTH = Me.Luser
                                End If
                            Catch ex As Exception
                                LENGTH = 0
                            End Try
                            If (Me.UseCustomL = True) Then LENGTH = Luser

                            ' Degrees to radians, e.g. 90 becomes PI/2.
                            AngleZ_Rad = AngleZ * PI / 180 : AngleXY_Rad = AngleXY * PI / 180
                            C = Me.SP_Index
                            If Me.IsConcrete = False Then

                                Pass_Strut_To_Beam(P3.Struts(C), B)
                            End If


                            For I = 0 To PxStrut.GetUpperBound(0)
                                NPstart.X = PxStrut(I) : NPstart.Y = PyStrut(I) : NPstart.Z = WLS(WL1_Index).Z
                                ' PZ_Mean(I) is added to radian values, so it is read as an angle;
                                ' it is turned by a quarter turn and then by AngleXY. Example:
                                ' PZ_Mean=PI/2 and AngleXY=0 give NEW_ANGLE=0.
                                NEW_ANGLE = PZ_Mean(I) - PI / 2 + AngleXY_Rad
                                ' Each member is a stick of length LENGTH from its start point,
                                ' rotated by NEW_ANGLE in plan and by AngleZ_Rad out of plan.
                                NPend = Return_NodeFromPolarRotation(NPstart, LENGTH, NEW_ANGLE, AngleZ_Rad, True)
                                If IsConcrete = False Then
                                    ' Steel members take the strut section's rotation; concrete
                                    ' members are drawn from P3.Slabs(C) with BETA 0 and never
                                    ' read B.
                                    BETA = P3.Struts(C).BM.Rotation
                                    DrawPlan_Beam(g, B, Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.Crimson, True)
                                Else

                                    BETA = 0
                                    DrawPlan_ConcreteBeam(g, P3.Slabs(C), Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.LightGray)

                                End If


                            Next


                        Case 0  'Strut da perimetro a nodo o wale 2
                            ' With no second wale, every member runs from its perimeter point to
                            ' node N2, so the members fan out to one point.
                            If UseWaleN2 = False Then
                                MySticks = True
                                NPend = NN(N2).Clone(False)
                                C = Me.SP_Index
                                If Me.IsConcrete = False Then
                                    Pass_Strut_To_Beam(P3.Struts(C), B)
                                End If

                                For I = 0 To PxStrut.GetUpperBound(0)
                                    NPstart.X = PxStrut(I) : NPstart.Y = PyStrut(I) : NPstart.Z = WLS(WL1_Index).Z
                                    If IsConcrete = False Then
                                        BETA = P3.Struts(C).BM.Rotation
                                        DrawPlan_Beam(g, B, Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.Crimson, True)
                                    Else
                                        BETA = 0
                                        DrawPlan_ConcreteBeam(g, P3.Slabs(C), Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.LightGray)
                                    End If
                                Next
                            Else
                                MySticks = True
                                ReDim Px2(1) : ReDim Py2(1) : ReDim Pz2(1)
                                ' The wale's end nodes form a two-point path. The wale's N1 comes
                                ' first when N2 equals it, and the wale's N2 comes first
                                ' otherwise. Positions along the wale are then placed with
                                ' OFFset2.
                                If N2 = WLS(WL2_Index).N1() Then
                                    Nref = WLS(WL2_Index).N1()
                                Else
                                    Nref = WLS(WL2_Index).N2()
                                End If
                                If Nref = WLS(WL2_Index).N1() Then
                                    NP0 = NN(WLS(WL2_Index).N1())
                                    NP1 = NN(WLS(WL2_Index).N2())
                                Else
                                    NP0 = NN(WLS(WL2_Index).N2())
                                    NP1 = NN(WLS(WL2_Index).N1())
                                End If
                                Px2(0) = NP0.X : Py2(0) = NP0.Y : Pz2(0) = WLS(WL2_Index).Z
                                Px2(1) = NP1.X : Py2(1) = NP1.Y : Pz2(1) = WLS(WL2_Index).Z

                                PathOK = Find_PathIntervalPoints(Px2, Py2, OFFset2, S_OFF, PxStrut2, PyStrut2, PZ_Mean2, False)
                                If PathOK Then
                                    C = Me.SP_Index
                                    If Me.IsConcrete = False Then
                                        Pass_Strut_To_Beam(P3.Struts(C), B)
                                    End If

                                    ' Points are paired by index and the loop stops at the shorter
                                    ' list; 5 perimeter points and 3 wale points draw 3 members.
                                    For I = 0 To Math.Min(PxStrut2.GetUpperBound(0), PxStrut.GetUpperBound(0))
                                        NPstart.X = PxStrut(I) : NPstart.Y = PyStrut(I) : NPstart.Z = WLS(WL1_Index).Z
                                        NPend.X = PxStrut2(I) : NPend.Y = PyStrut2(I) : NPend.Z = WLS(WL2_Index).Z
                                        If IsConcrete = False Then
                                            BETA = P3.Struts(C).BM.Rotation
                                            DrawPlan_Beam(g, B, Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.Crimson, True)
                                        Else
                                            BETA = 0
                                            DrawPlan_ConcreteBeam(g, P3.Slabs(C), Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.LightGray)
                                        End If
                                    Next
                                End If
                                ' True even when PathOK is False and no member was drawn.
                                MySticks = True
                            End If

                        Case Else
                            MySticks = True

                    End Select

                ElseIf Per_Index2 >= 0 And Per_Index1 < 0 Then
                    ' Mirror case: only the second end is on a perimeter, which needs GENERALTYPE
                    ' 0 because only that type resolves Per_Index2.
                    Call PassPerimeter3D_ToPoints(MyN, PER(PER2_INDEX), NN, NV, Px2, Py2, Pz2)
                    PathOK = Find_PathIntervalPoints(Px2, Py2, OFFset2, S_OFF, PxStrut2, PyStrut2, PZ_Mean2, False)
                    If PathOK = False Then GoTo End_err 'Non serve abbia strut

                    ' With no first wale, members run from perimeter 2's points to node N1 at wale
                    ' 2's height, so WL2_Index must still be valid.
                    If UseWaleN1 = False Then
                        MySticks = True
                        NPend = NN(N1).Clone(False)
                        C = Me.SP_Index
                        If Me.IsConcrete = False Then
                            Pass_Strut_To_Beam(P3.Struts(C), B)
                        End If

                        For I = 0 To PxStrut2.GetUpperBound(0)
                            NPstart.X = PxStrut2(I) : NPstart.Y = PyStrut2(I) : NPstart.Z = WLS(WL2_Index).Z
                            If IsConcrete = False Then
                                BETA = P3.Struts(C).BM.Rotation
                                DrawPlan_Beam(g, B, Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.Crimson, True)
                            Else
                                BETA = 0
                                DrawPlan_ConcreteBeam(g, P3.Slabs(C), Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.LightGray)
                            End If
                        Next
                    Else
                        Select Case GENERALTYPE
                            Case 0  'Strut da perimetro 2 a wale 1
                                MySticks = True
                                ReDim Px1(1) : ReDim Py1(1) : ReDim Pz1(1)
                                ' Same two-point wale path as above, built from wale 1, with N1
                                ' choosing which end comes first.
                                If N1 = WLS(WL1_Index).N1() Then
                                    Nref = WLS(WL1_Index).N1()
                                Else
                                    Nref = WLS(WL1_Index).N2()
                                End If
                                If Nref = WLS(WL1_Index).N1() Then
                                    NP0 = NN(WLS(WL1_Index).N1())
                                    NP1 = NN(WLS(WL1_Index).N2())
                                Else
                                    NP0 = NN(WLS(WL1_Index).N2())
                                    NP1 = NN(WLS(WL1_Index).N1())
                                End If
                                Px1(0) = NP0.X : Py1(0) = NP0.Y : Pz1(0) = WLS(WL1_Index).Z
                                Px1(1) = NP1.X : Py1(1) = NP1.Y : Pz1(1) = WLS(WL1_Index).Z

                                PathOK = Find_PathIntervalPoints(Px1, Py1, OFFset1, S_OFF, PxStrut, PyStrut, PZ_Mean, False)
                                If PathOK Then
                                    C = Me.SP_Index
                                    If Me.IsConcrete = False Then
                                        Pass_Strut_To_Beam(P3.Struts(C), B)
                                    End If

                                    For I = 0 To Math.Min(PxStrut2.GetUpperBound(0), PxStrut.GetUpperBound(0))
                                        ' Members start on perimeter 2 and end on wale 1, the
                                        ' reverse direction of the single-sided case.
                                        NPstart.X = PxStrut2(I) : NPstart.Y = PyStrut2(I) : NPstart.Z = WLS(WL2_Index).Z
                                        NPend.X = PxStrut(I) : NPend.Y = PyStrut(I) : NPend.Z = WLS(WL1_Index).Z
                                        If IsConcrete = False Then
                                            BETA = P3.Struts(C).BM.Rotation
                                            DrawPlan_Beam(g, B, Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.Crimson, True)
                                        Else
                                            BETA = 0
                                            DrawPlan_ConcreteBeam(g, P3.Slabs(C), Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.LightGray)
                                        End If
                                    Next
                                End If
                                MySticks = True

                            Case Else
                                MySticks = True

                        End Select
                    End If

                ElseIf Per_Index1 >= 0 And Per_Index2 >= 0 And Not (Per_Index1 = Per_Index2) Then   'PERIMETRO BILATERALE
                    ' Bilateral case: the ends lie on two different perimeters, and equal indices
                    ' fall through to return False. Both perimeters are sampled before either
                    ' result is checked, and both must succeed.
                    Call PassPerimeter3D_ToPoints(MyN, PER(PER1_INDEX), NN, NV, Px1, Py1, Pz1)
                    Call PassPerimeter3D_ToPoints(MyN, PER(PER2_INDEX), NN, NV, Px2, Py2, Pz2)
                    Dim PathOK1 As Boolean = Find_PathIntervalPoints(Px1, Py1, OFFset1, S_OFF, PxStrut, PyStrut, PZ_Mean, False)
                    PathOK = Find_PathIntervalPoints(Px2, Py2, OFFset2, S_OFF, PxStrut2, PyStrut2, PZ_Mean2, False)
                    If Not PathOK1 Or Not PathOK Then GoTo End_err

                    C = Me.SP_Index
                    If Me.IsConcrete = False Then
                        Pass_Strut_To_Beam(P3.Struts(C), B)
                    End If

                    ' Pairing again stops at the shorter list; each member's ends take their Z
                    ' from wale 1 and wale 2.
                    For I = 0 To Math.Min(PxStrut2.GetUpperBound(0), PxStrut.GetUpperBound(0))
                        NPstart.X = PxStrut(I) : NPstart.Y = PyStrut(I) : NPstart.Z = WLS(WL1_Index).Z
                        NPend.X = PxStrut2(I) : NPend.Y = PyStrut2(I) : NPend.Z = WLS(WL2_Index).Z
                        If IsConcrete = False Then
                            BETA = P3.Struts(C).BM.Rotation
                            DrawPlan_Beam(g, B, Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.Crimson, True)
                        Else
                            BETA = 0
                            DrawPlan_ConcreteBeam(g, P3.Slabs(C), Xo, Yo, MyG, SCLP, SCL, NPstart, NPend, BETA, C_Off, AutoC_off, PiOut, PfOut, DetectPath.GRP, Brushes.LightGray)
                        End If
                    Next
                    MySticks = True
                End If

            Catch ex As Exception
            End Try

End_err:

            Return MySticks


        End Function

    End Class
End Module
