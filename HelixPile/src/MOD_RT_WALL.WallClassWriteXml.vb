' Holds a retaining wall's reinforcement sets, result arrays and shape options, plus accessors and
' geometry helpers that read the wall outline arrays x, y and RL. Lists of walls are saved and
' loaded through XML. WriteXMLlist writes each wall with WriteToXML, and ReadXMLlist builds a new
' RT_Wall for each matching node and hands it to ReadXML. Three module routines work on a wall
' during a design stage. Two find water uplift under the base, taking the water elevation at the
' last left-surface point and at the first right-surface point, with R.y(0) as the base elevation
' and R.x(0) to R.x(0)+B as the base extent. The third clears NaN spring results for inclined
' walls.
Partial Module MOD_RT_WALL


    Partial Class RT_Wall
        ''' <summary>
        ''' Each entry is one reinforcement set, and the REB_* accessors below read it by index.
        ''' WriteToXML writes one REB element per entry, in list order.
        ''' </summary>
        Public RebarSets As New List(Of MOD_ConcreteSections.ReinforcementSet)

        Public REB_Shrink As New Rebar
        Public REB_ShrinkS As Double
        Public REB_ShrX() As RT_ShrinkageRline

        Public Mtoe(), Mheel() As Double 'saves the moment due to the weight of soil, etc.
        Public Vtoe(), Vheel() As Double
        Public MheelFactored() As Double 'savest MheelFactored for toe and heel
        Public VheelFactored() As Double 'savest VheelFactored for toe and heel

        Public MheelNoBase() As Double
        Public VheelNoBase() As Double
        Public MheelFactoredNoBase() As Double 'savest MheelFactored for toe and heel
        Public VheelFactoredNoBase() As Double
        Public McapHeel(), MCapToe(), VcapHeel(), VcapToe() As Double

        Public AsShrinkageMin As Double
        Public nRshrink As Integer
        Public Mres(), Mdr(), FXdr() As Double
        Public FXres_SUP(), FXres(), FXres_Key(), FXres_Piles() As Double
        Public BaseShear() As Double
        Public Nres(), Nrbase() As Double
        Public Wwall As Double
        Public tBase(), Qmax(), QbaseMax(), QbaseMin() As Double

        Public Nc(), Nq(), Ng() As Double
        Public Fcs(), Fqs(), Fgs() As Double
        Public Fcd(), Fqd(), Fgd() As Double
        Public Fci(), Fqi(), Fgi() As Double

        Public Mres_FU() As Double
        Public Nrbase_FU(), Qmax_FU() As Double
        Public Wsoil() As Double

        Public UseGFRP As Boolean = False
        Public GFRPmatIndex As Integer

        Public UserPT As New List(Of Dpoint)

        ''' <summary>
        ''' Integer codes for the kind of wall.
        ''' </summary>
        Public Const Type_GravityWall As Integer = 0
        Public Const Type_Pier As Integer = 1
        Public Const Type_Abutment As Integer = 2
        Public Const Type_QuayWall As Integer = 3
        Public Const Type_SegmentalBlock As Integer = 4
        Public Piles As New List(Of FootingPile)

        Public InfillZones As New List(Of InfillZone)
        ''' <summary>
        ''' These quay and cap values are defaults for a new wall, and WriteToXML writes them as
        ''' plain elements.
        ''' </summary>
        Public Quay_Nx As Integer = 3
        Public Quay_Ny As Integer = 6
        Public Quay_TwallExternal As Double = 4 'meters
        Public Quay_TwallInternal As Double = 3
        Public Quay_Tceiling As Double = 3
        Public Quay_Tfloor As Double = 3
        Public h1_cap As Double = 3
        Public h2_cap As Double = 3
        Public L1_cap As Double = 10
        Public L2_cap As Double = 5
        Public AngleCope As Double = 45 'degrees
        Public Blocks As New List(Of SegmentalBlock)

        Public Galleries As New List(Of DrainageGallery)
        Public UserHasKey As Boolean = False
        ''' <summary>
        ''' Sets only the default name. ReadXMLlist replaces it with "RT Wall n" before calling
        ''' ReadXML.
        ''' </summary>
        Public Sub New()
            Me.Name = "New Gravity Wall"
        End Sub
        ''' <summary>
        ''' The index must lie within RebarSets, or the List indexer throws. The ByRef argument is
        ''' read and never changed, as in the other REB_* accessors.
        ''' </summary>
        Public Function REB_Use(ByRef i As Integer) As Boolean
            REB_Use = Me.RebarSets(i).Use
        End Function
        ''' <summary>
        ''' Returns Nothing, not an empty array, when there are no sets, so callers must test for
        ''' Nothing. With three sets it returns flags at indices 0 to 2.
        ''' </summary>
        Public Function REB_Use() As Boolean()
            Dim UseFlags() As Boolean = Nothing
            Dim n As Integer = Me.RebarSets.Count - 1
            If n >= 0 Then
                ReDim UseFlags(n)
                For i = 0 To n
                    UseFlags(i) = Me.RebarSets(i).Use
                Next
            End If
            Return UseFlags
        End Function

        ''' <summary>
        ''' REB, REB_S, REB_C, REB_N and REB_Ast each return one field of RebarSets(i), with the
        ''' same index rule as REB_Use.
        ''' </summary>
        Public Function REB(ByRef i As Integer) As Rebar
            REB = Me.RebarSets(i).R
        End Function
        Public Function REB_S(ByRef i As Integer) As Double
            REB_S = Me.RebarSets(i).Space
        End Function
        Public Function REB_C(ByRef i As Integer) As Double
            REB_C = Me.RebarSets(i).C
        End Function
        Public Function REB_N(ByRef i As Integer) As Double
            REB_N = Me.RebarSets(i).N
        End Function
        Public Function REB_Ast(ByRef i As Integer) As Double
            REB_Ast = Me.RebarSets(i).Ast
        End Function


        Public Function FindMaxX() As Double
            FindMaxX = Array_FindMax(x)
        End Function
        Public Function FindMinX() As Double
            FindMinX = Array_FindMin(x)
        End Function
        ''' <summary>
        ''' Midpoint of the outline's horizontal extent. For x values running from 2 to 8 it returns
        ''' 5.
        ''' </summary>
        Public Function FindXcenter() As Double
            Dim mi As Double
            Dim ma As Double
            mi = FindMinX()
            ma = FindMaxX()
            Return 0.5 * (mi + ma)
        End Function
        ''' <summary>
        ''' The width is measured from x(0) to the largest x among outline points whose RL entry is
        ''' flagged as at the bottom, so x and RL must share indices. Entries whose IsAtBot is
        ''' Nothing are skipped. For an inclined wall the width is divided by the absolute cosine of
        ''' the angle. For example, x(0)=0 with the farthest bottom point at 4 gives 4, and an angle
        ''' of 0.2 rad gives about 4.08.
        ''' </summary>
        Public Function ReturnWallBase(ByRef BETAWALLrad As Double) As Double
            Dim n As Double
            Dim amin As Double
            Dim amax As Double
            amin = x(0)
            amax = amin
            For i = RL.GetUpperBound(0) To 0 Step -1
                If Not RL(i).IsAtBot Is Nothing Then
                    If RL(i).IsAtBot(0) Then
                        amax = Math.Max(amax, x(i))
                    End If
                End If
            Next i
            n = Math.Abs(amax - amin)
            If BETAWALLrad <> 0.0# Then
                n = n * (1.0# / Math.Abs(Math.Cos(BETAWALLrad)))
            End If
            Return n
        End Function

        ''' <summary>
        ''' For type 14 the area is the sum of each block's AreaAndCentroid result, and the centroid
        ''' outputs are discarded. For any other type it is the polygon area of the x, y outline.
        ''' </summary>
        Public Function ReturnArea()
            Dim Area As Double
            If Me.Type = 14 Then ' Segmental Block Wall
                For Each Blk In Blocks
                    Dim xb, yb As Double
                    Area += Blk.AreaAndCentroid(xb, yb)
                Next
            Else
                Area = Region_Area(x, y, False)
            End If
            Return Area
        End Function
        ''' <summary>
        ''' Writes one wrapper element with ID "list". Each wall gets as its ID its zero-based
        ''' position in L, converted to the String parameter of WriteToXML.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of RT_Wall))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim a As Integer = -1
            For Each R In L
                a += 1
                R.WriteToXML(w, a)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears L first, so the list holds only what the node list supplies. Nodes with other
        ''' names are ignored, and n counts only RT_Wall nodes, so the default names run 0, 1, 2 in
        ''' the order they are found.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of RT_Wall))
            L.Clear()
            Dim n As Integer = -1
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "RT_Wall"
                        Dim R As New RT_Wall
                        n += 1
                        R.Name = "RT Wall " & n
                        R.ReadXML(w)
                        L.Add(R)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Values of every type go to WriteElementString through implicit conversion to String, so
        ''' Booleans are written as "True" or "False". The reader must expect the same element
        ''' names.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("RT_Wall")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Type", Me.Type)

            w.WriteElementString("B", B)
            w.WriteElementString("H", H)
            w.WriteElementString("IboTR", Me.IboTR)
            w.WriteElementString("iKey1", Me.iKey1)
            w.WriteElementString("iKey2", Me.iKey2)
            w.WriteElementString("iTopL", Me.iTopL)
            w.WriteElementString("iTopR", Me.iTopR)
            w.WriteElementString("Th", Th)
            w.WriteElementString("Tk", Tk)
            w.WriteElementString("Ts", Ts)
            w.WriteElementString("Tt", Tt)
            w.WriteElementString("TstemExtend", TstemExtend)
            w.WriteElementString("UseBackSlope", UseBackSlope)
            w.WriteElementString("UseFrontSlope", UseFrontSlope)
            w.WriteElementString("UseKey", UseKey)
            w.WriteElementString("Xh", Xh)
            w.WriteElementString("Xk", Xk)
            w.WriteElementString("Xs", Xs)
            w.WriteElementString("Xt", Xt)
            w.WriteElementString("Yk", Yk)
            w.WriteElementString("Ys", Ys)
            w.WriteElementString("UserHasKey", Me.UserHasKey)
            Call WriteRebarToXML(w, "REB_Shrink", REB_Shrink, "REB_Shrink")
            w.WriteElementString("REB_ShrinkAS", REB_ShrinkAS)
            w.WriteElementString("GeneralType", Me.GeneralType)
            w.WriteElementString("Sact", Sact)
            w.WriteElementString("SpaceH", Me.SpaceH)
            w.WriteElementString("Spass", Me.Spass)
            w.WriteElementString("WidthH", Me.WidthH)
            w.WriteElementString("AbutmentWidth", Me.AbutmentWidth)
            w.WriteElementString("UseCap", Me.UseCap)
            w.WriteElementString("h1_cap", Me.h1_cap)
            w.WriteElementString("h2_cap", Me.h2_cap)
            w.WriteElementString("L1_cap", Me.L1_cap)
            w.WriteElementString("L2_cap", Me.L2_cap)
            w.WriteElementString("CopeTop", Me.CopeTop)
            w.WriteElementString("Hcope", Me.Hcope)
            w.WriteElementString("AngleCope", Me.AngleCope)
            ' Coordinates stores the upper bound, not the count: a five-point outline writes 4,
            ' and a missing outline writes -1 with no Point elements. y is read at the same
            ' indices as x, so it needs at least as many entries.
            Dim n As Integer
            If Not x Is Nothing Then
                n = x.GetUpperBound(0)
            Else
                n = -1
            End If
            w.WriteStartElement("Coordinates")
            w.WriteAttributeString("ID", n)
            w.WriteElementString("Points", n)
            Dim i As Integer
            If n >= 0 Then
                For i = 0 To n
                    w.WriteStartElement("Point")
                    w.WriteAttributeString("ID", i)
                    w.WriteElementString("x", x(i))
                    w.WriteElementString("y", y(i))
                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()
            ' Rebars stores the upper bound of RebarSets in the same way.
            If Not Me.RebarSets Is Nothing Then
                n = Me.RebarSets.Count - 1
            Else
                n = -1
            End If
            w.WriteStartElement("Rebars")
            w.WriteAttributeString("ID", n)
            ' An exception raised while writing rebar entries is caught and ignored, and the
            ' remaining wall elements are still written.
            Try
                w.WriteElementString("Points", n)
                If n >= 0 Then
                    For i = 0 To n
                        w.WriteStartElement("REB")
                        w.WriteAttributeString("ID", i)
                        Call WriteRebarToXML(w, i, REB(i), "Rebar_steel")
                        w.WriteElementString("REB_C", REB_C(i))
                        w.WriteElementString("REB_N", REB_N(i))
                        w.WriteElementString("REB_S", REB_S(i))
                        w.WriteElementString("REB_Use", REB_Use(i))
                        w.WriteElementString("REB_Ast", REB_Ast(i))
                        w.WriteEndElement()
                    Next
                End If
            Catch ex As Exception

            End Try
            w.WriteEndElement()

            w.WriteElementString("UseStem", UseStem)
            w.WriteElementString("UseToe", UseToe)
            w.WriteElementString("DrainBackFace", Me.DrainBackFace)
            w.WriteElementString("UseHeel", UseHeel)
            w.WriteElementString("UseDriveAtBackEdge", UseDriveAtBackEdge)
            w.WriteElementString("ConcSteelIndex", ConcSteelIndex)
            w.WriteElementString("ConcMatIndex", ConcMatIndex)
            w.WriteElementString("useUserPTS", useUserPTS)
            ' User points, piles, infill zones, blocks and galleries are each written by their own
            ' list writer, all nested inside this RT_Wall element before it is closed.
            Call WriteDpointListToXML(w, UserPT, "UserPT", "user")
            w.WriteElementString("GeneralType", Me.GeneralType)
            w.WriteElementString("PilesAreFixed", PilesAreFixed)
            FootingPile.WriteXMLlist(w, Me.Piles, "All", "FootingPiles")
            w.WriteElementString("Quay_Nx", Quay_Nx)
            w.WriteElementString("Quay_Ny", Quay_Ny)
            w.WriteElementString("Quay_TwallExternal", Quay_TwallExternal)
            w.WriteElementString("Quay_TwallInternal", Quay_TwallInternal)
            w.WriteElementString("Quay_Tceiling", Quay_Tceiling)
            w.WriteElementString("Quay_Tfloor", Quay_Tfloor)
            InfillZone.WriteXMLlist(w, InfillZones, "InfillZones")
            SegmentalBlock.WriteXMLlist(w, Blocks, "Blocks")
            DrainageGallery.WriteXMLlist(w, "Galleries", Galleries)

            w.WriteEndElement()
        End Sub

    End Class

    ''' <summary>
    ''' Finds the uplift force from a water-level difference across the base, assuming a triangular
    ''' pressure of height equal to that difference. The uplift is computed only when the levels
    ''' differ and both are at or above the base elevation. Otherwise it returns 0 and MtidalUplift
    ''' stays 0. The force acts at one third of B from the side with the higher water. If the right
    ''' side is higher, delta2 is negative, so the force and moment come out negative.
    ''' </summary>
    Public Function CALC_RT_WALL_TidalUpliftAndMoment(ByRef MyN As Integer, ByRef ST As Stage, ByRef R As RT_Wall, ByRef DS As DesignSection, ByRef Xc As Double, ByRef MtidalUplift As Double) As Double
        Dim B As Double = R.B
        Dim ws1, ws2 As Double
        Dim t As Integer
        Dim delta1, delta2 As Double
        Dim WeightTU As Double 'weight of the tidal uplift
        Dim TidalWaterLevel As Double
        Dim baseEL As Double
        MtidalUplift = 0.0#
        baseEL = R.y(0)
        ws1 = Water_EL(MyN, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X, DS, t, DS.Staging(0).S(MyN))
        ws2 = Water_EL(MyN, ST.SurfaceR(0).X, DS, t, DS.Staging(0).S(MyN))
        If ws1 <> ws2 Then
            If ws1 >= baseEL And ws2 >= baseEL Then
                If ws1 > ws2 Then
                    delta1 = ws1 - ws2
                    delta2 = 0.0#
                    ' Worked case: ws1=5, ws2=3, B=6, x(0)=0 and unit weight g*ConvG=10 give
                    ' delta1=2 and a force of 0.5*2*6*10=60 acting at x=2. With Xc=3 the moment is
                    ' 1*60=60.
                    TidalWaterLevel = R.x(0) + (B / 3.0#)
                Else
                    delta2 = ws1 - ws2 '<0
                    delta1 = 0
                    TidalWaterLevel = R.x(0) + ((2 * B) / 3.0#)
                End If
                WeightTU = 0.5 * (delta1 + delta2) * B * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
                MtidalUplift = Math.Abs(Xc - TidalWaterLevel) * WeightTU
                CALC_RT_WALL_TidalUpliftAndMoment = WeightTU
            Else
                CALC_RT_WALL_TidalUpliftAndMoment = 0.0#
            End If
        Else
            CALC_RT_WALL_TidalUpliftAndMoment = 0.0#
        End If
    End Function

    ''' <summary>
    ''' Writes hydrostatic base pressures into the up arrays of bottom outline entries for stage
    ''' MyN. Each edge pressure is the water head above the base elevation, clipped at 0. Point
    ''' pressures come from Find_VALinBetweenX between (x1, wb1) and (x2, wb2) at each xp(j). When
    ''' the two water levels are equal, or both heads are zero, the up values are left unchanged.
    ''' </summary>
    Public Sub Calc_RT_wall_PlaceBasePressureHydrostatic(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef DS As DesignSection)
        Dim ws1, ws2, wb1, wb2 As Double
        Dim t As Integer
        Dim baseEL As Double

        baseEL = R.y(0)
        ws1 = Water_EL(MyN, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X, DS, t, DS.Staging(0).S(MyN))
        ws2 = Water_EL(MyN, ST.SurfaceR(0).X, DS, t, DS.Staging(0).S(MyN))

        If ws1 <> ws2 Then
            ' Example: ws1=4, ws2=2, a base elevation of 0 and a unit weight of 10 give wb1=40 and
            ' wb2=20.
            wb1 = Math.Max((ws1 - baseEL), 0.0#) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            wb2 = Math.Max((ws2 - baseEL), 0.0#) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            If wb1 <> 0 Or wb2 <> 0 Then
                Dim x1, x2 As Double
                x1 = R.x(0)
                x2 = x1 + R.B
                For i = 0 To R.RL.GetUpperBound(0)
                    ' Any exception for one RL entry is caught, so the remaining entries are still
                    ' processed.
                    Try 'Try I must have introdudec by mistake because the array objects are noit there!
                        If R.RL(i).IsAtBot(0) Then
                            For j As Integer = 0 To R.RL(i).up.GetUpperBound(0)
                                R.RL(i).up(j, MyN) = Find_VALinBetweenX(R.RL(i).xp(j), x1, wb1, x2, wb2)
                            Next
                        End If
                    Catch ex As Exception
                        i = i
                    End Try
                Next i
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only for an RT wall that is inclined with a nonzero BetaWall. For each index in the
    ''' RES.EL range, it replaces a NaN in load case MyN of the four spring arrays with 0, leaving
    ''' other load cases untouched. Each spring array needs at least as many entries as RES.EL.
    ''' </summary>
    Public Sub RT_Wall_SetNanToZero(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef w As WallInstance)
        If w.UseRT_Wall And w.WallIsInclined And w.BetaWall <> 0 Then
            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If Double.IsNaN(MyW.SpLJ(i).R(MyN)) Then MyW.SpLJ(i).R(MyN) = 0
                If Double.IsNaN(MyW.SpLI(i).R(MyN)) Then MyW.SpLI(i).R(MyN) = 0
                If Double.IsNaN(MyW.SpRI(i).R(MyN)) Then MyW.SpRI(i).R(MyN) = 0
                If Double.IsNaN(MyW.SpRJ(i).R(MyN)) Then MyW.SpRJ(i).R(MyN) = 0
            Next
        End If
    End Sub


End Module
