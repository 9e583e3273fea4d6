' Wraps a set of steel design-code checks behind one entry point that reports results into an XML
' row list. Analyze_SteelBeamComb logs the inputs, optionally converts the beam, load and check to
' English units for codes that need them, and adds self-weight moments. It then dispatches to a
' code-specific check by code index, computes shear capacities and the shear ratio, and converts
' results back. Mall_SteelBeam and Analyze_SteelBeamsMultiple feed single or array inputs through
' that routine. The Mx… and Mall_AASHTO_ALL functions run after a check, inverting the interaction
' ratio already stored in Beam_Check into the remaining moment capacity.
Option Explicit On
Option Infer Off
Imports System.Math
'Convenient functions to be used elsewhere in program (included are functions to be called by other modules set up for library use)
'using this modules should be simpler, and designed to be self contained as much as possible.

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        Public Const AASHTO_TYPE_REGULAR_STEEL As Integer = 0
        Public Const AASHTO_TYPE_DRIVEN_PILE_DIFFICULT As Integer = 1
        Public Const AASHTO_TYPE_DRIVEN_PILE_GOOD_DRIVING As Integer = 2
        Public Const AASHTO_TYPE_UNDAMAGED_PILES As Integer = 3

        ''' <summary>
        ''' Packs the scalar forces into a new BeamLoad and runs the full combined analysis, then
        ''' returns MaX from the updated check. Because Analyze_SteelBeamComb converts MaX back at
        ''' its end, the returned value is in the caller's unit system.
        ''' </summary>
        Public Function Mall_SteelBeam(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyB As Beam_Check, _
                                ByVal P As Double, ByVal MyU As Integer, ByVal Mxx As Double, ByVal Myy As Double, ByRef IsDoubleChannel As Boolean, _
                                ByRef SteelMatIndex As Integer, ByRef MyXML As MyXML_Result, ByRef Vxx As Double, ByRef MyI As ProjectInformation, _
                                ByRef Vyy As Double, Optional MySheet As SheetPile = Nothing) As Double
            Dim MyLoad As BeamLoad
            MyLoad = New BeamLoad
            MyLoad.Mx = Mxx
            MyLoad.P = P
            MyLoad.Vx = Vxx
            MyLoad.Vy = Vyy
            Dim tempS As String
            Analyze_SteelBeamComb(MyS, MyLoad, MyB, tempS, MyC, MyU, SteelMatIndex, IsDoubleChannel, MyXML, MyI, MySheet)
            Mall_SteelBeam = MyB.MaX
        End Function

        ''' <summary>
        ''' Reads StressCheck, Pa, Fbx, Kx, Lx and CmX from a Beam_Check that a prior check must
        ''' already have filled; with StressCheck at or above 1 it returns 0.
        ''' </summary>
        Public Function MxALL_ASD(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyB As Beam_Check, ByVal P As Double) As Double
            'caltype = 0 ASD 1989, caltype = 1 LRFD 1997, caltype = 2, LRFD latest(3rd edition)
            'this routine will return the maximum value of Mll or Mlt by inverting the linear iteraction stress check formula

            'relations:
            'StressCheck = P/Pa + M/Ma
            'Fbx * M = Mxx / Sxx
            'P/Pa = C * P/A   (C=.114 writen as it is for readability)
            'so if StressCheck < 1, then it equals 1 - P/Pa
            'C* P/A / ( 118.4352 * E / (23*(Kl/r)^2)  = P/Pa / (1-P/Pa/Fe)= P/Pa / StressCheck 
            'so M = (StressCheck (1 - P /Pa / (P/Pa/StressCheck))) / Fbx / Sxx 
            'ok, knowing it is 0 at StressCheck =1 we get:
            'M = (1- P / A /( .6 * Fy)) * Fbx * Sxx

            'or for P/Pa < .15, M = (1- Stresscheck) * Fbx * Sxx
            Dim DirectStress As Double = 0
            Dim Result1 As Double
            Dim Result2 As Double
            Dim shortMA As Double = 0
            Result1 = P / MyB.Pa
            Dim AxTemp As Double = Abs(P / MyS.A)
            If MyB.StressCheck < 1 Then
                ' With a small axial ratio the headroom is linear, e.g. StressCheck 0.6, Fbx 24,
                ' Sxx 10 gives (1-0.6)*24*10/12 = 8.
                If Result1 <= 0.15 Then
                    Result2 = (1 - MyB.StressCheck) * MyB.Fbx * MyS.Sxx / 12
                    DirectStress = Result2
                Else
                    ' The slenderness term multiplies Kx*Lx by 12 before dividing by rX, so Lx and
                    ' rX must be in the units this scaling assumes.
                    Dim FeX As Double = (118.4352528130723 * MyS.E) / (23 * Math.Pow((MyB.Kx * MyB.Lx * 12) / MyS.rX, 2))
                    ' The amplified result is compared with the short-column limit using 0.6*Fy,
                    ' and the smaller governs.
                    Result2 = (1 - MyB.StressCheck) * MyB.Fbx * MyS.Sxx / 12 * (1 - AxTemp / FeX) / MyB.CmX
                    shortMA = ((1 - AxTemp / (0.6 * MyS.Fy)) * MyB.Fbx * MyS.Sxx / 12)
                    DirectStress = Min(shortMA, Result2)
                End If
            Else
                DirectStress = 0
            End If
            ' Clamping at zero keeps a negative headroom, such as AxTemp exceeding FeX or 0.6*Fy,
            ' from being reported as capacity.
            DirectStress = Max(DirectStress, 0)
            Return DirectStress
        End Function

        ''' <summary>
        ''' Inverts the stored LRFD interaction ratio using MaX directly, without rebuilding
        ''' stresses from the section. Example: StressCheck 0.6, MaX 100 and P/Pa 0.3 gives
        ''' 0.4*9*100/8 = 45, while P/Pa 0.1 gives 40.
        ''' </summary>
        Public Function MxULT_LRFD_2(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByVal MyC As Steel_Code, ByRef TempS As String, ByVal P As Double) As Double

            'relations:
            'StressCheck = (P/(Pa(KL))/Pa(KL) + 8/9*M/Ma = P/Pa(KL) + 8/9*M/Ma
            'Fbx * M = Mxx / Sxx

            'so for P/Pa > .20, M = 9/8 * (1 - Stresscheck) * Ma
            'so for P/Pa < .20, M = (1 - Stresscheck) * Ma

            Dim DirectStress As Double = 0
            Dim Result1 As Double
            Dim Result2 As Double
            Dim shortMA As Double = 0

            Result1 = P / MyB.Pa
            Dim AxTemp As Double = Abs(P / MyS.A)
            If MyB.StressCheck <= 1 Then
                ' Negative P (tension) skips the 0.2 branch and always uses the unscaled form.
                If P >= 0 Then
                    If P / MyB.Pa >= 0.2 Then
                        Result2 = (1 - MyB.StressCheck) * 9 * MyB.MaX / 8
                    Else
                        Result2 = (1 - MyB.StressCheck) * MyB.MaX
                    End If
                    DirectStress = Result2
                Else
                    DirectStress = (1 - MyB.StressCheck) * MyB.MaX
                End If

            Else
                DirectStress = 0
            End If
            DirectStress = Max(DirectStress, 0)
            Return DirectStress
        End Function
        ''' <summary>
        ''' Same inversion as MxULT_LRFD_2, applied to the third-edition LRFD results held in MyB.
        ''' </summary>
        Public Function MxULT_LRFD_3(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByVal MyC As Steel_Code, ByRef TempS As String, ByVal P As Double) As Double

            'relations:
            'StressCheck = (P/(Pa(KL))/Pa(KL) + 8/9*M/Ma = P/Pa(KL) + 8/9*M/Ma
            'Fbx * M = Mxx / Sxx

            'so for P/Pa > .20, M = 9/8 * (1 - Stresscheck) * Ma
            'so for P/Pa < .20, M = (1 - Stresscheck) * Ma

            Dim DirectStress As Double = 0
            Dim Result1 As Double
            Dim Result2 As Double
            Dim shortMA As Double = 0

            Result1 = P / MyB.Pa
            Dim AxTemp As Double = Abs(P / MyS.A)
            If MyB.StressCheck <= 1 Then
                If P >= 0 Then
                    If P / MyB.Pa >= 0.2 Then
                        Result2 = (1 - MyB.StressCheck) * 9 * MyB.MaX / 8
                    Else
                        Result2 = (1 - MyB.StressCheck) * MyB.MaX
                    End If
                    DirectStress = Result2
                Else
                    DirectStress = (1 - MyB.StressCheck) * MyB.MaX
                End If

            Else
                DirectStress = 0
            End If
            DirectStress = Max(DirectStress, 0)
            Return DirectStress
        End Function
        ''' <summary>
        ''' Unlike the ASD version, there is no small-axial branch: the amplified result and the
        ''' short limit based on 0.472*Fy are always computed, and the smaller is taken.
        ''' </summary>
        Public Function Mall_AASHTO_ALL(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByVal MyC As Steel_Code, ByRef TempS As String, ByVal P As Double) As Double
            'relations:
            'StressCheck = P/(0.95*Pa) + M/(0.95*Ma)
            'Fbx * M = Mxx / Sxx
            'so if StressCheck < 1, then it equals 1 - P/(0.95*Pa)
            ' so M = (StressCheck (1 - P /(.95*Pa) / (P/.95/Pa/ StressCheck))) / Fbx / Sxx 
            'ok, knowing it is 0 at StressCheck =1 we get:
            'M = (1- P / A /( .472 * Fy)) * Fbx * Sxx

            Dim DirectStress As Double = 0
            Dim Result1 As Double
            Dim Result2 As Double
            Dim shortMA As Double = 0
            Result1 = P / MyB.Pa
            Dim AxTemp As Double = Abs(P / MyS.A)
            If MyB.StressCheck < 1 Then
                Dim FeX As Double = (118.4352528130723 * MyS.E) / (23 * Math.Pow((MyB.Kx * MyB.Lx * 12) / MyS.rX, 2))
                Result2 = (1 - MyB.StressCheck) * MyB.Fbx * MyS.Sxx / 12 * (1 - AxTemp / FeX) / MyB.CmX
                shortMA = ((1 - AxTemp / (0.472 * MyS.Fy)) * MyB.Fbx * MyS.Sxx / 12)
                DirectStress = Min(shortMA, Result2)
            Else
                DirectStress = 0
            End If
            DirectStress = Max(DirectStress, 0)
            Return DirectStress
        End Function

        ''' <summary>
        ''' Beam, load and check are passed ByRef and are changed in place, including unit
        ''' conversion, dead-load moments and capacities. Callers see the final converted-back
        ''' results in MyB and MyL.
        ''' </summary>
        Public Sub Analyze_SteelBeamComb(ByRef MyS As SteelBeam, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, _
                                     ByRef MyC As Steel_Code, ByRef MyU As Integer, ByRef SteelMatIndex As Integer, _
                                     ByRef IsDoubleChannelB As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, _
                                     Optional MySheet As SheetPile = Nothing)
            Dim tempS As String

            Dim tempBeam As New SteelBeam, tempLoad As New BeamLoad, TempCheck As New Beam_Check

            Dim VCal_X As Double, VCal_Y As Double
            Dim MyConvert As New UnitConversion
            Dim IaINsec As Boolean = False

            Dim CodeName As String
            ' The name is compared in upper case, so the Case labels must be written in upper
            ' case. Any name not listed leaves IaINsec False, so no unit conversion takes place.
            CodeName = MyC.Name.ToUpper
            ' The EC3 flag overrides whatever name the code carries, forcing the EC3 branch.
            If MyC.IsEC3code Then
                CodeName = "EC3 2005"
            End If
            Select Case CodeName
                Case "ASD 1989"
                    IaINsec = True
                Case "LRFD 2ND EDITION 1997"
                    IaINsec = True
                Case "LRFD 3RD EDITION 2003"
                    IaINsec = True
                Case "AASHTO 2000 SERVICE DESIGN"
                    IaINsec = True
                Case "AASHTO 2000 STRENGTH DESIGN"
                    IaINsec = True
                Case "LRFD 13TH EDITION 2005"
                    IaINsec = True
                Case "EC3 2005"
                    IaINsec = False
                Case "ANSI/AISC 360-10"
                    IaINsec = True
                Case "AISC 360-10 ALL."
                    IaINsec = True
                Case "ANSI/AISC 360-16"
                    IaINsec = True
                Case "AISC 360-16 ALL."
                    IaINsec = True
                Case "AS/NZS 4100"
                    IaINsec = False
                Case "AASHTO 9TH LRFD"
                    IaINsec = True
                Case "CSA S16-19"
                    IaINsec = False

                Case "IS800: 2007"
                    IaINsec = False

                Case "AREMA 2021 ALL"
                    IaINsec = True

                Case "AISC 360-22 ALL."
                    IaINsec = True

                Case "AISC 360-22"
                    IaINsec = True

            End Select

            MyXML.MyRow.Add("<row><c><x v='Analysis performed with steel code: " & MyC.Name & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='Beam is a section: " & MyS.DES & "'/></c></row>")

            ' Inputs are logged in the caller's units first, before any conversion below.
            InsertLoadsAndDimensions(MyB, MyL, MyXML, MyI, UseEUdesignations)

            InsertBeamDataToCalcs(MyXML, MyS, MyI, UseEUdesignations)

            Dim InputI As ProjectInformation = MyI
            ' Conversion applies only to unit systems numbered 2 and up and only for codes flagged
            ' above. UnitConvert is indexed by MyU-1 as source and 0 as target, and a reverse
            ' convertor undoes it at the end.
            If (MyU >= 2) And IaINsec Then
                tempS = "Units modified to English unit system for consistent analysis with code standards."
                MyXML.Add_SimpleText(tempS)
                tempS &= vbCrLf
                ' The beam and load held here are reassigned back to MyS and MyL after the
                ' analysis. The CopyBeamCheck call with False is paired with the call using True
                ' at the end.
                tempBeam = MyS
                tempLoad = MyL
                CopyBeamCheck(MyB, TempCheck, False)

                MyConvert = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))

                ModifyUnits_SteelBeam(MyS, MyConvert, False)
                ModifyUnits_BeamLoad(MyL, MyConvert, False)
                ModifyUnits_BeamCheck(MyB, MyConvert, False)

                ' The working copy of the project info is switched so that report text and
                ' rounding match the converted units; MyI itself is left as passed.
                ResetProjectInfo(InputI, 1)
                InsertBeamDataToCalcs(MyXML, MyS, InputI, UseEUdesignations)
            End If

            If MyB.IncludeWeight Then
                Dim tempFactor As Double = MyI.ConvWLtoF
                ' For flagged codes the self-weight factor is fixed at 0.001 instead of the
                ' project's ConvWLtoF.
                If IaINsec Then tempFactor = 0.001
                Call DL_Moments(MyB, MyS.W * tempFactor, MyL.MxDL, MyL.MyDL)
            Else
                MyL.MxDL = 0
                MyL.MyDL = 0
            End If

            If MyB.IncludeWeight Then
                Dim DLtext As String = "Dead loads are: MxxDL= " & Round(MyL.MxDL, InputI.RoundM) & InputI.UnitM & _
        ", MyyDL= " & Round(MyL.MyDL, InputI.RoundM) & InputI.UnitM
                MyXML.MyRow.Add("<row><c><x v='" & DLtext & "'/></c></row>")
            End If
            ' Dead-load moments are captured here in working units so they can be scaled back
            ' after the check.
            Dim MxxDL As Double = MyL.MxDL
            Dim MyyDL As Double = MyL.MyDL

            'in case t was not defined k_initial(this is generally the case)
            If MyS.Type = 2 Then
                ' For Type 2 sections a zero T defaults to the clear web depth, e.g. D 12 and tf
                ' 0.5 give T 11.
                If MyS.T = 0 Then
                    MyS.T = MyS.D - 2 * MyS.tf
                End If
            End If

            Dim IsStressChecked As Boolean = True
            ' Dispatch uses the numeric code index, not the name used for IaINsec. Indices not
            ' listed run no check, and MyResult keeps its incoming text.
            Select Case MyC.Index
                Case 36 To 37 ' AISC_360_22,AISC_360_22_LRFD

                    AISC_360_22_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML, InputI)
                Case 29 To 30 ' AISC_360_16_ASD, AISC_360_16_LRFD

                    AISC_360_16_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML, InputI)
                Case 5, 12 To 23 'EC7

                    EC3_Analyze(MyS, MyB, MyL, InputI, MyC, MyXML, MyResult, MySheet)
                    ' For branches that set this flag to False, the shear capacities below are not
                    ' recomputed. StressCheckV then uses whatever VcapXX and VcapYY the called
                    ' check left in MyB.
                    IsStressChecked = False

                Case 0 'ASD 1989
                    ASD_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML.MyRow, InputI)
                Case 1 'LRFD 1997
                    LRFD_2_BeamCheck(MyS, MyC, MyL, MyB, MyResult)
                Case 2 'LRFD 2003
                    LRFD_3_BeamCheck(MyS, MyC, MyL, MyB, MyResult)
                Case 3 'AASHTO ALL
                    AASHTO_ALL_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML.MyRow)
                Case 4 'AASHTO 2000 LRFD
                    AASHTO_2000_LRFD_BeamCheck(MyS, MyC, MyL, MyB, MyResult)
                Case 6 'LRFD_13
                    LRFD_13_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML.MyRow, InputI)
                Case 24 To 25 ' AISC_360_10, AISC_360_10_LRFD
                    AISC_360_10_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML.MyRow, InputI)
                Case 26 'BS5950
                    BS5950_Analyze(MyS, MyB, MyL, InputI, MyC, MyXML, MyResult, MyS.IsWelded, MyS.IsColdFormed)
                Case 27 'AS Nzs 4100
                    AS4100_Analyze(MyS, MyC, MyL, MyB, InputI, MyXML, MyResult)
                    IsStressChecked = True

                Case 32 'HK 2021
                    HK2021_Analyze(MyS, MyB, MyL, InputI, MyC, MyXML, MyResult, MyS.IsWelded, MyS.IsColdFormed)

                Case 31 ' AASHTO 9th Edition LRFD
                    AASHTO_9TH_LRFD_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML, InputI)
                    IsStressChecked = False
                Case 33 'CSA S16-19
                    CSA_S16_19_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML, InputI)
                    IsStressChecked = True
                Case 34 'IS 800: 2007
                    IS800_2007_Analyze(MyS, MyB, MyL, InputI, MyC, MyXML, MyResult)
                    IsStressChecked = False
                Case 35 'AREMA 2021
                    AREMA_2021_ALLOWABLE_BeamCheck(MyS, MyC, MyL, MyB, MyResult, MyXML, InputI)
                    IsStressChecked = True
            End Select

            ' tempS is only assigned on the conversion path; when it is unset, VB compares it as
            ' empty, so the note is prepended only when units were converted.
            If tempS <> "" Then
                MyResult = tempS + MyResult
            End If


            If IsStressChecked Then

                If MyS.Type = 0 Then
                    ' Web shear area times Rv*Fy. For example, tw 0.5, D 10, tf 0.5, Rv 0.4, Fy 36
                    ' and ConvFY 1 give 0.5*9*0.4*36 = 64.8, and bf 6 gives a flange value of
                    ' 86.4.
                    MyB.VcapXX = MyS.tw * (MyS.D - 2 * MyS.tf) * MyC.Rv * MyS.Fy * InputI.ConvFY
                    MyB.VcapYY = 2 * MyS.tf * MyS.bf * MyC.Rv * MyS.Fy * InputI.ConvFY
                End If
                ' Type 0 values set above survive because this Else branch only writes for Types
                ' 10 and 3.
                If MyS.Type = 2 Then 'doubler plates

                    MyB.VcapXX = 2 * MyS.tP * (MyS.D - 2 * MyS.tf) * MyC.Rv * MyS.Fy * InputI.ConvFY
                    MyB.VcapYY = 2 * MyS.tP * (MyS.bf - 2 * MyS.tf) * MyC.Rv * MyS.Fy * InputI.ConvFY

                Else
                    If MyS.Type = 10 Then
                        'clost tube with 2 tubes as EHSS

                        MyB.VcapXX = 2 * MyS.tw * (MyS.D - 2 * MyS.tf) * MyC.Rv * MyS.Fy * InputI.ConvFY  'in the X-dire
                        MyB.VcapYY = 2 * MyS.tf * MyS.bf * MyC.Rv * MyS.Fy * InputI.ConvFY  'in the y-dire

                    Else
                        If MyS.Type = 3 Then

                            MyB.VcapXX = MyS.tw * (MyS.D - 2 * MyS.tf) * MyC.Rv * MyS.Fy * InputI.ConvFY  'in the X-dire
                            MyB.VcapYY = 2 * MyS.tf * MyS.bf * MyC.Rv * MyS.Fy * InputI.ConvFY  'in the y-dir
                        End If
                    End If

                End If
                If MyS.Type = 1 Then
                    ' Round sections get equal capacities in both directions from half the
                    ' circumference-based area on the clear diameter. Type 5 below uses the full D
                    ' instead.
                    MyB.VcapXX = Math.PI * MyS.tP * 0.5 * (MyS.D - 2 * MyS.tf) * MyC.Rv * MyS.Fy * InputI.ConvFY '* H(f) is not considered
                    MyB.VcapYY = MyB.VcapXX
                End If
                If MyS.Type = 5 Then
                    MyB.VcapXX = Math.PI * MyS.tP * 0.5 * MyS.D * MyC.Rv * MyS.Fy * InputI.ConvFY '* H(f) is not considered
                    MyB.VcapYY = MyB.VcapXX
                End If

            End If

            ' A zero capacity leaves that direction's ratio at 0 rather than dividing by zero.
            ' With Vx 32.4 and VcapXX 64.8 the ratio is 0.5, and the larger of the two directions
            ' is kept.
            If MyB.VcapXX <> 0 Then VCal_X = Abs(MyL.Vx) / MyB.VcapXX
            If MyB.VcapYY <> 0 Then VCal_Y = Abs(MyL.Vy) / MyB.VcapYY
            MyB.StressCheckV = Max(VCal_Y, VCal_X)


            ' Results were produced in English units, so the beam and load are restored and the
            ' stored lengths, forces, stresses and moments are scaled back by the reverse
            ' convertor.
            If (MyU >= 2) And IaINsec Then
                MyS = tempBeam
                MyL = tempLoad
                MyConvert = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1))
                If MyB.IncludeWeight Then
                    If MyU >= 2 Then
                        ' The dead-load moments captured before the check are scaled back and
                        ' written into the restored load.
                        MxxDL = MxxDL * MyConvert.M
                        MyyDL = MyyDL * MyConvert.M
                    End If
                    MyL.MxDL = MxxDL
                    MyL.MyDL = MyyDL
                End If
                MyB.MaX *= MyConvert.M
                MyB.MaY *= MyConvert.M
                MyB.Lb *= MyConvert.L
                MyB.Lx *= MyConvert.L
                MyB.Ly *= MyConvert.L
                MyB.Pa *= MyConvert.F
                MyB.Fa *= MyConvert.fc
                MyB.Fbx *= MyConvert.fc
                MyB.Fby *= MyConvert.fc

                MyB.VcapXX *= MyConvert.F
                MyB.VcapYY *= MyConvert.F
                ' Closes the bracket opened by CopyBeamCheck(MyB, TempCheck, False) before the
                ' analysis.
                CopyBeamCheck(MyB, TempCheck, True)
            End If

        End Sub


        ''' <summary>
        ''' Runs each beam independently, so one failing beam does not stop the rest. The output
        ''' arrays IsCalculated, MyResult and MyCalc are resized to match MyS. Material properties
        ''' are taken from Steel through the per-beam SteelMatIndex.
        ''' </summary>
        Public Sub Analyze_SteelBeamsMultiple(ByRef MyS() As SteelBeam, ByRef MyL() As BeamLoad, ByRef MyB() As Beam_Check, _
                          ByRef MyResult() As String, ByRef MyC As Steel_Code, ByRef MyU As Integer, _
                          ByRef SteelMatIndex() As Integer, _
                          ByRef IsDoubleChannelB As Boolean, ByRef IsCalculated() As Boolean, ByRef MyCalc() As MyXML_Result, _
                          ByRef Steel() As StructuralMaterial, ByRef MyI As ProjectInformation)
            ' With no beam array, the output arrays are returned untouched rather than resized.
            If MyS Is Nothing Then Exit Sub
            Dim num As Integer
            Dim upper As Integer = MyS.GetUpperBound(0)
            ReDim IsCalculated(upper), MyResult(upper)
            ReDim IsCalculated(upper)
            ReDim MyCalc(upper)


            For num = 0 To upper
                Try
                    ' A non-positive section modulus is thrown deliberately, so the beam lands in
                    ' the Catch and is marked not calculated.
                    If MyS(num).Sxx <= 0 Then Throw New Exception

                    MyCalc(num) = New MyXML_Result
                    ' Yield strength is taken from the first entry of the material's Ft list.
                    ' These assignments overwrite any Fy or E already on the beam.
                    MyS(num).Fy = Steel(SteelMatIndex(num)).Ft(0)
                    MyS(num).E = Steel(SteelMatIndex(num)).E
                    Analyze_SteelBeamComb(MyS(num), MyL(num), MyB(num), MyResult(num), MyC, MyU, _
                                           SteelMatIndex(num), IsDoubleChannelB, MyCalc(num), MyI)
                    IsCalculated(num) = True
                Catch ex As Exception
                    IsCalculated(num) = False
                End Try
            Next num

        End Sub
    End Class
End Module
