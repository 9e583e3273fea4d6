' Removes one stage's entry from the per-stage arrays held in a Support record. When the removed
' index is below the last one, each later entry moves down one slot in all forty arrays, and every
' array is then cut to a new upper bound of nST - 1. Otherwise the arrays are only cut. The shift
' loop and both resize lists name the same forty arrays, so an array added to Support must be
' added to all three to keep indices aligned.
Partial Module MOD_Stages

    ''' <summary>
    ''' MyN is the zero-based index being removed and nST is the arrays' current upper bound. The
    ''' loop reads index nST through j, so each array must already reach that index. For example,
    ''' with nST = 3 and MyN = 1, slot 2 is copied into 1, slot 3 into 2, and the arrays end with
    ''' upper bound 2.
    ''' </summary>
    Public Sub Del_Stage_Support(ByRef SP As Support, ByVal MyN As Integer, ByVal nST As Integer)
        If (MyN < nST) Then
            ' The loop runs upward so each slot is overwritten only after its own value has been
            ' copied one slot lower. The stale duplicate left in slot nST is dropped by the resize
            ' below.
            For i = MyN To nST - 1
                Dim j As Integer = i + 1

                ' These nine copies sit outside any handler. An exception here reaches the caller
                ' and leaves the arrays partly shifted and not yet resized.
                SP.AutoLength(i) = SP.AutoLength(j)
                SP.Prestress(i) = SP.Prestress(j)
                SP.IsActive(i) = SP.IsActive(j)
                SP.wL(i) = SP.wL(j)
                SP.ThermalE(i) = SP.ThermalE(j)
                SP.Temperature(i) = SP.Temperature(j)
                SP.PaccidentH(i) = SP.PaccidentH(j)
                SP.PaccidentY(i) = SP.PaccidentY(j)
                SP.TreatSlabAsPlug(i) = SP.TreatSlabAsPlug(j)

                ' If one copy in this block throws, the exception is swallowed and the remaining
                ' copies in this block are skipped for this i only. Those slots keep their old
                ' values while the loop moves on.
                Try
                    SP.Fx(i) = SP.Fx(j)
                    SP.IsFixedatEnd(i) = SP.IsFixedatEnd(j)
                    SP.IsFixedatWall(i) = SP.IsFixedatWall(j)
                    SP.IsPrestressed(i) = SP.IsPrestressed(j)
                    SP.Pall(i) = SP.Pall(j)
                    SP.Pthermal(i) = SP.Pthermal(j)
                    SP.PallGEO(i) = SP.PallGEO(j)
                    SP.PallSTR(i) = SP.PallSTR(j)
                    SP.Pult(i) = SP.Pult(j)
                    SP.PultGEO(i) = SP.PultGEO(j)
                    SP.PultSTR(i) = SP.PultSTR(j)
                    SP.ResultsExist(i) = SP.ResultsExist(j)
                    SP.StressCheck(i) = SP.StressCheck(j)
                    SP.ML(i) = SP.ML(j)
                    SP.MR(i) = SP.MR(j)
                    SP.MCFactored(i) = SP.MCFactored(j)
                    SP.MLfactored(i) = SP.MLfactored(j)
                    SP.MRfactored(i) = SP.MRfactored(j)
                    SP.MxULTtop(i) = SP.MxULTtop(j)
                    SP.VL(i) = SP.VL(j)
                    SP.VR(i) = SP.VR(j)
                    SP.VLfactored(i) = SP.VLfactored(j)
                    SP.VRfactored(i) = SP.VRfactored(j)
                    SP.VultL(i) = SP.VultL(j)
                    SP.VultR(i) = SP.VultR(j)
                Catch ex As Exception
                End Try
                ' A separate handler keeps these six arrays shifting even when the block above
                ' stopped early for the same index.
                Try
                    SP.RmaxDYNAMIC(i) = SP.RmaxDYNAMIC(j)
                    SP.RminDYNAMIC(i) = SP.RminDYNAMIC(j)
                    SP.FxBasic(i) = SP.FxBasic(j)
                    SP.uBottom(i) = SP.uBottom(j)
                    SP.CapGEOcalc(i) = SP.CapGEOcalc(j)
                    SP.CapSTRcalc(i) = SP.CapSTRcalc(j)
                Catch ex As Exception
                End Try
            Next
            ' ReDim Preserve keeps indices 0 to nST - 1 and discards the last slot, whose value
            ' has already moved down. If nST is 0, newSize is -1 and every array becomes empty.
            Dim newSize As Integer = nST - 1
            ReDim Preserve SP.AutoLength(newSize)
            ReDim Preserve SP.RmaxDYNAMIC(newSize)
            ReDim Preserve SP.RminDYNAMIC(newSize)
            ReDim Preserve SP.Fx(newSize)
            ReDim Preserve SP.FxBasic(newSize)
            ReDim Preserve SP.IsActive(newSize)
            ReDim Preserve SP.IsFixedatEnd(newSize)
            ReDim Preserve SP.IsFixedatWall(newSize)
            ReDim Preserve SP.IsPrestressed(newSize)
            ReDim Preserve SP.Pall(newSize)
            ReDim Preserve SP.Pthermal(newSize)
            ReDim Preserve SP.PallGEO(newSize)
            ReDim Preserve SP.PallSTR(newSize)
            ReDim Preserve SP.Prestress(newSize)
            ReDim Preserve SP.Pult(newSize)
            ReDim Preserve SP.PultGEO(newSize)
            ReDim Preserve SP.PultSTR(newSize)
            ReDim Preserve SP.ResultsExist(newSize)
            ReDim Preserve SP.StressCheck(newSize)
            ReDim Preserve SP.wL(newSize)
            ReDim Preserve SP.ThermalE(newSize)
            ReDim Preserve SP.Temperature(newSize)
            ReDim Preserve SP.PaccidentH(newSize)
            ReDim Preserve SP.PaccidentY(newSize)
            ReDim Preserve SP.TreatSlabAsPlug(newSize)
            ReDim Preserve SP.uBottom(newSize)
            ReDim Preserve SP.ML(newSize)
            ReDim Preserve SP.MR(newSize)
            ReDim Preserve SP.MCFactored(newSize)
            ReDim Preserve SP.MLfactored(newSize)
            ReDim Preserve SP.MRfactored(newSize)
            ReDim Preserve SP.MxULTtop(newSize)
            ReDim Preserve SP.VL(newSize)
            ReDim Preserve SP.VR(newSize)
            ReDim Preserve SP.VLfactored(newSize)
            ReDim Preserve SP.VRfactored(newSize)
            ReDim Preserve SP.VultL(newSize)
            ReDim Preserve SP.VultR(newSize)
            ReDim Preserve SP.CapGEOcalc(newSize)
            ReDim Preserve SP.CapSTRcalc(newSize)
        Else
            ' Here MyN is at or past nST, so no shift happens and truncation drops only slot nST.
            ' With MyN = nST, that slot is exactly the entry being removed.
            Dim newSize As Integer = nST - 1
            ReDim Preserve SP.AutoLength(newSize)
            ReDim Preserve SP.Fx(newSize)
            ReDim Preserve SP.RmaxDYNAMIC(newSize)
            ReDim Preserve SP.RminDYNAMIC(newSize)
            ReDim Preserve SP.FxBasic(newSize)
            ReDim Preserve SP.IsActive(newSize)
            ReDim Preserve SP.IsFixedatEnd(newSize)
            ReDim Preserve SP.IsFixedatWall(newSize)
            ReDim Preserve SP.IsPrestressed(newSize)
            ReDim Preserve SP.Pall(newSize)
            ReDim Preserve SP.Pthermal(newSize)
            ReDim Preserve SP.PallGEO(newSize)
            ReDim Preserve SP.PallSTR(newSize)
            ReDim Preserve SP.Prestress(newSize)
            ReDim Preserve SP.Pult(newSize)
            ReDim Preserve SP.PultGEO(newSize)
            ReDim Preserve SP.PultSTR(newSize)
            ReDim Preserve SP.ResultsExist(newSize)
            ReDim Preserve SP.StressCheck(newSize)
            ReDim Preserve SP.wL(newSize)
            ReDim Preserve SP.ThermalE(newSize)
            ReDim Preserve SP.Temperature(newSize)
            ReDim Preserve SP.PaccidentH(newSize)
            ReDim Preserve SP.PaccidentY(newSize)
            ReDim Preserve SP.TreatSlabAsPlug(newSize)
            ReDim Preserve SP.ML(newSize)
            ReDim Preserve SP.MR(newSize)
            ReDim Preserve SP.MCFactored(newSize)
            ReDim Preserve SP.MLfactored(newSize)
            ReDim Preserve SP.MRfactored(newSize)
            ReDim Preserve SP.MxULTtop(newSize)
            ReDim Preserve SP.VL(newSize)
            ReDim Preserve SP.VR(newSize)
            ReDim Preserve SP.VLfactored(newSize)
            ReDim Preserve SP.VRfactored(newSize)
            ReDim Preserve SP.VultL(newSize)
            ReDim Preserve SP.VultR(newSize)
            ReDim Preserve SP.uBottom(newSize)
            ReDim Preserve SP.CapGEOcalc(newSize)
            ReDim Preserve SP.CapSTRcalc(newSize)
        End If
    End Sub

End Module
