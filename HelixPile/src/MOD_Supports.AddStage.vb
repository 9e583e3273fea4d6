' Grows each per-stage array of a support to hold a new stage MyN, seeding its settings from the
' previous stage and clearing its results and prestress.
Partial Module MOD_Supports

    Partial Public Class Support

        Public Sub AddStage(MyN As Integer)
            ' MyN must be at least 1, since stage MyN-1 seeds the new stage; for MyN = 3, values
            ' come from index 2.
            Dim Nprevious As Integer = MyN - 1 'previous stage
            ' ReDim Preserve keeps entries 0 to MyN-1 and gives index MyN its type's default,
            ' which arrays not assigned below keep.
            ReDim Preserve IsActive(MyN), Fx(MyN), RmaxDYNAMIC(MyN), RminDYNAMIC(MyN)
            ReDim Preserve FxBasic(MyN), IsPrestressed(MyN), Prestress(MyN)
            ReDim Preserve IsActive(MyN), IsFixedatEnd(MyN), IsFixedatWall(MyN), AutoLength(MyN)
            ReDim Preserve Pall(MyN), Pthermal(MyN), PallGEO(MyN), Pult(MyN), PallSTR(MyN), PultGEO(MyN), PultSTR(MyN), ResultsExist(MyN), StressCheck(MyN), wL(MyN), ThermalE(MyN), Temperature(MyN), PaccidentH(MyN), PaccidentY(MyN), uBottom(MyN)
            ReDim Preserve ML(MyN), MR(MyN), MLfactored(MyN), MRfactored(MyN), MxULTtop(MyN), VL(MyN), VR(MyN), VLfactored(MyN), VRfactored(MyN), VultL(MyN), VultR(MyN), TreatSlabAsPlug(MyN)
            ReDim Preserve CapGEOcalc(MyN), CapSTRcalc(MyN)
            ReDim Preserve MSE_DirectFSsliding(MyN), MSE_Eccentricity(MyN)
            ResultsExist(MyN) = False
            StressCheck(MyN) = 0
            IsActive(MyN) = IsActive(Nprevious)
            Fx(MyN) = Fx(Nprevious)
            IsPrestressed(MyN) = False
            Prestress(MyN) = 0
            IsActive(MyN) = IsActive(Nprevious)
            IsFixedatEnd(MyN) = IsFixedatEnd(Nprevious)
            IsFixedatWall(MyN) = IsFixedatWall(Nprevious)
            AutoLength(MyN) = AutoLength(Nprevious)
            wL(MyN) = wL(Nprevious)
            ThermalE(MyN) = ThermalE(Nprevious)
            Temperature(MyN) = Temperature(Nprevious)
            TreatSlabAsPlug(MyN) = TreatSlabAsPlug(Nprevious)
            PaccidentH(MyN) = PaccidentH(Nprevious)
            PaccidentY(MyN) = PaccidentY(Nprevious)

            ' A Clone of the previous stage's entry is appended; it sits at index MyN only if the
            ' list held exactly MyN items.
            SoilReinfStageParam.Add(SoilReinfStageParam(Nprevious).Clone())


        End Sub

    End Class
End Module
