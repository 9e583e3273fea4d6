Imports System.Data.OleDb
Imports System.Data

Partial Module MOD_ImportFHWAdatabase

    ''' <summary>
    ''' FHWA Unit Converter - Converts FHWA database values to DaldaDex metric base
    ''' </summary>
    Partial Public Class FHWAUnitConverter

        ' FHWA unit conversion factors to metric base (private)

        ' DaldaDex target units for each dimension (private)

        ' Simplified mapping from FHWA table.field to DaldaDex units
        ' NOTE: Updated with corrected FHWA source database units to avoid double conversion

        ''' <summary>
        ''' Initialize DaldaDex conversion to metric base and target units for dimensions
        ''' </summary>
        Private Shared Sub InitializeConversionDictionaries()
            ' DaldaDex conversion to metric base (meters, newtons, pascals)
            ConversionToSI = New Dictionary(Of String, Double)

            ' Length conversions to Meter
            ConversionToSI.Add("mm", 0.001)
            ConversionToSI.Add("cm", 0.01)
            ConversionToSI.Add("in", 0.0254)
            ConversionToSI.Add("ft", ft_m)
            ConversionToSI.Add("m", 1.0)
            ConversionToSI.Add("km", 1000.0)
            ConversionToSI.Add("yd", 0.9144)

            ' Force conversions to N
            ConversionToSI.Add("N", 1.0)              ' Newtons to N
            ConversionToSI.Add("kN", 1000.0)          ' kilonewtons to N
            ' 1 lbf = 0.45359237 kg × 9.80665 m/s² = 4.448221615 N, and kip and kips are 1000 lbf.
            ConversionToSI.Add("lbf", 4.448221615)    ' Pound-force to N
            ConversionToSI.Add("kip", 4448.221615)    ' Kip (kilopound) to N
            ' Unit keys are case-sensitive exact strings, so spelling variants such as the plural
            ' need their own entry.
            ConversionToSI.Add("kips", 4448.221615)   ' Same as kip (plural form)
            ConversionToSI.Add("kgf", 9.80665)        ' Kilogram-force to N
            ' 2000 × 4.448221615 = 8896.44323 N.
            ConversionToSI.Add("T(s)", 8896.4432565)  ' Short ton-force  (2000 lbf ) to N
            ' 2240 × 4.448221615 = 9964.0164 N.
            ConversionToSI.Add("T(l)", 9964.01644728) ' Long ton-force (2240 lbf) to N

            ' Stress conversions to Pa
            ConversionToSI.Add("Pa", 1.0)                              ' Pascals to Pa
            ConversionToSI.Add("kPa", 1000.0)                          ' kilopascals to Pa
            ConversionToSI.Add("MPa", 1000000.0)                       ' megapascals to Pa
            ConversionToSI.Add("psi", 6894.757293178)                  ' Pounds per square inch to Pa
            ' psf is psi / 144 = 6894.757293178 / 144 = 47.88025898 Pa.
            ConversionToSI.Add("psf", 47.8802588889792)                ' Pounds per square foot to Pa
            ConversionToSI.Add("lbf/ft2", 47.8802588889792)           ' Same as psf
            ConversionToSI.Add("lbf/in2", 6894.757293178)            ' Same as psi
            ' 1000 × psf.
            ConversionToSI.Add("kips/ft2", 47880.2588889792)           ' Kips per square foot to Pa
            ConversionToSI.Add("kips/in2", 6894757.293178)            ' Kips per square inch to Pa
            ConversionToSI.Add("ksf", 47880.2588889792)               ' Same as kips/ft2 (kips per square foot)
            ConversionToSI.Add("ksi", 6894757.293178)                     ' Same as kips/in2 (kips per square inch)
            ' Treated as kilogram-force per area: 9.80665 N / 0.0001 m2 = 98066.5 Pa. kg/m2 is
            ' likewise kgf/m2.
            ConversionToSI.Add("kg/cm2", 98066.5)               ' kg per square centimeter to Pa
            ConversionToSI.Add("kg/m2", 9.80665)                ' kg per square meter to Pa
            ' 2000 × psf = 2000 × 47.8802589 = 95760.5178 Pa, and T/in2 is 2000 × psi.
            ConversionToSI.Add("T/ft2", 95760.5177779584)       ' short ton (2000lb) per square foot to Pa
            ConversionToSI.Add("T/in2", 13789514.586356)        ' short ton (2000lb) per square inch to Pa

            ' Area conversions to m2
            ConversionToSI.Add("mm2", 0.000001)                        ' Square millimeters to m2
            ConversionToSI.Add("cm2", 0.0001)                          ' Square centimeters to m2
            ' 0.0254² = 0.00064516, and ft2 is 0.3048² = 0.09290304.
            ConversionToSI.Add("in2", 0.00064516)                      ' Square inches to m2
            ConversionToSI.Add("ft2", 0.09290304)                     ' Square feet to m2
            ConversionToSI.Add("m2", 1.0)                              ' Square meters to m2

            ' Volume conversions to m3
            ConversionToSI.Add("mm3", 0.000000001)                    ' Cubic millimeters to m3
            ConversionToSI.Add("cm3", 0.000001)                    ' Cubic centimeters to m3
            ' 0.0254³ = 0.000016387064, and ft3 is 0.3048³ = 0.028316846592.
            ConversionToSI.Add("in3", 0.000016387064)                    ' Cubic inches to m3
            ConversionToSI.Add("ft3", 0.028316846592)                    ' Cubic feet to m3
            ConversionToSI.Add("m3", 1.0)                    ' Cubic meters m3
            ConversionToSI.Add("L", 0.001)                    ' Liters
            ConversionToSI.Add("mL", 0.000001)                    ' Milliliters

            ' Mass conversions to kg
            ConversionToSI.Add("g", 0.001)                             ' Grams to kilograms
            ConversionToSI.Add("kg", 1.0)                              ' Kilograms to kg
            ConversionToSI.Add("lb", 0.45359237)                        ' Pounds to kg
            ' 2000 × 0.45359237 = 907.18474 kg, held here to 907.1847.
            ConversionToSI.Add("T(short)", 907.1847)                    ' Short tons (2000 lb) to kg
            ConversionToSI.Add("T(metric)", 1000.0)                     ' Metric tonnes to kg
            ConversionToSI.Add("T(long)", 1016.0469088)                 ' Long tons (2240 lb) to kg

            ' Density conversions to kg/m3
            ConversionToSI.Add("kg/m3", 1.0)                           ' Kilograms per cubic meter
            ' These are mass densities; e.g. 0.45359237 / 0.028316846592 = 16.018463 kg/m3. The
            ' Density target is a weight per volume in kN/m3, which also involves gravity: 1 pcf
            ' is about 16.018463 × 9.80665 / 1000 = 0.1571 kN/m3.
            ConversionToSI.Add("lb/ft3", 16.018463)                    ' Pounds per cubic foot to kg/m3
            ConversionToSI.Add("pcf", 16.018463)                       ' Pounds per cubic foot to kg/m3
            ConversionToSI.Add("kips/ft3", 16018.463)                  ' Kips per cubic foot to kg/m3
            ' 16018.463 × 1728 in3 per ft3 = 27679904, held here as 27679900.
            ConversionToSI.Add("kips/in3", 27679900.0)                 ' Kips per cubic inch to kg/m3
            ConversionToSI.Add("g/cm3", 1000.0)                        ' Grams per cubic centimeter to kg/m3

            ' Velocity conversions to m/s
            ConversionToSI.Add("m/s", 1.0)                             ' Meters per second
            ConversionToSI.Add("cm/s", 0.01)                           ' Centimeters per second to m/s
            ConversionToSI.Add("mm/s", 0.001)                           ' Millimeters per second to m/s
            ConversionToSI.Add("ft/s", ft_m)                         ' Feet per second to m/s
            ConversionToSI.Add("in/s", 0.0254)                         ' Inches per second to m/s
            ' 0.3048 / 60 = 0.00508, and km/h is 1000 / 3600.
            ConversionToSI.Add("ft/min", 0.00508)                          ' Feet per minute to m/s
            ConversionToSI.Add("km/h", 0.277777777778)                              ' km per hour to m/s

            ' Time conversions to second
            ConversionToSI.Add("s", 1)                             ' Seconds to s
            ConversionToSI.Add("min", 60)                              ' minute to s
            ConversionToSI.Add("hr", 3600)                             ' Hour to s
            ConversionToSI.Add("days", 86400)                             ' Days to s
            ConversionToSI.Add("ms", 0.001)                             ' milliseconds to s

            ' DaldaDex target units for each dimension
            TargetUnits = New Dictionary(Of String, String)
            TargetUnits.Add("Length", "m")           ' Base length unit
            ' e.g. a 12.7 mm displacement becomes 1.27 cm.
            TargetUnits.Add("SmallLength", "cm")     ' For displacement and small measurements
            TargetUnits.Add("Force", "kN")           ' Base force unit
            TargetUnits.Add("Stress", "kPa")         ' Base stress unit
            ' Moduli and material strengths go to MPa, while soil stresses stay in kPa.
            TargetUnits.Add("MaterialStress", "MPa") ' For material properties (modulus, strength)
            TargetUnits.Add("Density", "kN/m3")      ' Base density unit
            TargetUnits.Add("Area", "m2")            ' Base area unit
            TargetUnits.Add("Volume", "m3")          ' Base volume unit
            TargetUnits.Add("Velocity", "m/s")       ' Base velocity unit
            TargetUnits.Add("Time", "s")             ' Base time unit
            TargetUnits.Add("Mass", "kg")            ' Base Mass unit
        End Sub

        ''' <summary>
        ''' Initialize simplified FHWA table.field to DaldaDex unit mapping
        ''' Stores FHWA source units from hint tables (which are now different from actual units)
        ''' </summary>
        Private Shared Sub InitializeFHWAFieldUnits()
            ' Rebuilt from scratch on every call, so earlier registrations do not survive
            ' re-initialization.
            FHWAFieldUnits = New Dictionary(Of String, FHWAFieldUnit)()

            ' tbl_DescriptionHPile - H-Pile Descriptions
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_DepthSection", "Length", True, "mm", "in", 3, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_FlangeWidth", "Length", True, "mm", "in", 3, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_FlangeDepth", "Length", True, "mm", "in", 3, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_WebThickness", "Length", True, "mm", "in", 3, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_CrossSectionArea", "Area", True, "mm2", "in2", 2, "m2", 4)
            ' e.g. a steel modulus stored as 2.0E11 Pa is 200000 MPa, shown with 0 digits.
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_SteelModulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_SteelYieldStrength", "Pressure, Stress", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionHPile", "dbl_WeightPerUnitLength", "Mass/Length", True, "kg/m", "lbf/ft", 1, "kN/m", 2)

            ' tbl_DescriptionSteelPipe - Steel Pipe Descriptions
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_OuterDiameter", "Length", True, "mm", "in", 2, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_InnerDiameter", "Length", True, "mm", "in", 2, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_WallThickness", "Length", True, "mm", "in", 2, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_CrossSectionArea", "Area", True, "mm2", "in2", 2, "m2", 4)
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_SteelModulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_SteelYieldStrength", "Pressure, Stress", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_ConcreteStrength", "Pressure, Stress", True, "Pa", "psi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionSteelPipe", "dbl_ConcreteModulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)

            ' tbl_DescriptionDrilledShaft - Drilled Shaft Descriptions
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_DiameterMain", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_DiameterSocket", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_CrossSectionArea", "Area", True, "mm2", "in2", 2, "m2", 4)
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_ConcreteStrength", "Pressure, Stress", True, "Pa", "psi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_ConcreteModulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_ReinforcementYieldStrength", "Pressure, Stress", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_ReinforcementModulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionDrilledShaft", "dbl_ReinforcementTotalXArea", "Area", True, "mm2", "in2", 2, "m2", 4)

            ' tbl_DescriptionAugerCast - Auger Cast Piles
            AddFHWAFieldUnit("tbl_DescriptionAugerCast", "dbl_Diameter", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionAugerCast", "dbl_CrossSectionArea", "Area", True, "mm2", "in2", 2, "m2", 4)
            AddFHWAFieldUnit("tbl_DescriptionAugerCast", "dbl_ConcreteStrength", "Pressure, Stress", True, "Pa", "psi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionAugerCast", "dbl_ConcreteModulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionAugerCast", "dbl_ReinforcementYieldStrength", "Pressure, Stress", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionAugerCast", "dbl_ReinforcementModulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)

            ' tbl_DescriptionTimber - Timber Piles
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_TopDiameter", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_TipDiameter", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_Modulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_Strength", "Pressure, Stress", True, "Pa", "psi", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_UnitWeight", "Unit Weight", True, "kg/m3", "pcf", 1, "kN/m3", 2)

            ' tbl_DeepFoundation - Main Foundation Data
            AddFHWAFieldUnit("tbl_DeepFoundation", "dbl_TotalLength", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_DeepFoundation", "dbl_EmbeddedLength", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_DeepFoundation", "dbl_GroundElevation", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_DeepFoundation", "dbl_TipElevation", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_DeepFoundation", "dbl_TopElevation", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_DeepFoundation", "dbl_PermanentCasedLength", "Length", True, "mm", "ft", 1, "m", 2)


            ' tbl_DescriptionStepTaper - Step Taper Piles (multiple rows per Pile)
            AddStepTaperFieldUnits()

            ' tbl_DeepFoundationSoilLayer
            AddFHWAFieldUnit("tbl_DeepFoundationSoilLayer", "dbl_CohesionInterpreted", "Pressure, Stress", True, "Pa", "psf", 0, "kPa", 0)
            AddFHWAFieldUnit("tbl_DeepFoundationSoilLayer", "dbl_UnitWeightInterpreted", "Unit Weight", True, "kg/m3", "pcf", 1, "kN/m3", 2)
            AddFHWAFieldUnit("tbl_DeepFoundationSoilLayer", "dbl_ShearModulusInterpreted", "Modulus", True, "Pa", "ksf", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_DeepFoundationSoilLayer", "dbl_YoungsModulusInterpreted", "Modulus", True, "Pa", "ksf", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_ExplorationSoilLayerBoring", "dbl_CohesionInterpreted", "Pressure, Stress", True, "Pa", "psf", 0, "kPa", 0)
            AddFHWAFieldUnit("tbl_ExplorationSoilLayerBoring", "dbl_UnitWeightInterpreted", "Unit Weight", True, "kg/m3", "pcf", 1, "kN/m3", 2)
            AddFHWAFieldUnit("tbl_ExplorationSoilLayerBoring", "dbl_ShearModulusInterpreted", "Modulus", True, "Pa", "ksf", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_ExplorationSoilLayerBoring", "dbl_YoungsModulusInterpreted", "Modulus", True, "Pa", "ksf", 0, "MPa", 0)
            AddFHWAFieldUnit("tbl_ExplorationSoilLayerBoring", "dbl_KeyDepthToBottom", "Length", True, "mm", "ft", 1, "m", 2)

            ' tbl_Exploration
            AddFHWAFieldUnit("tbl_Exploration", "dbl_GroundElevation", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_Exploration", "dbl_Easting", "Length", True, "mm", "ft", 3, "m", 4)
            AddFHWAFieldUnit("tbl_Exploration", "dbl_Northing", "Length", True, "mm", "ft", 3, "m", 4)

            ' Load test data units
            AddLoadTestFieldUnits()

            ' Additional FHWA field units for complete coverage

            ' Exploration data
            AddFHWAFieldUnit("tbl_ExplorationBoring", "dbl_KeyDepth", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_ExplorationCPT", "dbl_KeyDepth", "Length", True, "mm", "ft", 1, "m", 2)
            ' Same key and arguments as the entry in the tbl_ExplorationSoilLayerBoring block
            ' above. Since the later call overwrites, editing only the earlier one has no effect.
            AddFHWAFieldUnit("tbl_ExplorationSoilLayerBoring", "dbl_KeyDepthToBottom", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_ExplorationSoilLayerCPT", "dbl_KeyDepthToBottom", "Length", True, "mm", "ft", 1, "m", 2)

            AddFHWAFieldUnit("tbl_DeepFoundationSoilLayer", "dbl_KeyDepthToBottom", "Length", True, "mm", "ft", 1, "m", 2)
            ' Exploration data additions
            AddFHWAFieldUnit("tbl_Exploration", "dbl_GroundElevation", "Length", True, "mm", "ft", 1, "m", 2)
            AddFHWAFieldUnit("tbl_Exploration", "dbl_DepthToWaterStatic", "Length", True, "mm", "ft", 1, "m", 2)


            ' Timber piles (additional fields)
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_TopDiameter", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_TipDiameter", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionTimber", "dbl_MomentInertia", "Inertia", True, "mm4", "in4", 2, "m4", 6)


            Console.WriteLine("Initialized FHWA field units with corrected source units")
        End Sub

        ''' <summary>
        ''' Helper method to add a field unit to the dictionary
        ''' </summary>
        Private Shared Sub AddFHWAFieldUnit(ByVal tableName As String, ByVal fieldName As String, ByVal unitCategory As String, ByVal shouldConvert As Boolean, ByVal storedUnit As String, ByVal englishUnit As String, ByVal englishDigits As Integer, ByVal metricUnit As String, ByVal metricDigits As Integer)
            ' This "table.field" format must match the key built in ConvertFHWAFieldToDaldaDex.
            ' Otherwise every lookup misses and falls back to name-based detection.
            Dim key As String = String.Format("{0}.{1}", tableName, fieldName)
            Dim unit As FHWAFieldUnit = New FHWAFieldUnit()
            unit.TableName = tableName
            unit.FieldName = fieldName
            unit.UnitCategory = unitCategory
            unit.ShouldConvert = shouldConvert
            unit.StoredUnit = storedUnit
            unit.EnglishUnit = englishUnit
            unit.EnglishDigits = englishDigits
            unit.MetricUnit = metricUnit
            unit.MetricDigits = metricDigits
            ' Indexer assignment rather than Add, so registering the same table.field twice never
            ' throws. The later call silently replaces the earlier entry, and that last
            ' registration is the one conversions use.
            FHWAFieldUnits(key) = unit
        End Sub

        ''' <summary>
        ''' Add load test field unit definitions
        ''' </summary>
        Private Shared Sub AddLoadTestFieldUnits()
            ' Static Axial Load Test Data (tbl_LoadTestStatic)
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_TotalAppliedLoadGeneric", "Force", True, "N", "kips", 0, "kN", 0) ' Stored as Newtons
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_TotalAppliedLoadCell", "Force", True, "N", "kips", 0, "kN", 0) ' Stored as Newtons
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_TotalAppliedLoadJack", "Force", True, "N", "kips", 0, "kN", 0) ' Stored as Newtons
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_TotalAppliedLoadStrainGage", "Force", True, "N", "kips", 0, "kN", 0) ' Stored as Newtons

            'Displacement export units
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_DisplGeneric", "SmallLength", True, "mm", "in", 2, "cm", 1)
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_DisplPileHeadSurvey", "SmallLength", True, "mm", "in", 2, "cm", 1)
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_DisplDialGage", "SmallLength", True, "mm", "in", 2, "cm", 1)
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_DisplWireLine", "SmallLength", True, "mm", "in", 2, "cm", 1)
            AddFHWAFieldUnit("tbl_LoadTestStatic", "dbl_DisplLiquidLevelGage", "SmallLength", True, "mm", "in", 2, "cm", 1)

            ' Static Test Summary
            AddFHWAFieldUnit("tbl_LoadTest", "dbl_StaticTotalLoadApplied", "Force", True, "N", "kips", 0, "kN", 0)
            AddFHWAFieldUnit("tbl_LoadTest", "dbl_StaticTotalDisplacement", "SmallLength", True, "mm", "in", 2, "cm", 1)

            ' Statnamic Test Data (tbl_LoadTestStatnamic)
            AddFHWAFieldUnit("tbl_LoadTestStatnamic", "dbl_StatnamicForce", "Force", True, "N", "kips", 1, "kN", 0) ' Stored as Newtons
            AddFHWAFieldUnit("tbl_LoadTestStatnamic", "dbl_StatnamicDisplacement", "SmallLength", True, "mm", "in", 2, "cm", 1)
            AddFHWAFieldUnit("tbl_LoadTestStatnamic", "dbl_StatnamicForceMiddendorp", "Force", True, "N", "kips", 1, "kN", 0) ' Stored as Newtons
            AddFHWAFieldUnit("tbl_LoadTestStatnamic", "dbl_StatnamicDisplacementMiddendorp", "SmallLength", True, "mm", "in", 2, "cm", 1)

            ' Osterberg Load Test Data (tbl_LoadTestOsterberg)
            AddFHWAFieldUnit("tbl_LoadTestOsterberg", "dbl_TopLoad", "Force", True, "N", "kips", 0, "kN", 0) ' Stored as Newtons
            AddFHWAFieldUnit("tbl_LoadTestOsterberg", "dbl_TopDisplacement", "SmallLength", True, "mm", "in", 2, "cm", 1)
            AddFHWAFieldUnit("tbl_LoadTestOsterberg", "dbl_TipLoad", "Force", True, "N", "kips", 0, "kN", 0) ' Stored as Newtons
            AddFHWAFieldUnit("tbl_LoadTestOsterberg", "dbl_TipDisplacement", "SmallLength", True, "mm", "in", 2, "cm", 1)


            Console.WriteLine("Added corrected load test field unit conversions")
        End Sub

        ''' <summary>
        ''' Add StepTaper table field unit definitions
        ''' </summary>
        Private Shared Sub AddStepTaperFieldUnits()
            ' StepTaper table - data stored in millimeters
            AddFHWAFieldUnit("tbl_DescriptionStepTaper", "dbl_Diameter", "Length", True, "mm", "in", 2, "m", 2)
            AddFHWAFieldUnit("tbl_DescriptionStepTaper", "dbl_Gauge", "Length", True, "mm", "in", 2, "m", 3)
            AddFHWAFieldUnit("tbl_DescriptionStepTaper", "dbl_SurfaceArea", "Area", True, "mm2", "in2", 2, "m2", 4)
            AddFHWAFieldUnit("tbl_DescriptionStepTaper", "dbl_CrossSectionArea", "Area", True, "mm2", "in2", 2, "m2", 4)
            AddFHWAFieldUnit("tbl_DescriptionStepTaper", "dbl_MomentInertia", "Inertia", True, "mm4", "in4", 2, "m4", 6)
            AddFHWAFieldUnit("tbl_DescriptionStepTaper", "dbl_Modulus", "Modulus", True, "Pa", "ksi", 0, "MPa", 0)
        End Sub

        ''' <summary>
        ''' Convert FHWA field value to DaldaDex metric value using specific table.field mapping
        ''' </summary>
        ''' <param name="value">The FHWA field value</param>
        ''' <param name="tableName">FHWA table name</param>
        ''' <param name="fieldName">FHWA field name</param>
        ''' <returns>Converted value in metric base units, or original if no conversion defined</returns>
        Public Shared Function ConvertFHWAFieldToDaldaDex(ByVal value As Double?, ByVal tableName As String, ByVal fieldName As String) As Double?
            ' Handle Nothing or zero values - return as is
            If Not value.HasValue OrElse value = 0 Then
                ' Nothing and zero are returned unchanged before the lookup, so zero readings
                ' produce no log line and never reach the name-based fallback.
                Return value
            End If

            ' Look up the field in our corrected mapping
            Dim key As String = String.Format("{0}.{1}", tableName, fieldName)

            ' FHWAFieldUnits is Nothing until InitializeFHWAFieldUnits has run, and this lookup
            ' sits outside the Try, so calling first raises a NullReferenceException. Keys use the
            ' default case-sensitive string comparer, so table and field names must match the
            ' registered casing exactly. A miss falls back to guessing the unit from the field
            ' name alone.
            If Not FHWAFieldUnits.ContainsKey(key) Then
                ' Field not found in our mapping - fall back to auto-detection with proper unit detection
                Return AutoConvertFHWAFieldWithProperUnits(value, fieldName)
            End If

            Dim fieldInfo As FHWAFieldUnit = FHWAFieldUnits(key)

            ' If conversion not needed, return original value
            If Not fieldInfo.ShouldConvert Then
                Return value
            End If

            ' Convert using corrected stored units
            Try
                Dim sourceUnit As String = fieldInfo.StoredUnit
                ' Field categories such as "Modulus", "Pressure, Stress" or "Unit Weight" are not
                ' TargetUnits keys, so the quantity type is derived here from category and field
                ' name.
                Dim targetQuantityType As String = GetDaldaDexQuantityType(fieldInfo.UnitCategory, fieldInfo.FieldName)

                Console.WriteLine(String.Format("Converting {0} {1} to {2} for field {3}", value, sourceUnit, targetQuantityType, fieldName))

                Return ConvertToDaldaDexMetric(value, sourceUnit, targetQuantityType)
            Catch ex As Exception
                Console.WriteLine(String.Format("Error converting field {0}: {1}", key, ex.Message))
                ' Any failure returns Nothing rather than the value still in its stored unit, so it
                ' cannot be mistaken for a converted result.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Convert load test values with automatic unit detection
        ''' </summary>
        ''' <param name="value">The load test value</param>
        ''' <param name="fieldName">Field name</param>
        ''' <param name="sourceUnit">Source unit from FHWA data</param>
        ''' <param name="targetQuantityType">Target quantity type</param>
        ''' <returns>Converted value</returns>
        Public Shared Function ConvertFHWALoadTestValue(ByVal value As Double?, ByVal fieldName As String, ByVal sourceUnit As String, ByVal targetQuantityType As String) As Double?
            ' Handle Nothing or zero values
            If Not value.HasValue OrElse value = 0 Then
                Return value
            End If

            Try
                ' Matching here is case-insensitive, unlike the ConversionToSI keys. A Nothing
                ' targetQuantityType or sourceUnit throws on ToLower and ends in the Catch, which
                ' returns Nothing.
                Select Case targetQuantityType.ToLower()
                    Case "force"
                        ' e.g. 1334500 N / 1000 = 1334.5 kN.
                        If sourceUnit.ToLower() = "n" Then
                            Return value.Value / 1000.0 ' Convert N to kN
                        End If
                    Case "smalllength", "displacement"
                        If sourceUnit.ToLower() = "mm" Then
                            ' "displacement" is accepted as an alias of SmallLength; e.g. 25.4 mm
                            ' / 10 = 2.54 cm. Any other unit or category falls through to the
                            ' general conversion.
                            Return value.Value / 10.0 ' Convert mm to cm
                        End If
                End Select

                ' Use standard conversion
                Return ConvertToDaldaDexMetric(value, sourceUnit, targetQuantityType)
            Catch ex As Exception
                Console.WriteLine(String.Format("Error converting load test value {0} {1}: {2}", value, sourceUnit, ex.Message))
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Auto-convert FHWA field value by detecting the appropriate units
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="fieldName">The field name</param>
        ''' <param name="hintUnit">Optional hint for the source unit (defaults to reasonable assumption)</param>
        ''' <returns>Converted value in metric base units</returns>
        Public Shared Function AutoConvertFHWAField(ByVal value As Double?, ByVal fieldName As String, Optional ByVal hintUnit As String = "") As Double?
            ' Unlike the table-driven path, zero is not returned early. The default source units
            ' here are English (ft, in, kips, psf, pcf, in2), whereas
            ' AutoConvertFHWAFieldWithProperUnits assumes metric storage (mm, N, Pa, kg/m3).
            If Not value.HasValue Then
                Return Nothing
            End If

            ' Try to guess the unit category based on field name and hint
            Dim fieldLower As String = fieldName.ToLower()
            Dim unitCategory As String = ""
            ' An empty hint picks the per-category default below. A non-empty hint is used as
            ' given, even when it is not a unit of the detected category.
            Dim sourceUnit As String = hintUnit

            ' Determine unit category based on field name patterns
            If fieldLower.Contains("length") OrElse fieldLower.Contains("depth") OrElse fieldLower.Contains("diameter") OrElse fieldLower.Contains("thickness") OrElse fieldLower.Contains("elevation") OrElse fieldLower.Contains("distance") Then
                unitCategory = "Length"
                If String.IsNullOrEmpty(sourceUnit) Then sourceUnit = "ft" ' Common FHWA length unit
            ElseIf fieldLower.Contains("displacement") OrElse fieldLower.Contains("settlement") Then
                unitCategory = "SmallLength"
                If String.IsNullOrEmpty(sourceUnit) Then sourceUnit = "in" ' Common FHWA displacement unit
            ElseIf fieldLower.Contains("load") OrElse fieldLower.Contains("force") OrElse fieldLower.Contains("resistance") OrElse fieldLower.Contains("capacity") Then
                unitCategory = "Force"
                If String.IsNullOrEmpty(sourceUnit) Then sourceUnit = "kips" ' Common FHWA force unit
            ElseIf fieldLower.Contains("stress") OrElse fieldLower.Contains("pressure") OrElse fieldLower.Contains("strength") OrElse fieldLower.Contains("cohesion") OrElse fieldLower.Contains("modulus") Then
                ' Material stresses go to MaterialStress with a psi default. Other stresses,
                ' including soil cohesion and modulus, go to Stress with a psf default.
                If fieldLower.Contains("concrete") OrElse fieldLower.Contains("steel") OrElse fieldLower.Contains("reinforcement") OrElse fieldLower.Contains("timber") Then
                    unitCategory = "MaterialStress"
                    sourceUnit = If(String.IsNullOrEmpty(sourceUnit), "psi", sourceUnit)
                Else
                    unitCategory = "Stress"
                    sourceUnit = If(String.IsNullOrEmpty(sourceUnit), "psf", sourceUnit)
                End If
            ElseIf fieldLower.Contains("weight") OrElse fieldLower.Contains("density") OrElse fieldLower.Contains("unitweight") Then
                unitCategory = "Density"
                If String.IsNullOrEmpty(sourceUnit) Then sourceUnit = "pcf" ' Common FHWA weight unit
            ElseIf fieldLower.Contains("area") Then
                unitCategory = "Area"
                If String.IsNullOrEmpty(sourceUnit) Then sourceUnit = "in2" ' Common FHWA area unit
            Else
                ' Can't determine category, return as-is
                Return value
            End If

            ' Convert to DaldaDex metric
            Return ConvertToDaldaDexMetric(value, sourceUnit, unitCategory)
        End Function

        ''' <summary>
        ''' Auto-convert FHWA field value using proper FHWA source database units
        ''' CORRECTED VERSION: Uses actual FHWA source database units (different from hint tables)
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="fieldName">The field name</param>
        ''' <returns>Converted value in metric base units</returns>
        Private Shared Function AutoConvertFHWAFieldWithProperUnits(ByVal value As Double?, ByVal fieldName As String) As Double?
            ' The only caller is ConvertFHWAFieldToDaldaDex, which has already returned zero
            ' values, so a present value here is nonzero.
            If Not value.HasValue Then
                Return Nothing
            End If

            Dim fieldLower As String = fieldName.ToLower()
            Dim sourceUnit As String = ""
            ' Branch order below decides the unit, because the first matching substring wins.
            ' "sidelength" and "depth" with "section" must stay ahead of the generic length test,
            ' or they would be read as feet instead of millimetres. The cone names must stay ahead
            ' of the force test. A name like "dbl_WeightPerUnitLength" is caught by the length
            ' test as feet and never reaches the weight test.
            Dim category As String = ""

            ' Uses actual FHWA source database units:

            If fieldLower.Contains("diameter") OrElse fieldLower.Contains("thickness") OrElse fieldLower.Contains("width") OrElse fieldLower.Contains("sidelength") OrElse
               (fieldLower.Contains("depth") AndAlso fieldLower.Contains("section")) Then

                ' These appear to be in MM in source database
                sourceUnit = "mm"
                category = "Length"

            ElseIf fieldLower.Contains("length") OrElse fieldLower.Contains("elevation") OrElse fieldLower.Contains("distance") OrElse fieldLower.Contains("depth") Then
                ' Other length fields appear to be in FEET in source database
                sourceUnit = "ft"
                category = "Length"

            ElseIf fieldLower.Contains("displacement") OrElse fieldLower.Contains("settlement") Then
                ' Displacement values appear to be in INCHES in source database
                sourceUnit = "in"
                category = "SmallLength"

            ElseIf fieldLower.Contains("uncorrectedtipresistance") OrElse fieldLower.Contains("sleevefriction") OrElse fieldLower.Contains("measuredporepressure") _
                   OrElse fieldLower.Contains("conetipresistance") Then
                ' Cone resistance and friction values appear to be in PASCALS in source database
                sourceUnit = "Pa"
                ' "conetipresistance" and "uncorrectedtipresistance" also contain "resistance", so
                ' without this earlier branch they would be treated as forces in newtons.
                category = "Stress"

            ElseIf fieldLower.Contains("load") OrElse fieldLower.Contains("force") OrElse fieldLower.Contains("capacity") OrElse fieldLower.Contains("resistance") Then
                ' Force values appear to be in NEWTONS in source database
                sourceUnit = "N"
                category = "Force"

            ElseIf fieldLower.Contains("area") OrElse fieldLower.Contains("crosssection") Then
                ' Area values appear to be in SQUARE MILLIMETERS in source database
                sourceUnit = "mm2"
                category = "Area"

            ElseIf fieldLower.Contains("stress") OrElse fieldLower.Contains("pressure") OrElse fieldLower.Contains("strength") OrElse fieldLower.Contains("cohesion") OrElse fieldLower.Contains("modulus") Then
                If fieldLower.Contains("concrete") OrElse fieldLower.Contains("steel") OrElse fieldLower.Contains("reinforcement") OrElse fieldLower.Contains("timber") Then
                    ' Material stresses and modulus appear to be in PASCALS in source database
                    sourceUnit = "Pa"
                    ' Only the field name is inspected, not the table, so "dbl_SteelModulus" lands
                    ' here as MaterialStress while a bare "dbl_Modulus" goes to Stress.
                    category = "MaterialStress"
                Else
                    ' Soil stresses and modulus appear to be in PASCALS in source database
                    sourceUnit = "Pa"
                    category = "Stress"
                End If

            ElseIf fieldLower.Contains("weight") OrElse fieldLower.Contains("density") Then
                ' Weight values appear to be in KG/M3 in source database
                sourceUnit = "kg/m3"
                category = "Density"

            Else
                ' Unknown field type
                Console.WriteLine(String.Format("Warning: Could not determine units for field {0}", fieldName))
                ' Unrecognised names keep their stored value and unit. Only the warning line
                ' records this.
                Return value
            End If

            ' Convert using the determined source unit
            Console.WriteLine(String.Format("Auto-converting {0} {1} to {2} for field {3}", value, sourceUnit, category, fieldName))
            Return ConvertToDaldaDexMetric(value, sourceUnit, category)
        End Function

    End Class


End Module
