' Builds and manages acceptance criteria for pile settlement. Each instance holds the coefficients
' of an acceptance line Ya = a + bP*Dp + bS*Ds + P/K, and a preset routine fills them for one of
' five named criteria; ModifyStandarUnits then rescales the length-based values to the chosen unit
' set. The SetPYgraph family derives the pile stiffness and the diameters from a helical or
' non-helical pile, and ReturnYatP turns them into a two-point load-settlement line from zero load
' to Pult. Arrays of criteria are created, copied, grown, shrunk and saved to and loaded from XML,
' where the Number element must come before the indexed criterion elements. Shared lookups map the
' integer type IDs 0 to 36 to short codes, descriptions and a legacy flag.
Imports System.Xml
Imports HelixPile.ModMain

''' <summary>
''' Container module whose only member is the acceptance-criterion class; other code reaches the
''' class through it.
''' </summary>
Module MOD_Pile_Settlement_Acceptance

    ''' <summary>
    ''' One acceptance criterion: the line coefficients, display flags and color, plus the instance
    ''' helpers that build criteria arrays and plot lines and the shared lookups over the type IDs.
    ''' </summary>
    Public Class PileSettlementAcceptance

        'acceptance levels defined as :
        'Ya= a + bP*Dp + bS*Ds + P/K
        'where
        'Dp is the diameter of the pile
        'Ds is the diameter of the edge of the individual disk
        'Ds is sometimes defined as Ds = 0 SCH AC24 for 2 or more plates
        'K= AE/L se the elastic solution

        Public Name As String = "Elastic"
        ''' <summary>
        ''' Scaled by ModifyStandarUnits and ModifyUnits, unlike bP and bS, which multiply a
        ''' diameter and so need no unit change.
        ''' </summary>
        Public a As Double = 0  'allowable settlement offset on the load settlement curve[L]
        Public bP As Double = 0 'fraction of the total pile diameter Dp that needs to be mobilized as settlement
        Public mEL As Double = 1 'unitless 
        Public bS As Double 'fraction of the edge plate diameter dS that needs to be mobilized as settlement  
        ''' <summary>
        ''' Holds one of the TYPE_ constants; SetPYgraph for helical piles reads it to pick Dp. Only
        ''' TYPE_ELASTIC, TYPE_ICC_AC358 and TYPE_DAVISSON select a rule there; any other value
        ''' leaves Dp at zero, so the bP term drops out.
        ''' </summary>
        Public DplateType As Integer = 0 'type of plate diameter used in determining the ultimate capacity

        ''' <summary>
        ''' IDs 0 to 4 have presets in SetCriteria. Each ID from 0 to 36 is also a key in the shared
        ''' code and description lookups, whose loops run from TYPE_ELASTIC to TYPE_DOUBLE_TANGENT,
        ''' so the numbering must stay contiguous and any new ID must move that upper bound.
        ''' </summary>
        Public Const TYPE_ELASTIC As Integer = 0
        Public Const TYPE_ICC_AC358 As Integer = 1
        Public Const TYPE_DAVISSON As Integer = 2
        Public Const TYPE_NYC_Helical_2011_011 As Integer = 3
        Public Const TYPE_BUTLER_HOY As Integer = 4

        ''' <summary>
        ''' IDs from here on have no preset and are used only by the shared lookups near the end of
        ''' the class.
        ''' </summary>
        Public Const TYPE_NOT_DEFINED As Integer = 5
        Public Const TYPE_AASHTO As Integer = 6
        Public Const TYPE_AASHTO_FDOT As Integer = 7
        Public Const TYPE_BOCA As Integer = 8
        Public Const TYPE_BRINCH_HANSEN_80 As Integer = 9
        Public Const TYPE_BRINCH_HANSEN_90 As Integer = 10
        Public Const TYPE_CHIN As Integer = 11
        Public Const TYPE_CURVATURE As Integer = 12
        Public Const TYPE_FDOT As Integer = 13
        Public Const TYPE_FULLER_HOY As Integer = 14
        Public Const TYPE_FHWA As Integer = 15
        Public Const TYPE_HANSEN As Integer = 16
        Public Const TYPE_HOUSEL As Integer = 17
        Public Const TYPE_LATERAL_LOAD As Integer = 18
        Public Const TYPE_LOG_LOG As Integer = 19
        Public Const TYPE_MAZURKIEWICZ As Integer = 20
        Public Const TYPE_MAXIMUM_CURVATURE As Integer = 21
        Public Const TYPE_MODIFIED_DAVISSON As Integer = 22
        Public Const TYPE_MAXIMUM_LOAD As Integer = 23
        Public Const TYPE_NA As Integer = 24
        Public Const TYPE_OTHER As Integer = 25
        Public Const TYPE_PLUNGING As Integer = 26
        Public Const TYPE_SLOPE_TANGENT As Integer = 27
        Public Const TYPE_TANGENT As Integer = 28
        Public Const TYPE_TERZAGHI_1_INCH As Integer = 29
        Public Const TYPE_10_PERCENT_PILE_DIAMETER As Integer = 30
        Public Const TYPE_UNKNOWN As Integer = 31
        Public Const TYPE_USACE As Integer = 32
        Public Const TYPE_VESIC As Integer = 33
        Public Const TYPE_DEBEER As Integer = 34
        Public Const TYPE_DECOURT As Integer = 35
        Public Const TYPE_DOUBLE_TANGENT As Integer = 36

        ''' <summary>
        ''' Set True by every preset except Elastic; it is copied and saved with the criterion.
        ''' </summary>
        Public DetermineLoad As Boolean = False

        ''' <summary>
        ''' Set True by the same presets that set DetermineLoad; it is carried through copy and XML.
        ''' </summary>
        Public IsUltimateCriterion As Boolean = False
        Public IsActive As Boolean = True
        Public IsVisible As Boolean = True

        ''' <summary>
        ''' When True, ReturnYatP caps the offset part of the line (a + bP*Dp + bS*Ds) at
        ''' MaxNetSettlement before adding the elastic term P/K.
        ''' </summary>
        Public HasMaxNetSettlement As Boolean 'the load at a net settlement is also applied 
        Public MaxNetSettlement As Double

        ''' <summary>
        ''' When True, ReturnYatP returns only the elastic term P/K, and the offsets and the cap are
        ''' ignored.
        ''' </summary>
        Public DefineFromSlope As Boolean
        ''' <summary>
        ''' Rescaled in ModifyStandarUnits by both the Dx ratio and the S ratio; ReadFromXML
        ''' defaults it to 0.025 when the element is absent.
        ''' </summary>
        Public mSlope As Double

        ''' <summary>
        ''' Integer value that copy and the XML routines carry along with the rest of the criterion.
        ''' </summary>
        Public MaxLoadTestCriteriaCode_FHWADFLT2 As Integer = 0 ' 07SEP2021

        'maximum load test
        Public Const MaxLoadTestCriteria_UNK As Integer = 0
        Public Const MaxLoadTestCriteria_10percentD As Integer = 1
        Public Const MaxLoadTestCriteria_12mmD As Integer = 2
        Public Const MaxLoadTestCriteria_150DL As Integer = 3
        Public Const MaxLoadTestCriteria_200DL As Integer = 4
        Public Const MaxLoadTestCriteria_25mmD As Integer = 5
        Public Const MaxLoadTestCriteria_50mmD As Integer = 6
        Public Const MaxLoadTestCriteria_5percentD As Integer = 7
        Public Const MaxLoadTestCriteria_DL As Integer = 8
        Public Const MaxLoadTestCriteria_LFC As Integer = 9
        Public Const MaxLoadTestCriteria_OTH As Integer = 10
        Public Const MaxLoadTestCriteria_OTH2 As Integer = 11
        Public Const MaxLoadTestCriteria_UC As Integer = 12
        Public Const MaxLoadTestCriteriaCode_UNK As String = "UNK"
        Public Const MaxLoadTestCriteriaCode_10percentD As String = "10percentD"
        Public Const MaxLoadTestCriteriaCode_12mmD As String = "12mmD"
        Public Const MaxLoadTestCriteriaCode_150DL As String = "150DL"
        Public Const MaxLoadTestCriteriaCode_200DL As String = "200DL"
        Public Const MaxLoadTestCriteriaCode_25mmD As String = "25mmD"
        Public Const MaxLoadTestCriteriaCode_50mmD As String = "50mmD"
        Public Const MaxLoadTestCriteriaCode_5percentD As String = "5percentD"
        Public Const MaxLoadTestCriteriaCode_DL As String = "DL"
        Public Const MaxLoadTestCriteriaCode_LFC As String = "LFC"
        Public Const MaxLoadTestCriteriaCode_OTH As String = "OTH"
        Public Const MaxLoadTestCriteriaCode_OTH2 As String = "OTH2"
        Public Const MaxLoadTestCriteriaCode_UC As String = "UC"

        Public Const MaxLoadTestCriteriaDesc_UNK As String = "Unknown"
        Public Const MaxLoadTestCriteriaDesc_10percentD As String = "10% Pile Diameter Displacement"
        Public Const MaxLoadTestCriteriaDesc_12mmD As String = "0.5 inch (12mm) Displacement"
        Public Const MaxLoadTestCriteriaDesc_150DL As String = "150% Design Load"
        Public Const MaxLoadTestCriteriaDesc_200DL As String = "200% Design Load"
        Public Const MaxLoadTestCriteriaDesc_25mmD As String = "1 inch (25mm) Displacement"
        Public Const MaxLoadTestCriteriaDesc_50mmD As String = "2 inch (50 mm) Displacement"
        Public Const MaxLoadTestCriteriaDesc_5percentD As String = "5% Pile Diameter Displacement"
        Public Const MaxLoadTestCriteriaDesc_DL As String = "Design Load"
        Public Const MaxLoadTestCriteriaDesc_LFC As String = "Load Frame Capacity"
        Public Const MaxLoadTestCriteriaDesc_OTH As String = "Other"
        Public Const MaxLoadTestCriteriaDesc_OTH2 As String = "Other 2"
        Public Const MaxLoadTestCriteriaDesc_UC As String = "Ultimate Capacity"


        ''' <summary>
        ''' Written to XML as an ARGB integer and rebuilt with Color.FromArgb on reading.
        ''' </summary>
        Public MyColor As System.Drawing.Color

        ''' <summary>
        ''' Replaces PS with two new criteria built by SetCriteria(i). This works only because
        ''' TYPE_ELASTIC is 0 and TYPE_ICC_AC358 is 1, so index 0 becomes Elastic and index 1
        ''' becomes ICC-AC358; changing those constants changes the defaults.
        ''' </summary>
        Public Sub SetDefaultCriteria(ByRef PS() As PileSettlementAcceptance, ByRef MyU As Integer)

            ReDim PS(1)

            For i = 0 To 1
                PS(i) = New PileSettlementAcceptance
                PS(i).SetCriteria(i, MyU)
            Next

        End Sub
        ''' <summary>
        ''' Dispatches to the preset for TYPE. IDs other than 0 to 4 match no case, so the instance
        ''' keeps its current values. Every preset except Elastic receives Myu for unit scaling.
        ''' </summary>
        Public Sub SetCriteria(ByRef TYPE As Integer, ByRef Myu As Integer)

            Select Case TYPE
                Case TYPE_ELASTIC
                    SetFrom_Elastic()
                Case TYPE_ICC_AC358
                    SetFrom_ICC_AC358(Myu)
                Case TYPE_DAVISSON
                    SetFrom_Davisson(Myu)
                Case TYPE_NYC_Helical_2011_011
                    SetFrom_NYC_2011_011(Myu)
                Case TYPE_BUTLER_HOY
                    SetFrom_ButlerHoy(Myu)
            End Select

        End Sub
        ''' <summary>
        ''' Zeroes every offset, so ReturnYatP gives the pure elastic line Y = P/K. No unit scaling
        ''' is needed because the only length, MaxNetSettlement, is unused while HasMaxNetSettlement
        ''' is False.
        ''' </summary>
        Public Sub SetFrom_Elastic()

            bP = 0
            mEL = 1
            a = 0
            bS = 0
            Name = "Elastic"
            DplateType = PileSettlementAcceptance.TYPE_ELASTIC 'diameter-plate
            DetermineLoad = False
            IsUltimateCriterion = False

            Me.HasMaxNetSettlement = False
            Me.MaxNetSettlement = 0.75

            Me.DefineFromSlope = False
            Me.IsActive = True
            Me.IsVisible = True
            Me.MyColor = Drawing.Color.LightGray

        End Sub

        ''' <summary>
        ''' Offset equals 10 percent of the bearing-plate diameter (bP = 0.1 with DplateType
        ''' ICC_AC358, which takes the first plate). For a 12 plate, Y = 1.2 + P/K. The preset does
        ''' not assign bS, so bS keeps its previous value.
        ''' </summary>
        Public Sub SetFrom_ICC_AC358(ByRef MyU As Integer)

            Name = "ICC-AC358"
            bP = 0.1
            mEL = 1
            a = 0
            DplateType = PileSettlementAcceptance.TYPE_ICC_AC358 'diameter-plate
            DetermineLoad = True
            IsUltimateCriterion = True
            Me.HasMaxNetSettlement = False
            Me.MaxNetSettlement = 0.75
            ' Must run after a and MaxNetSettlement are assigned, because it scales whatever
            ' values they hold.
            ModifyStandarUnits(MyU)
            Me.MyColor = Drawing.Color.DarkGreen
            Me.DefineFromSlope = False

        End Sub
        ''' <summary>
        ''' Fixed offset 0.150 plus bS = 1/120 of the shaft diameter. For Ds = 12 the offset is 0.15
        ''' + 0.1 = 0.25, so at P = 100 and K = 200 the line gives Y = 0.25 + 0.5 = 0.75. DplateType
        ''' DAVISSON takes the largest plate as Dp, but bP = 0, so that diameter does not enter the
        ''' line.
        ''' </summary>
        Public Sub SetFrom_Davisson(ByRef MyU As Integer)

            Name = "Davisson"
            a = 0.150
            bP = 0
            bS = 0.0083333333333333333
            mEL = 1
            DplateType = PileSettlementAcceptance.TYPE_DAVISSON 'diameter-plate
            DetermineLoad = True
            IsUltimateCriterion = True
            Me.HasMaxNetSettlement = False
            Me.MaxNetSettlement = 0.75
            ModifyStandarUnits(MyU)
            Me.MyColor = Drawing.Color.Green
            Me.DefineFromSlope = False

        End Sub
        ''' <summary>
        ''' Same offset as ICC-AC358 (bP = 0.1) but with the plate diameters averaged and the offset
        ''' capped at 0.75. With an average plate of 10, the raw offset of 1.0 is cut to 0.75 and Y
        ''' = 0.75 + P/K.
        ''' </summary>
        Public Sub SetFrom_NYC_2011_011(ByRef MyU As Integer)

            Name = "New York City 2011-011"
            a = 0
            bP = 0.1
            mEL = 1
            mEL = 1
            DplateType = PileSettlementAcceptance.TYPE_ELASTIC 'diameter-plate
            DetermineLoad = True
            IsUltimateCriterion = True

            Me.HasMaxNetSettlement = True
            Me.MaxNetSettlement = 0.75
            ModifyStandarUnits(MyU)
            Me.MyColor = Drawing.Color.Green
            Me.DefineFromSlope = False

        End Sub
        ''' <summary>
        ''' DefineFromSlope makes ReturnYatP return P/K alone, so bP only matters if that flag is
        ''' later cleared. mSlope is set before ModifyStandarUnits so that it is scaled too.
        ''' </summary>
        Public Sub SetFrom_ButlerHoy(ByRef MyU As Integer)

            Name = "Butler-Hoy"
            a = 0
            bP = 0.1
            mEL = 1
            mEL = 1
            DplateType = PileSettlementAcceptance.TYPE_ELASTIC 'diameter-plate
            DetermineLoad = True
            IsUltimateCriterion = True

            Me.HasMaxNetSettlement = False
            Me.MaxNetSettlement = 0.75
            Me.DefineFromSlope = True
            mSlope = 0.025
            ModifyStandarUnits(MyU)
            Me.MyColor = Drawing.Color.Green

        End Sub
        ''' <summary>
        ''' A MyU of 0 or 1 leaves the preset values untouched. Otherwise the length factor F2 is
        ''' the Dx ratio between UnitConvert entry 0 and entry MyU-1. Each call multiplies again, so
        ''' calling it twice on the same instance scales twice.
        ''' </summary>
        Public Sub ModifyStandarUnits(ByRef MyU As Integer)

            If MyU <= 1 Then Exit Sub
            Dim F2 As Double = UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx
            a *= F2
            MaxNetSettlement *= F2

            ' The slope carries both a length and an S dimension, so it takes the Dx ratio times
            ' the S ratio.
            mSlope *= F2 * UnitConvert(0).S / UnitConvert(MyU - 1).S
            'm [F]/[L]

        End Sub
        ''' <summary>
        ''' Scales only the fixed offset a by Utemp.Dx; MaxNetSettlement and mSlope are left
        ''' unchanged here.
        ''' </summary>
        Public Sub ModifyUnits(ByRef Utemp As UnitConversion)

            a *= Utemp.Dx

        End Sub
        ''' <summary>
        ''' Settlement on the acceptance line at load P. The three rules apply in order: the full
        ''' line, then the cap when HasMaxNetSettlement is set, then the slope override. The result
        ''' is untyped (Object); MyI is not read. A Kpile of zero makes every P/Kpile term infinite
        ''' for a nonzero P.
        ''' </summary>
        Public Function ReturnYatP(ByRef P As Double, ByRef Dp As Double, ByRef Ds As Double, ByRef Kpile As Double, ByRef MyI As MODprojectInfo.ProjectInformation)

            ReturnYatP = a + bP * Dp + bS * Ds + P / Kpile
            ' The capped form can never exceed the full form, so Math.Min always keeps the capped
            ' value. For example, with a = 0, bP = 0.1, Dp = 10 and a cap of 0.75, the offset 1.0
            ' becomes 0.75.
            If Me.HasMaxNetSettlement Then ReturnYatP = Math.Min(Math.Min(a + bP * Dp + bS * Ds, MaxNetSettlement) + P / Kpile, ReturnYatP)
            ' Overrides both earlier results, so any offset and cap are discarded when
            ' DefineFromSlope is set.
            If Me.DefineFromSlope Then ReturnYatP = P / Kpile
            'no maximum net displacement but settlement is in terms of the slope m= P/Y

        End Function
        ''' <summary>
        ''' Unpacks PY into its y and p arrays so that SetPYgraph fills them in place through ByRef.
        ''' </summary>
        Public Sub SetPYgraphPYresponse(ByRef PY As PYresponse, ByRef Pult As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef HP As Helical_Pile, ByRef H As Helical_Anchor, ByRef HA As Helical_Analysis_Settings, ByVal MyN As Integer, ByRef MyHRES As HelicalPileResults)

            Call SetPYgraph(PY.y, PY.p, Pult, MyI, HP, H, HA, MyN, MyHRES)

        End Sub
        ''' <summary>
        ''' Same unpacking for non-helical piles, passing the load type and the 3D project on to
        ''' SetPYgraphNH.
        ''' </summary>
        Public Sub SetPYgraphPYresponseNH(ByRef PY As PYresponse, ByRef Pult As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByVal MyN As Integer, ByRef LoadType As Integer, ByRef HRES As HelicalPileResults, ByRef P3 As Project3D_Deep)

            Call SetPYgraphNH(PY.y, PY.p, Pult, MyI, HP, HA, MyN, LoadType, HRES, P3)

        End Sub
        ''' <summary>
        ''' Gathers the inputs of the line for a helical pile and delegates to the two-point
        ''' overload. Ds is the plate diameter H.Dp unless the shaft is grouted, Kpile comes from
        ''' HP.Kaxial_Shaft over the length Lfix + Lfree, and Dp follows DplateType.
        ''' </summary>
        Public Sub SetPYgraph(ByRef Y As Double(), ByRef P As Double(), ByRef Pult As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                              ByRef HP As Helical_Pile, ByRef H As Helical_Anchor, ByRef HA As Helical_Analysis_Settings, ByVal MyN As Integer,
                              ByRef MyRES As HelicalPileResults)

            Y = Nothing
            P = Nothing
            Dim Ds As Double = H.Dp
            If HP.ShaftIsGrouted Then Ds = HP.ShaftGroutDiameter

            ' The corrosion flag comes from HA.Settlement_IncludeCorrosion, so the settlement
            ' stiffness follows that setting rather than a fixed choice.
            Dim Kpile As Double = HP.Kaxial_Shaft(MyN, H, HP.Lfix + HP.Lfree, HA, MyI, HA.Settlement_IncludeCorrosion, False, HP.Lexternal + 1, MyRES)
            'modified 18DEC2021 to exclude corrosion

            Dim Dp As Double 'plate diameter used in computing the ultimate displacement

            Select Case DplateType
                Case PileSettlementAcceptance.TYPE_ELASTIC
                    ' Averages all plate diameters. Plates of 10, 12 and 14 give 36 / 3 = 12. This
                    ' also applies to NYC and Butler-Hoy, whose presets store TYPE_ELASTIC here.
                    For i = 0 To HP.MyPlates.GetUpperBound(0)
                        Dp += HP.MyPlates(i).D
                    Next
                    Dp /= 1 + HP.MyPlates.GetUpperBound(0) 'average value for tension plates (shallow anchors)

                Case PileSettlementAcceptance.TYPE_ICC_AC358
                    ' Index 0 of MyPlates is taken as the bearing plate, so the plate order in
                    ' that array matters.
                    Dp = HP.MyPlates(0).D 'take the bearing plate
                Case PileSettlementAcceptance.TYPE_DAVISSON
                    ' Dp starts at zero, so the loop leaves the largest diameter. Plates of 10, 12
                    ' and 14 give 14.
                    For i = 0 To HP.MyPlates.GetUpperBound(0) 'take the larger plate for under-reamed piles
                        Dp = Math.Max(Dp, HP.MyPlates(i).D)
                    Next

            End Select

            Call SetPYgraph(Y, P, Pult, MyI, Dp, Ds, Kpile)


        End Sub
        ''' <summary>
        ''' Builds a straight two-point line. The first point is the offset at zero load (for
        ''' example 0.25 for the Davisson case above), and the second is the settlement at Pult. Y
        ''' and P are reallocated, so earlier contents are replaced.
        ''' </summary>
        Public Sub SetPYgraph(ByRef Y As Double(), ByRef P As Double(), ByRef Pult As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                              ByRef Dp As Double, ByRef Ds As Double, ByRef Kpile As Double)

            ReDim Y(1)
            ReDim P(1)

            Y(0) = ReturnYatP(0, Dp, Ds, Kpile, MyI)
            Y(1) = ReturnYatP(Pult, Dp, Ds, Kpile, MyI)
            P(0) = 0
            P(1) = Pult

        End Sub
        ''' <summary>
        ''' Non-helical version. Ds is the mean shaft diameter at stress point 0, Kpile is the
        ''' series stiffness of the shaft segments of stress point MyN, and Dp is always the tip
        ''' plate, whatever DplateType holds.
        ''' </summary>
        Public Sub SetPYgraphNH(ByRef Y As Double(), ByRef P As Double(), ByRef Pult As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                              ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByVal MyN As Integer, ByRef LoadType As Integer, ByRef HRES As HelicalPileResults, ByRef P3 As Project3D_Deep)

            Y = Nothing
            P = Nothing
            Dim Ds As Double
            Dim Kpile As Double

            ' Sums the diameters of stress point 0 and divides by their count. Diameters of 8, 10
            ' and 12 give Ds = 10.
            For i = 0 To HRES.StressPoints(0).D_Shaft.GetUpperBound(0)
                Ds += HRES.StressPoints(0).D_Shaft(i)
            Next
            Ds /= HRES.StressPoints(0).D_Shaft.GetUpperBound(0) + 1

            '----------------

            Dim kh() As Double = New Double(HRES.StressPoints(MyN).D_Shaft.GetUpperBound(0) - 1) {}
            Dim Lsegment As Double
            Dim Lseg As Double

            ' One segment lies between each pair of consecutive nodes, so n diameters give n-1
            ' stiffnesses. This matches the size of kh.
            For i = 0 To HRES.StressPoints(MyN).D_Shaft.GetUpperBound(0) - 1
                Lsegment = StressPointDistanceFromNodes(i, i + 1, HRES.StressPoints(MyN))
                Dim PctDR As Double 'ratio of penetrated length(s)/length of the pile segment
                ' For a tampered section, PctDR is the quotient of two getD calls at the same
                ' percentageL: the first uses the previous section with flag 1, the second the
                ' section's own ID with flag 0. It is passed with True to Kaxial_NH; other
                ' sections pass False and 1.
                If HP.Li(HRES.StressPoints(MyN).Lid(i)).IsTampered Then
                    PctDR = P3.NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(i)).getD(HRES.StressPoints(MyN).percentageL(i), HP.Li(HRES.StressPoints(MyN).Lid(i)).PreviousSection, 1) /
              P3.NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(i)).getD(HRES.StressPoints(MyN).percentageL(i), HRES.StressPoints(MyN).NHsectionID(i), 0)
                    kh(i) = HP.Kaxial_NH(P3.NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(i)), P3, Lsegment, MyI, LoadType, True, PctDR)
                Else
                    kh(i) = HP.Kaxial_NH(P3.NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(i)), P3, Lsegment, MyI, LoadType, False, 1) 'springs in series
                End If

                ' Springs in series: the compliances add, 1/K = sum of 1/k. Segments whose
                ' stiffness is zero or negative are skipped rather than dividing by them.
                If kh(i) > 0 Then Lseg += 1 / kh(i)
            Next

            ' For segment stiffnesses of 100 and 300, Lseg = 0.01 + 0.00333 and Kpile = 75. If no
            ' segment is positive, Lseg stays 0 and the Double division gives infinity, so P/Kpile
            ' becomes 0.
            Kpile = 1 / Lseg

            '----------------

            Dim Dp As Double = HP.MyTipPlate.D 'take the bearing plate only

            Call SetPYgraph(Y, P, Pult, MyI, Dp, Ds, Kpile)

        End Sub
        ''' <summary>
        ''' Copies every field, value by value, into P2, creating P2 first when it is Nothing; ByRef
        ''' passes the new instance back to the caller. A field added to the class must also be
        ''' added here, in WriteToXML and in ReadFromXML, or it will be lost.
        ''' </summary>
        Public Sub copy(ByRef P2 As PileSettlementAcceptance)

            If P2 Is Nothing Then P2 = New PileSettlementAcceptance
            P2.Name = Me.Name
            P2.a = Me.a
            P2.bP = Me.bP
            P2.bS = Me.bS
            P2.DetermineLoad = Me.DetermineLoad
            P2.DplateType = Me.DplateType
            P2.IsActive = Me.IsActive
            P2.IsVisible = Me.IsVisible
            P2.IsUltimateCriterion = Me.IsUltimateCriterion
            P2.mEL = Me.mEL
            P2.MyColor = Me.MyColor
            P2.HasMaxNetSettlement = Me.HasMaxNetSettlement
            P2.MaxNetSettlement = Me.MaxNetSettlement
            P2.DefineFromSlope = Me.DefineFromSlope
            P2.mSlope = Me.mSlope
            P2.MaxLoadTestCriteriaCode_FHWADFLT2 = Me.MaxLoadTestCriteriaCode_FHWADFLT2

        End Sub
        ''' <summary>
        ''' Deep copy of an array. P2 is first cleared, and ReDim Preserve then gives an array of
        ''' Nothing slots, so each slot receives a new instance through copy. If P1 is Nothing, P2
        ''' stays Nothing. Every element of P1 must be non-Nothing.
        ''' </summary>
        Public Sub copy(ByVal P1() As PileSettlementAcceptance, ByRef P2() As PileSettlementAcceptance)

            P2 = Nothing
            Dim Umax As Integer = -1
            If P1 Is Nothing = False Then
                Umax = P1.GetUpperBound(0)
                ReDim Preserve P2(Umax)
                For i = 0 To Umax
                    P1(i).copy(P2(i))
                Next

            End If

        End Sub
        ''' <summary>
        ''' Appends one new Elastic criterion. A Nothing array gives Umax = -1 + 1 = 0, a
        ''' one-element array.
        ''' </summary>
        Public Sub Add(ByRef P() As PileSettlementAcceptance)

            Dim Umax As Integer = -1
            If P Is Nothing = False Then Umax = P.GetUpperBound(0)
            Umax += 1
            ReDim Preserve P(Umax)
            P(Umax) = New PileSettlementAcceptance
            P(Umax).SetFrom_Elastic()

        End Sub
        ''' <summary>
        ''' Removing the only element leaves P as Nothing, not an empty array. Otherwise each
        ''' element from Ni upward takes the values of its successor, and the last slot is dropped.
        ''' The objects keep their identity but hold shifted values, so outside references to P(Ni)
        ''' now see the next criterion.
        ''' </summary>
        Public Sub Delete(ByRef P() As PileSettlementAcceptance, ByRef Ni As Integer)

            If P Is Nothing = False Then
                Dim Umax As Integer = P.GetUpperBound(0)
                If Umax = 0 Then P = Nothing : Exit Sub
                For i = Ni To Umax - 1
                    P(i + 1).copy(P(i))
                Next
                Umax -= 1

                ReDim Preserve P(Umax)

            End If

        End Sub
        ''' <summary>
        ''' Writes one PileAcceptanceCriterion element with ID as its attribute.
        ''' ReadPileSettlementAcceptanceFromXML uses that attribute as the array index. CStr formats
        ''' with the current culture, and the reader parses with CDbl and CBool under the same
        ''' culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)

            w.WriteStartElement("PileAcceptanceCriterion")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("a", CStr(a))
            w.WriteElementString("bP", CStr(bP))
            w.WriteElementString("mEL", CStr(mEL))
            w.WriteElementString("bS", CStr(bS))
            w.WriteElementString("DplateType", CStr(DplateType))

            w.WriteElementString("DetermineLoad", CStr(DetermineLoad))
            w.WriteElementString("IsUltimateCriterion", CStr(IsUltimateCriterion))
            w.WriteElementString("IsActive", CStr(IsActive))
            w.WriteElementString("IsVisible", CStr(IsVisible))
            ' Color is saved as its signed ARGB integer so that FromArgb can rebuild it exactly.
            w.WriteElementString("MyColor", CStr(MyColor.ToArgb))
            w.WriteElementString("HasMaxNetSettlement", CStr(HasMaxNetSettlement))
            w.WriteElementString("MaxNetSettlement", CStr(MaxNetSettlement))
            w.WriteElementString("DefineFromSlope", CStr(DefineFromSlope))
            w.WriteElementString("mSlope", CStr(mSlope))
            w.WriteElementString("MaxLoadTestCriteriaCode_FHWADFLT2", CStr(MaxLoadTestCriteriaCode_FHWADFLT2))
            w.WriteEndElement() 'done writing item data

        End Sub
        ''' <summary>
        ''' Sets defaults first for the color, cap and slope fields, so an element without them
        ''' still gives defined values. Fields absent from the element, other than those five, keep
        ''' whatever the instance already held. Unknown element names are ignored.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As XmlNode)

            MyColor = System.Drawing.Color.Red
            HasMaxNetSettlement = False
            MaxNetSettlement = 0.75
            DefineFromSlope = False
            mSlope = 0.025

            ' A malformed number or Boolean in any child element makes CDbl, CInt or CBool throw,
            ' which stops the read.
            For Each xN As XmlNode In XL.ChildNodes 'get all parameters

                Select Case xN.LocalName

                    Case "Name" : Me.Name = xN.InnerText
                    Case "a" : Me.a = CDbl(xN.InnerText)
                    Case "bP" : Me.bP = CDbl(xN.InnerText)
                    Case "mEL" : Me.mEL = CDbl(xN.InnerText)
                    Case "bS" : Me.bS = CDbl(xN.InnerText)
                    Case "DplateType" : Me.DplateType = CInt(xN.InnerText)

                    Case "DetermineLoad" : Me.DetermineLoad = CBool(xN.InnerText)
                    Case "IsUltimateCriterion" : Me.IsUltimateCriterion = CBool(xN.InnerText)
                    Case "IsActive" : Me.IsActive = CBool(xN.InnerText)
                    Case "IsVisible" : Me.IsVisible = CBool(xN.InnerText)
                    Case "MyColor"
                        Dim MyArgb As Integer = CInt(xN.InnerText)
                        Me.MyColor = System.Drawing.Color.FromArgb(MyArgb)

                    Case "HasMaxNetSettlement" : Me.HasMaxNetSettlement = CBool(xN.InnerText)
                    Case "MaxNetSettlement" : Me.MaxNetSettlement = CDbl(xN.InnerText)

                    Case "DefineFromSlope" : Me.DefineFromSlope = CBool(xN.InnerText)
                    Case "mSlope" : Me.mSlope = CDbl(xN.InnerText)

                    Case "MaxLoadTestCriteriaCode_FHWADFLT2"
                        Me.MaxLoadTestCriteriaCode_FHWADFLT2 = CInt(xN.InnerText)

                End Select


            Next

        End Sub
        ''' <summary>
        ''' The Number element holds the upper bound, not the count: three criteria write 2, and a
        ''' Nothing array writes -1. Each criterion follows, with its index as its ID.
        ''' </summary>
        Public Sub WritePileSettlementAcceptanceToXML(ByRef X As XmlWriter, ByVal H() As PileSettlementAcceptance, ByRef GENNAME As String)

            X.WriteStartElement(GENNAME)
            X.WriteAttributeString("ID", GENNAME)

            Dim Umax As Integer = -1

            If H Is Nothing = False Then
                Umax = H.GetUpperBound(0)
                X.WriteElementString("Number", CStr(Umax))
                For i = 0 To Umax
                    H(i).WriteToXML(X, CStr(i))
                Next

            Else
                X.WriteElementString("Number", CStr(Umax))
            End If

            X.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds the array from Number, then fills each slot by its ID attribute. Number must
        ''' come before the criterion elements, or H is still Nothing when a slot is assigned.
        ''' Number = -1 gives a zero-length array rather than Nothing, and slots without a matching
        ''' ID stay Nothing.
        ''' </summary>
        Public Sub ReadPileSettlementAcceptanceFromXML(ByRef xL As XmlNode, ByRef H() As PileSettlementAcceptance)
            H = Nothing

            For Each xN As System.Xml.XmlNode In xL.ChildNodes
                Dim U As Integer
                Dim Umax As Integer

                Select Case xN.LocalName
                    Case "Number"
                        Umax = CInt(xN.InnerText)
                        ReDim H(Umax)
                    Case "PileAcceptanceCriterion"
                        U = CInt(xN.Attributes("ID").InnerText)
                        H(U) = New PileSettlementAcceptance
                        H(U).ReadFromXML(xN)

                End Select

            Next

        End Sub
        ''' <summary>
        ''' Walks the curve segment by segment, with each slope taken as settlement change over load
        ''' change. At the first segment whose slope reaches m1, it passes m1, the previous
        ''' segment's slope (0 before the first segment) and that segment's endpoint values to
        ''' Find_VALinBetweenX to get Y and P, and returns True. If no segment reaches m1, it
        ''' returns the last point and False.
        ''' </summary>
        Public Function FindPYatSlope(ByRef PY1 As PYresponse, ByRef m1 As Double, ByRef Yval1 As Double, ByRef Pval1 As Double) As Boolean
            Dim m2 As Double
            Dim Yval2 As Double
            Dim m As Integer = PY1.y.Count - 1
            For i = 1 To m
                m2 = (PY1.y(i) - PY1.y(i - 1)) / (PY1.p(i) - PY1.p(i - 1))
                If m2 >= m1 Then
                    Yval1 = Find_VALinBetweenX(m1, Yval2, PY1.y(i - 1), m2, PY1.y(i))
                    Pval1 = Find_VALinBetweenX(m1, Yval2, PY1.p(i - 1), m2, PY1.p(i))
                    Return True
                End If
                ' Yval2 carries the previous segment's slope, not a settlement, into the next
                ' pass.
                Yval2 = m2
            Next

            Yval1 = PY1.y(m)
            Pval1 = PY1.p(m)

            Return False 'curve not sloping as defined

        End Function

        ''' <summary>
        ''' Gets the failure criteria code string based on the type ID
        ''' </summary>
        ''' <param name="typeID">The failure criteria type ID</param>
        ''' <returns>The code string for the given type ID</returns>
        Public Shared Function GetFailureCriteriaCode(ByVal typeID As Integer) As String


            ' Every ID from 0 to 36 has a code here; any other ID gives an empty string, which the
            ' listing loops use to skip it. Codes must stay unique and uppercase so that
            ' GetFailureCriteriaTypeFromCode can map them back.
            Select Case typeID

                Case PileSettlementAcceptance.TYPE_ELASTIC : Return "ELASTIC"
                Case PileSettlementAcceptance.TYPE_ICC_AC358 : Return "ICC_AC358"
                Case PileSettlementAcceptance.TYPE_DAVISSON : Return "DA"
                Case PileSettlementAcceptance.TYPE_NYC_Helical_2011_011 : Return "NYC_Helical"
                Case PileSettlementAcceptance.TYPE_BUTLER_HOY : Return "BUH"
                Case PileSettlementAcceptance.TYPE_NOT_DEFINED : Return "NONE"

                Case PileSettlementAcceptance.TYPE_AASHTO : Return "AA"
                Case PileSettlementAcceptance.TYPE_AASHTO_FDOT : Return "AF"
                Case PileSettlementAcceptance.TYPE_BOCA : Return "BO"
                Case PileSettlementAcceptance.TYPE_BRINCH_HANSEN_80 : Return "BRH80"
                Case PileSettlementAcceptance.TYPE_BRINCH_HANSEN_90 : Return "BRH90"
                Case PileSettlementAcceptance.TYPE_CHIN : Return "CH"
                Case PileSettlementAcceptance.TYPE_CURVATURE : Return "CU"
                Case PileSettlementAcceptance.TYPE_FDOT : Return "FD"
                Case PileSettlementAcceptance.TYPE_FULLER_HOY : Return "FH"
                Case PileSettlementAcceptance.TYPE_FHWA : Return "FHWA"
                Case PileSettlementAcceptance.TYPE_HANSEN : Return "HA"
                Case PileSettlementAcceptance.TYPE_HOUSEL : Return "HO"
                Case PileSettlementAcceptance.TYPE_LATERAL_LOAD : Return "LL"
                Case PileSettlementAcceptance.TYPE_LOG_LOG : Return "LOG"
                Case PileSettlementAcceptance.TYPE_MAZURKIEWICZ : Return "MAZ"
                Case PileSettlementAcceptance.TYPE_MAXIMUM_CURVATURE : Return "MC"
                Case PileSettlementAcceptance.TYPE_MODIFIED_DAVISSON : Return "MDA"
                Case PileSettlementAcceptance.TYPE_MAXIMUM_LOAD : Return "ML"
                Case PileSettlementAcceptance.TYPE_NA : Return "NA"
                Case PileSettlementAcceptance.TYPE_OTHER : Return "OTHER"
                Case PileSettlementAcceptance.TYPE_PLUNGING : Return "PL"
                Case PileSettlementAcceptance.TYPE_SLOPE_TANGENT : Return "ST"
                Case PileSettlementAcceptance.TYPE_TANGENT : Return "TA"
                Case PileSettlementAcceptance.TYPE_TERZAGHI_1_INCH : Return "TER"
                Case PileSettlementAcceptance.TYPE_10_PERCENT_PILE_DIAMETER : Return "TP"
                ' Uses the shared UNK constant so that the reverse lookup, which matches the same
                ' constant, stays in step.
                Case PileSettlementAcceptance.TYPE_UNKNOWN : Return PileSettlementAcceptance.MaxLoadTestCriteriaCode_UNK
                Case PileSettlementAcceptance.TYPE_USACE : Return "USACE"
                Case PileSettlementAcceptance.TYPE_VESIC : Return "VE"
                Case PileSettlementAcceptance.TYPE_DEBEER : Return "DEB"
                Case PileSettlementAcceptance.TYPE_DECOURT : Return "DEC"
                Case PileSettlementAcceptance.TYPE_DOUBLE_TANGENT : Return "DT"

                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Gets the failure criteria description based on the type ID
        ''' </summary>
        ''' <param name="typeID">The failure criteria type ID</param>
        ''' <returns>The description for the given type ID</returns>
        Public Shared Function GetFailureCriteriaDescription(ByVal typeID As Integer) As String
            ' Every ID from 0 to 36 has a description. The OTHER entry reuses the
            ' maximum-test-load Other text, so both read the same.
            Select Case typeID
                Case PileSettlementAcceptance.TYPE_ELASTIC : Return "Elastic"
                Case PileSettlementAcceptance.TYPE_ICC_AC358 : Return "ICC AC358"
                Case PileSettlementAcceptance.TYPE_DAVISSON : Return "Davisson"
                Case PileSettlementAcceptance.TYPE_NYC_Helical_2011_011 : Return "NYC Helical 2011-011"
                Case PileSettlementAcceptance.TYPE_BUTLER_HOY : Return "Butler Hoy"
                Case PileSettlementAcceptance.TYPE_NOT_DEFINED : Return "Not Defined"

                Case PileSettlementAcceptance.TYPE_AASHTO : Return "AASHTO"
                Case PileSettlementAcceptance.TYPE_AASHTO_FDOT : Return "AASHTO/FDOT"
                Case PileSettlementAcceptance.TYPE_BOCA : Return "Boca"
                Case PileSettlementAcceptance.TYPE_BRINCH_HANSEN_80 : Return "Brinch Hansen 80%"
                Case PileSettlementAcceptance.TYPE_BRINCH_HANSEN_90 : Return "Brinch Hansen 90%"
                Case PileSettlementAcceptance.TYPE_CHIN : Return "Chin"
                Case PileSettlementAcceptance.TYPE_CURVATURE : Return "Curvature"
                Case PileSettlementAcceptance.TYPE_FDOT : Return "FDOT"
                Case PileSettlementAcceptance.TYPE_FULLER_HOY : Return "Fuller-Hoy"
                Case PileSettlementAcceptance.TYPE_FHWA : Return "FHWA"
                Case PileSettlementAcceptance.TYPE_HANSEN : Return "Hansen"
                Case PileSettlementAcceptance.TYPE_HOUSEL : Return "Housel"
                Case PileSettlementAcceptance.TYPE_LATERAL_LOAD : Return "Lateral Load"
                Case PileSettlementAcceptance.TYPE_LOG_LOG : Return "log-log"
                Case PileSettlementAcceptance.TYPE_MAZURKIEWICZ : Return "Mazurkiewicz"
                Case PileSettlementAcceptance.TYPE_MAXIMUM_CURVATURE : Return "Maximum Curvature"
                Case PileSettlementAcceptance.TYPE_MODIFIED_DAVISSON : Return "Modified Davisson Offset Limit"
                Case PileSettlementAcceptance.TYPE_MAXIMUM_LOAD : Return "Maximum Load"
                Case PileSettlementAcceptance.TYPE_NA : Return "NA"
                Case PileSettlementAcceptance.TYPE_OTHER : Return PileSettlementAcceptance.MaxLoadTestCriteriaDesc_OTH
                Case PileSettlementAcceptance.TYPE_PLUNGING : Return "Plunging"
                Case PileSettlementAcceptance.TYPE_SLOPE_TANGENT : Return "Slope Tangent"
                Case PileSettlementAcceptance.TYPE_TANGENT : Return "Tangent"
                Case PileSettlementAcceptance.TYPE_TERZAGHI_1_INCH : Return "Terzaghi - 1 inch"
                Case PileSettlementAcceptance.TYPE_10_PERCENT_PILE_DIAMETER : Return "10% Pile Diameter"
                Case PileSettlementAcceptance.TYPE_UNKNOWN : Return "Unknown/Not Specified"
                Case PileSettlementAcceptance.TYPE_USACE : Return "US Army Corps of Engineers"
                Case PileSettlementAcceptance.TYPE_VESIC : Return "Vesic"
                Case PileSettlementAcceptance.TYPE_DEBEER : Return "DeBeer"
                Case PileSettlementAcceptance.TYPE_DECOURT : Return "DeCourt"
                Case PileSettlementAcceptance.TYPE_DOUBLE_TANGENT : Return "Double Tangent"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Determines if a failure criteria is a legacy failure criteria
        ''' </summary>
        ''' <param name="typeID">The failure criteria type ID to check</param>
        ''' <returns>True if the criteria is a legacy criteria, False if it's from FHWA</returns>
        Public Shared Function IsLegacyFailureCriteria(ByVal typeID As Integer) As Boolean
            ' Exactly ten IDs are flagged. Every other ID, including the five with presets and any
            ' ID outside 0 to 36, returns False.
            Select Case typeID
                Case PileSettlementAcceptance.TYPE_AASHTO,
                     PileSettlementAcceptance.TYPE_AASHTO_FDOT,
                     PileSettlementAcceptance.TYPE_BOCA,
                     PileSettlementAcceptance.TYPE_CURVATURE,
                     PileSettlementAcceptance.TYPE_FDOT,
                     PileSettlementAcceptance.TYPE_FHWA,
                     PileSettlementAcceptance.TYPE_NA,
                     PileSettlementAcceptance.TYPE_SLOPE_TANGENT,
                     PileSettlementAcceptance.TYPE_TANGENT,
                     PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Converts a failure criteria code to its corresponding type ID
        ''' </summary>
        ''' <param name="code">The failure criteria code to convert</param>
        ''' <returns>The type ID for the given code, or -1 if not found</returns>
        Public Shared Function GetFailureCriteriaTypeFromCode(ByVal code As String) As Integer
            ' Trims and uppercases the input, so " da " and "Nyc_Helical" both match. A code
            ' outside the table returns -1.
            Select Case code.Trim().ToUpper()
                Case "ELASTIC" : Return PileSettlementAcceptance.TYPE_ELASTIC
                Case "ICC_AC358" : Return PileSettlementAcceptance.TYPE_ICC_AC358
                Case "DA" : Return PileSettlementAcceptance.TYPE_DAVISSON
                Case "NYC_HELICAL" : Return PileSettlementAcceptance.TYPE_NYC_Helical_2011_011
                Case "BUH" : Return PileSettlementAcceptance.TYPE_BUTLER_HOY
                Case "NONE" : Return PileSettlementAcceptance.TYPE_NOT_DEFINED

                Case "AA" : Return PileSettlementAcceptance.TYPE_AASHTO
                Case "AF" : Return PileSettlementAcceptance.TYPE_AASHTO_FDOT
                Case "BO" : Return PileSettlementAcceptance.TYPE_BOCA
                Case "BRH80" : Return PileSettlementAcceptance.TYPE_BRINCH_HANSEN_80
                Case "BRH90" : Return PileSettlementAcceptance.TYPE_BRINCH_HANSEN_90
                Case "CH" : Return PileSettlementAcceptance.TYPE_CHIN
                Case "CU" : Return PileSettlementAcceptance.TYPE_CURVATURE
                Case "FD" : Return PileSettlementAcceptance.TYPE_FDOT
                Case "FH" : Return PileSettlementAcceptance.TYPE_FULLER_HOY
                Case "FHWA" : Return PileSettlementAcceptance.TYPE_FHWA
                Case "HA" : Return PileSettlementAcceptance.TYPE_HANSEN
                Case "HO" : Return PileSettlementAcceptance.TYPE_HOUSEL
                Case "LL" : Return PileSettlementAcceptance.TYPE_LATERAL_LOAD
                Case "LOG" : Return PileSettlementAcceptance.TYPE_LOG_LOG
                Case "MAZ" : Return PileSettlementAcceptance.TYPE_MAZURKIEWICZ
                Case "MC" : Return PileSettlementAcceptance.TYPE_MAXIMUM_CURVATURE
                Case "MDA" : Return PileSettlementAcceptance.TYPE_MODIFIED_DAVISSON
                Case "ML" : Return PileSettlementAcceptance.TYPE_MAXIMUM_LOAD
                Case "NA" : Return PileSettlementAcceptance.TYPE_NA
                Case "OTHER" : Return PileSettlementAcceptance.TYPE_OTHER
                Case "PL" : Return PileSettlementAcceptance.TYPE_PLUNGING
                Case "ST" : Return PileSettlementAcceptance.TYPE_SLOPE_TANGENT
                Case "TA" : Return PileSettlementAcceptance.TYPE_TANGENT
                Case "TER" : Return PileSettlementAcceptance.TYPE_TERZAGHI_1_INCH
                Case "TP" : Return PileSettlementAcceptance.TYPE_10_PERCENT_PILE_DIAMETER
                Case PileSettlementAcceptance.MaxLoadTestCriteriaCode_UNK : Return PileSettlementAcceptance.TYPE_UNKNOWN
                Case "USACE" : Return PileSettlementAcceptance.TYPE_USACE
                Case "VE" : Return PileSettlementAcceptance.TYPE_VESIC
                Case "DEB" : Return PileSettlementAcceptance.TYPE_DEBEER
                Case "DEC" : Return PileSettlementAcceptance.TYPE_DECOURT
                Case "DT" : Return PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                Case Else : Return -1
            End Select
        End Function

        ''' <summary>
        ''' Validates if a string is a valid Failure Criteria code
        ''' </summary>
        ''' <param name="code">The failure criteria code to validate</param>
        ''' <returns>True if the code is valid, False otherwise</returns>
        Public Shared Function IsValidFailureCriteriaCode(ByVal code As String) As Boolean
            ' Valid exactly when the reverse lookup finds an ID; an empty or unknown code gives
            ' False.
            Return GetFailureCriteriaTypeFromCode(code) <> -1
        End Function

        ''' <summary>
        ''' Gets all available failure criteria codes as a list
        ''' </summary>
        ''' <returns>A list of all failure criteria codes</returns>
        Public Shared Function GetAllFailureCriteriaCodes() As List(Of String)
            ' All 37 IDs from 0 to 36 have codes, so the list holds 37 entries in ID order. The
            ' empty-string check only matters if an ID inside the range loses its case.
            Dim codes As New List(Of String)
            For i As Integer = PileSettlementAcceptance.TYPE_ELASTIC To PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                Dim code As String = GetFailureCriteriaCode(i)
                If Not String.IsNullOrEmpty(code) Then
                    codes.Add(code)
                End If
            Next
            Return codes
        End Function

        ''' <summary>
        ''' Gets all available failure criteria types with their codes and descriptions
        ''' </summary>
        ''' <returns>Dictionary with type ID as key and description as value</returns>
        Public Shared Function GetAllFailureCriteriaTypes() As Dictionary(Of Integer, String)
            ' The keys are the type IDs in ascending order. Adding the same ID twice would throw,
            ' which the single loop over distinct IDs rules out.
            Dim types As New Dictionary(Of Integer, String)
            For i As Integer = PileSettlementAcceptance.TYPE_ELASTIC To PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                Dim description As String = GetFailureCriteriaDescription(i)
                If Not String.IsNullOrEmpty(description) Then
                    types.Add(i, description)
                End If
            Next
            Return types
        End Function

        ''' <summary>
        ''' Gets all failure criteria types with their type IDs, codes, and descriptions for DataGridView/DataTable
        ''' </summary>
        ''' <returns>DataTable containing TypeID, Code, Description and IsLegacy columns</returns>
        Public Shared Function GetFailureCriteriaTypesAsDataTable() As DataTable
            Dim dt As New DataTable()
            dt.Columns.Add("TypeID", GetType(Integer))
            dt.Columns.Add("Code", GetType(String))
            dt.Columns.Add("Description", GetType(String))
            dt.Columns.Add("IsLegacy", GetType(Boolean))

            ' A row is added only when both code and description exist, so each of the 37 IDs
            ' gives one row carrying its legacy flag.
            For i As Integer = PileSettlementAcceptance.TYPE_ELASTIC To PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                Dim code As String = GetFailureCriteriaCode(i)
                Dim description As String = GetFailureCriteriaDescription(i)
                If Not String.IsNullOrEmpty(code) And Not String.IsNullOrEmpty(description) Then
                    dt.Rows.Add(i, code, description, IsLegacyFailureCriteria(i))
                End If
            Next

            Return dt
        End Function

        ''' <summary>
        ''' Gets a display string for a failure criteria type showing both code and description
        ''' </summary>
        ''' <param name="typeID">The failure criteria type ID</param>
        ''' <returns>A formatted string showing code and description</returns>
        Public Shared Function GetFailureCriteriaInfo(ByVal typeID As Integer) As String
            ' An unknown ID gives empty code and description, so the result is just " - ".
            Dim code As String = GetFailureCriteriaCode(typeID)
            Dim description As String = GetFailureCriteriaDescription(typeID)
            Return $"{code} - {description}"
        End Function

        ''' <summary>
        ''' Searches for failure criteria types based on partial description
        ''' </summary>
        ''' <param name="partialDesc">Partial description to search for</param>
        ''' <returns>List of matching failure criteria types as KeyValuePairs (TypeID, Description)</returns>
        Public Shared Function FindFailureCriteriaByDescription(ByVal partialDesc As String) As List(Of KeyValuePair(Of Integer, String))
            Dim matches As New List(Of KeyValuePair(Of Integer, String))
            ' The search is case-insensitive through ToLower on both sides. An empty or blank term
            ' matches every description, returning all 37 types.
            Dim searchTerm As String = partialDesc.Trim().ToLower()

            For i As Integer = PileSettlementAcceptance.TYPE_ELASTIC To PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                Dim description As String = GetFailureCriteriaDescription(i)
                If description.ToLower().Contains(searchTerm) Then
                    matches.Add(New KeyValuePair(Of Integer, String)(i, description))
                End If
            Next

            Return matches
        End Function

        ''' <summary>
        ''' Gets all legacy failure criteria types
        ''' </summary>
        ''' <returns>A list of legacy failure criteria type IDs</returns>
        Public Shared Function GetLegacyFailureCriteriaTypes() As List(Of Integer)
            Dim legacyTypes As New List(Of Integer)
            ' Returns the ten legacy IDs in ascending order.
            For i As Integer = PileSettlementAcceptance.TYPE_ELASTIC To PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                If IsLegacyFailureCriteria(i) Then
                    legacyTypes.Add(i)
                End If
            Next
            Return legacyTypes
        End Function

        ''' <summary>
        ''' Gets all non-legacy (FHWA) failure criteria types
        ''' </summary>
        ''' <returns>A list of non-legacy failure criteria type IDs</returns>
        Public Shared Function GetNonLegacyFailureCriteriaTypes() As List(Of Integer)
            Dim fhwaTypes As New List(Of Integer)
            ' The complement of the legacy list over 0 to 36: 27 IDs, including the five preset
            ' types.
            For i As Integer = PileSettlementAcceptance.TYPE_ELASTIC To PileSettlementAcceptance.TYPE_DOUBLE_TANGENT
                If Not IsLegacyFailureCriteria(i) Then
                    fhwaTypes.Add(i)
                End If
            Next
            Return fhwaTypes
        End Function
    End Class


End Module
