' ResetSoils rebuilds a soil list as eight default records, indices 0 to 7, and SoilToXML writes
' one soil record as a single XML element. ResetSoils runs in a fixed order: it resets the shared
' count Nsoils and the shared Soil counter, replaces every list entry with a new Soil, and assigns
' per-entry values. It then applies values common to all entries, some derived from those
' per-entry values, and converts the whole list from the base unit system to the project's unit
' system. SoilToXML converts nothing and writes each property in a fixed element order, labelled
' with the project's current unit system. With Option Strict Off, numeric and Boolean properties
' can be passed straight to WriteElementString as strings.
Option Strict Off
Option Explicit On
Imports vb = Microsoft.VisualBasic
Partial Module MODsoils

    '*****************************************************************
    Public Sub ResetSoils(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Soils As List(Of Soil))
        '*****************************************************************
        Dim I As Integer, F As UnitConversion, N As Integer

        ' Nsoils holds the highest index used (7), while the list ends up with eight entries, 0
        ' through 7.
        Nsoils = 7
        ' The counter is shared by all Soil objects, so it is reset here, before any of the new
        ' objects below are constructed.
        Soil.NextSoilCounter = -1
        ' The list must reach index 7 before the loop, because assigning Soils(I) through the List
        ' indexer fails for an index past the end.
        Soil.RedimPreserve(Soils, 7)
        For I = 0 To 7
            ' Every entry is replaced by a new object, so nothing from the previous soil set
            ' survives in the list. Code still holding an old Soil no longer points into this
            ' list.
            Soils(I) = New Soil(False)
            Soils(I).SetNextDBIDNegative()
        Next I

        'SET DEFAULTS
        '*0*Fill
        Soils(1).SoilType = 0 : Soils(1).Name = "F" : Soils(1).Description = "Miscellaneous fill" : Soils(1).c = 0 : Soils(1).FR = 30 : Soils(1).yAngle = 0 : Soils(1).gt = 120 : Soils(1).gd = 120
        ' Every value below is in the base unit system (UnitConvert(0)) and is only converted at
        ' the end. Entry 1 and entry 0 both get Name "F" with the same c, FR and unit weights.
        ' They differ in SoilType (0 here, 1 for entry 0), Color, Kx/Kz, E (300 against 200), e50,
        ' and Bond.
        Soils(1).UseInVariation = False : Soils(1).Color = Color.Khaki : Soils(1).Kx = 0.1 : Soils(1).Kz = 0.1 : Soils(1).Model = 0 : Soils(1).IsDrained = True : Soils(1).IsUndrained = False
        Soils(1).E = 300 : Soils(1).m = 0.5 : Soils(1).v = 0.35 : Soils(1).vur = 0.2 : Soils(1).Pref = 2 : Soils(1).Eoed = 300 : Soils(1).Cv = 100 : Soils(1).Ch = 300 : Soils(1).Cc = 0.5 : Soils(1).Cr = 0.05 : Soils(1).e0 = 0.5
        Soils(1).kReese = 30 : Soils(1).e50 = 0 : Soils(1).f = 20 : Soils(1).Bond = 20

        'Q
        Soils(0).SoilType = 1 : Soils(0).Name = "F" : Soils(0).Description = "Miscellaneous fill" : Soils(0).c = 0 : Soils(0).FR = 30 : Soils(0).yAngle = 0 : Soils(0).gt = 120 : Soils(0).gd = 120
        Soils(0).UseInVariation = False : Soils(0).Color = Color.Coral : Soils(0).Kx = 0.01 : Soils(0).Kz = 0.01
        ' Entry 0 sets Bond on its own line. The common loop later derives BondNails from it: 20 /
        ' 1.5 ≈ 13.33.
        Soils(0).Bond = 20
        Soils(0).Model = 0 : Soils(0).IsDrained = True : Soils(0).IsUndrained = False
        Soils(0).E = 200 : Soils(0).m = 0.5 : Soils(0).v = 0.35 : Soils(0).vur = 0.2 : Soils(0).Pref = 2 : Soils(0).Eoed = 300 : Soils(0).Cv = 100 : Soils(0).Ch = 300 : Soils(0).Cc = 0.5 : Soils(0).Cr = 0.05 : Soils(0).e0 = 0.5
        Soils(0).kReese = 30 : Soils(0).e50 = 0.01 : Soils(0).f = 20

        'O1
        Soils(2).SoilType = 1 : Soils(2).Name = "O1" : Soils(2).Description = "Soft organic clay/peat" : Soils(2).c = 400 : Soils(2).FR = 0 : Soils(2).yAngle = 0 : Soils(2).gt = 105 : Soils(2).gd = 90
        ' Entry 2 (O1) is the only default with both IsDrained and IsUndrained True. The others
        ' have exactly one of them set.
        Soils(2).UseInVariation = False : Soils(2).Color = Color.LightGreen : Soils(2).Kx = 0.01 : Soils(2).Kz = 0.01 : Soils(2).Model = 0 : Soils(2).IsDrained = True : Soils(2).IsUndrained = True
        Soils(2).E = 60 : Soils(2).m = 0.5 : Soils(2).v = 0.45 : Soils(2).vur = 0.2 : Soils(2).Pref = 2 : Soils(2).Eoed = 60 : Soils(2).Cv = 100 : Soils(2).Ch = 300 : Soils(2).Cc = 0.5 : Soils(2).Cr = 0.05 : Soils(2).e0 = 1.5
        ' With FR = 0, the common loop gives this entry KoNC = 1 - sin(0) = 1.
        Soils(2).kReese = 0 : Soils(2).e50 = 0.02 : Soils(2).f = 20
        Soils(2).Bond = 5

        'O2
        N = 3 : Soils(N).SoilType = 2 : Soils(N).Name = "O2" : Soils(N).Description = "Organic Silt" : Soils(N).c = 0 : Soils(N).FR = 28 : Soils(N).yAngle = 0 : Soils(N).gt = 110 : Soils(N).gd = 100
        ' O2 and V (entry 5) are the defaults marked undrained only, with IsDrained False.
        Soils(N).UseInVariation = False : Soils(N).Color = Color.Yellow : Soils(N).Kx = 0.05 : Soils(N).Kz = 0.05 : Soils(N).Model = 0 : Soils(N).IsDrained = False : Soils(N).IsUndrained = True
        Soils(N).E = 150 : Soils(N).m = 0.5 : Soils(N).v = 0.35 : Soils(N).vur = 0.2 : Soils(N).Pref = 2 : Soils(N).Eoed = 150 : Soils(N).Cv = 100 : Soils(N).Ch = 300 : Soils(N).Cc = 0.5 : Soils(N).Cr = 0.05 : Soils(N).e0 = 1
        Soils(N).kReese = 30 : Soils(N).e50 = 0 : Soils(N).f = 20
        Soils(N).Bond = 20

        'S1
        N = 4 : Soils(N).SoilType = 2 : Soils(N).Name = "S1" : Soils(N).Description = "Medium dense sand" : Soils(N).c = 0 : Soils(N).FR = 34 : Soils(N).yAngle = 0 : Soils(N).gt = 125 : Soils(N).gd = 105
        ' S1 has the largest friction angle among the soils (34). The loop gives it KoNC = 1 -
        ' sin(34°) ≈ 0.441, and BondNails = 30 / 1.5 = 20.
        Soils(N).UseInVariation = False : Soils(N).Color = Color.SandyBrown : Soils(N).Kx = 0.01 : Soils(N).Kz = 0.01 : Soils(N).Model = 0 : Soils(N).IsDrained = True : Soils(N).IsUndrained = False
        Soils(N).E = 400 : Soils(N).m = 0.5 : Soils(N).v = 0.35 : Soils(N).vur = 0.2 : Soils(N).Pref = 2 : Soils(N).Eoed = 400 : Soils(N).Cv = 100 : Soils(N).Ch = 300 : Soils(N).Cc = 0.5 : Soils(N).Cr = 0.05 : Soils(N).e0 = 0.6
        Soils(N).kReese = 50 : Soils(N).e50 = 0 : Soils(N).f = 30
        Soils(N).Bond = 30

        'V
        N = 5 : Soils(N).SoilType = 1 : Soils(N).Name = "V" : Soils(N).Description = "Varved clay (glacial)" : Soils(N).c = 300 : Soils(N).Su = 1500 : Soils(N).FR = 28 : Soils(N).yAngle = 0 : Soils(N).gt = 125 : Soils(N).gd = 105
        ' V (entry 5) is the only default that sets Su explicitly, to 1500. Every other entry
        ' keeps whatever Su the Soil(False) constructor left.
        Soils(N).UseInVariation = False : Soils(N).Color = Color.Tan : Soils(N).Kx = 0.001 : Soils(N).Kz = 0.001 : Soils(N).Model = 0 : Soils(N).IsDrained = False : Soils(N).IsUndrained = True
        Soils(N).E = 300 : Soils(N).m = 0.5 : Soils(N).v = 0.45 : Soils(N).vur = 0.2 : Soils(N).Pref = 2 : Soils(N).Eoed = 300 : Soils(N).Cv = 100 : Soils(N).Ch = 300 : Soils(N).Cc = 0.5 : Soils(N).Cr = 0.05 : Soils(N).e0 = 0.6
        Soils(N).kReese = 0 : Soils(N).e50 = 0.005 : Soils(N).f = 30
        Soils(N).Bond = 30

        'GT
        N = 6 : Soils(N).SoilType = 0 : Soils(N).Name = "GT" : Soils(N).Description = "Dense glacial till" : Soils(N).c = 200 : Soils(N).FR = 36 : Soils(N).yAngle = 0 : Soils(N).gt = 130 : Soils(N).gd = 110
        Soils(N).UseInVariation = False : Soils(N).Color = Color.Teal : Soils(N).Kx = 0.01 : Soils(N).Kz = 0.01 : Soils(N).Model = 0 : Soils(N).IsDrained = True : Soils(N).IsUndrained = False
        ' GT combines a cohesion of 200 with FR = 36. Its kReese (100) and f (70) are higher than
        ' those of all entries before it.
        Soils(N).E = 300 : Soils(N).m = 0.5 : Soils(N).v = 0.45 : Soils(N).vur = 0.2 : Soils(N).Pref = 2 : Soils(N).Eoed = 300 : Soils(N).Cv = 100 : Soils(N).Ch = 300 : Soils(N).Cc = 0.5 : Soils(N).Cr = 0.05 : Soils(N).e0 = 0.6
        Soils(N).kReese = 100 : Soils(N).e50 = 0.005 : Soils(N).f = 70
        Soils(N).Bond = 40

        'Bedroock
        N = 7 : Soils(N).SoilType = 5 : Soils(N).Name = "R" : Soils(N).Description = "Bedrock (good condition)" : Soils(N).c = 2000 : Soils(N).FR = 30 : Soils(N).yAngle = 0 : Soils(N).gt = 170 : Soils(N).gd = 160
        Soils(N).UseInVariation = False : Soils(N).Color = Color.LightGray : Soils(N).Kx = 0.01 : Soils(N).Kz = 0.01 : Soils(N).Model = 0 : Soils(N).IsDrained = True : Soils(N).IsUndrained = False
        ' Bedrock uses SoilType 5, and its E and Eoed of 10000 are far above the soils. The common
        ' loop gives it Go = 4·10000 / (2·1.45) ≈ 13793.
        Soils(N).E = 10000 : Soils(N).m = 0.5 : Soils(N).v = 0.45 : Soils(N).vur = 0.2 : Soils(N).Pref = 2 : Soils(N).Eoed = 10000 : Soils(N).Cv = 100 : Soils(N).Ch = 300 : Soils(N).Cc = 0.5 : Soils(N).Cr = 0.05 : Soils(N).e0 = 0.2
        Soils(N).kReese = 300 : Soils(N).e50 = 0.001 : Soils(N).f = 200
        Soils(N).Bond = 100


        ' This loop must follow the per-entry block because several values are derived from FR,
        ' yAngle, f, Bond, E and v set above. It also fills properties that the per-entry block
        ' leaves unset.
        For I = 0 To 7
            Soils(I).OCR = 1
            ' Each entry sets yAngle = 0, so for these defaults KaCV equals KaP and KpCV equals
            ' KpP. The CV pair is computed from FR - yAngle.
            Soils(I).KaP = Rankine_Ka(Soils(I).FR) : Soils(I).KpP = Rankine_Kp(Soils(I).FR) : Soils(I).KaCV = Rankine_Ka(Soils(I).FR - Soils(I).yAngle) : Soils(I).KpCV = Rankine_Kp(Soils(I).FR - Soils(I).yAngle)
            Soils(I).Coefh = 0.5 : Soils(I).Coefv = 0.5
            ' Kwu copies f, and Ks_Nails copies it too on a later line. Entry 7, for example, gets
            ' 200 for both.
            Soils(I).Kwu = Soils(I).f
            Soils(I).nOCR = (0.5)
            ' FR is in degrees and is converted to radians for Math.Sin. For FR = 30 this gives 1
            ' - 0.5 = 0.5, and for FR = 28 it gives ≈ 0.531.
            Soils(I).KoNC = (1) - System.Math.Sin(Soils(I).FR * Math.PI / 180)
            ' This overrides the UseInVariation = False given to each entry above, so every
            ' default ends up True.
            Soils(I).UseInVariation = (True)
            Soils(I).qNK = (15)
            Soils(I).nSPT = (0)
            Soils(I).qS = (-1)
            Soils(I).qC = (-1)
            Soils(I).MinK = (0)
            Soils(I).MinSh = (0)
            Soils(I).UseParatieResistance = (False)
            ' Both the constant-volume and the peak friction angle start equal to FR.
            Soils(I).FRcv = Soils(I).FR : Soils(I).FRpeak = Soils(I).FR
            Soils(I).SVeff = -1 : Soils(I).SVtot = -1
            Soils(I).PIindex = -1
            Soils(I).N60 = (-1) 'Not specified
            Soils(I).nHammer = (65)
            Soils(I).PL = (-1)
            ' BondNails is Bond divided by 1.5. Fill gives 20 / 1.5 ≈ 13.33 and bedrock 100 / 1.5
            ' ≈ 66.67.
            Soils(I).Ks_Nails = (Soils(I).f) : Soils(I).SimpleClayType = 0 : Soils(I).BondNails = Soils(I).Bond / 1.5
            Soils(I).D10 = (-1) : Soils(I).D30 = (-1) : Soils(I).D60 = (-1) : Soils(I).Cu = 4
            Soils(I).Ccc = (-1) : Soils(I).eVoid = (-1) : Soils(I).gSolids = (2.7) : Soils(I).LLlimit = -1 : Soils(I).PLlimit = -1
            Soils(I).pPRES_DRY = 0.026 : Soils(I).pPRES_WET = 0.014
            Soils(I).rEur = (3) : Soils(I).rkur = (3)
            Soils(I).UseClaySVEslope = (False) : Soils(I).fClaySVEslope = (0) : Soils(I).SuStart = (0)
            ' Go is 4 × E / (2(1 + v)), four times the elastic shear modulus. For fill, E = 300
            ' and v = 0.35 give 1200 / 2.7 ≈ 444.4. It is computed in base units, before the
            ' conversion below.
            Soils(I).Go = (4 * Soils(I).E / (2 * (1 + Soils(I).v))) : Soils(I).g70 = (0.0005)
        Next I

        ' The factor maps unit system 0 to the project's system. MyI.UnitSystem is 1-based, so
        ' UnitSystem = 1 selects index 0, a conversion from the base system to itself. The
        ' conversion runs last so that every default and derived value above is in base units when
        ' converted. It loops over Soils.Count, so it reaches every entry the list holds, not only
        ' indices 0 to 7.
        F = (DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))) : For I = 0 To Soils.Count - 1 : ModifyUnits_Soil(Soils(I), F, True) : Next I : I = I

    End Sub


    '*****************************************************************
    Public Sub SoilToXML(ByRef x As System.Xml.XmlWriter, ByRef s As Soil, ByRef ID As String)
        '*****************************************************************

        x.WriteStartElement("Soil")
        ' The ID comes from the caller, not from the Soil, so the caller decides what identifies
        ' this element.
        x.WriteAttributeString("ID", ID)

        x.WriteElementString("Name", s.Name)
        x.WriteElementString("Description", s.Description)
        ' The unit system is read from the global project settings, not from the soil. The values
        ' below are written as held, with no conversion, so this element labels the system they
        ' are in at write time.
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)

        ' Under Option Strict Off, each numeric and Boolean argument is implicitly converted to a
        ' string. Booleans appear as "True" or "False".
        x.WriteElementString("SoilType", s.SoilType)
        x.WriteElementString("PYmodel", s.PYmodel)

        x.WriteElementString("FR", s.FR)
        x.WriteElementString("yAngle", s.yAngle)
        x.WriteElementString("c", s.c)
        x.WriteElementString("Su", s.Su)
        x.WriteElementString("gt", s.gt)
        x.WriteElementString("gd", s.gd)

        x.WriteElementString("UseInVariation", s.UseInVariation)

        ' ToArgb packs alpha, red, green and blue into one 32-bit integer. An opaque colour has
        ' alpha 255, which sets the top bit, so its stored number is negative.
        x.WriteElementString("Color", s.Color.ToArgb)

        x.WriteElementString("Kx", s.Kx)
        x.WriteElementString("Kz", s.Kz)

        x.WriteElementString("RockQu", s.RockQu)
        x.WriteElementString("RockDoNotUseQu", s.RockDoNotUseQu)
        x.WriteElementString("RQD", s.RQD)
        x.WriteElementString("Krm", s.Krm)
        x.WriteElementString("Rock_JointsOpen", s.Rock_JointsOpen)

        x.WriteElementString("Model", s.Model)
        x.WriteElementString("IsDrained", s.IsDrained)
        x.WriteElementString("IsUndrained", s.IsUndrained)
        x.WriteElementString("E", s.E)
        x.WriteElementString("Eu", s.Eu)
        x.WriteElementString("m", s.m)
        x.WriteElementString("v", s.v)
        x.WriteElementString("vur", s.vur)
        x.WriteElementString("Pref", s.Pref)
        x.WriteElementString("Eoed", s.Eoed)
        x.WriteElementString("Cv", s.Cv)
        x.WriteElementString("Ch", s.Ch)
        x.WriteElementString("Cc", s.Cc)
        x.WriteElementString("Cr", s.Cr)
        x.WriteElementString("e0", s.e0)
        x.WriteElementString("kReese", s.kReese)
        x.WriteElementString("e50", s.e50)
        x.WriteElementString("f", s.f)

        ' SpringType and PYmodel are written here but are not assigned by ResetSoils. They carry
        ' whatever value the Soil holds.
        x.WriteElementString("SpringType", s.SpringType)
        x.WriteElementString("nOCR", s.nOCR)
        x.WriteElementString("KoNC", s.KoNC)

        ' The earth-pressure coefficients are written as stored values; FR is not recomputed into
        ' them here.
        x.WriteElementString("KaCV", s.KaCV)
        x.WriteElementString("KpCV", s.KpCV)
        x.WriteElementString("KaP", s.KaP)
        x.WriteElementString("KpP", s.KpP)
        x.WriteElementString("Kwu", s.Kwu)

        x.WriteElementString("rEur", s.rEur)

        x.WriteElementString("SimpleClayType", s.SimpleClayType)
        x.WriteElementString("Coefv", s.Coefv)
        x.WriteElementString("Coefh", s.Coefh)
        x.WriteElementString("Pa", s.Pa)
        x.WriteElementString("rkur", s.rkur)

        x.WriteElementString("nSPT", s.nSPT)
        x.WriteElementString("qC", s.qC)
        x.WriteElementString("qS", s.qS)
        x.WriteElementString("qNK", s.qNK)

        x.WriteElementString("MinSh", s.MinSh)
        x.WriteElementString("MinK", s.MinK)

        ' The STD_, LIMm and VAR_ groups that follow are all written from the Soil as they stand.
        ' ResetSoils assigns none of them.
        x.WriteElementString("STD_Fr", s.STD_Fr)
        x.WriteElementString("STD_c", s.STD_c)
        x.WriteElementString("STD_Su", s.STD_Su)
        x.WriteElementString("STD_E", s.STD_E)
        x.WriteElementString("STD_mE", s.STD_mE)
        x.WriteElementString("STD_K", s.STD_K)
        x.WriteElementString("STD_Rur", s.STD_Rur)

        x.WriteElementString("LIMmD_Fr", s.LIMmD_Fr)
        x.WriteElementString("LIMmU_Fr", s.LIMmU_Fr)
        x.WriteElementString("LIMmD_c", s.LIMmD_c)
        x.WriteElementString("LIMmU_c", s.LIMmU_c)
        x.WriteElementString("LIMmD_Su", s.LIMmD_Su)
        x.WriteElementString("LIMmU_Su", s.LIMmU_Su)
        x.WriteElementString("LIMmD_E", s.LIMmD_E)
        x.WriteElementString("LIMmU_E", s.LIMmU_E)
        x.WriteElementString("LIMmD_K", s.LIMmD_K)
        x.WriteElementString("LIMmU_K", s.LIMmU_K)
        x.WriteElementString("LIMmD_mE", s.LIMmD_mE)
        x.WriteElementString("LIMmU_mE", s.LIMmU_mE)
        x.WriteElementString("LIMmL_Rur", s.LIMmL_Rur)
        x.WriteElementString("LIMmD_Rur", s.LIMmD_Rur)
        x.WriteElementString("LIMmU_Rur", s.LIMmU_Rur)

        x.WriteElementString("VAR_FR", s.VAR_FR)
        x.WriteElementString("VAR_C", s.VAR_C)
        x.WriteElementString("VAR_Su", s.VAR_Su)
        x.WriteElementString("VAR_E", s.VAR_E)
        x.WriteElementString("VAR_K", s.VAR_K)
        x.WriteElementString("VAR_mE", s.VAR_mE)
        x.WriteElementString("VAR_Rur", s.VAR_Rur)

        x.WriteElementString("Use_Percentages", s.Use_Percentages)

        x.WriteElementString("Bond", s.Bond)
        x.WriteElementString("UseParatieResistance", s.UseParatieResistance)

        x.WriteElementString("N60", s.N60)
        x.WriteElementString("D50", s.D50)
        x.WriteElementString("DR", s.DR)
        x.WriteElementString("SVeff", s.SVeff)
        x.WriteElementString("SVtot", s.SVtot)
        x.WriteElementString("PIindex", s.PIindex)

        x.WriteElementString("FRcv", s.FRcv)
        x.WriteElementString("FRpeak", s.FRpeak)

        x.WriteElementString("OCR", s.OCR) 'Note: only written for legacy

        x.WriteElementString("nHammer", s.nHammer)

        ' The clay slope settings are written as a group of three. ResetSoils initialises all of
        ' them (False, 0, 0).
        x.WriteElementString("UseClaySVEslope", s.UseClaySVEslope) '2-2018
        x.WriteElementString("SuStart", s.SuStart)
        x.WriteElementString("fClaySVEslope", s.fClaySVEslope)

        x.WriteElementString("PL", s.PL)
        x.WriteElementString("Ks_Nails", s.Ks_Nails)
        x.WriteElementString("BondNails", s.BondNails)

        x.WriteElementString("D10", s.D10)
        x.WriteElementString("D30", s.D30)
        x.WriteElementString("D60", s.D60)
        x.WriteElementString("Cu", s.Cu)
        x.WriteElementString("Ccc", s.Ccc)
        x.WriteElementString("eVoid", s.eVoid)
        x.WriteElementString("gSolids", s.gSolids)
        x.WriteElementString("LLlimit", s.LLlimit)
        x.WriteElementString("PLlimit", s.PLlimit)

        ' Strength-softening, rock and gradation properties are written in a fixed element order.
        x.WriteElementString("eRF", s.eRF)
        x.WriteElementString("rF", s.rF)
        x.WriteElementString("qBearingULT", s.qBearingULT)
        x.WriteElementString("PercentFines", s.PercentFines)
        x.WriteElementString("WellGradedPercent", s.WellGradedPercent)
        x.WriteElementString("RatioErock_Side", s.RatioErock_Side)
        x.WriteElementString("UseStrainSoftening", s.UseStrainSoftening)
        x.WriteElementString("RatioResidualReduce", s.RatioResidualReduce)

        x.WriteElementString("ePeak", s.ePeak)
        x.WriteElementString("eResidual", s.eResidual)
        x.WriteElementString("RockQuality", s.RockQuality)
        x.WriteElementString("RockType", s.RockType)
        x.WriteElementString("RockJoint_Thickness", s.RockJoint_Thickness)
        x.WriteElementString("RockJoint_Spacing", s.RockJoint_Spacing)

        x.WriteElementString("PercentGravel", s.PercentGravel)
        x.WriteElementString("RockExactType", s.RockExactType)
        x.WriteElementString("REC", s.REC)
        x.WriteElementString("MC", s.MC)

        'These are READ ONLY from a SOIL TABLE now so they don't need to be stored
        x.WriteElementString("SoilDescriptionFHWADFLT2", s.SoilDescriptionFHWADFLT2)
        x.WriteElementString("SoilPlasticityDescribe", s.SoilPlasticityDescribe) 'in DEEP
        x.WriteElementString("SoilDescriptionFHWADFLT2_FULL", s.SoilDescriptionFHWADFLT2_FULL)
        x.WriteElementString("SoilDescriptionFHWADFLT2_Secondary", s.SoilDescriptionFHWADFLT2_Secondary)

        x.WriteElementString("USCS_Code", s.USCS_Code)

        ' The single WriteEndElement closes the "Soil" element opened at the top. Each
        ' WriteElementString above is self-contained, so any new property must be written before
        ' this call to land inside the element.
        x.WriteEndElement()


    End Sub


End Module
