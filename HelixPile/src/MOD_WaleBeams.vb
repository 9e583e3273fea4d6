' Appends a delimited text block of stage-by-stage results for one wale beam to the caller's
' string, with D as the column separator. The block has a name line, the stage upper bound and
' section type, then a column-name row, a unit row and one data row per stage, followed by four
' fixed lines of maxima. The section type picks the table layout: type 0 writes fourteen columns
' and type 1 writes twenty-one. If the stage data cannot be read, a -1 marker and a note are
' written instead.
Option Strict Off
Option Explicit On
Imports System.Data.SqlTypes
Imports Microsoft.Office.Interop
Imports TopoMarkMapProjections.Projections.Sweden
Imports Clipper2Lib

Partial Module MOD_WaleBeams
    Public WaleSupports As New List(Of WaleSupport)
    ''' <summary>
    ''' Only e is written to: text is appended, so the caller's string grows with each call. MyVER
    ''' and Name are not read in this routine.
    ''' </summary>
    Public Sub WriteWalebeamResultsTable(ByRef MyW As WaleBeam, ByRef Ds As DesignSection, ByRef e As String, ByRef MyVER As Double, ByRef D As String, ByRef Name As String, ByRef wls As WaleSection)
        Dim MaxIndex As Integer
        Dim i As Integer

        Dim FUnit, MUnit As String

        ' FUnit labels the force columns and MUnit labels the moment columns in the unit rows
        ' below.
        FUnit = Ds.ProjectInfo.UnitF
        MUnit = Ds.ProjectInfo.UnitM

        ''' WRITE FORCES ON WALE TO A STRING
        e = e + "* Walebeam " & MyW.Name & vbCrLf

        Try
            ' The bound of IsActive sets the row count. Every per-stage array read below must have
            ' at least MaxIndex + 1 elements, or the loop throws and control jumps to the Catch. A
            ' Nothing array throws here as well.
            MaxIndex = MyW.IsActive.GetUpperBound(0)
            ' An empty array gives an upper bound of -1. The explicit throw sends that case to the
            ' "do not exist" output instead of writing an empty table.
            If MaxIndex < 0 Then Throw New Exception
            ' This writes the upper bound, not the count. For example, five stages write 4.
            e = e & MaxIndex & vbCrLf
            e = e & wls.Type & vbCrLf


            ' A Type other than 0 or 1 writes no table rows, but the summary lines below are still
            ' written.
            Select Case wls.Type
                Case 0
                    e = e & "Stage" & D
                    e = e & "Paxial" & D
                    e = e & "MspanXX" & D
                    e = e & "MsupXX" & D
                    e = e & "MspanYY" & D
                    e = e & "MsupYY" & D
                    e = e & "Vxx" & D
                    e = e & "Vyy" & D
                    e = e & "Pcap" & D
                    e = e & "Mxcap" & D
                    e = e & "Mycap" & D
                    e = e & "Stresscheck" & D
                    e = e & "StresscheckM" & D
                    e = e & "StresscheckV" & vbCrLf
                    ' The unit row has no entry for the Stage column, so its first unit belongs to
                    ' Paxial. There are thirteen units for the thirteen remaining columns.
                    e = e & FUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & FUnit & D
                    e = e & FUnit & D
                    e = e & FUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & "-" & D
                    e = e & "-" & D
                    e = e & "-" & vbCrLf
                    ' Each row starts with the zero-based stage index, followed by that stage's
                    ' values in header order.
                    For i = 0 To MaxIndex
                        e = e & i & D
                        e = e & MyW.P(i) & D
                        e = e & MyW.Mxx(i) & D
                        e = e & MyW.MxLLsup(i) & D
                        e = e & MyW.Myy(i) & D
                        e = e & MyW.MyLLsup(i) & D
                        e = e & MyW.Vxx(i) & D
                        e = e & MyW.Vyy(i) & D
                        e = e & MyW.PULT(i) & D
                        e = e & MyW.MxULT(i) & D
                        e = e & MyW.MyULT(i) & D
                        e = e & MyW.StressCheck(i) & D
                        e = e & MyW.StressCheckM(i) & D
                        e = e & MyW.StressCheckV(i) & vbCrLf
                    Next i
                Case 1
                    e = e & "Stage" & D
                    e = e & "Paxial" & D
                    e = e & "MspanXX" & D
                    e = e & "MsupXX" & D
                    e = e & "MspanYY" & D
                    e = e & "MsupYY" & D
                    e = e & "Vxx" & D
                    e = e & "Vyy" & D
                    e = e & "Pult,span" & D
                    e = e & "Pult,sup" & D
                    e = e & "MxBot,span" & D
                    e = e & "MxBot,sup" & D
                    e = e & "MxTop,span" & D
                    e = e & "MxTop,sup" & D
                    e = e & "Vcap,span" & D
                    e = e & "Vcap,sup" & D
                    e = e & "FS,span" & D
                    e = e & "FS,sup" & D
                    e = e & "Stresscheck" & D
                    e = e & "StresscheckM" & D
                    e = e & "StresscheckV" & vbCrLf
                    e = e & FUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & FUnit & D
                    e = e & FUnit & D
                    e = e & FUnit & D
                    e = e & FUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & MUnit & D
                    e = e & FUnit & D
                    e = e & FUnit & D
                    e = e & "-" & D
                    e = e & "-" & D
                    e = e & "-" & D
                    e = e & "-" & D
                    e = e & "-" & vbCrLf
                    For i = 0 To MaxIndex
                        e = e & i & D
                        e = e & MyW.P(i) & D
                        e = e & MyW.Mxx(i) & D
                        e = e & MyW.MxLLsup(i) & D
                        e = e & MyW.Myy(i) & D
                        e = e & MyW.MyLLsup(i) & D
                        e = e & MyW.Vxx(i) & D
                        e = e & MyW.Vyy(i) & D
                        ' The span and support columns of each pair are filled from the same
                        ' array, so both cells always hold identical values.
                        e = e & MyW.PULT(i) & D
                        e = e & MyW.PULT(i) & D
                        ' All four MxBot and MxTop columns come from MxALL.
                        e = e & MyW.MxALL(i) & D
                        e = e & MyW.MxALL(i) & D
                        e = e & MyW.MxALL(i) & D
                        e = e & MyW.MxALL(i) & D
                        e = e & MyW.VxULT(i) & D
                        e = e & MyW.VxULT(i) & D
                        e = e & MyW.MyFS(i) & D
                        e = e & MyW.MyFS(i) & D
                        e = e & MyW.StressCheck(i) & D
                        e = e & MyW.StressCheckM(i) & D
                        e = e & MyW.StressCheckV(i) & vbCrLf
                    Next i
            End Select


            ' Everything after this marker has no headers, so a reader must parse it by position.
            ' The order is: unbraced length and check maxima; iSTmaxCHK with the maxima; the
            ' global maxima; then the global check maxima.
            e = e & "Write Lunbraced etc." & vbCrLf
            e = e & MyW.LunbracedY & D
            e = e & MyW.StressCheckmax & D
            e = e & MyW.StressCheckMmax & D
            e = e & MyW.StressCheckVmax & vbCrLf
            e = e & MyW.iSTmaxCHK & D
            e = e & MyW.MxxMax & D
            e = e & MyW.MyyMax & D
            e = e & MyW.VxxMax & D
            e = e & MyW.VyyMax & D
            e = e & MyW.Pmax & vbCrLf
            e = e & MyW.MxxMaxGlobal & D
            e = e & MyW.MyyMaxGlobal & D
            e = e & MyW.VxxMaxGlobal & D
            e = e & MyW.VyyMaxGlobal & D
            e = e & MyW.PmaxGlobal & vbCrLf
            e = e & MyW.StressCheckmaxGlobal & D
            e = e & MyW.StressCheckMmaxGlobal & D
            e = e & MyW.StressCheckVmaxGlobal & vbCrLf
        Catch ex As Exception
            MaxIndex = -1
            e = e & MaxIndex & vbCrLf
            e = e & "* results for this wall do not exist." & vbCrLf
        End Try

    End Sub

End Module
