' Works out and persists the section properties of a helical anchor shaft, where SectionType 0 is
' a round pipe, 1 a solid square and 2 a hollow square of side or diameter Dp and wall Tp.
' RecalculateBasicProperties fills area, inertia, radius of gyration, moduli, perimeter and axial
' capacity, then calls RecalcTorsionParameters and finally pushes a reduced area to every helix
' plate, so plates are updated only after the shaft is. OpenFromXML reloads the shaft and converts
' it to the project unit system. The remaining members build a shaft outline path and the bending
' envelopes of an optional concrete encasement in two perpendicular directions.
Option Explicit On
Imports System.Math
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Basic
Imports HelixPile.MOD_Dynamics
Imports HelixPile.MOD_Global

Partial Module MOD_Helical
    Partial Public Class Helical_Anchor

        '============ RC SECTION ===========

        Public Function Return_HelixStringSummary(ByVal OptFull As Boolean) As String
            ' Gets a prefix and rounded size per section type, e.g. pipe Dp=10, Tp=1 gives
            ' "PP10x1", then appends the parameterless summary overload after a space.
            Dim HelixString As String
            ' Any runtime error skips to the label, so an unset or empty string becomes "N/A"
            ' instead of raising.
            On Error GoTo ErrorIgnore
            Select Case SectionType
                Case 0 : HelixString = "PP" & Math.Round(Dp, Project3D.GeneralInfo.RoundDX) & "x" & Math.Round(Tp, Project3D.GeneralInfo.RoundDX)
                Case 1 : HelixString = "SS" & Math.Round(Dp, Project3D.GeneralInfo.RoundDX)
                Case 2 : HelixString = "HS" & Math.Round(Dp, Project3D.GeneralInfo.RoundDX) & "x" & Math.Round(Tp, Project3D.GeneralInfo.RoundDX)
            End Select
            HelixString = HelixString & " " & Return_HelixStringSummary()
ErrorIgnore:
            If HelixString = "" Then HelixString = "N/A"
            Return HelixString
        End Function
        Public Sub SaveXMLFile(ByVal myFile1 As String)
            Dim wrXML As System.Xml.XmlTextWriter
            Try
                ' Removes any previous file first; failures such as a missing file are swallowed
                ' so saving still proceeds.
                My.Computer.FileSystem.DeleteFile(myFile1)
            Catch ex As Exception
            End Try

            wrXML = New System.Xml.XmlTextWriter(myFile1, Text.Encoding.UTF8)
            ' Passing True writes standalone="yes" in the XML declaration.
            wrXML.WriteStartDocument(True)
            WriteToXML(wrXML, Name)
            wrXML.WriteEndDocument()
            wrXML.Close()
        End Sub

        Public Function OpenFromXML(ByRef WorkingDir As String) As Boolean
            Dim retValue As Boolean = False
            On Error GoTo ExitProcedure

            ' Loading invalidates earlier results, so the anchor must be recalculated before its
            ' outputs are used.
            IsCalculated = False
            Dim readns As System.Xml.XmlNode
            Dim MyUnitSystem As Integer
            ' ReadFromXML fills MyUnitSystem from the file; with several HelicalSection nodes the
            ' last one read wins.
            For Each readns In ReturnXmlNodeList(WorkingDir, "/HelicalSection")
                If readns.LocalName = "HelicalSection" Then ReadFromXML(readns, MyUnitSystem)
            Next

            ' Unit systems are 1-based, hence the -1 when indexing UnitConvert; ModifyUnits
            ' rescales every stored value from the file units to the current ones.
            If MyUnitSystem <> (GeneralInfo.UnitSystem) Then
                Dim MyConv As UnitConversion = DetermineUnitConvertor(UnitConvert(MyUnitSystem - 1), UnitConvert(GeneralInfo.UnitSystem - 1))
                ModifyUnits(MyConv, True)
            End If

            ' Only reached when no error occurred, so False means the load failed partway.
            retValue = True
ExitProcedure:
            Return retValue
        End Function

        Public Sub RecalculateBasicProperties()
            Dim A1 As Double
            ' -1 is left for the pipe; a solid square passes its own area and a hollow square its
            ' gross Dp^2 to the plates' area recalculation.
            Dim AhelixReduced As Double = -1.0
            Select Case SectionType
                Case 0
                    ' Pipe example Dp=10, Tp=1: A=π/4·(100−64)=28.27, I=π·5904/64=289.8,
                    ' r=√(I/A)=3.20, Sxx=I/(Dp/2)=57.96, Zxx=(1000−512)/6=81.33.
                    A1 = PI / 4 * (Dp ^ 2 - (Dp - 2 * Tp) ^ 2)
                    A = Math.Round(A1, Project3D.GeneralInfo.RoundA)
                    A1 = PI * (Dp ^ 4 - (Dp - 2 * Tp) ^ 4) / 64
                    I = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    ' The radius of gyration uses the already rounded A and I.
                    A1 = Math.Round(Sqrt(I / A), Project3D.GeneralInfo.RoundDX)
                    r = A1
                    A1 = PI * (Dp ^ 4 - (Dp - 2 * Tp) ^ 4) / (32 * Dp)
                    Sxx = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    A1 = (Dp ^ 3 - (Dp - 2 * Tp) ^ 3) / 6
                    Zxx = Math.Round(A1, Project3D.GeneralInfo.RoundDX)
                    PerimeterUser = Dp * PI
                Case 1
                    A1 = Dp ^ 2
                    A = Math.Round(A1, Project3D.GeneralInfo.RoundA)
                    AhelixReduced = A
                    A1 = Dp ^ 4 / 12
                    I = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    A1 = Math.Round(Sqrt(I / A), Project3D.GeneralInfo.RoundDX)
                    r = A1
                    A1 = Dp ^ 3 / 6
                    Sxx = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    A1 = Dp ^ 3 / 4
                    Zxx = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    PerimeterUser = Dp * 4
                Case 2
                    A1 = (Dp ^ 2 - (Dp - 2 * Tp) ^ 2)
                    ' The Max(…,0) guards keep a wall thicker than half the side from yielding
                    ' negative hollow properties.
                    A1 = Max(A1, 0)
                    A = Math.Round(A1, Project3D.GeneralInfo.RoundA)
                    AhelixReduced = (Dp ^ 2)
                    ' Hollow square example Dp=10, Tp=1: A=36, I=(10000−4096)/12=492,
                    ' Sxx=5904/60=98.4, Zxx=250−8·4²=122.
                    A1 = (Dp ^ 4 / 12 - (Dp - 2 * Tp) ^ 4 / 12)
                    A1 = Max(A1, 0)
                    I = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    A1 = Math.Round(Sqrt(I / A), Project3D.GeneralInfo.RoundDX)
                    r = A1
                    A1 = (Dp ^ 4 - (Dp - 2 * Tp) ^ 4) / (6 * Dp)
                    A1 = Max(A1, 0)
                    Sxx = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    A1 = (Dp ^ 3 / 4 - (Dp - 2 * Tp) * (0.5 * Dp - Tp) ^ 2)
                    A1 = Max(A1, 0)
                    Zxx = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
                    PerimeterUser = Dp * 4
            End Select
            ' Axial shaft capacity is yield stress times net area times the stress conversion
            ' factor; QuT starts equal to it.
            Qshaft = Math.Round(Fy * A * GeneralInfo.ConvFY, Project3D.GeneralInfo.RoundF)
            QuT = Qshaft

            ' All three flags are set, so J, Sxy and both torques are rebuilt from the new
            ' dimensions.
            RecalcTorsionParameters(True, True, True)

            'RECALCULATE EFFECTIVE AREA
            For k As Integer = 0 To MyPlates.GetUpperBound(0)
                ' Done last so every plate sees the final Dp and reduced area.
                MyPlates(k).AhelixEffective = MyPlates(k).RecalculateArea(Dp, Project3D.GeneralInfo, AhelixReduced)
            Next
        End Sub
        Public Function ReturnFullShaftArea() As Double
            'RETURN FULL AREA OF THE SHAFT
            Dim retValue As Double = -1
            Select Case SectionType
                ' Gross area ignoring the wall, e.g. pipe Dp=10 gives 78.54; an unknown section
                ' type returns -1.
                Case 0 : retValue = Math.Round(PI / 4 * Dp ^ 2, Project3D.GeneralInfo.RoundA)
                Case 1 : retValue = Math.Round(Dp ^ 2, Project3D.GeneralInfo.RoundA)
                Case 2 : retValue = Math.Round(Max(Dp ^ 2, 0), Project3D.GeneralInfo.RoundA)
            End Select
            Return retValue
        End Function

        ''' <summary>
        ''' Each flag limits which of J, Ty and Tplastic are recomputed; stored values are kept for
        ''' the parts not requested.
        ''' </summary>
        Public Sub RecalcTorsionParameters(ByRef OptPlastic As Boolean, ByRef OptYield As Boolean, ByRef OptCalcJ As Boolean)
            Select Case SectionType
                Case 0
                    If OptCalcJ = True Then J = PI * (Dp ^ 4 - (Dp - 2 * Tp) ^ 4) / 32
                    ' For the pipe the extreme fibre is at Dp/2; for squares the distance
                    ' 0.5·Dp/0.707 is the half-diagonal to the corner.
                    If OptYield = True Then Ty = (Fy * GeneralInfo().ConvFY) * J / (0.5 * Dp) * GeneralInfo().ConvDX
                    If OptPlastic = True Then Tplastic = (Fu * GeneralInfo().ConvFY) * J / (0.5 * Dp) * GeneralInfo().ConvDX
                    If OptCalcJ Then Sxy = J / (0.5 * Dp)
                Case 1
                    ' 2.25·(Dp/2)^4 equals about 0.141·Dp^4 for a solid square; the hollow case
                    ' subtracts the inner square's term.
                    If OptCalcJ = True Then J = 2.25 * ((0.5 * Dp) ^ 4)
                    If OptYield = True Then Ty = (Fy * GeneralInfo().ConvFY) * J / (0.5 * Dp / 0.707) * GeneralInfo().ConvDX
                    If OptPlastic = True Then Tplastic = (Fu * GeneralInfo().ConvFY) * J / (0.5 * Dp / 0.707) * GeneralInfo().ConvDX
                    If OptCalcJ Then Sxy = 0.208 * Dp ^ 3
                Case 2
                    If OptCalcJ = True Then J = 2.25 * ((0.5 * Dp) ^ 4 - (0.5 * (Dp - 2 * Tp)) ^ 4)
                    If OptYield = True Then Ty = (Fy * GeneralInfo().ConvFY) * J / (0.5 * Dp / 0.707) * GeneralInfo().ConvDX
                    If OptPlastic = True Then Tplastic = (Fu * GeneralInfo().ConvFY) * J / (0.5 * Dp / 0.707) * GeneralInfo().ConvDX
                    If OptCalcJ Then Sxy = 0.208 * Dp ^ 3 - 0.208 * (Dp - 2 * Tp) ^ 3
            End Select
            ' When J is recomputed, both torques are replaced by the rounded torsional modulus
            ' times yield stress, so the Fu-based plastic value above does not survive.
            If OptCalcJ = True Then
                Sxy = Math.Round(Sxy, Project3D.GeneralInfo.RoundSX)
                Ty = (Sxy * Fy * GeneralInfo().ConvFY) * GeneralInfo().ConvDX
                Tplastic = Ty
            End If

            Ty = Math.Round(Ty, Project3D.GeneralInfo.RoundM)
            ' Tplastic is never left below the yield torque.
            Tplastic = Math.Max(Ty, Math.Round(Tplastic, Project3D.GeneralInfo.RoundM))
        End Sub

        Public Sub RecalculateExternalPipeBasicProperties()


            ' Same round-pipe formulas as SectionType 0, applied to the outer casing; Sxx and J
            ' come from the shared PipeSxx and PipeJ helpers, J at 6 decimals.
            Dim A1 As Double = PI / 4 * (ExternalPipe.Dp ^ 2 - (ExternalPipe.Dp - 2 * ExternalPipe.Tp) ^ 2)
            ExternalPipe.A = Math.Round(A1, Project3D.GeneralInfo.RoundA)
            A1 = PI * (ExternalPipe.Dp ^ 4 - (ExternalPipe.Dp - 2 * ExternalPipe.Tp) ^ 4) / 64
            ExternalPipe.I = Math.Round(A1, Project3D.GeneralInfo.RoundIX)
            A1 = Math.Round(Sqrt(ExternalPipe.I / ExternalPipe.A), Project3D.GeneralInfo.RoundDX)
            ExternalPipe.r = A1

            A1 = PipeSxx(ExternalPipe.Dp, ExternalPipe.Tp, Project3D.GeneralInfo.RoundIX)
            ExternalPipe.Sxx = Math.Round(A1, Project3D.GeneralInfo.RoundIX)

            A1 = (ExternalPipe.Dp ^ 3 - (ExternalPipe.Dp - 2 * ExternalPipe.Tp) ^ 3) / 6
            ExternalPipe.Zxx = Math.Round(A1, Project3D.GeneralInfo.RoundDX)
            ExternalPipe.J = PipeJ(ExternalPipe.Dp, ExternalPipe.Tp, 6)
        End Sub

        Public Function ReturnCoordinatePath(ByRef offSetX As Double, ByRef offsetY As Double, ByRef convDX As Double, ByRef THETArad As Double) As List(Of MOD_RC_Slab.Node3D)
            'Say if the orientation is THETA2=0 we have the perpendicular to the steel profile in the X-X
            Dim retValue As New List(Of MOD_RC_Slab.Node3D)
            Dim DimR As Double
            ' The outermost boundary wins: external pipe first, then concrete encasement depth
            ' RC.H, then the bare shaft.
            If HasExternalPipe = True Then
                DimR = ExternalPipe.Dp * 0.5 * convDX
                retValue = Mod_Math.SetCircularNodePath(DimR, offSetX, offsetY, True)
            ElseIf HasExternalRC = True Then
                DimR = RC.H * 0.5 * convDX
                retValue = Mod_Math.SetCircularNodePath(DimR, offSetX, offsetY, True)
            Else
                Select Case SectionType
                    Case 0
                        DimR = Dp * 0.5 * convDX
                        retValue = Mod_Math.SetCircularNodePath(DimR, offSetX, offsetY, True)
                    ' Square shafts use a rectangle of full side Dp rotated by THETArad; the
                    ' circular paths ignore the angle.
                    Case Else
                        DimR = Dp * convDX
                        retValue = Mod_Math.SetPathRect(DimR, DimR, offSetX, offsetY, THETArad, True)
                End Select
            End If
            Return retValue
        End Function

        Public Sub ParametrizationConcreteDetailedSection(ByVal ConcCodeIndex As Integer, ByRef P3 As Project3D_Deep)
            DetailedSection = New MOD_ConcreteDetailSection.ConcreteDetailedSection
            ' Material reduction factor taken from GFRP_DesignCode and used for both envelopes.
            Dim PHImat As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)
            '''''''''''''''
            'Call to the parametrization of the XY detailed section
            '''''''''''''''
            Call RC.SetFcFy(P3.Concrete, P3.RebarSteel)
            Call RC.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))

            ' XX direction at angle 0; its envelope is generated here and later copied back to RC.
            Call DetailedSection.SetFromConcreteSection(RC, 0, True, True, True, 0, True, 2, P3.Concrete, P3.RebarSteel, P3.GeneralInfo, P3)
            Call DetailedSection.GenerateEnvelope(P3.RebarSteel, P3.Concrete, RC, ConcreteCodes(ConcCodeIndex), PHImat, P3.GeneralInfo, False, False, 0)

            '''''''''''''''
            'Call to the parametrization of the XZ detailed section
            '''''''''''''''
            Dim YZsection As New MOD_ConcreteSections.ConcreteSection(1)
            ' The second direction works on a copy, so RC itself keeps the XX orientation; the
            ' copy needs its own strengths and design values.
            RC.Copy(YZsection)
            Call YZsection.SetFcFy(P3.Concrete, P3.RebarSteel)
            Call YZsection.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))

            DetailedSectionYY = New MOD_ConcreteDetailSection.ConcreteDetailedSection
            Call DetailedSectionYY.SetFromConcreteSection(YZsection, PI / 2, True, True, True, 0, True, 2, P3.Concrete, P3.RebarSteel, P3.GeneralInfo, P3)

            ' Stays True when there are no steel beams or every beam is of type 1 or 5.
            Dim AreSteelBeamsOnlyInYTypeYY As Boolean = True
            If RC.SteelBMS.Count > 0 AndAlso RC.HasSteelBeams Then
                For Each BM As MOD_ConcreteSections.PositionedSteelBeam In RC.SteelBMS
                    If BM.BM.Type <> 1 And BM.BM.Type <> 5 Then
                        AreSteelBeamsOnlyInYTypeYY = False : Exit For
                    End If
                Next
            End If

            ' In that case the YY envelope is copied from XX rather than regenerated at π/2.
            If AreSteelBeamsOnlyInYTypeYY = True Then
                Array_Copy(DetailedSection.Menv, DetailedSectionYY.Menv)
                Array_Copy(DetailedSection.Nenv, DetailedSectionYY.Nenv)
            Else
                Call DetailedSectionYY.GenerateEnvelope(P3.RebarSteel, P3.Concrete, YZsection, ConcreteCodes(ConcCodeIndex), PHImat, P3.GeneralInfo, False, True, PI / 2)
            End If

            '''''''''''''''
            'Copy of the envelopes
            '''''''''''''''
            Array_Copy(DetailedSection.Menv, RC.Menv)
            Array_Copy(DetailedSection.Nenv, RC.Nenv)
        End Sub
    End Class
End Module
