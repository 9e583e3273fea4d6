' Turns sensor-to-support links into capacity results for anchors, struts and wale segments by
' checking each linked support under a fixed trial axial force of 100. CalculateList passes each
' connector to Calculate, which finds the project item by ITEM_TAG. For anchors and struts it
' loads the force into every stage of a freshly filled copy, runs that item's structural checks
' and reads ratios and capacities at the last stage. For wale segments it takes the stored frame
' results at the sensor's position, runs a steel beam check and places the result by interpolating
' along the segment.
Option Explicit On
Module MOD_SensorSupportCalculator
Public Class SensorSupportResult
    Public SUP_TYPE As Integer
    Public Index As Integer
    Public Force As Double
    ''' <summary>
    ''' Utilisation ratios from the checks; RAT_MAX is the governing value in the strut and anchor
    ''' branches.
    ''' </summary>
    Public RAT_STR As Double
    Public RAT_GEO As Double
    Public RAT_MAX As Double
    Public CAP_DES_STR As Double
    Public CAP_DES_GEO As Double
    Public CAP_ULT_STR As Double
    Public CAP_ULT_GEO As Double
    Public CAP_DES As Double

    Public CAP_ULT As Double
        Public POS As New Node3D
    End Class
    Public Class SensorSupportCalculator

        Public Shared CalculateOnUpdatedDate As Boolean
        ''' <summary>
        ''' Results come back in connector order, but connectors for which Calculate returns Nothing
        ''' are dropped. Result positions may therefore not match positions in sl, and an empty sl
        ''' gives an empty list.
        ''' </summary>
        Public Shared Function CalculateList(ByRef sl As List(Of SensorToSupportConnector), ByRef P3 As Project3D_Deep, ByRef MyDate As Date, ByRef MyS As Object) As List(Of SensorSupportResult)
            CalculateList = New List(Of SensorSupportResult)
            For Each s In sl
                Dim R = Calculate(s, P3, MyDate, MyS)
                If R IsNot Nothing Then
                    CalculateList.Add(R)
                End If
            Next
        End Function

    Public Shared Function Calculate(ByRef s As SensorToSupportConnector, ByRef P3 As Project3D_Deep, ByRef MyDate As Date, ByRef MyS As Object) As SensorSupportResult
        Dim SSR As New SensorSupportResult()
        ' Fixed trial force used as the axial load in all three branches, so results describe
        ' capacity under this load rather than any sensor reading.
        Dim F As Double = 100.0#
        ' Types other than anchor, strut and wale segment match no Case. SSR then comes back with
        ' zero ratios and capacities rather than Nothing, and CalculateList keeps it.
        Select Case s.TYPE
            Case SensorToSupportConnector.TYPE_ANCHOR

                ' A tag not found in the project gives a negative index, and no result is
                ' produced.
                Dim i As Integer = MOD_Anchors3D.Anchor3D.ReturnIndexFromTag(P3.Anchors3D, s.ITEM_TAG)
                If i < 0 Then Return Nothing
                ' The upper bound of IsActive is taken as the last stage index; every ratio and
                ' capacity below is read at that stage.
                Dim IUBOUND As Integer = P3.Anchors3D(i).IsActive.GetUpperBound(0)
                ' Checks run on a new Anchor3D filled by CopyTo, and the force written below goes
                ' through A.MySupport.
                Dim A As Anchor3D = New Anchor3D(False, P3)
                P3.Anchors3D(i).CopyTo(A, True)
                If A.MySupport Is Nothing Then A.MySupport = New Support
                ' Both resize calls must come before the loop, which writes Fx at indices 0
                ' through IUBOUND.
                Redim_Support_Nstages(A.MySupport, IUBOUND, 0)
                REDIM_Support_Results(IUBOUND, A.MySupport, False, P3.Slabs, P3.GeneralInfo)

                ' Every stage gets the same force, so with IUBOUND = 3, Fx(0) to Fx(3) are all
                ' 100.
                For ix = 0 To IUBOUND
                    A.MySupport.Fx(ix) = F
                Next
                A.PerformStructuralChecks(i, P3)
                SSR.RAT_GEO = A.MySupport.StressCheckGEO(IUBOUND)
                SSR.RAT_STR = A.MySupport.StressCheckSTR(IUBOUND)
                SSR.RAT_MAX = A.MySupport.StressCheck(IUBOUND)

                ' The position is the first returned node of the project's anchor, taken at index
                ' 0.
                Dim nl = P3.Anchors3D(i).GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, True, P3)
                SSR.POS.X = nl(0).X
                SSR.POS.Y = nl(0).Y
                SSR.POS.Z = nl(0).Z
                SSR.CAP_DES_GEO = A.MySupport.PallGEO(IUBOUND)
                SSR.CAP_ULT_GEO = A.MySupport.PultGEO(IUBOUND)
                SSR.CAP_DES_STR = A.MySupport.PallSTR(IUBOUND)
                SSR.CAP_ULT_STR = A.MySupport.PultSTR(IUBOUND)
                SSR.CAP_DES = A.MySupport.Pall(IUBOUND)
                SSR.CAP_ULT = A.MySupport.Pult(IUBOUND)



            Case SensorToSupportConnector.TYPE_STRUT
                Dim i As Integer = MOD_Struts3D.Strut3DD.ReturnIndexFromTag(P3.Struts3D, s.ITEM_TAG)
                If i < 0 Then Return Nothing
                Dim IUBOUND As Integer = P3.Struts3D(i).IsActive.GetUpperBound(0)
                Dim A As New MOD_Struts3D.Strut3DD(False, P3)
                P3.Struts3D(i).CopyTo(A, True)
                If A.MySupport Is Nothing Then A.MySupport = New Support
                Redim_Support_Nstages(A.MySupport, IUBOUND, 0)
                REDIM_Support_Results(IUBOUND, A.MySupport, False, P3.Slabs, P3.GeneralInfo)
                For ix = 0 To IUBOUND
                    A.MySupport.Fx(ix) = F
                Next
                ' The design section is reached through a chain: the strut's first wale segment,
                ' then its wall perimeter, then that perimeter's DS_Index.
                Dim DS_index As Integer = P3.WallPerimeters(P3.WaleSegments(A.WL1_Index).WP_Index).DS_Index
                A.PerformStructuralChecks(P3.DesignSections(DS_index), i, P3, Nothing)
                SSR.RAT_GEO = A.MySupport.StressCheckGEO(IUBOUND)
                SSR.RAT_STR = A.MySupport.StressCheckSTR(IUBOUND)
                SSR.RAT_MAX = A.MySupport.StressCheck(IUBOUND)
                Dim nl = A.GetStartEndNodes(IUBOUND, P3.NODES, P3.GeneralInfo, P3.WaleSegments, True, P3, False, False)
                SSR.POS.X = nl(0).X
                SSR.POS.Y = nl(0).Y
                SSR.POS.Z = nl(0).Z
                SSR.CAP_DES_GEO = A.MySupport.PallGEO(IUBOUND)
                SSR.CAP_ULT_GEO = A.MySupport.PultGEO(IUBOUND)
                SSR.CAP_DES_STR = A.MySupport.PallSTR(IUBOUND)
                SSR.CAP_ULT_STR = A.MySupport.PultSTR(IUBOUND)
                SSR.CAP_DES = A.MySupport.Pall(IUBOUND)
                SSR.CAP_ULT = A.MySupport.Pult(IUBOUND)
            Case SensorToSupportConnector.TYPE_WALESEG
                Dim i As Integer = WaleSegment.ReturnIndexFromTag(P3.WaleSegments, s.ITEM_TAG)
                If i < 0 Then Return Nothing
                ' This branch reads stored frame results instead of running checks, so it gives no
                ' result until the frame has been calculated.
                If P3.Frame3DisCalculated = False Then Return Nothing
                Dim I_Stage As Integer = P3.StageNumber
                ' Only the first sensor connection is used; its x coordinate is the distance along
                ' the segment, and SENSOR_CONNECT must not be empty.
                Dim X As Double = CType(s.SENSOR_CONNECT(0).N3, MitaRen.Vertex).x
                Dim A As WaleSegment = P3.WaleSegments(i)
                Dim ix As Integer = A.Find_iAtX(X)
                If ix < 0 Then Return Nothing
                ' Clamps the stage to the available results. For example, StageNumber 5 with
                ' results up to index 3 reads stage 3.
                I_Stage = Math.Min(I_Stage, A.MyWaler.RES.GetUpperBound(0))
                Dim RE As New BeamLoad
                ' Each load component takes the larger absolute end value at ix. For example, MI =
                ' -40 and MJ = 25 give Mx = 40.
                RE.Mx = Math.Max(Math.Abs(A.MyWaler.RES(I_Stage).MI(ix)), Math.Abs(A.MyWaler.RES(I_Stage).MJ(ix)))
                RE.Vx = Math.Max(Math.Abs(A.MyWaler.RES(I_Stage).VI(ix)), Math.Abs(A.MyWaler.RES(I_Stage).VJ(ix)))
                RE.Vy = Math.Max(Math.Abs(A.MyWaler.RES(I_Stage).VYI(ix)), Math.Abs(A.MyWaler.RES(I_Stage).VYJ(ix)))
                RE.P = F
                Dim B As New Beam_Check
                ' All length and moment factors are set to 1, so only the unbraced lengths read
                ' from the results vary by location.
                B.Kx = 1 : B.Ky = 1 : B.CmX = 1 : B.CmY = 1 : B.Cb = 1 : B.AnB = 90
                B.IncludeWeight = True
                B.Lb = A.MyWaler.RES(I_Stage).Lub(ix)
                B.Lx = A.MyWaler.RES(I_Stage).Lux(ix)
                B.Ly = A.MyWaler.RES(I_Stage).Luy(ix)

                ' Only section type 0 is checked with the steel beam calculator; any other section
                ' type gives no result.
                Select Case A.WalerSectionType
                    Case 0

                        Dim SX = P3.WaleSections(A.WS_Index)
                        Dim BC As New SteelBeamCalculator
                        Dim XML As New MyXML_Result
                        ' Axial force, moments and shears are multiplied by NSI before the check, and
                        ' design capacity is Pa divided by NSI.
                        Dim NSI = A.MyWaler.RES(I_Stage).FS(ix)
                        BC.Mall_SteelBeam(SX.BM, SteelCodes(P3.DesignSections(0).MySteelCode), _
                                          B, NSI * RE.P, P3.GeneralInfo.UnitSystem, NSI * RE.Mx, NSI * RE.Myy, False, SX.SteelMatIndex, XML, _
                                          NSI * RE.Vx, P3.GeneralInfo, NSI * RE.Vy, Nothing)
                        Dim NL = A.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                        Dim DX = Node_Distance(NL(0), NL(1))
                        ' Linear interpolation by X over the segment length. For example, nodes at
                        ' x = 0 and x = 10 with X = 2.5 place the result at x = 2.5.
                        SSR.POS.X = NL(0).X + X / DX * (NL(1).X - NL(0).X)
                        SSR.POS.Y = NL(0).Y + X / DX * (NL(1).Y - NL(0).Y)
                        SSR.POS.Z = NL(0).Z + X / DX * (NL(1).Z - NL(0).Z)
                        ' The design value is Pa divided by NSI; all three capacity kinds share
                        ' the same pair. For example, Pa = 300 with NSI = 1.5 gives 200 design and
                        ' 300 ultimate.
                        SSR.CAP_DES_GEO = B.Pa / NSI
                        SSR.CAP_ULT_GEO = B.Pa
                        SSR.CAP_DES_STR = B.Pa / NSI
                        SSR.CAP_ULT_STR = B.Pa
                        SSR.CAP_DES = B.Pa / NSI
                        SSR.CAP_ULT = B.Pa

                        ' RAT_GEO is not set in this branch and stays 0, while both RAT_STR and
                        ' RAT_MAX take the larger of the axial-bending and shear checks.
                        SSR.RAT_STR = Math.Max(B.StressCheck, B.StressCheckV)
                        SSR.RAT_MAX = Math.Max(B.StressCheck, B.StressCheckV)
                    Case Else
                        Return Nothing
                End Select

        End Select

        Return SSR
    End Function
End Class
End Module
