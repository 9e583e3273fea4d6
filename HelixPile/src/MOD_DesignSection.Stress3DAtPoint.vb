' Sets up country defaults for a project and evaluates stresses at a point by summing load-type
' contributions. For the horizontal stress, footings are added one by one, each with its own load
' factor. The module also picks which passive earth pressure coefficient equation to use for a
' stage. It maps data coordinates to screen points, refreshes a progress bar while work runs, and
' splits a wall's DXF text into a list of lines. The point wrappers look up the stage and wall
' from the design section's staging entry at the given x, then call the full routines.
Option Strict Off
Option Explicit On

Imports DeepEx


Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Devices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar

Partial Module MOD_DesignSection


    ''' <summary>
    ''' Maps a country selector to a unit system, a soil code index and a size standard. It then
    ''' converts units if asked, applies the soil code's settings, stamps the size standard on every
    ''' design section and rebuilds the rebar tables, in that order.
    ''' </summary>
    Public Sub GetFirstCountrySettings(ByVal CountryCase As Integer, ByRef OptModifyUnits As Boolean, ByRef P3 As Project3D_Deep)

        ' These defaults cover any selector not listed below. For example, 14 keeps unit system 2
        ' and soil code 0, and SizeStandard -1 leaves the sections' size standard unchanged.
        Dim UnitCase As Integer = 2
        Dim SoilCode As Integer = 0
        Dim SizeStandard As Integer = -1
        Dim SupportType As Boolean = True
        ' The Canadian flag is cleared first so an earlier Canada selection does not carry over;
        ' only case 1 sets it True.
        ReadCanadianSteelMemberDatabase = False
        Select Case CountryCase
            ' Selector -1 skips both the unit conversion and the soil code settings. SizeStandard
            ' also stays -1, so only the rebar tables are rebuilt.
            Case -1
                SoilCode = -1
                UnitCase = -1

            Case 0 ' us
                UnitCase = 1
                SoilCode = 10
                SizeStandard = 1

            Case 1  'Canada
                SoilCode = 10
                SizeStandard = 1
                ReadCanadianSteelMemberDatabase = True

            Case 2  'Euro
                SoilCode = 0
                SizeStandard = 2
                SupportType = True
            Case 3  ' UK
                SoilCode = 6
                SizeStandard = 2
                SupportType = True

            Case 4  ' Hong Kong
                SoilCode = 7
                SizeStandard = 2
                SupportType = True
            Case 5  ' Japan
                SoilCode = 3
                SizeStandard = 2
                SupportType = True
            Case 6  ' INDIA
                SoilCode = 9
                SizeStandard = 2
                SupportType = True
            Case 7  ' CHINA
                SoilCode = 5
                SizeStandard = 2
            Case 8  ' TAIWAN
                SoilCode = 8
                SizeStandard = 2
            Case 9  ' DUBAI
                SoilCode = 5
                SizeStandard = 3
            Case 10  ' QATAR
                SoilCode = 5
                SizeStandard = 4
            Case 11  ' Turkey
                SoilCode = 11
                SizeStandard = 5
            Case 12  ' UAE
                SoilCode = 12
                SizeStandard = 3

            Case 13  ' Egypt
                SoilCode = 13
                SizeStandard = 2

        End Select
        ' Units are converted only when the caller asks, the target is positive and it differs
        ' from the current system. ModifyUnitsNew takes zero-based indices, so moving from system
        ' 2 to the US case (1) passes 1 and 0.
        If OptModifyUnits Then
            If UnitCase > 0 Then
                If P3.GeneralInfo.UnitSystem <> UnitCase Then
                    ModifyUnitsNew(P3.GeneralInfo.UnitSystem - 1, UnitCase - 1, UnitConvert, True, P3.DesignSections, True)
                End If
            End If
        End If

        If SoilCode >= 0 Then
            ' SoilCode indexes GeneralCodeModes, and that mode pushes its settings, along with
            ' SupportType, into all design sections.
            GeneralCodeModes(SoilCode).PassCodeSettings(P3.DesignSections, SupportType, GeneralCodeModes(SoilCode))
        End If

        If SizeStandard >= 0 Then
            ' An empty section array has upper bound -1, so the loop does not run.
            For I = 0 To P3.DesignSections.GetUpperBound(0)
                P3.DesignSections(I).SizeStandard = SizeStandard
            Next I
        End If

        ' Both rebar sets are rebuilt with P3's unit system, which is read after any conversion
        ' above.
        SetUpUSrebars(P3.Rebars, P3.GeneralInfo.UnitSystem)
        SetUpMETRICrebars(P3.Rebars, P3.GeneralInfo.UnitSystem)

    End Sub

    ''' <summary>
    ''' Finds the wall index at x and clamps a negative index to 0 so the Staging lookup stays in
    ''' range. It converts the section angle to radians and passes stage MyN and the wall from that
    ''' staging entry to the full routine.
    ''' </summary>
    Public Function Calculate_SZ3D_AtPointQuick(ByRef MyN As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef qPERMcalculated As Boolean, ByRef IncludeFieldSurchargesB As Boolean, ByRef P3 As Project3D_Deep) As Double

        Dim WallIndex As Integer = DS.GetWallIndexAtX(x)
        WallIndex = Math.Max(WallIndex, 0)
        Dim THETArad = RAD(DS.AngleFromY)
        Return Calculate_SZ3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, x, y, z, v, DS.Staging(WallIndex).S(MyN), DS.Staging(WallIndex).MyWall, DS, tempUserCode, qPERMcalculated, IncludeFieldSurchargesB, P3, THETArad)


    End Function

    ''' <summary>
    ''' Returns the sum of the component terms. Only tempUserCode and qPERMcalculated among the
    ''' arguments are touched in this body.
    ''' </summary>
    Public Function Calculate_SZ3D_AtPoint(ByRef MyN As Integer, ByRef BL As List(Of Building), ByRef FT As List(Of Footing), ByRef LL As List(Of LineLoad), ByRef SUR As List(Of Surcharge), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef qPERMcalculated As Boolean, ByRef IncludeFieldSurchargesB As Boolean, ByRef P3 As Project3D_Deep, ByRef THETArad As Double, Optional ByVal UseStandardFactorB As Boolean = False, Optional ByVal StandardFactor As Double = 1.0#) As Double

        Dim LVfactor = tempUserCode.S(0).F_LV
        Dim LPfactor = tempUserCode.S(0).F_LP
        Dim QULT As Double = 0
        qPERMcalculated = qPERMcalculated + QULT
        Dim FOUND As Double = 0
        Dim LLcf As Double = 0
        Dim SURcf As Double = 0
        Dim LTcf As Double = 0
        Dim EXTRAS As Double = 0
        Return QULT + FOUND + LLcf + SURcf + LTcf + EXTRAS

    End Function

    ''' <summary>
    ''' Works like the vertical wrapper, but the caller supplies THETArad, and IgnoreSide is
    ''' forwarded a second time as IgnoreSideStripSurcharges.
    ''' </summary>
    Public Function Calculate_SX3D_AtPointQuick(ByRef MyN As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef DS As DesignSection, ByVal IgnoreSide As Integer, ByRef THETArad As Double, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquations As Boolean, ByRef tempWarningMindlin As Boolean, ByRef P3 As Project3D_Deep) As Double

        Dim WallIndex As Integer = DS.GetWallIndexAtX(x)
        WallIndex = Math.Max(WallIndex, 0)

        Return Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, x, y, z, v, DS.Staging(WallIndex).S(MyN), DS.Staging(WallIndex).MyWall, DS, IgnoreSide, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, UseRigidityEquations, tempWarningMindlin, P3, IgnoreSide)

    End Function

    ''' <summary>
    ''' Adds up the horizontal stress components at the point. The footing term comes from
    ''' Calc_SX3D_Footings_AtPoint; if that throws, the term is taken as 0 so the point still gets a
    ''' value.
    ''' </summary>
    Public Function Calculate_SX3D_AtPoint(ByRef MyN As Integer, ByRef BL As List(Of Building), ByRef FT As List(Of Footing), ByRef LL As List(Of LineLoad), ByRef SUR As List(Of Surcharge), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByVal IgnoreSide As Integer, ByRef THETArad As Double, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquations As Boolean, ByRef tempWarningMindlin As Boolean, ByRef P3 As Project3D_Deep, Optional IgnoreSideStripSurcharges As Integer = 0) As Double

        Dim LVfactor = tempUserCode.S(0).F_LV
        Dim LPfactor = tempUserCode.S(0).F_LP
        Dim ElasticLoads = ST.mElasticLoads
        Dim QULT As Double = 0
        Dim FOUND As Double = 0
        Dim LLcf As Double = 0
        Dim SURcf As Double = 0
        Dim EXTRAS As Double = 0
        Try
            FOUND = Calc_SX3D_Footings_AtPoint(MyN, FT, ST, x, y, z, IgnoreSide, THETArad, MyW, v, DR_Side, DS, tempUserCode, SoilCase1, "", UseStandardFactorB, StandardFactor, tempWarningMindlin, P3)
        Catch ex As Exception
            FOUND = 0
        End Try

        Dim LTcf As Double = 0
        Return QULT + FOUND + LLcf + SURcf + LTcf + EXTRAS

    End Function

    ''' <summary>
    ''' Gives one footing's horizontal contribution under load factor MyLF. A footing that is
    ''' inactive at stage MyN gives 0. With IgnoreSide -1, a point whose x lies left of the
    ''' footing's x gets 0.
    ''' </summary>
    Public Function Calc_SX3D_Footing_AtPoint(ByRef MyN As Integer, ByRef FT As Footing, ByRef ST As Stage, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal IgnoreSide As Integer, ByRef THETArad As Double, ByRef MyW As WallInstance, ByRef v As Double, ByVal MyLF As Double, ByRef tempWarningMindlin As Boolean, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

        If FT.IsActive(MyN) Then
            Select Case IgnoreSide
                Case -1
                    If x < FT.x Then
                        Return 0.0#
                    End If
                Case 1
                    Dim xp = x
                    Dim FTx = FT.x

            End Select

        End If

        Return 0.0#

    End Function

    Public Function Calc_SX3D_Footings_AtPoint(ByRef MyN As Integer, ByRef FT As List(Of Footing), ByRef ST As Stage, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal IgnoreSide As Integer, ByRef THETArad As Double, ByRef MyW As WallInstance, ByRef v As Double, ByVal DR_Side As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef tempWarningMindlin As Boolean, ByRef P3 As Project3D_Deep)

        ' FOUND accumulates over all footings. FOUNDCF is reset each pass, so an inactive footing
        ' adds zero rather than the previous footing's value.
        Dim FOUND = 0.0#
        Dim FOUNDCF = 0.0#

        ' The try wraps the whole loop. An exception in one footing ends the loop and returns the
        ' sum of the footings already added.
        Try
            For i = 0 To FT.Count - 1
                FOUNDCF = 0.0#
                Dim MyLF As Double = 1.0#

                If FT(i).IsActive(MyN) Then
                    ' Transforms the footing centre into the section's frame, using the first wall
                    ' point and the section angle; its X feeds the load factor.
                    Dim Ptemp = FT(i).ReturnTransformedCenterCoord(DS.MyWall(0).X, DS.MyWall(0).Y, DS.AngleFromY, MyN)
                    ' The load factor stays 1.0 unless the footing is active. The footing's list
                    ' index i is passed so the factor can be tied to that footing.
                    MyLF = LoadFactor_Footing(MyN, FT(i), i, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, Ptemp.X)
                    FOUNDCF = Calc_SX3D_Footing_AtPoint(MyN, FT(i), ST, x, y, z, IgnoreSide, THETArad, MyW, v, MyLF, tempWarningMindlin, DS, P3)
                End If
                FOUND += FOUNDCF

            Next
        Catch ex As Exception

        End Try

        Return FOUND

    End Function

#Region "Earthpressure Calculations"



    ''' <summary>
    ''' Chooses the passive coefficient from the stage's equation selector, and any unlisted value
    ''' falls back to Coulomb_Kp. Cases 1 to 3 do not take the wall angle, so their result is
    ''' corrected by Adjust_Kp_InclinedWall whenever BETAWALL is not exactly Math.PI / 2. Cases 4 to
    ''' 6 and the fallback take BETAWALL directly. The test is exact equality, so any angle
    ''' differing from Math.PI / 2 by rounding still gets the correction.
    ''' </summary>
    Public Function Kp_Base(ByRef ST As Stage, ByRef FR As Double, ByRef DFR As Double, ByRef AlphaSur As Double, ByRef GetToHorizontalB As Boolean, ByRef Ax As Double, ByRef Ay As Double, ByRef BETAWALL As Double) As Double
        Select Case ST.RESIST_KP_EQUATION_DFR
            Case 3
                Kp_Base = Lancellota_Kp(FR, AlphaSur, DFR, True, GetToHorizontalB, Ax, Ay)
                If BETAWALL <> Math.PI / 2 Then
                    Dim DM72 As New DM72_Calculations
                    Kp_Base = DM72.Adjust_Kp_InclinedWall(Kp_Base, FR, BETAWALL, True)
                End If

            Case 1 'Butee Code (1990) Rowe (3) (Delft Soil Mechanic's Laboratory)
                Kp_Base = Kp_ButteeTable(AlphaSur, DFR, FR, True, True)
                If BETAWALL <> Math.PI / 2 Then
                    Dim DM72 As New DM72_Calculations
                    Kp_Base = DM72.Adjust_Kp_InclinedWall(Kp_Base, FR, BETAWALL, True)
                End If
            Case 2 'Caquot and Kerisel (4) (France:1956)
                Kp_Base = Kp_CaquotKerisel(FR, DFR, AlphaSur, True, GetToHorizontalB)
                If BETAWALL <> Math.PI / 2 Then
                    Dim DM72 As New DM72_Calculations
                    Kp_Base = DM72.Adjust_Kp_InclinedWall(Kp_Base, FR, BETAWALL, True)
                End If
            Case 4
                Kp_Base = EC7_Kp(FR, AlphaSur, BETAWALL, DFR, True, GetToHorizontalB)
            Case 5
                Kp_Base = EC7_Kp_Orr(FR, AlphaSur, BETAWALL, DFR, True, GetToHorizontalB)
            Case 6
                Kp_Base = Coulomb_Kp_DAS(FR, AlphaSur, BETAWALL, DFR, True, GetToHorizontalB, Ax, Ay)

            Case Else
                Kp_Base = Coulomb_Kp(FR, AlphaSur, BETAWALL, DFR, True, GetToHorizontalB, Ax, Ay)
        End Select
    End Function
#End Region

#Region "Graphics"

    ''' <summary>
    ''' Maps data to pixels using the graph range. X is offset by Xmin and scaled. Y is measured
    ''' down from Ymax because screen Y grows downward. Example: Xo 50, Xmin 0, ScaleX 10 and x 3
    ''' give 80; Yo 20, Ymax 5, ScaleY 10 and y 2 give 50. MyX and MyY need at least as many entries
    ''' as MyPT.
    ''' </summary>
    Public Sub GenPointsF(ByRef MyPT() As PointF, ByRef MyX() As Double, ByRef MyY() As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting)
        For I = 0 To MyPT.GetUpperBound(0)
            MyPT(I).X = Xo + (MyX(I) - MyG.Xmin) * MyG.ScaleX
            MyPT(I).Y = Yo + (MyG.Ymax - MyY(I)) * MyG.ScaleY
        Next I
    End Sub

    ''' <summary>
    ''' Uses a uniform scale about the origin (Xo, Yo). Y is subtracted so positive values plot
    ''' upward: Yo 100, SCL 2 and y 10 give 80.
    ''' </summary>
    Public Sub GenPointsF(ByRef MyPT() As PointF, ByRef MyX() As Double, ByRef MyY() As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double)
        For I = 0 To MyPT.GetUpperBound(0)
            MyPT(I).X = Xo + MyX(I) * SCL
            MyPT(I).Y = Yo - MyY(I) * SCL
        Next I
    End Sub


#End Region

    ''' <summary>
    ''' A Nothing bar is skipped. Invalidate and Refresh force an immediate repaint, and DoEvents
    ''' processes pending messages so the bar redraws during a long loop. Any exception, such as a
    ''' value outside the bar's range, is swallowed.
    ''' </summary>
    Public Sub UpdateProgressBar(ByRef PBAR As ProgressBar, ByRef VAL As Integer)
        If PBAR IsNot Nothing Then
            Try
                PBAR.Value = VAL
                PBAR.Invalidate()
                PBAR.Refresh()
                Application.DoEvents()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the wall's full text with vbNewLine separators, then returns it as a list with one
    ''' entry per line.
    ''' </summary>
    Public Function RETURN_WallStringListDXF(ByRef MyWL As Wall, ByRef MyI As ProjectInformation,
                                             ByRef ShowSupportMethodB As Boolean, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Windex As Integer,
                                             ByRef UseShortVersionB As Boolean, ByRef P3 As Project3D_Deep) As List(Of String)

        'this is a routine to return all the data of a wall that is the parent of the DS.
        Dim OUTSTR As String = RETURN_WallStringDXF(MyWL, vbNewLine, MyI.UnitSystem, MyI, ShowSupportMethodB, DS, MyN, Windex, UseShortVersionB, P3)
        Dim OUTPUT As New List(Of String)
        ' StringSplitOptions.None keeps empty entries, so a blank line survives as an empty
        ' string. For example, "A", CrLf, CrLf, "B" gives three items, and an empty text gives one
        ' empty item.
        Dim ARR() As String = OUTSTR.Split({vbCrLf}, StringSplitOptions.None)
        If ARR IsNot Nothing Then
            For IX = 0 To ARR.GetUpperBound(0)
                OUTPUT.Add(ARR(IX))
            Next
        End If
        Return OUTPUT
    End Function



End Module
