' Turns CPT logs into project soils and borings. For each log in an inclusive index range, every
' sample interval becomes a new Soil placed after the existing soils, and one new Boring is added
' whose layers point at those soils by index and sit at elevations measured down from a given top
' elevation. Soil values come from the sample means, scaled by a unit converter chosen from the
' log's unit flag and the project's unit system; stiffness, Su and friction angle are then lowered
' by a multiple of their standard deviations. The CPTlog class holds a log and its samples,
' copies, appends and deletes logs in arrays, and writes and reads them as delimited text gated by
' a file version number. The soil list must be grown before the boring is built in the same
' iteration, because layer indices are computed from the soil count taken at that moment.
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODsoils
Imports HelixPile.MOD_BoringClass
Partial Module MOD_ImportCPT

    Partial Public Class ImportCPT

        ''' <summary>
        ''' Istart and Nfinish are inclusive indices into MyCPT, H_EL is the top elevation shared by
        ''' every log in the batch, TempM is how many standard deviations are subtracted, and
        ''' DoRound rounds the stored values.
        ''' </summary>
        Public Sub GenerateSoilsFromCPT(ByRef MyB As List(Of Boring), ByRef MyS As List(Of Soil), ByRef MyCPT As List(Of CPTlog), ByRef Istart As Integer, ByRef Nfinish As Integer, ByRef H_EL As Double, ByRef DoRound As Boolean, ByRef TempM As Double, ByRef MyI As ProjectInformation)
            Dim NC As Integer
            Dim BoringIndex As Integer
            Dim NumberOfLayers As Integer
            Dim i As Integer
            Dim j As Integer
            Dim N As Integer
            Dim dlta As Double
            Dim MyConv As UnitConversion
            Dim WaterModulus As Integer
            WaterModulus = 1000
            ' This converter only serves as a default, because each iteration replaces it
            ' according to the log's Units.
            MyConv = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1))
            For i = Istart To Nfinish
                ' This is the upper bound, so it is one less than the sample count; with 3 samples
                ' it is 2.
                NumberOfLayers = MyCPT(i).Samples.GetUpperBound(0)
                NC = MyS.Count - 1
                ' N is the new last soil index. With 5 existing soils (NC = 4) and 3 samples
                ' (NumberOfLayers = 2), N = 7 and the new soils take indices 5 to 7.
                N = NC + NumberOfLayers + 1
                Call Soil.RedimPreserve(MyS, N)
                ' Only the exact text "SI" picks the SI source units and the factor 1000; any
                ' other value picks UnitConvert(0) and the factor 2. The factor multiplies Es and
                ' qt after conversion.
                If MyCPT(i).Units = "SI" Then
                    WaterModulus = 1000
                    MyConv = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1))
                Else
                    WaterModulus = 2
                    MyConv = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                End If
                For j = 0 To NumberOfLayers
                    BoringIndex = NC + j + 1
                    MyS(BoringIndex).Name = "CPT " & i & ": " & j
                    Try
                        ' If no system colour exists for this index, the soil falls back to Khaki
                        ' rather than aborting the import.
                        MyS(BoringIndex).Color = GetSystemColor(BoringIndex)
                    Catch ex As Exception
                        MyS(BoringIndex).Color = System.Drawing.Color.Khaki
                    End Try
                    MyS(BoringIndex).gt = MyCPT(i).Samples(j).MeanGamma * MyConv.g
                    MyS(BoringIndex).gd = MyCPT(i).Samples(j).MeanGamma * MyConv.g
                    MyS(BoringIndex).FR = MyCPT(i).Samples(j).MeanPhi
                    MyS(BoringIndex).Su = MyCPT(i).Samples(j).MeanSu * MyConv.c
                    MyS(BoringIndex).Description = MyCPT(i).Samples(j).SBTnDescription
                    ' Eoed, E and Eu all receive this same converted Es, but only E is later
                    ' reduced by the standard deviation.
                    MyS(BoringIndex).Eoed = MyCPT(i).Samples(j).MeanEs * MyConv.S * WaterModulus
                    MyS(BoringIndex).Kx = MyCPT(i).Samples(j).MeanKsbt * MyConv.D
                    MyS(BoringIndex).Kz = MyCPT(i).Samples(j).MeanKsbt * MyConv.D

                    ' The branch is decided on the converted mean Su before the standard-deviation
                    ' reduction, so a sample whose Su is zero or negative is set up as drained.
                    If MyS(BoringIndex).Su > 0.0 Then
                        MyS(BoringIndex).SoilType = 1
                        MyS(BoringIndex).IsDrained = False
                        MyS(BoringIndex).IsUndrained = True


                        MyS(BoringIndex).Bond = 50.0 'kPa
                        MyS(BoringIndex).BondNails = 40.0 'kPa
                        MyS(BoringIndex).c = 0.0    'kPa
                        MyS(BoringIndex).Cc = 0.0 '- correction for compression index
                        MyS(BoringIndex).Ch = 0.0 '- correction for hydraulic conductivity
                        MyS(BoringIndex).Coefh = 0.0 'Eur/Eu
                        MyS(BoringIndex).Coefv = 1.0 'Evur/Eu
                        MyS(BoringIndex).Cr = 0.0 '- correction for swelling index
                        MyS(BoringIndex).Cv = 0.0 'correction for Coefficient of consolidation 
                        MyS(BoringIndex).e0 = 0.0 'kPa
                        MyS(BoringIndex).e50 = 0.0  '%
                        MyS(BoringIndex).f = 0.0  'kPa
                        ' Undrained soils get a fixed 28 degrees here, while drained soils take
                        ' these angles from the sample's mean phi.
                        MyS(BoringIndex).FRcv = 28.0 'degrees
                        MyS(BoringIndex).FRpeak = 28.0 'degrees
                        MyS(BoringIndex).Ks_Nails = 0.0 'kPa
                        MyS(BoringIndex).rEur = 3.0  '-
                        MyS(BoringIndex).rkur = 3.0  '-
                        MyS(BoringIndex).Kwu = 0.0  '-
                        MyS(BoringIndex).m = 1.0  '- (stress distribution/decay) kPa/m
                        MyS(BoringIndex).MinK = 0.0  '*
                        MyS(BoringIndex).MinSh = 0.0  '*
                        MyS(BoringIndex).Model = 0  ' we assume Mohr-Coulomb 0-default 1-HS soil
                        MyS(BoringIndex).nHammer = 68.0  '- (SPT N-factor hammer)
                        MyS(BoringIndex).nOCR = 0.5 '- (OCR exponent)
                        MyS(BoringIndex).nSPT = MyCPT(i).Samples(j).MeanN60
                        MyS(BoringIndex).Pa = 100.0  'kPa (atmospheric stress)
                        MyS(BoringIndex).PIindex = 0.0
                        MyS(BoringIndex).PL = 0 'default
                        MyS(BoringIndex).Pref = 100.0  '- (reference stress)
                        MyS(BoringIndex).qNK = 15.0  '- Nk factor default 15 (clays)
                        MyS(BoringIndex).SimpleClayType = 0

                        MyS(BoringIndex).SpringType = 0 ' - 0 standard distributed - 1 excavation fix - 2 anchor fix
                        MyS(BoringIndex).v = 0.45  '-
                        MyS(BoringIndex).yAngle = 0.0   'degrees

                    Else
                        MyS(BoringIndex).SoilType = 0
                        MyS(BoringIndex).IsDrained = True
                        MyS(BoringIndex).IsUndrained = False

                        MyS(BoringIndex).Bond = 50.0 'kPa
                        MyS(BoringIndex).BondNails = 40.0 'kPa
                        MyS(BoringIndex).c = 0.0    'kPa
                        MyS(BoringIndex).Cc = 0.0 ' - correction for compression index
                        MyS(BoringIndex).Ch = 0.0  '- correction for hydraulic conductivity
                        MyS(BoringIndex).Coefh = 1.0 'Eur/Eu
                        MyS(BoringIndex).Coefv = 0.0 'Evur/Eu
                        MyS(BoringIndex).Cr = 0.0 ' - correction for swelling index
                        MyS(BoringIndex).Cv = 0.0  'correction for Coefficient of consolidation        
                        MyS(BoringIndex).D50 = Nothing ' 'mm - mean grain size
                        MyS(BoringIndex).e0 = 0.0 'kPa
                        MyS(BoringIndex).e50 = 0.0  'm=%
                        MyS(BoringIndex).f = 0.0  'kPa
                        ' Drained soils use the measured mean phi for both the constant-volume and
                        ' the peak friction angle.
                        MyS(BoringIndex).FRcv = MyCPT(i).Samples(j).MeanPhi
                        MyS(BoringIndex).FRpeak = MyCPT(i).Samples(j).MeanPhi
                        MyS(BoringIndex).Ks_Nails = 0.0 'kPa
                        MyS(BoringIndex).rEur = 3.0  '-
                        MyS(BoringIndex).rkur = 3.0  '-
                        MyS(BoringIndex).Kwu = 0.0  '-
                        MyS(BoringIndex).m = 0.5  '- (stress distribution/decay) kPa/m
                        MyS(BoringIndex).MinK = 0.0 ' *
                        MyS(BoringIndex).MinSh = 0.0 '*
                        MyS(BoringIndex).Model = 0  ' we assume Mohr-Coulomb 0-default 1-HS soil
                        MyS(BoringIndex).nHammer = 68.0  '- (SPT N-factor hammer)
                        MyS(BoringIndex).nOCR = 0.5  '- (OCR exponent)
                        MyS(BoringIndex).nSPT = MyCPT(i).Samples(j).MeanN60
                        MyS(BoringIndex).Pa = 100.0  'kPa (atmospheric stress)
                        MyS(BoringIndex).PIindex = 0.0
                        MyS(BoringIndex).PL = 0 'default
                        MyS(BoringIndex).Pref = 100.0  '- (reference stress)
                        MyS(BoringIndex).qNK = 15.0  '- Nk factor default 15 (clays)
                        MyS(BoringIndex).SimpleClayType = 0
                        MyS(BoringIndex).SpringType = 0 ' - 0 standard distributed - 1 excavation fix - 2 anchor fix
                        MyS(BoringIndex).v = 0.4  '-
                        MyS(BoringIndex).yAngle = 0.0   'degrees

                    End If

                    MyS(BoringIndex).OCR = MyCPT(i).Samples(j).MeanOCR
                    MyS(BoringIndex).DR = MyCPT(i).Samples(j).MeanDr
                    MyS(BoringIndex).E = MyCPT(i).Samples(j).MeanEs * MyConv.S * WaterModulus
                    ' This repeats the value both branches already set, so rEur is 3.0 whichever
                    ' branch ran.
                    MyS(BoringIndex).rEur = 3.0
                    MyS(BoringIndex).N60 = MyCPT(i).Samples(j).MeanN60
                    MyS(BoringIndex).Eu = MyCPT(i).Samples(j).MeanEs * MyConv.S * WaterModulus
                    ' qC is scaled like Es, with the converter and the unit factor, while qS keeps
                    ' the raw mean friction without conversion.
                    MyS(BoringIndex).qC = MyCPT(i).Samples(j).MeanQt * MyConv.S * WaterModulus
                    MyS(BoringIndex).qS = MyCPT(i).Samples(j).MeanFriction
                    ' The Rankine coefficients use FR before the reduction further down, so they
                    ' reflect the mean angle, not the reduced one.
                    MyS(BoringIndex).KaCV = Rankine_Ka(MyS(BoringIndex).FR, False)
                    MyS(BoringIndex).KaP = Rankine_Ka(MyS(BoringIndex).FR, False)
                    MyS(BoringIndex).KpCV = Rankine_Kp(MyS(BoringIndex).FR, False)
                    MyS(BoringIndex).KpP = Rankine_Kp(MyS(BoringIndex).FR, False)
                    ' The angle is converted from degrees to radians; for FR = 30 this gives 1 -
                    ' 0.5 = 0.5.
                    MyS(BoringIndex).KoNC = 1.0 - Math.Sin(MyS(BoringIndex).FR * Math.PI / 180.0)

                    MyS(BoringIndex).UseInVariation = True
                    MyS(BoringIndex).VAR_C = True
                    MyS(BoringIndex).VAR_E = True
                    MyS(BoringIndex).VAR_FR = True
                    MyS(BoringIndex).VAR_K = True
                    MyS(BoringIndex).VAR_mE = True
                    MyS(BoringIndex).VAR_Rur = True
                    MyS(BoringIndex).VAR_Su = True

                    ' The unload-reload Poisson ratio copies the branch value, 0.45 for undrained
                    ' or 0.4 for drained.
                    MyS(BoringIndex).vur = MyS(BoringIndex).v
                    MyS(BoringIndex).STD_Fr = MyCPT(i).Samples(j).StdDevPhi
                    MyS(BoringIndex).STD_Su = MyCPT(i).Samples(j).StdDevSu


                    MyS(BoringIndex).LIMmD_c = 3.0
                    MyS(BoringIndex).LIMmD_E = 3.0
                    MyS(BoringIndex).LIMmD_Fr = 3.0
                    MyS(BoringIndex).LIMmD_K = 3.0
                    MyS(BoringIndex).LIMmD_mE = 3.0
                    MyS(BoringIndex).LIMmD_Rur = 3.0
                    MyS(BoringIndex).LIMmD_Su = 3.0
                    MyS(BoringIndex).LIMmL_Rur = 3.0
                    MyS(BoringIndex).LIMmU_c = 3.0
                    MyS(BoringIndex).LIMmU_E = 3.0
                    MyS(BoringIndex).LIMmU_Fr = 3.0
                    MyS(BoringIndex).LIMmU_K = 3.0
                    MyS(BoringIndex).LIMmU_mE = 3.0
                    MyS(BoringIndex).LIMmU_Rur = 3.0
                    MyS(BoringIndex).LIMmU_Su = 3.0

                    MyS(BoringIndex).kReese = 3.0
                    MyS(BoringIndex).STD_c = 0.0
                    MyS(BoringIndex).STD_E = MyCPT(i).Samples(j).StdDevEs
                    MyS(BoringIndex).STD_K = 0.0
                    MyS(BoringIndex).STD_Rur = 0.0
                    MyS(BoringIndex).STD_mE = 0.0
                    MyS(BoringIndex).SVeff = 100.0
                    MyS(BoringIndex).SVtot = 100.0

                    MyS(BoringIndex).Use_Percentages = True
                    MyS(BoringIndex).UseParatieResistance = False

                    ' With E = 20000, STD_E = 4000 and TempM = 1, E becomes 16000. A TempM of 0
                    ' keeps the means. Eoed, Eu, KoNC and the Rankine coefficients are not
                    ' reduced.
                    MyS(BoringIndex).E = MyS(BoringIndex).E - TempM * MyS(BoringIndex).STD_E 'take off one std by default 
                    MyS(BoringIndex).Su = MyS(BoringIndex).Su - TempM * MyS(BoringIndex).STD_Su 'take off one std by default 
                    MyS(BoringIndex).FR = MyS(BoringIndex).FR - TempM * MyS(BoringIndex).STD_Fr   'take off one std by default 

                    ' OCR is kept at 1.0 or more, whatever the sample reported.
                    MyS(BoringIndex).OCR = Math.Max(MyS(BoringIndex).OCR, 1.0)
                    If DoRound = True Then
                        MyS(BoringIndex).gt = Math.Round(MyS(BoringIndex).gt, 1)
                        MyS(BoringIndex).gd = Math.Round(MyS(BoringIndex).gd, 1)
                        MyS(BoringIndex).FR = Math.Round(MyS(BoringIndex).FR, 1)
                        MyS(BoringIndex).Su = Math.Round(MyS(BoringIndex).Su, 1)

                        MyS(BoringIndex).Eoed = Math.Round(MyS(BoringIndex).Eoed, 0)
                        MyS(BoringIndex).Kx = Math.Round(MyS(BoringIndex).Kx, 3)
                        MyS(BoringIndex).Kz = Math.Round(MyS(BoringIndex).Kz, 3)

                        MyS(BoringIndex).nSPT = Math.Round(MyS(BoringIndex).nSPT, 0)
                        MyS(BoringIndex).OCR = Math.Round(MyS(BoringIndex).OCR, 3)
                        MyS(BoringIndex).DR = Math.Round(MyS(BoringIndex).DR, 1)
                        MyS(BoringIndex).E = Math.Round(MyS(BoringIndex).E, 0)
                        MyS(BoringIndex).N60 = Math.Round(MyS(BoringIndex).N60, 0)
                        MyS(BoringIndex).Eu = Math.Round(MyS(BoringIndex).Eu, 0)
                        ' qC and qS are only reassigned their unrounded values here, so they are
                        ' never rounded.
                        MyS(BoringIndex).qC = MyCPT(i).Samples(j).MeanQt * MyConv.S * WaterModulus
                        MyS(BoringIndex).qS = MyCPT(i).Samples(j).MeanFriction
                        MyS(BoringIndex).KaCV = Math.Round(MyS(BoringIndex).KaCV, 3)
                        MyS(BoringIndex).KaP = Math.Round(MyS(BoringIndex).KaP, 3)
                        MyS(BoringIndex).KpCV = Math.Round(MyS(BoringIndex).KpCV, 3)
                        MyS(BoringIndex).KpP = Math.Round(MyS(BoringIndex).KpP, 3)
                        MyS(BoringIndex).KoNC = Math.Round(MyS(BoringIndex).KoNC, 3)
                        MyS(BoringIndex).STD_Fr = Math.Round(MyS(BoringIndex).STD_Fr, 1)
                        MyS(BoringIndex).STD_Su = Math.Round(MyS(BoringIndex).STD_Su, 1)
                        MyS(BoringIndex).STD_E = Math.Round(MyS(BoringIndex).STD_E, 0)

                        ' The clamp is applied again after rounding so the stored OCR stays at
                        ' least 1.0.
                        MyS(BoringIndex).OCR = Math.Max(MyS(BoringIndex).OCR, 1.0)
                    End If

                Next j

                dlta = MOD_3D_Project.Project3D.Borings.Count - 1

                ' The new boring goes at the end of MyB, and dlta then indexes it.
                MyB.Add(New Boring(True, False))

                dlta = MyB.Count - 1
                ' Layer 0 is a leading entry that is later set to repeat layer 1's soil index and
                ' elevation.
                MyB(dlta).MyLayers.Add(New SoilLayer)
                NumberOfLayers = NumberOfLayers + 1
                For j = 0 To NumberOfLayers - 1
                    MyB(dlta).MyLayers.Add(New SoilLayer)
                    ' Layer j + 1 points at the soil created for sample j. With NC = 4, sample 0
                    ' maps to soil 5.
                    MyB(dlta).MyLayers(j + 1).LayerIndx = j + NC + 1
                    ' The elevation is the top of the sample interval: H_EL = 100 and a StartDepth
                    ' of 2.5 with L = 1 give 97.5.
                    MyB(dlta).MyLayers(j + 1).EL = Math.Round(H_EL - MyCPT(i).Samples(j).StartDepth * MyConv.L, 3)
                    MyB(dlta).MyLayers(j + 1).Ko = Math.Round(MyS(j + NC + 1).KoNC, 3)
                    MyB(dlta).MyLayers(j + 1).OCR = Math.Round(MyS(j + NC + 1).OCR, 3)
                Next
                ' X is set to the number of samples, which NumberOfLayers holds after the
                ' increment above.
                MyB(dlta).X = NumberOfLayers
                MyB(dlta).Y = 0.0
                MyB(dlta).MyLayers(0).LayerIndx = MyB(dlta).MyLayers(1).LayerIndx
                MyB(dlta).MyLayers(0).EL = MyB(dlta).MyLayers(1).EL
                ' The boring name uses the log's index in MyCPT, matching the "CPT i: j" soil
                ' names.
                MyB(dlta).Name = "CPTimport" & i
                MyB(dlta).Z = 0.0
            Next i
        End Sub

    End Class


    Partial Public Class CPTlog

        Public Name As String
        Public Number_of_Samples As Integer
        Public Test_Depth As Double
        Public WaterDepth As Double
        Public Units As String
        ''' <summary>
        ''' The field starts at 15, but the constructor sets 14 and FromString sets 15 when reading
        ''' files older than version 12.77.
        ''' </summary>
        Public nKT As Double = 15.0
        Public alpha As Double = 0.775
        Public Samples() As CPTlogPoint

        Public Const Unit_Length_Meter As Integer = 0
        Public Const Unit_Length_Feet As Integer = 1

        Public Const Unit_Stress_kPa As Integer = 0
        Public Const Unit_Stress_tsf As Integer = 1
        Public Const Unit_Stress_ksf As Integer = 2
        Public Const Unit_Stress_psi As Integer = 3
        Public Const Unit_Stress_MPa As Integer = 4

        Public Const Unit_Stress_WATER_FT As Integer = 5
        Public Const Unit_Stress_WATER_m As Integer = 6

        ''' <summary>
        ''' These extrema are copied by Copy and recomputed by FromString from the samples; ToString
        ''' does not write them.
        ''' </summary>
        Public Maxqt As Double
        Public Maxfs As Double
        Public MaxU As Double
        Public MinU As Double

        Public x As Double
        Public y As Double
        Public z As Double
        Public HasGlobalCoordinates As Boolean
        Public Latitude As Double
        Public Longitude As Double
        ''' <summary>
        ''' Holds one of the ExplorationTypeCPT codes below and starts as NotDefined (0).
        ''' </summary>
        Public ExplorationTypeCPT As Integer = ExplorationTypeCPT_NotDefined

        Public Const ExplorationTypeCPT_NotDefined As Integer = 0
        Public Const ExplorationTypeCPT_Unknown As Integer = 1

        Public Const ExplorationTypeCPT_StandardType As Integer = 2
        Public Const ExplorationTypeCPT_Type1Piezocone10cm As Integer = 3
        Public Const ExplorationTypeCPT_Type2Piezocone10cm As Integer = 4
        Public Const ExplorationTypeCPT_Type2Piezocone15cm As Integer = 5
        Public Const ExplorationTypeCPT_ElectricCone10cm As Integer = 6
        Public Const ExplorationTypeCPT_MiniatureCone As Integer = 7
        Public Const ExplorationTypeCPT_MechanicalCone As Integer = 8
        Public Const ExplorationTypeCPT_SeismicCone10cm As Integer = 9
        Public Const ExplorationTypeCPT_SeismicCone15cm As Integer = 10

        ''' <summary>
        ''' MyU = 1 sets Units to "SI" and any other value sets "EN". That flag later decides the
        ''' converter and unit factor in GenerateSoilsFromCPT.
        ''' </summary>
        Public Sub New(ByVal MyU As Integer)

            If MyU = 1 Then Units = "SI" Else Units = "EN"

            nKT = 14.0
            alpha = 0.775
        End Sub

        ''' <summary>
        ''' Grows the array by one and deep-copies CPTtoAdd into the new last slot. A Nothing array
        ''' gives N = -1, so the ReDim creates a single-element array.
        ''' </summary>
        Public Sub AddCPTlog(ByRef C() As CPTlog, ByRef CPTtoAdd As CPTlog)
            Dim N As Integer
            If C Is Nothing Then
                N = -1
            Else
                N = C.GetUpperBound(0)
            End If
            N = N + 1
            ReDim Preserve C(N)
            ' The units passed here do not matter because Copy overwrites Units straight after.
            C(N) = New CPTlog(0)
            Copy(CPTtoAdd, C(N))
        End Sub

        ''' <summary>
        ''' Appends each log in order through AddCPTlog, and does nothing when CPTtoAdd is Nothing.
        ''' </summary>
        Public Sub AddCPTlogs(ByRef C() As CPTlog, ByRef CPTtoAdd() As CPTlog)
            Dim NC As Integer
            Dim i As Integer
            If CPTtoAdd Is Nothing Then Exit Sub
            NC = CPTtoAdd.GetUpperBound(0)
            For i = 0 To NC
                AddCPTlog(C, CPTtoAdd(i))
            Next i
        End Sub


        ''' <summary>
        ''' This fills the existing C2 in place, including alpha, Maxqt, Maxfs, MaxU and MinU.
        ''' </summary>
        Public Sub Copy(ByVal C1 As CPTlog, ByRef C2 As CPTlog)
            ' C2 must already exist. Each sample is copied into a fresh CPTlogPoint, so the two
            ' logs share no sample objects.
            Dim i As Integer
            C2.Name = C1.Name
            C2.Number_of_Samples = C1.Number_of_Samples
            C2.Test_Depth = C1.Test_Depth
            C2.Units = C1.Units
            C2.WaterDepth = C1.WaterDepth

            C2.x = C1.x
            C2.y = C1.y
            C2.z = C1.z
            C2.HasGlobalCoordinates = C1.HasGlobalCoordinates

            C2.Latitude = C1.Latitude
            C2.Longitude = C1.Longitude
            C2.ExplorationTypeCPT = C1.ExplorationTypeCPT
            C2.nKT = C1.nKT
            C2.alpha = C1.alpha
            C2.Maxqt = C1.Maxqt
            C2.Maxfs = C1.Maxfs
            C2.MaxU = C1.MaxU
            C2.MinU = C1.MinU
            If C1.Samples Is Nothing Then
                C2.Samples = Nothing
            Else
                Dim NC As Integer = C1.Samples.GetUpperBound(0)
                ReDim C2.Samples(NC)
                For i = 0 To NC
                    C2.Samples(i) = New CPTlogPoint
                    C1.Samples(i).Copy(C1.Samples(i), C2.Samples(i))
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Writes a header line (name, sample count, depth, water depth, units), then the
        ''' version-gated lines, then the sample upper bound, then each sample's own text.
        ''' FromString must read these fields in the same order and with the same MyVER.
        ''' </summary>
        Public Function ToString(ByRef D As String, ByRef MyVER As Double) As String
            Dim Str As String
            Dim TempStr As String
            Dim i As Integer
            Dim NC As Integer

            ' A blank name or unit is replaced before writing, so these fields are never empty;
            ' this also changes the object itself.
            If Name = "" Then Name = " "

            Str = Name & D

            Str = Str & Number_of_Samples & D
            Str = Str & Test_Depth & D
            Str = Str & WaterDepth & D

            If Units = "" Then Units = "SI"
            Str = Str & Units & vbCrLf

            ' nKT and alpha are only written for version 12.77 and later, and coordinates only for
            ' 20.03 and later, matching the checks in FromString.
            If MyVER >= 12.77 Then
                Str = Str & nKT & D & alpha & vbCrLf
            End If

            If MyVER >= 20.03 Then
                Str = Str & x & D & y & D & z & vbCrLf
                Str = Str & HasGlobalCoordinates & D & Latitude & D & Longitude & vbCrLf

            End If


            If Samples Is Nothing Then
                NC = -1
            Else
                NC = Samples.GetUpperBound(0)

            End If

            ' The upper bound is written, not the count, so -1 marks a log with no samples.
            Str = Str & NC & vbCrLf
            If NC >= 0 Then
                For i = 0 To NC
                    TempStr = Samples(i).ToString(D, MyVER)
                    Str = Str & TempStr
                Next i
            End If

            ToString = Str
        End Function

        ''' <summary>
        ''' Reads fields in ToString's order, moving the cursor nST through e1; the fields that end
        ''' a line are read up to vbCr.
        ''' </summary>
        Public Function FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            Dim NC As Integer
            Dim i As Integer
            Name = GetTextToCharNew(e1, nST, D)
            Number_of_Samples = GetTextToCharNew(e1, nST, D)
            Test_Depth = GetTextToCharNew(e1, nST, D)
            WaterDepth = GetTextToCharNew(e1, nST, D)
            Units = GetTextToCharNew(e1, nST, vbCr)

            If MyVER >= 12.77 Then
                nKT = GetTextToCharNew(e1, nST, D)
                alpha = GetTextToCharNew(e1, nST, vbCr)
            Else
                ' Older files carry no nKT or alpha, so the defaults are applied. x, y and z are
                ' left as they were when the version is below 20.03.
                nKT = 15.0
                alpha = 0.775
            End If
            If MyVER >= 20.03 Then
                x = GetTextToCharNew(e1, nST, D)
                y = GetTextToCharNew(e1, nST, D)
                z = GetTextToCharNew(e1, nST, vbCr)

                HasGlobalCoordinates = GetTextToCharNew(e1, nST, D)
                Latitude = GetTextToCharNew(e1, nST, D)
                Longitude = GetTextToCharNew(e1, nST, vbCr)

            Else
                HasGlobalCoordinates = False

            End If
            NC = GetTextToCharNew(e1, nST, vbCr)

            ' The extrema are reset first so a log with no samples ends with zeros; otherwise they
            ' are recomputed from the samples just read.
            Maxfs = 0.0
            Maxqt = 0.0
            MaxU = 0.0
            MinU = 0.0
            If NC >= 0 Then
                ReDim Samples(NC)
                For i = 0 To NC
                    Samples(i) = New CPTlogPoint
                    Samples(i).FromString(e1, nST, D, MyVER)

                Next
                Maxfs = ReturnMaxfs()
                Maxqt = ReturnMaxqt()
                MaxU = ReturnMaxu()
                MinU = ReturnMinu()
            End If
        End Function

        ''' <summary>
        ''' Replaces C2 with a deep copy of C1, where each element is a new log filled by Copy. Any
        ''' exception is caught and discarded, so a failure part-way leaves C2 partly filled.
        ''' </summary>
        Public Sub copyCPTlogs(ByRef C1() As CPTlog, ByRef C2() As CPTlog)
            Try

                If C1 Is Nothing Then
                    C2 = Nothing
                Else
                    Dim NC As Integer = C1.GetUpperBound(0)
                    ReDim C2(NC)

                    Dim i As Integer
                    For i = 0 To NC
                        C2(i) = New CPTlog(1)
                        C1(i).Copy(C1(i), C2(i))
                    Next i
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' The new list holds the same CPTlog objects as C1, so changing a log through one list
        ''' changes it in the other.
        ''' </summary>
        Public Sub copyCPTlogs(ByRef C1 As List(Of CPTlog), ByRef C2 As List(Of CPTlog))
            Try
                C2 = New List(Of CPTlog)
                If Not C1 Is Nothing Then C2.AddRange(C1)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Removes the log at index n by copying each later log into the slot before it, then
        ''' trimming the last slot. C1 must not be Nothing.
        ''' </summary>
        Public Sub DeleteCPTlog(ByRef n As Integer, ByRef C1() As CPTlog)
            Dim i As Integer
            Dim N2 As Integer
            N2 = C1.GetUpperBound(0)
            ' With a single log the array becomes Nothing, whatever n is.
            If N2 = 0 Then
                C1 = Nothing
            Else
                ' The contents are copied, not the references. Deleting n = 1 from four logs
                ' copies log 2 into slot 1 and log 3 into slot 2, so any other reference to the
                ' object in slot 1 now sees the former log 2.
                For i = n To N2 - 1
                    Copy(C1(i + 1), C1(i))
                Next i
                ReDim Preserve C1(N2 - 1)
            End If

        End Sub



    End Class

End Module
