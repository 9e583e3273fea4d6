' Reads a SoilNail from a delimited text record, copies nails, and keeps their per-stage arrays in
' step as stages are added, inserted or removed. FromString consumes values in a fixed order and
' advances the shared position n; fields added in later file versions are read only when MyVER is
' high enough and are otherwise given defaults. Six per-stage input arrays (IsActive, CustomCap,
' CapLoss, UseCapacityLoss, UseCustomCap, Tcorroded) are indexed by stage and must keep the same
' upper bound, because several methods size all of them from IsActive alone. Result arrays are
' sized separately by ResetResults. CalcLtotal and SetAngle derive geometry from the head (X, Z)
' and the end point (X2, Z2).
Option Strict Off
Option Explicit On
Imports HelixPile.ModMain
Imports ZedGraph
Imports System.Math
Imports Clipper2Lib
Imports HelixPile.modDeclarations
Imports HelixPile.ModTA
Imports HelixPile.ModBackCalcs
Imports HelixPile.ModAnalysisNew

Partial Module MOD_SlopeStabl
    Partial Public Class SoilNail

        'plate design

        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double)
            ' n is passed ByRef and moves past each value as it is read, so the read order here
            ' must match the order in which the record was written. Option Strict Off lets each
            ' returned value convert implicitly to the field's type.
            Name = ModMain.GetTextToCharNew(e, n)
            TiebackIndex = ModMain.GetTextToCharNew(e, n, DIVS, True)
            Ltotal = ModMain.GetTextToCharNew(e, n, DIVS, True)
            Lfree = ModMain.GetTextToCharNew(e, n, DIVS, True)
            Lfix = ModMain.GetTextToCharNew(e, n, DIVS, True)
            Angle = ModMain.GetTextToCharNew(e, n, DIVS, True)
            S = ModMain.GetTextToCharNew(e, n, DIVS, True)
            IsPermanent = ModMain.GetTextToCharNew(e, n, DIVS, True)
            ExamineInternal = ModMain.GetTextToCharNew(e, n, DIVS, True)
            IncludeShear = ModMain.GetTextToCharNew(e, n, DIVS, True)
            X = ModMain.GetTextToCharNew(e, n, DIVS, True)
            Z = ModMain.GetTextToCharNew(e, n, DIVS, True)
            X1 = ModMain.GetTextToCharNew(e, n, DIVS, True)
            Z1 = ModMain.GetTextToCharNew(e, n, DIVS, True)
            X2 = ModMain.GetTextToCharNew(e, n, DIVS, True)
            Z2 = ModMain.GetTextToCharNew(e, n, DIVS, True)
            nDIV = ModMain.GetTextToCharNew(e, n, DIVS, True)
            DL = ModMain.GetTextToCharNew(e, n)
            ' UsePercentageLoss exists only from version 8.159 on, so older records get False.
            If (MyVER >= 8.159) Then
                UsePercentageLoss = ModMain.GetTextToCharNew(e, n)
            Else
                UsePercentageLoss = False
            End If
            If (MyVER >= 8.191) Then
                AnglePlate = ModMain.GetTextToCharNew(e, n)
            Else
                ' Older records store no plate angle, so it defaults to the nail angle plus 90;
                ' for example, Angle 15 gives 105.
                AnglePlate = Angle + 90
            End If

            Dim j As Integer
            ' j is the upper bound rather than a count, so j = 2 reads three stage records. Each
            ' stage record ends at ControlChars.Cr after CustomCap.
            j = ModMain.GetTextToCharNew(e, n)
            Me.RedimInputParameters(j)
            For i = 0 To j
                Me.IsActive(i) = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.UseCapacityLoss(i) = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.CapLoss(i) = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.Tcorroded(i) = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.UseCustomCap(i) = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.CustomCap(i) = ModMain.GetTextToCharNew(e, n, ControlChars.Cr)
            Next
            ' Plate settings exist from 9.04 on. Older records get a used plate at index 0 with
            ' option 1, no offset and no user strength. In both cases the connection point starts
            ' at the nail head.
            If (MyVER >= 9.04) Then
                Me.UsePlate = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.PlateIndex = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.PlatePositionOption = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.PlateConnectOffset = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.PlateUseUserStrength = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.PlateUserStrength = ModMain.GetTextToCharNew(e, n)
                Me.PlateConnectPosition.X = Me.X
                Me.PlateConnectPosition.Y = Me.Z
            Else
                Me.UsePlate = True
                Me.PlateIndex = 0
                Me.PlatePositionOption = 1
                Me.PlateConnectOffset = 0
                Me.PlateUseUserStrength = False
                Me.PlateUserStrength = 0
                Me.PlateConnectPosition.X = Me.X
                Me.PlateConnectPosition.Y = Me.Z
            End If
            ' From 9.041 on, the stored connection point replaces the head default. For earlier
            ' records, ConnectToFacing and FacingIndex keep whatever values they already had.
            If (MyVER >= 9.041) Then
                Me.PlateConnectPosition.X = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.PlateConnectPosition.Y = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.ConnectToFacing = ModMain.GetTextToCharNew(e, n, DIVS, True)
                Me.FacingIndex = ModMain.GetTextToCharNew(e, n)
            End If


        End Sub

        ''' <summary>
        ''' S2 must already exist. Its stage input arrays are resized to this nail's stage count,
        ''' and ResetResults reallocates its result arrays, so results are cleared rather than
        ''' copied.
        ''' </summary>
        Public Sub Copy(ByRef S2 As SoilNail)
            S2.Name = Me.Name
            S2.TiebackIndex = Me.TiebackIndex
            S2.Ltotal = Me.Ltotal
            S2.Lfree = Me.Lfree
            S2.Lfix = Me.Lfix
            S2.Angle = Me.Angle
            S2.IsPermanent = Me.IsPermanent
            S2.ExamineInternal = Me.ExamineInternal
            S2.IncludeShear = Me.IncludeShear
            S2.X = Me.X
            S2.Z = Me.Z
            S2.X1 = Me.X1
            S2.Z1 = Me.Z1
            S2.X2 = Me.X2
            S2.Z2 = Me.Z2
            S2.nDIV = Me.nDIV
            S2.DL = Me.DL
            S2.S = Me.S
            S2.AnglePlate = Me.AnglePlate
            S2.UsePercentageLoss = Me.UsePercentageLoss

            S2.UsePlate = Me.UsePlate
            S2.PlateIndex = Me.PlateIndex
            S2.PlatePositionOption = Me.PlatePositionOption
            S2.PlateConnectOffset = Me.PlateConnectOffset
            S2.PlateUseUserStrength = Me.PlateUseUserStrength
            S2.PlateUserStrength = Me.PlateUserStrength

            S2.PlateConnectPosition = Me.PlateConnectPosition

            S2.ConnectToFacing = Me.ConnectToFacing
            S2.FacingIndex = Me.FacingIndex

            Dim i As Integer
            ' The IsActive bound is used for all six input arrays, so those arrays must share one
            ' length.
            Dim j As Integer = Me.IsActive.GetUpperBound(0)
            S2.RedimInputParameters(j)
            S2.ResetResults(j)
            For i = 0 To j
                S2.IsActive(i) = Me.IsActive(i)
                S2.UseCapacityLoss(i) = Me.UseCapacityLoss(i)
                S2.CapLoss(i) = Me.CapLoss(i)
                S2.Tcorroded(i) = Me.Tcorroded(i)
                S2.UseCustomCap(i) = Me.UseCustomCap(i)
                S2.CustomCap(i) = Me.CustomCap(i)
            Next

        End Sub
        ''' <summary>
        ''' S2 is cleared first. Each nail in S1 is then copied into a new SoilNail and added in the
        ''' same order.
        ''' </summary>
        Public Shared Sub CopyList(ByRef S1 As List(Of SoilNail), ByRef S2 As List(Of SoilNail))
            S2.Clear()
            For Each nail In S1
                Dim Temp As New SoilNail
                nail.Copy(Temp)
                S2.Add(Temp)
            Next
        End Sub

        ''' <summary>
        ''' ReDim Preserve keeps existing stage values up to nST. New entries take default values
        ''' (False or 0), and shrinking drops the highest stages.
        ''' </summary>
        Public Sub RedimInputParameters(ByVal nST As Integer)
            ReDim Preserve Me.IsActive(nST)
            ReDim Preserve Me.CustomCap(nST)
            ReDim Preserve Me.CapLoss(nST)
            ReDim Preserve Me.Tcorroded(nST)
            ReDim Preserve Me.UseCapacityLoss(nST)
            ReDim Preserve Me.UseCustomCap(nST)
        End Sub
        ''' <summary>
        ''' ReDim without Preserve discards all previous results. Each array gets Nst + 1 entries,
        ''' and Tc has 5 rows by Nst + 1 stages.
        ''' </summary>
        Public Sub ResetResults(ByVal Nst As Integer)
            ReDim Me.Fx(Nst)
            ReDim Me.FxMAX(Nst)
            ReDim Me.Fhead(Nst)
            ReDim Me.IxxCalc(Nst)
            ReDim Me.SxxCalc(Nst)
            ReDim Me.Tc(4, Nst)
            ReDim Me.Tshear(Nst)
            ReDim Me.TshearMax(Nst)
            ReDim Me.XintShear(Nst)
            ReDim Me.ZintShear(Nst)
            ReDim Me.IintShear(Nst)
            ReDim Me.XintShearMAX(Nst)
            ReDim Me.ZintShearMAX(Nst)
            ReDim Me.IintShearMAX(Nst)
            ReDim Me.DRside(Nst)

            ReDim Me.StressCheck(Nst)
            ReDim Me.StressCheckGEO(Nst)
            ReDim Me.StressCheckSTR(Nst)
            ReDim Me.StressCheckSTRV(Nst)
            ReDim Me.Pall(Nst)
            ReDim Me.Pult(Nst)
            ReDim Me.PallSTR(Nst)
            ReDim Me.PallGEO(Nst)
            ReDim Me.PultSTR(Nst)
            ReDim Me.PultGEO(Nst)
            ReDim Me.FS_GEO(Nst)
            ReDim Me.PultSTRV(Nst)
            ReDim Me.MultSRT(Nst)


            'plate stuff
            ReDim Me.PlateBearingStrengthGEO(Nst)
            ReDim Me.PlateBearingStrengthSTR(Nst)
            ReDim Me.PlateBendingM(Nst)
            ReDim Me.PlateBendingStrength(Nst)
            ReDim Me.PlateRATM(Nst)
            ReDim Me.PlateRATP(Nst)
            ReDim Me.PlatePunchingArea(Nst)
            ReDim Me.PlatePunchingDistance(Nst)
            ReDim Me.PlatePunchingPerimeter(Nst)

        End Sub

        ''' <summary>
        ''' When OptionSetAllB is set, the given range is replaced by every stage. An out-of-range
        ''' index raises an exception that is swallowed, so stages before it stay set; for example,
        ''' 1 to 5 with upper bound 3 sets stages 1 to 3.
        ''' </summary>
        Public Sub SetActiveFrom(ByVal MyN1 As Integer, ByVal MyN2 As Integer, ByRef StateB As Boolean, ByVal OptionSetAllB As Boolean)
            If (OptionSetAllB) Then
                MyN1 = 0
                MyN2 = Me.IsActive.GetUpperBound(0)
            End If
            Try
                For i = MyN1 To MyN2
                    Me.IsActive(i) = StateB
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The new last stage takes its input from the previous last stage; for example, upper
        ''' bound 2 becomes 3, and stage 3 copies stage 2.
        ''' </summary>
        Public Sub AddStage()
            Dim nST As Integer = Me.IsActive.GetUpperBound(0) + 1
            Call RedimInputParameters(nST)
            Call CopyStageInput(nST - 1, nST)
        End Sub
        ''' <summary>
        ''' After the removal, the other five arrays are resized to the upper bound of IsActive so
        ''' that all six keep the same length.
        ''' </summary>
        Public Sub DeleteStage(ByRef nDEL As Integer)
            Call Array_RemoveItem(Me.IsActive, nDEL)
            Call Array_RemoveItem(Me.CustomCap, nDEL)
            Call Array_RemoveItem(Me.UseCustomCap, nDEL)
            Call Array_RemoveItem(Me.CapLoss, nDEL)
            Call Array_RemoveItem(Me.UseCapacityLoss, nDEL)
            Call Array_RemoveItem(Me.Tcorroded, nDEL)
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            ReDim Preserve Me.CustomCap(nST)
            ReDim Preserve Me.CapLoss(nST)
            ReDim Preserve Me.UseCapacityLoss(nST)
            ReDim Preserve Me.Tcorroded(nST)
            ReDim Preserve Me.UseCustomCap(nST)
        End Sub
        ''' <summary>
        ''' A stage is first appended, then the loop shifts stages iST onward up by one. It runs
        ''' top-down so that each value moves before it is overwritten. For example, with upper
        ''' bound 2 and iST = 1, it copies 2 to 3 and then 1 to 2. Stages 1 and 2 end up equal,
        ''' ready for the new stage 1 to be edited.
        ''' </summary>
        Public Sub InsertStage(ByRef iST As Integer)
            Call AddStage()
            Dim k As Integer
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            Try
                For k = nST To iST + 1 Step -1
                    Call CopyStageInput(k - 1, k)
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Copies only the six input values from stage MyN1 to stage MyN2; result arrays are left
        ''' unchanged.
        ''' </summary>
        Public Sub CopyStageInput(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            Me.IsActive(MyN2) = Me.IsActive(MyN1)
            Me.CustomCap(MyN2) = Me.CustomCap(MyN1)
            Me.CapLoss(MyN2) = Me.CapLoss(MyN1)
            Me.UseCapacityLoss(MyN2) = Me.UseCapacityLoss(MyN1)
            Me.UseCustomCap(MyN2) = Me.UseCustomCap(MyN1)
            Me.Tcorroded(MyN2) = Me.Tcorroded(MyN1)
        End Sub

        ''' <summary>
        ''' Straight-line distance from the head to the end point; for example, offsets of 3 and 4
        ''' give 5.
        ''' </summary>
        Public Function CalcLtotal() As Double
            Return Sqrt((X - X2) ^ 2 + (Z - Z2) ^ 2)
        End Function
        Public Sub SetAngle()
            ' The horizontal run over Ltotal gives an angle between 0 and 180 degrees, rounded to
            ' 3 decimals; for example, run 4 over length 5 gives 36.87. Ltotal must be nonzero and
            ' at least the run, otherwise Acos returns NaN.
            Angle = Math.Acos((X - X2) / Ltotal)
            Angle *= (180 / Math.PI)
            Angle = Math.Round(Angle, 3)
        End Sub
    End Class
End Module
