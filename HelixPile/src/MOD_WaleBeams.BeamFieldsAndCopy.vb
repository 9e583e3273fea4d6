' Manages the wale beam list. It writes and reads per-stage results, turns the list into a text
' block and back, creates a beam attached to a support, copies lists, and deletes a beam while
' keeping support references consistent. The text formats are symmetric: each writer emits a
' header line and then the upper index (count minus one), and the matching reader skips the header
' and loops from 0 to that index. An empty list is therefore stored as -1 and reads back as no
' beams. Supports refer to beams by list position through WaleBeamIndex and WaleBeamIndexEnd, so
' adding and deleting must keep those positions in step.
Imports System.Math
Imports CBIOS4NET
Imports OpenTK

Partial Module MOD_WaleBeams

    ''' <summary>
    ''' Writes a results header giving the beam count, then the upper index that ReadwalebeamResults
    ''' parses, then one results table per beam. Each beam's section is looked up in wls by the
    ''' beam's own Index, not by its list position.
    ''' </summary>
    Public Sub WriteWalebeamResults(ByRef MyW As List(Of WaleBeam), ByRef e As String, ByRef MyVER As Double, ByRef D As String, ByRef DS As DesignSection, ByRef wls As List(Of WaleSection))
        Dim i, n As Integer
        Dim txt As String
        ' If MyW is Nothing, reading Count throws. The catch then writes -1 as the upper index, so
        ' the loop below runs zero times and the reader also reads no tables.
        Try
            n = MyW.Count - 1
            e = e & "* RESULTS FOR WALEBEAMS (" & CStr(n + 1) & ")" & vbCrLf
            e = e & CStr(n) & vbCrLf
        Catch ex As Exception
            n = -1
            e = e & "* Walebeams do not exist, or results not available." & vbCrLf
            e = e & CStr(n) & vbCrLf
        End Try

        For i = 0 To n
            WriteWalebeamResultsTable(MyW(i), DS, e, MyVER, D, txt, wls(MyW(i).Index))
        Next
    End Sub

    ''' <summary>
    ''' Mirrors WriteWalebeamResults. It reads and discards the header line, then reads the next
    ''' line as the upper index n and reads n+1 tables into the existing beams. MyW must already
    ''' hold at least n+1 entries, because nothing is added here.
    ''' </summary>
    Public Sub ReadwalebeamResults(ByRef MyW As List(Of WaleBeam), ByRef nC As Integer, ByRef e As String, ByRef MyVER As Double, ByRef D As String, ByRef nFILE As Integer)
        ModMain.ReadFileLineAndResetN(e, nFILE, nC)
        Dim i, n As Integer
        ModMain.GetTextToCharNew(e, nC, ControlChars.Cr)
        ModMain.ReadFileLineAndResetN(e, nFILE, nC)
        n = CInt(ModMain.GetTextToCharNew(e, nC, ControlChars.Cr))

        For i = 0 To n
            ReadWalebeamResultsTable(MyW(i), nC, e, MyVER, D, nFILE)
        Next
    End Sub

    ''' <summary>
    ''' Parses the block produced by WalebeamsToString, with n as the running read position shared
    ''' with the caller. The first token (the start marker) is skipped, the second gives the upper
    ''' index, and the list is rebuilt from scratch. For example, "2" creates three beams. Each beam
    ''' advances n itself, and the final call consumes the end marker so the caller resumes after
    ''' the block.
    ''' </summary>
    Public Sub WalebeamsFromString(ByRef e As String, ByRef WAB As List(Of WaleBeam), ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer, ByRef DS As DesignSection)
        ModMain.GetTextToCharNew(e, n)
        Dim i As Integer
        Dim nW As Integer = CInt(ModMain.GetTextToCharNew(e, n))
        WAB.Clear()
        For i = 0 To nW
            WAB.Add(New WaleBeam)
            WAB(i).FromString(e, n, DIVS, MyVER)
        Next
        ModMain.GetTextToCharNew(e, n)
    End Sub

    ''' <summary>
    ''' Emits the start marker, the upper index, each beam's own text, and the end marker, which is
    ''' the exact token order WalebeamsFromString expects. With an empty list the index line is -1.
    ''' </summary>
    Public Function WalebeamsToString(ByRef WAB As List(Of WaleBeam), ByRef DIVS As String, MyVER As Double) As String
        Dim i, n As Integer
        Dim s As String
        s &= "*START DATA FOR ADDITIONAL WALE BEAMS" & vbCrLf
        n = WAB.Count - 1
        s = s & CStr(n) & vbCrLf
        For i = 0 To n
            Dim t As String
            t = WAB(i).ToString(DIVS, MyVER)
            s &= t
        Next
        s &= "*END DATA FOR ADDITIONAL WALE BEAMS" & vbCrLf
        Return s
    End Function

    ''' <summary>
    ''' Appends a beam for support iSUP and stage iST and links the two both ways. The new index
    ''' equals the count before the add, so with three existing beams the new beam is index 2+1=3
    ''' and is named "Wale beam 3". Its x and z start at 0 and are then set according to the support
    ''' Type.
    ''' </summary>
    Public Sub WaleBeam_AddNew(ByRef iST As Integer, ByRef iSUP As Integer, ByRef DS As DesignSection, ByRef Xnew As Double)
        Dim iW As Integer = DS.WaleBeams.Count - 1
        iW = iW + 1
        Dim Xsup As Double
        DS.WaleBeams.Add(New WaleBeam("Wale beam " & CStr(iW), iST, 0, iSUP, DS.GetNumberOfStages(), 0, 0))
        Xsup = DS.Supports(iSUP).X

        ' Support types not listed below leave x at 0 and Wallindex unset, but z and Supportindex
        ' are still assigned after the Select.
        Select Case DS.Supports(iSUP).Type
            Case 0
                DS.WaleBeams(iW).x = DS.Supports(iSUP).X
                DS.WaleBeams(iW).z = DS.Supports(iSUP).Z
                ' Or evaluates both sides. Without a right wall, or when WallIndexEnd is below -1,
                ' the beam always attaches to the support's start wall.
                If Not DS.UseRightWall Or DS.Supports(iSUP).WallIndexEnd < -1 Then
                    DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndex
                    DS.Supports(iSUP).WaleBeamIndex = iW
                    If DS.Supports(iSUP).Angle > 90 Then
                        DS.WaleBeams(iW).x = DS.Staging(DS.WaleBeams(iW).Wallindex).MyWall.X
                    End If
                Else
                    ' Picks whichever end of the support lies closer to Xnew. The far end sits at
                    ' Xsup - Lfree*cos(Angle). For example, Xsup=10, Lfree=4 and Angle=0 give a
                    ' far end of 6. With Xnew=7, |6-7|=1 is less than |10-7|=3, so the beam goes
                    ' to WallIndexEnd and the support's end link is set.
                    If Abs(Xsup - DS.Supports(iSUP).Lfree * Cos(DS.Supports(iSUP).Angle * PI / 180) - Xnew) < Abs(Xsup - Xnew) Then
                        DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndexEnd
                        DS.Supports(iSUP).WaleBeamIndexEnd = iW
                    Else
                        DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndex
                        DS.Supports(iSUP).WaleBeamIndex = iW
                    End If
                    ' Once the wall is chosen, x is taken from that wall's position, or from the
                    ' stage iST right surface of the second staging.
                    If DS.WaleBeams(iW).Wallindex = 0 Then
                        DS.WaleBeams(iW).x = DS.Staging(DS.WaleBeams(iW).Wallindex).MyWall.X
                    Else
                        DS.WaleBeams(iW).x = DS.Staging(1).S(iST).SurfaceR(0).X
                    End If
                End If

            ' Same end-selection logic as type 0. Here x comes from the stage iST surface of the
            ' chosen staging when Angle exceeds 90, or from the walls when both ends are in play.
            Case 1, 3
                If Not DS.UseRightWall Or DS.Supports(iSUP).WallIndexEnd < -1 Then
                    DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndex
                    DS.Supports(iSUP).WaleBeamIndex = iW
                    If DS.Supports(iSUP).Angle > 90 Then
                        If DS.WaleBeams(iW).Wallindex = 0 Then
                            DS.WaleBeams(iW).x = DS.Staging(0).S(iST).SurfaceR(0).X
                        Else
                            DS.WaleBeams(iW).x = DS.Staging(1).S(iST).SurfaceR(0).X
                        End If
                    End If
                Else
                    If Abs(Xsup - DS.Supports(iSUP).Lfree * Cos(DS.Supports(iSUP).Angle * PI / 180) - Xnew) < Abs(Xsup - Xnew) Then
                        DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndexEnd
                        DS.Supports(iSUP).WaleBeamIndexEnd = iW
                    Else
                        DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndex
                        DS.Supports(iSUP).WaleBeamIndex = iW
                    End If
                    If DS.WaleBeams(iW).Wallindex = 0 Then
                        DS.WaleBeams(iW).x = DS.Staging(0).S(iST).SurfaceR(0).X
                    Else
                        DS.WaleBeams(iW).x = DS.Staging(1).MyWall.X
                    End If
                End If

            ' Type 2 always attaches to the start wall. x is moved to the stage surface only for
            ' angles above 90.
            Case 2
                DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndex
                DS.Supports(iSUP).WaleBeamIndex = iW
                If DS.Supports(iSUP).Angle > 90 Then
                    If DS.WaleBeams(iW).Wallindex = 0 Then
                        DS.WaleBeams(iW).x = DS.Staging(0).S(iST).SurfaceR(0).X
                    Else
                        DS.WaleBeams(iW).x = DS.Staging(1).S(iST).SurfaceR(0).X
                    End If
                End If

            ' Types 4 and 5 always attach to the start wall and always take x from the stage iST
            ' surface.
            Case 4, 5
                DS.WaleBeams(iW).Wallindex = DS.Supports(iSUP).WallIndex
                DS.Supports(iSUP).WaleBeamIndex = iW
                If DS.WaleBeams(iW).Wallindex = 0 Then
                    DS.WaleBeams(iW).x = DS.Staging(0).S(iST).SurfaceR(0).X
                Else
                    DS.WaleBeams(iW).x = DS.Staging(1).S(iST).SurfaceR(0).X
                End If
        End Select

        DS.WaleBeams(iW).z = DS.Supports(iSUP).Z
        DS.WaleBeams(iW).Supportindex = iSUP
    End Sub

    ''' <summary>
    ''' Rebuilds WEL2 as an element-by-element copy of WEL1 in the same order, so beam indices held
    ''' by supports stay valid for the copy. Results are included only when OptionCopyResults is
    ''' set.
    ''' </summary>
    Public Sub CopyWaleBeams(WEL1 As List(Of WaleBeam), ByRef WEL2 As List(Of WaleBeam), ByRef OptionCopyResults As Boolean)
        WEL2.Clear()
        Dim i As Integer
        For i = 0 To WEL1.Count - 1
            WEL2.Add(New WaleBeam)
            WEL1(i).copy(WEL1(i), WEL2(i), OptionCopyResults)
        Next
    End Sub

    ''' <summary>
    ''' Removes beam iW and repairs every support reference to it. An invalid iW makes RemoveAt
    ''' throw, and the empty catch swallows that. After the references are fixed, support lengths
    ''' are rechecked against the first staging.
    ''' </summary>
    Public Sub DeleteWaleBeam(ByRef WEL As List(Of WaleBeam), ByRef iW As Integer, ByRef OptionCopyResults As Boolean, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim i As Integer
        Try
            WEL.RemoveAt(iW)
        Catch ex As Exception

        End Try

        Try
            ' Clearing links to iW must come before the decrement pass below. If the order were
            ' reversed, a link to iW+1 would first become iW and then be wrongly cleared.
            For i = 0 To DS.Supports.Count - 1
                If DS.Supports(i).WaleBeamIndex = iW Then
                    DS.Supports(i).WaleBeamIndex = -1
                End If
                If DS.Supports(i).WaleBeamIndexEnd = iW Then
                    DS.Supports(i).WaleBeamIndexEnd = -1
                End If
            Next

            ' Links above iW shift down by one to follow RemoveAt. For example, with iW=2 a link
            ' to 4 becomes 3, while -1 links are left alone.
            For i = 0 To DS.Supports.Count - 1
                If DS.Supports(i).WaleBeamIndex >= 0 AndAlso DS.Supports(i).WaleBeamIndex > iW Then
                    DS.Supports(i).WaleBeamIndex -= 1
                End If
                If DS.Supports(i).WaleBeamIndexEnd >= 0 AndAlso DS.Supports(i).WaleBeamIndexEnd > iW Then
                    DS.Supports(i).WaleBeamIndexEnd -= 1
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            MOD_Stages.Recheck_SupportLengths(DS.Supports, DS.Staging(0).S, DS.ProjectInfo, DS, P3)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Resets the shared WaleSupports list to a single default entry named "Wale support" and
    ''' initialised from the project information.
    ''' </summary>
    Public Sub CreateDefaultWaleSupports(ByRef MyI As ProjectInformation)
        WaleSupports.Clear()
        WaleSupports.Add(New WaleSupport)
        WaleSupports(0).SetDefault(MyI)
        WaleSupports(0).Name = "Wale support"
    End Sub

    Partial Public Class WaleBeam
        ''' <summary>
        ''' Per-beam input data plus per-stage result arrays. Stage arrays are indexed 0..nSt and
        ''' must be sized before stage indices are used.
        ''' </summary>
        Public Name As String
        Public x As Double
        Public z As Double
        Public tempXface As Double

        'Public bracing condtion (i.e. Not braced, Braced, Follow wall)
        Public TypeUnbracedY As Integer  '0: BraceD (|  |), 1: NOTbraced (|__ ), 2:Follow walls (|__|)

        Public LuserY As Double

        'Public Number of beams, Provisional use

        ' Public bracing spacing (i.e. LRFD/BS/UDL/USER)
        Public Ntype As Double                '1: LRFD, 2: BS, 3: UDL, 4: USER
        ''' <summary>
        ''' Read together with Ntype to define the bracing spacing.
        ''' </summary>
        Public Npercent As Double             ' in fraction of the unbraced length
        Public Nuser As Double

        'Basetype: (0: no slab, 1: top of bottom slab, 2: bottom slab soffit)

        'Results (Global arrangements)

        'Results if using this method for tunnel linings
        Public MyFS() As Double
        ''' <summary>
        ''' Per-stage shear capacities, sized together with the other result arrays in ResetResults.
        ''' </summary>
        Public VxULT(), VxALL(), VyULT(), VyALL() As Double
        ''' <summary>
        ''' First dimension is 0..1 (two checks per stage), second is the stage index.
        ''' </summary>
        Public SLCHECK(,) As Concrete_Check
        Public iSTmaxCHK As Integer
        Public StressCheckmax, StressCheckMmax, StressCheckVmax As Double
        Public MxxMax, MyyMax, VxxMax, VyyMax, Pmax As Double

        Public MxxMaxGlobal, MyyMaxGlobal, VxxMaxGlobal, VyyMaxGlobal, PmaxGlobal As Double
        Public StressCheckmaxGlobal, StressCheckMmaxGlobal, StressCheckVmaxGlobal As Double

        Public DetectPath As DetectionPath

        Public IsSlave As Boolean
        Public LoadingString As String

        Public SupportOffset As Double

        ''' <summary>
        ''' Default beam with one stage slot (index 0) in P and IsActive. That stage is inactive,
        ''' since Boolean arrays start False.
        ''' </summary>
        Sub New()
            Name = " "
            ResetInputStages(0)

        End Sub

        ''' <summary>
        ''' Sizes the stage arrays to 0..nSt and marks stages iST through nSt active. iST must
        ''' therefore not exceed nSt.
        ''' </summary>
        Sub New(MyName As String, iST As Integer, ByRef iWall As Integer, ByRef iSup As Integer, ByRef nSt As Integer, ByRef Xnew As Double, Znew As Double)
            Name = MyName
            x = Xnew
            z = Znew

            ResetInputStages(nSt)
            Activatefrom(iST, nSt)
        End Sub

        ''' <summary>
        ''' Preserve keeps existing stage inputs up to the new bound and drops any beyond it when
        ''' shrinking.
        ''' </summary>
        Sub ResetInputStages(nSt As Integer)

            'Inputs
            ReDim Preserve P(nSt), IsActive(nSt)
        End Sub

        ''' <summary>
        ''' Recreates every result array without Preserve, so all previous results are discarded and
        ''' entries return to defaults.
        ''' </summary>
        Sub ResetResults(nSt As Integer)
            ReDim Mxx(nSt), Myy(nSt), Vxx(nSt), Vyy(nSt), MyFS(nSt)
            ReDim MxDL(nSt), MyDL(nSt)
            ReDim MxLLspan(nSt), MyLLspan(nSt), MxLLsup(nSt), MyLLsup(nSt)
            ReDim PDL(nSt), PLL(nSt)
            ReDim MxULT(nSt), MxALL(nSt), MyULT(nSt), MyALL(nSt)
            ReDim VxULT(nSt), VxALL(nSt), VyULT(nSt), VyALL(nSt)
            ReDim PULT(nSt), PALL(nSt)
            ReDim StressCheck(nSt), StressCheckM(nSt), StressCheckV(nSt)
            ReDim SLCHECK(1, nSt)
        End Sub
        ''' <summary>
        ''' Resizes the result arrays while keeping values up to the new bound. SLCHECK can be
        ''' preserved because only its last dimension changes.
        ''' </summary>
        Sub ResetResults(nSt As Integer, keepresults As Boolean)
            ReDim Preserve Mxx(nSt), Myy(nSt), Vxx(nSt), Vyy(nSt), MyFS(nSt)
            ReDim Preserve VxULT(nSt), VxALL(nSt), VyULT(nSt), VyALL(nSt)

            ReDim Preserve MxDL(nSt), MyDL(nSt)
            ReDim Preserve MxLLspan(nSt), MyLLspan(nSt), MxLLsup(nSt), MyLLsup(nSt)
            ReDim Preserve PDL(nSt), PLL(nSt)
            ReDim Preserve MxULT(nSt), MxALL(nSt), MyULT(nSt), MyALL(nSt)
            ReDim Preserve PULT(nSt), PALL(nSt)
            ReDim Preserve StressCheck(nSt), StressCheckM(nSt), StressCheckV(nSt)

            ReDim Preserve SLCHECK(1, nSt)

        End Sub

        ''' <summary>
        ''' Inclusive on both ends, so IsActive must already extend to n2 or the loop throws.
        ''' </summary>
        Sub Activatefrom(n1 As Integer, n2 As Integer)
            For i As Integer = n1 To n2
                IsActive(i) = True
            Next

        End Sub
        Sub Deactivatefrom(n1 As Integer, n2 As Integer)
            For i As Integer = n1 To n2
                IsActive(i) = False
            Next

        End Sub

        Sub ActivateAll()
            For i = 0 To IsActive.GetUpperBound(0)
                IsActive(i) = True

            Next
        End Sub

        Sub DeactivateAll()
            For i = 0 To IsActive.GetUpperBound(0)
                IsActive(i) = False

            Next
        End Sub

        ''' <summary>
        ''' Called on any instance, this copies W1 into W2 and ignores the instance itself. W2's
        ''' input arrays are resized to W1's stage count before copying so the loop below stays in
        ''' range.
        ''' </summary>
        Sub copy(ByRef W1 As WaleBeam, ByRef W2 As WaleBeam, OptionCopyResults As Boolean)
            Dim iSt = W1.IsActive.GetUpperBound(0)

            W2.ResetInputStages(iSt)
            W2.x = W1.x
            W2.Name = W1.Name

            W2.z = W1.z
            W2.BaseType = W1.BaseType


            W2.IsPointLoad = W1.IsPointLoad

            W2.Index = W1.Index
            W2.Angle = W1.Angle

            W2.Wallindex = W1.Wallindex
            W2.Supportindex = W1.Supportindex

            W2.Ntype = W1.Ntype
            W2.Nuser = W1.Nuser
            W2.Npercent = W1.Npercent

            W2.LunbracedY = W1.LunbracedY
            W2.Ltotal = W1.Ltotal
            W2.Lx = W1.Lx
            W2.LuserY = W1.LuserY
            W2.tempXface = W1.tempXface

            W2.WalerSectionType = W1.WalerSectionType
            W2.TypeUnbracedY = W1.TypeUnbracedY

            W2.SupportOffset = W1.SupportOffset
            For i = 0 To iSt
                W2.IsActive(i) = W1.IsActive(i)
                W2.P(i) = W1.P(i)
            Next

            If OptionCopyResults Then
                ' W2's results are rebuilt empty before copying. If one of W1's result arrays is
                ' missing or shorter, the swallowed exception leaves W2 with only the values
                ' copied up to that point.
                W2.ResetResults(iSt)

                Try
                    W2.iSTmaxCHK = W1.iSTmaxCHK
                    W2.StressCheckmax = W1.StressCheckmax
                    W2.StressCheckMmax = W1.StressCheckMmax
                    W2.StressCheckVmax = W1.StressCheckVmax

                    W2.MxxMax = W1.MxxMax
                    W2.MyyMax = W1.MyyMax
                    W2.VxxMax = W1.VxxMax
                    W2.VyyMax = W1.VyyMax
                    W2.Pmax = W1.Pmax

                    W2.MxxMaxGlobal = W1.MxxMaxGlobal
                    W2.MyyMaxGlobal = W1.MyyMaxGlobal
                    W2.VxxMaxGlobal = W1.VxxMaxGlobal
                    W2.VyyMaxGlobal = W1.VyyMaxGlobal
                    W2.PmaxGlobal = W1.PmaxGlobal

                    W2.StressCheckmaxGlobal = W1.StressCheckmaxGlobal
                    W2.StressCheckMmaxGlobal = W1.StressCheckMmaxGlobal
                    W2.StressCheckVmaxGlobal = W1.StressCheckVmaxGlobal



                    For i = 0 To iSt
                        W2.Mxx(i) = W1.Mxx(i)
                        W2.Myy(i) = W1.Myy(i)
                        W2.Vxx(i) = W1.Vxx(i)
                        W2.Vyy(i) = W1.Vyy(i)
                        W2.MyFS(i) = W1.MyFS(i)
                        W2.MxDL(i) = W1.MxDL(i)
                        W2.MyDL(i) = W1.MyDL(i)

                        W2.MxLLspan(i) = W1.MxLLspan(i)
                        W2.MyLLspan(i) = W1.MyLLspan(i)

                        W2.MxLLsup(i) = W1.MxLLsup(i)
                        W2.MyLLsup(i) = W1.MyLLsup(i)
                        W2.PDL(i) = W1.PDL(i)
                        W2.PLL(i) = W1.PLL(i)

                        W2.MxULT(i) = W1.MxULT(i)
                        W2.MxALL(i) = W1.MxALL(i)
                        W2.MyULT(i) = W1.MyULT(i)
                        W2.MyALL(i) = W1.MyALL(i)
                        W2.VxULT(i) = W1.VxULT(i)
                        W2.VxALL(i) = W1.VxALL(i)
                        W2.VyULT(i) = W1.VyULT(i)
                        W2.VyALL(i) = W1.VyALL(i)


                        W2.PULT(i) = W1.PULT(i)

                        W2.PALL(i) = W1.PALL(i)
                        W2.StressCheck(i) = W1.StressCheck(i)
                        W2.StressCheckM(i) = W1.StressCheckM(i)
                        W2.StressCheckV(i) = W1.StressCheckV(i)
                        W2.SLCHECK(0, i) = W1.SLCHECK(0, i)
                        W2.SLCHECK(1, i) = W1.SLCHECK(1, i)

                    Next
                Catch ex As Exception

                End Try

            End If

        End Sub
        ''' <summary>
        ''' Copies stage n1's activity and input onto stage n2 of the same beam. When requested, it
        ''' also copies the moment, axial-load and stress-check results. Both indices must be within
        ''' the arrays.
        ''' </summary>
        Sub copystage(ByRef n1 As Integer, ByRef n2 As Integer, OptionCopyResults As Boolean)

            IsActive(n2) = IsActive(n1)

            P(n2) = P(n1)


            If OptionCopyResults Then
                Try
                    Mxx(n2) = Mxx(n1)
                    Myy(n2) = Myy(n1)

                    MxDL(n2) = MxDL(n1)
                    MyDL(n2) = MyDL(n1)

                    MxLLspan(n2) = MxLLspan(n1)
                    MyLLspan(n2) = MyLLspan(n1)

                    MxLLsup(n2) = MxLLsup(n1)
                    MyLLsup(n2) = MyLLsup(n1)

                    PDL(n2) = PDL(n1)
                    PLL(n2) = PLL(n1)

                    MxULT(n2) = MxULT(n1)
                    MxALL(n2) = MxALL(n1)
                    MyULT(n2) = MyULT(n1)
                    MyALL(n2) = MyALL(n1)

                    PULT(n2) = PULT(n1)
                    PALL(n2) = PALL(n1)

                    StressCheck(n2) = StressCheck(n1)
                    StressCheckM(n2) = StressCheckM(n1)
                    StressCheckV(n2) = StressCheckV(n1)
                Catch ex As Exception

                End Try

            End If

        End Sub


    End Class

End Module
