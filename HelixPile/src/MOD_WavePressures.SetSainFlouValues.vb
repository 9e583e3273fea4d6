' Computes Sainflou-type standing-wave pressures and elevations at a wall, and writes a
' step-by-step report when a result object is given. The three SetSainFlouValues overloads run the
' same sequence. They differ only in how they find the wall face and the ground level at a far
' point: from a node list, from wall results, or from a staging entry plus a 3D project. Each gets
' Hinc from Return_Hinc, then ho and po, then p1 by DesignMethod, then p3 at ho_sea by
' Method_Seaward, and hands pressures and elevations back through ByRef arguments. Two helpers
' then scale stored wave or flow pressure columns per side for one stage.
Option Strict Off
Option Explicit On

Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_XmlResults

Partial Module MOD_WavePressures
    Partial Public Class WaveAnalysisSettings

        ''' <summary>
        ''' Overload that locates the wall from the PTFT node list and the ground through Y_Surface
        ''' with MyN. It assigns p1_max, p2_bot, p2_bot_seaward, p3_lowWave, EL_TOP, EL_MAX and
        ''' EL_3, and every report call here is null-conditional.
        ''' </summary>
        Public Sub SetSainFlouValues(ByRef pg_water As Double, ByRef ST As MOD_StageClass.Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef FT As Footing, ByRef Lwave As Double, ByRef ELW As Double, ByRef d_water As Double, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double, ByRef MyXML As MyXML_Result, Method_Seaward As Integer, ByRef p2_bot_seaward As Double, ByRef PTFT As List(Of MOD_RC_Slab.Node3D))

            'Set Sainflou wave pressures per the Sain Flou methodology

            MyXML?.Add_SimpleText("Calculate wave pressures per Sain Flou methods:")

            ' Hinc is read once and reused for ho, po, p1, p3 and every elevation, so all outputs
            ' rest on the same incident height.
            Dim Hinc As Double = Me.Return_Hinc(MyXML, DS.ProjectInfo)

            Dim H As Double = Me.H

            ' The far point sits 2.5 wavelengths from the wall on the wave side; with the wall at
            ' X = 10 and Lwave = 8 it lands at 10 - 20 = -10 for Side -1.
            Dim dXO As Double = 2.5
            Dim x_far As Double
            ' PTFT needs at least one node, since both branches index into it and an empty list
            ' gives Last_index = -1.
            Dim Last_index As Integer = PTFT.Count - 1

            ' Side -1 measures leftwards from the first node; any other Side measures rightwards
            ' from the last node.
            If Me.Side = -1 Then
                x_far = PTFT(0).X
                x_far = x_far - dXO * Lwave
                ' The clamp keeps the far point on the defined left surface; -10 against
                ' SurfaceL(0).X = -5 gives -5.
                x_far = Math.Max(x_far, ST.SurfaceL(0).X) 'added max
            Else
                x_far = PTFT(Last_index).X
                x_far = x_far + dXO * Lwave
                ' Min stops the far point at the stage's right limit, so the ground lookup never
                ' runs past it.
                x_far = Math.Min(x_far, ST.GetRightXLimit()) 'added min
            End If

            'find surface at far distance
            Dim ySurface_far As Double = Y_Surface(MyN, x_far, DS)

            Dim d_water_far As Double = d_water
            ' The far depth is water level minus ground there; ELW = 3 and ground -4 give 7, and
            ' ground above the water gives a negative depth.
            d_water_far = ELW - ySurface_far

            MyXML?.Add_SimpleText("Examine water And surface levels away from wall:")
            MyXML?.Add_SimpleEqual("x", "far", Math.Round(x_far, 3), DS.ProjectInfo.UnitL)
            MyXML?.Add_SimpleEqual("EL", "gr.far", Math.Round(ySurface_far, 3), DS.ProjectInfo.UnitL & " ground elevation")
            MyXML?.Add_SimpleEqual("d", "wat.far", Math.Round(d_water_far, 3), DS.ProjectInfo.UnitL & " water depth far")

            ' Half the incident height, written to the report as a.
            Dim a As Double = Hinc / 2
            MyXML?.Add_TwoParameterMultiply("a", "loc", "0.5", "", "H", "inc", Math.Round(a, 3), DS.ProjectInfo.UnitL)

            ' ho takes both the far depth and the local d_water, so the far point must be resolved
            ' first.
            Dim ho As Double = Me.Return_ho(Me.DesignMethod, Hinc, d_water_far, H, Lwave, MyXML, d_water, DS.ProjectInfo)

            ' po is computed before p1 because SainFlou_p1_Alt takes it as an argument.
            Dim po As Double = Me.Return_po(Me.DesignMethod, pg_water, H, Hinc, d_water, H, Lwave, MyXML, DS.ProjectInfo)

            Dim p1 As Double
            ' DesignMethod 2 builds p1 directly as pg_water times (ho + Hinc): pg_water = 10, ho =
            ' 0.4 and Hinc = 2 give 24. Method 3 and all other values make the same
            ' SainFlou_p1_Alt call and differ only in the report text.
            Select Case Me.DesignMethod
                Case 2 'from Leidrad
                    p1 = pg_water * (ho + Hinc)
                    MyXML?.Add_SimpleText("Follow Leidraad-Kustwerken 2003 for wave pressure p1:")
                    ' Pressures are rounded to one more decimal than RoundF, while lengths in this
                    ' method use three decimals.
                    MyXML?.Add_ThreeParameterMerge("p", "1", "pg", "water", "", "", "(", "h", "o", "", "+", "H", "inc", "", ")", Math.Round(p1, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                Case 3
                    MyXML?.Add_SimpleText("Follow CEM 2002 for wave pressure p1:")
                    p1 = Me.SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po, MyXML, DS.ProjectInfo)
                Case Else
                    MyXML?.Add_SimpleText("Follow Sainflou original approach for wave pressure p1:")
                    p1 = Me.SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po, MyXML, DS.ProjectInfo)
            End Select

            'p3 is to be found at low waterlevel ho.sea
            Dim ho_sea As Double = ho
            ' Method_Seaward 1 replaces ho_sea with the McConnell value from Hinc, Lwave and the
            ' local depth; every other value keeps ho.
            Select Case Method_Seaward 'get ho.sea based on method to roll out Sainflou
                Case 1 'use Sainflou Mcconnell approach for far distance
                    ho_sea = Me.Return_ho_Sainflou_McConnell(Hinc, Lwave, d_water, MyXML, DS.ProjectInfo)
                Case Else 'continue with existing water ho
                    MyXML?.Add_SimpleEqual("h", "o.low.wave", Math.Round(ho_sea, 3), DS.ProjectInfo.UnitL & " equal to ho")
            End Select
            'calculate pressure at low water level, used with Leidrad method since it considers low waterlevel
            p3_lowWave = Me.SainFlou_p3(pg_water, ho_sea, Hinc, Method_Seaward, MyXML, DS.ProjectInfo, "o.low.wave")


            ' p1_max and p2_bot copy p1 and po unchanged, while p2_bot_seaward is derived from po
            ' with Method_Seaward passed along.
            p1_max = p1
            p2_bot = po
            p2_bot_seaward = Me.SailFlou_p2bot_seaward(pg_water, po, Hinc, d_water, Lwave, Method_Seaward, MyXML, DS.ProjectInfo, "inc")

            ' With ELW = 3, Hinc = 2 and ho = 0.4, EL_TOP is 5.4, EL_MAX is 3.4 and EL_3 is 1.4.
            EL_TOP = ELW + Hinc + ho
            EL_MAX = ELW + ho

            EL_3 = ELW + ho - Hinc 'used with Leidrad

            ' The elevations are assigned whether or not a report exists; only their report lines
            ' depend on MyXML.
            If (MyXML Is Nothing) = False Then
                MyXML.Add_ThreeParameterAdd("EL", "top.wave", "EL", "water", "", "+", "H", "inc", "", "+", "h", "o", "", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL & " including swell")
                MyXML.Add_TwoParameterAdd("EL", "max", "EL", "water", "h", "o", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterAdd("EL", "3", "EL", "water", "", "+", "H", "o", "", "-", "h", "inc", "", Math.Round(EL_3, 3), DS.ProjectInfo.UnitL)
            End If
        End Sub

        ''' <summary>
        ''' Overload that takes the wall position from Wres.RES.x and reads the ground with
        ''' Y_SurfaceNoWalls on ST alone. The remaining sequence and outputs match the node-list
        ''' overload.
        ''' </summary>
        Public Sub SetSainFlouValues(ByRef pg_water As Double, ByRef ST As MOD_StageClass.Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Wres As WallResults, ByRef Lwave As Double, ByRef ELW As Double, ByRef d_water As Double, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double, ByRef MyXML As MyXML_Result, Method_Seaward As Integer, ByRef p2_bot_seaward As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'Set Sainflou wave pressures per the Sain Flou methodology

            MyXML?.Add_SimpleText("Calculate wave pressures per Sain Flou methods:")

            Dim Hinc As Double = Me.Return_Hinc(MyXML, DS.ProjectInfo)

            Dim H As Double = Me.H

            Dim dXO As Double = 2.5
            Dim x_far As Double

            ' Both branches start from the same X; only the search direction and the clamp bound
            ' differ.
            If Me.Side = -1 Then
                x_far = Wres.RES.x
                x_far = x_far - dXO * Lwave
                x_far = Math.Max(x_far, ST.SurfaceL(0).X) 'added max
            Else
                x_far = Wres.RES.x
                x_far = x_far + dXO * Lwave
                ' On the right side the far point never exceeds GetRightXLimit, e.g. a wall at 40
                ' with Lwave = 10 and a limit of 55 gives 55 rather than 65.
                x_far = Math.Min(x_far, ST.GetRightXLimit()) 'added min
            End If

            'find surface at far distance
            Dim ySurface_far As Double = Y_SurfaceNoWalls(x_far, ST)

            Dim d_water_far As Double = d_water
            ' Same depth rule as the other overloads: ELW minus far ground.
            d_water_far = ELW - ySurface_far

            MyXML?.Add_SimpleText("Examine water And surface levels away from wall:")
            MyXML?.Add_SimpleEqual("x", "far", Math.Round(x_far, 3), DS.ProjectInfo.UnitL)
            MyXML?.Add_SimpleEqual("EL", "gr.far", Math.Round(ySurface_far, 3), DS.ProjectInfo.UnitL & " ground elevation")
            MyXML?.Add_SimpleEqual("d", "wat.far", Math.Round(d_water_far, 3), DS.ProjectInfo.UnitL & " water depth far")

            Dim a As Double = Hinc / 2
            MyXML?.Add_TwoParameterMultiply("a", "loc", "0.5", "", "H", "inc", Math.Round(a, 3), DS.ProjectInfo.UnitL)

            ' ho is computed from the far depth obtained without walls, so it can differ from the
            ' other overloads for the same stage.
            Dim ho As Double = Me.Return_ho(Me.DesignMethod, Hinc, d_water_far, H, Lwave, MyXML, d_water, DS.ProjectInfo)

            Dim po As Double = Me.Return_po(Me.DesignMethod, pg_water, H, Hinc, d_water, H, Lwave, MyXML, DS.ProjectInfo)

            Dim p1 As Double
            Select Case Me.DesignMethod
                Case 2 'from Leidrad
                    ' Leidraad branch: p1 is a hydrostatic value over ho + Hinc rather than a call
                    ' to SainFlou_p1_Alt.
                    p1 = pg_water * (ho + Hinc)
                    MyXML?.Add_SimpleText("Follow Leidraad-Kustwerken 2003 for wave pressure p1:")
                    MyXML?.Add_ThreeParameterMerge("p", "1", "pg", "water", "", "", "(", "h", "o", "", "+", "H", "inc", "", ")", Math.Round(p1, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                Case 3
                    MyXML?.Add_SimpleText("Follow CEM 2002 for wave pressure p1:")
                    p1 = Me.SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po, MyXML, DS.ProjectInfo)
                Case Else
                    MyXML?.Add_SimpleText("Follow Sainflou original approach for wave pressure p1:")
                    p1 = Me.SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po, MyXML, DS.ProjectInfo)
            End Select

            'p3 is to be found at low waterlevel ho.sea
            Dim ho_sea As Double = ho
            ' ho_sea feeds only p3_lowWave; the elevations below always use ho.
            Select Case Method_Seaward 'get ho.sea based on method to roll out Sainflou
                Case 1 'use Sainflou Mcconnell approach for far distance
                    ho_sea = Me.Return_ho_Sainflou_McConnell(Hinc, Lwave, d_water, MyXML, DS.ProjectInfo)
                Case Else 'continue with existing water ho
                    MyXML?.Add_SimpleEqual("h", "o.low.wave", Math.Round(ho_sea, 3), DS.ProjectInfo.UnitL & " equal to ho")
            End Select
            'calculate pressure at low water level, used with Leidrad method since it considers low waterlevel
            p3_lowWave = Me.SainFlou_p3(pg_water, ho_sea, Hinc, Method_Seaward, MyXML, DS.ProjectInfo, "o.low.wave")


            p1_max = p1
            p2_bot = po
            ' p2_bot_seaward is given the suffix "inc" for its report labels, matching the
            ' Hinc-based labels above.
            p2_bot_seaward = Me.SailFlou_p2bot_seaward(pg_water, po, Hinc, d_water, Lwave, Method_Seaward, MyXML, DS.ProjectInfo, "inc")

            EL_TOP = ELW + Hinc + ho
            EL_MAX = ELW + ho

            EL_3 = ELW + ho - Hinc 'used with Leidrad

            If (MyXML Is Nothing) = False Then
                MyXML.Add_ThreeParameterAdd("EL", "top.wave", "EL", "water", "", "+", "H", "inc", "", "+", "h", "o", "", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL & " including swell")
                MyXML.Add_TwoParameterAdd("EL", "max", "EL", "water", "h", "o", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterAdd("EL", "3", "EL", "water", "", "+", "H", "o", "", "-", "h", "inc", "", Math.Round(EL_3, 3), DS.ProjectInfo.UnitL)
            End If
        End Sub

        ''' <summary>
        ''' Overload keyed by the staging index Windex that reads the ground through
        ''' Y_SurfaceGeneral with P3. Its opening report calls are not null-conditional, so MyXML
        ''' must be set before calling it.
        ''' </summary>
        Public Sub SetSainFlouValues(ByRef pg_water As Double, ByRef ST As MOD_StageClass.Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Windex As Integer, ByRef Lwave As Double, ByRef ELW As Double, ByRef d_water As Double, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double, ByRef MyXML As MyXML_Result, Method_Seaward As Integer, ByRef p2_bot_seaward As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'Set Sainflou wave pressures per the Sain Flou methodology

            MyXML.Add_SimpleText("Calculate wave pressures per Sain Flou methods:")

            Dim Hinc As Double = Me.Return_Hinc(MyXML, DS.ProjectInfo)

            Dim H As Double = Me.H

            Dim dXO As Double = 2.5
            Dim x_far As Double

            If Me.Side = -1 Then
                ' For Side -1 the start is the X of the wall at Staging(Windex).
                x_far = DS.Staging(Windex).MyWall.X
                x_far = x_far - dXO * Lwave
                x_far = Math.Max(x_far, ST.SurfaceL(0).X) 'added max
            Else
                ' For the other side the start is the first point of the right surface, not the
                ' wall.
                x_far = ST.SurfaceR(0).X
                x_far = x_far + dXO * Lwave
                x_far = Math.Min(x_far, ST.GetRightXLimit()) 'added min
            End If

            'find surface at far distance
            Dim ySurface_far As Double = Y_SurfaceGeneral(MyN, x_far, DS, P3)

            Dim d_water_far As Double = d_water
            ' If the ground at x_far lies above ELW, the far depth is negative and is passed to
            ' Return_ho as such.
            d_water_far = ELW - ySurface_far

            MyXML.Add_SimpleText("Examine water And surface levels away from wall:")
            MyXML.Add_SimpleEqual("x", "far", Math.Round(x_far, 3), DS.ProjectInfo.UnitL)
            MyXML.Add_SimpleEqual("EL", "gr.far", Math.Round(ySurface_far, 3), DS.ProjectInfo.UnitL & " ground elevation")
            MyXML.Add_SimpleEqual("d", "wat.far", Math.Round(d_water_far, 3), DS.ProjectInfo.UnitL & " water depth far")

            Dim a As Double = Hinc / 2
            MyXML.Add_TwoParameterMultiply("a", "loc", "0.5", "", "H", "inc", Math.Round(a, 3), DS.ProjectInfo.UnitL)

            ' The same ho computation as the other overloads, fed with the 3D-derived far depth.
            Dim ho As Double = Me.Return_ho(Me.DesignMethod, Hinc, d_water_far, H, Lwave, MyXML, d_water, DS.ProjectInfo)

            Dim po As Double = Me.Return_po(Me.DesignMethod, pg_water, H, Hinc, d_water, H, Lwave, MyXML, DS.ProjectInfo)

            Dim p1 As Double
            Select Case Me.DesignMethod
                Case 2 'from Leidrad
                    ' pg_water times (ho + Hinc), exactly as in the other overloads.
                    p1 = pg_water * (ho + Hinc)
                    MyXML.Add_SimpleText("Follow Leidraad-Kustwerken 2003 for wave pressure p1:")
                    MyXML.Add_ThreeParameterMerge("p", "1", "pg", "water", "", "", "(", "h", "o", "", "+", "H", "inc", "", ")", Math.Round(p1, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                Case 3
                    MyXML.Add_SimpleText("Follow CEM 2002 for wave pressure p1:")
                    p1 = Me.SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po, MyXML, DS.ProjectInfo)
                Case Else
                    MyXML.Add_SimpleText("Follow Sainflou original approach for wave pressure p1:")
                    p1 = Me.SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po, MyXML, DS.ProjectInfo)
            End Select

            'p3 is to be found at low waterlevel ho.sea
            Dim ho_sea As Double = ho
            Select Case Method_Seaward 'get ho.sea based on method to roll out Sainflou
                Case 1 'use Sainflou Mcconnell approach for far distance
                    ' With Method_Seaward 1 the report shows the McConnell result in place of the
                    ' "equal to ho" line.
                    ho_sea = Me.Return_ho_Sainflou_McConnell(Hinc, Lwave, d_water, MyXML, DS.ProjectInfo)
                Case Else 'continue with existing water ho
                    MyXML.Add_SimpleEqual("h", "o.low.wave", Math.Round(ho_sea, 3), DS.ProjectInfo.UnitL & " equal to ho")
            End Select
            'calculate pressure at low water level, used with Leidrad method since it considers low waterlevel
            p3_lowWave = Me.SainFlou_p3(pg_water, ho_sea, Hinc, Method_Seaward, MyXML, DS.ProjectInfo, "o.low.wave")


            p1_max = p1
            p2_bot = po
            ' The seaward bottom pressure is returned separately from p2_bot so that callers can
            ' use either one.
            p2_bot_seaward = Me.SailFlou_p2bot_seaward(pg_water, po, Hinc, d_water, Lwave, Method_Seaward, MyXML, DS.ProjectInfo, "inc")

            EL_TOP = ELW + Hinc + ho
            EL_MAX = ELW + ho

            ' EL_3 lies Hinc below EL_MAX, so it falls under ELW whenever Hinc exceeds ho.
            EL_3 = ELW + ho - Hinc 'used with Leidrad

            ' Only this final block checks MyXML for Nothing.
            If (MyXML Is Nothing) = False Then
                MyXML.Add_ThreeParameterAdd("EL", "top.wave", "EL", "water", "", "+", "H", "inc", "", "+", "h", "o", "", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL & " including swell")
                MyXML.Add_TwoParameterAdd("EL", "max", "EL", "water", "h", "o", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterAdd("EL", "3", "EL", "water", "", "+", "H", "o", "", "-", "h", "inc", "", Math.Round(EL_3, 3), DS.ProjectInfo.UnitL)
            End If
        End Sub

        ''' <summary>
        ''' Picks the incident wave height from Hdesign_Option and reports the formula used: 1 gives
        ''' 2.2 x Hs, 2 gives 1.8 x H1_3, 3 gives Hs, 4 gives 1.5 x Hs, and 0 or any other value
        ''' gives Hdesign. For example, option 1 with Hs = 1.5 returns 3.3.
        ''' </summary>
        Public Function Return_Hinc(ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim Hdesign As Double = Me.Hdesign
            Dim Hinc As Double

            ' Every listed case writes its report line only when MyXML is not Nothing, and the
            ' Case Else fallback writes none.
            Select Case Me.Hdesign_Option
                Case 1 '"2.2*Hs (Leidrad)"
                    If (MyXML Is Nothing) = False Then
                        MyXML.Add_TwoParameterMultiply("H", "inc", "2.2", "", "H", "s", Math.Round(2.2 * Hs, 3), MyI.UnitL & " per Leidrad")
                    End If
                    Hinc = 2.2 * Hs
                Case 2 '"1.8*H1_3 (Leidrad for PWRI)"
                    If (MyXML Is Nothing) = False Then
                        MyXML.Add_TwoParameterMultiply("H", "inc", "1.8", "", "H", "1_3", Math.Round(1.8 * H1_3, 3), MyI.UnitL & " per Leidrad")
                    End If
                    ' Option 2 is the only case that scales H1_3 instead of Hs or Hdesign.
                    Hinc = 1.8 * Me.H1_3
                Case 3 '"Hs (from user)"
                    If (MyXML Is Nothing) = False Then
                        MyXML.Add_TwoParameterMultiply("H", "inc", "1", "", "H", "s", Math.Round(Hs, 3), MyI.UnitL & " from user")
                    End If
                    Hinc = Hs 'User input of incident wave height
                Case 0 'user define Hdesign wave height
                    If (MyXML Is Nothing) = False Then
                        MyXML.Add_TwoParameterMultiply("H", "inc", "1", "", "H", "user", Math.Round(Hdesign, 3), MyI.UnitL & " from user value")
                    End If
                    Hinc = Hdesign
                ' Option 4 with Hs = 2 gives 3.
                Case 4 '1.5 * Hs (ASCE 7-22)
                    If (MyXML Is Nothing) = False Then
                        MyXML.Add_TwoParameterMultiply("H", "inc", "1.5", "", "H", "s", Math.Round(1.5 * Hs, 3), MyI.UnitL & " from ASCE 7-22")
                    End If
                    Hinc = 1.5 * Hs
                ' Unrecognised option values fall back to Hdesign silently, giving the same height
                ' as option 0 but with no report line.
                Case Else 'user define Hdesign wave height
                    Hinc = Hdesign
            End Select

            Return Hinc
        End Function

        ''' <summary>
        ''' Multiplies column MyN of the left and right wave pressure arrays in place for every
        ''' index from 0 through GetNd() inclusive. A factor of 1 leaves a side unchanged, and
        ''' calling it twice compounds: 1.2 applied twice gives 1.44.
        ''' </summary>
        Public Sub AmplifyStageWavePressures(ByRef FactorLeft As Double, ByRef FactorRight As Double, ByRef Wres As WallResults, ByRef MyN As Integer)
            'Amplify wave pressures by the side factors

            For i As Integer = 0 To Wres.GetNd()
                ' Each side takes its own factor, so one face can be amplified while the other
                ' stays at 1.
                Wres.uWaveL(i, MyN) *= FactorLeft
                Wres.uWaveR(i, MyN) *= FactorRight
            Next
        End Sub
        ''' <summary>
        ''' Same in-place scaling as the wave helper, applied to the left and right flow pressure
        ''' arrays for stage column MyN.
        ''' </summary>
        Public Sub AmplifyStageFlowPressures(ByRef FactorLeft As Double, ByRef FactorRight As Double, ByRef Wres As WallResults, ByRef MyN As Integer)
            'Amplify flow pressures by the side factors

            For i As Integer = 0 To Wres.GetNd()
                ' Repeated calls multiply the factors together, so apply this once per stage
                ' column.
                Wres.uFlowL(i, MyN) *= FactorLeft
                Wres.uFlowR(i, MyN) *= FactorRight
            Next
        End Sub

    End Class

End Module
