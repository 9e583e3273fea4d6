' Computes the inputs of the MSE wall reinforcement load model: the depth zb from wall height, the
' Dtmax load-distribution factor in its AASHTO form and in two Allen diagram forms, and
' reinforcement stiffness averaged over the wall height or over each support's tributary band.
' Every function writes its equation steps to MyXML only when that report is not Nothing. Both
' stiffness averages call MSE_Stiffness, which reads material data from the project and can write
' a steel modulus back into it. The global average also stores each support's stiffness in its
' results entry for stage MyN.
Option Strict Off
Option Explicit On
Imports OpenTK
Imports RenveVo
Imports RenveVo.UsefulExtensions
Imports GeometryLibNet


Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple


        ''' <summary>
        ''' zb grows with wall height as F*H^1.2, where F is 0.32 when UnitSystem is 1 or lower and
        ''' 0.4 above. For example, H = 10 gives 10^1.2 ≈ 15.85, so zb ≈ 5.07 with F = 0.32.
        ''' </summary>
        Public Shared Function MSE_Zb(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef H As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim F As Double = 0.32
            If MyI.UnitSystem > 1 Then F = 0.4
            MSE_Zb = F * H ^ 1.2
            If Not MyXML Is Nothing Then MyXML.Add_TwoParameterMultiply("z", "b", "c", "h", "H^1.2", "", Math.Round(MSE_Zb, 3), " eq. 11.10.6.2.1.e-3 AASHTO", Math.Round(F, 2), Math.Round(H, 3))

        End Function
        ''' <summary>
        ''' Dtmax rises linearly from Dtmax0 at z = 0 to 1 at z = zb and stays at 1 below zb. For
        ''' example, Dtmax0 = 0.5, z = 2 and zb = 4 give 0.5 + 0.5*0.5 = 0.75.
        ''' </summary>
        Public Shared Function MSE_Dtmax(ByRef z As Double, ByRef zb As Double, ByRef Dtmax0 As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            ' z equal to zb takes this branch and yields exactly 1, so the two branches meet
            ' without a jump.
            If z <= zb Then
                'AASHTO 2017
                MSE_Dtmax = Dtmax0 + z / zb * (1 - Dtmax0) ' (z <= zb) (11.10.6.2.1 -2)
                If Not MyXML Is Nothing Then
                    MyXML.Add_SimpleText("z smaller equal than zb:")
                    MyXML.Add_OneParameterMergeTwoParameterFraction("D", "tmax", "D", "tmax.0", "-", "z(1-Dtmax.0)", "", "z", "b", Math.Round(MSE_Dtmax, 3), " eq 11.10.6.2.1.e-2 AASHTO")
                End If
            Else
                If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual("z greater than zb, D", "tmax", "1", "")
                MSE_Dtmax = 1
            End If
        End Function
        ''' <summary>
        ''' Sums the stiffness of the supports indexed by iSP and divides the total by H, so an
        ''' empty list gives 0. Each support's stiffness is also stored in SoilReinfResults(MyN), so
        ''' that entry must already exist.
        ''' </summary>
        Public Shared Function MSE_returnAverageRstiffnessGlobal(ByRef iSP As List(Of Integer), ByRef DS As DesignSection, ByRef H As Double, ByRef P3 As Project3D_Deep, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyN As Integer) As Double
            Dim Sum As Double = 0
            For Each i In iSP
                Dim L1 = DS.Supports(i).Lfix
                Dim L2 = DS.Supports(i).Lfree
                ' i indexes DS.Supports and also serves as the label suffix in the report.
                Dim j As Double = MSE_Stiffness(DS.Supports(i), P3, MyXML, i)
                DS.Supports(i).SoilReinfResults(MyN).Jstiffness = j
                Sum = Sum + j
            Next
            MSE_returnAverageRstiffnessGlobal = Sum / H
            If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual(GREEK_Sigma_CAP, "j", Math.Round(Sum, 3), " total stiffness")
            If Not MyXML Is Nothing Then MyXML.Add_FractionSimple("Average global stiffness s", "global.ave", "", GREEK_Sigma_CAP, "j", "", "", "H", "", "", "", Math.Round(MSE_returnAverageRstiffnessGlobal, 3), "")
        End Function

        ''' <summary>
        ''' iSP is taken to run from the top support down. The first layer is measured from ELtop,
        ''' each later one from the bottom of the layer above, and the last down to the active wall
        ''' bottom.
        ''' </summary>
        Public Shared Function MSE_ReturnAverageLocalStiffness(ByRef iSP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef H As Double, ByRef P3 As Project3D_Deep, ByRef Windex As Integer, ByRef DRside As Integer, ByRef ST As Stage, ByRef ELtop As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim Sum As Double = 0
            Dim jtop As Integer = -1
            Dim jbot As Integer
            ' jTopW marks the top of the current tributary band. It starts at the index Find_iAtEL
            ' returns for ELtop and moves down as each support is processed.
            Dim jTopW As Integer = Find_iAtEL(MyW.RES.EL, ELtop)
            Dim jBotW As Integer = Find_iAtEL(MyW.RES.EL, ST.WallBottomActive)
            Dim jLastSupport As Integer = iSP.Count - 1
            Dim Zsup As Double

            Dim H_i As Double ' mean height for this support

            ' With a single support, jbot keeps this value, so that support's band runs from ELtop
            ' to the active wall bottom.
            jbot = jBotW

            For Each i In iSP
                ' jtop counts positions within iSP, not support indices; the neighbouring support
                ' is therefore read as iSP(jtop + 1).
                jtop = jtop + 1
                Zsup = DS.Supports(i).Z
                Dim yW As Double = DS.Staging(DS.Supports(i).WallIndex).S(MyN).WallTopActive


                If DRside <= 0 Then
                    yW = Math.Min(yW, DS.Staging(DS.Supports(i).WallIndex).S(MyN).GetSurfaceELleft)
                Else
                    yW = Math.Min(yW, DS.Staging(DS.Supports(i).WallIndex).S(MyN).GetMaxSurfaceELright)
                End If

                ' The first support's band ends at the mid-elevation between its Z and the next
                ' support's Z. When it is the only support, the inner test skips this, so jbot
                ' stays at the wall bottom.
                If jtop = 0 Then
                    If jLastSupport > 0 Then
                        H_i = (Zsup + DS.Supports(iSP(jtop + 1)).Z) * 0.5  ' first layer, deepest level is for 2layers  ' this is default for multiple layer supports, for the first one
                        jbot = Find_iAtEL(MyW.RES.EL, H_i)
                    End If
                ElseIf jtop = jLastSupport Then

                    ' The last band always closes at the active wall bottom; the H_i computed here
                    ' does not move jbot.
                    jbot = jBotW
                    H_i = (ST.WallBottomActive + DS.Supports(iSP(jtop)).Z) * 0.5

                Else
                    H_i = (Zsup + DS.Supports(iSP(jtop + 1)).Z) * 0.5  ' first layer, deepest level is for 2layers
                    jbot = Find_iAtEL(MyW.RES.EL, H_i)
                End If

                ' For example, with ELtop 10, supports at Z 8, 5 and 2, and a wall bottom at 0,
                ' the band heights are 3.5, 3 and 3.5, provided EL holds those elevations.
                Dim Hi = MyW.RES.EL(jTopW) - MyW.RES.EL(jbot)
                ' The next band starts where this one ended, so the bands neither overlap nor
                ' leave gaps.
                jTopW = jbot

                Dim MSEstiffness = MSE_Stiffness(DS.Supports(i), P3, MyXML, i)
                ' The function result serves as the per-support value here and is overwritten by
                ' the average after the loop.
                MSE_ReturnAverageLocalStiffness = MSEstiffness / Hi

                If Not MyXML Is Nothing Then MyXML.Add_FractionSimple("j", "i", "", "s", "stiff", "", "", GREEK_DELTA_CAP, "z", "", "", Math.Round(MSE_ReturnAverageLocalStiffness, 3), " local stiffness over trib. height")

                Sum = Sum + MSE_ReturnAverageLocalStiffness

            Next i
            ' This is a plain mean of the per-support values, not weighted by band height.
            MSE_ReturnAverageLocalStiffness = Sum / iSP.Count
            If Not MyXML Is Nothing Then
                MyXML.Add_SimpleEqual(GREEK_Sigma_CAP, "j", Math.Round(Sum, 3), " total stiffness")
                MyXML.Add_FractionSimple("Average stiffness S", "loc.ave", "", GREEK_Sigma_CAP, "j", "", "", iSP.Count, "", "", "", Math.Round(MSE_ReturnAverageLocalStiffness, 3), "")
            End If
        End Function

        ''' <summary>
        ''' Returns the stiffness of one support by reinforcement type code: 8 for steel strips, 9
        ''' for geogrids, 10 for geotextiles. Any other code leaves the result at 0. iSP only labels
        ''' the report line.
        ''' </summary>
        Public Shared Function MSE_Stiffness(ByRef SP As Support, ByRef P3 As Project3D_Deep, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef iSP As Integer) As Double


            Dim Width As Double = SP.MyWidth
            ' Falling back to S makes Width/S equal to 1, so the geosynthetic J is used unscaled.
            If Width <= 0 Then Width = SP.S
            Dim J As Double
            Dim i As Integer = SP.Index
            Select Case SP.Type
                Case 8 ' steel strips
                    ' A zero strip modulus is replaced by Steel(0).E and stored in the project, so
                    ' later calls see the filled value.
                    If P3.SteelStrips(i).E = 0 Then P3.SteelStrips(i).E = P3.Steel(0).E
                    ' Axial stiffness E*A, scaled by ConvFY, divided by the spacing S and the
                    ' total length Lfix + Lfree.
                    J = P3.SteelStrips(i).E * P3.SteelStrips(i).GetArea() * P3.GeneralInfo.ConvFY / SP.S / (SP.Lfix + SP.Lfree)
                    If Not MyXML Is Nothing Then MyXML.Add_FractionTwoByTwo("s", "stiff." & iSP, "E", "", "", "A", "", "", "S", "hor", "", "L", "tot", "", Math.Round(J, 3), " steel strip stiffness")
                    MSE_Stiffness = J
                Case 9 ' geogrids
                    ' For example, J = 500 with a width of 0.5 and S = 1 gives 250.
                    J = P3.GeoGrids(i).J * Width / SP.S
                    If Not MyXML Is Nothing Then MyXML.Add_FractionTwoByOne("s", "stiff." & iSP, "J", "", "", "width", "", "", "S", "hor", "", Math.Round(J, 3), " for geogrid")
                    MSE_Stiffness = J
                Case 10 ' geotextiles
                    J = P3.GeoTextiles(i).J * Width / SP.S
                    If Not MyXML Is Nothing Then MyXML.Add_FractionTwoByOne("s", "stiff." & iSP, "J", "", "", "width", "", "", "S", "hor", "", Math.Round(J, 3), " for geogrid")
                    MSE_Stiffness = J
            End Select


        End Function
        ''' <summary>
        ''' Same formulas as the Support overload, without a report. Width is taken from S itself,
        ''' so for a geosynthetic with S &gt; 0 the result equals J. Types other than the three
        ''' listed return 0.
        ''' </summary>
        Public Shared Function MSE_Stiffness(ByRef SP As SoilReinforcement, ByRef P3 As Project3D_Deep) As Double


            Dim Width As Double = SP.S

            If Width <= 0 Then Width = 1

            Dim i As Integer = SP.Index
            Select Case SP.Type
                Case eSoilReinforcements.SteelStrips

                    If P3.SteelStrips(i).E = 0 Then P3.SteelStrips(i).E = P3.Steel(0).E

                    MSE_Stiffness = P3.SteelStrips(i).E * P3.SteelStrips(i).GetArea() * P3.GeneralInfo.ConvFY / SP.S / (SP.Lfix + SP.Lfree)

                Case eSoilReinforcements.GeoGrids
                    MSE_Stiffness = P3.GeoGrids(i).J * Width / SP.S

                Case eSoilReinforcements.GeoTextiles
                    MSE_Stiffness = P3.GeoTextiles(i).J * Width / SP.S

            End Select


        End Function
        ''' <summary>
        ''' Dtmax for geosynthetics from the normalized depth zByH. Below 0.3 the call gets a value
        ''' between the points (0, 0.2) and (0.3, 1). From 0.3 to 0.8 inclusive the value is 1.
        ''' Above 0.8 it gets a value between (0.8, 1) and (1, 0.5).
        ''' </summary>
        Public Shared Function MSE_DTmax_AllenDiagramGeosynthetics(ByRef zByH As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            'for either geotextiles or geogrids
            If zByH < 0.3 Then
                MSE_DTmax_AllenDiagramGeosynthetics = Find_VALinBetweenX(zByH, 0, 0.2, 0.3, 1)
                If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual("D", "tmax", "0.2 + 0.75 *[(z+s)/(h+s)]/0.3=" & Math.Round(MSE_DTmax_AllenDiagramGeosynthetics, 3), " from original Allen original diagrams for geogrids-geotextiles z+s/h+s smaller than 0.3")
            ElseIf zByH > 0.8 Then
                MSE_DTmax_AllenDiagramGeosynthetics = Find_VALinBetweenX(zByH, 0.8, 1, 1, 0.5)
                If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual("D", "tmax", "1 - 0.5 *[(z+s)/(h+s)-0.8]/0.2=" & Math.Round(MSE_DTmax_AllenDiagramGeosynthetics, 3), " from original Allen original diagrams for geogrids-geotextiles z+s/h+s greater than 0.8")
                If Not MyXML Is Nothing Then MyXML.Add_SimpleText("Bottom diagram has been modified to 0.5 min value vs. 0.2 based on later works")
            Else
                If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual("D", "tmax", "1", " from original Allen original diagrams for geogrids-geotextiles z+s/h+s between 0.3 and 0.8")
                MSE_DTmax_AllenDiagramGeosynthetics = 1
            End If
        End Function
        ''' <summary>
        ''' Steel version of the same diagram, using the points (0, 0.2) to (0.7, 1), a flat 1 from
        ''' 0.7 to 0.9 inclusive, and (0.9, 1) to (1, 0.8). Per the formula written to the report,
        ''' zByH = 0.35 gives 0.2 + 0.8*0.5 = 0.6.
        ''' </summary>
        Public Shared Function MSE_DTmax_AllenDiagramSteelStrips(ByRef zByH As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            If zByH < 0.7 Then
                MSE_DTmax_AllenDiagramSteelStrips = Find_VALinBetweenX(zByH, 0, 0.2, 0.7, 1)
                If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual("D", "tmax", "0.2 + 0.8 *[(z+s)/(h+s)]/0.7=" & Math.Round(MSE_DTmax_AllenDiagramSteelStrips, 3), " from original Allen original diagrams for steel reinf z+s/h+s smaller than 0.7")
            ElseIf zByH > 0.9 Then
                MSE_DTmax_AllenDiagramSteelStrips = Find_VALinBetweenX(zByH, 0.9, 1, 1, 0.8)
                If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual("D", "tmax", "1 - 0.2 *[(z+s)/(h+s)-0.9]/0.1=" & Math.Round(MSE_DTmax_AllenDiagramSteelStrips, 3), " from original Allen original diagrams for steel z+s/h+s greater than 0.9")
            Else
                If Not MyXML Is Nothing Then MyXML.Add_SimpleEqual("D", "tmax", "1", " from original Allen original diagrams for geogrids-geotextiles z+s/h+s between 0.7 and 0.9")
                MSE_DTmax_AllenDiagramSteelStrips = 1
            End If

        End Function

    End Class
End Module
