Partial Module MOD_SegmentalLining

    Partial Class SegmentalRingGenerator


        ''' <summary>
        ''' This one builds the start ring based on the given key and two counter segments 
        ''' Start ring is assumed to be the A1 segment (no reflection for this one)
        ''' </summary>
        Public Shared Function GenerateStartRingRectWithOneKeyTwoCounters(ByRef SG As List(Of SegmentalLining), ByRef D As Double, ByRef KEY_TAG As String, ByRef MAIN_TAG As String, ByRef COUNTER_TAG As String, ByRef COUNTER_TAG_END As String) As TunnelRingTemplate
            Dim MyRing As New TunnelRingTemplate(True)

            Dim K1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, KEY_TAG)
            Dim Al As SegmentalLining = SegmentalLining.ReturnFromTag(SG, MAIN_TAG)
            Dim B1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, COUNTER_TAG)
            Dim B2 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, COUNTER_TAG_END)


            Dim Th_k1 As Double = K1.THETA_DEG
            Dim Th_B1 As Double = B1.THETA_DEG
            Dim Th_B2 As Double = B2.THETA_DEG
            Dim Th_Al As Double = Al.THETA_DEG

            Dim TH_mid As Double = K1.THETA_DEG


            ' The Integer conversion rounds to nearest with ties to even, so the angles need not
            ' divide exactly. For example, key 22.5 with counters and main at 67.5 each gives (360
            ' - 157.5) / 67.5 = 3 main segments.
            Dim NumAngle As Integer = (360 - Th_B1 - Th_B2 - Th_k1) / Th_Al

            Dim CenterAng As Double = 0
            ' The key is centred on 0/360, so the first counter's centre sits half a key plus half
            ' a counter past zero. With 22.5 and 67.5 that is 45.
            CenterAng = TH_mid / 2 + Th_B1 / 2 ' near to Zero, start

            Dim SecB1 As New SegmentalLiningPositioned(True)
            SecB1.IsReversed = False
            SecB1.SectionTag = B1.TAG
            SecB1.THETA_REF = CenterAng
            SecB1.THETA = Th_B1
            SecB1.NAME = "B1"

            MyRing.SEGS.Add(SecB1)
            ' CenterAng now marks the end of B1. Each main segment advances it by half an angle
            ' before placing its centre and by half after.
            CenterAng += Th_B1 / 2

            If NumAngle > 0 Then
                For I As Integer = 1 To NumAngle
                    Dim sg1 As New SegmentalLiningPositioned(True)

                    CenterAng += Th_Al / 2
                    ' start center ang
                    sg1.THETA_REF = CenterAng

                    ' theta insert
                    sg1.THETA = Al.THETA_DEG
                    sg1.NAME = "A" & NumAngle

                    sg1.SectionTag = Al.TAG
                    CenterAng += Th_Al / 2

                    MyRing.SEGS.Add(sg1)
                Next
            End If

            Dim SecB2 As New SegmentalLiningPositioned(True)

            CenterAng += Th_B2 / 2
            SecB2.SectionTag = B2.TAG
            SecB2.THETA_REF = CenterAng
            SecB2.THETA = Th_B2
            SecB2.NAME = "B2"
            SecB2.IsReversed = False

            MyRing.SEGS.Add(SecB2)

            Dim K1Sec As New SegmentalLiningPositioned(True)
            ' The key is centred at 360, so it straddles the start of the ring and fills the gap
            ' left after B2. With the example angles B2 ends at 348.75, and the key covers 348.75
            ' to 371.25.
            CenterAng = 360
            K1Sec.SectionTag = K1.TAG
            K1Sec.THETA_REF = CenterAng
            K1Sec.THETA = TH_mid
            K1Sec.NAME = "C1"
            K1Sec.IsReversed = False

            MyRing.SEGS.Add(K1Sec)


            ' Indexes are resolved from tags only after every segment is added, so each
            ' SectionIndex points into SG as it stands on return.
            For Each S In MyRing.SEGS
                S.SectionIndex = SegmentalLining.ReturnIndexFromTag(SG, S.SectionTag)
            Next


            Return MyRing

        End Function
        ''' <summary>
        ''' This one builds the start ring based on the given key and two counter segments 
        ''' Start ring is assumed to be the A1 segment (no reflection for this one)
        ''' </summary>
        ''' <param name="SG">List of given Segmental lining types which will be modified to take into consideration the overall taper </param>
        ''' <param name="D">Used for scaling the tunnel</param>
        ''' <returns>A TunnelRingTemplate showing the arrangement of the segments. 
        ''' It is marked to be connected to unknown tunnel DX and constant or given taper DX along the tunnel path is correctly accounted</returns>
        Public Shared Function GenerateStartRingRectWithOneKeyTwoCountersQuickTapper(
            ByRef SG As List(Of SegmentalLining),
            ByRef D As Double,
            ByRef Tdx As Double,
            ByRef WidthDX As Double,
            ByRef MyI As ProjectInformation,
            ByRef TAPERtotalDX As Double,
            ByVal TaperType As Integer) As TunnelRingTemplate


            ' We create the sections on the fly this time
            Dim KeyLists As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 1, 1, SG, 0, WidthDX, Tdx)
            ' no special treatment is needed for the k1 segment

            Dim M1Lists As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 0, 0, SG, 0, WidthDX, Tdx)

            Dim B1Lists As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 2, 1, SG, 0, WidthDX, Tdx)

            Dim B2Lists As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 3, 1, SG, 0, WidthDX, Tdx)

            ' Now we define the main segment

            Dim SectionTAG_M1 As String = ""
            Dim SectionTAG_B1 As String = ""
            Dim SectionTAG_B2 As String = ""

            '##################################################################################################
            ' FLAT RING ENFORCED HERE IF THERE IS NO B1 A1 and B2  SEGMENTS

            If M1Lists.Count = 0 Then
                ' Returning here keeps M1Lists(0) from being read on an empty list.
                Return Nothing

            End If
            Dim SectionTAG_K1 As String

            ' SectionTAG_K1 takes the first category 0 match and is passed below as MAIN_TAG.
            ' SectionTAG_M1 takes the key match and is passed as KEY_TAG.
            SectionTAG_K1 = SG(M1Lists(0)).TAG

            ' The tapered ring needs all three matches (key, B1 and B2). If any one is missing,
            ' this falls back to a flat ring of the main segment alone.
            If KeyLists.Count > 0 And B1Lists.Count > 0 And B2Lists.Count > 0 Then
                SectionTAG_M1 = SG(KeyLists(0)).TAG
                SectionTAG_B1 = SG(B1Lists(0)).TAG
                SectionTAG_B2 = SG(B2Lists(0)).TAG

                '##################################################################################################

                Dim Promiss = GenerateStartRingRectWithOneKeyTwoCountersWithOveralTaperAndSections(SG, D, MyI, SectionTAG_M1, SectionTAG_K1, SectionTAG_B1, TAPERtotalDX, SectionTAG_B2, TaperType)

                Promiss.D = D
                Promiss.T = Tdx
                Promiss.Length = WidthDX
                ' A negative WidthDX means no width was given, so the first main segment's width
                ' is used instead.
                If WidthDX < 0 Then
                    Promiss.Length = SG(M1Lists(0)).width

                End If
                ' Length is scaled by ConvDX and kept to 4 decimals in both branches.
                Promiss.Length = Math.Round(Promiss.Length * MyI.ConvDX, 4)

                Return Promiss
            Else
                Dim Promiss = GenerateStartRingRectWithOnlyOneSection(SG, D, SectionTAG_K1)

                Promiss.D = D
                Promiss.T = Tdx
                Promiss.Length = WidthDX
                If WidthDX < 0 Then
                    Promiss.Length = SG(M1Lists(0)).width

                End If
                Promiss.Length = Math.Round(Promiss.Length * MyI.ConvDX, 4)

                Return Promiss

            End If


        End Function
        ''' <summary>
        ''' This one builds the start ring based on the given key and two counter segments 
        ''' Start ring is assumed to be the A1 segment (no reflection for this one)
        ''' </summary>
        ''' <param name="SG">List of given Segmental lining types which will be modified to take into consideration the overall taper </param>
        ''' <param name="D">Used for scaling the tunnel</param>
        ''' <returns>A TunnelRingTemplate showing the arrangement of the segments. 
        ''' It is marked to be connected to unknown tunnel DX and constant or given taper DX along the tunnel path is correctly accounted</returns>
        Public Shared Function GenerateStartRingRectWithOneKeyTwoCountersQuickTapper(ByRef SG As List(Of SegmentalLining), ByRef D As Double, ByRef Tdx As Double,
                                                                                     ByRef MyI As ProjectInformation, ByRef TunnelData As TunnelSegmentSectionHolder, ByRef MyBOLTS As List(Of Bolt)) As TunnelRingTemplate


            ' Define parameters
            Dim TaperDX As Double = 0.4

            Dim TaperType As Integer = 1
            Dim WidthDX As Double = 1.4 * MyI.ConvLD
            Dim BoltDiamDX As Double = 2.54

            ' SI overrides all three defaults, and its WidthDX is not multiplied by ConvLD.
            If MyI.UnitSystem = UnitSystemTypes.uSI Then
                TaperDX = 12
                WidthDX = 54
                BoltDiamDX = 1
            End If


            ' see if the panel is already listed there it not mak eone and update the list
            Dim PanelExsits As Boolean = False

            If Not (TunnelData.PANELS.Count = 0) Then
                For I As Integer = 0 To TunnelData.PANELS.Count - 1
                    ' Panels are matched by radius at 3 decimals. Because of the Exit For, only
                    ' the first panel with a matching radius is examined.
                    If Math.Round(TunnelData.PANELS(I).r, 3) = Math.Round(0.5 * D, 3) Then

                        ' Make sure all the ideal sections needed au tapper are there

                        '#####1#####################################
                        Dim KeyListsT As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 1, 1, SG, 0, WidthDX, Tdx)

                        ' no special treatment is needed for the k1 segment

                        Dim M1Lists As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 0, 0, SG, 0, WidthDX, Tdx)

                        Dim B1Lists As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 2, 1, SG, 0, WidthDX, Tdx)

                        Dim B2Lists As List(Of Integer) = SegmentalLining.MatchBasedOnCategoryAndShape(D, 3, 1, SG, 0, WidthDX, Tdx)
                        '####1#############################################################
                        If KeyListsT.Count > 0 And B1Lists.Count > 0 And B2Lists.Count > 0 Then
                            ' This is set only when SG already holds key, B1 and B2 matches for
                            ' this diameter and width. The main segment match is not required
                            ' here, and the panel is inspected only through its radius.
                            PanelExsits = True
                        End If
                        Exit For

                    End If
                Next
            End If


            If PanelExsits = False Then
                Dim DevAng As Double = 67.5


                ' New panels are appended to TunnelData.PANELS, and this call does not take SG.
                Dim NewRingSet As List(Of SegmentalLining) = GenerateSegmentalRingsAndJoints(TunnelData, 0, D, Tdx, MOD_3D_Project.Project3D.GeneralInfo, DevAng, WidthDX)
                If NewRingSet.Count = 0 Then
                    ' An empty ring set stops here, before any ring is built.
                    Return Nothing

                Else
                    TunnelData.PANELS.AddRange(NewRingSet)
                End If
            End If


            Dim OutMain = GenerateStartRingRectWithOneKeyTwoCountersQuickTapper(SG, D, Tdx, WidthDX, MyI, TaperDX, TaperType)
            If OutMain Is Nothing Then
                Return Nothing
            End If
            '#####1#####################################################
            For Each B In MyBOLTS
                ' The first bolt whose diameter matches BoltDiamDX at RoundDX decimals is used.
                ' With no match, MyBolt keeps the value it already had.
                If Math.Round(B.Diam, MyI.RoundDX) = Math.Round(BoltDiamDX, MyI.RoundDX) Then
                    OutMain.MyBolt = B.Clone
                    Exit For
                End If
            Next


            OutMain.BoltAngleDEG = 30
            '#####2#####################################################
            If OutMain.TAG = "" Then
                OutMain.TAG = TunnelRingTemplate.GetNextTag
            End If

            Return OutMain

        End Function
        ''' <summary>
        ''' This one builds the start ring based on the given key and two counter segments 
        ''' Start ring is assumed to be the A1 segment (no reflection for this one)
        ''' </summary>
        ''' <param name="SG">List of given Segmental lining types which will be modified to take into consideration the overall taper </param>
        ''' <param name="D">Used for scaling the tunnel</param>
        ''' <param name="KEY_TAG">tag of the fist key segment</param>
        ''' <param name="MAIN_TAG">tag of the main lining segments. Multiple copies fo this ses will be generated</param>
        ''' <param name="COUNTER_TAG">Tag of the perfect fit counter and the first type of asymetrical counter used to start the ring segments</param>
        ''' <param name="COUNTER_TAG_END">Tag of the second type of asymetrical counter used to end the ring</param>
        ''' <returns>A TunnelRingTemplate showing the arrangement of the segments. 
        ''' It is marked to be connected to unknown tunnel DX and constant or given taper DX along the tunnel path is correctly accounted</returns>
        Public Shared Function GenerateStartRingRectWithOneKeyTwoCountersWithOveralTaperAndSections(ByRef SG As List(Of SegmentalLining), ByRef D As Double, ByRef MyI As ProjectInformation, ByRef KEY_TAG As String, ByRef MAIN_TAG As String, ByRef COUNTER_TAG As String, ByRef TaperTotalDX As Double, ByRef COUNTER_TAG_END As String, ByRef TAPERTYPE As Integer) As TunnelRingTemplate
            Dim MyRing As New TunnelRingTemplate(True)

            Dim K1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, KEY_TAG)
            Dim Al As SegmentalLining = SegmentalLining.ReturnFromTag(SG, MAIN_TAG)
            Dim B1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, COUNTER_TAG)
            Dim B2 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, COUNTER_TAG_END)
            '' Holds the starting angles of the sections

            Dim Th_B1 As Double = K1.THETA_DEG
            ' Both counters use B1's angle, and Th_B1 holds the key angle, so NumAngle is (360 -
            ' 2·B1 - key) / main.
            Dim Th_Bt As Double = B1.THETA_DEG
            '' This one should be counters 
            Dim Th_B2 As Double = B1.THETA_DEG

            Dim Th_Al As Double = Al.THETA_DEG
            '' K1 Is the key segment
            Dim TH_mid As Double = K1.THETA_DEG

            Dim NumAngle As Integer = (360 - Th_Bt - Th_B2 - Th_B1) / Th_Al

            Dim CenterAng As Double = 0
            CenterAng = TH_mid / 2 + Th_Bt / 2 ' near to Zero, start

            Dim SecBt As New SegmentalLiningPositioned(True)
            SecBt.IsReversed = False
            SecBt.SectionTag = B1.TAG
            SecBt.THETA_REF = CenterAng
            SecBt.THETA = Th_Bt
            SecBt.NAME = "BLT"

            MyRing.SEGS.Add(SecBt)
            CenterAng += Th_Bt / 2

            If NumAngle > 0 Then
                For I As Integer = 1 To NumAngle
                    Dim sg1 As New SegmentalLiningPositioned(True)

                    CenterAng += Th_Al / 2
                    ' start center ang
                    sg1.THETA_REF = CenterAng

                    ' theta insert
                    sg1.THETA = Al.THETA_DEG
                    sg1.NAME = "AT" & NumAngle

                    sg1.SectionTag = Al.TAG
                    CenterAng += Th_Al / 2

                    MyRing.SEGS.Add(sg1)
                Next
            End If

            Dim SecBt2 As New SegmentalLiningPositioned(True)
            CenterAng += Th_Bt / 2
            SecBt2.SectionTag = B2.TAG
            SecBt2.THETA_REF = CenterAng
            SecBt2.THETA = Th_Bt
            SecBt2.NAME = "BRT"
            SecBt2.IsReversed = False


            MyRing.SEGS.Add(SecBt2)

            Dim K1Sec As New SegmentalLiningPositioned(True)

            K1Sec.SectionTag = K1.TAG
            CenterAng = 360
            K1Sec.THETA_REF = CenterAng
            K1Sec.THETA = TH_mid
            K1Sec.NAME = "C1T"
            K1Sec.IsReversed = False


            MyRing.SEGS.Add(K1Sec)

            ' now tapper all the sections so that each new DX is within the allowance

            Dim DXtoBeTapered As Double = TaperTotalDX
            ' The radius cancels out of a, b and c (DXtoBeTapered * RadCenter * cos / RadCenter),
            ' so it only matters when it is zero: a D or ConvDX of zero makes every width NaN.
            Dim RadCenter As Double = D * MyI.ConvDX / 2
            ' Every tapered segment starts from the key's width, not from its own width.
            Dim CurChordGlobal As Double = K1.width

            For Each PosSeg In MyRing.SEGS
                Dim Ang1 = Mod_Math.RAD(PosSeg.THETA1 + 90)
                Dim Ang12 = Mod_Math.RAD(PosSeg.THETA_REF + 90)
                Dim Ang2 = Mod_Math.RAD(PosSeg.THETA2 + 90)
                Dim cosA As Double = RadCenter * Math.Cos(Ang1)
                Dim cosA2 As Double = RadCenter * Math.Cos(Ang12)
                Dim cosAe As Double = RadCenter * Math.Cos(Ang2)
                Dim a As Double
                Dim b As Double
                Dim c As Double
                ' cos(θ + 90°) is -sin θ, so the width drops by TaperTotalDX at 90° and grows by
                ' it at 270°, and it is unchanged at 0° and 180°. For example, with width 1.5,
                ' taper 0.04, and ends and centre at 0, 45 and 90, a is 1.5, b is 1.47172 and c is
                ' 1.46.
                a = CurChordGlobal + DXtoBeTapered * cosA / RadCenter
                c = CurChordGlobal + DXtoBeTapered * cosAe / RadCenter
                b = CurChordGlobal + DXtoBeTapered * cosA2 / RadCenter

                'now we generate the required section
                Dim SecOut = New SegmentalLining(False)
                SecOut = SegmentalLining.ReturnFromTag(SG, PosSeg.SectionTag).Clone(True)
                SecOut.TAPER_CIRCUMFERANCE_TYPE = TAPERTYPE
                ' Each taper is half the difference from the centre width. In that example
                ' LeftTaper is 0.01414 and RightTaper is -0.00586.
                Dim LeftTaper As Double = Math.Round((a - b) / 2, MyI.RoundDX + 1)
                Dim RightTaper As Double = Math.Round((c - b) / 2, MyI.RoundDX + 1)

                SecOut.taperLongStart = LeftTaper
                SecOut.taperLongEnd = RightTaper
                SecOut.width = b
                SecOut.CenterOffsetFromStart = b / 2

                ' See if there is any matching sections.
                Dim IsR As Boolean = False
                ' The search includes sections appended earlier in this loop, so a later segment
                ' with the same tapers, possibly reversed, reuses them instead of adding a
                ' duplicate.
                Dim IndexT As Integer = SegmentalLining.FindMatchingSectionForTapers(SecOut, SG, IsR)
                If IndexT >= 0 Then
                    ' update the section info
                    PosSeg.SectionTag = SG(IndexT).TAG
                    PosSeg.SectionIndex = IndexT
                    PosSeg.IsReversed = IsR

                Else
                    ' add the extra String 
                    SecOut.Name = SecOut.Name & " TAPPERED" & SG.Count + 2

                    ' add the new section
                    SecOut.TAG = SegmentalLining.GetNextTag
                    SG.Add(SecOut)
                    ' update the section info in this ring
                    PosSeg.SectionTag = SecOut.TAG
                    ' After Add, the new section is the last entry in SG.
                    PosSeg.SectionIndex = SG.Count - 1
                    PosSeg.IsReversed = False
                End If
            Next

            For Each SEG In MyRing.SEGS
                SEG.SectionIndex = SegmentalLining.ReturnIndexFromTag(SG, SEG.SectionTag)

            Next
            Return MyRing

        End Function
        ''' <summary>
        ''' This one builds the start ring from copies of a single main segment 
        ''' Start ring is assumed to be the A1 segment (no reflection for this one)
        ''' </summary>
        ''' <param name="SG">List of given Segmental lining types</param>
        ''' <param name="D">Used for scaling the tunnel</param>
        ''' <param name="MAIN_TAG">tag of the main lining segments. Multiple copies fo this ses will be generated</param>
        ''' <returns>A TunnelRingTemplate showing the arrangement of the segments.</returns>
        Public Shared Function GenerateStartRingRectWithOnlyOneSection(ByRef SG As List(Of SegmentalLining), ByRef D As Double, ByRef MAIN_TAG As String) As TunnelRingTemplate
            Dim MyRing As New TunnelRingTemplate(True)

            Dim A1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, MAIN_TAG)


            Dim Th_Al As Double = A1.THETA_DEG
            ' With 60 this gives 6 copies. With 50 it gives 7 copies covering 350 degrees. An
            ' angle of zero makes the division Infinity, and the conversion to Integer then throws
            ' an OverflowException.
            Dim NumAngle As Integer = (360) / Th_Al

            Dim CenterAng As Double = 0
            ' With the extra half step inside the loop, the first centre lands at Th_Al. With 60
            ' the centres are 60, 120, ..., 360.
            CenterAng += Th_Al / 2


            If NumAngle > 0 Then
                For I As Integer = 1 To NumAngle
                    Dim sg1 As New SegmentalLiningPositioned(True)

                    CenterAng += Th_Al / 2
                    sg1.THETA_REF = CenterAng

                    sg1.THETA = A1.THETA_DEG
                    sg1.NAME = "A" & NumAngle

                    sg1.SectionTag = A1.TAG
                    MyRing.SEGS.Add(sg1)
                    CenterAng += Th_Al / 2
                Next
            End If
            ' This needs at least one segment, because a NumAngle of 0 leaves SEGS empty and
            ' LastIndex at -1.
            Dim LastIndex As Integer = MyRing.SEGS.Count - 1
            If MyRing.SEGS(LastIndex).THETA >= 360 Then
                MyRing.SEGS(LastIndex).THETA -= 360
            End If


            For Each S In MyRing.SEGS
                S.SectionIndex = SegmentalLining.ReturnIndexFromTag(SG, S.SectionTag)
            Next


            Return MyRing

        End Function
        ''' <summary>
        ''' This one builds the start ring based on the given key and two counter segments 
        ''' Start ring is assumed to be the A1 segment (no reflection for this one)
        ''' </summary>
        ''' <param name="SG">List of given Segmental lining types which will be modified to take into consideration the overall taper </param>
        ''' <param name="D">Used for scaling the tunnel</param>
        ''' <param name="KEY_TAG">tag of the fist key segment</param>
        ''' <param name="MAIN_TAG">tag of the main lining segments. Multiple copies fo this ses will be generated</param>
        ''' <param name="COUNTER_TAG">Tag of the perfect fit counter and the first type of asymetrical counter used to start the ring segments</param>
        ''' <param name="COUNTER_TAG_END">Tag of the second type of asymetrical counter used to end the ring</param>
        ''' <returns>A TunnelRingTemplate showing the arrangement of the segments. 
        ''' It is marked to be connected to unknown tunnel DX and constant or given taper DX along the tunnel path is correctly accounted</returns>
        Public Shared Function GenerateStartRingRectWithOneKeyTwoCountersWithVerticalTaperAndSections(ByRef SG As List(Of SegmentalLining), ByRef D As Double, ByRef MyI As ProjectInformation, ByRef TRINGDX As Double, ByRef KEY_TAG As String, ByRef MAIN_TAG As String, ByRef COUNTER_TAG As String, ByRef TaperTotalDX As Double, ByRef COUNTER_TAG_END As String, ByRef TAPERTYPE As Integer, Optional ByVal Ldx As Double = -1) As TunnelRingTemplate
            Dim MyRing As New TunnelRingTemplate(True)
            Dim AngPreferred As Double = 67.5

            Dim K1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, KEY_TAG)
            ' Missing tags are generated on the spot: the key at 22.5 degrees and the other
            ' segments at AngPreferred, 67.5.
            If K1 Is Nothing Then
                K1 = GenerateKeySegmentQuick(D, TRINGDX, MyI, 22.5, Ldx)
            End If

            Dim Al As SegmentalLining = SegmentalLining.ReturnFromTag(SG, MAIN_TAG)
            If Al Is Nothing Then
                Al = GeneraterMainSegmentQuick(D, TRINGDX, MyI, AngPreferred, Ldx)
            End If
            Dim B1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, COUNTER_TAG)
            If B1 Is Nothing Then
                ' The counters are generated from K1.taperOffsetRight, so K1 must be resolved or
                ' generated before them.
                B1 = GenerateCounterSegmentOneSide(D, TRINGDX, MyI, AngPreferred, K1.taperOffsetRight, Ldx)
            End If
            Dim B2 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, COUNTER_TAG_END)
            If B2 Is Nothing Then
                B2 = GenerateCounterSegmentOneSideMirror(D, TRINGDX, MyI, AngPreferred, K1.taperOffsetRight, Ldx)
            End If

            Dim Th_B1 As Double = K1.THETA_DEG
            Dim Th_Bt As Double = B1.THETA_DEG
            '' This one should be counters 
            Dim Th_B2 As Double = B1.THETA_DEG

            Dim Th_Al As Double = Al.THETA_DEG
            Dim TH_mid As Double = K1.THETA_DEG

            Dim NumAngle As Integer = (360 - Th_Bt - Th_B2 - Th_B1) / Th_Al

            ' Generated segments are not in SG, so the clones below are looked up in SG2, which
            ' holds exactly the four segments used here.
            Dim SG2 As New List(Of SegmentalLining)
            SG2.Add(K1)
            SG2.Add(Al)
            SG2.Add(B1)
            SG2.Add(B2)

            Dim CenterAng As Double = 0
            CenterAng = TH_mid / 2 + Th_Bt / 2 ' near to Zero, start

            Dim SecBt As New SegmentalLiningPositioned(True)
            SecBt.IsReversed = False
            SecBt.SectionTag = B1.TAG
            SecBt.THETA_REF = CenterAng
            SecBt.THETA = Th_Bt
            SecBt.NAME = "BLT"

            MyRing.SEGS.Add(SecBt)
            CenterAng += Th_Bt / 2

            If NumAngle > 0 Then
                For I As Integer = 1 To NumAngle
                    Dim sg1 As New SegmentalLiningPositioned(True)

                    CenterAng += Th_Al / 2
                    ' start center ang
                    sg1.THETA_REF = CenterAng

                    ' theta insert
                    sg1.THETA = Al.THETA_DEG
                    sg1.NAME = "AT" & NumAngle

                    sg1.SectionTag = Al.TAG
                    CenterAng += Th_Al / 2

                    MyRing.SEGS.Add(sg1)
                Next
            End If

            Dim SecBt2 As New SegmentalLiningPositioned(True)
            CenterAng += Th_Bt / 2
            SecBt2.SectionTag = B2.TAG
            SecBt2.THETA_REF = CenterAng
            SecBt2.THETA = Th_Bt
            SecBt2.NAME = "BRT"
            SecBt2.IsReversed = False


            MyRing.SEGS.Add(SecBt2)

            Dim K1Sec As New SegmentalLiningPositioned(True)

            K1Sec.SectionTag = K1.TAG
            CenterAng = 360
            K1Sec.THETA_REF = CenterAng
            K1Sec.THETA = TH_mid
            K1Sec.NAME = "C1T"
            K1Sec.IsReversed = False


            MyRing.SEGS.Add(K1Sec)

            ' Taper all the sections so that each new DX is within the allowance

            Dim DXtoBeTapered As Double = TaperTotalDX / 2
            Dim radLD As Double = D * MyI.ConvLD / 2
            Dim CurChordGlobal As Double = K1.width

            For Each PosSeg In MyRing.SEGS
                Dim Ang1 = Mod_Math.RAD(PosSeg.THETA1 + 90)
                Dim Ang12 = Mod_Math.RAD(PosSeg.THETA_REF + 90)
                Dim Ang2 = Mod_Math.RAD(PosSeg.THETA2 + 90)
                Dim cosA As Double = radLD * Math.Sin(Ang1)
                Dim cosA2 As Double = radLD * Math.Sin(Ang12)
                Dim cosAe As Double = radLD * Math.Sin(Ang2)
                Dim a As Double
                Dim b As Double
                Dim c As Double
                a = CurChordGlobal - DXtoBeTapered * cosA / radLD
                c = CurChordGlobal - DXtoBeTapered * cosAe / radLD
                ' For example, with width 1.5, total taper 0.08, and ends and centre at 0, 45 and
                ' 90, a is 1.46, b is 1.47172 and c is 1.5.
                b = CurChordGlobal - DXtoBeTapered * cosA2 / radLD

                'now we generate the required section
                Dim SecOut = New SegmentalLining(False)
                SecOut = SegmentalLining.ReturnFromTag(SG2, PosSeg.SectionTag).Clone(True)
                Dim IsSectionExactTaperedTypeB As Boolean = False
                ' A category 1 section counts as exact type B only when its two end widths agree
                ' at 4 decimals. All other categories always count.
                If SecOut.Category = 1 Then
                    SecOut.TAPER_CIRCUMFERANCE_TYPE = TAPERTYPE
                    If Math.Round(a, 4) = Math.Round(c, 4) Then
                        IsSectionExactTaperedTypeB = True
                    End If
                Else
                    SecOut.TAPER_CIRCUMFERANCE_TYPE = TAPERTYPE
                    IsSectionExactTaperedTypeB = True
                End If


                ' These differences are not halved, unlike in the overall taper. The example gives
                ' LeftTaper -0.01172 and RightTaper 0.02828.
                Dim LeftTaper As Double = Math.Round(a - b, MyI.RoundDX + 1)
                Dim RightTaper As Double = Math.Round(c - b, MyI.RoundDX + 1)

                SecOut.taperLongStart = LeftTaper
                SecOut.taperLongEnd = RightTaper
                SecOut.width = b

                ' See if there is any matching sections.
                Dim IsR As Boolean = False
                ' Matches are searched in SG, not SG2, and new sections are added to SG.
                Dim IndexT As Integer = SegmentalLining.FindMatchingSectionForTapers(SecOut, SG, IsR)
                If IndexT >= 0 Then
                    ' update the section info
                    PosSeg.SectionTag = SG(IndexT).TAG
                    PosSeg.SectionIndex = IndexT
                    PosSeg.IsReversed = IsR

                Else
                    ' add the extra String 
                    If IsSectionExactTaperedTypeB Then
                        ' An empty name becomes "O" before the suffix is appended.
                        If SecOut.Name = "" Then
                            SecOut.Name = "O"
                        End If
                        SecOut.Name = SecOut.Name & " TAPPERED" & SG.Count + 2
                    Else
                        SecOut.Name = SecOut.Name & SG.Count + 2

                    End If


                    ' add the new section
                    SecOut.TAG = SegmentalLining.GetNextTag
                    ' The centre offset is half the key width, and it is set only on newly added
                    ' sections.
                    SecOut.CenterOffsetFromStart = K1.width / 2
                    SG.Add(SecOut)
                    ' update the section info in this ring
                    PosSeg.SectionTag = SecOut.TAG
                    PosSeg.SectionIndex = SG.Count - 1
                    PosSeg.IsReversed = False
                End If
            Next

            For Each SEG In MyRing.SEGS
                SEG.SectionIndex = SegmentalLining.ReturnIndexFromTag(SG, SEG.SectionTag)

            Next
            Return MyRing

        End Function
        ''' <summary>
        ''' This one builds the start ring from copies of a single rhombus segment 
        ''' Start ring is assumed to be the A1 segment (no reflection for this one)
        ''' </summary>
        ''' <param name="SG">List of given Segmental lining types which will be modified to take into consideration the overall taper </param>
        ''' <param name="D">Used for scaling the tunnel</param>
        ''' <param name="MAIN_TAG">tag of the main lining segments. Multiple copies fo this ses will be generated</param>
        ''' <returns>A TunnelRingTemplate showing the arrangement of the segments. 
        ''' It is marked to be connected to unknown tunnel DX and constant or given taper DX along the tunnel path is correctly accounted</returns>
        Public Shared Function GenerateStartRingRectWithRhombusVerticalTaperAndSections(ByRef SG As List(Of SegmentalLining), ByRef D As Double, ByRef MyI As ProjectInformation, ByRef TRINGDX As Double, ByRef MAIN_TAG As String, ByRef TaperTotalDX As Double, ByRef TAPERTYPE As Integer, Optional AngPreferred As Double = 60, Optional ByVal Ldx As Double = -1) As TunnelRingTemplate
            Dim MyRing As New TunnelRingTemplate(True)

            Dim A1 As SegmentalLining = SegmentalLining.ReturnFromTag(SG, MAIN_TAG)
            If A1 Is Nothing Then
                ' A missing rhombus segment is generated from the preferred angle and the total
                ' taper.
                A1 = GenerateRhombusSegmentOneSideQuick(D, TRINGDX, MyI, AngPreferred, TaperTotalDX, Ldx)
            End If


            Dim Th_Al As Double = A1.THETA_DEG
            Dim NumAngle As Integer = (360) / Th_Al

            ' SG2 lets a generated A1 be found by its tag even though it is not in SG.
            Dim SG2 As New List(Of SegmentalLining)
            SG2.Add(A1)


            ' Starting half a segment back puts the first centre at 0. With 60 the centres are 0,
            ' 60, ..., 300.
            Dim Ang As Double = -Th_Al / 2
            If NumAngle > 0 Then
                For I As Integer = 1 To NumAngle
                    Dim sg1 As New SegmentalLiningPositioned(True)
                    Ang += Th_Al / 2
                    ' start center ang
                    sg1.THETA_REF = Ang

                    ' theta insert
                    sg1.THETA = A1.THETA_DEG
                    sg1.NAME = "AT" & NumAngle

                    sg1.SectionTag = A1.TAG
                    Ang += Th_Al / 2
                    MyRing.SEGS.Add(sg1)

                Next
            End If
            ' Taper modification for rhombus


            ' now tapper all the sections so that each new DX is within the allowance

            Dim DXtoBeTapered As Double = TaperTotalDX / 2
            Dim radLD As Double = D * MyI.ConvLD / 2
            Dim CurChordGlobal As Double = A1.width

            For Each PosSeg In MyRing.SEGS
                Dim Ang1 = Mod_Math.RAD(PosSeg.THETA1 + 90)
                Dim Ang12 = Mod_Math.RAD(PosSeg.THETA_REF + 90)
                Dim Ang2 = Mod_Math.RAD(PosSeg.THETA2 + 90)
                Dim cosA As Double = radLD * Math.Sin(Ang1)
                Dim cosA2 As Double = radLD * Math.Sin(Ang12)
                Dim cosAe As Double = radLD * Math.Sin(Ang2)
                Dim a As Double
                Dim b As Double
                Dim c As Double
                a = CurChordGlobal - DXtoBeTapered * cosA / radLD
                c = CurChordGlobal - DXtoBeTapered * cosAe / radLD
                b = CurChordGlobal - DXtoBeTapered * cosA2 / radLD

                'now we generate the required section
                Dim SecOut = New SegmentalLining(False)
                SecOut = SegmentalLining.ReturnFromTag(SG2, PosSeg.SectionTag).Clone(True)
                Dim IsSectionExactTaperedTypeB As Boolean = False

                SecOut.TAPER_CIRCUMFERANCE_TYPE = TAPERTYPE
                ' Every rhombus section is treated as exact type B, so a newly added one always
                ' gets " TAPPERED" in its name.
                IsSectionExactTaperedTypeB = True


                Dim LeftTaper As Double = Math.Round(a - b, MyI.RoundDX + 1)
                Dim RightTaper As Double = Math.Round(c - b, MyI.RoundDX + 1)

                SecOut.taperLongStart = LeftTaper
                SecOut.taperLongEnd = RightTaper
                SecOut.width = b

                ' See if there is any matching sections.
                Dim IsR As Boolean = False
                Dim IndexT As Integer = SegmentalLining.FindMatchingSectionForTapers(SecOut, SG, IsR)
                If IndexT >= 0 Then
                    ' update the section info
                    PosSeg.SectionTag = SG(IndexT).TAG
                    PosSeg.SectionIndex = IndexT
                    PosSeg.IsReversed = IsR

                Else
                    ' add the extra String 
                    If IsSectionExactTaperedTypeB Then
                        If SecOut.Name = "" Then
                            SecOut.Name = "O"
                        End If
                        SecOut.Name = SecOut.Name & " TAPPERED" & SG.Count + 2
                    Else
                        SecOut.Name = SecOut.Name & SG.Count + 2

                    End If


                    ' add the new section
                    SecOut.TAG = SegmentalLining.GetNextTag
                    ' The centre offset is half of A1's width, and it is set only on newly added
                    ' sections.
                    SecOut.CenterOffsetFromStart = A1.width / 2
                    SG.Add(SecOut)
                    ' update the section info in this ring
                    PosSeg.SectionTag = SecOut.TAG
                    PosSeg.SectionIndex = SG.Count - 1
                    PosSeg.IsReversed = False
                End If
            Next

            For Each SEG In MyRing.SEGS
                SEG.SectionIndex = SegmentalLining.ReturnIndexFromTag(SG, SEG.SectionTag)

            Next
            Return MyRing

        End Function


    End Class

End Module
