' Builds the soil and pile input of a P-Y lateral pile model. Soil strata become P-Y layer
' objects, split where the water table cuts through them, and the pile becomes a list of elastic
' or nonlinear cross sections with unit conversion factors applied. inputGeneral has to run first,
' because later steps read lateralinfo for the cyclic-loading flag, the cycle count and the choice
' between a linear and a nonlinear pile. addWaterTable must precede addSoilLayer, which reads
' Waterlevel and hands gw to each layer, and layers must be added from the top down because each
' one starts from the previous layer's bottom stress. ImplementGeorgiadisCorrection then works on
' the finished layer list, while addPileProperties fills PileSections and the fin lists according
' to the pile type.
Imports HelixToolsCloud
Imports System.Math
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports DeepExLinkCsharp
Imports System.Drawing.Drawing2D
Imports MathNet.Numerics
Imports MathNet.Numerics.Interpolation
Imports clipper2lib
Imports System.Runtime.InteropServices.Marshal
Imports MathNet.Spatial.Euclidean
Imports Triangle
Imports Triangle.Meshing
Imports Triangle.Geometry
Imports TriangleNet
Imports devDept.Geometry
Imports netDxf
Imports netDxf.Tables
Imports Elegant.Ui
Imports System.Security.Cryptography
Imports skyPipe3D
Imports h3dDataV50
Imports Microsoft.Office.Interop
Imports System.Web
Imports System.Security.Policy
Imports netDxf.Collections
Imports DeepEx2
Imports System.Net.Mail
Imports System.Data.OleDb
Imports devDept
Imports TopoMarkMapProjections

Partial Module MOD_PyPile
    Partial Public Class PyPile
        Public Xinit, Yinit, Zinit As Double
        Public Xf, Yf, Zf As Double
        ''' <summary>
        ''' Soil layers in the order they were added, top first; each entry is the P-Y model class
        ''' chosen in addselectedsoil, and a stratum cut by the water table takes two consecutive
        ''' entries.
        ''' </summary>
        Private SoilLayers As New List(Of Layer)
        ''' <summary>
        ''' Sections are only ever appended by the property builders, so clearPileProperties must
        ''' run before the properties of another pile are built.
        ''' </summary>
        Private PileSections As New List(Of Section)
        Public PileNodes As New List(Of meshNodePY)
        Private restrictedNodes As New List(Of meshNodePY)
        Private PileElements As New List(Of meshElement)
        Private PYElements As New List(Of meshElement)
        Private PYDashpot As New List(Of meshElement)
        Private PZElements As New List(Of meshElement)
        Private PZDashpot As New List(Of meshElement)
        Private PZPlateElements As New List(Of meshElement)
        Private PZTipPlateElement As New List(Of meshElement)
        Private PointLoads As New List(Of ForceLoad)
        Private PointDynamicLoads As New List(Of ForceLoad)
        Private TrapezoidalLoads As New List(Of trapezoidload)
        Private materials As New List(Of material)
        Private SoilLayersBySTP As New List(Of Layer)

        Private Lop As Double
        Private IsHelical As Boolean
        Public lateralinfoY As New MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions
        Public DepthPushOver As Double
        Dim IncludeGeorgiadisCoff As Boolean = False
        ''' <summary>
        ''' Set in addPileProperties to pile.Angle minus 90, so an Angle of 90 gives 0.
        ''' </summary>
        Private theta As Single = 0
        Private planAngle As Single = 0
        Private phi As Single = 0
        Private vector As Single
        Private thetaSign As Single
        ''' <summary>
        ''' Water table elevation, compared with layer top and bottom elevations; it stays 0 unless
        ''' addWaterTable is called.
        ''' </summary>
        Private Waterlevel As Single
        ''' <summary>
        ''' Water unit weight after the ConvG conversion, passed to every layer that addselectedsoil
        ''' creates.
        ''' </summary>
        Private gw As Single
        ''' <summary>
        ''' Top elevation of the first soil layer, captured while the list is empty and stored as zo
        ''' on every layer.
        ''' </summary>
        Private Depth0 As Single
        Dim LrcONLY As Single = 0
        Private hasexternal As Integer = 0
        Private hasgrouting As Integer = 0
        Private UseSoilPropertiesFromStressPoints As Boolean = False

        Private isprestressed As Boolean = False
        Private prestressforce As Double
        Private lprestress As Single

        Private HasFINS As Boolean = False
        Private FINstartTHETA As Double = 0
        ''' <summary>
        ''' MyFINS and LSTARTFIN are filled together, so the same index pairs a fin configuration
        ''' with its start length.
        ''' </summary>
        Private MyFINS As New List(Of MOD_PileFins.PileFinConfiguration)
        Private LSTARTFIN As New List(Of Double)

        ''' <summary>
        ''' The same assumptions serve both directions: lateralinfo receives assum, and assum.Copy
        ''' is called with lateralinfoY; only lateralinfo is given LatAnalysisType.
        ''' </summary>
        Public Sub inputGeneral(ByVal assum As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByVal LatAnalysisType As Integer)
            lateralinfo = assum
            assum.Copy(lateralinfoY)
            lateralinfo.AnalysisType = LatAnalysisType
            UseSoilPropertiesFromStressPoints = assum.EstimatePropertiesFromSPTOrCPT
        End Sub

        ''' <summary>
        ''' X assumptions go to lateralinfo and Y assumptions to lateralinfoY; the analysis type and
        ''' the SPT/CPT estimation flag come from the X side only.
        ''' </summary>
        Public Sub inputGeneral(ByVal assumX As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByVal assumY As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByVal LatAnalysisType As Integer)
            lateralinfo = assumX
            lateralinfoY = assumY
            lateralinfo.AnalysisType = LatAnalysisType
            UseSoilPropertiesFromStressPoints = assumX.EstimatePropertiesFromSPTOrCPT
        End Sub

        ''' <summary>
        ''' ENABLE has no declared type, so any value convertible to Boolean is accepted; this sub
        ''' only stores the flag.
        ''' </summary>
        Public Sub georgiadisCoeff(ByVal ENABLE)
            IncludeGeorgiadisCoff = ENABLE
        End Sub

        ''' <summary>
        ''' Only MyI.ConvG is read, to convert gwater into the units used by the layers.
        ''' </summary>
        Public Sub addWaterTable(ByVal h As Double, ByVal gwater As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            Waterlevel = h
            gw = MyI.ConvG * gwater
        End Sub

        ''' <summary>
        ''' zinit is the top and zend the bottom elevation, so zinit is expected to exceed zend;
        ''' Waterlevel decides whether the stratum is dry, submerged or split in two.
        ''' </summary>
        Public Sub addSoilLayer(ByRef soil1 As MODsoils.Soil, ByVal zinit As Single, ByVal zend As Single)
            Dim stressV As Single
            ' The first layer starts at zero vertical stress and fixes Depth0 at its own top.
            If (SoilLayers.Count = 0) Then
                stressV = 0
                Depth0 = zinit
            End If
            ' Later layers continue from the previous layer's BottomStress, which is why strata
            ' must be added top-down.
            If Not (SoilLayers.Count = 0) Then
                stressV = SoilLayers.Item(SoilLayers.Count - 1).BottomStress
            End If

            ' Water strictly inside the stratum: a dry upper part down to Waterlevel, then a
            ' submerged lower part starting at the upper part's bottom stress. For example, zinit
            ' 0, zend -6 and Waterlevel -2 give a dry layer from 0 to -2 and a submerged one from
            ' -2 to -6.
            If (Waterlevel < zinit) And (Waterlevel > zend) Then
                addselectedsoil(soil1, zinit, Waterlevel, stressV, False)
                ' addselectedsoil does not set zo, so it is assigned right after each add.
                SoilLayers.Item(SoilLayers.Count - 1).zo = Depth0
                addselectedsoil(soil1, Waterlevel, zend, SoilLayers.Item(SoilLayers.Count - 1).BottomStress, True)
                SoilLayers.Item(SoilLayers.Count - 1).zo = Depth0
            ElseIf zinit <= Waterlevel Then
                addselectedsoil(soil1, zinit, zend, stressV, True)
                SoilLayers.Item(SoilLayers.Count - 1).zo = Depth0
            Else
                addselectedsoil(soil1, zinit, zend, stressV, False)
                SoilLayers.Item(SoilLayers.Count - 1).zo = Depth0
            End If
        End Sub

        Public Sub clearSoilLayers()
            SoilLayers.Clear()
        End Sub

        ''' <summary>
        ''' Maps soil.PYmodel to a layer class: 0 API sand, 1 Reese sand, 2 Reese silt, 3
        ''' StiffClayReeseNW, 4 StiffClayReeseW, 5 weak rock, 6 Matlock clay; any other code adds no
        ''' layer. Su and c are scaled by ConvC, unit weight by ConvG and kReese by ConvFSUB.
        ''' </summary>
        Public Sub addselectedsoil(ByRef soil As MODsoils.Soil, ByVal zinit As Single, ByVal zend As Single, ByVal stressV As Single, ByVal isUnderwater As Boolean)
            Dim convC As Double = MOD_3D_Project.GeneralInfo.ConvC
            Dim ConvG As Double = MOD_3D_Project.GeneralInfo.ConvG
            Dim ConvK As Double = MOD_3D_Project.GeneralInfo.ConvFSUB
            Select Case soil.PYmodel
                Case 0
                    SoilLayers.Add(New SandAPI)
                    SoilLayers.Item(SoilLayers.Count - 1).UnderWater = isUnderwater
                    SoilLayers.Item(SoilLayers.Count - 1).inputSandAPI(gw, zinit, zend, soil.FR, stressV, soil.gt * ConvG, lateralinfo.IsCyclicLoading, soil.kReese * ConvK)
                Case 6
                    SoilLayers.Add(New ClayMatlock)
                    SoilLayers.Item(SoilLayers.Count - 1).UnderWater = isUnderwater
                    SoilLayers.Item(SoilLayers.Count - 1).inputClayMatlock(gw, zinit, zend, soil.Su * convC, stressV, soil.gt * ConvG, 0.5, soil.e50, lateralinfo.IsCyclicLoading)
                Case 1
                    SoilLayers.Add(New SandReese)
                    SoilLayers.Item(SoilLayers.Count - 1).UnderWater = isUnderwater
                    SoilLayers.Item(SoilLayers.Count - 1).inputSandReese(gw, zinit, zend, soil.FR, stressV, soil.gt * ConvG, lateralinfo.IsCyclicLoading, soil.kReese * ConvK)
                Case 2
                    SoilLayers.Add(New siltReese)
                    SoilLayers.Item(SoilLayers.Count - 1).UnderWater = isUnderwater
                    SoilLayers.Item(SoilLayers.Count - 1).inputSiltReese(gw, zinit, zend, soil.FR, soil.c * convC, stressV, soil.gt * ConvG, lateralinfo.IsCyclicLoading, soil.kReese * ConvK)
                Case 5
                    SoilLayers.Add(New weakRockReese)
                    SoilLayers.Item(SoilLayers.Count - 1).UnderWater = isUnderwater
                    ' RockQu and E are passed on as given, without a conversion factor.
                    SoilLayers.Item(SoilLayers.Count - 1).inputweakRockReese(gw, zinit, zend, soil.RockQu, stressV, soil.gt * ConvG, soil.E, 0, 0.0005)
                Case 4
                    SoilLayers.Add(New StiffClayReeseW)
                    SoilLayers.Item(SoilLayers.Count - 1).UnderWater = isUnderwater
                    SoilLayers.Item(SoilLayers.Count - 1).inputStiffClayW(gw, zinit, zend, soil.Su * convC, stressV, soil.gt * ConvG, soil.e50, lateralinfo.IsCyclicLoading)
                Case 3
                    SoilLayers.Add(New StiffClayReeseNW)
                    SoilLayers.Item(SoilLayers.Count - 1).UnderWater = isUnderwater
                    ' Only this model receives lateralinfo.NoCycles besides the cyclic flag.
                    SoilLayers.Item(SoilLayers.Count - 1).inputStiffClayNW(gw, zinit, zend, soil.Su * convC, stressV, soil.gt * ConvG, 0.5, soil.e50, lateralinfo.IsCyclicLoading, lateralinfo.NoCycles)
            End Select
        End Sub
        ''' <summary>
        ''' Vop accumulates the ultimate resistance of every layer above the current one, and each
        ''' lower layer gets an offset zgeor that newtonRapshon finds against that total. At least
        ''' one layer must exist, since SoilLayers(0) is read unconditionally.
        ''' </summary>
        Public Sub ImplementGeorgiadisCorrection(ByVal ZgroundTop As Double)
            Dim Vop As Double
            Dim FSUB As Double = 1.0
            ' The first layer is integrated from ZgroundTop to its bottom; an FSUB of 1 applies no
            ' scaling.
            Vop = SoilLayers(0).Rult(ZgroundTop, SoilLayers(0).zf, FSUB, 0, 40)
            For i = 1 To SoilLayers.Count - 1
                ' The solver starts from the layer's depth below ZgroundTop, and zgeor is how far
                ' its solution lies from that actual depth.
                Dim x As Double = SoilLayers(i).newtonRapshon(SoilLayers(i).zi - ZgroundTop, Vop, FSUB)
                SoilLayers(i).zgeor = x - (SoilLayers(i).zi - ZgroundTop)

                ' zgeor may not exceed zo minus zi, the distance from the profile top down to this
                ' layer's top. For example, with zo 0 and zi -3, a zgeor of 2 is kept (2 - 3 < 0),
                ' but a zgeor of 4 is reset to 0.
                If SoilLayers(i).zgeor + (SoilLayers(i).zi - SoilLayers(i).zo) > 0 Then
                    SoilLayers(i).zgeor = 0
                End If

                ' An Infinity or NaN result from the solver falls back to no shift.
                If Double.IsInfinity(SoilLayers(i).zgeor) Then SoilLayers(i).zgeor = 0
                If Double.IsNaN(SoilLayers(i).zgeor) Then SoilLayers(i).zgeor = 0
                ' The layer's full resistance is added only after its own offset is found, so the
                ' next layer is matched against the sum of all layers above it.
                Vop = Vop + SoilLayers(i).Rult(SoilLayers(i).zi, SoilLayers(i).zf, FSUB, 0, 40)
            Next
        End Sub
        ''' <summary>
        ''' Resets the fin state, then dispatches on GeneralType: 0 is a non-helical shaft with its
        ''' fin list, 1 a helical pile built from section, 2 a stone column; any other type adds
        ''' nothing. PileSections is not cleared here.
        ''' </summary>
        Public Sub addPileProperties(ByRef section As MOD_Helical.Helical_Anchor, ByRef pile As MOD_Helical.Helical_Pile, ByVal RES As MOD_HelicalPileResults.HelicalPileResults)
            IsHelical = pile.IsHelical
            theta = pile.Angle - 90
            planAngle = pile.AnglePlan
            ' Fresh lists stop the fins of a previously processed pile from carrying over.
            MyFINS = New List(Of MOD_PileFins.PileFinConfiguration) : LSTARTFIN = New List(Of Double) : HasFINS = False : FINstartTHETA = 0
            Dim Locop = pile.GetLength
            Select Case pile.GeneralType
                Case 0
                    NonHelicalProperties(pile)
                    For Each FIN In pile.MyFins
                        Dim index As Integer = MOD_PileFins.PileFinConfiguration.ReturnIndexFromTag(MOD_3D_Project.Project3D.PileFinConfigs, FIN.CONFIG_TAG)
                        ' A fin whose tag is not found is skipped entirely, while a found fin with
                        ' a negative start length sets HasFINS without adding anything, so HasFINS
                        ' can be True while MyFINS is empty.
                        If index >= 0 Then
                            Dim lS As Double = FIN.GetLstart(Locop, 0)
                            If lS >= 0 Then
                                ' A clone is stored rather than the project's own configuration
                                ' entry.
                                MyFINS.Add(MOD_3D_Project.Project3D.PileFinConfigs(index).Clone(False))
                                LSTARTFIN.Add(lS)
                            End If
                            HasFINS = True
                        End If
                    Next

                Case 1
                    helicalProperties(section, pile)
                    ' A helical pile carries at most one fin, taken from section.MyFin, and only
                    ' this branch records its start angle in FINstartTHETA.
                    If section.HasFins Then
                        Dim ind As Integer = MOD_PileFins.PileFinConfiguration.ReturnIndexFromTag(MOD_3D_Project.Project3D.PileFinConfigs, section.MyFin.CONFIG_TAG)
                        If ind >= 0 Then
                            FINstartTHETA = section.MyFin.THETA_DEG
                            Dim lS As Double = section.MyFin.GetLstart(Locop, 0)
                            If lS >= 0 Then
                                MyFINS.Add(MOD_3D_Project.Project3D.PileFinConfigs(ind).Clone(False))
                                LSTARTFIN.Add(lS)
                            End If
                            HasFINS = True
                        End If
                    End If
                Case 2
                    ' The nonlinear stone column also needs RES, from which it reads the P-Y
                    ' responses of the stress points.
                    If lateralinfo.NonLinearPile Then
                        StoneColumnPropertiesNonLinear(pile, RES)
                    Else
                        StoneColumnProperties(pile)
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' lateralinfo.NonLinearPile picks the section builder, so inputGeneral must have set
        ''' lateralinfo beforehand.
        ''' </summary>
        Public Sub helicalProperties(ByRef section As MOD_Helical.Helical_Anchor, ByRef pile As MOD_Helical.Helical_Pile)
            If lateralinfo.NonLinearPile = True Then
                nonlinearpiles(section, pile)
            Else
                linearPiles(section, pile)
            End If
        End Sub

        ''' <summary>
        ''' Each entry of pile.Li becomes one section, taken from the project's non-helical section
        ''' library through NonHelicalIndex.
        ''' </summary>
        Public Sub NonHelicalProperties(ByRef pile As MOD_Helical.Helical_Pile)
            Lop = pile.Z
            Li = pile.Li
            If lateralinfo.NonLinearPile Then
                nonlinearpilesNH(pile)
            Else
                Dim i As Integer
                For i = 1 To Li.Count
                    Dim FSUB As Double = 1
                    ' EIX is computed while FSUB is still 1, so it is ConvDX^4 alone; reassigning
                    ' FSUB afterwards does not change it.
                    Dim EIX As Double = FSUB * Pow(MOD_3D_Project.GeneralInfo.ConvDX, 4)
                    Dim EAX As Double = 1 * Pow(MOD_3D_Project.GeneralInfo.ConvDX, 2)
                    Dim KDX As Double = 1 * MOD_3D_Project.GeneralInfo.ConvDX
                    ' Modulus factor: unit systems 1, 3 and 5 use 1/ConvDX², all others use ConvE.
                    ' For example, a ConvDX of 10 gives 0.01.
                    If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Or MOD_3D_Project.GeneralInfo.UnitSystem = 5 Or MOD_3D_Project.GeneralInfo.UnitSystem = 3 Then
                        FSUB = 1 / Pow(MOD_3D_Project.GeneralInfo.ConvDX, 2)
                    Else
                        FSUB = MOD_3D_Project.GeneralInfo.ConvE
                    End If
                    ' The section number i-1 matches the zero-based Li item the loop reads.
                    PileSections.Add(MOD_3D_Project.NonHelicalSections(Li.Item(i - 1).NonHelicalIndex).getElasticSection(i - 1, EAX, KDX, FSUB, EIX))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Linear stone column: every Li segment becomes an elastic section of a GeotextileStoneCol
        ''' whose diameter comes from the project's stone column table.
        ''' </summary>
        Public Sub StoneColumnProperties(ByRef pile As MOD_Helical.Helical_Pile)
            Lop = pile.Z
            Li = pile.Li
            Dim i As Integer
            For i = 1 To Li.Count
                Dim FSUB As Double = 1
                Dim EIX As Double = FSUB * Pow(MOD_3D_Project.GeneralInfo.ConvDX, 4)
                Dim EAX As Double = 1 * Pow(MOD_3D_Project.GeneralInfo.ConvDX, 2)
                Dim KDX As Double = 1 * MOD_3D_Project.GeneralInfo.ConvDX
                If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Or MOD_3D_Project.GeneralInfo.UnitSystem = 5 Or MOD_3D_Project.GeneralInfo.UnitSystem = 3 Then
                    FSUB = 1 / Pow(MOD_3D_Project.GeneralInfo.ConvDX, 2)
                Else
                    FSUB = MOD_3D_Project.GeneralInfo.ConvE
                End If

                ' FSUB is set back to 1, so the modulus factor passed on is 1 whichever unit
                ' branch ran.
                FSUB = 1
                ' The name is the loop counter followed by "gc", for example "1gc".
                Dim mySC As New GeotextileStoneCol(i & "gc")
                mySC.SectionId = Li.Item(i - 1).NonHelicalIndex
                mySC.D = MOD_3D_Project.Project3D.StoneColumnSections(mySC.SectionId).D * MOD_3D_Project.Project3D.GeneralInfo.ConvLD
                PileSections.Add(mySC.getElasticSection(i - 1, EAX, KDX, FSUB, EIX, False, 0, 1))
            Next
        End Sub

        ''' <summary>
        ''' Nonlinear stone column: each segment is handed to StoneCirSectionNH with its converted
        ''' diameter and P-Y responses.
        ''' </summary>
        Public Sub StoneColumnPropertiesNonLinear(ByRef pile As MOD_Helical.Helical_Pile, ByRef RES As MOD_HelicalPileResults.HelicalPileResults)
            Lop = pile.Z
            Li = pile.Li
            Dim i As Integer
            For i = 1 To Li.Count
                Dim mySC As New GeotextileStoneCol(i & "gc")
                mySC.SectionId = Li.Item(i - 1).NonHelicalIndex
                mySC.D = MOD_3D_Project.Project3D.StoneColumnSections(mySC.SectionId).D * MOD_3D_Project.Project3D.GeneralInfo.ConvLD
                Dim RESPY As MOD_HelicalPileResults.PYresponse = RES.StressPoints(0).PYpileSTR(i)
                ' A fixed two-point P-Y response built locally and passed along with the response
                ' read from RES.
                Dim PYFAKE As New MOD_HelicalPileResults.PYresponse
                PYFAKE.P = {10, 11}
                PYFAKE.Y = {1, 100}
                ' mySC only supplies the section id and the diameter here; it is never added to
                ' PileSections.
                StoneCirSectionNH(pile, pile.Li.Item(i - 1).NonHelicalIndex, MOD_3D_Project.Project3D.StoneColumnSections(mySC.SectionId).D * MOD_3D_Project.Project3D.GeneralInfo.ConvLD, PYFAKE, RESPY)
            Next
        End Sub

        Public Sub clearPileProperties()
            PileSections.Clear()
        End Sub

        ''' <summary>
        ''' Sections are appended in this order: the bare shaft, always; a grouted shaft; an
        ''' external pipe or reinforced-concrete casing, with an optional RC-only section; then a
        ''' combined casing-plus-grout section. Every combined section converts its non-steel parts
        ''' to section.E through modular ratios.
        ''' </summary>
        Public Sub linearPiles(ByRef section As MOD_Helical.Helical_Anchor, ByRef pile As MOD_Helical.Helical_Pile)

            Dim EA As Double
            Dim FSUB As Double = 1
            ' Same modulus factor rule as in NonHelicalProperties: 1/ConvDX² for unit systems 1, 3
            ' and 5, otherwise ConvE.
            If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Or MOD_3D_Project.GeneralInfo.UnitSystem = 5 Or MOD_3D_Project.GeneralInfo.UnitSystem = 3 Then
                FSUB = 1 / Pow(MOD_3D_Project.GeneralInfo.ConvDX, 2)
            Else
                FSUB = MOD_3D_Project.GeneralInfo.ConvE
            End If
            Dim ConvI As Double = Pow(MOD_3D_Project.GeneralInfo.ConvDX, 4)
            Dim ConvA As Double = Pow(MOD_3D_Project.GeneralInfo.ConvDX, 2)
            Dim ConvDIM As Double = MOD_3D_Project.GeneralInfo.ConvDX

            'Main Pile
            PileSections.Add(New ElasticSection With {.GENERAL_TYPE = 0})
            ' The value passed in the EA slot is the steel area scaled by the ratio of steel to
            ' converted water unit weight; if that ratio were 8, the value would be eight times
            ' the area.
            EA = section.A * ConvA * MOD_3D_Project.Steel(0).g / (MOD_3D_Project.DesignSections(0).Water.g * MOD_3D_Project.DesignSections(0).ProjectInfo.ConvG)
            ' The id passed is PileSections.Count after the Add, which makes it the 1-based
            ' position; both inertias and both diameters are given equal values.
            PileSections.Item(PileSections.Count - 1).inputElastic(PileSections.Count, section.A * ConvA, section.E * FSUB, section.I * ConvI, section.I * ConvI,
                EA, section.Dp * ConvDIM, section.Dp * ConvDIM)

            'Grout
            If pile.ShaftIsGrouted Then
                ' Grout runs from Lfree to Lfree + Lfix - ShaftGrout_Offset; for example, Lfree 1,
                ' Lfix 5 and offset 0.5 give the range 1 to 5.5.
                groutS = pile.Lfree
                groutF = pile.Lfree + pile.Lfix - pile.ShaftGrout_Offset
                hasgrouting = 1
                ' Grout area and inertia are scaled by Ec/E so that section.E can serve the whole
                ' composite. For example, Ec/E 0.1 and a grout diameter of 0.3 give Ag =
                ' 0.1·π·0.09/4 ≈ 0.00707, before ConvA is applied.
                Dim Ag As Double = section.Ec / section.E * PI * (pile.ShaftGroutDiameter) ^ 2 / 4
                Dim Ig As Double = section.Ec / section.E * PI * (pile.ShaftGroutDiameter) ^ 4 / 64
                PileSections.Add(New ElasticSection With {.GENERAL_TYPE = 2})
                EA = (section.A * ConvA * MOD_3D_Project.Steel(0).g + Ag * ConvA * MOD_3D_Project.Concrete(0).g) / (MOD_3D_Project.DesignSections(0).Water.g * MOD_3D_Project.DesignSections(0).ProjectInfo.ConvG)
                PileSections.Item(PileSections.Count - 1).inputElastic(PileSections.Count,
                    (section.A + Ag) * ConvA, section.E * FSUB, (section.I + Ig) * ConvI, (section.I + Ig) * ConvI, EA,
                      (Math.Max(section.Dp, pile.ShaftGroutDiameter) * ConvDIM), (Math.Max(section.Dp, pile.ShaftGroutDiameter)) * ConvDIM)
            End If

            If section.HasExternalPipe Then
                ' The external casing is taken to start at the pile top, running from 0 to
                ' Lexternal.
                externalS = 0
                externalF = pile.Lexternal
                hasexternal = 1
                PileSections.Add(New ElasticSection With {.GENERAL_TYPE = 3})
                EA = (section.A + section.ExternalPipe.A) * ConvA * MOD_3D_Project.Steel(0).g / (MOD_3D_Project.DesignSections(0).Water.g * MOD_3D_Project.DesignSections(0).ProjectInfo.ConvG)
                PileSections.Item(PileSections.Count - 1).inputElastic(PileSections.Count,
                    (section.A + section.ExternalPipe.A) * ConvA, section.E * FSUB, (section.I + section.ExternalPipe.I) * ConvI, (section.I + section.ExternalPipe.I) * ConvI, EA,
                      section.ExternalPipe.Dp * ConvDIM, (section.ExternalPipe.Dp) * ConvDIM)
            ElseIf section.HasExternalRC Then
                externalS = 0
                externalF = pile.Lexternal
                With section.RC
                    ' The concrete of the casing is converted to an equivalent steel area through
                    ' its own material's modulus divided by the steel modulus.
                    Dim Areac As Double = (MOD_3D_Project.Concrete(.ConcMatIndex).E / section.E) * .A 'homogeniety basis
                    Dim Ixxc As Double = (MOD_3D_Project.Concrete(.ConcMatIndex).E / section.E) * .Return_Ixx(False, MOD_3D_Project.DesignSections(0).ProjectInfo)
                    PileSections.Add(New ElasticSection With {.GENERAL_TYPE = 5})
                    EA = ((section.A + .A) * ConvA * MOD_3D_Project.Steel(0).g + Areac * ConvA * MOD_3D_Project.Concrete(.ConcMatIndex).g) / (MOD_3D_Project.DesignSections(0).Water.g * MOD_3D_Project.DesignSections(0).ProjectInfo.ConvG)
                    PileSections.Item(PileSections.Count - 1).inputElastic(PileSections.Count,
                        (Areac + section.A + .A) * ConvA, section.E * FSUB, (Ixxc + section.I + .Return_Ixx(False, MOD_3D_Project.DesignSections(0).ProjectInfo)) * ConvI, (Ixxc + section.I + .Return_Ixx(False, MOD_3D_Project.DesignSections(0).ProjectInfo)) * ConvI, EA,
                     .H * ConvDIM, (.H) * ConvDIM)
                    ' An optional section for the RC casing alone, using the concrete's own
                    ' modulus and its untransformed inertia.
                    If pile.LrcONLY > 0 Then
                        LrcONLY = pile.LrcONLY
                        PileSections.Add(New ElasticSection With {.GENERAL_TYPE = 6})
                        EA = .A * ConvA * MOD_3D_Project.Concrete(.ConcMatIndex).g / (MOD_3D_Project.DesignSections(0).Water.g * MOD_3D_Project.DesignSections(0).ProjectInfo.ConvG)
                        Dim IxxcONLY As Double = .Return_Ixx(False, MOD_3D_Project.DesignSections(0).ProjectInfo) * ConvI
                        PileSections.Item(PileSections.Count - 1).inputElastic(PileSections.Count,
                        .A * ConvA, (MOD_3D_Project.Concrete(.ConcMatIndex).E * FSUB), IxxcONLY, IxxcONLY, EA,
                     .H * ConvDIM, (.H) * ConvDIM)
                    End If
                End With
            End If

            ' This block runs independently of the one above and adds a section combining the
            ' casing with the grout when both are present.
            If section.HasExternalPipe And pile.ShaftIsGrouted Then
                Dim Ag As Double = section.Ec / section.E * PI * (pile.ShaftGroutDiameter) ^ 2 / 4
                Dim Ig As Double = section.Ec / section.E * PI * (pile.ShaftGroutDiameter) ^ 4 / 64
                PileSections.Add(New ElasticSection With {.GENERAL_TYPE = 4})
                EA = ((section.A + section.ExternalPipe.A) * ConvA * MOD_3D_Project.Steel(0).g + Ag * ConvA * MOD_3D_Project.Concrete(0).g) / (MOD_3D_Project.DesignSections(0).Water.g * MOD_3D_Project.DesignSections(0).ProjectInfo.ConvG)
                PileSections.Item(PileSections.Count - 1).inputElastic(PileSections.Count,
                   (Ag + section.A + section.ExternalPipe.A) * ConvA, section.E * FSUB, (Ig + section.I + section.ExternalPipe.I) * ConvI, (Ig + section.I + section.ExternalPipe.I) * ConvI, EA,
                  Math.Max(pile.ShaftGroutDiameter, section.ExternalPipe.Dp) * ConvDIM, Math.Max(pile.ShaftGroutDiameter, section.ExternalPipe.Dp) * ConvDIM)
            ElseIf section.HasExternalRC And pile.ShaftIsGrouted Then
                With section.RC
                    Dim Areac As Double = (MOD_3D_Project.Concrete(.ConcMatIndex).E / section.E) * .A 'homogeniety basis
                    Dim Ixxc As Double = (MOD_3D_Project.Concrete(.ConcMatIndex).E / section.E) * .Return_Ixx(False, MOD_3D_Project.DesignSections(0).ProjectInfo)

                    ' The values are computed exactly as for the type 5 section above.
                    PileSections.Add(New ElasticSection)
                    EA = ((section.A + .A) * ConvA * MOD_3D_Project.Steel(0).g + Areac * ConvA * MOD_3D_Project.Concrete(.ConcMatIndex).g) / (MOD_3D_Project.DesignSections(0).Water.g * MOD_3D_Project.DesignSections(0).ProjectInfo.ConvG)
                    PileSections.Item(PileSections.Count - 1).inputElastic(PileSections.Count,
                       (Areac + section.A + .A) * ConvA, section.E * FSUB, (Ixxc + section.I + .Return_Ixx(False, MOD_3D_Project.DesignSections(0).ProjectInfo)) * ConvI, (Ixxc + section.I + .Return_Ixx(False, MOD_3D_Project.DesignSections(0).ProjectInfo)) * ConvI, EA,
                  .H * ConvDIM, (.H) * ConvDIM)
                End With
            End If

        End Sub
        ''' <summary>
        ''' SectionType 0 is a steel pipe, 1 a solid square and 2 a square hollow section; any other
        ''' value adds no section.
        ''' </summary>
        Public Sub nonlinearpiles(ByRef section As MOD_Helical.Helical_Anchor, ByRef pile As MOD_Helical.Helical_Pile)
            Select Case section.SectionType
                Case 0 'Steel Pipe
                    steelPipeInput(section, pile)
                Case 2 'Square Hollow Sections
                    squareHollowInput(section, pile)
                Case 1
                    squareSolidInput(section, pile)
            End Select
        End Sub

    End Class
End Module
