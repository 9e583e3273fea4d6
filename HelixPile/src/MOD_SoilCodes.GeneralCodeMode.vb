' Builds and holds design-code settings: load-factor scaling for a soil code case, small value
' types for AASHTO load factors and factor-of-safety requirements, and a table of general code
' modes. Each value type's Clone copies every field into a new object, so a copy can be edited
' without touching the source. SetDefault resizes the caller's array and fills each slot with a
' new GeneralCodeMode, which starts from the constructor defaults. A Select Case on the slot index
' then picks that mode's values into locals or writes them straight onto the mode, and a shared
' block after the Select copies the locals across. multiplyMaxLoads scales the case's two load
' fields directly, then uses reflection to find and scale every public AASHTO_LoadFactor field of
' the case.
Imports System.Reflection
Imports HelixPile.MOD_3DBearing
Imports HelixPile.MOD_BasalFSmethods
Imports Microsoft.VisualBasic.FileIO
Partial Module MOD_SoilCodes

    Partial Public Class SoilCodeCase

        ''' <summary>
        ''' Scales the case's maximum loads by m: the two load fields first, then the ValMax of
        ''' every AASHTO_LoadFactor field through MultiplyAASHTOlValMax. m is passed ByRef but is
        ''' only read, so the caller's variable is unchanged; with m = 1.5, an F_LV of 100 becomes
        ''' 150.
        ''' </summary>
        Public Sub multiplyMaxLoads(ByRef m As Double)
            'Performs load factor scaling of the value of all loads (eg AASHTO, AISC)
            F_LV *= m
            F_LP *= m
            ' Only ValMax is scaled here; each ValMin keeps its value, so after scaling with m > 1
            ' a factor of (1.25, 0.9) becomes (1.875, 0.9).
            MultiplyAASHTOlValMax(m)
        End Sub


        ''' <summary>
        ''' Finds AASHTO_LoadFactor fields by reflection instead of by name, so a new public field
        ''' of that type is scaled without this method being edited. Properties, private fields and
        ''' Shared fields are not found by this search.
        ''' </summary>
        Public Sub MultiplyAASHTOlValMax(m As Double)
            ' A partial class is compiled into one type, so fields declared in any part of
            ' SoilCodeCase are seen here. The runtime type of Me decides which fields are listed.
            For Each myField As FieldInfo In Me.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
                ' The test is exact type identity, so a field typed as a subclass, or as Object
                ' holding a factor, is skipped.
                If myField.FieldType Is GetType(AASHTO_LoadFactor) Then
                    ' AASHTO_LoadFactor is a class, so GetValue returns a reference to the stored
                    ' object; changing ValMax below changes the case's own factor, and no SetValue
                    ' call is needed.
                    Dim F As AASHTO_LoadFactor = myField.GetValue(Me)
                    ' Fields left as Nothing are skipped instead of throwing. If two fields point
                    ' at the same object, that object is scaled twice, so m = 2 would give a
                    ' four-fold ValMax.
                    If Not F Is Nothing Then
                        F.ValMax *= m
                    End If
                End If
            Next myField
        End Sub

    End Class


    ''' <summary>
    ''' A pair of load factors: an upper value that load scaling multiplies, and a lower value that
    ''' load scaling leaves as it is.
    ''' </summary>
    Public Class AASHTO_LoadFactor

        Public Property ValMax As Double
        Public Property ValMin As Double

        ''' <summary>
        ''' Both values are Doubles, so the new object is fully independent; changing the copy's
        ''' ValMax does not alter the source.
        ''' </summary>
        Public Function Clone() As AASHTO_LoadFactor
            Dim [nEW] As New AASHTO_LoadFactor
            [nEW].ValMax = Me.ValMax
            [nEW].ValMin = Me.ValMin
            Return [nEW]
        End Function

        ''' <summary>
        ''' Both arguments are ByRef but are only read, so the caller's variables are left
        ''' unchanged.
        ''' </summary>
        Public Sub SetValues(ByRef MyvalMaX As Double, ByRef MyValMin As Double)
            ValMax = MyvalMaX
            ValMin = MyValMin
        End Sub


        ''' <summary>
        ''' Shared form of the text output: each value is rounded to three decimals with
        ''' Math.Round's default round-half-to-even and joined by a tab; a ValMax of 1.33333 and
        ''' ValMin of 0.9 give "1.333", a tab, then "0.9". Passing Nothing throws a
        ''' NullReferenceException when ValMax is read.
        ''' </summary>
        Public Shared Function ReturnAASHTOfactorString(ByRef F As AASHTO_LoadFactor) As String
            ' The & operator turns each rounded Double into text using the current culture, so the
            ' decimal separator can be a comma on some systems.
            Return Math.Round(F.ValMax, 3) & vbTab & Math.Round(F.ValMin, 3)
        End Function

        ''' <summary>
        ''' Same text as ReturnAASHTOfactorString, but for the instance it is called on, so no null
        ''' argument can reach it.
        ''' </summary>
        Public Function ReturnAASHTOfactorStringBase() As String
            Return Math.Round(Me.ValMax, 3) & vbTab & Math.Round(Me.ValMin, 3)
        End Function

    End Class

    ''' <summary>
    ''' Groups the factor-of-safety options for toe, basal and hydraulic checks; every option is
    ''' created at construction, so none starts as Nothing.
    ''' </summary>
    Public Class FS_Requirements
        Public FS_toe As New FS_option
        Public FS_toe_Length As New FS_option
        Public FS_toe_Rotation As New FS_option
        Public FS_toe_Passive As New FS_option
        Public FS_toe_Cantilever As New FS_option
        Public FS_toe_Cantilever_L As New FS_option
        Public FS_toe_Circular As New FS_option
        Public FS_Basal As New FS_option
        Public FS_Basal_Prandtl As New FS_option
        Public FS_Basal_PrandtlCN As New FS_option
        Public FS_Basal_Circular As New FS_option
        Public FS_HYD As New FS_option 'hydraulic ground

        ''' <summary>
        ''' Deep copy: each option is cloned rather than shared, so changing a threshold on the copy
        ''' leaves the source untouched. A field added to this class must also be added here, or the
        ''' copy will keep the fresh default option.
        ''' </summary>
        Public Function Clone() As FS_Requirements
            Dim [nEW] As New FS_Requirements
            [nEW].FS_toe = Me.FS_toe.Clone()
            [nEW].FS_toe_Length = Me.FS_toe_Length.Clone()
            [nEW].FS_toe_Rotation = Me.FS_toe_Rotation.Clone()
            [nEW].FS_toe_Passive = Me.FS_toe_Passive.Clone()
            [nEW].FS_toe_Cantilever = Me.FS_toe_Cantilever.Clone()
            [nEW].FS_toe_Cantilever_L = Me.FS_toe_Cantilever_L.Clone()
            [nEW].FS_toe_Circular = Me.FS_toe_Circular.Clone()
            [nEW].FS_Basal = Me.FS_Basal.Clone()
            [nEW].FS_Basal_Prandtl = Me.FS_Basal_Prandtl.Clone()
            [nEW].FS_Basal_PrandtlCN = Me.FS_Basal_PrandtlCN.Clone()
            [nEW].FS_Basal_Circular = Me.FS_Basal_Circular.Clone()
            [nEW].FS_HYD = Me.FS_HYD.Clone()
            Return [nEW]
        End Function

    End Class

    ''' <summary>
    ''' Same layout as FS_Requirements but without the two cantilever options; the two classes have
    ''' no common base, so code cannot pass one where the other is expected.
    ''' </summary>
    Public Class FS_RequirementsToe
        Public FS_toe As New FS_option
        Public FS_toe_Length As New FS_option
        Public FS_toe_Rotation As New FS_option
        Public FS_toe_Passive As New FS_option
        Public FS_toe_Circular As New FS_option
        Public FS_Basal As New FS_option
        Public FS_Basal_Prandtl As New FS_option
        Public FS_Basal_PrandtlCN As New FS_option
        Public FS_Basal_Circular As New FS_option
        Public FS_HYD As New FS_option 'hydraulic ground
        ''' <summary>
        ''' Deep-copies each of the ten options in the same way as FS_Requirements.Clone.
        ''' </summary>
        Public Function Clone() As FS_RequirementsToe
            Dim [nEW] As New FS_RequirementsToe
            [nEW].FS_toe = Me.FS_toe.Clone()
            [nEW].FS_toe_Length = Me.FS_toe_Length.Clone()
            [nEW].FS_toe_Rotation = Me.FS_toe_Rotation.Clone()
            [nEW].FS_toe_Passive = Me.FS_toe_Passive.Clone()
            [nEW].FS_toe_Circular = Me.FS_toe_Circular.Clone()
            [nEW].FS_Basal = Me.FS_Basal.Clone()
            [nEW].FS_Basal_Prandtl = Me.FS_Basal_Prandtl.Clone()
            [nEW].FS_Basal_PrandtlCN = Me.FS_Basal_PrandtlCN.Clone()
            [nEW].FS_Basal_Circular = Me.FS_Basal_Circular.Clone()
            [nEW].FS_HYD = Me.FS_HYD.Clone()
            Return [nEW]
        End Function
    End Class

    ''' <summary>
    ''' One factor-of-safety requirement: a flag for whether the check applies, and its numeric
    ''' threshold. A new option starts as False and 0.
    ''' </summary>
    Public Class FS_option
        Public IsAvailable As Boolean
        Public FSval As Double
        ''' <summary>
        ''' Both fields are value types, so this copy has no shared state with the source.
        ''' </summary>
        Public Function Clone() As FS_option
            Dim [nEW] As New FS_option
            [nEW].IsAvailable = Me.IsAvailable
            [nEW].FSval = Me.FSval
            Return [nEW]
        End Function
    End Class

    Partial Public Class GeneralCodeMode
        ''' <summary>
        ''' Display name for the mode. The constructor sets a generic name, and SetDefault replaces
        ''' it with the name chosen in each Case.
        ''' </summary>
        Public name As String
        ''' <summary>
        ''' Selects the soil code capacity. SetDefault sets it per mode, to 0 for most US, UK-steel,
        ''' Australian, Indian, Canadian, AREMA and Singapore modes and to another value for the
        ''' EC7-style and Chinese modes.
        ''' </summary>
        Public CodeIndex_Soil As Integer 'soil code capacity

        ''' <summary>
        ''' SetDefault writes this from the same per-mode flag it computes for concrete
        ''' serviceability, so modes 0, 3, 6, 7, 8, 9, 11, 14 and 15 get True and the rest False.
        ''' </summary>
        Public UsesSoilCode As Boolean 'if true, then it is a soil code mode
        Public CodeIndex_Timber As Integer 'use concrete equilavent
        Public CodeIndex_Wall_STEEL As Integer 'wall groutbond,etc member checks and interaction
        Public CodeIndex_Wall_CONC As Integer 'wall groutbond,etc member checks and interaction
        Public CodeIndex_SupportALL_STEEL As Integer
        Public CodeIndex_SupportULT_STEEL As Integer
        Public CodeIndex_SupportALL_CONC As Integer
        Public CodeIndex_SupportULT_CONC As Integer

        ''' <summary>
        ''' Member design setting copied from each Case; the defaults use 1, 2 or 5, and the
        ''' constructor starts it at 0.
        ''' </summary>
        Public Members_DES As Integer
        ''' <summary>
        ''' The MODE_ constants match the Case indices in SetDefault, so
        ''' GC(MODE_USA_AASHTO_LRFD_9TH) is the mode built by Case 17. Renumbering a constant
        ''' without changing its Case would pair the wrong settings with the name.
        ''' </summary>
        Public Const MODE_EUROCODE_GENERAL As Integer = 0
        Public Const MODE_USA_ASD As Integer = 1
        Public Const MODE_USA_LRFD_SERVICE As Integer = 2
        Public Const MODE_ITALIAN_ULS As Integer = 3
        Public Const MODE_USA_AASHTO_LRFD As Integer = 4
        Public Const MODE_UK As Integer = 5
        Public Const MODE_GERMAN_DIN As Integer = 6
        Public Const MODE_UK_ULT As Integer = 7
        Public Const MODE_GREECE_EUROCODE As Integer = 8
        Public Const MODE_FRANCE_EC7 As Integer = 9
        Public Const MODE_USA_AISC_360_10_ALL As Integer = 10
        Public Const MODE_CHINA As Integer = 11
        Public Const MODE_BS5950 As Integer = 12
        Public Const MODE_AU As Integer = 13
        Public Const MODE_CHINA_LEV2 As Integer = 14
        Public Const MODE_CHINA_LEV3 As Integer = 15
        Public Const MODE_AU_AS2159 As Integer = 16
        Public Const MODE_USA_AASHTO_LRFD_9TH As Integer = 17
        Public Const MODE_IS800_2007_INDIA As Integer = 18
        Public Const MODE_CSA_S6_19 As Integer = 19
        Public Const MODE_AREMA_2022_ASD As Integer = 20
        Public Const MODE_AREMA_2022_LRFD As Integer = 21
        Public Const MODE_SINGAPORE As Integer = 22


        ''' <summary>
        ''' These three initializers run before the constructor body. SetDefault then overwrites all
        ''' three for every default mode.
        ''' </summary>
        Public FS_ULT As Double = 1.0
        Public FS_ULTservice As Double = 1.7
        Public FS_GEO As Double = 2.0 'geotehnical FS for tiebacks and anchors
        ''' <summary>
        ''' SetDefault uses the same-named field of the instance it is called on as a scratch value
        ''' and copies it into each mode, so once the loop ends the caller's own field holds the
        ''' value from the last index.
        ''' </summary>
        Public AllowUserToDeleteAddDS As Boolean 'default setting: allow user to add or delete ds if a DS is added because at least one LC has unsatisfactory DS.

        Public ApplyConcreteServiceCodeB As Boolean 'used for calculation of serviceability wall cracking

        Public HasFS_GeoCustomRecommendations As Boolean 'custom presumptive bond value recommendations (specific to certain codes)
        ''' <summary>
        ''' FS_GeoRecommend and FS_GeoDescribe are parallel arrays: entry k of one describes entry k
        ''' of the other, so both must always be resized together. The constructor gives them one
        ''' entry each; the AASHTO modes give them four.
        ''' </summary>
        Public FS_GeoRecommend() As Double 'FS recommendation values for the user to choose from (0, 1, 2, etc)
        Public FS_GeoDescribe() As String 'FS recommendation function (0 - up to bonded length, 1 - over supported length, 2 - level line in soil and rock from top of RM-9/F, etc.)

        ''' <summary>
        ''' Minimum toe factor of safety. The constructor sets 1.5; SetDefault lowers it to 1.05 for
        ''' the EC7-style and AASHTO modes and to 1.0 for the Australian piling and AREMA LRFD
        ''' modes.
        ''' </summary>
        Public FS_MinClassicToe As Double 'minimum FS for classic toe
        Public FS_MinClassicToeCantilever As Double 'minimum FS for classic toe for cantilever walls
        ''' <summary>
        ''' Per the existing note, False means the pullout ultimate is divided by the factor of
        ''' safety for R-P. The constructor sets False, and SetDefault sets True for each default
        ''' mode except 6, 9 and 19.
        ''' </summary>
        Public Use_CustomFSallSTRtiebacks As Boolean 'if true, then use a custom minimum FS for tieback stress checks FS for N-V and for R-P, othetwise divides pullout ult by FS to calc for R-P
        ''' <summary>
        ''' Both tieback stress minimums default to 0.65 and 0.6 from the constructor. Many
        ''' EC7-style modes set both to Math.Round(1.0 / 1.15, 3), which is 0.87.
        ''' </summary>
        Public FS_TiebackSTR As Double 'minimum FS for tieback stress checks (added 11.7.2016)
        Public FS_TiebackSTRhighstrength As Double 'minimum FS for tieback low stress checks (added 11.23.2018)

        'Preferred Method from other modes (analysis.Etabs or analysis.Ansys, etc, but not Etabs.Rankine)
        Public HasPreferredNetWaterMethod As Boolean
        Public UseNetWaterMethod As Boolean
        Public HasPreferredSlopeMethod As Boolean
        Public PreferredSlopeMethod As Integer
        Public PreferredSlope_IncudeTiebackShear As Boolean
        Public PreferredSlope_AdjustTiebackShear As Boolean
        ''' <summary>
        ''' Fraction applied when tieback shear is adjusted; 0.5 keeps half of the tieback shear.
        ''' </summary>
        Public PreferredSlope_TiebackAdjustFactor As Double = 0.5 'DEFAULT SET TO 50% of tieback shear
        Public PreferredSlope_IgnoreTBatWall As Boolean
        Public PreferredSlope_IncludeTiebackForceInWallSlice As Boolean
        ''' <summary>
        ''' Created empty with the object, so it is never Nothing, and no default mode in SetDefault
        ''' adds to it.
        ''' </summary>
        Public PreferredBasalStabMethods As New List(Of BasalFSmethod)
        Public PrefferdBasalCircularMethod As Integer
        Public HasPreferredSurchargeMethod As Boolean
        Public PreferredSurchargeMethod As Integer
        ''' <summary>
        ''' Distribution angle in degrees, 45 by default, used with the angle-based surcharge
        ''' method.
        ''' </summary>
        Public PreferredSurchargeDist As Double = 45 'degrees, if using angle distribution
        Public HasPreferredMethodWedge As Boolean
        Public PreferredWedgeMethod As Integer
        Public PreferredWedgeUseDistributionAngle As Boolean
        Public PreferredWedgeDistributionAngle As Double = 45
        Public HasPreferredUndrainedState As Boolean
        ''' <summary>
        ''' The constructor and SetDefault leave these initial values in place.
        ''' PreferredBearingCapEquation stays -1 unless a Case in SetDefault sets it, as several set
        ''' it to 3.
        ''' </summary>
        Public PreferredUndrainedState As Integer = 4
        Public HasPreferredCNMethodTBstiffness As Boolean
        Public PreferredBearingCapEquation As Integer = -1
        ''' <summary>
        ''' SetDefault sets this only for the Australian piling mode, to 1; every other default mode
        ''' keeps 0.
        ''' </summary>
        Public RiskAnalysisMethod As Integer = 0


        ''' <summary>
        ''' Sets generic starting values that SetDefault then overrides per mode; fields not named
        ''' in a Case keep these values.
        ''' </summary>
        Public Sub New()
            name = "GENERAL CODE MODE"
            UsesSoilCode = False
            CodeIndex_Soil = 0
            CodeIndex_Wall_STEEL = 0
            CodeIndex_Wall_CONC = 0
            CodeIndex_SupportALL_STEEL = 0
            CodeIndex_SupportULT_STEEL = 0
            CodeIndex_SupportALL_CONC = 0
            CodeIndex_SupportULT_CONC = 0
            CodeIndex_Timber = 0
            Members_DES = 0
            AllowUserToDeleteAddDS = False
            HasFS_GeoCustomRecommendations = False
            ' ReDim gives each array one slot at index 0, so code reading entry 0 of either array
            ' always finds a value, even for modes with no custom recommendations.
            ReDim FS_GeoRecommend(0)
            ReDim FS_GeoDescribe(0)
            FS_GeoRecommend(0) = 1.0
            FS_GeoDescribe(0) = "N/A"
            FS_MinClassicToe = 1.5
            FS_MinClassicToeCantilever = 1.5
            Use_CustomFSallSTRtiebacks = False
            ' These two tieback stress values are what modes that never assign them end up with,
            ' such as Case 6 and Case 9.
            FS_TiebackSTR = 0.65
            FS_TiebackSTRhighstrength = 0.6
        End Sub

        ''' <summary>
        ''' Fills GC with one default mode per index. GC is ByRef, so the caller's variable ends up
        ''' referring to the resized array. The method reads nothing from its own instance except
        ''' the scratch AllowUserToDeleteAddDS field, so it can be called on any instance.
        ''' </summary>
        Public Sub SetDefault(ByRef GC() As GeneralCodeMode)
            'Setting up primary soil codes (used in default code modes, and as primary soil properties
            Dim MODEindexU As Integer
            Dim MODEindexS As Integer 'steel checks
            Dim MODEindexST As Integer 'steel checks (tieback or worst case during serviceability)
            Dim MODEindexT As Integer 'ultimate tieback design
            Dim myFactor As Double
            ' Starts at 0.6 but is set again in every Case before it is used.
            Dim FS_tbSTR As Double = 0.6
            ' Gives the array CANADIAN_CASE_5_CRANE elements. Preserve keeps any existing entries,
            ' but the loop replaces every element with a new object anyway.
            ReDim Preserve GC(CANADIAN_CASE_5_CRANE - 1)


            ' Each index maps to the Case with the same number. Indices 0 to 22 each have a Case;
            ' an index with no Case falls through the Select and takes whatever values the locals
            ' kept from earlier.
            For i = 0 To GC.GetUpperBound(0)
                ' A fresh object per index: constructor defaults apply first, so each Case only
                ' has to set what differs, and no two modes share state.
                GC(i) = New GeneralCodeMode
                ' In VB, locals declared inside a loop without an initializer keep their value
                ' from the previous iteration, so an index with no Case would copy the previous
                ' mode's name and settings.
                Dim myName As String
                Dim myCodeIndex_Soil As Integer
                Dim myMembers_DES As Integer
                Dim myApplyConcreteServiceCodeB As Boolean

                Dim myFS_GEO As Double
                Dim myFS_ULTservice As Double
                Select Case i
                    Case 0 'Eurocode 2007
                        myName = "Eurocode 2007 (ULS Parts 2, 3, 7)"
                        MODEindexU = 1
                        MODEindexS = 5
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        ' 1.0 / 1.15 is 0.869565..., which rounds to 0.87; Case 0 uses it for both
                        ' tieback stress minimums.
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 2
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 1.35
                        myFS_ULTservice = 1.0
                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 1 'USA -2010
                        myName = "USA - ASD (1989)"
                        ' The index values for US modes come from named constants, while EC7-style
                        ' modes use literal numbers; both go into the same CodeIndex fields in the
                        ' block after the Select.
                        MODEindexU = AREMA_GROUP_I
                        MODEindexS = ASCE7_22_4A
                        MODEindexST = ASCE7_22_4A
                        MODEindexT = ASCE7_22_3A
                        myFactor = 1.6
                        FS_tbSTR = 0.6
                        myMembers_DES = 1
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 2.0
                        myFS_ULTservice = 1.6
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                    Case 2
                        myName = "USA - LRFD (Service)"
                        MODEindexU = AREMA_GROUP_I
                        MODEindexS = ASCE7_22_3A
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.6
                        FS_tbSTR = 0.6
                        myMembers_DES = 1
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 2.0
                        myFS_ULTservice = 1.6
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1
                    Case 3 'Italian Norm 2008
                        myName = "ITALIAN Norm. 2008 (ULS)"
                        MODEindexU = 6
                        MODEindexS = 12
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 3
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 1.35
                        myFS_ULTservice = 1.0
                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 4, 17 'USA-AASHTO
                        ' Case 4 and Case 17 share all settings; only the name differs, chosen by
                        ' comparing i with the 9th-edition constant.
                        If i = MODE_USA_AASHTO_LRFD_9TH Then
                            myName = "USA - AASHTO 9th edition bridge design manual"
                        Else
                            myName = "USA - AASHTO 2010 8th edition bridge design manual"
                        End If
                        MODEindexU = AREMA_GROUP_I
                        MODEindexS = AREMA_GROUP_IV
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = 0.8
                        myMembers_DES = 1
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 1.0
                        myFS_ULTservice = 1.0
                        ' Only the AASHTO modes turn on custom recommendations and fill the arrays
                        ' with four paired entries; every other mode keeps the single 1.0 / "N/A"
                        ' entry from the constructor.
                        GC(i).HasFS_GeoCustomRecommendations = True
                        ' Both arrays are resized to the same upper bound of 3, which keeps the
                        ' value and description at each index paired.
                        ReDim GC(i).FS_GeoRecommend(3)
                        ReDim GC(i).FS_GeoDescribe(3)
                        GC(i).FS_GeoRecommend(0) = 1.0
                        GC(i).FS_GeoDescribe(0) = "For ground anchors that are tested to their ultimate load."
                        ' 1.0 / 0.65 is 1.5385, stored as 1.538 after rounding to three decimals.
                        GC(i).FS_GeoRecommend(1) = Math.Round(1.0 / 0.65, 3)
                        GC(i).FS_GeoDescribe(1) = "For ground anchors in cohesionless soils with presumptive ultimate bond values (preliminary design)."
                        ' 1.0 / 0.7 is 1.42857, stored as 1.429.
                        GC(i).FS_GeoRecommend(2) = Math.Round(1.0 / 0.7, 3)
                        GC(i).FS_GeoDescribe(2) = "For ground anchors in cohesive soils with presumptive ultimate bond values (preliminary design)."
                        ' 1.0 / 0.5 is exactly 2.0, so rounding leaves it unchanged.
                        GC(i).FS_GeoRecommend(3) = Math.Round(1.0 / 0.5, 3)
                        GC(i).FS_GeoDescribe(3) = "For ground anchors in rocks with presumptive ultimate bond values (preliminary design)."
                        GC(i).FS_MinClassicToe = 1.05 'same as ec7
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 1
                    Case 5 'UK
                        ' Uses the same soil index, 2, and steel index, 5, as Case 0, but ultimate
                        ' index 22, a service factor of 1.5, a geotechnical factor of 2 and toe
                        ' minimums of 1.5, so the modes differ in factor levels.
                        myName = "Eurocode 2007 (ULS Parts 2, 3, 7), but with FS=1.5"
                        MODEindexU = 22
                        MODEindexS = 5
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 2
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 2 'watch for this
                        myFS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1
                    Case 12 'BS5950 2000
                        myName = "BS5950 2000 with FS=1.5"
                        MODEindexU = 22
                        MODEindexS = AREMA_GROUP_IA
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.5
                        FS_tbSTR = 0.6
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 2.0
                        myFS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 13 'Australian Conc
                        myName = "AS/NZ Australian Concrete"
                        MODEindexU = AREMA_GROUP_IA
                        MODEindexS = AREMA_GROUP_II
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.5
                        FS_tbSTR = 0.6
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 2.0
                        myFS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 16 'Australian pile AS2159
                        myName = "AS/NZ Australian Piling AS2159-2009"
                        MODEindexU = AREMA_GROUP_IA
                        MODEindexS = AREMA_GROUP_II
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        ' 10.0 / 9.0 is 1.1111..., so FS_ULT becomes 1.111 for this mode.
                        myFactor = Math.Round(10.0 / 9.0, 3)
                        FS_tbSTR = 0.9 'not used, however
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 1.1  'not sure about this
                        myFS_ULTservice = 1.0
                        ' FS_MinClassicToeCantilever is not set here, so it keeps the
                        ' constructor's 1.5 while the plain toe minimum is 1.0.
                        GC(i).FS_MinClassicToe = 1.0 'not sure 5.27.2020
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.9 'not used, however
                        GC(i).FS_TiebackSTRhighstrength = 0.8 'not used, however
                        GC(i).RiskAnalysisMethod = 1 'advanced method (iteratively reach reliability target)
                    ' This Case does not set Use_CustomFSallSTRtiebacks or the two tieback stress
                    ' values, so it keeps False, 0.65 and 0.6 from the constructor even though
                    ' FS_tbSTR is computed.
                    Case 6 'German-DIN
                        myName = "DIN EC7 (ULS Parts 2, 3, 7)"
                        MODEindexU = 2
                        MODEindexS = 21
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 6
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 1.35
                        myFS_ULTservice = 1.0
                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 7 'UK BS-EN (UK-EC7)
                        myName = "BS-EN (ULS Parts 2, 3, 7)"
                        MODEindexU = 22
                        MODEindexS = 15
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2 'added 5-14-19
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 8
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 1.35
                        myFS_ULTservice = 1.0
                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 8 'Greek-EC7
                        myName = "GR-EC7 (ULS Parts 2, 3, 7)"
                        MODEindexU = 21
                        MODEindexS = CANADIAN_CASE_5_CRANE
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 4
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 1.35
                        myFS_ULTservice = 1.0
                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    ' Like Case 6, this Case leaves Use_CustomFSallSTRtiebacks False and the
                    ' tieback stress values at 0.65 and 0.6.
                    Case 9 'French EC7
                        myName = "XP EC7 (ULS Parts 2, 3, 7)"
                        MODEindexU = 4
                        MODEindexS = 5
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 5
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 1.35
                        myFS_ULTservice = 1.0
                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 10 'US Aisc 360-10
                        myName = "USA - AISC 360-22 (Service)"
                        MODEindexU = AREMA_GROUP_I
                        MODEindexS = ASCE7_22_4A
                        MODEindexST = ASCE7_22_4A
                        MODEindexT = ASCE7_22_3A
                        myFactor = 1.6
                        FS_tbSTR = 0.6
                        myMembers_DES = 1
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 2.0
                        myFS_ULTservice = 1.6
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 0
                    Case 11 'CN Gb 50007-2011
                        myName = "China CN (Level 1)"
                        MODEindexU = CANADIAN_CASE_6_CRANE
                        MODEindexS = AREMA_GROUP_III
                        MODEindexST = AREMA_GROUP_III
                        MODEindexT = AREMA_GROUP_III
                        myFactor = 1.1
                        FS_tbSTR = 0.71
                        myMembers_DES = 5
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 12
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 1.8
                        myFS_ULTservice = 1.1
                        GC(i).FS_MinClassicToe = 1.2
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 0
                        ' Called after this Case's own assignments, so anything it sets on GC(i)
                        ' replaces the values above. Fields assigned in the block after End
                        ' Select, such as CodeIndex_Soil, FS_GEO and name, are then overwritten
                        ' again from the locals.
                        Call SetCNCodeModeProp(GC(i))
                    Case 14 'CN Gb 50007-2011
                        myName = "China CN (Level 2)"
                        MODEindexU = CANADIAN_CASE_6_CRANE
                        MODEindexS = AREMA_GROUP_III
                        MODEindexST = AREMA_GROUP_III
                        MODEindexT = AREMA_GROUP_III
                        myFactor = 1.1
                        FS_tbSTR = 0.71
                        myMembers_DES = 5
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 13
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 1.6
                        myFS_ULTservice = 1.1
                        GC(i).FS_MinClassicToe = 1.2
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 0
                        Call SetCNCodeModeProp(GC(i))
                    Case 15 'CN Gb 50007-2011
                        myName = "China CN (Level 3)"
                        MODEindexU = CANADIAN_CASE_6_CRANE
                        MODEindexS = AREMA_GROUP_III
                        MODEindexST = AREMA_GROUP_III
                        MODEindexT = AREMA_GROUP_III
                        myFactor = 1.1
                        FS_tbSTR = 0.71
                        myMembers_DES = 5
                        myApplyConcreteServiceCodeB = True
                        myCodeIndex_Soil = 14
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 1.4
                        myFS_ULTservice = 1.1
                        GC(i).FS_MinClassicToe = 1.2
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = FS_tbSTR
                        GC(i).FS_TiebackSTRhighstrength = FS_tbSTR
                        GC(i).CodeIndex_Timber = 0
                        Call SetCNCodeModeProp(GC(i))
                    Case 18 'IS800 2007
                        myName = "IS800: 2007 with FS=1.5"
                        MODEindexU = AREMA_GROUP_III
                        MODEindexS = AREMA_GROUP_IX
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.5
                        FS_tbSTR = 0.6
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 2.0
                        myFS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    ' Besides the locals, this Case only restates the False recommendation flag,
                    ' so the toe minimums, the tieback stress values and
                    ' Use_CustomFSallSTRtiebacks stay at the constructor's 1.5, 0.65, 0.6 and
                    ' False.
                    Case 19 'Canadian CSA S6:19
                        myName = "Canadian CSA S6:19 bridge design manual"
                        MODEindexU = AREMA_GROUP_IV
                        MODEindexS = AREMA_GROUP_VIII
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = 0.8
                        myMembers_DES = 1
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 1.0
                        myFS_ULTservice = 1.0
                        GC(i).HasFS_GeoCustomRecommendations = False

                    ' Here the ultimate steel index differs from the others: MODEindexT is
                    ' AREMA_GROUP_IV, while MODEindexS and MODEindexST share ASCE7_22_2A.
                    Case 20 'AREMA 2022 ASD
                        myName = "AREMA SERVICE"
                        MODEindexU = AREMA_GROUP_V
                        MODEindexS = ASCE7_22_2A
                        MODEindexST = MODEindexS
                        MODEindexT = AREMA_GROUP_IV
                        myFactor = 1.8
                        FS_tbSTR = 0.5
                        myMembers_DES = 1
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 2.0
                        myFS_ULTservice = 1.6
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1

                    Case 21 'AREMA 2022 LRFD
                        myName = "AREMA LRFD"
                        MODEindexU = AREMA_GROUP_V
                        MODEindexS = AREMA_GROUP_IV
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = 0.5
                        myMembers_DES = 1
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 0
                        AllowUserToDeleteAddDS = True
                        myFS_GEO = 1.0
                        myFS_ULTservice = 1.0
                        GC(i).FS_MinClassicToe = 1.0
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.9 'not used, however
                        GC(i).FS_TiebackSTRhighstrength = 0.8 'not used, however
                        GC(i).CodeIndex_Timber = 1
                    Case 22 'Singapore Working
                        myName = "Singapore EC7"
                        MODEindexU = AREMA_GROUP_VI
                        MODEindexS = 5
                        MODEindexST = MODEindexS
                        MODEindexT = MODEindexS
                        myFactor = 1.0
                        FS_tbSTR = Math.Round(1.0 / 1.15, 3)
                        myMembers_DES = 2
                        myApplyConcreteServiceCodeB = False
                        myCodeIndex_Soil = 2
                        AllowUserToDeleteAddDS = False
                        myFS_GEO = 2 'watch for this
                        myFS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1
                End Select

                ' Shared copy step for every index: concrete walls and both concrete support
                ' indices all take the ultimate index, while the three steel fields take the three
                ' separate steel indices, so a mode like Case 1 gets different all-case and
                ' ultimate steel indices.
                GC(i).CodeIndex_Wall_CONC = MODEindexU 'concrete walls
                GC(i).CodeIndex_SupportALL_CONC = MODEindexU 'concrete supports
                GC(i).CodeIndex_SupportULT_CONC = MODEindexU 'concrete supports
                GC(i).CodeIndex_Wall_STEEL = MODEindexS
                GC(i).CodeIndex_SupportALL_STEEL = MODEindexST
                GC(i).CodeIndex_SupportULT_STEEL = MODEindexT
                GC(i).Members_DES = myMembers_DES
                ' Reads the per-mode concrete serviceability flag, so for example Case 0 gets True
                ' and Case 1 gets False.
                GC(i).UsesSoilCode = myApplyConcreteServiceCodeB
                GC(i).CodeIndex_Soil = myCodeIndex_Soil
                GC(i).FS_GEO = myFS_GEO
                ' FS_ULT takes myFactor, such as 1.6 for the US ASD and AISC modes and 1.0 for the
                ' EC7-style modes.
                GC(i).FS_ULT = myFactor
                GC(i).FS_ULTservice = myFS_ULTservice
                GC(i).name = myName
                ' Copies the scratch value that the Case just wrote to this instance's own field,
                ' so each mode gets its own Case's choice.
                GC(i).AllowUserToDeleteAddDS = AllowUserToDeleteAddDS
                GC(i).ApplyConcreteServiceCodeB = True
            Next i

        End Sub

    End Class

End Module
