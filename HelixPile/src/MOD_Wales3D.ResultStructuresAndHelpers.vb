' Holds the data and helper types for wales in a 3D project. It covers per-stage activity flags on
' wale segments, containers for beam and per-stage analysis results, and hydraulic wale components
' that persist themselves as XML or as delimited text gated by a version number. It also finds
' ground elevation from a triangulated surface and reads support reactions from struts, anchors or
' neighbouring wales. A reaction read for a wale end can be projected onto a given horizontal
' direction.
Imports HelixPile.CalnotoCad
Imports HelixPile.ValriLix

Imports System.Xml
Imports Clipper2Lib ' nuget clipper2
Imports MathNet.Numerics.Interpolation

Imports Microsoft.VisualBasic.Logging
Imports TopoMark.MapProjections
Imports System.Math
Imports System.Text.Json
Imports Elegant.Ui
Imports HelixPile.MOD_Plates3D
Imports HelixPile.MOD_Piles3D


Partial Module MOD_Wales3D

    Partial Public Class WaleSegment


        ''' <summary>
        ''' Removes the activity flag of stage MyN. An index beyond the current upper bound is
        ''' ignored, so deleting a stage that was never stored leaves IsActive unchanged.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            Dim u As Integer = IsActive.GetUpperBound(0)
            ' IsActive must already be allocated, because GetUpperBound is called on it before any
            ' check.
            If MyN <= u Then
                Array_RemoveItem(IsActive, MyN)
            End If
        End Sub
        ''' <summary>
        ''' Inserts a stage at MyN and then forces IsActive to span exactly stages 0 to nSTMAX.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)
            Dim m As Integer
            Dim u As Integer = IsActive.GetUpperBound(0)

            ' The value already at MyN is the one handed to the insert, so the new stage takes the
            ' activity state of the stage it is placed before.
            If MyN <= u Then
                Array_InsertPoint(IsActive, IsActive(MyN), MyN)
            End If

            u = IsActive.GetUpperBound(0)
            ' If the array is now shorter than nSTMAX, it is padded. For example, with an upper
            ' bound of 3 and nSTMAX of 5, entries 4 and 5 copy entry 3, so added stages inherit
            ' the last stored state.
            If nSTMAX > u Then

                ReDim Preserve IsActive(nSTMAX)
                For m = u + 1 To nSTMAX
                    IsActive(m) = IsActive(u)
                Next m
            ElseIf nSTMAX < u Then
                ' If the array is longer than nSTMAX, it is truncated, dropping the flags of
                ' stages above nSTMAX.
                ReDim Preserve IsActive(nSTMAX)
            End If


        End Sub

        ''' <summary>
        ''' Results of one wale beam: geometry arrays x, y and l, one RES entry per stage, and
        ''' envelope maxima over all stages.
        ''' </summary>
        Public Structure WalerBeamResults
            Dim x() As Double
            Dim y() As Double
            Dim l() As Double
            ''' <summary>
            ''' RES is indexed by stage number; GetReaction reads RES(MyN) with MyN as the stage.
            ''' </summary>
            Dim RES() As WalerBeamStageResults


            'results
            Dim MMax As Double ' η μέγιστη ροπή
            Dim Vmax As Double ' η μέγιστη διατμητική
            Dim Pmax As Double ' η μέγιστη αξονική
            Dim Wmax As Double ' η μέγιστη Τάση
            Dim QLmax As Double
            Dim iSTRmax As Integer

            Dim StressCheckMax As Double
            Dim StressCheckMaxM As Double
            Dim StressCheckMaxV As Double

        End Structure


        ''' <summary>
        ''' Results of one stage, with one array entry per beam element end, plus that stage's
        ''' maxima and the element indices where they occur.
        ''' </summary>
        Public Structure WalerBeamStageResults
            Dim wi() As Double '            = συντελεστής κατανομής της ροπής στο αριστερό άκρο         [NCOL*NSt]
            Dim wj() As Double '            = συντελεστής κατανομής της ροπής στο δεξιό άκρο         [NCOL*NSt]
            Dim QL() As Double '                = διανεμημένο φορτίο (ισοδύναμο)               [NCOL*NSt]

            Dim MI() As Double '            = ροπή στο αριστερό άκρο        [NCOL*NSt]
            Dim MJ() As Double '            = ροπή στο δεξιό άκρο        [NCOL*NSt]

            Dim VI() As Double '            = Transverse Shear στο αριστερό άκρο         [NCOL*NSt]
            Dim VJ() As Double '            = Transverse shear στο δεξιό άκρο         [NCOL*NSt]

            Dim VYI() As Double '            = Vertical Shear γειωμένη κατάσταση στο αριστερό άκρο         [NCOL*NSt]
            Dim VYJ() As Double '            = Vertical Shear γειωμένη κατάσταση στο δεξιό άκρο         [NCOL*NSt]

            ''' <summary>
            ''' GetReaction reads PJ(0) as the axial force at the start end of a wale and PI at its
            ''' last index as the axial force at the far end.
            ''' </summary>
            Dim PI() As Double '            = Αξονική στο αριστερό άκρο      [NCOL*NSt]
            Dim PJ() As Double '            = Αξονική στο δεξιό άκρο      [NCOL*NSt]

            Dim DYI() As Double '            = ΟΡΙΖΟΝΤΕΣ μέγιστη μετατόπιση στο αριστερό άκρο      [NCOL*NSt]
            Dim DYJ() As Double '            = ΟΡΙΖΟΝΤΕΣ μέγιστη μετατόπιση στο δεξιό άκρο      [NCOL*NSt]

            Dim McapL() As Double ' flexural capacity, left
            Dim McapR() As Double ' flexural capacity, right


            Dim VcapL() As Double ' shear capacity, left
            Dim VcapR() As Double ' shear capacity, right

            Dim StressCheck() As Double

            Dim StressCheckM() As Double
            Dim StressCheckV() As Double

            Dim MyXML() As MyXML_Result

            Dim Lux() As Double
            Dim Luy() As Double
            Dim Lub() As Double

            Dim FS() As Double

            ''' <summary>
            ''' DYmax, Mmax and Vmax are paired with ImaxDY, ImaxM and ImaxV, which hold the element
            ''' index where each maximum occurs.
            ''' </summary>
            Dim DYmax As Double
            Dim ImaxDY As Integer


            Dim Mmax As Double
            Dim ImaxM As Integer

            Dim Vmax As Double
            Dim ImaxV As Integer

            Dim Pmax As Double

            Dim Wmax As Double

            Dim QLmax As Double

            Dim StressCheckMax As Double
            Dim StressCheckMaxM As Double
            Dim StressCheckMaxV As Double

            Dim iSTRmaxM As Integer
            Dim iSTRmaxV As Integer

        End Structure


    End Class

    ''' <summary>
    ''' Segment of a hydraulic wale, bounded by two local nodes and carrying lengths L1, L2 and
    ''' joint freedom flags.
    ''' </summary>
    Public Class HYDwaleSEG


        ''' <summary>
        ''' Type 0 means a single wale and 1 a double wale.
        ''' </summary>
        Public Type As Integer ' = 0 single wale
        ' = 1 double wale


        Public L1 As Double
        Public L2 As Double


        ''' <summary>
        ''' Both nodes are built with the False constructor argument and are kept separately from
        ''' the model node list.
        ''' </summary>
        Public NN1 As New MOD_NodeClass.NODE(False) ' = οι 2 κόμβοι (start/end of wale segment) (δεν αντιστοιχουν σε MODEL nodes)
        Public NN2 As New MOD_NodeClass.NODE(False)


        ''' <summary>
        ''' wale is 'free/removed' at this joint (change of direction/horizontal or vertical, a slope, or a reference length)
        ''' </summary>
        ''' <remarks></remarks>
        Public JointStart_Free As Boolean ' = if mesh breaks at end/current joint
        Public JointEnd_Free As Boolean

    End Class


    ''' <summary>
    ''' One piece of a hydraulic wale layout, with its kind, lengths, orientation, transition flag,
    ''' range and joint settings at both ends.
    ''' </summary>
    Public Class HYDwaleComponent


        Public Const HYDWALECOMP_MAIN As Integer = 0
        Public Const HYDWALECOMP_HYDRAULIC As Integer = 1
        Public Const HYDWALECOMP_JOINT As Integer = 4
        ''' <summary>
        ''' The padding and joint kinds have no start/end type code in getTypeAtStartEnd, and
        ''' padding has no text in getDescription.
        ''' </summary>
        Public Const HYDWALECOMP_PADDING As Integer = 99


        Public Type As Integer ' see HYDWALECOMP_
        Public Length As Double
        Public LengthOut As Double
        Public LengthTrans As Double
        Public isReverse As Boolean = False
        Public useTransition As Boolean = False

        Public rangeMin As Double
        Public rangeMax As Double

        Public JointEnd_Free As Boolean
        Public JointStart_Free As Boolean

        Public JointTypeStart As Integer
        Public JointTypeEnd As Integer

        ''' <summary>
        ''' Copies every instance field into a new object, so the copy can be edited without
        ''' touching the original.
        ''' </summary>
        Public Function clone() As HYDwaleComponent
            Return New HYDwaleComponent With {.Type = Type, .Length = Length,
                .LengthOut = LengthOut, .LengthTrans = LengthTrans,
                .isReverse = isReverse, .useTransition = useTransition,
                .rangeMin = rangeMin, .rangeMax = rangeMax,
                .JointEnd_Free = JointEnd_Free, .JointStart_Free = JointStart_Free,
                .JointTypeEnd = JointTypeEnd, .JointTypeStart = JointTypeStart}
        End Function

        ''' <summary>
        ''' Writes the list as one element named GENNAME with attribute ID, holding one child per
        ''' component.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef L As List(Of HYDwaleComponent))

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            ' The counter starts at -1 and is raised before each write, so each child ID is its
            ' zero-based position in the list.
            Dim i As Integer = -1
            For Each S As HYDwaleComponent In L
                i += 1
                S.WriteToXML(wn, "HYDwaleComponent", i)
            Next

            wn.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Rebuilds L from the given nodes, discarding any previous contents.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of HYDwaleComponent))

            L.Clear()
            ' Every node is read as a new component from its child elements and appended, keeping
            ' document order.
            For Each m As XmlNode In wn


                If m.LocalName = m.LocalName Then
                    Dim nd As New HYDwaleComponent
                    nd.ReadXML(m.ChildNodes)
                    L.Add(nd)
                End If
            Next

        End Sub

        Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Type", Type)
            wn.WriteElementString("Length", Length)
            wn.WriteElementString("LengthOut", LengthOut)
            wn.WriteElementString("LengthTrans", LengthTrans)
            wn.WriteElementString("isReverse", isReverse)
            wn.WriteElementString("useTransition", useTransition)
            wn.WriteElementString("rangeMin", rangeMin)
            wn.WriteElementString("rangeMax", rangeMax)
            wn.WriteElementString("JointEnd_Free", JointEnd_Free)
            wn.WriteElementString("JointStart_Free", JointStart_Free)

            wn.WriteElementString("JointTypeStart", JointTypeStart)
            wn.WriteElementString("JointTypeEnd", JointTypeEnd)

            wn.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Assigns fields from child elements by name. Unknown names are skipped. A missing name
        ''' leaves that field as it was, so a fresh component keeps its defaults.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)


            For Each m As XmlNode In wn

                Select Case m.LocalName
                    Case "Type"
                        Type = CInt(m.InnerText)
                    Case "Length"
                        Length = CDbl(m.InnerText)
                    Case "LengthOut"
                        LengthOut = CDbl(m.InnerText)
                    Case "LengthTrans"
                        LengthTrans = CDbl(m.InnerText)
                    Case "isReverse"
                        isReverse = CBool(m.InnerText)
                    Case "useTransition"
                        useTransition = CBool(m.InnerText)
                    Case "rangeMin"
                        rangeMin = CDbl(m.InnerText)
                    Case "rangeMax"
                        rangeMax = CDbl(m.InnerText)
                    Case "JointEnd_Free"
                        JointEnd_Free = CBool(m.InnerText)
                    Case "JointStart_Free"
                        JointStart_Free = CBool(m.InnerText)

                    Case "JointTypeStart"
                        JointTypeStart = CInt(m.InnerText)
                    Case "JointTypeEnd"
                        JointTypeEnd = CInt(m.InnerText)


                End Select

            Next
        End Sub


        ''' <summary>
        ''' Builds one delimited line. The trailing fields depend on MyVER. Below 12.46 it writes 8
        ''' fields, up to 12.48 it writes 10, and from 12.48 on it writes 12. rangeMax always comes
        ''' last and ends with a line break instead of DIV.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String


            '12.46: added jointfree
            '12.48: added JointTypeStart/End

            Dim MyText As String =
                Type & DIV & Length & DIV & LengthOut & DIV & LengthTrans & DIV & isReverse & DIV & useTransition & DIV & rangeMin & DIV

            If MyVER >= 12.46 Then
                MyText &=
                JointEnd_Free & DIV & JointStart_Free & DIV
            End If

            If MyVER >= 12.48 Then
                MyText &= JointTypeStart & DIV & JointTypeEnd & DIV
            End If

            MyText &= rangeMax & vbCrLf

            Return MyText

        End Function

        ''' <summary>
        ''' Reads the fields in the same order and with the same version thresholds as ToString. e
        ''' is the text and n is passed to each GetTextToCharNew call with the delimiter, so a
        ''' mismatch in MyVER between writing and reading shifts every later field.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByRef DIV As String, ByRef MyVER As Double)


            '12.46: added jointfree
            '12.48: added JointTypeStart/End

            Type = GetTextToCharNew(e, n, DIV)
            Length = CDbl(GetTextToCharNew(e, n, DIV))
            LengthOut = CDbl(GetTextToCharNew(e, n, DIV))
            LengthTrans = CDbl(GetTextToCharNew(e, n, DIV))
            isReverse = CBool(GetTextToCharNew(e, n, DIV))
            useTransition = CBool(GetTextToCharNew(e, n, DIV))

            rangeMin = GetTextToCharNew(e, n, DIV)
            If MyVER >= 12.46 Then
                JointEnd_Free = CBool(GetTextToCharNew(e, n, DIV))
                JointStart_Free = CBool(GetTextToCharNew(e, n, DIV))

            Else
                ' Older versions have no joint flags, so both ends default to not free.
                JointEnd_Free = False
                JointStart_Free = False
            End If

            If MyVER >= 12.48 Then
                JointTypeStart = GetTextToCharNew(e, n, DIV)
                JointTypeEnd = GetTextToCharNew(e, n, DIV)
            Else
                JointTypeEnd = 0
                JointTypeStart = 0
            End If

            ' rangeMax is read up to the line break, matching how ToString terminates the line.
            rangeMax = GetTextToCharNew(e, n, vbCrLf)

        End Sub

        ''' <summary>
        ''' Gives a short label showing the length to two decimals at most, for example "Main
        ''' (L=2.5)". Any kind other than main, hydraulic or joint yields Nothing.
        ''' </summary>
        Public Function getDescription() As String

            Select Case Type
                Case HYDWALECOMP_MAIN
                    Return String.Format("Main (L={0:0.##})", Length)
                Case HYDWALECOMP_HYDRAULIC

                    If isReverse Then
                        Return String.Format("Hydraulic Reverse (L={0:0.##})", Length)
                    Else
                        Return String.Format("Hydraulic (L={0:0.##})", Length)
                    End If

                Case HYDWALECOMP_JOINT
                    Return "Joint"
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns a code for the component's start (verIndex 0) or end (verIndex 1): 0 for main
        ''' and 1, 2 or 3 for hydraulic. A reversed hydraulic piece mirrors a forward one. Forward
        ''' gives 2 at the start and 1 or 3 at the end, while reverse gives 1 or 3 at the start and
        ''' 2 at the end, with 3 only when useTransition is set.
        ''' </summary>
        Public Function getTypeAtStartEnd(verIndex As Integer) As Integer
            Select Case verIndex
                Case 0
                    Select Case Type
                        Case HYDWALECOMP_MAIN
                            Return 0
                        Case HYDWALECOMP_HYDRAULIC
                            If isReverse Then
                                If useTransition Then
                                    Return 3
                                Else
                                    Return 1
                                End If
                            Else
                                Return 2

                            End If
                    End Select
                Case 1
                    Select Case Type
                        Case HYDWALECOMP_MAIN
                            Return 0
                        Case HYDWALECOMP_HYDRAULIC
                            If isReverse Then
                                Return 2
                            ElseIf useTransition Then
                                Return 3
                            Else
                                Return 1
                            End If
                    End Select
            End Select
            ' Reached for joint, padding or any other kind, and for a verIndex other than 0 or 1.
            Return -1
        End Function
    End Class


    Public Class SurfaceElevationHelper

        ''' <summary>
        ''' Builds a full surface model from the lite form by importing it into a new instance.
        ''' </summary>
        Public Shared Function GetDtmFromDtmLite(ByRef dtml As ValriLix.Dtm.sDtmLite) As ValriLix.Dtm.sDtm
            Dim dtm As New ValriLix.Dtm.sDtm()
            dtm.importFromDTMlite(dtml)
            Return dtm
        End Function
        ''' <summary>
        ''' find elev of surface at point. verticalDir is Z, skip angles atm.
        ''' </summary>
        Public Shared Function GetElevationFromDtmAtPoint(pX As Double, pY As Double, ByRef dtm As ValriLix.Dtm.sDtm, ByRef isPointInsideSurface As Boolean) As Double


            ' The point is searched in plan using x and y only. The elevation is interpolated
            ' inside the first triangle found, even if the search returns several.
            Dim p As New ValriLix.Dtm.sDtmVertexL()
            p.x = pX
            p.y = pY

            Dim foundtriangles As List(Of ValriLix.Dtm.sDtmTriangleL)
            foundtriangles = dtm.FindTriangleContainingPointInRange(p, True, dtm.VertexSearchRange)
            If foundtriangles.Count > 0 Then
                Dim ZcontactLoad As Double = dtm.InterpolatePointElevationInTriangle(pX, pY, foundtriangles(0).id)
                isPointInsideSurface = True
                Return ZcontactLoad
            Else
                isPointInsideSurface = False
                ' -99999 is returned with isPointInsideSurface set to False, so callers must check
                ' the flag rather than the value.
                Return (-99999)
            End If


        End Function

    End Class

    ''' <summary>
    ''' Describes what supports a wale end: the support kind (typ3), its index (N_SP), which end of
    ''' it (MySD), and its reaction in a given stage.
    ''' </summary>
    Public Class WalerFixityHelper

        Public i_SP As Integer
        ''' <summary>
        ''' N_SP starts at -1, meaning no support is set; only the typ3 = 2 branch checks for it.
        ''' </summary>
        Public N_SP As Integer = -1
        Public LS3 As Double
        Public typ3 As Integer
        Public MySD As Integer

        Public n_SP_common As New List(Of Integer)

        ''' <summary>
        ''' Exchanges the five scalar fields with v; n_SP_common is not exchanged.
        ''' </summary>
        Public Sub SwapValuesWith(ByRef v As WalerFixityHelper)

            SwapValues(v.LS3, LS3)
            SwapValues(v.typ3, typ3)
            SwapValues(v.MySD, MySD)
            SwapValues(v.N_SP, N_SP)
            SwapValues(v.i_SP, i_SP)

        End Sub


        ''' <summary>
        ''' Returns the reaction of the support for stage MyN as a Double boxed in Object. The typ3
        ''' values are 0 for strut, 1 for anchor and 2 for an adjoining wale; any other value gives
        ''' 0.
        ''' </summary>
        Public Function GetReaction(ByRef P3 As Project3D_Deep, ByRef MyN As Integer,
                           ByVal ToHorizontal As Boolean, ByVal ProjectToDirection As Boolean,
                           ByVal angW As Double) As Object


            Dim kx2 As Double = 0

            Select Case typ3
                Case 0

                    With P3.Struts3D(N_SP)
                        ' MySD = 0 takes the force at the strut's start and any other value takes
                        ' the force at its end.
                        If MySD = 0 Then
                            kx2 = .MySupport.FxST(MyN)
                        Else
                            kx2 = .MySupport.FxEND(MyN)
                        End If

                        ' Scales to the horizontal component by the cosine of the vertical angle.
                        ' For example, 100 at 30 degrees gives about 86.6. Here the angle is used
                        ' as returned, while the anchor branch converts its angleZ from degrees
                        ' first.
                        If ToHorizontal Then
                            kx2 *= Abs(Cos(.MyAngleZ(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)))
                        End If

                        If ProjectToDirection Then
                            Dim anglep As Double = .MyAngle(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                            Dim rX As Double = kx2 * Math.Cos(anglep)
                            Dim rY As Double = kx2 * Math.Sin(anglep)

                            ' Splitting the force along anglep and then dotting it with the unit
                            ' vector at angW gives kx2·cos(anglep − angW). For example, 100 at 60
                            ' degrees projected onto angW = 0 gives 50, and perpendicular
                            ' directions give 0.
                            kx2 = (rX) * Math.Cos(angW) + rY * Math.Sin(angW)

                        End If

                        Return kx2

                    End With


                Case 1
                    kx2 = P3.Anchors3D(N_SP).MySupport.Fx(MyN)

                    If ToHorizontal Then
                        kx2 *= Abs(Cos(Mod_Math.RAD(P3.Anchors3D(N_SP).angleZ)))
                    End If


                    If ProjectToDirection Then
                        Dim anglep As Double = P3.Anchors3D(N_SP).MyAngle(P3.NODES, P3.WaleSegments, True)

                        Dim rX As Double = kx2 * Math.Cos(anglep)
                        Dim rY As Double = kx2 * Math.Sin(anglep)

                        kx2 = (rX) * Math.Cos(angW) + rY * Math.Sin(angW)
                    End If

                    Return kx2

                ' For a neighbouring wale, the axial force at the touching end is always projected
                ' onto angW, whatever ToHorizontal and ProjectToDirection say.
                Case 2
                    If N_SP >= 0 Then

                        Try

                            Dim anglep As Double = 0
                            ' MySD = 0 takes the axial force at the first element's start with the
                            ' start-side angle; otherwise it takes the last element's end force
                            ' with the end-side angle.
                            If MySD = 0 Then
                                kx2 = P3.WaleSegments(N_SP).MyWaler.RES(MyN).PJ(0)
                                anglep = P3.WaleSegments(N_SP).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)

                            Else
                                Dim nnn As Integer = P3.WaleSegments(N_SP).MyWaler.RES(MyN).PI.GetUpperBound(0)
                                kx2 = P3.WaleSegments(N_SP).MyWaler.RES(MyN).PI(nnn)
                                anglep = P3.WaleSegments(N_SP).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)

                            End If

                            Dim rX As Double = kx2 * Math.Cos(anglep)
                            Dim rY As Double = kx2 * Math.Sin(anglep)

                            kx2 = (rX) * Math.Cos(angW) + rY * Math.Sin(angW)

                        Catch ex As Exception
                            ' Any failure while reading the neighbour's results, such as missing
                            ' stage results, is reported as a zero reaction.
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
            End Select


            Return kx2
        End Function
    End Class


    ''' <summary>
    ''' Where a hydraulic wale is placed: its start offset and hydraulic length, whether the offset
    ''' is measured from the end, and whether it is only a joint.
    ''' </summary>
    Public Structure HYDwaleLocationData
        Public OptLocateFromEnd As Boolean
        Public IsOnlyJoint As Boolean
        Public xStart As Double
        Public Lhyd As Double
    End Structure


End Module
