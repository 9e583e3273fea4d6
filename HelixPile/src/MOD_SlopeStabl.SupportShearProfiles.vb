' Computes, for each active pile of a design section, a profile of how much shear the pile can
' carry at stepped depths, and reads that profile where the pile crosses the sliding surface.
' SetSupportElementShearProfiles picks a boring for each active pile and fills
' SupportElemShearProfiles through SetSupportElementShearProfile, which runs a pushover analysis
' at each depth. TshearSupportElementPile then uses IntersectsLine to find the crossing depth and
' looks it up in one of those profiles. Further members sum seismic slice forces and check slice
' geometry.
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface


        Public Function TshearSupportElementPile( _
            ByRef SP As SupportElement, _
            ByRef MyN As Integer, _
            ByRef DS As DesignSection, ByRef DR_Side As Integer, _
            ByRef S As SlidingSurface, ByRef SL As SlopeSearch, ByRef SLP As SlopePoint, _
            ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef tempUserCode As General_SoilCode, _
            ByRef iSlice As Integer, ByRef SVPROF As SupportElementShearProfile _
            )

            'TASTE:
            'changed shear force at each depth in pile TO SUPPORT THE SOIL MASS.
            'UP UNTIL tSLICE shear force should be determined from balance of Tult in 


            iSlice = -1
            Dim intX As Double = 0
            Dim intZ As Double = 0
            ' iSlice is reset to -1 first, so a miss leaves it at -1 and the function returns 0.
            If S.IntersectsLine(intX, intZ, SP.x1, SP.z1, SP.x2, SP.z2, iSlice) Then

                Dim Xa As Double = 0
                'here we find depth at tension crack:
                Dim depthCrack As Double = Math.Sqrt((SP.x1 - intX) ^ 2 + (SP.z1 - intZ) ^ 2)
                ' When the crack depth lies past the profile's last station, the else branch
                ' passes the last profile point and a value of 0 at the full pile length to
                ' Find_VALinBetweenX.
                If Find_VALatX(SVPROF.depth, SVPROF.Fx, depthCrack, Xa, 0) Then
                    Return Xa
                Else
                    Dim DepthEND As Double = Math.Sqrt((SP.x1 - SP.x2) ^ 2 + (SP.z1 - SP.z2) ^ 2)
                    Dim lastIND As Integer = SVPROF.depth.GetUpperBound(0)
                    Dim sc As Double = Find_VALinBetweenX(depthCrack, SVPROF.depth(lastIND), SVPROF.Fx(lastIND), DepthEND, 0)
                    Return sc
                End If
            End If

            Return 0.0

        End Function

        Public Function IntersectsLine(ByRef xInt As Double, ByRef zInt As Double, _
            ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef iSlice As Integer) As Boolean

            'looks for the line that transverses this line:
            Dim i As Integer = -1
            ' Slices are scanned in array order, and the first slice whose base segment crosses
            ' the given segment wins, so later crossings are ignored.
            For Each SL As SlopeSlice In Slices
                i += 1
                If LineSegmentsIntesect(SL.Xs1, SL.Zs1, SL.Xs2, SL.Zs2, x1, y1, x2, y2, xInt, zInt) Then
                    iSlice = i
                    Return True
                End If
            Next
            iSlice = -1
            Return False

        End Function

        Public Sub SetSupportElementShearProfiles(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef P3 As Project3D_Deep)
            ' Only active piles get profiles, so list positions need not match positions in
            ' DS.SupportElements.
            Me.SupportElemShearProfiles.Clear()

            If DS.SupportElements.Count = 0 Then
                Exit Sub
            End If

            ' Depth step is 5 in US units and 2 in any later unit system.
            Dim depthSTP As Double = 5
            If DS.ProjectInfo.UnitSystem > GlobalUnitSystem.US Then
                depthSTP = 2
            End If

            For Each SEl As SupportElement In DS.SupportElements
                Dim TempSEPR As New MOD_SlopeStabl.SupportElementShearProfile

                If SEl.IsActive(MyN) And SEl.Type = SupportElementType.Pile Then

                    Dim MyBoring As New Boring(False, False)
                    MyBoring = DS.BoringAtX(SEl.x1, MyN, MySoils, P3.Borings, P3, True)

                    'Fixing large glitches in EL from addition of Soil zones and or custom soil lines
                    If DS.UseCustomLineMode = True Or DS.SoilZones.Count > 0 Then
                        ' Starts at 1, so the first layer's EL is left unrounded.
                        For i As Integer = 1 To MyBoring.MyLayers.Count - 1
                            MyBoring.MyLayers(i).EL = Math.Round(MyBoring.MyLayers(i).EL, 5)
                        Next
                    End If


                    TempSEPR = SetSupportElementShearProfile(depthSTP, SEl, MyN, DS, DR_Side, MySoils, MyBoring, P3)
                    SupportElemShearProfiles.Add(TempSEPR)
                End If
            Next

        End Sub

        Public Function SetSupportElementShearProfile(ByRef depthSTP As Double, ByRef SP As SupportElement, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef P3 As Project3D_Deep) As SupportElementShearProfile
            Dim SEPR As New SupportElementShearProfile
            Dim lenSEG As Double = Math.Sqrt((SP.x1 - SP.x2) ^ 2 + (SP.z1 - SP.z2) ^ 2)
            ' CInt rounds to nearest, so the count is reduced if it overshoots. Example: length
            ' 23, step 5 gives 4.6, rounds to 5, and 25 > 23 drops it to 4, so stations sit at 0,
            ' 5, 10, 15 and 20. A length of 3 gives one station.
            Dim nSTP As Integer = CInt(lenSEG / (depthSTP))
            If depthSTP * nSTP > lenSEG Then
                nSTP -= 1
            End If
            nSTP = Math.Max(nSTP, 0)

            ReDim SEPR.depth(nSTP)
            ReDim SEPR.lateralPY(nSTP)
            ReDim SEPR.Fx(nSTP)
            Dim cumLEN As Double = 0

            Dim holdSUPEL As New SupportElement
            ' The pushover runs against holdSUPEL, filled from SP, and SP itself is not passed to
            ' the calculator.
            SP.CopyTo(holdSUPEL, True)
            SP.CopyAxLoads(holdSUPEL)

            For i As Integer = 0 To nSTP
                Dim iSteps As New HelicalPileResults

                Dim SEC As New SupportElementCalculator

                SEPR.depth(i) = cumLEN
                cumLEN += depthSTP
                ' The top station is raised from 0 to 0.1, so every capacity lookup uses a
                ' positive depth.
                SEPR.depth(i) = Math.Max(SEPR.depth(i), 0.1)

                ' Elevation of the station along the inclined pile. For an angle of 90 and a depth
                ' of 5 it is z1 - 5.
                Dim Z1 As Double = holdSUPEL.z1 - Math.Sin(RAD(SP.Angle)) * SEPR.depth(i)

                iSteps = SEC.PerformePilePushOverAllStagesAtLengthFromTop(DS, holdSUPEL, MySoils, Z1, MyN, P3, DR_Side)
                Dim tV As Double = iSteps.GetVcapAtDepth(SEPR.depth(i), MyN)
                Dim tM As Double = iSteps.GetMcapAtDepth(SEPR.depth(i), MyN, DR_Side)

                Dim ltT As Double = 0

                Dim i2 As Integer = iSteps.LateralPY(MyN).PY.GetUpperBound(0)
                ReDim SEPR.lateralPY(i).PY(i2)
                For kk As Integer = 0 To i2
                    ' Moments are made positive in iSteps itself before being copied, so
                    ' ReturnLateralFxAtMoment below sees the positive values.
                    iSteps.LateralPY(MyN).PY(kk).M = Math.Abs(iSteps.LateralPY(MyN).PY(kk).M)
                    SEPR.lateralPY(i).PY(kk).M = iSteps.LateralPY(MyN).PY(kk).M
                    SEPR.lateralPY(i).PY(kk).DX = iSteps.LateralPY(MyN).PY(kk).DX
                    SEPR.lateralPY(i).PY(kk).Fx = iSteps.LateralPY(MyN).PY(kk).Fx
                Next

                ltT = iSteps.ReturnLateralFxAtMoment(iSteps.LateralPY(MyN), tM)
                ' The smaller of the shear capacity and the lateral force that reaches the moment
                ' capacity governs, divided by SP.S.
                SEPR.Fx(i) = Math.Min(tV, ltT) / SP.S

                ' A NaN, as from 0/0, is stored as 0.
                If Double.IsNaN(SEPR.Fx(i)) Then SEPR.Fx(i) = 0
            Next

            Return SEPR

        End Function


        Public Function MX_SeismicAboutPT(ByRef PTrot As Dpoint, ByRef DR_Side As Integer) As Double
            If Slices Is Nothing Then
                Return 0
            End If

            Dim totMX As Double = 0

            For Each SL As SlopeSlice In Slices
                totMX += SL.MX_SeismicAboutPT(PTrot, DR_Side)
            Next

            Return totMX
        End Function

        Public Function SumSliceUpSeismicForce() As Double
            If Slices Is Nothing Then
                Return 0
            End If
            Dim FY As Double = 0

            For Each SL As SlopeSlice In Slices
                FY += SL.FEQ_Y
            Next

            Return FY
        End Function

        Public Function SumSliceHorizontalSeismicForce() As Double
            If Slices Is Nothing Then
                Return 0
            End If
            Dim FY As Double = 0

            For Each SL As SlopeSlice In Slices
                FY += SL.FEQ_X
            Next

            Return FY
        End Function

        Public Function SumSliceSeismicBaseShearChangeOnFrictionHorizontal() As Double
            If Slices Is Nothing Then
                Return 0
            End If
            Dim FY As Double = 0
            For Each SL As SlopeSlice In Slices
                ' Vertical seismic force changes each slice's frictional base resistance, taken
                ' horizontally through cos(an). FR is used in radians. Example: FEQ_Y 10, FR
                ' 0.5236, an 0 gives -10 × 0.577 × 1 = -5.77.
                FY += -SL.FEQ_Y * Math.Tan(SL.FR) * Math.Cos(SL.an)
            Next

            Return FY
        End Function


        Public Function ZeroWidthSliceIndices() As List(Of Integer)
            Dim zInt As New List(Of Integer)
            ' No Nothing guard here, unlike the sums above, so Slices must already be set.
            For i As Integer = 0 To Me.Slices.GetUpperBound(0)
                ' Uses exact equality, so a slice with a tiny but nonzero width is not reported.
                If Me.Slices(i).Xs1 = Me.Slices(i).Xs2 Then
                    zInt.Add(i)
                End If
            Next
            Return (zInt)
        End Function

        Public Function HasNegativeHeight() As Boolean
            For i As Integer = 0 To Me.Slices.GetUpperBound(0)
                ' True when the slice base is above the slice top at either edge.
                If Me.Slices(i).Zs1 > Me.Slices(i).ZT1 Then
                    Return True
                End If
                If Me.Slices(i).Zs2 > Me.Slices(i).ZT2 Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Class

End Module
