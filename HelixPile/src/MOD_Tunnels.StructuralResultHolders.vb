' Reduces the result arrays held by a tunnel instance to single envelope values, positions trains
' and internal line loads against the tunnel geometry, shifts the tunnel, and saves or loads
' per-stage properties as XML. Each reduction folds values from every entry of Me.TunnelResults or
' Me.JointResults into one accumulator. Overloads taking MyN read only index MyN of each array,
' while the parameterless ones cover every index. The train and load positioning read section,
' lining and region data from the project and from Models, so those must be filled first.
' WriteToXML and ReadXML use matching element names and must be changed together.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_TrainLoads
Partial Module MOD_Tunnels

    Partial Public Class TunnelInstance


#Region "Load Model Specific Results"
#End Region

#Region "Functions for processing the structural result holders"


        'mmax
        Function ReturnMaxStressCheck() As Double
            ' Takes each segment's StressCheckMax. The accumulator starts at 0, so the result is 0
            ' when TunnelResults is empty or every value is negative.
            Dim VA, valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    VA = R.StressCheckMax
                    valMAx = Math.Max(VA, valMAx)
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Reads index MyN of both the MST and the PST stress check arrays and keeps the larger.
        ''' For example, MST(2)=0.8 and PST(2)=1.1 give 1.1. MyN is passed ByRef but is never
        ''' changed.
        ''' </summary>
        Function ReturnMaxStressCheck(ByRef MyN As Integer) As Double
            Dim VA, valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults

                    valMAx = Math.Max(R.StressCheckMaxMST(MyN), valMAx)
                    valMAx = Math.Max(R.StressCheckMaxPST(MyN), valMAx)
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Only segments whose sectionId is in iSEC count, so an empty list returns 0 and duplicate
        ''' ids in the list make no difference.
        ''' </summary>
        Function ReturnMaxStressCheck(ByRef iSEC As List(Of Integer)) As Double
            Dim VA, valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    If iSEC.Contains(R.sectionId) Then
                        VA = R.StressCheckMax
                        valMAx = Math.Max(VA, valMAx)
                    End If
                Next
            End With

            Return valMAx

        End Function


        ''' <summary>
        ''' Takes the largest value Array_FindMax finds in each segment's StressCheckMaxV, across
        ''' every index, floored at 0.
        ''' </summary>
        Function ReturnMaxStressCheckShear() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(Array_FindMax(R.StressCheckMaxV), valMAx)

                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Same as the parameterless version but reads only index MyN of StressCheckMaxV.
        ''' </summary>
        Function ReturnMaxStressCheckShear(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(R.StressCheckMaxV(MyN), valMAx)

                Next
            End With

            Return valMAx

        End Function

        ''' <summary>
        ''' Signed maximum rather than absolute, so a tunnel whose Mmax values are all negative
        ''' returns 0.
        ''' </summary>
        Function ReturnMaxMoment() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(Array_FindMax(R.Mmax), valMAx)

                Next
            End With

            Return valMAx

        End Function
        Function ReturnMaxMoment(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(R.Mmax(MyN), valMAx)

                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' The accumulator starts at 0 and uses Math.Min, so the result is never above 0. Mmin
        ''' values of 5 and 3 give 0, not 3.
        ''' </summary>
        Function ReturnMinMoment() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Min(Array_FindMin(R.Mmin), valMAx)

                Next
            End With

            Return valMAx

        End Function
        Function ReturnMinMoment(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Min(R.Mmin(MyN), valMAx)

                Next
            End With

            Return valMAx

        End Function

        ''' <summary>
        ''' -1 marks that no segment has counted yet, and -1 is returned if none does. A segment
        ''' counts only when its Mmax or Mmin at MyN is nonzero. The first counting segment seeds
        ''' the accumulator so that the sentinel does not win the Math.Min.
        ''' </summary>
        Function ReturnMinMext(ByRef MyN As Integer) As Double
            Dim valMAx As Double = -1
            With Me
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    If R.Mmax(MyN) <> 0 Or R.Mmin(MyN) <> 0 Then
                        If valMAx < 0 Then
                            valMAx = Array_FindMin(R.McapL, MyN)
                        End If
                        valMAx = Math.Min(Array_FindMin(R.McapL, MyN), valMAx)
                    End If
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Same scheme as ReturnMinMext, applied to McapR.
        ''' </summary>
        Function ReturnMinMint(ByRef MyN As Integer) As Double
            Dim valMAx As Double = -1
            With Me
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    If R.Mmax(MyN) <> 0 Or R.Mmin(MyN) <> 0 Then
                        If valMAx < 0 Then
                            valMAx = Array_FindMin(R.McapR, MyN)
                        End If
                        valMAx = Math.Min(Array_FindMin(R.McapR, MyN), valMAx)
                    End If
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Same -1 sentinel and nonzero-moment filter. The seed is the smaller of the bottom and
        ''' top minima, and each later segment folds in both arrays.
        ''' </summary>
        Function ReturnMinVcap(ByRef MyN As Integer) As Double
            Dim valMAx As Double = -1
            With Me
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    If R.Mmax(MyN) <> 0 Or R.Mmin(MyN) <> 0 Then
                        If valMAx < 0 Then
                            valMAx = Array_FindMin(R.VcapBOT, MyN)
                            valMAx = Math.Min(Array_FindMin(R.VcapTOP, MyN), valMAx)
                        End If
                        valMAx = Math.Min(Array_FindMin(R.VcapBOT, MyN), valMAx)
                        valMAx = Math.Min(Array_FindMin(R.VcapTOP, MyN), valMAx)
                    End If
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Absolute envelope over both Qmax and Qmin. The index range comes from Qmax, so Qmin must
        ''' have at least as many entries. For example, Qmax(0)=40 and Qmin(0)=-55 give 55.
        ''' </summary>
        Function ReturnMaxShear() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0
                Dim N As Integer
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    N = R.Qmax.GetUpperBound(0)
                    For i = 0 To N
                        valMAx = Math.Max(Math.Abs(R.Qmax(i)), valMAx)
                        valMAx = Math.Max(Math.Abs(R.Qmin(i)), valMAx)
                    Next
                Next
            End With

            Return valMAx

        End Function
        Function ReturnMaxShear(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(Math.Abs(R.Qmax(MyN)), valMAx)
                    valMAx = Math.Max(Math.Abs(R.Qmin(MyN)), valMAx)
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' For each index of a segment's Nmax, this calls the MyN overload, which scans every
        ''' segment again. The work therefore grows with segments squared times indices. Every
        ''' segment must also have entries at each index reached by any segment's Nmax bound.
        ''' </summary>
        Function ReturnMaxAxial() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0
                Dim N As Integer
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    N = R.Nmax.GetUpperBound(0)

                    For i = 0 To N
                        valMAx = Math.Max(ReturnMaxAxial(i), valMAx)
                    Next
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Absolute envelope of Nmax and Nmin at index MyN over all segments, floored at 0.
        ''' </summary>
        Function ReturnMaxAxial(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(Math.Abs(R.Nmax(MyN)), valMAx)
                    valMAx = Math.Max(Math.Abs(R.Nmin(MyN)), valMAx)
                Next
            End With

            Return valMAx

        End Function 'ULIMITED
        ''' <summary>
        ''' The index range is taken from Nmax, not from the displacement arrays, so Dxmax and dxmin
        ''' need at least as many entries as Nmax.
        ''' </summary>
        Function ReturnMaxDX() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0
                Dim N As Integer
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    N = R.Nmax.GetUpperBound(0)

                    For i = 0 To N
                        valMAx = Math.Max(ReturnMaxDX(i), valMAx)
                    Next
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Absolute envelope of Dxmax and dxmin at index MyN.
        ''' </summary>
        Function ReturnMaxDX(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(Math.Abs(R.Dxmax(MyN)), valMAx)
                    valMAx = Math.Max(Math.Abs(R.dxmin(MyN)), valMAx)
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Same Nmax-driven index loop as ReturnMaxDX, here over the y displacements.
        ''' </summary>
        Function ReturnMaxDy() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0
                Dim N As Integer
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    N = R.Nmax.GetUpperBound(0)

                    For i = 0 To N
                        valMAx = Math.Max(ReturnMaxDy(i), valMAx)
                    Next
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' Absolute envelope of Dymax and dymin at index MyN.
        ''' </summary>
        Function ReturnMaxDy(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    valMAx = Math.Max(Math.Abs(R.Dymax(MyN)), valMAx)
                    valMAx = Math.Max(Math.Abs(R.dymin(MyN)), valMAx)
                Next
            End With

            Return valMAx

        End Function

        ''' <summary>
        ''' Also loops over Nmax's index range, and each index rescans all segments through the MyN
        ''' overload.
        ''' </summary>
        Function ReturnMaxDtotal() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0
                Dim N As Integer
                For Each R As TunnelSegmentResults In Me.TunnelResults
                    N = R.Nmax.GetUpperBound(0)

                    For i = 0 To N
                        valMAx = Math.Max(ReturnMaxDtotal(i), valMAx)
                    Next
                Next
            End With

            Return valMAx

        End Function
        ''' <summary>
        ''' dx and dy are two-dimensional, with the first dimension walked here and the second fixed
        ''' at MyN. dy must match dx's shape. Segments whose dx is Nothing are skipped. For example,
        ''' dx=3 and dy=4 give a resultant of 5.
        ''' </summary>
        Function ReturnMaxDtotal(ByRef MyN As Integer) As Double
            Dim valMAx As Double
            With Me
                valMAx = 0

                For Each R As TunnelSegmentResults In Me.TunnelResults
                    If Not R.dx Is Nothing Then
                        Dim nR As Integer = R.dx.GetUpperBound(0)
                        For i = 0 To nR
                            valMAx = Math.Max(valMAx, Math.Sqrt(R.dx(i, MyN) ^ 2 + R.dy(i, MyN) ^ 2))
                        Next
                    End If
                Next
            End With

            Return valMAx

        End Function
#End Region

#Region "Load Interval Joint Results"

        ''' <summary>
        ''' Takes the largest MinReinfBurstingRadial over all joint results, so the single value
        ''' covers every joint. Returns 0 when JointResults is empty.
        ''' </summary>
        Function ReturnMinTBMreinf() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As SegmentalJointResultHolder In Me.JointResults
                    valMAx = Math.Max(valMAx, R.MinReinfBurstingRadial)
                Next
            End With

            Return valMAx
        End Function
        ''' <summary>
        ''' Walks joints, then gaskets, then bursting results, and keeps the largest AsReq. Returns
        ''' 0 if any level is empty throughout.
        ''' </summary>
        Function ReturnMinSealBurstReinforcement() As Double
            Dim valMAx As Double
            With Me
                valMAx = 0.0#

                For Each R As SegmentalJointResultHolder In Me.JointResults
                    For Each gas As TunnelGasketResults In R.GasketResults
                        For Each burst As TunnelGaksetBurstingResults In gas.BurstRes
                            valMAx = Math.Max(valMAx, burst.AsReq)
                        Next
                    Next
                Next
            End With

            Return valMAx
        End Function

#End Region


#Region "Handling of Trains"
        ''' <summary>
        ''' Applies the single-train overload to every train, in order.
        ''' </summary>
        Sub SetTrainActualPosition(ByRef P3 As Project3D_Deep)
            For Each t As TrainStageHolder In Me.Trains
                Me.SetTrainActualPosition(P3, t)
            Next
        End Sub
        ''' <summary>
        ''' Sets each train's absolute x, and its z from the shape of the section whose tag matches
        ''' Me.SectionTag.
        ''' </summary>
        Sub SetTrainActualPosition(ByRef P3 As Project3D_Deep, ByRef t As TrainStageHolder)
            Dim TN As TunnelSection = TunnelSection.ReturnBasedOnTag(Me.SectionTag, P3.TunnelSections)
            ' Me.z stays the result for any SHAPE_TYPE not handled below, including 3.
            Dim BASEEL = Me.z 'readjust z based on section location
            Dim XL As Double = Me.x
            ' In the relative case, Me.x=100 and t.T.x=12 give XL=112.
            If t.T.xIsAbsolute = True Then 'absolute coordinate - will bubble out of the carriage end
                XL = t.T.x
            Else
                XL = XL + t.T.x 'tunnel reference coordinate as the base
            End If
            t.x = XL 'set the absolute x
            Select Case TN.SHAPE_TYPE
                Case 0 'circular
                    ' The lining thickness allowance is the final lining's heq, plus the initial
                    ' lining's heq when an initial prop exists.
                    Dim Zoffset As Double = P3.Linings(TN.LiningId_final).heq
                    If TN.HAS_INITIAL_PROP Then 'leave some room to add the second lining
                        Zoffset = Zoffset + P3.Linings(TN.LiningId_Initial).heq
                    End If
                    ' For example, with z=0, r=5 and Zoffset=0.5, this gives -4.5.
                    BASEEL = Me.z - TN.r + Zoffset 'IS THE CENTER
                    If TN.HasTunnelFiller Then 'only take into account based on the width of the box that is being removed
                        ' With a filler, the base is raised by the filler's total height and the
                        ' wheel angle is not used.
                        BASEEL = BASEEL + TN.TunnelFiller.HTOTAL
                    Else
                        'take into account the angle the wheels make with the tunnel geometry
                        Dim R As Double = TN.r - Zoffset 'actual radius of the wheels to compute the intercept angle
                        ' x here is Me.x. The offset between the tunnel axis and the train over
                        ' the reduced radius gives the contact angle. Math.Asin returns NaN when
                        ' |x - XL| exceeds R. For example, R=4.5 and an offset of 2.25 give 30
                        ' degrees, so BASEEL = z - 4.5*0.866 = z - 3.897. This replaces the value
                        ' set a few lines above.
                        Dim ALPHA As Double = Math.Asin((x - XL) / R)
                        BASEEL = Me.z - R * Math.Cos(ALPHA)
                    End If

                Case 1 'box - base lining includes the bed lining
                    'need to get the actual base lining and get the height
                    Dim LbL As LiningSection = P3.Linings(TN.LiningId_base)
                    ' Box sections sit on the base lining, so the base is Me.z plus that lining's
                    ' heq.
                    BASEEL = Me.z + LbL.heq
                Case 2 'segmental in the second ring
                    Dim Lfl As LiningSection = P3.Linings(TN.LiningId_final)
                    ' Unlike the other cases, the lining heq is scaled by P3.GeneralInfo.ConvDX.
                    BASEEL = Me.z + (Lfl.heq * P3.GeneralInfo.ConvDX)
                Case 3 '2 pipe
                    If TN.HasTunnelFiller Then

                    Else

                    End If
            End Select
            ' The train's x and z are written only here, after the shape case has been chosen.
            t.z = BASEEL
            t.x = XL
        End Sub

#End Region
        ''' <summary>
        ''' valMAX and valMIN are not reset, so the caller must seed them. Each segment supplies A,
        ''' folded into the minimum, and B, folded into the maximum.
        ''' </summary>
        Sub ReturnMaxQxABS(ByRef MyN As Integer, ByRef valMAX As Double, ByRef valMIN As Double)
            Dim A, B As Double
            For Each R As TunnelSegmentResults In Me.TunnelResults
                R.ReturnMaxMinSurcharge(MyN, A, B)
                valMAX = Math.Max(valMAX, B)
                valMIN = Math.Min(valMIN, A)
            Next
        End Sub

        ''' <summary>
        ''' Positions every internal line load, one at a time.
        ''' </summary>
        Sub PositionTunnelInternalXloads()
            For Each L As TunnelInternalLoad In Me.InternalLineLoads
                Me.PositionTunnelInternalXload(L)
            Next
        End Sub
        ''' <summary>
        ''' Uses the first region whose Description is exactly "final lining". If there is none, OL
        ''' stays Nothing and reading OL.Cuts throws a NullReferenceException.
        ''' </summary>
        Sub PositionTunnelInternalXload(ByRef o As TunnelInternalLoad)
            Dim OL As TunnelModelRegion = Nothing
            For Each R As TunnelModelRegion In Models
                If R.Description = "final lining" Then
                    OL = R
                    Exit For
                End If
            Next
            ' The load's Z is set from the tunnel elevation plus its offset, and the intersection
            ' below reads back Z(0).
            ArraySetVal(o.MyL.Z, Me.z + o.OffsetFromCenterEL)
            'find the x coordinate at the intrados
            Dim xarr(), yarr() As Double
            ' A horizontal line reaching 10000 units either side of the tunnel axis at that
            ' elevation is cut against the first cut's path. If nothing intersects, X keeps its
            ' previous value.
            If Path_Segment_Intersect_List(OL.Cuts(0).pt, Me.x - 10000, o.MyL.Z(0), Me.x + 10000, o.MyL.Z(0), xarr, yarr) Then
                'algebraic calcs
                If o.PositionLeft Then
                    ' When the line crosses the lining twice, the smallest x is the left intrados
                    ' and the largest is the right.
                    o.MyL.X = Array_FindMin(xarr) 'left most
                Else
                    o.MyL.X = Array_FindMax(xarr) 'right most
                End If
            End If
        End Sub
        ''' <summary>
        ''' Shifts the instance origin and every model region by the same amounts, so they stay
        ''' aligned.
        ''' </summary>
        Sub Move(ByRef DX As Double, ByRef DZ As Double)
            x += DX
            z += DZ
            For Each M As TunnelModelRegion In Me.Models
                M.Move(DX, DZ)
            Next
        End Sub
    End Class

    Partial Public Class TunnelInstanceStageProperties
        ''' <summary>
        ''' Per-stage settings of a tunnel instance, stored by WriteToXML and restored by ReadXML.
        ''' </summary>
        Public MyN As Integer
        Public IsActive As Boolean = True

        Public hasPartialDeactivation As Boolean = False
        Public hasActivateContraction As Boolean = False


        Public InternalPressure As Double = 0.0#, SoilLossPercent As Double = 0.0#
        ''' <summary>
        ''' Written and read under the element name "PercentActivation".
        ''' </summary>
        Public PercentDeactivation As Double = 100

        'profile specific properties
        Public ModelArea As Integer   '0=circular, 1=box, 2=Segmental, 3=2pipe

        'One D models or segmental lining items

        'concrete lining methods
        Public HasUserSpecifiedPermeability As Boolean = False
        Public Permeability As Double
        Public HasUserDefinedConsolidationTime As Boolean = False
        Public ConsolidationTime As Double
        Public TreatAsPermeable As Boolean

        Public DrawDownPercent As Double = 100

        ''' <summary>
        ''' Takes the values of the three constants below, 0 to 2.
        ''' </summary>
        Public StiffnessAdjustmentMode As Integer
        Public Const StiffnessAdjustment_None As Integer = 0
        Public Const StiffnessAdjustment_User As Integer = 1
        Public Const StiffnessAdjustment_MuirWoodPrelim As Integer = 2
        Public UserStiffnessAdjust As Double = 1

        ''' <summary>
        ''' Defaults used when no saved value is read.
        ''' </summary>
        Public StiffnessJointsPercent As Double = 35.6
        Public Njoints As Integer = 6



        ''' <summary>
        ''' Only InternalPressure is converted here. It is multiplied by u.S and, if requested,
        ''' rounded to u.rS decimals.
        ''' </summary>
        Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean)
            With Me
                .InternalPressure *= u.S
                If DoRound Then .InternalPressure = Math.Round(.InternalPressure, u.rS)
            End With
        End Sub

        ''' <summary>
        ''' Many values are passed without CStr and rely on implicit conversion to String. ReadXML
        ''' parses them with CInt, CBool and CDbl under the same culture rules, so both sides must
        ''' stay in step.
        ''' </summary>
        Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "TunnelInstanceStageProperties")
            w.WriteStartElement(GENNAME)
            With Me
                w.WriteAttributeString("ID", ID)
                w.WriteElementString("MyN", .MyN)
                w.WriteElementString("IsActive", CStr(.IsActive))
                w.WriteElementString("ModelArea", CStr(.ModelArea))
                w.WriteElementString("hasActivateContraction", .hasActivateContraction)
                w.WriteElementString("hasPartialDeactivation", .hasPartialDeactivation)
                w.WriteElementString("InternalPressure", .InternalPressure)
                w.WriteElementString("SoilLossPercent", .SoilLossPercent)
                ' The element name differs from the field name. ReadXML maps it back to
                ' PercentDeactivation.
                w.WriteElementString("PercentActivation", .PercentDeactivation)

                w.WriteElementString("HasUserSpecifiedPermeability", CStr(.HasUserSpecifiedPermeability))
                w.WriteElementString("Permeability", .Permeability)
                w.WriteElementString("HasUserDefinedConsolidationTime", CStr(.HasUserDefinedConsolidationTime))
                w.WriteElementString("ConsolidationTime", .ConsolidationTime)
                w.WriteElementString("TreatAsPermeable", .TreatAsPermeable)
                w.WriteElementString("DrawDownPercent", .DrawDownPercent)
                w.WriteElementString("StiffnessAdjustmentMode", .StiffnessAdjustmentMode)
                w.WriteElementString("Njoints", .Njoints)
                w.WriteElementString("StiffnessJointsPercent", .StiffnessJointsPercent)
                w.WriteElementString("UserStiffnessAdjust", .UserStiffnessAdjust)


            End With
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches child nodes by local name. Unknown names are ignored and missing ones leave the
        ''' field unchanged. Text that cannot be converted makes CInt, CBool or CDbl throw.
        ''' </summary>
        Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)
            For Each w As System.Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "MyN" : MyN = CInt(w.InnerText)
                    Case "IsActive" : IsActive = CBool(w.InnerText)
                    Case "ModelArea" : ModelArea = CInt(w.InnerText)
                    Case "hasActivateContraction" : hasActivateContraction = CBool(w.InnerText)
                    Case "hasPartialDeactivation" : hasPartialDeactivation = CBool(w.InnerText)
                    Case "InternalPressure" : InternalPressure = CDbl(w.InnerText)
                    Case "SoilLossPercent" : SoilLossPercent = CDbl(w.InnerText)
                    Case "PercentActivation" : PercentDeactivation = CDbl(w.InnerText)

                    Case "HasUserSpecifiedPermeability" : HasUserSpecifiedPermeability = CBool(w.InnerText)
                    Case "Permeability" : Permeability = CDbl(w.InnerText)
                    Case "HasUserDefinedConsolidationTime" : HasUserDefinedConsolidationTime = CBool(w.InnerText)
                    Case "ConsolidationTime" : ConsolidationTime = CDbl(w.InnerText)
                    Case "TreatAsPermeable" : TreatAsPermeable = CBool(w.InnerText)
                    Case "DrawDownPercent" : DrawDownPercent = CDbl(w.InnerText)
                    Case "StiffnessAdjustmentMode" : StiffnessAdjustmentMode = CInt(w.InnerText)
                    Case "Njoints" : Njoints = CInt(w.InnerText)
                    Case "StiffnessJointsPercent" : StiffnessJointsPercent = CDbl(w.InnerText)
                    Case "UserStiffnessAdjust" : UserStiffnessAdjust = CDbl(w.InnerText)

                End Select


            Next
        End Sub
    End Class

End Module
